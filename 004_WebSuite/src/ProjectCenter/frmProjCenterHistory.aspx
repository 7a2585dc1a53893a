<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmProjCenterHistory.aspx.vb" Inherits="WebSuite.ProjectCenter_frmProjCenterHistory"%>
<HTML>
<HEAD>
    <title>Project History</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:DataGrid ID="grdProjectHistory" runat="server"></asp:DataGrid>
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:Label ID="lblProjID" runat="server" />
        <asp:Label ID="lblProjName" runat="server" />
        <asp:Label ID="lblTotAmt" runat="server" />
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:Label ID="Label4" runat="server" />
        <asp:Label ID="lblProjHistory" runat="server" />
        <asp:RadioButtonList ID="rblProjectHistory" runat="server" AutoPostBack="True"></asp:RadioButtonList>
        <asp:ImageButton ID="btnHelp" runat="server" AlternateText="btnHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
    </form>
</body>
</HTML>
