' Adds a new contractor record. On load, the page sends users without a logged-in user ID to the
' login page, sets which master-page buttons show and stores the current page name in session. On
' save, it queries cdn.Kontrahenci for the entered code without regard to case and stops with a
' validator error if the code exists. Otherwise it logs in automatically, opens a session, fills a
' new record from the text boxes and saves it. It then logs out and either shows the error text or
' redirects to the price list.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data

Public Class Kontrahent_Dodaj
    Inherits System.Web.UI.Page

    Public Sub New()
        ' Stores this page in _GarlaTo_WS_Optima, which the save handler later passes to
        ' _writeFileLOG.
        _GarlaTo_WS_Optima = Me
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session keys are the session ID plus a name. A stored user ID of zero sends the user to
        ' Logowanie.aspx.
        If Session(Session.SessionID.ToString + "Użytkownik_ID") = 0 Then Response.Redirect("Logowanie.aspx")

        '------------------------------------------------------------------------------------
        'NAZWA STRONY
        '------------------------------------------------------------------------------------
        Dim Button_Powrot, Button_KNF, Button_Zamowienia, Button_Rozliczenia, Button_Cennik As Button

        Button_Powrot = Master.FindControl("Button_Powrot")
        Button_Powrot.Visible = True

        Button_Cennik = Master.FindControl("Button_Cennik")
        Button_Cennik.Visible = False

        Button_Zamowienia = Master.FindControl("Button_Zamowienia")
        Button_Zamowienia.Visible = False

        Button_Rozliczenia = Master.FindControl("Button_Rozliczenia")
        Button_Rozliczenia.Visible = False

        Button_KNF = Master.FindControl("Button_KNF")
        Button_KNF.Visible = Session(Session.SessionID.ToString + "Button_KNF")

        Session(Session.SessionID.ToString + "STRONA") = "Kontrahent_Dodaj.aspx"

        Label24.Text = "Dodaj kontrahenta"


        ' The flag is set elsewhere. Clearing it here means the breadcrumb is written only on a
        ' load where it was true.
        If Session(Session.SessionID.ToString + "Kontrahent_Dodaj_Load") = True Then
            Dim Label_Sciezka2 As Label
            Label_Sciezka2 = Master.FindControl("Label_Sciezka2")
            Label_Sciezka2.Text = "Cennik » Dodaj nowego kontrahenta"

            Session(Session.SessionID.ToString + "Kontrahent_Dodaj_Load") = False
        End If
    End Sub

    Protected Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        Dim dt As DataTable
        Dim zapytanie As String

        ' Both sides are upper-cased, so codes that differ only in case count as duplicates.
        ' Quotes are doubled, so the code ab'c becomes 'AB''C'.
        zapytanie = "UPPER(Knt_Kod)='" + TextBox_Knt_Kod.Text.Trim.ToUpper.Replace("'", "''") + "'"
        dt = Tabela_Select_local("Knt_Kod", "cdn.Kontrahenci", zapytanie, "", "FIRMA")

        ' A matching row fails the validator and returns before anything is created.
        If dt.Rows.Count > 0 Then
            CustomValidator1.IsValid = False
            Exit Sub
        Else
            CustomValidator1.IsValid = True
        End If


        Dim _blad As String = ""
        Try
            Dim kontr As CDNHeal.Kontrahenci
            Dim Kontrahent As CDNHeal.Kontrahent

            ' Automatic login has to come before Login.CreateSession, which provides the session
            ' used to create the record.
            JK_CDN_LogowanieAutomatyczne()

            Sesja = Login.CreateSession

            kontr = Sesja.CreateObject("cdn.Kontrahenci")

            Kontrahent = kontr.AddNew
            Kontrahent.Akronim = TextBox_Knt_Kod.Text.Trim
            Kontrahent.Nazwa1 = TextBox_Knt_Nazwa1.Text.Trim
            Kontrahent.Nazwa2 = TextBox_Knt_Nazwa2.Text.Trim
            Kontrahent.Nazwa3 = TextBox_Knt_Nazwa3.Text.Trim
            Kontrahent.NipE = TextBox_Knt_NipE.Text.Trim
            Kontrahent.Adres.Miasto = TextBox_Knt_Miasto.Text.Trim
            Kontrahent.Adres.KodPocztowyZKreska = TextBox_Knt_KodPocztowy.Text.Trim
            Kontrahent.Adres.Ulica = TextBox_Knt_Ulica.Text.Trim
            Kontrahent.Adres.NrDomu = TextBox_Knt_NrDomu.Text.Trim
            Kontrahent.Adres.NrLokalu = TextBox_Knt_NrLokalu.Text.Trim
            Kontrahent.Telefon = TextBox_Knt_Telefon1.Text.Trim
            Kontrahent.Email = TextBox_Knt_Email.Text.Trim
            Kontrahent.Opis = TextBox_Knt_Opis.Text.Trim

            Kontrahent.OpiekunTyp = 8
            Kontrahent.OpiekunID = Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID")

            ' Whatever text Zapis_Sesji returns becomes the error. A non-empty result keeps the
            ' user on this page.
            _blad = Zapis_Sesji()

        Catch ex As Exception
            _blad = "BŁĄD => Dodaj_Kontrahenta (" + ex.Message + ")"
            _writeFileLOG(_blad, _GarlaTo_WS_Optima)
        End Try

        ' Runs after the Try, so logout happens whether saving succeeded or failed; a failure
        ' stays on the page and says so.
        Wylogowanie()
        If _blad <> "" Then
            Label24.Text = _blad
            Exit Sub
        End If

        Session(Session.SessionID.ToString + "Cennik_Load") = True

        ' Unlike the other keys, Platforma_Mobile is read without the session-ID prefix. A value
        ' of 1 selects the mobile price list.
        If Session("Platforma_Mobile") = 1 Then
            Response.Redirect("~/Cennik_Mobile.aspx")
        Else
            Response.Redirect("~/Cennik.aspx")
        End If

    End Sub

End Class
