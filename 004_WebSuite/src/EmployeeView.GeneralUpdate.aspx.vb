' Saves the edits made on the employee form back to that employee's row, then keeps related
' fee-schedule and web-user records in step with it. fp_GeneralUpdate first checks the required
' names, the five custom "other" fields and the login name, and stops early if a check fails. It
' then builds one long UPDATE statement from the form controls, runs it on the connection held in
' Session("cnGlobal") and calls fp_SecuritySave. Which row is updated comes from
' Session("txtEmpID"). Several class-level fields, such as ls_empHireDate, ls_strRemindersFor and
' ls_Checked, are filled here and kept after the call ends.
Imports WebSuite.mdlGProc
Imports System.Data.OleDb
Imports System.Web.UI.Page
Imports System.Web.Mail
Imports System.Web.UI.WebControls

Partial Public Class Employee_EmployeeView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Steps run in a fixed order: validation with early exits, the login duplicate check, the
    ''' employee UPDATE, the security save, the fee-schedule cost-rate update and the web-user add
    ''' or remove. Nothing runs inside a transaction. If a later step throws, the earlier statements
    ''' stay committed, yet the user still sees the error alert.
    ''' </summary>
    Private Sub fp_GeneralUpdate()
        Dim Command As OleDbCommand
        Dim ls_SQL As String = String.Empty
        Dim lc_OtherTextBoxIDs(4) As TextBox
        Dim lc_OtherTypes(4) As String
        Dim li_ID, i, j As Short

        i = CShort(ddEmpRole.SelectedIndex)
        j = CShort(ddSubmitTo.SelectedIndex)

        ' Trim makes a name made only of spaces count as blank. The alert is emitted as a client
        ' script block, and Exit Sub ends the save before anything is written.
        If Trim(txtEmpFName.Text) = "" Or Trim(txtEmpLName.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('First name and Last name are required fields and cannot be left blank .'); </script>")
            Exit Sub
        End If

        ' The text boxes and the type strings are paired by index, so fp_ValidateProjectOther can
        ' check each custom field against the type stored for it in session.
        lc_OtherTextBoxIDs(0) = txtEmpOther1
        lc_OtherTextBoxIDs(1) = txtEmpOther2
        lc_OtherTextBoxIDs(2) = txtEmpOther3
        lc_OtherTextBoxIDs(3) = txtEmpOther4
        lc_OtherTextBoxIDs(4) = txtEmpOther5

        ' These session keys must be set before the save runs. If one is missing, ToString on
        ' Nothing throws outside any Try, so the method fails before any write.
        lc_OtherTypes(0) = Session("ProOther1Type").ToString()
        lc_OtherTypes(1) = Session("ProOther2Type").ToString()
        lc_OtherTypes(2) = Session("ProOther3Type").ToString()
        lc_OtherTypes(3) = Session("ProOther4Type").ToString()
        lc_OtherTypes(4) = Session("ProOther5Type").ToString()

        If fp_ValidateProjectOther(lc_OtherTextBoxIDs, lc_OtherTypes) = False Then
            Exit Sub
        End If

        'Check duplicate webusers
        Try
            ' Upper-casing the login makes the reserved-name check ignore case and surrounding
            ' spaces, so " supervisor " is also refused.
            If txtLogin.Text.Trim.ToUpper = "SUPERVISOR" Then
                Alert.Show("This is a reserved login name. Please enter a different login name.", "alert")
                txtLogin.Focus()
                Exit Sub
            Else
                Dim duplicateids As String

                ' The query counts other employees with this login and leaves out the current
                ' EmployeeID. Single quotes are doubled so a name such as O'Neil stays inside the
                ' SQL string literal.
                duplicateids = "SELECT COUNT(EmployeeID) FROM Employee WHERE LoginID='" & txtLogin.Text.Trim.Replace("'", "''") & "' AND EmployeeID <> '" & txtEmpID.Text.Trim.Replace("'", "''") & "';"

                ' When another employee already has the login, the text box is overwritten with
                ' the value gf_ValidateID returns, and that value is what gets saved. An exception
                ' anywhere in this block is caught and ignored, so the update below still runs.
                If Int32.Parse(gf_ExecuteQueryScalar(duplicateids, Session("cnGlobal"))) > 0 Then
                    txtLogin.Text = gf_ValidateID("Employee", "LoginID", 50, "" & txtEmpID.Text.Trim & "", Session("cnGlobal"), True, txtEmpID.Text.Trim)
                End If
            End If
        Catch ex As Exception
        End Try

        ' Each column fragment below ends with a comma, because the statement is one
        ' comma-separated SET list. Only the final ReminderFor fragment omits it, since the WHERE
        ' clause follows directly.
        Try
            ls_SQL = "UPDATE Employee SET "
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' The timestamp is in UTC. Jet needs date literals wrapped in #, while other
                ' providers get the same MakeUSDATE text inside single quotes.
                ls_SQL &= "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
            Else
                ls_SQL &= "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            End If

            'EmpSSN field has not been updated in below code. Adding it below.
            ls_SQL &= gf_AppendSQLUpdateString("EmpSSN", gf_CleanString(txtEmpSS.Text), "String", "JET") & ","

            ' Most gf_AppendSQLUpdateString calls pass "JET" as the provider no matter which
            ' database Session("gs_DataProvider") names. Each returns one assignment fragment, and
            ' the caller adds the separator.
            ls_SQL &= gf_AppendSQLUpdateString("EmpSalt", Me.ddEmpSalute.SelectedValue, "String", "JET") & ","
            ls_SQL &= "EmpFName = '" & gf_CleanString(txtEmpFName.Text) & "', "

            ls_SQL &= gf_AppendSQLUpdateString("EmpMI", gf_CleanString(txtEmpMI.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpLName", gf_CleanString2(txtEmpLName.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpDepartment", gf_CleanString2(txtEmpDept.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpTitle", gf_CleanString2(txtEmpTitle.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpStreet", gf_CleanString2(txtEmpStreet.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpStreet2", gf_CleanString2(txtEmpstreet2.Text), "String", "JET") & ","

            ls_SQL &= gf_AppendSQLUpdateString("EmpCity", gf_CleanString2(txtEmpCity.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpState", gf_CleanString(txtEmpState.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpZip", gf_CleanPhoneNumber(txtEmpZip.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpCountry", gf_CleanString2(txtEmpCountry.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpHPhone", gf_CleanPhoneNumber(txtEmpPhone.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("MobileNumber", gf_CleanPhoneNumber(txtMobNo.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpExtension", gf_CleanPhoneNumber(txtEmpExt.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpHFax", gf_CleanPhoneNumber(txtEmpFax.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpEmail", gf_CleanString2(txtEmpEmail.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpOther1", gf_CleanString(txtEmpOther1.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpOther2", gf_CleanString(txtEmpOther2.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("Status", Me.ddEmpStatus.SelectedValue, "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpMemo", gf_CleanString(txtEmpMemo.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpManager", txtMangr.Text, "String", "JET") & ","

            ls_SQL &= gf_AppendSQLUpdateString("EmpNSS", Me.ddEmpSecurity.SelectedValue, "String", "JET") & ","

            ' Role and submit-to are stored as the position of the selected item, not its value.
            ' Reordering the items in either dropdown changes what the stored numbers mean.
            ls_SQL &= "EmpRole =  " & Me.ddEmpRole.SelectedIndex & ","
            ls_SQL &= "SubmitTo = " & Me.ddSubmitTo.SelectedIndex & ", "
            ' In VB, CInt(True) is -1 and CInt(False) is 0, so every checkbox column built this
            ' way receives -1 or 0.
            ls_SQL &= "BQUser = " & CInt(chkEmpBQUser.Checked) & ", "
            '978 Start
            ls_SQL &= "EmpBillRate =   " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpBR.Text.Trim().Equals(String.Empty), Session("Decimal_Places"), txtEmpBR.Text.Trim())))) & ", "
            '978 End
            ls_SQL &= "EmpOTBillRate = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpBROT.Text.Trim().Equals(String.Empty), Session("Decimal_Places"), txtEmpBROT.Text.Trim())))) & ", "
            ls_SQL &= "EmpCostRate =   " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpCR.Text.Trim().Equals(String.Empty), Session("Decimal_Places"), txtEmpCR.Text.Trim())))) & ", "
            ls_SQL &= "EmpOTCostRate = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpCROT.Text.Trim().Equals(String.Empty), Session("Decimal_Places"), txtEmpCROT.Text.Trim())))) & ", "
            If Session("txtOverHeadMult") = "0" Then
                Session("txtOverHeadMult") = "1"
            End If
            ' OrElse skips the CDbl call when the box is empty, so blank input does not throw. A
            ' blank or zero multiplier is saved as 1, and "2.5" is saved as 2.5.
            ls_SQL &= "OverheadFactor =   " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtOverHeadMult.Text.Trim().Equals(String.Empty) OrElse CDbl(txtOverHeadMult.Text.Trim()) = 0, 1, txtOverHeadMult.Text.Trim())))) & ", "
            ls_SQL &= gf_AppendSQLUpdateString("EPPayPeriod", gf_CleanString(txtEmpPayPeriod.Text), "String", "JET") & ","
            ls_SQL &= "EPSalary = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpPayAmt.Text.Trim().Equals(String.Empty), 0, txtEmpPayAmt.Text.Trim())))) & ", "
            ls_SQL &= "EmpAutoDeposit = " & CInt(chkEmpAutoDep.Checked) & ", "
            ls_SQL &= gf_AppendSQLUpdateString("EmpBankAcct", gf_CleanString(txtEmpAccNo.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpBankRtng", gf_CleanString(txtEmpBankRoute.Text), "String", "JET") & ","
            ' If any of the three hire-date dropdowns still shows its placeholder, today's date is
            ' saved as the hire date. The same placeholder test makes the raise, release and
            ' reminder dates below NULL instead.
            If ddHireMonth.SelectedValue = "MM" Or ddHireDay.SelectedValue = "DD" Or ddHireYear.SelectedValue = "YYYY" Then
                ls_empHireDate = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                ' gf_ConvertDateToString takes day, month and year in that order. Swapping the
                ' arguments here or in the calls below would silently store a different date.
                ls_empHireDate = gf_ConvertDateToString(Me.ddHireDay.SelectedItem.Text, Me.ddHireMonth.SelectedItem.Text, Me.ddHireYear.SelectedItem.Text)
            End If

            ls_SQL &= "EmpDateHired = '" & MakeUSDATE(ls_empHireDate, False) & "', "
            If ddRaiseMonth.SelectedItem.Text = "MM" Or ddRaiseday.SelectedItem.Text = "DD" Or ddRaiseYear.SelectedItem.Text = "YYYY" Then
                ls_SQL &= "EPDateLastRaise = NULL, "
            Else
                ls_empRaiseDate = gf_ConvertDateToString(Me.ddRaiseday.SelectedItem.Text, Me.ddRaiseMonth.SelectedItem.Text, Me.ddRaiseYear.SelectedItem.Text)
                ls_SQL &= "EPDateLastRaise = '" & MakeUSDATE(ls_empRaiseDate, False) & "', "
            End If
            If ddReleaseMonth.SelectedItem.Text = "MM" Or ddReleaseDay.SelectedItem.Text = "DD" Or ddReleaseYear.SelectedItem.Text = "YYYY" Then
                ls_SQL &= "EmpDateReleased = NULL, "
            Else
                ls_empReleaseDate = gf_ConvertDateToString(ddReleaseDay.SelectedItem.Text, ddReleaseMonth.SelectedItem.Text, ddReleaseYear.SelectedItem.Text)
                ls_SQL &= "EmpDateReleased = '" & MakeUSDATE(ls_empReleaseDate, False) & "', "
            End If

            ' The benefit values are passed as raw text with the "Number" type and are not run
            ' through gf_ConvertNumToUSDecimal or Math.Abs, unlike the rate fields above.
            ls_SQL &= gf_AppendSQLUpdateString("EmpPensionPerc", txtEmpPensPerc.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpPensionAmt", txtEmpPensAmt.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpMedPerc", txtEmpMedPerc.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpMedAmt", txtEmpMedAmt.Text, "Number", "JET") & ","

            'Dental Issue
            ls_SQL &= gf_AppendSQLUpdateString("EmpDentAmt", txtEmpDentalAmt.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpDentPerc", txtEmpDentalPerc.Text, "Number", "JET") & ","

            ls_SQL &= gf_AppendSQLUpdateString("EmpVisPerc", txtEmpVisionPerc.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpVisAmt", txtEmpVisionAmt.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpDefPymtPerc", txtEmpDeferPerc.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpDefPymt", txtEmpDeferAmt.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpCafeteriaPerc", txtEmpCafPerc.Text, "Number", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpCafeteriaAmt", txtEmpCafAmt.Text, "Number", "JET") & ","
            ' When a deduction box is blank, 0 is written both into the SQL and back into the text
            ' box, so the form shows 0 after the postback. Only the second percentage and the
            ' first amount go through Math.Abs, so the other two keep a negative sign.
            If Trim(txtEmpDedAmt1Perc.Text) = "" Then
                txtEmpDedAmt1Perc.Text = 0
                ls_SQL &= "EmpOtherDeduct1Perc = " & txtEmpDedAmt1Perc.Text & ", "
            Else
                ls_SQL &= "EmpOtherDeduct1Perc = " & gf_ConvertNumToUSDecimal(txtEmpDedAmt1Perc.Text) & ", "
            End If
            If Trim(txtEmpDedAmt2Perc.Text) = "" Then
                txtEmpDedAmt2Perc.Text = 0
                ls_SQL &= "EmpOtherDeduct2Perc = " & txtEmpDedAmt2Perc.Text & ", "
            Else
                ls_SQL &= "EmpOtherDeduct2Perc = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(txtEmpDedAmt2Perc.Text))) & ", "
            End If
            If Trim(txtEmpDedAmt1Amt.Text) = "" Then
                txtEmpDedAmt1Amt.Text = 0
                ls_SQL &= "EmpOtherDeduct1Amt = " & txtEmpDedAmt1Amt.Text & ", "
            Else
                ls_SQL &= "EmpOtherDeduct1Amt = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(txtEmpDedAmt1Amt.Text))) & ", "
            End If
            If Trim(txtEmpDedAmt2Amt.Text) = "" Then
                txtEmpDedAmt2Amt.Text = 0
                ls_SQL &= "EmpOtherDeduct2Amt = " & txtEmpDedAmt2Amt.Text & ", "
            Else
                ls_SQL &= "EmpOtherDeduct2Amt = " & gf_ConvertNumToUSDecimal(txtEmpDedAmt2Amt.Text) & ", "
            End If

            ls_SQL &= gf_AppendSQLUpdateString("EPFedStatus", ddEmpFedStatus.SelectedItem.Value, "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPFedAllow", txtEmpFedAllow.Text, "String", "JET") & ","
            ' A blank extra federal amount becomes 0 rather than a session value, and any sign is
            ' dropped.
            ls_SQL &= "EPFedExtra = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpFedExtra.Text.Trim().Equals(String.Empty), 0, txtEmpFedExtra.Text.Trim())))) & ", "
            ls_SQL &= "EPDeferred = " & CInt(chkEmpDeffered.Checked) & ", "
            ls_SQL &= "EPFuta = " & CInt(chkEmpFuta.Checked) & ", "
            ls_SQL &= "EPFedTax = " & CInt(chkEmpIncTax.Checked) & ", "
            ls_SQL &= "EPMCare = " & CInt(chkEmpMedicare.Checked) & ", "
            ls_SQL &= "EPSSec = " & CInt(chkEmpSocSec.Checked) & ", "
            ls_SQL &= "EPPension = " & CInt(chkEmpPension.Checked) & ", "

            ls_SQL &= gf_AppendSQLUpdateString("EPStateStatus", ddEmpStateStatus.SelectedItem.Value, "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPStateAllow", txtEmpStateAllow.Text, "String", "JET") & ","
            ls_SQL &= "EPStateExtra = " & gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpStateExtra.Text.Trim().Equals(String.Empty), 0, txtEmpStateExtra.Text.Trim())))) & ", "
            ls_SQL &= gf_AppendSQLUpdateString("EPStateDI", gf_CleanString(txtEmpStateDI.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPStatesUI", gf_CleanString(txtStateUnemp.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPStateW2ID", gf_CleanString(txtEmpStateW2.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPStatesWH", gf_CleanString(txtStateWith.Text), "String", "JET") & ","

            ls_SQL &= gf_AppendSQLUpdateString("EPLocalStatus", ddEmpLocalStatus.SelectedItem.Value, "String", "JET") & ","
            ' A blank local allowance is stored as 0. Unlike the federal and state allowances,
            ' which are saved as strings, this one is written as a bare number.
            If Trim(txtEmpLocalAllow.Text) = "" Then
                txtEmpLocalAllow.Text = 0
                ls_SQL &= "EPLocalAllow = " & txtEmpLocalAllow.Text & ", "
            Else
                ls_SQL &= "EPLocalAllow = " & gf_ConvertNumToUSDecimal(txtEmpLocalAllow.Text) & ", "
            End If
            ls_SQL &= gf_AppendSQLUpdateString("EPLocalW2ID", gf_CleanString(txtEmpLocalW2.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPPayItemsStateDI", gf_CleanString(txtEmpStateDis.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPPayItemsSUI", gf_CleanString(txtEmpStateUnemp.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPPayItemsWH", gf_CleanString(txtEmpStateWith.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EPStateMisc", gf_CleanString(txtEmpStateMisc.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpContact", gf_CleanString(txtEmpDetFName.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpContactRelation", gf_CleanString(txtEmpRelation.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpContactPhone", gf_CleanPhoneNumber(txtEmpPh.Text), "String", "JET") & ","
            ' The vacation, holiday, sick and other-hours balances follow the same rule: blank
            ' becomes 0 in both the SQL and the text box, and anything else is converted to a
            ' US-format decimal.
            If Trim(txtEmpVacc.Text) = "" Then
                txtEmpVacc.Text = 0
                ls_SQL &= "EmpVac = " & txtEmpVacc.Text & ", "
            Else
                ls_SQL &= "EmpVac = " & gf_ConvertNumToUSDecimal(txtEmpVacc.Text) & ", "
            End If
            If Trim(txtEmpHol.Text) = "" Then
                txtEmpHol.Text = 0
                ls_SQL &= "EmpHol = " & txtEmpHol.Text & ", "
            Else
                ls_SQL &= "EmpHol = " & gf_ConvertNumToUSDecimal(txtEmpHol.Text) & ", "
            End If
            If Trim(txtEmpSick.Text) = "" Then
                txtEmpSick.Text = 0
                ls_SQL &= "EmpSick = " & txtEmpSick.Text & ", "
            Else
                ls_SQL &= "EmpSick = " & gf_ConvertNumToUSDecimal(txtEmpSick.Text) & ", "
            End If
            If Trim(txtEmpOthHour1.Text) = "" Then
                txtEmpOthHour1.Text = 0
                ls_SQL &= "EmpOtherHrs1 = " & txtEmpOthHour1.Text & ", "
            Else

                ls_SQL &= "EmpOtherHrs1 = " & gf_ConvertNumToUSDecimal(txtEmpOthHour1.Text) & ", "
            End If
            If Trim(txtEmpOthHour2.Text) = "" Then
                txtEmpOthHour2.Text = 0
                ls_SQL &= "EmpOtherHrs2 = " & txtEmpOthHour2.Text & ", "
            Else
                ls_SQL &= "EmpOtherHrs2 = " & gf_ConvertNumToUSDecimal(txtEmpOthHour2.Text) & ", "
            End If
            ' Both standard-hours values also pass through gf_CleanString after the decimal
            ' conversion, and they are written without quotes.
            If Trim(txtEmpPerDay.Text) = "" Then
                txtEmpPerDay.Text = 0
                ls_SQL &= "StandardDayHours = " & gf_CleanString(txtEmpPerDay.Text) & ", "
            Else
                ls_SQL &= "StandardDayHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerDay.Text)) & ", "
            End If
            If Trim(txtEmpPerWeek.Text) = "" Then
                txtEmpPerWeek.Text = 0
                ls_SQL &= "StandardHours = " & gf_CleanString(txtEmpPerWeek.Text) & ", "
            Else
                ls_SQL &= "StandardHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerWeek.Text)) & ", "
            End If
            ls_SQL &= "AutoOTCheck = " & CInt(chkEmpAutoOvertime.Checked) & ", "
            ls_SQL &= "EmpReminderOnOff = " & CInt(chkEmpDate.Checked) & ", "
            If Trim(txtCTHrs.Text) = "" Then
                txtCTHrs.Text = 0
                ls_SQL &= "CompTimeHours = " & txtCTHrs.Text & ", "
            Else
                ls_SQL &= "CompTimeHours = " & gf_ConvertNumToUSDecimal(txtCTHrs.Text) & ", "
            End If
            ' Comp-time frequency is stored as the selected item's position, the same as role and
            ' submit-to.
            ls_SQL &= "CompTimeFreq = " & Me.ddCTFreq.SelectedIndex & ", "

            If ddRemindMonth.SelectedItem.Text = "MM" Or ddRemindDay.SelectedItem.Text = "DD" Or ddRemindYear.SelectedItem.Text = "YYYY" Then
                ls_SQL &= "EmpReminderDate = NULL, "
            Else
                ls_empDate = gf_ConvertDateToString(ddRemindDay.SelectedItem.Text, ddRemindMonth.SelectedItem.Text, ddRemindYear.SelectedItem.Text)
                ls_SQL &= "EmpReminderDate = '" & MakeUSDATE(ls_empDate, False) & "', "
            End If
            If ddNxtRemindMonth.SelectedItem.Text = "MM" Or ddNxtRemindDay.SelectedItem.Text = "DD" Or ddNxtRemindYear.SelectedItem.Text = "YYYY" Then
                ls_SQL &= "EmpNextImpDate = NULL, "
            Else
                ls_empImpDate = gf_ConvertDateToString(ddNxtRemindDay.SelectedItem.Text, ddNxtRemindMonth.SelectedItem.Text, ddNxtRemindYear.SelectedItem.Text)
                ls_SQL &= "EmpNextImpDate = '" & MakeUSDATE(ls_empImpDate, False) & "', "
            End If
            ls_SQL &= "EmpLoadReminder = " & CInt(chkEmpRemind.Checked) & ", "

            ls_SQL &= gf_AppendSQLUpdateString("EmpReminderMessage", gf_CleanString(txtEmpRemindMess.Text), "String", "JET") & ","

            ls_SQL &= gf_AppendSQLUpdateString("EmpOther3", gf_CleanString(txtEmpOther3.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpOther4", gf_CleanString(txtEmpOther4.Text), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("EmpOther5", gf_CleanString(txtEmpOther5.Text), "String", "JET") & ","

            ' The checkbox result (-1 or 0) is sent with the "String" type, so these columns
            ' receive the text form of that number.
            ls_SQL &= gf_AppendSQLUpdateString("AutoApproveTime", CInt(chkAutoApproveTE.Checked), "String", "JET") & ","
            ls_SQL &= gf_AppendSQLUpdateString("AutoApproveExpense", CInt(chkAutoApproveEL.Checked), "String", "JET") & ","
            ' Start 515
            If Me.txtLogin.Text.Trim() = "" Then
                ls_SQL &= gf_AppendSQLUpdateString("LoginID", gf_ValidateID("Employee", "LoginID", 50, "" & txtEmpID.Text.Trim & "", Session("cnGlobal"), True, txtEmpID.Text.Trim), "String", "JET") & ","
            Else
                ' End 515
                ls_SQL &= gf_AppendSQLUpdateString("LoginID", Me.txtLogin.Text.Trim(), "String", "JET") & ","
            End If

            ls_SQL &= gf_AppendSQLUpdateString("DefaultGroupID", txtEmployeeDefaultGroup.Text, "String", "JET") & ","

            'Reminders for Wish List 748
            Dim active2 As String = ""

            ' Each checked grid row adds the text of cell 1 to one of two lists. Cell 0 must hold
            ' the checkbox as its second control, or the CType cast fails.
            For li_Row As Integer = 0 To gridEmployee.Items.Count - 1
                ls_Checked = CType(gridEmployee.Items(li_Row).Cells(0).Controls(1), CheckBox).Checked

                If ls_Checked = True Then
                    ' Rows whose cell 6 reads "0" go into ls_strRemindersFor with the þ separator.
                    ' All other rows go into active2 with the þû separator.
                    If gridEmployee.Items(li_Row).Cells(6).Text = "0" Then
                        ls_strRemindersFor &= gridEmployee.Items(li_Row).Cells(1).Text & "þ"
                    Else
                        active2 &= gridEmployee.Items(li_Row).Cells(1).Text & "þû"
                    End If
                End If
            Next

            ' Selecting the Guid.Empty entry sends an empty value for CurrencyID. Unlike the other
            ' columns, this one uses the session's real data provider for the "guid" fragment.
            If ddEmpCurrency.SelectedItem.Value = Guid.Empty.ToString() Then
                ls_SQL &= gf_AppendSQLUpdateString("CurrencyID", String.Empty, "guid", Session("gs_DataProvider")) & ", "
            Else
                ls_SQL &= gf_AppendSQLUpdateString("CurrencyID", Me.ddEmpCurrency.SelectedValue.ToString(), "guid", Session("gs_DataProvider")) & ", "
            End If


            ' Tracing the steps with ls_strRemindersFor initially empty: checked row A (cell 6
            ' "0") and row B (other) give "þAþ" plus "þûBþû", which is "þAþþûBþû". The Replace on
            ' the next lines then collapses the doubled þ into "þAþûBþû".
            active2 = "þû" & active2
            ls_strRemindersFor = "þ" & ls_strRemindersFor & active2

            If ls_strRemindersFor <> "" Then
                ls_SQL &= gf_AppendSQLUpdateString("ReminderFor", ls_strRemindersFor.Replace("þþ", "þ").ToString(), "String", "JET") & ""
            Else
                ls_SQL &= gf_AppendSQLUpdateString("ReminderFor", txtMangr.Text, "String", "JET") & ""
            End If

            ' The row to update comes from the session employee ID, not from the txtEmpID text box
            ' that the duplicate-login check used.
            ls_SQL += " WHERE EmployeeID = '" & Session("txtEmpID") & "';"

            ' The session connection must already be open. The command is only created here, not
            ' opened or closed.
            Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))

            Command.ExecuteNonQuery()

            ' Security settings are saved only after the employee row update has succeeded. If
            ' ExecuteNonQuery throws, this step is skipped.
            fp_SecuritySave(False, Session("txtEmpID"))

            'Direct Multiplier Option
            If hdnPreviousCostRateValue.Value <> "" Then
                If hdnPreviousCostRateValue.Value <> Me.txtEmpCR.Text.Trim Then ' code for changing cost rate from employee
                    If hdnFSDirectMulti.Value = "true" Then

                        If Me.ViewState("SFSUpdateSecurity") = True Then
                            ' The new cost rate is computed with the same blank fallback and
                            ' Math.Abs rule used for EmpCostRate, so both tables receive the same
                            ' number.
                            Dim ls_CostRate As String = gf_ConvertNumToUSDecimal(Math.Abs(CDbl(IIf(txtEmpCR.Text.Trim().Equals(String.Empty), Session("Decimal_Places"), txtEmpCR.Text.Trim()))))
                            gf_ExecuteQuery(Session("cnGlobal"), "UPDATE FeeScheduleDetail SET FSCostRate=" & ls_CostRate & ", FSBillRate=FSDirectMulti*" & ls_CostRate & " WHERE EmployeeID='" & Me.txtEmpID.Text.Trim.Replace("'", "''") & "' AND FSDirectMulti IS NOT NULL")
                            ' Clearing the flag stops the recalculation from running again on a
                            ' later save unless the page sets it back to "true".
                            hdnFSDirectMulti.Value = "false"
                        End If
                    End If
                End If
            End If

            If chkWebUser.Checked = True Then
                ' The count covers every web user of the current product, not just this employee.
                ' It is compared against the paid limit in Session("gvi_NumOfPaidWebUsers").
                ls_SQL = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "';"

                Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))
                If IsDBNull(Command.ExecuteScalar()) Then
                Else
                    ' li_ID stays 0 if the count comes back as DBNull. The query runs a second
                    ' time here to read the value.
                    li_ID = Command.ExecuteScalar()
                End If
                ls_SQL = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & Session("txtEmpID") & "';"

                Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))


                ' A new WebUsers row is added only when this employee has none yet. With a limit
                ' of 10 and 10 rows already present, the add is refused, and the session flag is
                ' reset to "0".
                If Command.ExecuteScalar = Nothing Then
                    If li_ID >= Session("gvi_NumOfPaidWebUsers") Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Status: You Cannot Mark Employee as BillQuick Web User as You have already assigned All Paid Users.'); </script>")
                        Session("chkEmpWebUser") = "0"
                    Else
                        ' The employee ID is stored upper-cased in WebUsers, while the lookups
                        ' above compare against the session value as it is.
                        ls_SQL = "INSERT INTO WebUsers (EmployeeID,ProductID) VALUES ('" & UCase(Session("txtEmpID")) & "','" & Session("ProdCode") & "');"

                        Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))
                        Command.ExecuteNonQuery()
                    End If
                End If

            Else
                ' When the web-user box is unchecked, an existing WebUsers row for this employee
                ' is removed. gf_DeleteRecord is keyed on EmployeeID.
                ls_SQL = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & Session("txtEmpID") & "';"

                Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))
                If Command.ExecuteScalar <> Nothing Then
                    gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "WebUsers", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
                End If
            End If

            ' The success message runs through the page's client function
            ' gf_DisplayUpdateAddMessage. It is registered even if the web-user limit alert was
            ' shown above.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")

            ' After a successful save the page switches to edit mode for later postbacks.
            Session("EmpMode") = "Edit"
            Command.Dispose()
            Command = Nothing

            ' Audit logging has its own Try, so a logging failure is reported through
            ' gp_ExceptionHandler without triggering the save-error alert.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Employee", "Modify", txtEmpID.Text.Trim + " ")
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try
        Catch ex As Exception
            ' Any failure in building or running the statements, including an unparseable number,
            ' lands here. The user sees a generic error, but statements that already ran stay
            ' applied.
            gp_ExceptionHandler(ex)
            Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try

    End Sub

End Class
