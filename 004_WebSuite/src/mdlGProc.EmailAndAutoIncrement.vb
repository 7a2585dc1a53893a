' Helpers for session-bound web pages. They count the to-do items, linked files and recurring
' schedules tied to a record and turn the counts into display text. They send an HTML email using
' SMTP options read through gf_GetSettings, and produce the next draft or templated number,
' checking TransactionTable for numbers already used. They also locate grid columns and cells by
' field or header, and raise an unread-message alert. Each database call goes through
' gf_ExecuteQueryScalar with the session's "cnGlobal" connection, so these routines need
' HttpContext.Current.Session to be populated, including "gs_DataProvider" and "gs_UserID" where
' used.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.io
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Module mdlGProc
    Public Function gf_GetTodoListsCount(ByVal pEntryType As Short, ByVal pLinkRecordID As String, Optional ByRef pCount As Integer = 0) As String
        Dim lsToDo As String = String.Empty
        Dim lsSQL As String = ""
        Dim lsNoOfToDo As String
        Try
            If pLinkRecordID.Trim <> "" Then
                Select Case pEntryType
                    ' All three branches build the same SQL, so the provider check does not change
                    ' the query for these entry types.
                    Case 1, 2, 7, 8, 9, 10, 16, 17, 18
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                            ' Single quotes are doubled so the ID stays inside the SQL string
                            ' literal.
                            lsSQL = "SELECT COUNT(ToDoID) FROM ToDoTable WHERE EntryType=" & pEntryType & " AND LinkedRecordID='" & pLinkRecordID.Trim.Replace("'", "''") & "'"
                        Else
                            lsSQL = "SELECT COUNT(ToDoID) FROM ToDoTable WHERE EntryType=" & pEntryType & " AND LinkedRecordID='" & pLinkRecordID.Trim.Replace("'", "''") & "'"
                        End If
                    Case Else
                        lsSQL = "SELECT COUNT(ToDoID) FROM ToDoTable WHERE EntryType=" & pEntryType & " AND LinkedRecordID='" & pLinkRecordID.Trim.Replace("'", "''") & "'"
                End Select


                lsNoOfToDo = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
                ' An empty scalar result is read as zero so that CInt below does not throw.
                If String.IsNullOrEmpty(lsNoOfToDo) Then
                    lsNoOfToDo = "0"
                End If
                pCount = CInt(lsNoOfToDo)
                If pCount > 0 Then
                    lsToDo = " [ " & lsNoOfToDo & " ] Tasks  to this record."
                Else
                    lsToDo = "No Tasks  to this record."
                End If
            ElseIf pLinkRecordID.Trim = "" Then
                lsToDo = "No Tasks  to this record."
            End If
            Return lsToDo
        Catch ex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as gf_GetTodoListsCount, but against LinkedFiles, where the ID format depends
    ''' on the provider for the listed entry types. JET uses a {guid {...}} literal, other providers
    ''' compare the ID wrapped in braces as quoted text, and unlisted entry types compare the plain
    ''' quoted ID.
    ''' </summary>
    Public Function gf_GetLinkFilesCount(ByVal pEntryType As Short, ByVal pLinkRecordID As String, Optional ByRef pCount As Integer = 0) As String
        Dim lsToDo As String = String.Empty
        Dim lsSQL As String = ""
        Dim lsNoOfToDo As String
        Try
            If pLinkRecordID.Trim <> "" Then
                Select Case pEntryType
                    Case 1, 2, 7, 8, 9, 10, 16, 17, 18
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                            ' lf_GuidLiteral always yields GUID-formatted text, so the raw ID text
                            ' is never placed in this literal.
                            lsSQL = "SELECT COUNT(*) FROM LinkedFiles WHERE EntryType=" & pEntryType & " AND LinkedRecordID={guid {" & lf_GuidLiteral(pLinkRecordID) & "}}"
                        Else
                            ' Braces are added around the trimmed ID, e.g. "abc" becomes '{abc}'.
                            lsSQL = "SELECT COUNT(*) FROM LinkedFiles WHERE EntryType=" & pEntryType & " AND LinkedRecordID='{" & pLinkRecordID.Trim.Replace("'", "''") & "}'"
                        End If
                    Case Else
                        lsSQL = "SELECT COUNT(*) FROM LinkedFiles WHERE EntryType=" & pEntryType & " AND LinkedRecordID='" & pLinkRecordID.Trim.Replace("'", "''") & "'"
                End Select
                lsNoOfToDo = gf_ExecuteQueryScalar(lsSQL, HttpContext.Current.Session("cnGlobal"))
                If String.IsNullOrEmpty(lsNoOfToDo) Then
                    lsNoOfToDo = "0"
                End If
                pCount = CInt(lsNoOfToDo)
                If pCount > 0 Then
                    lsToDo = " [ " & lsNoOfToDo & " ] file(s) attached to this record."
                Else
                    lsToDo = "No file attached to this record."
                End If
            ElseIf pLinkRecordID.Trim = "" Then
                lsToDo = "No file attached to this record."
            End If
            Return lsToDo
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns a status string instead of throwing. Settings are read in order: server,
    ''' authentication flag, port, delivery method, authentication type, then SSL. A missing server
    ''' or port only records a note in lsSetVal and does not stop the send. That note surfaces only
    ''' in the generic failure texts. The message body is sent as HTML, and both the message and the
    ''' client are disposed in Finally on every path.
    ''' </summary>
    Public Function gf_SendEmail(ByVal pToAddress As String, ByVal pCCAddress As String, ByVal pFromAddress As String, ByVal pSubject As String, ByVal pMessage As String) As String
        Dim laSQL As String
        Dim lsSetVal As String
        Dim SmtpMail As New System.Net.Mail.SmtpClient
        Dim SMTPMailMsg As New System.Net.Mail.MailMessage
        Dim lcnTemp As OleDbConnection
        lcnTemp = HttpContext.Current.Session("cnGlobal")

        laSQL = ""
        lsSetVal = ""

        Dim lscreds As Net.NetworkCredential

        Try
            ' Both addresses are checked, and a blank one returns before any setting is read.
            If pToAddress = "" Or pFromAddress = "" Then
                gf_SendEmail = "Please specify email address"
                Exit Function
            End If
            ' laSQL is reused as a scratch holder for each setting value in turn.
            laSQL = gf_GetSettings(lcnTemp, "SMTPOUTGOINGMAILSERVER")
            If laSQL.Trim <> "" Then
                SmtpMail.Host = laSQL
            Else
                lsSetVal = "Please specify SMTP Server Address."
            End If
            SmtpMail.UseDefaultCredentials = False
            laSQL = gf_GetSettings(lcnTemp, "SMTPUSEAUTHENTICATION")
            ' A blank or "0" value is replaced by True, so the block below runs for those values
            ' too. With Option Strict Off, any other text is converted to Boolean at the If below:
            ' "1" gives True, and text that is neither boolean nor numeric throws into the outer
            ' handler.
            If laSQL.Trim = "" Or laSQL.Trim = "0" Then
                laSQL = True
            End If
            If laSQL <> "" Then

                If laSQL Then
                    laSQL = gf_GetSettings(lcnTemp, "SMTPPORTNO")
                    If laSQL <> "" Then
                        ' The port text is converted implicitly to Integer, and a non-numeric
                        ' value throws into the outer handler.
                        SmtpMail.Port = laSQL
                    Else
                        lsSetVal = "Please specify SMTP Server Port Number."
                    End If

                    laSQL = gf_GetSettings(lcnTemp, "SMTPDELIVERYMETHOD")
                    If laSQL <> "" Then
                        ' "1" selects Network. "2" selects the directory named by
                        ' SMTPPICKUPDIRNAME. "3" and any other value select the IIS pickup
                        ' directory. A blank setting leaves the client's default delivery method.
                        Select Case UCase(laSQL)
                            Case "1"
                                SmtpMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network
                            Case "2"
                                SmtpMail.PickupDirectoryLocation = gf_GetSettings(lcnTemp, "SMTPPICKUPDIRNAME")
                                SmtpMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                            Case "3"
                                SmtpMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                            Case Else
                                SmtpMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select
                    End If

                    laSQL = gf_GetSettings(lcnTemp, "SMTPAUTHTYPE")
                    If laSQL <> "" Then
                        ' The credential object is created only when an authentication type is
                        ' set. Each branch decides whether it is attached.
                        lscreds = New Net.NetworkCredential
                        Select Case UCase(laSQL)

                            Case "1"
                                ' No SMTP Authentication.
                                ' You should only use this type of authentication 
                                ' if your Exchange Server is open to receiving 
                                ' mail from any and all sources.
                                SmtpMail.UseDefaultCredentials = False

                            Case "3"
                                ' NTLM: Windows uses either the NTLM, 
                                'Kerberos protocols and 
                                ' authenticates on the SMTP service based on 
                                'the user's Windows identity. 
                                ' When using Windows Integrated Security for
                                'SMTP authentication, 
                                ' this is the preferred method. 
                                ' In the event of a failure, authentication 
                                'reverts to Kerberos.
                                ' Where the mail service is on the same server 
                                'as your account, 
                                ' you should be using this authentication option.

                                Dim szPW As String = ""
                                Dim szMbx As String = ""

                                ' Credentials is assigned after UseDefaultCredentials, so the
                                ' stored name and password take effect only when a user name was
                                ' found.
                                SmtpMail.UseDefaultCredentials = True

                                laSQL = gf_GetSettings(lcnTemp, "SMTPUSERNAME")
                                If laSQL <> "" Then
                                    lscreds.UserName = laSQL
                                End If

                                laSQL = gf_GetSettings(lcnTemp, "SMTPUSERPASSWORD")
                                If laSQL <> "" Then
                                    ' The stored password is passed through DoDecrypt before it is
                                    ' used.
                                    lscreds.Password = DoDecrypt(laSQL)
                                End If

                                If lscreds.UserName <> "" Then
                                    SmtpMail.Credentials = lscreds
                                End If

                            Case Else
                                ' Every type other than "1" and "3" attaches the credential
                                ' object, even when the name and password settings are blank.
                                SmtpMail.UseDefaultCredentials = False

                                laSQL = gf_GetSettings(lcnTemp, "SMTPUSERNAME")
                                If laSQL <> "" Then
                                    lscreds.UserName = laSQL
                                End If


                                laSQL = gf_GetSettings(lcnTemp, "SMTPUSERPASSWORD")
                                If laSQL <> "" Then
                                    lscreds.Password = DoDecrypt(laSQL)
                                End If

                                SmtpMail.Credentials = lscreds
                        End Select
                    End If
                End If

            End If

            Try
                ' A value that CBool cannot convert ends the function here with the
                ' connection-failure text. Finally still disposes both objects.
                laSQL = gf_GetSettings(lcnTemp, "SMTPUSESSL")
                If laSQL <> "" Then
                    SmtpMail.EnableSsl = CBool(laSQL)
                End If
            Catch ex As Exception
                lsSetVal = "Mail Sent Failed <br>"
                lsSetVal = lsSetVal & "Check SMTP Settings and Internet Connection."
                gf_SendEmail = lsSetVal
                Exit Function

            End Try

            ' MailAddressCollection.Add accepts comma-separated addresses. A malformed address
            ' throws into the outer handler, not the send handler.
            SMTPMailMsg.To.Add(pToAddress)
            If pCCAddress <> "" Then
                SMTPMailMsg.CC.Add(pCCAddress)
            End If
            SMTPMailMsg.From = New System.Net.Mail.MailAddress(pFromAddress)
            SMTPMailMsg.Subject = pSubject
            SMTPMailMsg.IsBodyHtml = True
            SMTPMailMsg.Body = pMessage
            Try

                ' The success text is set only after Send returns without an exception.
                SmtpMail.Send(SMTPMailMsg)

                lsSetVal = "Mail Sent Successfully."

                Return lsSetVal

            Catch ex As Exception
                ' Exact exception messages are compared to map two known failures to specific
                ' advice. Any other message gets the generic text.
                If ex.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then
                    lsSetVal = "Mail Sent Failed <br>"
                    lsSetVal = lsSetVal & "Check the Credentials in SMTP Settings."

                ElseIf ex.Message = "The SMTP host was not specified." Then
                    lsSetVal = "Mail Sent Failed <br>"
                    lsSetVal = lsSetVal & "Please specify SMTP Server Address."

                Else
                    ' lsSetVal may already hold a settings note, e.g. "Please specify SMTP Server
                    ' Port Number.", which then appears after the first break.
                    lsSetVal = "Mail Sent Failed <br>" + lsSetVal
                    lsSetVal = lsSetVal & "<br>Change the settings under Global Settings."
                End If
                Return lsSetVal
            End Try
        Catch ex As Exception
            ' Reached for failures before Send, such as a bad port, authentication flag or
            ' address. The accumulated note is included.
            lsSetVal = "Mail Sent Failed <br>" + lsSetVal
            lsSetVal = lsSetVal & "<br>Change the settings under Global Settings."
        Finally
            SMTPMailMsg.Dispose()
            SmtpMail.Dispose()
        End Try
        ' After an unexpected error this returns a failure status, including any settings
        ' message collected so far.
        Return lsSetVal
    End Function
    ''' <summary>
    ''' In DRAFT mode it ignores passedValue and returns the next free draft number, persisting it
    ''' with TimeLockRegLic.ff_WriteSettings. Otherwise it increments or decrements the first
    ''' numeric {…} group of the template. On Error Resume Next makes any runtime error continue at
    ''' the next statement, so the result is whatever was last assigned to gf_AutoIncrement.
    ''' </summary>
    Public Function gf_AutoIncrement(ByVal passedValue As String, ByVal ParamName As String, ByVal ReducebyOne As Boolean, ByVal moduleName As String) As String
        On Error Resume Next
        Dim retValue As String
        Dim PreInvoice As String
        Dim om As Integer
        Dim ook As Integer
        Dim spot As Integer
        Dim PostInvoice As String
        Dim num As String
        Dim Counter As Integer
        Dim lsTransactionNo As String
        Dim findKey As String
        Dim laSQL As String
        Dim lsResultNo As String

        If moduleName = "DRAFT" Then
            Dim strDraftNo As String = "1000"
            Dim lcnTemp As OleDbConnection
            Dim setFldName As String

            lcnTemp = HttpContext.Current.Session("cnGlobal")

            setFldName = "GENERAL_LASTDRAFTINVNUM"
            strDraftNo = gf_GetSettings(lcnTemp, setFldName, "1000")

            ' A blank or non-numeric stored value falls back to 1000, so the first draft number is
            ' then 1001.
            If strDraftNo = "" OrElse Not IsNumeric(strDraftNo) Then strDraftNo = "1000"
            strDraftNo = CStr(CInt(strDraftNo) + 1)

Check_DraftInvNum_Again:

            ' Draft numbers are stored wrapped in angle brackets. For example, a stored 1005 tries
            ' "<1006>", then "<1007>" if that exists, and so on.
            laSQL = "SELECT Count(TransactionInvNum) FROM TransactionTable WHERE TransactionInvNum = '<" & strDraftNo & ">';"

            lsResultNo = gf_ExecuteQueryScalar(laSQL, HttpContext.Current.Session("cnGlobal"))

            ' The loop stops only when the count is "0" or empty.
            If lsResultNo <> "" And lsResultNo <> "0" Then
                strDraftNo = CStr(CInt(strDraftNo) + 1)
                GoTo Check_DraftInvNum_Again
            End If

            TimeLockRegLic.ff_WriteSettings("GENERAL", "LASTDRAFTINVNUM", strDraftNo, HttpContext.Current.Session("gs_SettingPath"))

            gf_AutoIncrement = strDraftNo
            Exit Function
        End If

        retValue = passedValue

        ' A blank template is returned unchanged.
        If passedValue.Trim = "" Then
            gf_AutoIncrement = retValue
            Exit Function
        End If

GetNumberNext:

        om = -1
        ook = -1
        spot = 0
        ' om is the first "{" and ook the first "}" after it, so only the first group is used. If
        ' there is no numeric group, the input comes back unchanged.
        om = passedValue.IndexOf("{")
        If om >= 0 Then
            ook = passedValue.IndexOf("}", om)
            ' For "INV-{0099}-A": om = 4, ook = 9 and num = "0099", giving PreInvoice "INV-" and
            ' PostInvoice "-A".
            If ook > 0 And ook > om AndAlso IsNumeric(passedValue.Substring((om + 1), (ook - om - 1))) Then
                PreInvoice = passedValue.Substring(0, om)
                num = passedValue.Substring((om + 1), (ook - om - 1))
                PostInvoice = passedValue.Substring((ook + 1))

                ' spot keeps the original digit width so that leading zeros survive.
                spot = num.Length

                If ReducebyOne Then
                    Counter = CInt(num) - 1

                Else
                    Counter = CInt(num) + 1
                End If

                lsTransactionNo = CStr(Counter)

                ' 0099 + 1 = 100, which has length 3 < 4, so it is padded to " 100" and then to
                ' "0100". A longer result, such as 9999 becoming 10000, widens the group.
                If lsTransactionNo.Length < spot Then
                    lsTransactionNo = Space(spot - lsTransactionNo.Length) & lsTransactionNo
                    lsTransactionNo = lsTransactionNo.Replace(" ", "0")
                End If
                ' The braces are kept, so the result can be passed back in as the next template.
                gf_AutoIncrement = PreInvoice & "{" & lsTransactionNo & "}" & PostInvoice

                ' findKey drops the braces, matching the form compared against TransactionInvNum.
                findKey = PreInvoice + lsTransactionNo + PostInvoice
                ' Only for INV and INV_NEXT increments, an existing invoice number causes a
                ' further increment from the new value until a free one is found. For example, if
                ' "INV-0100" exists, "INV-{0099}" returns "INV-{0101}".
                If (moduleName = "INV" Or moduleName = "INV_NEXT") And ReducebyOne = False Then
                    Dim lsTempNoHolder As String
                    lsTempNoHolder = String.Empty

                    lsTempNoHolder = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & findKey.Replace("'", "''") & "';", HttpContext.Current.Session("cnGlobal"))

                    If lsTempNoHolder <> "" Then
                        passedValue = gf_AutoIncrement
                        GoTo GetNumberNext
                    Else
                        GoTo GetNumberFinal
                    End If

                Else
                    GoTo GetNumberFinal
                End If

            Else
                gf_AutoIncrement = retValue
                Exit Function
            End If
        Else
            gf_AutoIncrement = retValue
            Exit Function
        End If

GetNumberFinal:

        ' INV and PROJ results, including decrements, are recorded through gp_UpdateInvoiceNum.
        ' INV_NEXT and other modules skip this call.
        If moduleName = "INV" Or moduleName = "PROJ" Then
            Call gp_UpdateInvoiceNum(HttpContext.Current.Session, moduleName, gf_AutoIncrement)
        End If

        Exit Function

    End Function
    ''' <summary>
    ''' Returns the number's text with "." as the decimal mark. When the session separator is not
    ''' ".", the current-culture text has that separator replaced, e.g. with "," the value 1234.5
    ''' gives "1234,5" and then "1234.5". Any exception falls through to invariant-culture
    ''' formatting.
    ''' </summary>
    Public Function gf_CleanNumber(ByVal sInput As Double) As String
        Dim lsTempString As String
        Try

            If CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim = "." Then
                lsTempString = CStr(sInput)
                Return lsTempString
            Else
                lsTempString = sInput.ToString().Replace(CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim, ".")
                Return lsTempString
            End If
        Catch ex As Exception
            GoTo ExitPrg
        End Try
ExitPrg:
        Return sInput.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Finds the first BoundField whose DataField equals fieldName exactly (case-sensitive),
    ''' skipping other column types, and returns -1 when none matches. The index counts every
    ''' column, so gp_GetCellText uses it directly with row.Cells.
    ''' </summary>
    Public Function gp_GetCellIndex(ByRef grd As System.Web.UI.WebControls.GridView, ByVal fieldName As String) As Integer
        Dim col As System.Web.UI.WebControls.DataControlField
        Dim bndCol As System.Web.UI.WebControls.BoundField

        ' get the index of the column bound field
        For iCol As Integer = 0 To grd.Columns.Count - 1
            col = grd.Columns(iCol)
            If TypeOf col Is System.Web.UI.WebControls.BoundField Then
                bndCol = CType(col, BoundField)
                If bndCol.DataField = fieldName Then Return iCol
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Unlike gp_GetCellIndex, this matches a BoundColumn by HeaderText, trimmed and
    ''' case-insensitive. IndexOf returns the same position as iCol.
    ''' </summary>
    Public Function GetDataGridBoundColumnIndexByName(ByRef grd As System.Web.UI.WebControls.DataGrid, ByVal fieldName As String) As Integer
        Dim bc As DataGridColumn

        For iCol As Integer = 0 To grd.Columns.Count - 1
            bc = grd.Columns(iCol)
            If TypeOf bc Is BoundColumn AndAlso bc.HeaderText.ToLower.Trim = fieldName.ToLower.Trim Then
                Return grd.Columns.IndexOf(bc)
            End If
        Next
        Return -1 ' not found
    End Function
    ''' <summary>
    ''' Returns Nothing when the field is not found, so callers must check before use.
    ''' </summary>
    Public Function gp_GetBoundField(ByRef grd As System.Web.UI.WebControls.GridView, ByVal fieldName As String) As System.Web.UI.WebControls.BoundField
        Dim iFld As Integer
        iFld = gp_GetCellIndex(grd, fieldName)
        If iFld = -1 Then
            Return Nothing
        Else
            Return CType(grd.Columns(iFld), System.Web.UI.WebControls.BoundField)
        End If
    End Function
    ''' <summary>
    ''' Reaches the owning GridView through the row's NamingContainer and returns "" when there is
    ''' no container or no matching bound field.
    ''' </summary>
    Public Function gp_GetCellText(ByRef row As System.Web.UI.WebControls.GridViewRow, ByVal fieldName As String) As String
        Dim iFld As Integer
        Dim grd As System.Web.UI.WebControls.GridView

        grd = CType(row.NamingContainer, System.Web.UI.WebControls.GridView)
        If grd Is Nothing Then Return ""
        iFld = gp_GetCellIndex(grd, fieldName)
        If iFld = -1 Then
            Return ""
        Else
            ' GridView renders an empty cell as "&nbsp;", which is returned here as an empty
            ' string.
            If row.Cells(iFld).Text = "&nbsp;" Then
                Return ""
            Else
                ' Encoded non-breaking spaces inside the text become plain spaces.
                Return row.Cells(iFld).Text.Replace("&#160;", " ")
            End If

        End If
    End Function
    ''' <summary>
    ''' Runs only when the session flag MainSecurity_Message is True. It counts the current user's
    ''' unread, not-deleted messages for pMessageAction. When there are any, it sets lblmsgCount and
    ''' registers a script that calls gf_displayMessageAlert with the count, the newest message ID
    ''' and pOutSideFolder.
    ''' </summary>
    Public Sub gp_MessageAlert(ByVal pMessageAction As Integer, ByVal Page1 As System.Web.UI.Page, Optional ByVal pOutSideFolder As Boolean = False)
        If HttpContext.Current.Session("MainSecurity_Message") = True Then
            Dim lnMessageNo As Integer = 0
            Dim lsMsgID As String
            Dim lsMessageNo As String = ""
            lsMsgID = ""

            lsMessageNo = gf_ExecuteQueryScalar("SELECT COUNT(MessageID) FROM MessageTable WHERE MessageTo='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0 AND DeleteStatus <> 2;", HttpContext.Current.Session("cnGlobal"))

            ' An empty scalar result is treated as no messages.
            If lsMessageNo <> "" Then
                lnMessageNo = CInt(lsMessageNo)
            Else
                lnMessageNo = 0
            End If

            If lnMessageNo > 0 Then


                ' The label is optional, and a page without it still receives the script.
                If Not Page1.FindControl("lblmsgCount") Is Nothing Then
                    CType(Page1.FindControl("lblmsgCount"), Label).Text = " [ " & lnMessageNo & " ]"
                End If


                ' Sorting by MessageDate descending with TOP 1 picks the most recent unread
                ' message.
                lsMsgID = gf_ExecuteQueryScalar("SELECT TOP 1 MessageID FROM MessageTable WHERE MessageTo='" & Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''") & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0 AND DeleteStatus <> 2 ORDER BY MessageDate DESC", HttpContext.Current.Session("cnGlobal"))
                ' The fixed key "Message Alert" lets the block register only once per page.
                ' pOutSideFolder is written as the text "True" or "False" inside quotes.
                Page1.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Message Alert", "<script language='Javascript'>gf_displayMessageAlert(" & lnMessageNo & ",'" & lsMsgID & "','" & pOutSideFolder & "' );</script>")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the RecurringSchedules count for a transaction as text. An empty ID or blank result
    ''' gives "0". The SQL provider compares quoted, braced text, while others use the guid literal
    ''' from lf_GuidLiteral.
    ''' </summary>
    Public Function fp_CheckScheduledMemorizedInvoices(ByVal pTransactionID As String) As String
        If pTransactionID <> "" Then
            Dim lsID As String
            Dim lsCheckSQL As String = ""
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                lsCheckSQL = "SELECT COUNT(*) FROM RecurringSchedules WHERE TransactionID='{" & pTransactionID.Replace("'", "''") & "}';"
            Else
                lsCheckSQL = "SELECT COUNT(*) FROM RecurringSchedules WHERE TransactionID={guid {" & lf_GuidLiteral(pTransactionID) & "}};"
            End If

            lsID = gf_ExecuteQueryScalar(lsCheckSQL, HttpContext.Current.Session("cnGlobal"))
            If lsID.Trim = "" Then lsID = "0"
            Return lsID
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Trims and parses the ID and returns the hyphenated "D" form without braces, which callers
    ''' add. Text that does not parse yields Guid.Empty's text instead, so the input itself is never
    ''' embedded.
    ''' </summary>
    Private Function lf_GuidLiteral(ByVal pID As String) As String
        Dim lgID As Guid
        If Guid.TryParse(pID.Trim, lgID) Then Return lgID.ToString("D")
        Return Guid.Empty.ToString("D")
    End Function

End Module
