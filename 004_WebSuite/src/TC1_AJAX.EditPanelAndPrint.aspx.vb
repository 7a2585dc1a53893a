' Page code for one time-entry screen. It switches between a list view of the entry grid and an
' edit panel for one entry, locks or unlocks the edit fields, rebinds the grid with a paging
' correction, and steps the selection through the grid rows. It also validates and saves an edited
' entry, then builds a Crystal Reports selection formula and opens the chosen report in a new
' window. The methods share state through Session keys such as ViewMode, UseProjectCtrl and the
' user and permission flags, through ViewState("ReturnGridSelectedIndex") and through gridTE's
' SelectedIndex. Entering edit mode records the selected row, and the save path reads that record
' back after refreshing the grid.
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Switches the page between list mode (True) and edit mode (False). True shows the selection
    ''' panel and grid with the list commands, and hides the save, update, delete and navigation
    ''' commands. False does the reverse and then sets edit-mode rules: the approval checkbox
    ''' rights, the project-control flag on obj_GetDataTable, and the grid row to return to after
    ''' saving. Only the False branch touches approval and project control, so the list branch
    ''' leaves those values as they were.
    ''' </summary>
    Private Sub fp_HideEditPanel(ByVal bln_HideEditPanel As Boolean)
        If bln_HideEditPanel = True Then
            Session("ViewMode") = "View"
            Me.pnlEdit.Style.Add("display", "none")
            Me.pnlSelection.Style.Add("display", "block")
            Me.gridTE.Style.Add("display", "block")
            ' The grid's top offset depends on the mode: 170px here and 640px in edit mode, where
            ' it is also hidden.
            Me.gridTE.Style.Add("top", "170px")

            Me.cmdSave.Enabled = False
            Me.lnkSave.Enabled = False
            Me.cmdUpdate.Enabled = False
            Me.lnkUpdate.Enabled = False
            Me.cmdSave.Visible = False
            Me.lnkSave.Visible = False
            Me.cmdUpdate.Visible = False
            Me.lnkUpdate.Visible = False
            Me.cmdCancelAll.Visible = False
            Me.lnkCancelAll.Visible = False
            Me.cmdAttachFiles.Visible = False
            Me.lnkAttachFiles.Visible = False
            Me.lnkWorkFlow.Visible = False
            Me.cmdWorkFlow.Visible = False
            Me.cmdClose.Visible = True
            Me.lnkClose.Visible = True
            Me.cmdFind.Visible = True
            Me.lnkFind.Visible = True
            Me.cmdDelete.Visible = False
            Me.lnkDelete.Visible = False
            Me.lnkWorkFlow.Enabled = False
            Me.lnkWorkFlow.Attributes.Remove("href")
            Me.cmdWorkFlow.Enabled = False
            Me.cmdSubmit.Visible = True
            Me.lnkSubmit.Visible = True
            Me.lblRows.Style.Add("display", "block")
            Me.ddRows.Style.Add("display", "block")
            pnlViewBy.Enabled = True
            Me.lstcmbEmp1.Visible = True
            ' The help link and button open the list help page in this mode and the details help
            ' page in edit mode.
            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Sheet_View_List.htm','false')")
            Me.cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Sheet_View_List.htm','false');return false;")
            Me.cmdNext.Enabled = False
            Me.lnkNext.Enabled = False
            Me.cmdPrevious.Enabled = False
            Me.lnkPrevious.Enabled = False
            Me.cmdNext.Visible = False
            Me.lnkNext.Visible = False
            Me.cmdPrevious.Visible = False
            Me.lnkPrevious.Visible = False
            ' Visibility is reset to visible first, so a panel hidden by edit mode comes back when
            ' totals are checked. When they are unchecked, both display and visibility are cleared
            ' again.
            pnlTotal.Style("visibility") = "visible"
            If chkShowTotals.Checked = True Then
                pnlTotal.Style("display") = "block"
            Else
                pnlTotal.Style("display") = "none"
                pnlTotal.Style("visibility") = "hidden"
            End If
            Me.cmdPaste.Visible = True
            Me.LnkPaste.Visible = True
            Me.cmdPasteSpecial.Visible = True
            Me.LnkPasteSpecial.Visible = True
            Me.chkShowTotals.Visible = True
            Me.chkShowControlHours.Visible = False
            Me.pnlSummary.Style("display") = "none"

        Else
            Me.cmdPaste.Visible = False
            Me.LnkPaste.Visible = False
            Me.chkShowTotals.Visible = False
            Me.chkShowControlHours.Visible = True
            ' The control-hours summary panel pushes the edit panel down. With the box checked the
            ' edit panel sits at 140px, and without it at 110px, a 30px difference.
            If Me.chkShowControlHours.Checked = True Then
                Me.pnlSummary.Style("display") = "block"
                Me.pnlEdit.Style.Add("top", "140px")
            Else
                Me.pnlSummary.Style("display") = "none"
                Me.pnlEdit.Style.Add("top", "110px")
            End If

            Me.cmdPasteSpecial.Visible = False
            Me.LnkPasteSpecial.Visible = False
            Me.pnlEdit.Style.Add("display", "block")
            Me.pnlSelection.Style.Add("display", "none")
            Me.gridTE.Style.Add("display", "none")
            Me.gridTE.Style.Add("top", "640px")
            Me.pnlTotal.Style("visibility") = "hidden"
            Me.pnlTotal.Style("display") = "none"

            Me.cmdSave.Visible = True
            Me.lnkSave.Visible = True
            ' Save is always shown in edit mode, but Update is enabled only as far as the session
            ' flag giTEAllowUpdate allows.
            Me.cmdUpdate.Enabled = Session("giTEAllowUpdate")
            Me.lnkUpdate.Enabled = Session("giTEAllowUpdate")
            Me.cmdUpdate.Visible = True
            Me.lnkUpdate.Visible = True
            Me.cmdCancelAll.Visible = True
            Me.lnkCancelAll.Visible = True
            Me.cmdAttachFiles.Visible = True
            Me.lnkAttachFiles.Visible = True
            Me.lnkWorkFlow.Visible = True
            Me.cmdWorkFlow.Visible = True
            Me.cmdClose.Visible = False
            Me.lnkClose.Visible = False
            Me.cmdFind.Visible = False
            Me.lnkFind.Visible = False
            Me.cmdDelete.Visible = True
            Me.lnkDelete.Visible = True
            Me.lnkWorkFlow.Enabled = True
            Me.cmdWorkFlow.Enabled = True
            Me.cmdSubmit.Visible = False
            Me.lnkSubmit.Visible = False
            Me.lblRows.Style.Add("display", "none")
            Me.ddRows.Style.Add("display", "none")
            pnlViewBy.Enabled = False
            Me.lstcmbEmp1.Visible = False
            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Sheet_View_Details.htm','false')")
            Me.cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Sheet_View_Details.htm','false');return false;")
            Me.cmdNext.Visible = True
            Me.lnkNext.Visible = True
            Me.cmdPrevious.Visible = True
            Me.lnkPrevious.Visible = True
            Me.cmdNext.Enabled = True
            Me.lnkNext.Enabled = True
            Me.cmdPrevious.Enabled = True
            Me.lnkPrevious.Enabled = True

            ' The assignments run in order, so each later line reads a top value that an earlier
            ' line has just changed. The labels are repositioned in the same chained way.
            If Me.ddStopTime.Visible = True And Me.ddStartTime.Style("top") > Me.txtaHours.Style("top") Then
                Me.ddStartTime.Style("top") = Me.txtaHours.Style("top")
                Me.txtaHours.Style("top") = Me.ddStopTime.Style("top")
                Me.txtTEHours.Style("top") = Me.txtaHours.Style("top")
                Me.ddStopTime.Style("top") = Me.ddStartTime.Style("top")
                Me.Label1.Style("top") = Me.lblaHours.Style("top")
                Me.lblaHours.Style("top") = Me.Label2.Style("top")
                Me.lblTEHours.Style("top") = Me.lblaHours.Style("top")
                Me.Label2.Style("top") = Me.Label1.Style("top")
            End If

            ' Finds the login ID the entry belongs to. For view-by index 0 or 2 it is the typed
            ' employee/project text. Otherwise it is the sixth cell (index 5) of the selected grid
            ' row, and it stays empty when no row is selected.
            Dim sHourLoginID As String = ""
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                sHourLoginID = Me.txtEmpProj.Text
            Else
                If Not Me.gridTE.SelectedItem Is Nothing Then
                    sHourLoginID = Me.gridTE.SelectedItem.Cells(5).Text
                End If
            End If

            ' The approval checkbox starts from the user's approval right. The next check can only
            ' narrow it, turning it off for the user's own entries when approving own time is not
            ' allowed. The comparison upper-cases both sides, so "abc" and "ABC" count as the same
            ' user.
            If Session("giAllowToApproveTEs") = True Then
                chkApproved.Enabled = True
            Else
                chkApproved.Enabled = False
            End If

            If sHourLoginID.ToUpper = Session("gs_UserID").ToString.ToUpper And Session("gi_TEAllowApproveOwnTime") = False Then
                chkApproved.Enabled = False
            End If

            'Check project has project control on
            If Me.cmbViewBy.SelectedIndex <> 1 Then
                If Not Me.gridTE.SelectedItem Is Nothing Then
                    Session("UseProjectCtrl") = mdlGProc.gf_IsProjectControlON(gridTE.SelectedItem.Cells(4).Text, CType(Session("cnGlobal"), OleDbConnection))
                End If
            End If

            If Not Me.gridTE.SelectedItem Is Nothing Then
                ' fp_cmdUpdateClick reads this index after fp_Refresh to put the selection back on
                ' the same row.
                ViewState("ReturnGridSelectedIndex") = gridTE.SelectedIndex
            End If
            ' A missing session value falls back to False, so obj_GetDataTable.ProjectControl
            ' always receives a Boolean.
            If Not IsNothing(Session("UseProjectCtrl")) Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the edit fields to read-only or editable, and mirrors the flag in the hidden field
    ''' hdnIsLocked. Which employee/project box is locked depends on view-by: index 0 or 2 locks
    ''' txtEmpProj2 and hides lstcmbEmp2, while index 1 locks txtEmpProj and hides lstcmbEmp1.
    ''' Unlocking enables chkApproved unconditionally, so calling this after fp_HideEditPanel(False)
    ''' replaces the approval rules set there.
    ''' </summary>
    Private Sub fp_LockForEdit(ByVal pIsLocked As Boolean)
        If pIsLocked = True Then
            hdnIsLocked.Value = True
            Me.cmdDelete.Enabled = False
            Me.lnkDelete.Enabled = False
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                Me.txtEmpProj2.ReadOnly = True
                Me.lstcmbEmp2.Style.Add("visibility", "hidden")
            Else
                If Me.cmbViewBy.SelectedIndex = 1 Then
                    Me.txtEmpProj.ReadOnly = True
                    Me.lstcmbEmp1.Style.Add("visibility", "hidden")
                End If
            End If
            Me.txtaHours.ReadOnly = True
            Me.txtTEHours.ReadOnly = True
            Me.txtTEBillRate.ReadOnly = True
            Me.txtTECostRate.ReadOnly = True
            Me.txtTETax1.ReadOnly = True
            Me.txtTETax2.ReadOnly = True
            Me.txtTETax3.ReadOnly = True
            Me.chkBillable.Enabled = False
            Me.chkApproved.Enabled = False
            Me.chkOT.Enabled = False
            Me.chkXtra.Enabled = False
            Me.ddStartTime.Enabled = False
            Me.ddStopTime.Enabled = False

            Me.lstExpenseAccount.Style.Add("visibility", "hidden")
            Me.lstIncomeAccount.Style.Add("visibility", "hidden")
            Me.txtIncomeAccount.ReadOnly = True
            Me.txtExpenseAccount.ReadOnly = True

        Else
            Me.hdnIsLocked.Value = False
            Me.cmdDelete.Enabled = True
            Me.lnkDelete.Enabled = True
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                Me.txtEmpProj2.ReadOnly = False
                Me.lstcmbEmp2.Style.Add("visibility", "visible")
            Else
                If Me.cmbViewBy.SelectedIndex = 1 Then
                    Me.txtEmpProj.ReadOnly = False
                    Me.lstcmbEmp1.Style.Add("visibility", "visible")
                End If
            End If
            ' These two lines show both lookup lists whatever the view-by index, so the visibility
            ' set inside the branch above has no lasting effect when unlocking.
            Me.lstcmbEmp1.Style.Add("visibility", "visible")
            Me.lstcmbEmp2.Style.Add("visibility", "visible")
            Me.txtaHours.ReadOnly = False
            Me.txtTEHours.ReadOnly = False
            Me.txtTEBillRate.ReadOnly = False
            Me.txtTECostRate.ReadOnly = False
            Me.txtTETax1.ReadOnly = False
            Me.txtTETax2.ReadOnly = False
            Me.txtTETax3.ReadOnly = False
            Me.chkOT.Enabled = True
            Me.chkXtra.Enabled = True
            Me.chkBillable.Enabled = True
            Me.chkApproved.Enabled = True
            Me.ddStartTime.Enabled = True
            Me.ddStopTime.Enabled = True

            Me.lstExpenseAccount.Style.Add("visibility", "visible")
            Me.lstIncomeAccount.Style.Add("visibility", "visible")
            Me.txtIncomeAccount.ReadOnly = False
            Me.txtExpenseAccount.ReadOnly = False
        End If
    End Sub
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As System.Data.DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable
        ' Items.Count still counts the rows from the previous binding here, because DataBind has
        ' not run yet. A page holding at most one row steps back one page when the new table no
        ' longer reaches the current page, so that removing the last row of the last page does not
        ' leave the grid on an empty page.
        If Not grid Is Nothing AndAlso grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) AndAlso (pTable Is Nothing OrElse pTable.Rows.Count <= grid.CurrentPageIndex * grid.PageSize) Then
            ' Example: with PageSize 10 on page index 2 showing one row, a new table of 20 rows
            ' gives 20 <= 2 * 10, so the grid moves to page index 1.
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
        End If
        ' Nothing skips DataBind, so the grid keeps the items it already had. An empty table is
        ' bound so that the grid shows no rows.
        If (Not pTable Is Nothing) Then
            grid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' The link and image-button versions of Next and Previous share one procedure each, so both
    ''' controls behave the same way.
    ''' </summary>
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub

    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        fp_MovePrevious()
    End Sub
    ''' <summary>
    ''' Moves the selection one row up on the current grid page, clears the row's chkSelected box
    ''' before leaving it, and reloads the details. At the first row (SelectedIndex 0), or with no
    ''' rows or no selection, it only disables Previous. Next is re-enabled first because moving
    ''' back always leaves a row below.
    ''' </summary>
    Private Sub fp_MovePrevious()
        Me.cmdNext.Enabled = True
        Me.lnkNext.Enabled = True
        Dim iRowCount As Integer
        iRowCount = Me.gridTE.Items.Count
        If iRowCount > 0 And Me.gridTE.SelectedIndex > 0 Then
            CType(Me.gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = False
            Me.gridTE.SelectedIndex = Me.gridTE.SelectedIndex - 1
            FillTimeEntryDetails()
        Else
            Me.cmdPrevious.Enabled = False
            Me.lnkPrevious.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Moves the selection one row down, or to row 0 when nothing is selected. Items.Count counts
    ''' only the rows on the current page. Example: with 5 rows and SelectedIndex 4, the test 4 &lt;
    ''' 4 fails, so Next is disabled instead of moving.
    ''' </summary>
    Private Sub fp_MoveNext()
        Me.cmdPrevious.Enabled = True
        Me.lnkPrevious.Enabled = True
        Dim iRowCount As Integer
        iRowCount = Me.gridTE.Items.Count
        If iRowCount > 0 And Me.gridTE.SelectedIndex < (iRowCount - 1) Then
            ' From no selection, the first row is selected and then its box is cleared. In the
            ' other branch the box of the row being left is cleared before the index advances.
            If Me.gridTE.SelectedIndex = -1 Then
                Me.gridTE.SelectedIndex = 0
                CType(Me.gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = False
            Else
                CType(Me.gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = False
                Me.gridTE.SelectedIndex = Me.gridTE.SelectedIndex + 1
            End If
            FillTimeEntryDetails()
        Else
            Me.cmdNext.Enabled = False
            Me.lnkNext.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Validates and saves the entry shown in the edit panel, then refreshes the grid and returns
    ''' to edit mode on the same row. An empty entry ID exits without any message.
    ''' </summary>
    Private Sub fp_cmdUpdateClick(ByVal sender As Object)
        If txtTEID.Text.Trim.Equals(String.Empty) Then
            Exit Sub
        Else
            ' When DCAA compliance is on, a user may update only entries whose employee ID matches
            ' their own login. The ID comes from txtEmpProj when view-by is not index 1 and from
            ' txtEmpProj2 when it is.
            If ViewState("DCAA_Compliant") = True Then
                If Me.cmbViewBy.SelectedIndex <> 1 Then
                    If Session("gs_UserID") <> txtEmpProj.Text.Trim Then
                        If ViewState("DCAA_Compliant") = True Then
                            Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot update time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "alert")
                        End If
                        Exit Sub
                    End If
                ElseIf Me.cmbViewBy.SelectedIndex = 1 Then
                    If Session("gs_UserID") <> txtEmpProj2.Text.Trim Then
                        If ViewState("DCAA_Compliant") = True Then
                            Alert.Show("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot update time entry with this " & Session("gs_Employee_CusLabels_0") & " ID.", "alert")
                        End If
                        Exit Sub
                    End If
                End If
            End If
            '----Check ZeroHourEntry Allow or Not------
            Dim iZeroHourEntryAllow As Boolean = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
            Dim lsStartTimeHours As Double
            ' Only one of the two hours boxes may be shown. The hidden one is copied from the
            ' visible one so that the empty and numeric checks below test the same value.
            If txtaHours.Visible = False Then
                txtaHours.Text = txtTEHours.Text
            End If
            If txtTEHours.Visible = False Then
                txtTEHours.Text = txtaHours.Text
            End If
            ' Employee, project and activity are all required. Any one of them being blank stops
            ' the save with a client-side alert.
            If txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) Or txtActivity.Text.Trim.Equals(String.Empty) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
                Exit Sub
            ElseIf txtaHours.Text.Trim.Length <= 0 Or txtTEHours.Text.Trim.Length <= 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
                Exit Sub
            Else

                If txtaHours.Text.Trim <> "" Then
                    If Not IsNumeric(txtaHours.Text.Trim) Or Not IsNumeric(txtTEHours.Text.Trim) Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Please enter valid hours.'); </script>")
                        Exit Sub
                    End If
                    lsStartTimeHours = CType(txtaHours.Text.Trim, Double)
                End If

                ' When zero hours are allowed, the entry is saved whatever the hours value.
                ' Otherwise 0 hours is refused before any save and Save is disabled. A failed
                ' updateTimeEntry jumps to AfterUpdate, so the grid is still refreshed but Save
                ' stays enabled.
                If iZeroHourEntryAllow = True Then
                    If updateTimeEntry() = False Then GoTo AfterUpdate
                    ' After a successful save, Save is disabled unless the session is in add-new
                    ' mode.
                    If Session("RBAddNewModeTE") <> True Then
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                    End If
                Else
                    If lsStartTimeHours = 0 Then
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                        Alert.Show("Zero Hour Time Entry is not allowed.", "alert")
                        Exit Sub
                    Else
                        If updateTimeEntry() = False Then GoTo AfterUpdate
                        If Session("RBAddNewModeTE") <> True Then
                            cmdSave.Enabled = False
                            lnkSave.Enabled = False
                        End If
                    End If
                End If
AfterUpdate:
                ' Refreshes the grid at its current page and reselects the row recorded when edit
                ' mode was entered, checking its box. The stored index is cleared, and edit mode
                ' is re-entered, which records the selection again.
                fp_Refresh(Me.gridTE.CurrentPageIndex)
                If Not Me.gridTE.SelectedItem Is Nothing Then
                    Me.gridTE.SelectedIndex = ViewState("ReturnGridSelectedIndex")
                    CType(Me.gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = True
                    ViewState("ReturnGridSelectedIndex") = Nothing
                End If
                fp_HideEditPanel(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each print link passes a report path relative to Session("ReportsPath") to the shared print
    ''' routine.
    ''' </summary>
    Protected Sub lnkPrintSV1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV1.Click
        fp_PrintReport("TimeExpense\Weekview Timecard.rpt")
    End Sub
    Protected Sub lnkPrintSV3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV3.Click
        fp_PrintReport("Employee\Employee Time Card(bi-weekly).rpt")
    End Sub
    Protected Sub lnkPrintSV4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV4.Click
        fp_PrintReport("Employee\Employee Time Card(daily).rpt")
    End Sub
    Protected Sub lnkPrintSV5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV5.Click
        fp_PrintReport("Employee\Employee Time Records with Start and Stop Time.rpt")
    End Sub
    Protected Sub lnkPrintSV6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV6.Click
        fp_PrintReport("TimeExpense\Time Verification.rpt")
    End Sub
    Protected Sub lnkPrintSV7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV7.Click
        fp_PrintReport("TimeExpense\Time Verification(with memo).rpt")
    End Sub
    Protected Sub lnkPrintSV8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV8.Click
        fp_PrintReport("Project\project time records.rpt")
    End Sub
    Protected Sub lnkPrintSV9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV9.Click
        fp_PrintReport("Project\Project Time Records(by emp-activity).rpt")
    End Sub
    Protected Sub lnkPrintSV10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintSV10.Click
        fp_PrintReport("Project\Project Control Hours Comparison.rpt")
    End Sub
    ''' <summary>
    ''' Builds a Crystal Reports record selection formula from the screen's filters, stores it in
    ''' the session and asks gp_PrintReportNET to prepare the report. On success it opens the report
    ''' viewer in a popup window. An empty report path does nothing.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        '---- In this function,we will print the grid result's
        Dim sPrintStartDate As String
        Dim sPrintEndDate As String
        Dim pvReportFile As String
        '---- Variable for calling the print report function
        Dim lsSelectFormula As String = ""
        Dim ldMonthStart As String
        ldMonthStart = mdlGProc.gf_ConvertDateToString(Me.ddDay.SelectedValue, Me.ddMonth.SelectedValue, Me.ddYear.SelectedValue)
        sPrintStartDate = ""
        sPrintEndDate = ""
        Dim liNO_OF_COPIES As Short = 0
        Dim arrSelFlds As String() = Nothing
        Dim arrTotFlds As String() = Nothing
        Dim lsReportSubTitle As String = ""
        Dim lsSQLORDERBY As String = "{?PARAM"
        Dim sMsg As String = ""
        '----------------------------------------------------------
        If ls_report <> "" Then
            ' When the page was opened from invoice details with an InvoiceNo query value, the
            ' report is filtered to the single transaction looked up for that invoice and project.
            ' Otherwise it is filtered to the date range of the selected period. Quotes in the SQL
            ' values are doubled before the query runs.
            If ViewState("CalledFromInvoiceDetails") = True AndAlso Request.QueryString("InvoiceNo") <> "" Then
                Dim sSql As String = "SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum='" & Replace(Request.QueryString("InvoiceNo"), "'", "''") & "' AND ProjectID='" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' AND PayID IS NULL;"
                Dim sTransactionID As String = mdlGProc.gf_ExecuteQueryScalar(sSql, CType(Session("cnGlobal"), OleDbConnection))
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ' For the JET data provider the transaction ID is wrapped in braces before it
                    ' goes into the formula.
                    sTransactionID = "{" & sTransactionID & "}"
                End If
                lsSelectFormula = "(({TimeEntry.TransactionID}='" & fp_FormulaString(sTransactionID) & "') "
            Else
                Call GetDateFilter(Me.cmbPeriod.SelectedItem.Text, CType(ldMonthStart, Date), True, sPrintStartDate, sPrintEndDate)
                ' Each bound is written as a Crystal Date(year, month, day) call built from the
                ' parsed start and end strings. The opening "((" is closed only by the employee or
                ' project clause below, so the two parts must always be joined.
                lsSelectFormula = "(({TimeEntry.TEDate} >= Date(" & CDate(sPrintStartDate).Year & ", " & CDate(sPrintStartDate).Month & ", " & CDate(sPrintStartDate).Day & ")" & " AND {TimeEntry.TEDate} <= Date(" & CDate(sPrintEndDate).Year & ", " & CDate(sPrintEndDate).Month & ", " & CDate(sPrintEndDate).Day & "))"
            End If
            Dim lsEmpProj As String = fp_FormulaString(txtEmpProj.Text.Trim)
            ' A range whose lower and upper bounds are the same value matches exactly that value.
            ' View-by index 0 or 2 filters by employee. Otherwise the filter is by project, and
            ' when giTERUDNUrTEs is False it is further limited to the current user's own employee
            ' ID.
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                lsSelectFormula = lsSelectFormula & " AND ({TimeEntry.EmployeeID} >= '" & lsEmpProj & "' AND {TimeEntry.EmployeeID} <= '" & lsEmpProj & "'))"
            ElseIf Session("giTERUDNUrTEs") = True Then
                lsSelectFormula = lsSelectFormula & " AND ({TimeEntry.ProjectID} >= '" & lsEmpProj & "' AND {TimeEntry.ProjectID} <= '" & lsEmpProj & "'))"
            Else
                Dim lsUserID As String = fp_FormulaString(Convert.ToString(Session("gs_UserID")))
                lsSelectFormula += " AND (({TimeEntry.ProjectID} >= '" & lsEmpProj & "' AND {TimeEntry.ProjectID} <= '" & lsEmpProj & "' ) AND ({TimeEntry.EmployeeID} >= '" & lsUserID & "' AND {TimeEntry.EmployeeID} <= '" & lsUserID & "')))"
            End If
            '----Pass the remaining filter to the report----
            If lsSelectFormula <> "" Then
                ' Both branches above set the formula, so it is never empty at this point and is
                ' always stored in the session.
                Session("ls_SelFormula") = lsSelectFormula
            End If
            Try
                ' The popup window name is the report file name with spaces, parentheses, hyphens,
                ' commas, ampersands and plus signs removed. Example: "Employee Time
                ' Card(bi-weekly)" becomes "EmployeeTimeCardbiweekly".
                pvReportFile = Session("ReportsPath") & "\" & ls_report
                Dim lsReportFileName As String = System.IO.Path.GetFileNameWithoutExtension(pvReportFile)
                Dim lsReportWindowName As String = ""
                lsReportWindowName = lsReportFileName
                lsReportWindowName = Replace(lsReportWindowName, " ", "")
                lsReportWindowName = Replace(lsReportWindowName, "(", "")
                lsReportWindowName = Replace(lsReportWindowName, ")", "")
                lsReportWindowName = Replace(lsReportWindowName, "-", "")
                lsReportWindowName = Replace(lsReportWindowName, ",", "")
                lsReportWindowName = Replace(lsReportWindowName, "-", "")
                lsReportWindowName = Replace(lsReportWindowName, "&", "")
                lsReportWindowName = Replace(lsReportWindowName, "+", "")
                sMsg = mdlReports.gp_PrintReportNET("PV", pvReportFile, lsSelectFormula, liNO_OF_COPIES, arrSelFlds, arrTotFlds, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")
                ' An empty message means the report is ready and the viewer window opens. The text
                ' "False" shows nothing. Any other text is shown as an alert.
                If sMsg <> "" Then
                    If sMsg <> "False" Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('" & sMsg & "' ); </script>")
                    End If
                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & lsReportWindowName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
                End If
            Catch ex As Exception
                ' Exceptions from building the path or preparing the report go to the shared
                ' handler, so the popup is not opened.
                mdlGProc.gp_ExceptionHandler(ex)
            End Try
            ' This runs after every print attempt with a report path, whether it succeeded or
            ' failed.
            Session("gs_TC1FocusID") = "DoNotFocus"
        End If
    End Sub
    ''' <summary>
    ''' Doubles single quotes so a value can sit inside a quoted Crystal formula string: a'b becomes
    ''' a''b. Nothing becomes an empty string, so the built formula never contains a null.
    ''' </summary>
    Private Function fp_FormulaString(ByVal pValue As String) As String
        If pValue Is Nothing Then Return ""
        Return pValue.Replace("'", "''")
    End Function
    ''' <summary>
    ''' The footer is adjusted at PreRender, after any rebinding during the postback, so it acts on
    ''' the rows that will be rendered.
    ''' </summary>
    Private Sub gridTE_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTE.PreRender
        mdlGProc.gp_SpanDataGridFooter(gridTE)
    End Sub

End Class
