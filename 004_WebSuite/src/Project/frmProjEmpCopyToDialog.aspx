<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmProjEmpCopyToDialog.aspx.vb" Inherits="WebSuite.Project_frmProjEmpCopyToDialog"%>
<HTML>
<head id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Copy To</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlCtrls" runat="server"></asp:Panel>
        <asp:Label ID="lblGroupName" runat="server" />
        <asp:CheckBox ID="chkGroup" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="chkBasedOn" runat="server" />
        <asp:DropDownList ID="ddProjectGroup" runat="server"></asp:DropDownList>
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:Label ID="lblTitle" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="cmdCancel" />
        <asp:ImageButton ID="cmdOk" runat="server" AlternateText="cmdOk" />
        <asp:LinkButton ID="lnkCancel" runat="server">lnkCancel</asp:LinkButton>
        <asp:LinkButton ID="lnkOk" runat="server">lnkOk</asp:LinkButton>
    </form>
</body>
</HTML>
