<%@ Page Language="vb" AutoEventWireup="false" Codebehind="BillingSchedule.aspx.vb" Inherits="WebSuite.Billing_BillingSchedule"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Billing Schedule</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlTB" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="cmdPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server" Text="lnkPrint" />
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
        <asp:LinkButton ID="lnkUpdate" runat="server" Text="lnkUpdate" />
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server" Text="lnkSave" />
        <asp:ImageButton ID="cmdNew" runat="server" AlternateText="cmdNew" />
        <asp:LinkButton ID="lnkNew" runat="server" Text="lnkNew" />
        <asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="cmdRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server" Text="lnkRefresh" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:ImageButton ID="cmdEditClose" runat="server" AlternateText="cmdEditClose" />
        <asp:LinkButton ID="lnkEditClose" runat="server" Text="lnkEditClose" />
        <asp:Label ID="lblRows" runat="server" Text="lblRows" />
        <asp:CheckBox ID="chkFilters" runat="server" />
        <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
        <asp:Label ID="Label1" runat="server" Text="Label1" />
        <asp:Image ID="lstproj" runat="server" />
        <asp:LinkButton ID="lnkProjFilter" runat="server" Text="lnkProjFilter" />
        <asp:Label ID="Label2" runat="server" Text="Label2" />
        <asp:TextBox ID="txtContractAmt" runat="server" />
        <asp:Label ID="Label3" runat="server" Text="Label3" />
        <asp:TextBox ID="txtContractType" runat="server" />
        <asp:Label ID="Label4" runat="server" Text="Label4" />
        <asp:TextBox ID="txtRetAmt" runat="server" />
        <asp:Label ID="Label5" runat="server" Text="Label5" />
        <asp:TextBox ID="txtNetBillable" runat="server" />
        <asp:TextBox ID="txtClientRetainer" runat="server" />
        <asp:Panel ID="pnlEditPanel" runat="server"></asp:Panel>
        <asp:HiddenField ID="Hidden2" runat="server" />
        <asp:Label ID="lblBill" runat="server" Text="lblBill" />
        <asp:TextBox ID="txtBill" runat="server" />
        <asp:Label ID="Label10" runat="server" Text="Label10" />
        <asp:DropDownList ID="ddMonth" runat="server" />
        <asp:DropDownList ID="ddDay" runat="server" />
        <asp:DropDownList ID="ddYear" runat="server" />
        <asp:Label ID="lblchgAmt" runat="server" Text="lblchgAmt" />
        <asp:TextBox ID="txtAmtEdtble" runat="server" />
        <asp:Label ID="Label6" runat="server" Text="Label6" />
        <asp:TextBox ID="txtRetEdtble" runat="server" />
        <asp:Label ID="Label7" runat="server" Text="Label7" />
        <asp:TextBox ID="txtNetBilEdble" runat="server" />
        <asp:Label ID="Label8" runat="server" Text="Label8" />
        <asp:TextBox ID="txtPerCntAmtEdtble" runat="server" />
        <asp:Label ID="Label9" runat="server" Text="Label9" />
        <asp:TextBox ID="txtPerRetAmtEdtble" runat="server" />
        <asp:CheckBox ID="chkExp" runat="server" />
        <asp:CheckBox ID="chkExt" runat="server" />
        <asp:CheckBox ID="ChkShwNotes" runat="server" />
        <asp:Label ID="Label11" runat="server" Text="Label11" />
        <asp:TextBox ID="txtBSNotesEdtble" runat="server" />
        <asp:HiddenField ID="HiddenField1" runat="server" />
        <asp:Panel ID="pnlGrid" runat="server"></asp:Panel>
        <asp:Panel ID="pnlBillSummary" runat="server"></asp:Panel>
        <asp:Label ID="Label12" runat="server" Text="Label12" />
        <asp:Label ID="Label13" runat="server" Text="Label13" />
        <asp:TextBox ID="txtSumryBillAmount" runat="server" />
        <asp:TextBox ID="txtSumryAmtPercnt" runat="server" />
        <asp:Label ID="Label14" runat="server" Text="Label14" />
        <asp:Label ID="Label15" runat="server" Text="Label15" />
        <asp:TextBox ID="txtSumRetAmt" runat="server" />
        <asp:TextBox ID="txtSumRetPer" runat="server" />
        <asp:Label ID="Label17" runat="server" Text="Label17" />
        <asp:Label ID="Label16" runat="server" Text="Label16" />
        <asp:TextBox ID="txtSumNetAmt" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem></asp:DropDownList>
        <asp:TextBox ID="txtProj" runat="server" AutoPostBack="True" />
        <asp:DataGrid ID="gridBS" runat="server" AutoGenerateColumns="False" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgEdit" runat="server" AlternateText="Edit" CommandName="Select" CommandArgument="SelectRow" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" AlternateText="Delete" CommandName="Select" CommandArgument="DeleteRow" /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="BSDBillNum" HeaderText="Bill #" SortExpression="BSDBillNum" />
                <asp:BoundColumn DataField="BSDAmount" HeaderText="Amount" SortExpression="BSDAmount" />
                <asp:BoundColumn DataField="BSDRetainerAppliedAmt" HeaderText="Retainer" />
                <asp:BoundColumn DataField="calc_BSDNetBill" HeaderText="Net Bill" />
                <asp:TemplateColumn HeaderText="Exp"><ItemTemplate><asp:CheckBox ID="ChkBSDInclExp" runat="server" Enabled="False" Checked='<%# Eval("BSDInclExp") IsNot DBNull.Value AndAlso CInt(Eval("BSDInclExp")) <> 0 %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Extra"><ItemTemplate><asp:CheckBox ID="ChkBSDInclExt" runat="server" Enabled="False" Checked='<%# Eval("BSDInclExtra") IsNot DBNull.Value AndAlso CInt(Eval("BSDInclExtra")) <> 0 %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="BSDPercent" HeaderText="Percent" />
                <asp:BoundColumn DataField="BSDRetainerAppliedPerc" HeaderText="Retainer %" />
                <asp:BoundColumn DataField="BSDDate" HeaderText="Date" SortExpression="BSDDate" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="BSDNotes" HeaderText="Notes" />
                <asp:TemplateColumn HeaderText="Notes on invoice"><ItemTemplate><asp:CheckBox ID="ChkShwNotOnInv" runat="server" Enabled="False" Checked='<%# Eval("BSShowNotesonInv") IsNot DBNull.Value AndAlso CInt(Eval("BSShowNotesonInv")) <> 0 %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" />
                <asp:BoundColumn DataField="BSDCounter" HeaderText="Counter" />
                <asp:BoundColumn DataField="TransactionInvBillAmt" HeaderText="Invoice Amount" />
                <asp:BoundColumn DataField="BSDStatus" HeaderText="Status" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</HTML>
