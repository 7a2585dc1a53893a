<%@ Page Language="vb" AutoEventWireup="false" Codebehind="New_Estimate.aspx.vb" Inherits="WebSuite.NewEstimate"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>New Estimate</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="Panel3" runat="server" />
        <asp:ImageButton id="cmdNewHelp" runat="server" AlternateText="NewHelp" />
        <asp:LinkButton id="lnkNewHelp" runat="server" Text="NewHelp" />
        <asp:ImageButton id="cmdNewOk" runat="server" AlternateText="NewOk" />
        <asp:LinkButton id="lnkNewOk" runat="server" Text="NewOk" />
        <asp:ImageButton id="cmdNewCancel" runat="server" AlternateText="NewCancel" />
        <asp:LinkButton id="lnkNewCancel" runat="server" Text="NewCancel" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:Label id="lblTitle" runat="server" />
        <asp:Panel id="pnlNewScheduleID" runat="server" />
        <asp:Label id="lblID2" runat="server" />
        <asp:Label id="lblSchedDesc" runat="server" />
        <asp:CheckBox id="chkBasedOn" runat="server" />
        <asp:TextBox id="txtDesc" runat="server" />
        <asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="txtID" />
        <asp:TextBox id="txtID" runat="server" />
        <asp:DropDownList id="ddBasedOn" runat="server" />
    </form>
</body>
</HTML>
