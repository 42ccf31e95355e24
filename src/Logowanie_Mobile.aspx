<%@ Page Title="Logowanie" Language="vb" AutoEventWireup="false" MasterPageFile="~/Mobile.Master" CodeBehind="Logowanie_Mobile.aspx.vb" Inherits="JK_WWW_Rezerwacje.Logowanie_Mobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="head" runat="server">
    <script type="text/javascript">
        // Marks this session as mobile (Session("Platforma_Mobile") = "1") through Dane.asmx before the user logs in.
        window.addEventListener("load", function () {
            var x = new XMLHttpRequest();
            x.open("POST", "<%= ResolveUrl("~/Dane.asmx/SetSessionValue") %>", true);
            x.setRequestHeader("Content-Type", "application/json; charset=utf-8");
            x.send(JSON.stringify({ Name: "Platforma_Mobile", Value: "1" }));
        });
    </script>
</asp:Content>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <div class="logowanie">
        <p>Użytkownik:<br />
            <asp:TextBox ID="TextBox_USER_Logowanie" runat="server" />
            <asp:RequiredFieldValidator ID="RequiredFieldValidator8" runat="server" ControlToValidate="TextBox_USER_Logowanie" ErrorMessage="Podaj użytkownika!" ForeColor="Red" />
        </p>
        <p>Hasło:<br />
            <asp:TextBox ID="TextBox_Haslo_Logowanie" runat="server" TextMode="Password" />
            <asp:RequiredFieldValidator ID="RequiredFieldValidator9" runat="server" ControlToValidate="TextBox_Haslo_Logowanie" ErrorMessage="Podaj hasło!" ForeColor="Red" />
        </p>
        <asp:TextBox ID="TextBox1" runat="server" Visible="false" />
        <asp:Button ID="Button_Logowanie" runat="server" Text="Zaloguj" />
    </div>
</asp:Content>
