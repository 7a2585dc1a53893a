<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ClientHistory.aspx.vb" Inherits="WebSuite.ClientHistory"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>ClientHistory</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:Label id="lblClientHistory" runat="server" />
        <asp:Label id="lblClientID" runat="server" />
        <asp:Label id="lblClientName" runat="server" />
        <asp:DataGrid id="grdClientHistory" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" OnSortCommand="grdClientHistory_SortCommand" OnPageIndexChanged="grdClientHistory_PageIndexChanged" OnSelectedIndexChanged="grdClientHistory_SelectedIndexChanged">
            <Columns>
                <asp:BoundColumn DataField="TranType" SortExpression="TranType" HeaderText="Type" />
                <asp:BoundColumn DataField="TranDate" SortExpression="TranDate" HeaderText="Date" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="Invoice" SortExpression="Invoice" HeaderText="Invoice" />
                <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID" />
                <asp:BoundColumn DataField="Amount" SortExpression="Amount" HeaderText="Amount" DataFormatString="{0:N2}" />
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="Panel1" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True" OnSelectedIndexChanged="ddRows_SelectedIndexChanged" />
        <asp:Label id="Label4" runat="server" />
        <asp:Label id="lblTotAmt" runat="server" />
    </form>
</body>
</HTML>
