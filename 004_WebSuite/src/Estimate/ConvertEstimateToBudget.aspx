<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ConvertEstimateToBudget.aspx.vb" Inherits="WebSuite.Estimate_ConvertEstimateToBudget"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Convert Estimate To Budget</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="Panel2" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdNewOk" runat="server" AlternateText="NewOk" />
        <asp:LinkButton id="lnkNewOk" runat="server" Text="NewOk" />
        <asp:ImageButton id="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:TextBox id="txtBudgetDesc" runat="server" />
        <asp:TextBox id="txtBudgetID" runat="server" />
        <asp:Label id="lblEstimateDesc" runat="server" />
        <asp:Label id="lblEstimateID" runat="server" />
        <input type="hidden" id="HiddenShowBudget" name="HiddenShowBudget" value="0" />
    </form>
</body>
</HTML>
