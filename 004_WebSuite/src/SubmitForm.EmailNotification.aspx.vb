' Builds and sends the page's approval-workflow notifications. fp_SendNotification takes the
' sender address from the session user's employee record and reads that user's notification-method
' setting. It builds a subject and body from the request type, then checks each recipient's opt-in
' setting for that type. Opted-in recipients get an email through mdlGProc.gf_SendEmail and/or an
' internal message through gf_SendMessage that carries the memo text. fp_SendEmail configures an
' SmtpClient from settings read through conn and Session("cnGlobal") and returns error text
' instead of throwing. ff_BuildEmailList keeps a recipient ID array and adds the approver when it
' is absent. Session("gs_UserID") and Session("cnGlobal") must be set before any of these run.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Net.Mail

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns "" on success or when there is no recipient, and the error text when sending fails.
    ''' Any exception outside the inner send block yields its message.
    ''' </summary>
    Friend Function fp_SendEmail(pToAddress As String, pCCAddress As String, pFromAddress As String, _
                                 pSubject As String, pMessage As String, ByVal conn As OleDbConnection) As String
        ' ******************************************************************************************************
        ' Purpose: Emails data using .Net Library 
        ' Accepts: 1) pToAddress: To Address
        '           2) pCCAddress: CC Address
        '			3) pFromAddress: From Address
        '			4) pSubject: Email subject
        '			5) pMessage: Email text
        '           6) conn:        Connection name
        ' Returns: Error message if sending failed, else returns string empty
        ' ******************************************************************************************************
        Dim SmtpMailer As New SmtpClient()
        ' Both objects are declared outside the Try so the Finally block can dispose them on every
        ' exit, including the early Exit Function returns.
        Dim MailMsg As New System.Net.Mail.MailMessage()
        Dim strMailServerHost As String = ""

        Dim strMailServer, strPort, strUser As String

        strMailServer = ""
        strPort = ""

        ' CStr of a missing session value gives "", so the per-user host lookup below still runs.
        ' The two auth-type branches later overwrite this variable with the SMTP user name.
        strUser = CStr(Session("gs_UserID"))

        Try
            ' Message is cancelled and contains no recipient
            If pToAddress = "" Then
                ' Returns before any setting is read, and the Finally block still disposes the
                ' unused client and message.
                fp_SendEmail = ""
                Exit Function
            End If

            'Read SMTP Mail Server from Global Settings 0 = exceptions occurred
            strMailServerHost = mdlGProc.gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", , , UCase(strUser))
            ' The host is looked up through conn, keyed by the upper-cased user ID. A blank or
            ' all-space result stops here and returns a prompt text rather than an exception
            ' message.
            If strMailServerHost.Trim <> "" Then
                SmtpMailer.Host = strMailServerHost
            Else
                fp_SendEmail = "Please specify SMTP Address in Preferences"
                Exit Function
            End If

            ' Stays False unless auth type "3" below switches it on.
            SmtpMailer.UseDefaultCredentials = False

            Dim strUseAuthentication As String

            ' Unlike the host lookup, this flag and all the settings after it are read through
            ' Session("cnGlobal") with no user key.
            strUseAuthentication = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPUSEAUTHENTICATION", , , "")

            ' Blank or "0" both become CStr(True), which is "True", so the configuration block
            ' below is entered in those cases too. For example, "0" becomes "True" and CBool gives
            ' True.
            If strUseAuthentication.Trim = "" Or strUseAuthentication.Trim = "0" Then
                strUseAuthentication = CStr(True)
            End If

            ' After the substitution above the string is never empty, so only CBool decides entry.
            ' A value CBool cannot convert, such as "yes", throws, and the outer Catch returns its
            ' message.
            If strUseAuthentication <> "" Then
                If CBool(strUseAuthentication) Then
                    'Read SMTP Mail Server from Global Settings 0 = exceptions occurred
                    strMailServerHost = mdlGProc.gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", , , UCase(strUser))
                    ' The same per-user host is read again. When it is non-empty it is also kept
                    ' in strMailServer.
                    If strMailServerHost <> "" Then
                        SmtpMailer.Host = strMailServerHost
                        strMailServer = strMailServerHost
                    End If

                    'Read SMTP Port Number from Global Settings 0 = exceptions occurred
                    strPort = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPPORTNO", , , "")
                    ' A blank port setting leaves the SmtpClient default port in place.
                    If strPort <> "" Then
                        ' CInt throws on a non-numeric port, which the outer Catch returns as text. An
                        ' empty setting keeps the SmtpClient default port.
                        SmtpMailer.Port = CInt(strPort)
                        strPort = strPort
                    End If

                    'Read SMTP Delivery Method from Global Settings 0 = exceptions occurred
                    Dim strDeliveryMethod As String
                    strDeliveryMethod = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPDELIVERYMETHOD", , , "")
                    If strDeliveryMethod <> "" Then
                        ' "1" selects network delivery, "2" a configured pickup folder, and "3" or
                        ' any other non-empty value the IIS pickup folder. A blank setting leaves
                        ' the client's default network delivery.
                        Select Case UCase(strDeliveryMethod)
                            Case "1"
                                SmtpMailer.DeliveryMethod = SmtpDeliveryMethod.Network
                            Case "2"
                                ' The folder path is read before the delivery method is switched.
                                ' A blank setting assigns a blank path.
                                SmtpMailer.PickupDirectoryLocation = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPPICKUPDIRNAME", , , "")
                                SmtpMailer.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                            Case "3"
                                SmtpMailer.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                            Case Else
                                SmtpMailer.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select
                    End If

                    'Read SMTP Authentication Type from Global Settings 0 = exceptions occurred
                    Dim strMailAuthType As String

                    strMailAuthType = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPAUTHTYPE", , , "")
                    ' With no auth type configured, no credentials are attached and
                    ' UseDefaultCredentials stays False.
                    If strMailAuthType <> "" Then
                        Dim MailCredentials As New System.Net.NetworkCredential()

                        Select Case UCase(strMailAuthType)
                            ' Type "1" attaches no credentials, so the client connects without a
                            ' user name or password.
                            Case "1"
                                SmtpMailer.UseDefaultCredentials = False
                            Case "3"
                                Dim strMailPWDecrypt As String
                                Dim MyProtocol As String

                                strMailPWDecrypt = ""
                                MyProtocol = ""

                                ' For type "3", default credentials are switched on first.
                                ' Explicit credentials replace them below only when a user name is
                                ' configured.
                                SmtpMailer.UseDefaultCredentials = True

                                'Read SMTP User Name from Global Settings 0 = exceptions occurred
                                strUser = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPUSERNAME", , , "")
                                If strUser <> "" Then
                                    MailCredentials.UserName = strUser
                                End If

                                'Read SMTP User Passwords from Global Settings
                                strMailPWDecrypt = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPUSERPASSWORD", , , "")
                                If strMailPWDecrypt <> "" Then
                                    ' The stored password is decrypted by mdlGProc.DoDecrypt
                                    ' before use. A blank setting leaves the password unset.
                                    MailCredentials.Password = mdlGProc.DoDecrypt(strMailPWDecrypt)
                                End If

                                ' With no configured user name, the default credentials set above
                                ' stay in effect.
                                If MailCredentials.UserName <> "" Then
                                    SmtpMailer.Credentials = MailCredentials
                                End If
                            ' Any other non-empty type, such as "2", always attaches the explicit
                            ' credential object, even when the user name and password settings are
                            ' blank.
                            Case Else
                                Dim strMailPWDecrypt As String

                                SmtpMailer.UseDefaultCredentials = False

                                'Read SMTP User Name from Global Settings 0 = exceptions occurred
                                strUser = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPUSERNAME", , , "")
                                If strUser <> "" Then
                                    MailCredentials.UserName = strUser
                                End If

                                'Read SMTP User Passwords from Global Settings
                                strMailPWDecrypt = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPUSERPASSWORD", , , "")
                                If strMailPWDecrypt <> "" Then
                                    MailCredentials.Password = mdlGProc.DoDecrypt(strMailPWDecrypt)
                                End If

                                SmtpMailer.Credentials = MailCredentials
                        End Select
                    End If
                End If
            End If

            ' This block has its own Try with an empty Catch. A bad SSL value or a failed lookup
            ' leaves EnableSsl unchanged, and the send still goes ahead.
            Try
                Dim strUseSSL As String

                strUseSSL = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPUSESSL", , , "")
                If strUseSSL <> "" Then
                    SmtpMailer.EnableSsl = CBool(strUseSSL)
                End If

            Catch ex As System.Exception

            End Try

            ' Add all recipients
            MailMsg.To.Add(pToAddress)
            ' Add CC, if necessary
            If pCCAddress <> "" Then
                ' MailAddressCollection.Add accepts a comma-separated list, so one string can
                ' carry several addresses. A malformed address throws, and the outer Catch returns
                ' its message.
                MailMsg.CC.Add(pCCAddress)
            End If

            ' Add sender
            MailMsg.From = New MailAddress(pFromAddress)

            ' Insert subject:
            MailMsg.Subject = pSubject

            ' Do not use html formatting
            MailMsg.IsBodyHtml = False

            ' Insert text
            MailMsg.Body = pMessage

            Try
                SmtpMailer.Send(MailMsg)
                ' The alert is registered under the fixed type and key "Info!", so several
                ' successful sends on one request show a single alert.
                Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Info!", "<script language=Javascript> alert('Mail Sent Successfully.'); </script>")
                Return String.Empty
            Catch ex As Exception
                ' SMTP failures are returned as text. The caller must check for a non-empty result
                ' to detect a failed send.
                Return ex.Message
            End Try
        Catch ex As Exception
            Return ex.Message
        Finally
            ' Runs on every path, including the early Exit Function returns above.
            MailMsg.Dispose()
            SmtpMailer.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when the method is Email-only and no outgoing address is configured.
    ''' Otherwise it returns True after the loop, whatever each recipient's send returned.
    ''' </summary>
    Friend Function fp_SendNotification(ByVal pSubmitToList() As String, ByVal pFromID As String, ByVal pType As String, _
                                        ByVal conn As OleDbConnection, Optional pPurpose As String = "Submit") As Boolean
        ' **********************************************************************************
        ' Purpose: Sends email via Email Object
        '*************************************************************************************
        Dim strTo As String = ""
        Dim strFrom As String = ""
        Dim strCC As String
        Dim strSubject As String = ""
        Dim strBody As String = ""
        Dim strTempAdd As String = ""
        Dim strTempCCAdd As String
        Dim lngCounter As Integer = 0
        Dim strSQL As String = ""
        Dim strSettingValue As String
        Dim strNotifyMethod As String
        Dim strUser, strTempFrom, strOutEmail, strMsg As String
        Dim strFromAddress As String = ""
        Dim strCombBody As String = ""
        Dim strDesiredSetting As String
        Dim blnShowMessage As Boolean = False
        Dim strInitiatedBy As String = ""

        strUser = CStr(Session("gs_UserID"))

        blnShowMessage = False

        strInitiatedBy = CStr(Session("gs_UserID"))

        ' The initiator name shown in the subject and body is the session user, or pFromID when
        ' the session has no user.
        If strInitiatedBy = "" Then
            strInitiatedBy = pFromID
        End If

        'Set From E-mail Address
        strSQL = "SELECT EmpEmail FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
        ' Single quotes are doubled before being embedded in the SQL literal, so an ID like a'b
        ' becomes a''b. The lookup runs on Session("cnGlobal"), while recipient lookups below use
        ' conn.
        strTempFrom = mdlGProc.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        If strTempFrom <> "" Then
            strTempAdd = strTempFrom
        End If

        ' With no email on the sender's record, strFrom stays "" and is passed to gf_SendEmail
        ' unchanged.
        If strTempAdd <> "" Then
            strFrom = strTempAdd
            strFromAddress = strTempAdd
        End If

        'Get SMTP Outgoing E-mail Address from Global Settings 0 = exceptions occurred
        strNotifyMethod = String.Empty
        ' The outgoing address is only checked for blankness here. It is not used as the sender.
        strOutEmail = mdlGProc.gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGEMAILADD")

        ' The key is the upper-cased user ID plus a suffix, e.g. user abc reads
        ' ABC_SEND_BQMESSAGES_FOR_NOTIFICATIONS, with a default of "0". "1" maps to Email, "2" to
        ' Message, and "3" or anything else to Both.
        strSettingValue = mdlGProc.gf_GetSettings(Session("cnGlobal"), UCase(CStr(Session("gs_UserID"))) & "_SEND_BQMESSAGES_FOR_NOTIFICATIONS", "0")

        If strSettingValue = "1" Then
            strNotifyMethod = "Email"
        ElseIf strSettingValue = "2" Then
            strNotifyMethod = "Message"
        ElseIf strSettingValue = "3" Then
            strNotifyMethod = "Both"
        Else
            strNotifyMethod = "Both"
        End If


        ' Email-only with a blank outgoing address warns the user and stops before anything is
        ' sent. In the other modes only a flag is set, and processing continues.
        If strNotifyMethod.ToUpper = "EMAIL" Then
            If Trim(strOutEmail) = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Warning!", "<script language=Javascript> alert('Please specify an Outgoing Email Address in Mail Settings.'); </script>")
                fp_SendNotification = False
                Exit Function
            End If
        Else
            If Trim(strOutEmail) = "" Then
                blnShowMessage = True
            End If
        End If

        'Set Mail Subject & Message
        Select Case pType.ToUpper()
            ' pType is upper-cased, so "Submit Time" matches. A type not listed leaves the subject
            ' and body "". Because the opt-in switch below has no Case Else, recipients are still
            ' notified with empty text.
            Case "SUBMIT TIME"
                strSubject = strInitiatedBy & " has submitted time."
                strBody = strInitiatedBy & " has submitted time for your approval - WebSuite Notification"
            Case "SUBMIT EXPENSE"
                strSubject = strInitiatedBy & " has submitted expense."
                strBody = strInitiatedBy & " has submitted expense for your approval - WebSuite Notification"
            Case "REJECT TIME"
                strSubject = strInitiatedBy & " has rejected your time."
                strBody = strInitiatedBy & " has rejected your time - WebSuite Notification"
            Case "APPROVE TIME"
                strSubject = strInitiatedBy & " has approved your time."
                strBody = strInitiatedBy & " has approved your time - WebSuite Notification"
            Case "REJECT EXPENSE"
                strSubject = strInitiatedBy & " has rejected your expense."
                strBody = strInitiatedBy & " has rejected your expense - WebSuite Notification"
            Case "APPROVE EXPENSE"
                strSubject = strInitiatedBy & " has approved your expense."
                strBody = strInitiatedBy & " has approved your expense - WebSuite Notification"
            Case "SUBMIT INVOICE"
                strSubject = strInitiatedBy & " has submitted invoice(s)"
                strBody = strInitiatedBy & " has submitted invoice(s) for your approval - WebSuite Notification"
            Case "SUBMIT VB"
                strSubject = strInitiatedBy & " has submitted vendor bill(s)"
                strBody = strInitiatedBy & " has submitted vendor bill(s) for your approval - WebSuite Notification"
            Case "SUBMIT PO"
                strSubject = strInitiatedBy & " has submitted purchase order(s)"
                strBody = strInitiatedBy & " has submitted purchase order(s) for your approval - WebSuite Notification"

            Case "SUBMIT PTO"
                strSubject = strInitiatedBy & " has requested Personal Time Off"
                strBody = strInitiatedBy & " has requested Personal Time Off for your approval - WebSuite Notification"
            Case "APPROVE PTO"
                strSubject = strInitiatedBy & " has approved your Personal Time Off request"
                strBody = strInitiatedBy & " has approved your Personal Time Off request - WebSuite Notification"
            Case "REJECT PTO"
                strSubject = strInitiatedBy & " has rejected your Personal Time Off request"
                strBody = strInitiatedBy & " has rejected your Personal Time Off request - WebSuite Notification"
        End Select


        strCC = ""
        strTempCCAdd = ""

        ' Submit to employee 
        If pSubmitToList.Length > 0 Then
            ' Each entry is treated as an employee ID. Blank entries are skipped without any
            ' lookup.
            For lngCounter = 0 To pSubmitToList.Length - 1
                If pSubmitToList(lngCounter) <> "" Then

                    ' The opt-in key is the recipient ID plus a type-specific suffix, read through
                    ' conn. For example, recipient E1 with "SUBMIT PO" reads
                    ' E1_NOTIFY_PO_VIA_EMAIL. Time/expense approvals read TNEAPPREJ, while
                    ' rejections read the separate TNEREJ key.
                    Select Case pType.ToUpper
                        Case "APPROVE TIME", "APPROVE EXPENSE"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_TNEAPPREJ_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, , , "")

                            ' A blank or "0" setting skips the recipient entirely, suppressing the
                            ' internal message as well as the email.
                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send No Reject / Approval Notification 
                                Continue For
                            End If
                        Case "REJECT TIME", "REJECT EXPENSE"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_TNEREJ_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, , , "")

                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send No Reject  Notification 
                                Continue For
                            End If

                        Case "SUBMIT TIME", "SUBMIT EXPENSE"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, , , "")

                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send No Timesheet / Expense Submission Notification 
                                Continue For
                            End If
                        Case "SUBMIT INVOICE"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_INV_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, "-1", , "")

                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send No Invoice Submission Notification 
                                Continue For
                            End If
                        Case "SUBMIT PO"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_PO_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, , , "")

                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send No PO Submission Notification 
                                Continue For
                            End If
                        Case "SUBMIT VB"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_VB_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, , , "")

                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send No VB Submission Notification 
                                Continue For
                            End If

                        Case "SUBMIT PTO"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_PTO_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, , , "")

                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send Personal Submission Notification 
                                Continue For
                            End If
                        Case "APPROVE PTO", "REJECT PTO"
                            strDesiredSetting = pSubmitToList(lngCounter) & "_NOTIFY_PTOAPPREJ_VIA_EMAIL"
                            strSettingValue = mdlGProc.gf_GetSettings(conn, strDesiredSetting, , , "")

                            If strSettingValue = "" Or strSettingValue = "0" Then
                                ' Do Not Send No Reject / Approval Notification 
                                Continue For
                            End If
                    End Select
                    ' The recipient's address comes from the Employee table through conn, with
                    ' quotes doubled as for the sender.
                    strSQL = "SELECT EmpEmail FROM Employee " & _
                    "WHERE EmployeeID = '" & Replace(pSubmitToList(lngCounter), "'", "''") & "';"
                    strTo = mdlGProc.gf_ExecuteQueryScalar(strSQL, conn)

                    strMsg = ""

                    ' Email goes out only when the recipient has an address and the method is Both
                    ' or Email. It is sent through mdlGProc.gf_SendEmail with no CC.
                    If strTo <> "" Then
                        If strNotifyMethod.ToUpper = "BOTH" Or strNotifyMethod.ToUpper = "EMAIL" Then
                            strMsg = mdlGProc.gf_SendEmail(strTo, "", strFrom, strSubject, strBody)
                        End If
                    End If
                    ' The internal message does not depend on an email address being found. It
                    ' goes to the recipient ID, from the session user.
                    If strNotifyMethod.ToUpper = "BOTH" Or strNotifyMethod.ToUpper = "MESSAGE" Then
                        ' The message body is the notification text, a dashed separator, and the
                        ' trimmed memo box text, each part separated by two line breaks.
                        strCombBody = strBody & vbNewLine & vbNewLine & "--------------------------------------" & vbNewLine & vbNewLine & txtMemo.Text.Trim()
                        mdlGProc.gf_SendMessage(strCombBody, pSubmitToList(lngCounter), Session("gs_UserID"))
                    End If
                End If
            Next

        End If
        Return True
    End Function

    ''' <summary>
    ''' SubmitToList is ByRef, so both the in-place sort and any resize are visible to the caller.
    ''' </summary>
    Private Function ff_BuildEmailList(ByRef SubmitToList As String(), ByVal pEmpApprovedBy As String) As Boolean
        ' *********************************************************************************************
        ' Purpose: Build Email List
        ' Accepts: 1) SubmitToList(): Send to list
        '           2) pEmpApprovedBy: Email Address (Task approver)
        ' Returns: True if the list was built, else False
        ' *********************************************************************************************
        Try
            If Not SubmitToList Is Nothing Then
                ' BinarySearch needs a sorted array, so the sort must come first. Both use the
                ' default string comparer, so their ordering agrees.
                Array.Sort(SubmitToList)
                If Array.BinarySearch(SubmitToList, pEmpApprovedBy) < 0 Then
                    ' ReDim Preserve to the old length adds one slot. With three entries, indexes
                    ' 0 to 2 become 0 to 3, and the approver goes in slot 3. The appended entry is
                    ' not re-sorted.
                    ReDim Preserve SubmitToList(SubmitToList.Length)
                    SubmitToList(SubmitToList.Length - 1) = pEmpApprovedBy
                End If
            Else
                ' A Nothing list becomes a one-element array holding just the approver.
                ReDim SubmitToList(0)
                SubmitToList(0) = pEmpApprovedBy
            End If
        Catch ex As Exception
            ' Any exception returns False. By then the caller's array may already have been
            ' sorted.
            Return False
        End Try

        Return True
    End Function

    '******************************************************************************************************************
    '   SEND EMAIL NOTIFICATION - END
    '******************************************************************************************************************

End Class
