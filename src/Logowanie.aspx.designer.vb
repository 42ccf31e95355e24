Option Strict On
Option Explicit On


Partial Public Class Logowanie

    '''<summary>
    '''Kontrolka TextBox_USER_Logowanie.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta w plik za kodem lub zmień je tak, aby było powiązane z kontrolką.
    '''</remarks>
    Protected WithEvents TextBox_USER_Logowanie As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Kontrolka RequiredFieldValidator8.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta w plik za kodem lub zmień je tak, aby było powiązane z kontrolką.
    '''</remarks>
    Protected WithEvents RequiredFieldValidator8 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Kontrolka TextBox_Haslo_Logowanie.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta w plik za kodem lub zmień je tak, aby było powiązane z kontrolką.
    '''</remarks>
    Protected WithEvents TextBox_Haslo_Logowanie As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Kontrolka RequiredFieldValidator9.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta w plik za kodem lub zmień je tak, aby było powiązane z kontrolką.
    '''</remarks>
    Protected WithEvents RequiredFieldValidator9 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Kontrolka TextBox1.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta w plik za kodem lub zmień je tak, aby było powiązane z kontrolką.
    '''</remarks>
    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Kontrolka Button_Logowanie.
    '''</summary>
    '''<remarks>
    '''Automatycznie wygenerowane pole.
    '''Aby zmodyfikować, przenieś deklarację pola z pliku projektanta w plik za kodem lub zmień je tak, aby było powiązane z kontrolką.
    '''</remarks>
    Protected WithEvents Button_Logowanie As Global.System.Web.UI.WebControls.Button
End Class
