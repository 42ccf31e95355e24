Imports System.Net
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

''' <summary>J19-J21: settlements (Rozliczenia.aspx), configuration (Knf.aspx) and the operator page (OPE_Szczegoly.aspx).</summary>
Public Class RozliczeniaKnfTests

    ''' <summary>
    ''' Ten characters: "RK" plus the first eight hex digits of a fresh GUID in upper case. Each
    ''' test gets its own contractor code or operator login this way, so rows from other runs never
    ''' match its queries or its cleanup.
    ''' </summary>
    Private Shared Function Znak() As String
        Return "RK" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper()
    End Function

    ''' <summary>The rows of a grid (header row first), each as its cells' texts.</summary>
    Private Shared Function Wiersze(ByVal p As Przegladarka, Optional ByVal siatka As String = "GridView1") As List(Of String())
        ' The id pattern requires "_" plus the grid name at the end of the id, so "GridView1"
        ' matches a table whose id ends in "_GridView1". The lazy match stops at the first closing
        ' table tag.
        Dim tabela As String = Regex.Match(p.Html, "<table[^>]*id=""[^""]*_" & siatka & """.*?</table>", RegexOptions.Singleline).Value
        ' Each row becomes an array of cell texts. Tags are stripped, entities decoded, whitespace
        ' runs collapsed and the text trimmed, so "<td><b>300,00</b></td>" gives "300,00". Header
        ' cells (th) and data cells (td) are read alike, which keeps the header as row 0.
        Return Regex.Matches(tabela, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).Select(
            Function(w) Regex.Matches(w.Groups(1).Value, "<t[dh][^>]*>(.*?)</t[dh]>", RegexOptions.Singleline).Cast(Of Match).Select(
                Function(k) Regex.Replace(WebUtility.HtmlDecode(Regex.Replace(k.Groups(1).Value, "<[^>]+>", "")), "\s+", " ").Trim()).ToArray()).ToList()
    End Function

    ''' <summary>One column of a grid's data rows, by its header.</summary>
    Private Shared Function Kolumna(ByVal p As Przegladarka, ByVal naglowek As String) As String()
        ' The rows are read once so that the header index and the data rows come from the same
        ' page.
        Dim w = Wiersze(p)
        ' The header's position in row 0 selects the cell from every later row. A header that is
        ' not there gives index -1, and indexing the first data row then throws.
        Return w.Skip(1).Select(Function(r) r(Array.IndexOf(w(0), naglowek))).ToArray()
    End Function

    ''' <summary>The colour (style color:...) of each cell of the grid row that holds the text.</summary>
    Private Shared Function Kolory(ByVal p As Przegladarka, ByVal tekst As String) As String()
        ' Every td of the row yields one entry, and cells without "color:" give "". The array
        ' therefore lines up with the columns; {"Red", "", ...} means only the first cell is red.
        Return Regex.Matches(p.Wiersz(tekst), "<td([^>]*)>").Cast(Of Match).Select(Function(m) Regex.Match(m.Groups(1).Value, "color:(\w+)").Groups(1).Value).ToArray()
    End Function

    ''' <summary>The value of the selected option of a drop-down list.</summary>
    Private Shared Function Wybrana(ByVal p As Przegladarka, ByVal id As String) As String
        ' ASP.NET writes a control's name as container names joined by "$", so the pattern anchors
        ' on "$" plus the short id.
        Dim lista As String = Regex.Match(p.Html, "<select[^>]*name=""[^""]*\$" & id & """.*?</select>", RegexOptions.Singleline).Value
        ' Only an option written as selected="selected" followed directly by value is found.
        ' Without one the result is "".
        Return WebUtility.HtmlDecode(Regex.Match(lista, "<option selected=""selected"" value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The labels of a CheckBoxList's items, ticked ones marked with "+".</summary>
    Private Shared Function Pola_Listy(ByVal p As Przegladarka, ByVal id As String) As String()
        ' Each item is an input named id$0, id$1, ... directly followed by its label. An input
        ' whose attributes contain "checked" gets "+" before the label, so {"+MAG2"} is one item,
        ' MAG2, ticked.
        Return Regex.Matches(p.Html, "<input([^>]*name=""[^""]*\$" & id & "\$\d+""[^>]*)/><label[^>]*>([^<]*)</label>").Cast(Of Match).Select(
            Function(m) If(m.Groups(1).Value.Contains("checked"), "+", "") & m.Groups(2).Value).ToArray()
    End Function

    ''' <summary>Unticks a check box on the current page, as a user does before posting.</summary>
    Private Shared Sub Odznacz(ByVal p As Przegladarka, ByVal etykieta As String)
        ' The lookahead limits the removal to the checked attribute of the input whose label text
        ' is exactly etykieta. The label is escaped, so its characters match literally. Only the
        ' held HTML changes; nothing is sent here.
        p.Html = Regex.Replace(p.Html, "checked=""checked""(?=[^>]*/><label[^>]*>" & Regex.Escape(etykieta) & "<)", "")
    End Sub

    ''' <summary>
    ''' Takes pairs of short control id and value and keys each value by the control's full form
    ''' name from p.Nazwa. Pola(p, "CheckBox1", "on") gives one entry. An odd count of arguments
    ''' makes para(i + 1) throw on the last pair.
    ''' </summary>
    Private Shared Function Pola(ByVal p As Przegladarka, ByVal ParamArray para() As String) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i As Integer = 0 To para.Length - 1 Step 2
            d(p.Nazwa(para(i))) = para(i + 1)
        Next
        Return d
    End Function

    ''' <summary>
    ''' Every configuration and operator test starts here: logged in as the manager and already on
    ''' Knf.aspx through Button_KNF.
    ''' </summary>
    Private Shared Function Administrator() As Przegladarka
        Dim p As New Przegladarka()
        p.Zaloguj("KIEROWNIK", "Kier2026")
        p.Kliknij("Button_KNF")
        Return p
    End Function

    ''' <summary>The operator's columns as texts (bit columns "True"/"False"); Nothing when there is no such operator.</summary>
    Private Shared Function Operator_Pola(ByVal nazwa As String, ByVal ParamArray kolumny() As String) As String()
        ' Only the first row matching the login is read.
        Dim t = Baza.Tabela(Baza.WWW, "SELECT * FROM JK_Operatorzy WHERE Operator = @p0", nazwa)
        ' Every column is turned into text, so bit columns compare as "True"/"False" and every
        ' caller can assert on a plain string array.
        Return If(t.Rows.Count = 0, Nothing, kolumny.Select(Function(k) t.Rows(0)(k).ToString()).ToArray())
    End Function

    ' ---------------------------------------------------------------- J19

    <Fact>
    Public Sub Rozliczenia_kontrahenta_licza_koloruja_filtruja_i_sortuja()
        Dim kod As String = Znak()
        ' OpiekunTyp 8 with OpiekunId 1 makes this contractor one of the salesman's, which lets
        ' HANDLOWIEC find it below.
        Baza.Wykonaj(Baza.Firma, "INSERT INTO CDN.Kontrahenci (Knt_Kod, Knt_Nazwa1, Knt_OpiekunTyp, Knt_OpiekunId) VALUES (@p0, @p1, 8, 1)", kod, "Firma " & kod)
        Dim knt As Integer = Baza.Wartosc(Baza.Firma, "SELECT Knt_KntId FROM CDN.Kontrahenci WHERE Knt_Kod = @p0", kod)
        Try
            ' One statement serves all four events. The parameters run in column order from
            ' BZd_PodmiotID to BZd_Rozliczono.
            Const Sql As String = "INSERT INTO CDN.BnkZdarzenia (BZd_BRaID, BZd_PodmiotTyp, BZd_PodmiotID, BZd_DataDok, BZd_Termin, BZd_NumerPelny, BZd_NumerObcy, BZd_Opis, BZd_Kierunek, BZd_Waluta, " &
                "BZd_Kwota, BZd_KwotaSys, BZd_KwotaRoz, BZd_KwotaRozSys, BZd_Rozliczono) VALUES (1, 1, @p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)"
            ' Unsettled invoice; part-settled foreign-currency one (direction -1, due date 9999: none shown);
            ' a settled one (description only); one with Rozliczono 0, never shown.
            Baza.Wykonaj(Baza.Firma, Sql, knt, #3/1/2026#, #1/31/2027#, kod & "/N", "", "", 1, "", 300D, 300D, 0D, 0D, 1)
            ' The EUR event's numbers drive the asserts below. PLN to settle is 430 - 172 = 258
            ' and currency to settle is 100 - 40 = 60.
            Baza.Wykonaj(Baza.Firma, Sql, knt, #3/2/2026#, #12/31/9999#, kod & "/C", kod & "/OBCY", "", -1, "EUR", 100D, 430D, 40D, 172D, 1)
            Baza.Wykonaj(Baza.Firma, Sql, knt, #3/3/2026#, #3/10/2026#, "", "", kod & " opis", 1, "", 50D, 50D, 50D, 50D, 2)
            ' With Rozliczono 0 this event must never appear, whichever filter is on.
            Baza.Wykonaj(Baza.Firma, Sql, knt, #3/4/2026#, #3/10/2026#, kod & "/0", "", "", 1, "", 10D, 10D, 0D, 0D, 0)

            Dim p As New Przegladarka()
            p.Zaloguj("HANDLOWIEC", "Hand2026")
            p.Kliknij("Button_Rozliczenia")
            Assert.Contains("(pracujesz w trybie HANDLOWCA)", p.Html)
            p.Kliknij("Button_Kontrahent_Szukaj", Pola(p, "TextBox_Kontrahent_Szukaj", kod.ToLower()))
            ' The pattern takes every option on the page, so this also proves the page has exactly
            ' one option.
            Assert.Equal({"[" & kod & "] Firma " & kod}, Regex.Matches(p.Html, "<option[^>]*>([^<]*)</option>").Cast(Of Match).Select(Function(m) m.Groups(1).Value.Trim()).ToArray())

            ' One click on a header sorts (descending first), the next one ascending.
            p.Kliknij_Link("Sort$kwota PLN")
            ' After the first click the 430 PLN document comes before the 300 PLN one. Neither the
            ' settled event nor the Rozliczono 0 event is listed yet.
            Assert.Equal({kod & "/OBCY", kod & "/N"}, Kolumna(p, "dokument"))
            ' The second click on the same header reverses the order to ascending: 300, then 430.
            p.Kliknij_Link("Sort$kwota PLN")
            Dim w = Wiersze(p)
            Assert.Equal({"dokument", "status", "data dokumentu", "termin", "kwota PLN", "rozliczono w PLN", "do rozliczenia w PLN", "waluta", "kwota w walucie", "rozliczono w walucie", "do rozliczenia w walucie"}, w(0))
            ' For the unsettled PLN invoice, "do rozliczenia" is 300,00 - 0,00 = 300,00, and the
            ' currency columns repeat the PLN amounts.
            Assert.Equal({kod & "/N", "N", "2026-03-01", "2027-01-31", "300,00", "0,00", "300,00", "PLN", "300,00", "0,00", "300,00"}, w(1))
            ' The far due date is shown as an empty cell. The document column shows BZd_NumerObcy,
            ' not BZd_NumerPelny.
            Assert.Equal({kod & "/OBCY", "C", "2026-03-02", "", "430,00", "172,00", "258,00", "EUR", "100,00", "40,00", "60,00"}, w(2))
            ' For direction -1 the cells at positions 0, 6 and 10 are red: the document and both
            ' "to settle" amounts.
            Assert.Equal({"Red", "", "", "", "", "", "Red", "", "", "", "Red"}, Kolory(p, kod & "/OBCY"))

            ' The check box is posted with itself as the event target, which adds the settled
            ' events to the list.
            p.Wyslij(Pola(p, "CheckBox1", "on"), p.Nazwa("CheckBox1"))
            ' The settled event has no number, so its description fills the document column. The
            ' order 50, 300, 430 fits an ascending sort by PLN amount.
            Assert.Equal({kod & " opis", kod & "/N", kod & "/OBCY"}, Kolumna(p, "dokument"))
            ' Status "R" marks the settled event, which sorts into row 1.
            Assert.Equal("R", Wiersze(p)(1)(1))
            ' A settled row colours only its first cell, green.
            Assert.Equal({"Green", "", "", "", "", "", "", "", "", "", ""}, Kolory(p, kod & " opis"))
        Finally
            ' The events go first, then the contractor they point to. This runs even when an
            ' assert fails.
            Baza.Wykonaj(Baza.Firma, "DELETE FROM CDN.BnkZdarzenia WHERE BZd_PodmiotID = @p0", knt)
            Baza.Wykonaj(Baza.Firma, "DELETE FROM CDN.Kontrahenci WHERE Knt_KntId = @p0", knt)
        End Try
    End Sub

    ' ---------------------------------------------------------------- J20

    ''' <summary>Every setting shows what WWW_RO_KNF holds and Zapisz stores each one back; only the extra warehouses (read by Knf alone) are changed, and restored.</summary>
    <Fact>
    Public Sub Konfiguracja_wczytuje_i_zapisuje_kazde_ustawienie()
        Const Dodatkowe As String = "Symbol_Magazynow_Dodatkowych"
        ' A snapshot of every setting as a name-to-value dictionary. Each value is compared
        ' against the page and, after saving, against the table read again.
        Dim przed = Baza.Tabela(Baza.WWW, "SELECT WWW_RO_KNF_Parametr, WWW_RO_KNF_Wartosc FROM WWW_RO_KNF").Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r(0)), Function(r) CStr(r(1)))
        Try
            Dim p = Administrator()
            Assert.Equal(przed("Symbol_Magazynu"), Wybrana(p, "DropDownList_magazyn"))
            Assert.Equal(przed("Cena_Detaliczna"), Wybrana(p, "DropDownList_Cena_Detaliczna"))
            Assert.Equal(przed("Grupy_Pokazuj_Od"), Wybrana(p, "DropDownList_Grupy"))
            ' One setting holds the range as "from-to", so the two lists' values are joined with
            ' "-" before comparing.
            Assert.Equal(przed("Dostepnosc_Ilosc_Srednio"), p.Wartosc("DropDownList_Ilosc_Od") & "-" & p.Wartosc("DropDownList_Ilosc_Do"))
            ' Host and port are two settings, joined with ":" to compare against the two boxes.
            Assert.Equal(przed("_smtp_client_Host") & ":" & przed("_smtp_client_Port"), p.Wartosc("TextBox_SMTP_serwer") & ":" & p.Wartosc("TextBox_SMTP_port"))
            Assert.Equal(przed("Temat_Email"), p.Wartosc("TextBox_SMTP_temat"))
            ' With the stored main warehouse, MAG2 is the only extra warehouse offered, and it is
            ' ticked.
            Assert.Equal({"+MAG2"}, Pola_Listy(p, "CheckBoxList_Dodatkowe_Magazyny"))

            ' The main warehouse's choice rebuilds the extra ones without it.
            p.Wyslij(Pola(p, "DropDownList_magazyn", "MAG2"), p.Nazwa("DropDownList_magazyn"))
            Assert.Equal({"MAG"}, Pola_Listy(p, "CheckBoxList_Dodatkowe_Magazyny"))
            ' Switching back to MAG offers MAG2 again with its tick restored.
            p.Wyslij(Pola(p, "DropDownList_magazyn", "MAG"), p.Nazwa("DropDownList_magazyn"))
            Assert.Equal({"+MAG2"}, Pola_Listy(p, "CheckBoxList_Dodatkowe_Magazyny"))

            ' MAG2 is unticked in the held HTML before the save.
            Odznacz(p, "MAG2")
            p.Kliknij("Button_Zapisz")
            Dim po = Baza.Tabela(Baza.WWW, "SELECT WWW_RO_KNF_Parametr, WWW_RO_KNF_Wartosc FROM WWW_RO_KNF").Rows.Cast(Of DataRow).ToDictionary(Function(r) CStr(r(0)), Function(r) CStr(r(1)))
            ' With no extra warehouse ticked, the stored value is an empty string.
            Assert.Equal("", po(Dodatkowe))
            ' With the one changed key removed from both snapshots, every other setting must have
            ' been written back unchanged.
            przed.Remove(Dodatkowe)
            po.Remove(Dodatkowe)
            Assert.Equal(przed, po)
            ' Leaving for the price list and coming back reloads the page, so the untick is shown
            ' as stored and not as held.
            p.Kliknij("Button_Cennik")
            p.Kliknij("Button_KNF")
            Assert.Equal({"MAG2"}, Pola_Listy(p, "CheckBoxList_Dodatkowe_Magazyny"))
        Finally
            ' The fixed value '2' is written straight into the table, whatever the snapshot held
            ' for this key.
            Baza.Wykonaj(Baza.WWW, "UPDATE WWW_RO_KNF SET WWW_RO_KNF_Wartosc = '2' WHERE WWW_RO_KNF_Parametr = @p0", Dodatkowe)
            ' A login reloads the program's copy of the settings.
            Call New Przegladarka().Zaloguj("KIEROWNIK", "Kier2026")
        End Try
    End Sub

    <Fact>
    Public Sub Operatorzy_wedlug_typu_archiwalni_i_sortowanie()
        Dim nazwa As String = Znak()
        Baza.Wykonaj(Baza.WWW, "INSERT INTO JK_Operatorzy (Aplikacja, Operator, Haslo, Param_1, ParamT_1, ParamT_4) VALUES ('JK_WWW_Rezerwacje', @p0, 'x', 1, '1', @p1)", nazwa, "Archiwalny " & nazwa)
        Try
            Dim p = Administrator()
            ' Each call reads the current page, so it reflects the last post-back.
            Dim Typ = Function() Kolumna(p, "Typ").Distinct().ToArray()
            ' Customers (type 1) by default; the blocked one only with the archived box.
            Assert.Equal({"Użytkownik"}, Typ())
            Assert.Contains("KLIENT", Kolumna(p, "Użytkownik"))
            Assert.DoesNotContain(nazwa, Kolumna(p, "Użytkownik"))
            p.Wyslij(Pola(p, "CheckBox1", "on"), p.Nazwa("CheckBox1"))
            Assert.Contains(nazwa, Kolumna(p, "Użytkownik"))
            ' Ticking the archived box inserts an "Arch" column as the grid's second header cell.
            Assert.Equal("Arch", Wiersze(p)(0)(1))

            Dim lista As String = p.Nazwa("RadioButtonList1")
            ' A radio list post needs both the list's value and the event target of the chosen
            ' item: value "2" is item $1 and lists salesmen only.
            p.Wyslij(New Dictionary(Of String, String) From {{lista, "2"}}, lista & "$1")
            Assert.Equal({"Handlowiec"}, Typ())
            ' Value "3" is item $0 and lists only administrators, the manager among them.
            p.Wyslij(New Dictionary(Of String, String) From {{lista, "3"}}, lista & "$0")
            Assert.Equal({"Administrator"}, Typ())
            Assert.Contains("KIEROWNIK", Kolumna(p, "Użytkownik"))

            p.Kliknij_Link("Sort$Użytkownik")
            Dim malejaco = Kolumna(p, "Użytkownik")
            ' The first click on the login header sorts descending, compared without regard to
            ' case.
            Assert.Equal(malejaco.OrderByDescending(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray(), malejaco)
            p.Kliknij_Link("Sort$Użytkownik")
            ' The second click must give exactly the reverse of the first order.
            Assert.Equal(malejaco.Reverse().ToArray(), Kolumna(p, "Użytkownik"))
        Finally
            Baza.Wykonaj(Baza.WWW, "DELETE FROM JK_Operatorzy WHERE Operator = @p0", nazwa)
        End Try
    End Sub

    ' ---------------------------------------------------------------- J21

    <Fact>
    Public Sub Operator_dodany_zmieniony_i_usuniety_przez_Knf()
        Dim nazwa As String = Znak()
        ' The new operator copies the customer's column set, so its grids get valid columns.
        Dim kolumny As String = Baza.Wartosc(Baza.WWW, "SELECT ParamT_6 FROM JK_Operatorzy WHERE Operator = 'KLIENT'")
        Try
            Dim p = Administrator()
            p.Kliknij("Button_Dodaj")
            Assert.EndsWith("/OPE_Szczegoly.aspx", p.Url)
            ' A new operator starts with "-1" in this box, before the form fills it.
            Assert.Equal("-1", p.Wartosc("TextBox_Optima_ID"))
            ' Choosing main warehouse 2 posts back and leaves MAG as the only extra warehouse,
            ' unticked.
            p.Wyslij(Pola(p, "DropDownList_Magazyn", "2"), p.Nazwa("DropDownList_Magazyn"))
            Assert.Equal({"MAG"}, Pola_Listy(p, "CheckBoxList_Magazyny"))
            ' The login is typed in lower case, yet the record and the later logins use the
            ' upper-case form. "CheckBoxList_Magazyny$0" ticks the only extra warehouse, whose
            ' value is "1".
            Dim dane = Pola(p, "TextBox_Operator", nazwa.ToLower(), "TextBox_Haslo", "Ha$lo 1", "DropDownList_Typ", "1", "TextBox_Nazwa", "Jan " & nazwa,
                            "TextBox_Kod_Optima", "KOD", "TextBox_Email", "jan@x.example", "TextBox_Telefon", "123", "CheckBox_Email", "on",
                            "TextBox_Kolumny", kolumny, "TextBox_Optima_ID", "1", "CheckBoxList_Magazyny$0", "1", "CheckBox_Zamowienia", "on", "CheckBox_Rozliczenia", "on")
            ' A successful save returns to Knf.aspx.
            p.Kliknij("Button_Zapisz", dane)
            Assert.EndsWith("/Knf.aspx", p.Url)
            ' ParamT_9 holds the main warehouse and then the ticked extra one, "2,1". Param_1
            ' (blocked) is False, and the three ticked boxes (e-mail, orders, settlements) are
            ' stored as the last three True values.
            Assert.Equal({"JK_WWW_Rezerwacje", "1", "Jan " & nazwa, "KOD", "jan@x.example", "123", kolumny, "1", "2,1", "False", "False", "False", "True", "True", "True"},
                         Operator_Pola(nazwa, "Aplikacja", "ParamT_1", "ParamT_4", "ParamT_5", "ParamT_2", "ParamT_3", "ParamT_6", "ParamT_8", "ParamT_9", "Param_1", "Param_2", "Param_3", "Param_4", "Param_5", "Param_6"))
            Dim haslo As String = Operator_Pola(nazwa, "Haslo")(0)
            Assert.NotEqual("Ha$lo 1", haslo)
            Dim k As New Przegladarka()
            k.Zaloguj(nazwa, "Ha$lo 1")
            Assert.EndsWith("/Cennik.aspx", k.Url)

            ' The same login again is refused.
            p.Kliknij("Button_Dodaj")
            ' The saved form data is posted a second time with the same login.
            p.Kliknij("Button_Zapisz", dane)
            Assert.Contains("Operator o takiej nazwie już istnieje!", p.Html)
            ' The refusal adds nothing: exactly one row keeps this login.
            Assert.Equal(1, CInt(Baza.Wartosc(Baza.WWW, "SELECT COUNT(*) FROM JK_Operatorzy WHERE Operator = @p0", nazwa)))
            p.Kliknij("Button_Powrot")
            Assert.EndsWith("/Knf.aspx", p.Url)

            ' U asks first; leaving without confirming and then E edits (the flag is not left behind).
            p.Kliknij_W_Wierszu(nazwa, "U")
            ' U opens the same page in delete mode with a warning naming the operator.
            Assert.Contains("!!! KASOWANIE OPERATORA !!! " & nazwa, p.Html)
            p.Kliknij("Button_Powrot")
            ' After leaving delete mode, E must open plain editing; a delete flag kept from the
            ' last page would show the warning again.
            p.Kliknij_W_Wierszu(nazwa, "E")
            Assert.Contains("Operator: " & nazwa, p.Html)
            ' The password box starts empty when editing.
            Assert.Equal("", p.Wartosc("TextBox_Haslo"))
            Assert.Equal("Jan " & nazwa, p.Wartosc("TextBox_Nazwa"))
            Assert.Equal("2", Wybrana(p, "DropDownList_Magazyn"))
            Assert.Equal({"+MAG"}, Pola_Listy(p, "CheckBoxList_Magazyny"))
            p.Kliknij("Button_Zapisz", Pola(p, "TextBox_Nazwa", "Anna " & nazwa, "DropDownList_Typ", "2", "CheckBox_Zablokowany", "on"))
            ' Saving with the password box empty keeps the stored password unchanged. The new
            ' name, type 2 and the block are stored.
            Assert.Equal({"Anna " & nazwa, "2", "True", haslo}, Operator_Pola(nazwa, "ParamT_4", "ParamT_1", "Param_1", "Haslo"))

            ' The edited operator is now blocked and a salesman, so both the archived box and type
            ' 2 are needed to list it again.
            p.Wyslij(Pola(p, "CheckBox1", "on"), p.Nazwa("CheckBox1"))
            p.Wyslij(New Dictionary(Of String, String) From {{p.Nazwa("RadioButtonList1"), "2"}}, p.Nazwa("RadioButtonList1") & "$1")
            p.Kliknij_W_Wierszu(nazwa, "U")
            ' Zapisz in delete mode removes the row, and Operator_Pola then returns Nothing.
            p.Kliknij("Button_Zapisz")
            Assert.EndsWith("/Knf.aspx", p.Url)
            Assert.Null(Operator_Pola(nazwa, "ID"))
        Finally
            Baza.Wykonaj(Baza.WWW, "DELETE FROM JK_Operatorzy WHERE Operator = @p0", nazwa)
        End Try
    End Sub

    ''' <summary>Profil: a customer edits the personal data of the own record only; Powrót and Zapisz go back to the price list.</summary>
    <Fact>
    Public Sub Profil_zmienia_tylko_wlasne_dane()
        Dim nazwa As String = Znak()
        Try
            Dim p = Administrator()
            p.Kliknij("Button_Dodaj")
            ' Only login, password, type, the ID box and the column set are filled; that is enough
            ' to create a customer who can log in.
            p.Kliknij("Button_Zapisz", Pola(p, "TextBox_Operator", nazwa, "TextBox_Haslo", "Stare1", "DropDownList_Typ", "1", "TextBox_Optima_ID", "1",
                "TextBox_Kolumny", Baza.Wartosc(Baza.WWW, "SELECT ParamT_6 FROM JK_Operatorzy WHERE Operator = 'KLIENT'")))
            Dim k As New Przegladarka()
            k.Zaloguj(nazwa, "Stare1")
            k.Kliknij("Button_Profil")
            Assert.Contains("Profil: " & nazwa, k.Html)
            ' The profile form omits the login and type controls, so a customer cannot change
            ' them.
            Assert.DoesNotContain("TextBox_Operator", k.Html)
            Assert.DoesNotContain("DropDownList_Typ", k.Html)
            k.Kliknij("Button_Powrot")
            Assert.EndsWith("/Cennik.aspx", k.Url)
            k.Kliknij("Button_Profil")
            ' Phone and password change together in one save.
            k.Kliknij("Button_Zapisz", Pola(k, "TextBox_Telefon", "555", "TextBox_Haslo", "Nowe2"))
            Assert.EndsWith("/Cennik.aspx", k.Url)
            ' The phone lands in ParamT_3 and the type stays "1".
            Assert.Equal({"555", "1"}, Operator_Pola(nazwa, "ParamT_3", "ParamT_1"))
            Dim n As New Przegladarka()
            ' Only the new password is used for this login.
            n.Zaloguj(nazwa, "Nowe2")
            Assert.EndsWith("/Cennik.aspx", n.Url)
        Finally
            Baza.Wykonaj(Baza.WWW, "DELETE FROM JK_Operatorzy WHERE Operator = @p0", nazwa)
        End Try
    End Sub
End Class

''' <summary>
''' J20 "Wyczyść zdjęcia" (Knf.aspx). In the collection "Zdjecia" so that it does not run while a
''' price list test has just written a photo into Zdjecia/ and is about to fetch it.
''' </summary>
<Collection("Zdjecia")>
Public Class RozliczeniaKnfTests_Zdjecia

    Private Shared Function Folder_Zdjec(<CallerFilePath> Optional ByVal plik As String = "") As String
        ' CallerFilePath gives the path of this source file, so the folder is src/Zdjecia next to
        ' the tests folder, whatever the working directory.
        Return IO.Path.Combine(IO.Path.GetDirectoryName(plik), "..", "src", "Zdjecia")
    End Function

    <Fact>
    Public Sub Wyczysc_zdjecia_oproznia_folder()
        Dim folder As String = Folder_Zdjec()
        Dim zdjecie As String = IO.Path.Combine(folder, "rk" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".jpg")
        ' A three-byte file is enough for the folder to be non-empty before the click.
        IO.File.WriteAllBytes(zdjecie, {1, 2, 3})
        Try
            Dim p As New Przegladarka()
            p.Zaloguj("KIEROWNIK", "Kier2026")
            p.Kliknij("Button_KNF")
            ' Button_Zapisz0 is the "Wyczyść zdjęcia" button on Knf.aspx.
            p.Kliknij("Button_Zapisz0")
            Assert.EndsWith("/Knf.aspx", p.Url)
            ' Every file must be gone, the test's own included.
            Assert.Empty(IO.Directory.GetFiles(folder))
        Finally
            ' File.Delete does not throw for a file that no longer exists, so this cleanup also
            ' runs after a passing test.
            IO.File.Delete(zdjecie)
        End Try
    End Sub
End Class
