<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PurchaseOrder_POClone.aspx.vb" Inherits="WebSuite.PurchaseOrder_POClone"%>
<HTML>
<head>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Clone Purchase Order</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlMain" runat="server" />
        <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="True" />
        <asp:Image ID="ImgListPONOS" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:TextBox ID="TxtPONO" runat="server" />
        <asp:Label ID="Label3" runat="server" />
        <asp:TextBox ID="TxtAjxVendor" runat="server" AutoPostBack="True" />
        <asp:Label ID="Label4" runat="server" />
        <asp:Image ID="imgListVendorID" runat="server" />
        <asp:Label ID="LblEmp" runat="server" />
        <asp:Label ID="lblShipTo" runat="server" />
        <asp:TextBox ID="txtShipToAjx" runat="server" AutoPostBack="True" />
        <asp:Image ID="ImgListShipToAddress" runat="server" />
        <asp:Label ID="Label5" runat="server" />
        <asp:DropDownList ID="cmbDay" runat="server" />
        <asp:DropDownList ID="cmbMonth" runat="server" />
        <asp:DropDownList ID="cmbYear" runat="server" />
        <asp:TextBox ID="txtShipAddress" runat="server" />
        <asp:Label ID="lblMemo" runat="server" />
        <asp:DropDownList ID="cmbShipTo" runat="server" AutoPostBack="True" DataTextField="ShipTo" />
        <asp:CheckBox ID="ChkIsActive" runat="server" />
        <asp:Label ID="Label2" runat="server" />
        <asp:DropDownList ID="cmbPaymenterm" runat="server" />
        <asp:CheckBox ID="ChkSkipCopyMemo" runat="server" />
        <asp:Panel ID="pnlBottom" runat="server" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmbSave" runat="server" AlternateText="cmbSave" />
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmbCancel" runat="server" AlternateText="cmbCancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <input type="hidden" id="HiddnDoPostBkPONO" name="HiddnDoPostBkPONO" value="0" />
        <input type="hidden" id="Hidden_DoPostBackTxtShipTo" name="Hidden_DoPostBackTxtShipTo" value="0" />
    </form>
</body>
</HTML>
