<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ProjectHistory.aspx.vb" Inherits="WebSuite.ProjectHistory"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Project History</title>
<script type="text/javascript">function RefreshOpener() { location.href = location.href; }</script>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="Panel1" runat="server"></asp:Panel>
        <asp:Label ID="lblProjHistory" runat="server" />
        <asp:RadioButtonList ID="rblProjectHistory" runat="server" AutoPostBack="True"><asp:ListItem>Invoices</asp:ListItem><asp:ListItem>Purchase Order</asp:ListItem><asp:ListItem>Vendor Bill</asp:ListItem></asp:RadioButtonList>
        <asp:Label ID="Label4" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>60</asp:ListItem><asp:ListItem>70</asp:ListItem><asp:ListItem>80</asp:ListItem><asp:ListItem>90</asp:ListItem><asp:ListItem>100</asp:ListItem><asp:ListItem>150</asp:ListItem><asp:ListItem>200</asp:ListItem><asp:ListItem>300</asp:ListItem><asp:ListItem>400</asp:ListItem><asp:ListItem>500</asp:ListItem></asp:DropDownList>
        <asp:Button ID="btnOpeningBalance" runat="server" Text="Enter Opening Balance" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:Label ID="lblProjID" runat="server" />
        <asp:Label ID="lblProjName" runat="server" />
        <asp:Label ID="lblTotAmt" runat="server" />
        <asp:DataGrid ID="grdProjectHistory" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:BoundColumn DataField="TranType" SortExpression="TranType" HeaderText="Type"></asp:BoundColumn>
                <asp:BoundColumn DataField="TranDate" SortExpression="TranDate" HeaderText="Date" DataFormatString="{0:d}"></asp:BoundColumn>
                <asp:BoundColumn DataField="Invoice" SortExpression="Invoice" HeaderText="Invoice"></asp:BoundColumn>
                <asp:BoundColumn DataField="Amount" SortExpression="Amount" HeaderText="Amount"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectID" Visible="False"></asp:BoundColumn>
                <asp:BoundColumn DataField="TranID" Visible="False"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
