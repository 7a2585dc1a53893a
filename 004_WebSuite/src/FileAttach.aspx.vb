' Lists, downloads, edits and deletes file attachments stored as LinkedFiles rows, each tied to a
' record by an entry type and a linked record ID. On the first request the page checks the session
' security flags. It then either streams one file, when the query string carries FID, or fills a
' grid from the Type and ID query values, which it keeps in ViewState for later postbacks. Grid
' data flows from fp_GetData through fp_BuildDataset into dtNew, which is bound through its
' DefaultView. Refresh, sort, edit and delete all reload through fp_Refresh, which first redefines
' dtNew's columns.
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.IO

Partial Class FileAttach_FileAttach
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Backing table for the grid, created empty with each page instance, so fp_DefineGridDataTable
    ''' must add its columns before fp_GetData or fp_BuildDataset can fill it.
    ''' </summary>
    Private dtNew As New DataTable

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' When this flag is False, the permission message is written and Response.End stops the
        ' request before any page content or data is produced. Under late binding a missing
        ' session entry also compares equal to False, so it blocks the page as well.
        If Session("MainSecurity_FileAttach") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If (Not Page.IsPostBack) Then
            ' fp_getUserSecurity sets the giLF_ session flags, and fp_ImplementSecurities, the
            ' download query and the grid code all read them, so it must run first.
            fp_getUserSecurity()
            fp_ImplementSecurities()

            ' A file ID switches the page into download mode: the toolbar and grid are hidden, and
            ' Exit Sub below skips all grid setup.
            If Request("FID") <> "" Then
                Dim Context As HttpContext = HttpContext.Current

                pnlTB.Visible = False
                gridFileAttach.Visible = False

                Dim fileGuid As Guid = Guid.Empty
                ' The SQL text only ever holds a formatted GUID, never the raw FID text, because
                ' TryParse leaves fileGuid at its initial value when the input is malformed.
                Guid.TryParse(Request("FID"), fileGuid)

                Dim sSQL = "SELECT FileURL FROM LinkedFiles "
                ' The SQL provider compares the GUID as a quoted '{...}' string, and any other
                ' provider uses the {guid {...}} literal form. The delete and update statements
                ' below repeat this choice.
                If Session("gs_DataProvider") = "SQL" Then
                    sSQL = sSQL & "WHERE LinkedFileID = '{" & fileGuid.ToString & "}'"
                Else
                    sSQL = sSQL & "WHERE LinkedFileID = {guid {" & fileGuid.ToString & "}}"
                End If
                ' When reading other users' attachments is denied, only rows owned by the current
                ' user match. Single quotes in the user ID are doubled to keep the literal intact.
                If Session("giLF_AllowReadOthers") = False Then
                    sSQL = sSQL & " AND EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "'"
                End If
                sSQL = sSQL & ";"

                Dim sFile As String = ""
                ' With no session connection the query is skipped, so sFile stays empty and
                ' nothing is sent.
                If Not CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection) Is Nothing Then
                    sFile = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
                End If

                ' An empty result (no matching row, or the row belongs to another user) sends
                ' nothing and leaves the hidden page as the response.
                If sFile <> "" Then
                    Dim sPath As String
                    ' The stored FileURL is used as is when it exists on this server. Otherwise
                    ' only the name after its last backslash is kept and joined to the
                    ' LinkedFilePath session folder. For example, a missing C:\Old\a.pdf with a
                    ' folder of D:\Files becomes D:\Files\a.pdf.
                    If File.Exists(sFile) Then
                        sPath = sFile
                    Else
                        'adjust path 
                        sFile = sFile.Substring(sFile.LastIndexOf("\") + 1)
                        Dim sPath1 As String = Session("LinkedFilePath")
                        ' The trailing backslash is added once and written back to the session, so
                        ' later downloads reuse the normalized folder.
                        If Not sPath1.EndsWith("\") Then
                            sPath1 = sPath1 & "\"
                            Session("LinkedFilePath") = sPath1
                        End If

                        sPath = Session("LinkedFilePath") & sFile
                    End If
                    ' The content type comes from the extension of the final path, not from the
                    ' stored URL.
                    Context.Response.ContentType = fp_GetContentType(sPath)
                    If File.Exists(sPath) Then
                        Context.Response.AppendHeader("content-disposition", "attachment; filename=" & sFile)
                        ' Response.End after WriteFile stops the page from appending its own
                        ' markup to the file bytes.
                        Response.WriteFile(sPath)
                        Response.End()
                    Else
                        'display alert 
                        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), "File Not Found", "<script language=Javascript> alert('The web server cannot locate this file.' ); </script>")
                    End If
                End If
                ' Also reached after the not-found alert, so the grid is never built in download
                ' mode.
                Exit Sub
            Else
                fp_DefineGridDataTable()
                ' Postbacks read Type and ID from ViewState rather than from the query string, so
                ' refresh, sort, delete and the upload link all depend on these two entries.
                Me.ViewState("EntryType") = Request("Type")
                Me.ViewState("LinkedRecordID") = Request("ID")

                ' dtNew's columns were just defined, as fp_BuildDataset requires.
                fp_GetData(Me.ViewState("EntryType"), Me.ViewState("LinkedRecordID"))

                ' Runs after the ViewState values are set, because the upload popup URL is built
                ' from them.
                fp_SetControlAttributes()

                If Me.ViewState("EntryType") = 1 Or Me.ViewState("EntryType") = 2 Then
                    Dim iSecurityID As Boolean
                    ' IIf evaluates both arguments, so both security lookups run whichever entry
                    ' type is current.
                    iSecurityID = IIf(Me.ViewState("EntryType") = 1, gf_GetSingleSecuritySetting(10, 14, 28), gf_GetSingleSecuritySetting(8, 13, 28))
                    ' String.Concat turns a missing Billed value into an empty string, so ToUpper
                    ' cannot fail. The comparison is case-insensitive for "P". When it matches and
                    ' the setting is False, grid columns 9 and 10 are hidden, and the new-upload
                    ' controls are disabled with their popup script removed.
                    If String.Concat(Request("Billed"), "").ToUpper = "P" And iSecurityID = False Then
                        gridFileAttach.Columns(10).Visible = False
                        gridFileAttach.Columns(9).Visible = False
                        cmdNew.Enabled = False
                        lnkNew.Enabled = False

                        cmdNew.Attributes.Remove("onclick")
                        lnkNew.Attributes.Remove("onclick")
                    End If
                End If
            End If
        Else
            ' On other postbacks the control event handlers do the work; here a refresh happens
            ' only when the posted form field named by postEventSourceID begins with
            ' cmdRefresh_Click.
            If Request.Form(postEventSourceID).StartsWith("cmdRefresh_Click") Then
                fp_Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the text after the last dot and matches it case-insensitively. For example, report.PDF
    ''' gives pdf and application/pdf. A name with no dot yields the whole string, which falls to
    ''' Case Else and text/plain.
    ''' </summary>
    Private Function fp_GetContentType(ByVal pFile As String) As String
        Dim sFileType As String
        Dim sExt As String = pFile.Substring(pFile.LastIndexOf(".") + 1)
        Select Case sExt.ToLower
            Case "xls", "xlsx"
                sFileType = "application/vnd.ms-excel"
            Case "doc", "docx"
                sFileType = "application/msword"
            Case "ppt", "pptx"
                sFileType = "application/vnd.ms-powerpoint"
            Case "pdf"
                sFileType = "application/pdf"
            Case "jpg", "jpeg"
                sFileType = "image/jpeg"
            Case "gif"
                sFileType = "image/gif"
            Case "ico"
                sFileType = "image/vnd.microsoft.icon"
            Case "zip"
                sFileType = "text/plain"
            Case "png"
                sFileType = "image/x-png"
            Case "bmp"
                sFileType = "image/x-xbitmap"
            Case "rtf"
                sFileType = "image/richtext"
            Case "htm", "html"
                sFileType = "image/html"
            Case "wav"
                sFileType = "audio/wav"
            Case "avi"
                sFileType = "video/avi"
            Case "mpeg", "mp3", "mp4"
                sFileType = "video/mpeg"
            Case "txt"
                sFileType = "text/html"
            Case "rpt"
                sFileType = "application/x-rpt"
            Case Else
                sFileType = "text/plain"
        End Select

        Return sFileType
    End Function


    ''' <summary>
    ''' Untyped columns hold strings, and EntryType and IsDirty hold Int16. Adding a column name
    ''' that already exists throws, so this must run only once per dtNew instance.
    ''' </summary>
    Private Sub fp_DefineGridDataTable()
        dtNew.Columns.Add("FileName")
        dtNew.Columns.Add("Location")
        dtNew.Columns.Add("Description")
        dtNew.Columns.Add("LastUpdated", Type.GetType("System.DateTime"))
        dtNew.Columns.Add("LinkedFileID")
        dtNew.Columns.Add("LinkedRecordID")
        dtNew.Columns.Add("EntryType", Type.GetType("System.Int16"))
        dtNew.Columns.Add("FileURL")
        dtNew.Columns.Add("IsDirty", Type.GetType("System.Int16"))
    End Sub

    ''' <summary>
    ''' Copies each result row into dtNew and leaves DBNull fields unset. FileURL is split at its
    ''' last backslash, so C:\Docs\plan.pdf gives FileName plan.pdf and Location C:\Docs.
    ''' </summary>
    Private Sub fp_BuildDataset(ByVal pdt As DataTable)
        If Not dtNew Is Nothing Then
            ' Clearing first lets an empty source table leave dtNew empty rather than stale.
            If dtNew.Rows.Count > 0 Then
                dtNew.Clear()
            End If
        End If

        For idxRow As Integer = 0 To pdt.Rows.Count - 1
            Dim sFileName As String = ""
            Dim dr As DataRow = dtNew.NewRow
            If Not IsDBNull(pdt.Rows(idxRow).Item("Description")) Then
                dr("Description") = pdt.Rows(idxRow).Item("Description") & ""
            End If
            If Not IsDBNull(pdt.Rows(idxRow).Item("LastUpdated")) Then
                dr("LastUpdated") = pdt.Rows(idxRow).Item("LastUpdated")
            End If
            If Not IsDBNull(pdt.Rows(idxRow).Item("LinkedFileID")) Then
                dr("LinkedFileID") = pdt.Rows(idxRow).Item("LinkedFileID").ToString
            End If
            If Not IsDBNull(pdt.Rows(idxRow).Item("LinkedRecordID")) Then
                dr("LinkedRecordID") = pdt.Rows(idxRow).Item("LinkedRecordID") & ""
            End If
            ' Every row takes the page's entry type from ViewState, not from the source row.
            dr("EntryType") = Me.ViewState("EntryType")
            If Not IsDBNull(pdt.Rows(idxRow).Item("FileURL")) Then
                sFileName = pdt.Rows(idxRow).Item("FileURL") & ""
            End If
            dr("FileURL") = sFileName
            If sFileName <> "" Then
                dr("FileName") = sFileName.Substring(sFileName.LastIndexOf("\") + 1)
                dr("Location") = sFileName.Substring(0, sFileName.LastIndexOf("\"))
            End If
            dr("IsDirty") = 0

            dtNew.Rows.Add(dr)
        Next idxRow
    End Sub
    ''' <summary>
    ''' Loads the attachments for one linked record, fills dtNew, toggles between grid and message
    ''' panel, and binds the grid sorted by the given field and direction (newest first by default).
    ''' </summary>
    Private Sub fp_GetData(ByVal pEntryType As Integer, Optional ByVal pLinkedRecordID As String = "", _
                            Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")

        Dim sSQL As String = "SELECT LinkedFileID, LinkedRecordID, EntryType, "
        sSQL = sSQL & "FileURL, Description, LastUpdated FROM LinkedFiles "
        sSQL = sSQL & "WHERE (EntryType = " & pEntryType & ") "
        Select Case pEntryType
            ' These entry types store LinkedRecordID as a GUID, formatted for the current provider
            ' by gf_AppendSQLInsertString. All other types compare it as a quoted string with
            ' doubled quotes.
            Case 1, 2, 7, 10, 16, 17, 18
                sSQL = sSQL & "AND (LinkedRecordID = " & gf_AppendSQLInsertString(pLinkedRecordID, "GUID", Session("gs_DataProvider")) & ") "
            Case Else
                sSQL = sSQL & "AND (LinkedRecordID = '" & Replace(pLinkedRecordID, "'", "''") & "') "
        End Select
        ' Same owner restriction as the download query, so the list and the download agree on what
        ' is readable.
        If Session("giLF_AllowReadOthers") = False Then
            sSQL += " AND EmployeeID = '" & Session("gs_UserID") & "' "
        End If

        Dim dt As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), sSQL, 1, 100, Session("MaximumRecords"), True)

        ' A Nothing result clears dtNew and shows the message panel. An empty result still passes
        ' through fp_BuildDataset, which clears dtNew the same way.
        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                '   2) upload DataTable sort into dataset table
                '   3) bind dataset to grid, turn off initial visibility
                '   4) display grid, turn off msg
                fp_BuildDataset(dt)
                pnlMsg.Visible = False
                gridFileAttach.Visible = True
            Else
                fp_BuildDataset(dt)
                pnlMsg.Visible = True
                gridFileAttach.Visible = False
            End If
        Else
            '   1) clear data view if necessary
            '   2) bind empty dataview/table to grid
            If Not dtNew Is Nothing Then
                If dtNew.Rows.Count > 0 Then
                    dtNew.Clear()
                End If
            End If
            gridFileAttach.Visible = False
            pnlMsg.Visible = True
        End If

        ' Builds a view sort such as "LastUpdated DESC". The field must name a dtNew column, or
        ' setting Sort throws.
        dtNew.DefaultView.Sort = "" & SortField & " " & SortDirection
        gridFileAttach.DataSource = dtNew.DefaultView

        ' Column 4 is shown only while binding, because a hidden bound field gets no cell text.
        ' The row handlers read Cells(4).Text as the file ID, and it is hidden again so it is not
        ' displayed.
        gridFileAttach.Columns(4).Visible = True
        gridFileAttach.DataBind()
        gridFileAttach.Columns(4).Visible = False
    End Sub

    Protected Sub gridFileAttach_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridFileAttach.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' Security
            e.Row.Cells(9).Enabled = Session("giLF_AllowUpdate")

            Dim hdlink As String = e.Row.Cells(4).Text
            If Not e.Row.FindControl("FileLink") Is Nothing Then
                ' The link points back to this page with FID set to the row's file ID, so clicking
                ' it takes the download branch of Page_Load.
                CType(e.Row.FindControl("FileLink"), HyperLink).NavigateUrl = "FileAttach.aspx?FID=" & hdlink
            End If
        End If
    End Sub
    Private Sub fp_SetControlAttributes()
        ' cmdNew and lnkNew share this script, which opens UploadFile.aspx in a fixed-size popup
        ' with the URL-encoded record ID and the entry type, then returns false to cancel the
        ' postback.
        Dim strLink As String = "JavaScript:var Nwnd= window.open('UploadFile.aspx?ID=" & Server.UrlEncode(Me.ViewState("LinkedRecordID")) & "&Type=" & Me.ViewState("EntryType") & "'"
        strLink &= ",'FileUpload',"
        strLink &= "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=465, "
        strLink &= "Height = 225 '); Nwnd.focus();return false;"
        cmdNew.Attributes.Add("onclick", strLink)
        lnkNew.Attributes.Add("onclick", strLink)

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Attachments.htm',false)")
    End Sub

    Protected Sub gridFileAttach_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles gridFileAttach.RowDeleting
        ' The file ID is read from the hidden column 4 cell kept from the last bind.
        Dim sFileID As String = gridFileAttach.Rows(e.RowIndex).Cells(4).Text

        If sFileID <> "" Then
            Dim sSQL As String = "DELETE FROM LinkedFiles "
            If Session("gs_DataProvider") = "SQL" Then
                sSQL = sSQL & "WHERE LinkedFileID = '{" & sFileID & "}';"
            Else
                sSQL = sSQL & "WHERE LinkedFileID = {guid {" & sFileID & "}};"
            End If

            Dim TableReturned As String = gf_ExecuteQuery(Session("CnGlobal"), sSQL)

            ' Only when the deleted row was the last one in the grid and the query returned "1" is
            ' the parent record's HasLinkedFiles flag cleared. The table is chosen by entry type:
            ' 5 and 6 both map to Employee, 13 and 14 to Budget, and unlisted types update
            ' nothing.
            If gridFileAttach.Rows.Count = 1 And TableReturned = "1" Then
                Select Case Me.ViewState("EntryType")
                    Case 1
                        fp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID")
                    Case 2
                        fp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID")
                    Case 3
                        fp_UpdateHasLinkedFiles("Project", "ProjectID", "String")
                    Case 4
                        fp_UpdateHasLinkedFiles("Client", "ClientID", "String")
                    Case 5
                        fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                    Case 6
                        fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                    Case 7
                        fp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID")
                    Case 8
                        fp_UpdateHasLinkedFiles("PurchasePrder", "POID", "String")
                    Case 9
                        fp_UpdateHasLinkedFiles("TransactionTable", "TransactionID", "String")
                    Case 10
                        fp_UpdateHasLinkedFiles("Payment", "PayID", "GUID")
                    Case 11
                        fp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String")
                    Case 12
                        fp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String")
                    Case 13
                        fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                    Case 14
                        fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                    Case 15
                        fp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String")
                    Case 16
                        fp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID")
                    Case 17
                        fp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "GUID")
                    Case 18
                        fp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID")
                    Case 19
                        fp_UpdateHasLinkedFiles("Activity", "ActivityID", "String")
                    Case 20
                        fp_UpdateHasLinkedFiles("Expense", "ExpID", "String")
                End Select
            End If
            ' The description is read from the row's text box before fp_Refresh rebinds the grid
            ' and replaces its rows.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "Delete", CType(gridFileAttach.Rows(e.RowIndex).Cells(0).FindControl("txtDescription"), TextBox).Text)
            fp_Refresh()
        End If
    End Sub

    Protected Sub gridFileAttach_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridFileAttach.SelectedIndexChanged
        If gridFileAttach.SelectedRow Is Nothing Then
            Exit Sub
        End If

        ' Selecting a row saves the description typed into that row's text box against the file ID
        ' in cell 4.
        Dim sFileID As String = gridFileAttach.SelectedRow.Cells(4).Text
        Dim sDescription As String = CType(gridFileAttach.SelectedRow.FindControl("txtDescription"), TextBox).Text

        If sFileID <> "" Then
            Dim sSQL As String
            ' An empty text box stores NULL rather than an empty string. Other text passes through
            ' gf_CleanString before it is quoted.
            If sDescription = "" Then
                sSQL = "UPDATE LinkedFiles SET Description = NULL "
            Else
                sSQL = "UPDATE LinkedFiles SET Description = '" & gf_CleanString(sDescription) & "' "
            End If
            If Session("gs_DataProvider") = "SQL" Then
                sSQL = sSQL & "WHERE LinkedFileID = '{" & sFileID & "}';"
            Else
                sSQL = sSQL & "WHERE LinkedFileID = {guid {" & sFileID & "}};"
            End If

            If Not CType(Session("CnGlobal"), System.Data.OleDb.OleDbConnection) Is Nothing Then
                gf_ExecuteQuery(Session("CnGlobal"), sSQL)
            End If

            fp_Refresh()
        End If
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_Refresh()
    End Sub
    ''' <summary>
    ''' Redefines dtNew's columns and reloads from ViewState, so each caller only chooses the sort.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")
        fp_DefineGridDataTable()
        fp_GetData(Me.ViewState("EntryType"), Me.ViewState("LinkedRecordID"), SortField, SortDirection)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh()
    End Sub

    Protected Sub gridFileAttach_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridFileAttach.Sorting
        Dim SortDirection As String
        ' One direction is kept for all columns and toggled on every click, starting at ASC while
        ' nothing is stored. For example, clicking Description sorts ASC, and then clicking
        ' FileName sorts DESC.
        If Me.ViewState("LastSortDirection") = "ASC" Then
            SortDirection = "DESC"
            Me.ViewState("LastSortDirection") = "DESC"

        Else
            SortDirection = "ASC"
            Me.ViewState("LastSortDirection") = "ASC"
        End If

        fp_Refresh(e.SortExpression, SortDirection)
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_Close()
    End Sub

    Private Sub fp_Close()
        ' The window closes when the browser runs this script on the returned page.
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_Close()
    End Sub

    ''' <summary>
    ''' Sets HasLinkedFiles to 0 on the given table where the key field equals the ViewState record
    ''' ID. GUID keys use {guid {...}} for JET and '{...}' for any other provider, and string keys
    ''' are quoted with doubled single quotes.
    ''' </summary>
    Private Sub fp_UpdateHasLinkedFiles(ByVal pTablename As String, ByVal pFiedname As String, ByVal pDataType As String)
        Dim sSQL As String = ""
        If pDataType.ToUpper = "GUID" Then
            ' UCase makes the provider test case-insensitive; this test is against JET, unlike the
            ' SQL test used elsewhere.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = {guid {" & Me.ViewState("LinkedRecordID").ToString.Replace("'", "''") & "}};"
            Else
                sSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '{" & Me.ViewState("LinkedRecordID").ToString.Replace("'", "''") & "}';"
            End If
        Else
            sSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '" & Me.ViewState("LinkedRecordID").ToString.Replace("'", "''") & "';"
        End If

        gf_ExecuteQuery(Session("CnGlobal"), sSQL)
    End Sub

    ''' <summary>
    ''' Starts every permission at allowed, then lowers it from the pipe-separated attachment
    ''' settings. Index 0 controls read, 1 update, 2 delete and 3 reading other users' files.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim a_iSecurity(4) As Byte
        Session("giLF_AllowRead") = True
        Session("giLF_AllowUpdate") = True
        Session("giLF_AllowDelete") = True
        Session("giLF_AllowReadOthers") = True

        Dim sSecurity As String
        Dim idx1 As Int16
        For idx1 = 0 To 4
            a_iSecurity(idx1) = "1"
        Next
        '51 - Attachments
        sSecurity = gf_GetSecuritySettings(51, Session("gs_UserID"), Session("cnGlobal"), True, False)
        ' Empty fields default to 1. Replace does not rescan overlapping matches, so "|||" becomes
        ' "|1||" after one pass and "|1|1|" after two, which is why the call repeats.
        sSecurity = sSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Dim iCounter As Int16
        ' Reads every second character, expecting single-digit fields, so "1|0|1|1" yields 1, 0, 1
        ' and 1. A character that fails to convert, or a position past index 4, is swallowed by
        ' the empty Catch and leaves the default.
        For idx1 = 0 To Len(Trim(sSecurity)) - 1 Step 2
            Try
                a_iSecurity(iCounter) = CType(sSecurity.Substring(idx1, 1), Byte)
            Catch
            End Try
            iCounter = iCounter + 1
        Next

        ' Settings take effect only when security is on and the user ID is not SUPERVISOR in any
        ' letter case. A 0 byte converts to False and denies that permission.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If a_iSecurity(0) = False Then Session("giLF_AllowRead") = False
            If a_iSecurity(1) = False Then Session("giLF_AllowUpdate") = False
            If a_iSecurity(2) = False Then Session("giLF_AllowDelete") = False
            If a_iSecurity(3) = False Then Session("giLF_AllowReadOthers") = False
        End If

    End Function
    Private Sub fp_ImplementSecurities()
        ' Repeats the page-level stop for users who lack attachment read permission.
        If Session("giLF_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Without delete permission, grid column 10 is hidden.
        If Session("giLF_AllowDelete") = False Then
            gridFileAttach.Columns(10).Visible = False
        End If
    End Sub
End Class
