' Loads a chosen report by file name and keeps the page in step with it. Non-report names are
' rejected, and a repeat of the last choice is ignored. With security on, users other than
' SUPERVISOR are blocked from reports listed for them in ReportControl. The display path is then
' resolved, and the choice is stored in Session and ViewState. After that the filter list is
' reloaded, the user's stored query is applied, every tree selection is cleared and the
' similar-reports list is rebuilt.
Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    Protected Sub fp_selectReport(ByVal pReportFileName As String, ByVal pReportName As String, _
                                    Optional ByVal pSender As String = "")
        Try
            ' Cleared on every call, including ones that exit early.
            ViewState("FilterSettingReportName") = Nothing

            Dim ls_ReportFileName, ls_SystemReport As String
            Dim lo_SQL As Object
            ls_ReportFileName = pReportFileName
            gs_ReportDir = Session.Item("ReportsPath")

            '-- Check to see if this is really a report 
            If Not (ls_ReportFileName.ToLower.Contains(".rpt")) Then
                lblReportName.Text = ""
                Exit Sub
            End If

            '-- If already selected, exit sub
            If Session.Item("LastSelectedReport") = ls_ReportFileName Then Exit Sub

            ' Doubling single quotes keeps these values inside the quoted SQL literals built
            ' below.
            Dim ls_SafeFileName As String = ls_ReportFileName.Replace("'", "''")
            Dim ls_SafeUserID As String = Replace(CStr(Session.Item("gs_UserID")), "'", "''")

            '-- If security is on and if user is not system administrator, check if user can access this report
            If Session.Item("gb_SecurityOn") = True And _
            Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Dim ls_sql As String = ""
                ls_sql = "SELECT COUNT(EmployeeID) FROM ReportControl, ReportList WHERE " &
                    " ReportList.ReportFileName ='" & ls_SafeFileName & "'" &
                    " AND ReportControl.ReportID=ReportList.ReportID" &
                    " AND ReportControl.EmployeeID='" & ls_SafeUserID & "';"


                lo_SQL = mdlGProc.gf_ExecuteQueryScalar(ls_sql, Session.Item("cnGlobal"))
                ' A nonzero count means a ReportControl row links this user to this report, and
                ' such a row denies access.
                If lo_SQL <> "0" And lo_SQL <> "" Then
                    Alert.Show("You do not have permission to access this Report.", "alert")
                    lblReportName.Text = ""
                    Exit Sub
                End If
            End If

            ls_SystemReport = mdlGProc.gf_ExecuteQueryScalar("SELECT " & _
                                                " isSystemReport " & _
                                                " FROM " & _
                                                " ReportList " & _
                                                " WHERE " & _
                                                " ReportFileName='" & ls_SafeFileName & "'", Session.Item("cnGlobal"))


            ' In HOST mode, a report whose isSystemReport is "0" is looked up under the custom
            ' reports path. Every other case uses the session reports directory.
            If Session.Item("Mode") = "HOST" AndAlso ls_SystemReport = "0" Then
                'User Report
                lblBQOnline_reportName.Text = GetCorrectPath(Session.Item("gs_CustomReportsPath") & "\Custom Reports" & "\", _
                                                             "\" & ls_ReportFileName)
                Dim str As String = lblBQOnline_reportName.Text
                ' This keeps the text up to the "\" before the DBID segment and appends the file
                ' name. If that segment is absent, LastIndexOf gives -1, Remove(0) empties the
                ' string, and str2 is just the file name.
                Dim str2 As String = str.Remove(lblBQOnline_reportName.Text.LastIndexOf("\" & Session.Item("DBID") & "") + 1) & ls_ReportFileName
                lblReportName.Visible = False
                lblBQOnline_reportName.Visible = True
                lblBQOnline_reportName.Text = str2.Replace(Session.Item("gs_CustomReportsPath"), "")
                lblReportName.Text = str.Replace(Session.Item("gs_CustomReportsPath"), "")
            Else
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", _
                                        "\" & ls_ReportFileName)
                lblReportName.Visible = True
                lblBQOnline_reportName.Visible = False
                ' The full path is copied before the directory prefix is stripped for display.
                lblBQOnline_reportName.Text = lblReportName.Text
                lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")
            End If


            ' Stored only after the access check passes, so a denied report is checked again on
            ' its next selection.
            Session.Item("LastSelectedReport") = ls_ReportFileName
            ' Marks panel 1 as the active panel. fp_BuildSimilarReports reads this panel only when
            ' it gets no name.
            txtpnl.Value = 1
            ViewState("lvs_ReportName") = ls_ReportFileName

            fp_CheckForFavoriteReport("")

            '-- Get the filters that are available for the selected report
            fp_GetFilterListNET_v11(pSender)

            '-- Blank filters and sortinfo
            fp_ResetAll()

            If Session.Item("Mode") = "HOST" Then
                'now for custom user defined filters
                If tv.SelectedNode Is Nothing = False Then
                    If tv.SelectedNode.Parent.Value = "Custom Reports" OrElse tv.SelectedNode.Parent.Value = "Custom" Then
                        ' The parent folder decides between the user's own filter
                        ' (IsSystemFilter=0) and the system filter (-1). This is why the tree
                        ' selection must still be intact here.
                        fp_SetAll(mdlGProc.gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=0 AND EmployeeID='" & ls_SafeUserID & "' AND QueryReport='" & ls_SafeFileName & "';", Session.Item("cnGlobal")))
                    Else
                        fp_SetAll(mdlGProc.gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & ls_SafeUserID & "' AND QueryReport='" & ls_SafeFileName & "';", Session.Item("cnGlobal")))
                    End If
                Else
                    fp_SetAll(mdlGProc.gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & ls_SafeUserID & "' AND QueryReport='" & ls_SafeFileName & "';", Session.Item("cnGlobal")))
                End If

            Else

                fp_SetAll(mdlGProc.gf_ExecuteQueryScalar("SELECT QueryID FROM Query WHERE IsSystemFilter=-1 AND EmployeeID='" & ls_SafeUserID & "' AND QueryReport='" & ls_SafeFileName & "';", Session.Item("cnGlobal")))
            End If


            '-- unselect tvFavorites, tv and tvMemorized
            If tvMemorized.SelectedNode Is Nothing = False Then tvMemorized.SelectedNode.Selected = False
            If tvFavorites.SelectedNode Is Nothing = False Then tvFavorites.SelectedNode.Selected = False
            If tv.SelectedNode Is Nothing = False Then tv.SelectedNode.Selected = False

            ' A non-empty name makes fp_BuildSimilarReports skip its tree-based lookup. That
            ' lookup would fail here, since every selection has just been cleared.
            ls_ReportFileName = pReportName

            fp_BuildSimilarReports(ls_ReportFileName)

        Catch ex As Exception
            ' Forgetting the selection lets the same report be retried, instead of being skipped
            ' by the repeat check.
            Session.Item("LastSelectedReport") = Nothing
            lblReportName.Text = ""
            Alert.Show("The selected report could not be loaded. Please try again.", "alert")

        End Try
    End Sub

    Private Sub txtFind_TextChanged(sender As Object, e As System.EventArgs) Handles txtFind.TextChanged
        If txtFind.Text.Trim() <> "" Then
            ' The typed text is used as the file name, and HiddenFind supplies the display name
            ' for the similar-reports search.
            fp_selectReport(txtFind.Text.Trim(), HiddenFind.Value, txtFind.ID)
        End If
    End Sub
    ''' <summary>
    ''' Clears the six session slots, FilterComboTableAjax1 to 6, and ignores any error while doing
    ''' so.
    ''' </summary>
    Private Sub fp_DisposeFilterSessions()
        Try
            Dim li_Loop As Integer
            For li_Loop = 1 To 6
                Session.Item("FilterComboTableAjax" & li_Loop) = Nothing
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class
