<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Statements.aspx.vb" Inherits="WebSuite.Billing_Statements"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Statements</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:ScriptManager id="ScriptManager1" runat="server" />
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdEmail" runat="server" AlternateText="Email" />
        <asp:LinkButton id="lnkEmail" runat="server" Text="Email" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="cmdClient" runat="server" AlternateText="Client" />
        <asp:LinkButton id="lnkClient" runat="server" Text="Client" />
        <asp:ImageButton id="cmdClientManager" runat="server" AlternateText="ClientManager" />
        <asp:LinkButton id="lnkClientManager" runat="server" Text="ClientManager" />
        <asp:ImageButton id="cmdSWPreview" runat="server" AlternateText="SWPreview" />
        <asp:LinkButton id="lnkSWPreview" runat="server" Text="SWPreview" />
        <asp:ImageButton id="cmdOther" runat="server" AlternateText="Other" />
        <asp:LinkButton id="lnkOther" runat="server" Text="Other" />
        <asp:UpdatePanel id="UpdatePanel" runat="server"><ContentTemplate></ContentTemplate></asp:UpdatePanel>
        <asp:Panel id="Panel2" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:RadioButtonList id="InvoiceDateFilters" runat="server" AutoPostBack="True"><asp:ListItem Selected="True">All invoices</asp:ListItem><asp:ListItem>Invoices as of</asp:ListItem><asp:ListItem>Invoices dated from</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="cmbStatDate" runat="server" />
        <asp:DropDownList id="cmbDateShortCuts" runat="server" AutoPostBack="True"><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Today</asp:ListItem><asp:ListItem>Yesterday</asp:ListItem><asp:ListItem>This Week</asp:ListItem><asp:ListItem>Last Week</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>Month To Date</asp:ListItem><asp:ListItem>This Quarter</asp:ListItem><asp:ListItem>Last Quarter</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>Last Year</asp:ListItem><asp:ListItem>Year To Date</asp:ListItem><asp:ListItem>All</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:Label id="lblFROM" runat="server" />
        <asp:TextBox id="dateFrom1" runat="server" />
        <asp:Label id="lblTO" runat="server" />
        <asp:TextBox id="dateTo1" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:CheckBox id="chkExclude" runat="server" />
        <asp:DropDownList id="cmbDateShortCuts1" runat="server" AutoPostBack="True"><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Today</asp:ListItem><asp:ListItem>Yesterday</asp:ListItem><asp:ListItem>This Week</asp:ListItem><asp:ListItem>Last Week</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>Month To Date</asp:ListItem><asp:ListItem>This Quarter</asp:ListItem><asp:ListItem>Last Quarter</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>Last Year</asp:ListItem><asp:ListItem>Year To Date</asp:ListItem><asp:ListItem>All</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:Label id="lblFROM_EX" runat="server" />
        <asp:TextBox id="dateFrom_EX" runat="server" />
        <asp:Label id="lblTO_EX" runat="server" />
        <asp:TextBox id="dateTo_EX" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:RadioButtonList id="StatementType" runat="server" AutoPostBack="True"><asp:ListItem Selected="True">Client statement</asp:ListItem><asp:ListItem>Project statement</asp:ListItem><asp:ListItem>Custom statement</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="cmbTemplates" runat="server" />
        <asp:ImageButton id="imgbtnStatementTypes" runat="server" AlternateText="imgbtnStatementTypes" />
        <asp:Image id="cmdBrowseReports" runat="server" />
        <asp:Panel id="PnlStatementType" runat="server" />
        <div id="DivStatementType" runat="server"></div>
        <asp:DataGrid id="gridStatementTypes" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Select" />
                <asp:BoundColumn DataField="FriendlyName" HeaderText="Statement" />
                <asp:BoundColumn DataField="FileName" Visible="False" />
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="PanelTabs" runat="server" />
        <asp:Panel id="pnlBasic" runat="server" />
        <asp:LinkButton id="btnBasic" runat="server" Text="Basic" />
        <asp:Panel id="pnlGroups" runat="server" />
        <asp:LinkButton id="btnGroups" runat="server" Text="Groups" />
        <asp:RadioButtonList id="Basic_AllClients" runat="server" AutoPostBack="True"><asp:ListItem Selected="True">All Clients</asp:ListItem><asp:ListItem>Selected Clients</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txtDiscrete1" runat="server" />
        <asp:ImageButton id="imgtxtDiscrete1" runat="server" AlternateText="imgtxtDiscrete1" />
        <asp:RadioButtonList id="Basic_AllProjects" runat="server" AutoPostBack="True"><asp:ListItem Selected="True">All Projects</asp:ListItem><asp:ListItem>Selected Projects</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txtDiscrete2" runat="server" />
        <asp:ImageButton id="imgtxtDiscrete2" runat="server" AlternateText="imgtxtDiscrete2" />
        <asp:RadioButtonList id="Basic_AllManagers" runat="server" AutoPostBack="True"><asp:ListItem Selected="True">All Managers</asp:ListItem><asp:ListItem>Selected Managers</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txtDiscrete3" runat="server" />
        <asp:ImageButton id="imgtxtDiscrete3" runat="server" AlternateText="imgtxtDiscrete3" />
        <asp:RadioButtonList id="Groups_AllClients" runat="server" AutoPostBack="True"><asp:ListItem Selected="True">All Clients</asp:ListItem><asp:ListItem>Selected Clients</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txtDiscrete4" runat="server" />
        <asp:ImageButton id="imgtxtDiscrete4" runat="server" AlternateText="imgtxtDiscrete4" />
        <asp:RadioButtonList id="Groups_AllProjects" runat="server" AutoPostBack="True"><asp:ListItem Selected="True">All Projects</asp:ListItem><asp:ListItem>Selected Projects</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txtDiscrete5" runat="server" />
        <asp:ImageButton id="imgtxtDiscrete5" runat="server" AlternateText="imgtxtDiscrete5" />
        <asp:CheckBox id="chkBalanceCheck" runat="server" />
        <asp:TextBox id="txtBalance" runat="server" />
        <asp:CheckBox id="ChkActiveClients" runat="server" />
        <asp:CheckBox id="ChkActiveProjects" runat="server" />
        <asp:CheckBox id="chkAging" runat="server" />
        <asp:TextBox id="txtAging" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:CheckBox id="ChkInActiveClients" runat="server" />
        <asp:CheckBox id="ChkInActiveProjects" runat="server" />
        <asp:TextBox id="txtMessageonStatement" runat="server" />
        <asp:Panel id="PnlStatementType_PC" runat="server" />
        <div id="DivPnlStatementType_PC" runat="server"></div>
        <asp:DataGrid id="gridStatements_PC" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:TemplateColumn><ItemTemplate> <asp:CheckBox id="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField id="hdn_Reportname" runat="server" />
        <asp:HiddenField id="otherfilters" runat="server" />
        <asp:HiddenField id="advancedfilters" runat="server" />
        <asp:HiddenField id="messageOnStatement" runat="server" />
        <asp:HiddenField id="postback" runat="server" />
        <asp:HiddenField id="imgSender" runat="server" />
        <asp:HiddenField id="currentDateString" runat="server" />
        <asp:HiddenField id="hdnOnmouseout" runat="server" />
    </form>
</body>
</HTML>
