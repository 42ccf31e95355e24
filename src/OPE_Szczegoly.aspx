<%@ Page Title="Operator" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="OPE_Szczegoly.aspx.vb" Inherits="JK_WWW_Rezerwacje.OPE_Szczegoly" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Label ID="Label24" runat="server" Text="Operator" /></h2>
    <asp:Panel ID="Panel_Uprawnienia" runat="server">
        <table>
            <tr>
                <td>Użytkownik (login):</td>
                <td>
                    <asp:TextBox ID="TextBox_Operator" runat="server" MaxLength="250" />
                    <asp:CustomValidator ID="CustomValidator1" runat="server" ErrorMessage="Operator o takiej nazwie już istnieje!" ForeColor="Red" Display="Dynamic" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="TextBox_Operator" ErrorMessage="Podaj nazwę użytkownika!" ForeColor="Red" Display="Dynamic" />
                </td>
            </tr>
            <tr>
                <td>Typ:</td>
                <td>
                    <asp:DropDownList ID="DropDownList_Typ" runat="server">
                        <asp:ListItem Text="Użytkownik" Value="1" />
                        <asp:ListItem Text="Handlowiec" Value="2" />
                        <asp:ListItem Text="Administrator" Value="3" />
                    </asp:DropDownList>
                    <asp:CheckBox ID="CheckBox_Zablokowany" runat="server" Text="zablokowany (archiwalny)" />
                </td>
            </tr>
            <tr><td>Kod - Optima:</td><td><asp:TextBox ID="TextBox_Kod_Optima" runat="server" /></td></tr>
            <tr><td>ID w Optimie (kontrahent / opiekun):</td><td><asp:TextBox ID="TextBox_Optima_ID" runat="server" Width="80px" /></td></tr>
            <tr>
                <td>Magazyn główny:</td>
                <td><asp:DropDownList ID="DropDownList_Magazyn" runat="server" AutoPostBack="true" CausesValidation="false" /></td>
            </tr>
            <tr>
                <td>Magazyny dodatkowe:</td>
                <td><asp:CheckBoxList ID="CheckBoxList_Magazyny" runat="server" RepeatDirection="Horizontal" RepeatColumns="6" /></td>
            </tr>
            <tr>
                <td>Uprawnienia:</td>
                <td>
                    <asp:CheckBox ID="CheckBox_Super_Handlowiec" runat="server" Text="super handlowiec" />
                    <asp:CheckBox ID="CheckBox_Zatwierdza" runat="server" Text="zatwierdza zamówienia" />
                    <asp:CheckBox ID="CheckBox_Zamowienia" runat="server" Text="zamówienia" />
                    <asp:CheckBox ID="CheckBox_Rozliczenia" runat="server" Text="rozliczenia" />
                </td>
            </tr>
            <tr><td>Kolumny cennika:</td><td><asp:TextBox ID="TextBox_Kolumny" runat="server" TextMode="MultiLine" Rows="4" Width="600px" /></td></tr>
        </table>
    </asp:Panel>
    <asp:Panel ID="Panel_Dane" runat="server">
        <table>
            <tr>
                <td>Hasło:</td>
                <td>
                    <asp:TextBox ID="TextBox_Haslo" runat="server" TextMode="Password" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="TextBox_Haslo" ErrorMessage="Podaj hasło!" ForeColor="Red" Display="Dynamic" />
                    (puste - hasło bez zmian)
                </td>
            </tr>
            <tr><td>Imię i nazwisko:</td><td><asp:TextBox ID="TextBox_Nazwa" runat="server" Width="300px" /></td></tr>
            <tr>
                <td>E-mail:</td>
                <td>
                    <asp:TextBox ID="TextBox_Email" runat="server" Width="300px" />
                    <asp:CheckBox ID="CheckBox_Email" runat="server" Text="wysyłaj e-mail" />
                </td>
            </tr>
            <tr><td>Telefon:</td><td><asp:TextBox ID="TextBox_Telefon" runat="server" /></td></tr>
        </table>
    </asp:Panel>
    <asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" />
</asp:Content>
