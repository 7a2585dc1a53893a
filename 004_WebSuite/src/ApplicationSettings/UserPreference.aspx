<%@ Page Language="vb" AutoEventWireup="false" Codebehind="../UserPreference.aspx.vb" Inherits="WebSuite.UserPreference"%>
<HTML>
<HEAD>
    <title>Preferences</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <p>E-mail me when</p>
        <asp:CheckBox id="chkNotifyToDo" runat="server" Text="a to-do task is assigned" /><br />
        <asp:CheckBox id="chkNotifyPTO" runat="server" Text="a PTO request is submitted to me" /><br />
        <asp:CheckBox id="chkNotifyPTOAppRej" runat="server" Text="a PTO request is approved or rejected" /><br />
        <asp:CheckBox id="chkNotifyTNE" runat="server" Text="time or expenses are submitted to me" /><br />
        <asp:CheckBox id="chkNotifyTNEAppRej" runat="server" Text="time or expenses are approved" /><br />
        <asp:CheckBox id="chkNotifyTNERej" runat="server" Text="time or expenses are rejected" /><br />
        <asp:CheckBox id="chkNotifyInv" runat="server" Text="an invoice is submitted to me" /><br />
        <asp:CheckBox id="chkNotifyPO" runat="server" Text="a purchase order is submitted to me" /><br />
        <asp:CheckBox id="chkNotifyVB" runat="server" Text="a vendor bill is submitted to me" /><br />
        <asp:CheckBox id="chkNotifyAllocate" runat="server" Text="hours or units are allocated" /><br />
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
        <asp:Label id="lblStatus" runat="server" />
    </form>
</body>
</HTML>
