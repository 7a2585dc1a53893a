<%@ Page Language="vb" AutoEventWireup="false" Codebehind="MemorizedInvoicesMain.aspx.vb" Inherits="WebSuite.Billing_MemorizedInvoicesMain"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Memorized Invoices</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdInvoice" runat="server" AlternateText="cmdInvoice" />
        <asp:LinkButton ID="lnkInvoice" runat="server" Text="lnkInvoice" />
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
        <asp:LinkButton ID="lnkUpdate" runat="server" Text="lnkUpdate" />
        <asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:ImageButton ID="cmdEditClose" runat="server" AlternateText="cmdEditClose" />
        <asp:LinkButton ID="lnkEditClose" runat="server" Text="lnkEditClose" />
        <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
        <asp:Panel ID="pnlEditPanel" runat="server"></asp:Panel>
        <asp:Label ID="lblInvoice" runat="server" Text="lblInvoice" />
        <asp:Label ID="lblInvoice0" runat="server" Text="lblInvoice0" />
        <asp:Label ID="lblInvoice1" runat="server" Text="lblInvoice1" />
        <asp:Label ID="lblSchedule" runat="server" Text="lblSchedule" />
        <asp:Label ID="lblchgAmt" runat="server" Text="lblchgAmt" />
        <asp:TextBox ID="txtAmount" runat="server" />
        <asp:TextBox ID="txtInvoice" runat="server" />
        <asp:TextBox ID="txtDescription" runat="server" />
        <asp:TextBox ID="txtName" runat="server" />
        <asp:Label ID="lblInvoice4" runat="server" Text="lblInvoice4" />
        <asp:Label ID="lblInvoice3" runat="server" Text="lblInvoice3" />
        <asp:DropDownList ID="ddFrequency" runat="server"><asp:ListItem>Weekly</asp:ListItem><asp:ListItem>Biweekly</asp:ListItem><asp:ListItem>Semimonthly</asp:ListItem><asp:ListItem>Monthly</asp:ListItem><asp:ListItem>Bimonthly</asp:ListItem><asp:ListItem>Quarterly</asp:ListItem><asp:ListItem>Semi-Annually</asp:ListItem><asp:ListItem>Annually</asp:ListItem></asp:DropDownList>
        <asp:RadioButton ID="optNeverExpires" runat="server" GroupName="grpExpire" />
        <asp:RadioButton ID="optRepeat" runat="server" GroupName="grpExpire" />
        <asp:RadioButton ID="optEndDate" runat="server" GroupName="grpExpire" />
        <asp:Label ID="lblNotifySettings" runat="server" Text="lblNotifySettings" />
        <asp:RadioButton ID="optProcessedBy" runat="server" GroupName="grpProcess" />
        <asp:RadioButton ID="optAutomaticallyProcess" runat="server" GroupName="grpProcess" />
        <asp:TextBox ID="txtProcessedByEmp" runat="server" />
        <asp:TextBox ID="txtInformToEmp" runat="server" />
        <asp:TextBox ID="txtRepeat" runat="server" />
        <asp:Label ID="lblTimes" runat="server" Text="lblTimes" />
        <asp:DropDownList ID="ddStartMonth" runat="server" />
        <asp:DropDownList ID="ddEndDay" runat="server" />
        <asp:DropDownList ID="ddStartYear" runat="server" />
        <asp:DropDownList ID="ddEndYear" runat="server" />
        <asp:DropDownList ID="ddStartDay" runat="server" />
        <asp:DropDownList ID="ddEndMonth" runat="server" />
        <asp:Panel ID="pnlNotifySettings" runat="server"></asp:Panel>
        <asp:Label ID="lblOtherSettings" runat="server" Text="lblOtherSettings" />
        <asp:RadioButton ID="optNextInvoiceNo" runat="server" GroupName="grpInvNo" />
        <asp:RadioButton ID="optCustomInvoiceNo" runat="server" GroupName="grpInvNo" />
        <asp:CheckBox ID="chkUseMemo" runat="server" />
        <asp:CheckBox ID="chkReleaseTime" runat="server" />
        <asp:CheckBox ID="chkReleaseExpenses" runat="server" />
        <asp:Label ID="lblPrefix" runat="server" Text="lblPrefix" />
        <asp:Label ID="lblSuffix" runat="server" Text="lblSuffix" />
        <asp:Label ID="lblLastInvoiceNumber" runat="server" Text="lblLastInvoiceNumber" />
        <asp:TextBox ID="txtPrefix" runat="server" />
        <asp:TextBox ID="txtLastInvoiceNo" runat="server" />
        <asp:TextBox ID="txtSuffix" runat="server" />
        <asp:CheckBox ID="chkProcessAsDraft" runat="server" />
        <asp:Label ID="lblMemo" runat="server" Text="lblMemo" />
        <asp:TextBox ID="txtMemo" runat="server" />
        <asp:Image ID="lstEmp1" runat="server" />
        <asp:Image ID="lstEmp2" runat="server" />
        <asp:CheckBox ID="chkInactive" runat="server" />
        <asp:LinkButton ID="lnkManualInvoice" runat="server" Text="lnkManualInvoice" />
        <asp:LinkButton ID="lnkInvoiceReview" runat="server" Text="lnkInvoiceReview" />
        <asp:LinkButton ID="lnkRetainerHistory" runat="server" Text="lnkRetainerHistory" />
        <asp:DataGrid ID="gridMI" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:BoundColumn DataField="RecurringID" HeaderText="ID" />
                <asp:BoundColumn DataField="InvoiceNumber" HeaderText="Invoice" />
                <asp:BoundColumn DataField="ProjID" HeaderText="Project ID" />
                <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" />
                <asp:BoundColumn DataField="RecurringName" HeaderText="Name" />
                <asp:BoundColumn DataField="Frequency" HeaderText="Frequency" />
                <asp:BoundColumn DataField="StartDate" HeaderText="Next Date" />
                <asp:TemplateColumn><ItemTemplate><asp:Image ID="imgType" runat="server" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Inactive"><ItemTemplate><asp:CheckBox ID="chkGridInactive" runat="server" Enabled="False" Checked='<%# Eval("IsInActive") IsNot DBNull.Value AndAlso CInt(Eval("IsInActive")) <> 0 %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="Description" HeaderText="Description" />
                <asp:BoundColumn DataField="RecurOption" HeaderText="Recur Option" />
                <asp:BoundColumn DataField="RecurValue" HeaderText="Recur Value" />
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" />
                <asp:BoundColumn DataField="TransactionOption" HeaderText="Options" />
                <asp:BoundColumn DataField="NextInvNo" HeaderText="Next Invoice #" />
                <asp:BoundColumn DataField="RecMemo" HeaderText="Memo" />
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgEdit" runat="server" AlternateText="Edit" CommandName="Select" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" AlternateText="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ProcessCounter" HeaderText="Counter" />
                <asp:BoundColumn DataField="BQTableID" HeaderText="Type" />
                <asp:BoundColumn DataField="UseMemoOnInvoice" HeaderText="Use Memo" />
                <asp:BoundColumn DataField="InvBillAmt" HeaderText="Amount" />
                <asp:BoundColumn DataField="AlertType" HeaderText="Alert" />
                <asp:BoundColumn DataField="CreatedBy" HeaderText="Created By" />
                <asp:BoundColumn DataField="LastUpdated" HeaderText="Last Updated" />
                <asp:BoundColumn DataField="ProcessAsDraft" HeaderText="Draft" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
