Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>J8-J12: the price list (Cennik.aspx, Cennik_Mobile.aspx) on goods, contractors and operators each test makes.</summary>
Public Class CennikTests

    ''' <summary>
    ''' A test's own rows, all named with one unique mark and removed afterwards: contractors kept by
    ''' an Optima operator id nobody else has, goods (codes sort after the sample's), discounts,
    ''' photos, orders and operators (with KLIENT's password, Klient2026).
    ''' </summary>
    Private NotInheritable Class Dane
        Implements IDisposable
        Public ReadOnly Znak As String = "ZZ" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
        Public ReadOnly Opiekun As Integer = New Random().Next(100000, 999999)
        Private Const Kolumny As String = "Twr_Nazwa as [Nazwa], Twr_Kod as [Kod],Twr_JM as [JM],Twr_NumerKat as [Numer kat.],Twr_EAN as [EAN],Cdo as [Cena domyślna],Cde as [Cena detaliczna],Ck as [Cena klienta],cRk as [Cena klienta po rabacie],DOST as [Dostepność],StMag as [Stan.mag.],Z_d as [Zdjęcie]"

        Public Function Kontrahent(ByVal kod As String, ByVal ceny As Integer) As Integer
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_Ceny, Knt_OpiekunTyp, Knt_OpiekunId) VALUES (@p0, @p1, @p2, 8, @p3)", Znak & kod, "Firma " & kod, ceny, Opiekun)
            Return Baza.Wartosc(Baza.Firma, "SELECT Knt_KntId FROM CDN.Kontrahenci WHERE Knt_Kod = @p0", Znak & kod)
        End Function

        ''' <summary>Goods in the group, with supplier and producer, VAT 23, default price number 2; prices Detaliczna (1, gross), Hurtowa 1 (2) and Hurtowa 2 (3).</summary>
        Public Function Towar(ByVal kod As String, ByVal grupa As Integer, ByVal dostawca As Integer, ByVal producent As Integer, ByVal ceny() As Decimal, Optional ByVal opis As String = "") As Integer
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.Towary (Twr_Kod, Twr_Nazwa, Twr_Opis, Twr_EAN, Twr_NumerKat, Twr_Stawka, Twr_TwCNumer, Twr_TwGGIDNumer, Twr_KntId, Twr_PrdID) VALUES (@p0, @p1, @p2, @p3, @p4, 23, 2, @p5, @p6, @p7)",
                Znak & kod, "Towar " & Znak & kod, opis, "590" & Znak & kod, "NK" & kod, grupa, dostawca, producent)
            Dim id As Integer = Baza.Wartosc(Baza.Firma, "SELECT Twr_TwrId FROM CDN.Towary WHERE Twr_Kod = @p0", Znak & kod)
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.TwrGrupy (TwG_GIDTyp, TwG_GIDNumer, TwG_GrOTyp, TwG_GrONumer, TwG_Kod) VALUES (16, @p0, -16, @p1, @p2)", id, grupa, Znak & kod)
            For i As Integer = 0 To ceny.Length - 1
                Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.TwrCeny (TwC_TwrID, TwC_TwCNumer, TwC_Wartosc, TwC_Typ) VALUES (@p0, @p1, @p2, @p3)", id, i + 1, ceny(i), If(i = 0, 2, 1))
            Next
            Return id
        End Function

        ''' <summary>A stock row of the goods in a warehouse (1 MAG, 2 MAG2), dated yesterday unless told.</summary>
        Public Sub Stan(ByVal towar As Integer, ByVal magazyn As Integer, ByVal ilosc As Decimal, ByVal rezerwacje As Decimal, Optional ByVal dni As Integer = -1)
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.TwrIlosci (TwI_TwrId, TwI_MagId, TwI_Data, TwI_Ilosc, TwI_Rezerwacje) VALUES (@p0, @p1, @p2, @p3, @p4)", towar, magazyn, Today.AddDays(dni), ilosc, rezerwacje)
        End Sub

        ''' <summary>A CDN.Rabaty row for the contractor: type 2 on one goods, 13 = dedicated goods; typRabatu 0 percent, 1 fixed price (typCeny 1 net, 2 gross).</summary>
        ''' <summary>K1 with price list 3 and 10 % off goods "-A", K2 with no own prices and a fixed 61,50 gross on it; 10 of "-A" in MAG.</summary>
        Public Sub Dwaj_Kontrahenci(ByRef k1 As Integer, ByRef k2 As Integer, ByRef twr As Integer)
            k1 = Kontrahent("K1", 3)
            k2 = Kontrahent("K2", 0)
            twr = Towar("-A", 101, 4, 1, {123D, 100D, 85.5D})
            Stan(twr, 1, 10, 0)
            Rabat(2, k1, twr, 0, 10)
            Rabat(2, k2, twr, 1, 61.5D, 2)
        End Sub

        Public Sub Rabat(ByVal typ As Integer, ByVal kontrahent As Integer, ByVal towar As Integer, ByVal typRabatu As Integer, ByVal wartosc As Decimal, Optional ByVal typCeny As Integer = 1)
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.Rabaty (Rab_Typ, Rab_PodmiotTyp, Rab_PodmiotId, Rab_TwrId, Rab_TypRabatu, Rab_Rabat, Rab_Cena, Rab_TypCenyNB) VALUES (@p0, 1, @p1, @p2, @p3, @p4, @p5, @p6)",
                typ, kontrahent, towar, typRabatu, If(typRabatu = 0, wartosc, 0D), If(typRabatu = 0, 0D, wartosc), typCeny)
        End Sub

        ''' <summary>A photo (attribute FOTO) of the goods; returns its file name.</summary>
        Public Function Zdjecie(ByVal towar As Integer, ByVal bajty() As Byte, Optional ByVal nr As String = "") As String
            Dim nazwa As String = Znak.ToLower() & "_" & towar & nr
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.DaneBinarne (DAB_NazwaPliku, DAB_Wartosc) VALUES (@p0, @p1)", nazwa, bajty)
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.TwrAtrybuty (TwA_TwrId, TwA_DeAId, TwA_DABID) SELECT @p0, 1, DAB_DABID FROM CDN.DaneBinarne WHERE DAB_NazwaPliku = @p1", towar, nazwa)
            Return nazwa
        End Function

        ''' <summary>An operator of the type (1 customer, 2 salesman) working for the Optima id (ParamT_8) with the warehouses (ParamT_9); returns the login.</summary>
        Public Function Operator_(ByVal nazwa As String, ByVal typ As String, ByVal optimaId As Integer, Optional ByVal magazyny As String = "1,2", Optional ByVal super As Boolean = False) As String
            Baza.Wykonaj(Baza.WWW, "INSERT INTO JK_Operatorzy (Aplikacja, Operator, Haslo, Param_1, ParamT_1, Param_2, Param_3, Param_4, Param_6, ParamT_6, ParamT_8, ParamT_9) " &
                "SELECT Aplikacja, @p0, Haslo, 0, @p1, @p2, 0, 1, 1, @p3, @p4, @p5 FROM JK_Operatorzy WHERE Aplikacja = 'JK_WWW_Rezerwacje' AND Operator = 'KLIENT'",
                Znak & nazwa, typ, super, Kolumny, optimaId.ToString(), magazyny)
            Return Znak & nazwa
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Const Towary As String = "(SELECT Twr_TwrId FROM CDN.Towary WHERE Twr_Kod LIKE @p0)"
            Const Kontrahenci As String = "(SELECT Knt_KntId FROM CDN.Kontrahenci WHERE Knt_Kod LIKE @p0)"
            For Each polecenie In {"DELETE FROM CDN.TwrCeny WHERE TwC_TwrID IN " & Towary, "DELETE FROM CDN.TwrIlosci WHERE TwI_TwrId IN " & Towary,
                             "DELETE FROM CDN.TwrGrupy WHERE TwG_GIDTyp = 16 AND TwG_GIDNumer IN " & Towary,
                             "DELETE FROM CDN.DaneBinarne WHERE DAB_NazwaPliku LIKE @p0", "DELETE FROM CDN.TwrAtrybuty WHERE TwA_TwrId IN " & Towary,
                             "DELETE FROM CDN.Rabaty WHERE Rab_PodmiotId IN " & Kontrahenci, "DELETE FROM CDN.TraNag WHERE TrN_PodID IN " & Kontrahenci,
                             "DELETE FROM CDN.Towary WHERE Twr_Kod LIKE @p0", "DELETE FROM CDN.Kontrahenci WHERE Knt_Kod LIKE @p0"}
                Baza.Wykonaj(Baza.Firma, polecenie, Znak & "%")
            Next
            Baza.Wykonaj(Baza.WWW, "DELETE FROM JK_Operatorzy WHERE Operator LIKE @p0", Znak & "%")
        End Sub
    End Class

    ''' <summary>The rows of a grid (header row first), each as its cells' texts.</summary>
    Private Shared Function Wiersze(ByVal p As Przegladarka, ByVal siatka As String) As List(Of String())
        Dim tabela As String = Regex.Match(p.Html, "<table[^>]*id=""[^""]*_" & siatka & """.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(tabela, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).Select(
            Function(w) Regex.Matches(w.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>", RegexOptions.Singleline).Cast(Of Match).Select(
                Function(k) Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(k.Groups(1).Value, "<[^>]+>", "")), "\s+", " ").Trim()).ToArray()).ToList()
    End Function

    ''' <summary>The cells of the grid's row that holds the goods code, by column header.</summary>
    Private Shared Function Wiersz(ByVal p As Przegladarka, ByVal siatka As String, ByVal kod As String) As Dictionary(Of String, String)
        Dim w = Wiersze(p, siatka)
        Dim kolumna As Integer = Array.IndexOf(w(0), "Kod")
        Dim komorki = w.Single(Function(r) r.Length > kolumna AndAlso r(kolumna) = kod)
        Return w(0).Select(Function(n, i) New KeyValuePair(Of String, String)(n, komorki(i))).ToDictionary(Function(k) k.Key, Function(k) k.Value)
    End Function

    ''' <summary>The goods codes of the list grid GridView1, in order.</summary>
    Private Shared Function Kody(ByVal p As Przegladarka) As String()
        Dim w = Wiersze(p, "GridView1")
        Return w.Skip(1).Select(Function(r) r(Array.IndexOf(w(0), "Kod"))).ToArray()
    End Function

    ''' <summary>The tiles: the text of Label_OpisKaf (EAN and name) and the price of each.</summary>
    Private Shared Function Kafelki(ByVal p As Przegladarka) As String()
        Return Regex.Matches(p.Html, "Label_OpisKaf""[^>]*>\s*(.*?)</textarea>.*?Label_Cena[^>]*>([^<]*)<", RegexOptions.Singleline).Cast(Of Match).Select(
            Function(m) Regex.Replace(WebUtility.HtmlDecode(m.Groups(1).Value), "\s+", " ") & " | " & WebUtility.HtmlDecode(m.Groups(2).Value).Trim()).ToArray()
    End Function

    ''' <summary>The text of a label found by the end of its id.</summary>
    Private Shared Function Etykieta(ByVal p As Przegladarka, ByVal id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(p.Html, "id=""[^""]*_" & id & """[^>]*>([^<]*)<").Groups(1).Value)
    End Function

    ''' <summary>The value of an input found by the end of its name.</summary>
    Private Shared Function Wartosc_Pola(ByVal p As Przegladarka, ByVal id As String) As String
        Dim pole As String = Regex.Match(p.Html, "<input[^>]*name=""[^""]*\$" & id & """[^>]*>").Value
        Return WebUtility.HtmlDecode(Regex.Match(pole, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>Clicks an image button (it posts name.x and name.y), with the given fields.</summary>
    Private Shared Sub Obraz(ByVal p As Przegladarka, ByVal id As String, Optional ByVal pola As Dictionary(Of String, String) = Nothing)
        Dim wszystkie As New Dictionary(Of String, String)
        If pola IsNot Nothing Then wszystkie = New Dictionary(Of String, String)(pola)
        wszystkie(p.Nazwa(id) & ".x") = "1"
        wszystkie(p.Nazwa(id) & ".y") = "1"
        p.Wyslij(wszystkie)
    End Sub

    ''' <summary>A ticked check box (of a CheckBoxList or a tree node) found by the label that follows it, posted with its value as a browser does.</summary>
    Private Shared Function Zaznacz(ByVal p As Przegladarka, ByVal lista As String, ByVal etykieta As String) As Dictionary(Of String, String)
        Dim m = Regex.Match(p.Html, "<input[^>]*name=""([^""]*" & lista & "[^""]*)""[^>]*>(?:(?!<input).)*?" & Regex.Escape(etykieta), RegexOptions.Singleline)
        Assert.True(m.Success, etykieta)
        Dim wartosc = Regex.Match(m.Value, "^<input[^>]*value=""([^""]*)""")
        Return New Dictionary(Of String, String) From {{m.Groups(1).Value, If(wartosc.Success, wartosc.Groups(1).Value, "on")}}
    End Function

    Private Shared Sub Szukaj(ByVal p As Przegladarka, ByVal tekst As String)
        p.Kliknij("Button_Szukaj", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Szukaj"), tekst}})
    End Sub

    <Fact>
    Public Sub Cennik_liczy_ceny_stany_dostepnosc_opis_i_zdjecie_towaru()
        Using d As New Dane()
            Dim knt As Integer = d.Kontrahent("K", 3)
            Dim twr As Integer = d.Towar("-A", 101, 4, 1, {123D, 100D, 85.5D}, "Opis testowy " & d.Znak)
            d.Stan(twr, 1, 30, 5)
            d.Stan(twr, 1, 999, 0, 1)
            d.Stan(twr, 2, 70, 0)
            d.Rabat(2, knt, twr, 0, 10)
            d.Rabat(13, knt, twr, 0, 0)
            Dim zdjecie As String = d.Zdjecie(twr, {&HFF, &HD8, 1, 2, 3, &HFF, &HD9})
            d.Zdjecie(twr, {&HFF, &HD8, 4, &HFF, &HD9}, "_2")
            d.Stan(d.Towar("-B", 101, 4, 1, {123D, 100D, 85.5D}), 1, 3, 0)
            Dim p As New Przegladarka()
            p.Zaloguj(d.Operator_("O", "1", knt, "2,1"), "Klient2026")
            Assert.EndsWith("/Cennik.aspx", p.Url)

            ' Web.config's Czy_Kafelki = Tak: tiles first, with the EAN, name, price after discount
            ' (B has none: 0 %, its contractor price) and photo.
            Szukaj(p, d.Znak)
            Assert.Equal({"590" & d.Znak & "-A Towar " & d.Znak & "-A | 76,95", "590" & d.Znak & "-B Towar " & d.Znak & "-B | 85,50"}, Kafelki(p))
            Assert.Contains("src=""Zdjecia\" & zdjecie & ".jpg""", p.Html)
            ' A has two photos: the arrow between them has an id of its own.
            Assert.Empty(Regex.Matches(p.Html, " id=""([^""]+)""").Cast(Of Match).GroupBy(Function(m) m.Groups(1).Value).Where(Function(g) g.Count() > 1))

            p.Kliknij("Button_Lista")
            Assert.DoesNotContain("GridViewProduktyKafelki1", p.Html)
            Dim w = Wiersz(p, "GridView1", d.Znak & "-A")
            ' Cdo: default price number 2 = 100,00; Cde: Detaliczna = 123,00; Ck: the contractor's own
            ' number 3 = 85,50; cRk: 10% off that = 76,95. ParamT_9 "2,1": MAG2 is the main warehouse.
            ' MAG: 30 - 5 reserved = 25 (tomorrow's 999 not yet), in the 5-50 band; MAG2: 70, above it.
            Assert.Equal("100,00", w("Cena domyślna"))
            Assert.Equal("123,00", w("Cena detaliczna"))
            Assert.Equal("85,50", w("Cena klienta"))
            Assert.Equal("76,95", w("Cena klienta po rabacie"))
            Assert.Equal("70,0000", w("Mag.gł. MAG2"))
            Assert.Equal("25,0000", w("Mag. MAG"))
            Assert.Equal("dużo", w("Dost.gł. MAG2"))
            Assert.Equal("średnio", w("Dost. MAG"))
            Assert.Equal("Opis towaru:Opis testowy " & d.Znak, w("Opis"))
            ' B: 3 in MAG, below the band, shows the count as the SQL text; none in MAG2.
            Dim b = Wiersz(p, "GridView1", d.Znak & "-B")
            Assert.Equal({"85,50", "0,0000", "3,0000", "brak", "3.0000"}, {b("Cena klienta po rabacie"), b("Mag.gł. MAG2"), b("Mag. MAG"), b("Dost.gł. MAG2"), b("Dost. MAG")})
            Assert.Contains("src=""Zdjecia\" & zdjecie & ".jpg""", p.Wiersz(d.Znak & "-A"))
            Using http As New Net.Http.HttpClient()
                Assert.Equal(New Byte() {&HFF, &HD8, 1, 2, 3, &HFF, &HD9}, http.GetByteArrayAsync(Przegladarka.Adres & "Zdjecia/" & zdjecie & ".jpg").Result)
            End Using
            ' The dedicated goods (Rab_Typ 13 of the operator's contractor) in GridView2.
            Assert.Equal("76,95", Wiersz(p, "GridView2", d.Znak & "-A")("Cena klienta po rabacie"))
            Assert.Equal(2, Wiersze(p, "GridView2").Count)

            p.Kliknij("Button_Kafelki")
            Assert.Equal(2, Kafelki(p).Length)
            Assert.DoesNotContain("_GridView1""", p.Html)
        End Using
    End Sub

    <Fact>
    Public Sub Szukanie_zerowe_stany_liczba_pozycji_i_sortowanie()
        Using d As New Dane()
            Dim knt As Integer = d.Kontrahent("K", 0)
            For i As Integer = 0 To 50
                Dim twr As Integer = d.Towar("-" & i.ToString("00"), 101, 4, 1, {12.3D, 10D})
                If i = 0 Then d.Stan(twr, 1, 10, 0)
            Next
            Dim p As New Przegladarka()
            p.Zaloguj(d.Operator_("O", "1", knt), "Klient2026")
            Szukaj(p, d.Znak)
            ' The search text stays in the box, so a later postback (here the list button) keeps it.
            Assert.Equal(d.Znak, Wartosc_Pola(p, "TextBox_Szukaj"))
            p.Kliknij("Button_Lista")
            Assert.Equal({d.Znak & "-00"}, Kody(p))

            p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("CheckBox1"), "on"}}, p.Nazwa("CheckBox1"))
            Assert.Equal(Enumerable.Range(0, 50).Select(Function(i) d.Znak & "-" & i.ToString("00")), Kody(p))
            p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("RadioButtonList1"), "-1"}}, p.Nazwa("RadioButtonList1"))
            Assert.Equal(51, Kody(p).Length)

            ' Sorted by Twr_Kod ascending since the login: the header reverses it, a second click restores it.
            p.Wyslij(New Dictionary(Of String, String) From {{"__EVENTARGUMENT", "Sort$Kod"}}, "ctl00$ContentPlaceHolder1$GridView1")
            Assert.Equal(d.Znak & "-50", Kody(p).First())
            p.Wyslij(New Dictionary(Of String, String) From {{"__EVENTARGUMENT", "Sort$Kod"}}, "ctl00$ContentPlaceHolder1$GridView1")
            Assert.Equal(d.Znak & "-00", Kody(p).First())
            Assert.Equal(d.Znak & "-50", Kody(p).Last())
        End Using
    End Sub

    <Fact>
    Public Sub Filtry_grup_dostawcow_i_producentow_zawezaja_liste()
        Dim zapas As New Przegladarka()
        Using d As New Dane()
            Dim knt As Integer = d.Kontrahent("K", 0)
            Dim a As Integer = d.Towar("-A", 101, 4, 1, {12.3D, 10D})
            Dim b As Integer = d.Towar("-B", 102, 5, 2, {12.3D, 10D})
            d.Stan(a, 1, 10, 0)
            d.Stan(b, 1, 10, 0)
            Dim login As String = d.Operator_("O", "1", knt)
            zapas.Zaloguj(login, "Klient2026")
            Dim p As New Przegladarka()
            p.Zaloguj(login, "Klient2026")
            p.Kliknij("Button_Lista")
            Szukaj(p, d.Znak)
            Dim oba = {d.Znak & "-A", d.Znak & "-B"}
            Assert.Equal(oba, Kody(p))
            Try
                ' The tree starts below Grupy_Pokazuj_Od (100): its children are the top nodes.
                Assert.Contains(">[NARZĘDZIA] Narzędzia ręczne<", p.Html)
                Obraz(p, "ImageButton_Grupy_Odswiez", Zaznacz(p, "TreeView_Grupy_cs", "[CHEMIA]"))
                Assert.Equal({d.Znak & "-B"}, Kody(p))
                Assert.Matches("cs_\d+"" type=""checkbox"" checked=""checked"" /><a[^>]*>\[CHEMIA\]", p.Html)
                ' CHEMIA is under the second top node; a new search text keeps it.
                p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Szukaj"), d.Znak & "-"}}, p.Nazwa("TextBox_Szukaj"))
                Assert.Equal({d.Znak & "-B"}, Kody(p))
                Obraz(p, "ImageButton_Grupy_Zaznacz")
                Assert.Equal(oba, Kody(p))
                Assert.Equal(3, Regex.Matches(p.Html, "TreeView_Grupy_cs_\d+"" type=""checkbox"" checked").Count)
                Obraz(p, "ImageButton_Grupy_Odznacz")
                Assert.Equal(oba, Kody(p))
                Assert.DoesNotContain("type=""checkbox"" checked=""checked"" /><a", p.Html)

                ' The supplier ids are stored in quotes; the list must still come (it threw before).
                Obraz(p, "ImageButton_Dostawcy_Odswiez", Zaznacz(p, "CheckBoxList_Dostawcy", "[DOST-NARZ]"))
                Assert.Equal({d.Znak & "-A"}, Kody(p))
                Obraz(p, "ImageButton_Dostawcy_Zaznacz")
                Assert.Equal(oba, Kody(p))
                Obraz(p, "ImageButton_Dostawcy_Odznacz")

                Obraz(p, "ImageButton_Producenci_Odswiez", Zaznacz(p, "CheckBoxList_Producenci", "[CHEMOS]"))
                Assert.Equal({d.Znak & "-B"}, Kody(p))
                Obraz(p, "ImageButtonProducenci_Zaznacz")
                Assert.Equal(oba, Kody(p))
                Obraz(p, "ImageButton_Producenci_Odznacz")
                Assert.Equal(oba, Kody(p))
            Finally
                ' The chosen filters are shared by every session: clear them from the spare session.
                For Each przycisk In {"ImageButton_Dostawcy_Odznacz", "ImageButton_Producenci_Odznacz", "ImageButton_Grupy_Odznacz"}
                    Obraz(zapas, przycisk)
                Next
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Handlowiec_wybiera_kontrahenta_co_zmienia_ceny_i_zamyka_zamowienie()
        Using d As New Dane()
            Dim k1, k2, twr As Integer
            d.Dwaj_Kontrahenci(k1, k2, twr)
            Dim numer As String = "RO/7/" & d.Znak
            Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.TraNag (TrN_Bufor, TrN_DDfId, TrN_NumerNr, TrN_NumerString, TrN_NumerPelny, TrN_MagZrdId, TrN_PodID) VALUES (1, 1, 7, 'RO/', @p0, 1, @p1)", numer, k1)
            Dim p As New Przegladarka()
            p.Zaloguj(d.Operator_("H", "2", d.Opiekun), "Klient2026")
            Assert.Contains("(pracujesz w trybie HANDLOWCA)", p.Html)
            Dim opcje = Function() Regex.Matches(p.Html, "<option[^>]*>\[([^\]]*)\]").Cast(Of Match).Select(Function(m) m.Groups(1).Value).OrderBy(Function(k) k).ToArray()
            Assert.Equal({d.Znak & "K1", d.Znak & "K2"}, opcje())
            p.Kliknij("Button_Lista")
            Szukaj(p, d.Znak)
            Dim wybierz = Sub(k As Integer) p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("ListBox1"), k.ToString()}}, p.Nazwa("ListBox1"))

            ' K1's own price number 3: Ck 85,50, 10% off it 76,95. An order of K1 opened from the
            ' order list becomes the current one.
            wybierz(k1)
            Dim w = Wiersz(p, "GridView1", d.Znak & "-A")
            Assert.Equal("85,50", w("Cena klienta"))
            Assert.Equal("76,95", w("Cena klienta po rabacie"))
            p.Kliknij("Button_Zamowienia")
            p.Kliknij_W_Wierszu(numer, "E")
            p.Kliknij("Button_Powrot")
            p.Kliknij("Button_Cennik")
            Assert.Contains("value=""Dodaj do zamówienia (" & numer & ")""", p.Html)

            ' Picking K2 closes that order. K2 has no price number of its own: Ck is the default
            ' price 100,00; its fixed gross price 61,50 is 61,50 - 61,50 * 23 / 123 = 50,00 net.
            wybierz(k2)
            Assert.DoesNotContain("Dodaj do zamówienia", p.Html)
            w = Wiersz(p, "GridView1", d.Znak & "-A")
            Assert.Equal("100,00", w("Cena klienta"))
            Assert.Equal("50,00", w("Cena klienta po rabacie"))

            p.Kliknij("Button_Kontrahent_Szukaj", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Kontrahent_Szukaj"), d.Znak & "K1"}})
            Assert.Equal({d.Znak & "K1"}, opcje())
            Assert.Equal("76,95", Wiersz(p, "GridView1", d.Znak & "-A")("Cena klienta po rabacie"))

            p.Kliknij("Button_Dodaj_Kontrahenta")
            Assert.EndsWith("/Kontrahent_Dodaj.aspx", p.Url)
            p.Kliknij("Button_Powrot")
            p.Kliknij("Button_Dodaj_Towar")
            Assert.EndsWith("/Towar_Dodaj.aspx", p.Url)

            ' The super salesman (Param_2) sees every contractor, not only those he keeps.
            Dim s As New Przegladarka()
            s.Zaloguj(d.Operator_("S", "2", d.Opiekun + 1, super:=True), "Klient2026")
            Assert.Contains("(pracujesz w trybie  SUPER HANDLOWCA)", s.Html)
            Assert.Contains(">[GAMMA] GAMMA Budownictwo", s.Html)
            Assert.Contains(">[" & d.Znak & "K1]", s.Html)
        End Using
    End Sub

    <Fact>
    Public Sub Kafelek_plus_i_minus_zmieniaja_ilosc_i_koszyk_nie_ponizej_zera()
        Using d As New Dane()
            Dim knt As Integer = d.Kontrahent("K", 3)
            Dim twr As Integer = d.Towar("-A", 101, 4, 1, {123D, 100D, 85.5D})
            d.Stan(twr, 1, 10, 0)
            d.Rabat(2, knt, twr, 0, 10)
            d.Stan(d.Towar("-B", 101, 4, 1, {123D, 100D, 85.5D}), 1, 10, 0)
            Dim p As New Przegladarka()
            p.Zaloguj(d.Operator_("O", "1", knt), "Klient2026")
            Szukaj(p, d.Znak)
            Dim stan = Function() Wartosc_Pola(p, "txtRow") & " " & Etykieta(p, "Label_KoszykKafelki") & " " & Etykieta(p, "Label_KoszykKafelki0")
            Assert.Equal("0 0 0", stan())
            ' The tile's price is the price after discount, 76,95.
            For Each krok In {"btn2|1 1 76,95", "btn2|2 2 153,9", "btn1|1 1 76,95", "btn1|0 0 0", "btn1|0 0 0"}
                p.Kliknij(krok.Split("|"c)(0))
                Assert.Equal(krok.Split("|"c)(1), stan())
            Next
            ' The count stays with its goods when a new search puts other goods on that tile.
            p.Kliknij("btn2")
            Szukaj(p, d.Znak & "-B")
            Assert.Equal("0", Wartosc_Pola(p, "txtRow"))
            Szukaj(p, d.Znak)
            Assert.Equal("1", Wartosc_Pola(p, "txtRow"))
        End Using
    End Sub

    <Fact>
    Public Sub Klienci_naraz_widza_kazdy_swoje_ceny()
        Using d As New Dane()
            Dim k1, k2, twr As Integer
            d.Dwaj_Kontrahenci(k1, k2, twr)
            Dim klienci = {d.Operator_("O1", "1", k1), d.Operator_("O2", "1", k2)}.Select(
                Function(login)
                    Dim p As New Przegladarka()
                    p.Zaloguj(login, "Klient2026")
                    Szukaj(p, d.Znak)
                    Return p
                End Function).ToArray()
            ' Both rebuild their tiles at the same time, ten times each: every page shows its own
            ' contractor's price (each page builds its list in a table of its own).
            Dim widziane = {New HashSet(Of String), New HashSet(Of String)}
            Dim watki = Enumerable.Range(0, 2).Select(Function(n) New Threading.Thread(
                Sub()
                    For i As Integer = 1 To 10
                        klienci(n).Kliknij("Button_Kafelki")
                        widziane(n).UnionWith(Kafelki(klienci(n)))
                    Next
                End Sub)).ToArray()
            For Each w In watki : w.Start() : Next
            For Each w In watki : w.Join() : Next
            Assert.Equal({"590" & d.Znak & "-A Towar " & d.Znak & "-A | 76,95"}, widziane(0))
            Assert.Equal({"590" & d.Znak & "-A Towar " & d.Znak & "-A | 50,00"}, widziane(1))
        End Using
    End Sub

    ''' <summary>Logs in on the mobile login page, marked mobile through the web service as its script does.</summary>
    Private Shared Function Mobilnie(ByVal login As String) As Przegladarka
        Dim p As New Przegladarka()
        p.Otworz("Logowanie_Mobile.aspx")
        p.Usluga("SetSessionValue", "{""Name"":""Platforma_Mobile"",""Value"":""1""}")
        p.Kliknij("Button_Logowanie", New Dictionary(Of String, String) From {
            {p.Nazwa("TextBox_USER_Logowanie"), login}, {p.Nazwa("TextBox_Haslo_Logowanie"), "Klient2026"}})
        Assert.EndsWith("/Cennik_Mobile.aspx", p.Url)
        Return p
    End Function

    <Fact>
    Public Sub Cennik_mobilny_szuka_filtruje_liczy_koszyk_i_jest_celem_powrotow()
        Dim zapas As New Przegladarka()
        Using d As New Dane()
            Dim knt As Integer = d.Kontrahent("K", 3)
            Dim twr As Integer = d.Towar("-A", 101, 4, 1, {123D, 100D, 85.5D})
            d.Stan(twr, 1, 10, 0)
            d.Rabat(2, knt, twr, 0, 10)
            Dim zdjecie As String = d.Zdjecie(twr, {1, 2, 3})
            d.Stan(d.Towar("-B", 101, 4, 1, {123D, 100D, 85.5D}), 1, 10, 0)
            Dim login As String = d.Operator_("O", "1", knt)
            zapas.Zaloguj(login, "Klient2026")
            Dim p = Mobilnie(login)
            Szukaj(p, d.Znak)
            Assert.Equal({"590" & d.Znak & "-A Towar " & d.Znak & "-A | 76,95", "590" & d.Znak & "-B Towar " & d.Znak & "-B | 85,50"}, Kafelki(p))
            Assert.Contains("src=""Zdjecia\" & zdjecie & ".jpg""", p.Html)
            Assert.Equal(d.Znak, Wartosc_Pola(p, "TextBox_Szukaj"))
            p.Kliknij("btn2")
            Assert.Equal("1 76,95", Etykieta(p, "Label_KoszykKafelki") & " " & Etykieta(p, "Label_KoszykKafelki0"))
            Szukaj(p, d.Znak & "-B")
            Assert.Equal("0", Wartosc_Pola(p, "txtRow"))
            Szukaj(p, d.Znak)
            Assert.Equal("1", Wartosc_Pola(p, "txtRow"))
            Try
                Obraz(p, "ImageButton_Dostawcy_Odswiez", Zaznacz(p, "CheckBoxList_Dostawcy", "[DOST-CHEM]"))
                Assert.Empty(Kafelki(p))
                Obraz(p, "ImageButton_Dostawcy_Odznacz")
                Assert.Equal(2, Kafelki(p).Length)
            Finally
                Obraz(zapas, "ImageButton_Dostawcy_Odznacz")
            End Try

            ' Every way back to the price list leads to the mobile one.
            p.Kliknij("Button_Zamowienia")
            Assert.EndsWith("/Zamowienia.aspx", p.Url)
            p.Kliknij("Button_Cennik")
            Assert.EndsWith("/Cennik_Mobile.aspx", p.Url)
            p.Kliknij("Button_Zamowienia")
            p.Kliknij("Button_Dodaj")
            Assert.EndsWith("/Cennik_Mobile.aspx", p.Url)
        End Using
    End Sub

    <Fact>
    Public Sub Cennik_mobilny_handlowca_zmienia_ceny_z_kontrahentem()
        Using d As New Dane()
            Dim k1, k2, twr As Integer
            d.Dwaj_Kontrahenci(k1, k2, twr)
            Dim p = Mobilnie(d.Operator_("H", "2", d.Opiekun))
            Szukaj(p, d.Znak)
            p.Kliknij("Button_Kontrahent_Szukaj", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Kontrahent_Szukaj"), d.Znak & "K2"}})
            Assert.EndsWith("| 50,00", Kafelki(p).Single())
            p.Kliknij("Button_Kontrahent_Szukaj", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Kontrahent_Szukaj"), ""}})
            p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("ListBox1"), k1.ToString()}}, p.Nazwa("ListBox1"))
            Assert.EndsWith("| 76,95", Kafelki(p).Single())
            p.Kliknij("Button_Dodaj_Towar")
            Assert.EndsWith("/Towar_Dodaj.aspx", p.Url)
            p.Kliknij("Button_Powrot")
            Assert.EndsWith("/Cennik_Mobile.aspx", p.Url)
        End Using
    End Sub

    <Fact>
    Public Sub Cennik_mobilny_z_samymi_grupami_pokazuje_drzewo()
        Using d As New Dane()
            Dim login As String = d.Operator_("O", "1", d.Kontrahent("K", 0))
            Baza.Wykonaj(Baza.WWW, "UPDATE WWW_RO_KNF SET WWW_RO_KNF_Wartosc = 'False' WHERE WWW_RO_KNF_Parametr IN ('CheckBox_Dostawcy_Mozna', 'CheckBox_Producenci_Mozna')")
            Try
                Assert.Contains(">[CHEMIA] Chemia budowlana<", Mobilnie(login).Html)
            Finally
                Baza.Wykonaj(Baza.WWW, "UPDATE WWW_RO_KNF SET WWW_RO_KNF_Wartosc = 'True' WHERE WWW_RO_KNF_Parametr IN ('CheckBox_Dostawcy_Mozna', 'CheckBox_Producenci_Mozna')")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Handlowiec_bez_kontrahentow_widzi_ceny_kontrahenta_swojego_id()
        Using d As New Dane()
            ' Nobody is kept by the salesman's Optima id, which is a contractor's with price number 3.
            Dim knt As Integer = d.Kontrahent("K", 3)
            d.Stan(d.Towar("-A", 101, 4, 1, {123D, 100D, 85.5D}), 1, 10, 0)
            Dim p As New Przegladarka()
            p.Zaloguj(d.Operator_("H", "2", knt), "Klient2026")
            p.Kliknij("Button_Lista")
            Szukaj(p, d.Znak)
            Assert.Equal("85,50", Wiersz(p, "GridView1", d.Znak & "-A")("Cena klienta"))
        End Using
    End Sub
End Class
