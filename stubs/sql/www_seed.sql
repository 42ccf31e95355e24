-- First-login seed for the shop's own database "JK_WWW_Rezerwacje": the WWW_RO_KNF settings and four operators (JK_Operatorzy).
--
-- Load AFTER the program's first visit created dbo.WWW_RO_KNF, dbo.WWW_RO_LOG and
-- dbo.JK_Operatorzy (GenerujDokumenty.Tabele_SQL); this file creates no table. It only inserts
-- what is missing, so it can be loaded again. The passwords are stored exactly as given:
--   psql -v ON_ERROR_STOP=1 -d JK_WWW_Rezerwacje \
--        -v haslo_kierownik=... -v haslo_handlowiec=... -v haslo_klient=... -v haslo_zablokowany=... \
--        -f www_seed.sql
-- The ids refer to the sample company in cdn_firma_dane.sql: warehouse 1 'MAG' and 2 'MAG2',
-- root group 100, price 'Detaliczna', contractor 1 'ALFA', Optima operator 1.

\if :{?haslo_kierownik}
\else
\set ON_ERROR_STOP on
DO $$ BEGIN RAISE EXCEPTION 'www_seed.sql: psql variable haslo_kierownik is not set'; END $$;
\endif
\if :{?haslo_handlowiec}
\else
\set ON_ERROR_STOP on
DO $$ BEGIN RAISE EXCEPTION 'www_seed.sql: psql variable haslo_handlowiec is not set'; END $$;
\endif
\if :{?haslo_klient}
\else
\set ON_ERROR_STOP on
DO $$ BEGIN RAISE EXCEPTION 'www_seed.sql: psql variable haslo_klient is not set'; END $$;
\endif
\if :{?haslo_zablokowany}
\else
\set ON_ERROR_STOP on
DO $$ BEGIN RAISE EXCEPTION 'www_seed.sql: psql variable haslo_zablokowany is not set'; END $$;
\endif

-- Settings read with Oddaj_KNF / written with Zapisz_KNF. Flags are compared as "TRUE" in any
-- letter case. CheckBox_PokazujTylkoZeZdjeciami stays 'False': only goods 1 has a photo.
INSERT INTO "dbo"."WWW_RO_KNF" ("WWW_RO_KNF_Parametr", "WWW_RO_KNF_Wartosc")
SELECT v.p, v.w
FROM (VALUES
    ('Symbol_Magazynu',                  'MAG'),
    ('Symbol_Magazynow_Dodatkowych',     '2'),
    ('Optima_Kod_Atrybutu_FOTO',         'FOTO'),
    ('Atrybut_Zamiennika',               'ZAMIENNIK'),
    ('Symbol_dokumentu_RO',              'RO'),
    ('Seria_dokumentu_RO',               ''),
    ('Cena_Detaliczna',                  'Detaliczna'),
    ('Grupy_Pokazuj_Od',                 '100'),
    ('Grupy_Pokazuj_Nazwe',              'True'),
    ('CheckBox_Grupy_Mozna',             'True'),
    ('CheckBox_Grupy_Domyslnie',         'True'),
    ('CheckBox_Grupy_Nazwa',             'True'),
    ('CheckBox_Dostawcy_Mozna',          'True'),
    ('CheckBox_Dostawcy_Domyslnie',      'True'),
    ('CheckBox_Dostawcy_Nazwa',          'True'),
    ('CheckBox_Producenci_Mozna',        'True'),
    ('CheckBox_Producenci_Domyslnie',    'True'),
    ('CheckBox_Producenci_Nazwa',        'True'),
    ('CheckBox_PokazujTylkoZeZdjeciami', 'False'),
    ('Dostepnosc_Ilosc_Srednio',         '5-50'),
    ('Wysylac_Email',                    'False'),
    ('Temat_Email',                      'Rezerwacja @@TrN_NumerPelny@@ - @@Knt_Kod@@ (termin @@TerminRezerwacji@@)'),
    ('Wiadomosc_Email',                  E'Dzień dobry,\n\nzatwierdzono rezerwację @@TrN_NumerPelny@@.\nKlient: @@Knt_Kod@@ - @@Knt_Nazwa1@@\nTermin rezerwacji: @@TerminRezerwacji@@\n\nPozycje dokumentu:@@PozycjeDokumentu@@'),
    ('_smtp_client_Host',                '127.0.0.1'),
    ('_smtp_client_Port',                '2525'),
    ('_smtp_client_Credentials_User',    'sklep@firma.example'),
    ('_smtp_client_Credentials_Pass',    ''),
    ('_smtp_client_TargetName',          '')
) AS v(p, w)
WHERE NOT EXISTS (SELECT 1 FROM "dbo"."WWW_RO_KNF" k WHERE k."WWW_RO_KNF_Parametr" = v.p);

-- Operators. ParamT_1: 3 = administrator (KNF page), 2 = salesman, 1 = customer.
-- ParamT_8: for a salesman the Optima operator id that keeps contractors (Knt_OpiekunId); for
-- everyone else the contractor the user works for (the pages put it in Aktualny_Klient_ID).
-- Param_1 blocked, Param_2 super salesman, Param_3 approves orders, Param_4 orders page,
-- Param_5 e-mail flag, Param_6 settlements page; ParamT_2 e-mail (order mail goes there),
-- ParamT_3 phone, ParamT_4 display name, ParamT_5 Optima code, ParamT_6 price list columns,
-- ParamT_9 warehouse ids (the first one gets the main stock column).
INSERT INTO "dbo"."JK_Operatorzy" ("Aplikacja", "Operator", "Haslo",
        "Param_1", "ParamT_1", "Param_2", "ParamT_2", "Param_3", "ParamT_3", "Param_4", "ParamT_4",
        "Param_5", "ParamT_5", "Param_6", "ParamT_6", "Param_7", "ParamT_7", "Param_8", "ParamT_8",
        "Param_9", "ParamT_9")
SELECT 'JK_WWW_Rezerwacje', v.operator, v.haslo,
       v.zablokowany, v.typ, false, v.email, v.zatwierdza, v.telefon, true, v.nazwa,
       false, v.kod_optima, true,
       'Twr_Nazwa as [Nazwa], Twr_Kod as [Kod],Twr_JM as [JM],Twr_NumerKat as [Numer kat.],Twr_EAN as [EAN],Cdo as [Cena domyślna],Cde as [Cena detaliczna],Ck as [Cena klienta],cRk as [Cena klienta po rabacie],DOST as [Dostepność],StMag as [Stan.mag.],Z_d as [Zdjęcie]',
       NULL, '0,1,2,3,4,5,6,7,8,9,10,11', NULL, v.optima_id,
       NULL, '1,2'
FROM (VALUES
    ('KIEROWNIK',   :'haslo_kierownik',      false, '3', 'kierownik@firma.example',   true,  '600 100 101', 'Krystyna Kierownik', 'KIEROWNIK',  '1'),
    ('HANDLOWIEC',  :'haslo_handlowiec',  false, '2', 'handlowiec@firma.example',  true,  '600 100 102', 'Henryk Handlowiec',  'HANDLOWIEC', '1'),
    ('KLIENT',      :'haslo_klient',      false, '1', 'alfa@klient.example',       false, '22 100 20 30', 'ALFA Sp. z o.o.',   'ALFA',       '1'),
    ('ZABLOKOWANY', :'haslo_zablokowany', true,  '1', 'gamma@klient.example',      false, '61 300 40 50', 'GAMMA Budownictwo', 'GAMMA',      '3')
) AS v(operator, haslo, zablokowany, typ, email, zatwierdza, telefon, nazwa, kod_optima, optima_id)
WHERE NOT EXISTS (SELECT 1 FROM "dbo"."JK_Operatorzy" o
                  WHERE o."Aplikacja" = 'JK_WWW_Rezerwacje' AND o."Operator" = v.operator);
