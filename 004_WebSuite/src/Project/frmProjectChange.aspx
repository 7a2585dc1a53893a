<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmProjectChange.aspx.vb" Inherits="WebSuite.frmProjectChange"%>
<HTML>
<head id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Project Change</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:HiddenField ID="CountHiddenField" runat="server" />
        <asp:HiddenField ID="txtDecPlaces" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:Panel ID="PnlProjectBatchChange" runat="server"></asp:Panel>
        <asp:Label ID="lblApplyChangesTo" runat="server" />
        <asp:RadioButton ID="optProjects" runat="server" AutoPostBack="True" GroupName="ChangeFor" Checked="True" />
        <asp:TextBox ID="txtSelectProj" runat="server" />
        <asp:ImageButton ID="Image1" runat="server" AlternateText="Image1" />
        <asp:Panel ID="PanProj" runat="server"></asp:Panel>
        <asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate>
                        <asp:CheckBox ID="chkSel" runat="server" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectName" HeaderText="Project Name"></asp:BoundColumn>
                <asp:BoundColumn DataField="ClientID" HeaderText="Client"></asp:BoundColumn>
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Manager"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
        <asp:RadioButton ID="optPG" runat="server" AutoPostBack="True" GroupName="ChangeFor" />
        <asp:TextBox ID="txtProjGroups" runat="server" />
        <asp:Image ID="imgListGroups" runat="server" />
        <asp:Label ID="lblMainDetails" runat="server" />
        <asp:CheckBox ID="chkName" runat="server" />
        <asp:TextBox ID="txtName" runat="server" />
        <asp:TextBox ID="txtContractAmt" runat="server" />
        <asp:CheckBox ID="chkClientId" runat="server" />
        <asp:TextBox ID="cmbEmpID" runat="server" />
        <asp:TextBox ID="cmbClientID" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgListEmpID" runat="server" />
        <asp:Image ID="imgListClientID" runat="server" />
        <asp:CheckBox ID="chkContact" runat="server" />
        <asp:DropDownList ID="cmbCliConID" runat="server" DataValueField="CliConID" DataTextField="CliConID"></asp:DropDownList>
        <asp:CheckBox ID="chkConType" runat="server" />
        <asp:CheckBox ID="chkProjStatus" runat="server" />
        <asp:CheckBox ID="chkProjMang" runat="server" />
        <asp:DropDownList ID="cmbProjStatus" runat="server"><asp:ListItem Value="Active">Active</asp:ListItem><asp:ListItem Value="Inactive">Inactive</asp:ListItem><asp:ListItem Value="Main">Main</asp:ListItem><asp:ListItem Value="Hold">Hold</asp:ListItem><asp:ListItem Value="Completed">Completed</asp:ListItem><asp:ListItem Value="Canceled">Canceled</asp:ListItem><asp:ListItem Value="Archived">Archived</asp:ListItem></asp:DropDownList>
        <asp:CheckBox ID="chkJointInv" runat="server" />
        <asp:CheckBox ID="chkInvoiceEmail" runat="server" />
        <asp:CheckBox ID="chkContAmt" runat="server" />
        <asp:CheckBox ID="ChkDue" runat="server" />
        <asp:DropDownList ID="cmbContType" runat="server"><asp:ListItem Value="Hourly">Hourly</asp:ListItem><asp:ListItem Value="Fixed">Fixed</asp:ListItem><asp:ListItem Value="Percentage">Percentage</asp:ListItem><asp:ListItem Value="Hourly Not to Exceed">Hourly Not to Exceed</asp:ListItem><asp:ListItem Value="Recurring">Recurring</asp:ListItem><asp:ListItem Value="Recurring With Cap">Recurring With Cap</asp:ListItem><asp:ListItem Value="Recurring + Expense">Recurring + Expense</asp:ListItem><asp:ListItem Value="Cost + Fixed Fee">Cost + Fixed Fee</asp:ListItem><asp:ListItem Value="Cost + Percentage">Cost + Percentage</asp:ListItem><asp:ListItem Value="Marketing">Marketing</asp:ListItem><asp:ListItem Value="Overhead">Overhead</asp:ListItem></asp:DropDownList>
        <asp:DropDownList ID="cmbDDDay" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="cmbDDMonth" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="cmbDDYear" runat="server"></asp:DropDownList>
        <div id="Div3" runat="server"></div>
        <asp:CheckBox ID="chkCurrency" runat="server" />
        <asp:CheckBox ID="chkBudID" runat="server" />
        <asp:CheckBox ID="chkExpFeeSchd" runat="server" />
        <asp:CheckBox ID="chkFeeSchd" runat="server" />
        <asp:CheckBox ID="chkRecrrAmt" runat="server" />
        <asp:CheckBox ID="chkRecrrFreq" runat="server" />
        <asp:CheckBox ID="chkTerm" runat="server" />
        <asp:TextBox ID="txtRecrAmt" runat="server" />
        <asp:Label ID="lblChaneOtherSettings" runat="server" />
        <asp:CheckBox ID="chkMST" runat="server" />
        <asp:TextBox ID="txtMST" runat="server" />
        <asp:CheckBox ID="chkOther1" runat="server" />
        <asp:TextBox ID="txtOther1" runat="server" />
        <asp:CheckBox ID="chkOther2" runat="server" />
        <asp:TextBox ID="txtOther2" runat="server" />
        <asp:CheckBox ID="chkMET" runat="server" />
        <asp:TextBox ID="txtMET" runat="server" />
        <asp:CheckBox ID="chkExstPerComp" runat="server" />
        <asp:TextBox ID="txtPerComp" runat="server" />
        <asp:DropDownList ID="cboCurrency" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="cmbBudget" runat="server" DataValueField="BudgetID" DataTextField="myText"></asp:DropDownList>
        <asp:DropDownList ID="cmbExpFeeSchd" runat="server" DataValueField="FSExpID" DataTextField="myText"></asp:DropDownList>
        <asp:DropDownList ID="cmbFeeSchd" runat="server" DataValueField="FSID" DataTextField="myText"></asp:DropDownList>
        <asp:DropDownList ID="cmbRecrFreq" runat="server"><asp:ListItem Value=""></asp:ListItem><asp:ListItem Value="Monthly">Monthly</asp:ListItem><asp:ListItem Value="Bimonthly">Bimonthly</asp:ListItem><asp:ListItem Value="Quarterly">Quarterly</asp:ListItem><asp:ListItem Value="Semi-Annually">Semi-Annually</asp:ListItem><asp:ListItem Value="Annually">Annually</asp:ListItem></asp:DropDownList>
        <asp:DropDownList ID="cboTerms" runat="server"></asp:DropDownList>
        <asp:Label ID="Label22" runat="server" />
        <asp:CheckBox ID="ddInvType" runat="server" />
        <asp:Label ID="Label29" runat="server" />
        <asp:TextBox ID="txtInvFile" runat="server" />
        <asp:Image ID="cmdBrowseInv" runat="server" />
        <asp:Label ID="Label26" runat="server" />
        <asp:CheckBox ID="ddJointType" runat="server" />
        <asp:Label ID="Label32" runat="server" />
        <asp:TextBox ID="txtJointFile" runat="server" />
        <asp:Image ID="cmdBrowseJoint" runat="server" />
        <asp:Label ID="Label27" runat="server" />
        <asp:CheckBox ID="ddStatType" runat="server" />
        <asp:Label ID="Label33" runat="server" />
        <asp:TextBox ID="txtStatFile" runat="server" />
        <asp:Image ID="cmdBrowseStat" runat="server" />
        <asp:Label ID="Label28" runat="server" />
        <asp:CheckBox ID="ddMIType" runat="server" />
        <asp:Label ID="Label34" runat="server" />
        <asp:TextBox ID="txtMIFile" runat="server" />
        <asp:Image ID="cmdBrowseMI" runat="server" />
        <asp:CheckBox ID="chkMemo" runat="server" />
        <asp:TextBox ID="txtMemo" runat="server" />
        <asp:RadioButtonList ID="MemoTextOptions" runat="server"><asp:ListItem Selected="True">Append Bottom</asp:ListItem><asp:ListItem>Append Top</asp:ListItem><asp:ListItem>Overwrite</asp:ListItem></asp:RadioButtonList>
        <asp:Panel ID="pnlRules" runat="server"></asp:Panel>
        <asp:CheckBox ID="chkSkipELEval" runat="server" />
        <asp:CheckBox ID="chkSkipTEEval" runat="server" />
        <asp:CheckBox ID="chkStopatLimit" runat="server" />
        <asp:CheckBox ID="chkCtrlHrs" runat="server" />
        <asp:CheckBox ID="chkCtrlUnits" runat="server" />
        <asp:CheckBox ID="chkUnPostTEEL" runat="server" />
        <asp:CheckBox ID="chkACRateSwitch" runat="server" />
        <asp:CheckBox ID="chkUse_ACfromBudgetOnly" runat="server" />
        <asp:CheckBox ID="chkUse_ECfromBudgetOnly" runat="server" />
        <asp:CheckBox ID="chkUseEmpfromBudg" runat="server" />
        <asp:CheckBox ID="chkMSTExcServiceTax" runat="server" />
        <asp:CheckBox ID="chkUnPostEL" runat="server" />
        <asp:CheckBox ID="chkautoappEL" runat="server" />
        <asp:CheckBox ID="chkautoappTE" runat="server" />
        <asp:CheckBox ID="chkShowGSTOnInvoices" runat="server" />
        <asp:CheckBox ID="chkMETExcExpenseTax" runat="server" />
        <asp:CheckBox ID="chkProjectMemo" runat="server" />
        <asp:CheckBox ID="chkTEMemoRequired" runat="server" />
        <asp:CheckBox ID="chkELMemoRequired" runat="server" />
        <asp:CheckBox ID="chkAlwaysShowBR" runat="server" />
        <asp:CheckBox ID="chkTaxExempted" runat="server" />
        <asp:CheckBox ID="chkExpensePartOfContract" runat="server" />
        <asp:CheckBox ID="ChkShowAccountSummaryOnInvoices" runat="server" />
        <asp:CheckBox ID="ChkPCOff" runat="server" />
    </form>
</body>
</HTML>
