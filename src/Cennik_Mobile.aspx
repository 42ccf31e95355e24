<%@ Page Title="Cennik" Language="vb" AutoEventWireup="false" MasterPageFile="~/Mobile.Master" CodeBehind="Cennik_Mobile.aspx.vb" Inherits="JK_WWW_Rezerwacje.Cennik_Mobile" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2>Cennik</h2>

    <asp:Panel ID="Panel_Handlowiec" runat="server">
        Kontrahent:
        <asp:TextBox ID="TextBox_Kontrahent_Szukaj" runat="server" />
        <asp:Button ID="Button_Kontrahent_Szukaj" runat="server" Text="Szukaj" />
        <asp:Button ID="Button_Dodaj_Kontrahenta" runat="server" Text="Dodaj kontrahenta" />
        <br />
        <asp:ListBox ID="ListBox1" runat="server" AutoPostBack="true" Width="100%" />
    </asp:Panel>

    <div>
        Szukaj towaru:
        <asp:TextBox ID="TextBox_Szukaj" runat="server" AutoPostBack="true" />
        <asp:Button ID="Button_Szukaj" runat="server" Text="Szukaj" />
        <asp:Button ID="Button_Dodaj_Towar" runat="server" Text="Dodaj towar" />
    </div>

    <asp:Panel ID="PanelSzukanie2" runat="server">
        <asp:CheckBox ID="CheckBox_Pokaz_Producentow" runat="server" AutoPostBack="true" Text="Producenci" />
        <asp:Panel ID="Panel_Producenci" runat="server">
            <asp:ImageButton ID="ImageButtonProducenci_Zaznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Zaznacz wszystkie" ToolTip="Zaznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Producenci_Odznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odznacz wszystkie" ToolTip="Odznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Producenci_Odswiez" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odśwież" ToolTip="Odśwież" />
            <asp:CheckBoxList ID="CheckBoxList_Producenci" runat="server" />
        </asp:Panel>
        <asp:CheckBox ID="CheckBox_Pokaz_Dostawce" runat="server" AutoPostBack="true" Text="Dostawcy" />
        <asp:Panel ID="Panel_Dostawcy" runat="server">
            <asp:ImageButton ID="ImageButton_Dostawcy_Zaznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Zaznacz wszystkie" ToolTip="Zaznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Dostawcy_Odznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odznacz wszystkie" ToolTip="Odznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Dostawcy_Odswiez" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odśwież" ToolTip="Odśwież" />
            <asp:CheckBoxList ID="CheckBoxList_Dostawcy" runat="server" />
        </asp:Panel>
        <asp:CheckBox ID="CheckBox_Pokaz_Grupy" runat="server" AutoPostBack="true" Text="Grupy" />
        <asp:Panel ID="Panel_Grupy" runat="server">
            <asp:ImageButton ID="ImageButton_Grupy_Zaznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Zaznacz wszystkie" ToolTip="Zaznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Grupy_Odznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odznacz wszystkie" ToolTip="Odznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Grupy_Odswiez" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odśwież" ToolTip="Odśwież" />
            <asp:TreeView ID="TreeView_Grupy" runat="server" ShowCheckBoxes="All" />
        </asp:Panel>
    </asp:Panel>

    <div>
        <asp:CheckBox ID="CheckBox_Pokaz_Zdjecia" runat="server" AutoPostBack="true" Text="Pokaż zdjęcia" />
        <asp:CheckBox ID="CheckBox_Pokaz_Zdjecia0" runat="server" AutoPostBack="true" Text="Tylko ze zdjęciami" />
        <asp:CheckBox ID="CheckBox1" runat="server" AutoPostBack="true" Text="Z zerowym stanem" />
    </div>
    <div>
        Pokaż pierwsze:
        <asp:RadioButtonList ID="RadioButtonList1" runat="server" AutoPostBack="true" RepeatDirection="Horizontal" RepeatLayout="Flow">
            <asp:ListItem Value="50" Text="50" />
            <asp:ListItem Value="100" Text="100" />
            <asp:ListItem Value="200" Text="200" />
            <asp:ListItem Value="-1" Text="wszystkie" />
        </asp:RadioButtonList>
    </div>
    <div>
        <asp:Button ID="Button_DodajNowe" runat="server" Text="Dodaj do nowego zamówienia" />
        <asp:Button ID="Button_Dodaj_Do_Biezacego" runat="server" Text="Dodaj do zamówienia (NOWE)" />
        <asp:Button ID="Button_Dodaj1" runat="server" Text="Pokaż bieżące zamówienie" />
    </div>

    <asp:Panel ID="Produkty" runat="server">
        <asp:Panel ID="PanelProduktyLista" runat="server">
            <asp:Panel ID="PanelProduktyDedykowane" runat="server">
                <%-- Same columns as Cennik's GridView2 (templates 0-3, query columns after them);
                     this page's code never binds it, so it renders nothing. --%>
                <asp:GridView ID="GridView2" runat="server" AutoGenerateColumns="false" AllowSorting="true">
                    <Columns>
                        <asp:TemplateField HeaderText="Zamawiam">
                            <ItemTemplate>
                                <asp:TextBox ID="TextBox_Zamawiam0" runat="server" Width="50px" />
                                <asp:Button ID="Button_Koszyk0" runat="server" CommandName="Koszyk" Text="Do koszyka" />
                            </ItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Zamiennik">
                            <ItemTemplate>
                                <asp:CheckBox ID="CheckBox_Zamiennik0" runat="server" />
                            </ItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Zdjęcie">
                            <ItemTemplate>
                                <asp:Panel ID="Panel_Zdjecia0" runat="server" />
                            </ItemTemplate>
                        </asp:TemplateField>
                        <asp:TemplateField HeaderText="Opis">
                            <ItemTemplate>
                                <asp:Panel ID="Panel_Opis0" runat="server" />
                            </ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </asp:Panel>
        </asp:Panel>
        <div>
            W koszyku: <asp:Label ID="Label_KoszykKafelki" runat="server" /> szt.,
            wartość: <asp:Label ID="Label_KoszykKafelki0" runat="server" />
        </div>
        <asp:Panel ID="PanelProduktyKafelki" runat="server">
            <asp:Panel ID="PanelProduktyKafelki1" runat="server">
                <%-- Column 0 is the tile; the code adds the query's columns after it and hides them.
                     The +/- handler walks the tile's controls in order: txtRow must come before
                     Label_Cena (an empty price stops the walk). --%>
                <asp:GridView ID="GridViewProduktyKafelki" runat="server" AutoGenerateColumns="false" ShowHeader="false" Width="100%">
                    <Columns>
                        <asp:TemplateField>
                            <ItemTemplate>
                                <asp:Panel ID="Panel_Zdjecia" runat="server" />
                                <asp:TextBox ID="Label_OpisKaf" runat="server" ReadOnly="true" TextMode="MultiLine" Rows="3" Width="95%" />
                                <asp:Button ID="btn1" runat="server" CommandName="Kafelek" CommandArgument="MINUS" Text="-" />
                                <asp:TextBox ID="txtRow" runat="server" Width="40px" OnTextChanged="txtRow_TextChanged" />
                                <asp:Button ID="btn2" runat="server" CommandName="Kafelek" CommandArgument="PLUS" Text="+" OnClick="btn2_Click" />
                                <br />Cena: <asp:Label ID="Label_Cena" runat="server" />
                            </ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </asp:Panel>
        </asp:Panel>
    </asp:Panel>
</asp:Content>
