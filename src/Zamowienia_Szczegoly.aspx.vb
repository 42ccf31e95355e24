' Shows one order document's lines in a grid and, depending on session flags, lets the user edit
' its header, delete it or confirm it. All state lives in Session entries whose keys are the
' session ID followed by a name, and other pages set flags such as Kasowanie, Zatwierdz, Podglad,
' Load and the order number before redirecting here. Page_Load picks the mode, settles the order
' number through GenerujDokumenty.Dodaj_Dokument and, only while the Load flag is set, calls
' wczytaj_zamowienie to build and bind the grid. Row commands and sorting write flags and redirect
' back here, so every change is re-shown through Page_Load, while Button_Zapisz_Click performs the
' chosen action, clears the grid-row and tile counters and redirects to Zamowienia or Cennik.
Imports System.Web.UI.WebControls

Partial Public Class Zamowienia_Szczegoly
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing user ID is Nothing, which compares equal to 0 under late binding, so a session
        ' without a login also redirects; Response.Redirect ends the request here.
        If (Session(Session.SessionID.ToString + "Użytkownik_ID") = 0) Then
            Response.Redirect("Logowanie.aspx")
        End If

        ' FindControl returns Nothing when the master page has no such control, which would make
        ' the next line throw.
        Dim Button_Powrot As Button = CType(Master.FindControl("Button_Powrot"), Button)
        Button_Powrot.Visible = True

        Dim Button_Cennik As Button = CType(Master.FindControl("Button_Cennik"), Button)
        Button_Cennik.Visible = False

        Dim Button_Zamowienia As Button = CType(Master.FindControl("Button_Zamowienia"), Button)
        Button_Zamowienia.Visible = False

        Dim Button_Rozliczenia As Button = CType(Master.FindControl("Button_Rozliczenia"), Button)
        Button_Rozliczenia.Visible = False

        Dim Button_KNF As Button = CType(Master.FindControl("Button_KNF"), Button)
        ' CBool of a missing entry gives False, so the KNF button stays hidden unless the flag was
        ' set.
        Button_KNF.Visible = CBool(Session(Session.SessionID.ToString + "Button_KNF"))

        Session(Session.SessionID.ToString + "STRONA") = "Zamowienia_Szczegoly.aspx"

        ' Kasowanie takes priority over Zatwierdz, and either one wins over the normal details
        ' mode; a missing flag compares as False.
        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = True) Then

            Button_Zapisz.Text = "!!! UWAGA !!!   Skasuj to zamówienie"
            Label24.Text = "!!! KASOWANIE ZAMÓWIENIA !!! "
            Label1.Text = CStr(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"))

        ElseIf (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Zatwierdz") = True) Then

            Button_Zapisz.Text = "!!! UWAGA !!!   Zatwierdź to zamówienie"
            Label24.Text = "!!! ZATWIERDZANIE ZAMÓWIENIA !!! "
            Label1.Text = CStr(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"))

        Else

            Button_Zapisz.Text = "Zapisz"
            Label24.Text = "SZCZEGÓŁY ZAMÓWIENIA"

            ' The numbering and breadcrumb work runs only while the Load flag is set, so ordinary
            ' postbacks such as the save click do not repeat it.
            If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True) Then

                Dim Label_Sciezka2 As Label = CType(Master.FindControl("Label_Sciezka2"), Label)
                Label_Sciezka2.Text = "Zamówienie » Szczegóły"

                ' A missing order number is treated the same as the literal NOWE.
                If (IsNothing(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"))) Then
                    Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = "NOWE"
                End If

                If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia").ToString.Trim.ToUpper = "NOWE") Then

                    ' The second argument is the current customer ID when Button_Handlowiec is set
                    ' and the operator ID otherwise; whatever Dodaj_Dokument returns replaces NOWE
                    ' as the order number used for the rest of the page.
                    Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = GenerujDokumenty.Dodaj_Dokument(CBool(Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")), CStr(IIf(CBool(Session(Session.SessionID.ToString + "Button_Handlowiec")), Session(Session.SessionID.ToString + "Aktualny_Klient_ID"), Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID"))), CStr(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia")), CType(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_TBL_Zaznaczen"), ArrayList))
                    Label1.Text = " Nowe zamówienie - " & Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia")

                Else

                    ' The E and U row commands set Edycja to True, so returning from them skips
                    ' Dodaj_Dokument and keeps the stored number unchanged.
                    If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja") = False) Then

                        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = GenerujDokumenty.Dodaj_Dokument(CBool(Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")), CStr(IIf(CBool(Session(Session.SessionID.ToString + "Button_Handlowiec")), Session(Session.SessionID.ToString + "Aktualny_Klient_ID"), Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID"))), CStr(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia")), CType(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_TBL_Zaznaczen"), ArrayList))

                    End If
                    Label1.Text = CType(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"), String)

                End If

            End If

        End If

        ' Runs after the number is settled above; clearing the flag afterwards keeps later
        ' postbacks from rebuilding the grid or calling Dodaj_Dokument again.
        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True) Then
            wczytaj_zamowienie(CType(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"), String))
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = False
        End If

        ' Delete and preview modes freeze the two header fields, and preview additionally hides
        ' the save button.
        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = True) Or (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Podglad") = True) Then
            TextBox_Termin_Rezerwacji.Enabled = False
            TextBox_Opis.Enabled = False
        End If

        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Podglad") = True) Then
            Button_Zapisz.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' For a ButtonField the CommandArgument is the row index; the handler finds the cell under the
    ''' ID header to learn which order line was clicked.
    ''' </summary>
    Private Sub Zamowienia_Szczegoly_RowCommand(ByVal sender As Object, ByVal e As GridViewCommandEventArgs) Handles GridView_Zamowienia_Szczegoly.RowCommand

        ' Stays -1 if no ID cell is found or its text does not parse, because every exception in
        ' the loop is swallowed.
        Dim ID As Integer = -1

        Try

            For Each dcf As DataControlFieldCell In Me.GridView_Zamowienia_Szczegoly.Rows(CInt(e.CommandArgument)).Cells

                If (dcf.ContainingField.HeaderText = "ID") Then
                    ID = CType(dcf.Text, Integer)
                    Exit For
                End If

            Next dcf

        Catch ex As Exception
        End Try

        ' Set before any branch so that the Zamowienia list reloads whenever the user goes back to
        ' it.
        Session(Session.SessionID.ToString + "Zamowienia_Load") = True

        If (e.CommandName = "E") Then

            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja_Load") = True
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja") = True

            ' The edit page receives the order number and the clicked line ID through these
            ' session entries.
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja_Numer_Zamowienia") = Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia")
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Zamowienie_ID") = ID
            Response.Redirect("~/Zamowienia_Szczegoly_Edycja.aspx")

        ElseIf (e.CommandName = "T") Then

        ElseIf (e.CommandName = "U") Then

            ' The Load flag makes the redirect below rebuild the grid without the removed line.
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True

            GenerujDokumenty.Kasuj_Pozycje(CBool(Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")), CType(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"), String), ID)

            ' Edycja True keeps Page_Load from calling Dodaj_Dokument again on the redirected
            ' request.
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja") = True

            Response.Redirect("~/Zamowienia_Szczegoly.aspx")

        End If

    End Sub

    ''' <summary>
    ''' Runs two queries through Tabela_Select_local against the Firma connection: one for the
    ''' lines, bound to the grid, and one for the header, which fills the text boxes and the totals
    ''' shown in the column headers.
    ''' </summary>
    Private Sub wczytaj_zamowienie(ByVal numer_zamowienia As String)

        ' The aliases become the grid headers; ID must stay the last column, because the hiding
        ' step at the end of this method locates it by position. Zamiennik is Tak when the line
        ' has an attribute row whose code is the configured Atrybut_Zamiennika and whose value is
        ' Tak.
        Dim Pola_wybrane As String =
        "  TrE_IloscJM as [Zamawiam], TrE_CenaT as [Cena], TrE_TwrKod as [Kod], " +
        "(case when (exists(select top(1) TrA_Wartosc from cdn.TraElemAtr where TrA_TrEId = TrE_TrEID and TrA_Kod = '" + My.Settings.Atrybut_Zamiennika + "' and TrA_Wartosc = 'Tak') ) then 'Tak' else 'Nie' end) as [Zamiennik] , " +
        "TrE_TwrNazwa as [Nazwa] , TrE_Jm as [JM] , TrE_TwrEAN as [EAN], TrE_Rabat as [Rabat%], " +
        "TrE_WartoscNetto as [Netto], TrE_WartoscBrutto - TrE_WartoscNetto as [VAT], TrE_WartoscBrutto as [Brutto], " +
        "TrE_TwrOpis as [Uwagi], " +
        "TrE_TrEID as [ID] "

        ' VAT is not a stored field; it is derived as gross minus net, both for the header totals
        ' and for each line.
        Dim Pola_naglowka As String =
            "TrN_DataWys, Trn_Opis,  " +
            "Trn_razemNetto as [Netto], Trn_razemBrutto - Trn_razemNetto as [VAT], Trn_razemBrutto as [Brutto] "

        Dim SKAD As String =
        "CDN.TraElem " +
        "INNER JOIN CDN.TraNag " +
        "ON CDN.TraElem.TrE_TrNId = CDN.TraNag.TrN_TrNID"
        Dim SKAD_naglowka As String =
        "CDN.TraNag "

        Dim SORT As String = ""
        If Not IsNothing(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT")) Then
            ' The saved sort column is bracketed with any ] doubled, so Rabat% becomes [Rabat%]
            ' and a]b becomes [a]]b].
            SORT = "[" & CStr(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT")).Replace("]", "]]") & "]"
        End If

        ' The direction applies only when a sort column exists; with no column the order text
        ' passed on becomes a single space, e.g. "" + " " + "".
        Dim SORT_kierunek As String = ""

        If (SORT <> "") Then

            If Not (IsNothing(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT_Kierunek"))) Then
                SORT_kierunek = CStr(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT_Kierunek"))
            End If

        End If

        ' Single quotes in the order number are doubled so it can sit inside the SQL string
        ' literal.
        Dim Zamowienie_Pozycje As DataTable = Tabela_Select_local(Pola_wybrane, SKAD, "   TrN_NumerPelny = '" + Replace(numer_zamowienia, "'", "''") + "'", SORT.Trim + " " + SORT_kierunek, "Firma")
        Dim Zamowienie_Naglowek As DataTable = Tabela_Select_local(Pola_naglowka, SKAD_naglowka, "   TrN_NumerPelny = '" + Replace(numer_zamowienia, "'", "''") + "'", "", "Firma")

        Dim Netto_razem As String = ""
        Dim VAT_razem As String = ""
        Dim Brutto_razem As String = ""

        ' With no header row, the totals stay empty and the text boxes keep whatever they already
        ' held.
        If (Zamowienie_Naglowek.Rows.Count > 0) Then
            TextBox_Opis.Text = CType(Zamowienie_Naglowek.Rows(0).Item("Trn_Opis"), String)
            TextBox_Termin_Rezerwacji.Text = Format(Zamowienie_Naglowek.Rows(0).Item("TrN_DataWys"), "yyyy-MM-dd")

            ' Produces header texts such as "Netto razem: " followed by the value in the current
            ' culture's number format.
            Netto_razem = "razem: " & Zamowienie_Naglowek.Rows(0).Item("Netto")
            VAT_razem = "razem: " & Zamowienie_Naglowek.Rows(0).Item("VAT")
            Brutto_razem = "razem: " & Zamowienie_Naglowek.Rows(0).Item("Brutto")

        End If

        ' Columns are rebuilt from scratch on every load, so anything previously added is removed
        ' first.
        GridView_Zamowienia_Szczegoly.Columns.Clear()

        ' A missing flag compares as not True, so the edit column appears unless delete or preview
        ' mode is explicitly on.
        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") <> True) And (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Podglad") <> True) Then

            Dim field_Edycja = New ButtonField()
            field_Edycja.ButtonType = ButtonType.Button
            field_Edycja.ItemStyle.Width = 20
            field_Edycja.Text = "E"
            field_Edycja.CommandName = "E"
            GridView_Zamowienia_Szczegoly.Columns.Add(field_Edycja)
            GridView_Zamowienia_Szczegoly.Columns(GridView_Zamowienia_Szczegoly.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            GridView_Zamowienia_Szczegoly.Columns(GridView_Zamowienia_Szczegoly.Columns.Count - 1).ItemStyle.Width = 20

        End If

        For Each col As DataColumn In Zamowienie_Pozycje.Columns

            ' Boolean result columns show as checkboxes; every other column becomes a bound text
            ' field.
            If (col.DataType.Name = "Boolean") Then

                Dim field_Zaznaczony = New CheckBoxField()
                field_Zaznaczony.HeaderText = col.ColumnName
                field_Zaznaczony.DataField = col.ColumnName
                field_Zaznaczony.SortExpression = col.ColumnName
                GridView_Zamowienia_Szczegoly.Columns.Add(field_Zaznaczony)

            Else

                Dim field = New BoundField()

                ' Matched case-insensitively, so only the three money columns get the "razem"
                ' total appended to their header.
                Select Case col.ColumnName.ToUpper

                    Case "NETTO"
                        field.HeaderText = col.ColumnName + " " + Netto_razem

                    Case "VAT"
                        field.HeaderText = col.ColumnName + " " + VAT_razem

                    Case "BRUTTO"
                        field.HeaderText = col.ColumnName + " " + Brutto_razem

                    Case Else
                        field.HeaderText = col.ColumnName

                End Select

                field.DataField = col.ColumnName
                field.SortExpression = col.ColumnName
                GridView_Zamowienia_Szczegoly.Columns.Add(field)

            End If

        Next col

        ' The delete column is added last, after all data columns, and only in the same modes as
        ' the edit column.
        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") <> True) And (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Podglad") <> True) Then

            Dim field_Usun = New ButtonField()
            field_Usun.ButtonType = ButtonType.Button
            field_Usun.ItemStyle.Width = 20
            field_Usun.Text = "U"
            field_Usun.CommandName = "U"
            GridView_Zamowienia_Szczegoly.Columns.Add(field_Usun)
            GridView_Zamowienia_Szczegoly.Columns(GridView_Zamowienia_Szczegoly.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            GridView_Zamowienia_Szczegoly.Columns(GridView_Zamowienia_Szczegoly.Columns.Count - 1).ItemStyle.Width = 20

        End If

        ' Turned off so that only the columns built above appear and the query columns are not
        ' added a second time.
        GridView_Zamowienia_Szczegoly.AutoGenerateColumns = False

        GridView_Zamowienia_Szczegoly.DataSource = Zamowienie_Pozycje

        GridView_Zamowienia_Szczegoly.DataBind()

        ' Hides the ID column, whose position depends on whether U was appended: with no E or U it
        ' is the last column (Count-1), otherwise it sits just before U (Count-2).
        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = True) Or (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Podglad") = True) Then
            GridView_Zamowienia_Szczegoly.Columns(GridView_Zamowienia_Szczegoly.Columns.Count - 1).Visible = False
        Else
            GridView_Zamowienia_Szczegoly.Columns(GridView_Zamowienia_Szczegoly.Columns.Count - 2).Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Acts by mode: delete the document, confirm it, or save only the header; each successful path
    ''' then resets the same counters and redirects.
    ''' </summary>
    Protected Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = True) Then
            ' The third argument is the Dokument_Bufor flag set by another page; after deletion
            ' the number resets to NOWE so the next visit starts a new order.
            GenerujDokumenty.Kasuj_Dokument(CBool(Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")), CType(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"), String), CBool(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Dokument_Bufor")))
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = "NOWE"
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = False

            ' Every session entry whose key starts with the session ID plus _Grid_Row_ is zeroed;
            ' only values change, so the count and indexes stay stable during the loop.
            Dim intCounter As Integer
            For intCounter = 0 To Session.Count - 1
                If (Mid(Session.Contents.Keys(intCounter), 1, (Session.SessionID.ToString + "_Grid_Row_").Length) = Session.SessionID.ToString + "_Grid_Row_") Then
                    Session.Item(Session.Contents.Keys(intCounter)) = 0
                End If
            Next

            ' The tile counters use plain keys without the session ID prefix.
            Session("Kafelki_Ilosc") = 0
            Session("Kafelki_Wartosc") = 0

            Session(Session.SessionID.ToString + "LastFocus") = Nothing

            ' Powrot chooses between going back to the orders list and going to the price list,
            ' where Platforma_Mobile equal to 1 selects the mobile variant.
            If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Powrot") = True) Then
                Session(Session.SessionID.ToString + "Zamowienia_Load") = True
                Response.Redirect("~/Zamowienia.aspx")
            Else
                Session(Session.SessionID.ToString + "Cennik_Load") = True
                If (Session("Platforma_Mobile") = 1) Then
                    Response.Redirect("~/Cennik_Mobile.aspx")
                Else
                    Response.Redirect("~/Cennik.aspx")
                End If
            End If

        ElseIf (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Zatwierdz") = True) Then

            ' The grid itself and the current text box values are passed on, so the confirmation
            ' works from what is on screen, together with the user's e-mail; the order number is
            ' not reset here.
            GenerujDokumenty.Zatwierdz_Dokument(CBool(Session(Session.SessionID.ToString + "JK_WWW_Rezerwacje_Demo")), CType(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia"), String), CStr(Session(Session.SessionID.ToString + "Użytkownik_Email")), GridView_Zamowienia_Szczegoly, TextBox_Opis.Text, TextBox_Termin_Rezerwacji.Text)
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Kasowanie") = False

            Dim intCounter As Integer
            For intCounter = 0 To Session.Count - 1
                If (Mid(Session.Contents.Keys(intCounter), 1, (Session.SessionID.ToString + "_Grid_Row_").Length) = Session.SessionID.ToString + "_Grid_Row_") Then
                    Session.Item(Session.Contents.Keys(intCounter)) = 0
                End If
            Next

            Session("Kafelki_Ilosc") = 0
            Session("Kafelki_Wartosc") = 0

            Session(Session.SessionID.ToString + "LastFocus") = Nothing

            If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Powrot") = True) Then
                Session(Session.SessionID.ToString + "Zamowienia_Load") = True
                Response.Redirect("~/Zamowienia.aspx")
            Else
                Session(Session.SessionID.ToString + "Cennik_Load") = True
                If (Session("Platforma_Mobile") = 1) Then
                    Response.Redirect("~/Cennik_Mobile.aspx")
                Else
                    Response.Redirect("~/Cennik.aspx")
                End If
            End If

        Else

            ' Only the dispatch date and description are written, never the lines. A failure,
            ' such as a date that cannot be parsed in the current culture or an update that
            ' changes no row, stays on the page and says so.
            Try
                'DOKUMENT Aktualizujemy tylko Datę Wysłania i Opis, nie ruszamy zawartosci
                If Tabela_WykonajPolecenie_local(
                    "update cdn.TraNag " +
                    "set TrN_DataWys = '" + Format(CType(TextBox_Termin_Rezerwacji.Text, Date), "yyyy-MM-dd") + "' ,  " +
                    "Trn_Opis = N'" + TextBox_Opis.Text.Replace("'", "''") + "' " +
                    "where  TrN_NumerPelny = '" & Replace(CStr(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia")), "'", "''") & "'",
                    "Firma") <= 0 Then Throw New Exception("nie zapisano")

            Catch ex As Exception
                ' The error goes into the page title label and the method stops, so no counters
                ' are reset and no redirect happens.
                Label24.Text = "BŁĄD => Zamowienia_Szczegoly (" & ex.Message & ")"
                Exit Sub
            End Try

            ' Reached only when the update changed at least one row.
            Dim intCounter As Integer
            For intCounter = 0 To Session.Count - 1
                If (Mid(Session.Contents.Keys(intCounter), 1, (Session.SessionID.ToString + "_Grid_Row_").Length) = Session.SessionID.ToString + "_Grid_Row_") Then
                    Session.Item(Session.Contents.Keys(intCounter)) = 0
                End If
            Next

            Session("Kafelki_Ilosc") = 0
            Session("Kafelki_Wartosc") = 0

            Session(Session.SessionID.ToString + "LastFocus") = Nothing

            If (Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Powrot") = True) Then
                Session(Session.SessionID.ToString + "Zamowienia_Load") = True
                Response.Redirect("~/Zamowienia.aspx")
            Else
                Session(Session.SessionID.ToString + "Cennik_Load") = True
                If (Session("Platforma_Mobile") = 1) Then
                    Response.Redirect("~/Cennik_Mobile.aspx")
                Else
                    Response.Redirect("~/Cennik.aspx")
                End If
            End If

        End If
    End Sub

    Public Sub New()
        ' Runs at page construction, before Load or any event handler, so GenerujDokumenty holds
        ' this page instance for the calls made during the request.
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    ''' <summary>
    ''' The direction flips on every sort click regardless of the column: the first click gives
    ''' DESC, since a missing value is not DESC, and the next gives ASC.
    ''' </summary>
    Private Sub Zamowienia_Szczegoly_Sorting(sender As Object, e As GridViewSortEventArgs) Handles GridView_Zamowienia_Szczegoly.Sorting

        If Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT_Kierunek") = "DESC" Then
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT_Kierunek") = "ASC"
        Else
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT_Kierunek") = "DESC"
        End If

        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_SORT") = e.SortExpression

        ' The redirect with Load set makes Page_Load rebuild the grid with the new order instead
        ' of sorting the bound data in place.
        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True

        Response.Redirect("~/Zamowienia_Szczegoly.aspx")

    End Sub

    Protected Sub TextBox_Opis_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Opis.TextChanged

    End Sub

End Class
