<%@ Page Language="vb" AutoEventWireup="false" Codebehind="Project_Assign.aspx.vb" Inherits="WebSuite.Project_Assign"%>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <script src="../includes/ServerEventHA.js" type="text/javascript"></script>
    <title>Assign</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <asp:Panel ID="pnlBottom" runat="server"></asp:Panel>
        <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="cmdHelp" />
        <asp:LinkButton ID="lnkHelp" runat="server">lnkHelp</asp:LinkButton>
        <asp:ImageButton ID="cmdSaveFS" runat="server" AlternateText="cmdSaveFS" />
        <asp:LinkButton ID="lnkSaveFS" runat="server">lnkSaveFS</asp:LinkButton>
        <asp:ImageButton ID="cmdUnAssigned" runat="server" AlternateText="cmdUnAssigned" />
        <asp:LinkButton ID="lnkUnAssigned" runat="server">lnkUnAssigned</asp:LinkButton>
        <asp:ImageButton ID="cmdAssigned" runat="server" AlternateText="cmdAssigned" />
        <asp:LinkButton ID="lnkAssigned" runat="server">lnkAssigned</asp:LinkButton>
        <asp:ImageButton ID="cmdClose" runat="server" AlternateText="cmdClose" />
        <asp:LinkButton ID="lnkClose" runat="server">lnkClose</asp:LinkButton>
        <asp:TextBox ID="txtFind" runat="server" />
        <asp:ImageButton ID="cmdFind" runat="server" AlternateText="cmdFind" />
        <asp:Label ID="Label2" runat="server" />
        <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>15</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>40</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>60</asp:ListItem><asp:ListItem>70</asp:ListItem><asp:ListItem>80</asp:ListItem><asp:ListItem>90</asp:ListItem><asp:ListItem>100</asp:ListItem><asp:ListItem>150</asp:ListItem><asp:ListItem>200</asp:ListItem><asp:ListItem>300</asp:ListItem><asp:ListItem>400</asp:ListItem><asp:ListItem>500</asp:ListItem></asp:DropDownList>
        <asp:CheckBox ID="chkShowAssigned" runat="server" AutoPostBack="True" />
        <asp:Panel ID="Panel2" runat="server"></asp:Panel>
        <asp:Label ID="lblViewBy" runat="server" />
        <asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="True"></asp:DropDownList>
        <asp:Label ID="lblSFS" runat="server" />
        <asp:TextBox ID="txtAssignFS" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgListSchdlID" runat="server" />
        <asp:CheckBox ID="ChckActiveProject" runat="server" AutoPostBack="True" />
        <asp:Panel ID="pnlGroupFilters" runat="server"></asp:Panel>
        <asp:CheckBox ID="chkProjectGrp" runat="server" />
        <asp:CheckBox ID="chkClientGrp" runat="server" />
        <asp:TextBox ID="txtPG" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgLstPG" runat="server" />
        <asp:TextBox ID="txtCG" runat="server" AutoPostBack="True" />
        <asp:Image ID="imgLstCG" runat="server" />
        <asp:DataGrid ID="gridAssignFS" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True">
            <Columns>
                <asp:BoundColumn DataField="ProjectID" HeaderText="Project"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectName" HeaderText="Project Name"></asp:BoundColumn>
                <asp:BoundColumn DataField="ClientID" HeaderText="Client Name"></asp:BoundColumn>
                <asp:BoundColumn DataField="ProjectConType" HeaderText="Contract Type"></asp:BoundColumn>
                <asp:TemplateColumn HeaderText="Assign">
                    <ItemTemplate><asp:CheckBox ID="ChkAsn" runat="server" Checked='<%# Microsoft.VisualBasic.Conversion.Val(Eval("Assign") & "") <> 0 %>' /></ItemTemplate>
                </asp:TemplateColumn>
            </Columns>
        </asp:DataGrid>
        <input type="hidden" id="hdnListPostback" name="hdnListPostback" value="0" />
    </form>
</body>
</HTML>
