' Handles the simple time card's submit, close and navigation events, and saves and restores the
' user's view between visits. Submitting gathers the saved entry IDs from the seven TEID columns
' of f_dtNew. It then either redirects to SubmitForm.aspx so an approver can be chosen, or, when
' the employee has a default approver type, sets the approval status and approver on each
' TimeEntry row and writes the changes back. The view, employee text, date indexes and check boxes
' are stored as one " .| "-separated per-user setting by fp_SaveDisplaySettings and read back by
' position in fp_GetLastUserInfo. Changing the employee text rebuilds the project lookup tables in
' Session through obj_GetDataTable, using the flags set by fp_GetTimeCardUserSecurity; changing
' the view clears those tables.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Collections.Generic

Imports System.Web
Imports System.Web.Configuration
Imports System.Data.Common
Imports System.Linq

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    'class level AJAX object

    'Change for Veterans Day

    '*******************************
    Private Sub fp_SubmitAll()

        ' Scroll restore is off for the submit; only the path that updates rows in place sets it
        ' back to True at the end.
        MaintainScrollPositionOnPostBack = False

        Dim l_intRow As Integer
        Dim l_intCol As Integer
        Dim l_intSaveCount As Integer

        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        ' Sized to one ID per grid row to start; the loop below grows it when the rows hold more
        ' saved entries than that.
        Dim l_strSubmitTEIDs(f_dtNew.Rows.Count - 1) As String


        For l_intRow = 0 To f_dtNew.Rows.Count - 1

            Dim l_drNewRow As DataRow       'Row wise
            l_drNewRow = f_dtNew.Rows(l_intRow)

            'New Row
            For l_intCol = 0 To 6

                ' Columns TEID0 to TEID6 hold a saved entry ID for each day of the row; a null or
                ' empty cell has no saved entry and is skipped.
                If IsDBNull(l_drNewRow("TEID" & l_intCol)) = False Then
                    If l_drNewRow("TEID" & l_intCol) <> "" Then

                        ' Grows the array one slot at a time once the count passes the initial
                        ' size. Example: 2 rows give slots 0 and 1; the third ID arrives with
                        ' count 2, which is above 1, so the array is resized to index 2.
                        If l_intSaveCount > f_dtNew.Rows.Count - 1 Then
                            ReDim Preserve l_strSubmitTEIDs(l_intSaveCount)
                        End If
                        l_strSubmitTEIDs(l_intSaveCount) = l_drNewRow("TEID" & l_intCol) & ""
                        l_intSaveCount = l_intSaveCount + 1

                    End If
                End If

            Next

        Next

        ' Resizing to index l_intSaveCount leaves one slot after the last ID holding Nothing,
        ' which the update loop below tests for before using an ID.
        ReDim Preserve l_strSubmitTEIDs(l_intSaveCount)
        ' With no saved IDs an alert is shown and both Session keys cleared above stay Nothing.
        If l_intSaveCount < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> alert('There are no saved time entries on this sheet.'); </script>")
            Exit Sub
        End If

        ' The in-place update below reads the IDs back from this key rather than from the local
        ' array.
        Session.Add("SubmitTEIDs", l_strSubmitTEIDs)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("SIMPLETE", True)

        ' Saved before the possible redirect, so fp_GetLastUserInfo can restore the view, employee
        ' and date when the page opens again.
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False

        ' When the view is not the project one, the selected employee's SubmitTo code is kept in
        ' Session; quotes in the text are doubled for the SQL literal.
        If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
        End If


        Dim l_strEmployeeID As String = ""

        l_strEmployeeID = txtEmpProj.Text.Trim
        Dim p_strEmpManager As String = ""
        'The following code checks the value of gi_ShowSubmitOptionsWhenSubmittingTime
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then

            ' The employee's default approver type is used only when submit options are turned
            ' off: code "1" maps to CM, "2" to PM, "3" to EM, and any other code to blank.
            p_strEmpManager = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(l_strEmployeeID, "'", "''") & "';", Session("cnGlobal"))
            If p_strEmpManager <> "" Then
                Select Case p_strEmpManager
                    Case "1"
                        p_strEmpManager = "CM"
                    Case "2"
                        p_strEmpManager = "PM"
                    Case "3"
                        p_strEmpManager = "EM"
                    Case Else
                        p_strEmpManager = ""
                End Select
            End If
        End If


        'If there is no default manager set for the employee, or the option for showing the manager
        'selection was turned on in General Display options, then show the options and allow the
        'admin or the employee to choose the manager during time submittal.
        If p_strEmpManager = "" Then
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(l_strEmployeeID, "'", "''") & "';", Session("cnGlobal"))
            End If

            ' Response.Redirect without a second argument ends the response. So with a blank
            ' approver type, which includes every case where submit options are shown, nothing
            ' below runs.
            Response.Redirect("SubmitForm.aspx")

        Else
            'If p_strEmpManager is set, then set the approver type and approval ID for the time entries
            ' being submitted.  This is to avoid writing a new object for TimeEntry for the TimeTab.
            Select Case p_strEmpManager
                Case "CM"
                    p_strEmpManager = "CM"
                Case "PM"
                    p_strEmpManager = "PM"
                Case "EM"
                    p_strEmpManager = "EM"

            End Select

        End If

        Dim l_strTEIDs(), l_strTEID As String

        ' The array read back here includes the trailing Nothing slot.
        l_strTEIDs = CType(Session("SubmitTEIDs"), String())

        Dim lds_EntryData As New DataSet    'Adding Dataset
        Dim l_strselectquery As String
        ' OleDbCommandBuilder builds the update command from this single-table select, so only the
        ' columns listed here can be written back; the rows are narrowed by the WHERE text in
        ' Session("TCST_Where").
        l_strselectquery = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "
        l_strselectquery += Session("TCST_Where")
        Dim lda_EntryAdapt As New OleDbDataAdapter(l_strselectquery, CType(Session("cnGlobal"), OleDbConnection))
        Dim lcmb_build As New OleDbCommandBuilder(lda_EntryAdapt)

        lds_EntryData.EnforceConstraints = False
        lda_EntryAdapt.Fill(lds_EntryData, "dataTE")

        Dim lstr_Message As String = "Selected entries were successfully Submitted for Approval"
        Dim l_strProcessDate As String = ""

        For Each l_strTEID In l_strTEIDs

            'get TimeEntry rows using TEID filter
            Dim l_drTE() As DataRow

            If l_strTEID IsNot Nothing Then
                ' Only the first row matching the TEID is used; an entry outside the TCST_Where
                ' filter is not in the table and is passed over.
                l_drTE = lds_EntryData.Tables("dataTE").Select("TEID='" & l_strTEID.ToString & "'")

                If l_drTE.Length > 0 Then
                    If l_drTE IsNot Nothing AndAlso l_drTE.Length > 0 Then
                        ' The workflow step receives the row before its status and approver are
                        ' changed below.
                        gp_ProcessWorkFlow(Nothing, l_drTE(0), "TimeEntry", p_strEmpManager)
                    End If


                    l_drTE(0).BeginEdit()

                    Dim l_strApprovalEmployeeID As String = ""
                    ' CM takes the employee linked to the project's client and falls back to the
                    ' project's employee when that is blank; PM takes the project's employee
                    ' directly.
                    If p_strEmpManager = "CM" Then
                        l_strApprovalEmployeeID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID" & _
                                                    " WHERE Project.ProjectID ='" & Replace(Trim(l_drTE(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))

                        'If client manager field is blank let's get the Project Emp Manager
                        If l_strApprovalEmployeeID.Trim() = "" Then
                            l_strApprovalEmployeeID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project" & _
                                                        " WHERE Project.ProjectID ='" & Replace(Trim(l_drTE(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    If p_strEmpManager = "PM" Then
                        l_strApprovalEmployeeID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project" & _
                                                    " WHERE Project.ProjectID ='" & Replace(Trim(l_drTE(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                    If p_strEmpManager = "EM" Then
                        ' EM uses the manager of the logged-in user, not of the employee shown.
                        ' The supervisor, or a user whose manager is blank, falls back to the
                        ' project's employee.
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            l_strApprovalEmployeeID = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee" & _
                                                     " WHERE EmployeeID='" & Replace(Session("gs_UserID"), "'", "''") & "';", Session("cnGlobal"))
                        End If

                        If l_strApprovalEmployeeID.Trim() = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            l_strApprovalEmployeeID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project" & _
                                                        " WHERE Project.ProjectID ='" & Replace(Trim(l_drTE(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If

                    ' Null, 0 and 4 become 1 with the new approver. Status 1 becomes 3 only when
                    ' the approver changes: ApprovedBy "A" with new approver "B" gives status 3
                    ' and ApprovedBy "B". Any other status keeps its status and approver.
                    If IsDBNull(l_drTE(0)("ApprovalStatus")) Then
                        l_drTE(0)("ApprovalStatus") = 1
                        l_drTE(0)("ApprovedBy") = l_strApprovalEmployeeID
                    ElseIf l_drTE(0)("ApprovalStatus") = 0 Then
                        l_drTE(0)("ApprovalStatus") = 1     'submitted for approval
                        l_drTE(0)("ApprovedBy") = l_strApprovalEmployeeID
                    ElseIf l_drTE(0)("ApprovalStatus") = 1 Then     'submitted but not approved
                        If l_strApprovalEmployeeID <> l_drTE(0)("ApprovedBy") Then          'Only the persons appear in the approval window
                            l_drTE(0)("ApprovalStatus") = 3
                            l_drTE(0)("ApprovedBy") = l_strApprovalEmployeeID
                        End If
                    ElseIf l_drTE(0)("ApprovalStatus") = 4 Then     'Rejected
                        l_drTE(0)("ApprovalStatus") = 1
                        l_drTE(0)("ApprovedBy") = l_strApprovalEmployeeID
                    End If
                    ' LastUpdated is set on every matched row, converted from server local time to
                    ' UTC, so each matched row counts as modified even when its status is
                    ' unchanged.
                    l_drTE(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                    l_drTE(0).EndEdit()
                End If
            Else
                lstr_Message = "Some of the Entries were skipped because they were already Approved"
            End If
            l_drTE = Nothing
        Next
        If lds_EntryData.HasChanges(DataRowState.Modified) Then
            ' Only rows in the ModifiedCurrent state are passed to Update, which writes them with
            ' the command built from the select above.
            lda_EntryAdapt.Update(lds_EntryData.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If

        MaintainScrollPositionOnPostBack = True

    End Sub
    ''' <summary>
    ''' Joins 11 values with " .| " into the per-user TCST_DisplaySettings setting: 0 view-by index,
    ''' 1 employee text, 2 to 4 month, day and year indexes, 5 filters, 6 memo, 7 match by name, 8
    ''' more options, 9 totals, 10 control hours.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        ' Any exception is swallowed, and callers carry on whether or not the setting was written.
        Try
            Dim l_strValue, l_strUserID As String
            l_strUserID = Session("gs_UserID").ToUpper()
            l_strValue = cmbViewBy.SelectedIndex
            ' Parts are read back by position, so the employee text must not contain " .| " or
            ' every later part shifts.
            l_strValue += " .| " & txtEmpProj.Text
            l_strValue += " .| " & ddMonth.SelectedIndex
            l_strValue += " .| " & ddDay.SelectedIndex
            l_strValue += " .| " & ddYear.SelectedIndex
            ' CInt of a Boolean gives -1 for True and 0 for False, e.g. "0 .| E1 .| 4 .| 9 .| 2 .|
            ' -1 .| 0"; reading converts -1 back to True.
            l_strValue += " .| " & CInt(chkFilters.Checked)
            l_strValue += " .| " & CInt(chkShowMemo.Checked)
            l_strValue += " .| " & CInt(chkMatchByName.Checked)
            l_strValue += " .| " & CInt(chkSTCMoreOptions.Checked)
            l_strValue += " .| " & CInt(chkShowTotals.Checked)
            l_strValue += " .| " & CInt(chkShowControlHours.Checked)
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TCST_DisplaySettings", l_strValue, True, l_strUserID)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The image button and the link run the same submit.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub
    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    Private Sub fp_GetLastUserInfo()
        ' Restores the view saved by fp_SaveDisplaySettings. Any failing step, such as an index
        ' outside a list, is skipped and that control keeps its state.
        On Error Resume Next

        Dim l_strSplitValue() As String
        Dim l_strTCSTValue As String
        Dim l_strUserID As String
        l_strUserID = (UCase(Session("gs_UserID")))

        'get the last value
        l_strTCSTValue = ""
        l_strTCSTValue = gf_GetSettings(Session("cnGlobal"), "TCST_DisplaySettings", "0", True, l_strUserID)

        l_strSplitValue = Split(l_strTCSTValue, " .| ")
        ' More than three parts means a saved string; the default "0" gives one part and falls
        ' through to today's date.
        If UBound(l_strSplitValue) > 2 Then
            ' The first two list entries are renamed to the employee and vendor labels before the
            ' saved index picks one of them.
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")
            cmbViewBy.SelectedIndex = l_strSplitValue(0)
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            Else
                lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            End If
            ' Users limited to their own time keep the user ID that fp_GetTimeCardUserSecurity put
            ' in txtEmpProj instead of the saved text.
            If Session("giTERUDNUrTEs") = False Then
            Else
                txtEmpProj.Text = l_strSplitValue(1)
            End If
            ddMonth.SelectedIndex = l_strSplitValue(2)
            ddDay.SelectedIndex = l_strSplitValue(3)
            ddYear.SelectedIndex = l_strSplitValue(4)
            chkFilters.Checked = l_strSplitValue(5)
            ' Missing parts 6 to 8 leave their check boxes as they are, while missing parts 9 and
            ' 10 uncheck theirs, so strings saved with fewer parts still load.
            If UBound(l_strSplitValue) > 5 Then
                chkShowMemo.Checked = l_strSplitValue(6)
            End If
            If UBound(l_strSplitValue) > 6 Then
                chkMatchByName.Checked = l_strSplitValue(7)
            End If
            If UBound(l_strSplitValue) > 7 Then
                chkSTCMoreOptions.Checked = l_strSplitValue(8)
            End If
            If UBound(l_strSplitValue) > 8 Then
                chkShowTotals.Checked = l_strSplitValue(9)
            Else
                chkShowTotals.Checked = False
            End If
            If UBound(l_strSplitValue) > 9 Then
                chkShowControlHours.Checked = l_strSplitValue(10)
            Else
                chkShowControlHours.Checked = False
            End If
        Else
            ' The indexes are the month and day minus one, e.g. 15 March gives month index 2 and
            ' day index 14; the year is matched by value.
            ddMonth.SelectedIndex = Date.Now.Month - 1
            ddDay.SelectedIndex = Date.Now.Day - 1
            ddYear.SelectedValue = Date.Now.Year
        End If
        ' When the session has not expired and the user's "<USERID>_DEFAULT_CURRENT_WEEK" setting
        ' is "-1", today's date replaces the restored one.
        If Session("SessionExpired") = "False" Then
            'Check for this user in the database if this section is to be executed
            'If user is not saved in the database then no Default Selection of Current Week will take place
            If gf_GetSettings(Session("cnGlobal"), Session("gs_UserID").ToString().ToUpper() & "_DEFAULT_CURRENT_WEEK") = "-1" Then
                ddMonth.SelectedIndex = Date.Now.Month - 1
                ddDay.SelectedIndex = Date.Now.Day - 1
                ddYear.SelectedValue = Date.Now.Year
            End If
        End If
    End Sub
    Protected Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged
        Dim l_dtCurrentDate As Date
        l_dtCurrentDate = Calendar1.SelectedDate
        ' Dates outside 1980 to 2090 are ignored, and the dropdowns and calendar stay as they are.
        If Year(l_dtCurrentDate) > 2090 Or Year(l_dtCurrentDate) < 1980 Then
            Exit Sub
        End If
        ' These dropdowns are set by value (month number, day, year), unlike the index-based
        ' restore above.
        ddMonth.SelectedValue = Month(l_dtCurrentDate)
        ddDay.SelectedValue = Day(l_dtCurrentDate)
        ddYear.SelectedValue = Year(l_dtCurrentDate)
        Calendar1.Style("visibility") = "hidden"
        ' The grid is reloaded only when an employee or vendor has been entered.
        If txtEmpProj.Text <> "" Then
            fp_Refresh(False)
        End If
    End Sub

    Protected Sub Calendar1_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles Calendar1.VisibleMonthChanged
        ' Month navigation posts back, so the calendar is made visible again to keep it open.
        Calendar1.Style("visibility") = "visible"
    End Sub
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmpProj.TextChanged
        Session("ItemID") = txtEmpProj.Text

        ' A real event (e not Nothing), or no focus set yet, sends focus to the grid's project
        ' name or ID box, depending on Match By Name; a call with Nothing keeps an existing focus.
        If Session("gs_STFocusID") = "" Or e IsNot Nothing Then       'If dp selected then And source is search button then ItemID is a valid value.
            If chkMatchByName.Checked = True Then
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectName"
            Else
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
            End If
        End If
        If txtEmpProj.Text = "" Then
            Session("gs_STFocusID") = ""
        End If
        ' These properties on the shared obj_GetDataTable decide which projects come back; the
        ' three security flags below come from fp_GetTimeCardUserSecurity.
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' Without a MaximumRecords session value, 1000 is used.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' When a project has been chosen, project control is decided by that project instead of
        ' the session value.
        If Session("STC_TempProjectID_PC") IsNot Nothing Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString().Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        ' ProjectFieldNames stays set on the object, so it is set before each call: the first list
        ' shows "ID |. name" for ID lookups, the second "name |. ID" for Match By Name. Both lists
        ' are cached in Session for the AJAX lookups.
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects,
                                                                    BQENUMS.BQWS_Status.Active,
                                                                    BQENUMS.BQWS_CallingPage.TimeCardPage, "")

        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        Session("TcSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects,
                                                                            BQENUMS.BQWS_Status.Active,
                                                                            BQENUMS.BQWS_CallingPage.TimeCardPage, "ByProjectName")

        fp_SaveDisplaySettings()
        ' VB's And evaluates both sides; the refresh happens only for a real event with text
        ' entered.
        If txtEmpProj.Text <> "" And e IsNot Nothing Then
            fp_Refresh(False)
        End If
    End Sub
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
        ' dtTemp is removed after fp_NavigateToHome has saved the settings and queued the logout
        ' script.
        Session.Remove("dtTemp")
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
        Session.Remove("dtTemp")
    End Sub

    Private Sub fp_NavigateToHome()
        ' The time-card flags and date limits are removed only when none of the IS_FRMTC2_LOADED,
        ' IS_FRMTC1_LOADED and IS_FRMTIMER_LOADED markers is set.
        If Session("IS_FRMTC2_LOADED") Is Nothing And Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMTIMER_LOADED") Is Nothing Then
            Session.Remove("giTEAllowUpdate")
            Session.Remove("giTEAllowDelete")
            Session.Remove("giTERUDNUrTEs")
            Session.Remove("giTEAccesTopEval")
            Session.Remove("giAllowPostTEs")
            Session.Remove("giAllowBN_NB")
            Session.Remove("giTEAllowPrint")
            Session.Remove("giTEAllowMemo")
            Session.Remove("giTEAllowAddNew")
            Session.Remove("gi_TEAllowPostedEdit")
            Session.Remove("gi_TEAllowBilledEdit")
            Session.Remove("gi_TEShowBill_CostRates")
            Session.Remove("gi_TEAllowDescriptionEdit")

            'Change for Veterans Day
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("HideTaxFieldforTE")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENSICK")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")

            Session.Remove("DATE_ENT_OLDER")
            Session.Remove("DATE_ENT_GREATER")
            Session.Remove("SHOW_START_STOP")
            Session.Remove("gi_allow_RUD_EmpMNGR")
            Session.Remove("gi_TEAllow_OT")


        End If
        Session.Remove("gs_STFocusID")
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False

        ' This page's own marker is always removed, and LogoutNavigator runs in the browser when
        ' the response loads.
        Session.Remove("IS_FRMST_LOADED")
        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged

        ' Switching between employee and vendor views clears the cached lookup tables and the last
        ' AJAX request keys, so the next lookups are rebuilt for the new view.
        Session("TcSTEmployeeTableAJAX") = Nothing
        Session("TcSTEmpVenTableAJAX") = Nothing
        Session("TcSTProjectTableAJAX") = Nothing
        Session("TcSTProjectNameTableAJAX") = Nothing
        Session("TcSTActivityTableAJAX") = Nothing

        Context.Session("LastAjaxSenderID") = Nothing
        Context.Session("LastAjaxEmployeeID") = Nothing
        Context.Session("LastAjaxProjectID") = Nothing
        Context.Session("LastAjaxFilterOn") = Nothing
        Context.Session("LastAjaxActivityID") = Nothing

        ' The entry box is emptied along with the cached lists, so focus goes back to it below.
        txtEmpProj.Text = String.Empty
        If cmbViewBy.SelectedIndex = 0 Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")
        End If
        If txtEmpProj.Text <> "" Then
            If chkMatchByName.Checked = True Then
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectName"
            Else
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
            End If
        Else
            Session("gs_STFocusID") = "txtEmpProj"
        End If
    End Sub
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_NextWeek()
    End Sub
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_PreviousWeek()
    End Sub
    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        ' The second argument ends the response right after the redirect;
        ' fp_GetTimeCardUserSecurity hides this link for users limited to their own time.
        Response.Redirect("../Filters/FilterPageEmployee.aspx", True)
    End Sub
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh(False)
    End Sub
End Class
