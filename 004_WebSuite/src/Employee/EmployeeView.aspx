<%@ Page Language="vb" AutoEventWireup="false" Codebehind="EmployeeView.aspx.vb" Inherits="WebSuite.Employee_EmployeeView"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../Shared/jquery-1.8.3.js" type="text/javascript"></script>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <script src="../Shared/calendarDateInput_V3_2009.js" type="text/javascript"></script>
    <title>Employee_EmployeeView</title>
</HEAD>
<body>
    <form id="form2" method="post" runat="server">
        <asp:HiddenField id="hdnPreviousCostRateValue" runat="server" />
        <asp:HiddenField id="hdnFSDirectMulti" runat="server" />
        <asp:HiddenField id="hdnConfirmStatus" runat="server" />
        <asp:HiddenField id="hdnEmpViewFocus" runat="server" />
        <asp:HiddenField id="CountHiddenField" runat="server" />
        <asp:HiddenField id="txtDecPlaces" runat="server" />
        <asp:HiddenField id="currentDateString" runat="server" />
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdLinkFile" runat="server" />
        <asp:LinkButton id="lnkAttachFiles" runat="server" Text="AttachFiles" />
        <asp:ImageButton id="cmdClone" runat="server" />
        <asp:LinkButton id="lnkClone" runat="server" Text="Clone" />
        <asp:ImageButton id="cmdGroup" runat="server" />
        <asp:LinkButton id="lnkGroup" runat="server" Text="Group" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdNew" runat="server" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:CheckBox id="chkFilters" runat="server" Text="Filters" />
        <asp:ImageButton id="cmdTasks" runat="server" />
        <asp:LinkButton id="lnkTasks" runat="server" Text="Tasks" />
        <asp:ImageButton id="cmdViewTasks" runat="server" />
        <asp:LinkButton id="lnkViewTasks" runat="server" Text="ViewTasks" />
        <asp:Panel id="EmployeeTabs" runat="server" />
        <asp:Panel id="btnEmpGeneral" runat="server">General</asp:Panel>
        <asp:Panel id="btnEmpRate" runat="server">Rate</asp:Panel>
        <asp:Panel id="btnEmpDetail" runat="server">Detail</asp:Panel>
        <asp:Panel id="btnEmpTax" runat="server">Tax</asp:Panel>
        <asp:Panel id="btnEmpAllowance" runat="server">Allowance</asp:Panel>
        <asp:LinkButton id="lnkAssign" runat="server" Text="Assign" />
        <asp:Panel id="btnPerformance" runat="server">Performance</asp:Panel>
        <asp:ImageButton id="cmdPrevious" runat="server" />
        <asp:LinkButton id="lnkPrevious" runat="server" Text="Previous" />
        <asp:ImageButton id="cmdNext" runat="server" />
        <asp:LinkButton id="lnkNext" runat="server" Text="Next" />
        <asp:Panel id="EmployeeGeneral" runat="server">
        <asp:Label id="lblEmpID" runat="server" />
        <asp:TextBox id="txtEmpID" runat="server" />
        <asp:Label id="lblSalutation" runat="server" />
        <asp:DropDownList id="ddEmpSalute" runat="server">
            <asp:ListItem></asp:ListItem>
            <asp:ListItem>Mr.</asp:ListItem>
            <asp:ListItem>Mrs.</asp:ListItem>
            <asp:ListItem>Ms.</asp:ListItem>
            <asp:ListItem>Dr.</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="lblEmpFName" runat="server" />
        <asp:TextBox id="txtEmpFName" runat="server" />
        <asp:Label id="lblEmpMI" runat="server" />
        <asp:TextBox id="txtEmpMI" runat="server" />
        <asp:Label id="lblEmpLName" runat="server" />
        <asp:TextBox id="txtEmpLName" runat="server" />
        <asp:Label id="lblEmpStatus" runat="server" />
        <asp:DropDownList id="ddEmpStatus" runat="server">
            <asp:ListItem>Active</asp:ListItem>
            <asp:ListItem>Inactive</asp:ListItem>
            <asp:ListItem>Terminated</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="lblEmpRole" runat="server" />
        <asp:DropDownList id="ddEmpRole" runat="server" DataTextField="EmpRole" DataValueField="EmpRoleIndex" />
        <asp:Label id="lblEmpSecurity" runat="server" />
        <asp:DropDownList id="ddEmpSecurity" runat="server" />
        <asp:Label id="Label16" runat="server" />
        <asp:TextBox id="txtLogin" runat="server" />
        <asp:Label id="Label94" runat="server" />
        <asp:TextBox id="txtEmployeeDefaultGroup" runat="server" />
        <asp:Image id="imgLstDefaultGroup" runat="server" />
        <asp:Label id="lblEmpDep" runat="server" />
        <asp:TextBox id="txtEmpDept" runat="server" />
        <asp:Label id="lblEmpTitle" runat="server" />
        <asp:TextBox id="txtEmpTitle" runat="server" />
        <asp:Label id="lblSubmitTo" runat="server" />
        <asp:DropDownList id="ddSubmitTo" runat="server">
            <asp:ListItem>Anyone</asp:ListItem>
            <asp:ListItem>Manager</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="lblEmpManager" runat="server" />
        <asp:TextBox id="txtMangr" runat="server" />
        <asp:Image id="lstcmbEmpMgr" runat="server" />
        <asp:Label id="lblEmpSS" runat="server" />
        <asp:TextBox id="txtEmpSS" runat="server" />
        <asp:Label id="lblEmpStreet" runat="server" />
        <asp:TextBox id="txtEmpStreet" runat="server" />
        <asp:Label id="lblEmpStreet2" runat="server" />
        <asp:TextBox id="txtEmpstreet2" runat="server" />
        <asp:Label id="lblEmpCity" runat="server" />
        <asp:TextBox id="txtEmpCity" runat="server" />
        <asp:Label id="lblEmpState" runat="server" />
        <asp:TextBox id="txtEmpState" runat="server" />
        <asp:Label id="lblEmpZip" runat="server" />
        <asp:TextBox id="txtEmpZip" runat="server" />
        <asp:Label id="lblEmpCountry" runat="server" />
        <asp:TextBox id="txtEmpCountry" runat="server" />
        <asp:Label id="lblEmpPhone" runat="server" />
        <asp:TextBox id="txtEmpPhone" runat="server" />
        <asp:Label id="lblEmpExt" runat="server" />
        <asp:TextBox id="txtEmpExt" runat="server" />
        <asp:Label id="lblEmpFax" runat="server" />
        <asp:TextBox id="txtEmpFax" runat="server" />
        <asp:Label id="lblMobNo" runat="server" />
        <asp:TextBox id="txtMobNo" runat="server" />
        <asp:Label id="lblEmpEmail" runat="server" />
        <asp:TextBox id="txtEmpEmail" runat="server" />
        <asp:Label id="lblEmpOther1" runat="server" />
        <asp:TextBox id="txtEmpOther1" runat="server" style="top:10px;left:0px;width:150px;" />
        <asp:Label id="lblEmpOther2" runat="server" />
        <asp:TextBox id="txtEmpOther2" runat="server" style="top:20px;left:0px;width:150px;" />
        <asp:Label id="lblMemo" runat="server" />
        <img id="memoTimeStamp" runat="server" />
        <asp:TextBox id="txtEmpMemo" runat="server" TextMode="MultiLine" />
        <asp:CheckBox id="chkWebUser" runat="server" Text="WebUser" />
        <asp:CheckBox id="chkEmpBQUser" runat="server" Text="EmpBQUser" />
        <asp:LinkButton id="lnkEmpProjFilters" runat="server" Text="EmpProjFilters" />
        <asp:TextBox id="txtEmpAccNo" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:Label id="Label8" runat="server" />
        <asp:Label id="Label9" runat="server" />
        <asp:Label id="lblEmpPension" runat="server" />
        <asp:TextBox id="txtEmpPensPerc" runat="server" />
        <asp:TextBox id="txtEmpPensAmt" runat="server" />
        <asp:Label id="Label17" runat="server" />
        <asp:TextBox id="txtEmpVisionPerc" runat="server" />
        <asp:TextBox id="txtEmpVisionAmt" runat="server" />
        <asp:Label id="Label10" runat="server" />
        <asp:Label id="Label15" runat="server" />
        <asp:Label id="Label13" runat="server" />
        <asp:TextBox id="txtEmpMedPerc" runat="server" />
        <asp:TextBox id="txtEmpMedAmt" runat="server" />
        <asp:Label id="Label18" runat="server" />
        <asp:TextBox id="txtEmpDeferPerc" runat="server" />
        <asp:TextBox id="txtEmpDeferAmt" runat="server" />
        <asp:Label id="Label26" runat="server" />
        <asp:TextBox id="txtEmpDentalPerc" runat="server" />
        <asp:TextBox id="txtEmpDentalAmt" runat="server" />
        <asp:Label id="Label19" runat="server" />
        <asp:TextBox id="txtEmpCafPerc" runat="server" />
        <asp:TextBox id="txtEmpCafAmt" runat="server" />
        <asp:Label id="lblEmpDedAmt1" runat="server" />
        <asp:TextBox id="txtEmpDedAmt1Perc" runat="server" />
        <asp:TextBox id="txtEmpDedAmt1Amt" runat="server" />
        <asp:Label id="lblEmpDedAmt2" runat="server" />
        <asp:TextBox id="txtEmpDedAmt2Perc" runat="server" />
        <asp:TextBox id="txtEmpDedAmt2Amt" runat="server" />
        <asp:Label id="Label6" runat="server" />
        </asp:Panel>
        <asp:Panel id="EmployeePerformance" runat="server">
        <asp:DropDownList id="cmbDateShortCuts" runat="server" AutoPostBack="True">
            <asp:ListItem>All</asp:ListItem>
            <asp:ListItem>Today</asp:ListItem>
            <asp:ListItem>Yesterday</asp:ListItem>
            <asp:ListItem>This Week</asp:ListItem>
            <asp:ListItem>Last Week</asp:ListItem>
            <asp:ListItem>This Month</asp:ListItem>
            <asp:ListItem>Last Month</asp:ListItem>
            <asp:ListItem>Month to Date</asp:ListItem>
            <asp:ListItem>This Quarter</asp:ListItem>
            <asp:ListItem>Last Quarter</asp:ListItem>
            <asp:ListItem>This Year</asp:ListItem>
            <asp:ListItem>Last Year</asp:ListItem>
            <asp:ListItem>Year to Date</asp:ListItem>
            <asp:ListItem>Custom</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="Label92" runat="server" />
        <asp:TextBox id="txtStartDate" runat="server" AutoPostBack="True" />
        <asp:Label id="Label93" runat="server" />
        <asp:TextBox id="txtEndDate" runat="server" AutoPostBack="True" />
        <asp:ImageButton id="btnRefresh" runat="server" />
        <asp:LinkButton id="lnkRefresh" runat="server" Text="Refresh" />
        <asp:ImageButton id="btnPrint" runat="server" />
        <asp:LinkButton id="LinkPrint" runat="server" Text="LinkPrint" />
        <asp:Table id="Table1" runat="server" />
        <asp:Label id="Label28" runat="server" />
        <asp:Label id="Label34" runat="server" />
        <asp:Label id="Label50" runat="server" />
        <asp:Label id="Label51" runat="server" />
        <asp:TextBox id="lblBilledHrs" runat="server" />
        <asp:TextBox id="lblBilledAmt" runat="server" />
        <asp:TextBox id="lblRealizationRate" runat="server" />
        <asp:TextBox id="lblRealizationPercent" runat="server" />
        <asp:Table id="Table2" runat="server" />
        <asp:Label id="Label81" runat="server" />
        <asp:Label id="Label82" runat="server" />
        <asp:Label id="Label83" runat="server" />
        <asp:Label id="Label84" runat="server" />
        <asp:TextBox id="lblGrossBillableValue" runat="server" />
        <asp:TextBox id="lblWUD" runat="server" />
        <asp:TextBox id="lblNetBillable" runat="server" />
        <asp:TextBox id="lblNetBillablePercent" runat="server" />
        <asp:Table id="Table3" runat="server" />
        <asp:Label id="Label20" runat="server" />
        <asp:Label id="Label24" runat="server" />
        <asp:Label id="Label25" runat="server" />
        <asp:Label id="Label27" runat="server" />
        <asp:TextBox id="lblBillableHrs" runat="server" />
        <asp:TextBox id="lblNonBillableHrs" runat="server" />
        <asp:TextBox id="lblTotalHrs" runat="server" />
        <asp:TextBox id="lblUtilPercent" runat="server" />
        <asp:Table id="Table4" runat="server" />
        <asp:Label id="Label98" runat="server" />
        <asp:TextBox id="lblTotalSpent" runat="server" />
        <table id="table_grossmargins" runat="server" />
        <asp:Label id="Label89" runat="server" />
        <asp:Label id="Label54" runat="server" />
        <td id="td_cost" runat="server" />
        <asp:Label id="Label57" runat="server" />
        <asp:Label id="Label58" runat="server" />
        <asp:Label id="Label67" runat="server" />
        <asp:Label id="Label100" runat="server" />
        <asp:TextBox id="lblBillableAmt" runat="server" />
        <td id="td_billablecost" runat="server" />
        <asp:TextBox id="lblBillableAmt_Cost" runat="server" />
        <asp:TextBox id="lblBillableAmt_Profit" runat="server" />
        <asp:TextBox id="lblBillableAmt_Profit_Percent" runat="server" />
        <asp:Label id="Label95" runat="server" />
        <asp:TextBox id="lblBilledAmt_1" runat="server" />
        <td id="td_billedcost" runat="server" />
        <asp:TextBox id="lblBilledAmt1_Cost" runat="server" />
        <asp:TextBox id="lblBilledAmt1_Profit" runat="server" />
        <asp:TextBox id="lblBilledAmt1_Profit_Percent" runat="server" />
        </asp:Panel>
        <asp:Panel id="EmployeeRate" runat="server">
        <asp:Label id="Label35" runat="server" />
        <asp:Label id="Label36" runat="server" />
        <asp:TextBox id="txtEmpBR" runat="server" />
        <asp:Label id="Label37" runat="server" />
        <asp:TextBox id="txtEmpBROT" runat="server" />
        <asp:Label id="Label11" runat="server" />
        <asp:Label id="Label38" runat="server" />
        <asp:TextBox id="txtEmpCR" runat="server" />
        <asp:Label id="Label39" runat="server" />
        <asp:TextBox id="txtEmpCROT" runat="server" />
        <asp:Label id="lblOverHeadMult" runat="server" />
        <asp:TextBox id="txtOverHeadMult" runat="server" />
        <asp:Label id="Label43" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:DropDownList id="ddHireMonth" runat="server" />
        <asp:DropDownList id="ddHireDay" runat="server" />
        <asp:DropDownList id="ddHireYear" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:DropDownList id="ddRaiseMonth" runat="server" />
        <asp:DropDownList id="ddRaiseday" runat="server" />
        <asp:DropDownList id="ddRaiseYear" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:DropDownList id="ddReleaseMonth" runat="server" />
        <asp:DropDownList id="ddReleaseDay" runat="server" />
        <asp:DropDownList id="ddReleaseYear" runat="server" />
        <asp:Label id="lblEmpCurrency" runat="server" />
        <asp:DropDownList id="ddEmpCurrency" runat="server" />
        <asp:Label id="Label14" runat="server" />
        <asp:Label id="Label40" runat="server" />
        <asp:DropDownList id="txtEmpPayPeriod" runat="server">
            <asp:ListItem></asp:ListItem>
            <asp:ListItem>Weekly</asp:ListItem>
            <asp:ListItem>Bi-Weekly</asp:ListItem>
            <asp:ListItem>Semi-Monthly</asp:ListItem>
            <asp:ListItem>Monthly</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="Label42" runat="server" />
        <asp:TextBox id="txtEmpPayAmt" runat="server" />
        <asp:Label id="Label80" runat="server" />
        <asp:CheckBox id="chkEmpDate" runat="server" Text="EmpDate" />
        <asp:DropDownList id="ddRemindMonth" runat="server" />
        <asp:DropDownList id="ddRemindDay" runat="server" />
        <asp:DropDownList id="ddRemindYear" runat="server" />
        <asp:Label id="Label66" runat="server" />
        <asp:DropDownList id="ddNxtRemindMonth" runat="server" />
        <asp:DropDownList id="ddNxtRemindDay" runat="server" />
        <asp:DropDownList id="ddNxtRemindYear" runat="server" />
        <asp:CheckBox id="chkEmpRemind" runat="server" Text="EmpRemind" />
        <asp:Label id="Label65" runat="server" />
        <asp:TextBox id="txtEmpRemindMess" runat="server" />
        <asp:Label id="Label21" runat="server" />
        <asp:TextBox id="txtRemindersFor" runat="server" />
        <asp:ImageButton id="Image1" runat="server" />
        <asp:Panel id="PanEmp" runat="server" />
        <asp:DataGrid id="gridEmployee" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:CheckBox id="chkSel" runat="server" Checked='<%# CInt(Eval("cSEL")) <> 0 %>' />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" />
                <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" />
                <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" />
                <asp:BoundColumn DataField="EmpVen" HeaderText="Type" />
                <asp:BoundColumn DataField="IsGroup" HeaderText="Group" />
            </Columns>
        </asp:DataGrid>
        </asp:Panel>
        <asp:Panel id="EmployeeTax" runat="server">
        <asp:Label id="Label29" runat="server" />
        <asp:Label id="Label59" runat="server" />
        <asp:DropDownList id="ddEmpFedStatus" runat="server">
            <asp:ListItem></asp:ListItem>
            <asp:ListItem>Single</asp:ListItem>
            <asp:ListItem>Married</asp:ListItem>
            <asp:ListItem>HeadofHousehold</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="Label60" runat="server" />
        <asp:TextBox id="txtEmpFedAllow" runat="server" />
        <asp:Label id="Label61" runat="server" />
        <asp:TextBox id="txtEmpFedExtra" runat="server" />
        <asp:CheckBox id="chkEmpDeffered" runat="server" Text="EmpDeffered" />
        <asp:CheckBox id="chkEmpFuta" runat="server" Text="EmpFuta" />
        <asp:CheckBox id="chkEmpIncTax" runat="server" Text="EmpIncTax" />
        <asp:CheckBox id="chkEmpMedicare" runat="server" Text="EmpMedicare" />
        <asp:CheckBox id="chkEmpSocSec" runat="server" Text="EmpSocSec" />
        <asp:CheckBox id="chkEmpPension" runat="server" Text="EmpPension" />
        <asp:Label id="Label56" runat="server" />
        <asp:Label id="Label62" runat="server" />
        <asp:DropDownList id="ddEmpStateStatus" runat="server">
            <asp:ListItem></asp:ListItem>
            <asp:ListItem>Single</asp:ListItem>
            <asp:ListItem>Married</asp:ListItem>
            <asp:ListItem>HeadofHousehold</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="Label63" runat="server" />
        <asp:TextBox id="txtEmpStateAllow" runat="server" />
        <asp:Label id="Label44" runat="server" />
        <asp:TextBox id="txtEmpStateExtra" runat="server" />
        <asp:Label id="Label55" runat="server" />
        <asp:TextBox id="txtEmpStateDI" runat="server" />
        <asp:Label id="Label53" runat="server" />
        <asp:TextBox id="txtStateUnemp" runat="server" />
        <asp:Label id="Label52" runat="server" />
        <asp:TextBox id="txtEmpStateW2" runat="server" />
        <asp:Label id="Label41" runat="server" />
        <asp:TextBox id="txtStateWith" runat="server" />
        <asp:Label id="Label33" runat="server" />
        <asp:Label id="Label32" runat="server" />
        <asp:DropDownList id="ddEmpLocalStatus" runat="server">
            <asp:ListItem></asp:ListItem>
            <asp:ListItem>Single</asp:ListItem>
            <asp:ListItem>Married</asp:ListItem>
            <asp:ListItem>HeadofHousehold</asp:ListItem>
        </asp:DropDownList>
        <asp:Label id="Label31" runat="server" />
        <asp:TextBox id="txtEmpLocalAllow" runat="server" />
        <asp:Label id="Label30" runat="server" />
        <asp:TextBox id="txtEmpLocalW2" runat="server" />
        <asp:Label id="Label49" runat="server" />
        <asp:Label id="Label48" runat="server" />
        <asp:TextBox id="txtEmpStateDis" runat="server" />
        <asp:Label id="Label45" runat="server" />
        <asp:TextBox id="txtEmpStateUnemp" runat="server" />
        <asp:Label id="Label47" runat="server" />
        <asp:TextBox id="txtEmpStateWith" runat="server" />
        <asp:Label id="Label46" runat="server" />
        <asp:TextBox id="txtEmpStateMisc" runat="server" />
        </asp:Panel>
        <asp:Panel id="EmployeeDetail" runat="server">
        <asp:Label id="Label64" runat="server" />
        <asp:Label id="Label70" runat="server" />
        <asp:TextBox id="txtEmpDetFName" runat="server" />
        <asp:Label id="Label71" runat="server" />
        <asp:TextBox id="txtEmpRelation" runat="server" />
        <asp:Label id="Label72" runat="server" />
        <asp:TextBox id="txtEmpPh" runat="server" />
        <asp:Label id="Label68" runat="server" />
        <asp:Label id="Label73" runat="server" />
        <asp:TextBox id="txtEmpVacc" runat="server" />
        <asp:Label id="Label74" runat="server" />
        <asp:TextBox id="txtEmpHol" runat="server" />
        <asp:Label id="Label75" runat="server" />
        <asp:TextBox id="txtEmpSick" runat="server" />
        <asp:Label id="lblEmpOtherHour1" runat="server" />
        <asp:TextBox id="txtEmpOthHour1" runat="server" />
        <asp:Label id="lblEmpOtherHour2" runat="server" />
        <asp:TextBox id="txtEmpOthHour2" runat="server" />
        <asp:Label id="Label76" runat="server" />
        <asp:Label id="Label78" runat="server" />
        <asp:TextBox id="txtEmpPerDay" runat="server" />
        <asp:Label id="Label79" runat="server" />
        <asp:TextBox id="txtEmpPerWeek" runat="server" />
        <asp:Label id="lblCTHrs" runat="server" />
        <asp:TextBox id="txtCTHrs" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:CheckBox id="chkEmpAutoOvertime" runat="server" Text="EmpAutoOvertime" />
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="lblCTFrequency" runat="server" />
        <asp:DropDownList id="ddCTFreq" runat="server" DataTextField="Frequency" DataValueField="No" />
        <asp:Label id="lblEmpOther3" runat="server" />
        <asp:TextBox id="txtEmpOther3" runat="server" style="top:30px;left:0px;width:150px;" />
        <asp:Label id="lblEmpOther4" runat="server" />
        <asp:TextBox id="txtEmpOther4" runat="server" style="top:40px;left:0px;width:150px;" />
        <asp:Label id="lblEmpOther5" runat="server" />
        <asp:TextBox id="txtEmpOther5" runat="server" style="top:50px;left:0px;width:150px;" />
        <asp:CheckBox id="chkAutoApproveTE" runat="server" Text="AutoApproveTE" />
        <asp:CheckBox id="chkAutoApproveEL" runat="server" Text="AutoApproveEL" />
        <asp:Label id="Label12" runat="server" />
        </asp:Panel>
        <asp:Panel id="EmployeeAllowance" runat="server">
        <asp:Label id="Label23" runat="server" />
        <asp:TextBox id="txtEmpBankRoute" runat="server" />
        <asp:CheckBox id="chkEmpAutoDep" runat="server" Text="EmpAutoDep" />
        <asp:Label id="Label22" runat="server" />
        <asp:Label id="Label90" runat="server" />
        <asp:Label id="Label86" runat="server" />
        <asp:Label id="Label87" runat="server" />
        <asp:Label id="Label88" runat="server" />
        <asp:Label id="Label96" runat="server" />
        <asp:TextBox id="lblAllowedHrs_VAC" runat="server" />
        <asp:TextBox id="lblUsedHrs_VAC" runat="server" />
        <asp:TextBox id="lblPerHrsRem_VAC" runat="server" />
        <asp:Label id="Label97" runat="server" />
        <asp:TextBox id="lblAllowedHrs_HOL" runat="server" />
        <asp:TextBox id="lblUsedHrs_HOL" runat="server" />
        <asp:TextBox id="lblPerHrsRem_HOL" runat="server" />
        <asp:Label id="Label101" runat="server" />
        <asp:TextBox id="lblAllowedHrs_SICK" runat="server" />
        <asp:TextBox id="lblUsedHrs_SICK" runat="server" />
        <asp:TextBox id="lblPerHrsRem_SICK" runat="server" />
        <asp:Label id="Label99" runat="server" />
        <asp:TextBox id="lblAllowedHrs_TOTAL" runat="server" />
        <asp:TextBox id="lblUsedHrs_TOTAL" runat="server" />
        <asp:TextBox id="lblPerHrsRem_TOTAL" runat="server" />
        <asp:Label id="Label91" runat="server" />
        <asp:Label id="Label69" runat="server" />
        <asp:Label id="Label77" runat="server" />
        <asp:Label id="Label85" runat="server" />
        <asp:TextBox id="lblCompEarnedHrs" runat="server" />
        <asp:TextBox id="lblCompUsedHrs" runat="server" />
        <asp:TextBox id="lblCompRemHrs" runat="server" />
        </asp:Panel>
        <asp:TextBox id="PanelToShow" runat="server" />
    </form>
</body>
</HTML>
