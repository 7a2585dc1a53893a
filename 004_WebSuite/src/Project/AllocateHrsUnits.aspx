<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Project_AllocateHrsUnits.aspx.vb" Inherits="WebSuite.AllocateHrsUnits.Project_AllocateHrsUnits"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Allocate Hours and Units</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pannelTB" runat="server"></asp:Panel>
        <asp:ImageButton ID="btnHelp" runat="server" AlternateText="btnHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="btnPrint" runat="server" AlternateText="btnPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server">lnkPrint</asp:LinkButton>
        <asp:ImageButton ID="btnNew" runat="server" AlternateText="btnNew" />
        <asp:LinkButton ID="lnkNew" runat="server">lnkNew</asp:LinkButton>
        <asp:ImageButton ID="cmddelete" runat="server" AlternateText="cmddelete" />
        <asp:LinkButton ID="lnkDelete" runat="server">lnkDelete</asp:LinkButton>
        <asp:ImageButton ID="btnSave" runat="server" AlternateText="btnSave" />
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="cmdUpdate" />
        <asp:LinkButton ID="lnkUpdate" runat="server">lnkUpdate</asp:LinkButton>
        <asp:Label ID="lblProjectGroup" runat="server" />
        <asp:ImageButton ID="btnRefresh" runat="server" AlternateText="btnRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server">lnkRefresh</asp:LinkButton>
        <asp:ImageButton ID="btnClose" runat="server" AlternateText="btnClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:Panel ID="panelmain" runat="server"></asp:Panel>
        <asp:Label ID="lblProjectID" runat="server" />
        <asp:TextBox ID="txtProject" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblEmployeeID" runat="server" />
        <asp:TextBox ID="txtEmployee" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgList" runat="server" />
        <asp:Image ID="imglstEmp" runat="server" />
        <asp:Label ID="lblViewBy" runat="server" />
        <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:CheckBox ID="chk_Vendor" runat="server" AutoPostBack="True" />
        <asp:Panel ID="panelmain2" runat="server"></asp:Panel>
        <asp:Label ID="lblStartDate" runat="server" />
        <asp:Label ID="lblActivity" runat="server" />
        <asp:TextBox ID="txtActivity" runat="server" />
        <asp:Label ID="lblEndDate" runat="server" />
        <asp:Label ID="lblExpense" runat="server" />
        <asp:Label ID="lblControlUnits" runat="server" />
        <asp:TextBox ID="txtExpense" runat="server" />
        <asp:Label ID="lblControlHrs" runat="server" />
        <asp:TextBox ID="txtControlHours" runat="server" />
        <asp:TextBox ID="txtControlUnits" runat="server" />
        <asp:Image ID="imgLstAct" runat="server" />
        <asp:Image ID="imgLstExp" runat="server" />
        <asp:DropDownList ID="ddStartDay" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddStartMonth" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddStartYear" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddEndDay" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddEndMonth" runat="server"></asp:DropDownList>
        <asp:DropDownList ID="ddEndYear" runat="server"></asp:DropDownList>
        <asp:Label ID="l" runat="server" />
        <asp:DataGrid ID="gridEmpControlData" runat="server" AutoGenerateColumns="False" AllowSorting="True">
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="Select"></asp:ButtonColumn>
                <asp:BoundColumn DataField="LineID" Visible="False"></asp:BoundColumn>
                <asp:BoundColumn DataField="EmployeeID" SortExpression="EmployeeID" HeaderText="Employee ID"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" HeaderText="Project ID"></asp:BoundColumn>
                <asp:BoundColumn DataField="ID" SortExpression="ID" HeaderText="ID"></asp:BoundColumn>
                <asp:BoundColumn DataField="Units" SortExpression="Units" HeaderText="Units"></asp:BoundColumn>
                <asp:TemplateColumn HeaderText="Expense">
                    <ItemTemplate><asp:CheckBox ID="chkIsExpense" runat="server" Enabled="False" Checked='<%# Microsoft.VisualBasic.Conversion.Val(Eval("IsExpense") & "") <> 0 %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Group">
                    <ItemTemplate><asp:CheckBox ID="chkIsEmpGroup" runat="server" Enabled="False" Checked='<%# Microsoft.VisualBasic.Conversion.Val(Eval("IsEmployeeGroup") & "") <> 0 %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Item Group">
                    <ItemTemplate><asp:CheckBox ID="chkIsItemGroup" runat="server" Enabled="False" Checked='<%# Microsoft.VisualBasic.Conversion.Val(Eval("IsItemGroup") & "") <> 0 %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="StartDate" HeaderText="Start" DataFormatString="{0:d}"></asp:BoundColumn>
                <asp:BoundColumn DataField="EndDate" HeaderText="End" DataFormatString="{0:d}"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField ID="lineid" runat="server" />
        <asp:HiddenField ID="hdnViewBY" runat="server" />
        <asp:HiddenField ID="hdnMore" runat="server" />
        <asp:HiddenField ID="hdnAllocateGrid" runat="server" />
        <asp:HiddenField ID="postback" runat="server" />
        <asp:HiddenField ID="hdnEmployee" runat="server" />
        <asp:HiddenField ID="hdnActivity" runat="server" />
        <asp:HiddenField ID="hdnExpense" runat="server" />
        <input type="hidden" id="hdn_doPostBackProject" name="hdn_doPostBackProject" value="0" />
    </form>
</body>
</HTML>
