<%@ Page Language="vb" AutoEventWireup="false" Codebehind="InvoiceDetails.aspx.vb" Inherits="WebSuite.Billing_InvoiceDetails"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Invoice Details</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField ID="otherfilters" runat="server" />
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdViewTimeDetails" runat="server" AlternateText="cmdViewTimeDetails" />
        <asp:LinkButton ID="lnkViewTimeDetails" runat="server" Text="lnkViewTimeDetails" />
        <asp:ImageButton ID="cmdViewExpenseDetails" runat="server" AlternateText="cmdViewExpenseDetails" />
        <asp:LinkButton ID="lnkViewExpenseDetails" runat="server" Text="lnkViewExpenseDetails" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:Panel ID="PnlInvoiceDetails" runat="server"></asp:Panel>
        <asp:Label ID="Label6" runat="server" Text="Label6" />
        <asp:TextBox ID="lblInvNum" runat="server" />
        <asp:Label ID="Label7" runat="server" Text="Label7" />
        <asp:TextBox ID="lblinvDate" runat="server" />
        <asp:Label ID="Label8" runat="server" Text="Label8" />
        <asp:TextBox ID="lblDueDate" runat="server" />
        <asp:Label ID="Label9" runat="server" Text="Label9" />
        <asp:TextBox ID="lblProjectID" runat="server" />
        <asp:DropDownList ID="lblProject" runat="server" />
        <asp:Label ID="Label10" runat="server" Text="Label10" />
        <asp:TextBox ID="lblTerms" runat="server" />
        <asp:Label ID="Label11" runat="server" Text="Label11" />
        <asp:TextBox ID="lblClientID" runat="server" />
        <asp:TextBox ID="lblProjectName" runat="server" />
        <asp:Label ID="Label12" runat="server" Text="Label12" />
        <asp:TextBox ID="lblType" runat="server" />
        <asp:CheckBox ID="chkPosted" runat="server" />
        <asp:CheckBox ID="chkEmailed" runat="server" />
        <asp:CheckBox ID="chkPrinted" runat="server" />
        <asp:Label ID="lblSeviceAmt" runat="server" Text="lblSeviceAmt" />
        <asp:TextBox ID="lblServiceAmt" runat="server" />
        <asp:Label ID="lblmainexp" runat="server" Text="lblmainexp" />
        <asp:TextBox ID="lblMET" runat="server" />
        <asp:Label ID="Label1" runat="server" Text="Label1" />
        <asp:TextBox ID="lblServiceTax" runat="server" />
        <asp:Label ID="Label2" runat="server" Text="Label2" />
        <asp:TextBox ID="lblExpAmt" runat="server" />
        <asp:Label ID="Label3" runat="server" Text="Label3" />
        <asp:TextBox ID="lblExpTax" runat="server" />
        <asp:Label ID="Label4" runat="server" Text="Label4" />
        <asp:TextBox ID="lblMST" runat="server" />
        <asp:Label ID="Label5" runat="server" Text="Label5" />
        <asp:TextBox ID="lblOutstandingFor" runat="server" />
        <asp:Label ID="Label13" runat="server" Text="Label13" />
        <asp:TextBox ID="lblRetainerUsed" runat="server" />
        <asp:Label ID="Label14" runat="server" Text="Label14" />
        <asp:TextBox ID="lblCreditPay" runat="server" />
        <asp:Label ID="Label15" runat="server" Text="Label15" />
        <asp:TextBox ID="lblPreBal" runat="server" />
        <asp:Label ID="Label16" runat="server" Text="Label16" />
        <asp:TextBox ID="lblDiscount" runat="server" />
        <asp:Label ID="Label17" runat="server" Text="Label17" />
        <asp:TextBox ID="lblPayRec" runat="server" />
        <asp:Label ID="Label18" runat="server" Text="Label18" />
        <asp:TextBox ID="lblInvAmt" runat="server" />
        <asp:Label ID="Label19" runat="server" Text="Label19" />
        <asp:TextBox ID="lblAmtPaid" runat="server" />
        <asp:Label ID="Label20" runat="server" Text="Label20" />
        <asp:TextBox ID="lblBalDue" runat="server" />
        <asp:Label ID="Label21" runat="server" Text="Label21" />
        <asp:Image ID="lblApprovalStatus" runat="server" />
        <asp:Label ID="Label22" runat="server" Text="Label22" />
        <asp:TextBox ID="lblApprovedBy" runat="server" />
        <asp:DataGrid ID="gridLinkedDocuments" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:BoundColumn DataField="LinkedFileID" HeaderText="ID" />
                <asp:TemplateColumn HeaderText="File"><ItemTemplate><asp:HyperLink ID="FileLink" runat="server" Text='<%# Eval("FileName") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Description" HeaderText="Description" />
                <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
