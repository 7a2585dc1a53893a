<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ProjectControl.aspx.vb" Inherits="WebSuite.BQWebSuite_ProjectControl.ProjectControl"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Project Control</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pannelTB" runat="server"></asp:Panel>
        <asp:ImageButton ID="btnHelp" runat="server" AlternateText="btnHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="btnPrint" runat="server" AlternateText="btnPrint" />
        <asp:LinkButton ID="lnkPrint" runat="server">lnkPrint</asp:LinkButton>
        <asp:Image ID="imgSkipECFor" runat="server" />
        <asp:LinkButton ID="lnkSkipECFor" runat="server">lnkSkipECFor</asp:LinkButton>
        <asp:ImageButton ID="btnFromBudget" runat="server" AlternateText="btnFromBudget" />
        <asp:LinkButton ID="lnkFromBudget" runat="server">lnkFromBudget</asp:LinkButton>
        <asp:ImageButton ID="btnClone" runat="server" AlternateText="btnClone" />
        <asp:LinkButton ID="lnkClone" runat="server">lnkClone</asp:LinkButton>
        <asp:ImageButton ID="btnSave" runat="server" AlternateText="btnSave" />
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:ImageButton ID="btncancel" runat="server" AlternateText="btncancel" />
        <asp:LinkButton ID="lnkcancel" runat="server">lnkcancel</asp:LinkButton>
        <asp:ImageButton ID="btnRefresh" runat="server" AlternateText="btnRefresh" />
        <asp:LinkButton ID="lnkRefresh" runat="server">lnkRefresh</asp:LinkButton>
        <asp:ImageButton ID="btnClose" runat="server" AlternateText="btnClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:Label ID="lblRows" runat="server" />
        <asp:Label ID="lblProjectGroup" runat="server" />
        <asp:Panel ID="PanelMain" runat="server"></asp:Panel>
        <asp:HiddenField ID="hddnECMesage" runat="server" />
        <asp:TextBox ID="txtProject" runat="server" AutoPostBack="True" />
        <asp:TextBox ID="txtProjectName" runat="server" />
        <asp:Label ID="lblProject" runat="server" />
        <asp:Label ID="lblProjectName" runat="server" />
        <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:Label ID="lblViewBy" runat="server" />
        <asp:Image ID="imgList" runat="server" />
        <asp:TextBox ID="txtAssignFlagFrmEmp" runat="server" />
        <asp:Panel ID="pAssign" runat="server"></asp:Panel>
        <asp:Label ID="Label1" runat="server" />
        <asp:RadioButton ID="rbEmployee" runat="server" AutoPostBack="True" GroupName="AssignType" />
        <asp:RadioButton ID="rbActivity" runat="server" AutoPostBack="True" GroupName="AssignType" />
        <asp:RadioButton ID="rbExpense" runat="server" AutoPostBack="True" GroupName="AssignType" />
        <asp:CheckBox ID="chkOnlyAssigned" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="chkShowActive" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="chkShowVendors" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="chkUnAssigned" runat="server" AutoPostBack="True" />
        <asp:LinkButton ID="EmployeeReAssign" runat="server">EmployeeReAssign</asp:LinkButton>
        <asp:DataGrid ID="GridProjectControl" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True">
            <Columns>
                <asp:BoundColumn DataField="ItemID" HeaderText="ID"></asp:BoundColumn>
                <asp:BoundColumn DataField="Item1" HeaderText="Name"></asp:BoundColumn>
                <asp:TemplateColumn HeaderText="Assign">
                    <ItemTemplate>
                        <asp:CheckBox ID="chkProjCtrl" runat="server" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Billable">
                    <ItemTemplate>
                        <asp:CheckBox ID="chkBillable" runat="server" Enabled="False" Checked='<%# Microsoft.VisualBasic.Conversion.Val(Eval("Billable") & "") <> 0 %>' />
                        <asp:Image ID="imgVendor" runat="server" />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Control Billable">
                    <ItemTemplate>
                        <asp:CheckBox ID="chkCtrlBillable" runat="server" Checked='<%# Microsoft.VisualBasic.Conversion.Val(Eval("ControlBillable") & "") <> 0 %>' />
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Active">
                    <ItemTemplate><asp:CheckBox ID="chkItemActive" runat="server" Enabled="False" Checked='<%# Microsoft.VisualBasic.Conversion.Val(Eval("IsActive") & "") <> 0 %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Classification">
                    <ItemTemplate>
                        <asp:DropDownList ID="ddPCClassification" runat="server"></asp:DropDownList>
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Classification">
                    <ItemTemplate>
                        <asp:TextBox ID="txtPCClassification" runat="server" Text='<%# Eval("EClassification") %>'></asp:TextBox>
                    </ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="EcPcID" Visible="False"></asp:BoundColumn>
            </Columns>
        </asp:DataGrid>
        <asp:HiddenField ID="hdnProject" runat="server" />
    </form>
</body>
</HTML>
