' Lets a user apply one set of field changes to many employee records at once. On first load it
' fills the security-template dropdown and the employee grid from the session connection, limits
' which controls can be used based on session permission flags, and pre-ticks employees passed in
' the query string. A save click goes to fp_ApplyBatchChange, which loads the chosen employees
' into a DataTable and sets only the fields whose checkbox is ticked. It writes the rows back
' through a command-builder update. When a security template is chosen, fp_SecuritySave writes
' that employee's security rows first. Client-side handlers are attached in PreRender on every
' request.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Text
Imports System.Globalization
Imports System.Web
Imports System.Web.UI.WebControls
Partial Class EmployeeBatchChange
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the checkbox state of the grid row being examined in fp_ApplyBatchChange's loop; it is
    ''' overwritten for each row and read nowhere else.
    ''' </summary>
    Private ls_Checked As Boolean
    ''' <summary>
    ''' Upper bound of the Default branch in fp_SecuritySave; because the loop there is inclusive,
    ''' module ids 0 through 72 are written, 73 in all.
    ''' </summary>
    Public Const GI_TOTAL_SEC_MODULES As Int16 = 72


    ''' <summary>
    ''' Everything here runs only on the first request; on postbacks the grid, dropdowns and
    ''' checkbox states come back from view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Page.IsPostBack = False Then
            fp_ApplyCustomLabels()
            fp_FillEmpSecurity()
            gp_AddGlobalClientVar(Page)
            txtDecPlaces.Value = Session("No_Decimals")
            ' Runs before the employee grid is filled because fp_FillEmployeesForDD reads the
            ' AllowToUse_Emp flag; for a supervisor or with security off this call sets that flag
            ' to 1 first.
            fp_SecurityCheckEmp()
            fp_FillEmployeesForDD()
            ' Called with Nothing arguments to put the page into its initial state, with the
            ' individual-employee option selected and the group box disabled.
            optEmps_CheckedChanged(Nothing, Nothing)
            fp_SetMaxLength()
            ' Must run after fp_FillEmployeesForDD, because it ticks checkboxes in grid rows that
            ' only exist once the grid is bound.
            fp_GetBatchEmpIDs()
        End If
    End Sub

    ''' <summary>
    ''' Lists every distinct security template name except 'Billing and AP'; the name is both the
    ''' shown text and the value, and fp_SecuritySave later looks templates up by that text.
    ''' </summary>
    Private Sub fp_FillEmpSecurity()
        'Purpose: To fill the DropDownBox
        Dim sSql As String = ""
        Dim dt As DataTable = Nothing

        sSql = "SELECT DISTINCT SettingName FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP';"

        dt = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), sSql)

        ddEmpSecurity.DataTextField = "SettingName"
        ddEmpSecurity.DataValueField = "SettingName"
        ddEmpSecurity.DataSource = Nothing
        ddEmpSecurity.DataSource = dt
        ddEmpSecurity.DataBind()
    End Sub

    ''' <summary>
    ''' Picks the employee query from the session permission flags, binds the result to gridEmployee
    ''' and sets the selection summary text. Each query returns a SEL column fixed at 0, so the "Sel
    ''' &lt;&gt; False" count is zero after a fresh load and the summary reads "Not Set" until
    ''' fp_GetBatchEmpIDs overrides it.
    ''' </summary>
    Private Sub fp_FillEmployeesForDD()
        Dim sSql As String = ""
        Dim EmpMgrDataAdapter As OleDbDataAdapter = Nothing
        Dim ds As New DataSet
        Dim iUserParams As Integer = 0
        Try
            ' The later checks are applied in order and each overwrites sSql, so the last matching
            ' one wins. For example, a user with both AllowReadUpdate_Emp_whomIManage and
            ' AllowReadUpdateDeleteAll_Emp set ends with the unfiltered IsSub <> -1 query and no
            ' parameters.
            If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
                sSql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE (IsSub = 0  or IsSub Is NULL) "
            Else
                If Session("AllowToUse_Emp") = True And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                    sSql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE IsSub <>  -1   "
                    iUserParams = 0
                End If
                If Session("AllowReadUpdate_Emp_whomIManage") = True And _
                             Session("AllowReadUpdateDeleteAll_Emp") = False Then
                    sSql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE IsSub <> -1 AND EmpManager=? OR Employee.EmployeeID =?"
                    iUserParams = 2
                End If
                If Session("AllowReadUpdateDeleteAll_Emp") = True Then
                    sSql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE  IsSub <> -1  "
                    iUserParams = 0
                End If
                If Session("AllowReadUpdateDeleteAll_Emp") = False And _
                             Session("AllowReadUpdate_Emp_whomIManage") = False Then
                    sSql = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,0 AS SEL FROM Employee WHERE Employee.EmployeeID =? AND IsSub <> -1  "
                    iUserParams = 1
                End If
            End If
            EmpMgrDataAdapter = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            ' iUserParams matches the number of ? markers in the chosen query, and every marker
            ' receives the current user ID. In the two-marker query, the same ID is bound to both
            ' EmpManager and EmployeeID.
            For p As Integer = 1 To iUserParams
                EmpMgrDataAdapter.SelectCommand.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
            Next
            If ds.Tables("EmployeeMgr") IsNot Nothing Then
                ds.Tables("EmployeeMgr").Rows.Clear()
            End If
            EmpMgrDataAdapter.Fill(ds, "EmployeeMgr")
            ' When no rows come back the grid is not rebound, so it keeps whatever it showed
            ' before.
            If ds.Tables("EmployeeMgr").Rows.Count > 0 Then
                gridEmployee.DataSource = ds.Tables("EmployeeMgr")
                gridEmployee.DataBind()
            End If
            'Moved Code from Row Command Select when user
            'clilck on Select Employee(s) Button
            If ds.Tables("EmployeeMgr").Select("Sel <> False").Length = 0 Then
                ' The summary text is not just for display; fp_ApplyBatchChange checks for exactly
                ' "Not Set" to refuse a save with no selection.
                txtSelectEmp.Text = "Not Set"
            Else
                txtSelectEmp.Text = CStr(ds.Tables("EmployeeMgr").Select("Sel <> False").Length) & " " & Session("gs_Employee_CusLabels_0") & " Selelcted"
                CountHiddenField.Value = ds.Tables("EmployeeMgr").Select("Sel <> False").Length
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' Runs whether or not the query succeeded; any exception has already been passed to
            ' gp_ExceptionHandler and is not rethrown.
            EmpMgrDataAdapter.Dispose()
            ds.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads session permission flags and disables controls for options the user lacks.
    ''' Supervisors, and every user when security is off, get all four Emp flags set to 1 and keep
    ''' every control enabled.
    ''' </summary>
    Private Sub fp_SecurityCheckEmp()
        'Check to see if individual options are allowed or not

        If Session("gs_UserID").Trim.ToUpper = "SUPERVISOR" Or _
        Session("gb_SecurityOn") = False Then
            ' The early Return below skips all control disabling for this case.
            Session("AllowToUse_Emp") = 1
            Session("AllowUpdate_Emp") = 1
            Session("AllowGroupUpdate_Emp") = 1
            Session("AllowReadRate_Emp") = 1

            Return

        Else
            ' Nothing is disabled when AllowToUse_Emp is not True, since every check below is
            ' nested inside this one.
            If Session("AllowToUse_Emp") = True Then
                If Session("AllowGroupUpdate_Emp") = False Then
                    optEmpGrp.Enabled = False
                    txtEmpGroups.Enabled = False
                End If
                If Session("AllowUpdate_Emp") = False Then
                    chkSecurity.Enabled = False
                    ddEmpSecurity.Enabled = False
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                End If
                If Session("AllowReadRate_Emp") = False Then
                    txtBillRate.Enabled = False
                    txtCostRate.Enabled = False
                    txtEmpOHF.Enabled = False

                End If
                'Patch 9.0.6
                If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                    ' For non-supervisors the security dropdown follows the MainSecurity_SECURITY
                    ' flag, even if the AllowUpdate_Emp check above already disabled it.
                    ddEmpSecurity.Enabled = Session("MainSecurity_SECURITY")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attaches the browser-side handlers for help, lookup pop-ups, autocomplete, character
    ''' filtering and numeric checks on rate fields. The handlers call script functions that are
    ''' expected to exist on the page.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_batch_change.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_batch_change.htm',false);return false;")

        ' Opens the shared list window in a new browser window; the reqtextbxName argument names
        ' the text box the chosen value is written back to.
        imgListMangr.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        txtMangr.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpManagerData',false);")
        txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr')")
        txtMangr.Attributes.Add("autocomplete", "off")

        txtEmpGroups.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmployeeGroupDataTable',false);")
        txtEmpGroups.Attributes.Add("autocomplete", "off")
        txtEmpGroups.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpGroups');")
        imgListGroups.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=6&ReqObj=0&reqtextbxName=txtEmpGroups&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        txtEmpDept.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpDept.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpTitle.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCity.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpState.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpCountry.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtEmpCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtEmpMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtVacHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtVacHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtVacHrs')")
        txtCompTimeHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCompTimeHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtCompTimeHrs')")
        txtHolHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtHolHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtHolHrs')")
        txtSickHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtSickHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtSickHrs')")
        txtStanHrsDaily.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtStanHrsDaily.Attributes.Add("onblur", "javascript:RatesEdited('txtStanHrsDaily')")
        txtStanHrsWeekly.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtStanHrsWeekly.Attributes.Add("onblur", "javascript:RatesEdited('txtStanHrsWeekly')")
        txtBillRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtBillRate.Attributes.Add("onblur", "javascript:RatesEdited('txtBillRate');")
        txtBillRate.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtBillRate')")
        txtCostRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCostRate.Attributes.Add("onblur", "javascript:RatesEdited('txtCostRate');")
        txtCostRate.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtCostRate')")
        txtEmpOHF.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtEmpOHF.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpOHF')")
        txtEmpOHF.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtEmpOHF')")
        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")
    End Sub

    ''' <summary>
    ''' Validates that a target was chosen, selects the target employees with every column, applies
    ''' each ticked field to every row, and writes the table back in a single Update call. Any
    ''' exception shows the generic alert. A failure part-way leaves earlier rows' security settings
    ''' and event log entries written, but no Employee rows are updated, because Update is only
    ''' reached after the loop finishes.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()
        If optEmps.Checked = True Then
            If txtSelectEmp.Text.Trim = "Not Set" Then
                Alert.Show("Please select " & Session("gs_Employee_CusLabels_0") & "(s) to be changed", "alert")
                Exit Sub
            End If
        Else
            If txtEmpGroups.Text.Trim = "" Then
                Alert.Show("Please select " & Session("gs_Employee_CusLabels_0") & " Group to be changed", "alert")
                Exit Sub
            End If
        End If

        Dim sSql As String = String.Empty
        Dim dbCommand As OleDbDataAdapter = Nothing
        Dim sb As New StringBuilder
        Dim dt As New DataTable
        Dim i As Int16 = 0
        Dim sParams As New List(Of String)

        Try
            ' In group mode the IN list becomes a subquery. The full text is then SELECT
            ' Employee.* FROM Employee WHERE EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID
            ' FROM EmployeeGroupDetail WHERE (EmployeeGroupDetail.EGID IN(?))).
            sb.Append("SELECT Employee.* FROM Employee WHERE EmployeeID IN(")

            If optEmps.Checked = True Then
                For i = 0 To gridEmployee.Items.Count - 1
                    ' The checkbox is the second control in the first cell, and the employee ID is
                    ' read from the text of the second cell.
                    ls_Checked = CType(gridEmployee.Items(i).Cells(0).Controls(1), CheckBox).Checked
                    If ls_Checked = True Then
                        sb.Append("?,")
                        sParams.Add(gridEmployee.Items(i).Cells(1).Text.Trim())
                    End If
                Next
                ' This catches the case where the summary text says employees are selected but no
                ' grid checkbox is ticked.
                If sParams.Count = 0 Then
                    Alert.Show("Please select " & Session("gs_Employee_CusLabels_0") & "(s) to be changed", "alert")
                    Exit Sub
                End If
                ' Drops the trailing comma and closes the list; with two ticked rows the text ends
                ' "IN(?,?)", with two parameters in grid order.
                sSql = sb.ToString.Substring(0, sb.ToString.Length - 1) + ")"
            Else
                sb.Append("SELECT EmployeeGroupDetail.EmployeeID")
                sb.Append(" FROM EmployeeGroupDetail")
                '9.0.2 added EmpGroup # to where clause
                sb.Append(" WHERE (EmployeeGroupDetail.EGID IN(?)))")
                ' The whole group text box is bound as a single parameter value, so the subquery
                ' matches one EGID.
                sParams.Add(txtEmpGroups.Text.Trim)
                sSql = sb.ToString
            End If
            dbCommand = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
            For Each sParam As String In sParams
                dbCommand.SelectCommand.Parameters.AddWithValue("?", sParam)
            Next
            Dim objCommandBuilder As New OleDbCommandBuilder(dbCommand)
            ' With OverwriteChanges the generated UPDATE locates each row by its primary key only,
            ' so values changed by someone else since the Fill are overwritten.
            objCommandBuilder.ConflictOption = ConflictOption.OverwriteChanges

            dbCommand.SelectCommand.CommandText = sSql

            ' Bracket quoting lets the builder emit column names that clash with reserved words or
            ' contain spaces.
            objCommandBuilder.QuotePrefix = "["
            objCommandBuilder.QuoteSuffix = "]"

            dbCommand.Fill(dt)

            ' A field is changed only when its checkbox is ticked and its input is not blank, so
            ' unticked fields keep each employee's existing value.
            For i = 0 To dt.Rows.Count - 1

                '11/08/06
                '---------
                'Status
                '---------
                If chkEmpStatus.Checked = True And Not ddEmpStatus.SelectedIndex = -1 Then
                    dt.Rows(i)("Status") = ddEmpStatus.SelectedItem.Text
                End If
                '------------
                'Department
                '------------
                If chkEmpDeptt.Checked = True And txtEmpDept.Text.Trim <> "" Then
                    dt.Rows(i)("EmpDepartment") = txtEmpDept.Text.Trim
                End If
                '----------
                'Manager
                '----------
                If chkEmpMgr.Checked = True And txtMangr.Text.Trim <> "" Then
                    dt.Rows(i)("EmpManager") = txtMangr.Text.Trim
                End If
                '-------
                'Title
                '-------
                If chkEmpTitle.Checked = True And txtEmpTitle.Text.Trim <> "" Then
                    dt.Rows(i)("EmpTitle") = txtEmpTitle.Text.Trim
                End If
                '-------
                'Role
                '-------
                '11/18/06 changed case of ddEmpRole.Text to catch "Employee"
                If chkEmpRole.Checked = True And (CStr(ddEmpRole.SelectedItem.Text) <> "") Then
                    ' Stores the dropdown position, not its text, so the stored role depends on
                    ' the order of the items in ddEmpRole.
                    dt.Rows(i)("EmpRole") = ddEmpRole.SelectedIndex
                End If
                '-------------
                'Submits to
                '-------------
                'Patch 5.556 7/22/2013
                'Remove reference to EmpRole, SubmitTo is independent of it
                If chkEmpSubmitTo.Checked = True And (CStr(ddSubmitTo.SelectedItem.Text) <> "") Then
                    ' Like EmpRole, SubmitTo receives the selected index of ddSubmitTo.
                    dt.Rows(i)("SubmitTo") = ddSubmitTo.SelectedIndex
                End If
                '------
                'City
                '------
                If chkEmpCity.Checked = True And txtEmpCity.Text.Trim <> "" Then
                    dt.Rows(i)("EmpCity") = txtEmpCity.Text.Trim

                End If
                '---------
                'Country
                '--------
                If chkEmpCountry.Checked = True And txtEmpCountry.Text.Trim <> "" Then
                    dt.Rows(i)("EmpCountry") = txtEmpCountry.Text.Trim

                End If
                '--------
                'State
                '--------
                If chkEmpState.Checked = True And txtEmpState.Text.Trim <> "" Then
                    dt.Rows(i)("EmpState") = txtEmpState.Text.Trim
                End If
                '-------
                'Zip
                '-------
                If chkEmpZIP.Checked = True And txtEmpZip.Text.Trim <> "" Then
                    dt.Rows(i)("EmpZip") = txtEmpZip.Text.Trim
                End If
                '-----------------
                'Emergency Name
                '-----------------
                If chkEmpConName.Checked = True And txtContactName.Text <> "" Then
                    dt.Rows(i)("EmpContact") = txtContactName.Text.Trim
                End If
                '-----------------
                'Emergency Relationship
                '-----------------
                If chkEmpConRelation.Checked = True And txtContactRelationship.Text <> "" Then
                    dt.Rows(i)("EmpContactRelation") = txtContactRelationship.Text.Trim
                End If
                '---------------
                'Vacation Hours
                '---------------
                If chkEmpVaccHrs.Checked = True And txtVacHrs.Text <> "" Then
                    dt.Rows(i)("EmpVac") = txtVacHrs.Text.Trim
                End If
                '-------------
                ' Hol Hours
                '-------------
                If chkEmpHolHrs.Checked = True And txtHolHrs.Text <> "" Then
                    dt.Rows(i)("EmpHol") = txtHolHrs.Text.Trim
                End If
                '-----------
                'Sick Hours
                '-----------
                If chkEmpSickHrs.Checked = True And txtSickHrs.Text <> "" Then
                    dt.Rows(i)("EmpSick") = txtSickHrs.Text.Trim
                End If
                '------------------------
                'Standard Daily Hours
                '------------------------
                If chkStanHrsDaily.Checked = True And txtStanHrsDaily.Text <> "" Then
                    dt.Rows(i)("StandardDayHours") = txtStanHrsDaily.Text.Trim
                End If
                '--------------------------
                'Standard Weekly / Monthly Hours
                '--------------------------
                If chkEmpStanHrsWeekly.Checked = True And txtStanHrsWeekly.Text <> "" Then
                    dt.Rows(i)("StandardHours") = txtStanHrsWeekly.Text.Trim
                End If
                '---------
                'Auto OT
                '---------
                If chkAutoOT.Checked = True Then
                    ' Unlike the other fields, AutoOTCheck is always written, as -1 or 0 from
                    ' chkAutoOT, on every selected employee.
                    dt.Rows(i)("AutoOTCheck") = -1
                ElseIf chkAutoOT.Checked = False Then
                    dt.Rows(i)("AutoOTCheck") = 0
                End If

                '-----------------------
                'Comp Time //Employee Master Changes Comp Time Frequency
                '----------------------
                If cmbEmpFrquency.Checked = True And (ddCTFreq.SelectedItem.Text <> "") Then
                    ' Comp time frequency is also stored as the dropdown index.
                    dt.Rows(i)("CompTimeFreq") = ddCTFreq.SelectedIndex
                End If

                '----------------------------------------------
                'Comp Time Hrs per pay period Text box
                '---------------------------------------------
                If chkHrsCT.Checked = True And txtCompTimeHrs.Text <> "" Then
                    dt.Rows(i)("CompTimeHours") = txtCompTimeHrs.Text.Trim
                End If

                '---------------
                ' Employee NSS
                '--------------
                If chkSecurity.Checked = True AndAlso ddEmpSecurity.SelectedItem.Text.Trim <> "" Then
                    Try
                        ' Security rows are written for this employee before the Employee row is
                        ' saved, and the template name is then recorded in EmpNSS. A failure is
                        ' rethrown to the outer handler.
                        fp_SecuritySave(dt.Rows(i)("EmployeeID").ToString.Trim)
                        dt.Rows(i)("EmpNSS") = ddEmpSecurity.SelectedItem.Text.Trim
                    Catch exc As Exception
                        Throw
                    End Try
                End If

                '-------------------------------------
                'Cost Rate (changed to pay rate 7/23/13))
                '--------------------------------------
                If chkEmpCostRate.Checked = True And txtCostRate.Text <> "" Then
                    ' Parsed with currency styles under the current culture, so a currency symbol
                    ' or thousands separators are accepted. Text that does not parse throws and
                    ' aborts the whole batch.
                    dt.Rows(i)("EmpCostRate") = Decimal.Parse(txtCostRate.Text.Trim, System.Globalization.NumberStyles.Currency)
                End If

                '-----------------
                ' Bill Rate -> Der Rate
                '------------------
                If chkEmpBillRate.Checked = True And txtBillRate.Text <> "" Then
                    dt.Rows(i)("EmpBillRate") = Decimal.Parse(txtBillRate.Text.Trim, System.Globalization.NumberStyles.Currency)
                End If
                '------------------------
                ' Overhead factor 
                '-------------------------
                If chkEmpOHF.Checked = True And txtEmpOHF.Text <> "" Then
                    dt.Rows(i)("OverheadFactor") = txtEmpOHF.Text.Trim
                End If
                'Memoes
                If chkMemo.Checked = True And txtEmpMemo.Text <> "" Then

                    ' The memo option controls placement of the new text. Append Bottom gives
                    ' existing plus new, Overwrite replaces the memo, and any other choice puts
                    ' new text first. For example, with existing "A" and new "B" the results are
                    ' "AB", "B" or "BA". A null memo counts as empty.
                    Dim merge As String = ""

                    If MemoTextOptions.SelectedItem.Text = "Append Bottom" Then
                        merge = fp_MergeMemos(IIf(dt.Rows(i)("EmpMemo") Is DBNull.Value, "", dt.Rows(i)("EmpMemo")), gf_CleanString(txtEmpMemo.Text.Trim))
                        dt.Rows(i)("EmpMemo") = gf_CleanString(merge)
                    ElseIf MemoTextOptions.SelectedItem.Text = "Overwrite" Then
                        dt.Rows(i)("EmpMemo") = gf_CleanString(txtEmpMemo.Text.Trim)
                    Else
                        merge = fp_MergeMemos(txtEmpMemo.Text.Trim, IIf(dt.Rows(i)("EmpMemo") Is DBNull.Value, "", dt.Rows(i)("EmpMemo")))
                        dt.Rows(i)("EmpMemo") = gf_CleanString(merge)
                    End If

                End If

                ' Every processed row gets a UTC timestamp and an event log entry, whether or not
                ' any ticked field changed.
                dt.Rows(i)("LastUpdated") = Date.UtcNow
                WriteToEventLogFile(Session("gs_UserID").Trim.ToUpper & "~" & "Employee" & "~" & "Modify" & "~" & dt.Rows(i)("EmployeeID"), "Employee Batch Update", "Update", dt.Rows(i)("EmployeeID"))

            Next

            ' The builder derives the UPDATE from the SELECT's schema, which it can do because the
            ' select is a single-table query on Employee.
            dbCommand.UpdateCommand = objCommandBuilder.GetUpdateCommand

            ' Only rows marked as modified are sent; every filled row has at least LastUpdated
            ' changed, so all of them are written.
            dbCommand.Update(dt)
            '6/12/2013000
            TimeLockRegLic.ff_WriteSettings("GENERAL", "G_DTEMPLOYEE", Now.ToUniversalTime, HttpContext.Current.Session("gs_SettingPath"))
            ' Records the employee-data change time in the settings file before showing the
            ' success message on the client.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")


            ' Hiding the grid after a successful save means the next save needs the grid shown
            ' again.
            If gridEmployee.Visible = True Then
                gridEmployee.Visible = False
            End If

        Catch ex As Exception
            ' The exception is logged and replaced by a generic alert, so nothing propagates to
            ' the page.
            gp_ExceptionHandler(ex)
            Alert.Show("An Unknown Error Occurred while applying the changes.Please Contact Technical Support for Assistance", "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Plain concatenation with no separator; the caller decides the order of the two arguments.
    ''' </summary>
    Private Function fp_MergeMemos(ByVal pExistingString As String, ByVal pNewString As String) As String
        Dim merge As String = pExistingString & pNewString
        Return (merge)
    End Function

    ''' <summary>
    ''' Replaces fixed captions with the customised employee labels held in session.
    ''' </summary>
    Private Sub fp_ApplyCustomLabels()
        'Change title bar label
        Page.Title = Session("gs_Employee_CusLabels_0") & " Batch Change"
        'Employees label
        optEmps.Text = Session("gs_Employee_CusLabels_0") & "(s):"
        chkEmpState.Text = Session("gs_Employee_CusLabels_10")
        chkEmpZIP.Text = Session("gs_Employee_CusLabels_11")

    End Sub

    ''' <summary>
    ''' Caps the input length of each text field; the limits are enforced only in the browser.
    ''' </summary>
    Private Sub fp_SetMaxLength()

        txtEmpState.MaxLength = 3
        txtEmpCity.MaxLength = 45
        txtEmpCountry.MaxLength = 35
        txtEmpDept.MaxLength = 50
        txtEmpTitle.MaxLength = 30
        txtContactName.MaxLength = 50
        txtContactRelationship.MaxLength = 22
        txtVacHrs.MaxLength = 6
        txtHolHrs.MaxLength = 6
        txtSickHrs.MaxLength = 6
        txtStanHrsWeekly.MaxLength = 8
        txtStanHrsDaily.MaxLength = 8
        txtCostRate.MaxLength = 16
        txtBillRate.MaxLength = 16
        txtEmpOHF.MaxLength = 16


    End Sub

    ''' <summary>
    ''' Writes one employee's security rows. With "Default" or an empty name, every module id from 0
    ''' to GI_TOTAL_SEC_MODULES gets the default settings. Otherwise, each module present in the
    ''' named template is copied, while module 0 keeps the employee's own part before the first "|".
    ''' </summary>
    Private Sub fp_SecuritySave(ByVal pEmpID As String)
        '----------------------------------------------
        'Save the Security when employee info is saved
        '---------------------------------------------

        Dim SecuritySetting As String = String.Empty
        Dim sSelSql As String = String.Empty
        Dim sMessage As String = String.Empty

        '-------------------
        'fp_SecuritySave
        '-------------------
        Select Case ddEmpSecurity.SelectedItem.Text
            '-----------------------
            'Set All Null
            '-----------------------
            Case "Default", ""
                ' The default settings are built from the encrypted employee ID with the "H"
                ' argument, once per module id.
                For ind As Integer = 0 To GI_TOTAL_SEC_MODULES
                    SecuritySetting = gf_getDefaultSecuritySettings(DoEncrypt(pEmpID), "H", ind)
                    gf_setSecuritySettings(ind, pEmpID, SecuritySetting, sMessage)
                Next
            Case Else
                'Get the Name settings
                Dim sNameSettings As String
                sNameSettings = ""
                Dim selCMD As New OleDbCommand
                Dim dt As New DataTable
                Dim ad As OleDbDataAdapter
                Dim i As Integer
                Try
                    ' gp_cnGlobal(True) is called before the session connection is used by the
                    ' scalar query below.
                    gp_cnGlobal(True)
                    'get the name settings
                    sSelSql = "SELECT Settings FROM SecurityTable WHERE ModuleID = 0 AND EmployeeID = ?"
                    selCMD.CommandText = sSelSql
                    selCMD.CommandType = CommandType.Text
                    selCMD.Connection = Session("cnGlobal")
                    selCMD.Parameters.AddWithValue("?", pEmpID.Trim)
                    ' Appending "" turns a missing row or a DBNull result into an empty string, so
                    ' the check below covers both.
                    sNameSettings = selCMD.ExecuteScalar & ""

                    ' If the employee has no module 0 row, the encrypted employee ID is used as
                    ' the prefix instead.
                    If sNameSettings.Trim = "" Then
                        sNameSettings = DoEncrypt(pEmpID) & "|"
                    Else
                        ' Keeps only the text before the first "|" together with the bar itself;
                        ' for "P|old" the prefix becomes "P|".
                        Dim astr() As String = Split(sNameSettings, "|")
                        sNameSettings = astr(0) & "|"
                    End If

                    sSelSql = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName=?;"
                    ad = New OleDbDataAdapter(sSelSql, CType(Session("cnGlobal"), OleDbConnection))
                    ad.SelectCommand.Parameters.AddWithValue("?", ddEmpSecurity.SelectedItem.Text.Trim)
                    ad.Fill(dt)


                    For i = 0 To dt.Rows.Count - 1
                        ' In module 0 the template's own prefix is swapped for the employee's. For
                        ' example, template "T|abc" with prefix "P|" gives "P|abc". Template text
                        ' with no "|" is used whole, because IndexOf returns -1 and Substring
                        ' starts at 0.
                        If CShort(dt.Rows(i)(0)) = 0 Then
                            Dim s As String = dt.Rows(i)(1) & ""
                            s = s.Substring(s.IndexOf("|") + 1)
                            SecuritySetting = sNameSettings & s & ""
                        Else
                            SecuritySetting = dt.Rows(i)(1) & ""
                        End If

                        ' Only modules that have a row in the template are written; modules it
                        ' lacks keep their current settings.
                        gf_setSecuritySettings(dt.Rows(i)(0), pEmpID, SecuritySetting, sMessage)
                    Next

                Catch ex As Exception
                    Throw
                Finally
                    If ad IsNot Nothing Then ad.Dispose()
                    ad = Nothing
                    dt.Dispose()
                    dt = Nothing
                    selCMD.Dispose()
                    selCMD = Nothing
                End Try

        End Select
    End Sub

    ''' <summary>
    ''' Switches to selecting individual employees and enables the employee picker. Both radio
    ''' buttons are set explicitly so that exactly one stays checked, including when the method is
    ''' called directly from Page_Load.
    ''' </summary>
    Protected Sub optEmps_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEmps.CheckedChanged
        txtEmpGroups.Enabled = False
        Image1.Enabled = True
        txtSelectEmp.Enabled = True
        imgListGroups.Visible = False
        txtSelectEmp.BackColor = Drawing.Color.White
        optEmps.Checked = True
        optEmpGrp.Checked = False
    End Sub

    ''' <summary>
    ''' The reverse of optEmps_CheckedChanged: it enables the group text box and its list button and
    ''' turns off the employee picker.
    ''' </summary>
    Protected Sub optEmpGrp_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEmpGrp.CheckedChanged
        txtSelectEmp.Enabled = False
        Image1.Enabled = False
        txtEmpGroups.Enabled = True
        imgListGroups.Visible = True

        txtEmpGroups.BackColor = Drawing.Color.White
        optEmpGrp.Checked = True
        optEmps.Checked = False
    End Sub

    ''' <summary>
    ''' The image button and the link both run the same batch change.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_ApplyBatchChange()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, so the client handlers are attached whatever path
    ''' the request took.
    ''' </summary>
    Private Sub EmployeeBatchChange_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
    End Sub

    ''' <summary>
    ''' Reads the EIDs query value and ticks the matching grid rows. For example, "_E1_E2_" becomes
    ''' "E1_E2_" after the first character is removed, and splitting with empty entries dropped
    ''' gives E1 and E2, so the summary reads "2 Selected".
    ''' </summary>
    Private Sub fp_GetBatchEmpIDs()
        'To preselect employees when this page is called from Employee Master
        'Takes in string of Emp Ids delimated by underscore ("_EID_EID_")
        'Emp Ids are enclosed in single quotes
        Dim EmpIDs() As String
        Dim EmpIDsStr As String
        Dim i As Integer
        Dim m As Integer
        EmpIDsStr = Request.QueryString("EIDs")
        If String.IsNullOrEmpty(EmpIDsStr) Then Exit Sub
        EmpIDsStr = EmpIDsStr.Remove(0, 1)
        EmpIDs = EmpIDsStr.Split(New Char() {CChar("_")}, StringSplitOptions.RemoveEmptyEntries)
        ' The count comes from the query string, not from how many grid rows actually matched.
        CountHiddenField.Value = EmpIDs.Length
        txtSelectEmp.Text = Convert.ToString(EmpIDs.Length) + " Selected"
        For i = 0 To EmpIDs.Length - 1
            For m = 0 To gridEmployee.Items.Count - 1
                ' The match is an exact, untrimmed comparison with the ID cell text, so an ID
                ' absent from the grid is counted but leaves no row ticked.
                If EmpIDs(i) = gridEmployee.Items(m).Cells(1).Text Then
                    CType(gridEmployee.Items(m).Cells(0).Controls(1), CheckBox).Checked = True
                End If
            Next m
        Next i

    End Sub

End Class
