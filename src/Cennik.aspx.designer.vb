Option Strict On
Option Explicit On


Partial Public Class Cennik

    '''<summary>
    '''Label1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel_Handlowiec control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Handlowiec As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''TextBox_Kontrahent_Szukaj control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Kontrahent_Szukaj As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button_Kontrahent_Szukaj control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Kontrahent_Szukaj As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_Dodaj_Kontrahenta control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_Kontrahenta As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ListBox1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ListBox1 As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''TextBox_Szukaj control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Szukaj As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button_Szukaj control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Szukaj As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_Dodaj_Towar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_Towar As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_Kafelki control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Kafelki As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_Lista control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Lista As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CheckBox_Pokaz_Zdjecia control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Zdjecia As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Pokaz_Zdjecia0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Zdjecia0 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox1 As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''RadioButtonList1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadioButtonList1 As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''PanelSzukanie1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelSzukanie1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''CheckBox_Pokaz_Producentow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Producentow As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Pokaz_Dostawce control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Dostawce As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CheckBox_Pokaz_Grupy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_Pokaz_Grupy As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''PanelSzukanie2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelSzukanie2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Panel_Producenci control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Producenci As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ImageButtonProducenci_Zaznacz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButtonProducenci_Zaznacz As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ImageButton_Producenci_Odznacz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Producenci_Odznacz As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ImageButton_Producenci_Odswiez control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Producenci_Odswiez As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CheckBoxList_Producenci control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBoxList_Producenci As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''Panel_Dostawcy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Dostawcy As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ImageButton_Dostawcy_Zaznacz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Dostawcy_Zaznacz As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ImageButton_Dostawcy_Odznacz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Dostawcy_Odznacz As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ImageButton_Dostawcy_Odswiez control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Dostawcy_Odswiez As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''CheckBoxList_Dostawcy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBoxList_Dostawcy As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''Panel_Grupy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel_Grupy As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ImageButton_Grupy_Zaznacz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Grupy_Zaznacz As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ImageButton_Grupy_Odznacz control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Grupy_Odznacz As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''ImageButton_Grupy_Odswiez control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ImageButton_Grupy_Odswiez As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''TreeView_Grupy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TreeView_Grupy As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''Button_DodajNowe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_DodajNowe As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_Dodaj_Do_Biezacego control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj_Do_Biezacego As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button_Dodaj1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Dodaj1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Produkty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Produkty As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''PanelProduktyLista control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelProduktyLista As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''PanelProduktyDedykowane control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelProduktyDedykowane As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''GridView2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView2 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''GridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''PanelProduktyKafelki control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelProduktyKafelki As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label_KoszykKafelki control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label_KoszykKafelki As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label_KoszykKafelki0 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label_KoszykKafelki0 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PanelProduktyKafelki1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelProduktyKafelki1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''GridViewProduktyKafelki1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridViewProduktyKafelki1 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''PanelProduktyKafelki2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelProduktyKafelki2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''GridViewProduktyKafelki2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridViewProduktyKafelki2 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''PanelProduktyKafelki3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PanelProduktyKafelki3 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''GridViewProduktyKafelki3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridViewProduktyKafelki3 As Global.System.Web.UI.WebControls.GridView
End Class
