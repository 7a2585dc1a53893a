<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PurchaseOrder_POtransHistory.aspx.vb" Inherits="WebSuite.PurchaseOrder_POTransHistory"%>
<HTML>
<head runat="server" id="Head1">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Purchase Order History</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="btnRefresh" runat="server" AlternateText="btnRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server">Refresh</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="LnlClose" runat="server">LnlClose</asp:LinkButton>
        <asp:Panel ID="pnlSchedule" runat="server" />
        <asp:Label ID="lblVendorID" runat="server" />
        <asp:Label ID="lblScheduleStatus" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:Label ID="lblAddress" runat="server" />
        <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="True" />
        <asp:Image ID="ImgListPONOS" runat="server" />
        <asp:TextBox ID="TxtVendor" runat="server" />
        <asp:TextBox ID="txtVendorAddress" runat="server" />
        <asp:TextBox ID="txtReciveDate" runat="server" />
        <asp:Label ID="LblApprovalStatus" runat="server" />
        <asp:Image ID="imgApprovalStatus" runat="server" />
        <asp:Label ID="lblMemo" runat="server" />
        <asp:TextBox ID="txtMemo" runat="server" />
        <asp:CheckBox ID="ChkShowActive" runat="server" AutoPostBack="True" />
        <asp:DataGrid ID="GridPOHistory" runat="server" AutoGenerateColumns="False" AllowSorting="True">
        <Columns>
            <asp:BoundColumn DataField="Type" HeaderText="Type" SortExpression="Type" />
            <asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="Date" />
            <asp:BoundColumn DataField="ProjectID" HeaderText="ProjectID" SortExpression="ProjectID" />
            <asp:BoundColumn DataField="ItemID" HeaderText="ItemID" SortExpression="ItemID" />
            <asp:BoundColumn DataField="Units" HeaderText="Units" SortExpression="Units" />
            <asp:TemplateColumn HeaderText="Memo"><ItemTemplate><asp:LinkButton ID="LnkMemo" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Memo") %>' /></ItemTemplate></asp:TemplateColumn>
        </Columns>
</asp:DataGrid>
        <div id="txtMsg" runat="server"></div>
        <asp:Panel ID="pnlMemo" runat="server" />
        <asp:TextBox ID="txtliMemo" runat="server" />
        <input type="hidden" id="HiddnDoPostBkPONO" name="HiddnDoPostBkPONO" value="0" />
    </form>
</body>
</HTML>
