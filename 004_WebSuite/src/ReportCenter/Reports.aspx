<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Reports.Declarations.aspx.vb" Inherits="WebSuite.Reports"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Reports</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Label id="lblwarning" runat="server" />
        <asp:Panel id="Panel1" runat="server" />
        <asp:ImageButton id="cmdViewReports" runat="server" AlternateText="ViewReports" />
        <asp:LinkButton id="lnkHelp" runat="server" Text="Help" />
        <asp:LinkButton id="lnkFind" runat="server" Text="Find" />
        <asp:LinkButton id="lnkClose" runat="server" Text="Close" />
        <asp:ImageButton id="cmdClose" runat="server" AlternateText="Close" />
        <asp:Label id="Label1" runat="server" />
        <asp:Panel id="Panel2" runat="server" />
        <asp:LinkButton id="LinkButtonAging" runat="server" Text="LinkButtonAging" />
        <asp:LinkButton id="LinkButtonActivity" runat="server" Text="LinkButtonActivity" />
        <asp:LinkButton id="LinkButtonExpense" runat="server" Text="LinkButtonExpense" />
        <asp:LinkButton id="LinkButtonEmp" runat="server" Text="LinkButtonEmp" />
        <asp:LinkButton id="LinkButtonProject" runat="server" Text="LinkButtonProject" />
        <asp:LinkButton id="LinkButtonClient" runat="server" Text="LinkButtonClient" />
        <asp:LinkButton id="LinkButtonPayments" runat="server" Text="LinkButtonPayments" />
        <asp:LinkButton id="LinkButtonCompany" runat="server" Text="LinkButtonCompany" />
        <asp:LinkButton id="LinkButtonBilling" runat="server" Text="LinkButtonBilling" />
        <asp:Panel id="pnlBody" runat="server" />
        <asp:DropDownList id="ddToYear1" runat="server" />
        <asp:DropDownList id="ddToDay1" runat="server" />
        <asp:DropDownList id="ddToMonth1" runat="server" />
        <asp:DropDownList id="ddFromYear1" runat="server" />
        <asp:DropDownList id="ddFromDay1" runat="server" />
        <asp:DropDownList id="ddFromMonth1" runat="server" />
        <asp:DropDownList id="ddToYear" runat="server" />
        <asp:DropDownList id="ddToDay" runat="server" />
        <asp:DropDownList id="ddToMonth" runat="server" />
        <asp:Label id="LabelTo3" runat="server" />
        <asp:RadioButton id="optother3b" runat="server" />
        <asp:RadioButton id="optOther3a" runat="server" />
        <asp:Label id="LabelTo2" runat="server" />
        <asp:RadioButton id="optother2b" runat="server" />
        <asp:RadioButton id="optOther2a" runat="server" />
        <asp:Label id="LabelTo1" runat="server" />
        <asp:RadioButton id="optother1b" runat="server" />
        <asp:Label id="lblother" runat="server" />
        <asp:RadioButton id="optOther1a" runat="server" />
        <asp:Label id="lbldate" runat="server" />
        <asp:TextBox id="Date2b" runat="server" />
        <asp:Label id="LabelTo5" runat="server" />
        <asp:TextBox id="Date2a" runat="server" />
        <asp:RadioButton id="optdate2b" runat="server" />
        <asp:RadioButton id="optDate2a" runat="server" />
        <asp:Label id="LabelTo4" runat="server" />
        <asp:TextBox id="txt1b" runat="server" />
        <asp:LinkButton id="lnkList1b" runat="server" Text="List1b" />
        <asp:TextBox id="txt2a" runat="server" />
        <asp:TextBox id="txt2b" runat="server" />
        <asp:TextBox id="txt1a" runat="server" />
        <asp:TextBox id="txt3a" runat="server" />
        <asp:TextBox id="txt3b" runat="server" />
        <asp:LinkButton id="lnkList1a" runat="server" Text="List1a" />
        <asp:LinkButton id="lnkList2a" runat="server" Text="List2a" />
        <asp:LinkButton id="lnkList2b" runat="server" Text="List2b" />
        <asp:LinkButton id="lnkList3a" runat="server" Text="List3a" />
        <asp:LinkButton id="lnkList3b" runat="server" Text="List3b" />
        <asp:Label id="ToLabel2" runat="server" />
        <asp:Label id="FromLabel2" runat="server" />
        <asp:Label id="ToLabel1" runat="server" />
        <asp:LinkButton id="lnkToNextDay1" runat="server" Text="ToNextDay1" />
        <asp:LinkButton id="lnkToToday1" runat="server" Text="ToToday1" />
        <asp:LinkButton id="lnkToPrevDay1" runat="server" Text="ToPrevDay1" />
        <asp:LinkButton id="lnkFromNextDay1" runat="server" Text="FromNextDay1" />
        <asp:LinkButton id="lnkFromToday1" runat="server" Text="FromToday1" />
        <asp:LinkButton id="lnkFromPrevDay1" runat="server" Text="FromPrevDay1" />
        <asp:LinkButton id="lnkToNextDay" runat="server" Text="ToNextDay" />
        <asp:LinkButton id="lnkToToday" runat="server" Text="ToToday" />
        <asp:LinkButton id="lnkToPrevDay" runat="server" Text="ToPrevDay" />
        <asp:LinkButton id="lnkFromNextDay" runat="server" Text="FromNextDay" />
        <asp:LinkButton id="lnkFromToday" runat="server" Text="FromToday" />
        <asp:LinkButton id="lnkFromPrevDay" runat="server" Text="FromPrevDay" />
        <asp:DropDownList id="ddFromYear" runat="server" />
        <asp:DropDownList id="ddFromDay" runat="server" />
        <asp:DropDownList id="ddFromMonth" runat="server" />
        <asp:Label id="FromLabel1" runat="server" />
        <asp:Label id="Label11" runat="server" />
        <asp:Label id="Label9" runat="server" />
        <asp:Label id="Label7" runat="server" />
        <asp:Label id="Label5" runat="server" />
        <asp:DropDownList id="cboOther3b" runat="server" />
        <asp:DropDownList id="cboOther3a" runat="server" />
        <asp:DropDownList id="cboOther2b" runat="server" />
        <asp:DropDownList id="cboOther2a" runat="server" />
        <asp:DropDownList id="cboOther1b" runat="server" />
        <asp:DropDownList id="cboOther1a" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:LinkButton id="LnkHowDoI" runat="server" Text="LnkHowDoI" />
        <asp:Label id="Label4" runat="server" />
        <asp:LinkButton id="LinkButtonAnalysis" runat="server" Text="LinkButtonAnalysis" />
        <asp:ListBox id="lstreports" runat="server" AutoPostBack="True" />
        <asp:TextBox id="Date1b" runat="server" />
        <asp:TextBox id="Date1a" runat="server" />
        <asp:RadioButton id="optdate1b" runat="server" />
        <asp:RadioButton id="optDate1a" runat="server" />
        <asp:Label id="lblReports" runat="server" />
    </form>
</body>
</HTML>
