<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PurchaseOrder_ShowReceiveItems.aspx.vb" Inherits="WebSuite.PurchaseOrder_ShowReceiveItems"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Receive Items</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
        <asp:CheckBox ID="chkShowAll" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblRows" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
        <asp:DataGrid ID="gridShowReceiveItems" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True">
        <Columns>
            <asp:BoundColumn DataField="VendorID" HeaderText="VendorID" SortExpression="VendorID" />
            <asp:BoundColumn DataField="PODate" HeaderText="PODate" SortExpression="PODate" />
            <asp:BoundColumn DataField="PONumber" HeaderText="PONumber" SortExpression="PONumber" />
            <asp:BoundColumn DataField="ApprovalStatus" HeaderText="ApprovalStatus" SortExpression="ApprovalStatus" />
            <asp:BoundColumn DataField="Recieved" HeaderText="Recieved" SortExpression="Recieved" />
        </Columns>
</asp:DataGrid>
        <asp:Label ID="lblTitle" runat="server" />
    </form>
</body>
</HTML>
