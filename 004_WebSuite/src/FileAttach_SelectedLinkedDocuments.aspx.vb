' Lists the files attached to the projects, time entries and expense entries of one invoice
' number, leaving out any file whose URL is already linked to that invoice, and lets the user tick
' files to link to the invoice as well. Page_Load checks the session and permissions, copies the
' invoice number from Session into ViewState on the first load, and calls fp_FillTreeNode, which
' fills TreeView1 with one parent node per group and one checkbox child per file. Each child's
' Value packs the FileURL, Description and EmployeeID separated by Chr(254). fp_Save splits that
' value back out, inserts one LinkedFiles row per ticked child, logs each file, and then rebuilds
' the tree.
Imports System.IO
Imports System.Web.UI.WebControls

Public Class FileAttach_SelectedLinkedDocuments
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A Session("ID") that differs from the current SessionID means this session did not set
        ' it, so the expiry message is written and Response.End stops the request.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' This module flag is checked on every request, postbacks included; the finer View setting
        ' below is checked only on the first load.
        If Session("MainSecurity_FileAttach") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            'Check Security FileAttach (View)
            If gf_GetSingleSecuritySetting(AdminModulesEnum.FileAttach, ACQ.View, 4) = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' The invoice number is kept in ViewState because every query and fp_Save read it from
            ' there on later postbacks.
            If Not Session("IR_TransID") Is Nothing Then
                ViewState("IR_TransID") = Session("IR_TransID")
                ViewState("IR_InvNum") = Session("IR_InvNum")
            End If

            fp_FillTreeNode()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from scratch. lItem is the insert position, so the groups appear as
    ''' projects, then time entries, then expenses. Each section has its own Try, so a failure in
    ''' one still lets the later sections load.
    ''' </summary>
    Protected Sub fp_FillTreeNode()
        Dim rsTemp As DataTable
        Dim lItem As Integer
        Dim tnParent As TreeNode
        Dim lCount As Integer
        Dim lA As Integer
        Dim sSQL As String = ""
        Dim sParent As String

        rsTemp = New DataTable
        lItem = 0
        lCount = 0

        ' The tree stays hidden unless at least one section returns rows.
        TreeView1.Visible = False
        TreeView1.Nodes.Clear()

        'SECTION 1: Put in projects
        Try
            ' LF_Invs selects files already linked to this invoice (EntryType=9 with this invoice
            ' number). The left join on FileURL plus IS NULL keeps only files whose URL is not in
            ' that set. These are joined to projects used by unpaid transactions (null PayID) of
            ' the invoice, ordered by ProjectID so the loop can group rows.
            sSQL = " SELECT ExistingLinkedFiles.*, Project.ProjectID as ProjectID, 0 as Sel"
            sSQL = sSQL & " FROM Project INNER JOIN (SELECT LinkedFiles.*"
            sSQL = sSQL & " FROM LinkedFiles LEFT JOIN (SELECT * FROM LinkedFiles WHERE EntryType=9 AND LinkedRecordID =" & gf_AppendSQLInsertString(ViewState("IR_InvNum").ToString, "String", Session("gs_DataProvider")) & ") AS LF_Invs ON LinkedFiles.FileURL=LF_Invs.FileURL"
            sSQL = sSQL & " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON Project.ProjectID = ExistingLinkedFiles.LinkedRecordID"
            ' Single quotes are doubled so the invoice number stays inside the SQL literal.
            sSQL += " WHERE Project.ProjectID IN (SELECT TransactionTable.ProjectID FROM TransactionTable WHERE (TransactionTable.TransactionInvNum='" & Replace(CStr(ViewState("IR_InvNum")), "'", "''") & "') AND (TransactionTable.PayID Is Null)) ORDER BY Project.ProjectID;"

            rsTemp = gf_GetDataTable2(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), sSQL)

            If rsTemp.Rows.Count > 0 Then
                TreeView1.Visible = True
                sParent = ""
                For lA = 0 To rsTemp.Rows.Count - 1
                    'First node can't see .. so treat it special
                    If rsTemp.Rows(lA).Item("ProjectID") <> sParent Then
                        ' lCount is zero only before the first child is added, so there is no
                        ' previous parent to finish yet.
                        If lCount <> 0 Then
                            tnParent.Text = Server.HtmlEncode(sParent) & " [" & lCount & " item(s)]"
                        End If
                        tnParent = New TreeNode(Server.HtmlEncode(Convert.ToString(rsTemp.Rows(lA).Item("ProjectID"))) & " [1 item(s)]", "Project")
                        tnParent.SelectAction = TreeNodeSelectAction.None
                        TreeView1.Nodes.AddAt(lItem, tnParent)
                        lItem = lItem + 1
                        lCount = 0
                    End If

                    Dim tChild As New TreeNode
                    tChild.SelectAction = TreeNodeSelectAction.None

                    'Restrict Link Length
                    Dim strTree As String = Path.GetFileName(rsTemp.Rows(lA).Item("FileURL"))
                    ' File names over 25 characters are cut to 25 plus "..". Example: a
                    ' 30-character name shows as 27 characters; the full URL still goes into
                    ' Value.
                    If strTree.Length > 25 Then
                        strTree = strTree.Substring(0, 25) & ".."
                    End If

                    Dim strDesc As String = Convert.ToString(rsTemp.Rows(lA).Item("Description"))
                    If strDesc.Length > 55 Then
                        strDesc = strDesc.Substring(0, 55) & ".."
                    End If

                    ' The node text is a small HTML table whose cells hold a link that opens
                    ' FileAttach.aspx?FID=LinkedFileID in a new window, the description, the
                    ' employee and the date. Every data value is HtmlEncoded. The relative offsets
                    ' place the table beside the checkbox.
                    tChild.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:700px; top:-19px; left:20px;'><tr>" & _
                           "<td style='width:160px;'><a target='_blank' href='FileAttach.aspx?FID=" & Server.HtmlEncode(rsTemp.Rows(lA).Item("LinkedFileID").ToString) & "'>" & Server.HtmlEncode(strTree) & "</a></td>" & _
                           "<td style='width:325px;'>" & Server.HtmlEncode(strDesc) & "</td>" & _
                           "<td style='width:100px;'>" & Server.HtmlEncode(Convert.ToString(rsTemp.Rows(lA).Item("EmployeeID"))) & "</td>" & _
                           "<td style='width:100px;'>" & CDate(rsTemp.Rows(lA).Item("LastUpdated")).ToShortDateString & "</td></tr></table>"
                    ' Value holds the untruncated FileURL, Description and EmployeeID joined by
                    ' Chr(254). fp_Save reads them back by position as sP(0), sP(1) and sP(2), so
                    ' this order must not change.
                    tChild.Value = rsTemp.Rows(lA).Item("FileURL") & Chr(254) & rsTemp.Rows(lA).Item("Description") & Chr(254) & rsTemp.Rows(lA).Item("EmployeeID")
                    tChild.Expanded = False
                    tChild.ShowCheckBox = True
                    tnParent.ChildNodes.Add(tChild)

                    sParent = rsTemp.Rows(lA).Item("ProjectID")
                    lCount = lCount + 1
                Next
                ' Finishes the caption of the last group, which the change-of-ProjectID test never
                ' reaches.
                tnParent.Text = Server.HtmlEncode(sParent) & " [" & lCount & " item(s)]"
                tnParent.Expanded = True
            End If
            rsTemp = Nothing
        Catch ex As Exception
            Alert.Show("Project files could not be loaded.", "alert")
        End Try

        'SECTION 2: Time Entry
        Try
            ' Uses the same exclusion of files already on the invoice, reached through time
            ' entries whose transaction carries this invoice number. Unlike the project query,
            ' there is no PayID filter.
            sSQL = "SELECT ExistingLinkedFiles.*, TimeEntry.ProjectID as ProjectID, 0 as Sel"
            sSQL = sSQL & " FROM (TransactionTable INNER JOIN TimeEntry ON TransactionTable.TransactionID = TimeEntry.TransactionID) INNER JOIN (SELECT LinkedFiles.*"
            sSQL = sSQL & " FROM LinkedFiles LEFT JOIN (SELECT * FROM LinkedFiles WHERE EntryType=9 AND LinkedRecordID =" & gf_AppendSQLInsertString(ViewState("IR_InvNum").ToString, "String", Session("gs_DataProvider")) & ") AS LF_Invs ON LinkedFiles.FileURL=LF_Invs.FileURL"
            ' On the "SQL" provider, TEID is cast to text and wrapped in braces before it is
            ' compared with LinkedRecordID. Other providers compare the two columns directly.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = sSQL & " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON '{' + CAST(TimeEntry.TEID AS Varchar(255)) + '}' = ExistingLinkedFiles.LinkedRecordID"
            Else
                sSQL = sSQL & " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON TimeEntry.TEID = ExistingLinkedFiles.LinkedRecordID"
            End If
            sSQL += " WHERE TransactionTable.TransactionInvNum='" & Replace(CStr(ViewState("IR_InvNum")), "'", "''") & "';"

            rsTemp = gf_GetDataTable2(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), sSQL)

            If rsTemp.Rows.Count > 0 Then
                TreeView1.Visible = True

                ' One parent holds every time entry file, so its count is simply the row count,
                ' known before the loop.
                tnParent = New TreeNode("Time Entry" & " [" & rsTemp.Rows.Count & " item(s)]", "Time Entry")
                tnParent.SelectAction = TreeNodeSelectAction.None
                TreeView1.Nodes.AddAt(lItem, tnParent)
                lItem = lItem + 1

                For lA = 0 To rsTemp.Rows.Count - 1
                    Dim tChild As New TreeNode
                    tChild.SelectAction = TreeNodeSelectAction.None
                    'Restrict Link Length
                    Dim strTree As String = Path.GetFileName(rsTemp.Rows(lA).Item("FileURL"))
                    If strTree.Length > 25 Then
                        strTree = strTree.Substring(0, 25) & ".."
                    End If

                    Dim strDesc As String = Convert.ToString(rsTemp.Rows(lA).Item("Description"))
                    If strDesc.Length > 55 Then
                        strDesc = strDesc.Substring(0, 55) & ".."
                    End If

                    tChild.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:700px; top:-19px; left:20px;'><tr>" & _
                           "<td style='width:160px;'><a target='_blank' href='FileAttach.aspx?FID=" & Server.HtmlEncode(rsTemp.Rows(lA).Item("LinkedFileID").ToString) & "'>" & Server.HtmlEncode(strTree) & "</a></td>" & _
                           "<td style='width:325px;'>" & Server.HtmlEncode(strDesc) & "</td>" & _
                           "<td style='width:100px;'>" & Server.HtmlEncode(Convert.ToString(rsTemp.Rows(lA).Item("EmployeeID"))) & "</td>" & _
                           "<td style='width:100px;'>" & CDate(rsTemp.Rows(lA).Item("LastUpdated")).ToShortDateString & "</td></tr></table>"
                    tChild.Value = rsTemp.Rows(lA).Item("FileURL") & Chr(254) & rsTemp.Rows(lA).Item("Description") & Chr(254) & rsTemp.Rows(lA).Item("EmployeeID")
                    tChild.Expanded = False
                    tChild.ShowCheckBox = True
                    tnParent.ChildNodes.Add(tChild)
                Next
                tnParent.Expanded = True
            End If
            rsTemp = Nothing
        Catch ex As Exception
            Alert.Show("Time entry files could not be loaded.", "alert")
        End Try

        'SECTION 3: Expense Entry
        Try
            ' Mirrors the time entry query, keyed on ExpenseLog.ELID.
            sSQL = " SELECT ExistingLinkedFiles.*, ExpenseLog.ProjectID as ProjectID, 0 as Sel"
            sSQL = sSQL & " FROM (TransactionTable INNER JOIN ExpenseLog ON TransactionTable.TransactionID = ExpenseLog.TransactionID) INNER JOIN (SELECT LinkedFiles.*"
            sSQL = sSQL & " FROM LinkedFiles LEFT JOIN (SELECT * FROM LinkedFiles WHERE EntryType=9 AND LinkedRecordID =" & gf_AppendSQLInsertString(ViewState("IR_InvNum").ToString, "String", Session("gs_DataProvider")) & ") AS LF_Invs ON LinkedFiles.FileURL=LF_Invs.FileURL"

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = sSQL & " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON '{' + CAST(ExpenseLog.ELID AS Varchar(255)) + '}' = ExistingLinkedFiles.LinkedRecordID"
            Else
                sSQL = sSQL & " WHERE LF_Invs.LinkedFileID IS NULL) AS ExistingLinkedFiles ON ExpenseLog.ELID = ExistingLinkedFiles.LinkedRecordID"
            End If
            sSQL += " WHERE TransactionTable.TransactionInvNum='" & Replace(CStr(ViewState("IR_InvNum")), "'", "''") & "';"

            rsTemp = gf_GetDataTable2(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), sSQL)

            If rsTemp.Rows.Count > 0 Then
                TreeView1.Visible = True

                tnParent = New TreeNode("Expense Entry" & " [" & rsTemp.Rows.Count & " item(s)]", "Expense Entry")
                tnParent.SelectAction = TreeNodeSelectAction.None
                ' This is the last group, so lItem is not advanced afterwards.
                TreeView1.Nodes.AddAt(lItem, tnParent)

                For lA = 0 To rsTemp.Rows.Count - 1
                    Dim tChild As New TreeNode
                    tChild.SelectAction = TreeNodeSelectAction.None

                    Dim strTree As String = Path.GetFileName(rsTemp.Rows(lA).Item("FileURL"))
                    If strTree.Length > 25 Then
                        strTree = strTree.Substring(0, 25) & ".."
                    End If

                    Dim strDesc As String = Convert.ToString(rsTemp.Rows(lA).Item("Description"))
                    If strDesc.Length > 55 Then
                        strDesc = strDesc.Substring(0, 55) & ".."
                    End If

                    tChild.Text = "<table cellpadding='0' cellspacing='0' border='0' style='position: relative; width:700px; top:-19px; left:20px;'><tr>" & _
                           "<td style='width:160px;'><a target='_blank' href='FileAttach.aspx?FID=" & Server.HtmlEncode(rsTemp.Rows(lA).Item("LinkedFileID").ToString) & "'>" & Server.HtmlEncode(strTree) & "</a></td>" & _
                           "<td style='width:325px;'>" & Server.HtmlEncode(strDesc) & "</td>" & _
                           "<td style='width:100px;'>" & Server.HtmlEncode(Convert.ToString(rsTemp.Rows(lA).Item("EmployeeID"))) & "</td>" & _
                           "<td style='width:100px;'>" & CDate(rsTemp.Rows(lA).Item("LastUpdated")).ToShortDateString & "</td></tr></table>"
                    tChild.Value = rsTemp.Rows(lA).Item("FileURL") & Chr(254) & rsTemp.Rows(lA).Item("Description") & Chr(254) & rsTemp.Rows(lA).Item("EmployeeID")
                    tChild.Expanded = False
                    tChild.ShowCheckBox = True
                    tnParent.ChildNodes.Add(tChild)
                Next
                tnParent.Expanded = True
            End If
            rsTemp = Nothing

            ' ExpandAll opens every node. It sits inside the expense Try, so it runs only when
            ' that section does not throw.
            TreeView1.ExpandAll()
        Catch ex As Exception
            Alert.Show("Expense entry files could not be loaded.", "alert")
        End Try

    End Sub

    ''' <summary>
    ''' Both save controls route to the same fp_Save.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub

    ''' <summary>
    ''' The WHERE 1=2 query returns no rows. FillSchema builds an empty table with the LinkedFiles
    ''' columns, and the command builder derives the INSERT from that query, so every row added
    ''' below is inserted by Update.
    ''' </summary>
    Private Sub fp_Save()
        Try
            Dim oSet As New DataSet
            Dim sSQL As String = "SELECT * FROM LinkEdFiles WHERE 1=2"
            Dim oDAdapter As New Data.OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), Data.OleDb.OleDbConnection))
            oDAdapter.FillSchema(oSet, Data.SchemaType.Source)
            Dim oCbl As New Data.OleDb.OleDbCommandBuilder(oDAdapter)
            oDAdapter.InsertCommand = oCbl.GetInsertCommand()

            Dim dRow As DataRow
            Dim lstAdded As New List(Of String)
            For Each tnParent As TreeNode In TreeView1.Nodes
                For Each tnChild As TreeNode In tnParent.ChildNodes
                    If tnChild.Checked = True Then
                        ' The fields come back in the order set on the node's Value: FileURL,
                        ' Description, EmployeeID.
                        Dim sP() As String = tnChild.Value.Split(Chr(254))
                        If sP.Length > 0 Then
                            dRow = oSet.Tables(0).NewRow
                            ' Each ticked file gets a new GUID and is recorded against the invoice
                            ' number with the Invoice entry type; the file URL, description and
                            ' employee are copied from the source row.
                            dRow.Item("LinkedFileID") = System.Guid.NewGuid
                            dRow.Item("LinkedRecordID") = ViewState("IR_InvNum")
                            dRow.Item("EntryType") = FileAttachmentEntryType.Invoice
                            dRow.Item("FileURL") = sP(0)
                            dRow.Item("Description") = sP(1)
                            dRow.Item("EmployeeID") = sP(2)
                            ' The timestamp is stored as the server's local time converted to UTC.
                            dRow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                            oSet.Tables(0).Rows.Add(dRow)
                            ' The log entries are written once Update has run.
                            lstAdded.Add(sP(0))
                        End If
                    End If
                Next
            Next
            ' A single Update inserts all new rows. The log loop runs only after Update returns,
            ' so a failed insert leaves no log entries; with nothing ticked, nothing is inserted
            ' or logged.
            oDAdapter.Update(oSet)
            For Each sFile As String In lstAdded
                ' Only the file name, not the full URL, goes to the event log.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Attachments", "New", Path.GetFileName(sFile))
            Next
        Catch ex As Exception
            Alert.Show("The selected files could not be linked to the invoice.", "alert")
        End Try

        ' The tree is refilled whether or not the save succeeded, which clears all ticks and
        ' re-applies the exclusion of linked files.
        fp_FillTreeNode()

    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Registers a script block that closes the browser window once the response renders.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_SelectedLinkedDocuments), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Reuses the image button's handler; that handler ignores its arguments, so Nothing is
        ' passed.
        cmdClose_Click(Nothing, Nothing)
    End Sub

End Class
