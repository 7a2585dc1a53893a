<%@ Page Language="vb" AutoEventWireup="false" Codebehind="../MemorizedInvoicesList.aspx.vb" Inherits="WebSuite.Billing_MemorizedInvoicesList"%>
<HTML>
<HEAD>
    <title>Memorized Invoices Due</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:GridView id="gridDue" runat="server" AutoGenerateColumns="False" EmptyDataText="No memorized invoices are due.">
            <Columns>
                <asp:BoundField DataField="RecurringName" HeaderText="Name" />
                <asp:BoundField DataField="Description" HeaderText="Description" />
                <asp:BoundField DataField="Frequency" HeaderText="Frequency" />
                <asp:BoundField DataField="NextDate" HeaderText="Due" DataFormatString="{0:d}" />
            </Columns>
        </asp:GridView>
    </form>
</body>
</HTML>
