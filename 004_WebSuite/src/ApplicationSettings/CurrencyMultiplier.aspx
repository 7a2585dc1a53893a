<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CurrencyMultiplier.aspx.vb" Inherits="WebSuite.CurrencyMultiplier"%>
<HTML>
<HEAD>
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
        <asp:DataGrid id="gridCM" runat="server" AutoGenerateColumns="False">
            <Columns>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
