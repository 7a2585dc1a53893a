<%@ Page Language="vb" AutoEventWireup="false" Codebehind="FileAttach_UploadFile.aspx.vb" Inherits="WebSuite.FileAttach_UploadFile"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Upload File</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server" enctype="multipart/form-data">
        <asp:Panel id="pnlMain" runat="server"></asp:Panel>
        <asp:Label id="Label1" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:Button id="cmdCancel" runat="server" />
        <asp:Button id="cmdAttach" runat="server" />
        <input type="file" id="myFile" runat="server" />
        <asp:Panel id="pnlWait" runat="server"></asp:Panel>
        <asp:Label id="lblUploadStatus" runat="server" />
        <asp:Label id="lblWaitStatus" runat="server" />
    </form>
</body>
</HTML>
