<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Home.aspx.vb" Inherits="WebSuite.Home"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Home</title>
    <script type="text/javascript">
        // asks the server whether memorized invoices are due (Home.aspx.vb fp_CheckMemorizedInvoices)
        function fCheckMemorizedInvoices() {
            var f = document.forms[0], t = f.elements['__EVENTTARGET'];
            if (!t) { t = document.createElement('input'); t.type = 'hidden'; t.name = '__EVENTTARGET'; f.appendChild(t); }
            t.value = 'CheckMemorizedInvoices'; f.submit();
        }
        // puts a handler's answer into an area of the page
        function fillArea(id, url) {
            var x = new XMLHttpRequest();
            x.onreadystatechange = function () { if (x.readyState == 4 && x.status == 200) document.getElementById(id).innerHTML = x.responseText; };
            x.open('GET', url, true); x.send(null);
        }
        // the messages and reminders areas, unless the page already says the user may not see them
        window.onload = function () {
            if (document.getElementById('lblMessagesContent').innerHTML == '') fillArea('lblMessagesContent', 'MultiPurposeAJAXFunctions.aspx?operation=GETMESSAGEDATA');
            if (document.getElementById('lblReminderContent').innerHTML == '') fillArea('lblReminderContent', 'MultiPurposeAJAXFunctions.aspx?operation=GETREMINDERDATA');
        };
    </script>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:CheckBox id="chkShowChart" runat="server" />
        <asp:Label id="Label4" runat="server" />
        <asp:DropDownList id="ddEmployeeID" runat="server" onchange="fillArea('QuickSummaryContent', 'GetSummary.aspx?path=' + encodeURIComponent(this.value))" />
        <asp:Label id="QuickSummaryContent" runat="server" />
        <asp:TreeView id="TN1" runat="server" />
        <asp:Label id="lblReminderContent" runat="server" />
        <asp:Label id="lblmsgCount" runat="server" />
        <asp:Label id="lblMessagesContent" runat="server" />
        <asp:HiddenField id="Hidden1" runat="server" />
    </form>
</body>
</HTML>
