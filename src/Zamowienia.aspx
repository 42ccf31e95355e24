<%@ Page Title="Zamówienia" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Zamowienia.aspx.vb" Inherits="JK_WWW_Rezerwacje.Zamowienia" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div class="zamowienia">
        <h3>Zamówienia<asp:Label ID="Label1" runat="server" /></h3>
        <asp:Panel ID="Panel_Handlowiec" runat="server" Visible="false">
            Kontrahent:
            <asp:TextBox ID="TextBox_Kontrahent_Szukaj" runat="server" />
            <asp:Button ID="Button_Kontrahent_Szukaj" runat="server" Text="Szukaj" CausesValidation="false" /><br />
            <asp:ListBox ID="ListBox1" runat="server" AutoPostBack="true" Rows="5" Width="500px" />
        </asp:Panel>
        <p>
            <asp:Button ID="Button_Dodaj" runat="server" Text="Dodaj" ToolTip="Dodaj pozycje z cennika" CausesValidation="false" />
            <asp:Button ID="Button_Odswiez" runat="server" Text="Odśwież" CausesValidation="false" />
        </p>
        <p>Pokaż ostatnie:
            <asp:RadioButtonList ID="RadioButtonList1" runat="server" AutoPostBack="true" RepeatDirection="Horizontal" RepeatLayout="Flow">
                <asp:ListItem Value="50" Text="50" Selected="True" />
                <asp:ListItem Value="100" Text="100" />
                <asp:ListItem Value="200" Text="200" />
                <asp:ListItem Value="-1" Text="wszystkie" />
            </asp:RadioButtonList>
        </p>
        <%-- Columns (E, P, the query's fields, U, Z) are added by Page_Load; ButtonField passes the row index. --%>
        <asp:GridView ID="GridView_Zamowienia" runat="server" AutoGenerateColumns="false" AllowSorting="true" CellPadding="3" EmptyDataText="Brak zamówień." />
    </div>
</asp:Content>
