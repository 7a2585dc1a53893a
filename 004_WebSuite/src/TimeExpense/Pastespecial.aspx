<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="PasteSpecial.aspx.vb" Inherits="WebSuite.Pastespecial" %>
<html>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script><title>Paste Special</title></head>
<body>
<form id="form1" method="post" runat="server">
<asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
<asp:ImageButton ID="cmdOk" runat="server" AlternateText="Ok" />
<asp:LinkButton ID="LnkOk" runat="server">Ok</asp:LinkButton>
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
<asp:LinkButton ID="lnkClose" runat="server">Close</asp:LinkButton>
<asp:CheckBox ID="chkPasteDate" runat="server" />
<asp:CheckBox ID="chkPasteProjID" runat="server" />
<asp:Image ID="img_PasteProjID" runat="server" />
<asp:CheckBox ID="chkPasteEmpID" runat="server" />
<asp:TextBox ID="txt_PasteEmpID" runat="server" />
<asp:Image ID="img_PasteEmpID" runat="server" />
<asp:CheckBox ID="chkPasteEG" runat="server" />
<asp:TextBox ID="txt_PasteEG" runat="server" />
<asp:Image ID="img_PasteEG" runat="server" />
<asp:TextBox ID="txtIncrDay" runat="server" />
<asp:CheckBox ID="chkDecr" runat="server" />
<asp:TextBox ID="txtDecr" runat="server" />
<asp:CheckBox ID="chkIncrTE" runat="server" />
<asp:CheckBox ID="chkIgnoreDupes" runat="server" />
<asp:TextBox ID="txt_PasteProjID" runat="server" />
<asp:TextBox ID="txt_calPasteDate" runat="server" />
<asp:HiddenField ID="currentDateString" runat="server" />
<asp:HiddenField ID="HiddenField1" runat="server" />
<asp:Label ID="Label2" runat="server" />
<asp:Label ID="Label3" runat="server" />
</form>
</body>
</html>
