' Logs the user out and shows the logged-out page. On load it picks which message to show, hides
' the master page's navigation controls, then clears the session but keeps the mobile-platform and
' demo values. The login button reads that kept mobile value to choose which login page to open.
Imports System.Web.UI.WebControls

Public Class Wylogowano
    Inherits System.Web.UI.Page

    Protected WithEvents Label2 As Label
    Protected WithEvents Label3 As Label
    Protected WithEvents Button_Logowanie As Button

    Public Sub New()
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Session(Session.SessionID.ToString + "USER_ID") = 0

        Label3.Text = Session(Session.SessionID.ToString + "_Użytkownik_Zablokowany_Text")

        ' The blocked-account flag, read before the session is cleared, makes exactly one of the
        ' two labels visible.
        Label3.Visible = Session(Session.SessionID.ToString + "_Użytkownik_Zablokowany")
        Label2.Visible = Not Session(Session.SessionID.ToString + "_Użytkownik_Zablokowany")

        ' These lookups expect the master page to define controls with these exact IDs.
        Dim Label_Sciezka2 As Label = Master.FindControl("Label_Sciezka2")
        Label_Sciezka2.Text = "Wyloguj"

        Dim Label_Zalogowany_Jako As Label = Master.FindControl("Label_Zalogowany_Jako")
        Label_Zalogowany_Jako.Visible = False
        Dim Button_WYLOGUJ As Button = Master.FindControl("Button_WYLOGUJ")
        Button_WYLOGUJ.Visible = False

        Dim Button_Cennik As Button = Master.FindControl("Button_Cennik")
        Button_Cennik.Visible = False
        Dim Button_KNF As Button = Master.FindControl("Button_KNF")
        Button_KNF.Visible = False

        ' Both values are saved before Session.Clear and written back afterwards, so they survive
        ' logout under the same session ID.
        Dim Demo = Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")
        Dim Platforma_Mobile = Session("Platforma_Mobile")
        Session.Clear()
        Session("Platforma_Mobile") = Platforma_Mobile
        Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo") = Demo

    End Sub

    Protected Sub Button_Logowanie_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Logowanie.Click
        ' Only a value of 1 leads to the mobile login page. Any other value goes to the desktop
        ' login.
        If Session("Platforma_Mobile") = 1 Then
            Response.Redirect("~/Logowanie_Mobile.aspx")
        Else
            Response.Redirect("~/Logowanie.aspx")
        End If
    End Sub
End Class
