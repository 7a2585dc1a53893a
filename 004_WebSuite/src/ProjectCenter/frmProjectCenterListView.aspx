<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmProjectCenterListView.aspx.vb" Inherits="WebSuite.ProjectCenter_frmProjectCenterListView"%>
<%@ Register TagPrefix="asp" Namespace="System.Web.UI.DataVisualization.Charting" Assembly="WebSuite" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Project Center</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlBottom" runat="server">
            <asp:TextBox ID="txtFind" runat="server"></asp:TextBox>
            <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
            <asp:TextBox ID="txtSelectEmp" runat="server"></asp:TextBox>
            <asp:ImageButton ID="imgbtn_filtermanagers" runat="server" AlternateText="Filter managers" />
            <asp:ImageButton ID="btnRefresh" runat="server" AlternateText="Refresh" /><asp:LinkButton ID="lnkRefresh" runat="server">Refresh</asp:LinkButton>
            <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
            <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
            <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
            <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
            <asp:Label ID="Label3" runat="server" Text="Rows"></asp:Label>
            <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"></asp:DropDownList>
            <asp:CheckBox ID="chkShowActive" runat="server" Text="Show active only" AutoPostBack="True" />
        </asp:Panel>
        <asp:Panel ID="PanEmp" runat="server">
            <asp:DataGrid ID="gridEmployee" runat="server" AutoGenerateColumns="False">
                <Columns>
                    <asp:TemplateColumn>
                        <ItemTemplate>
                            <asp:CheckBox ID="chkSel" runat="server" Checked='<%# CBool(Eval("Sel")) %>' />
                        </ItemTemplate>
                    </asp:TemplateColumn>
                    <asp:BoundColumn DataField="ID" HeaderText="Manager"></asp:BoundColumn>
                    <asp:BoundColumn DataField="Manager Name" HeaderText="Manager Name"></asp:BoundColumn>
                    <asp:BoundColumn DataField="Projects" HeaderText="Projects"></asp:BoundColumn>
                </Columns>
            </asp:DataGrid>
        </asp:Panel>
        <asp:RadioButtonList ID="test" runat="server" AutoPostBack="True" RepeatDirection="Horizontal" OnSelectedIndexChanged="rbl_rbllHeaderText">
            <asp:ListItem Value="Profit" Selected="True">Profit</asp:ListItem>
            <asp:ListItem Value="Budget">Budget</asp:ListItem>
            <asp:ListItem Value="Contract">Contract</asp:ListItem>
        </asp:RadioButtonList>
        <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Expand" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" /><asp:DataGrid ID="projGridChild1" runat="server" AutoGenerateColumns="False" OnItemDataBound="HprojGridChild_ItemDataBound" OnItemCommand="HprojGridChild_ItemCommand" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged" style="display:none">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" /><asp:DataGrid ID="projGridChild2" runat="server" AutoGenerateColumns="False" OnItemDataBound="HprojGridChild2_ItemDataBound" OnItemCommand="HprojGridChild_ItemCommand" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" /><asp:DataGrid ID="projGridChild3" runat="server" AutoGenerateColumns="False" OnItemDataBound="HprojGridChild3_ItemDataBound" OnItemCommand="HprojGridChild_ItemCommand" OnSelectedIndexChanged="HprojGridChild_SelectedIndexChanged">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="ImageP" runat="server" CommandName="Select" ImageUrl="~/images/treeLineImages/tplus.gif" Enabled="False" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" Visible="False" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" HeaderText="Project Name"></asp:BoundColumn>
<asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client"></asp:BoundColumn>
<asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectStatus" SortExpression="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
<asp:BoundColumn DataField="LastUpdated" SortExpression="LastUpdated" HeaderText="Last Updated"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectConType" SortExpression="ProjectConType" HeaderText="Contract Type"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>'></asp:TextBox><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="UPDATE">Update</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" Visible="False" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" HeaderText="Project Name"></asp:BoundColumn>
<asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client"></asp:BoundColumn>
<asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectStatus" SortExpression="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
<asp:BoundColumn DataField="LastUpdated" SortExpression="LastUpdated" HeaderText="Last Updated"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectConType" SortExpression="ProjectConType" HeaderText="Contract Type"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>'></asp:TextBox><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="UPDATE">Update</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" Visible="False" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" HeaderText="Project Name"></asp:BoundColumn>
<asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client"></asp:BoundColumn>
<asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectStatus" SortExpression="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
<asp:BoundColumn DataField="LastUpdated" SortExpression="LastUpdated" HeaderText="Last Updated"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectConType" SortExpression="ProjectConType" HeaderText="Contract Type"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>'></asp:TextBox><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="UPDATE">Update</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgflagButton" runat="server" Visible="False" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" HeaderText="Project Name"></asp:BoundColumn>
<asp:BoundColumn DataField="ClientID" SortExpression="ClientID" HeaderText="Client"></asp:BoundColumn>
<asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectStatus" SortExpression="ProjectStatus" HeaderText="Status"></asp:BoundColumn>
<asp:BoundColumn DataField="LastUpdated" SortExpression="LastUpdated" HeaderText="Last Updated"></asp:BoundColumn>
<asp:BoundColumn DataField="ProjectConType" SortExpression="ProjectConType" HeaderText="Contract Type"></asp:BoundColumn>
<asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" Text='<%# Eval("percentcomplete") %>'></asp:TextBox><asp:LinkButton ID="lnkUpdate" runat="server" CommandName="UPDATE">Update</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
        <asp:Table ID="Table2" runat="server"></asp:Table>
        <asp:Label ID="lbl_earnedvalue" runat="server"></asp:Label>
        <asp:Chart ID="cht_EVGridProjects" runat="server"></asp:Chart>
        <asp:Label ID="lblmsgCount" runat="server"></asp:Label>
        <asp:Label ID="view_message" runat="server"></asp:Label>
        <asp:DataGrid ID="gridMessage" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:BoundColumn DataField="MessageDate" SortExpression="MessageDate" HeaderText="Date"></asp:BoundColumn>
                <asp:BoundColumn DataField="MessageFrom" SortExpression="MessageFrom" HeaderText="From"></asp:BoundColumn>
                <asp:BoundColumn DataField="Message" HeaderText="Message"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Label ID="lblReminderContent" runat="server"></asp:Label>
        <asp:Label ID="lbldolistCount" runat="server"></asp:Label>
        <asp:DataGrid ID="gridToDoLists" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
            <Columns>
                <asp:BoundColumn DataField="ToDoID" Visible="False"></asp:BoundColumn>
                <asp:BoundColumn DataField="EntryType" HeaderText="Type"></asp:BoundColumn>
                <asp:BoundColumn DataField="LinkedRecordID" HeaderText="For"></asp:BoundColumn>
                <asp:BoundColumn DataField="Subject" SortExpression="Subject" HeaderText="Subject"></asp:BoundColumn>
                <asp:BoundColumn DataField="AssignedTo" SortExpression="AssignedTo" HeaderText="Assigned To"></asp:BoundColumn>
                <asp:BoundColumn DataField="EndDate" SortExpression="EndDate" HeaderText="Due"></asp:BoundColumn>
                <asp:BoundColumn DataField="Priority" SortExpression="Priority" HeaderText="Priority"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField ID="CountHiddenField" runat="server" />
        <asp:HiddenField ID="Hidden3" runat="server" />
        <asp:HiddenField ID="hidSelectedRow" runat="server" />
        <asp:HiddenField ID="hdnAllocateGrid" runat="server" />
        <asp:HiddenField ID="postback" runat="server" />
        <asp:HiddenField ID="hdnMore" runat="server" />
        <asp:HiddenField ID="hdn_messages" runat="server" />
        <asp:HiddenField ID="hdn_reminders" runat="server" />
        <asp:HiddenField ID="hdn_todolist" runat="server" />
        <asp:HiddenField ID="hdnoptions" runat="server" />
        <asp:HiddenField ID="hdnScrollPos" runat="server" />
    </form>
</body>
</HTML>
