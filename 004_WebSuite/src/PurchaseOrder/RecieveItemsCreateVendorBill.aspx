<%@ Page Language="vb" AutoEventWireup="false" Codebehind="PurchaseOrder_RecieveItemsCreateVendorBill.aspx.vb" Inherits="WebSuite.PurchaseOrder_RecieveItemsCreateVendorBill"%>
<HTML>
<head runat="server" id="Head1">
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <script src="../Shared/CustomDateValidation.js" type="text/javascript"></script>
    <title>Receive Items</title>
</head>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Panel ID="pnlSchedule" runat="server" />
        <asp:Label ID="lblVendorID" runat="server" />
        <asp:Label ID="lblScheduleStatus" runat="server" />
        <asp:Label ID="LblEmp" runat="server" />
        <asp:Label ID="Label1" runat="server" />
        <asp:Label ID="lblShipTo" runat="server" />
        <asp:TextBox ID="txtShipToAjx" runat="server" />
        <asp:TextBox ID="txtShipAddress" runat="server" />
        <asp:Label ID="lblMemo" runat="server" />
        <asp:TextBox ID="TxtAjxVendor" runat="server" />
        <asp:DropDownList ID="cmbShipTo" runat="server" DataTextField="ShipTo" />
        <asp:DropDownList ID="cmbDay" runat="server" />
        <asp:DropDownList ID="cmbMonth" runat="server" />
        <asp:DropDownList ID="cmbYear" runat="server" />
        <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="ChckShowAllPOS" runat="server" />
        <asp:Image ID="ImgListPONOS" runat="server" />
        <asp:Image ID="imgSubmit" runat="server" />
        <asp:Label ID="lblShipTo0" runat="server" />
        <asp:TextBox ID="txtApprovedBy" runat="server" />
        <asp:CheckBox ID="chkShowAll" runat="server" AutoPostBack="True" />
        <asp:CheckBox ID="ChkBxCreateVndrBill" runat="server" />
        <asp:CheckBox ID="CheckBox1" runat="server" AutoPostBack="True" />
        <asp:Label ID="lblAmount" runat="server" />
        <asp:Panel ID="CommandPanel" runat="server" />
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" />
        <asp:LinkButton ID="lnkHelp" runat="server">Help</asp:LinkButton>
        <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" />
        <asp:LinkButton ID="lnkPrint" runat="server">Print</asp:LinkButton>
        <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" />
        <asp:LinkButton ID="lnkCancel" runat="server">Cancel</asp:LinkButton>
        <asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" />
        <asp:LinkButton ID="lnkSubmit" runat="server">Submit</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
        <asp:LinkButton ID="lnkSave" runat="server">Save</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
        <asp:LinkButton ID="LnlClose" runat="server">LnlClose</asp:LinkButton>
        <asp:TextBox ID="TxtBxID_Hidden" runat="server" />
        <asp:DataGrid ID="GridPODetail" runat="server" AutoGenerateColumns="False" AllowSorting="True">
        <Columns>
            <asp:TemplateColumn Visible="False" HeaderText="Apply"><ItemTemplate><asp:CheckBox ID="ChckApply" runat="server" /></ItemTemplate></asp:TemplateColumn>
            <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
            <asp:TemplateColumn HeaderText="PODetailID"><ItemTemplate><asp:Label ID="PODetailID" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "PODetailID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="PODetailID" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "PODetailID") %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="POID" HeaderText="POID" ReadOnly="True" />
            <asp:TemplateColumn HeaderText="Project ID"><ItemTemplate><asp:Label ID="ProjectID" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "ProjectID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="ProjectID" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "ProjectID") %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="ClientID" HeaderText="ClientID" ReadOnly="True" />
            <asp:TemplateColumn HeaderText="Item ID"><ItemTemplate><asp:Label ID="ItemID" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "ItemID") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="ItemID" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "ItemID") %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:Label ID="Description" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Description") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="Description" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Description") %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:BoundColumn DataField="Units" HeaderText="Units" ReadOnly="True" SortExpression="Units" />
            <asp:TemplateColumn HeaderText="In Hand"><ItemTemplate><asp:Label ID="OnHand" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "ReceivedUnits") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="OnHand" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "ReceivedUnits") %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Receive"><ItemTemplate><asp:TextBox ID="TxtBxunitsRcvd" runat="server" Text="0" /></ItemTemplate><EditItemTemplate><asp:TextBox ID="TxtBxunitsRcvd" runat="server" Text="0" /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Rate"><ItemTemplate><asp:Label ID="Rate" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Rate") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="Rate" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Rate") %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:Label ID="Amount" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Amount") %>' /></ItemTemplate><EditItemTemplate><asp:Label ID="Amount" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Amount") %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Service"><ItemTemplate><asp:CheckBox ID="ChckBxSrvcExp" runat="server" Enabled="False" Checked='<%# Convert.ToString(DataBinder.Eval(Container.DataItem, "ItemType")) = "1" %>' /></ItemTemplate><EditItemTemplate><asp:CheckBox ID="ChckBxSrvcExp" runat="server" Enabled="False" Checked='<%# Convert.ToString(DataBinder.Eval(Container.DataItem, "ItemType")) = "1" %>' /></EditItemTemplate></asp:TemplateColumn>
            <asp:TemplateColumn HeaderText="Memo"><ItemTemplate><asp:LinkButton ID="LnkMemo" runat="server">+</asp:LinkButton><asp:TextBox ID="TextMemo" runat="server" /></ItemTemplate><EditItemTemplate><asp:LinkButton ID="LnkMemo" runat="server">+</asp:LinkButton><asp:TextBox ID="TextMemo" runat="server" /></EditItemTemplate></asp:TemplateColumn>
        </Columns>
</asp:DataGrid>
        <asp:Panel ID="pnlMemo" runat="server" />
        <asp:TextBox ID="txtMemo" runat="server" />
        <asp:LinkButton ID="lnkSaveMemo" runat="server">SaveMemo</asp:LinkButton>
        <input type="hidden" id="HiddnDoPostBkPONO" name="HiddnDoPostBkPONO" value="0" />
    </form>
</body>
</HTML>
