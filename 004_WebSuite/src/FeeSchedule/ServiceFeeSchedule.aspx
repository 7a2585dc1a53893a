<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ServiceFeeSchedule.aspx.vb" Inherits="WebSuite.ServiceFeeSchedule"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Service Fee Schedule</title>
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
        <asp:ImageButton ID="cmdAddNewSFS" runat="server" AlternateText="AddNewSFS" />
        <asp:LinkButton ID="lnkAddNewSFS" runat="server">AddNewSFS</asp:LinkButton>
        <asp:ImageButton ID="cmdDeleteSFS" runat="server" AlternateText="DeleteSFS" />
        <asp:LinkButton ID="lnkDeleteSFS" runat="server">DeleteSFS</asp:LinkButton>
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
        <asp:LinkButton ID="lnkEmpProjFilters" runat="server">EmpProjFilters</asp:LinkButton>
        <asp:LinkButton ID="lnkActivityFilters" runat="server">ActivityFilters</asp:LinkButton>
        <asp:CheckBox ID="chkFilters" runat="server" AutoPostBack="True" />
        <asp:ImageButton ID="cmdAssign" runat="server" AlternateText="Assign" />
        <asp:LinkButton ID="LnkAssign" runat="server">LnkAssign</asp:LinkButton>
        <asp:Panel ID="pnlSchedule" runat="server" />
        <asp:Label ID="lblScheduleID" runat="server" />
        <asp:DropDownList ID="FSID" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblScheduleDesc" runat="server" />
        <asp:TextBox ID="TxtSFSName" runat="server" />
        <asp:Label ID="lblScheduleStatus" runat="server" />
        <asp:DropDownList ID="SFSStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList>
        <asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" />
        <asp:LinkButton ID="lnkPrevious" runat="server">Previous</asp:LinkButton>
        <asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" />
        <asp:LinkButton ID="lnkNext" runat="server">Next</asp:LinkButton>
        <asp:CheckBox ID="chkActiveSfs" runat="server" AutoPostBack="True" />
        <asp:DataGrid ID="SFSGrid" runat="server" AutoGenerateColumns="False" AllowSorting="True">
        <Columns>
            <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow">Edit</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="EmployeeID" HeaderText="EmployeeID" SortExpression="EmployeeID" />
            <asp:BoundColumn DataField="EGID" HeaderText="EGID" SortExpression="EGID" />
            <asp:BoundColumn DataField="ActivityID" HeaderText="ActivityID" SortExpression="ActivityID" />
            <asp:BoundColumn DataField="AGID" HeaderText="AGID" SortExpression="AGID" />
            <asp:BoundColumn DataField="FSBillRate" HeaderText="FSBillRate" SortExpression="FSBillRate" />
            <asp:BoundColumn DataField="FSBRMarkup" HeaderText="FSBRMarkup" SortExpression="FSBRMarkup" />
            <asp:BoundColumn DataField="FSCostRate" HeaderText="FSCostRate" SortExpression="FSCostRate" />
            <asp:BoundColumn DataField="FSDirectMulti" HeaderText="FSDirectMulti" SortExpression="FSDirectMulti" />
            <asp:BoundColumn DataField="FSOTMulti" HeaderText="FSOTMulti" SortExpression="FSOTMulti" />
            <asp:BoundColumn DataField="FSMinHours" HeaderText="FSMinHours" SortExpression="FSMinHours" />
            <asp:BoundColumn DataField="FSMemo" HeaderText="FSMemo" SortExpression="FSMemo" />
            <asp:BoundColumn DataField="FSCounter" HeaderText="FSCounter" SortExpression="FSCounter" />
            <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="Classification" HeaderText="Classification" SortExpression="Classification" />
            <asp:BoundColumn DataField="PriorityNumber" HeaderText="PriorityNumber" SortExpression="PriorityNumber" />
        </Columns>
</asp:DataGrid>
        <asp:Label ID="lblWarning" runat="server" />
        <asp:Panel ID="PanelAdEditSFSdetail" runat="server" />
        <asp:Label ID="LblEmp" runat="server" />
        <asp:TextBox ID="txtEmp" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgListEmp" runat="server" />
        <asp:Label ID="lblEGID" runat="server" />
        <asp:DropDownList ID="cboNewEmpGID" runat="server" />
        <asp:Label ID="lblActivity" runat="server" />
        <asp:TextBox ID="txtActivity" runat="server" AutoPostBack="True" />
        <asp:Image ID="ImgListActivity" runat="server" />
        <asp:Label ID="lblAGID" runat="server" />
        <asp:DropDownList ID="cboNewActivityGID" runat="server" />
        <asp:Label ID="lblBillRate" runat="server" />
        <asp:TextBox ID="txtNewBillRate" runat="server" />
        <asp:Label ID="lblBRMul" runat="server" />
        <asp:TextBox ID="txtNewBRMult" runat="server" />
        <asp:Label ID="lblCostRate" runat="server" />
        <asp:TextBox ID="txtNewCostRate" runat="server" />
        <asp:Label ID="lblCostRateMult" runat="server" />
        <asp:TextBox ID="txtNewCostRateMult" runat="server" />
        <asp:Label ID="lblOTMul" runat="server" />
        <asp:TextBox ID="txtNewOTMul" runat="server" />
        <asp:Label ID="lblMinHrs" runat="server" />
        <asp:TextBox ID="txtNewMinHrs" runat="server" />
        <asp:Label ID="lblMemo" runat="server" />
        <asp:TextBox ID="txtNewMemo" runat="server" />
        <asp:Label ID="lblPriority" runat="server" />
        <asp:DropDownList ID="ddPriorityNum" runat="server" />
        <asp:TextBox ID="txtAddComboItem" runat="server" />
        <asp:LinkButton ID="lnkShowCombo" runat="server">ShowCombo</asp:LinkButton>
        <asp:DropDownList ID="cmboClassification" runat="server" />
        <asp:Label ID="lblClassification" runat="server" />
        <asp:Label ID="lblRatesTitle" runat="server" />
        <asp:TextBox ID="TxtFSAssigned" runat="server" />
        <asp:ListBox ID="LstReports" runat="server" />
        <input type="hidden" id="Hidden1" name="Hidden1" value="0" />
    </form>
</body>
</HTML>
