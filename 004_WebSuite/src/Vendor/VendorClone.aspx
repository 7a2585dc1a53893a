<%@ Page Language="vb" AutoEventWireup="false" Codebehind="../EmployeeClone.aspx.vb" Inherits="WebSuite.EmployeeClone"%>
<%-- The vendor editor's Clone: a vendor is an Employee row (IsSub -1), and EmployeeClone copies the row of Session("txtEmpID"), which the editor sets, to the new ID (IsSub kept). --%>
<HTML>
<HEAD runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>VendorClone</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="Panel1" runat="server" />
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmbSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmbCancel" runat="server" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:Label id="Label1" runat="server" />
        <asp:TextBox id="txtEmpClone" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtCloneID" runat="server" />
        <asp:Image id="imgList" runat="server" />
        <asp:Label id="Label3" runat="server" />
    </form>
</body>
</HTML>
