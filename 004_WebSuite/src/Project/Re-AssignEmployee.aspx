<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Re_AssignEmployee.aspx.vb" Inherits="WebSuite.Project_Re_AssignEmployee"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Re-Assign Employee</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTop" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmbSave" runat="server" AlternateText="cmbSave" />
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:ImageButton ID="cmbCancel" runat="server" AlternateText="cmbCancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">lnkCancel</asp:LinkButton>
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:Label ID="Label3" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:TextBox ID="cmbEmpToReassign" runat="server" />
        <asp:Image ID="imgList" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="cmbReassignWith" runat="server" />
        <asp:Image ID="imgList1" runat="server" />
        <asp:HiddenField ID="Hidden1" runat="server" />
    </form>
</body>
</HTML>
