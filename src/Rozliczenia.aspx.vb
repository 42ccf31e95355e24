Imports System.Data.SqlClient
Imports System.Data
Imports System.Web.UI.WebControls

Public Class Rozliczenia
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, but the data is rebuilt only when the Rozliczenia_Load flag is True.
    ''' Each handler below sets that flag and redirects back here, and the flag is cleared at the
    ''' end of the rebuild, so one rebuild happens per flag set. Every session key is prefixed with
    ''' the SessionID string.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored user ID of 0 sends the request to the login page before any controls are
        ' touched.
        If Session(Session.SessionID.ToString + "Użytkownik_ID") = 0 Then Response.Redirect("Logowanie.aspx")

        ' The navigation buttons on the master page are shown or hidden from per-user session
        ' flags. The button for this page is always hidden.
        Dim Button_Cennik As Web.UI.WebControls.Button = Master.FindControl("Button_Cennik")
        Button_Cennik.Visible = Session(Session.SessionID.ToString + "Button_Cennik")
        Dim Button_Zamowienia As Web.UI.WebControls.Button = Master.FindControl("Button_Zamowienia")
        Button_Zamowienia.Visible = Session(Session.SessionID.ToString + "Button_Zamowienia")
        Dim Button_Rozliczenia As Web.UI.WebControls.Button = Master.FindControl("Button_Rozliczenia")
        Button_Rozliczenia.Visible = False
        Dim Button_KNF As Web.UI.WebControls.Button = Master.FindControl("Button_KNF")
        Button_KNF.Visible = Session(Session.SessionID.ToString + "Button_KNF")
        Dim Button_Profil As Web.UI.WebControls.Button = Master.FindControl("Button_Profil")
        Button_Profil.Visible = Session(Session.SessionID.ToString + "Button_Profil")

        If Session(Session.SessionID.ToString + "Rozliczenia_Load") = True Then

            Dim Label_Sciezka2 As Web.UI.WebControls.Label = Master.FindControl("Label_Sciezka2")
            Label_Sciezka2.Text = "Rozliczenia"

            ' Sales mode applies only when the Button_Handlowiec flag is set and the Button_KNF
            ' flag is not. Otherwise the operator's own ID becomes the client filter (see the Else
            ' branch).
            If Session(Session.SessionID.ToString + "Button_Handlowiec") And Not (Session(Session.SessionID.ToString + "Button_KNF")) Then
                Label1.Text = "   (pracujesz w trybie " & IIf(Session(Session.SessionID.ToString + "Użytkownik_Super_Handlowiec"), " SUPER ", "") & "HANDLOWCA)"
                ' Defaults the search text to an empty string so that the .ToString.Trim calls
                ' below never run on Nothing.
                If IsNothing(Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj")) Then Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj") = ""
                Dim Dane_Kontrahenci As New DataTable

                ' The super flag lists all contractors. Otherwise only rows with Knt_OpiekunTyp =
                ' 8 and Knt_OpiekunId equal to the operator ID are listed. A blank operator ID is
                ' replaced by -1, giving "Knt_OpiekunId = -1".
                If Session(Session.SessionID.ToString + "Użytkownik_Super_Handlowiec") Then
                    If Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj").ToString.Trim <> "" Then
                        ' The search text is matched with LIKE '%text%' against the same "[code]
                        ' name1 name2 name3" string that is displayed. Single quotes are doubled,
                        ' so O'Neil becomes O''Neil.
                        Dane_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "   ('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" & Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj").ToString.Trim.Replace("'", "''") & "%')", "", "FIRMA")
                    Else
                        Dane_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "", "", "FIRMA")

                    End If
                Else
                    If Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj").ToString.Trim <> "" Then
                        Dane_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim = "", -1, Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim) & ") and ('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" & Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj").ToString.Trim.Replace("'", "''") & "%')", "", "FIRMA")
                    Else
                        Dane_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim = "", -1, Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim) & ") ", "", "FIRMA")

                    End If
                End If

                ListBox1.DataSource = Dane_Kontrahenci
                ' More than 5 contractors gives a 10-row list box, for example 6 rows gives 10
                ' visible lines. Five or fewer gives 5 visible lines.
                If (Dane_Kontrahenci.Rows.Count > 5) Then
                    ListBox1.Rows = 10
                Else
                    ListBox1.Rows = 5
                End If

                ' Items show the bracketed code and name string and carry Knt_KntID as their
                ' value. That value is what Aktualny_Klient_ID holds.
                ListBox1.DataTextField = "nazwa"
                ListBox1.DataValueField = "Knt_KntID"

                ListBox1.DataBind()

                ' With no client chosen yet, the first list entry becomes the current client.
                If IsNothing(Session(Session.SessionID.ToString + "Aktualny_Klient_ID")) Then
                    ListBox1.SelectedIndex = 0
                    Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
                End If
                ' A non-empty search that matched anything forces the current client to the first
                ' match, overriding the selection stored by the search button.
                If Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj").ToString.Trim <> "" And Dane_Kontrahenci.Rows.Count > 0 Then
                    Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = Dane_Kontrahenci.Rows(0).Item("Knt_KntID")
                End If
                ' Reselects the stored client in the freshly bound list.
                ListBox1.SelectedValue = Session(Session.SessionID.ToString + "Aktualny_Klient_ID")

                Panel_Handlowiec.Visible = True

            Else
                Label1.Text = ""
                ' Outside sales mode, the operator ID itself is used as the client ID that filters
                ' Pod_PodID below.
                Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID")
                Panel_Handlowiec.Visible = False
            End If

            Dim kwerenda_select As String

            kwerenda_select = ""
            ' The document label falls back in order: the foreign number if it is non-empty, then
            ' the full number, then the description.
            kwerenda_select &= "CASE WHEN BZd_NumerObcy <> '' THEN BZd_NumerObcy ELSE (CASE WHEN BZd_NumerPelny <> '' THEN BZd_NumerPelny ELSE BZd_Opis END) END as [dokument], "
            ' Status mapping: 1 gives 'N' when BZd_KwotaRoz is 0 and 'C' otherwise, 2 gives 'R',
            ' and any other value gives '?'. Rows with 0 are excluded by the WHERE clause, so '-'
            ' does not appear.
            kwerenda_select &= "CASE BZd_Rozliczono WHEN 0 THEN '-' WHEN 1 THEN (CASE WHEN BZd_KwotaRoz = 0 THEN 'N' ELSE 'C' END) WHEN 2 THEN 'R' ELSE '?' END  as [status],"
            kwerenda_select &= "CONVERT(nvarchar(10), CDN.BnkZdarzenia.BZd_DataDok,120)  as [data dokumentu],"
            ' Due dates in year 2100 or later show as NULL. Style 120 cut to 10 characters yields
            ' yyyy-mm-dd.
            kwerenda_select &= "CONVERT(nvarchar(10),  CASE WHEN YEAR(BZd_Termin) < 2100 THEN BZd_Termin ELSE NULL END ,120) as [termin], "
            kwerenda_select &= "CDN.BnkZdarzenia.BZd_KwotaSys as [kwota PLN], "

            ' The remainder is BZd_KwotaSys - BZd_KwotaRozSys when the direction is 1 or -1, and 0
            ' for any other direction. Only one of the two CASE terms can be non-zero. Settled
            ' equals the total minus this remainder. Example: total 1000, KwotaRozSys 300,
            ' direction 1 gives 700 still open and 300 settled.
            kwerenda_select &= "(CDN.BnkZdarzenia.BZd_KwotaSys "
            kwerenda_select &= " - (CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN 1 THEN BZd_KwotaSys - BZd_KwotaRozSys ELSE 0 END END  "
            kwerenda_select &= " + CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN - 1 THEN BZd_KwotaSys - BZd_KwotaRozSys ELSE 0 END END)) AS [rozliczono w PLN], "

            ' Same remainder expression as above, shown on its own as the amount still open in
            ' PLN.
            kwerenda_select &= "(CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN 1 THEN BZd_KwotaSys - BZd_KwotaRozSys ELSE 0 END END  "
            kwerenda_select &= " + CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN - 1 THEN BZd_KwotaSys - BZd_KwotaRozSys ELSE 0 END END) AS [do rozliczenia w PLN], "

            ' An empty currency code is shown as PLN.
            kwerenda_select &= "CASE WHEN BZd_Waluta <> '' THEN BZd_Waluta ELSE 'PLN' END as [waluta], "
            kwerenda_select &= "CDN.BnkZdarzenia.BZd_Kwota as [kwota w walucie], "

            ' Mirrors the PLN settled and open columns, using BZd_Kwota and BZd_KwotaRoz in the
            ' document currency.
            kwerenda_select &= "(CDN.BnkZdarzenia.BZd_Kwota "
            kwerenda_select &= " - (CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN 1 THEN BZd_Kwota - BZd_KwotaRoz ELSE 0 END END "
            kwerenda_select &= " + CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN - 1 THEN BZd_Kwota - BZd_KwotaRoz ELSE 0 END END)) as [rozliczono w walucie], "

            kwerenda_select &= "(CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN 1 THEN BZd_Kwota - BZd_KwotaRoz ELSE 0 END END "
            kwerenda_select &= " + CASE BZd_Rozliczono WHEN 0 THEN NULL ELSE CASE BZd_Kierunek WHEN - 1 THEN BZd_Kwota - BZd_KwotaRoz ELSE 0 END END) as [do rozliczenia w walucie] "

            ' PodmiotyView is joined on both the entity ID and the entity type, so an ID cannot
            ' match a row of a different type.
            Dim kwerenda_from As String = "CDN.BnkZdarzenia LEFT OUTER JOIN CDN.BnkRachunki ON CDN.BnkZdarzenia.BZd_BRaID = CDN.BnkRachunki.BRa_BRaID LEFT OUTER JOIN CDN.PodmiotyView ON CDN.BnkZdarzenia.BZd_PodmiotID = CDN.PodmiotyView.Pod_PodId AND  CDN.BnkZdarzenia.BZd_PodmiotTyp = CDN.PodmiotyView.Pod_PodmiotTyp"

            Dim kwerenda_where As String = ""

            Dim kwerenda_order As String = ""
            ' The ORDER BY text comes from the Sorting handler, for example "[termin] DESC". It
            ' stays empty until a header is clicked.
            If Not IsNothing(Session(Session.SessionID.ToString + "Rozliczenia_SORT")) Then kwerenda_order = Session(Session.SessionID.ToString + "Rozliczenia_SORT")

            ' Columns are rebuilt from the result table on each rebuild. Clearing first keeps
            ' repeated rebuilds from appending duplicate columns.
            GridView1.Columns.Clear()


            ' By default, fully settled entries (BZd_Rozliczono = 2) are hidden.
            If IsNothing(Session(Session.SessionID.ToString + "Rozliczenia_Rozliczone")) Then Session(Session.SessionID.ToString + "Rozliczenia_Rozliczone") = False
            CheckBox1.Checked = Session(Session.SessionID.ToString + "Rozliczenia_Rozliczone")

            ' kwerenda_where is empty, so no leading AND is added. With the checkbox off and
            ' client 15, the filter reads "(BZd_Rozliczono <> 2) AND (BZd_Rozliczono <> 0) AND
            ' (Pod_PodID = '15')". The client ID has its quotes doubled.
            Dim Dane_Rozliczenia As DataTable = Tabela_Select_local(kwerenda_select, kwerenda_from, kwerenda_where & IIf(Not kwerenda_where.Trim = "", " AND ", "") & IIf(Session(Session.SessionID.ToString + "Rozliczenia_Rozliczone"), "", " (CDN.BnkZdarzenia.BZd_Rozliczono <> 2) AND ") & " (CDN.BnkZdarzenia.BZd_Rozliczono <> 0) AND " & "(CDN.PodmiotyView.Pod_PodID = '" & Replace(CStr(Session(Session.SessionID.ToString + "Aktualny_Klient_ID")), "'", "''") & "')", kwerenda_order.Trim, "Firma")

            ' Each result column becomes one grid column, with Boolean columns as checkboxes. The
            ' SortExpression is the column alias, for example "kwota PLN", which the Sorting
            ' handler wraps in brackets.
            For Each column As DataColumn In Dane_Rozliczenia.Columns
                If column.DataType.Name = "Boolean" Then
                    Dim checkBoxField As New CheckBoxField()
                    checkBoxField.HeaderText = column.ColumnName
                    checkBoxField.DataField = column.ColumnName
                    checkBoxField.SortExpression = column.ColumnName
                    GridView1.Columns.Add(checkBoxField)
                Else
                    Dim boundField As New BoundField()
                    boundField.HeaderText = column.ColumnName
                    boundField.DataField = column.ColumnName
                    boundField.SortExpression = column.ColumnName
                    GridView1.Columns.Add(boundField)
                End If
            Next
            GridView1.AutoGenerateColumns = False

            GridView1.DataSource = Dane_Rozliczenia
            GridView1.DataBind()

            Session(Session.SessionID.ToString + "Rozliczenia_Load") = False
        End If
    End Sub

    Private Sub GridView1_RowCommand(sender As Object, e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView1.RowCommand
    End Sub

    ''' <summary>
    ''' The cell indices follow the SELECT column order: 0 is the document, 6 is the amount open in
    ''' PLN, and 10 is the amount open in the document currency. Reordering the SELECT changes which
    ''' cells get coloured.
    ''' </summary>
    Private Sub GridView1_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            Try
                With e.Row
                    Dim TD_numer = CType(.Cells(0), DataControlFieldCell)
                    Dim TD_do_rozliczenia_kwota = CType(.Cells(6), DataControlFieldCell)
                    Dim TD_do_rozliczenia_kwota_w_walucie = CType(.Cells(10), DataControlFieldCell)

                    ' A non-zero PLN remainder turns the document and that amount red. Zero turns
                    ' only the document green. CDbl parses the text with the current culture. If
                    ' the text does not convert, the exception is swallowed and the row keeps its
                    ' default colours.
                    If CDbl(TD_do_rozliczenia_kwota.Text) <> 0 Then
                        TD_numer.ForeColor = Drawing.Color.Red
                        TD_do_rozliczenia_kwota.ForeColor = Drawing.Color.Red
                    Else
                        TD_numer.ForeColor = Drawing.Color.Green
                    End If
                    ' A non-zero currency remainder turns that cell red. Zero leaves it
                    ' uncoloured.
                    If CDbl(TD_do_rozliczenia_kwota_w_walucie.Text) <> 0 Then
                        TD_do_rozliczenia_kwota_w_walucie.ForeColor = Drawing.Color.Red
                    End If
                End With
            Catch ex As Exception
            End Try
        End If
    End Sub

    Protected Sub GridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridView1.Sorting
        ' One direction is shared by all columns and flips on every click. The first click gives
        ' DESC because an unset value is not "DESC". Clicking "termin" then "waluta" gives
        ' "[termin] DESC" followed by "[waluta] ASC".
        If Session(Session.SessionID.ToString + "Rozliczenia_SORT_Kierunek") = "DESC" Then
            Session(Session.SessionID.ToString + "Rozliczenia_SORT_Kierunek") = "ASC"
        Else
            Session(Session.SessionID.ToString + "Rozliczenia_SORT_Kierunek") = "DESC"
        End If
        ' Doubling "]" keeps the bracketed alias valid as a SQL Server identifier.
        Session(Session.SessionID.ToString + "Rozliczenia_SORT") = "[" + e.SortExpression.Replace("]", "]]") + "] " & Session(Session.SessionID.ToString + "Rozliczenia_SORT_Kierunek")
        Session(Session.SessionID.ToString + "Rozliczenia_Load") = True
        ' Redirecting with the flag set makes Page_Load rebuild the grid using the new ORDER BY.
        Response.Redirect("~/Rozliczenia.aspx")
    End Sub

    Protected Sub Button_Odswiez_Click(sender As Object, e As EventArgs) Handles Button_Odswiez.Click
        Session(Session.SessionID.ToString + "Rozliczenia_Load") = True
        Response.Redirect("~/Rozliczenia.aspx")
    End Sub

    Sub New()
        ' Each new page instance, created once per request, stores itself in the shared
        ' GenerujDokumenty member, replacing the previous instance.
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    Protected Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        ' Page_Load reads this value to decide whether settled entries (status 2) are filtered
        ' out.
        Session(Session.SessionID.ToString + "Rozliczenia_Rozliczone") = CheckBox1.Checked
        Session(Session.SessionID.ToString + "Rozliczenia_Load") = True

        Response.Redirect("~/Rozliczenia.aspx")
    End Sub

    Protected Sub Button_Kontrahent_Szukaj_Click(sender As Object, e As EventArgs) Handles Button_Kontrahent_Szukaj.Click
        Session(Session.SessionID.ToString + "Rozliczenia_Load") = True
        ' Keeps the current selection as the fallback client. Page_Load replaces it with the first
        ' match when the search finds anything.
        Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
        Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj") = TextBox_Kontrahent_Szukaj.Text

        Response.Redirect("~/Rozliczenia.aspx")
    End Sub

    Protected Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        Session(Session.SessionID.ToString + "Rozliczenia_Load") = True
        Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
        ' Clearing the search shows the full list again and stops Page_Load from overriding the
        ' chosen client with the first search match.
        Session(Session.SessionID.ToString + "Rozliczenia_Aktualny_Klient_Szukaj") = ""

        Response.Redirect("~/Rozliczenia.aspx")
    End Sub
End Class
