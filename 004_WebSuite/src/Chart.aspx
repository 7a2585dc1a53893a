<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Chart.aspx.vb" Inherits="WebSuite.Chart"%>
<%@ Register TagPrefix="asp" Namespace="System.Web.UI.DataVisualization.Charting" Assembly="WebSuite" %>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Chart</title>
</HEAD>
<body>
    <form id="form1" method="post" runat="server">
        <asp:Chart ID="Chart2" runat="server" />
    </form>
</body>
</HTML>
