<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Logviewer.aspx.vb" Inherits="WebSuite.Logviewer"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Log Viewer</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server"></asp:Panel>
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdRefresh" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Label id="lblRows" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True" />
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:Label id="lblViewBy" runat="server" />
        <asp:DropDownList id="cmbViewBy" runat="server" AutoPostBack="True"><asp:ListItem Value="0">All</asp:ListItem><asp:ListItem Value="1">User</asp:ListItem><asp:ListItem Value="2">Module</asp:ListItem><asp:ListItem Value="3">Action</asp:ListItem></asp:DropDownList>
        <asp:Label id="lblAction" runat="server" />
        <asp:DropDownList id="cmbAction" runat="server" AutoPostBack="True" />
        <asp:Label id="Label1" runat="server" />
        <asp:DropDownList id="cmbPeriod" runat="server" AutoPostBack="True"><asp:ListItem>Month</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:Panel id="pnlTo" runat="server"></asp:Panel>
        <asp:Label id="Label6" runat="server" />
        <asp:DropDownList id="ddToYear" runat="server" />
        <asp:DropDownList id="ddToDay" runat="server" />
        <asp:DropDownList id="ddToMonth" runat="server" />
        <asp:Panel id="pnlFrom" runat="server"></asp:Panel>
        <asp:Label id="Label7" runat="server" />
        <asp:DropDownList id="ddFromYear" runat="server" />
        <asp:DropDownList id="ddFromDay" runat="server" />
        <asp:DropDownList id="ddFromMonth" runat="server" />
        <asp:DataGrid id="gridLogviewer" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:Image id="Status" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="DateTime" HeaderText="Date" SortExpression="DateTime" />
                <asp:BoundColumn DataField="User" HeaderText="User" SortExpression="User" />
                <asp:BoundColumn DataField="ModuleType" HeaderText="Module" SortExpression="ModuleType" />
                <asp:BoundColumn DataField="Action" HeaderText="Action" SortExpression="Action" />
                <asp:BoundColumn DataField="EntryID" HeaderText="Entry" SortExpression="EntryID" />
                <asp:BoundColumn DataField="Status" Visible="False" />
                <asp:TemplateColumn><ItemTemplate><asp:LinkButton id="lnkDeleteRow" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Label id="lblStatus" runat="server" />
        <asp:HiddenField id="HiddenField1" runat="server" />
    </form>
</body>
</HTML>
