Partial Public Class Zamowienia

    '''<summary>
    '''Kontrolka Label1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Kontrolka Panel_Handlowiec.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents Panel_Handlowiec As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Kontrolka TextBox_Kontrahent_Szukaj.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents TextBox_Kontrahent_Szukaj As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Kontrolka Button_Kontrahent_Szukaj.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents Button_Kontrahent_Szukaj As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka ListBox1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents ListBox1 As Global.System.Web.UI.WebControls.ListBox

    '''<summary>
    '''Kontrolka Button_Dodaj.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents Button_Dodaj As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka Button_Odswiez.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents Button_Odswiez As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka RadioButtonList1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents RadioButtonList1 As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''Kontrolka GridView_Zamowienia.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować przenieś deklarację pola z projektanta do pliku kodu programznej.
    '''</remarks>
    Protected WithEvents GridView_Zamowienia As Global.System.Web.UI.WebControls.GridView
End Class
