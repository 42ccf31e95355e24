<%@ Page Title="Edycja pozycji" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Zamowienia_Szczegoly_Edycja.aspx.vb" Inherits="JK_WWW_Rezerwacje.Zamowienia_Szczegoly_Edycja" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div class="pozycja">
        <h3><asp:Label ID="Label24" runat="server" Text="POZYCJA ZAMÓWIENIA" /></h3>
        <p>Zamówienie: <asp:Label ID="Label1" runat="server" Font-Bold="true" /></p>
        <table>
            <tr><td>Kod:</td><td><asp:TextBox ID="TextBox_1" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>EAN:</td><td><asp:TextBox ID="TextBox_2" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Nazwa:</td><td><asp:TextBox ID="TextBox_3" runat="server" ReadOnly="true" Width="400px" /></td></tr>
            <tr><td>Ilość:</td><td><asp:TextBox ID="TextBox_Ilosc" runat="server" AutoPostBack="true" /></td></tr>
            <tr><td>JM:</td><td><asp:TextBox ID="TextBox_5" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Cena:</td><td><asp:TextBox ID="TextBox_Cena" runat="server" AutoPostBack="true" /></td></tr>
            <tr><td>Stawka VAT %:</td><td><asp:TextBox ID="TextBox_StawkaVAT" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Rabat %:</td><td><asp:TextBox ID="TextBox_Rabat" runat="server" AutoPostBack="true" /></td></tr>
            <tr><td>Netto:</td><td><asp:TextBox ID="TextBox_Netto" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>VAT:</td><td><asp:TextBox ID="TextBox_Vat" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Brutto:</td><td><asp:TextBox ID="TextBox_Brutto" runat="server" ReadOnly="true" /></td></tr>
            <tr><td>Zamiennik:</td><td><asp:CheckBox ID="CheckBox_Zamiennik" runat="server" Text="dopuszczam zamiennik" /></td></tr>
            <tr><td>Uwagi:</td><td><asp:TextBox ID="TextBox_Opis" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td></tr>
        </table>
        <p><asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" /></p>
    </div>
</asp:Content>
