<%@ Page Language="vb" AutoEventWireup="false" Codebehind="CreditMemo.aspx.vb" Inherits="WebSuite.BQWS_Payments.CreditMemo"%>
<%@ Register TagPrefix="uc" TagName="DateControl" Src="~/DateControl.ascx" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Credit Memo</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="pnlTB" runat="server" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="btnPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdPayment" runat="server" AlternateText="Payment" />
        <asp:LinkButton id="lnkPayment" runat="server" Text="Payment" />
        <asp:ImageButton id="btnDelete" runat="server" AlternateText="Delete" />
        <asp:LinkButton id="lnkDelete" runat="server" Text="Delete" />
        <asp:ImageButton id="btnCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton id="lnkCancel" runat="server" Text="Cancel" />
        <asp:ImageButton id="btnSave" runat="server" AlternateText="Save" />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton id="btnNew" runat="server" AlternateText="New" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="btnClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:DropDownList id="ddRows" runat="server" />
        <asp:Label id="lblRows" runat="server" />
        <asp:Panel id="pnlMain" runat="server" />
        <asp:Label id="lblCreditMemo" runat="server" />
        <asp:Label id="lblReference" runat="server" />
        <asp:Label id="lblClient_Inv_ID" runat="server" />
        <asp:Label id="lblProjectID" runat="server" />
        <asp:CheckBox id="chkAutoApply" runat="server" AutoPostBack="True" Text="Auto apply" />
        <asp:TextBox id="txtAmount" runat="server" />
        <asp:Label id="lblMemo" runat="server" />
        <asp:Panel id="DatePannel" runat="server" />
        <uc:DateControl id="Payment_DateControl" runat="server" />
        <asp:Image id="lstproject" runat="server" />
        <asp:Label id="lblAmount" runat="server" />
        <asp:TextBox id="txtReference" runat="server" />
        <asp:TextBox id="txtMemo" runat="server" />
        <asp:TextBox id="txtProjectID" runat="server" AutoPostBack="True" />
        <asp:Image id="lstclient" runat="server" />
        <asp:TextBox id="txtClientID" runat="server" AutoPostBack="True" />
        <asp:Label id="lblReference0" runat="server" />
        <asp:ListBox id="lstbxmemo" runat="server" />
        <asp:ListBox id="lstbxReference" runat="server" />
        <asp:TextBox id="txtDescCM" runat="server" />
        <asp:TextBox id="txtShowCreditDate" runat="server" />
        <img id="imgbtnCreditPaymenttgrid" runat="server" />
        <asp:HiddenField id="lblJsRtn" runat="server" />
        <div id="DivPrevPaymnt" runat="server"></div>
        <asp:HiddenField id="hdnConfirm" runat="server" />
        <asp:HiddenField id="hdnjson" runat="server" />
        <asp:HiddenField id="hdnAmountAvailable" runat="server" />
        <asp:DataGrid id="gridCmbCreditMemo" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Select" />
                <asp:BoundColumn DataField="PaymentID" HeaderText="No." />
                <asp:BoundColumn DataField="PayID" Visible="False" />
                <asp:BoundColumn DataField="PayDate" HeaderText="Date" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="PayAmt" HeaderText="Amount" />
                <asp:BoundColumn DataField="PayRef" HeaderText="Reference" />
                <asp:BoundColumn DataField="PayMemo" HeaderText="Memo" />
                <asp:BoundColumn DataField="isVoid" Visible="False" />
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid id="grdAppliedTo" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True">
            <Columns>
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
                <asp:BoundColumn DataField="InvNum" HeaderText="Invoice" SortExpression="InvNum" />
                <asp:BoundColumn DataField="TransDate" HeaderText="Date" SortExpression="TransDate" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="AmtApplied" HeaderText="Applied" SortExpression="AmtApplied" />
            </Columns>
        </asp:DataGrid>
        <asp:DataGrid id="gridP" runat="server" AutoGenerateColumns="False" AllowSorting="True">
            <Columns>
                <asp:TemplateColumn HeaderText="Apply"><ItemTemplate><asp:CheckBox id="chkSel" runat="server" /><asp:ImageButton id="imgDetails" runat="server" CommandName="View_Details" AlternateText="Details" /></ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Amount Applied"><ItemTemplate><asp:TextBox id="txtAmntApp" runat="server" Text='<%# Eval("AmtApplied") %>' /></ItemTemplate></asp:TemplateColumn>
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
                <asp:BoundColumn DataField="Inv #" HeaderText="Invoice" />
                <asp:BoundColumn DataField="Date" HeaderText="Date" />
                <asp:BoundColumn DataField="NetBill" HeaderText="Net Bill" />
                <asp:BoundColumn DataField="Paid" HeaderText="Paid" />
                <asp:BoundColumn DataField="Bal" HeaderText="Balance" />
                <asp:BoundColumn DataField="BillAmt" Visible="False" />
                <asp:BoundColumn DataField="ApplyTo" Visible="False" />
                <asp:BoundColumn DataField="CurrencyMulti" Visible="False" />
                <asp:BoundColumn DataField="InvRetainerAmtApplied" Visible="False" />
                <asp:BoundColumn DataField="TransactionInvDiscount" Visible="False" />
            </Columns>
        </asp:DataGrid>
        <input type="hidden" id="HdnDoPostBack" name="HdnDoPostBack" value="0" />
    </form>
</body>
</HTML>
