<%@ Page Language="vb" AutoEventWireup="false" Codebehind="..\BQWS_Payments\Payment.aspx.vb" Inherits="WebSuite.BQWS_Payments.Payment" %>
<%@ Register TagPrefix="uc" TagName="DateControl" Src="~/DateControl.ascx" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Payments</title>
</HEAD>
<body>
<form id="Form1" method="post" runat="server">
    <input type="hidden" id="HiddenDoPostBackProj" value="0" />
    <asp:Panel ID="pnlTB" runat="server">
        <asp:ImageButton ID="btnNew" runat="server" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
        <asp:ImageButton ID="btnSave" runat="server" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
        <asp:ImageButton ID="btnCancel" runat="server" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
        <asp:ImageButton ID="btnDelete" runat="server" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
        <asp:ImageButton ID="cmdDeleteAndReenter" runat="server" /><asp:LinkButton ID="lnkDeleteAndReenter" runat="server" Text="Delete and Re-enter" />
        <asp:ImageButton ID="cmdRefresh" runat="server" /><asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
        <asp:ImageButton ID="btnPrint" runat="server" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton ID="btnClose" runat="server" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
        <asp:Label ID="lblRows" runat="server" Text="Rows:" /><asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True" />
    </asp:Panel>
    <asp:Panel ID="pnlMain" runat="server">
        <table>
            <tr>
                <td>View by:</td>
                <td><asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True">
                        <asp:ListItem Value="Client">Client</asp:ListItem>
                        <asp:ListItem Value="Project">Project</asp:ListItem>
                        <asp:ListItem Value="Invoice">Invoice No</asp:ListItem>
                        <asp:ListItem Value="Reference">Reference No</asp:ListItem>
                    </asp:DropDownList></td>
                <td><asp:Label ID="lblClient_Inv_ID" runat="server" /></td>
                <td><asp:TextBox ID="txtInv_ClientID" runat="server" AutoPostBack="True" /><asp:Image ID="lstclient" runat="server" AlternateText="..." />
                    <asp:CheckBox ID="chkShowActiveClientOnly" runat="server" Text="Active only" Checked="True" AutoPostBack="True" /></td>
                <td><asp:Label ID="lblProjectID" runat="server" /></td>
                <td><asp:TextBox ID="txtProjectID" runat="server" AutoPostBack="True" /><asp:Image ID="lstproject" runat="server" AlternateText="..." />
                    <asp:CheckBox ID="chkShowActiveProjectIDonly" runat="server" Text="Active only" Checked="True" AutoPostBack="True" />
                    <asp:Label ID="lblprojname" runat="server" /></td>
            </tr>
            <tr>
                <td>Date:</td>
                <td><asp:Panel ID="DatePannel" runat="server"><uc:DateControl ID="Payment_DateControl" runat="server" /></asp:Panel></td>
                <td><asp:Label ID="lblPaymethod" runat="server" Text="Method:" /></td>
                <td><asp:DropDownList ID="ddPayMethod" runat="server">
                        <asp:ListItem>Check</asp:ListItem>
                        <asp:ListItem>Cash</asp:ListItem>
                        <asp:ListItem>Credit</asp:ListItem>
                        <asp:ListItem>Writeoff</asp:ListItem>
                        <asp:ListItem>Other</asp:ListItem>
                        <asp:ListItem>Debit</asp:ListItem>
                        <asp:ListItem>Credit Card</asp:ListItem>
                        <asp:ListItem>EFT</asp:ListItem>
                        <asp:ListItem>Money Order</asp:ListItem>
                        <asp:ListItem>Use Retainer</asp:ListItem>
                        <asp:ListItem>NSF</asp:ListItem>
                        <asp:ListItem>PayPal</asp:ListItem>
                        <asp:ListItem>E-Check</asp:ListItem>
                        <asp:ListItem>Wire Transfer</asp:ListItem>
                    </asp:DropDownList></td>
                <td><asp:Label ID="lblAmount" runat="server" Text="Amount:" /></td>
                <td><asp:TextBox ID="txtAmount" runat="server" />
                    <asp:CheckBox ID="chkAutoApply" runat="server" Text="Auto apply" />
                    <asp:CheckBox ID="chkApplyRet" runat="server" Text="Record as retainer" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblReference" runat="server" Text="Reference:" /></td>
                <td><asp:TextBox ID="txtReference" runat="server" /><asp:ListBox ID="lstbxReference" runat="server" /></td>
                <td><asp:Label ID="lblMemo" runat="server" Text="Memo:" /></td>
                <td><asp:TextBox ID="txtMemo" runat="server" /><asp:ListBox ID="lstbxmemo" runat="server" /></td>
                <td><asp:Label ID="lblUnUsedPayment" runat="server" Text="Unused:" /></td>
                <td><asp:TextBox ID="txtrem" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lblClientRetainerAvailable" runat="server" /></td>
                <td><asp:TextBox ID="txtClientRetainerAvailable" runat="server" ReadOnly="True" /></td>
                <td><asp:Label ID="lblProjectRetainerAvailable" runat="server" /></td>
                <td><asp:TextBox ID="txtProjectRetainerAvailable" runat="server" ReadOnly="True" /></td>
                <td><asp:Label ID="lblBalance" runat="server" Text="Balance:" /></td>
                <td><asp:TextBox ID="txtBalance" runat="server" ReadOnly="True" /></td>
            </tr>
        </table>
        <asp:CheckBox ID="chkHidePaidInvoices" runat="server" Text="Hide paid invoices" Checked="True" AutoPostBack="True" />
        <img id="imgbtnPaymentgrid" runat="server" alt="" />
        <asp:DataGrid ID="grdApplyPayments" runat="server" AutoGenerateColumns="False" AllowPaging="True">
            <Columns>
                <asp:TemplateColumn HeaderText="Apply"><ItemTemplate>
                    <asp:CheckBox ID="chkSelInv" runat="server" /><asp:ImageButton ID="imgDetails" runat="server" CommandName="View_Details" AlternateText="Details" /><asp:LinkButton ID="lstProjJournal" runat="server" Text="Journal" />
                </ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Amount Applied"><ItemTemplate>
                    <asp:TextBox ID="txtAmntApp" runat="server" />
                </ItemTemplate></asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="LateFee Applied" />
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
                <asp:BoundColumn DataField="InvNum" HeaderText="Invoice No" />
                <asp:BoundColumn DataField="InvDate" HeaderText="Invoice Date" />
                <asp:BoundColumn DataField="NetBill" HeaderText="Net Bill" />
                <asp:BoundColumn DataField="Paid" HeaderText="Paid" />
                <asp:BoundColumn DataField="Bal" HeaderText="Balance" />
                <asp:TemplateColumn HeaderText="Late Fee" />
                <asp:BoundColumn DataField="Foreign" HeaderText="Foreign" />
                <asp:TemplateColumn Visible="False" />
                <asp:BoundColumn DataField="RetainageAmount" Visible="False" />
                <asp:BoundColumn DataField="IsLateFeeInvoice" Visible="False" />
                <asp:TemplateColumn Visible="False" />
                <asp:BoundColumn DataField="cInvRetainerAmtApplied" Visible="False" />
                <asp:BoundColumn DataField="cTransactionInvDiscount" Visible="False" />
            </Columns>
        </asp:DataGrid>
        <asp:Label ID="lblPreviousPayments" runat="server" Text="Previous payment:" />
        <asp:TextBox ID="txtPreviousPayment" runat="server" ReadOnly="True" />
        <asp:CheckBox ID="ChkShowVoidPayments" runat="server" Text="Show void payments" AutoPostBack="True" />
        <div id="DivPrevPaymnt" runat="server">
        </div>
        <asp:DataGrid ID="gridPreviousPayments" runat="server" AutoGenerateColumns="False" AllowPaging="True">
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Select" />
                <asp:BoundColumn DataField="TransactionInvNum" HeaderText="Invoice" />
                <asp:BoundColumn DataField="PaymentID" HeaderText="Pay ID" />
                <asp:BoundColumn DataField="ClientID" HeaderText="Client ID" />
                <asp:BoundColumn DataField="PayDate" HeaderText="Date" />
                <asp:BoundColumn DataField="PayAmt" HeaderText="Amount" />
                <asp:BoundColumn DataField="TransactionPayAmtApplied" HeaderText="Applied" />
                <asp:BoundColumn DataField="PayID" Visible="False" />
                <asp:BoundColumn DataField="PayRef" HeaderText="Reference" />
                <asp:BoundColumn DataField="PayMethod" Visible="False" />
                <asp:BoundColumn DataField="PayMemo" HeaderText="Memo" />
                <asp:BoundColumn DataField="PayRetainer" HeaderText="Retainer" />
                <asp:BoundColumn DataField="IsVoid" Visible="False" />
            </Columns>
        </asp:DataGrid>
        <asp:ListBox ID="lstReporttypes" runat="server" Visible="False" />
        <asp:TextBox ID="lblJsRtn" runat="server" style="display:none" />
        <asp:ImageButton ID="imgcover" runat="server" Visible="False" />
        <asp:HiddenField ID="hdnConfirm" runat="server" />
        <asp:HiddenField ID="hdnjson" runat="server" />
        <asp:HiddenField ID="hdnAmountAvailable" runat="server" />
    </asp:Panel>
</form>
</body>
</HTML>
