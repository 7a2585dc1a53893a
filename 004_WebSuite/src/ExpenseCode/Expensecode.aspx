<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ExpenseCodes.aspx.vb" Inherits="WebSuite.ExpenseCodes"%>
<HTML>
<head runat="server" id="Head1">
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title>Expense Codes</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:TextBox ID="txtFind" runat="server" />
        <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
        <asp:Label ID="Label11" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
        <asp:ImageButton ID="cmdChange" runat="server" AlternateText="Change" />
        <asp:LinkButton ID="lnkChange" runat="server">Change</asp:LinkButton>
        <asp:Label ID="Label4" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:Label ID="Label94" runat="server" />
        <asp:Image ID="imgLstDefaultGroup" runat="server" />
        <asp:Label ID="Label9" runat="server" />
        <asp:DropDownList ID="ddExpenseType" runat="server" AutoPostBack="True"><asp:ListItem Value="0">Other Charge Item</asp:ListItem><asp:ListItem Value="1">Inventory</asp:ListItem><asp:ListItem Value="2">Non-Inventory</asp:ListItem></asp:DropDownList>
        <asp:Label ID="Label2" runat="server" />
        <asp:DropDownList ID="DDIncAccntID" runat="server" />
        <asp:Label ID="Label8" runat="server" />
        <asp:DropDownList ID="DDExpnseAccntID" runat="server" />
        <asp:Label ID="Lbl1Other1" runat="server" />
        <asp:Label ID="Lbl1Other2" runat="server" />
        <asp:Label ID="Lbl1Other3" runat="server" />
        <asp:Label ID="lblMemo" runat="server" />
        <img id="memoTimeStamp" runat="server" />
        <asp:Label ID="Label6" runat="server" />
        <asp:Label ID="Label7" runat="server" />
        <asp:Label ID="lblExpCodeTax1" runat="server" />
        <asp:Label ID="lblExpCodeTax2" runat="server" />
        <asp:Label ID="lblExpCodeTax3" runat="server" />
        <asp:Label ID="lblExpPurchaseTax" runat="server" />
        <asp:LinkButton ID="lnkHelpEditPanel" runat="server">HelpEditPanel</asp:LinkButton>
        <asp:ImageButton ID="cmdPrintEditPanel" runat="server" AlternateText="PrintEditPanel" />
        <asp:LinkButton ID="lnkPrintEditPanel" runat="server">PrintEditPanel</asp:LinkButton>
        <asp:Panel ID="PanelAlert" runat="server" />
        <asp:Label ID="lblTextDesc" runat="server" />
        <asp:Button ID="cmdPnlOk" runat="server" Text="PnlOk" />
        <asp:Button ID="cmdPnlCancel" runat="server" Text="PnlCancel" />
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
        <asp:HiddenField ID="currentDateString" runat="server" />
        <asp:HiddenField ID="hidSelectedRow" runat="server" />
        <asp:HiddenField ID="hdnScrollPos" runat="server" />
        <asp:Panel ID="pnlTB" runat="server" />
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
        <asp:CheckBox ID="chk_Status" runat="server" AutoPostBack="True" />
        <asp:DataGrid ID="gridExp" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True">
        <Columns>
            <asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select">Edit</asp:LinkButton></ItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="ExpID" HeaderText="ExpID" SortExpression="ExpID" />
            <asp:BoundColumn DataField="ExpCode" HeaderText="ExpCode" SortExpression="ExpCode" />
            <asp:BoundColumn DataField="ExpSub" HeaderText="ExpSub" SortExpression="ExpSub" />
            <asp:BoundColumn DataField="DefaultGroupID" HeaderText="DefaultGroupID" SortExpression="DefaultGroupID" />
            <asp:BoundColumn DataField="ExpDescription" HeaderText="ExpDescription" SortExpression="ExpDescription" />
            <asp:BoundColumn DataField="ExpCost" HeaderText="ExpCost" SortExpression="ExpCost" />
            <asp:BoundColumn DataField="ExpMarkup" HeaderText="ExpMarkup" SortExpression="ExpMarkup" />
            <asp:BoundColumn DataField="ExpBillable" HeaderText="ExpBillable" SortExpression="ExpBillable" />
            <asp:BoundColumn DataField="Tax1_Rate" HeaderText="Tax1_Rate" SortExpression="Tax1_Rate" />
            <asp:BoundColumn DataField="Tax2_Rate" HeaderText="Tax2_Rate" SortExpression="Tax2_Rate" />
            <asp:BoundColumn DataField="Tax3_Rate" HeaderText="Tax3_Rate" SortExpression="Tax3_Rate" />
            <asp:BoundColumn DataField="Reimbursable" HeaderText="Reimbursable" SortExpression="Reimbursable" />
            <asp:BoundColumn DataField="IsProduct" HeaderText="IsProduct" SortExpression="IsProduct" />
            <asp:BoundColumn DataField="IsInActive" HeaderText="IsInActive" SortExpression="IsInActive" />
            <asp:BoundColumn DataField="ExpType" HeaderText="ExpType" SortExpression="ExpType" />
            <asp:BoundColumn DataField="IncomeAccountID" HeaderText="IncomeAccountID" SortExpression="IncomeAccountID" />
            <asp:BoundColumn DataField="ExpenseAccountID" HeaderText="ExpenseAccountID" SortExpression="ExpenseAccountID" />
            <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
        </Columns>
</asp:DataGrid>
        <asp:Panel ID="pnlDataEntry" runat="server" />
        <asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" />
        <asp:LinkButton ID="lnkNext" runat="server">Next</asp:LinkButton>
        <asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" />
        <asp:LinkButton ID="lnkPrevious" runat="server">Previous</asp:LinkButton>
        <asp:TextBox ID="txtExpCost" runat="server" />
        <asp:TextBox ID="txtExpSub" runat="server" />
        <asp:TextBox ID="txtExpDesc" runat="server" />
        <asp:TextBox ID="txtExpenseDefaultGroup" runat="server" />
        <asp:TextBox ID="TxtOther1" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:TextBox ID="TxtOther2" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:TextBox ID="TxtOther3" runat="server" style="top:0px;left:0px;width:150px;" />
        <asp:TextBox ID="txtExpMemo" runat="server" />
        <asp:TextBox ID="txtExpCode" runat="server" />
        <asp:TextBox ID="txtExpMark" runat="server" />
        <asp:TextBox ID="txtExpTax1" runat="server" />
        <asp:TextBox ID="txtExpTax2" runat="server" />
        <asp:TextBox ID="txtExpTax3" runat="server" />
        <asp:TextBox ID="txtExpPurchaseTax" runat="server" />
        <asp:CheckBox ID="chkExpProd" runat="server" />
        <asp:CheckBox ID="chkExpInActive" runat="server" />
        <asp:CheckBox ID="chkExpRem" runat="server" />
        <asp:CheckBox ID="chkExpBillable" runat="server" />
        <asp:TextBox ID="txtExpID" runat="server" />
        <asp:Panel ID="pnlTBNew" runat="server" />
        <asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="LinkFile" />
        <asp:LinkButton ID="lnkAttachFiles" runat="server">AttachFiles</asp:LinkButton>
        <asp:ImageButton ID="cmdGroup" runat="server" AlternateText="Group" />
        <asp:LinkButton ID="lnkGroup" runat="server">Group</asp:LinkButton>
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" />
        <asp:LinkButton ID="lnkUpdate" runat="server">Update</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmdAddNew" runat="server" AlternateText="AddNew" />
        <asp:LinkButton ID="lnkAddNew" runat="server">AddNew</asp:LinkButton>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <asp:Image ID="imgCover" runat="server" />
    </form>
</body>
</HTML>
