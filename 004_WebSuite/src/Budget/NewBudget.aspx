<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="NewBudget.aspx.vb" Inherits="WebSuite.NewBudget" %>
<html>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script><title>New Budget</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:ImageButton ID="cmdNewHelp" runat="server" AlternateText="New Help" />
<asp:LinkButton ID="lnkNewHelp" runat="server">New Help</asp:LinkButton>
<asp:ImageButton ID="cmdNewOk" runat="server" AlternateText="New Ok" />
<asp:LinkButton ID="lnkNewOk" runat="server">New Ok</asp:LinkButton>
<asp:ImageButton ID="cmdNewCancel" runat="server" AlternateText="New Cancel" />
<asp:LinkButton ID="lnkNewCancel" runat="server">New Cancel</asp:LinkButton>
<asp:Panel ID="pnlNewScheduleID" runat="server"></asp:Panel>
<asp:Label ID="lblID2" runat="server" />
<asp:Label ID="lblSchedDesc" runat="server" />
<asp:CheckBox ID="chkBasedOn" runat="server" />
<asp:TextBox ID="txtNewID" runat="server" />
<asp:TextBox ID="txtNewDesc" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtNewID" ErrorMessage="*" />
<asp:DropDownList ID="ddBudgetBased" runat="server" />
<asp:Panel ID="Panel1" runat="server"></asp:Panel>
<asp:Label ID="lblTitle" runat="server" />
</form>
</body>
</html>
