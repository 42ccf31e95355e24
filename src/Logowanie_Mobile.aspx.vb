Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Login page for the mobile view: every attempt is logged to WWW_RO_LOG, the outcome is kept in
''' Session entries whose keys begin with the session ID, and the browser is then redirected.
''' </summary>
Public Class Logowanie_Mobile
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, including the postback from the login button, so the master page
    ''' controls are hidden again each time; if any DirectCast fails, the remaining steps, including
    ''' the connection setup, are skipped and only a log line is written.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            DirectCast(Master.FindControl("Label_Zalogowany_Jako"), Label).Visible = False

            DirectCast(Master.FindControl("Button_WYLOGUJ"), Button).Visible = False

            DirectCast(Master.FindControl("Button_Cennik"), Button).Visible = False

            DirectCast(Master.FindControl("Button_Zamowienia"), Button).Visible = False

            DirectCast(Master.FindControl("Button_KNF"), Button).Visible = False

            DirectCast(Master.FindControl("Button_Profil"), Button).Visible = False

            Ustal_PolaczeniaWWW()
            ' Stores the value returned by Ustal_PolaczeniaFirmowa under this session's key, set
            ' before Tabele_SQL and Funkcje_SQL run.
            Session(Session.SessionID.ToString() + "JK_WWW_Rezerwacje_Demo") = Ustal_PolaczeniaFirmowa()
            Ustal_PolaczeniaKNF()

            Tabele_SQL()
            Funkcje_SQL()

            ' Sesja.Load
            Session(Session.SessionID.ToString() + "Uzytkownik_Load") = False

            TextBox_USER_Logowanie.Focus()

        Catch ex As Exception

            ' Errors go to _writeFileLOG together with the page instance assigned in the
            ' constructor.
            _writeFileLOG("BŁĄD => Logowanie Page_Load (" & ex.Message & ")", _GarlaTo_WS_Optima)

        End Try

    End Sub

    ''' <summary>
    ''' Checks the typed login and password against JK_Operatorzy, writes a log row, fills the
    ''' user's Session entries and redirects; only a fully successful path leads to Cennik_Mobile.
    ''' </summary>
    Protected Sub Button_Logowanie_Click(sender As Object, e As EventArgs) Handles Button_Logowanie.Click

        ' Default destination, kept for a wrong password, a blocked user and any exception.
        Dim _strona_mobile As String = "~/Wylogowano.aspx"

        Try

            ' Cleared first so that, if the lookup below throws, the catch block alone decides the
            ' final flag value.
            Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany") = False

            Dim _dt As DataTable

            ' The login is upper-cased and single quotes are doubled, so O'NEIL is matched as
            ' O''NEIL inside the literal; an unknown login returns no rows, Rows(0) then throws,
            ' and the user ends in the catch block with "Błąd logowania!".
            _dt = Tabela_Select_local("*", "JK_Operatorzy", "Aplikacja='JK_WWW_Rezerwacje' and Operator='" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "'", "", "WWW")

            ' The block flag is read from Param_1 of the operator row before the password is
            ' checked.
            Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany") = _dt.Rows(0)("Param_1")

            ' Profile flags are reset so a later page does not inherit values from an earlier
            ' login in the same session.
            Session(Session.SessionID.ToString() + "Button_Profil") = False
            Session(Session.SessionID.ToString() + "OPE_Szczegoly_Profil_Powrot") = False

            'zapisz log
            Dim _ipadres As String
            Dim _ipadres_dodatkowe As String
            ' Starts empty so the loop below can append to it; if reading the headers throws, the
            ' log row records an empty IP.
            _ipadres = ""
            'pobierz IP
            Try
                ' X-Forwarded-For is preferred over REMOTE_ADDR; each comma-separated entry is
                ' appended with " # ", so "A, B" becomes "A #  B # " (the space after the comma is
                ' kept).
                _ipadres_dodatkowe = Context.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
                If String.IsNullOrEmpty(_ipadres_dodatkowe) Then
                    _ipadres = Context.Request.ServerVariables("REMOTE_ADDR")
                Else
                    For Each _adres In _ipadres_dodatkowe.Split(",")
                        _ipadres = _ipadres & _adres.Replace("'", "''") & " # "
                    Next
                End If
            Catch ex As Exception
            End Try

            'sprawdź czy użytkowni nie jest zablokowany
            If Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany") = False Then

                'sprawdź czy dane logowania poprawne
                If Not (TextBox_Haslo_Logowanie.Text = JK_Kr(_dt.Rows(0)("Haslo"), False, "")) Then

                    ' Poprawne = 0 marks a failed attempt in the log.
                    Tabela_Insert_local("insert into WWW_RO_LOG (WWW_RO_LOG_Data, WWW_RO_LOG_Login, WWW_RO_LOG_IP, WWW_RO_LOG_Poprawne, WWW_RO_LOG_Wynik)" _
                     & " values (getdate(),'" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "','" & _ipadres & "',0,'Błędne hasło!')", "WWW_RO_LOG_ID", "WWW_RO_LOG", "WWW")

                    Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany_Text") = "Błędne hasło użytkownika!"
                    ' A wrong password sets the block flag only in Session, together with the
                    ' message text, for the page shown after the redirect; nothing is written back
                    ' to JK_Operatorzy.
                    Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany") = True

                    ' The identity entries are reset to neutral values: ID 0, Optima operator -1
                    ' and an empty e-mail.
                    Session(Session.SessionID.ToString() + "Użytkownik_ID") = 0
                    Session(Session.SessionID.ToString() + "Użytkownik_Typ") = 0
                    Session(Session.SessionID.ToString() + "Użytkownik_Optima") = Nothing
                    Session(Session.SessionID.ToString() + "Użytkownik_Optima_OperatorID") = -1
                    Session(Session.SessionID.ToString() + "Użytkownik_Email") = ""

                Else

                    ' Poprawne = 1 marks a successful login.
                    Tabela_Insert_local("insert into WWW_RO_LOG (WWW_RO_LOG_Data, WWW_RO_LOG_Login, WWW_RO_LOG_IP, WWW_RO_LOG_Poprawne, WWW_RO_LOG_Wynik)" _
                     & " values (getdate(),'" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "','" & _ipadres & "',1,'Logowanie poprawne!')", "WWW_RO_LOG_ID", "WWW_RO_LOG", "WWW")

                    Session(Session.SessionID.ToString() + "Użytkownik_ID") = _dt.Rows(0)("ID")
                    Session(Session.SessionID.ToString() + "Użytkownik_Osoba") = _dt.Rows(0)("Operator")
                    Session(Session.SessionID.ToString() + "Użytkownik_Optima") = _dt.Rows(0)("ParamT_5") & ""
                    Session(Session.SessionID.ToString() + "Użytkownik_Kolumny") = _dt.Rows(0)("ParamT_6") & ""
                    ' ParamT_1 holds the user type: 3 enables both Button_KNF and
                    ' Button_Handlowiec, 2 enables only Button_Handlowiec, and 1 enables neither.
                    Session(Session.SessionID.ToString() + "Button_KNF") = _dt.Rows(0)("ParamT_1") > 2
                    Session(Session.SessionID.ToString() + "Button_Handlowiec") = _dt.Rows(0)("ParamT_1") > 1

                    'Typ Usera
                    ' 1 - zwykley
                    ' 2 - handlowiec
                    ' 3 - Administrator
                    Session(Session.SessionID.ToString() + "Użytkownik_Typ") = _dt.Rows(0)("ParamT_1") & ""
                    Session(Session.SessionID.ToString() + "Użytkownik_Optima_OperatorID") = _dt.Rows(0)("ParamT_8") & ""
                    Session(Session.SessionID.ToString() + "Użytkownik_Magazyny") = _dt.Rows(0)("ParamT_9") & ""
                    ' Each optional permission column goes through JK_Null with False as its
                    ' second argument before being stored.
                    Session(Session.SessionID.ToString() + "Użytkownik_Super_Handlowiec") = JK_Null(_dt.Rows(0)("Param_2"), False)
                    Session(Session.SessionID.ToString() + "Użytkownik_Email") = JK_Null(_dt.Rows(0)("ParamT_2"), False)
                    Session(Session.SessionID.ToString() + "Użytkownik_Zatwierdza") = JK_Null(_dt.Rows(0)("Param_3"), False)
                    Session(Session.SessionID.ToString() + "Użytkownik_Rozliczenia") = JK_Null(_dt.Rows(0)("Param_6"), False)
                    Session(Session.SessionID.ToString() + "Użytkownik_Zamowienia") = JK_Null(_dt.Rows(0)("Param_4"), False)

                    Session(Session.SessionID.ToString() + "Button_Profil") = True
                    Session(Session.SessionID.ToString() + "Button_Cennik") = False
                    ' The Orders and Settlements buttons follow the user's own permissions read
                    ' just above.
                    Session(Session.SessionID.ToString() + "Button_Zamowienia") = Session(Session.SessionID.ToString() + "Użytkownik_Zamowienia")
                    Session(Session.SessionID.ToString() + "Button_Rozliczenia") = Session(Session.SessionID.ToString() + "Użytkownik_Rozliczenia")

                    'ustaw indywidualne parametry dostepu cennika dla każdego użytkownia -> poki co z KNF
                    Session(Session.SessionID.ToString() + "Cennik_Load") = True
                    'inicjuj cennik
                    Session(Session.SessionID.ToString() + "Cennik_SORT") = "Twr_Kod"
                    Session(Session.SessionID.ToString() + "Cennik_SORT_Kierunek") = "ASC"

                    ' If the select returns Nothing, If() keeps the previous pom__dt_KNF table, so
                    ' Oddaj_KNF reads older settings instead of failing.
                    pom__dt_KNF = If(Tabela_Select_local("*", "WWW_RO_KNF", "", "", "WWW"), pom__dt_KNF)
                    Dim _dt_mag_domyslny As DataTable = Tabela_Select_local("Mag_MagId, Mag_Symbol", "cdn.Magazyny", "Mag_Symbol = '" & Oddaj_KNF("Symbol_Magazynu") & "'", "", "Firma")
                    ' pom_id_mag_domyslny changes only when the warehouse symbol is found;
                    ' otherwise it keeps whatever value it held before.
                    If _dt_mag_domyslny.Rows.Count > 0 Then pom_id_mag_domyslny = _dt_mag_domyslny.Rows(0)("Mag_MagId")

                    ' Only the text "TRUE", in any letter case, yields True; values such as "1" or
                    ' "yes" yield False.
                    Session(Session.SessionID.ToString() + "CheckBox_Grupy_Mozna") = IIf(Oddaj_KNF("CheckBox_Grupy_Mozna").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString() + "Cennik_Pokaz_Grupy") = IIf(Oddaj_KNF("CheckBox_Grupy_Domyslnie").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString() + "CheckBox_Grupy_Nazwa") = IIf(Oddaj_KNF("CheckBox_Grupy_Nazwa").ToUpper = "TRUE", True, False)
                    ' Stored upper-cased as text, not converted to a Boolean like the neighbouring
                    ' entries.
                    Session(Session.SessionID.ToString() + "Grupy_Pokazuj_Od") = Oddaj_KNF("Grupy_Pokazuj_Od").ToUpper

                    Session(Session.SessionID.ToString() + "CheckBox_Dostawcy_Mozna") = IIf(Oddaj_KNF("CheckBox_Dostawcy_Mozna").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString() + "Cennik_Pokaz_Dostawcow") = IIf(Oddaj_KNF("CheckBox_Dostawcy_Domyslnie").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString() + "CheckBox_Dostawcy_Nazwa") = IIf(Oddaj_KNF("CheckBox_Dostawcy_Nazwa").ToUpper = "TRUE", True, False)

                    Session(Session.SessionID.ToString() + "CheckBox_Producenci_Mozna") = IIf(Oddaj_KNF("CheckBox_Producenci_Mozna").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString() + "Cennik_Pokaz_Producentow") = IIf(Oddaj_KNF("CheckBox_Producenci_Domyslnie").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString() + "CheckBox_Producenci_Nazwa") = IIf(Oddaj_KNF("CheckBox_Producenci_Nazwa").ToUpper = "TRUE", True, False)

                    ' If no attribute matches the configured code, Rows(0) throws; the user is
                    ' then sent to Wylogowano even though the success row has already been logged.
                    Session(Session.SessionID.ToString() + "Optima_Kod_Atrybutu_FOTO_DeA_DeAId") = Tabela_Select_local("DeA_DeAId", "CDN.DefAtrybuty", "(DeA_Kod = '" & Oddaj_KNF("Optima_Kod_Atrybutu_FOTO").Trim & "')", "", "FIRMA").Rows(0)("DeA_DeAId")

                    ' This is the only assignment that changes the destination.
                    _strona_mobile = "~/Cennik_Mobile.aspx"

                End If

            Else

                ' A blocked user is logged with Poprawne = 0 before the password is even checked.
                Tabela_Insert_local("insert into WWW_RO_LOG (WWW_RO_LOG_Data, WWW_RO_LOG_Login, WWW_RO_LOG_IP, WWW_RO_LOG_Poprawne, WWW_RO_LOG_Wynik)" _
                     & " values (getdate(),'" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "','" & _ipadres & "',0,'Użytkownik zablokowany!')", "WWW_RO_LOG_ID", "WWW_RO_LOG", "WWW")

                Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany_Text") = "Użytkownik został zablokowany!"
                ' The flag stays True and the identity entries are reset as for a wrong password,
                ' so the following page treats both cases alike.
                Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany") = True

                Session(Session.SessionID.ToString() + "Użytkownik_ID") = 0
                Session(Session.SessionID.ToString() + "Użytkownik_Typ") = 0
                Session(Session.SessionID.ToString() + "Użytkownik_Optima") = Nothing
                Session(Session.SessionID.ToString() + "Użytkownik_Optima_OperatorID") = -1
                Session(Session.SessionID.ToString() + "Użytkownik_Email") = ""
            End If

        Catch ex As Exception

            _writeFileLOG("BŁĄD => Button_Logowanie_Click (" & ex.Message & ")", _GarlaTo_WS_Optima)
            ' Any exception leaves the session blocked with a generic message, which the redirect
            ' target can display.
            Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany_Text") = "Błąd logowania!"
            Session(Session.SessionID.ToString() + "_Użytkownik_Zablokowany") = True

        End Try

        ' The redirect sits outside the Try, so it runs for every outcome, including after an
        ' exception.
        Response.Redirect(_strona_mobile)

    End Sub

    ''' <summary>
    ''' Assigns this page to _GarlaTo_WS_Optima before any event runs, so the log calls in both
    ''' handlers receive the current instance.
    ''' </summary>
    Public Sub New()
        _GarlaTo_WS_Optima = Me
    End Sub
End Class
