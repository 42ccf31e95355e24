' Shows a mobile price list as product tiles, where the user can pick a client, filter by groups,
' suppliers and producers, count items into a basket, and pass those counts to the order-details
' page. Most control events save their choice in session, set the Cennik_Load flag and redirect
' back to this page. Page_Load rebuilds the page only while that flag is True and clears it at the
' end, so each change costs one redirect and one rebuild. Session keys carry the session ID as a
' prefix, except the basket totals Kafelki_Ilosc and Kafelki_Wartosc. Ticked groups, suppliers and
' producers pass from the handlers to Page_Load through the Tbl_Cennik_ lists, and the tile grid's
' column positions are kept in session so RowDataBound can find the price, EAN and name cells.
Imports System.Data
Imports System.Data.SqlClient
Imports System.DBNull
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Cennik_Mobile
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing or zero user ID sends the user to the login page, because late-bound VB
        ' compares Nothing equal to 0. Response.Redirect ends the response here, so nothing below
        ' runs for that request.
        If Session(Session.SessionID.ToString & "Użytkownik_ID") = 0 Then
            Response.Redirect("Logowanie_Mobile.aspx")
        End If
        ' The master page's menu buttons are shown or hidden from per-user flags in session. These
        ' lines expect every named button to exist on the master page.
        Dim tmp_Button_Cennik As Button = Master.FindControl("Button_Cennik")
        tmp_Button_Cennik.Visible = Session(Session.SessionID.ToString & "Button_Cennik")

        Dim tmp_Button_Zamowienia As Button = Master.FindControl("Button_Zamowienia")
        tmp_Button_Zamowienia.Visible = Session(Session.SessionID.ToString & "Button_Zamowienia")

        Dim tmp_Button_Rozliczenia As Button = Master.FindControl("Button_Rozliczenia")
        tmp_Button_Rozliczenia.Visible = Session(Session.SessionID.ToString & "Button_Rozliczenia")

        Dim tmp_Button_KNF As Button = Master.FindControl("Button_KNF")
        tmp_Button_KNF.Visible = Session(Session.SessionID.ToString & "Button_KNF")

        Dim tmp_Button_Profil As Button = Master.FindControl("Button_Profil")
        tmp_Button_Profil.Visible = Session(Session.SessionID.ToString & "Button_Profil")

        ' Basket totals start at 0 on the first visit. They use plain keys without the session ID
        ' prefix, and GridViewProduktyKafelki_RowCommand reads them under those same keys.
        If IsNothing(Session("Kafelki_Ilosc")) Then
            Session("Kafelki_Ilosc") = 0
        End If

        If IsNothing(Session("Kafelki_Wartosc")) Then
            Session("Kafelki_Wartosc") = 0
        End If
        ' Every optional panel starts hidden, and the rebuild below turns on only those that the
        ' session flags allow. On a postback where Cennik_Load is False, this block still hides
        ' them.
        With Me
            .Panel_Handlowiec.Visible = False
            .Button_Dodaj_Towar.Visible = False
            .CheckBox_Pokaz_Grupy.Visible = False
            .Panel_Grupy.Visible = False
            .CheckBox_Pokaz_Dostawce.Visible = False
            .Panel_Dostawcy.Visible = False
            .CheckBox_Pokaz_Producentow.Visible = False
            .Panel_Producenci.Visible = False
            .CheckBox_Pokaz_Zdjecia.Visible = True

        ' The full rebuild runs only when a handler set Cennik_Load before redirecting. The flag
        ' is cleared at the end of this block, so a later plain postback skips the rebuild.
        If Session(Session.SessionID.ToString & "Cennik_Load") = True Then

            ' Appending "" turns a missing search value into an empty string for the text box.
            Me.TextBox_Szukaj.Text = Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") & ""

            ' Only users with Button_Handlowiec set and Button_KNF not set get the client picker.
            ' All other users fall to the Else branch, where the current client is their own
            ' operator ID.
            If Session(Session.SessionID.ToString & "Button_Handlowiec") And Not Session(Session.SessionID.ToString & "Button_KNF") Then
                If IsNothing(Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj")) Then Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj") = ""


                Dim klienci As New DataTable
                ' Users flagged Użytkownik_Super_Handlowiec see every row of CDN.Kontrahenci.
                ' Other users see only rows with Knt_OpiekunTyp 8 and Knt_OpiekunId equal to their
                ' operator ID, with -1 used when that ID is blank. A non-blank search term adds a
                ' LIKE filter on the same bracketed code-plus-name text the list shows, with
                ' single quotes doubled inside the literal.
                If Session(Session.SessionID.ToString & "Użytkownik_Super_Handlowiec") Then
                    If Not Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj").ToString.Trim() = "" Then
                        klienci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" & Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj").ToString.Trim().Replace("'", "''") & "%')", "", "FIRMA")
                    Else
                        klienci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "", "", "FIRMA")
                    End If
                Else
                    ' This branch uses the same operator filter as the one below, plus the LIKE on
                    ' the display text. For example, the search text O'Neil is embedded as
                    ' O''Neil.
                    If Not Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj").ToString.Trim() = "" Then
                        klienci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim() = "", -1, Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim()) & ") and ('[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) like '%" & Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj").ToString.Trim().Replace("'", "''") & "%')", "", "FIRMA")
                    Else
                        klienci = Tabela_Select_local("'[' + Knt_Kod + '] ' + RTRIM(Knt_Nazwa1) + ' ' + RTRIM(Knt_Nazwa2) + ' ' + RTRIM(Knt_Nazwa3) as [Nazwa], Knt_Kod, Knt_KntID ", "CDN.Kontrahenci", "(Knt_OpiekunTyp = 8) AND (Knt_OpiekunId = " & IIf(Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim() = "", -1, Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID").ToString.Trim()) & ") ", "", "FIRMA")
                    End If

                End If


                .ListBox1.DataSource = klienci
                ' The list grows once it has more than five clients. With 3 clients it shows 5
                ' rows; with 12 clients it shows 10 rows and scrolls.
                If klienci.Rows.Count > 5 Then
                    .ListBox1.Rows = 10
                Else
                    .ListBox1.Rows = 5
                End If
                .ListBox1.DataTextField = "nazwa"
                .ListBox1.DataValueField = "Knt_KntID"
                .ListBox1.DataBind()

                ' The current client ID is settled in steps. A missing or blank ID takes the first
                ' list item. A non-blank search term then forces the first match. Finally the
                ' stored ID is re-selected, and if that does not take, the first item is used
                ' again.
                If IsNothing(Session(Session.SessionID.ToString & "Aktualny_Klient_ID")) Then
                    .ListBox1.SelectedIndex = 0
                    Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = .ListBox1.SelectedValue()
                End If

                If Session(Session.SessionID.ToString & "Aktualny_Klient_ID").ToString.Trim() = "" Then
                    .ListBox1.SelectedIndex = 0
                    Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = .ListBox1.SelectedValue()
                End If

                ' After a search, the first matching client becomes current, so the price list
                ' shows that client's prices even if a different client was chosen before.
                If Not Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj").ToString.Trim() = "" And klienci.Rows.Count > 0 Then
                    Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = klienci.Rows(0)("Knt_KntID")
                End If

                ' Setting SelectedValue to an ID that is not in the filtered list can throw or
                ' leave a different selection. Both cases end on the first item, and any exception
                ' is swallowed so the rest of the page still builds.
                Try
                    .ListBox1.SelectedValue = Session(Session.SessionID.ToString & "Aktualny_Klient_ID")

                    If .ListBox1.SelectedValue <> Session(Session.SessionID.ToString & "Aktualny_Klient_ID") Then
                        .ListBox1.SelectedIndex = 0
                        Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = .ListBox1.SelectedValue()
                    End If
                Catch ex As Exception
                End Try

                .Panel_Handlowiec.Visible = True
                .Button_Dodaj_Towar.Visible = True

            Else
                ' Without the picker, the operator's own ID stands in as the current client ID for
                ' the price list.
                Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = Session(Session.SessionID.ToString & "Użytkownik_Optima_OperatorID")
                .Panel_Handlowiec.Visible = False
                .Button_Dodaj_Towar.Visible = False

            End If

            'czy wyświetlić grupy
            If Session(Session.SessionID.ToString & "CheckBox_Grupy_Mozna") Then
                ' The checkbox reflects the stored Cennik_Pokaz_Grupy choice. The tree is refilled
                ' from scratch on each rebuild, so Clear avoids duplicate nodes.
                .CheckBox_Pokaz_Grupy.Visible = True
                .CheckBox_Pokaz_Grupy.Checked = Session(Session.SessionID.ToString & "Cennik_Pokaz_Grupy")

                If Session(Session.SessionID.ToString & "Cennik_Pokaz_Grupy") Then
                    .Panel_Grupy.Visible = True

                    Me.TreeView_Grupy.Nodes.Clear()

                    Dim pom_nazwa = "'[' + TwG_Kod + '] ' + TwG_Nazwa as Nazwa"
                    ' When CheckBox_Grupy_Nazwa is False, labels show only the bracketed code, for
                    ' example "[ABC]" instead of "[ABC] Name".
                    If Session(Session.SessionID.ToString & "CheckBox_Grupy_Nazwa") = False Then pom_nazwa = "'[' + TwG_Kod + ']' as Nazwa"
                    ' Top-level groups are those whose TwG_GrONumer equals the session value
                    ' Grupy_Pokazuj_Od, limited to TwG_GidTyp and TwG_GrOTyp of -16. The label
                    ' expression is passed on as well, together with the tree and the "GRUPY" tag.
                    PopulateTreeView(Tabela_Select_local("TwG_GIDNumer, " & pom_nazwa, "cdn.TwrGrupy", "(TwG_GidTyp=-16 and TwG_GrOTyp=-16 ) and TwG_GrONumer= " & Session(Session.SessionID.ToString & "Grupy_Pokazuj_Od"), "", "Firma"), -1, Nothing, pom_nazwa, Me.TreeView_Grupy, "GRUPY")
                Else
                    .Panel_Grupy.Visible = False
                End If
            Else
                .CheckBox_Pokaz_Grupy.Visible = False
                .Panel_Grupy.Visible = False
            End If

            'czy wyświetlić dostawców
            If Session(Session.SessionID.ToString & "CheckBox_Dostawcy_Mozna") Then
                .CheckBox_Pokaz_Dostawce.Visible = True
                .CheckBox_Pokaz_Dostawce.Checked = Session(Session.SessionID.ToString & "Cennik_Pokaz_Dostawcow")

                If Session(Session.SessionID.ToString & "Cennik_Pokaz_Dostawcow") Then
                    .Panel_Dostawcy.Visible = True

                    .CheckBoxList_Dostawcy.Items.Clear()
                    ' Supplier labels use the same code-or-code-plus-name rule as groups, driven
                    ' by CheckBox_Dostawcy_Nazwa.
                    Dim pom_nazwa = "'[' +  CDN.Kontrahenci.Knt_Kod + '] ' + CDN.Kontrahenci.Knt_Nazwa1 as Nazwa"

                    If Session(Session.SessionID.ToString & "CheckBox_Dostawcy_Nazwa") = False Then pom_nazwa = "'[' +  CDN.Kontrahenci.Knt_Kod + ']' as Nazwa"
                    ' The GROUP BY is appended to the WHERE text after "1=1". It yields one entry
                    ' per contractor that appears as Twr_KntId on at least one product. The ID is
                    ' aliased TwG_GIDNumer so that all three filter lists bind the same value
                    ' field name.
                    .CheckBoxList_Dostawcy.DataSource = Tabela_Select_local("Knt_KntID as TwG_GIDNumer, " & pom_nazwa, "CDN.Towary INNER JOIN CDN.Kontrahenci ON CDN.Towary.Twr_KntId = CDN.Kontrahenci.Knt_KntId", "1=1 GROUP BY CDN.Kontrahenci.Knt_Kod, CDN.Kontrahenci.Knt_Nazwa1, CDN.Kontrahenci.Knt_KntId ", "", "Firma")

                    .CheckBoxList_Dostawcy.DataTextField = "Nazwa"
                    .CheckBoxList_Dostawcy.DataValueField = "TwG_GIDNumer"
                    .CheckBoxList_Dostawcy.DataBind()
                Else
                    .Panel_Dostawcy.Visible = False
                End If
            Else
                .CheckBox_Pokaz_Dostawce.Visible = False
                .Panel_Dostawcy.Visible = False
            End If

            'czy wyświetlić producentów
            If Session(Session.SessionID.ToString & "CheckBox_Producenci_Mozna") Then
                .CheckBox_Pokaz_Producentow.Visible = True
                .CheckBox_Pokaz_Producentow.Checked = Session(Session.SessionID.ToString & "Cennik_Pokaz_Producentow")

                If Session(Session.SessionID.ToString & "Cennik_Pokaz_Producentow") Then
                    .Panel_Producenci.Visible = True

                    .CheckBoxList_Producenci.Items.Clear()

                    Dim pom_nazwa = "'[' + Prd_Kod + '] ' + Prd_Nazwa as Nazwa"
                    If Session(Session.SessionID.ToString & "CheckBox_Producenci_Nazwa") = False Then pom_nazwa = "'[' + Prd_Kod + ']' as Nazwa"
                    ' Every producer row is listed, with no product filter. Its ID also takes the
                    ' TwG_GIDNumer alias.
                    .CheckBoxList_Producenci.DataSource = Tabela_Select_local("Prd_PrdId as TwG_GIDNumer, " & pom_nazwa, "cdn.Producenci", "", "", "Firma")

                    .CheckBoxList_Producenci.DataTextField = "Nazwa"
                    .CheckBoxList_Producenci.DataValueField = "TwG_GIDNumer"
                    .CheckBoxList_Producenci.DataBind()
                Else
                    .Panel_Producenci.Visible = False
                End If
            Else
                .CheckBox_Pokaz_Producentow.Visible = False
                .Panel_Producenci.Visible = False
            End If


            ' The search filter area is shown if at least one of the three filter checkboxes is
            ' allowed for this user.
            If .CheckBox_Pokaz_Grupy.Visible Or .CheckBox_Pokaz_Dostawce.Visible Or .CheckBox_Pokaz_Producentow.Visible Then
                .PanelSzukanie2.Visible = True
            Else
                .PanelSzukanie2.Visible = False
            End If

            ' "Add to current order" appears only when an order number is in session and
            ' Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor is not True. Otherwise the button
            ' text holds "(NOWE)", which Button_Dodaj_Do_Biezacego_Click checks for to start a new
            ' order.
            If IsNothing(Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia")) Then
                .Button_Dodaj_Do_Biezacego.Text = "Dodaj do zamówienia (NOWE)"
                .Button_Dodaj_Do_Biezacego.Visible = False
                .Button_Dodaj1.Visible = False
            Else
                If IsNothing(Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor")) Then Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor") = False
                If Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia_Nie_Bufor") = False Then
                    .Button_Dodaj_Do_Biezacego.Text = "Dodaj do zamówienia (" & Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") & ")"
                    .Button_Dodaj_Do_Biezacego.Visible = True
                    .Button_Dodaj1.Visible = True
                Else
                    .Button_Dodaj_Do_Biezacego.Text = "Dodaj do zamówienia (NOWE)"
                    .Button_Dodaj_Do_Biezacego.Visible = False
                    .Button_Dodaj1.Visible = False
                End If
            End If


            ' The flag passed to Oddaj_Cennik defaults to False on first use and is then mirrored
            ' into CheckBox1.
            If IsNothing(Session(Session.SessionID.ToString & "Cennik_Zerowe")) Then Session(Session.SessionID.ToString & "Cennik_Zerowe") = False
            .CheckBox1.Checked = Session(Session.SessionID.ToString & "Cennik_Zerowe")


            If IsNothing(Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia")) Then Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = False
            Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = True
            .CheckBox_Pokaz_Zdjecia.Checked = Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia")

            ' The photos-only default is computed once per session from Oddaj_KNF. An empty value
            ' gives True, a case-insensitive "TRUE" gives True, and anything else gives False.
            If IsNothing(Session(Session.SessionID.ToString & "Cennik_Pokaz_ZdjeciaTylko")) Then
                Dim pom_KNF = Oddaj_KNF("CheckBox_PokazujTylkoZeZdjeciami")
                Session(Session.SessionID.ToString & "Cennik_Pokaz_ZdjeciaTylko") = IIf(pom_KNF = "", True, IIf(pom_KNF.ToString.ToUpper() = "TRUE", True, False))
            End If
            .CheckBox_Pokaz_Zdjecia0.Checked = Session(Session.SessionID.ToString & "Cennik_Pokaz_ZdjeciaTylko")


            ' Defaults are 50 positions at radio index 0. These match case 0 of
            ' RadioButtonList1_SelectedIndexChanged, so the list and the count agree on first use.
            If IsNothing(Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji")) Then Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji") = 50
            If IsNothing(Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji_ID")) Then Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji_ID") = 0
            .RadioButtonList1.SelectedIndex = Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji_ID")

            .CheckBox_Pokaz_Zdjecia.Visible = Session(Session.SessionID.ToString & "Zdjecia")

            ' The price table comes from Pom_Cennik.Oddaj_Cennik. It is given the page, the zero
            ' flag, the position count, the user's warehouses and the photo attribute ID, which is
            ' converted with CInt so a missing value becomes 0.
            Dim pom__dt_Towary1 As DataTable = Pom_Cennik.Oddaj_Cennik(Me, Session(Session.SessionID.ToString & "Cennik_Zerowe"), Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji"), Session(Session.SessionID.ToString & "Użytkownik_Magazyny"), CInt(Session(Session.SessionID.ToString & "Optima_Kod_Atrybutu_FOTO_DeA_DeAId")), "")

            ' Each result column is added to the tile grid before DataBind. The returned positions
            ' of the price, EAN and name columns go into session, where
            ' GridViewProduktyKafelki_RowDataBound reads them during the bind below.
            For Each pom_column As DataColumn In pom__dt_Towary1.Columns
                Dim pom_index As Integer = Dodaj_Column_Do_Grid_Kafelki(Me.GridViewProduktyKafelki, pom_column)
                Select Case pom_column.ColumnName
                    Case "Cena klienta po rabacie"
                        Session(Session.SessionID.ToString & "Cena_Knt_Po_Rabacie_KolIndex") = pom_index
                    Case "EAN"
                        Session(Session.SessionID.ToString & "EAN_KolIndex") = pom_index
                    Case "Nazwa"
                        Session(Session.SessionID.ToString & "Nazwa_KolIndex") = pom_index
                    Case Else
                        ' Every other column overwrites this key, so it ends up holding the index
                        ' of the last unrecognised column.
                        Session(Session.SessionID.ToString & "xxx_KolIndex") = pom_index
                End Select
            Next

            ' Columns are hidden only after DataBind, so RowDataBound reads the EAN, name and
            ' price cells while every column is still visible. Column 0 stays visible.
            Me.GridViewProduktyKafelki.AutoGenerateColumns = False
            Me.GridViewProduktyKafelki.DataSource = pom__dt_Towary1
            Me.GridViewProduktyKafelki.DataBind()
            For i As Integer = 1 To Me.GridViewProduktyKafelki.Columns.Count - 1
                Me.GridViewProduktyKafelki.Columns(i).Visible = False
            Next

            ' The basket labels show the totals kept by the tile PLUS/MINUS commands.
            Label_KoszykKafelki.Text = Session("Kafelki_Ilosc")
            Label_KoszykKafelki0.Text = Session("Kafelki_Wartosc")

            'zaznaczanie dostawców
            If Session(Session.SessionID.ToString & "Cennik_Pokaz_Dostawcow") Then
                ' Selections are restored by item position (the ..._Indeksy lists hold
                ' indexes). They are correct only while the list comes back in the same order as
                ' when it was ticked.
                For Each pom In Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy
                    Me.CheckBoxList_Dostawcy.Items(pom).Selected = True
                Next
            End If

            'zaznaczanie producentów
            If Session(Session.SessionID.ToString & "Cennik_Pokaz_Producentow") Then
                ' Producer ticks are restored by position in the same way as supplier ticks above.
                For Each pom In Tbl_Cennik_Producenci_Zaznaczone_Indeksy
                    Me.CheckBoxList_Producenci.Items(pom).Selected = True
                Next
            End If

            'wyłączamy Cennik_Load
            Session(Session.SessionID.ToString & "Cennik_Load") = False
        End If
        End With

        ' GridViewProduktyKafelki_RowCommand stores the ClientID of the quantity box that was just
        ' changed. Focusing it after the redirect keeps the user at the same tile, and scroll
        ' restore is switched off so it does not fight the focus.
        If Not IsNothing(Session(Session.SessionID.ToString & "LastFocus")) Then
            Page.MaintainScrollPositionOnPostBack = False
            Page.SetFocus(Session(Session.SessionID.ToString & "LastFocus"))
        End If
    End Sub

    Protected Sub Button_Szukaj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Szukaj.Click
        ' A search runs through the same path as the filter refresh buttons, so ticked groups are
        ' collected as well.
        Call Cennik_Odswiez_Click()
    End Sub

    Private Sub GridView2_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GridView2.RowCommand
        ' The "Koszyk" command adds to the open order when that button is visible, and starts a
        ' new order otherwise.
        If e.CommandName = "Koszyk" Then
            If Button_Dodaj_Do_Biezacego.Visible Then
                Call Button_Dodaj_Do_Biezacego_Click(sender, e)
            Else
                Call Button_DodajNowe_Click(sender, e)
            End If
        End If
    End Sub

    Private Sub GridViewProduktyKafelki_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GridViewProduktyKafelki.RowCommand
        Try
            Dim pom_Row_Index As Integer = 0
            ' The grid row is found through the clicked button's NamingContainer. The product ID
            ' is taken from the cell whose column header is "ID", which is empty if no such column
            ' exists.
            Dim pom_Button As Button = CType(e.CommandSource, Button)
            Dim pom_GridViewRow As GridViewRow = CType(pom_Button.NamingContainer, GridViewRow)
            pom_Row_Index = pom_GridViewRow.RowIndex
            Dim pom_Towar_ID As String = ""
            For Each pom_Komorka As DataControlFieldCell In pom_GridViewRow.Cells
                If pom_Komorka.ContainingField.HeaderText = "ID" Then pom_Towar_ID = pom_Komorka.Text
            Next
            Dim pom_TextBox As TextBox = Nothing
            Dim pom_TextBox_Ilosc As TextBox = Nothing
            Dim pom_Label_Cena As Label = Nothing
            Dim pom_Cena As Double = 0

            Try
                ' The template in cell 0 holds the price label and the quantity box. Errors while
                ' reading them are swallowed, which leaves the price at 0 and the box as Nothing.
                For Each c As Control In Me.GridViewProduktyKafelki.Rows(pom_Row_Index).Cells(0).Controls
                    If TypeOf c Is Label Then
                        pom_Label_Cena = CType(c, Label)

                        If pom_Label_Cena.ID = "Label_Cena" Then
                            ' The "." is swapped for "," before the implicit conversion to Double.
                            ' Under a culture with a comma decimal separator, "12.50" becomes
                            ' "12,50", which converts to 12.5.
                            pom_Cena = pom_Label_Cena.Text.Replace(".", ",")
                        End If
                    End If


                    If TypeOf c Is TextBox Then
                        pom_TextBox = CType(c, TextBox)
                        If pom_TextBox.ID = "txtRow" Then
                            Session(Session.SessionID.ToString & "LastFocus") = pom_TextBox.ClientID
                            pom_TextBox_Ilosc = pom_TextBox
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try

            ' Basket counts are kept in session under the product ID (the hidden ID column), so a
            ' count stays with its product whatever position it has after the next rebuild.
            If IsNothing(Session(Session.SessionID.ToString & "_Grid_Row_" & pom_Towar_ID)) Then Session(Session.SessionID.ToString & "_Grid_Row_" & pom_Towar_ID) = 0
            ' PLUS adds 1 to the product's count and to the basket count, and adds the price to
            ' the basket value. For example, a value of 10.5 plus a price of 2.25 gives 12.75. The
            ' string-plus-Double addition converts the string to a number.
            Select Case e.CommandArgument
                Case "PLUS"
                    Session(Session.SessionID.ToString & "_Grid_Row_" & pom_Towar_ID) += 1
                    Session("Kafelki_Ilosc") = Session("Kafelki_Ilosc") + 1
                    Session("Kafelki_Wartosc") = Session("Kafelki_Wartosc").ToString().Replace(".", ",") + pom_Cena

                    pom_TextBox_Ilosc.Text = pom_TextBox_Ilosc.Text + 1
                Case "MINUS"
                    ' MINUS acts only while the box shows more than 0, so a product's count does
                    ' not drop below zero through this path.
                    If CDbl(pom_TextBox_Ilosc.Text) > 0 Then
                        Session(Session.SessionID.ToString & "_Grid_Row_" & pom_Towar_ID) -= 1
                        Session("Kafelki_Ilosc") = Session("Kafelki_Ilosc") - 1
                        Session("Kafelki_Wartosc") = Session("Kafelki_Wartosc").ToString().Replace(".", ",") - pom_Cena

                        pom_TextBox_Ilosc.Text = pom_TextBox_Ilosc.Text - 1
                    End If
                Case Else

            End Select

            ' The basket totals are clamped at 0 in case the value drifts below zero through
            ' subtraction.
            If Session("Kafelki_Ilosc") < 0 Then Session("Kafelki_Ilosc") = 0
            If Session("Kafelki_Wartosc") < 0 Then Session("Kafelki_Wartosc") = 0

        Catch ex As Exception

        End Try

        ' The page is always rebuilt afterwards, even after a caught error. The rebuilt tile takes
        ' its count from the per-product session key, not from the text set above.
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Private Sub GridViewProduktyKafelki_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridViewProduktyKafelki.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' Photos are loaded only when the user has photo rights and Cennik_Pokaz_Zdjecia is
            ' set. The last cell's text is passed as the lookup value, so that column must stay
            ' last in the table.
            If Session(Session.SessionID.ToString & "Zdjecia") = True And Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = True Then
                Pom_Cennik.Wczytaj_Zdjecie_Kafelek(e, e.Row.Cells(e.Row.Cells.Count - 1).Text, CInt(Session(Session.SessionID.ToString & "Optima_Kod_Atrybutu_FOTO_DeA_DeAId")), "", 850)
            End If

            Try
                Dim pom_TextBox As TextBox = Nothing
                Dim pom_Label As Label = Nothing

                ' Only the template controls in cell 0 are filled. Any exception, such as a
                ' missing column index in session, is swallowed and leaves that tile with its
                ' defaults.
                For Each c As Control In e.Row.Cells(0).Controls
                    If TypeOf c Is TextBox Then
                        pom_TextBox = CType(c, TextBox)
                        Select Case pom_TextBox.ID
                            Case "txtRow"
                                ' Counts are restored by product ID.
                                If Not IsNothing(Session(Session.SessionID.ToString & "_Grid_Row_" & CStr(e.Row.DataItem("ID")))) Then
                                    pom_TextBox.Text = Session(Session.SessionID.ToString & "_Grid_Row_" & CStr(e.Row.DataItem("ID")))
                                Else
                                    pom_TextBox.Text = 0
                                End If
                            Case "TextBox1"
                            Case "Label_OpisKaf"
                                Dim pom_Komorka_EAN As DataControlFieldCell
                                Dim pom_Komorka_Nazwa As DataControlFieldCell
                                ' The cell positions come from session values written in Page_Load
                                ' before DataBind. The EAN sits on the first line and the name on
                                ' the second.
                                pom_Komorka_EAN = CType(e.Row.Cells(Session(Session.SessionID.ToString & "EAN_KolIndex")), DataControlFieldCell)
                                pom_Komorka_Nazwa = CType(e.Row.Cells(Session(Session.SessionID.ToString & "Nazwa_KolIndex")), DataControlFieldCell)
                                ' Empty cells render as &nbsp;, which is stripped so that blank
                                ' values do not show as entities.
                                pom_TextBox.Text = pom_Komorka_EAN.Text.Replace("&nbsp;", "") + "" + vbNewLine + "" + pom_Komorka_Nazwa.Text.Replace("&nbsp;", "")
                        End Select
                    End If


                    If TypeOf c Is Label Then
                        pom_Label = CType(c, Label)
                        Select Case pom_Label.ID
                            Case "Label_Cena"
                                Dim pom_Komorka_Cena As DataControlFieldCell
                                ' The price label copies the text of the discounted client price
                                ' cell as rendered, and the PLUS/MINUS commands parse it back from
                                ' there.
                                pom_Komorka_Cena = CType(e.Row.Cells(Session(Session.SessionID.ToString & "Cena_Knt_Po_Rabacie_KolIndex")), DataControlFieldCell)
                                pom_Label.Text = pom_Komorka_Cena.Text
                            Case Else

                        End Select
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub GridView2_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles GridView2.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' The product list grid reads its cells by position from the end. The last cell feeds
            ' the photos, and the second and third from last feed Wczytaj_Opisy. The table's
            ' column order must keep those three columns at the end.
            If Session(Session.SessionID.ToString & "Zdjecia") = True And Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = True Then
                Pom_Cennik.Wczytaj_Zdjecia(e, e.Row.Cells(e.Row.Cells.Count - 1).Text, CInt(Session(Session.SessionID.ToString & "Optima_Kod_Atrybutu_FOTO_DeA_DeAId")), "0")
            End If
            Pom_Cennik.Wczytaj_Opisy(e, e.Row.Cells(e.Row.Cells.Count - 2).Text, e.Row.Cells(e.Row.Cells.Count - 3).Text, "0")
        End If
    End Sub

    Protected Sub GridView2_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles GridView2.Sorting

        ' The sort direction toggles between ASC and DESC. On the first sort the key is missing,
        ' which compares unequal to "DESC", so the first sort is DESC and the second is ASC.
        If Session(Session.SessionID.ToString & "Cennik_SORT_Kierunek") = "DESC" Then
            Session(Session.SessionID.ToString & "Cennik_SORT_Kierunek") = "ASC"
        Else
            Session(Session.SessionID.ToString & "Cennik_SORT_Kierunek") = "DESC"
        End If

        Session(Session.SessionID.ToString & "Cennik_SORT") = e.SortExpression
        Session(Session.SessionID.ToString & "Cennik_Load") = True

        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    ''' <summary>
    ''' A depth-first walk that adds the Value of each ticked node. A node adds itself, its direct
    ''' children are added in the loop, and each grandchild starts a new call, so every level is
    ''' reached and each node is added once.
    ''' </summary>
    Private Sub Pom_Cennik_Grupy_Zaznaczone(pom_node As TreeNode)
        If pom_node.Checked Then
            Tbl_Cennik_Grupy_Zaznaczone.Add(pom_node.Value)
        End If
        For Each elem As TreeNode In pom_node.ChildNodes
            If elem.Checked Then
                Tbl_Cennik_Grupy_Zaznaczone.Add(elem.Value)
            End If
            For Each elem1 As TreeNode In elem.ChildNodes
                Pom_Cennik_Grupy_Zaznaczone(elem1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The same walk as Pom_Cennik_Grupy_Zaznaczone, but it adds every node whether ticked or not.
    ''' </summary>
    Private Sub Pom_Cennik_Grupy_Zaznacz_Wszystkie(pom_node As TreeNode)
        Tbl_Cennik_Grupy_Zaznaczone.Add(pom_node.Value)
        For Each elem As TreeNode In pom_node.ChildNodes
            Tbl_Cennik_Grupy_Zaznaczone.Add(elem.Value)
            For Each elem1 As TreeNode In elem.ChildNodes
                Pom_Cennik_Grupy_Zaznacz_Wszystkie(elem1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The value list and the position list fill in step. Page_Load uses the positions to re-tick
    ''' items after the rebuild.
    ''' </summary>
    Private Sub Pom_Cennik_Producenci_Zaznaczone(pom_CheckBoxList As CheckBoxList)
        For i As Integer = 0 To pom_CheckBoxList.Items.Count - 1
            If pom_CheckBoxList.Items(i).Selected Then
                Tbl_Cennik_Producenci_Zaznaczone.Add(pom_CheckBoxList.Items(i).Value)
                Tbl_Cennik_Producenci_Zaznaczone_Indeksy.Add(i)
            End If
        Next
    End Sub

    Private Sub Pom_Cennik_Producenci_Zaznacz_Wszystkie(pom_CheckBoxList As CheckBoxList)
        For i As Integer = 0 To pom_CheckBoxList.Items.Count - 1
            Tbl_Cennik_Producenci_Zaznaczone.Add(pom_CheckBoxList.Items(i).Value)
            Tbl_Cennik_Producenci_Zaznaczone_Indeksy.Add(i)
        Next
    End Sub

    Private Sub Pom_Cennik_Dostawcy_Zaznaczone(pom_CheckBoxList As CheckBoxList)
        For i As Integer = 0 To pom_CheckBoxList.Items.Count - 1
            If pom_CheckBoxList.Items(i).Selected Then
                ' Supplier values are stored in single quotes, so a value of 42 becomes '42'.
                ' Producer values are stored as they are.
                Tbl_Cennik_Dostawcy_Zaznaczone.Add("'" & pom_CheckBoxList.Items(i).Value & "'")
                Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy.Add(i)
            End If
        Next
    End Sub

    Private Sub Pom_Cennik_Dostawcy_Zaznacz_Wszystkie(pom_CheckBoxList As CheckBoxList)
        For i As Integer = 0 To pom_CheckBoxList.Items.Count - 1
            Tbl_Cennik_Dostawcy_Zaznaczone.Add("'" & pom_CheckBoxList.Items(i).Value & "'")
            Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy.Add(i)
        Next
    End Sub

    Protected Sub TextBox_Szukaj_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Szukaj.TextChanged
        ' Nothing is done while a rebuild is already pending, so this handler does not write the
        ' search state again or redirect a second time.
        If Session(Session.SessionID.ToString & "Cennik_Load") = True Then
            Exit Sub
        End If

        ' Ticked groups are gathered from the tree before the redirect, because the tree is
        ' refilled on the rebuild and its ticks would be lost.
        If Me.TreeView_Grupy.Nodes.Count > 0 Then
            Tbl_Cennik_Grupy_Zaznaczone = New ArrayList

            For Each pom_node As TreeNode In Me.TreeView_Grupy.Nodes
                Pom_Cennik_Grupy_Zaznaczone(pom_node)
            Next

            Session(Session.SessionID.ToString & "Cennik_Grupy_Zaznaczone") = Tbl_Cennik_Grupy_Zaznaczone
        End If

        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim

        Session(Session.SessionID.ToString & "Cennik_Load") = True

        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub Button_Dodaj1_Click(sender As Object, e As EventArgs) Handles Button_Dodaj1.Click
        ' This opens the order-details page in edit mode for the current order, without passing
        ' any selected products.
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Powrot") = False
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja") = True
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Uzytkownik_ID") = Session(Session.SessionID.ToString & "Użytkownik_ID")

        Response.Redirect("~/Zamowienia_Szczegoly.aspx")
    End Sub

    Protected Sub Button_Dodaj_Do_Biezacego_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Do_Biezacego.Click
        Dim Tbl_Zaznaczone As New System.Collections.ArrayList

        ' The ID column is looked up by header so the product ID can be read from each row. If no
        ' header matches, the index stays -1, every row fails in the Try and is skipped, and
        ' nothing is added.
        Dim pom_Index_kolumny_ID As Integer = -1
        For Each pom_column As DataControlField In Me.GridViewProduktyKafelki.Columns
            If pom_column.HeaderText = "ID" Then
                pom_Index_kolumny_ID = Me.GridViewProduktyKafelki.Columns.IndexOf(pom_column)
                Exit For
            End If
        Next

        For Each pom_GridViewRow As GridViewRow In Me.GridViewProduktyKafelki.Rows
            Try
                Dim pom_TextBox As TextBox = CType(pom_GridViewRow.Cells(0).FindControl("txtRow"), TextBox)
                ' Each row contributes an array of {quantity, product ID, 0} when its quantity box
                ' shows more than 0. For example, boxes showing 2 and 0 for products 15 and 16
                ' give one entry, {2, 15, 0}. Text that is not numeric is skipped through the
                ' Catch.
                Dim pom_Ilosc As Double = pom_TextBox.Text
                If pom_Ilosc > 0 Then
                    Tbl_Zaznaczone.Add(New Double() {pom_Ilosc, CInt(pom_GridViewRow.Cells(pom_Index_kolumny_ID).Text), 0})
                End If
            Catch ex As Exception
            End Try
        Next

        ' With no quantities entered, the handler does nothing and the user stays on the page.
        If Tbl_Zaznaczone.Count > 0 Then
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_TBL_Zaznaczen") = Tbl_Zaznaczone
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Powrot") = False
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja") = False
            ' "(NOWE)" in the button text marks a new order. Otherwise the order number already in
            ' session is kept and the rows are added to it.
            If InStr(Button_Dodaj_Do_Biezacego.Text, "(NOWE)") > 0 Then
                Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = "NOWE"
            End If

            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Uzytkownik_ID") = Session(Session.SessionID.ToString & "Użytkownik_ID")

            Response.Redirect("~/Zamowienia_Szczegoly.aspx")
        End If
    End Sub

    Public Sub New()
        ' Each new page instance assigns itself to GenerujDokumenty._GarlaTo_WS_Optima, so that
        ' member refers to the page built most recently.
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub

    Protected Sub Button_DodajNowe_Click(sender As Object, e As EventArgs) Handles Button_DodajNowe.Click

        Dim Tbl_Zaznaczone As New System.Collections.ArrayList

        Dim pom_Index_kolumny_ID As Integer = -1
        For Each pom_column As DataControlField In Me.GridViewProduktyKafelki.Columns
            If pom_column.HeaderText = "ID" Then
                pom_Index_kolumny_ID = Me.GridViewProduktyKafelki.Columns.IndexOf(pom_column)
                Exit For
            End If
        Next

        For Each pom_GridViewRow As GridViewRow In Me.GridViewProduktyKafelki.Rows
            Try
                Dim pom_TextBox As TextBox = CType(pom_GridViewRow.Cells(0).FindControl("txtRow"), TextBox)
                Dim pom_Ilosc As Double = pom_TextBox.Text
                If pom_Ilosc > 0 Then
                    Tbl_Zaznaczone.Add(New Double() {pom_Ilosc, CInt(pom_GridViewRow.Cells(pom_Index_kolumny_ID).Text), 0})
                End If
            Catch ex As Exception
            End Try
        Next

        If Tbl_Zaznaczone.Count > 0 Then
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_TBL_Zaznaczen") = Tbl_Zaznaczone
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Powrot") = False
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Edycja") = False
            ' Unlike Button_Dodaj_Do_Biezacego_Click, this handler always marks the order as new,
            ' whatever order number is in session.
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = "NOWE"

            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Load") = True
            Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Uzytkownik_ID") = Session(Session.SessionID.ToString & "Użytkownik_ID")

            Response.Redirect("~/Zamowienia_Szczegoly.aspx")
        End If
    End Sub

    Protected Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        Session(Session.SessionID.ToString & "Cennik_Zerowe") = CheckBox1.Checked
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Zdjecia_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Zdjecia.CheckedChanged
        Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = CheckBox_Pokaz_Zdjecia.Checked
        ' Turning photos off also turns off photos-only. CheckBox_Pokaz_Zdjecia0_CheckedChanged
        ' keeps the reverse rule, so photos-only is never left on while photos are off.
        If Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = False Then
            Session(Session.SessionID.ToString & "Cennik_Pokaz_ZdjeciaTylko") = False
        End If
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Grupy_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Grupy.CheckedChanged
        Session(Session.SessionID.ToString & "Cennik_Pokaz_Grupy") = CheckBox_Pokaz_Grupy.Checked
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        ' The group list is emptied when the panel is toggled, and the search text is saved so it
        ' survives the redirect.
        Tbl_Cennik_Grupy_Zaznaczone = New ArrayList
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Dostawce_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Dostawce.CheckedChanged
        Session(Session.SessionID.ToString & "Cennik_Pokaz_Dostawcow") = CheckBox_Pokaz_Dostawce.Checked
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        ' Both supplier lists are emptied together, because Page_Load re-ticks by position and
        ' stale positions must not be applied to a list that has just been reloaded.
        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Producentow_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Producentow.CheckedChanged
        Session(Session.SessionID.ToString & "Cennik_Pokaz_Producentow") = CheckBox_Pokaz_Producentow.Checked
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        ' Producer values and positions are emptied together for the same reason as the supplier
        ' lists.
        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub RadioButtonList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList1.SelectedIndexChanged
        Dim _Cennik_PierwszeIlePozycji As Integer = 0
        ' Radio positions map to counts as 0→50, 1→100, 2→200 and 3→-1. Both the index and the
        ' count are stored, because Page_Load restores the radio selection from the index.
        Select Case RadioButtonList1.SelectedIndex
            Case = 0
                _Cennik_PierwszeIlePozycji = 50
            Case = 1
                _Cennik_PierwszeIlePozycji = 100
            Case = 2
                _Cennik_PierwszeIlePozycji = 200
            Case = 3
                _Cennik_PierwszeIlePozycji = -1
        End Select

        Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji_ID") = RadioButtonList1.SelectedIndex
        Session(Session.SessionID.ToString & "Cennik_PierwszeIlePozycji") = _Cennik_PierwszeIlePozycji
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        Response.Redirect("~/Cennik_Mobile.aspx")

    End Sub

    Private Sub Cennik_Odswiez_Click()
        ' The same pending-rebuild guard as TextBox_Szukaj_TextChanged. Only groups are collected
        ' here, from the tree's ticks; the supplier and producer Tbl_ lists are left as the
        ' calling handler set them.
        If Session(Session.SessionID.ToString & "Cennik_Load") = True Then
            Exit Sub
        End If

        Tbl_Cennik_Grupy_Zaznaczone = New ArrayList

        If Me.TreeView_Grupy.Nodes.Count > 0 Then
            For Each pom_node As TreeNode In Me.TreeView_Grupy.Nodes
                Pom_Cennik_Grupy_Zaznaczone(pom_node)
            Next
        End If

        ' The group list and search text are saved before the flag is set and the redirect
        ' happens, so Page_Load sees them on the rebuild.
        Session(Session.SessionID.ToString & "Cennik_Grupy_Zaznaczone") = Tbl_Cennik_Grupy_Zaznaczone
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = TextBox_Szukaj.Text.Trim
        Session(Session.SessionID.ToString & "Cennik_Load") = True

        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub Button_Kontrahent_Szukaj_Click(sender As Object, e As EventArgs) Handles Button_Kontrahent_Szukaj.Click

        Session(Session.SessionID.ToString & "Cennik_Load") = True
        ' Changing the client clears the order number, which hides "add to current order" on the
        ' rebuild. The search text is stored so Page_Load filters the list and picks the first
        ' match.
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = Nothing

        Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = Me.ListBox1.SelectedValue
        Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj") = Me.TextBox_Kontrahent_Szukaj.Text
        Response.Redirect("~/Cennik_Mobile.aspx")

    End Sub

    Protected Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        Session(Session.SessionID.ToString & "Zamowienia_Szczegoly_Numer_Zamowienia") = Nothing

        Session(Session.SessionID.ToString & "Aktualny_Klient_ID") = Me.ListBox1.SelectedValue
        ' Picking from the list clears the search text, so the rebuild shows the full client list
        ' with the chosen ID selected.
        Session(Session.SessionID.ToString & "Cennik_Aktualny_Klient_Szukaj") = ""
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub Button_Dodaj_Towar_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Towar.Click
        ' Sets the target page's own load flag before going to it, following the same pattern as
        ' Cennik_Load.
        Session(Session.SessionID.ToString & "Towar_Dodaj_Load") = True
        Response.Redirect("~/Towar_Dodaj.aspx")
    End Sub

    Protected Sub Button_Dodaj_Kontrahenta_Click(sender As Object, e As EventArgs) Handles Button_Dodaj_Kontrahenta.Click
        Session(Session.SessionID.ToString & "Kontrahent_Dodaj_Load") = True
        Response.Redirect("~/Kontrahent_Dodaj.aspx")
    End Sub

    Protected Sub CheckBox_Pokaz_Zdjecia0_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pokaz_Zdjecia0.CheckedChanged
        ' Turning photos-only on also turns photos on.
        Session(Session.SessionID.ToString & "Cennik_Pokaz_ZdjeciaTylko") = CheckBox_Pokaz_Zdjecia0.Checked
        If Session(Session.SessionID.ToString & "Cennik_Pokaz_ZdjeciaTylko") = True Then
            Session(Session.SessionID.ToString & "Cennik_Pokaz_Zdjecia") = True
        End If
        Session(Session.SessionID.ToString & "Cennik_Load") = True
        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub ImageButtonProducenci_Zaznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButtonProducenci_Zaznacz.Click
        ' Select-all fills the values and positions for every producer item, then refreshes
        ' through Cennik_Odswiez_Click.
        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList
        If Me.CheckBoxList_Producenci.Items.Count > 0 Then
            Pom_Cennik_Producenci_Zaznacz_Wszystkie(Me.CheckBoxList_Producenci)
        End If
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = Me.TextBox_Szukaj.Text.Trim()

        Call Cennik_Odswiez_Click()
    End Sub

    Protected Sub ImageButton_Producenci_Odznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Producenci_Odznacz.Click
        ' Clearing both lists and refreshing leaves no producer ticked after the rebuild.
        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = Me.TextBox_Szukaj.Text.Trim()

        Call Cennik_Odswiez_Click()
    End Sub

    Protected Sub ImageButton_Producenci_Odswiez_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Producenci_Odswiez.Click
        Tbl_Cennik_Producenci_Zaznaczone = New ArrayList
        Tbl_Cennik_Producenci_Zaznaczone_Indeksy = New ArrayList
        ' Collects the producers the user actually ticked, with their positions, before the
        ' refresh.
        Pom_Cennik_Producenci_Zaznaczone(Me.CheckBoxList_Producenci)

        Call Cennik_Odswiez_Click()
    End Sub

    Protected Sub ImageButton_Dostawcy_Zaznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Dostawcy_Zaznacz.Click
        ' Select-all for suppliers works like the producer version, including the quoted values.
        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList
        If Me.CheckBoxList_Dostawcy.Items.Count > 0 Then
            Pom_Cennik_Dostawcy_Zaznacz_Wszystkie(Me.CheckBoxList_Dostawcy)
        End If
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = Me.TextBox_Szukaj.Text.Trim()

        Call Cennik_Odswiez_Click()
    End Sub

    Protected Sub ImageButton_Dostawcy_Odznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Dostawcy_Odznacz.Click
        ' Clearing both supplier lists and refreshing leaves no supplier ticked after the rebuild.
        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = Me.TextBox_Szukaj.Text.Trim()

        Call Cennik_Odswiez_Click()
    End Sub

    Protected Sub ImageButton_Dostawcy_Odswiez_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Dostawcy_Odswiez.Click
        Tbl_Cennik_Dostawcy_Zaznaczone = New ArrayList
        Tbl_Cennik_Dostawcy_Zaznaczone_Indeksy = New ArrayList
        ' Collects the suppliers the user actually ticked, with their positions, before the
        ' refresh.
        Pom_Cennik_Dostawcy_Zaznaczone(Me.CheckBoxList_Dostawcy)

        Call Cennik_Odswiez_Click()
    End Sub

    Protected Sub ImageButton_Grupy_Zaznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Grupy_Zaznacz.Click
        ' Redirects directly instead of calling Cennik_Odswiez_Click, which would rebuild the
        ' group list from the tree's ticks and throw away this select-all result.
        Tbl_Cennik_Grupy_Zaznaczone = New ArrayList

        If Me.TreeView_Grupy.Nodes.Count > 0 Then
            For Each pom_node As TreeNode In Me.TreeView_Grupy.Nodes
                Pom_Cennik_Grupy_Zaznacz_Wszystkie(pom_node)
            Next
        End If

        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = Me.TextBox_Szukaj.Text.Trim()
        Session(Session.SessionID.ToString & "Cennik_Load") = True

        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub ImageButton_Grupy_Odznacz_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Grupy_Odznacz.Click
        ' Empties the group list and redirects directly, for the same reason as
        ' ImageButton_Grupy_Zaznacz_Click.
        Tbl_Cennik_Grupy_Zaznaczone = New ArrayList
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = Me.TextBox_Szukaj.Text.Trim()
        Session(Session.SessionID.ToString & "Cennik_Load") = True

        Response.Redirect("~/Cennik_Mobile.aspx")
    End Sub

    Protected Sub ImageButton_Grupy_Odswiez_Click(sender As Object, e As ImageClickEventArgs) Handles ImageButton_Grupy_Odswiez.Click
        ' Refreshes with the groups as currently ticked in the tree, which Cennik_Odswiez_Click
        ' collects.
        Session(Session.SessionID.ToString & "Cennik_Towary_Szukaj") = Me.TextBox_Szukaj.Text.Trim()
        Call Cennik_Odswiez_Click()
    End Sub

    Protected Sub TreeView_Grupy_SelectedNodeChanged(sender As Object, e As EventArgs) Handles TreeView_Grupy.SelectedNodeChanged

    End Sub

    Protected Sub txtRow_TextChanged(sender As Object, e As EventArgs)
    End Sub

    Protected Sub btn2_Click(sender As Object, e As EventArgs)
    End Sub
End Class
