<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="ConvertBudgettoEstimate.aspx.vb" Inherits="WebSuite.ConvertBudgettoEstimate" %>
<html>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script><title>Create Estimate</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Panel ID="Panel2" runat="server"></asp:Panel>
<asp:ImageButton ID="cmdEstimateHelp" runat="server" AlternateText="Estimate Help" />
<asp:LinkButton ID="lnkEstimateHelp" runat="server">Estimate Help</asp:LinkButton>
<asp:ImageButton ID="cmdEstimateOk" runat="server" AlternateText="Estimate Ok" />
<asp:LinkButton ID="lnkEstimateOk" runat="server">Estimate Ok</asp:LinkButton>
<asp:ImageButton ID="cmdEstimateCancel" runat="server" AlternateText="Estimate Cancel" />
<asp:LinkButton ID="lnkEstimateCancel" runat="server">Estimate Cancel</asp:LinkButton>
<asp:Panel ID="pnlEstimate" runat="server"></asp:Panel>
<asp:TextBox ID="txtEstimateDesc" runat="server" />
<asp:Label ID="lblEstimateDesc" runat="server" />
<asp:Label ID="lblEstimateID" runat="server" />
<asp:TextBox ID="txtEstimateID" runat="server" />
<asp:TextBox ID="txtMarkupExp" runat="server" />
<asp:TextBox ID="txtMarkupSer" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="Label2" runat="server" />
<input type="hidden" id="HiddenShowEstimate" name="HiddenShowEstimate" value="0" />
</form>
</body>
</html>
