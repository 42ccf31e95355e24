' The master page fills the shared header on every load: the logged-in user, the demo banner, the
' distributor links from application settings and the assembly version. It also holds the
' navigation buttons. Each button handler writes session entries whose keys are the session ID
' followed by a name, then calls Response.Redirect. That call ends the current response, so
' nothing placed after a redirect in a handler runs. The back button picks its target from the
' page name stored under the STRONA key.
Imports System.Drawing
Public Class Site1
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Label_Zalogowany_Jako.Text = Session(Session.SessionID.ToString + "Użytkownik_Osoba")

        ' On the first request of a session no demo flag exists yet, so it is created as True. The
        ' banner then shows unless other code has already stored False under this key.
        If IsNothing(Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")) Then
            Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo") = True
        End If

        If Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo") = True Then
            Label_Demo.Visible = True
            Label_Demo.Text = "!!! WERSJA DEMO !!!"
            Label_Demo.ForeColor = Color.Red
        Else
            Label_Demo.Visible = False
            Label_Demo.Text = _Licencja_Text_local & " do " & _Licencja_Data_local
            Label_Demo.ForeColor = Color.Black
        End If

        HyperLink_Dystrybutor1.Text = My.Settings.dystrybutor1
        HyperLink_Dystrybutor1.NavigateUrl = My.Settings.dystrybutor_link

        HyperLink_Dystrybutor2.Text = My.Settings.dystrybutor2
        HyperLink_Dystrybutor2.NavigateUrl = My.Settings.dystrybutor_link

        ' Reads the version of the assembly that contains this class, which is the web
        ' application's own assembly.
        Label_Wersja.Text = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()

    End Sub

    Protected Sub Button_WYLOGUJ_Click(sender As Object, e As EventArgs) Handles Button_WYLOGUJ.Click
        Response.Redirect("~/Wylogowano.aspx")
    End Sub

    Protected Sub Button_Cennik_Click(sender As Object, e As EventArgs) Handles Button_Cennik.Click
        ' The flag for the page being opened is set to False, while the others are set to True or
        ' copied from the user's stored order setting. Every menu handler below follows this
        ' pattern.
        Session(Session.SessionID.ToString + "Button_Zamowienia") = Session(Session.SessionID.ToString + "Użytkownik_Zamowienia")
        Session(Session.SessionID.ToString + "Button_Cennik") = False
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        ' This key has no session ID prefix, unlike the others. A value of 1 selects the mobile
        ' price list page.
        If Session("Platforma_Mobile") = 1 Then
            Response.Redirect("~/Cennik_Mobile.aspx")
        Else
            Response.Redirect("~/Cennik.aspx")
        End If
    End Sub

    Protected Sub Button_KNF_Click(sender As Object, e As EventArgs) Handles Button_KNF.Click
        ' False here tells the back button on OPE_Szczegoly.aspx to return to Knf.aspx rather than
        ' to the price list.
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = False
        Session(Session.SessionID.ToString + "Button_Cennik") = True
        Session(Session.SessionID.ToString + "Button_Zamowienia") = Session(Session.SessionID.ToString + "Użytkownik_Zamowienia")
        Session(Session.SessionID.ToString + "Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub

    Protected Sub Button_Profil_Click(sender As Object, e As EventArgs) Handles Button_Profil.Click
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = True
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Load") = True
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Dodaj") = False
        ' The profile opens the same details page as the KNF list, but it loads the logged-in
        ' user's own ID. It also sets the return flag to True, so the back button goes to the
        ' price list.
        Session(Session.SessionID.ToString + "OPE_Szczegoly_OSO_ID") = Session(Session.SessionID.ToString + "Użytkownik_ID")
        Response.Redirect("~/OPE_Szczegoly.aspx")
    End Sub

    Protected Sub Button_Zamowienia_Click(sender As Object, e As EventArgs) Handles Button_Zamowienia.Click
        Session(Session.SessionID.ToString + "Button_Zamowienia") = False
        Session(Session.SessionID.ToString + "Button_Cennik") = True
        Session(Session.SessionID.ToString + "Zamowienia_Load") = True
        Response.Redirect("~/Zamowienia.aspx")
    End Sub

    Protected Sub Button_Powrot_Click(sender As Object, e As EventArgs) Handles Button_Powrot.Click
        ' If STRONA holds a page name that is not listed below, no case matches and the click only
        ' posts back.
        Select Case Session(Session.SessionID.ToString + "STRONA")
            Case "OPE_Szczegoly.aspx"
                If Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = True Then
                    Session(Session.SessionID.ToString + "Cennik_Load") = True

                    ' The loop runs backwards because RemoveAt shifts later entries down, and a
                    ' forward loop would skip keys. It removes every entry whose key starts with
                    ' the session ID and OPE_Szczegoly_.
                    For i As Integer = Session.Count - 1 To 0 Step -1
                        ' Mid with start 1 and the prefix length takes the key's first characters.
                        ' For example, with session ID "abc" the prefix is "abcOPE_Szczegoly_", so
                        ' the first 17 characters are compared. A key shorter than the prefix
                        ' comes back whole and cannot match.
                        If Mid(Session.Keys(i), 1, Len(Session.SessionID.ToString + "OPE_Szczegoly_")) = Session.SessionID.ToString + "OPE_Szczegoly_" Then
                            Session.RemoveAt(i)
                        End If
                    Next

                    If Session("Platforma_Mobile") = 1 Then
                        Response.Redirect("~/Cennik_Mobile.aspx")
                    Else
                        Response.Redirect("~/Cennik.aspx")
                    End If

                Else

                    ' This branch does the same cleanup of the details page's entries as the one
                    ' above, but it returns to Knf.aspx.
                    Session(Session.SessionID.ToString + "Knf_Load") = True
                    For i As Integer = Session.Count - 1 To 0 Step -1
                        If Mid(Session.Keys(i), 1, Len(Session.SessionID.ToString + "OPE_Szczegoly_")) = Session.SessionID.ToString + "OPE_Szczegoly_" Then
                            Session.RemoveAt(i)
                        End If
                    Next

                    Response.Redirect("~/Knf.aspx")

                End If

            Case "Zamowienia_Szczegoly.aspx"
                ' The delete flag is cleared before either redirect, so leaving the order details
                ' never carries a pending deletion forward.
                Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = False
                ' Zamowienia_Szczegoly_Powrot decides whether the details page was reached from
                ' the order list (True) or from the price list.
                If Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Powrot") = True Then
                    Session(Session.SessionID.ToString + "Zamowienia_Load") = True
                    Response.Redirect("~/Zamowienia.aspx")
                Else
                    Session(Session.SessionID.ToString + "Cennik_Load") = True

                    If Session("Platforma_Mobile") = 1 Then
                        Response.Redirect("~/Cennik_Mobile.aspx")
                    Else
                        Response.Redirect("~/Cennik.aspx")
                    End If

                End If

            ' Going back from the edit page reopens the order details with the reload flag set.
            Case "Zamowienia_Szczegoly_Edycja.aspx"
                Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True
                Response.Redirect("~/Zamowienia_Szczegoly.aspx")

            Case "Towar_Dodaj.aspx"
                Session(Session.SessionID.ToString + "Cennik_Load") = True
                If Session("Platforma_Mobile") = 1 Then
                    Response.Redirect("~/Cennik_Mobile.aspx")
                Else
                    Response.Redirect("~/Cennik.aspx")
                End If

            ' Going back from adding a contractor behaves the same as going back from adding a
            ' product: it returns to the price list for the current platform.
            Case "Kontrahent_Dodaj.aspx"

                Session(Session.SessionID.ToString + "Cennik_Load") = True
                If Session("Platforma_Mobile") = 1 Then
                    Response.Redirect("~/Cennik_Mobile.aspx")
                Else
                    Response.Redirect("~/Cennik.aspx")
                End If


        End Select
    End Sub

    Protected Sub Button_Rozliczenia_Click(sender As Object, e As EventArgs) Handles Button_Rozliczenia.Click
        Session(Session.SessionID.ToString + "Button_Zamowienia") = Session(Session.SessionID.ToString + "Użytkownik_Zamowienia")
        Session(Session.SessionID.ToString + "Button_Cennik") = True
        Session(Session.SessionID.ToString + "Rozliczenia_Load") = True
        Response.Redirect("~/Rozliczenia.aspx")
    End Sub

End Class
