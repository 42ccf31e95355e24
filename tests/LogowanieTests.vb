''' <summary>J1-J7: login (desktop and mobile), logout, the master page, the DEMO state, Dane.asmx, the error log.</summary>
Public Class LogowanieTests

    ''' <summary>
    ''' Takes the newest log row for the login by highest WWW_RO_LOG_ID. Rows(0) throws when the
    ''' login has no row.
    ''' </summary>
    Private Shared Function Ostatni_Wpis_Logu(ByVal login As String) As DataRow
        Return Baza.Tabela(Baza.WWW, "SELECT TOP 1 WWW_RO_LOG_Wynik, WWW_RO_LOG_Poprawne FROM WWW_RO_LOG WHERE WWW_RO_LOG_Login = @p0 ORDER BY WWW_RO_LOG_ID DESC", login).Rows(0)
    End Function

    <Fact>
    Public Sub Poprawne_haslo_prowadzi_do_cennika_i_zapisuje_log()
        Dim p As New Przegladarka()
        ' The login is typed in lower case, yet the page and the log are expected to show
        ' "KIEROWNIK".
        p.Zaloguj("kierownik", "Kier2026")
        Assert.EndsWith("/Cennik.aspx", p.Url)
        Assert.Contains("KIEROWNIK", p.Html)
        Assert.Equal("Logowanie poprawne!", Ostatni_Wpis_Logu("KIEROWNIK")("WWW_RO_LOG_Wynik"))
    End Sub

    <Fact>
    Public Sub Bledne_haslo_i_zablokowany_uzytkownik_koncza_na_wylogowano()
        Dim p As New Przegladarka()
        p.Zaloguj("KLIENT", "zle-haslo")
        Assert.EndsWith("/Wylogowano.aspx", p.Url)
        Assert.Contains("Błędne hasło użytkownika!", p.Html)
        ' The log wording differs from the page's: "Błędne hasło!" against "Błędne hasło
        ' użytkownika!".
        Assert.Equal("Błędne hasło!", Ostatni_Wpis_Logu("KLIENT")("WWW_RO_LOG_Wynik"))

        ' The same browser is reused after the failed login.
        p.Zaloguj("ZABLOKOWANY", "Blok2026")
        Assert.EndsWith("/Wylogowano.aspx", p.Url)
        Assert.Contains("Użytkownik został zablokowany!", p.Html)
    End Sub

    <Fact>
    Public Sub Logowania_naraz_prowadza_do_cennika()
        ' Eight at the same moment: their commands on the program's WWW connection take turns.
        Dim adresy = Enumerable.Range(0, 8).AsParallel().WithDegreeOfParallelism(8).Select(
            Function(i)
                ' Each parallel call has its own browser and so its own session. ToArray waits for
                ' all eight before the checks.
                Dim p As New Przegladarka()
                p.Zaloguj("KLIENT", "Klient2026")
                Return p.Url
            End Function).ToArray()
        Assert.All(adresy, Sub(a) Assert.EndsWith("/Cennik.aspx", a))
    End Sub

    <Fact>
    Public Sub Puste_pola_zatrzymuja_walidatory_w_przegladarce()
        ' This client runs no script, so only the rendered hook and the validators bound to both
        ' boxes can be checked, not a blocked empty submit.
        Dim html As String = New Przegladarka().Otworz("Logowanie.aspx")
        Assert.Contains("if (!window.ValidatorOnSubmit()) return false;", html)
        For Each pole In {"TextBox_USER_Logowanie", "TextBox_Haslo_Logowanie"}
            ' The expected target is the full client id with the ctl00_ContentPlaceHolder1_
            ' prefix. \d allows any one-digit validator number.
            Assert.Matches("RequiredFieldValidator\d\.controltovalidate = ""ctl00_ContentPlaceHolder1_" & pole & """", html)
        Next
    End Sub

    <Fact>
    Public Sub Wylogowanie_czysci_sesje_i_wraca_do_logowania()
        Dim p As New Przegladarka()
        p.Zaloguj("KLIENT", "Klient2026")
        p.Kliknij("Button_WYLOGUJ")
        Assert.EndsWith("/Wylogowano.aspx", p.Url)
        p.Kliknij("Button_Logowanie")
        Assert.EndsWith("/Logowanie.aspx", p.Url)
        ' After logout, opening a page directly must not show the former user's name.
        p.Otworz("Zamowienia.aspx")
        Assert.DoesNotContain("KLIENT", p.Html)
    End Sub

    <Fact>
    Public Sub Wersja_demo_widoczna_bo_serwer_licencji_odmawia()
        Dim p As New Przegladarka()
        ' The banner is expected on the login page without logging in.
        Assert.Contains("!!! WERSJA DEMO !!!", p.Otworz("Logowanie.aspx"))
    End Sub

    <Fact>
    Public Sub Logowanie_mobilne_przez_usluge_prowadzi_do_cennika_mobilnego()
        Dim p As New Przegladarka()
        p.Otworz("Logowanie_Mobile.aspx")
        Assert.Contains("Dane.asmx/SetSessionValue", p.Html)
        Assert.Contains("Platforma_Mobile", p.Html)
        ' The page's script would make this call. The test makes it itself before the click so
        ' that login lands on the mobile price list.
        p.Usluga("SetSessionValue", "{""Name"":""Platforma_Mobile"",""Value"":""1""}")
        p.Kliknij("Button_Logowanie", New Dictionary(Of String, String) From {
            {p.Nazwa("TextBox_USER_Logowanie"), "KLIENT"}, {p.Nazwa("TextBox_Haslo_Logowanie"), "Klient2026"}})
        Assert.EndsWith("/Cennik_Mobile.aspx", p.Url)
        p.Kliknij("Button_WYLOGUJ")
        p.Kliknij("Button_Logowanie")
        ' After logout, the login button leads back to the mobile login page, not Logowanie.aspx.
        Assert.EndsWith("/Logowanie_Mobile.aspx", p.Url)
    End Sub

    <Fact>
    Public Sub Usluga_Dane_pamieta_wartosc_w_sesji()
        Dim p As New Przegladarka()
        ' Opening a page first lets the cookie jar hold the session that the service calls below
        ' share.
        p.Otworz("Logowanie.aspx")
        ' An unknown key gives the script service's wrapper with an empty string: {"d":""}.
        Assert.Equal("{""d"":""""}", p.Usluga("GetSessionValue", "{""Name"":""Test_Klucz""}"))
        p.Usluga("SetSessionValue", "{""Name"":""Test_Klucz"",""Value"":""ąę 42""}")
        ' The non-ASCII value is expected back unchanged.
        Assert.Equal("{""d"":""ąę 42""}", p.Usluga("GetSessionValue", "{""Name"":""Test_Klucz""}"))
        ' A new browser has a new cookie jar, so the key set above is not visible there.
        Assert.Equal("{""d"":""""}", New Przegladarka().Usluga("GetSessionValue", "{""Name"":""Test_Klucz""}"))
    End Sub

    <Fact>
    Public Sub Blad_trafia_do_dziennika_dnia()
        ' The log file is named by today's date with underscores. od is one second before the
        ' test, in a format whose text order matches time order.
        Dim plik As String = "/tmp/JK_WWW_Rezerwacje/Log/" & Format(Now, "yyyy_MM_dd") & ".log"
        Dim od As String = Format(Now.AddSeconds(-1), "yyyy-MM-dd HH:mm:ss")
        Dim p As New Przegladarka()
        ' An unknown user is expected to make the login handler fail on a missing row, which is
        ' the message looked for in the log.
        p.Zaloguj("NIKT_TAKI", "x")
        Assert.EndsWith("/Wylogowano.aspx", p.Url)
        Assert.Contains("Błąd logowania!", p.Html)
        ' The second ";"-separated field of a line is its time. Comparing it as text with od keeps
        ' only lines written since the test began.
        Assert.Contains(IO.File.ReadAllLines(plik), Function(l) l.Contains("BŁĄD => Button_Logowanie_Click (There is no row at position 0.)") AndAlso l.Split(";"c)(1).Trim() >= od)
    End Sub

    <Fact>
    Public Sub Przyciski_mastera_wedlug_uprawnien_i_powrot()
        Dim klient As New Przegladarka()
        klient.Zaloguj("KLIENT", "Klient2026")
        For Each przycisk In {"Button_Zamowienia", "Button_Rozliczenia", "Button_Profil", "Button_WYLOGUJ"}
            ' A name ending in "$" plus the button ID shows that the button was rendered in the
            ' form.
            Assert.Contains("$" & przycisk & """", klient.Html)
        Next
        ' The KNF button is absent for KLIENT and HANDLOWIEC but is clicked for KIEROWNIK below.
        Assert.DoesNotContain("$Button_KNF""", klient.Html)
        Assert.Matches("<a id=""ctl00_HyperLink_Dystrybutor1"" href=""http://vendor.example"">Northwind Systems</a>", klient.Html)
        ' The version label must hold four dot-separated numbers.
        Assert.Matches("Label_Wersja"">\d+\.\d+\.\d+\.\d+<", klient.Html)
        klient.Kliknij("Button_Rozliczenia")
        Assert.EndsWith("/Rozliczenia.aspx", klient.Url)
        klient.Kliknij("Button_Cennik")
        Assert.EndsWith("/Cennik.aspx", klient.Url)

        Dim handlowiec As New Przegladarka()
        handlowiec.Zaloguj("HANDLOWIEC", "Hand2026")
        Assert.DoesNotContain("$Button_KNF""", handlowiec.Html)
        handlowiec.Kliknij("Button_Dodaj_Kontrahenta")
        ' Powrot on the contractor page must return to the price list.
        handlowiec.Kliknij("Button_Powrot")
        Assert.EndsWith("/Cennik.aspx", handlowiec.Url)

        Dim kierownik As New Przegladarka()
        kierownik.Zaloguj("KIEROWNIK", "Kier2026")
        kierownik.Kliknij("Button_KNF")
        Assert.EndsWith("/Knf.aspx", kierownik.Url)
    End Sub
End Class
