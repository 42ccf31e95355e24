''' <summary>
''' Master page that frames each page using it with the signed-in user's name, a demo or licence
''' banner, a version footer and navigation buttons. Nearly every session entry is keyed by the
''' session ID followed by a name, but Platforma_Mobile is read without that prefix. Each button
''' writes flags for its destination, such as the matching *_Load entry, and then redirects. The
''' back button picks its destination from the page name stored under STRONA.
''' </summary>
Public Class Mobile_Master
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ' A missing entry gives Nothing, which leaves the label empty rather than failing.
        Label_Zalogowany_Jako.Text = Session(Session.SessionID.ToString + "Użytkownik_Osoba")

        ' The demo flag defaults to True the first time it is missing in a session, so the banner
        ' shows unless other code has stored False under this key.
        If IsNothing(Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")) = True Then Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo") = True

        If Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo") = True Then
            Label_Demo.Visible = True
            Label_Demo.Text = "!!! WERSJA DEMO !!!"
            Label_Demo.ForeColor = Drawing.Color.Red
        Else
            Label_Demo.Visible = False
            ' This branch keeps the label hidden while still filling in its text from the licence
            ' fields.
            Label_Demo.Text = _Licencja_Text_local + " do " + _Licencja_Data_local
            Label_Demo.ForeColor = Drawing.Color.Black
        End If

        HyperLink1.Text = "Copyright © GarlaTo 2016-2020" + " wersja " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
    End Sub

    Protected Sub Button_WYLOGUJ_Click(sender As Object, e As EventArgs) Handles Button_WYLOGUJ.Click
        ' Response.Redirect ends the current response, so nothing after it in a handler runs, and
        ' the same holds for every redirect below.
        Response.Redirect("~/Wylogowano.aspx")
    End Sub

    Protected Sub Button_Cennik_Click(sender As Object, e As EventArgs) Handles Button_Cennik.Click
        ' The destination's own button flag is set False and the other one is restored, here from
        ' Użytkownik_Zamowienia. Button_Zamowienia_Click does the mirror image.
        Session(Session.SessionID.ToString + "Button_Zamowienia") = Session(Session.SessionID.ToString + "Użytkownik_Zamowienia")
        Session(Session.SessionID.ToString + "Button_Cennik") = False

        Session(Session.SessionID.ToString + "Cennik_Load") = True
        ' Only a stored value equal to 1 picks the mobile price list. A missing entry compares as
        ' not equal and falls through to Cennik.aspx.
        If Session("Platforma_Mobile") = 1 Then
            Response.Redirect("~/Cennik_Mobile.aspx")
        Else
            Response.Redirect("~/Cennik.aspx")
        End If
    End Sub

    Protected Sub Button_KNF_Click(sender As Object, e As EventArgs) Handles Button_KNF.Click
        ' While this is False, the back button on OPE_Szczegoly.aspx returns to Knf.aspx instead
        ' of the price list.
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = False
        Session(Session.SessionID.ToString + "Button_Cennik") = True
        Session(Session.SessionID.ToString + "Button_Zamowienia") = Session(Session.SessionID.ToString + "Użytkownik_Zamowienia")
        Session(Session.SessionID.ToString + "Knf_Load") = True

        Response.Redirect("~/Knf.aspx")
    End Sub

    Protected Sub Button_Profil_Click(sender As Object, e As EventArgs) Handles Button_Profil.Click
        ' Setting this True routes the back button on OPE_Szczegoly.aspx to the price list, and
        ' the details page opens for the logged-in user's own ID.
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = True
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Load") = True
        Session(Session.SessionID.ToString + "OPE_Szczegoly_Dodaj") = False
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

        ' STRONA holds the current page name. A value that matches no case leaves the handler
        ' without redirecting, so the postback just re-renders.
        Select Case Session(Session.SessionID.ToString + "STRONA")

            Case "OPE_Szczegoly.aspx"
                If Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = True Then

                    ' Cennik_Load is written before the cleanup, and because its key lacks the
                    ' OPE_Szczegoly_ part, the loop keeps it.
                    Session(Session.SessionID.ToString + "Cennik_Load") = True
                    ' Runs backwards because RemoveAt shifts later entries down. Drops every key
                    ' beginning with the session ID and OPE_Szczegoly_ before leaving the page.
                    For i As Integer = Session.Count - 1 To 0 Step -1
                        ' With session ID abc the prefix is abcOPE_Szczegoly_, which is 17
                        ' characters. abcOPE_Szczegoly_Load matches and is removed, while
                        ' abcKnf_Load does not match.
                        If Mid(Session.Keys(i), 1, Len(Session.SessionID.ToString + "OPE_Szczegoly_")) = Session.SessionID.ToString + "OPE_Szczegoly_" Then Session.RemoveAt(i)
                    Next

                    If Session("Platforma_Mobile") = 1 Then
                        Response.Redirect("~/Cennik_Mobile.aspx")
                    Else
                        Response.Redirect("~/Cennik.aspx")
                    End If
                Else

                    ' This is the same cleanup as above, with Knf_Load as the surviving flag for
                    ' the return to Knf.aspx.
                    Session(Session.SessionID.ToString + "Knf_Load") = True
                    For i As Integer = Session.Count - 1 To 0 Step -1
                        If Mid(Session.Keys(i), 1, Len(Session.SessionID.ToString + "OPE_Szczegoly_")) = Session.SessionID.ToString + "OPE_Szczegoly_" Then Session.RemoveAt(i)
                    Next

                    Response.Redirect("~/Knf.aspx")
                End If

            Case "Zamowienia_Szczegoly.aspx"
                ' The deletion flag is cleared on both exits from the order details page.
                Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = False
                ' When Zamowienia_Szczegoly_Powrot is True the user returns to the order list.
                ' Otherwise the user goes to the price list, mobile or desktop as above.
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


            Case "Zamowienia_Szczegoly_Edycja.aspx"
                ' Leaving the edit page reloads the order details rather than the order list.
                Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True
                Response.Redirect("~/Zamowienia_Szczegoly.aspx")

            Case "Towar_Dodaj.aspx"
                Session(Session.SessionID.ToString + "Cennik_Load") = True
                If Session("Platforma_Mobile") = 1 Then
                    Response.Redirect("~/Cennik_Mobile.aspx")
                Else
                    Response.Redirect("~/Cennik.aspx")
                End If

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
        ' Button_Zamowienia follows the user's Użytkownik_Zamowienia value and Button_Cennik is
        ' set True, as in Button_KNF_Click.
        Session(Session.SessionID.ToString + "Button_Zamowienia") = Session(Session.SessionID.ToString + "Użytkownik_Zamowienia")
        Session(Session.SessionID.ToString + "Button_Cennik") = True
        Session(Session.SessionID.ToString + "Rozliczenia_Load") = True

        Response.Redirect("~/Rozliczenia.aspx")
    End Sub
End Class
