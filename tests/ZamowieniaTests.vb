Imports JK_WWW_Rezerwacje

''' <summary>J13-J18: orders (RO reservations) made through the ERP's API, their list, details, line editor, approval and deletion.</summary>
Public Class ZamowieniaTests

    ''' <summary>A contractor of the test's own, kept by operator 1 (the salesman HANDLOWIEC sees it), with the goods' default prices.</summary>
    Private Shared Function Nowy_Kontrahent() As Integer
        ' "T" plus ten hex digits of a GUID gives each test its own contractor, so count and list
        ' checks see only that test's documents.
        Dim kod As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 10).ToUpper()
        Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_Ceny, Knt_OpiekunTyp, Knt_OpiekunId, Knt_Email) VALUES (@p0, @p1, 0, 8, 1, '')", kod, "Test " & kod)
        Return Baza.Wartosc(Baza.Firma, "SELECT Knt_KntId FROM CDN.Kontrahenci WHERE Knt_Kod = @p0", kod)
    End Function

    ''' <summary>
    ''' An order made the way Dodaj_Dokument makes it once the ERP's licence check has passed: a session
    ''' from the API's login, an RO document for the contractor, then the first commit's
    ''' Dodaj_Pozycje_Faktury and Zapis_Sesji. Lines are {quantity, goods id, substitute flag}.
    ''' </summary>
    Private Shared Function Nowe_Zamowienie(ByVal kontrahent As Integer, ByVal ParamArray linie()() As Object) As String
        ' The settings are reloaded into the module's table on every call, so a setting changed by
        ' another test is seen.
        Module1.pom__dt_KNF = Baza.Tabela(Baza.WWW, "SELECT * FROM WWW_RO_KNF")
        Environment.CurrentDirectory = "/tmp/JK_WWW_Rezerwacje/Optima"
        ' The session goes into GenerujDokumenty.Sesja, shared by Dodaj_Pozycje_Faktury and
        ' Zapis_Sesji below, so it must be set first.
        GenerujDokumenty.Sesja = New CDNBase.Application().Login("Admin", "", "WSDL").CreateSession()
        Dim dokument As CDNHlmn.IDokumentHaMag = GenerujDokumenty.Sesja.CreateObject("CDN.DokumentyHaMag").AddNew()
        ' Kind 308000, type 308 and Bufor 1 make an RO reservation kept in the buffer, the same
        ' values Naglowek writes directly.
        dokument.Rodzaj = 308000
        dokument.TypDokumentu = 308
        dokument.Bufor = 1
        dokument.Numerator.DefinicjaDokumentu = GenerujDokumenty.Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Symbol='RO'")
        dokument.MagazynZrodlowy = GenerujDokumenty.Sesja.CreateObject("CDN.Magazyny").Item("Mag_MagId = 1")
        ' The contractor is picked by id.
        dokument.Podmiot = GenerujDokumenty.Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_KntID='" & kontrahent & "'")
        ' Each Object array is one line, {quantity, goods id, substitute flag}, passed as the
        ' ArrayList Dodaj_Pozycje_Faktury takes.
        GenerujDokumenty.Dodaj_Pozycje_Faktury(dokument, New ArrayList(linie))
        ' An empty string from Zapis_Sesji means the session was saved. Any other text fails the
        ' test here, before the number is read.
        Assert.Equal("", GenerujDokumenty.Zapis_Sesji())
        Return dokument.NumerPelny
    End Function

    ''' <summary>Logs the salesman in and picks the contractor on the order list.</summary>
    Private Shared Function Lista_Zamowien(ByVal kontrahent As Integer) As Przegladarka
        Dim p As New Przegladarka()
        p.Zaloguj("HANDLOWIEC", "Hand2026")
        p.Kliknij("Button_Zamowienia")
        ' Choosing the contractor posts ListBox1 back with itself as the event target, which fills
        ' the grid with that contractor's orders.
        p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("ListBox1"), kontrahent.ToString()}}, p.Nazwa("ListBox1"))
        Return p
    End Function

    <Fact>
    Public Sub Zamowienie_z_cennika_zatrzymuje_kontrola_licencji_erp()
        Dim p As New Przegladarka()
        p.Zaloguj("KLIENT", "Klient2026")
        ' The document count before the click. An unchanged count proves the licence error stopped
        ' the order before anything was written.
        Dim przed As Integer = Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.TraNag")
        ' txtRow "2" picks a price-list row for the new order.
        p.Kliknij("Button_DodajNowe", New Dictionary(Of String, String) From {{p.Nazwa("txtRow"), "2"}})
        Assert.EndsWith("/Zamowienia_Szczegoly.aspx", p.Url)
        Assert.Contains("Nowe zamówienie - HASPError", p.Html)
        Assert.Equal(przed, Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.TraNag"))
    End Sub

    <Fact>
    Public Sub Zamowienia_z_cennika_naraz_kazde_zatrzymuje_kontrola_licencji_erp()
        ' Twelve customers at once, three times: each request keeps its own ERP login and the log takes turns.
        For runda As Integer = 1 To 3
            ' Logins run one after another, and only the twelve order clicks run in parallel.
            Dim strony = Enumerable.Range(0, 12).Select(
                Function(i)
                    Dim p As New Przegladarka()
                    p.Zaloguj("KLIENT", "Klient2026")
                    Return p
                End Function).ToArray()
            Threading.Tasks.Parallel.ForEach(strony, New Threading.Tasks.ParallelOptions With {.MaxDegreeOfParallelism = 12},
                Sub(p) p.Kliknij("Button_DodajNowe", New Dictionary(Of String, String) From {{p.Nazwa("txtRow"), "2"}}))
            ' Every page must show the licence error; this is checked on each of the three rounds.
            Assert.All(strony, Sub(p) Assert.Contains("Nowe zamówienie - HASPError", p.Html))
        Next
    End Sub

    <Fact>
    Public Sub Blad_pozycji_przerywa_zamowienie_bez_zapisu()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        ' The second line's goods do not exist: the error reaches Dodaj_Dokument, which then saves nothing.
        Assert.Throws(Of IndexOutOfRangeException)(Function() Nowe_Zamowienie(kontrahent, New Object() {1, 1, 0}, New Object() {1, -1, 0}))
        ' Neither the first valid line nor a header was saved for this contractor.
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.TraNag WHERE TrN_PodID = @p0", kontrahent)))
    End Sub

    <Fact>
    Public Sub Zamowienie_za_kontrola_licencji_widac_na_liscie_i_w_szczegolach()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        ' Goods 1 (MLOTEK-500): default price number 2, 34,00 net, VAT 23; goods 5 (MASKA-FFP2): 40,00 net, VAT 8.
        Dim numer As String = Nowe_Zamowienie(kontrahent, New Object() {2, 1, 0}, New Object() {3, 5, 1})
        Assert.Matches("^RO/\d+/" & Now.Year & "$", numer)

        ' The ZAMIENNIK attribute comes from a subquery and is DBNull on lines that have none.
        ' Ordering by TrE_Lp keeps the hammer in row 0.
        Dim linie = Baza.Tabela(Baza.Firma, "SELECT TrE_TwrKod, TrE_IloscJM, TrE_CenaT, TrE_TypNB, TrE_WartoscNetto, TrE_WartoscBrutto, " &
            "(SELECT TrA_Wartosc FROM CDN.TraElemAtr WHERE TrA_TrEId = TrE_TrEID AND TrA_Kod = 'ZAMIENNIK') AS Zamiennik FROM CDN.TraElem " &
            "JOIN CDN.TraNag ON TrN_TrNID = TrE_TrNId WHERE TrN_NumerPelny = @p0 ORDER BY TrE_Lp", numer)
        Assert.Equal(2, linie.Rows.Count)
        Assert.Equal("MLOTEK-500", linie.Rows(0)("TrE_TwrKod"))
        Assert.True(IsDBNull(linie.Rows(0)("Zamiennik")))
        Assert.Equal("TAK", linie.Rows(1)("Zamiennik"))
        Dim naglowek = Baza.Tabela(Baza.Firma, "SELECT TrN_RazemNetto, TrN_RazemVAT, TrN_RazemBrutto, TrN_Bufor, TrN_PodID FROM CDN.TraNag WHERE TrN_NumerPelny = @p0", numer).Rows(0)
        ' Header totals must equal the sums of line net and gross values.
        Assert.Equal(CDec(linie.Compute("SUM(TrE_WartoscNetto)", "")), CDec(naglowek("TrN_RazemNetto")))
        Assert.Equal(CDec(linie.Compute("SUM(TrE_WartoscBrutto)", "")), CDec(naglowek("TrN_RazemBrutto")))
        ' The header VAT is exactly gross minus net.
        Assert.Equal(CDec(naglowek("TrN_RazemBrutto")) - CDec(naglowek("TrN_RazemNetto")), CDec(naglowek("TrN_RazemVAT")))

        Dim p = Lista_Zamowien(kontrahent)
        Assert.Contains(">" & numer & "<", p.Html)
        Assert.Contains(">Bufor<", p.Html)
        ' The list shows the gross total in "N" format of the test culture, with group separators.
        Assert.Contains(CDec(naglowek("TrN_RazemBrutto")).ToString("N", Przegladarka.PL), p.Wiersz(numer))

        p.Kliknij_W_Wierszu(numer, "P")
        Assert.EndsWith("/Zamowienia_Szczegoly.aspx", p.Url)
        Dim mlotek As String = p.Wiersz("MLOTEK-500"), maska As String = p.Wiersz("MASKA-FFP2")
        ' The pattern needs quantity "2,0" followed by zeros, the net price 34,00, the code and
        ' "Nie" (no substitute), in that order.
        Assert.Matches(">2,0+<.*>34,00<.*>MLOTEK-500<.*>Nie<", mlotek)
        Assert.Matches(">Tak<", maska)
        ' The details page uses plain ToString of the culture, without group separators.
        Assert.Contains(">" & CDec(linie.Rows(1)("TrE_WartoscNetto")).ToString(Przegladarka.PL) & "<", maska)
        Assert.Contains("Brutto razem: " & CDec(naglowek("TrN_RazemBrutto")).ToString(Przegladarka.PL), p.Html)
    End Sub

    ''' <summary>A bare RO header of the contractor, with the state given (1 buffer, 0 approved, -1 cancelled).</summary>
    Private Shared Function Naglowek(ByVal kontrahent As Integer, ByVal nr As Integer, ByVal bufor As Integer) As Integer
        ' Number "RO/<nr>/<contractor id>" is unique per contractor, so list rows can be found by
        ' it.
        Dim numer As String = "RO/" & nr & "/" & kontrahent
        ' Only TrN_Bufor sets the state; the header has no lines.
        Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.TraNag (TrN_Rodzaj, TrN_TypDokumentu, TrN_Bufor, TrN_DDfId, TrN_NumerNr, TrN_NumerString, TrN_NumerPelny, TrN_DataDok, TrN_DataWys, TrN_MagZrdId, TrN_PodmiotTyp, TrN_PodID) " &
            "VALUES (308000, 308, @p0, 1, @p1, @p2, @p3, GETDATE(), GETDATE(), 1, 1, @p4)", bufor, nr, "RO/", numer, kontrahent)
        Return Baza.Wartosc(Baza.Firma, "SELECT TrN_TrNID FROM CDN.TraNag WHERE TrN_NumerPelny = @p0", numer)
    End Function

    <Fact>
    Public Sub Lista_pokazuje_stany_powiazania_i_przyciski_wedlug_stanu()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        Naglowek(kontrahent, 1, 1)
        Dim zatwierdzone As Integer = Naglowek(kontrahent, 2, 0)
        Naglowek(kontrahent, 3, -1)
        ' Linking the approved header to document 1 makes the list show that document's number in
        ' its row.
        Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.TraNagRelacje (TrR_TrNId, TrR_FaId) VALUES (@p0, 1)", zatwierdzone)
        Dim p = Lista_Zamowien(kontrahent)
        Dim bufor As String = p.Wiersz("RO/1/" & kontrahent), zatw As String = p.Wiersz("RO/2/" & kontrahent), anul As String = p.Wiersz("RO/3/" & kontrahent)
        Assert.Contains(">Bufor<", bufor)
        Assert.Contains(">Zatwierdzone<", zatw)
        Assert.Contains(">RO/1/2026<", zatw)
        Assert.Contains(">Anulowane<", anul)
        ' Joins, in row order, the values of the E, P, U and Z buttons in one row.
        Dim przyciski = Function(w As String) String.Join("", Text.RegularExpressions.Regex.Matches(w, "value=""([EPUZ])""").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value))
        ' Only a buffered order gets all four buttons; approved and cancelled ones can only be
        ' viewed.
        Assert.Equal("EPUZ", przyciski(bufor))
        Assert.Equal("P", przyciski(zatw))
        Assert.Equal("P", przyciski(anul))

        ' The customer does not approve: no Z, the notes column shown and the internal ID hidden.
        Dim klient As New Przegladarka()
        klient.Zaloguj("KLIENT", "Klient2026")
        klient.Kliknij("Button_Zamowienia")
        Assert.DoesNotContain("value=""Z""", klient.Html)
        Assert.Contains(">Uwagi<", klient.Html)
        Assert.DoesNotContain(">ID<", klient.Html)
        ' For a customer, Dodaj leads to the price list.
        klient.Kliknij("Button_Dodaj")
        Assert.EndsWith("/Cennik.aspx", klient.Url)
    End Sub

    <Fact>
    Public Sub Lista_liczba_pozycji_sortowanie_i_szukanie_kontrahenta()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        ' 51 headers is one more than the default page of the list shows.
        For nr As Integer = 1 To 51
            Naglowek(kontrahent, nr, 1)
        Next
        Dim p = Lista_Zamowien(kontrahent)
        Dim wiersze = Function() Text.RegularExpressions.Regex.Matches(p.Html, ">RO/(\d+)/" & kontrahent & "<").Cast(Of Text.RegularExpressions.Match).Select(Function(m) CInt(m.Groups(1).Value)).ToList()
        Assert.Equal(50, wiersze().Count)
        ' Value "-1", item $3, lists every order, so all 51 appear.
        p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("RadioButtonList1"), "-1"}}, p.Nazwa("RadioButtonList1") & "$3")
        Assert.Equal(51, wiersze().Count)

        p.Kliknij_Link("Sort$Dokument")
        ' The first click sorts descending, and the asserted order is numeric, 51 down to 1.
        Assert.Equal(Enumerable.Range(1, 51).Reverse(), wiersze())
        p.Kliknij_Link("Sort$Dokument")
        Assert.Equal(Enumerable.Range(1, 51), wiersze())

        Dim kod As String = Baza.Wartosc(Baza.Firma, "SELECT Knt_Kod FROM CDN.Kontrahenci WHERE Knt_KntId = @p0", kontrahent)
        p.Kliknij("Button_Kontrahent_Szukaj", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Kontrahent_Szukaj"), kod.ToLower()}})
        Dim lista = Text.RegularExpressions.Regex.Match(p.Html, "<select[^>]*ListBox1.*?</select>", Text.RegularExpressions.RegexOptions.Singleline).Value
        ' The search by lower-case code leaves exactly one contractor in ListBox1, and it is this
        ' one.
        Assert.Single(Text.RegularExpressions.Regex.Matches(lista, "<option"))
        Assert.Contains("value=""" & kontrahent & """", lista)
    End Sub

    <Fact>
    Public Sub Szczegoly_zapis_terminu_i_uwag_kasowanie_pozycji_i_edycja()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        Dim numer As String = Nowe_Zamowienie(kontrahent, New Object() {2, 1, 0}, New Object() {3, 5, 1})
        Dim p = Lista_Zamowien(kontrahent)
        p.Kliknij_W_Wierszu(numer, "E")
        ' A date the culture cannot read: the page stays and says so, nothing is stored.
        p.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Termin_Rezerwacji"), "15.13.2027"}, {p.Nazwa("TextBox_Opis"), "zgubione"}})
        Assert.EndsWith("/Zamowienia_Szczegoly.aspx", p.Url)
        Assert.Contains("BŁĄD => Zamowienia_Szczegoly (", p.Html)
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.TraNag WHERE TrN_Opis = 'zgubione'")))
        ' An ISO date is accepted, and the quotes inside the description are stored as typed.
        p.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Termin_Rezerwacji"), "2027-01-15"}, {p.Nazwa("TextBox_Opis"), "Pilne, odbiór ""osobisty"""}})
        Assert.EndsWith("/Zamowienia.aspx", p.Url)
        Dim n = Baza.Tabela(Baza.Firma, "SELECT TrN_DataWys, TrN_Opis FROM CDN.TraNag WHERE TrN_NumerPelny = @p0", numer).Rows(0)
        ' Only the date part is compared, since the stored value may carry a time.
        Assert.Equal(New Date(2027, 1, 15), CDate(n("TrN_DataWys")).Date)
        Assert.Equal("Pilne, odbiór ""osobisty""", n("TrN_Opis"))

        p.Kliknij_W_Wierszu(numer, "E")
        ' Deleting the mask line leaves only the hammer: 2 x 34,00 = 68,00 net, plus 23% VAT of
        ' 15,64, gives 83,64 gross.
        p.Kliknij_W_Wierszu("MASKA-FFP2", "U")
        Assert.DoesNotContain("MASKA-FFP2", p.Html)
        Assert.Contains("Brutto razem: 83,64", p.Html)
        ' The header total is updated in the database as well, not only on the page.
        Assert.Equal(83.64D, CDec(Baza.Wartosc(Baza.Firma, "SELECT TrN_RazemBrutto FROM CDN.TraNag WHERE TrN_NumerPelny = @p0", numer)))

        ' E on a line opens the line editor for that line.
        p.Kliknij_W_Wierszu("MLOTEK-500", "E")
        Assert.EndsWith("/Zamowienia_Szczegoly_Edycja.aspx", p.Url)
        Assert.Contains("value=""MLOTEK-500""", p.Html)
        p.Kliknij("Button_Powrot")
        Assert.EndsWith("/Zamowienia_Szczegoly.aspx", p.Url)
    End Sub

    ''' <summary>Types into an AutoPostBack box of the line editor and returns net, VAT, gross as the page shows them.</summary>
    Private Shared Function Wpisz(ByVal p As Przegladarka, ByVal pole As String, ByVal wartosc As String) As String
        ' An AutoPostBack box posts its new value with itself as the event target, which makes the
        ' page recalculate.
        p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa(pole), wartosc}}, p.Nazwa(pole))
        Return String.Join(" / ", {"TextBox_Netto", "TextBox_Vat", "TextBox_Brutto"}.Select(Function(t) p.Wartosc(t).Trim()))
    End Function

    <Fact>
    Public Sub Edycja_pozycji_przelicza_netto_i_brutto_i_zapisuje()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        Dim numer As String = Nowe_Zamowienie(kontrahent, New Object() {2, 1, 0})
        Dim p = Lista_Zamowien(kontrahent)
        p.Kliknij_W_Wierszu(numer, "E")
        p.Kliknij_W_Wierszu("MLOTEK-500", "E")
        ' Net price 34,00, VAT 23: net = quantity x price x (100 - discount) / 100, gross adds VAT.
        Assert.Equal("102,00 / 23,46 / 125,46", Wpisz(p, "TextBox_Ilosc", "3"))
        ' A 10% discount gives 102,00 x 90 / 100 = 91,80 net; VAT 21,114 rounds to 21,11; 91,80 +
        ' 21,11 = 112,91 gross.
        Assert.Equal("91,80 / 21,11 / 112,91", Wpisz(p, "TextBox_Rabat", "10"))
        ' A cleared box counts as 0 (no discount here), the page does not fail.
        Assert.Equal("102,00 / 23,46 / 125,46", Wpisz(p, "TextBox_Rabat", ""))
        Assert.Equal("91,80 / 21,11 / 112,91", Wpisz(p, "TextBox_Rabat", "10"))
        ' Save posts the substitute flag and a line description along with the values typed
        ' earlier.
        p.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{p.Nazwa("CheckBox_Zamiennik"), "on"}, {p.Nazwa("TextBox_Opis"), "z atestem"}})
        Assert.EndsWith("/Zamowienia_Szczegoly.aspx", p.Url)
        Dim linia = Baza.Tabela(Baza.Firma, "SELECT TrE_IloscJM, TrE_Cena0, TrE_Rabat, TrE_WartoscNetto, TrE_TwrOpis, TrN_RazemNetto, " &
            "(SELECT TrA_Wartosc FROM CDN.TraElemAtr WHERE TrA_TrEId = TrE_TrEID AND TrA_Kod = 'ZAMIENNIK') AS Zamiennik " &
            "FROM CDN.TraElem JOIN CDN.TraNag ON TrN_TrNID = TrE_TrNId WHERE TrN_NumerPelny = @p0", numer).Rows(0)
        ' The single line's net equals the header's net, 91,8.
        Assert.Equal({3D, 34D, 10D, 91.8D, 91.8D}, {CDec(linia("TrE_IloscJM")), CDec(linia("TrE_Cena0")), CDec(linia("TrE_Rabat")), CDec(linia("TrE_WartoscNetto")), CDec(linia("TrN_RazemNetto"))})
        Assert.Equal("z atestem", linia("TrE_TwrOpis"))
        ' The editor stores "Tak" in the attribute.
        Assert.Equal("Tak", linia("Zamiennik"))
        Assert.Matches(">Tak<", p.Wiersz("MLOTEK-500"))

        ' A contractor with the gross retail prices (number 1: 49,20 gross): gross = quantity x price, net = gross / 1,23.
        Baza.Wykonaj(Baza.Firma, "UPDATE CDN.Kontrahenci SET Knt_Ceny = 1 WHERE Knt_KntId = @p0", kontrahent)
        Dim brutto As String = Nowe_Zamowienie(kontrahent, New Object() {1, 1, 0})
        p = Lista_Zamowien(kontrahent)
        p.Kliknij_W_Wierszu(brutto, "E")
        p.Kliknij_W_Wierszu("MLOTEK-500", "E")
        ' 2 x 49,20 = 98,40 gross; 98,40 / 1,23 = 80,00 net; VAT is the 18,40 difference.
        Assert.Equal("80,00 / 18,40 / 98,40", Wpisz(p, "TextBox_Ilosc", "2"))
    End Sub

    <Fact>
    Public Sub Zatwierdzenie_wysyla_email_z_polami_i_pozycjami()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        Dim numer As String = Nowe_Zamowienie(kontrahent, New Object() {2, 1, 0}, New Object() {3, 5, 1})
        Dim kod As String = Baza.Wartosc(Baza.Firma, "SELECT Knt_Kod FROM CDN.Kontrahenci WHERE Knt_KntId = @p0", kontrahent)
        ' E-mail sending is switched on only for this test. The finally block sets it to 'False',
        ' not back to any earlier value.
        Baza.Wykonaj(Baza.WWW, "UPDATE WWW_RO_KNF SET WWW_RO_KNF_Wartosc = 'True' WHERE WWW_RO_KNF_Parametr = 'Wysylac_Email'")
        Try
            Dim p = Lista_Zamowien(kontrahent)
            p.Kliknij_W_Wierszu(numer, "Z")
            Assert.Contains("Zatwierdź to zamówienie", p.Html)
            ' The chosen date must appear in the mail subject below.
            p.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Termin_Rezerwacji"), "2027-02-01"}})
            Assert.EndsWith("/Zamowienia.aspx", p.Url)
            Assert.Contains(">Zatwierdzone<", p.Wiersz(numer))
        Finally
            Baza.Wykonaj(Baza.WWW, "UPDATE WWW_RO_KNF SET WWW_RO_KNF_Wartosc = 'False' WHERE WWW_RO_KNF_Parametr = 'Wysylac_Email'")
        End Try
        ' Approval sets TrN_Bufor to 0.
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT TrN_Bufor FROM CDN.TraNag WHERE TrN_NumerPelny = @p0", numer)))

        ' The contractor code is unique, so exactly one mail file should contain it.
        ' SingleOrDefault throws if two do.
        Dim list = IO.Directory.GetFiles("/tmp/JK_WWW_Rezerwacje/mail/new").Select(Function(f) IO.File.ReadAllText(f)).SingleOrDefault(Function(t) t.Contains(kod))
        Assert.NotNull(list)
        Assert.Contains("To: handlowiec@firma.example", list)
        Assert.Contains("Subject: Rezerwacja " & numer & " - " & kod & " (termin 2027-02-01)", list)
        ' The body is quoted-printable in ISO-8859-2.
        Dim bajty As New List(Of Byte)
        ' The body starts at the first blank line. Soft line breaks "=" plus newline are removed
        ' before decoding.
        Dim qp As String = list.Substring(list.IndexOf(vbLf & vbLf)).Replace("=" & vbLf, "")
        For i As Integer = 0 To qp.Length - 1
            ' "=" plus two hex digits becomes one byte, and the loop skips those two digits. Any
            ' other character is taken as its own code.
            If qp(i) = "="c Then bajty.Add(Convert.ToByte(qp.Substring(i + 1, 2), 16)) : i += 2 Else bajty.Add(AscW(qp(i)))
        Next
        ' The bytes are read as ISO-8859-2, so Polish letters in the body compare as text.
        Dim tresc As String = Text.Encoding.GetEncoding("iso-8859-2").GetString(bajty.ToArray())
        ' The hammer line: 2 x 34,00 = 68,00 net.
        Assert.Contains("Kod: MLOTEK-500; Ilość zamawiana: 2,0000; JM: szt.; Cena: 34,00; Wartość Netto: 68,00; Nazwa: Młotek", tresc)
        ' The mask line: 3 x 40,00 = 120,00 net.
        Assert.Contains("Kod: MASKA-FFP2; Ilość zamawiana: 3,0000; JM: opak.; Cena: 40,00; Wartość Netto: 120,00; Nazwa: ", tresc)
    End Sub

    <Fact>
    Public Sub Usuniecie_kasuje_bufor_a_zatwierdzone_anuluje()
        Dim kontrahent As Integer = Nowy_Kontrahent()
        Dim bufor As String = Nowe_Zamowienie(kontrahent, New Object() {1, 1, 0})
        Dim zatwierdzone As String = Nowe_Zamowienie(kontrahent, New Object() {1, 2, 0})
        ' Setting TrN_Bufor to 0 makes the second order an approved one without going through the
        ' page.
        Baza.Wykonaj(Baza.Firma, "UPDATE CDN.TraNag SET TrN_Bufor = 0 WHERE TrN_NumerPelny = @p0", zatwierdzone)
        Dim p = Lista_Zamowien(kontrahent)
        p.Kliknij_W_Wierszu(bufor, "U")
        Assert.Contains("Skasuj to zamówienie", p.Html)
        p.Kliknij("Button_Zapisz")
        ' A buffered order disappears from the list.
        Assert.DoesNotContain(bufor, p.Html)
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.TraNag WHERE TrN_NumerPelny = @p0", bufor)))
        ' No hammer line may be left without a header. This checks the whole table, so the deleted
        ' order's lines must be gone too.
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.TraElem WHERE TrE_TwrKod = 'MLOTEK-500' AND TrE_TrNId NOT IN (SELECT TrN_TrNID FROM CDN.TraNag)")))

        p.Kliknij_W_Wierszu(zatwierdzone, "U")
        p.Kliknij("Button_Zapisz")
        ' An approved order is kept and shown as cancelled, with TrN_Bufor -1.
        Assert.Contains(">Anulowane<", p.Wiersz(zatwierdzone))
        Assert.Equal(-1, CInt(Baza.Wartosc(Baza.Firma, "SELECT TrN_Bufor FROM CDN.TraNag WHERE TrN_NumerPelny = @p0", zatwierdzone)))
    End Sub
End Class
