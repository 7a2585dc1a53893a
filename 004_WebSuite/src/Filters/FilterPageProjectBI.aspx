<%@ Page Language="vb" AutoEventWireup="false" Codebehind="FilterPaeProjectBI.aspx.vb" Inherits="WebSuite.FilterPaeProjectBI"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Project Filter</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="Panel4" runat="server"></asp:Panel>
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:Panel id="Panel1" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdReturn" runat="server" />
        <asp:LinkButton id="LinkReturn" runat="server" />
        <asp:LinkButton id="lnkSaveProjFilters" runat="server" />
        <asp:ImageButton id="cmdSaveProjFilters" runat="server" />
        <asp:DataGrid id="gridProject" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" PageSize="100" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn><HeaderTemplate><asp:CheckBox id="chkHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox id="chkProj" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ProjectID" HeaderText="ID" SortExpression="ProjectID" />
                <asp:BoundColumn DataField="ProjectName" HeaderText="Name" SortExpression="ProjectName" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
