' Runs the login page for this application. On every request, postbacks included, Page_Load hides
' the master page's navigation, calls the connection setup routines and GenerujDokumenty's
' Tabele_SQL and Funkcje_SQL. ASP.NET runs Page_Load before the click event, so these are done
' before Button_Logowanie_Click queries JK_Operatorzy. The click handler checks the blocked flag
' and the password, writes one WWW_RO_LOG row for every outcome that reaches a branch, and fills
' the session. It then redirects to Cennik.aspx only when the full success path finishes, and to
' Wylogowano.aspx otherwise. Every session key is the session ID followed by a fixed name, so
' other pages must build keys the same way.
Option Explicit On

Imports System.Data
Imports System.Data.Odbc
Imports System.Net.Mail
Imports System.Drawing
Imports JK_WWW_Rezerwacje.Module1
Imports JK_WWW_Rezerwacje.GenerujDokumenty

#Region "Namespace : JK_WWW_Rezerwacje"
''' -----------------------------------------------------------------------------
''' Project	 : JK_WWW_Rezerwacje
''' Class	 : Logowanie
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Page/Klasa o nazwie Logowanie
''' </summary>
''' -----------------------------------------------------------------------------
#End Region
Partial Public Class Logowanie
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Stores this page instance in _GarlaTo_WS_Optima, which both catch blocks pass to
    ''' _writeFileLOG.
    ''' </summary>
    Public Sub New()
        _GarlaTo_WS_Optima = Me
    End Sub

#Region "Page_Load : Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load"
    ''' <summary>
    ''' There is no IsPostBack check, so all of this repeats on the postback that carries the login
    ''' click.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If any of these master controls is missing, DirectCast gives Nothing and setting
            ' Visible throws. Everything after that line is then skipped, including the connection
            ' setup, and only a log line records it.
            DirectCast(Master.FindControl("Label_Zalogowany_Jako"), Label).Visible = False
            DirectCast(Master.FindControl("Button_WYLOGUJ"), Button).Visible = False
            DirectCast(Master.FindControl("Button_Cennik"), Button).Visible = False
            DirectCast(Master.FindControl("Button_Zamowienia"), Button).Visible = False
            DirectCast(Master.FindControl("Button_KNF"), Button).Visible = False
            DirectCast(Master.FindControl("Button_Profil"), Button).Visible = False

            Ustal_PolaczeniaWWW()

            ' Stores the result of Ustal_PolaczeniaFirmowa under a session-prefixed key, e.g.
            ' SessionID "abc" gives key "abcJK_WWW_Rezerwacje_Demo".
            Session(Session.SessionID.ToString & "JK_WWW_Rezerwacje_Demo") = Ustal_PolaczeniaFirmowa()

            Ustal_PolaczeniaKNF()
            GenerujDokumenty.Tabele_SQL()
            GenerujDokumenty.Funkcje_SQL()

            ' Resets Uzytkownik_Load on every load, so it starts as False before any login
            ' attempt.
            Session(Session.SessionID.ToString & "Uzytkownik_Load") = False
            TextBox_USER_Logowanie.Focus()

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Logowanie Page_Load (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try
    End Sub
#End Region
#Region "Button_Logowanie_Click  : Protected Sub Button_Logowanie_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Logowanie.Click"
    Protected Sub Button_Logowanie_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Logowanie.Click
        ' Default target. Only the last step of the success path changes it.
        Dim strona As String = "~/Wylogowano.aspx"

        Try
            ' Cleared first, so the flag tested below comes from this attempt's Param_1 and not
            ' from an earlier attempt in the same session.
            Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany") = False

            'ODCZYTUJĘ DANE UŻYTKOWNIKA
            Dim vDtUser As DataTable = Tabela_Select_local("*", "JK_Operatorzy", "Aplikacja='JK_WWW_Rezerwacje' and Operator='" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "'", "", "WWW")
            Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany") = vDtUser.Rows(0).Item("Param_1")
            Session(Session.SessionID.ToString & "Button_Profil") = False
            Session(Session.SessionID.ToString & "OPE_Szczegoly_Profil_Powrot") = False

            ' Stays empty if reading the headers throws, because the inner catch ignores the error
            ' and login continues.
            Dim vIP As String = ""
            Try
                Dim visp As String = Context.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
                If String.IsNullOrEmpty(visp) Then
                    vIP = Context.Request.ServerVariables("REMOTE_ADDR")
                Else
                    For Each visps In visp.Split(","c)
                        vIP = vIP & visps.Replace("'", "''") & " # "
                    Next visps
                End If
            Catch ex As Exception
            End Try

            'ZAPISUJĘ LOG Z LOGOWANIA
            If Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany") = False Then
                ' Compares the typed password with what JK_Kr returns for the stored Haslo column
                ' (arguments False and "").
                If TextBox_Haslo_Logowanie.Text <> JK_Kr(vDtUser.Rows(0).Item("Haslo"), False, "") Then ' 22.06.2018

                    ' Failed attempt, logged with WWW_RO_LOG_Poprawne 0. The ID column and table
                    ' name passed after the SQL are the same in all three inserts.
                    Tabela_Insert_local("insert into WWW_RO_LOG (WWW_RO_LOG_Data, WWW_RO_LOG_Login, WWW_RO_LOG_IP, WWW_RO_LOG_Poprawne, WWW_RO_LOG_Wynik) values (getdate(),'" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "','" & vIP & "',0,'Błędne hasło!')", "WWW_RO_LOG_ID", "WWW_RO_LOG", "WWW")

                    ' Resets the identity to neutral values: ID 0, Typ 0, Optima Nothing,
                    ' OperatorID -1, empty e-mail. The blocked branch uses the same set, so pages
                    ' reading these keys see one logged-out state.
                    Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany_Text") = "Błędne hasło użytkownika!"
                    Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany") = True

                    Session(Session.SessionID.ToString & "Użytkownik_ID") = 0
                    Session(Session.SessionID.ToString & "Użytkownik_Typ") = 0
                    Session(Session.SessionID.ToString & "Użytkownik_Optima") = Nothing
                    Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID") = -1
                    Session(Session.SessionID.ToString & "Użytkownik_Email") = ""
                Else
                    Tabela_Insert_local("insert into WWW_RO_LOG (WWW_RO_LOG_Data, WWW_RO_LOG_Login, WWW_RO_LOG_IP, WWW_RO_LOG_Poprawne, WWW_RO_LOG_Wynik) values (getdate(),'" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "','" & vIP & "',1,'Logowanie poprawne!')", "WWW_RO_LOG_ID", "WWW_RO_LOG", "WWW")

                    ' Copies the operator row into the session. ParamT_5, ParamT_8 and ParamT_9
                    ' become the Optima user, operator ID and warehouses, and ParamT_6 becomes the
                    ' column setting.
                    Session(Session.SessionID.ToString & "Użytkownik_ID") = vDtUser.Rows(0).Item("ID")
                    Session(Session.SessionID.ToString & "Użytkownik_Osoba") = vDtUser.Rows(0).Item("Operator")
                    Session(Session.SessionID.ToString & "Użytkownik_Optima") = vDtUser.Rows(0).Item("ParamT_5") & ""
                    Session(Session.SessionID.ToString & "Użytkownik_Kolumny") = vDtUser.Rows(0).Item("ParamT_6") & ""
                    ' Threshold on ParamT_1. Value 3 enables both Button_KNF and
                    ' Button_Handlowiec, 2 enables only Button_Handlowiec, and 1 enables neither.
                    Session(Session.SessionID.ToString & "Button_KNF") = vDtUser.Rows(0).Item("ParamT_1") > 2       '  (2 = SPRZEDAWCA / 3 = KIEROWNIK)
                    Session(Session.SessionID.ToString & "Button_Handlowiec") = vDtUser.Rows(0).Item("ParamT_1") > 1    '  (2 = SPRZEDAWCA / 3 = KIEROWNIK)
                    Session(Session.SessionID.ToString & "Użytkownik_Typ") = vDtUser.Rows(0).Item("ParamT_1") & ""
                    Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID") = vDtUser.Rows(0).Item("ParamT_8") & ""
                    Session(Session.SessionID.ToString & "Użytkownik_Magazyny") = vDtUser.Rows(0).Item("ParamT_9") & ""
                    Session(Session.SessionID.ToString & "Użytkownik_Super_Handlowiec") = JK_Null(vDtUser.Rows(0).Item("Param_2"), False)
                    Session(Session.SessionID.ToString & "Użytkownik_Email") = JK_Null(vDtUser.Rows(0).Item("ParamT_2"), False)
                    Session(Session.SessionID.ToString & "Użytkownik_Zatwierdza") = JK_Null(vDtUser.Rows(0).Item("Param_3"), False)
                    Session(Session.SessionID.ToString & "Użytkownik_Rozliczenia") = JK_Null(vDtUser.Rows(0).Item("Param_6"), False)
                    Session(Session.SessionID.ToString & "Użytkownik_Zamowienia") = JK_Null(vDtUser.Rows(0).Item("Param_4"), False)
                    Session(Session.SessionID.ToString & "Button_Profil") = True
                    Session(Session.SessionID.ToString & "Button_Cennik") = False
                    ' These menu buttons follow the Param_4 and Param_6 permissions read just
                    ' above, while Button_Cennik starts hidden.
                    Session(Session.SessionID.ToString & "Button_Zamowienia") = Session(Session.SessionID.ToString & "Użytkownik_Zamowienia")
                    Session(Session.SessionID.ToString & "Button_Rozliczenia") = Session(Session.SessionID.ToString & "Użytkownik_Rozliczenia")
                    ' Initial price-list state: reload requested and sorted by Twr_Kod ascending.
                    Session(Session.SessionID.ToString & "Cennik_Load") = True
                    Session(Session.SessionID.ToString & "Cennik_SORT") = "Twr_Kod"
                    Session(Session.SessionID.ToString & "Cennik_SORT_Kierunek") = "ASC"

                    ' If the select returns Nothing, the earlier pom__dt_KNF is kept, so the
                    ' Oddaj_KNF calls below read either the fresh WWW_RO_KNF rows or the previous
                    ' ones.
                    pom__dt_KNF = If(Tabela_Select_local("*", "WWW_RO_KNF", "", "", "WWW"), pom__dt_KNF)

                    ' Looks up the warehouse whose symbol is the KNF value Symbol_Magazynu. With
                    ' no match, pom_id_mag_domyslny keeps whatever value it already had.
                    Dim vDT_Mag As DataTable = Tabela_Select_local("Mag_MagId, Mag_Symbol", "cdn.Magazyny", "Mag_Symbol = '" & Oddaj_KNF("Symbol_Magazynu") & "'", "", "Firma")
                    If vDT_Mag.Rows.Count > 0 Then
                        pom_id_mag_domyslny = vDT_Mag.Rows(0).Item("Mag_MagId")
                    End If

                    ' A KNF value counts as True only when it equals "TRUE" after ToUpper, e.g.
                    ' "true" or "True". Any other text, empty included, gives False. The same rule
                    ' applies to the dostawcy and producenci checkboxes.
                    Session(Session.SessionID.ToString & "CheckBox_Grupy_Mozna") = IIf(Oddaj_KNF("CheckBox_Grupy_Mozna").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString & "Cennik_Pokaz_Grupy") = IIf(Oddaj_KNF("CheckBox_Grupy_Domyslnie").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString & "CheckBox_Grupy_Nazwa") = IIf(Oddaj_KNF("CheckBox_Grupy_Nazwa").ToUpper = "TRUE", True, False)

                    ' Stored upper-cased as text, with no conversion.
                    Session(Session.SessionID.ToString & "Grupy_Pokazuj_Od") = Oddaj_KNF("Grupy_Pokazuj_Od").ToUpper

                    Session(Session.SessionID.ToString & "CheckBox_Dostawcy_Mozna") = IIf(Oddaj_KNF("CheckBox_Dostawcy_Mozna").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString & "Cennik_Pokaz_Dostawcow") = IIf(Oddaj_KNF("CheckBox_Dostawcy_Domyslnie").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString & "CheckBox_Dostawcy_Nazwa") = IIf(Oddaj_KNF("CheckBox_Dostawcy_Nazwa").ToUpper = "TRUE", True, False)

                    Session(Session.SessionID.ToString & "CheckBox_Producenci_Mozna") = IIf(Oddaj_KNF("CheckBox_Producenci_Mozna").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString & "Cennik_Pokaz_Producentow") = IIf(Oddaj_KNF("CheckBox_Producenci_Domyslnie").ToUpper = "TRUE", True, False)
                    Session(Session.SessionID.ToString & "CheckBox_Producenci_Nazwa") = IIf(Oddaj_KNF("CheckBox_Producenci_Nazwa").ToUpper = "TRUE", True, False)

                    ' The trimmed KNF code must match a DeA_Kod. With no match, Rows(0) throws and
                    ' the strona assignment below is never reached.
                    Session(Session.SessionID.ToString & "Optima_Kod_Atrybutu_FOTO_DeA_DeAId") = Tabela_Select_local("DeA_DeAId", "CDN.DefAtrybuty", "(DeA_Kod = '" & Oddaj_KNF("Optima_Kod_Atrybutu_FOTO").Trim & "')", "", "FIRMA").Rows(0).Item("DeA_DeAId")

                    ' Set last on purpose: if any lookup above throws, the user still goes to
                    ' Wylogowano, which clears the session values set so far, although the log
                    ' already says the login was correct.
                    strona = "~/Cennik.aspx"

                End If
            Else
                ' A blocked account is logged and refused before the password is compared at all.
                Tabela_Insert_local("insert into WWW_RO_LOG (WWW_RO_LOG_Data, WWW_RO_LOG_Login, WWW_RO_LOG_IP, WWW_RO_LOG_Poprawne, WWW_RO_LOG_Wynik) values (getdate(),'" & TextBox_USER_Logowanie.Text.ToUpper.Replace("'", "''") & "','" & vIP & "',0,'Użytkownik zablokowany!')", "WWW_RO_LOG_ID", "WWW_RO_LOG", "WWW")

                Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany_Text") = "Użytkownik został zablokowany!"
                Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany") = True

                Session(Session.SessionID.ToString & "Użytkownik_ID") = 0
                Session(Session.SessionID.ToString & "Użytkownik_Typ") = 0
                Session(Session.SessionID.ToString & "Użytkownik_Optima") = Nothing
                Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID") = -1
                Session(Session.SessionID.ToString & "Użytkownik_Email") = ""
            End If


        Catch ex As Exception
            ' Any exception marks the session as blocked with the generic message, even when
            ' Param_1 had already been read as not blocked.
            _writeFileLOG("BŁĄD => Button_Logowanie_Click (" & ex.Message & ")", _GarlaTo_WS_Optima)
            Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany_Text") = "Błąd logowania!"
            Session(Session.SessionID.ToString & "_Użytkownik_Zablokowany") = True
        End Try
        ' Redirect sits outside the Try, so every attempt ends here. Any exception, including an
        ' unknown login where Rows(0) of an empty table throws, is logged and leads to the
        ' logged-out page, which then shows "Błąd logowania!", because strona changes only at the
        ' end of the success path.
        Response.Redirect(strona)


    End Sub

#End Region

End Class
