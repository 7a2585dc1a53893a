''' <summary>
''' Handles a popup page that accepts one uploaded file and stores it on the server. Page_Load keeps
''' the query-string Type, ID and Source in ViewState on the first request, because later postbacks
''' read those values back from there. The attach button dispatches on Session Mode. Host mode goes
''' through fp_UploadCustomReportsAndInvoices, which handles report and invoice templates. Every
''' other case goes through fp_SaveUploadedFile, which writes into the linked-file folder, inserts a
''' LinkedFiles row and then flags the owning record through fp_UpdateHasLinkedFiles. Both save
''' paths avoid overwriting an existing file by appending a counter to the base name.
''' </summary>
Public Class FileAttach_UploadFile
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load runs before any click handler, so on a postback the wait label starts out visible
    ''' and the upload methods hide it again once they finish. On the first request the incoming
    ''' parameters are copied into ViewState, because Request will not carry them on later
    ''' postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            lblWaitStatus.Style.Item("display") = "none"
            ViewState("EntryType") = Request("Type")
            ViewState("LinkedRecordID") = Request("ID")
            ViewState("Source") = Request("Source")
        Else
            lblWaitStatus.Style.Item("display") = "block"
        End If

    End Sub

    ''' <summary>
    ''' Builds and runs an UPDATE that sets HasLinkedFiles on one row of the given table, matched on
    ''' the given key column against the LinkedRecordID held in ViewState. The literal's form
    ''' depends on pDataType and the provider. A GUID under JET uses the {guid {...}} form, a GUID
    ''' under any other provider is a quoted braced string, and any other key type is a plain quoted
    ''' string. For example, ID abc with "String" on Project gives WHERE ProjectID = 'abc';.
    ''' </summary>
    Private Sub fp_UpdateHasLinkedFiles(ByVal pTablename As String, ByVal pFiedname As String, ByVal pDataType As String)
        Dim strSQL As String = ""
        If pDataType.ToUpper = "GUID" Then
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    strSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =-1 WHERE " & pFiedname & " = {guid {" _
                        & ViewState("LinkedRecordID").ToString().Replace("'", "''") & "}};"
                Case Else
                    strSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =-1 WHERE " & pFiedname & " = '{" _
                    & ViewState("LinkedRecordID").ToString().Replace("'", "''") & "}';"
            End Select
        Else
            strSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =-1 WHERE " & pFiedname & " = '" _
                        & ViewState("LinkedRecordID").ToString().Replace("'", "''") & "';"
        End If
        gf_ExecuteQuery(Session("CnGlobal"), strSQL)
    End Sub
    ''' <summary>
    ''' Closes the popup, then asks the opener to post back with cmdRefresh_Click as the event
    ''' target so the parent page refreshes. The try/catch covers an opener that is gone or has no
    ''' __doPostBack.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'close the popup window
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", _
            "<script language=Javascript>window.close(); try{window.opener.__doPostBack('cmdRefresh_Click','');}catch(e){window.close();};</script>")
    End Sub
    ''' <summary>
    ''' Host mode always enters the report/invoice method. That method itself falls back to
    ''' fp_SaveUploadedFile for sources other than ReportCenter and GlobalSettings.
    ''' </summary>
    Protected Sub fp_UploadFile()
        'handle the Cr reports and invoices to a different folder forin the application
        If Session("Mode") = "HOST" Then
            fp_UploadCustomReportsAndInvoices()
        Else
            'handle all other typed attachments to the corresponding source folder
            If Not myFile.PostedFile Is Nothing Then
                fp_SaveUploadedFile()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Saves a report or invoice template into a per-database folder. The folder is the configured
    ''' base path, a fixed subfolder and Session DBID. For example, base D:\Data with DBID 7 and
    ''' entry type 22 gives D:\Data\Custom Invoices\7. Only the extension that matches the entry
    ''' type is accepted.
    ''' </summary>
    Private Sub fp_UploadCustomReportsAndInvoices()
        'If the user choose the New Report button on Report center host mode
        lblUploadStatus.Text = "" 'clear the message box first
        If Not myFile.PostedFile Is Nothing Then

            Dim sReportsPath As String
            Dim sAttachmentfileType As String
            Dim fileName As String
            Dim newFileName As String
            Dim newFileExtension As String
            Dim fullPathAndFileName As String
            Dim i As Integer
            Dim strFilePath As String

            sReportsPath = "" 'clear the buffer
            sAttachmentfileType = "" 'clear the buffer

            ' An entry type other than 21 or 22 leaves sReportsPath and sAttachmentfileType empty,
            ' so the extension check below accepts any extension.
            If ViewState("Source") = "ReportCenter" OrElse ViewState("Source") = "GlobalSettings" Then
                If ViewState("EntryType") = "21" Then 'Custom Reports
                    sReportsPath = Session("gs_CustomReportsPath") & "\Custom Reports\" & Session("DBID")
                    sAttachmentfileType = ".RPT"
                ElseIf ViewState("EntryType") = "22" Then  'Custom Invoices
                    sReportsPath = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                    sAttachmentfileType = ".RPC"
                End If


                ' all tests are passed, so... continue. 
                Dim uploadedFile As System.Web.HttpPostedFile = myFile.PostedFile

                ' An empty FileName means the file input was submitted with nothing selected, so
                ' nothing is saved and no message is set.
                If uploadedFile.FileName = "" Then ' this is to eliminate the expected behavior for no selected files.
                Else
                    ' A missing folder is created and given permissions through
                    ' gp_ApplyFolderPermission. If that fails, the alert is shown but execution
                    ' still goes on to the save attempt, whose own catch reports the failure.
                    If Not System.IO.Directory.Exists(sReportsPath) Then  'create the folder if missing
                        Try
                            Dim di As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(sReportsPath)
                            gp_ApplyFolderPermission(di)
                        Catch ex As Exception
                            Dim errMessage As String = ""
                            lblWaitStatus.Style.Item("display") = "none"
                            errMessage = "Unable to locate the Custom Reports\Custom Invoices folder\n"
                            errMessage += "\nEither the folder does not exist or you do not have proper permissions\n"
                            errMessage += "to access this folder.\n"
                            Alert.Show(errMessage, "alert")
                        End Try
                    End If
                    ' The trailing backslash lets the file name simply be concatenated onto the
                    ' folder. The session value is stored only when the slash had to be added.
                    If sReportsPath.EndsWith("\") = False Then
                        sReportsPath += "\"
                        Session("CustomRepInv_filePath") = sReportsPath
                    End If

                    ' GetFileName drops any client-side directory that the browser sent with the
                    ' name, keeping only the file name itself.
                    fileName = System.IO.Path.GetFileName(uploadedFile.FileName)
                    fullPathAndFileName = sReportsPath & fileName

                    newFileName = ""
                    strFilePath = ""
                    newFileExtension = ""

                    newFileExtension = System.IO.Path.GetExtension(fileName)
                    ' A file with no extension is rejected before anything is written to disk.
                    If newFileExtension = "" Then
                        lblWaitStatus.Style.Item("display") = "none"
                        Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "alert")
                        Exit Sub
                    Else
                        ' The extension is upper-cased before comparison, so report.rpt passes for
                        ' entry type 21 just as REPORT.RPT does.
                        If sAttachmentfileType.ToUpper = ".RPC" Then
                            If newFileExtension.ToUpper <> ".RPC" Then
                                lblWaitStatus.Style.Item("display") = "none"
                                Alert.Show("Please choose a valid Invoice Template.", "alert")
                                Exit Sub
                            End If
                        ElseIf sAttachmentfileType = ".RPT" Then
                            If newFileExtension.ToUpper <> ".RPT" Then
                                lblWaitStatus.Style.Item("display") = "none"
                                Alert.Show("Please choose a valid Report Template.", "alert")
                                Exit Sub
                            End If
                        End If
                    End If
                    ' Each loop pass appends the counter to the original base name, not to the
                    ' previous attempt. For example, if Q1.rpt and Q11.rpt both exist, the loop
                    ' tries Q11.rpt and then Q12.rpt.
                    newFileName = System.IO.Path.GetFileNameWithoutExtension(fileName)
                    Do While System.IO.File.Exists(fullPathAndFileName)
                        strFilePath = newFileName
                        newFileExtension = System.IO.Path.GetExtension(fileName)
                        i += 1
                        strFilePath &= i
                        fileName = strFilePath & newFileExtension
                        fullPathAndFileName = sReportsPath & fileName
                    Loop
                    ' save the file
                    Try
                        ' Permissions are applied to the target path before SaveAs writes the file
                        ' there.
                        gp_ApplyFolderFilePermission(fullPathAndFileName)
                        uploadedFile.SaveAs(fullPathAndFileName)
                        ' Only custom reports get a ReportList row, while invoice templates are
                        ' stored on disk only. ReportName uses the base name without the counter,
                        ' and ReportFileName uses the saved name. For example, Q1.rpt saved as
                        ' Q11.rpt gives name Q1 and file Q11.rpt.
                        If ViewState("EntryType") = "21" Then
                            Dim strSQL As String = "INSERT INTO ReportList (ReportID,ReportName,ReportFileName,isSystemReport,ReportGroup,LastUpdated,Industry,Description) VALUES("
                            strSQL += gf_AppendSQLInsertString(Guid.NewGuid().ToString, "GUID", Session("gs_DataProvider"))
                            strSQL += ",'" & newFileName.Replace("'", "''") & "','" & fileName.Replace("'", "''") & "',0,'Custom Reports',"
                            ' The timestamp is local time converted to UTC, formatted by
                            ' MakeUSDATE and then quoted for the provider by
                            ' gf_AppendSQLInsertString.
                            strSQL += gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "date", Session("gs_DataProvider")) & ",'ALL','Custom Reports');"
                            gf_ExecuteQuery(Session("cnGlobal"), strSQL)
                        End If
                    Catch ex As Exception
                        ' Failures from both SaveAs and the ReportList insert end up in this
                        ' catch.
                        Dim errorMessage As String = ""
                        errorMessage = "Unable to save the selected file\n"
                        errorMessage += "\nEither the folder does not exist or you do not have proper permissions\n"
                        errorMessage += "to access this folder.\n"
                        Alert.Show(errorMessage, "alert")
                    End Try
                    lblWaitStatus.Style.Item("display") = "none"
                    ' The message shows the final saved name, including any counter suffix.
                    Dim strMessage As String = System.IO.Path.GetFileName(fullPathAndFileName)
                    ' Display the result of the upload.
                    lblUploadStatus.Text = "File uploaded successfully = " + strMessage
                End If
                lblWaitStatus.Style.Item("display") = "none"
            Else 'to handle all other uses of this file in the application as the way it was intended
                ' Other sources use the general linked-file path even in host mode.
                fp_SaveUploadedFile()
            End If

            lblWaitStatus.Style.Item("display") = "none"
        End If
    End Sub
    ''' <summary>
    ''' Saves the posted file under Session LinkedFilePath, using the same counter scheme to avoid
    ''' overwriting. It then either records the attachment in LinkedFiles or, for EMAIL entries,
    ''' hands the saved path back to the opener window.
    ''' </summary>
    Private Sub fp_SaveUploadedFile()
        lblUploadStatus.Text = "" 'clear the message box first
        Dim uploadedFile As System.Web.HttpPostedFile = myFile.PostedFile
        If Not uploadedFile Is Nothing Then
            If Not uploadedFile.FileName = "" Then ' this is to eliminate the expected behavior for no selected files.
                ' all tests are passed, so... continue. 

                Dim strServer As String = Session("LinkedFilePath")

                ' The trailing backslash is written back into the session, so later uploads reuse
                ' the normalized path.
                If strServer.EndsWith("\") = False Then
                    strServer = strServer & "\"
                    Session("LinkedFilePath") = strServer
                End If

                Dim filename As String = System.IO.Path.GetFileName(uploadedFile.FileName)
                Dim fullPathAndFileName As String = strServer & filename

                Dim newFileName As String
                Dim newFileExtension As String
                Dim strFilePath As String
                Dim i As Integer

                newFileExtension = System.IO.Path.GetExtension(filename)
                ' Files without an extension are refused before any write, and the wait label is
                ' hidden here because Exit Sub skips the final hide.
                If newFileExtension = "" Then
                    lblWaitStatus.Style.Item("display") = "none"
                    Alert.Show("This file does not have a program associated with it and therefore cannot be attached.", "alert")
                    Exit Sub
                End If
                newFileName = System.IO.Path.GetFileNameWithoutExtension(filename)
                ' Same suffix scheme as the report branch: base name plus an increasing counter,
                ' re-checked until no file with that name exists.
                Do While System.IO.File.Exists(fullPathAndFileName)
                    strFilePath = newFileName
                    newFileExtension = System.IO.Path.GetExtension(filename)
                    i += 1
                    strFilePath &= i
                    filename = strFilePath & newFileExtension
                    fullPathAndFileName = strServer & filename
                Loop
                ' save the file
                Try
                    uploadedFile.SaveAs(fullPathAndFileName)
                    Dim strMessage As String = System.IO.Path.GetFileName(fullPathAndFileName)
                    lblWaitStatus.Style.Item("display") = "none"
                    ' Display the result of the upload.
                    lblUploadStatus.Text = "File uploaded successfully = " + strMessage

                    ' EntryType is kept as a string, so an EMAIL upload writes the file but
                    ' creates no LinkedFiles row here.
                    If ViewState("EntryType") <> "EMAIL" Then 'must add the record, otherwise defer it until the attachment is added
                        Dim strLinkedFileID As String = Guid.NewGuid.ToString
                        Dim strDataProvider As String = Session("gs_DataProvider")
                        Dim strLinkedRecID As String = ViewState("LinkedRecordID")
                        Dim strEntry As String = ViewState("EntryType")
                        Dim strFileURL As String = fullPathAndFileName
                        Dim strDescription As String = "File: " & filename
                        Dim dtmLastUpdated As String
                        ' The SQL provider takes a single-quoted date, and every other provider
                        ' gets the # delimiters of Jet/Access date literals.
                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL"
                                dtmLastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
                            Case Else
                                dtmLastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
                        End Select
                        Dim strSQL As String = "INSERT INTO LinkedFiles (LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated,EmployeeID) "
                        strSQL += "VALUES ("
                        strSQL += gf_AppendSQLInsertString(strLinkedFileID, "GUID", strDataProvider) & ","
                        'the original code mistakenly made the linkedfiles.LinkedRecordID a String and needs to be made a GUID when linking with files with GUID
                        Select Case ViewState("EntryType")
                            ' EntryType is a string compared to integer cases, so late-bound
                            ' conversion lets "7" match Case 7. Entry types 1, 2, 7, 10, 16, 17
                            ' and 18 pass the record ID as a GUID and all others as a string.
                            ' These are the same seven types whose key is flagged as GUID in the
                            ' update mapping below.
                            Case 1 'ExpenseLog
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "GUID", strDataProvider) & ","
                            Case 2 'Time Entry
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "GUID", strDataProvider) & ","
                            Case 7 'Vendor Bill
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "GUID", strDataProvider) & ","
                            Case 10 'Payment
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "GUID", strDataProvider) & ","
                            Case 16 'MessageID
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "GUID", strDataProvider) & ","
                            Case 17 'JournalID
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "GUID", strDataProvider) & ","
                            Case 18 'PTOID
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "GUID", strDataProvider) & ","
                            Case Else 'everything else is string
                                strSQL += gf_AppendSQLInsertString(strLinkedRecID, "String", strDataProvider) & ","
                        End Select
                        ' The entry type is stored as a number, unlike the ID and text columns.
                        strSQL += gf_AppendSQLInsertString(strEntry, "Number", strDataProvider) & ","
                        strSQL += gf_AppendSQLInsertString(strFileURL, "String", strDataProvider) & ","
                        strSQL += gf_AppendSQLInsertString(strDescription, "String", strDataProvider) & ","
                        strSQL += dtmLastUpdated & ","
                        ' The EmployeeID column receives the uploading user's session ID.
                        strSQL += gf_AppendSQLInsertString(Session("gs_UserID"), "String", strDataProvider)
                        strSQL += ");"

                        Dim isInserted As String
                        Try
                            ' Any result other than "0" counts as a successful insert and triggers
                            ' the flag update and the event-log entry. Errors are caught so the
                            ' success message already shown stays in place.
                            isInserted = gf_ExecuteQuery(Session("CnGlobal"), strSQL)
                            If isInserted <> "0" Then
                                ' Maps each entry type to its owning table and key column. Types 5
                                ' and 6 both update Employee, and 13 and 14 both update Budget. An
                                ' entry type with no case here skips the flag update but is still
                                ' logged.
                                Select Case ViewState("EntryType")
                                    Case 1 'ExpenseLog
                                        fp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID")
                                    Case 2 'Time Entry
                                        fp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID")
                                    Case 3 'Project
                                        fp_UpdateHasLinkedFiles("Project", "ProjectID", "String")
                                    Case 4 'Client
                                        fp_UpdateHasLinkedFiles("Client", "ClientID", "String")
                                    Case 5 'Contact
                                        fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                                    Case 6 'Employee
                                        fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                                    Case 7 'Vendor Bill
                                        fp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID")
                                    Case 8 'PO
                                        fp_UpdateHasLinkedFiles("PurchasePrder", "POID", "String")
                                    Case 9 'Invoice(Transaction)
                                        fp_UpdateHasLinkedFiles("TransactionTable", "TransactionID", "String")
                                    Case 10 'Payment
                                        fp_UpdateHasLinkedFiles("Payment", "PayID", "GUID")
                                    Case 11 'Fee Schedule Salary
                                        fp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String")
                                    Case 12 'Fee Schedule Expense
                                        fp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String")
                                    Case 13 'Project Budget
                                        fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                                    Case 14 'Project Budget Expense
                                        fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                                    Case 15 'Contact
                                        fp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String")
                                    Case 16 'Message (Chat)
                                        fp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID")
                                    Case 17 'Project Journal
                                        fp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "GUID")
                                    Case 18 'PTO Request
                                        fp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID")
                                    Case 19 ' Activity
                                        fp_UpdateHasLinkedFiles("Activity", "ActivityID", "String")
                                    Case 20 ' Expense
                                        fp_UpdateHasLinkedFiles("Expense", "ExpID", "String")
                                End Select
                                ' The event log records the final file name, including any counter
                                ' suffix.
                                WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", filename)
                            End If
                        Catch ex As Exception

                        End Try

                    Else 'must replace back slashes in the temp fullpathandfilename before saving
                        ' Backslashes are replaced with %2F before the path goes into script, and
                        ' JavaScriptStringEncode then escapes quotes. The script stores the path
                        ' in the opener's AttachmentTempName field, calls RefreshOpener and closes
                        ' the popup.
                        Dim filename_mod As String = fullPathAndFileName.Replace("\", "%2F")
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", _
                            "<script language=Javascript>window.close(); try{ window.opener.document.getElementById('AttachmentTempName').value='" & System.Web.HttpUtility.JavaScriptStringEncode(filename_mod) & "';" & _
                            "window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        ' Hides the wait label on every route through this method that reaches its end, including
        ' when no file was posted.
        lblWaitStatus.Style.Item("display") = "none"
    End Sub
    ''' <summary>
    ''' The attach button only delegates, so all routing lives in fp_UploadFile.
    ''' </summary>
    Protected Sub cmdAttach_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAttach.Click
        fp_UploadFile()
    End Sub
    ''' <summary>
    ''' Returns True for exe or dll in any letter case and False otherwise. It expects the extension
    ''' without a leading dot, because the ".exe" form returned by Path.GetExtension would fall to
    ''' Case Else.
    ''' </summary>
    Private Function fp_checkExtType(ByVal pfileExt As String) As Boolean
        Dim strCheckFileExt As String
        strCheckFileExt = pfileExt.ToLower
        Select Case strCheckFileExt
            Case "exe"
                Return True
            Case "dll"
                Return True
            Case Else
                Return False
        End Select
    End Function

End Class
