' Saves the vendor edit form back into its Employee row. It first checks the inactive status and
' the login name, then runs the custom field validation. It then builds one UPDATE statement field
' by field and runs it on the shared connection in Session("cnGlobal"), which must already be
' open. After the update it may reprice fee schedule rows, adds or removes the WebUsers entry for
' the current product, saves security, and logs the change. Session("txtEmpID") selects the row,
' and Session("EmpMode") is left as "Edit" so that Page_Load treats later requests as editing an
' existing record.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web


Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    Private Sub fp_GeneralUpdate()

        Dim liRowCount As Integer
        Dim liErr As Short
        Dim liEmpRoleIndex As Short
        Dim liSubmitToRoleIndex As Short

        liEmpRoleIndex = ddEmpRole.SelectedIndex
        liSubmitToRoleIndex = ddSubmitTo.SelectedIndex
        ' An Inactive status is saved only when ff_IsEmpAssociatedWithProj returns True. Otherwise
        ' the method leaves before any check or write.
        If ddEmpStatus.SelectedValue = "Inactive" Then
            If ff_IsEmpAssociatedWithProj() = False Then Exit Sub
        End If

        Dim sSQLCmd As String
        Dim l_OleDbCommand As OleDbCommand
        Try

            'added to check valid LoginID
            If txtLogin.Text.Trim.ToUpper = "SUPERVISOR" Then
                ' The reserved name is compared after trimming and in upper case, so " supervisor
                ' " is rejected too.
                Alert.Show("This is a reserved Login Name. Please enter a different login name.", "alert")
                txtLogin.Focus()
                Exit Sub
            End If
            ' This counts other employees that already use the typed login. OleDb binds "?"
            ' markers by position, so the two AddWithValue calls must stay in this order whatever
            ' their names.
            Dim SqlCommand As New OleDbCommand("SELECT COUNT(EmployeeID) FROM Employee WHERE LoginID=? AND EmployeeID <> ?;", Session("cnGlobal"))
            SqlCommand.Parameters.AddWithValue("@LoginID", txtLogin.Text.Trim())
            SqlCommand.Parameters.AddWithValue("@EmployeeID", txtEmpID.Text.Trim())
            Dim LoginExistCount As Integer = CInt(SqlCommand.ExecuteScalar())
            SqlCommand.Dispose()

            If LoginExistCount > 0 Then
                ' When the login is taken, the box is overwritten with the value gf_ValidateID
                ' returns for this ID. Any exception in this block is swallowed, and the save goes
                ' on.
                txtLogin.Text = gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim() & "", Session("cnGlobal"), True, txtEmpID.Text)
            End If

        Catch ex1 As Exception

        End Try
        ' A failed validation returns before the UPDATE is built, so nothing is written.
        If Not objCustomUIVendor.ValidateOtherFieldsForTypes(Page) Then
            Return
        End If

        sSQLCmd = String.Empty

        Try
            sSQLCmd = "UPDATE Employee SET "

            ' Jet expects date literals in "#" delimiters, and the other providers take a quoted
            ' string. Both forms store the current time converted to UTC.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQLCmd += "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else
                sSQLCmd += "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
            End If
            sSQLCmd += gf_AppendSQLUpdateString("EmpSSN", gf_CleanString(txtEmpSS.Text), "String") + ","

            sSQLCmd += gf_AppendSQLUpdateString("EmpSalt", gf_CleanString(ddEmpName.SelectedValue), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpFName", gf_CleanString(txtEmpFName.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpMI", gf_CleanString(txtEmpMI.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpLName", gf_CleanString(txtEmpLName.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpCompany", gf_CleanString(txtCompany.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpTitle", gf_CleanString(txtEmpTitle.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpStreet", gf_CleanString(txtEmpStreet.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpStreet2", gf_CleanString(txtEmpstreet2.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpCity", gf_CleanString(txtEmpCity.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpState", gf_CleanString(txtEmpState.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpZip", gf_CleanPhoneNumber(txtEmpZip.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpCountry", gf_CleanString(txtEmpCountry.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpHPhone", gf_CleanPhoneNumber(txtEmpPhone.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("MobileNumber", gf_CleanPhoneNumber(txtMobNo.Text), "String") + ","

            sSQLCmd += gf_AppendSQLUpdateString("EmpExtension", txtEmpExt.Text, "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpHFax", gf_CleanPhoneNumber(txtEmpFax.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpEmail", gf_CleanString(txtEmpEmail.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpOther1", gf_CleanString(txtEmpOther1.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpOther2", gf_CleanString(txtEmpOther2.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("Status", ddEmpStatus.SelectedValue, "String") + ","

            sSQLCmd += gf_AppendSQLUpdateString("EmpMemo", gf_CleanString(txtEmpMemo.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpManager", txtMangr.Text, "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpNSS", ddEmpSecurity.SelectedValue, "String") + ","
            Session("ddEmpSecurity") = ddEmpSecurity.Text
            ' SelectedIndex matches the VenRoleIndex value, because fp_FillDropdownLists adds the
            ' roles in order 0 to 3.
            sSQLCmd += "EmpRole =  " & ddEmpRole.SelectedIndex & ","

            'removed employee as Manager functionality
            sSQLCmd += "SubmitTo = " & ddSubmitTo.SelectedIndex & ", "

            ' A True Boolean is -1 in VB, so multiplying by -1 writes 1 when checked and 0 when
            ' not.
            sSQLCmd += "BQUser = " & chkEmpBQUser.Checked * -1 & ", "

            ' An empty box falls back to the number in Session("Decimal_Places"). Math.Abs drops
            ' the sign, so "-12.5" is stored as 12.5. A non-numeric entry makes CDbl throw, and
            ' the outer Catch reports the failure.
            sSQLCmd += "EmpBillRate =   " & gf_ConvertNumToUSDecimal(System.Math.Abs(CDbl(IIf(txtEmpBR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpBR.Text.Trim())))) & ", "

            sSQLCmd += "EmpOTBillRate = " & gf_ConvertNumToUSDecimal(System.Math.Abs(CDbl(IIf(txtEmpBROT.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpBROT.Text.Trim())))) & ", "

            sSQLCmd += "EmpCostRate =   " & gf_ConvertNumToUSDecimal(System.Math.Abs(CDbl(IIf(txtEmpCR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCR.Text.Trim())))) & ", "

            sSQLCmd += "EmpOTCostRate = " & gf_ConvertNumToUSDecimal(System.Math.Abs(CDbl(IIf(txtEmpCROT.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCROT.Text.Trim())))) & ", "
            ' If Overhead Factor is zero, set it to 1 by default for new user.
            If (Session("txtOverHeadMult") = "0") Then
                Session("txtOverHeadMult") = "1"
            End If
            ' An empty or zero overhead factor is stored as 1. Any other value is stored as its
            ' absolute value, so "-1.5" becomes 1.5.
            sSQLCmd += "OverheadFactor = " & gf_ConvertNumToUSDecimal(System.Math.Abs(CDbl(IIf(txtOverHeadMult.Text.Trim.Equals(String.Empty) OrElse CDbl(txtOverHeadMult.Text.Trim()) = 0, 1, txtOverHeadMult.Text.Trim())))) & ", "
            'START: MAY2011

            If (ddHireMonth.SelectedValue = "MM") Or (ddHireDay.SelectedValue) = "DD" Or (ddHireYear.SelectedValue = "YYYY") Then
                ' If any of the three hire dropdowns still shows its placeholder, today's date is
                ' saved instead. The release, reminder and next dates are set to NULL in that
                ' case.
                ls_empHireDate = gf_ConvertDateToString(DateTime.Today.Day, DateTime.Today.Month, DateTime.Today.Year)
            Else
                ls_empHireDate = gf_ConvertDateToString(ddHireDay.SelectedItem.Text, ddHireMonth.SelectedItem.Text, ddHireYear.SelectedItem.Text)
            End If
            sSQLCmd += "EmpDateHired = '" & MakeUSDATE(ls_empHireDate, False) & "', "

            If (ddReleaseMonth.SelectedItem.Text = "MM") Or (ddReleaseDay.SelectedItem.Text = "DD") Or (ddReleaseYear.SelectedItem.Text = "YYYY") Then
                sSQLCmd += "EmpDateReleased = NULL, "
            Else
                ls_empReleaseDate = gf_ConvertDateToString(ddReleaseDay.SelectedItem.Text, ddReleaseMonth.SelectedItem.Text, ddReleaseYear.SelectedItem.Text)
                sSQLCmd += "EmpDateReleased = '" & MakeUSDATE(ls_empReleaseDate, False) & "', "
            End If
            'END: MAY2011
            sSQLCmd += gf_AppendSQLUpdateString("EmpContact", gf_CleanString(txtEmpDetFName.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpContactRelation", gf_CleanString(txtEmpRelation.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpContactPhone", gf_CleanPhoneNumber(txtEmpPh.Text), "String") + ","

            sSQLCmd += "EmpReminderOnOff = " & chkEmpDate.Checked * -1 & ", "

            If (ddRemindMonth.SelectedItem.Text = "MM") Or (ddRemindDay.SelectedItem.Text = "DD") Or (ddRemindYear.SelectedItem.Text = "YYYY") Then
                sSQLCmd += "EmpReminderDate = NULL, "
            Else
                ls_remindDate = gf_ConvertDateToString(ddRemindDay.SelectedItem.Text, ddRemindMonth.SelectedItem.Text, ddRemindYear.SelectedItem.Text)
                sSQLCmd += "EmpReminderDate = '" & MakeUSDATE(ls_remindDate, False) & "', "
            End If

            If (ddNxtRemindMonth.SelectedItem.Text = "MM") Or (ddNxtRemindDay.SelectedItem.Text = "DD") Or (ddNxtRemindYear.SelectedItem.Text = "YYYY") Then
                sSQLCmd += "EmpNextImpDate = NULL, "
            Else
                ls_empImpDate = gf_ConvertDateToString(ddNxtRemindDay.SelectedItem.Text, ddNxtRemindMonth.SelectedItem.Text, ddNxtRemindYear.SelectedItem.Text)
                sSQLCmd += "EmpNextImpDate = '" & MakeUSDATE(ls_empImpDate, False) & "', "
            End If

            sSQLCmd += "EmpLoadReminder = " & chkEmpRemind.Checked * -1 & ", "

            sSQLCmd += gf_AppendSQLUpdateString("EmpReminderMessage", gf_CleanString(txtEmpRemindMess.Text), "String") + ","

            sSQLCmd += gf_AppendSQLUpdateString("EmpOther3", gf_CleanString(txtEmpOther3.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpOther4", gf_CleanString(txtEmpOther4.Text), "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("EmpOther5", gf_CleanString(txtEmpOther5.Text), "String") + ","
            ' The checkbox becomes 1 or 0, the same as the other flags, but it is passed through
            ' the string helper.
            sSQLCmd += gf_AppendSQLUpdateString("AutoApproveTime", (chkAutoApproveTE.Checked) * -1, "String") + ","
            sSQLCmd += gf_AppendSQLUpdateString("AutoApproveExpense", (chkAutoApproveEL.Checked) * -1, "String") + ","

            ' A blank box is also set to 0 on the form, so the page shows the value that was
            ' saved.
            If Trim(txtEmpPerDay.Text) = "" Then
                txtEmpPerDay.Text = 0
                sSQLCmd += "StandardDayHours = " & gf_CleanString(txtEmpPerDay.Text) + ", "
            Else
                sSQLCmd += "StandardDayHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerDay.Text)) + ", "
            End If

            If Trim(txtEmpPerWeek.Text) = "" Then
                txtEmpPerWeek.Text = 0
                sSQLCmd += "StandardHours = " & gf_CleanString(txtEmpPerWeek.Text) + ", "
            Else
                sSQLCmd += "StandardHours = " & gf_CleanString(gf_ConvertNumToUSDecimal(txtEmpPerWeek.Text)) + ", "
            End If

            sSQLCmd += "AutoOTCheck = " & chkEmpAutoOvertime.Checked * -1 & ", "
            If txtLogin.Text.Trim = "" Then
                ' A blank login is filled with the value gf_ValidateID generates for this employee
                ' ID.
                sSQLCmd += gf_AppendSQLUpdateString("LoginID", gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text & "", Session("cnGlobal"), True, txtEmpID.Text.Trim()), "String") + ","
            Else
                sSQLCmd += gf_AppendSQLUpdateString("LoginID", txtLogin.Text.Trim, "String") + ","
            End If
            sSQLCmd += gf_AppendSQLUpdateString("DefaultGroupID", txtVendorDefaultGroup.Text, "String") + ","

            Select Case ddVendorCurrency.SelectedItem.Value
                ' The empty GUID marks "no currency", so an empty string goes to the helper in
                ' place of the GUID.
                Case System.Guid.Empty.ToString
                    sSQLCmd = sSQLCmd & gf_AppendSQLUpdateString("CurrencyID", String.Empty, "guid", Session("gs_DataProvider")) + ", "
                Case Else
                    sSQLCmd = sSQLCmd & gf_AppendSQLUpdateString("CurrencyID", ddVendorCurrency.SelectedValue.ToString, "guid", Session("gs_DataProvider")) + ", "
            End Select
            Dim lsreminder As String = ""
            For liRowCount = 0 To gridVendor.Items.Count - 1
                ' The checkbox is taken as the second control in the first cell, so this depends
                ' on the grid template layout.
                ls_Checked = CType(gridVendor.Items(liRowCount).Cells(0).Controls(1), CheckBox).Checked
                If ls_Checked = True Then
                    ' Checked rows with "0" in column 6 go into the list ending in "þ", and other
                    ' checked rows go into the list ending in "þû".
                    If gridVendor.Items(liRowCount).Cells(6).Text = "0" Then
                        ls_strRemindersFor = ls_strRemindersFor & gridVendor.Items(liRowCount).Cells(1).Text & "þ"
                    Else
                        lsreminder = lsreminder & gridVendor.Items(liRowCount).Cells(1).Text & "þû"
                    End If
                End If
            Next
            lsreminder = "þû" & lsreminder
            ' For example, with rows A (column 6 "0") and B (other) checked and ls_strRemindersFor
            ' starting empty, this gives "þAþþûBþû". The Replace below then gives "þAþûBþû".
            ls_strRemindersFor = "þ" & ls_strRemindersFor & lsreminder

            If ls_strRemindersFor <> "" Then
                ' This fragment ends without a comma, unlike the ones before it, because the WHERE
                ' clause follows directly.
                sSQLCmd += gf_AppendSQLUpdateString("ReminderFor", ls_strRemindersFor.Replace("þþ", "þ").ToString(), "String") + ""
            Else
                sSQLCmd += gf_AppendSQLUpdateString("ReminderFor", txtMangr.Text, "String") + ""
            End If
            ' The row is chosen by Session("txtEmpID"), not by the ID text box.
            sSQLCmd += " WHERE EmployeeID = '" & Session("txtEmpID") & "';"

            l_OleDbCommand = New OleDbCommand(sSQLCmd, Session("cnGlobal"))
            l_OleDbCommand.ExecuteNonQuery()

            ' Fee schedules are repriced only when a previous cost rate was recorded, the cost
            ' rate changed, the client set hdnFSDirectMulti to "true", and ViewState allows it.
            If hdnPreviousCostRateValue.Value <> "" AndAlso (hdnPreviousCostRateValue.Value <> txtEmpCR.Text.Trim AndAlso hdnFSDirectMulti.Value = "true" AndAlso ViewState("SFSUpdateSecurity") = True) Then
                ' Both parameters receive the new cost rate, so the bill rate becomes multiplier
                ' times cost. A cost of 50 with a multiplier of 2.5 gives 125. Rows with a NULL
                ' multiplier are left as they are.
                Using lFeeScheduleCommand As New OleDbCommand("UPDATE FeeScheduleDetail SET FSCostRate=?, FSBillRate=FSDirectMulti*? WHERE EmployeeID=? AND FSDirectMulti IS NOT NULL", Session("cnGlobal"))
                    lFeeScheduleCommand.Parameters.AddWithValue("@FSCostRate", CDec(IIf(txtEmpCR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCR.Text.Trim)))
                    lFeeScheduleCommand.Parameters.AddWithValue("@FSBillRate", CDec(IIf(txtEmpCR.Text.Trim.Equals(String.Empty), Session("Decimal_Places"), txtEmpCR.Text.Trim)))
                    lFeeScheduleCommand.Parameters.AddWithValue("@EmployeeID", txtEmpID.Text.Trim)
                    lFeeScheduleCommand.ExecuteNonQuery()
                End Using
                ' The flag is reset so that a second save does not reprice again unless the client
                ' sets it once more.
                hdnFSDirectMulti.Value = "false"
            End If
            If chkWebUser.Checked Then
                'TSK-01649-This query will check ProductID
                sSQLCmd = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "';"
                l_OleDbCommand = New OleDbCommand(sSQLCmd, Session("cnGlobal"))
                ' A null count is skipped, so liErr keeps its current value. The query runs a
                ' second time to read the count.
                If IsDBNull(l_OleDbCommand.ExecuteScalar()) = False Then
                    liErr = l_OleDbCommand.ExecuteScalar()
                End If

                sSQLCmd = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & Session("txtEmpID") & "';"
                l_OleDbCommand = New OleDbCommand(sSQLCmd, Session("cnGlobal"))
                ' ExecuteScalar returns Nothing when no WebUsers row exists for this employee and
                ' product, meaning the employee is not yet a web user.
                If l_OleDbCommand.ExecuteScalar() = Nothing Then
                    'TASK-02128-If Selected Employee is not WebUser,then check no of paid users with existsing number of web users.
                    If liErr >= Session("gvi_NumOfPaidWebUsers") Then
                        ' The paid-user limit is checked only when adding a new web user.
                        ' Employees who are already web users keep their entry.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Status: You Cannot Mark Employee as BillQuick Web User as You have already assigned All Paid Users.'); </script>")
                        Session("chkEmpWebUser") = "0"
                    Else
                        ' The employee ID is upper-cased on insert, while the lookups above use it
                        ' as stored in session.
                        sSQLCmd = "INSERT INTO WebUsers (EmployeeID,ProductID) VALUES ('" & UCase(Session("txtEmpID")) & "','" & Session("ProdCode") & "');"
                        l_OleDbCommand = New OleDbCommand(sSQLCmd, Session("cnGlobal"))
                        l_OleDbCommand.ExecuteNonQuery()
                    End If
                End If
            Else
                'Checking user:Employee is having Product or not.
                'TSK-01649-This query will check ProductID
                sSQLCmd = "SELECT EmployeeID FROM WebUsers WHERE  WebUsers.ProductID = '" & Session("ProdCode") & "' AND EmployeeID='" & Session("txtEmpID") & "';"
                l_OleDbCommand = New OleDbCommand(sSQLCmd, Session("cnGlobal"))
                ' Unchecking the box removes an existing WebUsers entry through gf_DeleteRecord.
                ' Nothing is done when there is no entry.
                If l_OleDbCommand.ExecuteScalar() <> Nothing Then
                    gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "WebUsers", Session("gs_DataProvider"), Session("cnGlobal"))
                End If
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")

            ' Only the last command assigned to l_OleDbCommand is disposed here.
            l_OleDbCommand.Dispose()
            l_OleDbCommand = Nothing

            ' Page_Load reads this mode to lock the ID box and to tie Save to the update right on
            ' later requests.
            Session("EmpMode") = "Edit"

            gp_SaveEmployeeSecurity()

            'Add to Event Log
            Try
                ' Logging has its own handler, so a logging failure does not show the save error
                ' alert.
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Modify", txtEmpID.Text.Trim() & " ")
            Catch ex2 As Exception
                gp_ExceptionHandler(ex2)
            End Try
        Catch ex As Exception
            ' Commands that already ran before the failure are not undone by this code. Only the
            ' alert tells the user about the error.
            gp_ExceptionHandler(ex)
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try
    End Sub
End Class
