<%@ Page Title="Dodaj kontrahenta" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Kontrahent_Dodaj.aspx.vb" Inherits="JK_WWW_Rezerwacje.Kontrahent_Dodaj" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Label ID="Label24" runat="server" Text="Dodaj kontrahenta" /></h2>
    <table>
        <tr>
            <td>Kod (akronim):</td>
            <td>
                <asp:TextBox ID="TextBox_Knt_Kod" runat="server" MaxLength="20" />
                <asp:CustomValidator ID="CustomValidator1" runat="server" ErrorMessage="Kontrahent o takim kodzie już istnieje!" ForeColor="Red" Display="Dynamic" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator9" runat="server" ControlToValidate="TextBox_Knt_Kod" ErrorMessage="Podaj kod kontrahenta!" ForeColor="Red" Display="Dynamic" />
            </td>
        </tr>
        <tr>
            <td>Nazwa:</td>
            <td>
                <asp:TextBox ID="TextBox_Knt_Nazwa1" runat="server" Width="400px" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator8" runat="server" ControlToValidate="TextBox_Knt_Nazwa1" ErrorMessage="Podaj nazwę kontrahenta!" ForeColor="Red" Display="Dynamic" />
            </td>
        </tr>
        <tr><td>Nazwa (cd.):</td><td><asp:TextBox ID="TextBox_Knt_Nazwa2" runat="server" Width="400px" /></td></tr>
        <tr><td>Nazwa (cd.):</td><td><asp:TextBox ID="TextBox_Knt_Nazwa3" runat="server" Width="400px" /></td></tr>
        <tr><td>NIP:</td><td><asp:TextBox ID="TextBox_Knt_NipE" runat="server" /></td></tr>
        <tr><td>Miasto:</td><td><asp:TextBox ID="TextBox_Knt_Miasto" runat="server" /></td></tr>
        <tr><td>Kod pocztowy:</td><td><asp:TextBox ID="TextBox_Knt_KodPocztowy" runat="server" Width="80px" /></td></tr>
        <tr><td>Ulica:</td><td><asp:TextBox ID="TextBox_Knt_Ulica" runat="server" /></td></tr>
        <tr><td>Nr domu:</td><td><asp:TextBox ID="TextBox_Knt_NrDomu" runat="server" Width="80px" /></td></tr>
        <tr><td>Nr lokalu:</td><td><asp:TextBox ID="TextBox_Knt_NrLokalu" runat="server" Width="80px" /></td></tr>
        <tr><td>Telefon:</td><td><asp:TextBox ID="TextBox_Knt_Telefon1" runat="server" /></td></tr>
        <tr><td>E-mail:</td><td><asp:TextBox ID="TextBox_Knt_Email" runat="server" Width="300px" /></td></tr>
        <tr><td>Opis:</td><td><asp:TextBox ID="TextBox_Knt_Opis" runat="server" TextMode="MultiLine" Rows="4" Width="400px" /></td></tr>
    </table>
    <asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" />
</asp:Content>
