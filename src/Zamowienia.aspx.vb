' Lists a client's sales orders in a grid and sends row actions to the order details page, keeping
' all state in Session under keys prefixed with the session ID. Page_Load rebuilds the client list
' and the grid only while the Zamowienia_Load flag is True, and clears the flag at the end. Every
' handler here sets that flag, stores its choice in Session and redirects, so the next load
' rebuilds from Session. The grid's column order is E and P first, then the query columns, then U
' and optionally Z. RowDataBound and RowCommand rely on that order when they address cells by
' index.
Imports System.Data
Imports System.Web.UI.WebControls

Public Class Zamowienia
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs on every request, postbacks included. The visibility of the master page buttons is
    ''' always refreshed, but the costly rebuild happens only when a handler or an earlier page has
    ''' set Zamowienia_Load.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Session values are late-bound Objects, so a missing user ID also compares equal to 0
        ' here and sends the visitor to the login page.
        If Session(Session.SessionID.ToString & "Użytkownik_ID") = 0 Then
            Response.Redirect("Logowanie.aspx")
        End If


        ' Each navigation button on the master page is shown or hidden straight from a Boolean
        ' session flag of the same name. These lookups assume the master page contains all five
        ' buttons.
        Dim Button_Cennik As Button = DirectCast(Master.FindControl("Button_Cennik"), Button)
        Button_Cennik.Visible = Session(Session.SessionID.ToString & "Button_Cennik")
        Dim Button_Zamowienia As Button = DirectCast(Master.FindControl("Button_Zamowienia"), Button)
        Button_Zamowienia.Visible = Session(Session.SessionID.ToString & "Button_Zamowienia")


        Dim Button_Rozliczenia As Button = DirectCast(Master.FindControl("Button_Rozliczenia"), Button)
        Button_Rozliczenia.Visible = Session(Session.SessionID.ToString & "Button_Rozliczenia")

        Dim Button_KNF As Button = DirectCast(Master.FindControl("Button_KNF"), Button)
        Button_KNF.Visible = Session(Session.SessionID.ToString & "Button_KNF")

        Dim Button_Profil As Button = DirectCast(Master.FindControl("Button_Profil"), Button)
        Button_Profil.Visible = Session(Session.SessionID.ToString & "Button_Profil")

        ' The flag is reset to False at the end of this block, so a plain postback that no handler
        ' flagged leaves the page as it was.
        If Session(Session.SessionID.ToString & "Zamowienia_Load") = True Then

            Dim Label_Sciezka As Label = DirectCast(Master.FindControl("Label_Sciezka2"), Label)
            Label_Sciezka.Text = "Zamowienia"

            ' Salesman mode applies only when the salesman flag is on and the KNF flag is off. In
            ' that mode the user picks a client from ListBox1, and the orders shown are that
            ' client's.
            If Session(Session.SessionID.ToString & "Button_Handlowiec") And Not Session(Session.SessionID.ToString & "Button_KNF") Then
                Label1.Text = "   (pracujesz w trybie " & IIf(Session(Session.SessionID.ToString & "Użytkownik_Super_Handlowiec"), " SUPER ", "") & "HANDLOWCA)"


                ' The search text is set to an empty string when absent, so the ToString.Trim
                ' calls below never run on Nothing.
                If IsNothing(Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj")) Then
                    Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj") = ""
                End If
                Dim Klienci_tabela As New DataTable

                ' A super salesman may see every contractor. An ordinary salesman sees only
                ' contractors whose carer type is 8 and whose carer ID is this user's operator ID.
                ' The search text, with single quotes doubled, is matched anywhere inside the
                ' "[code] name1 name2 name3" display string.
                If Session(Session.SessionID.ToString & "Użytkownik_Super_Handlowiec") Then

                    If Not Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj").ToString.Trim = "" Then
                        Klienci_tabela = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1)" & " + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "  ('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1)" & " + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" & Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj").ToString.Trim.Replace("'", "''") & "%')", "", "FIRMA")
                    Else
                        Klienci_tabela = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1)" & " + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "", "", "FIRMA")
                    End If

                Else
                    If Not Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj").ToString.Trim = "" Then
                        ' When the operator ID is blank, -1 is put in the filter instead, so the
                        ' SQL stays valid.
                        Klienci_tabela = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1)" & " + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim = "", -1, Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim) & ") and ('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1)" + " + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" & Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj").ToString.Trim.Replace("'", "''") & "%')", "", "FIRMA")
                    Else
                        Klienci_tabela = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1)" & " + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim = "", -1, Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim) & ") ", "", "FIRMA")
                    End If

                End If

                ListBox1.DataSource = Klienci_tabela
                ' The list box grows to 10 visible rows once there are more than 5 contractors.
                ' For example, 6 contractors give 10 rows and 3 give 5.
                If Klienci_tabela.Rows.Count > 5 Then
                    ListBox1.Rows = 10
                Else
                    ListBox1.Rows = 5
                End If
                ListBox1.DataTextField = "nazwa"
                ListBox1.DataValueField = "Knt_KntID"
                ListBox1.DataBind()


                ' On the first visit no client is chosen yet, so the first contractor in the list
                ' becomes the current client.
                If IsNothing(Session(Session.SessionID.ToString & "Aktualny_Klient_ID")) Then

                    ListBox1.SelectedIndex = 0
                    Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = ListBox1.SelectedValue
                End If

                ' A non-empty search replaces the current client with the first contractor that
                ' matched. Searching "ABC" therefore shows the orders of the first row whose
                ' display string contains ABC.
                If Not Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj").ToString.Trim = "" And Klienci_tabela.Rows.Count > 0 Then
                    Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = Klienci_tabela.Rows(0)("Knt_KntID")
                End If

                ' The list selection is synced to the stored client, so the highlight matches
                ' whose orders the grid shows.
                ListBox1.SelectedValue = Session(Session.SessionID.ToString & "Aktualny_Klient_ID")



                Panel_Handlowiec.Visible = True
            Else
                Label1.Text = ""
                ' Outside salesman mode the user's own operator ID is used as the contractor ID.
                ' The orders are then filtered to that user, and the client picker is hidden.
                Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID")
                Panel_Handlowiec.Visible = False
            End If


            ' The column aliases here become the grid headers and sort expressions. Stan maps
            ' TrN_Bufor 1 to Bufor, 0 to Zatwierdzone and any other value to Anulowane. Style 121
            ' cut to 10 characters gives dates as yyyy-mm-dd. RowDataBound and RowCommand depend
            ' on the order: Dokument, Stan, Powiązany first, ID last.
            Dim Select_ As String = "  TraNag.TrN_NumerPelny as [Dokument], case TraNag.TrN_Bufor when 1 then 'Bufor' when 0 then 'Zatwierdzone' else 'Anulowane' end" & " as [Stan], isnull(TraNag_1.TrN_NumerPelny,'') as [Powiązany] , " & _
                " CONVERT(varchar(10), TraNag.TrN_DataDok, 121) " & " as [zamówienie z Dnia], CONVERT(varchar(10), TraNag.TrN_DataWys, 121) " & " as [termin Dostawy], TraNag.TrN_RazemNetto as [Netto], TraNag.TrN_RazemVAT as [VAT], TraNag.TrN_RazemBrutto as [Brutto], TraNag.TrN_Opis as [Uwagi], TraNag.TrN_TrNID as [ID] "


            ' The left join through CDN.TraNagRelacje attaches the related document TraNag_1 when
            ' one exists. Orders without a relation still appear, with an empty Powiązany column.
            Dim Zrodlo_ As String = "CDN.Kontrahenci RIGHT OUTER JOIN CDN.TraNag ON CDN.Kontrahenci.Knt_KntId = CDN.TraNag.TrN_PodID LEFT OUTER JOIN CDN.TraNag AS TraNag_1 RIGHT OUTER JOIN CDN.TraNagRelacje ON TraNag_1.TrN_TrNID = CDN.TraNagRelacje.TrR_FaId ON CDN.TraNag.TrN_TrNID = CDN.TraNagRelacje.TrR_TrNId"
            Dim Where_ As String = ""

            ' Without a stored sort the newest documents, meaning the highest IDs, come first. The
            ' Sorting handler writes the stored value.
            Dim Order_ As String = "TraNag.TrN_TrNID DESC"
            If Not IsNothing(Session(Session.SessionID.ToString & "Zamowienia_SORT")) Then
                Order_ = Session(Session.SessionID.ToString & "Zamowienia_SORT")
            End If

            GridView_Zamowienia.Columns.Clear()

            ' The row limit defaults to 50 with radio option 0. The radio list is then restored
            ' from Session, because the page is rebuilt after each redirect.
            If IsNothing(Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji")) Then Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji") = 50
            If IsNothing(Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji_ID")) Then Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji_ID") = 0
            RadioButtonList1.SelectedIndex = Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji_ID")

            ' A limit of -1 means no TOP clause. Any other value is prepended, so 100 yields " top
            ' (100)   TraNag.TrN_NumerPelny ...".
            Select_ = IIf(Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji") = -1, "", " top (" & Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji") & ") ") & Select_

            ' Only documents of type 308 whose full number starts with the prefix returned by
            ' Oddaj_KNF("Symbol_dokumentu_RO") are kept, and only those of the current client. The
            ' client ID is quoted with single quotes doubled.
            Dim DATATABELA = Tabela_Select_local(Select_, Zrodlo_, Where_ & IIf(Not Where_.Trim = "", " AND ", "") & " (TraNag.TrN_NumerPelny like '" & Oddaj_KNF("Symbol_dokumentu_RO") & "%') and (TraNag.TrN_TypDokumentu = 308) and Knt_KntID = '" & Convert.ToString(Session(Session.SessionID.ToString & "Aktualny_Klient_ID")).Replace("'", "''") & "'", Order_.Trim, "Firma")


            Dim Kolumna As BoundField
            ' Columns are rebuilt in code on every load. The E and P buttons go to indexes 0 and
            ' 1, which places the query columns from index 2 onward (Dokument 2, Stan 3, Powiązany
            ' 4).
            Dim Kolumna_Przycisk As New System.Web.UI.WebControls.ButtonField
            Kolumna_Przycisk.ButtonType = System.Web.UI.WebControls.ButtonType.Button
            Kolumna_Przycisk.ItemStyle.Width = 20
            Kolumna_Przycisk.Text = "E"
            Kolumna_Przycisk.CommandName = "E"
            GridView_Zamowienia.Columns.Add(Kolumna_Przycisk)
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.Width = 20
            Kolumna_Przycisk = New System.Web.UI.WebControls.ButtonField
            Kolumna_Przycisk.ButtonType = System.Web.UI.WebControls.ButtonType.Button
            Kolumna_Przycisk.ItemStyle.Width = 20
            Kolumna_Przycisk.Text = "P"
            Kolumna_Przycisk.CommandName = "P"
            GridView_Zamowienia.Columns.Add(Kolumna_Przycisk)
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.Width = 20
            ' The grid columns follow the DataTable's column types. Boolean columns become check
            ' boxes, Decimal columns (the amounts) get "{0:N}" number formatting and centring, and
            ' all others are plain bound fields. The header text is the sort expression that the
            ' Sorting handler receives.
            For Each kol As DataColumn In DATATABELA.Columns
                If kol.DataType.Name = "Boolean" Then

                    Dim Kolumna_CheckBox As New System.Web.UI.WebControls.CheckBoxField
                    Kolumna_CheckBox.HeaderText = kol.ColumnName
                    Kolumna_CheckBox.DataField = kol.ColumnName
                    Kolumna_CheckBox.SortExpression = kol.ColumnName
                    GridView_Zamowienia.Columns.Add(Kolumna_CheckBox)
                ElseIf kol.DataType.Name = "Decimal" Then

                    Kolumna = New System.Web.UI.WebControls.BoundField
                    Kolumna.DataFormatString = "{0:N}"
                    Kolumna.ItemStyle.HorizontalAlign = HorizontalAlign.Center
                    Kolumna.HeaderText = kol.ColumnName
                    Kolumna.DataField = kol.ColumnName
                    Kolumna.SortExpression = kol.ColumnName
                    GridView_Zamowienia.Columns.Add(Kolumna)
                Else
                    Kolumna = New System.Web.UI.WebControls.BoundField
                    Kolumna.HeaderText = kol.ColumnName
                    Kolumna.DataField = kol.ColumnName
                    Kolumna.SortExpression = kol.ColumnName
                    GridView_Zamowienia.Columns.Add(Kolumna)
                End If
            Next

            ' U always follows the data columns, so without the approval right it is the last
            ' column and otherwise the second to last.
            Kolumna_Przycisk = New System.Web.UI.WebControls.ButtonField
            Kolumna_Przycisk.ButtonType = System.Web.UI.WebControls.ButtonType.Button
            Kolumna_Przycisk.ItemStyle.Width = 20
            Kolumna_Przycisk.Text = "U"
            Kolumna_Przycisk.CommandName = "U"
            GridView_Zamowienia.Columns.Add(Kolumna_Przycisk)
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.Width = 20

            ' The Z button appears only for users with the approval right. RowDataBound clears the
            ' last and second-to-last cells, which for approvers are Z and U.
            If Session(Session.SessionID.ToString & "Użytkownik_Zatwierdza") = True Then
                Kolumna_Przycisk = New System.Web.UI.WebControls.ButtonField
                Kolumna_Przycisk.ButtonType = System.Web.UI.WebControls.ButtonType.Button
                Kolumna_Przycisk.ItemStyle.Width = 20
                Kolumna_Przycisk.Text = "Z"
                Kolumna_Przycisk.CommandName = "Z"
                GridView_Zamowienia.Columns.Add(Kolumna_Przycisk)
            End If

            ' These apply to whichever column is now last: Z for approvers, otherwise U again.
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - 1).ItemStyle.Width = 20


            ' Automatic columns are turned off, so only the columns built above render, not a
            ' second copy of every DataTable column.
            GridView_Zamowienia.AutoGenerateColumns = False

            GridView_Zamowienia.DataSource = DATATABELA
            GridView_Zamowienia.DataBind()

            ' The ID column sits before U, and before Z too when the user approves. This runs after
            ' DataBind, and RowCommand still finds the ID cell by its header text.
            GridView_Zamowienia.Columns(GridView_Zamowienia.Columns.Count - IIf(Session(Session.SessionID.ToString & "Użytkownik_Zatwierdza") = True, 3, 2)).Visible = False

            ' The flag is cleared so that postbacks from the grid's buttons do not run the query
            ' and rebuild again before their handlers redirect.
            Session(Session.SessionID.ToString & "Zamowienia_Load") = False
        End If
    End Sub

    ''' <summary>
    ''' Reads the document ID and its state from the clicked row, records the chosen action in
    ''' Session for Zamowienia_Szczegoly.aspx, and redirects there. For ButtonField buttons the
    ''' CommandArgument is the row index.
    ''' </summary>
    Private Sub GridView_Zamowienia_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView_Zamowienia.RowCommand

        ' -1 and False stay as the values passed on when the row cannot be read.
        Dim Id_dokumentu As Integer = -1

        Dim Dokument_Bufor As Boolean = False

        Try
            ' Header sort links also raise RowCommand, with the sort expression as the argument.
            ' CInt then throws, the catch keeps Id_dokumentu at -1 and Dokument_Bufor False, and no
            ' Case below matches.
            Dim Nr_Wiersza As Integer = CInt(e.CommandArgument)
            Dim Komorka As System.Web.UI.WebControls.DataControlFieldCell
            ' Cells are found by header text rather than index, so the hidden ID column is still
            ' read from its cell text.
            For Each Komorka In Me.GridView_Zamowienia.Rows(Nr_Wiersza).Cells
                If Komorka.ContainingField.HeaderText = "ID" Then
                    Id_dokumentu = CInt(Komorka.Text)
                End If
                If Komorka.ContainingField.HeaderText = "Stan" Then
                    If Komorka.Text.Trim.ToUpper = "BUFOR" Then
                        Dokument_Bufor = True
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        ' The flag is set before any redirect, so returning to this page rebuilds the list.
        Session(Session.SessionID.ToString & "Zamowienia_Load") = True
        ' Every command stores whether the document is outside the buffer, meaning approved or
        ' cancelled.
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor") = Not Dokument_Bufor
        Select Case e.CommandName
            ' E and P set the same keys, except that P also turns on Podglad for a read-only view.
            ' Cells(2) is the Dokument column, which follows the E and P buttons.
            Case "E"
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Podglad") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Kasowanie") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zatwierdz") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Powrot") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = Me.GridView_Zamowienia.Rows(CInt(e.CommandArgument)).Cells(2).Text
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zamowienie_ID") = Id_dokumentu
                Response.Redirect("~/Zamowienia_Szczegoly.aspx")
            Case "P"
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Podglad") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Kasowanie") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zatwierdz") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Powrot") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = Me.GridView_Zamowienia.Rows(CInt(e.CommandArgument)).Cells(2).Text
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zamowienie_ID") = Id_dokumentu
                Response.Redirect("~/Zamowienia_Szczegoly.aspx")
            ' Z sets Zatwierdz and also passes the buffer state, which E and P do not.
            Case "Z"
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Podglad") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Kasowanie") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zatwierdz") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = Me.GridView_Zamowienia.Rows(CInt(e.CommandArgument)).Cells(2).Text
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Dokument_Bufor") = Dokument_Bufor
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Powrot") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zamowienie_ID") = Id_dokumentu


                Response.Redirect("~/Zamowienia_Szczegoly.aspx")
            ' U sets Kasowanie and passes the buffer state like Z.
            Case "U"
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Podglad") = False
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Kasowanie") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zatwierdz") = False

                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = Me.GridView_Zamowienia.Rows(CInt(e.CommandArgument)).Cells(2).Text
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Dokument_Bufor") = Dokument_Bufor
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Powrot") = True
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Zamowienie_ID") = Id_dokumentu
                Response.Redirect("~/Zamowienia_Szczegoly.aspx")
        End Select

    End Sub

    ''' <summary>
    ''' Removes action buttons that do not fit a row's state by clearing the controls of their
    ''' cells. Cell 3 is Stan, cell 4 is Powiązany, and cell 0 is the E button. For approvers the
    ''' last two cells are Z and U.
    ''' </summary>
    Private Sub GridView_Zamowienia_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView_Zamowienia.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Try
                Dim Row As GridViewRow = e.Row
                Select Case Row.Cells(3).Text
                    ' Buffered documents keep every button.
                    Case "Bufor"
                    ' Approved documents lose the last button and the E button. If a linked
                    ' document exists, the cell before the last is cleared too.
                    Case "Zatwierdzone"
                        Row.Cells(Row.Cells.Count - 1).Controls.Clear()
                        ' An empty bound cell renders as "&nbsp;", so that is stripped before
                        ' testing whether a linked document exists.
                        If Not Row.Cells(4).Text.Replace("&nbsp;", "").Trim = "" Then
                            Row.Cells(Row.Cells.Count - 2).Controls.Clear()
                        End If
                        Row.Cells(0).Controls.Clear()


                    ' Cancelled documents lose E and the last two cells.
                    Case "Anulowane"
                        Row.Cells(0).Controls.Clear()

                        Row.Cells(Row.Cells.Count - 1).Controls.Clear()
                        Row.Cells(Row.Cells.Count - 2).Controls.Clear()
                    ' Any other state text loses E. The last button goes only when a linked
                    ' document exists.
                    Case Else

                        Row.Cells(0).Controls.Clear()
                        If Not Row.Cells(4).Text.Replace("&nbsp;", "").Trim = "" Then
                            Row.Cells(Row.Cells.Count - 1).Controls.Clear()
                        End If


                End Select
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Stores an ORDER BY for the next rebuild and redirects. The direction flips on every header
    ''' click, and the first click gives DESC because no direction is stored yet.
    ''' </summary>
    Protected Sub GridView_Zamowienia_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles GridView_Zamowienia.Sorting
        If Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek") = "DESC" Then
            Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek") = "ASC"
        Else
            Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek") = "DESC"
        End If


        ' Document numbers sort by their string part and then their number part, not by the
        ' formatted text. Powiązany does the same on the related document TraNag_1.
        Select Case e.SortExpression
            Case "Dokument"
                Session(Session.SessionID.ToString & "Zamowienia_SORT") = "TraNag.TrN_NumerString " & Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek") & " ,TraNag.TrN_NumerNr " & Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek")

            Case "Powiązany"
                Session(Session.SessionID.ToString & "Zamowienia_SORT") = "TraNag_1.TrN_NumerString " & Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek") & " ,TraNag_1.TrN_NumerNr " & Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek")

            Case Else
                ' Other headers sort by their column alias, with "]" escaped, giving for example
                ' "[Netto] DESC".
                Session(Session.SessionID.ToString & "Zamowienia_SORT") = "[" & e.SortExpression.Replace("]", "]]") & "] " & Session(Session.SessionID.ToString & "Zamowienia_SORT_Kierunek")

        End Select

        Session(Session.SessionID.ToString & "Zamowienia_Load") = True
        Response.Redirect("~/Zamowienia.aspx")

    End Sub

    ''' <summary>
    ''' Restores the orders button from the user's permission, hides the price-list button, and
    ''' clears the stored order number before opening the price list.
    ''' </summary>
    Protected Sub Button_Dodaj_Click(sender As Object, e As EventArgs) Handles Button_Dodaj.Click
        Session(Session.SessionID.ToString & "Button_Zamowienia") = Session(Session.SessionID.ToString & "Użytkownik_Zamowienia")
        Session(Session.SessionID.ToString & "Button_Cennik") = False
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = Nothing
        ' This key has no session-ID prefix, unlike the others on this page. A value of 1 selects
        ' the mobile price list.
        If Session("Platforma_Mobile") = 1 Then

            Response.Redirect("~/Cennik_Mobile.aspx")
        Else

            Response.Redirect("~/Cennik.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Refresh just forces a rebuild with the current client, sort and row limit.
    ''' </summary>
    Protected Sub Button_Odswiez_Click(sender As Object, e As EventArgs) Handles Button_Odswiez.Click
        Session(Session.SessionID.ToString & "Zamowienia_Load") = True
        Response.Redirect("~/Zamowienia.aspx")

    End Sub

    ''' <summary>
    ''' At construction, before any page event, this page instance is stored in
    ''' GenerujDokumenty._GarlaTo_WS_Optima.
    ''' </summary>
    Sub New()
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    ''' <summary>
    ''' Keeps the current list selection and stores the search text. Page_Load then applies the
    ''' filter and switches to the first match, if there is one.
    ''' </summary>
    Protected Sub Button_Kontrahent_Szukaj_Click(sender As Object, e As EventArgs) Handles Button_Kontrahent_Szukaj.Click
        Session(Session.SessionID.ToString & "Zamowienia_Load") = True
        Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = ListBox1.SelectedValue
        Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj") = TextBox_Kontrahent_Szukaj.Text

        Response.Redirect("~/Zamowienia.aspx")
    End Sub

    ''' <summary>
    ''' Selecting a client clears the search text, so the next load shows the full contractor list
    ''' with that client selected.
    ''' </summary>
    Protected Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        Session(Session.SessionID.ToString & "Zamowienia_Load") = True
        Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = ListBox1.SelectedValue
        Session(Session.SessionID.ToString & "Zamowienia_Aktualny_Klient_Szukaj") = ""
        Response.Redirect("~/Zamowienia.aspx")
    End Sub

    ''' <summary>
    ''' Maps radio option 0 to 3 onto the row limits 50, 100, 200 and -1, where -1 means all rows.
    ''' Any other index keeps 0, which Page_Load would turn into "top (0)".
    ''' </summary>
    Protected Sub RadioButtonList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList1.SelectedIndexChanged
        Dim PierwszeIlePozycji As Integer = 0
        Select Case RadioButtonList1.SelectedIndex
            Case 0
                PierwszeIlePozycji = 50
            Case 1
                PierwszeIlePozycji = 100
            Case 2
                PierwszeIlePozycji = 200
            Case 3
                PierwszeIlePozycji = -1
        End Select

        ' Both the index and the limit are stored. Page_Load uses the index to restore the radio
        ' list and the limit to build the TOP clause.
        Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji_ID") = RadioButtonList1.SelectedIndex
        Session(Session.SessionID.ToString & "Zamowienia_PierwszeIlePozycji") = PierwszeIlePozycji
        Session(Session.SessionID.ToString & "Zamowienia_Load") = True
        Response.Redirect("~/Zamowienia.aspx")
    End Sub
End Class
