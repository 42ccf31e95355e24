Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Public Class OPE_Szczegoly
    Inherits System.Web.UI.Page

    Public Sub New()
        ' Keeps this page in the shared _GarlaTo_WS_Optima, which the error branch of
        ' Button_Zapisz_Click passes to _writeFileLOG together with the message.
        _GarlaTo_WS_Optima = Me
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Every session key carries the SessionID as a prefix. A missing user key is Nothing,
        ' which VB compares equal to 0, so a session without a login also goes to Logowanie.aspx.
        ' Response.Redirect ends the request there, so nothing below runs.
        If Session(Session.SessionID.ToString + "Użytkownik_ID") = 0 Then Response.Redirect("Logowanie.aspx")

        Dim Button_Powrot, Button_KNF, Button_Zamowienia, Button_Rozliczenia, Button_Cennik As Button

        ' FindControl returns a Control that is converted to Button. The master must hold each of
        ' these five buttons, or setting Visible meets Nothing. KNF shows only when the session
        ' marks the user as an administrator.
        Button_Powrot = Master.FindControl("Button_Powrot")
        Button_Powrot.Visible = True

        Button_Cennik = Master.FindControl("Button_Cennik")
        Button_Cennik.Visible = False

        Button_Zamowienia = Master.FindControl("Button_Zamowienia")
        Button_Zamowienia.Visible = False

        Button_Rozliczenia = Master.FindControl("Button_Rozliczenia")
        Button_Rozliczenia.Visible = False

        Button_KNF = Master.FindControl("Button_KNF")
        Button_KNF.Visible = Session(Session.SessionID.ToString + "Button_KNF")

        Session(Session.SessionID.ToString + "STRONA") = "OPE_Szczegoly.aspx"

        ' Only administrators (the Knf page) add, delete and edit other operators and rights; anyone
        ' else reaches this page through Profil and edits the personal data of the own record.
        If Not Session(Session.SessionID.ToString + "Button_KNF") Then
            Session(Session.SessionID.ToString + "OPE_Szczegoly_Dodaj") = False
            Session(Session.SessionID.ToString + "OPE_Szczegoly_Kasowanie") = False
            ' From here on, the record loaded and saved is the logged-in user's own, whatever ID
            ' Knf left in the session.
            Session(Session.SessionID.ToString + "OPE_Szczegoly_OSO_ID") = Session(Session.SessionID.ToString + "Użytkownik_ID")
        End If
        Panel_Uprawnienia.Visible = Session(Session.SessionID.ToString + "Button_KNF")

        ' The form is filled only on the request that follows an entry which set this flag. The
        ' flag is reset at the end, so postbacks from the warehouse list or from Zapisz keep what
        ' the user typed instead of reloading the record.
        If Session(Session.SessionID.ToString + "OPE_Szczegoly_Load") = True Then
            Dim Label_Sciezka2 As Label = Master.FindControl("Label_Sciezka2")
            Label_Sciezka2.Text = IIf(Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = True, "Profil", "Konfiguracja » Operator")

            ' E and U in Knf set the same keys except Kasowanie, which nothing clears: the flag is
            ' taken here once and the mode kept in the page's view state.
            ViewState("Kasowanie") = (Session(Session.SessionID.ToString + "OPE_Szczegoly_Kasowanie") = True) And Not (Session(Session.SessionID.ToString + "OPE_Szczegoly_Dodaj") = True)
            ' With Dodaj and Kasowanie both True, the copied mode is False and the page adds.
            ' After the copy the session flag is cleared, so a later entry is in delete mode only
            ' if its caller sets the flag again.
            Session(Session.SessionID.ToString + "OPE_Szczegoly_Kasowanie") = False

            Dim zaznaczone As String = ""
            ' In add mode TextBox_Optima_ID starts from OPE_Szczegoly_KNT_ID and the main
            ' warehouse from pom_id_mag_domyslny. zaznaczone stays empty, so no extra warehouse is
            ' ticked.
            If Session(Session.SessionID.ToString + "OPE_Szczegoly_Dodaj") = True Then
                Label24.Text = "Dodaj operatora"
                TextBox_Optima_ID.Text = Session(Session.SessionID.ToString + "OPE_Szczegoly_KNT_ID") & ""
                Session(Session.SessionID.ToString + "OPE_Szczegoly_DMagazyn") = pom_id_mag_domyslny
            Else
                Using cmd = Polecenie("SELECT * FROM JK_Operatorzy WHERE ID = @ID")
                    ' CInt of a missing session value gives 0. With no matching row the controls
                    ' stay empty, zaznaczone stays empty and DMagazyn keeps whatever the session
                    ' already held.
                    cmd.Parameters.AddWithValue("@ID", CInt(Session(Session.SessionID.ToString + "OPE_Szczegoly_OSO_ID")))
                    Dim dt As New DataTable
                    dt.Load(cmd.ExecuteReader())
                    If dt.Rows.Count > 0 Then
                        Dim w As DataRow = dt.Rows(0)
                        TextBox_Operator.Text = w("Operator") & ""
                        ' Setting SelectedValue to a value absent from the items throws, so an
                        ' unknown stored type leaves the list's default choice.
                        If DropDownList_Typ.Items.FindByValue(w("ParamT_1") & "") IsNot Nothing Then DropDownList_Typ.SelectedValue = w("ParamT_1") & ""
                        CheckBox_Zablokowany.Checked = JK_Null(w("Param_1"), False)
                        TextBox_Nazwa.Text = w("ParamT_4") & ""
                        TextBox_Kod_Optima.Text = w("ParamT_5") & ""
                        TextBox_Email.Text = w("ParamT_2") & ""
                        TextBox_Telefon.Text = w("ParamT_3") & ""
                        CheckBox_Email.Checked = JK_Null(w("Param_5"), False)
                        TextBox_Kolumny.Text = w("ParamT_6") & ""
                        TextBox_Optima_ID.Text = w("ParamT_8") & ""
                        CheckBox_Super_Handlowiec.Checked = JK_Null(w("Param_2"), False)
                        CheckBox_Zatwierdza.Checked = JK_Null(w("Param_3"), False)
                        CheckBox_Zamowienia.Checked = JK_Null(w("Param_4"), False)
                        CheckBox_Rozliczenia.Checked = JK_Null(w("Param_6"), False)
                        ' ParamT_9: warehouse ids, the first one is the main warehouse.
                        zaznaczone = w("ParamT_9") & ""
                        ' Example: ParamT_9 "3, 7,12" gives DMagazyn "3" while zaznaczone keeps
                        ' all three ids. Wypelnij_Magazyny then selects 3 in the drop-down and
                        ' ticks 7 and 12. An empty ParamT_9 gives "", which matches no warehouse.
                        Session(Session.SessionID.ToString + "OPE_Szczegoly_DMagazyn") = zaznaczone.Split(","c)(0).Trim
                    End If
                    cmd.Connection.Close()
                End Using

                ' Delete mode shows the loaded record read-only and relabels Zapisz; its click
                ' then runs the DELETE instead of a save.
                If ViewState("Kasowanie") Then
                    Label24.Text = "!!! KASOWANIE OPERATORA !!! " & TextBox_Operator.Text
                    Button_Zapisz.Text = "!!! UWAGA !!!   Skasuj tego operatora"
                    Panel_Uprawnienia.Enabled = False
                    Panel_Dane.Enabled = False
                Else
                    Label24.Text = IIf(Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = True, "Profil: ", "Operator: ") & TextBox_Operator.Text
                End If
            End If
            ' A new operator needs a password; an empty box keeps the stored one.
            RequiredFieldValidator2.Enabled = (Session(Session.SessionID.ToString + "OPE_Szczegoly_Dodaj") = True)

            Wypelnij_Magazyny(zaznaczone)

            Session(Session.SessionID.ToString + "OPE_Szczegoly_Load") = False
        End If
    End Sub

    ''' <summary>The main warehouse list and the other active warehouses to tick (as Knf does).</summary>
    Private Sub Wypelnij_Magazyny(ByVal _zaznaczone As String)
        ' One read of the active warehouses feeds both the drop-down and the checkbox list, so the
        ' two offer the same set.
        Dim dt As DataTable = Tabela_Select_local("Mag_MagID, Mag_Symbol", "cdn.Magazyny", "Mag_NieAktywny=0 and Mag_Typ=1", "Mag_Symbol", "FIRMA")
        DropDownList_Magazyn.DataSource = dt
        DropDownList_Magazyn.DataTextField = "Mag_Symbol"
        DropDownList_Magazyn.DataValueField = "Mag_MagID"
        DropDownList_Magazyn.DataBind()
        ' When the remembered main warehouse is not among the items, the drop-down keeps its first
        ' item selected after DataBind. Writing SelectedValue back makes the session, and so the
        ' later save, hold a warehouse from the list, or "" when the list is empty.
        If DropDownList_Magazyn.Items.FindByValue(Session(Session.SessionID.ToString + "OPE_Szczegoly_DMagazyn") & "") IsNot Nothing Then
            DropDownList_Magazyn.SelectedValue = Session(Session.SessionID.ToString + "OPE_Szczegoly_DMagazyn") & ""
        End If
        Session(Session.SessionID.ToString + "OPE_Szczegoly_DMagazyn") = DropDownList_Magazyn.SelectedValue

        Dim lista As New List(Of String)
        ' Split of an empty string yields one empty entry, which matches no warehouse id, so
        ' nothing is ticked.
        For Each s As String In _zaznaczone.Split(","c)
            lista.Add(s.Trim)
        Next
        CheckBoxList_Magazyny.Items.Clear()
        For Each w As DataRow In dt.Rows
            ' The main warehouse is left out of the extras, so it cannot be ticked twice. A
            ' warehouse that stops being main comes back unticked unless it was in _zaznaczone.
            If w("Mag_MagID").ToString <> DropDownList_Magazyn.SelectedValue Then
                Dim it As New ListItem(w("Mag_Symbol").ToString, w("Mag_MagID").ToString)
                it.Selected = lista.Contains(it.Value)
                CheckBoxList_Magazyny.Items.Add(it)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Page_Load skips filling on this postback because its Load flag is False, so the list is
    ''' rebuilt here. The ticks are read before Wypelnij_Magazyny clears the items. Example: main 3
    ''' with 7 ticked, then 7 chosen as main: the extras passed are "7", 7 drops out of the checkbox
    ''' list and 3 reappears unticked.
    ''' </summary>
    Protected Sub DropDownList_Magazyn_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DropDownList_Magazyn.SelectedIndexChanged
        Session(Session.SessionID.ToString + "OPE_Szczegoly_DMagazyn") = DropDownList_Magazyn.SelectedValue
        Wypelnij_Magazyny(Magazyny_Dodatkowe())
    End Sub

    ''' <summary>
    ''' Joins the values of the ticked boxes with commas, e.g. "7,12", or gives "" when none is
    ''' ticked.
    ''' </summary>
    Private Function Magazyny_Dodatkowe() As String
        Dim s As String = ""
        For Each it As ListItem In CheckBoxList_Magazyny.Items
            If it.Selected Then s = s & IIf(s <> "", ",", "") & it.Value
        Next
        Return s
    End Function

    ''' <summary>A command on the program's own database (the connection string of Ustal_PolaczeniaWWW), opened.</summary>
    Private Function Polecenie(ByVal _sql As String) As SqlCommand
        ' IIf returns Object, hence ToString. After the server and catalogue from My.Settings
        ' comes either Windows authentication or the stored user and password.
        Dim cnn As New SqlConnection("Data Source=" & My.Settings._Serwer & ";Initial Catalog=" & My.Settings._Serwer_BazaWWW & ";" &
                                     IIf(My.Settings._Serwer_Integrated_Security, "Integrated Security=True", "user id=" & My.Settings._Serwer_User & ";password=" & My.Settings._Serwer_Haslo).ToString)
        cnn.Open()
        ' The connection is returned open, and disposing the command does not close it, so every
        ' caller closes cmd.Connection itself.
        Return New SqlCommand(_sql, cnn)
    End Function

    Protected Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        Dim Administrator As Boolean = Session(Session.SessionID.ToString + "Button_KNF")
        Dim Dodaj As Boolean = (Session(Session.SessionID.ToString + "OPE_Szczegoly_Dodaj") = True)
        ' On add OSO_ID is -1: the duplicate check then compares the name against rows with any
        ' other ID, and the INSERT never names @ID.
        Dim OSO_ID As Integer = If(Dodaj, -1, CInt(Session(Session.SessionID.ToString + "OPE_Szczegoly_OSO_ID")))

        Try
            If ViewState("Kasowanie") Then
                ' Delete mode comes only from the view state set on entry and never together with
                ' Dodaj, so OSO_ID here is the loaded record's ID.
                Using cmd = Polecenie("DELETE FROM JK_Operatorzy WHERE ID = @ID")
                    cmd.Parameters.AddWithValue("@ID", OSO_ID)
                    cmd.ExecuteNonQuery()
                    cmd.Connection.Close()
                End Using
            Else
                If Administrator Then
                    ' Only administrators can change Operator, since the other UPDATE leaves it
                    ' alone, so only they are checked. The name, trimmed and upper-cased as it is
                    ' stored, must not exist on another row of application JK_WWW_Rezerwacje; e.g.
                    ' " jan" is checked as "JAN".
                    Using cmd = Polecenie("SELECT COUNT(*) FROM JK_Operatorzy WHERE Aplikacja = @Aplikacja AND Operator = @Operator AND ID <> @ID")
                        cmd.Parameters.AddWithValue("@Aplikacja", "JK_WWW_Rezerwacje")
                        cmd.Parameters.AddWithValue("@Operator", TextBox_Operator.Text.Trim.ToUpper)
                        cmd.Parameters.AddWithValue("@ID", OSO_ID)
                        CustomValidator1.IsValid = (CInt(cmd.ExecuteScalar()) = 0)
                        cmd.Connection.Close()
                    End Using
                End If
                ' A failed validator stops here, before the redirect, so the page shows again with
                ' its messages and the typed values.
                If Not Page.IsValid Then Exit Sub

                ' Example: a typed password on an update appends ", Haslo = @Haslo"; an empty box
                ' appends nothing and the stored password stays. The INSERT names Haslo itself.
                Dim haslo As String = IIf(TextBox_Haslo.Text <> "", ", Haslo = @Haslo", "")
                Dim sql As String
                If Dodaj Then
                    sql = "INSERT INTO JK_Operatorzy (Aplikacja, Operator, Haslo, Param_1, ParamT_1, Param_2, ParamT_2, Param_3, ParamT_3, Param_4, ParamT_4, Param_5, ParamT_5, Param_6, ParamT_6, ParamT_8, ParamT_9) " &
                          "VALUES (@Aplikacja, @Operator, @Haslo, @Param_1, @ParamT_1, @Param_2, @ParamT_2, @Param_3, @ParamT_3, @Param_4, @ParamT_4, @Param_5, @ParamT_5, @Param_6, @ParamT_6, @ParamT_8, @ParamT_9)"
                ElseIf Administrator Then
                    sql = "UPDATE JK_Operatorzy SET Operator = @Operator, Param_1 = @Param_1, ParamT_1 = @ParamT_1, Param_2 = @Param_2, ParamT_2 = @ParamT_2, Param_3 = @Param_3, ParamT_3 = @ParamT_3, Param_4 = @Param_4, ParamT_4 = @ParamT_4, " &
                          "Param_5 = @Param_5, ParamT_5 = @ParamT_5, Param_6 = @Param_6, ParamT_6 = @ParamT_6, ParamT_8 = @ParamT_8, ParamT_9 = @ParamT_9" & haslo & " WHERE ID = @ID"
                Else
                    ' A user editing the own profile changes only e-mail, phone, name, the e-mail
                    ' checkbox (Param_5) and, if typed, the password; every other column keeps its
                    ' stored value.
                    sql = "UPDATE JK_Operatorzy SET ParamT_2 = @ParamT_2, ParamT_3 = @ParamT_3, ParamT_4 = @ParamT_4, Param_5 = @Param_5" & haslo & " WHERE ID = @ID"
                End If

                Using cmd = Polecenie(sql)
                    With cmd.Parameters
                        ' All parameters are added whichever statement was chosen; those that the
                        ' SQL does not name go unused.
                        .AddWithValue("@ID", OSO_ID)
                        .AddWithValue("@Aplikacja", "JK_WWW_Rezerwacje")
                        .AddWithValue("@Operator", TextBox_Operator.Text.Trim.ToUpper)
                        ' Stored the way Logowanie compares it: JK_Kr(Haslo, False, "") = typed password.
                        .AddWithValue("@Haslo", If(TextBox_Haslo.Text <> "", JK_Kr(TextBox_Haslo.Text, True, ""), ""))
                        .AddWithValue("@Param_1", CheckBox_Zablokowany.Checked)
                        .AddWithValue("@ParamT_1", DropDownList_Typ.SelectedValue)
                        .AddWithValue("@Param_2", CheckBox_Super_Handlowiec.Checked)
                        .AddWithValue("@ParamT_2", TextBox_Email.Text.Trim)
                        .AddWithValue("@Param_3", CheckBox_Zatwierdza.Checked)
                        .AddWithValue("@ParamT_3", TextBox_Telefon.Text.Trim)
                        .AddWithValue("@Param_4", CheckBox_Zamowienia.Checked)
                        .AddWithValue("@ParamT_4", TextBox_Nazwa.Text.Trim)
                        .AddWithValue("@Param_5", CheckBox_Email.Checked)
                        .AddWithValue("@ParamT_5", TextBox_Kod_Optima.Text.Trim)
                        .AddWithValue("@Param_6", CheckBox_Rozliczenia.Checked)
                        .AddWithValue("@ParamT_6", TextBox_Kolumny.Text.Trim)
                        .AddWithValue("@ParamT_8", TextBox_Optima_ID.Text.Trim)
                        ' The main warehouse comes first, then the ticked extras, and trimming
                        ' commas covers empty parts. Example: main "3" with "7,12" gives "3,7,12";
                        ' main "3" with none gives "3"; an empty main with "7" gives "7", which
                        ' the next load takes as the main warehouse.
                        .AddWithValue("@ParamT_9", (Session(Session.SessionID.ToString + "OPE_Szczegoly_DMagazyn") & "," & Magazyny_Dodatkowe()).Trim(","c))
                    End With
                    cmd.ExecuteNonQuery()
                    cmd.Connection.Close()
                End Using
            End If
        Catch ex As Exception
            ' Any failure is only written to the log; the redirect below still runs.
            _writeFileLOG("BŁĄD => OPE_Szczegoly Zapisz (" & ex.Message & ")", _GarlaTo_WS_Optima)
        End Try

        ' Back where the master's Powrót goes from this page.
        If Session(Session.SessionID.ToString + "OPE_Szczegoly_Profil_Powrot") = True Then
            ' An entry from Profil returns to the price list, or to its mobile page when
            ' Platforma_Mobile is 1, a key read without the SessionID prefix. Each redirect first
            ' sets the Load key of its target page, the same pattern as OPE_Szczegoly_Load here.
            Session(Session.SessionID.ToString + "Cennik_Load") = True
            If Session("Platforma_Mobile") = 1 Then
                Response.Redirect("~/Cennik_Mobile.aspx")
            Else
                Response.Redirect("~/Cennik.aspx")
            End If
        Else
            Session(Session.SessionID.ToString + "Knf_Load") = True
            Response.Redirect("~/Knf.aspx")
        End If
    End Sub

End Class
