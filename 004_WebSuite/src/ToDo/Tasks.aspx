<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Tasks.aspx.vb" Inherits="WebSuite.ProjectCenter_frmprojectcenterTasks"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Tasks</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField id="currentDateString" runat="server" />
        <asp:HiddenField id="hdnIsExistingTaskGUID" runat="server" />
        <asp:HiddenField id="hdnCloneFromGuid" runat="server" />
        <asp:Panel id="pnlTB" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" />
        <asp:ImageButton id="cmdClone" runat="server" />
        <asp:LinkButton id="lnkClone" runat="server" />
        <asp:ImageButton id="cmdUpdate" runat="server" />
        <asp:LinkButton id="lnkUpdate" runat="server" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" />
        <asp:ImageButton id="cmdReturn" runat="server" />
        <asp:LinkButton id="lnkReturn" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:CheckBox id="chkActiveOnly" runat="server" />
        <asp:LinkButton id="lnkPrintToDoEntrType" runat="server" />
        <asp:LinkButton id="lnkPrintToDoPriority" runat="server" />
        <asp:DataGrid id="gridToDoLists" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Edit" />
                <asp:BoundColumn DataField="ToDoID" Visible="False" />
                <asp:BoundColumn DataField="EntryType" HeaderText="Type" SortExpression="EntryType" />
                <asp:BoundColumn DataField="LinkedRecordID" HeaderText="Record" SortExpression="LinkedRecordID" />
                <asp:BoundColumn DataField="Subject" HeaderText="Task" SortExpression="Subject" />
                <asp:BoundColumn DataField="AssignedTo" HeaderText="Assigned To" SortExpression="AssignedTo" />
                <asp:BoundColumn DataField="Priority" HeaderText="Priority" SortExpression="Priority" />
                <asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
                <asp:BoundColumn DataField="StartDate" HeaderText="Start" SortExpression="StartDate" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="EndDate" HeaderText="Due" SortExpression="EndDate" DataFormatString="{0:d}" />
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton id="imgDeleteButton" runat="server" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:Panel id="PnlNewTask" runat="server"></asp:Panel>
        <asp:Label id="lblSubject" runat="server" />
        <asp:TextBox id="txtSubject" runat="server" />
        <asp:Label id="lblAssignedTo" runat="server" />
        <asp:TextBox id="txtAssignedTo" runat="server" />
        <asp:Image id="imgList" runat="server" />
        <asp:Label id="lblStatus" runat="server" />
        <asp:DropDownList id="cmbStatus" runat="server" />
        <asp:Label id="lblPriority" runat="server" />
        <asp:DropDownList id="cmbPriority" runat="server" DataTextField="Name" DataValueField="Value" />
        <asp:Label id="lblViewTasksBy" runat="server" />
        <asp:DropDownList id="ddViewTasksBy" runat="server" />
        <asp:Label id="lblSelectExisting" runat="server" />
        <asp:TextBox id="txtSelectExisting" runat="server" />
        <asp:Label id="lblComplete" runat="server" />
        <asp:TextBox id="txtCompletePercent" runat="server" />
        <asp:Label id="lblEntryType" runat="server" />
        <asp:DropDownList id="cmbEntryType" runat="server"><asp:ListItem Value="0">Employee</asp:ListItem><asp:ListItem Value="1">Vendor</asp:ListItem><asp:ListItem Value="2">Client</asp:ListItem><asp:ListItem Value="3">Project</asp:ListItem></asp:DropDownList>
        <asp:Label id="lblDates" runat="server" />
        <asp:Label id="lblStart" runat="server" />
        <asp:TextBox id="dtpStartDate" runat="server" />
        <asp:Label id="lblEnd" runat="server" />
        <asp:TextBox id="dtpEndDate" runat="server" />
        <asp:Label id="lblCompleted" runat="server" />
        <asp:TextBox id="dtpDateCompleted" runat="server" />
        <asp:Label id="lblRemindOn" runat="server" />
        <asp:TextBox id="dtpRemindOn" runat="server" />
        <asp:Label id="lblMemo" runat="server" />
        <asp:TextBox id="txtMemo" runat="server" />
        <div id="txtMsg" runat="server"></div>
    </form>
</body>
</HTML>
