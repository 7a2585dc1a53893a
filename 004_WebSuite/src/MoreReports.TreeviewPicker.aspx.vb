' Handles report selection and on-demand loading of the report tree on the MoreReports page.
' Expanding a group (tv_TreeNodePopulate) fills it with leaf report nodes, taken from .rpt files
' on disk in legacy view or from ReportList rows otherwise, and bolds reports that have saved
' filters. Selecting a leaf (tv_SelectedNodeChanged) turns its value path into a backslash report
' path, applies the per-user ReportControl check in legacy view, shows the path in lblReportName
' and loads the user's stored filter. Both handlers read session values such as ReportsPath, Mode,
' DBID, gs_UserID and cnGlobal. Both also branch the same way on chkLegacyView and on HOST mode
' with a "Custom Reports" or "Custom" parent.
Imports System.Data.OleDb
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Partial Public Class MoreReports
    Inherits System.Web.UI.Page

#Region " Treeview Picker "

    ''' <summary>
    ''' Runs when a different node in tv is selected, and ignores nodes with no parent. GoTo labels
    ''' replace nested Ifs: LastLine joins the custom and standard path builds, FinishEdit joins the
    ''' two normalisations, and SkipTheRest ends a denied selection.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.SelectedNodeChanged
        Dim ls_Report As String
        Dim lt_Node As TreeNode

        If tv.SelectedNode.Parent Is Nothing Then Exit Sub
        txtFind.Style.Add("width", "210px")

        gs_ReportDir = Session("ReportsPath")

        lt_Node = tv.SelectedNode
        ls_Report = ""
        ' Current filters are saved before anything changes, because later steps reset them and
        ' load the new report's filter.
        fp_SaveReportFilters()

        '---- Get Selected Report Node Value 
        If Session("Mode") = "HOST" Then
            If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                ' Custom reports sit in a per-database folder, so DBID is inserted before the file
                ' name. For example, ValuePath "Custom Reports/Sales.rpt" keeps "Custom Reports/"
                ' and becomes "/Custom Reports/<DBID>/Sales.rpt".
                ls_Report = "/" & lt_Node.ValuePath.Remove(lt_Node.ValuePath.LastIndexOf("/") + 1) & Session("DBID") & "/" & tv.SelectedNode.Value
                lblReportName.Visible = False
                lblBQOnline_reportName.Visible = True
                lblBQOnline_reportName.Text = CStr(lt_Node.ValuePath).Replace("/", "\")
                ViewState("IsCustomReport") = True
                GoTo LastLine
            End If
        End If

        ls_Report = lt_Node.ValuePath
        lblReportName.Visible = True
        lblBQOnline_reportName.Visible = False
        lblBQOnline_reportName.Text = ""
        ViewState("IsCustomReport") = False

LastLine:
        ' A path without ".rpt" is a folder node. Selecting one clears the report name and the
        ' FilterSettingReportName key, then stops.
        If Not ls_Report.ToLower.Contains(".rpt") Then
            lblReportName.Text = ""
            ViewState("FilterSettingReportName") = Nothing
            Exit Sub
        End If
        If Session("Mode") = "HOST" Then
            If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                Try
                    ' Under a "Custom Reports" parent this trims everything before that folder
                    ' name. Under a "Custom" parent IndexOf returns -1 and Substring throws, so
                    ' the Catch renames the "/Custom/" segment and rebuilds the label from the
                    ' text before "<DBID>/" plus the node value.
                    ls_Report = "\" & ls_Report.Substring(ls_Report.IndexOf("Custom Reports"))
                Catch ex As Exception
                    ls_Report = ls_Report.Replace("/Custom/", "/Custom Reports/")

                    lblBQOnline_reportName.Text = ls_Report.Remove(ls_Report.LastIndexOf(Session("DBID") & "" & "/")) & tv.SelectedNode.Value
                End Try
                GoTo FinishEdit
            End If
        End If
        ' Standard reports drop the first path segment. "Root/Sales/Monthly.rpt" becomes
        ' "/Sales/Monthly.rpt", and after the next line "\Sales\Monthly.rpt".
        ls_Report = ls_Report.Substring(ls_Report.IndexOf("/"))
        lblBQOnline_reportName.Text = ""
FinishEdit:
        ls_Report = ls_Report.Replace("/", "\")
        '----- the following allows you to click the report name over and over without recall the file
        If Session("LastSelectedReport") = ls_Report Then
            lblReportName.Text = Session("LastSelectedReport")
            Exit Sub
        End If

        If chkLegacyView.Checked Then
            '----------------------------------------------------
            '---- someone grabbing a different report path ! ----
            '----------------------------------------------------

            '--- hhmm is security on? (easier on the brain)
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Dim ls_Query As String = ""
                Dim lo_Item
                If Session("Mode") = "HOST" Then
                    If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                        ls_Query += "SELECT COUNT(EmployeeID) FROM ReportControl, ReportList WHERE " & _
                               " ReportList.ReportFileName ='" & _
                               (ls_Report.Split("\")(3).Replace("'", "''") & "' AND ReportControl.ReportID=ReportList.ReportID AND " & _
                              "ReportControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';")
                        GoTo FinishQuery
                    End If
                End If
                ls_Query += "SELECT COUNT(EmployeeID) FROM ReportControl, ReportList WHERE " & _
                               " ReportList.ReportFileName ='" & _
                               (ls_Report.Split("\")(2).Replace("'", "''") & "' AND ReportControl.ReportID=ReportList.ReportID AND " & _
                              "ReportControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';")
FinishQuery:
                lo_Item = gf_ExecuteQueryScalar(ls_Query, Session("cnGlobal"))

                ' A denied selection skips memorising, so LastSelectedReport keeps the previous
                ' report and clicking the denied one again repeats the check.
                If lo_Item <> "0" And lo_Item <> "" Then
                    Alert.Show("You do not have permission to access this Report.", "alert")
                    tv.SelectedNode.Selected = False
                    lblReportName.Text = ""
                    GoTo SkipTheRest
                End If
            End If

            lblReportName.Text = ls_Report
        Else
            ' Non-legacy view passes the file to GetCorrectPath under the matching base folder. It
            ' uses the last segment when the path has more than three parts and segment 2
            ' otherwise, then strips the base folder so the label shows a relative path.
            Dim ls_Args() As String
            ls_Args = ls_Report.Split("\")
            If Session("Mode") = "HOST" Then
                If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                    ' Custom Reports Folder Stuff
                    If ls_Args.Length > 3 Then
                        lblReportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports", "\" & ls_Args(ls_Args.Length - 1))
                    Else
                        lblReportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports", "\" & ls_Args(2))
                    End If
                    lblReportName.Text = lblReportName.Text.Replace(Session("gs_CustomReportsPath"), "")
                    GoTo FinishEdit1
                End If
            End If
            If ls_Args.Length > 3 Then
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", "\" & ls_Args(ls_Args.Length - 1))
            Else
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", "\" & ls_Args(2))
            End If
            lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")
FinishEdit1:
        End If

        '----------------------------------------------------       
        '-------------- memorize the report selected
        '--------------------------------------------------------
        Session("LastSelectedReport") = ls_Report
        ' These calls refresh favourite state, rebuild the filter list and clear the filters
        ' before the user's stored query for this report is applied.
        fp_CheckForFavoriteReport("")
        fp_GetFilterListNET_v11(tv.ID)
        fp_ResetAll()
        Dim li_IsSystemFilter As Integer
        ' Custom reports look up filters with IsSystemFilter 0. The standard branch below sets -1
        ' regardless, so this value only affects the HOST custom query.
        If ViewState("IsCustomReport") = True Then
            li_IsSystemFilter = 0
        Else
            li_IsSystemFilter = -1
        End If
        If Session("Mode") = "HOST" Then
            If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                ' Whatever QueryID the scalar query returns for this user and report file goes to
                ' fp_SetAll. Apostrophes in the user ID and report name are doubled.
                fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=" & li_IsSystemFilter & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND QueryReport='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", Session("cnGlobal")))
                GoTo LastLine1
            End If
        End If
        li_IsSystemFilter = -1
        fp_SetAll(gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=" & li_IsSystemFilter & " AND EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND QueryReport='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", Session("cnGlobal")))
LastLine1:
        fb_saveFilterSettings = True
        ' Records the selected report's file name under the same key that a folder selection
        ' clears.
        ViewState("FilterSettingReportName") = tv.SelectedNode.Value.Trim
        ' After a selection here, neither of the other two report trees keeps a highlighted node.
        If Not (tvMemorized.SelectedNode Is Nothing) Then tvMemorized.SelectedNode.Selected = False 'clear selected node in treeviews
        If Not (tvFavorites.SelectedNode Is Nothing) Then tvFavorites.SelectedNode.Selected = False
        fp_BuildSimilarReports("")
SkipTheRest:
    End Sub


    ''' <summary>
    ''' Fills a group node's children when it is expanded. Every child is added as a leaf with
    ''' PopulateOnDemand False, so expansion never goes below them.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tv.TreeNodePopulate
        '------------------------------------------------------------------------
        gs_ReportDir = Session("ReportsPath")
        ' Any exception ends population with an alert, and children added before it stay in the tree.
        Try
            If chkLegacyView.Checked Then
                Dim lo_ParentNode As New TreeNode
                lo_ParentNode = e.Node
                Dim ls_Data As String = gs_ReportDir & "\" & e.Node.Value
                ' The node value comes from the posted tree, so the folder is checked against the
                ' report root before disk is read. A value of "..\Other" resolves outside the root
                ' and yields no children.
                If Not fp_IsInsideFolder(gs_ReportDir & "\", ls_Data) Then Exit Sub
                If Session("Mode") = "HOST" Then
                    ' In HOST mode the Custom Reports folder is redirected to the per-database
                    ' folder under gs_CustomReportsPath. This redirect happens after the
                    ' containment check, which covers only the report root.
                    If ls_Data.EndsWith("\Custom Reports") Then
                        ls_Data = Session("gs_CustomReportsPath") & "\Custom Reports\" & Session("DBID")
                    End If
                End If

                If IO.Directory.Exists(ls_Data) Then
                    For Each dir As String In IO.Directory.GetFiles(ls_Data & "\", "*.rpt")
                        Dim lo_ChildNode As New TreeNode
                        lo_ChildNode.SelectAction = TreeNodeSelectAction.Select
                        lo_ChildNode.Value = Path.GetFileName(dir)
                        ' Reports whose file name matches a QueryReport in fdt_SavedFilers get
                        ' bold text. Value stays the plain file name, so ValuePath is unaffected.
                        If CType(ViewState("fdt_SavedFilers"), DataTable).Select("QueryReport='" & Path.GetFileName(dir).Replace("'", "''") & "'").Length > 0 Then lo_ChildNode.Text = "<b>" & Path.GetFileName(dir) & "</b>" Else lo_ChildNode.Text = Path.GetFileName(dir)
                        ' TEMPLATE.RPT is skipped whatever its letter case.
                        If lo_ChildNode.Value.ToUpper = "TEMPLATE.RPT" Then Continue For
                        'this is a leaf node.....
                        lo_ChildNode.PopulateOnDemand = False
                        lo_ParentNode.ChildNodes.Add(lo_ChildNode)
                    Next
                End If
            Else
                '--- new way off main server ----
                Dim ls_Query As String = ""
                Dim lo_Data As New DataTable
                ' Secured non-supervisor users get only reports with no ReportControl row for
                ' them: the LEFT JOIN leaves CTRL.ReportID null for those. Other sessions see the
                ' whole group.
                If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_Query = "SELECT ReportName,ReportFileName,ReportList.ReportID FROM ReportList LEFT JOIN  "
                    ls_Query += "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') CTRL ON " & _
                        "ReportList.ReportID=CTRL.ReportID "
                    ' The group name passes through gf_CleanString, and RIGHT(ReportFileName,4)
                    ' keeps only .rpt files.
                    ls_Query += "WHERE CTRL.ReportID IS NULL AND (ReportGroup='" & gf_CleanString(e.Node.Value) & "' AND RIGHT(ReportFileName,4)='.rpt');"
                Else
                    ls_Query = "SELECT ReportName,ReportFileName,ReportID FROM ReportList WHERE ReportGroup='" & gf_CleanString(e.Node.Value) & "' AND RIGHT(ReportFileName,4)='.rpt' "
                End If
                lo_Data = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_Query)
                For li_Kiss As Integer = 0 To lo_Data.Rows.Count - 1
                    Dim lo_ChildNode As New TreeNode
                    lo_ChildNode.PopulateOnDemand = False
                    ' Columns are used by position. Column 0, ReportName, is the display text.
                    ' Column 1, ReportFileName, is the node value that selection turns into a
                    ' path. Column 2, ReportID, is the key for bolding.
                    lo_ChildNode.Value = lo_Data.Rows(li_Kiss)(1).ToString
                    ' Rows with an empty ReportID are never bolded.
                    If Not lo_Data.Rows(li_Kiss)(2).ToString = "" AndAlso CType(ViewState("fdt_SavedFilers"), DataTable).Select("ReportID='" & lo_Data.Rows(li_Kiss)(2).ToString & "'").Length > 0 Then
                        lo_ChildNode.Text = "<b>" & lo_Data.Rows(li_Kiss)(0).ToString & "</b>"
                    Else
                        lo_ChildNode.Text = lo_Data.Rows(li_Kiss)(0).ToString
                    End If
                    e.Node.ChildNodes.Add(lo_ChildNode)
                Next
                lo_Data = Nothing

            End If


        Catch ex As Exception
            Alert.Show("The report list could not be loaded.", "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Tells whether as_Path equals or lies inside as_Base once both are made absolute, which
    ''' resolves ".." segments. A single trailing backslash on each stops prefix matches across
    ''' sibling folders: "C:\Reports\" does not prefix "C:\Reports2\x\". The comparison ignores
    ''' case.
    ''' </summary>
    Private Function fp_IsInsideFolder(ByVal as_Base As String, ByVal as_Path As String) As Boolean
        Dim ls_Base As String = Path.GetFullPath(as_Base).TrimEnd("\"c) & "\"
        Dim ls_Path As String = Path.GetFullPath(as_Path).TrimEnd("\"c) & "\"
        Return ls_Path.StartsWith(ls_Base, StringComparison.OrdinalIgnoreCase)
    End Function
#End Region

End Class
