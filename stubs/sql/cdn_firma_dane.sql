-- Stand-in for the ERP's company database "CDN_WSDL": a small sample company (load after cdn_firma.sql).
--
-- Sample ids (used by www_seed.sql and the tests):
--   warehouses (Mag_MagId): 1 'MAG' (default, Symbol_Magazynu), 2 'MAG2'; both Mag_Typ 1, active
--   price numbers (DfC_Lp = TwC_TwCNumer): 1 'Detaliczna' (gross; KNF Cena_Detaliczna),
--     2 'Hurtowa 1' (net; every goods' default Twr_TwCNumer), 3 'Hurtowa 2' (net; ALFA's own
--     prices), 4 'Zakupu' (net, DfC_Nieaktywna 1)
--   groups (TwG_GIDNumer): 100 root 'WSZYSTKIE' (KNF Grupy_Pokazuj_Od), children 101 'NARZĘDZIA',
--     102 'CHEMIA', 103 'BHP'
--   producers (Prd_PrdId): 1 'STALMAX', 2 'CHEMOS'
--   contractors (Knt_KntId):
--     1 'ALFA'  main customer: own prices Knt_Ceny 3, kept by operator 1, 10% on goods 1,
--               orders RO/1/2026 and RO/2/2026, settlements; operators KIEROWNIK, HANDLOWIEC
--               (Optima operator 1) and KLIENT use ParamT_8 '1'
--     2 'BETA'  customer, Knt_Ceny 0, kept by operator 1, fixed price on goods 3, 3% on the rest
--     3 'GAMMA' customer, Knt_Ceny 0, kept by operator 2, no discount
--     4 'DOST-NARZ', 5 'DOST-CHEM' suppliers (Twr_KntId)
--   goods (Twr_TwrId), available stock today in MAG / MAG2:
--     1 'MLOTEK-500'  group 101, STALMAX, DOST-NARZ, VAT 23, photo;  40 (latest past row) / 80
--     2 'WKRETAK-PH2' group 101, STALMAX, DOST-NARZ, VAT 23;        190 / 3
--     3 'KLEJ-MONT'   group 102, CHEMOS,  DOST-CHEM, VAT 23;          3 / -
--     4 'TAŚMA-ŻÓŁTA' group 103, CHEMOS,  DOST-CHEM, VAT 23 (Polish letters incl. "Ó"); 12 / -
--     5 'MASKA-FFP2'  group 103, no producer, DOST-CHEM, VAT 8;       0 / 30
--     6 'PILA-550'    group 101, STALMAX, DOST-NARZ, VAT 23;  no stock rows at all
--   goods 1 in MAG has a row dated 2099-12-31 (999 pcs) that must be ignored until then
--   discounts (Rab_RabID): 1 ALFA goods 1 10%; 2 ALFA goods 2 50% expired 2025-12-31;
--     3 BETA goods 3 fixed 18.45 gross (= 15.00 net); 4 BETA all goods 3%;
--     5, 6 Rab_Typ 13 "dedicated goods" of Optima id 1 (ALFA / operator 1): goods 1 and 2
--   attributes (DeA_DeAId): 1 'FOTO' (DeA_Typ 1, DeA_Format 5), 2 'ZAMIENNIK' (line attribute)
--   document definitions (DDf_DDfID): 1 'RO' (308), 2 'FA' (302)
--   documents (TrN_TrNID): 1 'RO/1/2026' ALFA approved, lines 1-2, turned into 3 'FA/1/2026'
--     (invoice, type 302, lines 5-6; relation TrR_TrRID 1); 2 'RO/2/2026' ALFA in buffer,
--     lines 3-4, line 3 has ZAMIENNIK = 'TAK' (TrA_TrAID 1)
--   settlements (BZd_BZdID) for ALFA: 1 R, 2 C, 3 N due 2027, 4 N no due date (payable),
--     5 C in EUR, 6 R (payment), 7 N (description only), 8 Rozliczono 0; for BETA: 9 N

INSERT INTO "CDN"."Firma" ("Fir_FirID", "Fir_Numer", "Fir_Wartosc") VALUES
    (1, 1101, '111-222-33-44'),
    (2, 1156, 'Przykładowa Hurtownia'),
    (3, 1157, 'Narzędzi Sp. z o.o.');

INSERT INTO "CDN"."Magazyny" ("Mag_MagId", "Mag_Symbol", "Mag_Nazwa", "Mag_Typ", "Mag_NieAktywny") VALUES
    (1, 'MAG',  'Magazyn główny', 1, 0),
    (2, 'MAG2', 'Magazyn 2',      1, 0);

INSERT INTO "CDN"."DefCeny" ("DfC_DfCId", "DfC_Lp", "DfC_Nazwa", "DfC_Typ", "DfC_Nieaktywna") VALUES
    (1, 1, 'Detaliczna', 2, 0),
    (2, 2, 'Hurtowa 1',  1, 0),
    (3, 3, 'Hurtowa 2',  1, 0),
    (4, 4, 'Zakupu',     1, 1);

INSERT INTO "CDN"."Producenci" ("Prd_PrdId", "Prd_Kod", "Prd_Nazwa") VALUES
    (1, 'STALMAX', 'Stalmax Sp. z o.o.'),
    (2, 'CHEMOS',  'Chemos S.A.');

INSERT INTO "CDN"."Kontrahenci" ("Knt_KntId", "Knt_Kod", "Knt_Nazwa1", "Knt_Nazwa2", "Knt_Nazwa3", "Knt_NipE",
        "Knt_KodPocztowy", "Knt_Miasto", "Knt_Ulica", "Knt_NrDomu", "Knt_NrLokalu", "Knt_Telefon1", "Knt_Email",
        "Knt_Opis", "Knt_Ceny", "Knt_OpiekunTyp", "Knt_OpiekunId") VALUES
    (1, 'ALFA', 'ALFA Sp. z o.o.', 'Hurtownia Budowlana', '', '5250001009',
        '00-950', 'Warszawa', 'Prosta', '1', '2', '22 100 20 30', 'alfa@klient.example',
        'Stały klient, ceny Hurtowa 2', 3, 8, 1),
    (2, 'BETA', 'BETA Handel s.c.', 'Jan i Anna Nowak', '', '6340001234',
        '40-001', 'Katowice', 'Mariacka', '5', '', '32 200 30 40', 'beta@klient.example',
        '', 0, 8, 1),
    (3, 'GAMMA', 'GAMMA Budownictwo', '', '', '7770002233',
        '60-101', 'Poznań', 'Głogowska', '100', '', '61 300 40 50', 'gamma@klient.example',
        '', 0, 8, 2),
    (4, 'DOST-NARZ', 'NarzędziaPol S.A.', '', '', '8990003344',
        '50-001', 'Wrocław', 'Fabryczna', '10', '', '71 400 50 60', 'zamowienia@narzedziapol.example',
        'Dostawca narzędzi', 0, 0, 0),
    (5, 'DOST-CHEM', 'ChemHurt Sp. z o.o.', '', '', '9440004455',
        '30-001', 'Kraków', 'Przemysłowa', '7', '', '12 500 60 70', 'biuro@chemhurt.example',
        'Dostawca chemii', 0, 0, 0);

INSERT INTO "CDN"."TwrGrupy" ("TwG_TwGID", "TwG_GIDTyp", "TwG_GIDNumer", "TwG_GrOTyp", "TwG_GrONumer", "TwG_Kod", "TwG_Nazwa") VALUES
    -- group tree
    (1, -16, 100, -16,  -1, 'WSZYSTKIE', 'Wszystkie towary'),
    (2, -16, 101, -16, 100, 'NARZĘDZIA', 'Narzędzia ręczne'),
    (3, -16, 102, -16, 100, 'CHEMIA',    'Chemia budowlana'),
    (4, -16, 103, -16, 100, 'BHP',       'Odzież i akcesoria BHP'),
    -- goods in groups
    (5,  16,   1, -16, 101, 'MLOTEK-500',  ''),
    (6,  16,   2, -16, 101, 'WKRETAK-PH2', ''),
    (7,  16,   3, -16, 102, 'KLEJ-MONT',   ''),
    (8,  16,   4, -16, 103, 'TAŚMA-ŻÓŁTA', ''),
    (9,  16,   5, -16, 103, 'MASKA-FFP2',  ''),
    (10, 16,   6, -16, 101, 'PILA-550',    '');

INSERT INTO "CDN"."Towary" ("Twr_TwrId", "Twr_Kod", "Twr_Nazwa", "Twr_Opis", "Twr_JM", "Twr_EAN", "Twr_NumerKat",
        "Twr_Stawka", "Twr_Flaga", "Twr_StawkaZak", "Twr_FlagaZak", "Twr_TwCNumer", "Twr_TwGGIDNumer",
        "Twr_KntId", "Twr_PrdID", "Twr_NieAktywny") VALUES
    (1, 'MLOTEK-500', 'Młotek stolarski 500 g',
        'Młotek z trzonkiem z drewna jesionowego, główka hartowana.', 'szt.', '5901234123457', 'SM-M500',
        23, 2, 23, 2, 2, 101, 4, 1, 0),
    (2, 'WKRETAK-PH2', 'Wkrętak krzyżakowy PH2 x 100',
        'Grot chromowo-wanadowy, rękojeść dwuskładnikowa.', 'szt.', '5901234123464', 'SM-W2100',
        23, 2, 23, 2, 2, 101, 4, 1, 0),
    (3, 'KLEJ-MONT', 'Klej montażowy 300 ml',
        'Klej do drewna, metalu i ceramiki. Czas wiązania 10 min.', 'szt.', '5907654321011', 'CH-KM300',
        23, 2, 23, 2, 2, 102, 5, 2, 0),
    (4, 'TAŚMA-ŻÓŁTA', 'Taśma ostrzegawcza ŻÓŁTA 100 m',
        'Folia PE, szerokość 75 mm, nawój 100 m, kolor ŻÓŁTY.', 'rolka', '5907654321028', 'CH-TO100',
        23, 2, 23, 2, 2, 103, 5, 2, 0),
    (5, 'MASKA-FFP2', 'Półmaska ochronna FFP2 (10 szt.)',
        '', 'opak.', '5907654321035', 'BHP-FFP2',
        8, 2, 8, 2, 2, 103, 5, NULL, 0),
    (6, 'PILA-550', 'Piła ręczna 550 mm',
        'Piła płatnica do drewna, 7 zębów na cal.', 'szt.', '5901234123471', 'SM-P550',
        23, 2, 23, 2, 2, 101, 4, 1, 0);

-- Prices: 1 Detaliczna (gross), 2 Hurtowa 1, 3 Hurtowa 2, 4 Zakupu (net).
INSERT INTO "CDN"."TwrCeny" ("TwC_TwCID", "TwC_TwrID", "TwC_TwCNumer", "TwC_Wartosc", "TwC_Typ") VALUES
    (1,  1, 1, 49.20, 2), (2,  1, 2, 34.00, 1), (3,  1, 3, 32.00, 1), (4,  1, 4, 25.00, 1),
    (5,  2, 1, 18.45, 2), (6,  2, 2, 12.50, 1), (7,  2, 3, 11.80, 1), (8,  2, 4,  9.00, 1),
    (9,  3, 1, 24.60, 2), (10, 3, 2, 16.00, 1), (11, 3, 3, 15.20, 1), (12, 3, 4, 12.00, 1),
    (13, 4, 1, 12.30, 2), (14, 4, 2,  8.00, 1), (15, 4, 3,  7.50, 1), (16, 4, 4,  5.50, 1),
    (17, 5, 1, 54.00, 2), (18, 5, 2, 40.00, 1), (19, 5, 3, 38.00, 1), (20, 5, 4, 30.00, 1),
    (21, 6, 1, 61.50, 2), (22, 6, 2, 42.00, 1), (23, 6, 3, 40.00, 1), (24, 6, 4, 32.00, 1);

-- Stock history (available = Ilosc - Rezerwacje of the latest row on or before the day).
INSERT INTO "CDN"."TwrIlosci" ("TwI_TwIID", "TwI_TwrId", "TwI_MagId", "TwI_Data", "TwI_Ilosc", "TwI_Rezerwacje", "TwI_Braki", "TwI_Zamowienia") VALUES
    (1,  1, 1, '2026-01-05', 120, 0,  0, 0),
    (2,  1, 1, '2026-11-20',  45, 5,  0, 20),   -- the current one: 40 available
    (3,  1, 1, '2099-12-31', 999, 0,  0, 0),    -- future row, not yet in force
    (4,  1, 2, '2026-02-01',  80, 0,  0, 0),
    (5,  2, 1, '2026-03-10', 200, 10, 0, 0),
    (6,  2, 2, '2026-03-10',   3, 0,  0, 0),
    (7,  3, 1, '2026-04-01',   7, 4,  0, 0),
    (8,  4, 1, '2026-05-01',  12, 0,  0, 0),
    (9,  5, 1, '2026-06-01',   0, 0,  3, 10),
    (10, 5, 2, '2026-06-01',  30, 0,  0, 0);

INSERT INTO "CDN"."DefAtrybuty" ("DeA_DeAId", "DeA_Kod", "DeA_Nazwa", "DeA_Typ", "DeA_Format") VALUES
    (1, 'FOTO',      'Zdjęcie towaru',      1, 5),
    (2, 'ZAMIENNIK', 'Zgoda na zamiennik', 3, 1);

-- A 16x16 JPEG (orange square with a brown diagonal).
INSERT INTO "CDN"."DaneBinarne" ("DAB_DABID", "DAB_NazwaPliku", "DAB_Wartosc") VALUES
    (1, 'mlotek_1', decode('ffd8ffe000104a46494600010100000100010000ffdb00430008080808080808080808080808080808080808080808080808080808080808080808080808080808080808080808080808080808080808080808080808080808ffc00011080010001003011100021100031100ffc400d2000000000c000000000000000000000000000102030405060708090a0b1000000000000000a2000000000000000000f00102030405060708090a1112131415161718191a2122232425262728292a3132333435363738393a4142434445464748494a5152535455565758595a6162636465666768696a7172737475767778797a8182838485868788898a9192939495969798999aa1a2a3a4a5a6a7a8a9aab1b2b3b4b5b6b7b8b9bac1c2c3c4c5c6c7c8c9cad1d2d3d4d5d6d7d8d9dae1e2e3e4e5e6e7e8e9eaf1f2f3f4f5f6f7f8f9faffda000c03010002000300003f004204a0941681d705a04e0ac0ac09c16016c1df05b0580201e040201e040201a0701c0701a041740e0380d1601a0602c81806810085404408c174118220460781e08c110240440681a0a6cc01e07822068022048084108240380c03c0c03836020100e17408078100d200140a04168140a0880a05029f00e0300e0201a0701c0690a0681cd08180602405404808c1302604606814320686a050281a2f0140c0281c41020100a400201e04022440805020140e0340d0380a040281c07011a60420981102c0220301302103c0d0480881201a1b0180781a400281080051601430050201c04028100a0681c0681c040201c0681c040281a0701008070100a04022800f0300e0460701c0601e068140d0380d028600a0402951e80502014082d020140819020140805020140805028100a00b80340e0340f034080701a050201c0681c040c8100a0401160140840028100a2d020145805168000260420881601101e08413018068240440900d0d40f0300e200140841020b40818028100e0201408040380d0380d028100e0340e020100e0340a0403808040281000c03c0e0460701a07818070140d0380d02864080502151e80502014082c028100a19020140805028100a04028100a0000701a0681e068140d03808040380d0380818028100a022c028108204028105a04028b4082d0063c6681da05a2bc1601960b0079f0360340e0c2900d0301640c034087e82305a0460695a0701a32eb91840d30445682305a04606a900a04668140a0880a05029f40e04407014aa04028c4570c40510485503c1001e05528100ae00201e04022400809008042a014082e7fffd9', 'hex'));

INSERT INTO "CDN"."TwrAtrybuty" ("TwA_TwAID", "TwA_TwrId", "TwA_DeAId", "TwA_DABID") VALUES
    (1, 1, 1, 1);

INSERT INTO "CDN"."Rabaty" ("Rab_RabID", "Rab_Typ", "Rab_PodmiotTyp", "Rab_PodmiotId", "Rab_TwrId",
        "Rab_TypRabatu", "Rab_Rabat", "Rab_Cena", "Rab_TypCenyNB", "Rab_DataOd", "Rab_DataDo") VALUES
    (1,  2, 1, 1, 1,    0, 10.00,  0.00, 1, '2026-01-01', NULL),
    (2,  2, 1, 1, 2,    0, 50.00,  0.00, 1, '2025-01-01', '2025-12-31'),
    (3,  2, 1, 2, 3,    1,  0.00, 18.45, 2, '2026-01-01', NULL),
    (4,  1, 1, 2, NULL, 0,  3.00,  0.00, 1, NULL,         NULL),
    (5, 13, 1, 1, 1,    0,  0.00,  0.00, 1, NULL,         NULL),
    (6, 13, 1, 1, 2,    0,  0.00,  0.00, 1, NULL,         NULL);

INSERT INTO "CDN"."DokDefinicje" ("DDf_DDfID", "DDf_Symbol", "DDf_Nazwa", "DDf_Klasa") VALUES
    (1, 'RO', 'Rezerwacja odbiorcy', 308),
    (2, 'FA', 'Faktura sprzedaży',   302);

INSERT INTO "CDN"."TraNag" ("TrN_TrNID", "TrN_TypDokumentu", "TrN_Rodzaj", "TrN_Bufor", "TrN_Anulowany", "TrN_DDfId",
        "TrN_Seria", "TrN_NumerNr", "TrN_NumerString", "TrN_NumerPelny", "TrN_DataDok", "TrN_DataWys", "TrN_DataOpe",
        "TrN_MagZrdId", "TrN_PodmiotTyp", "TrN_PodID", "TrN_RazemNetto", "TrN_RazemVAT", "TrN_RazemBrutto", "TrN_Opis") VALUES
    (1, 308, 308000, 0, 0, 1, '', 1, 'RO/2026', 'RO/1/2026', '2026-11-20', '2026-11-27', '2026-11-20',
        1, 1, 1, 118.40, 27.23, 145.63, 'Odbiór osobisty'),
    (2, 308, 308000, 1, 0, 1, '', 2, 'RO/2026', 'RO/2/2026', '2026-12-10', '2026-12-17', '2026-12-10',
        1, 1, 1, 232.00, 36.26, 268.26, ''),
    (3, 302, 302000, 0, 0, 2, '', 1, 'FA/2026', 'FA/1/2026', '2026-11-28', '2026-11-28', '2026-11-28',
        1, 1, 1, 118.40, 27.23, 145.63, 'Do RO/1/2026');

INSERT INTO "CDN"."TraElem" ("TrE_TrEID", "TrE_TrNId", "TrE_Lp", "TrE_TwrId", "TrE_TwrKod", "TrE_TwrNazwa", "TrE_TwrOpis",
        "TrE_TwrEAN", "TrE_Jm", "TrE_IloscJM", "TrE_Cena0", "TrE_Rabat", "TrE_CenaT", "TrE_TypNB", "TrE_Stawka", "TrE_Flaga",
        "TrE_WartoscNetto", "TrE_WartoscBrutto") VALUES
    (1, 1, 1, 1, 'MLOTEK-500',  'Młotek stolarski 500 g',           '', '5901234123457', 'szt.',   2, 32.00, 10, 28.80, 1, 23, 2,  57.60,  70.85),
    (2, 1, 2, 3, 'KLEJ-MONT',   'Klej montażowy 300 ml',            '', '5907654321011', 'szt.',   4, 15.20,  0, 15.20, 1, 23, 2,  60.80,  74.78),
    (3, 2, 1, 2, 'WKRETAK-PH2', 'Wkrętak krzyżakowy PH2 x 100',     'Pilne', '5901234123464', 'szt.', 10, 11.80, 0, 11.80, 1, 23, 2, 118.00, 145.14),
    (4, 2, 2, 5, 'MASKA-FFP2',  'Półmaska ochronna FFP2 (10 szt.)', '', '5907654321035', 'opak.',  3, 38.00,  0, 38.00, 1,  8, 2, 114.00, 123.12),
    (5, 3, 1, 1, 'MLOTEK-500',  'Młotek stolarski 500 g',           '', '5901234123457', 'szt.',   2, 32.00, 10, 28.80, 1, 23, 2,  57.60,  70.85),
    (6, 3, 2, 3, 'KLEJ-MONT',   'Klej montażowy 300 ml',            '', '5907654321011', 'szt.',   4, 15.20,  0, 15.20, 1, 23, 2,  60.80,  74.78);

INSERT INTO "CDN"."TraElemAtr" ("TrA_TrAID", "TrA_TrEId", "TrA_DeAId", "TrA_Kod", "TrA_Wartosc") VALUES
    (1, 3, 2, 'ZAMIENNIK', 'TAK');

INSERT INTO "CDN"."TraNagRelacje" ("TrR_TrRID", "TrR_TrNId", "TrR_FaId") VALUES
    (1, 1, 3);

INSERT INTO "CDN"."BnkRachunki" ("BRa_BRaID", "BRa_Symbol", "BRa_Nazwa", "BRa_NumerRachunku") VALUES
    (1, 'BANK', 'Rachunek główny PLN', '00 1020 0000 0000 0000 0000 0001');

INSERT INTO "CDN"."BnkZdarzenia" ("BZd_BZdID", "BZd_BRaID", "BZd_PodmiotTyp", "BZd_PodmiotID", "BZd_DataDok", "BZd_Termin",
        "BZd_NumerPelny", "BZd_NumerObcy", "BZd_Opis", "BZd_Kierunek", "BZd_Waluta",
        "BZd_Kwota", "BZd_KwotaSys", "BZd_KwotaRoz", "BZd_KwotaRozSys", "BZd_Rozliczono") VALUES
    (1, 1, 1, 1, '2026-11-28', '2026-12-12', 'FA/1/2026',     '',                '',                    1, '',     145.63,  145.63, 145.63, 145.63, 2),
    (2, 1, 1, 1, '2026-09-15', '2026-10-15', 'FA/35/2026',    '',                '',                    1, '',    1230.00, 1230.00, 500.00, 500.00, 1),
    (3, 1, 1, 1, '2026-12-01', '2027-01-31', 'FA/41/2026',    '',                '',                    1, '',     615.00,  615.00,   0.00,   0.00, 1),
    (4, 1, 1, 1, '2026-12-03', '9999-12-31', 'FKOR/2/2026',   'KOR/ALFA/7/2026', 'Korekta rabatu',     -1, '',      61.50,   61.50,   0.00,   0.00, 1),
    (5, 1, 1, 1, '2026-10-30', '2026-11-30', 'FA/EXP/3/2026', '',                '',                    1, 'EUR',  100.00,  425.00,  40.00, 170.00, 1),
    (6, 1, 1, 1, '2026-10-20', '2026-10-20', 'WB/5/2026',     '',                'Wpłata za FA/35/2026', -1, '',     500.00,  500.00, 500.00, 500.00, 2),
    (7, 1, 1, 1, '2026-01-01', '2026-01-31', '',              '',                'Saldo otwarcia 2026', 1, '',     200.00,  200.00,   0.00,   0.00, 1),
    (8, 1, 1, 1, '2026-07-01', '2026-07-15', 'NOTA/1/2026',   '',                'Nota informacyjna',   1, '',      10.00,   10.00,   0.00,   0.00, 0),
    (9, 1, 1, 2, '2026-12-05', '2027-01-15', 'FA/42/2026',    '',                '',                    1, '',     369.00,  369.00,   0.00,   0.00, 1);

-- Continue every identity sequence after the largest id inserted above.
DO $$
DECLARE
    c record;
BEGIN
    FOR c IN SELECT table_schema, table_name, column_name
             FROM information_schema.columns
             WHERE table_schema = 'CDN' AND is_identity = 'YES'
    LOOP
        EXECUTE format('SELECT setval(pg_get_serial_sequence(%L, %L), COALESCE((SELECT max(%I) FROM %I.%I), 0) + 1, false)',
                       format('%I.%I', c.table_schema, c.table_name), c.column_name,
                       c.column_name, c.table_schema, c.table_name);
    END LOOP;
END
$$;
