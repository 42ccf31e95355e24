<%@ Page Title="Cennik" Language="vb" AutoEventWireup="false" MasterPageFile="~/Site1.Master" CodeBehind="Cennik.aspx.vb" Inherits="JK_WWW_Rezerwacje.Cennik" %>
<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
    <h2>Cennik <asp:Label ID="Label1" runat="server" /></h2>

    <asp:Panel ID="Panel_Handlowiec" runat="server">
        Kontrahent:
        <asp:TextBox ID="TextBox_Kontrahent_Szukaj" runat="server" />
        <asp:Button ID="Button_Kontrahent_Szukaj" runat="server" Text="Szukaj kontrahenta" />
        <asp:Button ID="Button_Dodaj_Kontrahenta" runat="server" Text="Dodaj kontrahenta" />
        <br />
        <asp:ListBox ID="ListBox1" runat="server" AutoPostBack="true" Width="500px" />
    </asp:Panel>

    <div>
        Szukaj towaru:
        <asp:TextBox ID="TextBox_Szukaj" runat="server" AutoPostBack="true" />
        <asp:Button ID="Button_Szukaj" runat="server" Text="Szukaj" />
        <asp:Button ID="Button_Dodaj_Towar" runat="server" Text="Dodaj towar" />
        <asp:Button ID="Button_Kafelki" runat="server" Text="Kafelki" />
        <asp:Button ID="Button_Lista" runat="server" Text="Lista" />
    </div>
    <div>
        <asp:CheckBox ID="CheckBox_Pokaz_Zdjecia" runat="server" AutoPostBack="true" Text="Pokaż zdjęcia" />
        <asp:CheckBox ID="CheckBox_Pokaz_Zdjecia0" runat="server" AutoPostBack="true" Text="Tylko towary ze zdjęciami" />
        <asp:CheckBox ID="CheckBox1" runat="server" AutoPostBack="true" Text="Pokaż towary z zerowym stanem" />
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

    <asp:Panel ID="PanelSzukanie1" runat="server">
        Filtruj według:
        <asp:CheckBox ID="CheckBox_Pokaz_Producentow" runat="server" AutoPostBack="true" Text="Producenci" />
        <asp:CheckBox ID="CheckBox_Pokaz_Dostawce" runat="server" AutoPostBack="true" Text="Dostawcy" />
        <asp:CheckBox ID="CheckBox_Pokaz_Grupy" runat="server" AutoPostBack="true" Text="Grupy" />
    </asp:Panel>
    <asp:Panel ID="PanelSzukanie2" runat="server">
        <asp:Panel ID="Panel_Producenci" runat="server" style="float:left; margin-right:20px;">
            <b>Producenci</b>
            <asp:ImageButton ID="ImageButtonProducenci_Zaznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Zaznacz wszystkie" ToolTip="Zaznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Producenci_Odznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odznacz wszystkie" ToolTip="Odznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Producenci_Odswiez" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odśwież" ToolTip="Odśwież" />
            <asp:CheckBoxList ID="CheckBoxList_Producenci" runat="server" />
        </asp:Panel>
        <asp:Panel ID="Panel_Dostawcy" runat="server" style="float:left; margin-right:20px;">
            <b>Dostawcy</b>
            <asp:ImageButton ID="ImageButton_Dostawcy_Zaznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Zaznacz wszystkie" ToolTip="Zaznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Dostawcy_Odznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odznacz wszystkie" ToolTip="Odznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Dostawcy_Odswiez" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odśwież" ToolTip="Odśwież" />
            <asp:CheckBoxList ID="CheckBoxList_Dostawcy" runat="server" />
        </asp:Panel>
        <asp:Panel ID="Panel_Grupy" runat="server" style="float:left; margin-right:20px;">
            <b>Grupy</b>
            <asp:ImageButton ID="ImageButton_Grupy_Zaznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Zaznacz wszystkie" ToolTip="Zaznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Grupy_Odznacz" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odznacz wszystkie" ToolTip="Odznacz wszystkie" />
            <asp:ImageButton ID="ImageButton_Grupy_Odswiez" runat="server" ImageUrl="~/Resources/W_Prawo_szare.png" AlternateText="Odśwież" ToolTip="Odśwież" />
            <asp:TreeView ID="TreeView_Grupy" runat="server" ShowCheckBoxes="All" />
        </asp:Panel>
        <div style="clear:both;"></div>
    </asp:Panel>

    <div>
        <asp:Button ID="Button_DodajNowe" runat="server" Text="Dodaj do nowego zamówienia" />
        <asp:Button ID="Button_Dodaj_Do_Biezacego" runat="server" Text="Dodaj do zamówienia (NOWE)" />
        <asp:Button ID="Button_Dodaj1" runat="server" Text="Pokaż bieżące zamówienie" />
    </div>

    <asp:Panel ID="Produkty" runat="server">
        <asp:Panel ID="PanelProduktyLista" runat="server">
            <asp:Panel ID="PanelProduktyDedykowane" runat="server">
                <h3>Towary dedykowane</h3>
                <%-- Columns 0-3 are these templates; the code adds the query's columns after them
                     (from index 4), hides column 2 without photos and the last three columns. --%>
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
                <h3>Cennik</h3>
            </asp:Panel>
            <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true">
                <Columns>
                    <asp:TemplateField HeaderText="Zamawiam">
                        <ItemTemplate>
                            <asp:TextBox ID="TextBox_Zamawiam" runat="server" Width="50px" OnTextChanged="TextBox_Zamawiam1_TextChanged" />
                            <asp:Button ID="Button_Koszyk" runat="server" CommandName="Koszyk" Text="Do koszyka" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Zamiennik">
                        <ItemTemplate>
                            <asp:CheckBox ID="CheckBox_Zamiennik" runat="server" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Zdjęcie">
                        <ItemTemplate>
                            <asp:Panel ID="Panel_Zdjecia" runat="server" />
                        </ItemTemplate>
                    </asp:TemplateField>
                    <asp:TemplateField HeaderText="Opis">
                        <ItemTemplate>
                            <asp:Panel ID="Panel_Opis" runat="server" />
                        </ItemTemplate>
                    </asp:TemplateField>
                </Columns>
            </asp:GridView>
        </asp:Panel>

        <asp:Panel ID="PanelProduktyKafelki" runat="server">
            <div>
                W koszyku: <asp:Label ID="Label_KoszykKafelki" runat="server" /> szt.,
                wartość: <asp:Label ID="Label_KoszykKafelki0" runat="server" />
            </div>
            <%-- Column 0 is the tile; the code adds the query's columns after it and hides them.
                     The +/- handler walks the tile's controls in order: txtRow must come before
                     Label_Cena (an empty price stops the walk). --%>
            <asp:Panel ID="PanelProduktyKafelki1" runat="server" style="float:left; width:33%;">
                <asp:GridView ID="GridViewProduktyKafelki1" runat="server" AutoGenerateColumns="false" ShowHeader="false" Width="100%">
                    <Columns>
                        <asp:TemplateField>
                            <ItemTemplate>
                                <asp:Panel ID="Panel_Zdjecia" runat="server" />
                                <asp:TextBox ID="Label_OpisKaf" runat="server" ReadOnly="true" TextMode="MultiLine" Rows="3" Width="95%" />
                                <asp:Button ID="btn1" runat="server" CommandName="Kafelek" CommandArgument="MINUS" Text="-" />
                                <asp:TextBox ID="txtRow" runat="server" Width="40px" OnTextChanged="txtRow_TextChanged" />
                                <asp:Button ID="btn2" runat="server" CommandName="Kafelek" CommandArgument="PLUS" Text="+" />
                                <br />Cena: <asp:Label ID="Label_Cena" runat="server" />
                            </ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </asp:Panel>
            <asp:Panel ID="PanelProduktyKafelki2" runat="server" style="float:left; width:33%;">
                <asp:GridView ID="GridViewProduktyKafelki2" runat="server" AutoGenerateColumns="false" ShowHeader="false" Width="100%">
                    <Columns>
                        <asp:TemplateField>
                            <ItemTemplate>
                                <asp:Panel ID="Panel_Zdjecia" runat="server" />
                                <asp:TextBox ID="Label_OpisKaf" runat="server" ReadOnly="true" TextMode="MultiLine" Rows="3" Width="95%" />
                                <asp:Button ID="btn1" runat="server" CommandName="Kafelek" CommandArgument="MINUS" Text="-" />
                                <asp:TextBox ID="txtRow" runat="server" Width="40px" OnTextChanged="txtRow_TextChanged1" />
                                <asp:Button ID="btn2" runat="server" CommandName="Kafelek" CommandArgument="PLUS" Text="+" />
                                <br />Cena: <asp:Label ID="Label_Cena" runat="server" />
                            </ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </asp:Panel>
            <asp:Panel ID="PanelProduktyKafelki3" runat="server" style="float:left; width:33%;">
                <asp:GridView ID="GridViewProduktyKafelki3" runat="server" AutoGenerateColumns="false" ShowHeader="false" Width="100%">
                    <Columns>
                        <asp:TemplateField>
                            <ItemTemplate>
                                <asp:Panel ID="Panel_Zdjecia" runat="server" />
                                <asp:TextBox ID="Label_OpisKaf" runat="server" ReadOnly="true" TextMode="MultiLine" Rows="3" Width="95%" />
                                <asp:Button ID="btn1" runat="server" CommandName="Kafelek" CommandArgument="MINUS" Text="-" />
                                <asp:TextBox ID="txtRow" runat="server" Width="40px" OnTextChanged="txtRow_TextChanged2" />
                                <asp:Button ID="btn2" runat="server" CommandName="Kafelek" CommandArgument="PLUS" Text="+" />
                                <br />Cena: <asp:Label ID="Label_Cena" runat="server" />
                            </ItemTemplate>
                        </asp:TemplateField>
                    </Columns>
                </asp:GridView>
            </asp:Panel>
            <div style="clear:both;"></div>
        </asp:Panel>
    </asp:Panel>
</asp:Content>
