<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ToDo_TasksNew.aspx.vb" Inherits="WebSuite.ToDo_TasksNew"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Task</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField id="currentDateString" runat="server" />
        <asp:HiddenField id="hdnIsExistingGUID" runat="server" />
        <asp:HiddenField id="hdnCloneFromGuid" runat="server" />
        <asp:Panel id="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdClone" runat="server" />
        <asp:LinkButton id="lnkClone" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="NewTask" runat="server"></asp:Panel>
        <asp:Label id="lblSubject" runat="server" />
        <asp:TextBox id="txtSubject" runat="server" />
        <asp:Label id="lblAssignedTo" runat="server" />
        <asp:TextBox id="txtAssignedTo" runat="server" />
        <asp:Image id="imgList" runat="server" />
        <asp:Label id="lblStatus" runat="server" />
        <asp:DropDownList id="cmbStatus" runat="server" />
        <asp:Label id="lblPriority" runat="server" />
        <asp:DropDownList id="cmbPriority" runat="server" DataTextField="Name" DataValueField="Value" />
        <div id="ExistingTasks" runat="server"></div>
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
    </form>
</body>
</HTML>
