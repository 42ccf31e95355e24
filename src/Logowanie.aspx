<%@ Page Title="Logowanie" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Logowanie.aspx.vb" Inherits="JK_WWW_Rezerwacje.Logowanie" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div class="logowanie">
        <p>Użytkownik:
            <asp:TextBox ID="TextBox_USER_Logowanie" runat="server" />
            <asp:RequiredFieldValidator ID="RequiredFieldValidator8" runat="server" ControlToValidate="TextBox_USER_Logowanie" ErrorMessage="Podaj użytkownika!" ForeColor="Red" />
        </p>
        <p>Hasło:
            <asp:TextBox ID="TextBox_Haslo_Logowanie" runat="server" TextMode="Password" />
            <asp:RequiredFieldValidator ID="RequiredFieldValidator9" runat="server" ControlToValidate="TextBox_Haslo_Logowanie" ErrorMessage="Podaj hasło!" ForeColor="Red" />
        </p>
        <asp:TextBox ID="TextBox1" runat="server" Visible="false" />
        <asp:Button ID="Button_Logowanie" runat="server" Text="Zaloguj" />
    </div>
</asp:Content>
