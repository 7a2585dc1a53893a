<%@ Page Language="vb" AutoEventWireup="false" Codebehind="InvoiceChange.aspx.vb" Inherits="WebSuite.InvoiceChange"%>
<HTML>
<HEAD id="Head1" runat="server">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Invoice Change</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
        <asp:Image ID="memoTimeStamp" runat="server" />
        <asp:TextBox ID="txtChangeMemoTo" runat="server" />
        <asp:CheckBox ID="chkPostSatus" runat="server" />
        <asp:TextBox ID="txt_Template" runat="server" />
        <asp:CheckBox ID="chkChangeDateTo" runat="server" />
        <asp:CheckBox ID="chkChangMemo" runat="server" />
        <asp:CheckBox ID="chkTemplateTo" runat="server" />
        <asp:TextBox ID="txt_DateTo" runat="server" />
        <asp:ImageButton ID="ImgBtnBrowseTemplate" runat="server" AlternateText="ImgBtnBrowseTemplate" />
        <asp:CheckBox ID="chkChang2ndMemo" runat="server" />
        <asp:TextBox ID="txtChange2ndMemoTo" runat="server" />
        <asp:Image ID="memoTimeStamp2" runat="server" />
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:ImageButton ID="cmdOk" runat="server" AlternateText="cmdOk" />
        <asp:LinkButton ID="lnkClose" runat="server" Text="lnkClose" />
        <asp:LinkButton ID="lnkHelp" runat="server" Text="lnkHelp" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkOk" runat="server" Text="lnkOk" />
        <asp:HiddenField ID="currentDateString" runat="server" />
        <asp:RadioButtonList ID="rbtnPostSatus" runat="server"><asp:ListItem Value="Post" Selected="True">Post</asp:ListItem><asp:ListItem Value="Unpost">Unpost</asp:ListItem></asp:RadioButtonList>
    </form>
</body>
</HTML>
