''' <summary>
''' Edits one order line. On first arrival the page reads the line from CDN.TraElem into text boxes.
''' It recalculates net, VAT and gross as the user changes quantity, price or discount, and on save
''' writes the values back through the CDN document objects. Page_Load, the handlers and the save
''' routine share state only through session keys prefixed with the session ID: the line ID, the
''' order's full number, the load flag and the line's TrE_TypNB. The fields are filled only if the
''' load flag is True when the page is reached, and Page_Load clears it so postbacks keep the user's
''' edits.
''' </summary>
Public Class Zamowienia_Szczegoly_Edycja
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim Button_KNF As Button
        Dim Button_Zamowienia As Button
        Dim Button_Cennik As Button
        Dim Button_Rozliczenia As Button
        Dim Button_Powrot As Button
        Dim Label_Sciezka2 As Label

        ' A stored user ID of 0 means no one is logged in, and a missing key also compares equal
        ' to 0. Response.Redirect ends the request, so the master-page lookups below run only for
        ' a logged-in user.
        If Session(Session.SessionID.ToString & "Użytkownik_ID") = 0 Then
            Response.Redirect("Logowanie.aspx")
        End If

        Button_Powrot = Master.FindControl("Button_Powrot")
        Button_Powrot.Visible = True

        Button_Cennik = Master.FindControl("Button_Cennik")
        Button_Cennik.Visible = False

        Button_Zamowienia = Master.FindControl("Button_Zamowienia")
        Button_Zamowienia.Visible = False

        Button_Rozliczenia = Master.FindControl("Button_Rozliczenia")
        Button_Rozliczenia.Visible = False

        Button_KNF = Master.FindControl("Button_KNF")
        ' KNF button visibility comes from a session flag, unlike the other buttons, which are
        ' fixed here.
        Button_KNF.Visible = Session(Session.SessionID.ToString & "Button_KNF")

        Session(Session.SessionID.ToString & "STRONA") = "Zamowienia_Szczegoly_Edycja.aspx"

        Label24.Text = "POZYCJA ZAMÓWIENIA"

        ' The flag is cleared after loading, so later postbacks from the text boxes or the save
        ' button do not overwrite what the user typed.
        If Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_Load") = True Then
            Label_Sciezka2 = Master.FindControl("Label_Sciezka2")
            Label_Sciezka2.Text = "Zamówienie » Szczegóły » Edycja pozycji"
            Label1.Text = Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_Numer_Zamowienia")
            ' Despite its key name, this session value is the line's TrE_TrEID; the save handler
            ' matches element IDs against the same value.
            wczytaj_pozycje(Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zamowienie_ID"))

            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_Load") = False
        End If
    End Sub

    ''' <summary>
    ''' Fills the form from the CDN.TraElem row with the given TrE_TrEID and stores that row's
    ''' TrE_TypNB in session for the recalculation handlers. The two subqueries return the code and
    ''' value of the attribute named by My.Settings.Atrybut_Zamiennika, or an empty string when the
    ''' line has no such attribute, so the checkbox test never sees DBNull.
    ''' </summary>
    Private Sub wczytaj_pozycje(ByVal ID_pozycji As String)

        Dim Tabela As DataTable
        Dim kolumny, tabele, where As String


        kolumny = "  TrE_IloscJM as [Zamawiam],TrE_TypNB, TrE_Stawka, TrE_CenaT as [Cena], TrE_TwrKod as [Kod], TrE_TwrNazwa as [Nazwa] " & _
                        ", TrE_Jm as [JM] " & _
                        ", TrE_TwrEAN as [EAN]" & _
                        ", TrE_Rabat as [Rabat]" & _
                        ", TrE_WartoscNetto as [Netto]" & _
                        ", TrE_WartoscBrutto - TrE_WartoscNetto as [VAT]" & _
                        ", TrE_WartoscBrutto as [Brutto]" & _
                        ", TrE_TwrOpis as [Uwagi]" & _
                        ", TrE_TrEID as [ID]" & _
                       ", " & _
                       " (isnull( (select top(1) TrA_Kod from cdn.TraElemAtr where TrA_TrEId = TrE_TrEID and TrA_Kod = '" & My.Settings.Atrybut_Zamiennika & "' ) ,'') ) as  TrE_Atr1_Kod " & _
                       ", " & _
                        "(isnull( (select top(1) TrA_Wartosc from cdn.TraElemAtr  where TrA_TrEId = TrE_TrEID and TrA_Kod = '" & My.Settings.Atrybut_Zamiennika & "' ) ,'') ) as  TrE_Atr1_Wartosc  "

        tabele = "CDN.TraElem "


        ' Single quotes in the ID are doubled so the value stays inside the SQL string literal.
        where = "   TrE_TrEID = '" & Replace(ID_pozycji, "'", "''") & "'"


        Tabela = Tabela_Select_local(kolumny, tabele, where, "", "Firma")

        If Tabela.Rows.Count > 0 Then
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_TrE_TypNB") = Tabela.Rows(0).Item("TrE_TypNB")
            TextBox_1.Text = Tabela.Rows(0).Item("Kod")
            TextBox_2.Text = Tabela.Rows(0).Item("EAN")
            TextBox_3.Text = Tabela.Rows(0).Item("Nazwa")
            ' Quantity, price, VAT rate and discount are shown with dots instead of commas, and
            ' every handler and the save code swap them back before using them as numbers. The
            ' net, VAT and gross boxes keep the values' default text.
            TextBox_Ilosc.Text = Tabela.Rows(0).Item("Zamawiam").ToString().Replace(",", ".")
            TextBox_5.Text = Tabela.Rows(0).Item("JM")
            TextBox_Cena.Text = Tabela.Rows(0).Item("Cena").ToString().Replace(",", ".")
            TextBox_StawkaVAT.Text = Tabela.Rows(0).Item("TrE_Stawka").ToString().Replace(",", ".")
            TextBox_Rabat.Text = Tabela.Rows(0).Item("Rabat").ToString().Replace(",", ".")
            TextBox_Netto.Text = Tabela.Rows(0).Item("Netto")
            TextBox_Vat.Text = Tabela.Rows(0).Item("VAT")
            TextBox_Brutto.Text = Tabela.Rows(0).Item("Brutto")

            CheckBox_Zamiennik.Checked = False
            ' The checkbox is ticked only when the attribute exists and its value reads TAK in any
            ' letter case; an empty code from the subquery leaves it unticked.
            If Tabela.Rows(0).Item("TrE_Atr1_Kod").ToString().Trim().ToUpper() = My.Settings.Atrybut_Zamiennika.Trim().ToUpper() Then
                CheckBox_Zamiennik.Checked = IIf(Tabela.Rows(0).Item("TrE_Atr1_Wartosc").ToString().Trim().ToUpper() = "TAK", True, False)
            End If

            TextBox_Opis.Text = Tabela.Rows(0).Item("Uwagi")
        Else
            ' With no matching row the form is blanked and TrE_TypNB defaults to 1, so the
            ' handlers treat the price as net. The save button is hidden so nothing can be
            ' written.
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_TrE_TypNB") = 1
            TextBox_1.Text = ""
            TextBox_2.Text = ""
            TextBox_3.Text = ""
            TextBox_Ilosc.Text = ""
            TextBox_StawkaVAT.Text = ""
            TextBox_5.Text = ""
            TextBox_Cena.Text = ""
            TextBox_Rabat.Text = ""
            TextBox_Netto.Text = ""
            TextBox_Vat.Text = ""
            TextBox_Brutto.Text = ""
            CheckBox_Zamiennik.Checked = False
            TextBox_Opis.Text = ""
            Button_Zapisz.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Opens a CDN session, finds the order document by its full number and the line by its ID,
    ''' then copies quantity, price, discount and description onto it before calling Zapis_Sesji.
    ''' Any failure is written to the log. The user is still logged out and sent back to the details
    ''' page.
    ''' </summary>
    Protected Sub Button_Zapisz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Zapisz.Click
        Try

            JK_CDN_LogowanieAutomatyczne()
            Sesja = Login.CreateSession

            Dim dokument As CDNHlmn.IDokumentHaMag
            Dim dokumenty As CDNHlmn.DokumentyHaMag

            dokumenty = Sesja.CreateObject("CDN.DokumentyHaMag", Nothing)
            ' The collection is indexed with a filter expression on TrN_NumerPelny, with quotes
            ' doubled as in the SQL query.
            dokument = dokumenty("TrN_NumerPelny='" & Replace(CStr(Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_Numer_Zamowienia")), "'", "''") & "'")

            Dim elementy As CDNBase.ICollection
            Dim element As CDNHlmn.ElementHaMag

            elementy = dokument.Elementy

            For Each element In elementy
                If element.ID = Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zamowienie_ID") Then
                    ' Dots go back to commas and the group spaces that Format inserts are removed,
                    ' so 1 234.50 becomes 1234,50. A value that still fails to convert throws into
                    ' the outer Catch, and Zapis_Sesji is not reached.
                    element.Ilosc = TextBox_Ilosc.Text.Replace(".", ",").Replace(" ", "")
                    element.Cena0 = CDbl(TextBox_Cena.Text.Replace(".", ",").Replace(" ", ""))
                    element.Rabat = TextBox_Rabat.Text.Replace(".", ",").Replace(" ", "")
                    element.TowarOpis = TextBox_Opis.Text

                    Try
                        ' The replacement attribute is set in its own Try, so a missing attribute
                        ' definition or a failed assignment does not stop the line from being
                        ' saved. The checkbox maps to Tak or Nie.
                        Atrybut_Zamiennik = Sesja.CreateObject("CDN.DefAtrybuty").item("DeA_Kod = '" & My.Settings.Atrybut_Zamiennika & "'")
                        element.AtrybutHaMag1.DeAId = Atrybut_Zamiennik.ID
                        element.AtrybutHaMag1.Kod = Atrybut_Zamiennik.Kod
                        element.AtrybutHaMag1.Wartosc = IIf(CheckBox_Zamiennik.Checked = True, "Tak", "Nie")
                    Catch ex As Exception
                    End Try

                    ' This call is reached only for the matching line; if no element has the
                    ' stored ID, the loop ends without it and the redirect still happens.
                    Zapis_Sesji()


                    Exit For
                End If
            Next

        Catch ex As Exception
            _writeFileLOG("BŁĄD => Zamowienia_Szczegoly_Edycja (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

        ' Logout and redirect run whether or not the save succeeded. The details page's load flag
        ' is set the same way this page's flag is consumed in Page_Load.
        Wylogowanie()

        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
        Response.Redirect("~/Zamowienia_Szczegoly.aspx")

    End Sub

    ''' <summary>
    ''' The page stores itself in _GarlaTo_WS_Optima, which the save handler passes to
    ''' _writeFileLOG.
    ''' </summary>
    Public Sub New()
        _GarlaTo_WS_Optima = Me
    End Sub


    Protected Sub TextBox_Ilosc_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox_Ilosc.TextChanged
        ' A cleared or non-numeric box counts as 0, here and in the two handlers below.
        If Not IsNumeric(TextBox_Ilosc.Text.Replace(".", ",")) Then TextBox_Ilosc.Text = "0"
        ' Nothing is recalculated while the load flag is set. When TrE_TypNB is 1 the price is
        ' net: net = quantity × price × factor and gross = net × (1 + rate/100). Otherwise the
        ' price is gross, and net is found by dividing by (1 + rate/100). VAT is gross minus net,
        ' taken from the formatted boxes after their spaces are stripped.
        If Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_Load") Then

        ElseIf Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_TrE_TypNB") = 1 Then
            ' The factor stays 1 for a zero discount. Otherwise it is (100 − discount)/100 rounded
            ' to two places, so 15 gives 0.85, 12.345 gives 0.88, and -10 gives 1.10, raising the
            ' price. Positive and negative discounts use the same formula.
            Dim rabat As Decimal = 1
            If TextBox_Rabat.Text.Replace(".", ",") > 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            ElseIf TextBox_Rabat.Text.Replace(".", ",") < 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            End If

            ' Example: quantity 2, price 10, discount 15 and VAT 23 give net 2 × 10 × 0.85 =
            ' 17.00, gross 17 × 1.23 = 20.91 and VAT 3.91.
            TextBox_Netto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat), 2), "# ### ##0.00")
            TextBox_Brutto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat) * (1 + (TextBox_StawkaVAT.Text.Replace(".", ",")) / 100), 2), "# ### ##0.00")
            TextBox_Vat.Text = Format(TextBox_Brutto.Text.Replace(".", ",").Replace(" ", "") - TextBox_Netto.Text.Replace(".", ",").Replace(" ", ""), "# ### ##0.00")
        Else
            Dim rabat As Decimal = 1
            If TextBox_Rabat.Text.Replace(".", ",") > 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            ElseIf TextBox_Rabat.Text.Replace(".", ",") < 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            End If

            ' Same inputs with a gross price: gross 17.00, net 17 / 1.23 = 13.82, VAT 3.18.
            TextBox_Netto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat) / (1 + (TextBox_StawkaVAT.Text.Replace(".", ",")) / 100), 2), "# ### ##0.00")
            TextBox_Brutto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat), 2), "# ### ##0.00")
            TextBox_Vat.Text = Format(TextBox_Brutto.Text.Replace(".", ",").Replace(" ", "") - TextBox_Netto.Text.Replace(".", ",").Replace(" ", ""), "# ### ##0.00")
        End If

    End Sub

    ''' <summary>
    ''' The quantity, price and discount handlers repeat one calculation, so a formula change in one
    ''' has to be copied to the other two to keep the totals consistent.
    ''' </summary>
    Protected Sub TextBox_Cena_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox_Cena.TextChanged
        If Not IsNumeric(TextBox_Cena.Text.Replace(".", ",")) Then TextBox_Cena.Text = "0"
        If Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_Load") Then

        ElseIf Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_TrE_TypNB") = 1 Then
            Dim rabat As Decimal = 1
            If TextBox_Rabat.Text.Replace(".", ",") > 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            ElseIf TextBox_Rabat.Text.Replace(".", ",") < 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            End If

            TextBox_Netto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat), 2), "# ### ##0.00")
            TextBox_Brutto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat) * (1 + (TextBox_StawkaVAT.Text.Replace(".", ",")) / 100), 2), "# ### ##0.00")
            TextBox_Vat.Text = Format(TextBox_Brutto.Text.Replace(".", ",").Replace(" ", "") - TextBox_Netto.Text.Replace(".", ",").Replace(" ", ""), "# ### ##0.00")
        Else
            Dim rabat As Decimal = 1
            If TextBox_Rabat.Text.Replace(".", ",") > 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            ElseIf TextBox_Rabat.Text.Replace(".", ",") < 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            End If

            TextBox_Netto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat) / (1 + (TextBox_StawkaVAT.Text.Replace(".", ",")) / 100), 2), "# ### ##0.00")
            TextBox_Brutto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat), 2), "# ### ##0.00")
            TextBox_Vat.Text = Format(TextBox_Brutto.Text.Replace(".", ",").Replace(" ", "") - TextBox_Netto.Text.Replace(".", ",").Replace(" ", ""), "# ### ##0.00")
        End If

    End Sub

    Protected Sub TextBox_Rabat_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox_Rabat.TextChanged
        If Not IsNumeric(TextBox_Rabat.Text.Replace(".", ",")) Then TextBox_Rabat.Text = "0"
        ' The discount is capped at 99.99. At that cap the factor is 0.0001 before rounding and
        ' 0.00 after, so net and gross become 0.
        If TextBox_Rabat.Text.Replace(".", ",") > 99.99 Then
            TextBox_Rabat.Text = "99.99"
        End If

        If Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_Load") Then

        ElseIf Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja_TrE_TypNB") = 1 Then
            Dim rabat As Decimal = 1
            If TextBox_Rabat.Text.Replace(".", ",") > 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            ElseIf TextBox_Rabat.Text.Replace(".", ",") < 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            End If

            TextBox_Netto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat), 2), "# ### ##0.00")
            TextBox_Brutto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat) * (1 + (TextBox_StawkaVAT.Text.Replace(".", ",")) / 100), 2), "# ### ##0.00")
            TextBox_Vat.Text = Format(TextBox_Brutto.Text.Replace(".", ",").Replace(" ", "") - TextBox_Netto.Text.Replace(".", ",").Replace(" ", ""), "# ### ##0.00")
        Else
            ' Same gross-price branch as in the quantity handler, run after the discount has been
            ' normalised above.
            Dim rabat As Decimal = 1
            If TextBox_Rabat.Text.Replace(".", ",") > 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            ElseIf TextBox_Rabat.Text.Replace(".", ",") < 0 Then
                rabat = Math.Round((100 - TextBox_Rabat.Text.Replace(".", ",")) / 100, 2)
            End If

            TextBox_Netto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat) / (1 + (TextBox_StawkaVAT.Text.Replace(".", ",")) / 100), 2), "# ### ##0.00")
            TextBox_Brutto.Text = Format(Math.Round(TextBox_Ilosc.Text.Replace(".", ",") * (TextBox_Cena.Text.Replace(".", ",") * rabat), 2), "# ### ##0.00")
            TextBox_Vat.Text = Format(TextBox_Brutto.Text.Replace(".", ",").Replace(" ", "") - TextBox_Netto.Text.Replace(".", ",").Replace(" ", ""), "# ### ##0.00")
        End If

    End Sub
End Class
