<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="WebiTimer.aspx.vb" Inherits="WebSuite.WebiTimer" %>
<html>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script><title>Timer</title>
<script type="text/javascript">
// Start notes the clock time; Stop puts the elapsed time in txtTime (hours) and time (hh:mm) for Log.
var timerStart = null;
function startTimer() {
    timerStart = new Date();
    var h = timerStart.getHours(), m = timerStart.getMinutes();
    document.getElementById('txtStartTime').value = ((h + 11) % 12 + 1) + ':' + (m < 10 ? '0' : '') + m + (h < 12 ? ' AM' : ' PM');
    return false;
}
function stopTimer() {
    if (timerStart == null) return false;
    var mins = Math.round((new Date() - timerStart) / 60000);
    document.getElementById('txtTime').value = (mins / 60).toFixed(2);
    document.getElementById('time').value = (mins < 600 ? '0' : '') + Math.floor(mins / 60) + ':' + (mins % 60 < 10 ? '0' : '') + (mins % 60);
    return false;
}
</script>
</head>
<body>
<form id="watch" method="post" runat="server">
<asp:Panel ID="pnlMain" runat="server"></asp:Panel>
<asp:Label ID="lbl_AdjTime" runat="server" />
<asp:TextBox ID="txtTime" runat="server" />
<asp:Label ID="lbl_hrs1" runat="server" />
<asp:Label ID="lbl_beep" runat="server" />
<asp:TextBox ID="txtBeep" runat="server" />
<asp:Label ID="Label1" runat="server" />
<asp:Label ID="lblHrs" runat="server" />
<asp:Label ID="lblMins" runat="server" />
<asp:Label ID="lblSecs" runat="server" />
<asp:CheckBox ID="chkFlag1" runat="server" />
<asp:CheckBox ID="chkFlag2" runat="server" />
<asp:CheckBox ID="chkFlag3" runat="server" />
<asp:ListBox ID="lbHrs" runat="server" />
<asp:ListBox ID="lbMins" runat="server" />
<asp:ListBox ID="lbSecs" runat="server" />
<asp:TextBox ID="time" runat="server" />
<asp:Panel ID="btnMore" runat="server"></asp:Panel>
<asp:Panel ID="btnInfo" runat="server"></asp:Panel>
<asp:DropDownList ID="ddDay" runat="server" />
<asp:DropDownList ID="ddMonth" runat="server" />
<asp:DropDownList ID="ddYear" runat="server" />
<asp:Label ID="lbl_date" runat="server" />
<asp:Label ID="lbl_Activity" runat="server" />
<asp:Label ID="lbl_Project" runat="server" />
<asp:Label ID="lbl_emp" runat="server" />
<asp:TextBox ID="txtempproj2" runat="server" />
<asp:Label ID="lbl_ProjName" runat="server" />
<asp:TextBox ID="txtActivity" runat="server" />
<asp:Label ID="lbl_ActDesc" runat="server" />
<asp:TextBox ID="txtProjectName" runat="server" />
<asp:TextBox ID="txtTEDescription" runat="server" />
<asp:TextBox ID="txtempProj" runat="server" />
<asp:Image ID="lstProject" runat="server" />
<asp:Label ID="lbl_BR" runat="server" />
<asp:Label ID="lbl_CR" runat="server" />
<asp:TextBox ID="txtCR" runat="server" />
<asp:TextBox ID="txtBR" runat="server" />
<asp:Label ID="lbl_tax1" runat="server" />
<asp:TextBox ID="TxtTax1" runat="server" />
<asp:Label ID="lbl_tax2" runat="server" />
<asp:TextBox ID="TxtTax2" runat="server" />
<asp:Label ID="lbl_tax3" runat="server" />
<asp:TextBox ID="TxtTax3" runat="server" />
<asp:TextBox ID="txtBhrs" runat="server" />
<asp:CheckBox ID="chkBhrs" runat="server" />
<asp:LinkButton ID="lnkNextDay" runat="server">Next Day</asp:LinkButton>
<asp:LinkButton ID="lnkToday" runat="server">Today</asp:LinkButton>
<asp:LinkButton ID="lnkPreviousDay" runat="server">Previous Day</asp:LinkButton>
<asp:Image ID="lstEmp" runat="server" />
<asp:Image ID="lstActivity" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" />
<asp:CheckBox ID="chkXtra" runat="server" />
<asp:CheckBox ID="chkOT" runat="server" />
<asp:CheckBox ID="chkFilters" runat="server" />
<asp:Label ID="lblStatus" runat="server" />
<asp:TextBox ID="txtMinTimeIncrement" runat="server" />
<asp:TextBox ID="txtStartTime" runat="server" />
<asp:Panel ID="pnlMemo" runat="server"></asp:Panel>
<asp:Label ID="lblMemo" runat="server" />
<asp:TextBox ID="txtTEMemo" runat="server" />
<asp:Panel ID="pnlTB" runat="server"></asp:Panel>
<asp:Image ID="btnHelp" runat="server" />
<asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
<asp:ImageButton ID="btnNew" runat="server" AlternateText="New" />
<asp:LinkButton ID="lnkNew" runat="server">New</asp:LinkButton>
<asp:ImageButton ID="cmdStart" runat="server" AlternateText="Start" OnClientClick="return startTimer();" />
<asp:LinkButton ID="lnkStart" runat="server">Start</asp:LinkButton>
<asp:ImageButton ID="cmdStop" runat="server" AlternateText="Stop" OnClientClick="return stopTimer();" />
<asp:LinkButton ID="lnkStop" runat="server">Stop</asp:LinkButton>
<asp:ImageButton ID="btnClear" runat="server" AlternateText="Clear" />
<asp:LinkButton ID="lnkClear" runat="server">Clear</asp:LinkButton>
<asp:ImageButton ID="btnLog" runat="server" AlternateText="Log" />
<asp:LinkButton ID="lnkLog" runat="server">Log</asp:LinkButton>
<asp:ImageButton ID="btnClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
<asp:CheckBox ID="chkRem" runat="server" />
<asp:HiddenField ID="CallFromFrmList" runat="server" />
</form>
</body>
</html>
