<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ManualInvoice.aspx.vb" Inherits="WebSuite.ManualInvoice"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Manual Invoice</title>
</HEAD>
<body>
    <form id="Form2" method="post" runat="server">
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdProjJournal" runat="server" AlternateText="ProjJournal" />
        <asp:LinkButton id="lnkProjJournal" runat="server" Text="ProjJournal" />
        <asp:ImageButton id="cmdMemorize" runat="server" AlternateText="Memorize" />
        <asp:LinkButton id="lnkMemorize" runat="server" Text="Memorize" />
        <asp:LinkButton id="LnkBtnShowMoreCols" runat="server" Text="LnkBtnShowMoreCols" />
        <asp:ImageButton id="cmdTD" runat="server" AlternateText="TD" />
        <asp:LinkButton id="lnkTD" runat="server" Text="TD" />
        <asp:ImageButton id="cmdExpDetails" runat="server" AlternateText="ExpDetails" />
        <asp:LinkButton id="lnkExpDetails" runat="server" Text="ExpDetails" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:CheckBox id="chkFilters" runat="server" />
        <asp:TextBox id="txtProjectID" runat="server" AutoPostBack="True" />
        <asp:Label id="lblProjectID" runat="server" />
        <asp:LinkButton id="lnkdtPrev" runat="server" Text="dtPrev" />
        <asp:LinkButton id="lnkdtToday" runat="server" Text="dtToday" />
        <asp:LinkButton id="lnkdtNext" runat="server" Text="dtNext" />
        <asp:Label id="lblInvoiceDate" runat="server" />
        <asp:DropDownList id="ddday" runat="server" />
        <asp:DropDownList id="ddMonth" runat="server" />
        <asp:DropDownList id="ddYear" runat="server" />
        <asp:Label id="lblInvoiceNo" runat="server" />
        <asp:TextBox id="txtInv" runat="server" />
        <asp:Panel id="pnlMainLoad" runat="server" />
        <asp:Panel id="pnlLoadFrom" runat="server" />
        <asp:DropDownList id="ddBudget" runat="server" />
        <asp:DropDownList id="ddPrevInvoice" runat="server" />
        <asp:DropDownList id="ddEstimate" runat="server" />
        <asp:Label id="lblBudget" runat="server" />
        <asp:Label id="lblEstimate" runat="server" />
        <asp:Label id="lblPrevInvoiceNo" runat="server" />
        <asp:DropDownList id="ddBillingSchedule" runat="server" AutoPostBack="True" />
        <asp:Label id="lblBillingSchedule" runat="server" />
        <asp:Panel id="pnlLoadFromTE" runat="server" />
        <asp:DropDownList id="ddTEDayFrom" runat="server" />
        <asp:DropDownList id="ddTEMonthFrom" runat="server" />
        <asp:DropDownList id="ddTEYearFrom" runat="server" />
        <asp:DropDownList id="ddTEDayTo" runat="server" />
        <asp:DropDownList id="ddTEMonthTo" runat="server" />
        <asp:DropDownList id="ddTEYearTo" runat="server" />
        <asp:Label id="lblPeriodFrom" runat="server" />
        <asp:Label id="lblPeriodTo" runat="server" />
        <asp:LinkButton id="lnkTEFromPrev" runat="server" Text="TEFromPrev" />
        <asp:LinkButton id="lnkTEFromToday" runat="server" Text="TEFromToday" />
        <asp:LinkButton id="lnkTEFromNext" runat="server" Text="TEFromNext" />
        <asp:LinkButton id="lnkTEToPrev" runat="server" Text="TEToPrev" />
        <asp:LinkButton id="lnkTEToToday" runat="server" Text="TEToToday" />
        <asp:LinkButton id="lnkTEToNext" runat="server" Text="TEToNext" />
        <asp:CheckBox id="chkNonBilllableItems" runat="server" />
        <asp:CheckBox id="chkShowDates" runat="server" />
        <asp:ImageButton id="cmdRefreshTE" runat="server" AlternateText="RefreshTE" />
        <asp:LinkButton id="lnkRefreshTE" runat="server" Text="RefreshTE" />
        <asp:CheckBox id="chkGroupbyItem" runat="server" />
        <asp:DropDownList id="ddInvNum" runat="server" />
        <asp:Image id="imgListProjectID" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:TextBox id="txtExemptItemTax" runat="server" />
        <asp:LinkButton id="lnkProjFilters" runat="server" Text="ProjFilters" />
        <div id="dvGrdMI" runat="server"></div>
        <asp:DataGrid id="grdManualInv" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn HeaderText="Item"><ItemTemplate><asp:ImageButton ID="btnDel" runat="server" CommandName="Delete" AlternateText="Delete" /><asp:TextBox ID="txtNewItemID" runat="server" Text='<%# Eval("ManInvItemID") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:TextBox ID="txtNewDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Units"><ItemTemplate><asp:TextBox ID="txtNewUnits" runat="server" Text='<%# Eval("ItemUnits") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Rate"><ItemTemplate><asp:TextBox ID="txtNewRate" runat="server" Text='<%# Eval("ItemRate") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtNewAmount" runat="server" Text='<%# Eval("Amount") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="% Complete"><ItemTemplate><asp:TextBox ID="txtNewPercentComplete" runat="server" Text='<%# Eval("PercentComplete") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Tax %"><ItemTemplate><asp:TextBox ID="txtNewTaxPerc" runat="server" Text='<%# Eval("Taxpercent") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Total"><ItemTemplate><asp:TextBox ID="txtNewTotalAmt" runat="server" Text='<%# Eval("TotalAmt") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Income Account"><ItemTemplate><asp:DropDownList ID="DDIncAccntID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Expense Account"><ItemTemplate><asp:DropDownList ID="ddExpAccntID" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Expense"><ItemTemplate><asp:CheckBox ID="chkNewIsExpense" runat="server" Checked='<%# Eval("ExpFlag") IsNot DBNull.Value AndAlso Eval("ExpFlag") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn HeaderText="Tax Amount" DataField="TaxAmt" />
                <asp:BoundColumn HeaderText="Item Type" DataField="ManInvItemType" />
            </Columns>
        </asp:DataGrid>
        <asp:ImageButton id="cmdAddItem" runat="server" AlternateText="AddItem" />
        <asp:LinkButton id="lnkAddItem" runat="server" Text="AddItem" />
        <asp:Panel id="pnlMain" runat="server" />
        <asp:TextBox id="txtMET" runat="server" />
        <asp:TextBox id="txtMST" runat="server" />
        <asp:TextBox id="txtFixedFee" runat="server" />
        <asp:HiddenField id="otherfilters" runat="server" />
        <asp:HiddenField id="hdnContrilIdToFocus" runat="server" />
        <asp:Panel id="pnlToolBar" runat="server" />
        <asp:Label id="lblRows" runat="server" />
        <asp:DropDownList id="ddRows" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPreview" runat="server" AlternateText="Preview" />
        <asp:LinkButton id="lnkPreview" runat="server" Text="Preview" />
        <asp:ImageButton id="cmdProcess" runat="server" AlternateText="Process" />
        <asp:LinkButton id="lnkProcess" runat="server" Text="Process" />
        <asp:ImageButton id="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:TextBox id="lblsubtotal" runat="server" />
        <asp:Label id="Label15" runat="server" />
        <asp:Label id="Label14" runat="server" />
        <asp:Label id="Label13" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:TextBox id="txtExpAmt" runat="server" />
        <asp:TextBox id="txtServiceAmt" runat="server" />
        <asp:TextBox id="txtRetAva" runat="server" />
        <asp:TextBox id="txtClientRetainer" runat="server" />
        <asp:Label id="lblTax" runat="server" />
        <asp:TextBox id="lblTaxTot" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:TextBox id="mskMisc" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="mskDisc" runat="server" />
        <asp:TextBox id="mskRetainer" runat="server" />
        <asp:Label id="lblFixedFee" runat="server" />
        <asp:Label id="Label8" runat="server" />
        <asp:TextBox id="lblTotal" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:LinkButton id="lblPaidToday" runat="server" Text="lblPaidToday" />
        <asp:TextBox id="mskPaidToday" runat="server" />
        <asp:Label id="lblMET" runat="server" />
        <asp:Label id="lblMST" runat="server" />
        <asp:Label id="Label12" runat="server" />
        <asp:TextBox id="txtRetainage" runat="server" />
        <asp:TextBox id="lblBalDue" runat="server" />
        <asp:Label id="Label9" runat="server" />
        <asp:TextBox id="txtServiceTaxAmt" runat="server" />
        <asp:TextBox id="txtExpTaxAmt" runat="server" />
        <asp:Label id="Label18" runat="server" />
        <asp:TextBox id="TaxAmt" runat="server" />
        <asp:Panel id="conformationPanel" runat="server" Visible="False">
        <asp:Label id="lblconformationCap" runat="server" />
        <asp:Label id="lblconformationText" runat="server" />
        <asp:Button id="btnYes" runat="server" Text="Yes" />
        <asp:Button id="btnNo" runat="server" Text="No" />
        <asp:Button id="btnCancel" runat="server" Text="Cancel" />
        </asp:Panel>
        <asp:Panel id="pnlMemo" runat="server" />
        <asp:TextBox id="txtMemo" runat="server" />
        <asp:Label id="Label10" runat="server" />
        <asp:Image id="memoTimeStamp" runat="server" />
        <asp:Label id="lblBillTo" runat="server" />
        <asp:TextBox id="lblClient" runat="server" />
        <asp:HiddenField id="hdnScrollPos" runat="server" />
        <input type="hidden" id="hdnPostback" name="hdnPostback" value="0" />
    </form>
</body>
</HTML>
