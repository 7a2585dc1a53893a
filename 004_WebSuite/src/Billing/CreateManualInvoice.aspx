<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CreateManualInvoice.aspx.vb" Inherits="WebSuite.CreateManualInvoice"%>
<HTML>
<HEAD>
    <title>Create Manual Invoice</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdClear" runat="server" AlternateText="cmdClear" />
        <asp:LinkButton ID="lnkClear" runat="server">lnkClear</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server">lnkPrint</asp:LinkButton>
        <asp:ImageButton ID="cmdProcess" runat="server" AlternateText="cmdProcess" />
        <asp:LinkButton ID="lnkProcess" runat="server">lnkProcess</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:ImageButton ID="cmdProcessAndPreview" runat="server" AlternateText="cmdProcessAndPreview" />
        <asp:LinkButton ID="ProcessAndPreview" runat="server">ProcessAndPreview</asp:LinkButton>
        <asp:Panel ID="pnlOpeningBalance" runat="server">
            <asp:Label ID="Label11" runat="server" />
            <asp:Label ID="lblDateAsof" runat="server" />
            <asp:TextBox ID="txtDateAsof" runat="server" />
            <asp:Label ID="Label12" runat="server" />
            <asp:Label ID="lblservicebilled" runat="server" />
            <asp:TextBox ID="txtservicebilled" runat="server" />
            <asp:Label ID="lblservicetaxbilled" runat="server" />
            <asp:TextBox ID="txtservicetaxbilled" runat="server" />
            <asp:Label ID="lblmstbilled" runat="server" />
            <asp:TextBox ID="txtmstbilled" runat="server" />
            <asp:Label ID="Label13" runat="server" />
            <asp:Label ID="lblexpensebilled" runat="server" />
            <asp:TextBox ID="txtexpensebilled" runat="server" />
            <asp:Label ID="lblexpensetaxbilled" runat="server" />
            <asp:TextBox ID="txtexpensetaxbilled" runat="server" />
            <asp:Label ID="lblmetbilled" runat="server" />
            <asp:TextBox ID="txtmetbilled" runat="server" />
            <asp:Label ID="Label14" runat="server" />
            <asp:Label ID="lbldiscountsapplied" runat="server" />
            <asp:TextBox ID="txtdiscountsapplied" runat="server" />
            <asp:Label ID="lblpaid" runat="server" />
            <asp:TextBox ID="txtpaid" runat="server" />
            <asp:Label ID="lblretainerreceived" runat="server" />
            <asp:TextBox ID="txtretainerreceived" runat="server" />
            <asp:Label ID="lblretainerapplied" runat="server" />
            <asp:TextBox ID="txtretainerapplied" runat="server" />
            <asp:Label ID="lblBBF" runat="server" />
            <asp:TextBox ID="txtBBF" runat="server" />
        </asp:Panel>
        <asp:HiddenField ID="currentDateString" runat="server" />
    </form>
</body>
</HTML>
