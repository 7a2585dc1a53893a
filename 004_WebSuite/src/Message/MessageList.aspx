<%@ Page Language="vb" AutoEventWireup="true" %>
<%-- The message list that the main frame's Messages tab and MessageView (after a delete) open: the user's messages, newest first. --%>
<script runat="server">
    Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Session("ID") <> Session.SessionID Then
            Response.Write(WebSuite.mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If
        Dim cn = CType(Session("cnGlobal"), System.Data.Common.DbConnection)
        If cn.State = System.Data.ConnectionState.Closed Then cn.Open()
        Dim cmd = cn.CreateCommand()
        cmd.CommandText = "SELECT MessageID, MessageDate, MessageFrom, Message FROM MessageTable WHERE MessageTo = ? AND (DeleteStatus <> 2 OR DeleteStatus IS NULL) ORDER BY MessageDate DESC"
        Dim p = cmd.CreateParameter()
        p.Value = Session("gs_UserID")
        cmd.Parameters.Add(p)
        Using r = cmd.ExecuteReader()
            gridMessages.DataSource = r
            gridMessages.DataBind()
        End Using
    End Sub
</script>
<HTML>
<HEAD>
    <script src="../INC/clientScripts.js" type="text/javascript"></script>
    <script src="../includes/help.js" type="text/javascript"></script>
    <title>Messages</title>
</HEAD>
<body>
    <form id="Form1" method="post" runat="server">
        <a href="MessageCompose.aspx">New message</a>
        <asp:GridView id="gridMessages" runat="server" AutoGenerateColumns="False">
            <Columns>
                <asp:BoundField DataField="MessageDate" HeaderText="Date" />
                <asp:BoundField DataField="MessageFrom" HeaderText="From" />
                <asp:HyperLinkField DataTextField="Message" DataNavigateUrlFields="MessageID" DataNavigateUrlFormatString="MessageView.aspx?MessageID={0}" HeaderText="Message" />
            </Columns>
        </asp:GridView>
    </form>
</body>
</HTML>
