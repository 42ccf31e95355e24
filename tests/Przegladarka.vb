Imports System.Net
Imports System.Text.RegularExpressions

' The tests share one started program and its module-wide state (settings, filters): they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the started program's Web Forms pages over HTTP the way a browser does: one cookie jar
''' (the session), the form's fields sent back on every postback, redirects followed.
''' </summary>
Public Class Przegladarka
    Public Const Adres As String = "http://127.0.0.1:8080/"
    ''' <summary>The program's culture: decimals with a comma.</summary>
    Public Shared ReadOnly PL As New Globalization.CultureInfo("pl-PL")

    Private ReadOnly klient As HttpClient
    Public Property Html As String = ""
    Public Property Url As String = ""

    Public Sub New()
        klient = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        klient.Timeout = TimeSpan.FromMinutes(5)
        klient.DefaultRequestHeaders.Add("User-Agent", "Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/156.0 Safari/537.36")
    End Sub

    Public Function Otworz(ByVal strona As String) As String
        Return Wynik(klient.GetAsync(Adres & strona).Result)
    End Function

    ''' <summary>Posts the current form: its fields, then the given ones; a button is given as its name with its value.</summary>
    Public Function Wyslij(ByVal pola As Dictionary(Of String, String), Optional ByVal eventTarget As String = "", Optional ByVal eventArgument As String = "") As String
        Dim dane = PolaFormularza()
        dane("__EVENTTARGET") = eventTarget
        dane("__EVENTARGUMENT") = eventArgument
        For Each p In pola
            dane(p.Key) = p.Value
        Next
        Dim akcja As String = Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value.Replace("&amp;", "&")
        Dim cel As New Uri(New Uri(Url), akcja)
        Dim tresc As String = String.Join("&", dane.Select(Function(p) Web.HttpUtility.UrlEncode(p.Key) & "=" & Web.HttpUtility.UrlEncode(p.Value)))
        Dim cialo As New ByteArrayContent(Text.Encoding.ASCII.GetBytes(tresc))
        cialo.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/x-www-form-urlencoded")
        Return Wynik(klient.PostAsync(cel, cialo).Result)
    End Function

    ''' <summary>Clicks a submit button (input type=submit) found by the end of its name, e.g. "Button_Logowanie".</summary>
    Public Function Kliknij(ByVal przycisk As String, Optional ByVal pola As Dictionary(Of String, String) = Nothing) As String
        Dim wszystkie As New Dictionary(Of String, String)
        If pola IsNot Nothing Then wszystkie = New Dictionary(Of String, String)(pola)
        Dim pelna As String = Nazwa(przycisk)
        wszystkie(pelna) = Atrybut(Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(pelna) & """[^>]*>").Value, "value")
        Return Wyslij(wszystkie)
    End Function

    ''' <summary>The grid row (tr) that holds the given text.</summary>
    Public Function Wiersz(ByVal tekst As String) As String
        Return Regex.Match(Html, "<tr[^>]*>(?:(?!</tr>).)*?" & Regex.Escape(tekst) & ".*?</tr>", RegexOptions.Singleline).Value
    End Function

    ''' <summary>Clicks the button with the given caption (a grid's ButtonField, e.g. "E") in the row that holds the text: its __doPostBack.</summary>
    Public Function Kliknij_W_Wierszu(ByVal tekst As String, ByVal napis As String) As String
        Dim przycisk = Regex.Match(WebUtility.HtmlDecode(Wiersz(tekst)), "value=""" & Regex.Escape(napis) & """ onclick=""javascript:__doPostBack\('([^']*)','([^']*)'\)")
        If Not przycisk.Success Then Throw New Exception("Brak przycisku " & napis & " w wierszu " & Wiersz(tekst))
        Return Wyslij(New Dictionary(Of String, String), przycisk.Groups(1).Value, przycisk.Groups(2).Value)
    End Function

    ''' <summary>Follows a __doPostBack link (a grid's sort header, a link button) whose argument is the given one, e.g. "Sort$Dokument".</summary>
    Public Function Kliknij_Link(ByVal argument As String) As String
        Dim link = Regex.Match(WebUtility.HtmlDecode(Html), "__doPostBack\('([^']*)','" & Regex.Escape(argument) & "'\)")
        If Not link.Success Then Throw New Exception("Brak linku " & argument & " na stronie " & Url)
        Return Wyslij(New Dictionary(Of String, String), link.Groups(1).Value, argument)
    End Function

    ''' <summary>The value of the input whose name ends with the given ID.</summary>
    Public Function Wartosc(ByVal id As String) As String
        Return Atrybut(Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(Nazwa(id)) & """[^>]*>").Value, "value")
    End Function

    ''' <summary>The full form name of a control whose name ends with the given ID (e.g. "$TextBox_Szukaj").</summary>
    Public Function Nazwa(ByVal id As String) As String
        Dim m = Regex.Match(Html, "name=""([^""]*\$" & Regex.Escape(id) & ")""")
        If Not m.Success Then m = Regex.Match(Html, "name=""(" & Regex.Escape(id) & ")""")
        If Not m.Success Then Throw New Exception("Brak kontrolki " & id & " na stronie " & Url)
        Return m.Groups(1).Value
    End Function

    Private Function Wynik(ByVal odpowiedz As HttpResponseMessage) As String
        Html = odpowiedz.Content.ReadAsStringAsync().Result
        Url = odpowiedz.RequestMessage.RequestUri.ToString()
        Return Html
    End Function

    ''' <summary>The fields a browser would send: inputs (checked ones for check boxes and radios, no buttons), selects, text areas.</summary>
    Private Function PolaFormularza() As Dictionary(Of String, String)
        Dim pola As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>", RegexOptions.IgnoreCase)
            Dim typ As String = Atrybut(m.Value, "type").ToLower()
            Dim n As String = Atrybut(m.Value, "name")
            If n = "" OrElse typ = "submit" OrElse typ = "image" OrElse typ = "button" Then Continue For
            If (typ = "checkbox" OrElse typ = "radio") AndAlso Not m.Value.Contains("checked") Then Continue For
            pola(n) = If(typ = "checkbox" AndAlso Atrybut(m.Value, "value") = "", "on", Atrybut(m.Value, "value"))
        Next
        For Each m As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline)
            Dim wybrana = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""|<option[^>]*value=""([^""]*)""[^>]*selected")
            If Not wybrana.Success Then wybrana = Regex.Match(m.Groups(2).Value, "<option[^>]*value=""([^""]*)""")
            If wybrana.Success Then pola(m.Groups(1).Value) = WebUtility.HtmlDecode(wybrana.Groups(1).Value & wybrana.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline)
            pola(m.Groups(1).Value) = WebUtility.HtmlDecode(m.Groups(2).Value.TrimStart(ControlChars.Cr, ControlChars.Lf))
        Next
        Return pola
    End Function

    Private Shared Function Atrybut(ByVal znacznik As String, ByVal nazwa As String) As String
        Dim m = Regex.Match(znacznik, "\s" & nazwa & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), "")
    End Function

    ''' <summary>Calls a method of the Dane.asmx script service with a JSON body, as the pages' script does.</summary>
    Public Function Usluga(ByVal metoda As String, ByVal json As String) As String
        Return klient.PostAsync(Adres & "Dane.asmx/" & metoda, New StringContent(json, Text.Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Logs in on the desktop login page.</summary>
    Public Function Zaloguj(ByVal uzytkownik As String, ByVal haslo As String, Optional ByVal strona As String = "Logowanie.aspx") As String
        Otworz(strona)
        Return Kliknij("Button_Logowanie", New Dictionary(Of String, String) From {
            {Nazwa("TextBox_USER_Logowanie"), uzytkownik}, {Nazwa("TextBox_Haslo_Logowanie"), haslo}})
    End Function
End Class
