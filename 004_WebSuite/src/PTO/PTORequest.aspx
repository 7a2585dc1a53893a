<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PTO_PTORequest.aspx.vb" Inherits="WebSuite.PTO_PTORequest"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>PTO Request</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel id="pnlBottom" runat="server" />
        <asp:CheckBox id="chkShowEmployeesOnly" runat="server" />
        <asp:ImageButton id="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:ImageButton id="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton id="lnkPrint" runat="server" Text="Print" />
        <asp:ImageButton id="cmdSend" runat="server" AlternateText="Send" />
        <asp:LinkButton id="lnkSend" runat="server" Text="Send" />
        <asp:ImageButton id="cmdRefresh" runat="server" AlternateText="Refresh" />
        <asp:LinkButton id="lnkRefresh" runat="server" Text="Refresh" />
        <asp:ImageButton id="cmdNew" runat="server" AlternateText="New" />
        <asp:LinkButton id="lnkNew" runat="server" Text="New" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:LinkButton id="lnkPrintPTO2" runat="server" Text="PrintPTO2" />
        <asp:LinkButton id="lnkPrintPTO3" runat="server" Text="PrintPTO3" />
        <asp:Panel id="pnlMain" runat="server" />
        <asp:Label id="lblEmployee" runat="server" />
        <asp:TextBox id="txtEmpFrom" runat="server" />
        <asp:Image id="lstFromID" runat="server" />
        <asp:Label id="lblEmployeeTo" runat="server" />
        <asp:TextBox id="txtEmpTo" runat="server" />
        <asp:Image id="lstToID" runat="server" />
        <asp:Label id="lblDate" runat="server" />
        <asp:TextBox id="txtDate" runat="server" />
        <asp:Panel id="pnlTimeOffPeriod" runat="server" />
        <asp:Label id="lblTimeOffPeriod" runat="server" />
        <asp:Label id="lblTimeOffFrom" runat="server" />
        <asp:DropDownList id="ddTimeOffMonthFrom" runat="server" />
        <asp:DropDownList id="ddTimeOffDayFrom" runat="server" />
        <asp:DropDownList id="ddTimeOffYearFrom" runat="server" />
        <asp:Label id="lblTimeOffPeriodTo" runat="server" />
        <asp:DropDownList id="ddTimeOffMonthTo" runat="server" />
        <asp:DropDownList id="ddTimeOffDayTo" runat="server" />
        <asp:DropDownList id="ddTimeOffYearTo" runat="server" />
        <asp:Label id="lblTimeOffPeriodHours" runat="server" />
        <asp:TextBox id="txtTOPHours" runat="server" />
        <asp:Panel id="pnlPTOUsage" runat="server" />
        <asp:Label id="lblPTOUsage" runat="server" />
        <asp:Label id="lblPTOPeriod" runat="server" />
        <asp:DropDownList id="ddPTOPeriod" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>As Of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>This Fiscal Year To Date</asp:ListItem><asp:ListItem>This Fiscal Year</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem><asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem></asp:DropDownList>
        <asp:Label id="lblPTOFrom" runat="server" />
        <asp:Panel id="pnlDateFrom" runat="server" />
        <asp:DropDownList id="ddUsageMonthFrom" runat="server" />
        <asp:DropDownList id="ddUsageDayFrom" runat="server" />
        <asp:DropDownList id="ddUsageYearFrom" runat="server" />
        <img id="ImgCalendarUsageFrom" runat="server" />
        <asp:Label id="lblPTOTo" runat="server" />
        <asp:Panel id="pnlDateTo" runat="server" />
        <asp:DropDownList id="ddUsageMonthTo" runat="server" />
        <asp:DropDownList id="ddUsageDayTo" runat="server" />
        <asp:DropDownList id="ddUsageYearTo" runat="server" />
        <img id="ImgCalendarUsageTo" runat="server" />
        <asp:Label id="lblPTOCompTime" runat="server" />
        <asp:TextBox id="txtPTOUCompTime" runat="server" />
        <asp:Label id="lblPTOSick" runat="server" />
        <asp:TextBox id="txtSick" runat="server" />
        <asp:Label id="lblPTOVacation" runat="server" />
        <asp:TextBox id="txtPTOUVacation" runat="server" />
        <asp:Panel id="pnlTimeOffDistribution" runat="server" />
        <asp:Label id="lblTimeOffDistribution" runat="server" />
        <asp:Label id="lblPaidHours" runat="server" />
        <asp:TextBox id="txtPaidHours" runat="server" />
        <asp:Label id="lblUNPaidHours" runat="server" />
        <asp:TextBox id="txtUNPaidHours" runat="server" />
        <asp:Label id="lblCompHours" runat="server" />
        <asp:TextBox id="txtCompHours" runat="server" />
        <textarea id="txtAreaPTORequest" runat="server"></textarea>
        <asp:Label id="lblRequestText" runat="server" />
        <asp:HiddenField id="HiddenField1" runat="server" />
        <asp:Panel id="PnlConfirmPanel" runat="server" />
        <asp:Label id="lblConfirm" runat="server" />
        <asp:Button id="btnYesConfirm" runat="server" Text="YesConfirm" />
        <asp:Button id="btnNoConfirm" runat="server" Text="NoConfirm" />
    </form>
</body>
</HTML>
