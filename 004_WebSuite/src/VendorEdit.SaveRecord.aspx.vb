' Saves a new vendor as a row in the Employee table from the edit page's controls and reports the
' outcome through client-side alerts. fp_SaveRecord checks the ID and login, fills in default
' rates and builds a DataRow whose INSERT is generated from an empty schema query. After that
' insert it adds an EmployeeGroupDetail row, saves the security settings and, if asked and within
' the paid-user limit, adds a WebUsers row. ff_IsDuplicateEmployeeID checks Session("txtEmpID")
' rather than the text box, so that session value must already hold the ID being saved. Every
' query runs on the OleDbConnection kept in Session("cnGlobal").
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.Mail
Imports System.Math
Imports System.Char
Imports System.Web.UI
Imports System.Web.HttpServerUtility

Partial Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

#Region " fp_SaveRecord "

    ''' <summary>
    ''' Returns True only after the Employee insert and the follow-up steps up to the success
    ''' message have run. Any early exit, rejected input or caught exception leaves the result at
    ''' its default, False.
    ''' </summary>
    Public Function fp_SaveRecord() As Boolean

        ' A blank or all-space ID stops the save before any database work, and the alert uses the
        ' session's custom label in place of the word "Vendor".
        If Trim(txtEmpID.Text) = "" Then

            Page.ClientScript.RegisterStartupScript(GetType(WebSuite.Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('" & Session.Item("VNDRCustonLabel") & " ID is a required field and cannot be left blank.'); </script>")
            Return False

        End If

        ' When the ID already exists, the page is reset through fp_ClickNew, and Exit Function
        ' returns the default False.
        If ff_IsDuplicateEmployeeID(Session("txtEmpID")) Then
            fp_ClickNew()
            Exit Function
        End If

        Dim lsql As String
        Dim ls_ProcName As String
        Dim Timestart As DateTime

        Try


            ' The check ignores case and surrounding spaces, so " supervisor " is rejected too.
            ' GoTo leaves the Try and jumps to the end of the function, so nothing is saved.
            If txtLogin.Text.Trim.ToUpper = "SUPERVISOR" Then

                Alert.Show("This is a reserved Login Name. Please enter a different login name.", "alert")
                txtLogin.Focus()
                GoTo ExitRoutine

            End If

            Dim sqlTempcmd As String

            ' Counts other employees that already use this login. The EmployeeID <> ? condition
            ' keeps a login that belongs to this same ID from counting as a clash.
            sqlTempcmd = "SELECT COUNT(EmployeeID) FROM Employee WHERE LoginID=? AND EmployeeID <> ?;"

            Dim loginCmd As New OleDbCommand(sqlTempcmd, CType(Session.Item("cnGlobal"), OleDbConnection))
            loginCmd.Parameters.AddWithValue("?", txtLogin.Text.Trim)
            loginCmd.Parameters.AddWithValue("?", txtEmpID.Text.Trim)
            Dim loginCount As Integer
            Try
                loginCount = Convert.ToInt32(loginCmd.ExecuteScalar())
            Finally
                loginCmd.Dispose()
            End Try

            If loginCount > 0 Then

                ' A login that is already taken is replaced with a value from gf_ValidateID, built
                ' from the employee ID, rather than rejected. The record is saved under that new
                ' login.
                txtLogin.Text = gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim & "", Session.Item("cnGlobal"), True, txtEmpID.Text)

            End If

        Catch ex As Exception

            'no code is required for catch, as this control is only for alert purpose 

        End Try

        'Current User is a reserved name and cannot be used as an ID
        If txtEmpID.Text.Replace(" ", "").ToUpper = "CURRENTUSER" Then
            ' Spaces are removed before comparing, so "Current User" and "currentuser" are both
            ' rejected.
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & Session.Item("VNDRCustonLabel") & " ID cannot be Current User, It is reserved .'); </script>")
            fp_ClickNew()
            Return False

        End If

        If txtEmpID.Text.ToUpper = "SUPERVISOR" Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('" & Session.Item("VNDRCustonLabel") & " ID cannot be Supervisor, It is reserved .'); </script>")
            fp_ClickNew()
            Return False

        End If

        ' Each rate block below works the same way. A value that is non-numeric, empty or exactly
        ' "0" falls through the empty If branch and is set to 1, while a non-empty number jumps
        ' past that line to the next label. For example, "abc", "" and "0" all become 1, and "45"
        ' is kept.
        If Not IsNumeric(txtEmpBR.Text.Trim) OrElse (txtEmpBR.Text = "0") Then
        ElseIf txtEmpBR.Text.Trim <> "" Then
            GoTo ValidateCost
        End If
        txtEmpBR.Text = 1

ValidateCost:
        If Not IsNumeric(txtEmpCR.Text.Trim) OrElse (txtEmpCR.Text = "0") Then
        ElseIf txtEmpCR.Text.Trim <> "" Then
            GoTo ValidateDBR
        End If
        txtEmpCR.Text = 1

ValidateDBR:
        If Not IsNumeric(txtEmpBROT.Text.Trim) OrElse (txtEmpBROT.Text = "0") Then
        ElseIf txtEmpBROT.Text.Trim <> "" Then
            GoTo ValidateDCR
        End If
        txtEmpBROT.Text = 1

ValidateDCR:
        If Not IsNumeric(txtEmpCROT.Text.Trim) OrElse (txtEmpCROT.Text = "0") Then
        ElseIf txtEmpCROT.Text.Trim <> "" Then
            GoTo ValidateOverheadMultiplier
        End If
        txtEmpCROT.Text = 1

ValidateOverheadMultiplier:
        ' Unlike the four rates, the overhead multiplier is reset only when it is non-numeric, so
        ' a 0 is kept.
        If Not IsNumeric(txtOverHeadMult.Text.Trim) Then
            txtOverHeadMult.Text = 1
        End If

        ' Checks the extra custom fields for this page; a failure ends the function without
        ' saving.
        If Not objCustomUIVendor.ValidateOtherFieldsForTypes(Page) Then
            GoTo ExitRoutine
        End If

        Try


            ' The 1 = 2 condition returns no rows, so Fill only loads the Employee columns. The
            ' OleDbCommandBuilder made from this adapter then generates the INSERT that Update
            ' runs.
            lsql = "SELECT Employee.* FROM Employee WHERE 1 = 2 ;"

            Dim cmd As OleDbDataAdapter
            cmd = New OleDbDataAdapter(lsql, CType(Session.Item("CnGlobal"), OleDbConnection))
            Dim ds As New DataTable
            Dim ins As OleDbCommandBuilder = New OleDbCommandBuilder(cmd)
            cmd.Fill(ds)

            Dim dr As DataRow
            dr = ds.NewRow()

            dr("EmployeeID") = txtEmpID.Text.Trim
            ' VB converts True to -1 with CInt, so -1 here and the CInt(checkbox) fields below all
            ' store True as -1 and False as 0.
            dr("IsSub") = -1
            dr("EmpSSN") = gf_ValidateConstraints(txtEmpSS.Text.Trim, "String")
            dr("EmpSalt") = gf_ValidateConstraints(ddEmpName.SelectedValue, "String")
            dr("EmpFName") = gf_ValidateConstraints(txtEmpFName.Text.Trim, "String")
            dr("EmpMI") = gf_ValidateConstraints(txtEmpMI.Text.Trim, "String")
            dr("EmpLName") = gf_ValidateConstraints(txtEmpLName.Text.Trim, "String")
            dr("EmpCompany") = gf_ValidateConstraints(txtCompany.Text.Trim, "String")
            dr("EmpTitle") = gf_ValidateConstraints(txtEmpTitle.Text.Trim, "String")
            dr("EmpStreet") = gf_ValidateConstraints(txtEmpStreet.Text.Trim, "String")
            dr("EmpManager") = gf_ValidateConstraints(txtMangr.Text.Trim, "String")
            dr("EmpStreet2") = gf_ValidateConstraints(txtEmpstreet2.Text.Trim, "String")
            dr("EmpCity") = gf_ValidateConstraints(txtEmpCity.Text.Trim, "String")
            dr("EmpState") = gf_ValidateConstraints(txtEmpState.Text.Trim, "String")
            dr("EmpMemo") = gf_ValidateConstraints(gf_CleanString(txtEmpMemo.Text), "String")
            dr("EmpZip") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpZip.Text), "String")
            dr("EmpCountry") = gf_ValidateConstraints(txtEmpCountry.Text.Trim, "String")
            dr("EmpHPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpPhone.Text), "String")
            dr("EmpExtension") = gf_ValidateConstraints(txtEmpExt.Text.Trim, "String")
            dr("EmpHFax") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpFax.Text), "String")
            dr("MobileNumber") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtMobNo.Text), "String")
            dr("EmpEmail") = gf_ValidateConstraints(txtEmpEmail.Text.Trim, "String")
            dr("EmpOther1") = gf_ValidateConstraints(txtEmpOther1.Text.Trim, "String")
            dr("EmpOther2") = gf_ValidateConstraints(txtEmpOther2.Text.Trim, "String")
            dr("Status") = gf_ValidateConstraints(ddEmpStatus.SelectedValue, "String")
            dr("EmpNSS") = gf_ValidateConstraints(ddEmpSecurity.SelectedValue, "String")
            ' The chosen security value is kept in session before gp_SaveEmployeeSecurity runs
            ' further down.
            Session.Item("ddEmpSecurity") = dr("EmpNSS")
            dr("BQUser") = CInt(chkEmpBQUser.Checked)
            ' EmpRole and SubmitTo store the position of the selected item in the list, not its
            ' value.
            dr("EmpRole") = ddEmpRole.SelectedIndex
            dr("SubmitTo") = ddSubmitTo.SelectedIndex
            ' Math.Abs stores the size of the rate without its sign, so an entry of -25 is saved
            ' as 25.
            dr("EmpBillRate") = Math.Abs(CType(txtEmpBR.Text, Double))

            If Trim(txtEmpBROT.Text) = "" Then
                txtEmpBROT.Text = "0"
            End If

            dr("EmpOTBillRate") = Math.Abs(CType(txtEmpBROT.Text, Double))
            dr("EmpCostRate") = Math.Abs(CType(txtEmpCR.Text, Double))
            If Trim(txtEmpCROT.Text) = "" Then
                txtEmpCROT.Text = "0"
            End If

            dr("EmpOTCostRate") = Math.Abs(CType(txtEmpCROT.Text, Double))

            If Trim(txtOverHeadMult.Text) = "" Then
                txtOverHeadMult.Text = "1"
            End If

            dr("OverheadFactor") = Math.Abs(CType(txtOverHeadMult.Text, Double))

            Dim CurrencyID0 As String = ddVendorCurrency.SelectedItem.Value
            ' The empty-GUID string is the "no currency" choice and is saved as NULL instead of a
            ' currency ID.
            Select Case CurrencyID0
                Case Guid.Empty.ToString
                    dr("CurrencyID") = DBNull.Value
                Case Else
                    dr("CurrencyID") = ddVendorCurrency.SelectedItem.Value
            End Select

            dr("AutoApproveTime") = CInt(chkAutoApproveTE.Checked)
            dr("AutoApproveExpense") = CInt(chkAutoApproveEL.Checked)
            If Trim(txtEmpPerDay.Text) = "" Then
                txtEmpPerDay.Text = "0"
            End If
            dr("StandardDayHours") = txtEmpPerDay.Text

            If Trim(txtEmpPerWeek.Text) = "" Then
                txtEmpPerWeek.Text = "0"
            End If

            dr("StandardHours") = txtEmpPerWeek.Text
            dr("AutoOTCheck") = CInt(chkEmpAutoOvertime.Checked)

            ' If any one of the three date dropdowns still shows its placeholder, the reminder
            ' date is saved as NULL.
            If ddRemindMonth.SelectedValue = "MM" Or ddRemindDay.SelectedValue = "DD" Or ddRemindYear.SelectedValue = "YYYY" Then
                dr("EmpReminderDate") = DBNull.Value
            Else

                ' ls_remindDate is a field of the class, so the parsed date stays on the page
                ' object after this call.
                ls_remindDate = CDate(gf_ConvertDateToString(ddRemindDay.SelectedItem.Text, ddRemindMonth.SelectedItem.Text, ddRemindYear.SelectedItem.Text))
                dr("EmpReminderDate") = ls_remindDate

            End If

            'Hire date defaults to today when not selected
            Dim ldtHireDate As DateTime
            If ddHireMonth.SelectedValue = "MM" Or ddHireDay.SelectedValue = "DD" Or ddHireYear.SelectedValue = "YYYY" Then
                ldtHireDate = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else

                ldtHireDate = gf_ConvertDateToString(ddHireDay.SelectedItem.Text, ddHireMonth.SelectedItem.Text, ddHireYear.SelectedItem.Text)

            End If

            dr("EmpDateHired") = ldtHireDate


            ' The release date uses the same placeholder rule as the reminder date, but it
            ' compares the selected item's text rather than its value.
            If Not (ddReleaseMonth.SelectedItem.Text = "MM" Or ddReleaseDay.SelectedItem.Text = "DD" Or ddReleaseYear.SelectedItem.Text = "YYYY") Then

                ls_empReleaseDate = gf_ConvertDateToString(ddReleaseDay.SelectedItem.Text, ddReleaseMonth.SelectedItem.Text, ddReleaseYear.SelectedItem.Text)
                dr("EmpDateReleased") = ls_empReleaseDate
            Else
                dr("EmpDateReleased") = DBNull.Value

            End If

            dr("EmpContact") = gf_ValidateConstraints(txtEmpDetFName.Text.Trim, "String")
            dr("EmpContactRelation") = gf_ValidateConstraints(txtEmpRelation.Text.Trim, "String")
            dr("EmpContactPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtEmpPh.Text), "String")
            dr("EmpReminderOnOff") = CInt(chkEmpDate.Checked)
            dr("EmpLoadReminder") = CInt(chkEmpRemind.Checked)
            dr("EmpReminderMessage") = gf_ValidateConstraints(txtEmpRemindMess.Text.Trim, "String")

            dr("EmpOther3") = gf_ValidateConstraints(txtEmpOther3.Text.Trim, "String")
            dr("EmpOther4") = gf_ValidateConstraints(txtEmpOther4.Text.Trim, "String")
            dr("EmpOther5") = gf_ValidateConstraints(txtEmpOther5.Text.Trim, "String")

            'Last update time is stored in UTC
            dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)


            'Reminder recipients

            Dim ls_remindfrUser As String = ""
            Dim i As Integer

            ' Only checked rows are used. Rows whose seventh cell reads "0" go into the first
            ' list, ending in "þ", and all other rows go into a second list, ending in "þû".
            ' ls_Checked and ls_strRemindersFor are fields of the class, so ls_strRemindersFor
            ' adds to whatever it already holds.
            For i = 0 To Me.gridVendor.Items.Count - 1

                ls_Checked = CType(Me.gridVendor.Items.Item(i).Cells(0).Controls(1), CheckBox).Checked
                If ls_Checked = True Then

                    If gridVendor.Items(i).Cells(6).Text = "0" Then
                        ls_strRemindersFor = ls_strRemindersFor & gridVendor.Items(i).Cells(1).Text & "þ"
                    Else
                        ls_remindfrUser = ls_remindfrUser & gridVendor.Items(i).Cells(1).Text & "þû"
                    End If

                End If

            Next
            ls_remindfrUser = "þû" & ls_remindfrUser

            ' Worked example: with ls_strRemindersFor empty at the start, a checked row A marked
            ' "0" and a checked row B marked otherwise give "þAþ" & "þûBþû". After "þþ" is
            ' collapsed, the stored value is "þAþûBþû".
            ls_strRemindersFor = "þ" & ls_strRemindersFor & ls_remindfrUser

            If ls_strRemindersFor <> "" Then
                dr("ReminderFor") = ls_strRemindersFor.Replace("þþ", "þ").ToString
            Else
                dr("ReminderFor") = txtMangr.Text

            End If

            ' With no login entered, one is generated from the employee ID through the same
            ' gf_ValidateID call used for a taken login.
            If txtLogin.Text.Trim = "" Then
                dr("LoginID") = gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim & "", Session.Item("cnGlobal"), True, txtEmpID.Text.Trim)
            Else
                dr("LoginID") = (txtLogin.Text.Trim)
            End If

            'Default group assignment

            If txtVendorDefaultGroup.Text.Trim <> "" Then
                dr("DefaultGroupID") = gf_ValidateConstraints(txtVendorDefaultGroup.Text.Trim, "String")
            Else
                ' Also writes the default back to the text box, so the page shows the group that
                ' was saved.
                txtVendorDefaultGroup.Text = "All Vendors"
                dr("DefaultGroupID") = gf_ValidateConstraints(txtVendorDefaultGroup.Text.Trim, "String")
            End If

            ds.Rows.Add(dr)
            ' Sends the single added row through the generated INSERT. A failure jumps to the
            ' outer Catch, and no group, security or web-user rows are written.
            cmd.Update(ds)
            cmd.Dispose()
            cmd = Nothing
            ds.Dispose()
            ds = Nothing
            ins.Dispose()
            ins = Nothing
            dr = Nothing

            Dim ReportDetGuid As Guid
            ReportDetGuid = Guid.NewGuid


            ' Every new vendor is also put in the "All Vendors" group under a freshly made GUID
            ' key, whatever DefaultGroupID was saved. The employee ID comes from
            ' Session("txtEmpID"), not from the text box.
            Dim lsqlqry0 As String = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID) VALUES(" & gf_AppendSQLInsertString(ReportDetGuid.ToString, "guid", Session("gs_DataProvider")) & " , ?,'" & "All Vendors" & "');"
            Dim sqlcmd4 As New OleDbCommand(lsqlqry0, Session.Item("cnGlobal"))
            sqlcmd4.Parameters.AddWithValue("?", CStr(Session.Item("txtEmpID")) & "")

            sqlcmd4.ExecuteNonQuery()
            sqlcmd4.Dispose()

            ' Employee privileges

            gp_SaveEmployeeSecurity()

            'IF the Checkbox is Marked and the user limit is not exceeded then include entry in Webusers Table
            Dim NoOfPaidUsers As Int16

            If chkWebUser.Checked = True Then

                Dim lsqlNoOfPaidUsers As String = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = ?;"
                Dim sqlcmd1 As New OleDbCommand(lsqlNoOfPaidUsers, Session.Item("cnGlobal"))
                sqlcmd1.Parameters.AddWithValue("?", CStr(Session("ProdCode")) & "")

                ' If the count comes back NULL, the paid-user count stays at its default of 0,
                ' which lets the insert go ahead.
                If Not IsDBNull(sqlcmd1.ExecuteScalar) Then
                    NoOfPaidUsers = CType(sqlcmd1.ExecuteScalar, Short)
                End If

                'setting upper limit on number of paid users
                If NoOfPaidUsers >= Session("gvi_NumOfPaidWebUsers") Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('Status: You Cannot Mark Vendor as BillQuick User as You have already assigned All Paid Users. Record saved successfully'); </script>")
                    sqlcmd1.Dispose()
                Else
                    sqlcmd1.Dispose()
                    lsqlNoOfPaidUsers = "INSERT INTO WebUsers (EmployeeID,ProductID) VALUES (?,?);"
                    sqlcmd1 = New OleDbCommand(lsqlNoOfPaidUsers, Session.Item("cnGlobal"))
                    ' The ID is upper-cased for WebUsers, while the Employee row keeps it as
                    ' typed.
                    sqlcmd1.Parameters.AddWithValue("?", UCase(CStr(Session("txtEmpID"))) & "")
                    sqlcmd1.Parameters.AddWithValue("?", CStr(Session("ProdCode")) & "")
                    sqlcmd1.ExecuteNonQuery()
                    sqlcmd1.Dispose()
                End If
            End If
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
            fp_SaveRecord = True

            ' Switches the page to edit mode and records the saved ID as the one to clone.
            Session.Item("EmpMode") = "Edit"
            Session.Item("NewECloneID") = Session.Item("txtEmpID")


            'Eventlog

            Try
                ' Has its own Try so that a logging failure goes to gp_ExceptionHandler and the
                ' result stays True.
                Call WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor", "Save", txtEmpID.Text.Trim & " ")
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try

        Catch ex As Exception

            ' Steps that had already run before the exception are not undone, and the result stays
            ' False.
            gp_ExceptionHandler(ex)

        Finally

            lsql = Nothing
            ls_ProcName = Nothing
            Timestart = Nothing

        End Try

ExitRoutine:

    End Function

    ''' <summary>
    ''' Counts rows matching either the upper-cased or the as-entered session ID, so "v1" is
    ''' reported as a duplicate when "V1" exists. If the query throws, the Catch passes it on, so
    ''' the save stops.
    ''' </summary>
    Private Function ff_IsDuplicateEmployeeID(ByVal NewEmpID As String) As Boolean

        Dim SqlCommand As OleDbCommand
        Dim sSQL As String
        Dim ls_ProcName As String

        ' Both parameters come from Session("txtEmpID"), not from NewEmpID.
        sSQL = "SELECT Count(*) FROM Employee WHERE EmployeeID=? OR EmployeeID=?"

        SqlCommand = New OleDbCommand(sSQL, Session.Item("cnGlobal"))
        SqlCommand.Parameters.AddWithValue("?", Trim(Session("txtEmpID").ToUpper) & "")
        SqlCommand.Parameters.AddWithValue("?", Trim(Session("txtEmpID")) & "")

        Try

            If SqlCommand.ExecuteScalar > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_VendorEdit), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Vendor ID. Vendor ID must be a unique value.'); </script>")

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw

        Finally

            ' Runs whether the count succeeded or was thrown on, so the command is always
            ' released.
            SqlCommand.Dispose()
            SqlCommand = Nothing
            sSQL = Nothing
            ls_ProcName = Nothing

        End Try

    End Function

#End Region

End Class
