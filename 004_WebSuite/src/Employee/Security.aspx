<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Security.aspx.vb" Inherits="WebSuite.Security"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Security</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel id="mainDiv" runat="server">
            <asp:DropDownList id="ddShowList" runat="server" AutoPostBack="true">
                <asp:ListItem>Employee</asp:ListItem>
                <asp:ListItem>Security Profiles</asp:ListItem>
            </asp:DropDownList>
            <asp:Label id="lblEmployee" runat="server" Text="Employee:" />
            <asp:TextBox id="txtEmployee" runat="server" AutoPostBack="true" />
            <asp:CheckBox id="chkSecurity" runat="server" Text="Security on" />
            <asp:TextBox id="txtPassword" runat="server" TextMode="Password" />
            <asp:TextBox id="txtReType" runat="server" TextMode="Password" />
            <asp:ImageButton id="cmdChange" runat="server" AlternateText="Change" />
            <asp:LinkButton id="lnkChange" runat="server" Text="Change" />
            <asp:CheckBox id="chkSelect" runat="server" />
            <asp:DataGrid id="GrdModule" runat="server" AutoGenerateColumns="false">
                <Columns>
                    <asp:ButtonColumn CommandName="Select" Text="&gt;" />
                    <asp:BoundColumn DataField="MODID" />
                    <asp:TemplateColumn>
                        <ItemTemplate><asp:CheckBox id="CheckBox1" runat="server" Checked='<%# Eval("Rights") %>' /></ItemTemplate>
                    </asp:TemplateColumn>
                    <asp:BoundColumn DataField="MODNAME" />
                </Columns>
            </asp:DataGrid>
            <asp:GridView id="grdAccessName" runat="server" AutoGenerateColumns="false">
                <Columns>
                    <asp:TemplateField>
                        <ItemTemplate><asp:CheckBox id="CheckBox2" runat="server" Checked='<%# Eval("Rights") %>' /></ItemTemplate>
                    </asp:TemplateField>
                    <asp:BoundField DataField="ACCESSNAME" />
                </Columns>
            </asp:GridView>
            <asp:HiddenField id="hddChangeUserSecurity" runat="server" />
            <asp:HiddenField id="HiddenField1" runat="server" Value="0" />
            <asp:HiddenField id="HiddenField4" runat="server" Value="0" />
            <asp:ImageButton id="btnSave" runat="server" AlternateText="Save" />
            <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
            <asp:ImageButton id="btnReset" runat="server" AlternateText="Reset" />
            <asp:LinkButton id="lnkReset" runat="server" Text="Reset" />
            <asp:ImageButton id="btnReportSecurity" runat="server" AlternateText="ReportSecurity" />
            <asp:LinkButton id="lnkReportSecurity" runat="server" Text="ReportSecurity" />
            <a href="../Security/NSS.aspx" target="_blank">Security Profiles</a>
        </asp:Panel>
        <asp:Panel id="pnlTemplateName" runat="server" Visible="false">
            <asp:TextBox id="txtTemplateName" runat="server" />
        </asp:Panel>
        <asp:Panel id="conformationPanel" runat="server" style="display:none">
            <asp:Button id="btnYes" runat="server" Text="Yes" />
            <asp:Button id="btnNo" runat="server" Text="No" />
            <asp:Button id="btnCancel" runat="server" Text="Cancel" />
        </asp:Panel>
    </form>
</body>
</HTML>
