Option Strict On
Option Explicit On


Partial Public Class Logowanie_Mobile

    '''<summary>
    '''Kontrolka TextBox_USER_Logowanie.
    '''</summary>
    '''<remarks>
    '''Pole generowane automatycznie.
    '''Do modyfikacji przenieś deklarację pola z pliku projektanta do pliku zaplecza kodu.
    '''</remarks>
    Protected WithEvents TextBox_USER_Logowanie As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Kontrolka RequiredFieldValidator8.
    '''</summary>
    '''<remarks>
    '''Pole generowane automatycznie.
    '''Do modyfikacji przenieś deklarację pola z pliku projektanta do pliku zaplecza kodu.
    '''</remarks>
    Protected WithEvents RequiredFieldValidator8 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Kontrolka TextBox_Haslo_Logowanie.
    '''</summary>
    '''<remarks>
    '''Pole generowane automatycznie.
    '''Do modyfikacji przenieś deklarację pola z pliku projektanta do pliku zaplecza kodu.
    '''</remarks>
    Protected WithEvents TextBox_Haslo_Logowanie As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Kontrolka RequiredFieldValidator9.
    '''</summary>
    '''<remarks>
    '''Pole generowane automatycznie.
    '''Do modyfikacji przenieś deklarację pola z pliku projektanta do pliku zaplecza kodu.
    '''</remarks>
    Protected WithEvents RequiredFieldValidator9 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''Kontrolka Button_Logowanie.
    '''</summary>
    '''<remarks>
    '''Pole generowane automatycznie.
    '''Do modyfikacji przenieś deklarację pola z pliku projektanta do pliku zaplecza kodu.
    '''</remarks>
    Protected WithEvents Button_Logowanie As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Kontrolka TextBox1.
    '''</summary>
    '''<remarks>
    '''Pole generowane automatycznie.
    '''Do modyfikacji przenieś deklarację pola z pliku projektanta do pliku zaplecza kodu.
    '''</remarks>
    Protected WithEvents TextBox1 As Global.System.Web.UI.WebControls.TextBox
End Class
