<%@ Page Title="Szczegóły zamówienia" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Zamowienia_Szczegoly.aspx.vb" Inherits="JK_WWW_Rezerwacje.Zamowienia_Szczegoly" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div class="zamowienie">
        <h3><asp:Label ID="Label24" runat="server" Text="SZCZEGÓŁY ZAMÓWIENIA" /></h3>
        <p>Zamówienie: <asp:Label ID="Label1" runat="server" Font-Bold="true" /></p>
        <table>
            <tr>
                <td>Termin rezerwacji:</td>
                <td><asp:TextBox ID="TextBox_Termin_Rezerwacji" runat="server" /></td>
            </tr>
            <tr>
                <td>Uwagi:</td>
                <td><asp:TextBox ID="TextBox_Opis" runat="server" TextMode="MultiLine" Rows="3" Columns="60" /></td>
            </tr>
        </table>
        <p><asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" /></p>
        <%-- Columns (E, Zamawiam, Cena, Kod, Zamiennik, ..., ID, U) are added by wczytaj_zamowienie; ButtonField passes the row index. --%>
        <asp:GridView ID="GridView_Zamowienia_Szczegoly" runat="server" AutoGenerateColumns="false" AllowSorting="true" CellPadding="3" EmptyDataText="Brak pozycji." />
    </div>
</asp:Content>
