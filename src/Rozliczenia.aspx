<%@ Page Title="Rozliczenia" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Rozliczenia.aspx.vb" Inherits="JK_WWW_Rezerwacje.Rozliczenia" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2>Rozliczenia<asp:Label ID="Label1" runat="server" /></h2>
    <asp:Panel ID="Panel_Handlowiec" runat="server" DefaultButton="Button_Kontrahent_Szukaj">
        <p>Kontrahent:
            <asp:TextBox ID="TextBox_Kontrahent_Szukaj" runat="server" Width="300px" />
            <asp:Button ID="Button_Kontrahent_Szukaj" runat="server" Text="Szukaj" />
        </p>
        <asp:ListBox ID="ListBox1" runat="server" AutoPostBack="true" Width="600px" />
    </asp:Panel>
    <p>
        <asp:CheckBox ID="CheckBox1" runat="server" Text="Pokaż rozliczone" AutoPostBack="true" />
        <asp:Button ID="Button_Odswiez" runat="server" Text="Odśwież" />
    </p>
    <%-- Columns are added in Page_Load from the query's columns, in its order: 0 dokument ... 6 do rozliczenia w PLN ... 10 do rozliczenia w walucie (RowDataBound reads these indexes). --%>
    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true" EmptyDataText="Brak rozliczeń." />
</asp:Content>
