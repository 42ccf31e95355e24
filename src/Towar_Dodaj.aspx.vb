' Adds a new product through the CDNTwrb1 object model for a logged-in user. When a session flag
' is set, the load fills the VAT list from configuration rows and shows one price panel per active
' price definition, storing each definition's number on its label. On save it rejects a duplicate
' code, opens a library session, fills the product from the form, sets prices by matching those
' stored numbers, and saves. The session is then closed, and the user goes back to the mobile or
' desktop price list.
Imports CDNTwrb1
Imports System.Data.OleDb
Imports System.Data
Imports CDNBase
Imports CDNHlmn
Imports CDNHeal
Imports System.Data.SqlClient
Public Class Towar_Dodaj
    Inherits System.Web.UI.Page

    Public Sub New()
        ' Keeps this page in a shared variable, which the save handler's catch block passes to
        ' _writeFileLOG.
        _GarlaTo_WS_Optima = Me
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session keys are prefixed with the session ID, and a user ID of 0 sends the visitor to
        ' the login page.
        If Session(Session.SessionID.ToString & "Użytkownik_ID") = 0 Then
            Response.Redirect("Logowanie.aspx")
        End If

        ' On this page the master shows only the back button, while the KNF button follows a
        ' per-session flag.
        Dim _Button_Powrot As Button = Master.FindControl("Button_Powrot")
        _Button_Powrot.Visible = True

        Dim _Button_Cennik As Button = Master.FindControl("Button_Cennik")
        _Button_Cennik.Visible = False
        Dim _Button_Zamowienia As Button = Master.FindControl("Button_Zamowienia")
        _Button_Zamowienia.Visible = False
        Dim _Button_Rozliczenia As Button = Master.FindControl("Button_Rozliczenia")
        _Button_Rozliczenia.Visible = False
        Dim _Button_KNF As Button = Master.FindControl("Button_KNF")
        _Button_KNF.Visible = Session(Session.SessionID.ToString & "Button_KNF")

        Session(Session.SessionID.ToString & "STRONA") = "Towar_Dodaj.aspx"

        Label24.Text = "Dodaj towar"


        ' The lists are filled only while this flag is True, and it is cleared below. Postbacks
        ' therefore do not rebind the VAT list, which would reset the selection the save handler
        ' reads.
        If Session(Session.SessionID.ToString & "Towar_Dodaj_Load") = True Then

            Dim _Label_Sciezka2 As Label = Master.FindControl("Label_Sciezka2")
            _Label_Sciezka2.Text = "Cennik » Dodaj nowy towar"

            ' The text shown is Kon_Opis. The value is Kon_Wartosc, which the save handler cuts up
            ' by character position.
            DropDownList_VAT.DataSource = Tabela_Select_local("Kon_Opis, Kon_Wartosc", "CDN.Konfig", "(Kon_Numer = 301)", "", "KNF")
            DropDownList_VAT.DataTextField = "Kon_Opis"
            DropDownList_VAT.DataValueField = "Kon_Wartosc"
            DropDownList_VAT.DataBind()

            ' Rows come ordered by DfC_Lp. Only the first seven active definitions get a panel,
            ' and LP is the definition's DfC_Lp, the price number that Save matches.
            Dim Ceny As DataTable = Tabela_Select_local("*", "cdn.defceny", "DfC_Nieaktywna <> 1 or DfC_Nieaktywna  is Null", "DfC_Lp", "FIRMA")
            Dim i As Integer = 0
            For Each wiersz As DataRow In Ceny.Rows
                i = i + 1
                Select Case i
                    Case 1
                        Panel1.Visible = True
                        Label_Cena1.Text = wiersz.Item("DfC_Nazwa")
                        Label_Cena1.Attributes.Add("LP", wiersz.Item("DfC_Lp"))
                    Case 2
                        Panel2.Visible = True
                        Label_Cena2.Text = wiersz.Item("DfC_Nazwa")
                        Label_Cena2.Attributes.Add("LP", wiersz.Item("DfC_Lp"))
                    Case 3
                        Panel3.Visible = True
                        Label_Cena3.Text = wiersz.Item("DfC_Nazwa")
                        Label_Cena3.Attributes.Add("LP", wiersz.Item("DfC_Lp"))
                    Case 4
                        Panel4.Visible = True
                        Label_Cena4.Text = wiersz.Item("DfC_Nazwa")
                        Label_Cena4.Attributes.Add("LP", wiersz.Item("DfC_Lp"))
                    Case 5
                        Panel5.Visible = True
                        Label_Cena5.Text = wiersz.Item("DfC_Nazwa")
                        Label_Cena5.Attributes.Add("LP", wiersz.Item("DfC_Lp"))
                    Case 6
                        Panel6.Visible = True
                        Label_Cena6.Text = wiersz.Item("DfC_Nazwa")
                        Label_Cena6.Attributes.Add("LP", wiersz.Item("DfC_Lp"))
                    Case 7
                        Panel7.Visible = True
                        Label_Cena7.Text = wiersz.Item("DfC_Nazwa")
                        Label_Cena7.Attributes.Add("LP", wiersz.Item("DfC_Lp"))
                End Select

            Next


            ' Panel visibility and label attributes live in view state, so the LP numbers are
            ' still there when the save button posts back.
            Session(Session.SessionID.ToString & "Towar_Dodaj_Load") = False
        End If
    End Sub

    Protected Sub Button_Zapisz_Click(sender As Object, e As System.EventArgs) Handles Button_Zapisz.Click

        ' The duplicate check ignores case, and quotes are doubled for the SQL literal. For
        ' example, the code abc's is looked up as ABC''S.
        Dim Dane_Towaru As DataTable = Tabela_Select_local("Twr_Kod", "cdn.towary", "UPPER(Twr_Kod)='" + TextBox_1.Text.Trim.ToUpper.Replace("'", "''") + "'", "", "FIRMA")

        If Dane_Towaru.Rows.Count > 0 Then
            ' Failing the validator shows its message, and no product is created.
            CustomValidator1.IsValid = False
            Exit Sub
        End If

        CustomValidator1.IsValid = True
        Dim _blad As String = ""
        Try
            ' Logging in and creating the session must happen before CreateObject, which needs
            ' Sesja.
            JK_CDN_LogowanieAutomatyczne()
            Sesja = Login.CreateSession

            Dim Towary As CDNTwrb1.Towary
            Dim Towar As CDNTwrb1.Towar
            Dim Cena As CDNTwrb1.ICena

            Towary = Sesja.CreateObject("cdn.towary")
            Towar = Towary.AddNew

            Towar.Kod = TextBox_1.Text.Trim
            Towar.Nazwa = TextBox_3.Text.Trim
            Towar.JM = DropDownList_JM.SelectedItem.Text.Trim
            ' The rate comes from the first five characters of the VAT value, with the dot swapped
            ' for a comma for a comma-decimal culture. A value starting "23.00" becomes "23,00",
            ' which is 23. The flag is the seventh character.
            Towar.Stawka = CDbl(Mid(DropDownList_VAT.SelectedValue, 1, 5).Replace(".", ","))
            Towar.Flaga = Mid(DropDownList_VAT.SelectedValue, 7, 1)
            ' Purchase VAT uses the same rate and flag as sales VAT.
            Towar.StawkaZak = CDbl(Mid(DropDownList_VAT.SelectedValue, 1, 5).Replace(".", ","))
            Towar.FlagaZak = Mid(DropDownList_VAT.SelectedValue, 7, 1)
            Towar.Opis = TextBox_Opis.Text.Trim

            ' Each price is matched to a text box by the LP price number stored at load time.
            ' Inactive prices are skipped, the same filter the load query used.
            For Each Cena In Towar.Ceny
                If Cena.Nieaktywna <> 1 Then
                    ' A price whose number matches no label keeps the value the library gave it.
                    If Cena.Numer = Label_Cena1.Attributes("LP") Then
                        ' An empty or non-numeric price makes CDbl throw. The catch logs it,
                        ' Zapis_Sesji is skipped and the page shows the error.
                        Cena.Wartosc = CDbl(TextBox_Cena.Text.Replace(".", ","))
                    ElseIf Cena.Numer = Label_Cena2.Attributes("LP") Then
                        Cena.Wartosc = CDbl(TextBox_Cena0.Text.Replace(".", ","))
                    ElseIf Cena.Numer = Label_Cena3.Attributes("LP") Then
                        Cena.Wartosc = CDbl(TextBox1.Text.Replace(".", ","))
                    ElseIf Cena.Numer = Label_Cena4.Attributes("LP") Then
                        Cena.Wartosc = CDbl(TextBox2.Text.Replace(".", ","))
                    ElseIf Cena.Numer = Label_Cena5.Attributes("LP") Then
                        Cena.Wartosc = CDbl(TextBox3.Text.Replace(".", ","))
                    ElseIf Cena.Numer = Label_Cena6.Attributes("LP") Then
                        Cena.Wartosc = CDbl(TextBox4.Text.Replace(".", ","))
                    ElseIf Cena.Numer = Label_Cena7.Attributes("LP") Then
                        Cena.Wartosc = CDbl(TextBox5.Text.Replace(".", ","))
                    End If
                End If
            Next

            ' Zapis_Sesji returns error text, and an empty string means the save succeeded.
            _blad = Zapis_Sesji()

        Catch ex As Exception
            _blad = "BŁĄD => Dodaj_Towar (" & ex.Message & ")"
            _writeFileLOG(_blad, _GarlaTo_WS_Optima)
        End Try
        ' Logout runs on both success and failure; a failure stays on the page and says so.
        Wylogowanie()
        If _blad <> "" Then
            Label24.Text = _blad
            Exit Sub
        End If

        ' Sets the price list's load flag so that page rebuilds its data when it opens.
        Session(Session.SessionID.ToString & "Cennik_Load") = True


        ' This key has no session-ID prefix, unlike the other session keys used here.
        If Session("Platforma_Mobile") = 1 Then
            Response.Redirect("~/Cennik_Mobile.aspx")
        Else
            Response.Redirect("~/Cennik.aspx")
        End If

    End Sub

End Class
