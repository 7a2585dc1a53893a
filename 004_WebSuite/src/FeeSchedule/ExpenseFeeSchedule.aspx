<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ExpenseFeeSchedule.aspx.vb" Inherits="WebSuite.ExpenseFeeSchedule"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Expense Fee Schedule</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlCommands" runat="server" />
        <asp:TextBox ID="txtFind" runat="server" />
        <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="AttachFiles" />
        <asp:LinkButton ID="lnkAttachFiles" runat="server">AttachFiles</asp:LinkButton>
        <asp:ImageButton ID="cmdNewScheduleID" runat="server" AlternateText="NewScheduleID" />
        <asp:LinkButton ID="lnkNewScheduleID" runat="server">NewScheduleID</asp:LinkButton>
        <asp:ImageButton ID="cmdDelScheduleID" runat="server" AlternateText="DelScheduleID" />
        <asp:LinkButton ID="lnkdelsched" runat="server">delsched</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" />
        <asp:LinkButton ID="lnkUpdate" runat="server">Update</asp:LinkButton>
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
        <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" />
        <asp:LinkButton ID="lnkDelete" runat="server">Delete</asp:LinkButton>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
        <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
        <asp:LinkButton ID="lnkEmpProjFilters" runat="server">EmpProjFilters</asp:LinkButton>
        <asp:LinkButton ID="lnkExpensFilters" runat="server">ExpensFilters</asp:LinkButton>
        <asp:ImageButton ID="cmdAssign" runat="server" AlternateText="Assign" />
        <asp:LinkButton ID="LnkAssign" runat="server">LnkAssign</asp:LinkButton>
        <asp:Panel ID="pnlSchedule" runat="server" />
        <asp:Label ID="lblShID" runat="server" />
        <asp:DropDownList ID="ddScheduleID" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblDesc" runat="server" />
        <asp:TextBox ID="txtDescription" runat="server" />
        <asp:Label ID="lblstatus" runat="server" />
        <asp:DropDownList ID="ddStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
        <asp:DataGrid ID="grdExpenseFeeSchedule" runat="server" AutoGenerateColumns="False" AllowSorting="True">
        <Columns>
            <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow">Edit</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="EmployeeID" HeaderText="EmployeeID" SortExpression="EmployeeID" />
            <asp:BoundColumn DataField="EGID" HeaderText="EGID" SortExpression="EGID" />
            <asp:BoundColumn DataField="ExpID" HeaderText="ExpID" SortExpression="ExpID" />
            <asp:BoundColumn DataField="XGID" HeaderText="XGID" SortExpression="XGID" />
            <asp:BoundColumn DataField="ExpCost" HeaderText="ExpCost" SortExpression="ExpCost" />
            <asp:BoundColumn DataField="FSExpMarkup" HeaderText="FSExpMarkup" SortExpression="FSExpMarkup" />
            <asp:BoundColumn DataField="Tax1_Rate" HeaderText="Tax1_Rate" SortExpression="Tax1_Rate" />
            <asp:BoundColumn DataField="Tax2_Rate" HeaderText="Tax2_Rate" SortExpression="Tax2_Rate" />
            <asp:BoundColumn DataField="Amount" HeaderText="Amount" SortExpression="Amount" />
            <asp:BoundColumn DataField="Tax3_Rate" HeaderText="Tax3_Rate" SortExpression="Tax3_Rate" />
            <asp:BoundColumn DataField="Reimbursable" HeaderText="Reimbursable" SortExpression="Reimbursable" />
            <asp:BoundColumn DataField="FSCounter" HeaderText="FSCounter" SortExpression="FSCounter" />
            <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="PriorityNumber" HeaderText="PriorityNumber" SortExpression="PriorityNumber" />
            <asp:BoundColumn DataField="Classification" HeaderText="Classification" SortExpression="Classification" />
        </Columns>
</asp:DataGrid>
        <asp:Panel ID="Panel1" runat="server" />
        <asp:Label ID="Label10" runat="server" />
        <asp:TextBox ID="txtEmp" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgListEmp" runat="server" />
        <asp:Label ID="Label11" runat="server" />
        <asp:DropDownList ID="ddEGID" runat="server" />
        <asp:Label ID="Label12" runat="server" />
        <asp:TextBox ID="txtExp" runat="server" />
        <asp:Image ID="ImgListExpense" runat="server" />
        <asp:Label ID="Label13" runat="server" />
        <asp:DropDownList ID="ddXGID" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="txtMarkup" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:TextBox ID="txtcost" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:TextBox ID="txttax1" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:TextBox ID="txttax2" runat="server" />
        <asp:Label ID="Label6" runat="server" />
        <asp:TextBox ID="txttax3" runat="server" />
        <asp:CheckBox ID="chkReimb" runat="server" />
        <asp:DropDownList ID="cmboClassification" runat="server" />
        <asp:Label ID="lblClassification" runat="server" />
        <asp:TextBox ID="txtAddComboItem" runat="server" />
        <asp:LinkButton ID="lnkShowCombo" runat="server">ShowCombo</asp:LinkButton>
        <asp:DropDownList ID="ddPriorityNum" runat="server" />
        <asp:Label ID="lblPriority" runat="server" />
        <asp:TextBox ID="TxtFSAssigned" runat="server" />
        <asp:Label ID="lblWarning" runat="server" />
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
    </form>
</body>
</HTML>
