Option Strict On
Option Explicit On


Partial Public Class Knf

    '''<summary>
    '''Label2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DropDownList_magazyn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_magazyn As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CheckBoxList_Dodatkowe_Magazyny control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBoxList_Dodatkowe_Magazyny As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''DropDownList_symbol_RO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_symbol_RO As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DropDownList_Seria_RO control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Seria_RO As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DropDownList_Artybut_Foto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Artybut_Foto As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DropDownList_Ilosc_Od control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Ilosc_Od As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DropDownList_Ilosc_Do control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Ilosc_Do As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DropDownList_Cena_Detaliczna control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Cena_Detaliczna As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CheckBox_PokazujTylkoZeZdjeciami control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_PokazujTylkoZeZdjeciami As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Grupy_Mozna control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Grupy_Mozna As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Grupy_Domyslnie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Grupy_Domyslnie As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Grupy_Nazwa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Grupy_Nazwa As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''DropDownList_Grupy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DropDownList_Grupy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CheckBox_Dostawcy_Mozna control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Dostawcy_Mozna As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Dostawcy_Domyslnie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Dostawcy_Domyslnie As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Dostawcy_Nazwa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Dostawcy_Nazwa As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Producenci_Mozna control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Producenci_Mozna As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Producenci_Domyslnie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Producenci_Domyslnie As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Producenci_Nazwa control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Producenci_Nazwa As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Button_Zapisz0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Zapisz0 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CheckBox_SMTP_wysylaj control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_SMTP_wysylaj As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TextBox_SMTP_temat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_SMTP_temat As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_SMTP_wiadomosc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_SMTP_wiadomosc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_SMTP_serwer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_SMTP_serwer As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_SMTP_user control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_SMTP_user As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_SMTP_haslo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_SMTP_haslo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_SMTP_port control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_SMTP_port As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_SMTP_spn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_SMTP_spn As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button_Zapisz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Zapisz As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RadioButtonList1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadioButtonList1 As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''CheckBox1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Button_Dodaj control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''GridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
End Class
