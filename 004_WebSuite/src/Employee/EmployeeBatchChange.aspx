<%@ Page Language="vb" AutoEventWireup="false" Codebehind="employee_batch_change.aspx.vb" Inherits="WebSuite.EmployeeBatchChange"%>
<HTML>
<HEAD runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>EmployeeBatchChange</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField id="CountHiddenField" runat="server" />
        <asp:HiddenField id="txtDecPlaces" runat="server" />
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdSave" runat="server" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:Panel id="PnlEmployeeBatchChange" runat="server" />
        <asp:Label id="lblApplyChangesTo" runat="server" />
        <asp:RadioButton id="optEmps" runat="server" GroupName="ApplyTo" AutoPostBack="True" />
        <asp:TextBox id="txtSelectEmp" runat="server" />
        <asp:ImageButton id="Image1" runat="server" />
        <asp:Panel id="PanEmp" runat="server" />
        <asp:DataGrid id="gridEmployee" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:CheckBox id="chkSel" runat="server" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" />
                <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" />
                <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" />
                <asp:BoundColumn DataField="EmpTitle" HeaderText="Title" />
            </Columns>
        </asp:DataGrid>
        <asp:RadioButton id="optEmpGrp" runat="server" GroupName="ApplyTo" AutoPostBack="True" Text="Group:" />
        <asp:TextBox id="txtEmpGroups" runat="server" />
        <asp:Image id="imgListGroups" runat="server" />
        <asp:Label id="lblMainDetails" runat="server" />
        <asp:CheckBox id="chkEmpDeptt" runat="server" Text="EmpDeptt" />
        <asp:TextBox id="txtEmpDept" runat="server" />
        <asp:CheckBox id="chkEmpTitle" runat="server" Text="EmpTitle" />
        <asp:TextBox id="txtEmpTitle" runat="server" />
        <asp:CheckBox id="chkEmpMgr" runat="server" Text="EmpMgr" />
        <asp:TextBox id="txtMangr" runat="server" />
        <asp:Image id="imgListMangr" runat="server" />
        <asp:CheckBox id="chkEmpSubmitTo" runat="server" Text="EmpSubmitTo" />
        <asp:DropDownList id="ddSubmitTo" runat="server">
            <asp:ListItem>Anyone</asp:ListItem>
            <asp:ListItem>Manager</asp:ListItem>
        </asp:DropDownList>
        <asp:CheckBox id="chkEmpRole" runat="server" Text="EmpRole" />
        <asp:DropDownList id="ddEmpRole" runat="server">
            <asp:ListItem>Default</asp:ListItem>
            <asp:ListItem>Principal/Management</asp:ListItem>
            <asp:ListItem>Billing</asp:ListItem>
            <asp:ListItem>Time and Expense</asp:ListItem>
        </asp:DropDownList>
        <asp:CheckBox id="chkEmpStatus" runat="server" Text="EmpStatus" />
        <asp:DropDownList id="ddEmpStatus" runat="server">
            <asp:ListItem>Active</asp:ListItem>
            <asp:ListItem>Inactive</asp:ListItem>
            <asp:ListItem>Terminated</asp:ListItem>
        </asp:DropDownList>
        <asp:CheckBox id="chkSecurity" runat="server" Text="Security" />
        <asp:DropDownList id="ddEmpSecurity" runat="server" />
        <div id="Div1" runat="server" />
        <asp:Label id="lblAddressDetails" runat="server" />
        <asp:CheckBox id="chkEmpCity" runat="server" Text="EmpCity" />
        <asp:TextBox id="txtEmpCity" runat="server" />
        <asp:CheckBox id="chkEmpState" runat="server" Text="EmpState" />
        <asp:TextBox id="txtEmpState" runat="server" />
        <asp:CheckBox id="chkEmpCountry" runat="server" Text="EmpCountry" />
        <asp:TextBox id="txtEmpCountry" runat="server" />
        <asp:CheckBox id="chkEmpZIP" runat="server" Text="EmpZIP" />
        <asp:TextBox id="txtEmpZip" runat="server" />
        <asp:Label id="lblContact" runat="server" />
        <asp:CheckBox id="chkEmpConName" runat="server" Text="EmpConName" />
        <asp:TextBox id="txtContactName" runat="server" />
        <asp:CheckBox id="chkEmpConRelation" runat="server" Text="EmpConRelation" />
        <asp:TextBox id="txtContactRelationship" runat="server" />
        <asp:Label id="lblChaneOtherSettings" runat="server" />
        <asp:Label id="lblHrs" runat="server" />
        <asp:CheckBox id="chkEmpVaccHrs" runat="server" Text="EmpVaccHrs" />
        <asp:TextBox id="txtVacHrs" runat="server" />
        <asp:CheckBox id="chkEmpHolHrs" runat="server" Text="EmpHolHrs" />
        <asp:TextBox id="txtHolHrs" runat="server" />
        <asp:CheckBox id="chkEmpSickHrs" runat="server" Text="EmpSickHrs" />
        <asp:TextBox id="txtSickHrs" runat="server" />
        <asp:Label id="lblStandardHours" runat="server" />
        <asp:CheckBox id="chkStanHrsDaily" runat="server" Text="StanHrsDaily" />
        <asp:TextBox id="txtStanHrsDaily" runat="server" />
        <asp:CheckBox id="chkEmpStanHrsWeekly" runat="server" Text="EmpStanHrsWeekly" />
        <asp:TextBox id="txtStanHrsWeekly" runat="server" />
        <asp:Label id="lblCompTimeDetails" runat="server" />
        <asp:CheckBox id="cmbEmpFrquency" runat="server" Text="cmbEmpFrquency" />
        <asp:DropDownList id="ddCTFreq" runat="server">
            <asp:ListItem>Daily</asp:ListItem>
            <asp:ListItem>Weekly</asp:ListItem>
            <asp:ListItem>Bi-Weekly</asp:ListItem>
            <asp:ListItem>Semi-Monthly</asp:ListItem>
            <asp:ListItem>Monthly</asp:ListItem>
            <asp:ListItem>Yearly</asp:ListItem>
        </asp:DropDownList>
        <asp:CheckBox id="chkHrsCT" runat="server" Text="HrsCT" />
        <asp:TextBox id="txtCompTimeHrs" runat="server" />
        <asp:CheckBox id="chkAutoOT" runat="server" Text="AutoOT" />
        <asp:Label id="lblChangeRates" runat="server" />
        <asp:CheckBox id="chkEmpCostRate" runat="server" Text="EmpCostRate" />
        <asp:TextBox id="txtCostRate" runat="server" />
        <asp:CheckBox id="chkEmpBillRate" runat="server" Text="EmpBillRate" />
        <asp:TextBox id="txtBillRate" runat="server" />
        <asp:CheckBox id="chkEmpOHF" runat="server" Text="EmpOHF" />
        <asp:TextBox id="txtEmpOHF" runat="server" />
        <asp:CheckBox id="chkMemo" runat="server" Text="Memo" />
        <asp:TextBox id="txtEmpMemo" runat="server" />
        <asp:RadioButtonList id="MemoTextOptions" runat="server">
            <asp:ListItem Selected="True">Append Top</asp:ListItem>
            <asp:ListItem>Append Bottom</asp:ListItem>
            <asp:ListItem>Overwrite</asp:ListItem>
        </asp:RadioButtonList>
    </form>
</body>
</HTML>
