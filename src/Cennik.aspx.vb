Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Cennik
    Inherits System.Web.UI.Page

    Public Sub New()
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    ''' <summary>
    ''' Rebuilds the whole page only while the Session flag Cennik_Load is True, then sets it back
    ''' to False at the end, so postbacks that only fire an event handler skip the database work.
    ''' When the flag was never set, the comparison with True is False and nothing is built here.
    ''' The focus restore at the end runs on every request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A missing user ID compares equal to 0 under late binding, so a session with no login is
        ' also sent to the login page. Response.Redirect with one argument ends the response, so
        ' nothing below runs for it.
        If Session(Session.SessionID.ToString + "Użytkownik_ID") = 0 Then
            Response.Redirect("Logowanie.aspx")
        End If

        ' The master page's menu buttons follow per-session Boolean flags. A flag that was never
        ' stored converts to False and hides its button.
        CType(Master.FindControl("Button_Cennik"), Button).Visible = CType(Session(Session.SessionID.ToString + "Button_Cennik"), Boolean)
        CType(Master.FindControl("Button_Zamowienia"), Button).Visible = CType(Session(Session.SessionID.ToString + "Button_Zamowienia"), Boolean)
        CType(Master.FindControl("Button_Rozliczenia"), Button).Visible = CType(Session(Session.SessionID.ToString + "Button_Rozliczenia"), Boolean)
        CType(Master.FindControl("Button_KNF"), Button).Visible = CType(Session(Session.SessionID.ToString + "Button_KNF"), Boolean)
        CType(Master.FindControl("Button_Profil"), Button).Visible = CType(Session(Session.SessionID.ToString + "Button_Profil"), Boolean)


        ' The tile basket totals use plain keys, without the session-ID prefix used elsewhere.
        ' They start at 0 so the arithmetic in the tile RowCommand handler and the labels near the
        ' end of Page_Load always have a number.
        If IsNothing(Session("Kafelki_Ilosc")) = True Then Session("Kafelki_Ilosc") = 0
        If IsNothing(Session("Kafelki_Wartosc")) = True Then Session("Kafelki_Wartosc") = 0


        If Session(Session.SessionID.ToString + "Cennik_Load") = True Then

            ' Appending an empty string turns a missing stored search into "" instead of Nothing.
            TextBox_Szukaj.Text = Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") & ""
            'Jeżeli zalogowany użytkownik to nie KNF panel Button_Handlowiec widoczny
            If Session(Session.SessionID.ToString + "Button_Handlowiec") And Not (Session(Session.SessionID.ToString + "Button_KNF")) Then

                ' For a super user this gives "   (pracujesz w trybie  SUPER HANDLOWCA)", with two
                ' spaces before SUPER. For anyone else it gives "   (pracujesz w trybie
                ' HANDLOWCA)".
                Label1.Text = "   (pracujesz w trybie " & IIf(Session(Session.SessionID.ToString + "Użytkownik_Super_Handlowiec"), " SUPER ", "") & "HANDLOWCA)"

                ' Starting the contractor filter at "" lets the Trim calls below run without a
                ' null check.
                If IsNothing(Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj")) Then Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj") = ""

                Dim dt_Kontrahenci As New DataTable
                ' A super user sees every row of CDN.Kontrahenci. Any other user sees only rows
                ' whose Knt_OpiekunTyp is 8 and whose Knt_OpiekunId equals his Optima operator ID.
                ' In both cases a non-blank filter text is matched with LIKE '%text%' against the
                ' same "[code] name1 name2 name3" string that the list displays. Single quotes in
                ' the text are doubled so it stays inside its SQL literal.
                If Session(Session.SessionID.ToString + "Użytkownik_Super_Handlowiec") Then

                    If Not (Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj").ToString.Trim = "") Then
                        dt_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" + Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj").ToString.Trim.Replace("'", "''") + "%')", "", "FIRMA")
                    Else
                        dt_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "", "", "FIRMA")
                    End If
                Else

                    If Not (Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj").ToString.Trim = "") Then
                        ' A blank operator ID is replaced by -1, so the generated condition still
                        ' reads Knt_OpiekunId = -1 and does not end in "= )".
                        dt_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim = "", -1, Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim) & ") and ('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" & Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj").ToString.Trim.Replace("'", "''") & "%')", "", "FIRMA")
                    Else
                        dt_Kontrahenci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim = "", -1, Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID").ToString.Trim) & ") ", "", "FIRMA")
                    End If
                End If

                ListBox1.DataSource = dt_Kontrahenci
                ' Lists with more than five contractors get ten visible rows and shorter ones get
                ' five. For example, 3 rows give Rows = 5 and 12 rows give Rows = 10.
                If dt_Kontrahenci.Rows.Count > 5 Then
                    ListBox1.Rows = 10
                Else
                    ListBox1.Rows = 5
                End If
                ListBox1.DataTextField = "nazwa"
                ' Each item carries Knt_KntID as its value. Aktualny_Klient_ID stores that same
                ' value, and the selection code below compares against it.
                ListBox1.DataValueField = "Knt_KntID"
                ListBox1.DataBind()

                ' When no current contractor is stored, or the stored one is blank, the first
                ' listed contractor becomes current.
                If IsNothing(Session(Session.SessionID.ToString + "Aktualny_Klient_ID")) Then
                    ListBox1.SelectedIndex = 0
                    Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
                End If
                If Session(Session.SessionID.ToString + "Aktualny_Klient_ID").ToString.Trim = "" Then
                    ListBox1.SelectedIndex = 0
                    Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
                End If

                ' A non-blank contractor search moves the current contractor to the first row
                ' returned, so the page follows the first match rather than an earlier choice.
                If Not (Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj").ToString.Trim = "") And dt_Kontrahenci.Rows.Count > 0 Then
                    Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = dt_Kontrahenci.Rows(0).Item("Knt_KntID")
                End If

                ' Setting SelectedValue to an ID the list does not contain can throw, and the
                ' empty Catch absorbs that. When the assignment goes through but the selected
                ' value still differs from the stored ID, the first item becomes both the
                ' selection and the current contractor.
                Try
                    ListBox1.SelectedValue = Session(Session.SessionID.ToString + "Aktualny_Klient_ID")
                    If Not (ListBox1.SelectedValue = Session(Session.SessionID.ToString + "Aktualny_Klient_ID")) Then
                        ListBox1.SelectedIndex = 0
                        Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
                    End If
                Catch ex As Exception
                End Try

                ' Rep mode shows the contractor panel and the add-goods button.
                Panel_Handlowiec.Visible = True
                Button_Dodaj_Towar.Visible = True

            Else
                Label1.Text = ""
                ' Outside rep mode there is no contractor choice. Aktualny_Klient_ID takes the
                ' user's own Optima operator ID instead.
                Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = Session(Session.SessionID.ToString + "Użytkownik_Optima_OperatorID")
                Panel_Handlowiec.Visible = False
                Button_Dodaj_Towar.Visible = False

            End If

            '_____________________________________________________________________________________
            ' Wyswietlenie Grupy
            If Session(Session.SessionID.ToString + "CheckBox_Grupy_Mozna") Then
                ' The group filter is offered only when CheckBox_Grupy_Mozna is set in Session.
                ' The tree itself is built only while Cennik_Pokaz_Grupy is on.
                CheckBox_Pokaz_Grupy.Visible = True

                CheckBox_Pokaz_Grupy.Checked = CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_Grupy"), Boolean)

                If CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_Grupy"), Boolean) Then
                    Panel_Grupy.Visible = True


                    ' Clearing first means a rebuild never adds a second copy of the nodes.
                    TreeView_Grupy.Nodes.Clear()

                    Dim pom_Grupa_Nazwa As String = "'[' + TwG_Kod + '] ' + TwG_Nazwa as Nazwa"
                    ' With group names turned off, each label is only the bracketed code, for
                    ' example "[ABC]" instead of "[ABC] Name".
                    If Session(Session.SessionID.ToString + "CheckBox_Grupy_Nazwa") = False Then
                        pom_Grupa_Nazwa = "'[' + TwG_Kod + ']' as Nazwa"
                    End If


                    ' The roots are groups whose TwG_GrONumer equals the Session value
                    ' Grupy_Pokazuj_Od and whose TwG_GidTyp and TwG_GrOTyp are both -16. The same
                    ' name expression and the tree go to PopulateTreeView together with -1,
                    ' Nothing and "GRUPY".
                    PopulateTreeView(Tabela_Select_local("TwG_GIDNumer, " + pom_Grupa_Nazwa, "cdn.TwrGrupy", "(TwG_GidTyp=-16 and TwG_GrOTyp=-16 ) and TwG_GrONumer= " & Session(Session.SessionID.ToString + "Grupy_Pokazuj_Od"), "", "Firma"), -1, Nothing, pom_Grupa_Nazwa, TreeView_Grupy, "GRUPY")
                Else
                    Panel_Grupy.Visible = False
                End If
            Else
                CheckBox_Pokaz_Grupy.Visible = False
                Panel_Grupy.Visible = False
            End If
            '_____________________________________________________________________________________
            ' Wyswietlenie Dostawcy
            If Session(Session.SessionID.ToString + "CheckBox_Dostawcy_Mozna") Then

                CheckBox_Pokaz_Dostawce.Visible = True

                CheckBox_Pokaz_Dostawce.Checked = CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_Dostawcow"), Boolean)

                If CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_Dostawcow"), Boolean) Then
                    Panel_Dostawcy.Visible = True
                    ' Items are cleared before DataBind so the supplier list holds only the
                    ' current query's rows.
                    CheckBoxList_Dostawcy.Items.Clear()

                    Dim pom_Grupa_Nazwa As String = "'[' +  CDN.Kontrahenci.Knt_Kod + '] ' + CDN.Kontrahenci.Knt_Nazwa1 as Nazwa"
                    If Session(Session.SessionID.ToString + "CheckBox_Dostawcy_Nazwa") = False Then
                        pom_Grupa_Nazwa = "'[' +  CDN.Kontrahenci.Knt_Kod + ']' as Nazwa"
                    End If

                    ' The inner join keeps only contractors linked to at least one product through
                    ' Twr_KntId. The filter argument carries a GROUP BY after an always-true 1=1,
                    ' so each supplier is listed once. The ID is aliased TwG_GIDNumer so every
                    ' filter list binds the same value field name.
                    CheckBoxList_Dostawcy.DataSource = Tabela_Select_local("Knt_KntID as TwG_GIDNumer, " + pom_Grupa_Nazwa, "CDN.Towary INNER JOIN CDN.Kontrahenci ON CDN.Towary.Twr_KntId = CDN.Kontrahenci.Knt_KntId", "1=1 GROUP BY CDN.Kontrahenci.Knt_Kod, CDN.Kontrahenci.Knt_Nazwa1, CDN.Kontrahenci.Knt_KntId ", "", "Firma")

                    CheckBoxList_Dostawcy.DataTextField = "Nazwa"
                    CheckBoxList_Dostawcy.DataValueField = "TwG_GIDNumer"
                    CheckBoxList_Dostawcy.DataBind()
                Else
                    Panel_Dostawcy.Visible = False
                End If
            Else
                CheckBox_Pokaz_Dostawce.Visible = False
                Panel_Dostawcy.Visible = False
            End If
            '_____________________________________________________________________________________
            ' Wyswietlenie Producentow
            If Session(Session.SessionID.ToString + "CheckBox_Producenci_Mozna") Then

                CheckBox_Pokaz_Producentow.Visible = True
                CheckBox_Pokaz_Producentow.Checked = CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_Producentow"), Boolean)

                If CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_Producentow"), Boolean) Then
                    Panel_Producenci.Visible = True

                    CheckBoxList_Producenci.Items.Clear()

                    Dim pom_Grupa_Nazwa As String = "'[' + Prd_Kod + '] ' + Prd_Nazwa as Nazwa"
                    If Session(Session.SessionID.ToString + "CheckBox_Producenci_Nazwa") = False Then
                        pom_Grupa_Nazwa = "'[' + Prd_Kod + ']' as Nazwa"
                    End If

                    ' Producers come from cdn.Producenci with an empty filter. Their ID uses the
                    ' same TwG_GIDNumer alias as the supplier list.
                    CheckBoxList_Producenci.DataSource = Tabela_Select_local("Prd_PrdId as TwG_GIDNumer, " + pom_Grupa_Nazwa, "cdn.Producenci", "", "", "Firma")

                    CheckBoxList_Producenci.DataTextField = "Nazwa"
                    CheckBoxList_Producenci.DataValueField = "TwG_GIDNumer"
                    CheckBoxList_Producenci.DataBind()
                Else
                    Panel_Producenci.Visible = False
                End If
            Else
                CheckBox_Pokaz_Producentow.Visible = False
                Panel_Producenci.Visible = False
            End If

            '_____________________________________________________________________________________
            ' Wyswietlenie Panelu Szukania 
            If (CheckBox_Pokaz_Grupy.Visible) Or (CheckBox_Pokaz_Dostawce.Visible) Or (CheckBox_Pokaz_Producentow.Visible) Then
                ' The search panels appear when at least one of the three filter checkboxes was
                ' made visible above, whether or not its own panel is open.
                PanelSzukanie1.Visible = True
                PanelSzukanie2.Visible = True
            Else
                PanelSzukanie1.Visible = False
                PanelSzukanie2.Visible = False
            End If

            Dim Label_Sciezka2 As Label = Master.FindControl("Label_Sciezka2")
            Label_Sciezka2.Text = "Cennik"

            ' With no order number in Session, the add-to-current-order buttons stay hidden and
            ' the text returns to the "(NOWE)" form. Otherwise they show the number, unless
            ' Nie_Bufor is True; that flag defaults to False when absent. The list-grid row
            ' commands test Button_Dodaj_Do_Biezacego.Visible to choose between the current and a
            ' new order.
            If IsNothing(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia")) Then
                Button_Dodaj_Do_Biezacego.Text = "Dodaj do zamówienia (NOWE)"
                Button_Dodaj_Do_Biezacego.Visible = False
                Button_Dodaj1.Visible = False
            Else
                If IsNothing(Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor")) Then Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor") = False
                If Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor") = False Then
                    ' An order number of 123 gives "Dodaj do zamówienia (123)".
                    ' Button_Dodaj_Do_Biezacego_Click later looks for "(NOWE)" in this text.
                    Button_Dodaj_Do_Biezacego.Text = "Dodaj do zamówienia (" & Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") & ")"
                    Button_Dodaj_Do_Biezacego.Visible = True
                    Button_Dodaj1.Visible = True

                Else
                    Button_Dodaj_Do_Biezacego.Text = "Dodaj do zamówienia (NOWE)"
                    Button_Dodaj_Do_Biezacego.Visible = False
                    Button_Dodaj1.Visible = False
                End If
            End If


            ' The Cennik_Zerowe choice defaults to False and is passed to both Oddaj_Cennik calls
            ' below.
            If IsNothing(Session(Session.SessionID.ToString + "Cennik_Zerowe")) Then Session(Session.SessionID.ToString + "Cennik_Zerowe") = False
            CheckBox1.Checked = CType(Session(Session.SessionID.ToString + "Cennik_Zerowe"), Boolean)

            If IsNothing(Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia")) Then Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = False

            ' The list/tile choice defaults from the application setting Czy_Kafelki. "TAK", in
            ' any letter case and with surrounding spaces ignored, means tiles.
            If IsNothing(Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista")) Then Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = IIf(My.Settings.Czy_Kafelki.Trim.ToUpper = "TAK", True, False)
            ' Tile view turns photos on for the session, so the photo checkbox shows as checked
            ' while tiles are shown.
            If Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = True Then Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = True
            CheckBox_Pokaz_Zdjecia.Checked = CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia"), Boolean)

            If IsNothing(Session(Session.SessionID.ToString + "Cennik_Pokaz_ZdjeciaTylko")) Then
                ' The only-with-photos default comes from Oddaj_KNF. An empty value counts as
                ' True, "TRUE" in any letter case counts as True, and anything else counts as
                ' False. The result is stored, so later loads skip this lookup.
                Dim pom_KNF As Object = Oddaj_KNF("CheckBox_PokazujTylkoZeZdjeciami")
                Session(Session.SessionID.ToString + "Cennik_Pokaz_ZdjeciaTylko") = IIf(pom_KNF = "", True, IIf(pom_KNF.ToString.ToUpper = "TRUE", True, False))
            End If
            CheckBox_Pokaz_Zdjecia0.Checked = CType(Session(Session.SessionID.ToString + "Cennik_Pokaz_ZdjeciaTylko"), Boolean)

            ' The first load shows 50 rows with radio option 0 selected, matching the mapping in
            ' RadioButtonList1_SelectedIndexChanged.
            If IsNothing(Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji")) Then Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji") = 50

            If IsNothing(Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji_ID")) Then Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji_ID") = 0
            RadioButtonList1.SelectedIndex = CType(Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji_ID"), Integer)

            ' The main price list is requested with "" as the last argument, and the second grid
            ' below uses "0". The RowDataBound handlers pass the same pair of values to the photo
            ' and description loaders.
            Dim pom__dt_Towary1 As DataTable = Pom_Cennik.Oddaj_Cennik(Me, Session(Session.SessionID.ToString + "Cennik_Zerowe"), Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji"), Session(Session.SessionID.ToString + "Użytkownik_Magazyny"), Session(Session.SessionID.ToString + "Optima_Kod_Atrybutu_FOTO_DeA_DeAId"), "")
            CheckBox_Pokaz_Zdjecia.Visible = Session(Session.SessionID.ToString + "Zdjecia")

            ' Grid columns are generated from the returned table. Boolean columns become
            ' CheckBoxFields and everything else becomes BoundFields. Each is sortable by its own
            ' column name, which GridView1_Sorting receives as SortExpression. The new columns are
            ' appended after any already in GridView1.Columns.
            For Each dc As DataColumn In pom__dt_Towary1.Columns
                If dc.DataType.Name = "Boolean" Then
                    Dim Kolumna As New CheckBoxField()
                    Kolumna.HeaderText = dc.ColumnName
                    Kolumna.DataField = dc.ColumnName
                    Kolumna.SortExpression = dc.ColumnName
                    GridView1.Columns.Add(Kolumna)
                Else
                    Dim Kolumna As New BoundField()
                    Kolumna.HeaderText = dc.ColumnName
                    Kolumna.DataField = dc.ColumnName
                    Kolumna.SortExpression = dc.ColumnName
                    GridView1.Columns.Add(Kolumna)
                End If
            Next
            GridView1.AutoGenerateColumns = False
            GridView1.DataSource = pom__dt_Towary1
            ' The list grid is still built and bound in tile mode; it is only hidden.
            GridView1.Visible = (Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = False)


            ' Every column first gets 150px. After binding, columns from index 4 on are widened to
            ' 100%. With 10 columns, indexes 0 to 3 keep 150px and 4 to 9 get 100%.
            For i = 0 To GridView1.Columns.Count - 1
                GridView1.Columns(i).ItemStyle.Width = New Unit("150px")
            Next
            GridView1.DataBind()
            For i = 4 To GridView1.Columns.Count - 1
                GridView1.Columns(i).ItemStyle.Width = New Unit("100%")
            Next

            ' Column 2 is hidden when photos are off. The last three columns are hidden only after
            ' DataBind, so they were visible while GridView1_RowDataBound read them: the last cell
            ' as the photo key and the two before it as description inputs.
            If Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = False Then GridView1.Columns(2).Visible = False
            GridView1.Columns(GridView1.Columns.Count - 3).Visible = False
            GridView1.Columns(GridView1.Columns.Count - 2).Visible = False
            GridView1.Columns(GridView1.Columns.Count - 1).Visible = False


            ' The second price list, requested with "0", feeds GridView2 inside
            ' PanelProduktyDedykowane. Columns, widths and hidden trailing columns are built
            ' exactly as for GridView1.
            Dim pom__dt_Towary2 As DataTable = Pom_Cennik.Oddaj_Cennik(Me, Session(Session.SessionID.ToString + "Cennik_Zerowe"), Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji"), Session(Session.SessionID.ToString + "Użytkownik_Magazyny"), Session(Session.SessionID.ToString + "Optima_Kod_Atrybutu_FOTO_DeA_DeAId"), "0")
            CheckBox_Pokaz_Zdjecia.Visible = Session(Session.SessionID.ToString + "Zdjecia")

            For Each dc As DataColumn In pom__dt_Towary2.Columns
                If dc.DataType.Name = "Boolean" Then
                    Dim Kolumna As New CheckBoxField()
                    Kolumna.HeaderText = dc.ColumnName
                    Kolumna.DataField = dc.ColumnName
                    Kolumna.SortExpression = dc.ColumnName
                    GridView2.Columns.Add(Kolumna)
                Else
                    Dim Kolumna As New BoundField()
                    Kolumna.HeaderText = dc.ColumnName
                    Kolumna.DataField = dc.ColumnName
                    Kolumna.SortExpression = dc.ColumnName
                    GridView2.Columns.Add(Kolumna)
                End If
            Next
            GridView2.AutoGenerateColumns = False
            GridView2.DataSource = pom__dt_Towary2
            For i = 0 To GridView2.Columns.Count - 1
                GridView2.Columns(i).ItemStyle.Width = New Unit("150px")
            Next
            GridView2.DataBind()
            For i = 4 To GridView2.Columns.Count - 1
                GridView2.Columns(i).ItemStyle.Width = New Unit("100%")
            Next


            ' This uses the same hiding rule as GridView1. Here too the trailing columns are
            ' hidden after binding, so GridView2_RowDataBound could read them.
            If Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = False Then GridView2.Columns(2).Visible = False
            GridView2.Columns(GridView2.Columns.Count - 3).Visible = False
            GridView2.Columns(GridView2.Columns.Count - 2).Visible = False
            GridView2.Columns(GridView2.Columns.Count - 1).Visible = False


            ' The dedicated panel shows only when the second query returned at least one row.
            If pom__dt_Towary2.Rows.Count > 0 Then
                PanelProduktyDedykowane.Visible = True
            Else
                PanelProduktyDedykowane.Visible = False
            End If

            If Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = True Then

                'Tworzenie Zawartości GridWiew
                '**************************************************************

                Dim Col_Index As Integer = 0
                ' Every column of the first table is added to each of the three tile grids. For
                ' the price, EAN and name columns, the index that Dodaj_Column_Do_Grid_Kafelki
                ' returns is stored under a key containing the grid's ID.
                ' GridViewProduktyKafelki_RowDataBound rebuilds that key from its sender's ID to
                ' find the cells. All other columns overwrite one shared xxx_KolIndex key.
                For Each dc As DataColumn In pom__dt_Towary1.Columns
                    Col_Index = Dodaj_Column_Do_Grid_Kafelki(GridViewProduktyKafelki1, dc)

                    Select Case dc.ColumnName
                        Case "Cena klienta po rabacie"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki1_Cena_Knt_Po_Rabacie_KolIndex") = Col_Index
                        Case "EAN"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki1_EAN_KolIndex") = Col_Index
                        Case "Nazwa"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki1_Nazwa_KolIndex") = Col_Index
                        Case Else
                            Session(Session.SessionID.ToString + "xxx_KolIndex") = Col_Index
                    End Select

                    Col_Index = Dodaj_Column_Do_Grid_Kafelki(GridViewProduktyKafelki2, dc)

                    Select Case dc.ColumnName
                        Case "Cena klienta po rabacie"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki2_Cena_Knt_Po_Rabacie_KolIndex") = Col_Index
                        Case "EAN"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki2_EAN_KolIndex") = Col_Index
                        Case "Nazwa"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki2_Nazwa_KolIndex") = Col_Index
                        Case Else
                            Session(Session.SessionID.ToString + "xxx_KolIndex") = Col_Index
                    End Select

                    Col_Index = Dodaj_Column_Do_Grid_Kafelki(GridViewProduktyKafelki3, dc)

                    Select Case dc.ColumnName
                        Case "Cena klienta po rabacie"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki3_Cena_Knt_Po_Rabacie_KolIndex") = Col_Index
                        Case "EAN"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki3_EAN_KolIndex") = Col_Index
                        Case "Nazwa"
                            Session(Session.SessionID.ToString + "GridViewProduktyKafelki3_Nazwa_KolIndex") = Col_Index
                        Case Else
                            Session(Session.SessionID.ToString + "xxx_KolIndex") = Col_Index
                    End Select

                Next

                ' Copy followed by Rows.Clear gives an empty table with the same columns, ready
                ' for ImportRow.
                Dim pom_Towary_1 As DataTable = pom__dt_Towary1.Copy
                pom_Towary_1.Rows.Clear()

                Dim pom_Towary_2 As DataTable = pom__dt_Towary1.Copy
                pom_Towary_2.Rows.Clear()

                Dim pom_Towary_3 As DataTable = pom__dt_Towary1.Copy
                pom_Towary_3.Rows.Clear()


                ' Rows are dealt round-robin: the 1st, 4th, 7th and so on go to grid 1, the 2nd,
                ' 5th and so on to grid 2, and the 3rd, 6th and so on to grid 3. The counter
                ' returns to 0 after each third row. With 7 rows the grids get 3, 2 and 2 rows.
                Dim Nr_Wiersza = 0
                For Each dr As DataRow In pom__dt_Towary1.Rows

                    Nr_Wiersza += 1
                    Select Case Nr_Wiersza
                        Case 1
                            pom_Towary_1.ImportRow(dr)
                        Case 2
                            pom_Towary_2.ImportRow(dr)
                        Case 3
                            pom_Towary_3.ImportRow(dr)
                            Nr_Wiersza = 0
                    End Select

                Next

                ' After binding, only column 0 stays visible, because the tile controls sit in
                ' cell 0. The data columns are hidden only after DataBind, so RowDataBound could
                ' still read their text.
                GridViewProduktyKafelki1.AutoGenerateColumns = False
                GridViewProduktyKafelki1.DataSource = pom_Towary_1
                GridViewProduktyKafelki1.DataBind()
                For i = 1 To GridViewProduktyKafelki1.Columns.Count - 1
                    GridViewProduktyKafelki1.Columns(i).Visible = False
                Next


                GridViewProduktyKafelki2.AutoGenerateColumns = False
                GridViewProduktyKafelki2.DataSource = pom_Towary_2
                GridViewProduktyKafelki2.DataBind()
                For i = 1 To GridViewProduktyKafelki2.Columns.Count - 1
                    GridViewProduktyKafelki2.Columns(i).Visible = False
                Next


                GridViewProduktyKafelki3.AutoGenerateColumns = False
                GridViewProduktyKafelki3.DataSource = pom_Towary_3
                GridViewProduktyKafelki3.DataBind()
                For i = 1 To GridViewProduktyKafelki3.Columns.Count - 1
                    GridViewProduktyKafelki3.Columns(i).Visible = False
                Next


                '************************************************************************
            Else
                ' In list mode the tile panel is hidden.
                PanelProduktyKafelki.Visible = False

            End If

            ' The basket counters show the plain-key totals kept by the tile RowCommand handler.
            Label_KoszykKafelki.Text = Session("Kafelki_Ilosc")
            Label_KoszykKafelki0.Text = Session("Kafelki_Wartosc")


            ' Supplier and producer checks are restored from saved item positions, not values.
            ' They match the right items only while the rebuilt list returns its items in the same
            ' order as when the positions were collected.
            If Session(Session.SessionID.ToString + "Cennik_Pokaz_Dostawcow") Then

                For Each pom In Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy
                    CheckBoxList_Dostawcy.Items(pom).Selected = True
                Next
            End If

            If Session(Session.SessionID.ToString + "Cennik_Pokaz_Producentow") Then
                For Each pom In Tbl_Cennik_Producenci_Zaznaczone_Indeksy
                    CheckBoxList_Producenci.Items(pom).Selected = True
                Next
            End If

            ' Clearing the flag means an ordinary postback does not rebuild. Every handler that
            ' wants a rebuild sets the flag again before redirecting.
            Session(Session.SessionID.ToString + "Cennik_Load") = False
        End If

        ' LastFocus holds the ClientID of the tile quantity box last clicked, set by the tile
        ' RowCommand handler. Scroll-position maintenance is turned off so it does not compete
        ' with putting the focus back on that box after the redirect.
        If Not IsNothing(Session(Session.SessionID.ToString + "LastFocus")) Then
            Me.Page.MaintainScrollPositionOnPostBack = False
            Page.SetFocus(Session(Session.SessionID.ToString + "LastFocus"))
        End If

    End Sub

    ''' <summary>
    ''' The search button shares the refresh path with the filter buttons.
    ''' </summary>
    Protected Sub Button_Szukaj_Click(sender As Object, e As System.EventArgs) Handles Button_Szukaj.Click
        Cennik_Odswiez_Click()
    End Sub

    ''' <summary>
    ''' A "Koszyk" command goes to the current order when its button is visible and to a new order
    ''' otherwise. Both order handlers gather quantities from every row of both list grids, not only
    ''' from the clicked row.
    ''' </summary>
    Private Sub GridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView1.RowCommand
        If e.CommandName = "Koszyk" Then
            If Button_Dodaj_Do_Biezacego.Visible = True Then
                Button_Dodaj_Do_Biezacego_Click(sender, e)
            Else
                Button_DodajNowe_Click(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' This routes exactly like GridView1_RowCommand, so the same order handlers read both list
    ''' grids whichever grid fired.
    ''' </summary>
    Private Sub GridView2_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView2.RowCommand
        If e.CommandName = "Koszyk" Then
            If Button_Dodaj_Do_Biezacego.Visible = True Then
                Button_Dodaj_Do_Biezacego_Click(sender, e)
            Else
                Button_DodajNowe_Click(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles PLUS and MINUS from all three tile grids. It finds the clicked row through the
    ''' button's NamingContainer, reads the goods ID from the cell headed "ID", and takes the price
    ''' from Label_Cena and the quantity box txtRow in cell 0. It then updates the per-goods count
    ''' and the basket totals in Session. Any failure inside is swallowed, but the redirect below
    ''' always runs.
    ''' </summary>
    Private Sub GridViewProduktyKafelki1_RowCommand(ByVal sender As GridView, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridViewProduktyKafelki1.RowCommand, GridViewProduktyKafelki2.RowCommand, GridViewProduktyKafelki3.RowCommand

        Try


            Dim Index As Integer = 0
            Index = CType(CType(e.CommandSource, Button).NamingContainer, GridViewRow).RowIndex
            ' The count is kept under the goods ID (the hidden ID column), so it stays with the goods
            ' whichever tile shows them after a new search or sort.
            Dim Towar_ID As String = ""
            For Each Komorka As DataControlFieldCell In sender.Rows(Index).Cells
                If Komorka.ContainingField.HeaderText = "ID" Then Towar_ID = Komorka.Text
            Next
            Dim pom_TextBox As TextBox = Nothing
            Dim pom_TextBox_Ilosc As TextBox = Nothing
            Dim Label_Cena As Label = Nothing
            Dim Cena As Double = 0


            Try
                For Each ctrl As Object In sender.Rows(Index).Cells(0).Controls
                    If TypeOf ctrl Is Label Then
                        Label_Cena = CType(ctrl, Label)
                        If Label_Cena.ID = "Label_Cena" Then
                            ' Dots are turned into commas before CDbl, so "12.50" becomes "12,50".
                            ' That parses as 12.5 where the current culture uses a comma as
                            ' decimal separator.
                            Cena = CDbl(Label_Cena.Text.Replace(".", ","))
                        End If
                    End If

                    If TypeOf ctrl Is TextBox Then
                        pom_TextBox = CType(ctrl, TextBox)
                        If pom_TextBox.ID = "txtRow" Then
                            ' The quantity box's ClientID is kept so Page_Load can put the focus
                            ' back on it after the redirect.
                            Session(Session.SessionID.ToString + "LastFocus") = pom_TextBox.ClientID
                            pom_TextBox_Ilosc = pom_TextBox

                        End If

                    End If
                Next

            Catch ex As Exception
            End Try


            ' The per-goods counter starts at 0 on first use. Its key is the session prefix, then
            ' "_Grid_Row_", then the goods ID.
            If IsNothing(Session(Session.SessionID.ToString + "_Grid_Row_" + Towar_ID)) Then Session(Session.SessionID.ToString + "_Grid_Row_" + Towar_ID) = 0
            Select Case e.CommandArgument
                ' PLUS adds one to the goods count and to the item total, and adds the unit price
                ' to the basket value. A value of 25 with a price of 12.5 becomes 37.5. The next
                ' render takes the count from Session in RowDataBound.
                Case "PLUS"
                    Session(Session.SessionID.ToString + "_Grid_Row_" + Towar_ID) += 1
                    Session("Kafelki_Ilosc") += 1
                    Session("Kafelki_Wartosc") = CDbl(Session("Kafelki_Wartosc").ToString.Replace(".", ",")) + Cena

                    pom_TextBox_Ilosc.Text = CDbl(pom_TextBox_Ilosc.Text) + 1

                Case "MINUS"
                    ' MINUS acts only while the box shows more than 0, so this path stops a goods
                    ' count at zero.
                    If CDbl(pom_TextBox_Ilosc.Text) > 0 Then
                        Session(Session.SessionID.ToString + "_Grid_Row_" + Towar_ID) -= 1
                        Session("Kafelki_Ilosc") -= 1
                        Session("Kafelki_Wartosc") = CDbl(Session("Kafelki_Wartosc").ToString.Replace(".", ",")) - Cena

                        pom_TextBox_Ilosc.Text = CDbl(pom_TextBox_Ilosc.Text) - 1
                    End If
            End Select

            ' Both basket totals are clamped at 0 after either command.
            If Session("Kafelki_Ilosc") < 0 Then Session("Kafelki_Ilosc") = 0
            If Session("Kafelki_Wartosc") < 0 Then Session("Kafelki_Wartosc") = 0

        Catch ex As Exception
        End Try
        ' Setting the flag before redirecting makes the next Page_Load rebuild the tiles with the
        ' new counts.
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")

    End Sub

    ''' <summary>
    ''' Fills each tile. The photo, when allowed, is loaded from the last cell's text, with 270
    ''' passed as given. The quantity box takes the stored per-goods count, Label_OpisKaf takes EAN
    ''' and name on two lines, and Label_Cena takes the discounted-price cell. Cell indexes come
    ''' from Session keys built from the sender grid's ID. Any failure is swallowed.
    ''' </summary>
    Private Sub GridViewProduktyKafelki_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles GridViewProduktyKafelki1.RowDataBound, GridViewProduktyKafelki2.RowDataBound, GridViewProduktyKafelki3.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then

            If (Session(Session.SessionID.ToString + "Zdjecia") = True) And (Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = True) Then
                'Wczytaj zdjęcia..
                Pom_Cennik.Wczytaj_Zdjecie_Kafelek(e, e.Row.Cells(e.Row.Cells.Count - 1).Text, Session(Session.SessionID.ToString + "Optima_Kod_Atrybutu_FOTO_DeA_DeAId"), "", 270)
            End If

            '2017-10-08 dodane przesłonięcie labela opis dużymi literami, bo się EAN i Nazwa rozjeżdżały
            Try
                Dim pom_TextBox As TextBox = Nothing
                Dim Label_Cena As Label = Nothing
                For Each ctrl As Object In e.Row.Cells(0).Controls
                    If TypeOf ctrl Is TextBox Then
                        pom_TextBox = CType(ctrl, TextBox)
                        Select Case pom_TextBox.ID
                            Case "txtRow"
                                ' DataItem is the bound row, so its "ID" field gives the same
                                ' goods ID the RowCommand handler reads from the ID cell. A tile
                                ' with no stored count shows 0.
                                If Not IsNothing(Session(Session.SessionID.ToString + "_Grid_Row_" + CStr(e.Row.DataItem("ID")))) Then
                                    pom_TextBox.Text = Session(Session.SessionID.ToString + "_Grid_Row_" + CStr(e.Row.DataItem("ID")))
                                Else
                                    pom_TextBox.Text = 0
                                End If

                            ' A control with ID TextBox1 is left as it is.
                            Case "TextBox1"

                            ' Label_OpisKaf is matched here as a TextBox. "&nbsp;" is removed
                            ' because GridView puts it into empty BoundField cells. EAN "123" and
                            ' name "Kubek" give "123", a line break, then "Kubek".
                            Case "Label_OpisKaf"

                                Dim Komórka_Opis As DataControlFieldCell = e.Row.Cells(Session(Session.SessionID.ToString + CType(sender, GridView).ID + "_EAN_KolIndex"))
                                Dim Komórka_Nazwa As DataControlFieldCell = e.Row.Cells(Session(Session.SessionID.ToString + CType(sender, GridView).ID + "_Nazwa_KolIndex"))

                                pom_TextBox.Text = Komórka_Opis.Text.Replace("&nbsp;", "") + vbCrLf + Komórka_Nazwa.Text.Replace("&nbsp;", "")

                        End Select

                    End If
                    If TypeOf ctrl Is Label Then
                        Label_Cena = CType(ctrl, Label)
                        If Label_Cena.ID = "Label_Cena" Then
                            Dim Komórka_Cena As DataControlFieldCell = e.Row.Cells(Session(Session.SessionID.ToString + CType(sender, GridView).ID + "_Cena_Knt_Po_Rabacie_KolIndex"))
                            Label_Cena.Text = Komórka_Cena.Text
                        End If
                    End If
                Next

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Photos load from the last cell only when the session allows photos and the user has them on.
    ''' Descriptions always load from the second-to-last and third-to-last cells, which the trailing
    ''' columns still held during binding.
    ''' </summary>
    Private Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles GridView1.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            If (Session(Session.SessionID.ToString + "Zdjecia") = True) And (Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = True) Then
                'Wczytaj zdjęcia..
                Pom_Cennik.Wczytaj_Zdjecia(e, e.Row.Cells(e.Row.Cells.Count - 1).Text, Session(Session.SessionID.ToString + "Optima_Kod_Atrybutu_FOTO_DeA_DeAId"), "")
            End If
            Pom_Cennik.Wczytaj_Opisy(e, e.Row.Cells(e.Row.Cells.Count - 2).Text, e.Row.Cells(e.Row.Cells.Count - 3).Text, "")
        End If
    End Sub

    ''' <summary>
    ''' This works like GridView1_RowDataBound but passes "0", matching the second Oddaj_Cennik call
    ''' that filled GridView2.
    ''' </summary>
    Private Sub GridView2_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles GridView2.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            If (Session(Session.SessionID.ToString + "Zdjecia") = True) And (Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = True) Then
                'Wczytaj zdjęcia..
                Pom_Cennik.Wczytaj_Zdjecia(e, e.Row.Cells(e.Row.Cells.Count - 1).Text, Session(Session.SessionID.ToString + "Optima_Kod_Atrybutu_FOTO_DeA_DeAId"), "0")
            End If
            Pom_Cennik.Wczytaj_Opisy(e, e.Row.Cells(e.Row.Cells.Count - 2).Text, e.Row.Cells(e.Row.Cells.Count - 3).Text, "0")
        End If
    End Sub

    ''' <summary>
    ''' Each sort click flips one shared direction, whichever column was clicked. With nothing
    ''' stored the first click gives "DESC" and the next gives "ASC". The new expression and
    ''' direction are stored before the rebuild.
    ''' </summary>
    Protected Sub GridView1_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridView1.Sorting
        If Session(Session.SessionID.ToString + "Cennik_SORT_Kierunek") = "DESC" Then
            Session(Session.SessionID.ToString + "Cennik_SORT_Kierunek") = "ASC"
        Else
            Session(Session.SessionID.ToString + "Cennik_SORT_Kierunek") = "DESC"
        End If
        Session(Session.SessionID.ToString + "Cennik_SORT") = e.SortExpression
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' This is identical to GridView1_Sorting and writes the same Session keys, so both list grids
    ''' share one sort state.
    ''' </summary>
    Protected Sub GridView2_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles GridView2.Sorting
        If Session(Session.SessionID.ToString + "Cennik_SORT_Kierunek") = "DESC" Then
            Session(Session.SessionID.ToString + "Cennik_SORT_Kierunek") = "ASC"
        Else
            Session(Session.SessionID.ToString + "Cennik_SORT_Kierunek") = "DESC"
        End If
        Session(Session.SessionID.ToString + "Cennik_SORT") = e.SortExpression
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Adds the values of checked nodes to Tbl_Cennik_Grupy_Zaznaczone. It checks the node itself
    ''' and its direct children, then recurses into each grandchild, so every node below is checked
    ''' exactly once. For a checked chain A to B to C, calling it on A adds A and B, and the
    ''' recursive call adds C.
    ''' </summary>
    Private Sub Pom_Cennik_Grupy_Zaznaczone(ByVal pom_node As TreeNode)
        If pom_node.Checked = True Then Tbl_Cennik_Grupy_Zaznaczone.Add(pom_node.Value)
        For Each node As TreeNode In pom_node.ChildNodes
            If node.Checked = True Then Tbl_Cennik_Grupy_Zaznaczone.Add(node.Value)
            For Each node_pom As TreeNode In node.ChildNodes
                Pom_Cennik_Grupy_Zaznaczone(node_pom)
            Next
        Next
    End Sub
    ''' <summary>
    ''' This is the same walk without the Checked test, so every node under the given one is added.
    ''' ImageButton_Grupy_Zaznacz_Click uses it.
    ''' </summary>
    Private Sub Pom_Cennik_Grupy_Zaznacz_Wszystkie(ByVal pom_node As TreeNode)
        Tbl_Cennik_Grupy_Zaznaczone.Add(pom_node.Value)
        For Each node As TreeNode In pom_node.ChildNodes
            Tbl_Cennik_Grupy_Zaznaczone.Add(node.Value)
            For Each node_pom As TreeNode In node.ChildNodes
                Pom_Cennik_Grupy_Zaznacz_Wszystkie(node_pom)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Stores both the ticked values and their positions. Page_Load uses the positions to tick the
    ''' same boxes again after the redirect rebuilds the list.
    ''' </summary>
    Private Sub Pom_Cennik_Producenci_Zaznaczone(ByVal pom_CheckBoxList As CheckBoxList)
        For i = 0 To pom_CheckBoxList.Items.Count - 1
            If pom_CheckBoxList.Items(i).Selected Then
                Tbl_Cennik_Producenci_Zaznaczone.Add(pom_CheckBoxList.Items(i).Value)
                Tbl_Cennik_Producenci_Zaznaczone_Indeksy.Add(i)
            End If
        Next
    End Sub
    Private Sub Pom_Cennik_Producenci_Zaznacz_Wszystkie(ByVal pom_CheckBoxList As CheckBoxList)
        For i = 0 To pom_CheckBoxList.Items.Count - 1
            Tbl_Cennik_Producenci_Zaznaczone.Add(pom_CheckBoxList.Items(i).Value)
            Tbl_Cennik_Producenci_Zaznaczone_Indeksy.Add(i)
        Next
    End Sub

    ''' <summary>
    ''' Supplier values are stored wrapped in single quotes, so "15" becomes "'15'". Producer values
    ''' are stored bare.
    ''' </summary>
    Private Sub Pom_Cennik_Dostawcy_Zaznaczone(ByVal pom_CheckBoxList As CheckBoxList)
        For i = 0 To pom_CheckBoxList.Items.Count - 1
            If pom_CheckBoxList.Items(i).Selected Then
                Tbl_Cennik_Dostawcy_Zaznaczone.Add("'" + pom_CheckBoxList.Items(i).Value + "'")
                Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy.Add(i)
            End If
        Next
    End Sub
    Private Sub Pom_Cennik_Dostawcy_Zaznacz_Wszystkie(ByVal pom_CheckBoxList As CheckBoxList)
        For i = 0 To pom_CheckBoxList.Items.Count - 1
            Tbl_Cennik_Dostawcy_Zaznaczone.Add("'" + pom_CheckBoxList.Items(i).Value + "'")
            Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy.Add(i)
        Next
    End Sub

    ''' <summary>
    ''' Acts only when Cennik_Load is not True. Unlike Cennik_Odswiez_Click, it keeps the previous
    ''' group selection when the tree has no nodes.
    ''' </summary>
    Protected Sub TextBox_Szukaj_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Szukaj.TextChanged

        If Session(Session.SessionID.ToString + "Cennik_Load") = True Then
        Else

            If TreeView_Grupy.Nodes.Count > 0 Then
                Tbl_Cennik_Grupy_Zaznaczone = New ArrayList
                For Each Wezel As TreeNode In TreeView_Grupy.Nodes
                    Pom_Cennik_Grupy_Zaznaczone(Wezel)
                Next
                Session(Session.SessionID.ToString + "Cennik_Grupy_Zaznaczone") = Tbl_Cennik_Grupy_Zaznaczone
            End If

            Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

            Session(Session.SessionID.ToString + "Cennik_Load") = True
            Response.Redirect("~/Cennik.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Opens the current order in edit mode for the logged-in user, without passing any chosen
    ''' quantities.
    ''' </summary>
    Protected Sub Button_Dodaj1_Click(sender As Object, e As EventArgs) Handles Button_Dodaj1.Click
        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Powrot") = False
        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja") = True
        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True
        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Uzytkownik_ID") = Session(Session.SessionID.ToString + "Użytkownik_ID")
        Response.Redirect("~/Zamowienia_Szczegoly.aspx")
    End Sub

    ''' <summary>
    ''' Collects each row with a quantity above 0 from the grids of the active mode as {quantity,
    ''' goods ID, substitute flag}. Tile rows always get flag 0, and list rows get 1 when their
    ''' substitute box is ticked. The empty Catch skips a row whose quantity or ID cell cannot be
    ''' converted, and every row of a grid with no "ID" column, whose index stays -1. If nothing was
    ''' collected, no redirect happens.
    ''' </summary>
    Protected Sub Button_Dodaj_Do_Biezacego_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Do_Biezacego.Click

        Dim Tbl_Zaznaczone As New ArrayList

        If Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = True Then

            Dim pom_Index_kolumny_ID As Integer = -1

            For Each col As DataControlField In GridViewProduktyKafelki1.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridViewProduktyKafelki1.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridViewProduktyKafelki1.Rows
                Try
                    ' Tile quantities come from txtRow in cell 0. A blank box makes CDbl throw, so
                    ' that row is skipped.
                    Dim Komórka_Ilosc As TextBox = row.Cells(0).FindControl("txtRow")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.

                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), 0})
                    End If
                Catch ex As Exception

                End Try

            Next

            '________________________________________________________________________________

            pom_Index_kolumny_ID = -1

            For Each col As DataControlField In GridViewProduktyKafelki2.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridViewProduktyKafelki2.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridViewProduktyKafelki2.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.Cells(0).FindControl("txtRow")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.

                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), 0})
                    End If
                Catch ex As Exception

                End Try

            Next

            '________________________________________________________________________________

            pom_Index_kolumny_ID = -1

            For Each col As DataControlField In GridViewProduktyKafelki3.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridViewProduktyKafelki3.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridViewProduktyKafelki3.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.Cells(0).FindControl("txtRow")

                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.

                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), 0})
                    End If
                Catch ex As Exception

                End Try

            Next
        Else


            Dim pom_Index_kolumny_ID As Integer = -1

            For Each col As DataControlField In GridView1.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridView1.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridView1.Rows
                Try
                    ' GridView1 uses TextBox_Zamawiam and CheckBox_Zamiennik, and GridView2 uses
                    ' the same names ending in 0. Entries from both grids go into one list.
                    Dim Komórka_Ilosc As TextBox = row.FindControl("TextBox_Zamawiam")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.
                        Dim CheckBox_Zamiennik As CheckBox = row.FindControl("CheckBox_Zamiennik")
                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), IIf(CheckBox_Zamiennik.Checked, 1, 0)})
                    End If
                Catch ex As Exception

                End Try

            Next

            '________________________________________________________________________________

            'GridView2

            pom_Index_kolumny_ID = -1

            For Each col As DataControlField In GridView2.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridView2.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridView2.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.FindControl("TextBox_Zamawiam0")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.
                        Dim CheckBox_Zamiennik As CheckBox = row.FindControl("CheckBox_Zamiennik0")
                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), IIf(CheckBox_Zamiennik.Checked, 1, 0)})
                    End If
                Catch ex As Exception

                End Try

            Next

        End If

        ' If the button text still carries "(NOWE)", the order number becomes "NOWE", the same
        ' signal Button_DodajNowe_Click sends. Otherwise the stored order number is kept.
        If Tbl_Zaznaczone.Count > 0 Then
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_TBL_Zaznaczen") = Tbl_Zaznaczone
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Powrot") = False
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja") = False
            If InStr(Button_Dodaj_Do_Biezacego.Text, "(NOWE)") > 0 Then Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = "NOWE"
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Uzytkownik_ID") = Session(Session.SessionID.ToString + "Użytkownik_ID")
            Response.Redirect("~/Zamowienia_Szczegoly.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Collects rows exactly as Button_Dodaj_Do_Biezacego_Click does, but always marks the target
    ''' order as "NOWE".
    ''' </summary>
    Protected Sub Button_DodajNowe_Click(sender As Object, e As EventArgs) Handles Button_DodajNowe.Click

        Dim Tbl_Zaznaczone As New ArrayList

        If Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = True Then

            Dim pom_Index_kolumny_ID As Integer = -1

            For Each col As DataControlField In GridViewProduktyKafelki1.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridViewProduktyKafelki1.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridViewProduktyKafelki1.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.Cells(0).FindControl("txtRow")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.

                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), 0})
                    End If
                Catch ex As Exception

                End Try

            Next

            '________________________________________________________________________________

            pom_Index_kolumny_ID = -1

            For Each col As DataControlField In GridViewProduktyKafelki2.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridViewProduktyKafelki2.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridViewProduktyKafelki2.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.Cells(0).FindControl("txtRow")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.

                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), 0})
                    End If
                Catch ex As Exception

                End Try

            Next

            '________________________________________________________________________________

            pom_Index_kolumny_ID = -1

            For Each col As DataControlField In GridViewProduktyKafelki3.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridViewProduktyKafelki3.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridViewProduktyKafelki3.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.Cells(0).FindControl("txtRow")

                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.

                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), 0})
                    End If
                Catch ex As Exception

                End Try

            Next
        Else


            Dim pom_Index_kolumny_ID As Integer = -1

            For Each col As DataControlField In GridView1.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridView1.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridView1.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.FindControl("TextBox_Zamawiam")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.
                        Dim CheckBox_Zamiennik As CheckBox = row.FindControl("CheckBox_Zamiennik")
                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), IIf(CheckBox_Zamiennik.Checked, 1, 0)})
                    End If
                Catch ex As Exception

                End Try

            Next

            '________________________________________________________________________________

            'GridView2

            pom_Index_kolumny_ID = -1

            For Each col As DataControlField In GridView2.Columns
                If col.HeaderText = "ID" Then
                    pom_Index_kolumny_ID = GridView2.Columns.IndexOf(col)
                    Exit For
                End If
            Next


            For Each row As GridViewRow In GridView2.Rows
                Try
                    Dim Komórka_Ilosc As TextBox = row.FindControl("TextBox_Zamawiam0")
                    Dim Wartosc As Double = CDbl(Komórka_Ilosc.Text)
                    If Wartosc > 0 Then
                        'ten może być mniejszy od 1.
                        Dim CheckBox_Zamiennik As CheckBox = row.FindControl("CheckBox_Zamiennik0")
                        Tbl_Zaznaczone.Add({Wartosc, CInt(row.Cells(pom_Index_kolumny_ID).Text), IIf(CheckBox_Zamiennik.Checked, 1, 0)})
                    End If
                Catch ex As Exception

                End Try

            Next

        End If

        If Tbl_Zaznaczone.Count > 0 Then
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_TBL_Zaznaczen") = Tbl_Zaznaczone
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Powrot") = False
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Edycja") = False
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = "NOWE"
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Load") = True
            Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Uzytkownik_ID") = Session(Session.SessionID.ToString + "Użytkownik_ID")
            Response.Redirect("~/Zamowienia_Szczegoly.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Stores the Cennik_Zerowe choice that Page_Load passes as the second argument to
    ''' Oddaj_Cennik.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Session(Session.SessionID.ToString + "Cennik_Zerowe") = CheckBox1.Checked
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Turning photos off also turns off only-with-photos, so this switch cannot leave
    ''' only-with-photos on without photos. CheckBox_Pokaz_Zdjecia0_CheckedChanged pairs the two
    ''' settings from the other side.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_Zdjecia_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Zdjecia.CheckedChanged
        Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = CheckBox_Pokaz_Zdjecia.Checked
        If Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = False Then Session(Session.SessionID.ToString + "Cennik_Pokaz_ZdjeciaTylko") = False
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Toggling the group panel discards the previous group selection. It keeps the current search
    ''' text for the rebuild.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_Grupy_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Grupy.CheckedChanged
        Session(Session.SessionID.ToString + "Cennik_Pokaz_Grupy") = CheckBox_Pokaz_Grupy.Checked
        Session(Session.SessionID.ToString + "Cennik_Load") = True

        Tbl_Cennik_Grupy_Zaznaczone = New ArrayList

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Both supplier values and positions are reset, so Page_Load has no old positions to tick in
    ''' the rebuilt list.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_Dostawce_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Dostawce.CheckedChanged
        Session(Session.SessionID.ToString + "Cennik_Pokaz_Dostawcow") = CheckBox_Pokaz_Dostawce.Checked
        Session(Session.SessionID.ToString + "Cennik_Load") = True

        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Both producer values and positions are reset, for the same reason as suppliers.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_Producentow_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Producentow.CheckedChanged
        Session(Session.SessionID.ToString + "Cennik_Pokaz_Producentow") = CheckBox_Pokaz_Producentow.Checked
        Session(Session.SessionID.ToString + "Cennik_Load") = True

        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Maps options 0 to 3 to 50, 100, 200 and -1 rows. The index is stored too, so Page_Load can
    ''' reselect the option. An index outside 0 to 3, such as -1 with nothing selected, leaves the
    ''' count at 0.
    ''' </summary>
    Protected Sub RadioButtonList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList1.SelectedIndexChanged
        Dim Cennik_PierwszeIlePozycji As Integer = 0
        Select Case RadioButtonList1.SelectedIndex
            Case 0
                Cennik_PierwszeIlePozycji = 50
            Case 1
                Cennik_PierwszeIlePozycji = 100
            Case 2
                Cennik_PierwszeIlePozycji = 200
            Case 3
                Cennik_PierwszeIlePozycji = -1
        End Select
        Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji_ID") = RadioButtonList1.SelectedIndex
        Session(Session.SessionID.ToString + "Cennik_PierwszeIlePozycji") = Cennik_PierwszeIlePozycji
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")

    End Sub

    ''' <summary>
    ''' Shared refresh. It rebuilds the group selection from ticked tree nodes, which gives an empty
    ''' list when the tree has none, and saves it together with the search text. Then it sets
    ''' Cennik_Load and redirects. Supplier and producer selections are left untouched, so callers
    ''' fill those lists first. It does nothing while Cennik_Load is True.
    ''' </summary>
    Private Sub Cennik_Odswiez_Click()

        If Session(Session.SessionID.ToString + "Cennik_Load") = True Then
        Else
            Tbl_Cennik_Grupy_Zaznaczone = New ArrayList
            If TreeView_Grupy.Nodes.Count > 0 Then
                For Each Wezel As TreeNode In TreeView_Grupy.Nodes
                    Pom_Cennik_Grupy_Zaznaczone(Wezel)
                Next
            End If
            Session(Session.SessionID.ToString + "Cennik_Grupy_Zaznaczone") = Tbl_Cennik_Grupy_Zaznaczone

            Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

            Session(Session.SessionID.ToString + "Cennik_Load") = True
            Response.Redirect("~/Cennik.aspx")
        End If

    End Sub

    ''' <summary>
    ''' Searching contractors drops the current order number, so the add-to-order buttons return to
    ''' their hidden "(NOWE)" state. Page_Load then makes the first match current.
    ''' </summary>
    Protected Sub Button_Kontrahent_Szukaj_Click(sender As Object, e As EventArgs) Handles Button_Kontrahent_Szukaj.Click
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = Nothing
        Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
        Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj") = TextBox_Kontrahent_Szukaj.Text
        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Picking a contractor clears the contractor text filter, so the picked ID stays current and
    ''' is not replaced by a first match.
    ''' </summary>
    Protected Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Session(Session.SessionID.ToString + "Zamowienia_Szczegoly_Numer_Zamowienia") = Nothing
        Session(Session.SessionID.ToString + "Aktualny_Klient_ID") = ListBox1.SelectedValue
        Session(Session.SessionID.ToString + "Cennik_Aktualny_Klient_Szukaj") = ""
        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Sets the target page's load flag so it builds itself on arrival.
    ''' </summary>
    Protected Sub Button_Dodaj_Towar_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Towar.Click
        Session(Session.SessionID.ToString + "Towar_Dodaj_Load") = True
        Response.Redirect("~/Towar_Dodaj.aspx")
    End Sub

    Protected Sub Button_Dodaj_Kontrahenta_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Kontrahenta.Click
        Session(Session.SessionID.ToString + "Kontrahent_Dodaj_Load") = True
        Response.Redirect("~/Kontrahent_Dodaj.aspx")
    End Sub

    ''' <summary>
    ''' Choosing only-with-photos also switches photos on.
    ''' </summary>
    Protected Sub CheckBox_Pokaz_Zdjecia0_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Zdjecia0.CheckedChanged
        Session(Session.SessionID.ToString + "Cennik_Pokaz_ZdjeciaTylko") = CheckBox_Pokaz_Zdjecia0.Checked
        If Session(Session.SessionID.ToString + "Cennik_Pokaz_ZdjeciaTylko") = True Then Session(Session.SessionID.ToString + "Cennik_Pokaz_Zdjecia") = True
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")
    End Sub

    ''' <summary>
    ''' Fills the producer lists with every item and its position, then refreshes.
    ''' Cennik_Odswiez_Click does not reset these lists, so the full selection survives the
    ''' redirect.
    ''' </summary>
    Protected Sub ImageButtonProducenci_Zaznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButtonProducenci_Zaznacz.Click

        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList

        If CheckBoxList_Producenci.Items.Count > 0 Then
            Pom_Cennik_Producenci_Zaznacz_Wszystkie(CheckBoxList_Producenci)
        End If

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Cennik_Odswiez_Click()

    End Sub

    ''' <summary>
    ''' Empties the producer selection, so nothing is ticked again after the rebuild.
    ''' </summary>
    Protected Sub ImageButton_Producenci_Odznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Producenci_Odznacz.Click
        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Cennik_Odswiez_Click()

    End Sub

    ''' <summary>
    ''' Takes the producers that are ticked now, unlike the two buttons above, which select all or
    ''' none.
    ''' </summary>
    Protected Sub ImageButton_Producenci_Odswiez_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Producenci_Odswiez.Click
        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList

        Pom_Cennik_Producenci_Zaznaczone(CheckBoxList_Producenci)


        Cennik_Odswiez_Click()
    End Sub

    ''' <summary>
    ''' Selects all suppliers, with values in quotes and with positions, before the shared refresh.
    ''' </summary>
    Protected Sub ImageButton_Dostawcy_Zaznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Dostawcy_Zaznacz.Click
        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList

        If CheckBoxList_Dostawcy.Items.Count > 0 Then
            Pom_Cennik_Dostawcy_Zaznacz_Wszystkie(CheckBoxList_Dostawcy)
        End If

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Cennik_Odswiez_Click()

    End Sub

    ''' <summary>
    ''' Empties the supplier selection before the shared refresh.
    ''' </summary>
    Protected Sub ImageButton_Dostawcy_Odznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Dostawcy_Odznacz.Click
        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Cennik_Odswiez_Click()

    End Sub

    ''' <summary>
    ''' Takes the suppliers that are ticked now before the shared refresh.
    ''' </summary>
    Protected Sub ImageButton_Dostawcy_Odswiez_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Dostawcy_Odswiez.Click
        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList

        Pom_Cennik_Dostawcy_Zaznaczone(CheckBoxList_Dostawcy)

        Cennik_Odswiez_Click()

    End Sub

    ''' <summary>
    ''' Builds the all-groups list and redirects directly instead of calling Cennik_Odswiez_Click.
    ''' That method would rebuild Tbl_Cennik_Grupy_Zaznaczone from the ticked nodes and drop this
    ''' list. The list is not written to Session here.
    ''' </summary>
    Protected Sub ImageButton_Grupy_Zaznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Grupy_Zaznacz.Click

        Tbl_Cennik_Grupy_Zaznaczone = New ArrayList

        If TreeView_Grupy.Nodes.Count > 0 Then
            For Each Wezel As TreeNode In TreeView_Grupy.Nodes
                Pom_Cennik_Grupy_Zaznacz_Wszystkie(Wezel)
            Next
        End If

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")

    End Sub

    ''' <summary>
    ''' Empties the group selection and redirects directly, since the shared refresh would refill it
    ''' from the ticked nodes.
    ''' </summary>
    Protected Sub ImageButton_Grupy_Odznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Grupy_Odznacz.Click

        Tbl_Cennik_Grupy_Zaznaczone = New ArrayList

        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim
        Session(Session.SessionID.ToString + "Cennik_Load") = True
        Response.Redirect("~/Cennik.aspx")

    End Sub

    ''' <summary>
    ''' Refreshing groups takes the ticked nodes through Cennik_Odswiez_Click.
    ''' </summary>
    Protected Sub ImageButton_Grupy_Odswiez_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Grupy_Odswiez.Click
        Session(Session.SessionID.ToString + "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim
        Cennik_Odswiez_Click()
    End Sub

    ''' <summary>
    ''' Does nothing. Tile counts change in the grids' RowCommand handler on PLUS and MINUS.
    ''' </summary>
    Protected Sub ImageButtonKafelekPlus_Click(sender As Object, e As ImageClickEventArgs)

    End Sub

    Protected Sub ImageButtonKafelekMinus_Click(sender As Object, e As ImageClickEventArgs)

    End Sub

    Protected Sub TextBox_Zamawiam1_TextChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Does nothing. The order buttons read typed quantities directly from the boxes.
    ''' </summary>
    Protected Sub txtRow_TextChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Switches to tile view through the shared refresh, which also captures groups and search
    ''' text. If Cennik_Load is still True the refresh skips the redirect, but the choice stays
    ''' stored.
    ''' </summary>
    Protected Sub Button_Kafelki_Click(sender As Object, e As EventArgs) Handles Button_Kafelki.Click
        Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = True
        Cennik_Odswiez_Click()
    End Sub

    ''' <summary>
    ''' Switches to list view through the same shared refresh as Button_Kafelki_Click.
    ''' </summary>
    Protected Sub Button_Lista_Click(sender As Object, e As EventArgs) Handles Button_Lista.Click
        Session(Session.SessionID.ToString + "RadioButtonList_Kafelki_Lista") = False
        Cennik_Odswiez_Click()
    End Sub

    ''' <summary>
    ''' Does nothing when the text changes.
    ''' </summary>
    Protected Sub txtRow_TextChanged1(sender As Object, e As EventArgs)

    End Sub

    Protected Sub txtRow_TextChanged2(sender As Object, e As EventArgs)

    End Sub

End Class
