<%@ Page Language="vb" AutoEventWireup="false" Codebehind="New_EFS.aspx.vb" Inherits="WebSuite.AddNewEFS"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>New Expense Fee Schedule</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="Panel2" runat="server" />
        <asp:ImageButton ID="img_NHelp" runat="server" AlternateText="img_NHelp" />
        <asp:LinkButton ID="lnk_NHelp" runat="server">_NHelp</asp:LinkButton>
        <asp:ImageButton ID="img_Nsave" runat="server" AlternateText="img_Nsave" />
        <asp:LinkButton ID="lnk_Nsave" runat="server">_Nsave</asp:LinkButton>
        <asp:ImageButton ID="img_NCancel" runat="server" AlternateText="img_NCancel" />
        <asp:LinkButton ID="lnk_NCancel" runat="server">_NCancel</asp:LinkButton>
        <asp:Panel ID="pnlNewScheduleID" runat="server" />
        <asp:Label ID="lblSchedID" runat="server" />
        <asp:Label ID="lblSchedDesc" runat="server" />
        <asp:CheckBox ID="chkBasedOn" runat="server" />
        <asp:DropDownList ID="ddbasedOn" runat="server" />
        <asp:TextBox ID="txtNewScheduleDesc" runat="server" />
        <asp:TextBox ID="txtNewScheduleID" runat="server" />
    </form>
</body>
</HTML>
