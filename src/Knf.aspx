<%@ Page Title="Konfiguracja" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Knf.aspx.vb" Inherits="JK_WWW_Rezerwacje.Knf" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Label ID="Label2" runat="server" Text="Ustawienia programu" EnableViewState="false" /></h2>
    <table>
        <tr>
            <td>Magazyn domyślny:</td>
            <td><asp:DropDownList ID="DropDownList_magazyn" runat="server" AutoPostBack="true" /></td>
        </tr>
        <tr>
            <td>Magazyny dodatkowe:</td>
            <td><asp:CheckBoxList ID="CheckBoxList_Dodatkowe_Magazyny" runat="server" RepeatDirection="Horizontal" RepeatColumns="6" /></td>
        </tr>
        <tr>
            <td>Symbol dokumentu rezerwacji:</td>
            <td><asp:DropDownList ID="DropDownList_symbol_RO" runat="server" /></td>
        </tr>
        <tr>
            <td>Seria dokumentu rezerwacji:</td>
            <td><asp:DropDownList ID="DropDownList_Seria_RO" runat="server" /></td>
        </tr>
        <tr>
            <td>Atrybut ze zdjęciem towaru:</td>
            <td><asp:DropDownList ID="DropDownList_Artybut_Foto" runat="server" /></td>
        </tr>
        <tr>
            <td>Dostępność "średnio" (ilość od - do):</td>
            <td>
                <asp:TextBox ID="DropDownList_Ilosc_Od" runat="server" Width="60px" />
                -
                <asp:TextBox ID="DropDownList_Ilosc_Do" runat="server" Width="60px" />
            </td>
        </tr>
        <tr>
            <td>Cena detaliczna:</td>
            <td><asp:DropDownList ID="DropDownList_Cena_Detaliczna" runat="server" /></td>
        </tr>
        <tr>
            <td></td>
            <td><asp:CheckBox ID="CheckBox_PokazujTylkoZeZdjeciami" runat="server" Text="Pokazuj tylko towary ze zdjęciami" /></td>
        </tr>
        <tr>
            <td>Grupy towarów:</td>
            <td>
                <asp:CheckBox ID="CheckBox_Grupy_Mozna" runat="server" Text="można filtrować" />
                <asp:CheckBox ID="CheckBox_Grupy_Domyslnie" runat="server" Text="domyślnie włączone" />
                <asp:CheckBox ID="CheckBox_Grupy_Nazwa" runat="server" Text="pokazuj nazwę" />
                &nbsp; pokazuj od grupy:
                <asp:DropDownList ID="DropDownList_Grupy" runat="server" />
            </td>
        </tr>
        <tr>
            <td>Dostawcy:</td>
            <td>
                <asp:CheckBox ID="CheckBox_Dostawcy_Mozna" runat="server" Text="można filtrować" />
                <asp:CheckBox ID="CheckBox_Dostawcy_Domyslnie" runat="server" Text="domyślnie włączone" />
                <asp:CheckBox ID="CheckBox_Dostawcy_Nazwa" runat="server" Text="pokazuj nazwę" />
            </td>
        </tr>
        <tr>
            <td>Producenci:</td>
            <td>
                <asp:CheckBox ID="CheckBox_Producenci_Mozna" runat="server" Text="można filtrować" />
                <asp:CheckBox ID="CheckBox_Producenci_Domyslnie" runat="server" Text="domyślnie włączone" />
                <asp:CheckBox ID="CheckBox_Producenci_Nazwa" runat="server" Text="pokazuj nazwę" />
            </td>
        </tr>
        <tr>
            <td>Zdjęcia:</td>
            <td><asp:Button ID="Button_Zapisz0" runat="server" Text="Wyczyść zdjęcia" OnClientClick="return confirm('Usunąć zapisane zdjęcia towarów?');" /></td>
        </tr>
    </table>

    <h3>Powiadomienia e-mail</h3>
    <table>
        <tr>
            <td></td>
            <td><asp:CheckBox ID="CheckBox_SMTP_wysylaj" runat="server" Text="Wysyłaj e-mail po złożeniu rezerwacji" /></td>
        </tr>
        <tr>
            <td>Temat:</td>
            <td><asp:TextBox ID="TextBox_SMTP_temat" runat="server" Width="500px" /></td>
        </tr>
        <tr>
            <td>Wiadomość:</td>
            <td>
                <asp:TextBox ID="TextBox_SMTP_wiadomosc" runat="server" TextMode="MultiLine" Rows="6" Width="500px" /><br />
                Pola: @@TrN_NumerPelny@@, @@Knt_Kod@@, @@Knt_Nazwa1@@, @@TerminRezerwacji@@, @@PozycjeDokumentu@@
            </td>
        </tr>
        <tr>
            <td>Serwer SMTP:</td>
            <td><asp:TextBox ID="TextBox_SMTP_serwer" runat="server" Width="300px" /></td>
        </tr>
        <tr>
            <td>Port:</td>
            <td><asp:TextBox ID="TextBox_SMTP_port" runat="server" Width="60px" /></td>
        </tr>
        <tr>
            <td>Użytkownik (nadawca):</td>
            <td><asp:TextBox ID="TextBox_SMTP_user" runat="server" Width="300px" /></td>
        </tr>
        <tr>
            <td>Hasło:</td>
            <td><asp:TextBox ID="TextBox_SMTP_haslo" runat="server" Width="300px" /></td>
        </tr>
        <tr>
            <td>SPN (TargetName):</td>
            <td><asp:TextBox ID="TextBox_SMTP_spn" runat="server" Width="300px" /></td>
        </tr>
    </table>
    <p><asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" /></p>

    <h2><asp:Label ID="Label1" runat="server" Text="Konfiguracja" /> - operatorzy</h2>
    <p>
        <asp:RadioButtonList ID="RadioButtonList1" runat="server" AutoPostBack="true" RepeatDirection="Horizontal" RepeatLayout="Flow">
            <asp:ListItem Text="Administratorzy" Value="3" />
            <asp:ListItem Text="Handlowcy" Value="2" />
            <asp:ListItem Text="Użytkownicy" Value="1" />
        </asp:RadioButtonList>
        &nbsp;
        <asp:CheckBox ID="CheckBox1" runat="server" Text="Pokaż archiwalnych" AutoPostBack="true" />
        &nbsp;
        <asp:Button ID="Button_Dodaj" runat="server" Text="Dodaj" />
    </p>
    <%-- Columns (E, the query's columns, U) are added in Page_Load; ButtonField puts the row index into CommandArgument, which RowCommand uses as GridView1.Rows(e.CommandArgument). --%>
    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true" EmptyDataText="Brak operatorów." />
</asp:Content>
