<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CreateManualInvoice.aspx.vb" Inherits="WebSuite.CreateManualInvoice"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Balance Forward</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server">
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdClear" runat="server" AlternateText="Clear" />
        <asp:LinkButton id="lnkClear" runat="server" Text="Clear" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdProcess" runat="server" AlternateText="Process" />
        <asp:LinkButton id="lnkProcess" runat="server" Text="Process" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="cmdProcessAndPreview" runat="server" AlternateText="ProcessAndPreview" />
        <asp:LinkButton id="ProcessAndPreview" runat="server" Text="ProcessAndPreview" />
        </asp:Panel>
        <asp:Panel id="pnlOpeningBalance" runat="server">
        <asp:Label id="Label11" runat="server" />
        <asp:Label id="lblDateAsof" runat="server" />
        <asp:TextBox id="txtDateAsof" runat="server" />
        <asp:Label id="Label12" runat="server" />
        <asp:Label id="lblservicebilled" runat="server" />
        <asp:TextBox id="txtservicebilled" runat="server" />
        <asp:Label id="lblservicetaxbilled" runat="server" />
        <asp:TextBox id="txtservicetaxbilled" runat="server" />
        <asp:Label id="lblmstbilled" runat="server" />
        <asp:TextBox id="txtmstbilled" runat="server" />
        <asp:Label id="Label13" runat="server" />
        <asp:Label id="lblexpensebilled" runat="server" />
        <asp:TextBox id="txtexpensebilled" runat="server" />
        <asp:Label id="lblexpensetaxbilled" runat="server" />
        <asp:TextBox id="txtexpensetaxbilled" runat="server" />
        <asp:Label id="lblmetbilled" runat="server" />
        <asp:TextBox id="txtmetbilled" runat="server" />
        <asp:Label id="Label14" runat="server" />
        <asp:Label id="lbldiscountsapplied" runat="server" />
        <asp:TextBox id="txtdiscountsapplied" runat="server" />
        <asp:Label id="lblpaid" runat="server" />
        <asp:TextBox id="txtpaid" runat="server" />
        <asp:Label id="lblretainerreceived" runat="server" />
        <asp:TextBox id="txtretainerreceived" runat="server" />
        <asp:Label id="lblretainerapplied" runat="server" />
        <asp:TextBox id="txtretainerapplied" runat="server" />
        <asp:Label id="lblBBF" runat="server" />
        <asp:TextBox id="txtBBF" runat="server" />
        </asp:Panel>
        <asp:HiddenField id="currentDateString" runat="server" />
    </form>
</body>
</HTML>
