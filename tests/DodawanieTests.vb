''' <summary>J22-J23: a contractor and goods added from the price list, saved through the ERP's API.</summary>
Public Class DodawanieTests

    ''' <summary>
    ''' Builds a code unlikely to clash with rows left by earlier runs: the prefix plus the first 8
    ''' hex digits of a new GUID in upper case, so "K" gives "K" followed by 8 characters. The tests
    ''' write real rows, so fixed codes would collide on the second run.
    ''' </summary>
    Private Shared Function Unikalny(ByVal przedrostek As String) As String
        Return przedrostek & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    End Function

    ''' <summary>The options of a list box or drop-down list on the page.</summary>
    Private Shared Function Opcje(ByVal p As Przegladarka, ByVal id As String) As String
        ' Takes the first select whose name ends in "$" plus the id, lazily up to its closing tag,
        ' with Singleline so options on several lines are included. When there is no such select
        ' it returns an empty string, so the Contains checks on it fail rather than throw.
        Return Text.RegularExpressions.Regex.Match(p.Html, "<select[^>]*name=""[^""]*\$" & id & """.*?</select>", Text.RegularExpressions.RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub Kontrahent_zapisany_przez_api_trafia_na_listy_handlowca_a_duplikat_odrzucony()
        Dim p As New Przegladarka()
        p.Zaloguj("HANDLOWIEC", "Hand2026")
        p.Kliknij("Button_Dodaj_Kontrahenta")
        Assert.EndsWith("/Kontrahent_Dodaj.aspx", p.Url)
        ' The lower-case code "alfa" is expected to be refused as a duplicate of the existing
        ' contractor.
        p.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Knt_Kod"), "alfa"}, {p.Nazwa("TextBox_Knt_Nazwa1"), "Druga Alfa"}})
        Assert.EndsWith("/Kontrahent_Dodaj.aspx", p.Url)
        Assert.Matches("<span[^>]*CustomValidator1""[^>]*>Kontrahent o takim kodzie już istnieje!", p.Html)
        ' The validator's span must hold the message and must not be hidden with display:none, so
        ' the message is actually shown and not only rendered.
        Assert.DoesNotMatch("CustomValidator1""[^>]*display:none", p.Html)
        ' The database is checked too, so a save that showed the error but still wrote a row fails
        ' here.
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.Kontrahenci WHERE Knt_Nazwa1 = 'Druga Alfa'")))

        Dim kod As String = Unikalny("K")
        ' Keys are control IDs without the page prefix. Each ID minus "TextBox_" is also the
        ' column checked below, so a field added here needs a matching Kontrahenci column.
        Dim pola As New Dictionary(Of String, String) From {
            {"TextBox_Knt_Kod", kod}, {"TextBox_Knt_Nazwa1", "Hurtownia Żuraw"}, {"TextBox_Knt_Nazwa2", "Sp. z o.o."}, {"TextBox_Knt_Nazwa3", "Oddział 2"},
            {"TextBox_Knt_NipE", "525-000-00-00"}, {"TextBox_Knt_Miasto", "Łódź"}, {"TextBox_Knt_KodPocztowy", "90-001"}, {"TextBox_Knt_Ulica", "Piotrkowska"},
            {"TextBox_Knt_NrDomu", "12"}, {"TextBox_Knt_NrLokalu", "3"}, {"TextBox_Knt_Telefon1", "42 000 00 00"}, {"TextBox_Knt_Email", "zuraw@klient.example"}, {"TextBox_Knt_Opis", "nowy"}}
        ' Nazwa resolves full form names from the page currently loaded, so the conversion must
        ' happen while the add page is still shown, before the click.
        p.Kliknij("Button_Zapisz", pola.ToDictionary(Function(x) p.Nazwa(x.Key), Function(x) x.Value))
        Assert.EndsWith("/Cennik.aspx", p.Url)
        ' Rows(0) throws if the save wrote nothing under the new code.
        Dim k = Baza.Tabela(Baza.Firma, "SELECT * FROM CDN.Kontrahenci WHERE Knt_Kod = @p0", kod).Rows(0)
        For Each pole In pola
            ' For example, "TextBox_Knt_Miasto" checks that Knt_Miasto holds "Łódź", so the Polish
            ' letters must come through the form post unchanged.
            Assert.Equal(pole.Value, k(pole.Key.Replace("TextBox_", "")))
        Next
        ' The keeper pair expected for the HANDLOWIEC login is type 8 and id 1.
        Assert.Equal({8, 1}, {CInt(k("Knt_OpiekunTyp")), CInt(k("Knt_OpiekunId"))})

        Dim id As String = k("Knt_KntId").ToString()
        ' The new contractor's id must appear as an option of ListBox1 on the price list, then on
        ' the orders page and the settlements page.
        Assert.Contains("value=""" & id & """", Opcje(p, "ListBox1"))
        p.Kliknij("Button_Zamowienia")
        Assert.Contains("value=""" & id & """", Opcje(p, "ListBox1"))
        p.Kliknij("Button_Rozliczenia")
        Assert.Contains("value=""" & id & """", Opcje(p, "ListBox1"))

        ' A salesman with no Optima operator id: the API refuses the keeper, the page stays and says so.
        Dim bez As String = Unikalny("BEZ")
        ' Copies the HANDLOWIEC row under the new name, keeping the application and password so
        ' the same login works, while Param_1 and ParamT_8 are cleared.
        Baza.Wykonaj(Baza.WWW, "INSERT INTO JK_Operatorzy (Aplikacja, Operator, Haslo, Param_1, ParamT_1, ParamT_6, ParamT_8) " &
            "SELECT Aplikacja, @p0, Haslo, 0, ParamT_1, ParamT_6, '' FROM JK_Operatorzy WHERE Operator = 'HANDLOWIEC'", bez)
        ' Finally deletes the temporary operator even when an assertion fails.
        Try
            ' A second browser has its own cookie jar, so this session shares nothing with
            ' HANDLOWIEC's.
            Dim h As New Przegladarka()
            h.Zaloguj(bez, "Hand2026")
            h.Otworz("Kontrahent_Dodaj.aspx")
            Dim kod2 As String = Unikalny("K")
            h.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{h.Nazwa("TextBox_Knt_Kod"), kod2}, {h.Nazwa("TextBox_Knt_Nazwa1"), "Bez opiekuna"}})
            Assert.EndsWith("/Kontrahent_Dodaj.aspx", h.Url)
            Assert.Contains("BŁĄD => Dodaj_Kontrahenta (", h.Html)
            Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.Kontrahenci WHERE Knt_Kod = @p0", kod2)))
        Finally
            Baza.Wykonaj(Baza.WWW, "DELETE FROM JK_Operatorzy WHERE Operator = @p0", bez)
        End Try
    End Sub

    <Fact>
    Public Sub Towar_z_cenami_i_vat_trafia_do_cennika_a_duplikat_i_zla_cena_nie()
        Dim p As New Przegladarka()
        p.Zaloguj("HANDLOWIEC", "Hand2026")
        p.Kliknij("Button_Dodaj_Towar")
        Assert.EndsWith("/Towar_Dodaj.aspx", p.Url)
        ' VAT option values carry the rate with two decimals and a trailing " 2", e.g. "08.00 2"
        ' for 8%. That value is what is posted below.
        Dim vat As String = Opcje(p, "DropDownList_VAT")
        Assert.Contains("value=""23.00 2"">23%<", vat)
        Assert.Contains("value=""08.00 2"">8%<", vat)
        ' Price boxes are labelled by price definitions: Detaliczna and Hurtowa 2 are offered,
        ' Zakupu is not.
        Assert.Contains(">Detaliczna<", p.Html)
        Assert.Contains(">Hurtowa 2<", p.Html)
        Assert.DoesNotContain(">Zakupu<", p.Html)

        ' "mlotek-500" is expected to exist already. TextBox_1 is the code and TextBox_3 the name.
        p.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_1"), "mlotek-500"}, {p.Nazwa("TextBox_3"), "Drugi młotek"}})
        Assert.Matches("<span[^>]*CustomValidator1""[^>]*>Towar o takim kodzie już istnieje!", p.Html)
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.Towary WHERE Twr_Nazwa = 'Drugi młotek'")))

        Dim kod As String = Unikalny("TW")
        ' TextBox_Cena, TextBox_Cena0 and TextBox1 are expected as price numbers 1, 2 and 3.
        ' "54,00" uses a comma and "38.5" a dot; both are expected to be stored as 54 and 38.5.
        Dim ceny As New Dictionary(Of String, String) From {{p.Nazwa("TextBox_1"), kod}, {p.Nazwa("TextBox_3"), "Wiertło " & kod}, {p.Nazwa("DropDownList_JM"), "kg"},
            {p.Nazwa("DropDownList_VAT"), "08.00 2"}, {p.Nazwa("TextBox_Opis"), "opis"}, {p.Nazwa("TextBox_Cena"), "54,00"}, {p.Nazwa("TextBox_Cena0"), "abc"}, {p.Nazwa("TextBox1"), "38.5"}}
        p.Kliknij("Button_Zapisz", ceny)
        ' The price "abc" is refused: the page stays and says so, nothing is written.
        Assert.EndsWith("/Towar_Dodaj.aspx", p.Url)
        Assert.Contains("BŁĄD => Dodaj_Towar (", p.Html)
        Assert.Equal(0, CInt(Baza.Wartosc(Baza.Firma, "SELECT COUNT(*) FROM CDN.Towary WHERE Twr_Kod = @p0", kod)))

        ' The page stayed on Towar_Dodaj.aspx after the refusal, so the same names still resolve,
        ' and only the bad price is replaced.
        ceny(p.Nazwa("TextBox_Cena0")) = "40"
        p.Kliknij("Button_Zapisz", ceny)
        Assert.EndsWith("/Cennik.aspx", p.Url)
        ' Posting "08.00 2" is expected to store 8 in both Twr_Stawka and Twr_StawkaZak and 2 in
        ' Twr_Flaga.
        Dim t = Baza.Tabela(Baza.Firma, "SELECT Twr_TwrId, Twr_JM, Twr_Stawka, Twr_Flaga, Twr_StawkaZak, Twr_Opis FROM CDN.Towary WHERE Twr_Kod = @p0", kod).Rows(0)
        Assert.Equal({"kg", "opis"}, {CStr(t("Twr_JM")), CStr(t("Twr_Opis"))})
        Assert.Equal({8D, 2D, 8D}, {CDec(t("Twr_Stawka")), CDec(t("Twr_Flaga")), CDec(t("Twr_StawkaZak"))})
        ' Only numbers below 4 are read, in order, so the rows map to the three boxes: 54, 40,
        ' 38.5.
        Dim zapisane = Baza.Tabela(Baza.Firma, "SELECT TwC_TwCNumer, TwC_Wartosc FROM CDN.TwrCeny WHERE TwC_TwrID = @p0 AND TwC_TwCNumer < 4 ORDER BY TwC_TwCNumer", t("Twr_TwrId"))
        Assert.Equal({54D, 40D, 38.5D}, zapisane.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("TwC_Wartosc"))))

        ' New goods have no stock: the price list shows them with "show zero stock".
        p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("CheckBox1"), "on"}}, p.Nazwa("CheckBox1"))
        ' The unique code as the search text finds the new goods.
        p.Kliknij("Button_Szukaj", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_Szukaj"), kod}})
        Assert.Contains("Wiertło " & kod, p.Html)
        ' The tile's price is the contractor's (ALFA: own prices, number 3) after its discount (none).
        Assert.Matches("Label_Cena_0"">38,50<", p.Html)
    End Sub

    <Fact>
    Public Sub Towar_ceny_trafiaja_pod_swoje_numery_gdy_pierwsza_definicja_jest_nieaktywna()
        ' Changes a definition that other tests read. The tests run one after another, and Finally
        ' restores it.
        Baza.Wykonaj(Baza.Firma, "UPDATE CDN.DefCeny SET DfC_Nieaktywna = 1 WHERE DfC_Lp = 1")
        Try
            Dim p As New Przegladarka()
            p.Zaloguj("HANDLOWIEC", "Hand2026")
            p.Kliknij("Button_Dodaj_Towar")
            ' The first two boxes are now Hurtowa 1 (price number 2) and Hurtowa 2 (number 3).
            Assert.DoesNotContain(">Detaliczna<", p.Html)
            Dim kod As String = Unikalny("TW")
            ' With definition 1 inactive, 10 and 20 must be saved as price numbers 2 and 3, not 1
            ' and 2.
            p.Kliknij("Button_Zapisz", New Dictionary(Of String, String) From {{p.Nazwa("TextBox_1"), kod}, {p.Nazwa("TextBox_3"), "Towar " & kod}, {p.Nazwa("TextBox_Cena"), "10"}, {p.Nazwa("TextBox_Cena0"), "20"}})
            Assert.EndsWith("/Cennik.aspx", p.Url)
            ' The new id is not known, so this joins through Towary by code. Ordering gives 10
            ' then 20.
            Dim zapisane = Baza.Tabela(Baza.Firma, "SELECT TwC_Wartosc FROM CDN.TwrCeny JOIN CDN.Towary ON Twr_TwrId = TwC_TwrID WHERE Twr_Kod = @p0 AND TwC_TwCNumer IN (2, 3) ORDER BY TwC_TwCNumer", kod)
            Assert.Equal({10D, 20D}, zapisane.Rows.Cast(Of DataRow).Select(Function(r) CDec(r("TwC_Wartosc"))))
        Finally
            Baza.Wykonaj(Baza.Firma, "UPDATE CDN.DefCeny SET DfC_Nieaktywna = 0 WHERE DfC_Lp = 1")
        End Try
    End Sub
End Class
