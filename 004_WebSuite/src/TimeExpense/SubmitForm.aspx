<%@ Page Language="vb" AutoEventWireup="false" Codebehind="..\SubmitForm.aspx.vb" Inherits="WebSuite.SubmitForm" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Submit</title>
</HEAD>
<body>
<form id="Form1" method="post" runat="server">
    <input type="hidden" id="HiddenShowReminder" name="HiddenShowReminder" value="0" />
    <asp:Panel ID="Panel1" runat="server">
        <asp:Label ID="Label35" runat="server" Text="Submit to:" />
        <div id="divSubmitTo" runat="server">
            <asp:RadioButton ID="rbClientmanager" runat="server" GroupName="grpSubmit" Text="Client manager" /><br />
            <asp:RadioButton ID="rbProjManager" runat="server" GroupName="grpSubmit" Text="Project manager" /><br />
            <asp:RadioButton ID="rbEmpManager" runat="server" GroupName="grpSubmit" Text="Employee manager" /><br />
            <asp:RadioButton ID="rbSubmitTo" runat="server" GroupName="grpSubmit" Text="Submit to" />
            <asp:DropDownList ID="cmbEmp" runat="server" />
            <asp:CheckBox ID="chk_ShowVendors" runat="server" Text="Show vendors" AutoPostBack="True" />
        </div>
        <div id="divCustom" runat="server" style="display:none">
            <asp:Label ID="lblCustom" runat="server" /><asp:DropDownList ID="cmbCustomValidationDropDown" runat="server" />
        </div>
        <asp:RadioButton ID="rbApprove" runat="server" GroupName="grpSubmit" Text="Approve" /><br />
        <asp:RadioButton ID="rbReject" runat="server" GroupName="grpSubmit" Text="Reject" /><br />
        <asp:RadioButton ID="rbUnSubmit" runat="server" GroupName="grpSubmit" Text="Withdraw (unsubmit)" /><br />
        <asp:Label ID="Label58" runat="server" Text="Type:" /><asp:DropDownList ID="cmbSubmitType" runat="server" /><br />
        <asp:Label ID="Label56" runat="server" Text="Memo:" /><img id="memoTimeStamp" runat="server" alt="Time stamp" />
        <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
    </asp:Panel>
    <asp:ImageButton ID="imgbtnOK" runat="server" AlternateText="OK" /><asp:LinkButton ID="lnkOK" runat="server" Text="OK" />
    <asp:ImageButton ID="imgbtnCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</form>
</body>
</HTML>
