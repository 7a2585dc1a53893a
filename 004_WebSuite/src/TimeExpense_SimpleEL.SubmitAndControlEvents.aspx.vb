' Lets a user submit the expense entries shown on the simple expense sheet for approval, and saves
' and restores the sheet's display settings. Submitting collects every ELID from the dtNew grid
' rows and puts them in session. It then either hands off to SubmitForm.aspx or, when the employee
' has a default SubmitTo code, sets ApprovalStatus and ApprovedBy on the ExpenseLog rows itself.
' fp_SaveDisplaySettings and fp_GetLastUserInfo share one " .| " separated settings string whose
' field order must stay the same in both. The remaining handlers move focus, build the project
' lookup tables, react to the calendar and leave the page.
Imports System.Math
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Color
Imports System.Web.HttpContext

Imports WebSuite.FPGrid
Imports WebSuite.BQENUMS
Imports System.Globalization
Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page



#Region " Public Variables "


#End Region

#Region " Controls "

#End Region


#Region " Page Processing Functions "

#Region " Submit Batch "

    ''' <summary>
    ''' Each grid row holds up to seven saved entries in columns ELID0 to ELID6; all non-empty ones
    ''' are gathered, written to ExpenseLog or passed to SubmitForm.aspx, and the changed rows are
    ''' saved through a command builder.
    ''' </summary>
    Private Sub fp_SubmitAll()
        MaintainScrollPositionOnPostBack = False

        ' Both keys are cleared first so that an early exit leaves no IDs from an earlier submit
        ' for SubmitForm.aspx to read.
        Session("SubmitELIDs") = Nothing       'Variable to store the ELIDs to be Submitted
        Session("SubmitFilterOn") = Nothing    'Variable to store the Filters State
        Dim dtrSELIDs As DataRow()
        Dim dstemp As DataSet
        Dim strELID As String
        Dim iCounter, iCounter1 As Integer
        Dim mCmdBuilder As OleDbCommandBuilder             'CommandBuilder object for updating user changes
        Dim iChkCount As Int32
        ' The ID array starts with one slot per grid row and grows only when a row carries more
        ' than one entry.
        Dim strSELIDs(dtNew.Rows.Count - 1), strSubmitTo, strMsg As String
        Dim drw As DataRow
        Dim dtadapter As OleDbDataAdapter
        Dim strSQL As String
        Dim strApprovedBy As String

        For iCounter = 0 To dtNew.Rows.Count - 1
            drw = dtNew.Rows(iCounter)            'ELID0
            For iCounter1 = 0 To 6
                If IsDBNull(drw("ELID" & iCounter1)) = False Then
                    If drw("ELID" & iCounter1) <> "" Then
                        ' Worked example: with 2 grid rows the array has slots 0 and 1; the third
                        ' ID found makes iChkCount 2, which is more than 1, so the array grows to
                        ' 3 slots before the write.
                        If iChkCount > dtNew.Rows.Count - 1 Then
                            ReDim Preserve strSELIDs(iChkCount)
                        End If
                        strSELIDs(iChkCount) = drw("ELID" & iCounter1) & ""
                        iChkCount = iChkCount + 1
                    End If
                End If
            Next
        Next
        ' Resizes the array to iChkCount + 1 slots, trimming unused row-sized slots; the top slot
        ' is left as Nothing.
        ReDim Preserve strSELIDs(iChkCount)
        ' Nothing is submitted when no row has a saved entry; the user gets a browser alert
        ' instead.
        If iChkCount < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> alert('There are no saved expense entries on this sheet.'); </script>")
            Exit Sub
        End If

        Session.Add("SubmitELIDs", strSELIDs)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        'session variable to idendify from which form the request has been send to submitform
        Session.Add("SIMPLEEL", True)
        ' Settings are saved here because both exits below leave the sheet, by redirect or after
        ' the update.
        fp_SaveDisplaySettings()       'Save the Display settings on the Exit of this form


        strSubmitTo = ""
        ' When the option to show submit choices is off, the employee's stored SubmitTo code picks
        ' the approver type without asking: "1" gives CM, "2" gives PM, "3" gives EM, and anything
        ' else leaves it empty.
        If Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False Then
            'getting Employee SubmitTo
            strSubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim(), "'", "''") & "';", Session("cnGlobal"))
            If strSubmitTo <> "" And strSubmitTo <> "0" Then
                Select Case strSubmitTo
                    Case "1"
                        strSubmitTo = "CM"
                    Case ("2")
                        strSubmitTo = "PM"
                    Case ("3")
                        strSubmitTo = "EM"
                    Case Else
                        strSubmitTo = ""
                End Select
            End If
        End If
        ' An empty code, from "0", a blank value, an unknown value or the option being on, sends
        ' the user to SubmitForm.aspx to choose, using the session values set above.
        If strSubmitTo = "" Then
            'navigate to the submit page
            MaintainScrollPositionOnPostBack = False
            ' The employee's raw SubmitTo code is kept for SubmitForm.aspx only when the sheet is
            ' not viewed by the project label.
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim(), "'", "''") & "';", Session("cnGlobal"))
            End If
            ' Redirect with a single argument ends the response, so the update steps below run
            ' only when a SubmitTo code was found.
            Response.Redirect("SubmitForm.aspx")
            MaintainScrollPositionOnPostBack = True
        Else
            Select Case strSubmitTo
                Case "CM"
                    strSubmitTo = "CM"
                Case ("PM")
                    strSubmitTo = "PM"
                Case ("EM")
                    strSubmitTo = "EM"
            End Select
        End If


        dstemp = New DataSet
        ' The rows are loaded again from the database with the sheet's stored WHERE clause, so the
        ' update below works on current rows and not on the grid copy.
        strSQL = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, ExpenseLog.ELDate, ExpenseLog.TransactionID, ExpenseLog.ELUnits, ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub, ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus FROM ExpenseLog "
        strSQL = strSQL + Session("ELST_Where")
        dtadapter = New OleDb.OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        mCmdBuilder = New OleDbCommandBuilder(dtadapter)
        ' Constraints are switched off so the fill does not fail on rows that break the DataSet's
        ' constraints.
        dstemp.EnforceConstraints = False
        dtadapter.Fill(dstemp, "DataEL")

        strMsg = "Selected entries were successfully Submitted for Approval"
        ' Each collected ID is matched to its loaded ExpenseLog row; IDs with no match under the
        ' stored WHERE clause are passed over.
        For Each strELID In strSELIDs
            If strELID Is Nothing Then
                strMsg = "Some of the Entries were skipped because they were already Approved"
            Else
                dtrSELIDs = dstemp.Tables("DataEL").Select("ELID='" + strELID.ToString() + "'")
                If dtrSELIDs.Length > 0 Then

                    If dtrSELIDs IsNot Nothing AndAlso dtrSELIDs.Length > 0 Then
                        ' The workflow routine is given the matched row and the chosen SubmitTo
                        ' code before the approval fields are changed.
                        gp_ProcessWorkFlow(Nothing, dtrSELIDs(0), "ExpenseLog", strSubmitTo, Nothing)
                    End If
                    dtrSELIDs(0).BeginEdit()
                    strApprovedBy = ""
                    ' For CM the approver is the employee on the project's client, falling back to
                    ' the project's employee when the client has none.
                    If strSubmitTo = "CM" Then
                        strApprovedBy = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(CType(dtrSELIDs(0).Item("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        If strApprovedBy.Trim() = "" Then
                            strApprovedBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(CType(dtrSELIDs(0).Item("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        End If

                    End If
                    If strSubmitTo = "PM" Then
                        strApprovedBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(CType(dtrSELIDs(0).Item("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                    End If
                    ' For EM the approver is the current user's manager; a SUPERVISOR login, or a
                    ' user with no manager, falls back to the project's employee.
                    If strSubmitTo = "EM" Then
                        If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                            strApprovedBy = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
                        End If
                        If strApprovedBy.Trim() = "" Or (Session("gs_UserID").ToUpper() = "SUPERVISOR") Then
                            strApprovedBy = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(CType(dtrSELIDs(0).Item("ProjectID"), String)), "'", "''") & "'", Session("cnGlobal"))
                        End If

                    End If
                    ' Status transitions: a null, 0 or 4 status becomes 1 with the new approver; a
                    ' status of 1 becomes 3 only when the approver changes; any other status is
                    ' left as it is.
                    If IsDBNull(dtrSELIDs(0)("ApprovalStatus")) Then
                        dtrSELIDs(0)("ApprovalStatus") = 1
                        dtrSELIDs(0)("ApprovedBy") = strApprovedBy
                    ElseIf dtrSELIDs(0)("ApprovalStatus") = 0 Then
                        dtrSELIDs(0)("ApprovalStatus") = 1
                        dtrSELIDs(0)("ApprovedBy") = strApprovedBy
                    ElseIf dtrSELIDs(0)("ApprovalStatus") = 1 Then
                        If strApprovedBy <> dtrSELIDs(0)("ApprovedBy") Then
                            dtrSELIDs(0)("ApprovalStatus") = 3
                            dtrSELIDs(0)("ApprovedBy") = strApprovedBy
                        End If
                    ElseIf dtrSELIDs(0)("ApprovalStatus") = 4 Then
                        dtrSELIDs(0)("ApprovalStatus") = 1
                        dtrSELIDs(0)("ApprovedBy") = strApprovedBy
                    End If
                    ' LastUpdated is stored as the server's local time converted to UTC.
                    dtrSELIDs(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    dtrSELIDs(0).EndEdit()
                End If
            End If
            dtrSELIDs = Nothing
        Next
        ' Only modified rows are sent to the adapter, so unchanged loaded rows cause no database
        ' writes.
        If dstemp.HasChanges(DataRowState.Modified) Then
            dtadapter.Update(dstemp.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If
        MaintainScrollPositionOnPostBack = True

    End Sub

#End Region


    ''' <summary>
    ''' Builds one string of thirteen values joined by " .| " in a fixed order (view,
    ''' employee/project text, month, day and year indexes, then the option flags) and stores it
    ''' under SEL_DisplaySettings for the upper-cased user ID; fp_GetLastUserInfo reads it back by
    ''' position.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim gstrUserFilter, strSettings As String

            gstrUserFilter = Session("gs_UserID").ToUpper
            strSettings = ""
            strSettings = CStr(cmbViewBy.SelectedIndex)
            strSettings = strSettings & " .| " & txtEmpProj.Text
            strSettings = strSettings & " .| " & CStr(ddMonth.SelectedIndex)
            strSettings = strSettings & " .| " & CStr(ddDay.SelectedIndex)
            strSettings = strSettings & " .| " & CStr(ddYear.SelectedIndex)
            ' Converting a checked box to Integer in VB gives -1, so stored flags are "-1" or "0".
            strSettings = strSettings & " .| " & CStr(CType(chkFilters.Checked, Integer))
            strSettings = strSettings & " .| " & CStr(CType(chkShowMemo.Checked, Integer))
            strSettings = strSettings & " .| " & CStr(CType(chkMatchByName.Checked, Integer))
            strSettings = strSettings & " .| " & CStr(CType(txtShowAmount.Value, Integer))
            strSettings = strSettings & " .| " & CStr(CType(chkSELShowMore.Checked, Integer))
            strSettings = strSettings & " .| " & CStr(CType(chkShowTotals.Checked, Integer))
            strSettings = strSettings & " .| " & CStr(CType(chkShowControlUnits.Checked, Integer))
            strSettings = strSettings & " .| " & CStr(CType(chkCostIncludesPurchaseTax.Checked, Integer))

            ' Any failure while building or writing the settings is swallowed, so leaving or
            ' submitting is never blocked by it.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SEL_DisplaySettings", strSettings, True, gstrUserFilter)
        Catch ex As Exception

        End Try

    End Sub

    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        'Save the Display Settings so Filters are saved
        fp_SubmitAll()
    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        'Save the Display Settings so Filters are saved
        fp_SubmitAll()
    End Sub

#End Region

#Region " Page Display Functions/subroutines "

    ''' <summary>
    ''' Restores the controls from the saved SEL_DisplaySettings string; On Error Resume Next skips
    ''' any line that fails, such as an index that is out of range or a value that does not convert.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next

        Dim strUserFilter As String
        Dim arr() As String
        Dim strValue As String
        strUserFilter = ""

        strUserFilter = UCase(Session("gs_UserID"))
        strValue = gf_GetSettings(Session("cnGlobal"), "SEL_DisplaySettings", "0", True, strUserFilter)
        'Out of the information about the SEL table returns us an array
        arr = Split(strValue, " .| ")

        ' At least four fields are needed to use the string at all; later fields are read only
        ' when the string is long enough, and the last three reset to unchecked when missing.
        If UBound(arr) > 2 Then
            ' Item 0 is the employee view and item 1 the vendor view; their texts come from the
            ' session labels before the saved index is applied.
            cmbViewBy.Items(0).Text = CType(Session("gs_Employee_CusLabels_0"), String)
            cmbViewBy.Items(1).Text = CType(Session("VNDRCustonLabel"), String)

            'checking the Values of first element of the array
            cmbViewBy.SelectedIndex = CType(arr(0), Integer)
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = CType(Session("gs_Employee_CusLabels_0"), String) & ":"
            Else
                lblEmpProj.Text = CType(Session("VNDRCustonLabel"), String) & ":"
            End If

            'checking the Values of Second element of the array
            If Session("giELReadAllEmpData") = False Then
            Else
                ' The saved employee/project text is restored only when the user may read all
                ' employees' data.
                txtEmpProj.Text = arr(1)
            End If

            'checking the Values of third element of the array
            ddMonth.SelectedIndex = CType(arr(2), Integer)

            'checking the Values of fourth element of the array
            ddDay.SelectedIndex = CType(arr(3), Integer)

            'checking the Values of fifth element of the array
            ddYear.SelectedIndex = CType(arr(4), Integer)

            'checking the Values of Sixth element of the array
            chkFilters.Checked = CType(arr(5), Integer)

            If UBound(arr) > 5 Then
                chkShowMemo.Checked = CType(arr(6), Integer)
            End If

            If UBound(arr) > 6 Then
                chkMatchByName.Checked = CType(arr(7), Integer)
            End If

            If UBound(arr) > 7 Then
                ' "0" selects the units option; any other value, such as the "-1" saved for a
                ' checked box, selects the amount option, and txtShowAmount keeps the matching 0
                ' or -1.
                If arr(8) = "0" Then
                    optUnits.Checked = True
                    optAmount.Checked = False
                    txtShowAmount.Value = CStr(0)
                Else
                    optAmount.Checked = True
                    optUnits.Checked = False
                    txtShowAmount.Value = CStr(-1)
                End If
            End If

            If UBound(arr) > 8 Then
                chkSELShowMore.Checked = CType(arr(9), Integer)

            End If

            If UBound(arr) > 9 Then
                chkShowTotals.Checked = CType(arr(10), Integer)
            Else
                chkShowTotals.Checked = False
            End If

            If UBound(arr) > 10 Then
                chkShowControlUnits.Checked = CType(arr(11), Integer)
            Else
                chkShowControlUnits.Checked = False
            End If

            If UBound(arr) > 11 Then
                chkCostIncludesPurchaseTax.Checked = CType(arr(12), Integer)
                ' The hidden field holds the tax option's state as "True" or "False".
                hdnCostIncludesPurchaseTax.Value = CStr(chkCostIncludesPurchaseTax.Checked)
            Else
                chkCostIncludesPurchaseTax.Checked = False
                hdnCostIncludesPurchaseTax.Value = CStr(False)
            End If

        Else
            ' With no usable saved settings, the date defaults to today; for example the 15th
            ' selects day index 14.
            ddMonth.SelectedIndex = DateTime.Now.Month - 1
            ddDay.SelectedIndex = DateTime.Now.Day - 1
            ddYear.SelectedValue = DateTime.Now.Year

        End If

        ' A per-user setting of "-1" under the user ID plus "_DEFAULT_CURRENT_WEEK" replaces any
        ' restored date with today.
        If gf_GetSettings(Session("cnGlobal"), UCase(Session("gs_UserID").ToString()) & "_DEFAULT_CURRENT_WEEK", "0", False, "") = "-1" Then
            ddMonth.SelectedIndex = DateTime.Now.Month - 1
            ddDay.SelectedIndex = DateTime.Now.Day - 1
            ddYear.SelectedValue = DateTime.Now.Year
        End If


    End Sub


#End Region

#Region " User Entry Functions "

    ''' <summary>
    ''' Copies a picked calendar date into the three date dropdowns, hides the calendar and reloads
    ''' the sheet when an employee or project is entered.
    ''' </summary>
    Protected Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Calendar1.SelectionChanged

        Dim dtCurrentDate As Date

        'Get the selected date from the calendar
        dtCurrentDate = Calendar1.SelectedDate

        'Check to make sure database compatible date is selected and set selected date in TE pages
        If Year(dtCurrentDate) > 2090 Or Year(dtCurrentDate) < 1980 Then
            ' Dates before 1980 or after 2090 are ignored and the dropdowns keep their values.
            Exit Sub
        End If

        ddMonth.SelectedValue = CType(Month(dtCurrentDate), String)
        ddDay.SelectedValue = CType(Day(dtCurrentDate), String)
        ddYear.SelectedValue = Year(dtCurrentDate)


        Calendar1.Style("visibility") = "hidden"

        If txtEmpProj.Text <> "" Then
            fp_Refresh()
        End If

    End Sub


    ''' <summary>
    ''' Moving to another month posts back, so the calendar is made visible again to stay open for
    ''' the user.
    ''' </summary>
    Protected Sub Calendar1_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles Calendar1.VisibleMonthChanged
        Calendar1.Style("visibility") = "visible"
    End Sub

#End Region


#Region " Control Functions "

    ''' <summary>
    ''' Sets which grid field gets focus, configures obj_GetDataTable from session and page
    ''' settings, and stores two active-project tables in session: one labelled ID first and one
    ''' labelled name first.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged

        Session("ItemID") = txtEmpProj.Text
        ' The project ID field is chosen when no focus is stored yet or the user changed the text,
        ' unless matching by name; matching by name with text present picks the name field
        ' instead, and an empty box clears the focus.
        If (Session("gs_STFocusID") = "" Or Not e Is Nothing) AndAlso chkMatchByName.Checked = False Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
        End If

        If txtEmpProj.Text <> "" And chkMatchByName.Checked = True Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectName"
        End If

        If txtEmpProj.Text = "" Then
            Session("gs_STFocusID") = ""
        End If

        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = CType(Session("gs_UserID"), String)
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        'Maximum Records 
        If Session("MaximumRecords") IsNot Nothing Then
            ' MaximumRecords is capped at 1000 when no session value exists.
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000  'Default Value
        End If

        If Session("SEL_TempProjectID_PC") IsNot Nothing Then
            ' When a project ID is pending in session, its project control setting is looked up
            ' again before it is used.
            Session("UseProjectCtrl") = gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), OleDbConnection))
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = CType(Session("UseProjectCtrl"), Boolean)
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")

        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        Session("ELSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "ByProjectName")

        'Save the data to UserSettings as we switch between User
        fp_SaveDisplaySettings()

        'Repopulate the data after User logs in, e.Is Nothing becoz TimeChange event also calls
        'LostFocus event and in that case, we dont need to populate the data

        If txtEmpProj.Text <> "" And Not e Is Nothing Then
            fp_Refresh()

        End If


    End Sub


    ''' <summary>
    ''' Saves settings and queues the client navigation script, then drops the cached grid table so
    ''' a later visit starts fresh.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()

        Session.Remove("dtNew")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
        Session.Remove("dtNew")
    End Sub

    ''' <summary>
    ''' The home navigation is done in the browser by the registered LogoutNavigator script, after
    ''' the focus and loaded-page markers are removed.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        Session.Remove("gs_STFocusID")

        fp_SaveDisplaySettings()

        'Redirect to the Home Page
        MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMST_LOADED")
        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> LogoutNavigator();</script>")
    End Sub

    ''' <summary>
    ''' Switching between the employee and vendor view clears the entered value and records the
    ''' label of the new view in ViewBy.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged

        'Reset txtEmpProj box
        txtEmpProj.Text = String.Empty

        If cmbViewBy.SelectedIndex = 0 Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")
        End If

        If txtEmpProj.Text <> "" And chkMatchByName.Checked = True Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectName"
        ElseIf txtEmpProj.Text <> "" Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
        Else
            Session("gs_STFocusID") = ""
        End If
    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        'Display Data for Next Single Day
        fp_NextWeek()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        'Display Data for Previous Single Day
        fp_PreviousWeek()
    End Sub

    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click

        ' Passing True ends this response right after the redirect.
        Response.Redirect("../Filters/FilterPageEmployee.aspx", True)

    End Sub

#End Region

End Class
