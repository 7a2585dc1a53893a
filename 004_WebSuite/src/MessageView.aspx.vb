' Shows one message to the signed-in user, gated by a session check and per-user permission flags.
' On the first request it loads the security settings into session flags, applies them to the
' toolbar controls, then loads the message named by the MessageID request value. The message is
' only read if the user is its sender or recipient; it is marked read when the user is the
' recipient, and the unread inbox count is refreshed. The load stores the message's DeleteStatus
' in ViewState, and the delete handlers use it on postback to choose between removing the row or
' updating its status. The link-file handlers register a script that opens the attachment window.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Message_MessageView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Filled only during the first load, so postback handlers read Request("MessageID") directly
    ''' instead of this field.
    ''' </summary>
    Private fs_MessageId As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch writes the expiry message and ends the response, so nothing below runs for a
        ' stale session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Page.IsPostBack Then

        Else
            ' Must run first, because fp_ImplementSecurities reads the session flags this call
            ' sets.
            fp_getUserSecurityMessage()
            fp_ImplementSecurities()

            ' With no MessageID, the text boxes stay empty and no DeleteStatus is stored in
            ' ViewState.
            If Request("MessageID") <> Nothing Then
                fs_MessageId = Request("MessageID")
                fp_getMessage()
            End If
        End If

    End Sub

    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        Dim lsScript As String

        ' The id is URL-encoded and then JavaScript-escaped so it fits inside the single-quoted
        ' literal passed to window.open.
        lsScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request("MessageID")))
        lsScript = lsScript & "&Type=" & FileAttachmentEntryType.Messaging & "'"

        If Request("MessageID") <> "" Then
            ' The script is only registered for a non-empty MessageID; otherwise the postback
            ' renders with no popup.
            ClientScript.RegisterClientScriptBlock(GetType(Message_MessageView), "MyWin", _
                                              (lsScript & _
                                               ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>"))
        End If
    End Sub
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If Request("MessageID") = Nothing Then
            Exit Sub
        End If
        If Session("giMS_AllowDelete") = False Then
            Exit Sub
        End If
        ' The positional ? markers bind in the order the parameters are added, so the user id
        ' fills both the To and From slots. New Guid throws on malformed id text, and nothing here
        ' catches it.
        Using lcmd_Owner As New OleDbCommand("SELECT count(*) FROM MessageTable WHERE MessageID = ? AND (MessageTo = ? OR MessageFrom = ?)", Session("cnGlobal"))
            lcmd_Owner.Parameters.Add("@MessageID", OleDbType.Guid).Value = New Guid(CStr(Request("MessageID")))
            lcmd_Owner.Parameters.AddWithValue("@MessageTo", CStr(Session("gs_UserID")))
            lcmd_Owner.Parameters.AddWithValue("@MessageFrom", CStr(Session("gs_UserID")))
            If CInt(lcmd_Owner.ExecuteScalar()) = 0 Then
                Exit Sub
            End If
        End Using
        ' DeleteStatus comes from fp_getMessage. Any value other than "0" removes the row and its
        ' attachments; a missing value compares as empty and also takes this branch.
        If Me.ViewState("DeleteStatus") <> "0" Then
            gf_ExecuteQuery(Session("cnGlobal"), "DELETE FROM MessageTable WHERE MessageID IN('" & Replace(Request("MessageID"), "'", "''") & "')")
            gp_DeleteAttachedFiles(Request("MessageID"), "Messaging", FileAttachmentEntryType.Messaging)
        Else
            ' Val turns non-numeric text into 0. With no query value the status becomes 2, which
            ' the unread count in fp_getMessage excludes.
            If Request.QueryString("DeleteStatus") IsNot Nothing Then
                gf_ExecuteQuery(Session("cnGlobal"), "UPDATE MessageTable SET DeleteStatus=" & Val(Request.QueryString("DeleteStatus")) & " WHERE MessageID =" & gf_AppendSQLInsertString(Request.QueryString("MessageID"), "GUID", CStr(Session("gs_DataProvider"))))
            Else
                gf_ExecuteQuery(Session("cnGlobal"), "UPDATE MessageTable SET DeleteStatus=2 WHERE MessageID =" & gf_AppendSQLInsertString(Request.QueryString("MessageID"), "GUID", CStr(Session("gs_DataProvider"))))
            End If

        End If

        ' Reached only after one of the three branches has run; the earlier guards exit without
        ' redirecting.
        Response.Redirect("MessageList.aspx")
    End Sub

    Private Sub fp_getMessage()
        Dim ldr As OleDbDataReader = Nothing
        Dim ls_MessageTo As String = ""
        Try
            Dim cmd As OleDbCommand = Nothing
            Dim ls_Sql As String = ""
            Dim lg_MessageId As Guid

            ' Only text that parses as a GUID reaches the SQL built below; anything else leaves
            ' the page empty.
            If Not Guid.TryParse(fs_MessageId, lg_MessageId) Then
                Exit Sub
            End If

            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ' SQL Server takes a braced string literal, while other providers get the ODBC
                ' {guid {...}} escape.
                ls_Sql = "SELECT * FROM MessageTable WHERE (MessageID = '{" & fs_MessageId & "}')"
            Else
                ls_Sql = "SELECT * FROM MessageTable WHERE (MessageID = {guid {" & fs_MessageId & "}})"
            End If
            ls_Sql &= " AND (MessageTo = ? OR MessageFrom = ?)"

            cmd = New OleDbCommand(ls_Sql, HttpContext.Current.Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@MessageTo", CStr(Session("gs_UserID")))
            cmd.Parameters.AddWithValue("@MessageFrom", CStr(Session("gs_UserID")))
            ldr = cmd.ExecuteReader()

            ' Only the first matching row is read.
            If ldr.HasRows Then
                ldr.Read()
                txtFromID.Text = CStr(ldr("MessageFrom"))
                txtMessage.Text = "From : " & ldr("MessageFrom")
                txtMessage.Text += Environment.NewLine & "To : " & ldr("MessageTo")
                Me.ViewState("DeleteStatus") = ldr("DeleteStatus")
                Dim ls_HasLinkedFiles As String = ldr("HasLinkedFiles").ToString
                Dim ls_Details As String = Environment.NewLine & "Date : " & ldr("MessageDate") & Environment.NewLine & Environment.NewLine & ldr("Message")
                ls_MessageTo = ldr("MessageTo").ToString
                ' Closed early so the later scalar and update queries can use the same session
                ' connection without an open reader.
                ldr.Close()

                ' An empty or "0" flag skips the LinkedFiles query. Any other value counts the
                ' attachment rows of the messaging type.
                If (ls_HasLinkedFiles = "") Or (ls_HasLinkedFiles = "0") Then
                    txtMessage.Text += Environment.NewLine & "Link Files : 0"
                    lnkLinkFile.ToolTip = "(0) Link Files"
                    cmdLinkFile.ToolTip = "(0) Link Files"
                Else
                    Dim TotalCount As Object
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        TotalCount = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles where LinkedRecordID='{" & fs_MessageId & "}' AND EntryType=" & FileAttachmentEntryType.Messaging & ";", Session("cnGlobal"))
                    Else
                        TotalCount = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles where LinkedRecordID={guid {" & fs_MessageId & "}} AND EntryType=" & FileAttachmentEntryType.Messaging & ";", Session("cnGlobal"))
                    End If

                    txtMessage.Text += Environment.NewLine & "Link Files : " & TotalCount
                    lnkLinkFile.ToolTip = "(" & TotalCount & ") Link Files"
                    cmdLinkFile.ToolTip = "(" & TotalCount & ") Link Files"
                End If
                ' Appended last so the text reads From, To, Link Files, Date, then the body.
                txtMessage.Text += ls_Details

            End If
            If Not ldr.IsClosed Then ldr.Close()
            cmd.Dispose()

            ' Compared case-insensitively, so only the recipient, not the sender, sets
            ' MessageReaded to -1.
            If Session("gs_UserID").ToString.ToUpper = ls_MessageTo.ToUpper Then
                Dim ls_strSql As String

                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ls_strSql = "UPDATE MessageTable SET MessageReaded = -1 WHERE MessageID ='{" & fs_MessageId & "}'"
                Else
                    ls_strSql = "UPDATE MessageTable SET MessageReaded = -1 WHERE MessageID = {guid {" & fs_MessageId & "}}"
                End If

                gf_ExecuteQuery(Session("cnGlobal"), ls_strSql)
            End If

            Dim MessageCount As Object
            ' Counts rows with MessageReaded=0 that are not soft-deleted. For example, 3 gives
            ' "Inbox (3)", and 0 gives plain "Inbox".
            MessageCount = gf_ExecuteQueryScalar(
                "SELECT count(*) FROM MessageTable where MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' and MessageReaded=0 AND DeleteStatus <> 2;", Session("cnGlobal"))
            lnkInbox.Text = "Inbox" & IIf(MessageCount = "" Or MessageCount = 0, "", " (" & MessageCount & ")")

        Catch ex As Exception
        Finally
            ' Exceptions are caught without action, so the page still renders whatever fields were
            ' filled before the failure.
            If ldr IsNot Nothing AndAlso Not ldr.IsClosed Then ldr.Close()
        End Try
    End Sub
    Private Sub fp_ImplementSecurities()
        ' Without read permission the response ends with the permission message. Send and delete
        ' only disable controls, and cmdDelete_Click re-checks its flag.
        If Session("giMS_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giMS_AllowSend") = False Then
            cmdForward.Enabled = False
            lnkForward.Enabled = False
            cmdReply.Enabled = False
            lnkReply.Enabled = False
            lnkComposeMessage.Enabled = False
        End If
        If Session("giMS_AllowDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Starts with all flags True and four slots of 1, then parses a pipe-separated settings string
    ''' of single-character values. Only the first three slots are used: read, send and delete.
    ''' </summary>
    Private Function fp_getUserSecurityMessage() As Boolean
        Dim lsSecurityValue As String
        Dim lbaSecurityValues(3) As Byte
        Dim lb_SecuredItem As Integer = 0
        Dim lw_Index As Short

        Session("giMS_AllowRead") = True
        Session("giMS_AllowSend") = True
        Session("giMS_AllowDelete") = True

        For lw_Index = 0 To 3
            lbaSecurityValues(lw_Index) = "1"
        Next

        lsSecurityValue = gf_GetSecuritySettings(37, CStr(Session("gs_UserID")), Session("cnGlobal"), True, False)

        ' Replace does not re-scan its own output, so "|||" becomes "|1||" after one pass.
        ' Repeating it fills consecutive empty fields, for example "0|||1" becomes "0|1|1|1".
        lsSecurityValue = lsSecurityValue.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Step 2 reads every other character, assuming one-character values. For example, "1|0|1"
        ' yields 1,0,1, which denies send. Unparsable characters keep their default of 1, and
        ' entries past the fourth raise an index error that the empty Catch absorbs.
        For lw_Index = 0 To (Len(Trim(lsSecurityValue)) - 1) Step 2
            Try
                lbaSecurityValues(lb_SecuredItem) = CByte(lsSecurityValue.Substring(lw_Index, 1))
            Catch
            End Try
            lb_SecuredItem = lb_SecuredItem + 1
        Next lw_Index

        ' The flags are only lowered when security is on and the user is not SUPERVISOR; otherwise
        ' all three stay True.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If lbaSecurityValues(0) = 0 Then
                Session("giMS_AllowRead") = False
            End If
            If lbaSecurityValues(1) = 0 Then
                Session("giMS_AllowSend") = False
            End If
            If lbaSecurityValues(2) = 0 Then
                Session("giMS_AllowDelete") = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Same popup script as cmdLinkFile_Click, registered under the same key and type.
    ''' </summary>
    Protected Sub lnkLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        Dim lsScript As String

        lsScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request("MessageID")))
        lsScript = lsScript & "&Type=" & FileAttachmentEntryType.Messaging & "'"

        If Request("MessageID") <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Message_MessageView), "MyWin", _
                                              (lsScript & _
                                               ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus();</script>"))
        End If
    End Sub
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        ' Passing Nothing works because cmdDelete_Click never reads its sender or event arguments.
        cmdDelete_Click(Nothing, Nothing)
    End Sub
End Class
