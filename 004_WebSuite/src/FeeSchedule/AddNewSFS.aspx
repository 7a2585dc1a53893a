<%@ Page Language="vb" AutoEventWireup="false" Codebehind="AddNewSFS.aspx.vb" Inherits="WebSuite.AddNewSFS"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>New Service Fee Schedule</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="Panel2" runat="server" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="ImgAddFeeSch" runat="server" AlternateText="ImgAddFeeSch" />
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="LnlClose" runat="server">LnlClose</asp:LinkButton>
        <asp:Panel ID="pnlNewScheduleID" runat="server" />
        <asp:Label ID="lblSchedID" runat="server" />
        <asp:Label ID="lblSchedDesc" runat="server" />
        <asp:TextBox ID="txtSFSID" runat="server" />
        <asp:TextBox ID="txtSFSDesc" runat="server" />
        <asp:DropDownList ID="cboSchBasedOn" runat="server" />
        <asp:CheckBox ID="SFSBasedOn" runat="server" />
    </form>
</body>
</HTML>
