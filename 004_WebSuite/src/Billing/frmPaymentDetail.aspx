<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmPaymentDetail.aspx.vb" Inherits="WebSuite.Billing_frmPaymentDetail"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Payment Detail</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlMain" runat="server" />
        <asp:Label id="lblToalProjPercent" runat="server" />
        <asp:Label id="lblDate" runat="server" />
        <asp:Label id="lblClientNote" runat="server" />
        <asp:Image id="memoTimeStamp" runat="server" />
        <asp:Label id="lblReference" runat="server" />
        <asp:Label id="lblCPayMethod" runat="server" />
        <asp:TextBox id="txtPayAmt" runat="server" />
        <asp:DropDownList id="cmbMemo" runat="server" />
        <asp:DropDownList id="cmbMethod" runat="server" />
        <asp:TextBox id="txtCliNotes" runat="server" />
        <asp:DropDownList id="cmbRef" runat="server" />
        <asp:DropDownList id="cmbDDDay" runat="server" />
        <asp:DropDownList id="cmbDDMonth" runat="server" />
        <asp:DropDownList id="cmbDDYear" runat="server" />
        <asp:Label id="lblPaid" runat="server" />
        <asp:Panel id="pnltolBar" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:ImageButton id="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
    </form>
</body>
</HTML>
