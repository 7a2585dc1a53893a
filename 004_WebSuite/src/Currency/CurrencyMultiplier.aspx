<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CurrencyMultiplier.aspx.vb" Inherits="WebSuite.CurrencyMultiplier"%>
<HTML>
<HEAD id="Head1" runat="server">
    <title>Currency Manager</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" AlternateText="Find" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:LinkButton id="lnkExchangeRate" runat="server" Text="ExchangeRate" />
        <asp:DataGrid id="gridCM" runat="server" AutoGenerateColumns="False" ShowFooter="True" AllowPaging="True">
            <Columns>
                <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label id="CurrencyID" runat="server" Text='<%# Eval("CurrencyID") %>' /></ItemTemplate><EditItemTemplate><asp:Label id="CurrencyID" runat="server" Text='<%# Eval("CurrencyID") %>' /></EditItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Country"><ItemTemplate><asp:Label id="lblCountry" runat="server" Text='<%# Eval("Country") %>' /></ItemTemplate><EditItemTemplate><asp:TextBox id="txtEditCountry" runat="server" Text='<%# Eval("Country") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox id="txtNewCountry" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Symbol"><ItemTemplate><%# Eval("CurrencySymbol") %></ItemTemplate><EditItemTemplate><asp:TextBox id="txtEditCurrencySymbol" runat="server" Text='<%# Eval("CurrencySymbol") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox id="txtNewCurrencySymbol" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Multiplier"><ItemTemplate><%# Eval("CurrentMultiplier") %></ItemTemplate><EditItemTemplate><asp:TextBox id="txtEditCurrentMultiplier" runat="server" Text='<%# Eval("CurrentMultiplier") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox id="txtNewCurrentMultiplier" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Decimal"><ItemTemplate><%# Eval("DecimalChar") %></ItemTemplate><EditItemTemplate><asp:TextBox id="txtEditDecimalCharacter" runat="server" Text='<%# Eval("DecimalChar") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox id="txtNewDecimalCharacter" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Separator"><ItemTemplate><%# Eval("SeparatorChar") %></ItemTemplate><EditItemTemplate><asp:TextBox id="txtEditSeparatorCharacter" runat="server" Text='<%# Eval("SeparatorChar") %>' /></EditItemTemplate><FooterTemplate><asp:TextBox id="txtNewSeparatorCharacter" runat="server" /></FooterTemplate></asp:TemplateColumn>
                <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate><FooterTemplate><asp:LinkButton id="lnkAddNew" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
