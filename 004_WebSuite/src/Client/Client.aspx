<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Client_List.aspx.vb" Inherits="WebSuite.Client"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title id="title1" runat="server">Clients</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:TextBox id="txtFind" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" AlternateText="Find" />
        <asp:CheckBox id="chk_Status" runat="server" AutoPostBack="True" Text="Active only" />
        <asp:Label id="Label2" runat="server">Rows</asp:Label>
        <asp:DropDownList id="ddRows" runat="server" AutoPostBack="True" />
        <asp:HiddenField id="hdnScrollPos" runat="server" />
        <asp:HiddenField id="hidSelectedRow" runat="server" />
        <asp:DataGrid id="gridClient" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" DataKeyField="ClientID">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:ImageButton id="ImageP" runat="server" CommandName="Expand" ImageUrl="~/images/treeLineImages/dash.gif" Enabled="False" />
                        <asp:DataGrid id="gridClientChild" runat="server" AutoGenerateColumns="False" style="display:none" OnItemDataBound="gridClientChild_ItemDataBound" OnSelectedIndexChanged="gridClientChild_SelectedIndexChanged">
                            <Columns>
                                <asp:BoundColumn DataField="ProjectIsPhase" Visible="False" />
                                <asp:BoundColumn DataField="ParentProjectID" Visible="False" />
                                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
                                <asp:BoundColumn DataField="ProjectName" HeaderText="Project Name" />
                                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" />
                                <asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
                            </Columns>
                        </asp:DataGrid>
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:ImageButton id="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client ID" />
                <asp:BoundColumn DataField="ClientCompany" SortExpression="ClientCompany" HeaderText="Company" />
                <asp:BoundColumn DataField="ClientLName" SortExpression="ClientLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="ClientFName" SortExpression="ClientFName" HeaderText="First Name" />
                <asp:BoundColumn DataField="Status" SortExpression="Status" HeaderText="Status" />
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="pnlBottom" runat="server">
            <asp:ImageButton id="cmdNew" runat="server" AlternateText="New" />
            <asp:LinkButton id="lnkNew" runat="server">New</asp:LinkButton>
            <asp:ImageButton id="cmdChange" runat="server" AlternateText="Change" />
            <asp:LinkButton id="lnkChange" runat="server">Client Change</asp:LinkButton>
            <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
            <asp:LinkButton id="lnkPrint" runat="server">Print</asp:LinkButton>
            <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
            <asp:LinkButton id="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
            <asp:LinkButton id="lnkClose" runat="server">Close</asp:LinkButton>
        </asp:Panel>
        <input type="hidden" id="hdnClientFocus" name="hdnClientFocus" value="0" />
    </form>
</body>
</HTML>
