<%@ Page Language="vb" AutoEventWireup="false" %>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>List</title>
    <script type="text/javascript">
        // Pages through ListHandler.ashx (same query string as this pop-up) and puts the picked code
        // into the calling screen's box named by reqtextbxName.
        function getParam(name) {
            var m = new RegExp('[?&]' + name + '=([^&]*)').exec(location.search);
            return m ? decodeURIComponent(m[1].replace(/\+/g, ' ')) : '';
        }
        function loadPage(page) {
            var req = new XMLHttpRequest();
            req.open('GET', 'ListHandler.ashx' + (page ? '?PageNumber=' + page : location.search), true);
            req.onload = function () {
                var rows = req.responseText ? JSON.parse(req.responseText) : [];
                var tbl = document.getElementById('tblList'), pager = document.getElementById('divPager');
                tbl.innerHTML = ''; pager.innerHTML = '';
                if (rows.length == 0) { tbl.innerHTML = '<tr><td>No records</td></tr>'; return; }
                var pd = rows[0].PageData.split(',');
                for (var i = 1; i < rows.length; i++) {
                    var tr = tbl.insertRow(-1), id = rows[i].ID;
                    for (var k in rows[i]) tr.insertCell(-1).appendChild(document.createTextNode(rows[i][k]));
                    tr.style.cursor = 'pointer';
                    tr.onclick = (function (v) { return function () { pick(v); }; })(id);
                }
                for (var p = 1; p <= parseInt(pd[0]); p++) {
                    var a = document.createElement('a'); a.href = '#'; a.appendChild(document.createTextNode(p + ' '));
                    a.onclick = (function (n) { return function () { loadPage(n); return false; }; })(p);
                    pager.appendChild(a);
                }
            };
            req.send();
        }
        function pick(id) {
            var box = window.opener && window.opener.document.getElementById(getParam('reqtextbxName'));
            if (box) { box.value = id.split(' |. ')[0]; if (window.opener.gf_Picked) window.opener.gf_Picked(box); else if (box.onchange) box.onchange(); }
            window.close();
        }
    </script>
</HEAD>
<body onload="loadPage(0)">
    <table id="tblList"></table>
    <div id="divPager"></div>
</body>
</HTML>
