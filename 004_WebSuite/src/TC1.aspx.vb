' Drives a time-card page that submits checked grid rows for approval, saves one time entry,
' switches buttons between new, saved and locked states, and looks up minimum hours from a fee
' schedule. Each image button and its matching link call the same private method, so both controls
' act alike. Submission copies the checked TEIDs into Session and works out which approver role
' the entries go to. It then either redirects to a submit form or writes approval fields back
' through an adapter built on its own query. Session and ViewState carry the user, connection,
' settings and page flags between postbacks.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the control that started the last new-entry request; fp_New sets it to its sender,
    ''' which is Nothing when a save calls it.
    ''' </summary>
    Dim _RequestingControl As Object

    ''' <summary>
    ''' Submits the checked time entries for approval. The target role comes from the employee's
    ''' SubmitTo code, or from SubmitForm.aspx when no code applies. Each matching row's approval
    ''' status, approver and LastUpdated are changed in memory, then saved in one adapter update.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Dim di_row As DataRow()
        Dim di_ValidDataSet As DataSet
        Dim dg_item As DataGridItem
        Dim cb_Sel As CheckBox
        Dim sSQL, sSubmitEmp As String
        Dim sSubmitToList, s_SubmitToEM As String
        Dim a_SubmitTEIDs() As String
        Dim iCount As Integer
        Dim da As OleDbDataAdapter
        Dim cmdbuilders As OleDbCommandBuilder
        Dim sFinalMessage As String
        Dim sEMUsers As String
        Dim sFilters() As String

        ' Stops the page from keeping its scroll position after a submit.
        MaintainScrollPositionOnPostBack = False
        If gridTE.Items.Count = 0 Then Exit Sub

        ' Clears any earlier selection so an early exit leaves no stale TEIDs or filter flag in
        ' Session.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        iCount = 0
        ' Sizes the array for the worst case of every row checked, then trims it to the checked
        ' count below.
        ReDim a_SubmitTEIDs(gridTE.Items.Count - 1)
        For Each dg_item In gridTE.Items
            ' The selection checkbox is the second control in cell 1, and cell 2 holds the row's
            ' TEID.
            cb_Sel = dg_item.Cells(1).Controls(1)
            If cb_Sel.Checked = True Then
                a_SubmitTEIDs(iCount) = dg_item.Cells(2).Text
                iCount = iCount + 1
            End If
        Next
        ' With nothing checked, iCount is 0 and this becomes ReDim Preserve a(-1), a zero-length
        ' array, so the Length test below shows the alert.
        ReDim Preserve a_SubmitTEIDs(iCount - 1)

        If a_SubmitTEIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('None of the time records have been selected.'); </script>")
            Exit Sub
        Else
            Session.Add("SubmitTEIDs", a_SubmitTEIDs)
            Session.Add("SubmitFilterOn", chkFilters.Checked)
            Session.Add("AJAX", True)
            fp_SaveDisplaySettings()
        End If

        sSubmitEmp = ""
        ' View-by choices 0 and 2 read the employee from txtEmpProj and choice 1 reads it from
        ' txtEmpProj2; any other choice leaves sSubmitEmp empty.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            sSubmitEmp = txtEmpProj.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            sSubmitEmp = txtEmpProj2.Text
        End If

        sSubmitToList = ""
        ' When submit options are not shown, the employee's stored SubmitTo code picks the role:
        ' "1" gives CM, "2" gives PM and "3" gives EM. Any other code leaves the list empty.
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then
            sSubmitToList = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(sSubmitEmp, "'", "''") & "';", Session("cnGlobal"))
            If sSubmitToList <> "" Then
                Select Case sSubmitToList
                    Case "1"
                        sSubmitToList = "CM"
                    Case "2"
                        sSubmitToList = "PM"
                    Case "3"
                        sSubmitToList = "EM"
                    Case Else
                        sSubmitToList = ""
                End Select
            End If
        End If


        ' An empty target means the user must choose one on SubmitForm.aspx. Response.Redirect
        ' ends this response, so nothing below runs in that case.
        If sSubmitToList = "" Then
            ' The raw SubmitTo code is kept for the submit form only when the view-by value
            ' differs from the project label in Session.
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(sSubmitEmp, "'", "''") & "';", Session("cnGlobal"))
            End If

            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case sSubmitToList
                Case "CM"
                    sSubmitToList = "CM"
                Case "PM"
                    sSubmitToList = "PM"
                Case "EM"
                    sSubmitToList = "EM"
            End Select
        End If

        sFilters = Session("SubmitTEIDs")
        di_ValidDataSet = New DataSet

        ' Loads candidate time entries using the WHERE clause kept in Session("TCSV_Where"). Each
        ' checked TEID is then matched in memory against these rows.
        sSQL = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "
        sSQL = sSQL + Session("TCSV_Where")

        da = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        ' The command builder makes the UPDATE command that da.Update uses below from this SELECT.
        cmdbuilders = New OleDbCommandBuilder(da)
        ' Constraints are off so the partial column list can load without key or schema checks
        ' failing.
        di_ValidDataSet.EnforceConstraints = False
        da.Fill(di_ValidDataSet, "dataTE")

        sFinalMessage = "Selected entries were successfully Submitted for Approval"
        sEMUsers = ""

        For Each sSubmitTEID In sFilters
            ' A Nothing entry changes the final message instead of being processed.
            If Not sSubmitTEID Is Nothing Then
                ' Only the first row matching the TEID is updated; a TEID not in the loaded rows
                ' is silently passed over.
                di_row = di_ValidDataSet.Tables("dataTE").Select("TEID='" & sSubmitTEID.ToString & "'")
                If di_row.Length > 0 Then

                    If Not di_row Is Nothing AndAlso di_row.Length > 0 Then
                        ' Workflow processing gets the row before its approval fields are changed
                        ' below.
                        gp_ProcessWorkFlow(Nothing, di_row(0), "TimeEntry", sSubmitToList, Nothing)
                    End If

                    di_row(0).BeginEdit()
                    s_SubmitToEM = ""
                    ' CM sends the entry to the client's employee and falls back to the project's
                    ' employee when that is blank.
                    If sSubmitToList = "CM" Then
                        s_SubmitToEM = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project " &
                            "LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(CType(di_row(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        If s_SubmitToEM.Trim = "" Then
                            s_SubmitToEM = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project " &
                            "WHERE Project.ProjectID ='" & Replace(Trim(CType(di_row(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    If sSubmitToList = "PM" Then
                        s_SubmitToEM = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project " &
                            "WHERE Project.ProjectID ='" & Replace(Trim(CType(di_row(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                    End If
                    ' EM sends the entry to the current user's manager. The project's employee is
                    ' used instead when the user is SUPERVISOR or has no manager.
                    If sSubmitToList = "EM" Then
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            s_SubmitToEM = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal"))
                        End If
                        If s_SubmitToEM.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            s_SubmitToEM = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project " &
                            "WHERE Project.ProjectID ='" & Replace(Trim(CType(di_row(0)("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If

                    ' Status moves from null, 0 or 4 to 1 with the new approver. A row at 1 moves
                    ' to 3 only when the approver changes: with ApprovedBy "A" and a new approver
                    ' "B", it becomes 3 and "B". Any other status keeps its approver.
                    If IsDBNull(di_row(0)("ApprovalStatus")) Then
                        di_row(0)("ApprovalStatus") = 1
                        di_row(0)("ApprovedBy") = s_SubmitToEM
                    Else
                        If di_row(0)("ApprovalStatus") = 0 Then
                            di_row(0)("ApprovalStatus") = 1
                            di_row(0)("ApprovedBy") = s_SubmitToEM
                        ElseIf di_row(0)("ApprovalStatus") = 1 Then
                            If s_SubmitToEM <> di_row(0)("ApprovedBy") Then
                                di_row(0)("ApprovalStatus") = 3
                                di_row(0)("ApprovedBy") = s_SubmitToEM
                            End If
                        ElseIf di_row(0)("ApprovalStatus") = 4 Then
                            di_row(0)("ApprovalStatus") = 1
                            di_row(0)("ApprovedBy") = s_SubmitToEM
                        End If
                    End If

                    ' LastUpdated is stored in UTC, converted from the server's local time, for
                    ' every matched row whatever its status.
                    di_row(0)("LastUpdated") = CType(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), DateTime)
                    di_row(0).EndEdit()
                End If
            Else
                sFinalMessage = "Some of the Entries were skipped because they were already Approved"
            End If
        Next

        ' Sends only the modified rows, so rows that were loaded but not checked are not written.
        If di_ValidDataSet.HasChanges(DataRowState.Modified) Then
            da.Update(di_ValidDataSet.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If

        di_row = Nothing
    End Sub


    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdWorkFlow As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkWorkFlow As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAttachFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents ImgCover As System.Web.UI.WebControls.Image
    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnIsLocked As System.Web.UI.WebControls.HiddenField

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_cmdUpdateClick(sender)
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_CallRefresh()
    End Sub

    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_CallRefresh()
    End Sub

    Private Sub fp_CallRefresh()
        If txtEmpProj.Text = String.Empty Then Exit Sub

        fp_Refresh(0)
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_cmdUpdateClick(sender)
    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' Resets to the first page before changing the page size, so the current page index cannot
        ' point past the new last page.
        gridTE.CurrentPageIndex = 0
        gridTE.PageSize = CInt(ddRows.SelectedValue)
        BindGrid(gridTE, dt)
        ' Grid columns 7 and 8 follow the visibility of txtaHours and txtTEHours, so the grid
        ' shows the same hour fields as the edit panel.
        If txtaHours.Visible = False Then
            gridTE.Columns.Item(7).Visible = False
        Else
            gridTE.Columns.Item(7).Visible = True
        End If
        If txtTEHours.Visible = False Then
            gridTE.Columns.Item(8).Visible = False
        Else
            gridTE.Columns.Item(8).Visible = True
        End If
        fp_Refresh(0)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' When opened from invoice details, the window closes itself and asks its opener to
        ' refresh; the flag is cleared so a later close goes home instead.
        If ViewState("CalledFromInvoiceDetails") = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            ViewState("CalledFromInvoiceDetails") = Nothing
        Else
            fp_NavigateToHome()
        End If
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If ViewState("CalledFromInvoiceDetails") = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            ViewState("CalledFromInvoiceDetails") = Nothing
        Else
            fp_NavigateToHome()
        End If
    End Sub

    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_New(sender)
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_New(sender)
    End Sub

    ''' <summary>
    ''' Resets the page for a new time entry. It clears the Session keys from the last entry and
    ''' edit focus, unlocks and shows the edit panel, and hides attachment and workflow buttons
    ''' until the entry is saved.
    ''' </summary>
    Private Sub fp_New(ByVal sender As Object)
        ' Sub perform new button Click

        _RequestingControl = sender
        Session("NewEntry") = True
        Session("TC1_AJAX_LinkFileGuid") = Nothing
        Session("gs_TC1FocusID") = ""
        Session("LastAjaxSenderID") = Nothing
        Session("LastAjaxEmployeeID") = Nothing
        Session("LastAjaxProjectID") = Nothing
        Session("LastAjaxFilterOn") = Nothing
        Session("LastAjaxActivityID") = Nothing

        fp_LockForEdit(False)
        fp_HideEditPanel(False)
        fp_NewTE()
        txtTEMemo.Enabled = True
        pnlViewBy.Enabled = True
        lstcmbEmp1.Visible = True
        lnkAttachFiles.Visible = False
        cmdAttachFiles.Visible = False
        lnkWorkFlow.Visible = False
        cmdWorkFlow.Visible = False
        fp_PopulateClassification()
        ' Assigning False to the hidden field stores the text "False" for the client side.
        hdnIsLocked.Value = False
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveClick()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveClick()
    End Sub

    Private Sub fp_SaveClick()
        ' Under DCAA compliance or self-editing only, a user may save only their own entry. The ID
        ' compared is txtEmpProj2 for view-by 1 and txtEmpProj otherwise. The alert appears only
        ' for DCAA; self-editing only exits silently.
        If ViewState("DCAA_Compliant") = True OrElse Session("giTE_SelfEditingOnly") = True Then
            If cmbViewBy.SelectedIndex <> 1 AndAlso Session("gs_UserID") <> txtEmpProj.Text.Trim Then
                If ViewState("DCAA_Compliant") = True Then
                    Alert.Show(("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save time entry with this " & Session("gs_Employee_CusLabels_0") & " ID."), "alert")
                End If

                Exit Sub
            ElseIf cmbViewBy.SelectedIndex = 1 AndAlso Session("gs_UserID") <> txtEmpProj2.Text.Trim Then
                If ViewState("DCAA_Compliant") = True Then
                    Alert.Show(("DCAA Compliant setting is enabled in 'Global Setting' screen. You cannot save time entry with this " & Session("gs_Employee_CusLabels_0") & " ID."), "alert")
                End If

                Exit Sub
            End If
        End If

        Dim bSave As Boolean

        bSave = fp_Save()

        ' Save buttons are disabled first and turned back on only when the save failed, so a
        ' successful save cannot be sent twice.
        cmdSave.Enabled = False
        lnkSave.Enabled = False

        ' After a failed save, Save, Print and Cancel stay usable while Update and Delete are off.
        If bSave = False Then
            cmdSave.Enabled = True
            lnkSave.Enabled = True

            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdPrint.Enabled = True
            lnkPrint.Enabled = True

            cmdDelete.Enabled = False
            lnkDelete.Enabled = False

            cmdCancelAll.Enabled = True
            lnkCancelAll.Enabled = True
        Else
            ' In add-new mode a successful save goes straight to a blank entry; otherwise the
            ' saved entry is covered and only Update and New stay active.
            If Session("RBAddNewModeTE") = True Then
                fp_New(Nothing)
            Else
                ImgCover.Visible = True
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
                lnkUpdate.Enabled = True
                cmdUpdate.Enabled = True
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                cmdNew.Enabled = True
                lnkNew.Enabled = True
            End If

            ' A disabled Delete link can still post back on click, so its client click is made to
            ' return false.
            If cmdDelete.Enabled = False Then
                lnkDelete.Attributes.Add("onclick", "javascript:return false;")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates and saves the current entry and returns True only when saveTimeEntry succeeds.
    ''' After success it either starts a new entry or shows the attachment and workflow buttons.
    ''' </summary>
    Private Function fp_Save() As Boolean
        ' Resets the hidden buffer state to "0" before any check runs, so it is reset even when
        ' validation fails.
        txtBufferState.Value = "0"

        ' Activity and both employee/project boxes must be filled; any blank one stops the save,
        ' re-enables Save and raises a browser alert.
        If (txtActivity.Text.Trim.Equals(String.Empty) Or txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty)) Then
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            fp_Save = False
            Exit Function
        End If

        'Check required Custom fields 
        With txtOther1
            ' The three custom text boxes are paired by index with their activity type settings
            ' from Session for validation.
            Dim arr(2) As TextBox
            arr(0) = txtOther1
            arr(1) = txtOther2
            arr(2) = txtOther3
            Dim arrtxt(2) As String
            arrtxt(0) = Session("Other1TypeAct").ToString
            arrtxt(1) = Session("Other2TypeAct").ToString
            arrtxt(2) = Session("Other3TypeAct").ToString
            ' A failed custom-field check moves focus to the first custom field. The save
            ' does not continue.
            If Not fp_ValidateActivity_CustomFields(arr, arrtxt) Then
                txtOther1.Focus()
                fp_Save = False
                Exit Function
            End If
        End With

        ' When only one hours box is visible, the hidden one is copied from it so both hold the
        ' same value when saved.
        If txtaHours.Visible = False Then
            txtaHours.Text = txtTEHours.Text
        End If

        If txtTEHours.Visible = False Then
            txtTEHours.Text = txtaHours.Text
        End If

        Dim bFRMTIMECARD_ALLOW_ZEROHOUR_ENTRY As Boolean
        ' Reads the zero-hour entry setting with "0" as its default. Either value of the setting
        ' leads to the same save and button steps below.
        bFRMTIMECARD_ALLOW_ZEROHOUR_ENTRY = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")

        If bFRMTIMECARD_ALLOW_ZEROHOUR_ENTRY = True Then
            If saveTimeEntry() = False Then
                Return False
            Else
                If Session("RBAddNewModeTE") = True Then
                    fp_New(Nothing)
                Else
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                    lnkAttachFiles.Visible = True
                    cmdAttachFiles.Visible = True
                    lnkWorkFlow.Visible = True
                    cmdWorkFlow.Visible = True
                End If

                Return True
            End If
        Else
            If saveTimeEntry() = False Then
                Return False
            Else
                If Session("RBAddNewModeTE") = True Then
                    fp_New(Nothing)
                Else
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                    lnkAttachFiles.Visible = True
                    cmdAttachFiles.Visible = True
                    lnkWorkFlow.Visible = True
                    cmdWorkFlow.Visible = True
                End If

                Return True
            End If
        End If
    End Function


    ''' <summary>
    ''' Purpose: This function searches for a Min Hours value in the FeeScheduleDetail Table
    ''' given a FSID, EmpID, EmployeeGroup, ActID, and Activity Group.
    ''' </summary>
    ''' <param name="pFSID">String. The Fee Schedule ID used to search FeeScheduleDetail Table.</param>
    ''' <param name="pEmpID">String. The Employee ID used to search FeeScheduleDetail Table.</param>
    ''' <param name="pEmpGroup">String. The Employee Group used to search FeeScheduleDetail Table.</param>
    ''' <param name="pActID">String. The Activity ID used to search FeeScheduleDetail Table.</param>
    ''' <param name="pActivityGroup">String. The Activity Group ID used to search FeeScheduleDetail Table.</param>
    ''' <returns>String</returns>
    ''' <remarks>The string will return the matched Min Hours value. Otherwise, returns  an empty string.</remarks>
    Public Function ff_SearchFeeSchedMinHours(ByVal pFSID As String, ByVal pEmpID As String, ByVal pEmpGroup As String,
        ByVal pActID As String, ByVal pActivityGroup As String) As String

        Dim s_SQLFeeSchedDetail As String = ""
        Dim i_RowIndex As Integer = 0
        Dim s_FindExpression As String = ""
        Dim s_Return As String
        Dim dv_FeeSchedDetail As DataView

        ' Appending "" turns a Nothing argument into an empty string, so the empty-string tests
        ' below cover both cases.
        pFSID = pFSID & ""
        pEmpID = pEmpID & ""
        pEmpGroup = pEmpGroup & ""
        pActID = pActID & ""
        pActivityGroup = pActivityGroup & ""

        s_Return = ""                           'Initialize the Return value
        dv_FeeSchedDetail = Nothing             'DataView ReInitialize

        'Retrieve the FeeScheduleDetail/EmployeeGroupDetail/ActivityGroupDetail Info
        If pFSID <> "" Then
            ' The first half of the UNION adds each employee in the row's employee group as
            ' EGEmployeeID, and the second half adds each activity in its activity group as
            ' AGActivityID. A filter can then match either a direct ID or a group member.
            s_SQLFeeSchedDetail = "SELECT FeeScheduleDetail.FSID, FeeScheduleDetail.ActivityID, FeeScheduleDetail.FSBillRate, " &
                "FeeScheduleDetail.FSOTMulti, FeeScheduleDetail.EmployeeID, FeeScheduleDetail.FSDirectMulti, " &
                "FeeScheduleDetail.EGID, FeeScheduleDetail.AGID, FeeScheduleDetail.FSBRMarkup, FeeScheduleDetail.FSCostRate, " &
                "FeeScheduleDetail.FSMinHours, EmployeeGroupDetail.EmployeeID AS EGEmployeeID, " &
                "NULL as AGActivityID " & "FROM FeeScheduleDetail LEFT JOIN EmployeeGroupDetail ON " &
                "FeeScheduleDetail.EGID = EmployeeGroupDetail.EGID " & "WHERE (((FeeScheduleDetail.FSID)='" & Replace(pFSID, "'", "''") & "'))"

            s_SQLFeeSchedDetail = s_SQLFeeSchedDetail & " UNION "
            s_SQLFeeSchedDetail = s_SQLFeeSchedDetail & "SELECT FeeScheduleDetail.FSID, FeeScheduleDetail.ActivityID, FeeScheduleDetail.FSBillRate, " &
                "FeeScheduleDetail.FSOTMulti, FeeScheduleDetail.EmployeeID, FeeScheduleDetail.FSDirectMulti, " &
                "FeeScheduleDetail.EGID, FeeScheduleDetail.AGID, FeeScheduleDetail.FSBRMarkup, FeeScheduleDetail.FSCostRate, " &
                "FeeScheduleDetail.FSMinHours, NULL as EGEmployeeID, " &
                "ActivityGroupDetail.ActivityID AS AGActivityID " & "FROM FeeScheduleDetail LEFT JOIN ActivityGroupDetail ON " &
                "FeeScheduleDetail.AGID = ActivityGroupDetail.AGID " & "WHERE (((FeeScheduleDetail.FSID)='" & Replace(pFSID, "'", "''") & "'));"

            'THe Min Hour was generating from the FeeScheduleHeader's MinBillableAmount field with Employee and Group found
            'w/i the timeentry table
            'THE NEW SOLUTION IS TO get the minhour from FeeScheduleDetail.

            dt = gf_GetDataTable2(Session("cnGlobal"), s_SQLFeeSchedDetail)
            ' Assigns the page's dt field, so this lookup replaces whatever table dt held before.
            dv_FeeSchedDetail = New DataView(dt)
        End If

        'Setup to search the FeeSchedule Detail/EmployeeGroupDetail/ActivityGroupDetail Info for a matching Min Hours value
        s_FindExpression = "FSID = " & "'" & Replace(Trim(pFSID), "'", "''") & "'"
        'EMP ID
        If pEmpID <> "" Then
            s_FindExpression = s_FindExpression & " AND " & "((EmployeeID = " & "'" & Replace(Trim(pEmpID), "'", "''") & "')" &
                " OR (EGEmployeeID = " & "'" & Replace(Trim(pEmpID), "'", "''") & "'))"
        End If

        'EMP GROUP ID
        If pEmpGroup <> "" Then
            s_FindExpression = s_FindExpression & " AND " & "EGID = " & "'" & Replace(Trim(pEmpGroup), "'", "''") & "'"
        End If

        'ACT ID
        If pActID <> "" Then
            s_FindExpression = s_FindExpression & " AND " & "((ActivityID = " & "'" & Replace(Trim(pActID), "'", "''") & "')" &
                " OR (AGActivityID = " & "'" & Replace(Trim(pActID), "'", "''") & "'))"
        End If

        'ACT GROUP ID
        If pActivityGroup <> "" Then
            s_FindExpression = s_FindExpression & " AND " & "AGID = " & "'" & Replace(Trim(pActivityGroup), "'", "''") & "'"
        End If

        ' With no FSID no table was loaded, so the result is an empty string.
        If dv_FeeSchedDetail Is Nothing Then Return s_Return

        dv_FeeSchedDetail.RowFilter = s_FindExpression


        If dv_FeeSchedDetail.Count > 0 Then
            ' Every filtered row has the same FSID, so Find returns one of the matching rows. When
            ' several match, which row's FSMinHours is returned is not fixed by the filter.
            dv_FeeSchedDetail.Sort = "FSID"
            i_RowIndex = dv_FeeSchedDetail.Find(Trim(pFSID))

            If i_RowIndex >= 0 Then
                ' Appending "" turns a DBNull FSMinHours into an empty string.
                s_Return = dv_FeeSchedDetail.Item(i_RowIndex).Item("FSMinHours") & ""
            Else
                s_Return = ""
            End If
        Else
            s_Return = ""
        End If

        Return s_Return
    End Function

End Class
