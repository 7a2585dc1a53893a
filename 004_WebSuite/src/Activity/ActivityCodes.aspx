<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ActivityCodes.aspx.vb" Inherits="WebSuite.ActivityCodes"%>
<HTML>
<head runat="server" id="Head1">
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title>Activity Codes</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlactionstrip" runat="server" />
        <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
        <asp:TextBox ID="txtFind" runat="server" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="cmdAddNew" runat="server" AlternateText="AddNew" />
        <asp:LinkButton ID="lnkAddNew" runat="server">AddNew</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
        <asp:Label ID="Label11" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" />
        <asp:ImageButton ID="cmdChange" runat="server" AlternateText="Change" />
        <asp:LinkButton ID="lnkChange" runat="server">Change</asp:LinkButton>
        <asp:DataGrid ID="gridActivity" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
        <Columns>
            <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow">Edit</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="ActivityID" HeaderText="ActivityID" SortExpression="ActivityID" />
            <asp:BoundColumn DataField="ActivityCode" HeaderText="ActivityCode" SortExpression="ActivityCode" />
            <asp:BoundColumn DataField="ActivitySub" HeaderText="ActivitySub" SortExpression="ActivitySub" />
            <asp:BoundColumn DataField="DefaultGroupID" HeaderText="DefaultGroupID" SortExpression="DefaultGroupID" />
            <asp:BoundColumn DataField="ActivityDescription" HeaderText="ActivityDescription" SortExpression="ActivityDescription" />
            <asp:BoundColumn DataField="ActivityBillable" HeaderText="ActivityBillable" SortExpression="ActivityBillable" />
            <asp:BoundColumn DataField="Tax1_Rate" HeaderText="Tax1_Rate" SortExpression="Tax1_Rate" />
            <asp:BoundColumn DataField="Tax2_Rate" HeaderText="Tax2_Rate" SortExpression="Tax2_Rate" />
            <asp:BoundColumn DataField="Tax3_Rate" HeaderText="Tax3_Rate" SortExpression="Tax3_Rate" />
            <asp:BoundColumn DataField="AC_CostRate" HeaderText="AC_CostRate" SortExpression="AC_CostRate" />
            <asp:BoundColumn DataField="AC_BillRate" HeaderText="AC_BillRate" SortExpression="AC_BillRate" />
            <asp:BoundColumn DataField="IncomeAccountID" HeaderText="IncomeAccountID" SortExpression="IncomeAccountID" />
            <asp:BoundColumn DataField="ExpenseAccountID" HeaderText="ExpenseAccountID" SortExpression="ExpenseAccountID" />
            <asp:BoundColumn DataField="IsInActive" HeaderText="IsInActive" SortExpression="IsInActive" />
            <asp:BoundColumn DataField="Other1" HeaderText="Other1" SortExpression="Other1" />
            <asp:BoundColumn DataField="Other2" HeaderText="Other2" SortExpression="Other2" />
            <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
        </Columns>
</asp:DataGrid>
        <asp:Panel ID="pnlEditPanel" runat="server" />
        <asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" />
        <asp:LinkButton ID="lnkNext" runat="server">Next</asp:LinkButton>
        <asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" />
        <asp:LinkButton ID="lnkPrevious" runat="server">Previous</asp:LinkButton>
        <asp:Label ID="Label10" runat="server" />
        <asp:TextBox ID="txtactcode" runat="server" />
        <asp:Label ID="Label9" runat="server" />
        <asp:TextBox ID="txtactsub" runat="server" />
        <asp:Label ID="Label8" runat="server" />
        <asp:TextBox ID="txtactdesc" runat="server" />
        <asp:Label ID="Label7" runat="server" />
        <asp:Label ID="Label6" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:Label ID="lbtax1" runat="server" />
        <asp:Label ID="lbtax2" runat="server" />
        <asp:Label ID="lbtax3" runat="server" />
        <asp:TextBox ID="txtactrate3" runat="server" />
        <asp:TextBox ID="txtactcostrate" runat="server" />
        <asp:TextBox ID="txtactrat1" runat="server" />
        <asp:TextBox ID="txtactrat2" runat="server" />
        <asp:TextBox ID="txtactbillrate" runat="server" />
        <asp:TextBox ID="txtminhrs" runat="server" />
        <asp:TextBox ID="txtactmemo" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:TextBox ID="txtactotbillrate" runat="server" />
        <asp:Label ID="Label94" runat="server" />
        <asp:TextBox ID="txtActivityDefaultGroup" runat="server" />
        <asp:Image ID="imgLstDefaultGroup" runat="server" />
        <asp:Label ID="Label12" runat="server" />
        <asp:CheckBox ID="chkBillable" runat="server" />
        <asp:CheckBox ID="chkinactive" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:DropDownList ID="DDIncAccntID" runat="server" />
        <asp:DropDownList ID="DDExpnseAccntID" runat="server" />
        <asp:Label ID="Lbl1Other1" runat="server" />
        <asp:Label ID="Lbl1Other2" runat="server" />
        <asp:TextBox ID="TxtOther1" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:TextBox ID="TxtOther2" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:Label ID="Lbl1Other3" runat="server" />
        <asp:TextBox ID="TxtOther3" runat="server" style="top:0px;left:0px;width:150px;" />
        <img id="memoTimeStamp" runat="server" />
        <asp:Image ID="imgCustom1" runat="server" />
        <asp:Image ID="imgCustom2" runat="server" />
        <asp:Image ID="imgCustom3" runat="server" />
        <asp:Panel ID="pnlTB" runat="server" />
        <asp:ImageButton ID="cmdHelpEditPanel" runat="server" AlternateText="HelpEditPanel" />
        <asp:LinkButton ID="lnkHelpEditPanel" runat="server">HelpEditPanel</asp:LinkButton>
        <asp:ImageButton ID="cmdPrintEditPanel" runat="server" AlternateText="PrintEditPanel" />
        <asp:LinkButton ID="lnkPrintEditPanel" runat="server">PrintEditPanel</asp:LinkButton>
        <asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="LinkFile" />
        <asp:LinkButton ID="lnkAttachFiles" runat="server">AttachFiles</asp:LinkButton>
        <asp:ImageButton ID="cmdGroup" runat="server" AlternateText="Group" />
        <asp:LinkButton ID="lnkGroup" runat="server">Group</asp:LinkButton>
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" />
        <asp:LinkButton ID="lnkUpdate" runat="server">Update</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <asp:CheckBox ID="chkFilters" runat="server" />
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
        <asp:HiddenField ID="txtBufferState" runat="server" />
        <asp:Panel ID="PanelAlert" runat="server" />
        <asp:Label ID="lblTextDesc" runat="server" />
        <asp:Button ID="cmdPnlOk" runat="server" Text="PnlOk" />
        <asp:Button ID="cmdPnlCancel" runat="server" Text="PnlCancel" />
        <asp:HiddenField ID="currentDateString" runat="server" />
        <asp:HiddenField ID="hidSelectedRow" runat="server" />
    </form>
</body>
</HTML>
