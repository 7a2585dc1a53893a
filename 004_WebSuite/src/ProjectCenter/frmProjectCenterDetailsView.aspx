<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmProjectCenterDetailsView.aspx.vb" Inherits="WebSuite.ProjectCenter_frmProjectCenterDetailsView"%>
<%@ Register TagPrefix="asp" Namespace="System.Web.UI.DataVisualization.Charting" Assembly="WebSuite" %>
<HTML>
<HEAD>
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title>Project Center</title>
    <script type="text/javascript">
        // stores the memo through the page's Updatememo method
        function saveMemo() {
            var x = new XMLHttpRequest();
            x.open('POST', 'frmProjectCenterDetailsView.aspx/Updatememo', true);
            x.setRequestHeader('Content-Type', 'application/json; charset=utf-8');
            x.send(JSON.stringify({ projID: document.getElementById('hdnprojid').value, txtmemo: document.getElementById('txtMemo').value }));
            return false;
        }
    </script>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:TextBox ID="lblTotalAmtOwed" runat="server" />
        <asp:ImageButton ID="btnPrint" runat="server" AlternateText="btnPrint" />
        <asp:LinkButton ID="Linkbutton1" runat="server">Linkbutton1</asp:LinkButton>
        <asp:Label ID="Label74" runat="server" />
        <asp:TextBox ID="lblCliRetainerAvl" runat="server" />
        <asp:CheckBox ID="chkCumulativeData" runat="server" AutoPostBack="True" />
        <asp:TextBox ID="lblBillAmt" runat="server" />
        <asp:Label ID="lblHeaderBilled" runat="server" />
        <asp:Label ID="Label122" runat="server" />
        <asp:Label ID="Label121" runat="server" />
        <asp:Label ID="Label120" runat="server" />
        <asp:Label ID="Label47" runat="server" />
        <asp:TextBox ID="lblTotAmtBilled" runat="server" />
        <asp:Label ID="l2" runat="server" />
        <asp:Label ID="l1" runat="server" />
        <asp:Label ID="l0" runat="server" />
        <asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server">lnkRefresh</asp:LinkButton>
        <asp:Panel ID="pnlGeneralTab" runat="server"></asp:Panel>
        <asp:Label ID="lblComparisonType" runat="server" />
        <asp:Label ID="lbl_cost" runat="server" />
        <asp:Label ID="Label4" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:Label ID="lblComparisonType_Cost" runat="server" />
        <asp:Label ID="Lbl_SPENT" runat="server" />
        <asp:Label ID="Lbl_Remaining" runat="server" />
        <asp:Label ID="lblCompServiceAmount" runat="server" />
        <asp:Label ID="lblServiceSpentAmount" runat="server" />
        <asp:Label ID="lblServiceRemainingAmount" runat="server" />
        <asp:Label ID="lblCompExpenseAmount" runat="server" />
        <asp:Label ID="lblExpenseSpentAmount" runat="server" />
        <asp:Label ID="lblExpenseRemainingAmount" runat="server" />
        <asp:Label ID="lblCompTotalAmount" runat="server" />
        <asp:Label ID="lblTotalSpentAmount" runat="server" />
        <asp:Label ID="lblTotalRemainingAmount" runat="server" />
        <asp:Label ID="lbl_Hours" runat="server" />
        <asp:Label ID="lblComparisonType_Hours" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:Label ID="Label7" runat="server" />
        <asp:Label ID="lblComparisonHours" runat="server" />
        <asp:Label ID="lblSpentHours" runat="server" />
        <asp:Label ID="lblRemainingHours" runat="server" />
        <asp:CheckBox ID="chkCumulateOverView" runat="server" AutoPostBack="True" />
        <asp:DropDownList ID="ddl_type" runat="server" AutoPostBack="True"><asp:ListItem>Budget Comparison</asp:ListItem><asp:ListItem>Contract Comparison</asp:ListItem></asp:DropDownList>
        <asp:ImageButton ID="cmdRefreshAmt" runat="server" AlternateText="cmdRefreshAmt" />
        <asp:ImageButton ID="btnPrintbugeted" runat="server" AlternateText="btnPrintbugeted" />
        <asp:Table ID="Table1" runat="server" />
        <asp:Chart ID="cht_ProfitAnalysis" runat="server" />
        <asp:Chart ID="cht_BillabilityAnalysis" runat="server" />
        <asp:Table ID="Table2" runat="server" />
        <asp:Chart ID="cht_EVGridProjects" runat="server" />
        <asp:Chart ID="cht_Efficiency" runat="server" />
        <asp:Table ID="Table3" runat="server" />
        <asp:Chart ID="cht_TimeLine" runat="server" />
        <asp:Panel ID="pnlHistory" runat="server"></asp:Panel>
        <iframe id="ifProjectHistory" runat="server"></iframe>
        <div id="Advancedmemo">
        <img id="memoTimeStamp" runat="server" />
        <asp:LinkButton ID="lnkSaveMemo" runat="server" OnClientClick="return saveMemo();">lnkSaveMemo</asp:LinkButton>
        <asp:LinkButton ID="Lnkcleartxtmemo" runat="server">Lnkcleartxtmemo</asp:LinkButton>
        <asp:TextBox ID="txtMemo" runat="server" />
        </div>
        <asp:HiddenField ID="hdnGetClientSFSnEFSConfirm" runat="server" />
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
        <asp:HiddenField ID="hiddenProPercentComp" runat="server" />
        <asp:HiddenField ID="txtBufferState" runat="server" />
        <asp:HiddenField ID="txtClientAjax" runat="server" />
        <asp:TextBox ID="HiddenField1" runat="server" />
        <asp:TextBox ID="txtpnl" runat="server" />
        <asp:TextBox ID="txtTemp" runat="server" />
        <asp:HiddenField ID="hdnSetFocus" runat="server" />
        <asp:HiddenField ID="hdnPrjPhasesStatusChange" runat="server" />
        <asp:HiddenField ID="hdnContractAmountChanged" runat="server" />
        <asp:HiddenField ID="hdnPrjPhasesCustomInvoicenoChange" runat="server" />
        <asp:HiddenField ID="currentDateString" runat="server" />
        <asp:HiddenField ID="hdnPrevContractAmtValue" runat="server" />
        <asp:HiddenField ID="hdnContAmtChangeForPhases" runat="server" />
        <asp:HiddenField ID="hdnContractAmountPhaseChanged" runat="server" />
        <asp:HiddenField ID="otherfilters" runat="server" />
        <asp:HiddenField ID="postback" runat="server" />
        <asp:ImageButton ID="ImageButton1" runat="server" AlternateText="ImageButton1" />
        <asp:LinkButton ID="lnk_return" runat="server">lnk_return</asp:LinkButton>
        <asp:Panel ID="pnlTab" runat="server"></asp:Panel>
        <asp:Panel ID="btnOverview" runat="server">Overview</asp:Panel>
        <asp:Panel ID="btnTimeexpense" runat="server">Time and Expense</asp:Panel>
        <asp:Panel ID="btnJournal" runat="server">Journal</asp:Panel>
        <asp:Panel ID="btndocs_files" runat="server">Documents</asp:Panel>
        <asp:LinkButton ID="Lnk_assign" runat="server">Lnk_assign</asp:LinkButton>
        <asp:LinkButton ID="lnkAllocate" runat="server">lnkAllocate</asp:LinkButton>
        <asp:Panel ID="btnAccount" runat="server">Account</asp:Panel>
        <asp:LinkButton ID="lnkProjHistory" runat="server">lnkProjHistory</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="Lnkclose" runat="server">Lnkclose</asp:LinkButton>
        <asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="cmdPrevious" />
        <asp:LinkButton ID="lnkPrevious" runat="server">lnkPrevious</asp:LinkButton>
        <asp:ImageButton ID="cmdNext" runat="server" AlternateText="cmdNext" />
        <asp:LinkButton ID="lnkNext" runat="server">lnkNext</asp:LinkButton>
        <asp:Panel ID="pnlAccountTab" runat="server"></asp:Panel>
        <asp:Label ID="lblTotalSpent" runat="server" />
        <asp:TextBox ID="txtTotalSpent" runat="server" />
        <asp:Label ID="Label48" runat="server" />
        <asp:TextBox ID="lblGrossBilled" runat="server" />
        <asp:Label ID="Label49" runat="server" />
        <asp:Label ID="Label50" runat="server" />
        <asp:TextBox ID="lblEarnedValue" runat="server" />
        <asp:Label ID="Label52" runat="server" />
        <asp:TextBox ID="lblEarnedValuePercent" runat="server" />
        <asp:TextBox ID="lblExtraServicesBilled" runat="server" />
        <asp:TextBox ID="lblTotalUnBilled" runat="server" />
        <asp:TextBox ID="lblTotalExpUnBilled" runat="server" />
        <asp:TextBox ID="lblExtraExpUnBilled" runat="server" />
        <asp:TextBox ID="lblExpUnBilled" runat="server" />
        <asp:TextBox ID="lblTotalServicesUnBilled" runat="server" />
        <asp:TextBox ID="lblExtraServicesUnBilled" runat="server" />
        <asp:TextBox ID="lblServicesUnBilled" runat="server" />
        <asp:TextBox ID="lblServiceAmtBilledToDt" runat="server" />
        <asp:Label ID="Label53" runat="server" />
        <asp:Label ID="Label54" runat="server" />
        <asp:Label ID="Label55" runat="server" />
        <asp:Label ID="Label56" runat="server" />
        <asp:Label ID="Label57" runat="server" />
        <asp:Label ID="Label58" runat="server" />
        <asp:Label ID="Label59" runat="server" />
        <asp:Label ID="Label60" runat="server" />
        <asp:TextBox ID="lblNetLaborCost" runat="server" />
        <asp:TextBox ID="lblExtraLaborCost" runat="server" />
        <asp:TextBox ID="lblTotLbrCostAmt" runat="server" />
        <asp:TextBox ID="lblNonReimbExpCost" runat="server" />
        <asp:TextBox ID="lblReimbExpCost" runat="server" />
        <asp:TextBox ID="lblTotExpCostAmt" runat="server" />
        <asp:TextBox ID="lblTotalCost" runat="server" />
        <asp:Label ID="Label61" runat="server" />
        <asp:Label ID="Label62" runat="server" />
        <asp:Label ID="Label63" runat="server" />
        <asp:Label ID="Label64" runat="server" />
        <asp:Label ID="Label65" runat="server" />
        <asp:Label ID="Label66" runat="server" />
        <asp:Label ID="Label123" runat="server" />
        <asp:Label ID="Label68" runat="server" />
        <asp:Label ID="Label69" runat="server" />
        <asp:Label ID="Label70" runat="server" />
        <asp:Label ID="Label71" runat="server" />
        <asp:Label ID="Label72" runat="server" />
        <asp:Label ID="Label73" runat="server" />
        <asp:TextBox ID="LblTotalAHours" runat="server" />
        <asp:TextBox ID="LblTotalBHours" runat="server" />
        <asp:TextBox ID="lblRetUsed" runat="server" />
        <asp:TextBox ID="lblNetLaborBillAmt" runat="server" />
        <asp:TextBox ID="lblExtraLaborAmt" runat="server" />
        <asp:TextBox ID="lblExpBilled" runat="server" />
        <asp:TextBox ID="lblExtraExpBillable" runat="server" />
        <asp:TextBox ID="lblTotalServicesBilled" runat="server" />
        <asp:TextBox ID="lblTotLbrBillAmt" runat="server" />
        <asp:TextBox ID="lblProjRetainerAvl" runat="server" />
        <asp:TextBox ID="lblTotalBillable" runat="server" />
        <asp:TextBox ID="lblTotalExpBillable" runat="server" />
        <asp:TextBox ID="lblTotExpBillAmt" runat="server" />
        <asp:TextBox ID="lblTotAmtBillable" runat="server" />
        <asp:TextBox ID="lblExtraExpBIlled" runat="server" />
        <asp:TextBox ID="lblExpenseAmtBilledToDt" runat="server" />
        <asp:TextBox ID="lblRetainerPaid" runat="server" />
        <asp:TextBox ID="lblTotAmtPaid" runat="server" />
        <asp:Label ID="lbl_id" runat="server" />
        <asp:Label ID="lbl_name" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:HiddenField ID="advancedfilters" runat="server" />
        <asp:HiddenField ID="hdn_memo" runat="server" />
        <asp:HiddenField ID="hdnprojid" runat="server" />
        <asp:HiddenField ID="hdnMore" runat="server" />
        <asp:LinkButton ID="lnkRetainerInvoice1" runat="server">lnkRetainerInvoice1</asp:LinkButton>
        <asp:LinkButton ID="lnkRetainerInvoice2" runat="server">lnkRetainerInvoice2</asp:LinkButton>
        <asp:LinkButton ID="lnkRetainerInvoice3" runat="server">lnkRetainerInvoice3</asp:LinkButton>
        <asp:HiddenField ID="hiddenconfirmRetainerInvoice" runat="server" />
        <asp:TextBox ID="txtRulesPanelFlag" runat="server" />
        <asp:HiddenField ID="ContractAmountValue" runat="server" />
    </form>
</body>
</HTML>
