<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Wbfrm_result.aspx.vb" Inherits="WebSuite.Wbfrm_result"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Find Results</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlTop" runat="server"></asp:Panel>
        <asp:Panel id="Panel3" runat="server"></asp:Panel>
        <asp:Label id="lblSearchResults" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdNewSearch" runat="server" />
        <asp:LinkButton id="lnkNewSearch" runat="server" />
        <div id="lblMessage" runat="server"></div>
        <asp:Panel id="pnlGridResults" runat="server"></asp:Panel>
        <asp:DataGrid id="gridResults" runat="server" AutoGenerateColumns="True" AllowPaging="True" PageSize="20" />
    </form>
</body>
</HTML>
