' Validates and saves a single time entry taken from the time-card form. The date is checked
' against the closing date and the session's allowed window, and the hours are checked next. The
' project's memo rule and budget membership are checked after that. Any failure registers a
' browser alert and returns False before a record is written. Otherwise a TimeEntry object is
' filled from form controls and Session settings and InsertTimeEntry is called, and its
' ReturnMessage chooses which client script reports the outcome.
Imports System.Data.OleDb
Imports System.Web
Imports WebSuite.BQWS_TimeEntry
Imports BusQueryAspNetAjaxModule.Ajax

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region "Global Declarations"

#Region "User Selected Items"

#End Region
#End Region

#Region "Form Controls"
#End Region

#Region "Time and Expense"

#Region "SaveTimeEntry"

    ''' <summary>
    ''' Returns False whenever a check refuses the entry, always after registering a client-side
    ''' message. Otherwise it returns InsertTimeEntry's result, whatever ReturnMessage says. Some
    ''' text boxes (hours, memo, description) are rewritten in place as a side effect.
    ''' </summary>
    Private Function saveTimeEntry() As Boolean

        Dim itimeDiff As Integer

        Dim lo_TimeEntry As TimeEntry
        Dim lb_RecDataAffected As Boolean

        Dim ls_EmpProj As String
        Dim ls_EmpProj2 As String
        Dim l_ReqMemo As Integer

        Dim ls_ActNum As String = ""
        ' The date string built from the three day, month and year dropdowns is used twice:
        ' through CDate for the checks, and later, wrapped in # signs, as TEDate.
        ls_ActNum = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)

        ' An entry dated exactly on the closing date is refused as well as earlier ones.
        If CDate(ls_ActNum) <= Session("gs_ClosingDate") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date are not permitted.'); </script>")
            Return (False)
        End If

        ' The result is today minus the entry date in days, so an entry three days old gives 3 and
        ' one due in two days gives -2.
        itimeDiff = DateDiff(DateInterval.Day, CDate(ls_ActNum), CDate(Now.ToShortDateString))

        ' The day-window limits apply only when the session does not allow adjusting dates beyond
        ' system settings.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim lON_dateEntryOLDER As Integer = Session("DATE_ENT_OLDER")
            Dim lON_dateEntryGREATER As Integer = Session("DATE_ENT_GREATER")
            ' Today (0) is always allowed. With DATE_ENT_OLDER = 7, an entry 7 days old passes and
            ' one 8 days old is refused.
            Select Case itimeDiff
                Case 0
                Case Is > 0
                    If itimeDiff > lON_dateEntryOLDER Then
                        ' The \n sits inside the JavaScript string literal, so the alert shows the
                        ' message on two lines.
                        Dim stimeDiff As String = "Your security settings restrict you from recording a time entry \n"
                        stimeDiff = stimeDiff & "that is more than " & lON_dateEntryOLDER & " days old."
                        Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), _
                        "Alert1Message", _
                        "<script language=Javascript>" & _
                        "alert('" & stimeDiff & "') " & _
                        "</script>")
                        Return (False)
                    End If
                Case Is < 0
                    ' The sign is flipped for future dates: with DATE_ENT_GREATER = 5, itimeDiff
                    ' -6 gives 6 > 5 and is refused.
                    If -itimeDiff > lON_dateEntryGREATER Then
                        Dim stimeDiff As String = "Your security settings restrict you from recording a time entry \n"
                        stimeDiff = stimeDiff & "that is more than " & lON_dateEntryGREATER & " days in advance."
                        Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), _
                        "Alert1Message", _
                        "<script language=Javascript>" & _
                        "alert('" & stimeDiff & "') " & _
                        "</script>")
                        Return (False)
                    End If
            End Select
        End If

        ' Blank hour boxes become 0, so the numeric and negative checks below always see a value.
        If txtaHours.Text.Trim = "" Then
            txtaHours.Text = 0
        End If
        If txtTEHours.Text.Trim = "" Then
            txtTEHours.Text = 0
        End If

        If (Not HttpContext.Current.Session("cultureSetting") Is Nothing) Then

            ' Under the FINLAND culture setting a decimal point is swapped for a comma, e.g. 1.5
            ' becomes 1,5, before the numeric checks read the text.
            If (HttpContext.Current.Session("cultureSetting").ToString().ToUpper = "FINLAND") Then
                txtTEHours.Text = txtTEHours.Text.Replace(".", ",")
                txtaHours.Text = txtaHours.Text.Replace(".", ",")
            End If
        End If
        ' Hours that are not a number are refused before the comparison converts them.
        If Not IsNumeric(txtaHours.Text.Trim) Or Not IsNumeric(txtTEHours.Text.Trim) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Please enter valid hours.'); </script>")
            Return (False)
        End If
        ' The text is compared with 0 through VB's implicit numeric conversion. Either box below
        ' zero is refused unless the session allows negative entries.
        If Session("AllowNegTE") = False And (txtaHours.Text.Trim < 0 Or txtTEHours.Text.Trim < 0) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Negative Time Entry is not allowed.'); </script>")
            Return (False)
        End If

        If txtaHours.Text = "" Then
            txtaHours.Text = txtTEHours.Text
        End If
        If txtTEHours.Text = "" Then
            txtTEHours.Text = txtaHours.Text
        End If


#Region "Take out the Overtime rate if the activity chosen is one of the above"

        ls_EmpProj = String.Empty
        ls_EmpProj2 = String.Empty

        Dim ls_Activity As String = txtActivity.Text

        ' The four leave-type activity IDs are re-read from settings on each save (defaults
        ' GEN:VAC, GEN:SICK, GEN:HOL, GEN:COMP) and cached in Session.
        Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' The flag stays True only if it was already True in Session and the chosen activity is
        ' one of the four. Any other case writes False to both the Session value and the page
        ' field.
        If (ls_Activity = Session("gs_DefaultGENVAC") Or _
            ls_Activity = Session("gs_DefaultGENSICK") Or _
            ls_Activity = Session("gs_DefaultGENHOL") Or _
            ls_Activity = Session("gs_DefaultGENCOMP")) And (Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True) Then

            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = False
        End If

        ' Ticking overtime clears only the page field, so the TimeEntry object will not ignore OT
        ' rates. The Session value set above is left as it is.
        If chkOT.Checked = True Then
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

#End Region

        ' A JET provider maps to the Access database type; any other provider value maps to SQL.
        If Session("gs_DataProvider").ToString().ToUpper = "JET" Then
            lo_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lo_TimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If


        lo_TimeEntry.AllowOverTime = CBool(Session("gi_TEAllow_OT"))

        With lo_TimeEntry
            .EvaluateTEBillableOnly = CStr(fb_EvaluateTEBillableOnly)
            .EvaluateApplyToBHoursOnly = CStr(fb_ApplyToBHoursOnly)
            ' Single quotes are doubled so an ID containing an apostrophe stays inside the SQL
            ' literal.
            .ActivityTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)

            ' In view modes 0 and 2 the first box holds the employee and the second the project;
            ' other modes swap them. In every mode ls_EmpProj2 ends up holding the project ID.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                .EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                .ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                ls_EmpProj = txtEmpProj.Text.Trim
                ls_EmpProj2 = txtEmpProj2.Text.Trim
            Else
                .EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                .ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                ls_EmpProj = txtEmpProj2.Text.Trim
                ls_EmpProj2 = txtEmpProj.Text.Trim
            End If

        End With

        ' Assigned after the overtime checkbox has been applied to the page field.
        lo_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        ' When no project row matches, MAX yields DBNull. Appending "" turns that into an empty
        ' string, and Val gives 0, meaning no memo is required.
        l_ReqMemo = Val(lo_TimeEntry.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & ls_EmpProj2.Replace("'", "''") & "'") & "")

        If l_ReqMemo <> 0 Then
            If txtTEMemo.Text.Trim = "" Then
                ' A blank memo on a memo-required project is filled from the activity's default
                ' memo, converted by CRTF2Text. The entry is refused only when that default is
                ' empty too. The code reads the first activity row directly.
                If lo_TimeEntry.ActivityTable.Rows(0).Item("AC_Memo") & "" <> "" Then
                    txtTEMemo.Text = CRTF2Text(lo_TimeEntry.ActivityTable.Rows(0).Item("AC_Memo").ToString)
                Else
                    Alert.Show("Memo is a required field.", "alert")
                    Return (False)
                End If
            End If
        End If


        '-------------------------------------------------------------------------------------
        ' If the budgets are to be restricted by employee then make sure that this employee 
        ' is allowed.
        '------------------------------------------------------------------------------------- 

        If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "2" Then

            ' The budget-membership check runs only in view modes 0 and 2, when the project comes
            ' from the second box.
            Dim ls_BudgetID As String
            ls_BudgetID = lo_TimeEntry.ProjectTable.Rows(0).Item("BudgetID") & ""

            Dim ls_Use_EmpfromBudgetOnly As Short
            ' The restriction applies when this value is nonzero and the project has a budget.
            ls_Use_EmpfromBudgetOnly = lo_TimeEntry.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & ""

            If ls_Use_EmpfromBudgetOnly = True And ls_BudgetID <> "" Then

                Dim ls_ExtendedSQL As String

                ' First looks for the employee listed directly on the budget. The ? placeholders
                ' are positional, so parameters bind in the order they are added.
                ls_ExtendedSQL = "SELECT EmployeeID FROM BudgetActivity WHERE "
                ls_ExtendedSQL = ls_ExtendedSQL & "BudgetID = ? AND "
                ls_ExtendedSQL = ls_ExtendedSQL & "EmployeeID = ?;"

                Dim cmdEmpCheck1 As New OleDbCommand(ls_ExtendedSQL, Session("cnGlobal"))
                cmdEmpCheck1.Parameters.AddWithValue("@BudgetID", ls_BudgetID)
                ' The employee ID comes from the TimeEntry object's EmployeeID property, not from
                ' the text box.
                cmdEmpCheck1.Parameters.AddWithValue("@EmployeeID", lo_TimeEntry.EmployeeID & "")
                Dim readerEmpCheck1 As OleDbDataReader = cmdEmpCheck1.ExecuteReader()

                ' The reader is closed before the same command is run again on the same
                ' connection.
                If readerEmpCheck1.Read = False Then
                    readerEmpCheck1.Close()

                    ' The second lookup reuses the command and both parameters, now matching the
                    ' employee through an employee group attached to the budget.
                    ls_ExtendedSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                    ls_ExtendedSQL = ls_ExtendedSQL & "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                    ls_ExtendedSQL = ls_ExtendedSQL & "((BudgetActivity.BudgetID = ?) AND (EmployeeGroupDetail.EmployeeID = ?));"

                    cmdEmpCheck1.CommandText = ls_ExtendedSQL

                    readerEmpCheck1 = cmdEmpCheck1.ExecuteReader()

                    If readerEmpCheck1.Read = False Then
                        If (readerEmpCheck1.IsClosed = False) Then
                            readerEmpCheck1.Close()
                        End If
                        readerEmpCheck1 = Nothing
                        cmdEmpCheck1 = Nothing

                        ' The message is assembled from the project, employee and budget custom
                        ' labels stored in Session.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "BudgetMessage", "<script language=Javascript>alert('You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted.') </script>")
                        Return (False)
                    End If
                    readerEmpCheck1.Close()
                End If
                ' Reached when either lookup found a row. The reader may still be open here, so it
                ' is closed if needed.
                If readerEmpCheck1.IsClosed = False Then
                    readerEmpCheck1.Close()
                End If
                readerEmpCheck1 = Nothing
                cmdEmpCheck1 = Nothing
            End If
        End If

        ' When description editing is off, Description is not assigned by this code.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then
                ' Descriptions longer than 100 characters are cut to their first 100.
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If

            lo_TimeEntry.Description = txtTEDescription.Text
        End If
        lo_TimeEntry.GeneralTimeEntry = New BQWS_TimeEntry.GeneralTimeEntry(Session("cnGlobal"))
        lo_TimeEntry.GetCorrectRates = New DORVEDOR_TimeEntry.RatesForTimeEntry(Session("cnGlobal"))

        lo_TimeEntry.IsOverTime = chkOT.Checked
        lo_TimeEntry.ExtraWork = chkXtra.Checked

        ' A disabled billable checkbox means billability comes from the activity record. Otherwise
        ' the user's choice is used.
        If chkBillable.Enabled = False Then
            If Not lo_TimeEntry.ActivityTable Is Nothing Then
                lo_TimeEntry.Billable = lo_TimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")
            End If
        Else
            lo_TimeEntry.Billable = chkBillable.Checked
        End If

        ' Each tax box follows the same three rules: typed text is used, a hidden box gives 0, and
        ' a visible but empty box gives the fixed value 1234567890.
        If txtTETax1.Text <> "" Then
            lo_TimeEntry.Tax1 = txtTETax1.Text
        ElseIf txtTETax1.Visible = False Then
            lo_TimeEntry.Tax1 = 0
        Else
            lo_TimeEntry.Tax1 = 1234567890
        End If
        If txtTETax2.Text <> "" Then
            lo_TimeEntry.Tax2 = txtTETax2.Text
        ElseIf txtTETax2.Visible = False Then
            lo_TimeEntry.Tax2 = 0
        Else
            lo_TimeEntry.Tax2 = 1234567890
        End If
        If txtTETax3.Text <> "" Then
            lo_TimeEntry.Tax3 = txtTETax3.Text
        ElseIf txtTETax3.Visible = False Then
            lo_TimeEntry.Tax3 = 0
        Else
            lo_TimeEntry.Tax3 = 1234567890
        End If
        ' The time increment falls back to "15" when Session holds none.
        lo_TimeEntry.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))

        If ddStartTime.Visible() Then
            ' Start and stop combine today's date with the times chosen in the dropdowns.
            lo_TimeEntry.StartTime = CDate((Now.ToShortDateString & " " & ddStartTime.SelectedItem.Text).ToString)
            lo_TimeEntry.StopTime = CDate((Now.ToShortDateString & " " & ddStopTime.SelectedItem.Text).ToString)

            ' When this setting converts to True, the stop time becomes start plus the hours. For
            ' example, 09:00 with 2.5 hours gives 11:30. Zero or negative hours keep the
            ' dropdown's stop time.
            If gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "") Then
                Dim ldb_HoursForTimeEntry As Double
                ldb_HoursForTimeEntry = CDbl(txtTEHours.Text)
                If ldb_HoursForTimeEntry > 0.0 Then
                    lo_TimeEntry.StopTime = lo_TimeEntry.StartTime.AddHours(ldb_HoursForTimeEntry)
                End If

            End If
        Else
            lo_TimeEntry.StartTime = Nothing
            lo_TimeEntry.StopTime = Nothing
        End If

        If txtTEBillRate.Text <> "" Then lo_TimeEntry.BillRate = txtTEBillRate.Text
        If txtTECostRate.Text <> "" Then lo_TimeEntry.CostRate = txtTECostRate.Text

        ' Each hours field falls back to the other box when its own box is empty.
        If txtaHours.Text <> "" Then
            lo_TimeEntry.aHours = txtaHours.Text
        Else
            lo_TimeEntry.aHours = txtTEHours.Text
        End If
        If txtTEHours.Text <> "" Then
            lo_TimeEntry.TEHours = txtTEHours.Text
        Else
            lo_TimeEntry.TEHours = txtaHours.Text
        End If

        ' Flags are stored as -1 for checked and 0 for unchecked, matching VB's numeric True.
        If chkFlag1.Checked Then
            lo_TimeEntry.Flag1 = -1
        Else
            lo_TimeEntry.Flag1 = 0
        End If
        If chkFlag2.Checked Then
            lo_TimeEntry.Flag2 = -1
        Else
            lo_TimeEntry.Flag2 = 0
        End If
        If chkFlag3.Checked Then
            lo_TimeEntry.Flag3 = -1
        Else
            lo_TimeEntry.Flag3 = 0
        End If

        ' A missing increment defaults to "0.25" in Session. The US-format number is then
        ' converted to the global decimal format before CDec reads it.
        If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"

        lo_TimeEntry.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))
        lo_TimeEntry.IsApproved = chkApproved.Checked

        ' ApprovedBy is always the current user in upper case, whether or not the approved box is
        ' ticked.
        lo_TimeEntry.ApprovedBy = UCase(Session("gs_UserID"))
        ' The date string is wrapped in # delimiters, the VB date-literal form.
        lo_TimeEntry.TEDate = "#" & ls_ActNum & "#"
        lo_TimeEntry.Memo = txtTEMemo.Text

        If chkMemoOnJournal.Checked = False Then
            lo_TimeEntry.ShowMemoOnJournal = False
        Else
            lo_TimeEntry.ShowMemoOnJournal = True
        End If

        If chkMemoOnInvoice.Checked = False Then
            lo_TimeEntry.ShowMemoOnInvoice = False
        Else
            lo_TimeEntry.ShowMemoOnInvoice = True
        End If

        If chkSubmit.Checked = True Then
            ' The submit checkbox alone chooses between Submitted and NotSubmitted.
            lo_TimeEntry.ApprovalStatus = BQENUMS.BQWS_ApprovalStatus.Submitted
        Else
            lo_TimeEntry.ApprovalStatus = BQENUMS.BQWS_ApprovalStatus.NotSubmitted
        End If

        ' The custom field is copied only when Session holds the string "True".
        If Session("HasCustomField1") = "True" Then lo_TimeEntry.TEOther1 = txtTEOther1.Text
        lo_TimeEntry.Other1 = txtOther1.Text
        lo_TimeEntry.Other2 = txtOther2.Text
        lo_TimeEntry.Other3 = txtOther3.Text
        lo_TimeEntry.TEClassification = txtClassification.Text

        ' Account boxes hold text like "4000 . Fees"; only the part before the first " . " is
        ' kept, giving "4000".
        If String.IsNullOrWhiteSpace(txtIncomeAccount.Text) Then
            lo_TimeEntry.TEIncomeAccountID = ""
        Else
            lo_TimeEntry.TEIncomeAccountID = Split(txtIncomeAccount.Text, " . ")(0)
        End If
        If String.IsNullOrWhiteSpace(txtExpenseAccount.Text) Then
            lo_TimeEntry.TEExpenseAccountID = ""
        Else
            lo_TimeEntry.TEExpenseAccountID = Split(txtExpenseAccount.Text, " . ")(0)
        End If

        ' InsertTimeEntry reports whether data was affected, and its ReturnMessage decides which
        ' message the page shows below.
        lb_RecDataAffected = lo_TimeEntry.InsertTimeEntry()


        ' Three outcomes follow. Success with alerts turned off (-1) shows the message only in the
        ' status bar. Any other message is raised as an alert. Success with alerts on calls the
        ' client-side gf_DisplayUpdateAddMessage. In the first two cases a blank memo box is
        ' refilled from the object's Memo.
        If lo_TimeEntry.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>window.status='" & lo_TimeEntry.ReturnMessage & "' </script>")
            If txtTEMemo.Text = "" Then txtTEMemo.Text = CRTF2Text(lo_TimeEntry.Memo & "")
        ElseIf lo_TimeEntry.ReturnMessage.Trim.ToUpper <> "DATA SAVED SUCCESSFULLY." Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>alert('" & lo_TimeEntry.ReturnMessage & "') </script>")
            If txtTEMemo.Text = "" Then txtTEMemo.Text = CRTF2Text(lo_TimeEntry.Memo & "")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lo_TimeEntry.ReturnMessage & "','MID'); </script>")

        End If


        ' The return value comes from InsertTimeEntry, not from ReturnMessage.
        Return (lb_RecDataAffected)


    End Function

#End Region

#End Region


End Class
