' Runs the journal list screen: it builds the view-by choices, counts and loads one page of
' journal entries into the grid, and wires the toolbar for new, save, delete, print and close.
' ddViewBy's item order from fp_SetCustomLabels is the index that both the count query here and
' fnGetQuery branch on. fb_isNew and fb_isNewUpdate are set by row selection or the new-entry
' panel and decide how Save writes. Each session rights flag, set by fp_GetProjectJournalSecurity,
' enables its button and link pair together.
Imports System.drawing
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Each Session value is converted to Boolean; a value that cannot convert throws, and the
    ''' empty Catch then leaves the remaining controls as they were.
    ''' </summary>
    Private Sub fp_ImplementProjectJournalSecurity()
        Try
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal") 'Mantis 2159
            cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal") 'Mantis 2159
            cmdPrint.Enabled = Session("AllowPrint_ProjectJournal")	
            lnkPrint.Enabled = Session("AllowPrint_ProjectJournal")	'Mantis 2159
            cmdNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal") 'Mantis 2159
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")	
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The item order added here fixes the ddViewBy indices 0 to 8 that the query builders test, so
    ''' inserting or reordering items changes which filter each view applies.
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        
        ' Appending "" lets a missing label compare as empty, so the grid header and label keep
        ' their markup text when no employee label is set.
        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            grdProjectJournal.Columns(4).HeaderText = Session("gs_Employee_CusLabels_0") & " ID:"
            lblEmployee.Text = Session("gs_Employee_CusLabels_0") & " ID:"
        End If
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        lblProjID.Text = Session("gs_Project_CusLabels_0") & " ID:"

        ' Clearing first keeps repeated calls from duplicating the nine view choices.
        ddViewBy.Items.Clear()
        ddViewBy.Items.Add(Session("Client_CustomLabel"))
        ddViewBy.Items.Add(Session("Client_CustomLabel") & " Group")
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("VNDRCustonLabel"))
        ddViewBy.Items.Add(Session("VNDRCustonLabel") & " Group")
        ddViewBy.Items.Add("Multiple " & Session("gs_Project_CusLabels_0"))
    End Sub
    ''' <summary>
    ''' Gets the total with a COUNT query for the grid's VirtualItemCount, then fetches one page
    ''' through fnGetQuery and gf_GetDataTable and binds it through a sorted DataView. The count
    ''' filter repeats fnGetQuery's view and date clauses, so a change to one belongs in the other.
    ''' </summary>
    Sub fp_PopulateProjectJournalGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        Dim ls_sql As String
        Dim lo_cmd As OleDb.OleDbCommand
        Dim li_max As Integer
        Dim ls_tempdatefrom As String
        Dim ls_tempdateto As String
        Dim SQL As String
        Dim ls_filter As String
        Try
            If PageNumber = 0 Then
                grdProjectJournal.currentPageIndex = 0
            Else
                grdProjectJournal.currentPageIndex = PageNumber
            End If
            grdProjectJournal.PageSize = ddRows.SelectedValue
            ' Removes journal rows whose LinkID ends in "{}" before counting, so they never reach
            ' the count or the page.
            ls_sql = "DELETE FROM ProjectJournal WHERE LinkID Like '%{}'"
            mdlGProc.gf_Executequery(Session("cnGlobal"), ls_sql)
            ls_sql = "SELECT COUNT(*) FROM ProjectJournal Where ProjectID "
            ' The IN( opened here must be closed by whichever view branch runs below; each branch
            ' ends with its own ")".
            ls_sql += "IN(SELECT ProjectID FROM Project WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "

          
            If ddViewBy.SelectedIndex = 0 Then
                ls_sql &= "ClientID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
            ElseIf ddViewBy.SelectedIndex = 1 Then
                ls_sql &= "ClientID IN(SELECT ClientID FROM ClientGroup WHERE CGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            ElseIf ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 6 Then
                ls_sql &= "EmployeeID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
            ElseIf ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 7 Then
                ls_sql &= "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
         
            ElseIf ddViewBy.SelectedIndex = 4 Then
                ls_sql &= "(ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "' "
                If chkShowChildProjectNotes.Checked Then
                    ' Adds projects one, two and three levels below the given project; the final
                    ' "))" closes the ProjectID group and the IN( opened above.
                    ls_sql &= " OR  ProjectID IN( "
                    ls_sql &= "Select ProjectID  FROM Project " _
                                  & " WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project " _
                                  & " WHERE ParentProjectID IN (SELECT projectid " _
                                  & "FROM Project  " _
                                  & " WHERE project.[ParentProjectID]='" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "')) "
                    ls_sql &= " OR  ParentProjectID IN (SELECT ProjectID  FROM Project" _
                                  & " WHERE project.[ParentProjectID]='" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "') "

                    ls_sql &= " OR  ParentProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                    ls_sql &= "))"
                Else
                    ls_sql &= ")) "
                End If
            ElseIf ddViewBy.SelectedIndex = 5 Then
                ls_sql &= "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail WHERE PGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            ElseIf ddViewBy.SelectedIndex = 8 Then
                Dim sProjectid As String = ""
                Dim i As Integer = 0
                For j As Integer = 0 To Me.gridProjectList.Items.Count - 1

                    If CType(gridProjectList.Items(j).Cells(0).FindControl("chkSelect"), CheckBox).Checked = True Then
                        sProjectid &= "'" & gridProjectList.Items(j).Cells(1).Text.Trim.Replace("'", "''") & "', "
                        i = i + 1

                    End If
                Next
                If i > 0 Then
                    ' Cuts the trailing ", ", so "'P1', 'P2', " becomes "'P1', 'P2'".
                    sProjectid = sProjectid.Substring(0, sProjectid.LastIndexOf(","))
                End If
                ' With nothing ticked, IN('') matches no project in place of an empty IN().
                If (i = 0) Then
                    sProjectid = "''"
                End If

                ls_sql &= "ProjectID IN(" & sProjectid & " )) "
            End If
            ' fp_SetDate fills the class fields ls_tempdatefrom and ls_tempdateto; the locals of
            ' the same name hide them, hence the copies through Me.
            fp_SetDate()
            ls_tempdatefrom = Me.ls_tempdatefrom
            ls_tempdateto = Me.ls_tempdateto
            ' SQL Server takes quoted dates, while the other provider takes #-delimited date
            ' literals.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_sql += " AND (ProjectJournal.JDate Between '" & ls_tempdatefrom & "' And '" & ls_tempdateto & "') "
            Else
                ls_sql += " AND (ProjectJournal.JDate Between #" & ls_tempdatefrom & "# And #" & ls_tempdateto & "# ) "
            End If

            If Me.chkActiveJournals.Checked = True Then
                ls_sql += " AND ProjectJournal.Status<>0"
            End If
            ls_sql += ";"
            lo_cmd = New OleDb.OleDbCommand(ls_sql, Session("cnGlobal"))
            ' A DBNull count falls back to 1 so the grid still pages; the scalar is run a second
            ' time to read the value.
            If Not IsDBNull(lo_cmd.ExecuteScalar) Then
                li_max = lo_cmd.ExecuteScalar
            Else
                li_max = 1
            End If
            lo_cmd.Dispose()
            grdProjectJournal.VirtualItemCount = li_max
            grdProjectJournal.Visible = True
            txtJournalNotes.Visible = True
            lblJournalNotes.Visible = True
            txtJournalNotes.Text = ""
            ' Delete and Save start disabled after every reload and are enabled again only when a
            ' row is selected.
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False 'Mantis 2159
            cmdSave.Enabled = False
            lnkSave.Enabled = False 'Mantis 2159
            SQL = fnGetQuery()
            ' The last argument to gf_GetDataTable is True on first load and False on postback;
            ' page number, rows per page and fs_MaxRecords go with it.
            If Not Page.IsPostBack Then
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), SQL, PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)
            Else
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), SQL, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            End If
            Dim dv As DataView
            dv = dt.DefaultView
            ' Newest entries come first unless a grid sort is active. With sortField set, bToggle
            ' chooses DESC when True and ASC when False, and is then inverted, so the next call
            ' sorts the other way.
            dv.Sort = "LastUpdated DESC"
            If sortField <> "" Then
                dv.Sort = ""
                If bToggle = True Then
                    dv.Sort = sortField + " DESC "
                Else
                    dv.Sort = sortField + " ASC "
                End If
                bToggle = Not bToggle
            End If
            grdProjectJournal.DataSource = dv
            grdProjectJournal.DataBind()
        Catch ex As Exception
            ' Any failure in counting, querying or binding ends in this single alert, so the grid
            ' keeps whatever it showed before.
            Alert.Show("Error Occurred while trying to load data", "alert")
        Finally
            SQL = Nothing
            ls_filter = Nothing
            li_max = 0
        End Try
    End Sub

    Protected Sub gridProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound

    End Sub

    ''' <summary>
    ''' The new index is set before repopulating, and the selection is cleared so no row stays
    ''' highlighted on the new page.
    ''' </summary>
    Private Sub grdProjectJournal_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectJournal.PageIndexChanged
        Try
            grdProjectJournal.currentPageIndex = e.NewPageIndex
            fp_PopulateProjectJournalGrid(grdProjectJournal.currentPageIndex)
            grdProjectJournal.SelectedIndex = -1
        Catch
        End Try
    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' Passes the dropdown's ID to fp_refresh.
            fp_refresh(CType(sender, DropDownList).ID.ToString())
        Catch
        End Try
    End Sub

    Private Sub grdProjectJournal_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectJournal.SortCommand
        Try

            ' Stores the clicked column so fp_PopulateProjectJournalGrid sorts by it on this and
            ' later reloads.
            sortField = e.SortExpression
            fp_PopulateProjectJournalGrid(grdProjectJournal.currentPageIndex, False)
            grdProjectJournal.SelectedIndex = -1

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for DBNull or for any value that cannot convert, and otherwise the value as
    ''' Boolean.
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If (IsDBNull(objParam)) Then
                Return False
            End If
            Return CType(objParam, Boolean)

        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Loads the selected row into the edit area and enables Delete, Save and New by the user's
    ''' rights. Clearing fb_isNew routes the next Save to an update of this row.
    ''' </summary>
    Private Sub grdProjectJournal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdProjectJournal.SelectedIndexChanged
        Try

            cmdDelete.Enabled = Session("AllowDelete_ProjectJournal")
            lnkDelete.Enabled = Session("AllowDelete_ProjectJournal") 'Mantis 2159
            cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal") 'Mantis 2159
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal") 'Mantis 2159

            ' An empty grid cell renders as "&nbsp;", which is mapped to an empty note; any other
            ' text goes through CRTF2Text.
            txtJournalNotes.Text = IIf(grdProjectJournal.SelectedItem.Cells(2).Text.Trim = "&nbsp;", "", mdlGProc.CRTF2Text(grdProjectJournal.SelectedItem.Cells(2).Text.Trim))
            chkEditJournalActive.Checked = CType(grdProjectJournal.SelectedItem.FindControl("chkActive"), CheckBox).Checked
            Dim LnkGrid As Integer = 17
            Dim LinID As String = grdProjectJournal.SelectedItem.Cells(1).Text
            Dim VarCo As Integer = 0

            ' Cell 1 holds the journal ID used as the link ID; the returned text becomes the
            ' tooltip of both link-file controls.
            Dim efe As String = mdlGProc.gf_GetLinkFilesCount(LnkGrid, LinID, VarCo)
            Me.cmdLinkFile.ToolTip = efe
            Me.lnkLinkFile.ToolTip = efe
            txtJournalNotes.Focus()
            fb_isNew = False
            fb_isNewUpdate = False
        Catch objExcep As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the grid index of the row whose cell 1 equals CliID, or 0 when none matches.
    ''' grdpagesize must not exceed the number of rows bound, or Items throws.
    ''' </summary>
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        Dim gridCount As Integer = 0
        Dim varIndexNo As Integer
        For gridCount = 0 To grdpagesize - 1
            If CliID = Me.grdProjectJournal.Items(gridCount).Cells(1).Text Then
                varIndexNo = gridCount
                Exit For
            End If
        Next
        Return varIndexNo
    End Function

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ' Under the type-minus-one mapping that fp_fillControls uses, index 3 stands for type 4.
        ddJournalType.SelectedIndex = 3
        fp_ClickNew()
    End Sub

    ''' <summary>
    ''' Swaps the grid for the new-entry panel and prefills it: project from the box when viewing by
    ''' project, employee from the current user, date today. Link files stay disabled until the
    ''' entry exists, and fb_isNew True with fb_isNewUpdate False makes Save insert.
    ''' </summary>
    Private Sub fp_ClickNew()
        Try
            pnlNewProjJoornal.Visible = True
            grdProjectJournal.Visible = False
            pnlProjJournal1.Visible = False
            pnlNewProjJoornal.Style("left") = "8px"
            pnlNewProjJoornal.Style("top") = "5px"
            cmdNewLinkFile.Enabled = False
            lnkNewLinkFile.Enabled = False
            cmdSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkSave.Enabled = Session("AllowAddNew_ProjectJournal") 'Mantis 2159
            If ddViewBy.SelectedIndex = 4 Then
                txtProjID.Text = txtProjectID.Text.Trim
            End If

            txtNewJournalNote.Text = ""
            txtProjID.Focus()

            txtEmployee.Text = Session("gs_UserID").ToString
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            ' Called with the year before it is selected, since SelectedValue throws when no item
            ' has that value.
            gf_HandleMissingComboItem(Me.cmbYear, Today.Year)
            cmbYear.SelectedValue = Today.Year


            fb_isNew = True
            fb_isNewUpdate = False
            lstReporttypes.Visible = False

        Catch objExcep As Exception
        End Try

    End Sub

    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ddJournalType.SelectedIndex = 3
        fp_ClickNew()
    End Sub

    Private Sub fp_NavigateToHome()

        ' PJOpenedFrom is set by Page_Load when the page opens from the project screen; it is
        ' removed here and LogoutNavigator gets true only in that case.
        If Not Session("PJOpenedFrom") Is Nothing Then
            Session.Remove("PJOpenedFrom")
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", _
                                     "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", _
                                     "<script language=Javascript> LogoutNavigator(); </script>")
        End If

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' fp_SaveDisplaySettings rethrows its errors and this handler has no Catch, so a failed
        ' save stops the navigation.
        fp_SaveDisplaySettings()
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        fp_NavigateToHome()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If grdProjectJournal.SelectedIndex <> -1 Then
            fp_DeleteCP()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected journal by the ID in cell 1; a return of 0 shows the status message,
    ''' reloads the grid and clears the selection. The event log entry is written whatever
    ''' gf_DeleteRecord returned.
    ''' </summary>
    Private Sub fp_DeleteCP()
        Dim li_ret As Short = 0
        Try
            Dim ls_ID As String = grdProjectJournal.SelectedItem.Cells(1).Text
            li_ret = mdlGProc.gf_DeleteRecord(ls_ID, "JournalID", "ProjectJournal", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If li_ret = 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", _
                                     "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                fp_PopulateProjectJournalGrid()
                grdProjectJournal.SelectedIndex = -1
            End If
            'write to event log file
            mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Delete", txtProjectID.Text)
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", _
                                    "<script language=Javascript>window.status='Error Occurred while trying to delete  data';</script>")
        End Try
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If grdProjectJournal.SelectedIndex <> -1 Then
            fp_DeleteCP()
        End If
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport("")
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport("")
    End Sub

    ''' <summary>
    ''' Works as a two-step toggle: a call while the report list is hidden only shows it, and a call
    ''' while it is visible opens the report and hides the list. Page_Load's double-click postback
    ''' passes the chosen report as ls_report.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        ' A project ID is required in every view but multiple projects, whose IDs come from the
        ' ticked grid rows.
        If txtProjectID.Text.Trim = "" And ddViewBy.SelectedIndex <> 8 Then

            Exit Sub
        End If
        If ls_report = "" Then
            ls_report = lstReporttypes.SelectedValue.Trim
        End If
        Session("ProjJourProjectID") = txtProjectID.Text.Trim
        If ddViewBy.SelectedIndex = 4 Then
            ' The report reads the project ID from the session, and the flag is True only for the
            ' single-project view.
            Session("ProjJour_AppendFormula") = True
        Else
            Session("ProjJour_AppendFormula") = False
        End If
        If lstReporttypes.Visible = True Then
            gp_OpenReport(ls_report, Session, Page, True, False)
        End If
        lstReporttypes.Visible = Not (lstReporttypes.Visible)

    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click

    End Sub

    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click

    End Sub

    ''' <summary>
    ''' A note is required first. An entry picked from the grid (fb_isNew False) is saved only when
    ''' a row is still selected, after which the grid reloads. A new entry passes False on its first
    ''' save and True once fb_isNewUpdate shows it was already stored, which also switches Save to
    ''' the update right.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        Try
            If Me.txtJournalNotes.Text.Trim = "" Then
                Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If
            If fb_isNew = False Then

                If grdProjectJournal.SelectedIndex <> -1 Then
                    fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid()
                End If
            Else
                If fb_isNewUpdate = True Then
                    Me.cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
                    Me.lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
                    fp_SaveRecord(True)
                Else
                    fp_SaveRecord(False)
                End If
            End If
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", _
                                               "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", _
                                               "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub
End Class
