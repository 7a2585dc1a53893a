<%@ Page Language="vb" AutoEventWireup="false" Codebehind="ColumnChooser.aspx.vb" Inherits="WebSuite.ColumnChooser"%>
<HTML>
<HEAD>
    <title>Column Chooser</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:CheckBoxList id="chkColumns" runat="server" />
        <asp:Button id="cmdOK" runat="server" Text="OK" />
        <input type="button" value="Cancel" onclick="window.close();" />
    </form>
</body>
</HTML>
