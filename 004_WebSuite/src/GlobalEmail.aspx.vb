' Lets a user email an exported report from a popup page. The first request fills the subject,
' message and attachment name from query-string values and stored per-user settings, and every
' request picks the report object from session. Sending exports that report to a file under
' ReportExports, attaches it with any checked extra files, sets up SmtpClient from global settings
' and sends, then deletes the export. Extra files come from the upload window or from files linked
' to an invoice. They are kept as a session ArrayList of CheckBox controls under "DynamicControls"
' plus the invoice key held in ViewState, which closing or sending clears.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.IO
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

Partial Public Class GlobalEmail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Export format taken from the EmailType query value: "PDF", "EXCEL" or "WORD". It is a page
    ''' field, so it lives for one request only, and Page_Load must set it again on the postback
    ''' that sends. If EmailType is missing or unknown it stays Nothing, and the send falls into the
    ''' Word export branch.
    ''' </summary>
    Dim f_EmailFormat As String

    ''' <summary>
    ''' First-load work (defaults, client scripts, invoice key) is kept apart from postback work
    ''' (adding an uploaded file). Format, report object and invoice attachments are then handled on
    ''' every pass, so the send handler that runs after Page_Load finds them set.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.IsPostBack = False Then
            txtSubject.Text = Request.QueryString("EasyName")

            Dim sStatementList As String() = {"Statement(by project).rpt", "Statement(by project) Complete.rpt", "Statement(by client).rpt", "Statement(by client) Complete.rpt", "Statement(detail).rpt"}

            ' The default message depends on the report file name after the last backslash. For
            ' example "C:\Reports\Statement(by client).rpt" gives "Statement(by client).rpt",
            ' which is in sStatementList (exact, case-sensitive match), so
            ' "<USERID>_EMAIL_MESSAGESTATEMENTS" is used. A name ending in ".rpc" in any case uses
            ' "_EMAIL_MESSAGE", and anything else uses "_EMAIL_MESSAGEREPORTS".
            If Request.QueryString.Get("FullFileName") <> Nothing Then
                If Request.QueryString.Get("FullFileName").Substring(Request.QueryString.Get("FullFileName").LastIndexOf("\") + 1).ToUpper.EndsWith(".RPC") = True Then
                    txtMessage.Text = gf_GetSettings(Session("cnGlobal"), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGE")
                ElseIf Array.IndexOf(sStatementList, Request.QueryString.Get("FullFileName").Substring(Request.QueryString.Get("FullFileName").LastIndexOf("\") + 1)) >= 0 Then
                    txtMessage.Text = gf_GetSettings(Session("cnGlobal"), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGESTATEMENTS")
                Else
                    txtMessage.Text = gf_GetSettings(Session("cnGlobal"), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGEREPORTS")
                End If
            End If
            ' The stored message text is passed through CRTF2Text before it is shown; an empty
            ' setting is left as it is.
            If txtMessage.Text <> "" Then txtMessage.Text = CRTF2Text(txtMessage.Text)
            ' The client handler cancels the postback when both To and CC are empty; fp_SendMail
            ' repeats the same check on the server.
            btnSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();" & _
                           "if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")

            lnkSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();" & _
                          "if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")

            lnkCancel.Attributes.Add("onclick", "javascript:window.close();")
            btnCancel.Attributes.Add("onclick", "javascript:window.close();")

            Dim strAttachScript As String
            ' Opens the upload page in a fixed-size popup named FileUpload and returns false, so
            ' the attach button itself does not post back.
            strAttachScript = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?ID=&Type=EMAIL'"
            strAttachScript = strAttachScript + ",'FileUpload',"
            strAttachScript = strAttachScript + "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=460, "
            strAttachScript = strAttachScript + "Height = 220 '); Nwnd.focus();return false;"
            btnAttach.Attributes.Add("onclick", strAttachScript)
            lnkAttach.Attributes.Add("onclick", strAttachScript)

            ' Invoice key that suffixes every "DynamicControls" session key, so attachment lists
            ' for different invoices do not mix. Without pInvNumber it is empty and the key is
            ' plain "DynamicControls". It is kept in ViewState so postbacks reuse it.
            Me.ViewState("UniqueKeyInvoice") = ""
            If IsNothing(Request.Params("pInvNumber")) = False Then
                Me.ViewState("UniqueKeyInvoice") = Request.Params("pInvNumber")
            End If

            ' Drops any attachment list that an earlier window left in session under this key,
            ' before this window starts adding files.
            Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) = Nothing

        Else
            ' AttachmentTempName carries an uploaded file path with "%2F" in place of separators.
            ' The file is added only when, after "%2F" becomes "\", the path resolves inside
            ' Session("LinkedFilePath"), so a name such as "..%2F..%2Fx" is refused.
            If AttachmentTempName.Value <> "" AndAlso fp_IsInsideFolder(Session("LinkedFilePath"), AttachmentTempName.Value.Replace("%2F", "\")) Then
                fp_AddAttachments(AttachmentTempName.Value)
            End If

        End If

        ' Set on every request, so txtAttachment is reset from FileName each time. For example,
        ' FileName "Invoice 1001" with EmailType "0" gives "Invoice 1001.pdf".
        If Request.QueryString.Get("EmailType") IsNot Nothing Then
            Select Case Request.QueryString.Get("EmailType")
                Case "0"
                    f_EmailFormat = "PDF"
                    txtAttachment.Text = Request.QueryString.Get("FileName") + ".pdf"
                Case "1"
                    f_EmailFormat = "EXCEL"
                    txtAttachment.Text = Request.QueryString.Get("FileName") + ".xls"
                Case "2"
                    f_EmailFormat = "WORD"
                    txtAttachment.Text = Request.QueryString.Get("FileName") + ".doc"
            End Select
        End If

        ' ReportDoc names the session key that holds the report; without it the report comes from
        ' the "RptInEmail" session entry.
        If Request.QueryString.Get("ReportDoc") IsNot Nothing Then
            f_ReportObj = Session(Request.QueryString.Get("ReportDoc"))
            Dim pEmailTo As String = IIf(Request.Params("EmailTo") IsNot Nothing, Request.Params("EmailTo").Trim(), "")
            Dim pSubject As String = IIf(Request.Params("pSubject") IsNot Nothing, Request.Params("pSubject").Trim(), "")
            If Me.IsPostBack = False Then
                txtTo.Text = pEmailTo
                txtSubject.Text = pSubject
            Else
                ' On postback, the EmailTo and pSubject values only refill fields the user left
                ' empty, so the user's edits are kept.
                If txtTo.Text = "" Then
                    If pEmailTo <> "" Then
                        txtTo.Text = pEmailTo
                    End If
                End If
                If txtSubject.Text = "" Then
                    If pSubject <> "" Then
                        txtSubject.Text = pSubject
                    End If
                End If
            End If
        Else
            f_ReportObj = Session("RptInEmail")
        End If

        ' On the first load of an invoice email the linked files are looked up.
        ' fp_Build_Automatic_Attachments asks before attaching them, and the answer comes back in
        ' the hid_f form field handled just below.
        If Me.IsPostBack = False Then
            If IsNothing(Request.Params("pInvNumber")) = False Then
                If Request.Params("pInvNumber") <> "" AndAlso Request.Params("pReportType") = "INVOICE" Then
                    fp_Build_Automatic_Attachments(Request.Params("pInvNumber"), txtAttachment)
                End If
            End If
        End If

        ' A posted hid_f of "1" means the attach question was accepted, so the invoice's linked
        ' files are added as checked attachment boxes.
        If Request.Form("hid_f") <> Nothing Then
            If Request.Form("hid_f") = "1" Then
                fp_Build_Automatic_Attachments(Request.Params("pInvNumber"), txtAttachment)
            End If
        End If
   
    End Sub

    Protected Sub btnSend_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSend.Click
        fp_SendMail()
    End Sub

    ''' <summary>
    ''' Sends in a fixed order: check recipients and SMTP server, make sure ReportExports exists,
    ''' check the attachment name, export the report to that file, build the message, set up
    ''' SmtpClient from settings, send, and finally dispose and delete the export. Failures after
    ''' the export are reported by client alerts rather than exceptions. Every path that gets past
    ''' the attachment-name check ends by registering CheckAfterSend.
    ''' </summary>
    Sub fp_SendMail()

        If txtTo.Text.Trim = "" And txtCC.Text.Trim = "" Then Exit Sub

        Dim lst(4) As String
        lst(0) = txtTo.Text.Trim.Replace(";", ",")
        lst(1) = txtCC.Text.Trim.Replace(";", ",")
        lst(2) = txtSubject.Text.Trim
        lst(3) = txtMessage.Text
        Dim pdfFormatOpts As CrystalDecisions.Shared.PdfFormatOptions
        Dim pdfRpcOpts As CrystalDecisions.Shared.PdfRtfWordFormatOptions
        Dim xlsFormatOpts As CrystalDecisions.Shared.ExcelFormatOptions
        Dim DestinationOptions As CrystalDecisions.Shared.DiskFileDestinationOptions
        Dim ExportOptions As CrystalDecisions.Shared.ExportOptions
        Dim mAttachmentName As String

        ' Checked before any export work, so a missing server stops the send without leaving a
        ' file behind.
        Dim sSmtpServer = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER")
        If sSmtpServer = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Warning!", "<script language=Javascript> alert('Invalid or Incomplete Mail settings specified in Global Settings Screen.'); </script>")
            Exit Sub
        End If

        DestinationOptions = CrystalDecisions.Shared.ExportOptions.CreateDiskFileDestinationOptions
        ExportOptions = New CrystalDecisions.Shared.ExportOptions

        Dim mfilename As String = ""
        Dim FirstPath As String = ""
        FirstPath = Request.PhysicalApplicationPath & "ReportExports\"
        ' If the folder cannot be created, the page writes an HTML error and Response.End stops
        ' the request, so no later step runs.
        Try
            If Not Directory.Exists(FirstPath) Then Directory.CreateDirectory(FirstPath)
        Catch ex As Exception
            Dim sWarningMessage As String = ""
            sWarningMessage = "Report export request was denied by your server.<BR>"
            sWarningMessage += "It seems ReportExports folder is not given proper permissions on your web server.<BR>"
            sWarningMessage += "Please contact " + Session("gs_MyProductName") + " administrator and refer to installation guide section - ReportExports Folder Permission.<BR>"

            Response.Write(gf_BuildHTMLErrMsg(sWarningMessage))
            Response.End()
        End Try

        mAttachmentName = txtAttachment.Text
        ' Refuses attachment names that escape ReportExports, such as "..\web.config". The same
        ' name is later used both as the export target and as the file deleted in Finally.
        If Not fp_IsInsideFolder(FirstPath, mAttachmentName) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Warning!", "<script language=Javascript> alert('Invalid attachment file name.'); </script>")
            Exit Sub
        End If
        ' Removes a file with the same name left by an earlier export; a failure here is ignored.
        Try
            If IO.File.Exists(FirstPath & "\" & mAttachmentName) = True Then IO.File.Delete(FirstPath & "\" & mAttachmentName)
        Catch ex As Exception
        End Try

        Try
            ' All three branches write to the same disk path and differ only in ExportFormatType:
            ' PDF, Excel, or Word for any other f_EmailFormat value.
            If f_EmailFormat = "PDF" Then
                mfilename = FirstPath & "\" & mAttachmentName
                pdfFormatOpts = ExportOptions.CreatePdfFormatOptions()
                DestinationOptions.DiskFileName = mfilename
                ExportOptions.ExportDestinationOptions = DestinationOptions
                ExportOptions.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                ExportOptions.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat


            ElseIf f_EmailFormat = "EXCEL" Then
                mfilename = FirstPath & "\" & mAttachmentName
                xlsFormatOpts = ExportOptions.CreateExcelFormatOptions()
                DestinationOptions.DiskFileName = mfilename
                ExportOptions.ExportDestinationOptions = DestinationOptions
                ExportOptions.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                ExportOptions.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.Excel

            Else
                mfilename = FirstPath & "\" & mAttachmentName
                pdfRpcOpts = ExportOptions.CreatePdfRtfWordFormatOptions
                DestinationOptions.DiskFileName = mfilename
                ExportOptions.ExportDestinationOptions = DestinationOptions
                ExportOptions.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                ExportOptions.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.WordForWindows

            End If

            ' Falls back to the "RptInEmail" session entry when the ReportDoc key held nothing.
            If f_ReportObj Is Nothing Then
                If Not Session("RptInEmail") Is Nothing Then f_ReportObj = Session("RptInEmail")
            End If

            ' Export errors are swallowed here. The result is checked only by the attachment
            ' constructor below, which needs the file to exist.
            f_ReportObj.Export(ExportOptions)

        Catch ex As Exception
        End Try

        Dim SMTP As New SmtpClient
        Dim Message As New MailMessage
        Dim FromEmailAddress As String = ""
        Dim ServerAddress As String = ""
        Dim ServerPortNumber As String = ""
        Dim Attachment As Net.Mail.Attachment = Nothing

        Try
            ' A report that failed to export leaves no file: the Catch below shows the message.
            Attachment = New Net.Mail.Attachment(mfilename)
            If lst(0) <> "" Then Message.To.Add(lst(0))
            If lst(1) <> "" Then
                Message.CC.Add(lst(1))
            End If
            If lst(2) <> "" Then Message.Subject = lst(2)
            Message.Body = lst(3)

            Message.Attachments.Add(Attachment)

            ' Adds the extra files from the session CheckBox list. DynamicCheckBoxState holds
            ' "*"-separated IDs the user unticked, for example "chk0*chk2". Those boxes are set
            ' unchecked, and every box still checked is attached from the path kept in its
            ' ToolTip.
            If Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) Is Nothing = False Then
                Dim DynamicControlsToRemove As String() = Nothing
                If DynamicCheckBoxState.Value <> "" Then
                    DynamicControlsToRemove = DynamicCheckBoxState.Value.Split("*"c)
                    For iCount As Integer = 0 To DynamicControlsToRemove.Length - 1
                        For Each CheckedDynamicCheckBox As CheckBox In Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice"))
                            If CheckedDynamicCheckBox.ID = DynamicControlsToRemove(iCount) Then
                                CheckedDynamicCheckBox.Checked = False
                            End If
                        Next
                    Next
                End If
                Dim DynamicCheckBox As CheckBox
                For Each DynamicCheckBox In Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice"))
                    If DynamicCheckBox.Checked = True Then
                        Dim Attach As Net.Mail.Attachment

                        Attach = New Net.Mail.Attachment(DynamicCheckBox.ToolTip)
                        Message.Attachments.Add(Attach)

                    End If
                Next
            End If

            ' A sender address setting is required even when the user has an email of their own.
            ' Exit Try skips to Finally, which still deletes the export.
            ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGEMAILADD")
            If ServerAddress.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Warning!", "<script language=Javascript> alert('Please specify an Outgoing Email Address in Mail Settings.'); </script>")
                Exit Try
            End If

            Dim sql As String = ""
            Dim sResult As String = ""
            ' The signed-in user's employee email, when present, replaces the configured sender
            ' address. Quotes in the user ID are doubled for the SQL literal.
            sql = "SELECT EmpEmail FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
            sResult = gf_ExecuteQueryScalar(sql, Session("cnGlobal"))

            If sResult <> "" Then
                ServerAddress = sResult
            End If

            Message.From = New MailAddress(ServerAddress)
            Message.IsBodyHtml = True

            ' The SMTP server setting is read again here and once more below; an empty value stops
            ' the send with an alert.
            ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER")
            If ServerAddress.Trim <> "" Then
                SMTP.Host = ServerAddress
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Warning!", "<script language=Javascript> alert('Please specify SMTP Address in Mail Settings.'); </script>")
                Exit Try
            End If

            SMTP.UseDefaultCredentials = False
            ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPOUTGOINGMAILSERVER")
            If ServerAddress <> "" Then
                SMTP.Host = ServerAddress
                FromEmailAddress = ServerAddress
            End If

            ' CInt throws on a non-numeric port, which lands in the outer Catch and shows the
            ' generic failure alert. An empty setting keeps SmtpClient's default port.
            ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPPORTNO")
            If ServerAddress <> "" Then
                SMTP.Port = CInt(ServerAddress)
                ServerPortNumber = ServerAddress
            End If

            ' Delivery method codes: "1" sends over the network, "2" writes to the folder named by
            ' SMTPPICKUPDIRNAME, and "3" or any other value uses the IIS pickup folder. An empty
            ' setting keeps SmtpClient's default.
            ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPDELIVERYMETHOD")
            If ServerAddress <> "" Then
                Select Case UCase(ServerAddress)
                    Case "1"
                        SMTP.DeliveryMethod = SmtpDeliveryMethod.Network
                    Case "2"
                        SMTP.PickupDirectoryLocation = gf_GetSettings(Session("cnGlobal"), "SMTPPICKUPDIRNAME")
                        SMTP.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                    Case "3"
                        SMTP.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                    Case Else
                        SMTP.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                End Select
            End If

            ' Authentication codes: "1" sends no credentials. "3" turns on default credentials,
            ' then replaces them with the configured user name and password when a user name is
            ' set. Any other value always assigns the configured credentials, even when they are
            ' empty. Stored passwords pass through DoDecrypt first, and an empty setting leaves
            ' UseDefaultCredentials False as set above.
            ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPAUTHTYPE")
            If ServerAddress <> "" Then
                Dim Nc As New System.Net.NetworkCredential
                Select Case UCase(ServerAddress)
                    Case "1"
                        SMTP.UseDefaultCredentials = False
                    Case "3"
                        Dim sUser As String = ""
                        Dim sPass As String = ""
                        SMTP.UseDefaultCredentials = True
                        ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERNAME")
                        If ServerAddress <> "" Then
                            Nc.UserName = ServerAddress
                        End If
                        ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERPASSWORD")
                        If ServerAddress <> "" Then
                            Nc.Password = DoDecrypt(ServerAddress)
                        End If
                        If Nc.UserName <> "" Then
                            SMTP.Credentials = Nc
                        End If
                    Case Else
                        SMTP.UseDefaultCredentials = False

                        ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERNAME")
                        If ServerAddress <> "" Then
                            Nc.UserName = ServerAddress
                        End If
                        ServerAddress = gf_GetSettings(Session("cnGlobal"), "SMTPUSERPASSWORD")
                        If ServerAddress <> "" Then
                            Nc.Password = DoDecrypt(ServerAddress)
                        End If
                        SMTP.Credentials = Nc
                End Select
            End If

            ' Visual Basic converts the setting string to Boolean, so "True" or "False" work; a
            ' value that cannot be converted throws into the outer Catch.
            SMTP.EnableSsl = gf_GetSettings(Session("cnGlobal"), "SMTPUSESSL")

            ' The inner Try keeps a failed send apart from setup errors. Both show the same alert,
            ' but only a successful send reaches the invoice update.
            Try
                SMTP.Send(Message)

                ' When the window was opened from InvReview.aspx for a transaction, that
                ' transaction's LastEmailedOn is stamped with the current UTC time after the send
                ' succeeds.
                If Not (Session("CalledFrom") Is Nothing) Then
                    If (Session("CalledFrom").ToString.Contains("InvReview.aspx")) Then
                        If Not (Session("IR_TransID") Is Nothing) Then

                            Dim sSql As String = "UPDATE TransactionTable "
                            sSql += " SET TransactionTable.LastEmailedOn = " & gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), False), "DATE", Session("gs_DataProvider"))
                            sSql += " WHERE TransactionTable.TransactionID = " & gf_AppendSQLInsertString(Session("IR_TransID").ToString, "GUID", Session("gs_DataProvider")) & ";"
                            gf_ExecuteQuery(Session("cnGlobal"), sSql)

                        End If
                    End If
                End If

            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
            End Try

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
        Finally
            ' Runs after success, failure or Exit Try. The attachment is disposed first so its
            ' file handle is released before Kill deletes the export, and errors here are ignored.
            ' Both the plain and the invoice-keyed attachment lists are cleared.
            Try
                If Attachment IsNot Nothing Then Attachment.Dispose()
                Kill(mfilename)

                Session.Item("DynamicControls") = Nothing
                Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) = Nothing
            Catch ex As Exception
            End Try
        End Try

        ' Removes the report entry, so later requests for this ReportDoc key find nothing; the
        ' attachment list was already cleared in Finally.
        If Request.QueryString.Get("ReportDoc") IsNot Nothing Then
            Session.Remove(Request.QueryString.Get("ReportDoc"))
            Session.Remove("DynamicControls" & Me.ViewState("UniqueKeyInvoice"))
        End If

        ' Registered even after an alert from a failed step, so CheckAfterSend runs on the client
        ' after every attempt that passed the attachment-name check.
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalEmail), "Info!", "<script language=Javascript> CheckAfterSend(window);</script>")
    End Sub

    ''' <summary>
    ''' Returns True only when pFileName, resolved against pFolder, stays inside it. With pFolder
    ''' "C:\App\ReportExports\", "a.pdf" resolves to "C:\App\ReportExports\a.pdf" and passes, while
    ''' "..\web.config" resolves to "C:\App\web.config" and fails. The comparison ignores case, and
    ''' any exception, for example from invalid path characters, returns False.
    ''' </summary>
    Private Function fp_IsInsideFolder(ByVal pFolder As String, ByVal pFileName As String) As Boolean
        Try
            Dim sRoot As String = Path.GetFullPath(pFolder)
            If Not sRoot.EndsWith(Path.DirectorySeparatorChar.ToString()) Then sRoot &= Path.DirectorySeparatorChar
            ' An absolute pFileName replaces the root in Path.Combine, so it passes only if it
            ' already lies inside the folder. The separator appended above stops a sibling such as
            ' "C:\App\ReportExportsOld" from matching.
            Dim sFull As String = Path.GetFullPath(Path.Combine(sRoot, pFileName))
            Return sFull.StartsWith(sRoot, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        fp_CloseScreen()        
    End Sub

    ''' <summary>
    ''' Server side of Cancel: clears both attachment-list keys and the report's session entry. The
    ''' buttons' client onclick also calls window.close.
    ''' </summary>
    Sub fp_CloseScreen()
        Session.Item("DynamicControls") = Nothing
        Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) = Nothing
        If Request.QueryString.Get("ReportDoc") IsNot Nothing Then
            Session.Remove(Request.QueryString.Get("ReportDoc"))
        End If
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_CloseScreen()
    End Sub

    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        fp_SendMail()
    End Sub

    Private Sub fp_AddAttachments(ByVal pFilePath As String)

        Dim Chk As CheckBox = New CheckBox()
        Chk.Text = pFilePath.Substring(pFilePath.LastIndexOf("%2F") + 3)
        pFilePath = pFilePath.Replace("%2F", "\")
        Chk.ToolTip = pFilePath
        Chk.Checked = True
        Chk.BackColor = Drawing.Color.AliceBlue

        ' IDs follow the stored count: with two boxes stored, the new one is "chk2". StoreState
        ' records these IDs and fp_SendMail compares against them.
        If Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) Is Nothing = False Then
            Chk.ID = "chk" + CType(Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")), ArrayList).Count.ToString()
        Else
            Chk.ID = "chk0"
        End If

        ' Stored boxes are re-added to the panel before the new one, so they keep their order on
        ' the page.
        fp_RecreateDynamicControls()

        Chk.Attributes.Add("onclick", "JavaScript:StoreState('" & Chk.ID & "');")
        pnlUserAttachments.Controls.Add(Chk)
        ' The updated list goes back into session because controls added at run time are not
        ' rebuilt by the page between requests.
        Dim AttachedFiles As New ArrayList()
        If Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) Is Nothing = False Then
            AttachedFiles = CType(Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")), ArrayList)
            AttachedFiles.Add(Chk)
        Else
            AttachedFiles.Add(Chk)
        End If
        Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) = AttachedFiles
        ' Clearing the hidden field stops the next postback from adding the same file again.
        AttachmentTempName.Value = ""

        ' Makes room for the attachment panel by parsing pixel values. With a panel 60px high and
        ' txtMessage at top 300px and height 200px, the message moves to 360px and shrinks to 140.
        ' This runs for each added file, so each one shifts and shrinks the message again.
        Dim pnlUserAttachmentsValue As Integer = CInt(pnlUserAttachments.Height.ToString().Substring(0, pnlUserAttachments.Height.ToString().LastIndexOf("p")))
        Dim txtMessageTopValue As Integer = CInt(txtMessage.Style("top").ToString.Substring(0, txtMessage.Style("top").ToString.LastIndexOf("p")))
        txtMessage.Style("top") = (txtMessageTopValue + pnlUserAttachmentsValue).ToString + "px"
        txtMessage.Height = CInt(txtMessage.Height.ToString().Substring(0, txtMessage.Height.ToString().LastIndexOf("p"))) - pnlUserAttachmentsValue
    End Sub

    ''' <summary>
    ''' Puts every checkbox stored under the current key back on pnlUserAttachments and reattaches
    ''' its StoreState handler; with no stored list it does nothing.
    ''' </summary>
    Private Sub fp_RecreateDynamicControls()
        Dim AttachedFilesDynamic = New ArrayList()
        AttachedFilesDynamic = CType(Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")), ArrayList)

        If Session.Item("DynamicControls" & Me.ViewState("UniqueKeyInvoice")) Is Nothing = False Then
            For Each DynamicControl As Object In AttachedFilesDynamic
                DynamicControl.Attributes.Add("onclick", "JavaScript:StoreState('" & DynamicControl.ID & "');")
                pnlUserAttachments.Controls.Add(DynamicControl)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Attaches an invoice's linked files in two passes. On the first pass hid_f is absent, and
    ''' JS.Confirm is called with the question and the hid_f field name. When the form posts hid_f
    ''' "1", the rows are read again and each non-null FileUrl is added as an attachment box. Any
    ''' error, including a missing connection, is swallowed.
    ''' </summary>
    Private Sub fp_Build_Automatic_Attachments(ByVal pInvoiceNumber As String, Optional ByRef pTxtAttachment As TextBox = Nothing)

        Try
            Dim sqlStr As String = ""
            Dim sqlReader As OleDbDataReader = Nothing
            Dim sqlComm As New OleDbCommand
            Dim attachmentName As String
            Dim al As ArrayList = Nothing

            ' The invoice number goes in as a positional OleDb parameter, so the ? placeholder
            ' takes it whatever the parameter is named; Nothing becomes "".
            sqlStr = "SELECT FileUrl FROM LinkedFiles WHERE LinkedRecordID=?;"
            With sqlComm
                .CommandText = sqlStr
                .CommandType = CommandType.Text
                .Connection = Web.HttpContext.Current.Session.Item("CnGlobal")
                .Parameters.AddWithValue("@LinkedRecordID", If(pInvoiceNumber, ""))
            End With

            sqlReader = sqlComm.ExecuteReader()

            If sqlReader.HasRows Then
                If Request.Form("hid_f") Is Nothing Then
                    JS.Confirm("Would you like to automatically attach all file(s) linked to this Invoice record to the Email message?", "hid_f")
                ElseIf Request.Form("hid_f") = "1" Then
                    While sqlReader.Read
                        If sqlReader.Item("FileUrl") IsNot System.DBNull.Value Then
                            attachmentName = CType(sqlReader.Item("FileUrl"), String)
                        Else
                            Continue While
                        End If

                        If al Is Nothing Then
                            al = New ArrayList
                        End If

                        al.Add(attachmentName)

                        If Not pTxtAttachment Is Nothing Then
                            ' Backslashes are encoded as "%2F" because fp_AddAttachments expects
                            ' that form and decodes it back. Nothing is added when no TextBox is
                            ' passed.
                            fp_AddAttachments(attachmentName.Replace("\", "%2F"))
                        End If

                    End While
                End If

            End If
            sqlReader.Close()
        Catch ex As Exception
        End Try

    End Sub

End Class
