<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ProjectHistory.aspx.vb" Inherits="WebSuite.ProjectHistory"%>
<HTML>
<HEAD>
    <title>Project History</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:Label ID="lblProjHistory" runat="server" />
        <asp:RadioButtonList ID="rblProjectHistory" runat="server" AutoPostBack="True"></asp:RadioButtonList>
        <asp:Label ID="Label4" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:Button ID="btnOpeningBalance" runat="server" Text="btnOpeningBalance" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:Label ID="lblProjID" runat="server" />
        <asp:Label ID="lblProjName" runat="server" />
        <asp:Label ID="lblTotAmt" runat="server" />
        <asp:DataGrid ID="grdProjectHistory" runat="server"></asp:DataGrid>
    </form>
</body>
</HTML>
