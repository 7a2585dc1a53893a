<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CurrencyMultiplier.aspx.vb" Inherits="WebSuite.CurrencyMultiplier"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Currencies</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server"></asp:Panel>
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:LinkButton id="lnkExchangeRate" runat="server" />
        <asp:DataGrid id="gridCM" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True">
            <Columns>
                <asp:TemplateColumn HeaderText="Country">
                    <ItemTemplate><asp:Label id="CurrencyID" runat="server" Visible="False" Text='<%# Eval("CurrencyID") %>' /><asp:Label id="lblCountry" runat="server" Text='<%# Eval("Country") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:Label id="CurrencyID" runat="server" Visible="False" Text='<%# Eval("CurrencyID") %>' /><asp:TextBox id="txtEditCountry" runat="server" Text='<%# Eval("Country") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewCountry" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Multiplier">
                    <ItemTemplate><asp:Label id="lblCurrentMultiplier" runat="server" Text='<%# Eval("CurrentMultiplier") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:TextBox id="txtEditCurrentMultiplier" runat="server" Text='<%# Eval("CurrentMultiplier") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewCurrentMultiplier" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Symbol">
                    <ItemTemplate><asp:Label id="lblCurrencySymbol" runat="server" Text='<%# Eval("CurrencySymbol") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:TextBox id="txtEditCurrencySymbol" runat="server" Text='<%# Eval("CurrencySymbol") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewCurrencySymbol" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Decimal">
                    <ItemTemplate><asp:Label id="lblDecimalChar" runat="server" Text='<%# Eval("DecimalChar") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:TextBox id="txtEditDecimalCharacter" runat="server" Text='<%# Eval("DecimalChar") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewDecimalCharacter" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Separator">
                    <ItemTemplate><asp:Label id="lblSeparatorChar" runat="server" Text='<%# Eval("SeparatorChar") %>' /></ItemTemplate>
                    <EditItemTemplate><asp:TextBox id="txtEditSeparatorCharacter" runat="server" Text='<%# Eval("SeparatorChar") %>' /></EditItemTemplate>
                    <FooterTemplate><asp:TextBox id="txtNewSeparatorCharacter" runat="server" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="CountryCode" HeaderText="Code" ReadOnly="True" />
                <asp:TemplateColumn>
                    <ItemTemplate><asp:LinkButton id="lnkEdit" runat="server" CommandName="Edit" Text="Edit" /></ItemTemplate>
                    <EditItemTemplate><asp:LinkButton id="lnkUpdate" runat="server" CommandName="Update" Text="Update" /><asp:LinkButton id="lnkCancel" runat="server" CommandName="Cancel" Text="Cancel" /></EditItemTemplate>
                    <FooterTemplate><asp:LinkButton id="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn>
                    <ItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate>
                    <EditItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></EditItemTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
