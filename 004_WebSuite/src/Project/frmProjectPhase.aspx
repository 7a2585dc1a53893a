<%@ Page Language="vb" AutoEventWireup="false" Codebehind="frmProjectPhase.aspx.vb" Inherits="WebSuite.Project_frmProjectPhase"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>frmProjectPhase</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="Panel4" runat="server"></asp:Panel>
        <asp:Label ID="Label1" runat="server" />
        <asp:Panel ID="pnltolBar" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdSave" runat="server" AlternateText="cmdSave" />
        <asp:LinkButton ID="lnkSave" runat="server">lnkSave</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:Panel ID="pnlMain" runat="server"></asp:Panel>
        <asp:Label ID="lblProjectID" runat="server" />
        <asp:Label ID="lblCode" runat="server" />
        <asp:Label ID="lblToalProjPercent" runat="server" />
        <asp:Label ID="lblProjName" runat="server" />
        <asp:Label ID="lblPhase" runat="server" />
        <asp:Label ID="lblContractAmt" runat="server" />
        <asp:Label ID="lblFF" runat="server" />
        <asp:Label ID="lblContractType" runat="server" />
        <asp:Label ID="lblProjPhaseDescription" runat="server" />
        <asp:TextBox ID="txtProjectID" runat="server" />
        <asp:TextBox ID="txtProjPhaseDescription" runat="server" />
        <asp:TextBox ID="txtProjName" runat="server" />
        <asp:TextBox ID="txtProjTotalPercent" runat="server" AutoPostBack="True" />
        <asp:TextBox ID="txtFixedFee" runat="server" />
        <asp:TextBox ID="txtprojContractAmt" runat="server" />
        <asp:TextBox ID="txtProjPhase" runat="server" />
        <asp:DropDownList ID="cmbContractType" runat="server" AutoPostBack="True"><asp:ListItem Value="Hourly">Hourly</asp:ListItem><asp:ListItem Value="Fixed">Fixed</asp:ListItem><asp:ListItem Value="Percentage">Percentage</asp:ListItem><asp:ListItem Value="Hourly Not to Exceed">Hourly Not to Exceed</asp:ListItem><asp:ListItem Value="Recurring">Recurring</asp:ListItem><asp:ListItem Value="Recurring With Cap">Recurring With Cap</asp:ListItem><asp:ListItem Value="Recurring + Expense">Recurring + Expense</asp:ListItem><asp:ListItem Value="Cost + Fixed Fee">Cost + Fixed Fee</asp:ListItem><asp:ListItem Value="Cost + Percentage">Cost + Percentage</asp:ListItem><asp:ListItem Value="Marketing">Marketing</asp:ListItem><asp:ListItem Value="Overhead">Overhead</asp:ListItem></asp:DropDownList>
    </form>
</body>
</HTML>
