' Code-behind for a settings page. It fills four activity drop-downs used to remap leave time,
' relabels controls from custom labels held in session, writes auto-approve flags to every project
' or employee row at once, and sends a test email through SMTP settings read from the database.
' Everything depends on the ASP.NET Session being filled first: the data provider name, the
' "cnGlobal" OleDb connection, the closing date, the user id and the labels all come from it. The
' four auto-approve handlers share one pattern: checkbox to -1 or 0, a UTC time check against the
' closing date, a table-wide UPDATE, then an optional posting update when the hidden tab field
' holds "1". cmdTestSMTP_Click builds the message, fp_SendEmail sends it and returns a status
' string, and a client-side script shows that string.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Threading
Imports System.Configuration

Imports CryptoClass
Imports System.Web.UI

Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' All saving is delegated to fp_SaveSettings; this handler does nothing before or after the
    ''' call.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveSettings()
    End Sub
   
    ''' <summary>
    ''' Any failure leaves the four lists unbound, and an alert is shown to the user.
    ''' </summary>
    Sub fp_populateActivity()
        Dim l_Cmd As String
        Try
            Dim l_dtVIDs As System.Data.DataTable
            ' The display column joins code and description in the syntax of the active provider.
            ' With "SQL" (matched case-insensitively through UCase), + joins the strings and
            ' coalesce stops a missing description from turning the whole text to NULL. Any other
            ' provider uses & with doubled quotes inside the VB literal. For example, ActivityID
            ' "GEN:VAC" with description "Vacation" is shown as "GEN:VAC |. Vacation".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                l_Cmd = "SELECT ActivityID, ActivityID + ' |. ' + coalesce(ActivityDescription,'')  as ID"
            Else
                l_Cmd = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription  as ID"
            End If

            ' Only active activities (IsInActive = 0) are listed, sorted by code, so each list
            ' shows the same ordered choices.
            l_Cmd = l_Cmd & " FROM Activity WHERE IsInActive = 0 ORDER BY ActivityID; "

            l_dtVIDs = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), l_Cmd, 1, 100, Session("MaximumRecords"), True)

            ' One DataTable is bound to all four drop-downs, so they offer identical items. The
            ' posted value is ActivityID, while the visible text is the combined ID column built
            ' above.
            ddVacationTime.DataValueField = "ActivityID"
            ddVacationTime.DataTextField = "ID"
            ddVacationTime.DataSource = l_dtVIDs
            ddVacationTime.DataBind()

            ddSickTime.DataValueField = "ActivityID"
            ddSickTime.DataTextField = "ID"
            ddSickTime.DataSource = l_dtVIDs
            ddSickTime.DataBind()

            ddHolidayTime.DataValueField = "ActivityID"
            ddHolidayTime.DataTextField = "ID"
            ddHolidayTime.DataSource = l_dtVIDs
            ddHolidayTime.DataBind()

            ddCompTime.DataValueField = "ActivityID"
            ddCompTime.DataTextField = "ID"
            ddCompTime.DataSource = l_dtVIDs
            ddCompTime.DataBind()

        Catch ex As Exception
            ' The exception details are discarded; the user only sees this generic text.
            Alert.Show("Activity codes could not be loaded.", "alert")
        End Try

    End Sub


    ''' <summary>
    ''' Writes the time-entry auto-approve flag to every row of PROJECT in one statement, not to a
    ''' single project.
    ''' </summary>
    Protected Sub cmdApplyAutoApproveTE_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyAutoApproveTE.Click
        Dim l_intAutoApprove As Short
        Dim l_strAddCmd As String

        ' A checked box stores -1, the numeric value of True in VB; an unchecked box stores 0.
        If chkTEAuto.Checked = True Then l_intAutoApprove = -1 Else l_intAutoApprove = 0

        ' Now is converted to UTC and compared with the session closing date through late binding.
        ' The updates run only when the current UTC time is later than that date; otherwise the
        ' user gets the closing-date message instead.
        If TimeZone.CurrentTimeZone.ToUniversalTime(Now) > Session("gs_ClosingDate") Then

            l_strAddCmd = "UPDATE PROJECT SET AutoApproveTE = " & l_intAutoApprove & ";"
            gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)

            ' When the hidden field holds "1", the flag update runs first and then every time
            ' entry whose TEPosted is NULL or 0 is marked posted (-1). This handler leaves the
            ' field at "1".
            If HiddenTETab.Value = "1" Then
                l_strAddCmd = "UPDATE TimeEntry SET TEPosted = -1 WHERE (TEPosted IS NULL) OR (TEPosted = 0);"
                gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)

            End If


        Else
            ' Every handler on this page registers its script under the key "Alert Message". Only
            ' the first block registered with that key in a request is emitted.
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & "Entries with date prior to the closing date cannot be updated." & "'); </script>")
        End If
    End Sub


    ''' <summary>
    ''' Same flow as the time-entry handler, applied to PROJECT.AutoApproveEL and, when the hidden
    ''' field is "1", to unposted ExpenseLog rows.
    ''' </summary>
    Protected Sub cmdApplyAutoApproveEL_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyAutoApproveEL.Click
        Dim l_intAutoApprove As Short
        Dim l_strAddCmd As String

        If chkAppExpLog.Checked = True Then l_intAutoApprove = -1 Else l_intAutoApprove = 0

        If TimeZone.CurrentTimeZone.ToUniversalTime(Now) > Session("gs_ClosingDate") Then

            l_strAddCmd = "UPDATE PROJECT SET AutoApproveEL = " & l_intAutoApprove & ";"

            gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)

            If HiddenTETab.Value = "1" Then

                l_strAddCmd = "UPDATE ExpenseLog SET ELPosted = -1 WHERE (ELPosted IS NULL) OR(ELPosted = 0);"
                gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)
            End If
            
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & "Entries with date prior to the closing date cannot be updated." & "'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' The image button and the link both emit the same LogoutNavigator(false) call, so the two
    ''' close controls behave identically.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub

    ''' <summary>
    ''' Control texts are built from session labels. A missing session key yields Nothing, and &amp;
    ''' treats Nothing as empty text, so the fixed words still appear. For example, with
    ''' TECustomLabel "Timesheet", chkTEAuto reads "Approve Timesheet Automatically".
    ''' </summary>
    Private Sub fp_CustomLabel()
        chkTEAuto.Text = "Approve " & Session("TECustomLabel") & " Automatically"
        ichkAllowNegTE.Text = "Allow negative " & Session("TECustomLabel")
        chkAppExpLog.Text = "Approve " & Session("ELCustomLabel") & " Entries Automatically"

        chkShowMemoOnInvoice.Text = "Show Time and " & Session("ELCustomLabel") & " Memos on Invoice"
        chkShowMemoOnJournal.Text = "Add Time and " & Session("ELCustomLabel") & " Memos to Journals"

        chkTnEentryEval.Text = "Skip Time and " & Session("ELCustomLabel") & " entry Evaluation"
        Label3.Text = Session("gs_Employee_CusLabels_0") & " Standard Hours Per Week:"
        Label4.Text = Session("gs_Employee_CusLabels_0") & " Standard Hours Per Day:"
        lblLstVB.Text = "Last " & Session("VNDRCustonLabel") & " Bill No:"
        Label42.Text = Session("TECustomLabel") & ":"
        Label41.Text = Session("ELCustomLabel") & ":"

        chkMrkProCompWenBilled.Text = "Mark " & Session("gs_Project_CusLabels_0") & " Completed When Billed 100%"
        chkShowProjMemoOnInv.Text = "Show " & Session("gs_Project_CusLabels_0") & " Memo on Invoices in Memo 2"

        lblTimeEntry.Text = Session("TECustomLabel") & ":"
        lblTEDateBefore.Text = Session("TECustomLabel") & " should not be saved if date entered falls before"
        lblTEDateAfter.Text = Session("TECustomLabel") & " should not be saved if date entered falls after"

        lblELDateBefore.Text = Session("ELCustomLabel") & " entry should not be saved if date entered falls before"
        lblELDateAfter.Text = Session("ELCustomLabel") & " entry should not be saved if date entered falls after"
        lblExpenseEntry.Text = Session("ELCustomLabel") & " Entry:"

        lblActivity.Text = "Customizable " & Session("Activity_CustomLabel") & " Codes:"

        chkAutoApproveTEEmp.Text = "Auto Approve " & Session("TECustomLabel") & " for " & Session("gs_Employee_CusLabels_0")
        chkCompareAmountSpentWithBudget.Text = "Compare amount spent against total " & Session("Budget_CustomLabel")
        chkTEMemoRequired.Text = Session("TECustomLabel") & " memo required"

        chkAutoApproveELEmp.Text = "Auto Approve " & Session("ELCustomLabel") & " for " & Session("gs_Employee_CusLabels_0")
        chkELMemoRequired.Text = Session("ELCustomLabel") & " memo required"

        ' This is the only checkbox text here that uses no custom label.
        chkPromptSubmitTEEntries.Text = "Prompt for submission of new Time and Expense entries"

        chkShowTEMemo.Text = "Show " & Session("TECustomLabel") & " and " & Session("ELCustomLabel") & " Memos on Detailed Invoices"

        ' The four default codes named in this text are the ones that ddVacationTime, ddSickTime,
        ' ddHolidayTime and ddCompTime let the user replace.
        Label2.Text = Session("gs_MyProductName") & " tracks your Vacation, Sick, Holiday and Compensation time by keeping track of pre-defined activity codes GEN:VAC, GEN:SICK, GEN:HOL and GEN:COMP. You can however change the mapping from the pre-defined activity codes to some other activity codes by specifying different ones here"

        chkUseRatesInActivityCodes.Text = "Use Rates in " & Session("Activity_CustomLabel")

    End Sub


    ''' <summary>
    ''' Uses String.ToUpper, which follows the current culture. A Nothing argument throws
    ''' NullReferenceException.
    ''' </summary>
    Shared Function ConvertToUpperCase(ByVal str As String) As String

        Dim upperCaseStr As String = str.ToUpper()

        Return upperCaseStr
    End Function


    ''' <summary>
    ''' Returns a status string instead of throwing. The possible results are the missing-address
    ''' text, the success text, one of the "Test Connection Failed" texts, or the raw message of any
    ''' other exception. The connection passed in as conn is used only for the per-user server
    ''' lookup; all other settings are read from Session("cnGlobal").
    ''' </summary>
    Friend Function fp_SendEmail(ByVal pToAddress As String, ByVal pCCAddress As String, ByVal pFromAddress As String, ByVal pSubject As String, ByVal pMessage As String, ByVal conn As OleDb.OleDbConnection) As String
        Dim mySmtpMail As New System.Net.Mail.SmtpClient
        Dim myMail As New System.Net.Mail.MailMessage
        Dim l_strErrorDesc, l_strSettings, l_strSMTPServerAddress, l_strSMTPServerPort As String
        Dim l_strUserId As String = Session("gs_UserID")

        l_strSettings = ""
        l_strSMTPServerAddress = ""
        l_strSMTPServerPort = ""
        l_strErrorDesc = ""

        Try
            If pToAddress = "" Then
                fp_SendEmail = "Please specify Outgoing Email Address."
                Exit Function
            End If

            ' The server is read with the upper-cased user id as key, so a per-user value can
            ' apply. Every later setting is read with an empty user key.
            l_strSettings = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(l_strUserId))


            If l_strSettings.Trim <> "" Then
                mySmtpMail.Host = l_strSettings
            Else
                ' A missing host or port only records text here, and execution continues. That
                ' text is replaced on success, and is prefixed to the generic failure message if
                ' sending fails.
                l_strErrorDesc = "Please specify SMTP Server Address."
            End If

            mySmtpMail.UseDefaultCredentials = False

            l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSEAUTHENTICATION", "", False, "")
            'if value is not put in database, was throwing error while reseting password from login page. So by default setting to true
            If l_strSettings.Trim = "" Or l_strSettings.Trim = "0" Then
                l_strSettings = True
            End If

            ' Empty and "0" were turned into "True" above, because assigning a Boolean to a String
            ' gives "True". This block is therefore skipped only when the stored value parses as
            ' False, such as "False". Non-boolean text makes CBool throw, and the outer Catch
            ' returns that exception message.
            If l_strSettings <> "" AndAlso CBool(l_strSettings) = True Then

                ' The host is read again with the same per-user key and also kept in
                ' l_strSMTPServerAddress. An empty value leaves the earlier host and error text
                ' unchanged.
                l_strSettings = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(l_strUserId))
                If l_strSettings <> "" Then
                    mySmtpMail.Host = l_strSettings
                    l_strSMTPServerAddress = l_strSettings
                End If


                l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPPORTNO", "", False, "")
                If l_strSettings <> "" Then
                    ' The string is converted implicitly to the Integer port. Non-numeric text
                    ' throws, and the outer Catch returns the exception message.
                    mySmtpMail.Port = l_strSettings
                    l_strSMTPServerPort = l_strSettings
                Else
                    l_strErrorDesc = "Please specify SMTP Server Port Number."
                End If

                l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPDELIVERYMETHOD", "", False, "")
                If l_strSettings <> "" Then
                    ' "1" selects network delivery, "2" selects the pickup folder named by
                    ' SMTPPICKUPDIRNAME, and "3" or any other value selects the IIS pickup folder.
                    ' An empty setting leaves SmtpClient's default, which is network delivery.
                    Select Case UCase(l_strSettings)
                        Case "1"
                            mySmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
                        Case "2"
                            mySmtpMail.PickupDirectoryLocation = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPPICKUPDIRNAME", "", False, "")
                            mySmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                        Case "3"
                            mySmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        Case Else
                            mySmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                    End Select
                End If


                l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, "")
                If l_strSettings <> "" Then
                    Dim vcc As Net.NetworkCredential = New Net.NetworkCredential()
                    ' "1" sends without credentials. "3" uses the stored user name and password,
                    ' or without a stored user name the credentials of the account the
                    ' application runs under. Other values log in with the stored user name and
                    ' the decrypted stored password.
                    Select Case UCase(l_strSettings)
                        Case "1"
                            mySmtpMail.UseDefaultCredentials = False
                        Case "3"
                            Dim l_vcUserName, l_vcPassword As String
                            l_vcUserName = ""
                            l_vcPassword = ""
                            mySmtpMail.UseDefaultCredentials = True

                            l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERNAME", "", False, "")
                            If l_strSettings <> "" Then
                                vcc.UserName = l_strSettings
                            End If
                            l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERPASSWORD", "", False, "")
                            If l_strSettings <> "" Then
                                ' The stored password is passed through DoDecrypt before being
                                ' placed in the credential.
                                vcc.Password = DoDecrypt(l_strSettings)
                            End If
                            If vcc.UserName <> "" Then
                                mySmtpMail.Credentials = vcc
                            End If

                        Case Else
                            mySmtpMail.UseDefaultCredentials = False

                            l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERNAME", "", False, "")
                            If l_strSettings <> "" Then
                                vcc.UserName = l_strSettings
                            End If
                            l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERPASSWORD", "", False, "")
                            If l_strSettings <> "" Then
                                vcc.Password = DoDecrypt(l_strSettings)
                            End If
                            ' In this branch the credential object is assigned even when no user
                            ' name was stored, unlike case "3", which assigns it only when a user
                            ' name exists.
                            mySmtpMail.Credentials = vcc
                    End Select
                End If

            End If

            ' The SSL flag has its own Try block, so text that CBool cannot parse returns the
            ' generic failure text at once, before any message is built. An empty value leaves
            ' EnableSsl at false.
            Try
                l_strSettings = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSESSL", "", False, "")
                If l_strSettings <> "" Then
                    mySmtpMail.EnableSsl = CBool(l_strSettings)
                End If
            Catch ex As Exception
                l_strErrorDesc = "Test Connection Failed <br>"
                l_strErrorDesc = l_strErrorDesc & "Check SMTP Settings and Internet Connection."

                Return l_strErrorDesc
            End Try

            ' Address parsing happens here and at From. A malformed or empty address throws, and
            ' the outer Catch returns that exception message.
            myMail.To.Add(pToAddress)

            If pCCAddress <> "" Then
                myMail.CC.Add(pCCAddress)
            End If

            myMail.From = New System.Net.Mail.MailAddress(pFromAddress)
            myMail.Subject = pSubject

            myMail.IsBodyHtml = False
            myMail.Body = pMessage

            Try
                ' The timeout is 10000 ms (10 seconds). Send is synchronous, so the page request
                ' waits up to that long.
                mySmtpMail.Timeout = 10000
                mySmtpMail.Send(myMail)
                l_strErrorDesc = " Testing successful, Settings OK"
                fp_SendEmail = l_strErrorDesc
                Exit Function
            Catch ex As Exception
                ' Matching is on the exact exception text, so any other wording falls to the last
                ' branch. That branch keeps earlier setup text: for example, a missing port
                ' followed by a failed send gives "Test Connection Failed <br>Please specify SMTP
                ' Server Port Number.<br>Change the settings and try again."
                If ex.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then
                    l_strErrorDesc = "Test Connection Failed <br>"
                    l_strErrorDesc = l_strErrorDesc & "Check the Credentials in SMTP Settings."
                ElseIf ex.Message = "The SMTP host was not specified." Then
                    l_strErrorDesc = "Test Connection Failed <br>"
                    l_strErrorDesc = l_strErrorDesc & "Please specify SMTP Server Address."
                Else
                    l_strErrorDesc = "Test Connection Failed <br>" & l_strErrorDesc
                    l_strErrorDesc = l_strErrorDesc & "<br>Change the settings and try again."

                End If

                fp_SendEmail = l_strErrorDesc
                Exit Function
            End Try

        Catch ex As Exception
            ' Finally disposes both the message and the client on every path, including the Exit
            ' Function and Return statements above.
            fp_SendEmail = ex.Message
        Finally
            myMail.Dispose()
            mySmtpMail.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' The test mail is addressed to the current user's Employee email, falling back to the
    ''' configured outgoing address. It is sent from the outgoing address, since the arguments to
    ''' fp_SendEmail are passed in that order.
    ''' </summary>
    Protected Sub cmdTestSMTP_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTestSMTP.Click
        Dim l_strOutGoingEmailAdd As String
        Dim l_strFromEmail As String
        Dim l_strTestEmailSendingResult, l_strMessageBody As String

        l_strOutGoingEmailAdd = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")

        ' Single quotes in the user id are doubled so the id stays inside the SQL string literal.
        l_strFromEmail = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
        If l_strFromEmail = "" Then
            l_strFromEmail = l_strOutGoingEmailAdd
        End If

        ' This check runs after the fallback, so a missing outgoing address stops the test even
        ' when the user has an email on file.
        If l_strOutGoingEmailAdd = "" Then
            Alert.Show("Please specify Outgoing Email Address.", "alert")
            Exit Sub
        End If
        l_strMessageBody = ""
        l_strMessageBody = "Test email send successfully!" & Environment.NewLine & Environment.NewLine
        l_strMessageBody += "This is an test e-mail sent automatically by " & Session("MyProductName") & " while testing the settings for your account." & Environment.NewLine & Environment.NewLine

        ' The closing line of the body depends on Session("Mode"): "HOST" gets one footer and any
        ' other value gets the other.
        If Session("Mode") = "HOST" Then
            l_strMessageBody += "For more please visit http://www.online.example"
        Else
            l_strMessageBody += "Check our Promise Package [http://www.vendor.example/Services.asp?pageId=Promise] to ensure you are up and running with " + Session("gs_MyProductName") + " as quickly as possible."
        End If

        l_strTestEmailSendingResult = fp_SendEmail(l_strFromEmail, "", l_strOutGoingEmailAdd, Session("MyProductName") & " Test Message", l_strMessageBody, Session("cnGlobal"))

        ' Single quotes are removed because the result is placed inside a single-quoted JavaScript
        ' argument. The <br> markers in the failure texts are passed to the client function
        ' unchanged.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & Alert.RemoveSingleQuotes(l_strTestEmailSendingResult) & "'); </script>")

    End Sub

    ''' <summary>
    ''' Writes Employee.AutoApproveTime for every employee. After the optional posting update it
    ''' resets the hidden field to "0", so a later postback with this page state does not run the
    ''' posting update again.
    ''' </summary>
    Protected Sub cmdAutoApproveTEEmp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAutoApproveTEEmp.Click
        Dim l_strAutoApprove As Integer
        Dim l_strAddCmd As String = ""

        If chkAutoApproveTEEmp.Checked = True Then l_strAutoApprove = -1 Else l_strAutoApprove = 0

        If TimeZone.CurrentTimeZone.ToUniversalTime(Now) > Session("gs_ClosingDate") Then

            l_strAddCmd = "UPDATE Employee SET AutoApproveTime = " & l_strAutoApprove & ";"
            gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)

            If HiddenTETab.Value = "1" Then

                l_strAddCmd = "UPDATE TimeEntry SET TEPosted = -1 WHERE (TEPosted IS NULL) OR (TEPosted = 0);"
                gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)

                HiddenTETab.Value = "0"

            End If


        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & "Entries with date prior to the closing date cannot be updated." & "'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the employee time handler for Employee.AutoApproveExpense and unposted ExpenseLog
    ''' rows, including the reset of the hidden field to "0" after posting.
    ''' </summary>
    Protected Sub cmdAutoApproveELEmp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAutoApproveELEmp.Click
        Dim l_strAutoApprove As Integer
        Dim l_strAddCmd As String = ""

        If chkAutoApproveELEmp.Checked = True Then l_strAutoApprove = -1 Else l_strAutoApprove = 0

        If TimeZone.CurrentTimeZone.ToUniversalTime(Now) > Session("gs_ClosingDate") Then

            l_strAddCmd = "UPDATE Employee SET AutoApproveExpense = " & l_strAutoApprove & ";"
            gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)

            If HiddenTETab.Value = "1" Then

                l_strAddCmd = "UPDATE ExpenseLog SET ELPosted = -1 WHERE (ELPosted IS NULL) OR(ELPosted = 0);"
                gf_ExecuteQuery(Session("cnGlobal"), l_strAddCmd)

                HiddenTETab.Value = "0"
            End If

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & "Entries with date prior to the closing date cannot be updated." & "'); </script>")
        End If
    End Sub
End Class
