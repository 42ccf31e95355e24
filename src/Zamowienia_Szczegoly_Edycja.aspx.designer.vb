Option Strict On
Option Explicit On

Partial Public Class Zamowienia_Szczegoly_Edycja

    '''<summary>
    '''Label24 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TextBox_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_3 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Ilosc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Ilosc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_5 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_5 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Cena control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Cena As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_StawkaVAT control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_StawkaVAT As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Rabat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Rabat As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Netto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Netto As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Vat control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Vat As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Brutto control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Brutto As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CheckBox_Zamiennik control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Zamiennik As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TextBox_Opis control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Opis As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button_Zapisz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Zapisz As Global.System.Web.UI.WebControls.Button
End Class
