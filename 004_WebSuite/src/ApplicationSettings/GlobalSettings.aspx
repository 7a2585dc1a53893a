<%@ Page Language="vb" AutoEventWireup="false" Codebehind="GlobalSettings.aspx.vb" Inherits="WebSuite.GlobalSettings"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Global Settings</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlTop" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdAddInvoice" runat="server" />
        <asp:LinkButton id="lnkAddInvoice" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="pnlHdrMain" runat="server"></asp:Panel>
        <asp:Panel id="pnlTimeExp" runat="server">Time/Expense</asp:Panel>
        <asp:Panel id="pnlTabActivity" runat="server">Activity</asp:Panel>
        <asp:Panel id="pnlTabTemplate" runat="server">Template</asp:Panel>
        <asp:Panel id="pnlTabOptions" runat="server">Options</asp:Panel>
        <asp:Panel id="pnlTabMisc" runat="server">Misc</asp:Panel>
        <asp:Panel id="pnlTabMore" runat="server">More</asp:Panel>
        <asp:Panel id="pnlTabRules" runat="server">Rules</asp:Panel>
        <asp:Panel id="pnlMailSettings" runat="server">Mail</asp:Panel>
        <asp:Panel id="pnlTE" runat="server">
        <asp:Label id="lblTimeEntry" runat="server" />
        <asp:CheckBox id="chkTEAuto" runat="server" />
        <asp:ImageButton id="cmdApplyAutoApproveTE" runat="server" />
        <asp:CheckBox id="ichkAllowNegTE" runat="server" />
        <asp:CheckBox id="ichkDoNotShowTotals" runat="server" />
        <asp:CheckBox id="ichkShowWeekends" runat="server" />
        <asp:CheckBox id="chkHNBEEI" runat="server" />
        <asp:CheckBox id="chkEvalTEBillableHrs" runat="server" />
        <asp:CheckBox id="ichkShowBHrs" runat="server" />
        <asp:CheckBox id="ichkShowAHrs" runat="server" />
        <asp:CheckBox id="chkAllowZeroHrTE" runat="server" />
        <asp:CheckBox id="chkTnEentryEval" runat="server" />
        <asp:ImageButton id="cmdTnEentryEval" runat="server" />
        <asp:CheckBox id="chkShowMemoOnInvoice" runat="server" />
        <asp:CheckBox id="chkHNBTEI" runat="server" />
        <asp:CheckBox id="chkShowMemoOnJournal" runat="server" />
        <asp:CheckBox id="chkStartStopBHrs" runat="server" />
        <asp:Label id="lblTEDateBefore" runat="server" />
        <asp:TextBox id="itxtDateEntOlder" runat="server" />
        <asp:Label id="lblTENumberDays1" runat="server" />
        <asp:Label id="lblTEDateAfter" runat="server" />
        <asp:TextBox id="itxtDateEntGreater" runat="server" />
        <asp:Label id="lblTENumberDays2" runat="server" />
        <asp:Label id="Label58" runat="server" />
        <asp:Label id="Label59" runat="server" />
        <asp:TextBox id="txtSSTimeIncr" runat="server" />
        <asp:Label id="Label40" runat="server" />
        <asp:TextBox id="txtMinTIncVal" runat="server" />
        <asp:Label id="Label43" runat="server" />
        <asp:CheckBox id="chkBHrsOnly" runat="server" />
        <asp:Label id="lblExpenseEntry" runat="server" />
        <asp:CheckBox id="chkAppExpLog" runat="server" />
        <asp:ImageButton id="cmdApplyAutoApproveEL" runat="server" />
        <asp:Label id="lblELDateBefore" runat="server" />
        <asp:TextBox id="itxtDateEntOlderexp" runat="server" />
        <asp:Label id="lblELNumberDays1" runat="server" />
        <asp:Label id="lblELDateAfter" runat="server" />
        <asp:TextBox id="itxtDateEntGreaterexp" runat="server" />
        <asp:Label id="lblELNumberDays2" runat="server" />
        <asp:CheckBox id="chkCompareAmountSpentWithBudget" runat="server" />
        <asp:CheckBox id="chkIgnoreOT" runat="server" />
        <asp:CheckBox id="chkSortRecentProjectInSTC" runat="server" />
        <asp:CheckBox id="chkAutoApproveTEEmp" runat="server" />
        <asp:CheckBox id="chkTEMemoRequired" runat="server" />
        <asp:ImageButton id="cmdTEMemoRequired" runat="server" />
        <asp:CheckBox id="chkPromptSubmitTEEntries" runat="server" />
        <asp:CheckBox id="chkShowXtra" runat="server" />
        <asp:CheckBox id="chkAutoApproveELEmp" runat="server" />
        <asp:CheckBox id="chkELMemoRequired" runat="server" />
        <asp:ImageButton id="cmdELMemoRequired" runat="server" />
        <asp:Label id="lblExpenseEntry0" runat="server" />
        <asp:ImageButton id="cmdAutoApproveELEmp" runat="server" />
        <asp:ImageButton id="cmdAutoApproveTEEmp" runat="server" />
        <asp:HiddenField id="HiddenTETab" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlActivity" runat="server">
        <asp:Label id="lblActivity" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:Label id="Label6" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:Label id="Label8" runat="server" />
        <asp:DropDownList id="ddVacationTime" runat="server" />
        <asp:DropDownList id="ddSickTime" runat="server" />
        <asp:DropDownList id="ddHolidayTime" runat="server" />
        <asp:DropDownList id="ddCompTime" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlTemplate" runat="server">
        <asp:Label id="lblDefaultInvoice" runat="server" />
        <asp:Label id="lblDefaultStatement" runat="server" />
        <asp:Label id="Label22" runat="server" />
        <asp:Label id="Label23" runat="server" />
        <asp:Label id="Label24" runat="server" />
        <asp:Label id="Label25" runat="server" />
        <asp:Label id="Label26" runat="server" />
        <asp:Label id="Label27" runat="server" />
        <asp:Label id="Label28" runat="server" />
        <asp:Label id="Label29" runat="server" />
        <asp:Label id="Label30" runat="server" />
        <asp:Label id="Label31" runat="server" />
        <asp:Label id="Label32" runat="server" />
        <asp:Label id="Label33" runat="server" />
        <asp:Label id="Label34" runat="server" />
        <asp:Label id="Label35" runat="server" />
        <asp:Label id="Label36" runat="server" />
        <asp:Label id="Label37" runat="server" />
        <asp:Label id="Label38" runat="server" />
        <asp:Label id="Label39" runat="server" />
        <asp:Label id="Label45" runat="server" />
        <asp:Label id="Label60" runat="server" />
        <asp:Label id="Label46" runat="server" />
        <asp:TextBox id="txtDSFixed" runat="server" />
        <asp:TextBox id="txtDSHourly" runat="server" />
        <asp:TextBox id="txtDSManual" runat="server" />
        <asp:TextBox id="txtDSRnte" runat="server" />
        <asp:TextBox id="txtDIManual" runat="server" />
        <asp:TextBox id="txtDITnte" runat="server" />
        <asp:TextBox id="txtRecurring" runat="server" />
        <asp:TextBox id="txtDIPercent" runat="server" />
        <asp:TextBox id="txtDIOverhead" runat="server" />
        <asp:TextBox id="txtDIMarketing" runat="server" />
        <asp:TextBox id="txtDIHnte" runat="server" />
        <asp:TextBox id="txtDIHourly" runat="server" />
        <asp:TextBox id="txtDIFixed" runat="server" />
        <asp:TextBox id="txtDSRecurring" runat="server" />
        <asp:TextBox id="txtDSPercent" runat="server" />
        <asp:TextBox id="txtDSOverhead" runat="server" />
        <asp:TextBox id="txtDSMarketing" runat="server" />
        <asp:TextBox id="txtDSHnte" runat="server" />
        <asp:TextBox id="txtDIJoin" runat="server" />
        <asp:TextBox id="txtCostPlus" runat="server" />
        <asp:TextBox id="txtDSRetainer" runat="server" />
        <asp:Image id="cmdBrowseFixed" runat="server" />
        <asp:Image id="cmdBrowseHourly" runat="server" />
        <asp:Image id="cmdBrowseHnte" runat="server" />
        <asp:Image id="cmdBrowseMarketing" runat="server" />
        <asp:Image id="cmdBrowseOverhead" runat="server" />
        <asp:Image id="cmdBrowsePercent" runat="server" />
        <asp:Image id="cmdBrowseRecurring" runat="server" />
        <asp:Image id="cmdBrowseTnte" runat="server" />
        <asp:Image id="cmdBrowseManual" runat="server" />
        <asp:Image id="cmdBrowseSFixed" runat="server" />
        <asp:Image id="cmdBrowseSHourly" runat="server" />
        <asp:Image id="cmdBrowseSHnte" runat="server" />
        <asp:Image id="cmdBrowseSMarketing" runat="server" />
        <asp:Image id="cmdBrowseSOverhead" runat="server" />
        <asp:Image id="cmdBrowseSPercent" runat="server" />
        <asp:Image id="cmdBrowseSRecurring" runat="server" />
        <asp:Image id="cmdBrowseSRnte" runat="server" />
        <asp:Image id="cmdBrowseSManual" runat="server" />
        <asp:Image id="cmdBrowseRetainer" runat="server" />
        <asp:Image id="cmdBrowseCostPlus" runat="server" />
        <asp:Image id="cmdBrowseJoint" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlOptions" runat="server">
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="txtEmpStndHrsWeek" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:TextBox id="txtEmpStndHrsDay" runat="server" />
        <asp:Label id="Label65" runat="server" />
        <asp:Label id="Label9" runat="server" />
        <asp:DropDownList id="ddDecNo" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem></asp:DropDownList>
        <asp:DropDownList id="ddDecNoUnits" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem></asp:DropDownList>
        <asp:DropDownList id="ddDecNoRate" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem></asp:DropDownList>
        <asp:DropDownList id="ddCulture" runat="server"><asp:ListItem Value="">Default</asp:ListItem><asp:ListItem>en-US</asp:ListItem><asp:ListItem>en-GB</asp:ListItem></asp:DropDownList>
        <asp:Label id="Label15" runat="server" />
        <asp:Label id="Label44" runat="server" />
        <asp:Label id="Label16" runat="server" />
        <asp:Label id="Label17" runat="server" />
        <asp:TextBox id="txtRate1" runat="server" />
        <asp:Label id="Label18" runat="server" />
        <asp:TextBox id="txtRate2" runat="server" />
        <asp:Label id="Label19" runat="server" />
        <asp:TextBox id="txtRate3" runat="server" />
        <asp:Label id="Label11" runat="server" />
        <asp:DropDownList id="ddDaysofWeek" runat="server" />
        <asp:Label id="Label13" runat="server" />
        <asp:DropDownList id="ddFDOYDay" runat="server" />
        <asp:DropDownList id="ddFDOYMonth" runat="server" />
        <asp:DropDownList id="ddFDOYYear" runat="server" />
        <asp:Label id="Label14" runat="server" />
        <asp:DropDownList id="ddLDOYDay" runat="server" />
        <asp:DropDownList id="ddLDOYMonth" runat="server" />
        <asp:DropDownList id="ddLDOYYear" runat="server" />
        <asp:Label id="Label62" runat="server" />
        <asp:Label id="Label12" runat="server" />
        <asp:Label id="Label10" runat="server" />
        <asp:Label id="Label72" runat="server" />
        <asp:Label id="Label73" runat="server" />
        <asp:Label id="Label64" runat="server" />
        <asp:Label id="Label63" runat="server" />
        <asp:TextBox id="txtInterestRate" runat="server" />
        <asp:TextBox id="txtIntrestDays" runat="server" />
        <asp:RadioButton id="rdbApplyBlank" runat="server" />
        <asp:RadioButton id="rdbApplyNonBlankRates" runat="server" />
        <asp:ImageButton id="cmdApplyRates" runat="server" />
        <asp:CheckBox id="chkDCAACompliant" runat="server" />
        <asp:LinkButton id="lnkChangeDCAAPassword" runat="server" />
        <asp:Label id="Label66" runat="server" />
        <asp:DropDownList id="ddCalculationMethod" runat="server"><asp:ListItem>137 Method</asp:ListItem></asp:DropDownList>
        <asp:Label id="Label67" runat="server" />
        <asp:CheckBox id="chkShowReferenceNoOnInvoices" runat="server" />
        <asp:LinkButton id="lnkRemoveDCAAPassword" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlMisc" runat="server">
        <asp:Label id="lblBillingInvoice" runat="server" />
        <asp:CheckBox id="ichkAutoCompleteProject" runat="server" />
        <asp:Label id="lblInvoiceNo" runat="server" />
        <asp:TextBox id="itxtLastPrintInvoice" runat="server" />
        <asp:Label id="lblLstVB" runat="server" />
        <asp:TextBox id="txtLstVB" runat="server" />
        <asp:CheckBox id="chkAutoIncrProjCode" runat="server" />
        <asp:TextBox id="txtAutoIncrProjCode" runat="server" />
        <asp:Label id="Label20" runat="server" />
        <asp:TextBox id="txtMinBillAmt" runat="server" />
        <asp:Label id="Label21" runat="server" />
        <asp:TextBox id="txtAgingPeriod" runat="server" />
        <asp:Label id="Label42" runat="server" />
        <asp:CheckBox id="chkTETax1" runat="server" />
        <asp:CheckBox id="chkTETax2" runat="server" />
        <asp:CheckBox id="chkTETax3" runat="server" />
        <asp:Label id="Label41" runat="server" />
        <asp:CheckBox id="chkELTax1" runat="server" />
        <asp:CheckBox id="chkELTax2" runat="server" />
        <asp:CheckBox id="chkELTax3" runat="server" />
        <div id="divLocations" runat="server"></div>
        <asp:Label id="lblShowFields" runat="server" />
        <asp:CheckBox id="chkLogPath" runat="server" />
        <asp:Label id="lblLogPath" runat="server" />
        <asp:TextBox id="txtLogPath" runat="server" />
        <asp:Image id="cmdBrowseLogPath" runat="server" />
        <asp:Label id="lblLinkFilePath" runat="server" />
        <asp:TextBox id="txtLinkFilePath" runat="server" />
        <asp:Image id="cmdBrowseLinkFilePath" runat="server" />
        <asp:LinkButton id="lnkSetLogFileLocation" runat="server" />
        <asp:LinkButton id="lnkSetLinkFileLocation" runat="server" />
        <asp:Label id="lblShowFields0" runat="server" />
        <asp:TextBox id="txtLastPurchaseOrderNo" runat="server" />
        <asp:Label id="lblLastPurchaseOrderNo" runat="server" />
        <asp:Label id="lblInvoiceNo1" runat="server" />
        <asp:Label id="lblRetainerInvoiceNo" runat="server" />
        <asp:TextBox id="txtRIPrefix" runat="server" />
        <asp:TextBox id="txtRISuffix" runat="server" />
        <asp:TextBox id="txtRetainerInvoiceNumber" runat="server" />
        <asp:Label id="lblRInvoiceSuffix" runat="server" />
        <asp:Label id="lblRInvoiceNo" runat="server" />
        <asp:Label id="lblRInvoicePrefix" runat="server" />
        <asp:Label id="lbleg1" runat="server" />
        <asp:Label id="lbleg2" runat="server" />
        <asp:Label id="lbleg3" runat="server" />
        <asp:Label id="lbleg4" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlMore" runat="server">
        <asp:Label id="lblMaxRecords" runat="server" />
        <asp:TextBox id="itxtMaxRecords" runat="server" />
        <asp:CheckBox id="chkDntDelInv" runat="server" />
        <asp:Label id="lblShowFields1" runat="server" />
        <asp:Label id="lblMainExpenseTaxCT" runat="server" />
        <asp:Label id="lblMainServiceTaxCT" runat="server" />
        <asp:Label id="lblMainServiceTax" runat="server" />
        <asp:TextBox id="txtMainServiceTax" runat="server" />
        <asp:Label id="lblMainExpenseTax" runat="server" />
        <asp:TextBox id="txtMainExpenseTax" runat="server" />
        <asp:TextBox id="txtMainServiceTaxCT" runat="server" />
        <asp:TextBox id="txtMainExpenseTaxCT" runat="server" />
        <asp:Label id="lblShowFields2" runat="server" />
        <asp:ImageButton id="cmdApplyTaxes" runat="server" />
        <asp:Label id="Label75" runat="server" />
        <div id="divShowPatchUpdate" runat="server"></div>
        <asp:Label id="lblShowPatchUpdateMsg" runat="server" />
        <asp:Label id="lblShowPatchUpdate1" runat="server" />
        <asp:TextBox id="txtShowPatchUpdate" runat="server" />
        <asp:Label id="lblShowPatchUpdate" runat="server" />
        <asp:Label id="Label76" runat="server" />
        <asp:TextBox id="txtCurrencyExRatesURL" runat="server" />
        <asp:Label id="Label77" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlRules" runat="server">
        <asp:Label id="lblAdditionalRules" runat="server" />
        <asp:CheckBox id="chkContAmtIncTax" runat="server" />
        <asp:CheckBox id="chkMrkProCompWenBilled" runat="server" />
        <asp:CheckBox id="chkRevWrtUpWrtDwnWenInvRev" runat="server" />
        <asp:CheckBox id="chkShowProjMemoOnInv" runat="server" />
        <asp:CheckBox id="chkShowBillingThruOnInv" runat="server" />
        <asp:CheckBox id="chkAutoApplyRet" runat="server" />
        <asp:CheckBox id="chkVoidInvPayOnDel" runat="server" />
        <asp:CheckBox id="chkMSTExcludeServTax" runat="server" />
        <asp:CheckBox id="chkMETExcludeExpTax" runat="server" />
        <asp:CheckBox id="chkDisplayErrorMsg" runat="server" />
        <asp:CheckBox id="saveUpdateMsgAlerts" runat="server" />
        <asp:CheckBox id="chkPreprintStatement" runat="server" />
        <asp:CheckBox id="chkApplyDiscountToPreTaxAmount" runat="server" />
        <asp:CheckBox id="chkAllowReceiveUnapprovedPO" runat="server" />
        <asp:CheckBox id="chkEmailInvoiceOnPaymentReceive" runat="server" />
        <asp:CheckBox id="chkAllowZeroRatesSFS" runat="server" />
        <asp:Label id="lblReportRules" runat="server" />
        <asp:CheckBox id="chkShowAccountSummary" runat="server" />
        <asp:CheckBox id="chkShowTEMemo" runat="server" />
        <asp:CheckBox id="chkShowGST" runat="server" />
        <asp:CheckBox id="chkShowRetainerSummary" runat="server" />
        <asp:CheckBox id="chkShowRates" runat="server" />
        <asp:CheckBox id="chkPasswordRule" runat="server" />
        <asp:CheckBox id="chkUseRatesInActivityCodes" runat="server" />
        <asp:ImageButton id="cmdUseRatesInActivityCodes" runat="server" />
        </asp:Panel>
        <asp:Panel id="pnlMail" runat="server">
        <asp:Label id="Label47" runat="server" />
        <asp:Label id="lblOutgoingserver" runat="server" />
        <asp:TextBox id="txtOutGoingMailServer" runat="server" />
        <asp:Label id="Label48" runat="server" />
        <asp:TextBox id="txtLoginID" runat="server" />
        <asp:Label id="Label49" runat="server" />
        <asp:TextBox id="txtPassword" runat="server" />
        <asp:Label id="Label50" runat="server" />
        <asp:TextBox id="txtOutGoingEmailAdd" runat="server" />
        <asp:Label id="Label51" runat="server" />
        <asp:CheckBox id="chkUseSMTPServerAuth" runat="server" />
        <asp:Label id="Label52" runat="server" />
        <asp:DropDownList id="ddAuthenticate" runat="server" />
        <asp:Label id="Label53" runat="server" />
        <asp:DropDownList id="ddDeliveryMethod" runat="server" />
        <asp:Label id="Label54" runat="server" />
        <asp:TextBox id="txtUserName" runat="server" />
        <asp:Label id="Label55" runat="server" />
        <asp:TextBox id="txtUserPassword" runat="server" />
        <asp:Label id="Label56" runat="server" />
        <asp:TextBox id="txtPortNo" runat="server" />
        <asp:Label id="Label57" runat="server" />
        <asp:TextBox id="txtDirName" runat="server" />
        <asp:Image id="Image1" runat="server" />
        <asp:CheckBox id="chkUseSSL" runat="server" />
        <asp:Label id="Label61" runat="server" />
        <asp:ImageButton id="cmdTestSMTP" runat="server" />
        <div id="divSettingTest" runat="server"></div>
        </asp:Panel>
        <asp:Panel id="pnlChangeDCAASetting" runat="server"></asp:Panel>
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdDACCOk" runat="server" />
        <asp:LinkButton id="lnkDACCOk" runat="server" />
        <asp:ImageButton id="cmdDCAAClose" runat="server" />
        <asp:LinkButton id="lnkDCAAClose" runat="server" />
        <asp:Label id="Label68" runat="server" />
        <asp:TextBox id="txtDCAAPass" runat="server" />
        <asp:Panel id="pnlChangePassword" runat="server"></asp:Panel>
        <asp:Panel id="Panel1" runat="server"></asp:Panel>
        <asp:ImageButton id="cmdChangePassOk" runat="server" />
        <asp:LinkButton id="lnkChangePassOk" runat="server" />
        <asp:ImageButton id="cmdChangePassClose" runat="server" />
        <asp:LinkButton id="lnkChangePassClose" runat="server" />
        <asp:TextBox id="txtChangeCurrentPass" runat="server" />
        <asp:TextBox id="txtConfirmPass" runat="server" />
        <asp:TextBox id="txtNewPass" runat="server" />
        <asp:Label id="Label69" runat="server" />
        <asp:Label id="Label70" runat="server" />
        <asp:Label id="Label71" runat="server" />
        <asp:TextBox id="txtpnl" runat="server" />
    </form>
</body>
</HTML>
