<%@ Page Title="Dodaj towar" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Towar_Dodaj.aspx.vb" Inherits="JK_WWW_Rezerwacje.Towar_Dodaj" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2><asp:Label ID="Label24" runat="server" Text="Dodaj towar" /></h2>
    <table>
        <tr>
            <td>Kod:</td>
            <td>
                <asp:TextBox ID="TextBox_1" runat="server" MaxLength="50" />
                <asp:CustomValidator ID="CustomValidator1" runat="server" ErrorMessage="Towar o takim kodzie już istnieje!" ForeColor="Red" Display="Dynamic" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator9" runat="server" ControlToValidate="TextBox_1" ErrorMessage="Podaj kod towaru!" ForeColor="Red" Display="Dynamic" />
            </td>
        </tr>
        <tr>
            <td>Nazwa:</td>
            <td>
                <asp:TextBox ID="TextBox_3" runat="server" Width="400px" />
                <asp:RequiredFieldValidator ID="RequiredFieldValidator8" runat="server" ControlToValidate="TextBox_3" ErrorMessage="Podaj nazwę towaru!" ForeColor="Red" Display="Dynamic" />
            </td>
        </tr>
        <tr>
            <td>Jednostka miary:</td>
            <td>
                <asp:DropDownList ID="DropDownList_JM" runat="server">
                    <asp:ListItem Text="szt." Value="szt." />
                    <asp:ListItem Text="kg" Value="kg" />
                    <asp:ListItem Text="m" Value="m" />
                    <asp:ListItem Text="l" Value="l" />
                    <asp:ListItem Text="opak." Value="opak." />
                </asp:DropDownList>
            </td>
        </tr>
        <tr><td>Stawka VAT:</td><td><asp:DropDownList ID="DropDownList_VAT" runat="server" /></td></tr>
        <tr><td>Opis:</td><td><asp:TextBox ID="TextBox_Opis" runat="server" TextMode="MultiLine" Rows="4" Width="400px" /></td></tr>
    </table>
    <%-- One panel per active price definition (Page_Load shows the first seven and puts LP on the labels). --%>
    <asp:Panel ID="Panel1" runat="server" Visible="false"><asp:Label ID="Label_Cena1" runat="server" Style="display:inline-block;width:200px" /> <asp:TextBox ID="TextBox_Cena" runat="server" Width="100px" /></asp:Panel>
    <asp:Panel ID="Panel2" runat="server" Visible="false"><asp:Label ID="Label_Cena2" runat="server" Style="display:inline-block;width:200px" /> <asp:TextBox ID="TextBox_Cena0" runat="server" Width="100px" /></asp:Panel>
    <asp:Panel ID="Panel3" runat="server" Visible="false"><asp:Label ID="Label_Cena3" runat="server" Style="display:inline-block;width:200px" /> <asp:TextBox ID="TextBox1" runat="server" Width="100px" /></asp:Panel>
    <asp:Panel ID="Panel4" runat="server" Visible="false"><asp:Label ID="Label_Cena4" runat="server" Style="display:inline-block;width:200px" /> <asp:TextBox ID="TextBox2" runat="server" Width="100px" /></asp:Panel>
    <asp:Panel ID="Panel5" runat="server" Visible="false"><asp:Label ID="Label_Cena5" runat="server" Style="display:inline-block;width:200px" /> <asp:TextBox ID="TextBox3" runat="server" Width="100px" /></asp:Panel>
    <asp:Panel ID="Panel6" runat="server" Visible="false"><asp:Label ID="Label_Cena6" runat="server" Style="display:inline-block;width:200px" /> <asp:TextBox ID="TextBox4" runat="server" Width="100px" /></asp:Panel>
    <asp:Panel ID="Panel7" runat="server" Visible="false"><asp:Label ID="Label_Cena7" runat="server" Style="display:inline-block;width:200px" /> <asp:TextBox ID="TextBox5" runat="server" Width="100px" /></asp:Panel>
    <p><asp:Button ID="Button_Zapisz" runat="server" Text="Zapisz" /></p>
</asp:Content>
