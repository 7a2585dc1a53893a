<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmprojcenterprojectJournalCategory.aspx.vb" Inherits="WebSuite.ProjectCenter_frmprojcenterprojectJournalCategory"%>
<HTML>
<HEAD>
    <title>Journal Categories</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server">lnkPrint</asp:LinkButton>
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
        <asp:LinkButton ID="lnkNew" runat="server">lnkNew</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:DataGrid ID="gridJournalCategory" runat="server"></asp:DataGrid>
    </form>
</body>
</HTML>
