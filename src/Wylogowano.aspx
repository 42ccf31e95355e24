<%@ Page Title="Wylogowano" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Wylogowano.aspx.vb" Inherits="JK_WWW_Rezerwacje.Wylogowano" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div class="wylogowano">
        <p><asp:Label ID="Label2" runat="server" Text="Zostałeś wylogowany." /></p>
        <p><asp:Label ID="Label3" runat="server" ForeColor="Red" /></p>
        <asp:Button ID="Button_Logowanie" runat="server" Text="Zaloguj ponownie" />
    </div>
</asp:Content>
