Imports System.Data
Imports System.Net.Mail
Imports System.Web.UI.WebControls
Imports System.IO
Public Class Knf
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' In Visual Basic an absent session value compares equal to 0, so a missing user ID also
        ' sends the visitor to the login page. Redirect ends the request here, so nothing below
        ' runs for them.
        If Session(Session.SessionID.ToString & "Użytkownik_ID") = 0 Then
            Response.Redirect("Logowanie.aspx")
        End If

        Dim Button_Cennik = CType(Master.FindControl("Button_Cennik"), Button)
        Button_Cennik.Visible = Session(Session.SessionID.ToString & "Button_Cennik")

        Dim Button_Zamowienia = CType(Master.FindControl("Button_Zamowienia"), Button)
        Button_Zamowienia.Visible = Session(Session.SessionID.ToString & "Button_Zamowienia")

        Dim Button_Rozliczenia = CType(Master.FindControl("Button_Rozliczenia"), Button)
        Button_Rozliczenia.Visible = Session(Session.SessionID.ToString & "Button_Rozliczenia")

        Dim Button_KNF = CType(Master.FindControl("Button_KNF"), Button)
        Button_KNF.Visible = False


        ' Because this flag is cleared at the end, later postbacks such as the save click skip the
        ' rebuild and keep the posted control values, which Button_Zapisz_Click then reads.
        If Session(Session.SessionID.ToString & "Knf_Load") = True Then

            ' Emptying the columns first means each rebuild adds the E, data and U columns once
            ' rather than on top of the previous set.
            GridView1.Columns.Clear()

            Dim Label_Sciezka2 = CType(Master.FindControl("Label_Sciezka2"), Label)
            Label_Sciezka2.Text = "Konfiguracja"
            Label1.Text = "Konfiguracja"

            ' Tabela_Select_local is called with a column list, a table, a filter, a sort and a
            ' source name; the group list shows "[code] name" and keeps the group number as the
            ' value.
            DropDownList_Grupy.DataSource = Tabela_Select_local("TwG_GIDNumer, '[' + TwG_Kod + '] ' + TwG_Nazwa as Nazwa", "cdn.TwrGrupy", "(TwG_GidTyp=-16 and TwG_GrOTyp=-16 )   ", "", "Firma")
            DropDownList_Grupy.DataTextField = "Nazwa"
            DropDownList_Grupy.DataValueField = "TwG_GIDNumer"
            DropDownList_Grupy.DataBind()
            DropDownList_Grupy.SelectedValue = Oddaj_KNF("Grupy_Pokazuj_Od")
            CheckBox_Grupy_Nazwa.Checked = IIf(Oddaj_KNF("Grupy_Pokazuj_Nazwe").ToUpper = "TRUE", True, False)

            ' The stored main warehouse is used only until the user picks one in the drop-down.
            ' That choice is kept in the session and survives the redirects.
            If IsNothing(Session(Session.SessionID.ToString & "Knf_Magazyny")) Then
                Session(Session.SessionID.ToString & "Knf_Magazyny") = Oddaj_KNF("Symbol_Magazynu")
            End If


            DropDownList_magazyn.DataSource = Tabela_Select_local("Mag_Symbol", "cdn.magazyny", "Mag_NieAktywny=0 and Mag_Typ=1", "Mag_Symbol", "FIRMA")
            DropDownList_magazyn.DataTextField = "Mag_Symbol"
            DropDownList_magazyn.DataBind()
            ' With no DataValueField the value equals the text, so setting Text selects the item
            ' whose symbol matches.
            DropDownList_magazyn.Text = Session(Session.SessionID.ToString & "Knf_Magazyny")


            ' The main warehouse is left out of the extra list, and its quotes are doubled for the
            ' SQL literal, so O'K becomes N'O''K'.
            CheckBoxList_Dodatkowe_Magazyny.DataSource = Tabela_Select_local("Mag_Symbol, Mag_MagID", "cdn.magazyny", "Mag_NieAktywny=0 and Mag_Typ=1 and Mag_Symbol <> N'" & Replace(CStr(Session(Session.SessionID.ToString & "Knf_Magazyny")), "'", "''") & "'", "Mag_Symbol", "FIRMA")
            CheckBoxList_Dodatkowe_Magazyny.DataTextField = "Mag_Symbol"
            CheckBoxList_Dodatkowe_Magazyny.DataValueField = "Mag_MagID"
            CheckBoxList_Dodatkowe_Magazyny.DataBind()

            ' The setting is a comma-separated list of warehouse IDs, the format
            ' Button_Zapisz_Click writes. For "3, 7" the trimmed parts tick the items with values
            ' 3 and 7.
            Dim s As String = Oddaj_KNF("Symbol_Magazynow_Dodatkowych")
            Dim items As String() = s.Split(","c)

            For Each it As ListItem In CheckBoxList_Dodatkowe_Magazyny.Items
                For Each i As String In items

                    If it.Value.Trim() = i.Trim() Then
                        it.Selected = True
                        Exit For
                    End If

                Next
            Next

            DropDownList_symbol_RO.DataSource = Tabela_Select_local("DDf_Symbol", "cdn.DokDefinicje", "DDf_Klasa = 308", "DDf_Symbol", "FIRMA")
            DropDownList_symbol_RO.DataTextField = "DDf_Symbol"
            DropDownList_symbol_RO.DataBind()
            DropDownList_symbol_RO.Text = Oddaj_KNF("Symbol_dokumentu_RO")

            DropDownList_Seria_RO.Text = Oddaj_KNF("Seria_dokumentu_RO")

            DropDownList_Artybut_Foto.DataSource = Tabela_Select_local("DeA_Kod", "cdn.DefAtrybuty", "DeA_Typ=1 and DeA_Format=5", "DeA_Kod", "FIRMA")
            DropDownList_Artybut_Foto.DataTextField = "DeA_Kod"
            DropDownList_Artybut_Foto.DataBind()
            DropDownList_Artybut_Foto.Text = Oddaj_KNF("Optima_Kod_Atrybutu_FOTO")
            ' The setting must hold "from-to", as written by the save. Without a hyphen, Split
            ' returns one element and index (1) on the next line throws.
            DropDownList_Ilosc_Od.Text = Oddaj_KNF("Dostepnosc_Ilosc_Srednio").Split("-"c)(0)
            DropDownList_Ilosc_Do.Text = Oddaj_KNF("Dostepnosc_Ilosc_Srednio").Split("-"c)(1)

            DropDownList_Cena_Detaliczna.DataSource = Tabela_Select_local("DfC_Nazwa", "cdn.DefCeny", "", "DfC_Nazwa", "FIRMA")
            DropDownList_Cena_Detaliczna.DataTextField = "DfC_Nazwa"
            DropDownList_Cena_Detaliczna.DataBind()
            DropDownList_Cena_Detaliczna.Text = Oddaj_KNF("Cena_Detaliczna")


            ' Booleans are stored as text. The upper-case comparison accepts "True" in any casing,
            ' and any other value leaves the box unchecked.
            CheckBox_SMTP_wysylaj.Checked = IIf(Oddaj_KNF("Wysylac_Email").ToUpper = "TRUE", True, False)
            TextBox_SMTP_temat.Text = Oddaj_KNF("Temat_Email")
            TextBox_SMTP_wiadomosc.Text = Oddaj_KNF("Wiadomosc_Email")
            TextBox_SMTP_serwer.Text = Oddaj_KNF("_smtp_client_Host")
            TextBox_SMTP_user.Text = Oddaj_KNF("_smtp_client_Credentials_User")
            TextBox_SMTP_haslo.Text = Oddaj_KNF("_smtp_client_Credentials_Pass")
            TextBox_SMTP_port.Text = Oddaj_KNF("_smtp_client_Port")
            TextBox_SMTP_spn.Text = Oddaj_KNF("_smtp_client_TargetName")
            CheckBox_Grupy_Mozna.Checked = IIf(Oddaj_KNF("CheckBox_Grupy_Mozna").ToUpper = "TRUE", True, False)
            CheckBox_Grupy_Domyslnie.Checked = IIf(Oddaj_KNF("CheckBox_Grupy_Domyslnie").ToUpper = "TRUE", True, False)
            CheckBox_Grupy_Nazwa.Checked = IIf(Oddaj_KNF("CheckBox_Grupy_Nazwa").ToUpper = "TRUE", True, False)

            CheckBox_Dostawcy_Mozna.Checked = IIf(Oddaj_KNF("CheckBox_Dostawcy_Mozna").ToUpper = "TRUE", True, False)
            CheckBox_Dostawcy_Domyslnie.Checked = IIf(Oddaj_KNF("CheckBox_Dostawcy_Domyslnie").ToUpper = "TRUE", True, False)
            CheckBox_Dostawcy_Nazwa.Checked = IIf(Oddaj_KNF("CheckBox_Dostawcy_Nazwa").ToUpper = "TRUE", True, False)

            CheckBox_Producenci_Mozna.Checked = IIf(Oddaj_KNF("CheckBox_Producenci_Mozna").ToUpper = "TRUE", True, False)
            CheckBox_Producenci_Domyslnie.Checked = IIf(Oddaj_KNF("CheckBox_Producenci_Domyslnie").ToUpper = "TRUE", True, False)
            CheckBox_Producenci_Nazwa.Checked = IIf(Oddaj_KNF("CheckBox_Producenci_Nazwa").ToUpper = "TRUE", True, False)

            CheckBox_PokazujTylkoZeZdjeciami.Checked = IIf(Oddaj_KNF("CheckBox_PokazujTylkoZeZdjeciami").ToUpper = "TRUE", True, False)

            If IsNothing(Session(Session.SessionID.ToString & "Knf_Typ_Usera")) Then
                Session(Session.SessionID.ToString & "Knf_Typ_Usera") = 2
            End If
            RadioButtonList1.SelectedIndex = Session(Session.SessionID.ToString & "Knf_Typ_Usera")

            Dim txt_param1 As String = " (case when ParamT_1 = 3 then 'Administrator' when ParamT_1 = 2 then 'Handlowiec' else 'Użytkownik' end ) as Typ, "
            ' The Arch column is added in front only when archived operators are shown. An absent
            ' flag counts as False here and in CheckBox1.
            Dim kolumny As String = IIf(Session(Session.SessionID.ToString & "OSO_Archiwalny"), "Param_1 as [Arch],", "") & txt_param1 & " Operator as [Użytkownik], ParamT_4 as  [Imię i nazwisko], ParamT_5 as [Kod - Optima], ParamT_2 as [Email], ParamT_3 as [Telefon], Param_5 as [Wys.email],  ID as [ID]"
            CheckBox1.Checked = Session(Session.SessionID.ToString & "OSO_Archiwalny")
            Dim sort_kolumna = ""
            If Not IsNothing(Session(Session.SessionID.ToString & "Knf_SORT")) Then
                ' The sort expression is a column alias from the grid. Brackets are doubled, so
                ' "Imię i nazwisko" becomes "[Imię i nazwisko]" in the ORDER BY.
                sort_kolumna = "[" & Replace(CStr(Session(Session.SessionID.ToString & "Knf_SORT")), "]", "]]") & "]"
            End If
            Dim sort_kierunek = ""
            ' A direction is used only with a column. With no column the trimmed sort is empty.
            If sort_kolumna <> "" Then
                If Not IsNothing(Session(Session.SessionID.ToString & "Knf_SORT_Kierunek")) Then
                    sort_kierunek = Session(Session.SessionID.ToString & "Knf_SORT_Kierunek")
                End If
            End If

            ' With the archive off and index 2, the filter is "Param_1=0 and  ParamT_1 = 1"; with
            ' the archive on, only the type condition remains.
            Dim dt_KNF = Tabela_Select_local(kolumny, "JK_Operatorzy", IIf(Session(Session.SessionID.ToString & "OSO_Archiwalny"), "", "Param_1=0 and ") & " ParamT_1 = " & 3 - Session(Session.SessionID.ToString & "Knf_Typ_Usera"), (sort_kolumna & " " & sort_kierunek).Trim, "WWW")

            ' Columns are built only for the Button_Handlowiec flag: an E button, then one field
            ' per result column (Boolean columns as check boxes), then a U button. RowCommand
            ' tells the two buttons apart by their command names.
            If Session(Session.SessionID.ToString & "Button_Handlowiec") Then

                Dim mc = New ButtonField
                mc.ButtonType = ButtonType.Button
                mc.ItemStyle.Width = 20
                mc.Text = "E"
                mc.CommandName = "E"
                GridView1.Columns.Add(mc)
                GridView1.Columns(GridView1.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
                GridView1.Columns(GridView1.Columns.Count - 1).ItemStyle.Width = 20

                For Each column As DataColumn In dt_KNF.Columns

                    If column.DataType.Name = "Boolean" Then
                        Dim bc = New CheckBoxField
                        bc.HeaderText = column.ColumnName
                        bc.DataField = column.ColumnName
                        bc.SortExpression = column.ColumnName
                        GridView1.Columns.Add(bc)
                    Else
                        Dim bc = New BoundField()
                        bc.HeaderText = column.ColumnName
                        bc.DataField = column.ColumnName
                        bc.SortExpression = column.ColumnName
                        GridView1.Columns.Add(bc)
                    End If

                Next
                mc = New ButtonField
                mc.ButtonType = ButtonType.Button
                mc.ItemStyle.Width = 20
                mc.Text = "U"
                mc.CommandName = "U"
                GridView1.Columns.Add(mc)
                GridView1.Columns(GridView1.Columns.Count - 1).ItemStyle.HorizontalAlign = HorizontalAlign.Center
                GridView1.Columns(GridView1.Columns.Count - 1).ItemStyle.Width = 20


            End If

            GridView1.AutoGenerateColumns = False
            GridView1.DataSource = dt_KNF
            GridView1.DataBind()
            ' The ID column before U is hidden; without the salesman flag there are no columns.
            If GridView1.Columns.Count > 1 Then GridView1.Columns(GridView1.Columns.Count - 2).Visible = False

            Session(Session.SessionID.ToString & "Knf_Load") = False


        End If
    End Sub

    Protected Sub Button_Dodaj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Dodaj.Click
        ' These flags open OPE_Szczegoly in add mode, with -1 as the record ID.
        Session(Session.SessionID.ToString & "OPE_Szczegoly_Load") = True
        Session(Session.SessionID.ToString & "OPE_Szczegoly_Dodaj") = True
        Session(Session.SessionID.ToString & "OPE_Szczegoly_KNT_ID") = -1
        Response.Redirect("~/OPE_Szczegoly.aspx")
    End Sub
    Private Sub GridView1_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles GridView1.RowCommand
        ' Sort commands also arrive here and are handled in GridView1_Sorting.
        If e.CommandName = "Sort" Then
            Exit Sub
        End If
        Dim _OSO_ID As Integer = -1
        ' For a ButtonField the command argument is the row index. The record ID is read from the
        ' cell under the "ID" header, stays -1 if no such header exists, and non-numeric text
        ' would throw on conversion.
        For Each c As DataControlFieldCell In GridView1.Rows(e.CommandArgument).Cells
            If c.ContainingField.HeaderText = "ID" Then
                _OSO_ID = c.Text
                Exit For
            End If
        Next

        ' Clears the stored warehouse for the details page before either button sends the user
        ' there.
        Session(Session.SessionID.ToString & "OPE_Szczegoly_DMagazyn") = Nothing
        Select Case e.CommandName

            Case "E"

                Session(Session.SessionID.ToString & "OPE_Szczegoly_Profil_Powrot") = False
                Session(Session.SessionID.ToString & "OPE_Szczegoly_Load") = True
                Session(Session.SessionID.ToString & "OPE_Szczegoly_Dodaj") = False
                Session(Session.SessionID.ToString & "OPE_Szczegoly_OSO_ID") = _OSO_ID
                Response.Redirect("~/OPE_Szczegoly.aspx")


            Case "T"

                Exit Sub


            ' Same as E, but the Kasowanie flag is also set before the details page opens.
            Case "U"


                Session(Session.SessionID.ToString & "OPE_Szczegoly_Profil_Powrot") = False
                Session(Session.SessionID.ToString & "OPE_Szczegoly_Kasowanie") = True
                Session(Session.SessionID.ToString & "OPE_Szczegoly_Load") = True
                Session(Session.SessionID.ToString & "OPE_Szczegoly_Dodaj") = False
                Session(Session.SessionID.ToString & "OPE_Szczegoly_OSO_ID") = _OSO_ID
                Response.Redirect("~/OPE_Szczegoly.aspx")


        End Select
    End Sub
    Protected Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox1.CheckedChanged
        ' A change raised while a rebuild is still pending is ignored.
        If Session(Session.SessionID.ToString & "Knf_Load") = True Then
            Exit Sub
        End If
        Session(Session.SessionID.ToString & "OSO_Archiwalny") = CheckBox1.Checked
        Session(Session.SessionID.ToString & "Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub
    Protected Sub GridView1_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles GridView1.Sorting
        ' The direction toggles on every click, whatever the column: the first click gives DESC,
        ' and clicking another column next gives ASC.
        If Session(Session.SessionID.ToString & "Knf_SORT_Kierunek") = "DESC" Then
            Session(Session.SessionID.ToString & "Knf_SORT_Kierunek") = "ASC"
        Else
            Session(Session.SessionID.ToString & "Knf_SORT_Kierunek") = "DESC"
        End If
        Session(Session.SessionID.ToString & "Knf_SORT") = e.SortExpression
        Session(Session.SessionID.ToString & "Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
        Exit Sub


    End Sub
    Public Sub New()
        ' Each new page instance is assigned to GenerujDokumenty._GarlaTo_WS_Optima when
        ' constructed, before Page_Load runs.
        GenerujDokumenty._GarlaTo_WS_Optima = Me
    End Sub
    Protected Sub RadioButtonList1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles RadioButtonList1.SelectedIndexChanged
        Session(Session.SessionID.ToString & "Knf_Load") = True
        Session(Session.SessionID.ToString & "Knf_Typ_Usera") = RadioButtonList1.SelectedIndex
        Response.Redirect("~/Knf.aspx")
    End Sub


    Protected Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        Try

            Zapisz_KNF("Grupy_Pokazuj_Nazwe", CheckBox_Grupy_Nazwa.Checked, False)
            Zapisz_KNF("Grupy_Pokazuj_Od", DropDownList_Grupy.SelectedValue, False)
            Zapisz_KNF("Symbol_Magazynu", DropDownList_magazyn.Text, False)

            Dim s As String = ""
            For Each it As ListItem In CheckBoxList_Dodatkowe_Magazyny.Items
                If it.Selected Then
                    ' Joins the ticked IDs with commas, so ticking 3 then 7 gives "3" and then
                    ' "3,7", the format read back in Page_Load.
                    s = s.Trim & IIf(s.Trim <> "", ",", "") & it.Value.Trim
                End If
            Next
            Zapisz_KNF("Symbol_Magazynow_Dodatkowych", s, True)
            Zapisz_KNF("Symbol_dokumentu_RO", DropDownList_symbol_RO.Text, False)
            Zapisz_KNF("Seria_dokumentu_RO", DropDownList_Seria_RO.Text, False)
            Zapisz_KNF("Optima_Kod_Atrybutu_FOTO", DropDownList_Artybut_Foto.Text, False)
            ' Joined with a hyphen so that Page_Load can split it back into the two drop-downs.
            Zapisz_KNF("Dostepnosc_Ilosc_Srednio", DropDownList_Ilosc_Od.Text & "-" & DropDownList_Ilosc_Do.Text, False)

            Zapisz_KNF("Cena_Detaliczna", DropDownList_Cena_Detaliczna.Text, False)

            Zapisz_KNF("Wysylac_Email", CheckBox_SMTP_wysylaj.Checked, False)
            Zapisz_KNF("Temat_Email", TextBox_SMTP_temat.Text, False)
            Zapisz_KNF("Wiadomosc_Email", TextBox_SMTP_wiadomosc.Text, False)
            Zapisz_KNF("_smtp_client_Host", TextBox_SMTP_serwer.Text, False)
            Zapisz_KNF("_smtp_client_Credentials_User", TextBox_SMTP_user.Text, False)
            Zapisz_KNF("_smtp_client_Credentials_Pass", TextBox_SMTP_haslo.Text, False)
            Zapisz_KNF("_smtp_client_Port", TextBox_SMTP_port.Text, False)
            Zapisz_KNF("_smtp_client_TargetName", TextBox_SMTP_spn.Text, False)

            Zapisz_KNF("CheckBox_Grupy_Mozna", CheckBox_Grupy_Mozna.Checked, True)
            Zapisz_KNF("CheckBox_Grupy_Domyslnie", CheckBox_Grupy_Domyslnie.Checked, True)
            Zapisz_KNF("CheckBox_Grupy_Nazwa", CheckBox_Grupy_Nazwa.Checked, True)

            Zapisz_KNF("CheckBox_Dostawcy_Mozna", CheckBox_Dostawcy_Mozna.Checked, True)
            Zapisz_KNF("CheckBox_Dostawcy_Domyslnie", CheckBox_Dostawcy_Domyslnie.Checked, True)
            Zapisz_KNF("CheckBox_Dostawcy_Nazwa", CheckBox_Dostawcy_Nazwa.Checked, True)

            Zapisz_KNF("CheckBox_Producenci_Mozna", CheckBox_Producenci_Mozna.Checked, True)
            Zapisz_KNF("CheckBox_Producenci_Domyslnie", CheckBox_Producenci_Domyslnie.Checked, True)
            Zapisz_KNF("CheckBox_Producenci_Nazwa", CheckBox_Producenci_Nazwa.Checked, True)

            Zapisz_KNF("CheckBox_PokazujTylkoZeZdjeciami", CheckBox_PokazujTylkoZeZdjeciami.Checked, True)


            ' The settings table is reread after saving, and the previous copy is kept if the call
            ' returns Nothing.
            pom__dt_KNF = If(Tabela_Select_local("*", "WWW_RO_KNF", "", "", "WWW"), pom__dt_KNF)
            ' The default warehouse ID is looked up from the symbol just saved. If no warehouse
            ' matches, pom_id_mag_domyslny keeps its earlier value.
            Dim dt = Tabela_Select_local("Mag_MagId, Mag_Symbol", "cdn.Magazyny", "Mag_Symbol = '" & Replace(Oddaj_KNF("Symbol_Magazynu"), "'", "''") & "'", "", "Firma")
            If dt.Rows.Count > 0 Then
                pom_id_mag_domyslny = dt.Rows(0)("Mag_MagId")
            End If

        Catch ex As Exception
            ' The settings saved before the failure stay saved; the page says where it stopped.
            Label2.Text = ex.Message
        End Try

    End Sub

    Protected Sub Button_Zapisz0_Click(sender As Object, e As EventArgs) Handles Button_Zapisz0.Click

        ' GetFiles lists only the files directly in Zdjecia under the application root, so
        ' subfolders are not touched, and a missing folder makes it throw.
        Dim Zdjecia As New DirectoryInfo(My.Request.PhysicalApplicationPath & "Zdjecia\")

        Dim Pliki As FileInfo() = Zdjecia.GetFiles()

        Dim objFile As FileInfo
        For Each objFile In Pliki
            File.Delete(objFile.FullName)
        Next



        Session(Session.SessionID.ToString & "Knf_Load") = True
        Response.Redirect("~/Knf.aspx")


    End Sub
    Protected Sub DropDownList_magazyn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_magazyn.SelectedIndexChanged

        ' The pick is kept only in the session, not saved, until Zapisz. The reload rebuilds the
        ' extra-warehouse list without it.
        Session(Session.SessionID.ToString & "Knf_Magazyny") = DropDownList_magazyn.Text

        Session(Session.SessionID.ToString & "Knf_Load") = True
        Response.Redirect("~/Knf.aspx")
    End Sub


    Protected Sub CheckBox_Grupy_Mozna_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Grupy_Mozna.CheckedChanged

    End Sub
End Class
