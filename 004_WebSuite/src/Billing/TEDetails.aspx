<%@ Page Language="vb" AutoEventWireup="false" Codebehind="../TEELDetails.aspx.vb" Inherits="WebSuite.Billing_TEELDetails"%>
<HTML>
<HEAD>
    <title>Time Details</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:DataGrid id="gridDetails" runat="server" AutoGenerateColumns="False" DataKeyField="ID">
            <Columns>
                <asp:BoundColumn DataField="EntryDate" HeaderText="Date" DataFormatString="{0:d}" />
                <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" />
                <asp:BoundColumn DataField="ItemID" HeaderText="Activity" />
                <asp:BoundColumn DataField="Units" HeaderText="Hours" />
                <asp:BoundColumn DataField="Description" HeaderText="Description" />
                <asp:TemplateColumn HeaderText="On Invoice"><ItemTemplate><asp:CheckBox id="chkInclude" runat="server" Checked='<%# Eval("Status").ToString() = "L" %>' /></ItemTemplate></asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <asp:LinkButton id="lnkSave" runat="server" Text="Save" />
    </form>
</body>
</HTML>
