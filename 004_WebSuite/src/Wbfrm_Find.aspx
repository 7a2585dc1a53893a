<%@ Page Language="vb" AutoEventWireup="false" Codebehind="wbfrmFind.aspx.vb" Inherits="WebSuite.Wbfrm_Find"%>
<HTML>
<HEAD>
    <script src="INC/clientScripts.js" type="text/javascript"></script>
    <script src="includes/help.js" type="text/javascript"></script>
    <title>Find</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:LinkButton id="cmdHelp" runat="server" />
        <asp:ImageButton id="cmdClear2" runat="server" />
        <asp:LinkButton id="cmdClear" runat="server" />
        <asp:ImageButton id="cmdFind" runat="server" />
        <asp:LinkButton id="cmdSearch" runat="server" />
        <asp:ImageButton id="cmdClose" runat="server" />
        <asp:LinkButton id="lnkClose" runat="server" />
        <asp:Panel id="Pnl_Right" runat="server"></asp:Panel>
        <asp:Panel id="Panel2" runat="server"></asp:Panel>
        <asp:Label id="lbl_DataTables" runat="server" />
        <asp:ListBox id="lb_DataTables" runat="server" AutoPostBack="True" />
        <asp:Label id="lbl_keyword" runat="server" />
        <asp:Label id="lbl_match" runat="server" />
        <asp:CheckBox id="ckb_1" runat="server" />
        <asp:Label id="Label2" runat="server" />
        <asp:Label id="Label3" runat="server" />
        <asp:TextBox id="txt_keyword1" runat="server" />
        <asp:DropDownList id="cmbMatch1" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
        <asp:CheckBox id="ckb_2" runat="server" />
        <asp:RadioButtonList id="chk1" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txt_keyword2" runat="server" />
        <asp:DropDownList id="cmbMatch2" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
        <asp:CheckBox id="ckb_3" runat="server" />
        <asp:RadioButtonList id="chk2" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txt_keyword3" runat="server" />
        <asp:DropDownList id="cmbMatch3" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
        <asp:CheckBox id="ckb_4" runat="server" />
        <asp:RadioButtonList id="chk3" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txt_keyword4" runat="server" />
        <asp:DropDownList id="cmbMatch4" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
        <asp:CheckBox id="ckb_5" runat="server" />
        <asp:RadioButtonList id="chk4" runat="server" RepeatDirection="Horizontal"><asp:ListItem Selected="True">And</asp:ListItem><asp:ListItem>Or</asp:ListItem></asp:RadioButtonList>
        <asp:TextBox id="txt_keyword5" runat="server" />
        <asp:RadioButtonList id="chk_optall" runat="server"><asp:ListItem Selected="True">All fields</asp:ListItem><asp:ListItem>Selected field</asp:ListItem></asp:RadioButtonList>
        <asp:DropDownList id="ddl_values" runat="server" />
        <asp:Label id="Label1" runat="server" />
        <asp:DropDownList id="cmbMatch5" runat="server"><asp:ListItem>Any Part of Field</asp:ListItem><asp:ListItem>Whole Field</asp:ListItem><asp:ListItem>Start of Field</asp:ListItem></asp:DropDownList>
        <asp:TextBox id="TextBox1" runat="server" />
        <div id="lblStatus" runat="server"></div>
    </form>
</body>
</HTML>
