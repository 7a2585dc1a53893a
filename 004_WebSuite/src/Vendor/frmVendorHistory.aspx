<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Vendor_frmVendorHistory.aspx.vb" Inherits="WebSuite.Vendor_frmVendorHistory"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Vendor History</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Label ID="lblHeadingPO" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server" />
        <asp:Label ID="lblVendorHistory" runat="server" />
        <asp:Panel ID="Panel1" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
        <asp:Label ID="Label4" runat="server" />
        <asp:Label ID="lblTotAmt" runat="server" />
        <asp:DataGrid ID="grdVendorHistory" runat="server" AutoGenerateColumns="False">
        <Columns>
            <asp:BoundColumn DataField="BillNumber" HeaderText="BillNumber" />
            <asp:BoundColumn DataField="BillDate" HeaderText="BillDate" />
            <asp:BoundColumn DataField="BillDueDate" HeaderText="BillDueDate" />
            <asp:BoundColumn DataField="Status" HeaderText="Status" />
            <asp:BoundColumn DataField="Amount" HeaderText="Amount" />
            <asp:BoundColumn DataField="VendorBillID" HeaderText="VendorBillID" />
        </Columns>
</asp:DataGrid>
        <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:Panel ID="Panel2" runat="server" />
        <asp:Label ID="lblTotAmtPO" runat="server" />
        <asp:DataGrid ID="grdPO" runat="server" AutoGenerateColumns="False">
        <Columns>
            <asp:BoundColumn DataField="PONumber" HeaderText="PONumber" />
            <asp:BoundColumn DataField="PODate" HeaderText="PODate" />
            <asp:BoundColumn DataField="ClientID" HeaderText="ClientID" />
            <asp:BoundColumn DataField="Status" HeaderText="Status" />
            <asp:BoundColumn DataField="Amount" HeaderText="Amount" />
        </Columns>
</asp:DataGrid>
    </form>
</body>
</HTML>
