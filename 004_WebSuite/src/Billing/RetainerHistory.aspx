<%@ Page Language="vb" AutoEventWireup="false" Codebehind="RetainerInvoice.aspx.vb" Inherits="WebSuite.Billing_RetainerInvoice"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Retainer Invoice</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
        <asp:ImageButton ID="cmdPayment" runat="server" AlternateText="cmdPayment" />
        <asp:LinkButton ID="lnkPayment" runat="server" Text="lnkPayment" />
        <asp:ImageButton ID="cmdProcess" runat="server" AlternateText="cmdProcess" />
        <asp:LinkButton ID="lnkProcess" runat="server" Text="lnkProcess" />
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
        <asp:LinkButton ID="lnkNew" runat="server" Text="lnkNew" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
        <asp:Label ID="lblDate" runat="server" Text="lblDate" />
        <asp:TextBox ID="txtDate" runat="server" />
        <asp:Label ID="lblInvoice" runat="server" Text="lblInvoice" />
        <asp:TextBox ID="txtInvoiceNo" runat="server" />
        <asp:Label ID="lblProject" runat="server" Text="lblProject" />
        <asp:Image ID="lnkList" runat="server" />
        <asp:Label ID="lblRetainerAmount" runat="server" Text="lblRetainerAmount" />
        <asp:TextBox ID="txtRetainerAmount" runat="server" />
        <asp:Label ID="lblAddress" runat="server" Text="lblAddress" />
        <asp:TextBox ID="txtAddress" runat="server" />
        <asp:LinkButton ID="lnkChangeClientAddress" runat="server" Text="lnkChangeClientAddress" />
        <asp:Label ID="lblDescription" runat="server" Text="lblDescription" />
        <asp:TextBox ID="txtDescription" runat="server" />
        <asp:Label ID="lblRetainerInvoiceFor" runat="server" Text="lblRetainerInvoiceFor" />
        <asp:DropDownList ID="ddRetainerInvoiceFor" runat="server" />
        <asp:HiddenField ID="currentDateString" runat="server" />
        <asp:HiddenField ID="PostBackHiddenField" runat="server" />
        <asp:HiddenField ID="HiddenFieldClientID" runat="server" />
        <asp:LinkButton ID="lnkRetainerInvoice1" runat="server" Text="lnkRetainerInvoice1" />
        <asp:LinkButton ID="lnkRetainerInvoice2" runat="server" Text="lnkRetainerInvoice2" />
        <asp:LinkButton ID="lnkRetainerInvoice3" runat="server" Text="lnkRetainerInvoice3" />
        <asp:TextBox ID="txtProjectID" runat="server" AutoPostBack="True" />
        <asp:DataGrid ID="gridRI" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:BoundColumn DataField="TransactionID" HeaderText="ID" />
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project" />
                <asp:BoundColumn DataField="ClientID" HeaderText="Client" />
                <asp:BoundColumn DataField="TransactionMemo" HeaderText="Description" />
                <asp:BoundColumn DataField="PayDate" HeaderText="Date" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="TransactionInvBillAmt" HeaderText="Amount" />
                <asp:BoundColumn DataField="TransactionPayAmtApplied" HeaderText="Paid" />
                <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice #" />
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgEdit" runat="server" AlternateText="Edit" CommandName="Select" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
