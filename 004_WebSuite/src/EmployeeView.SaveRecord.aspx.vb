' Validates the employee entry form and inserts one new Employee row built from the page's
' controls, then runs follow-up updates. Checks run in a fixed order: ID, reserved IDs, names,
' rates, the five other fields, then the login. A failing check alerts the browser through a
' registered script and stops before any database write. The row is built from an empty,
' schema-only table, so a single adapter Update issues the INSERT. Blank numeric boxes are first
' set to defaults in the controls themselves. The event log, group tables, security settings and
' optional web-user seat then use the shared connection in Session("cnGlobal"), and the session
' mode is switched to Edit.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Drawing.Color
Imports System.Math
#End Region
Partial Public Class Employee_EmployeeView : Inherits System.Web.UI.Page

#Region "    Rec Functions"
    ''' <summary>
    ''' Saves the page as a new Employee row, then logs it, updates groups and security, and
    ''' optionally adds a web-user seat. Blank required fields and reserved IDs return False. The
    ''' project-other and reserved-login checks use Exit Function, which also returns False. Once
    ''' the insert block is reached, the function returns True unless that block throws, in which
    ''' case the Catch hands the exception to gp_ExceptionHandler and returns False.
    ''' </summary>
    Function fp_SaveRecord() As Boolean
        ' The locals below are reset to Nothing in the Finally block, which runs on every exit
        ' from the main Try.
        Dim ls_sql As String = ""
        Dim ls_Provider As String = ""
        Dim ls_Date As New Date
        Dim ls_HireDate As String = ""
        Dim ls_ReleaseDate As String = ""

        '  Check to see if the ID has already been used.
        If Trim(txtEmpID.Text.Trim) = "" Then
            ' This alert is registered as a startup script, while the later alerts use
            ' RegisterClientScriptBlock; a startup script is emitted at the end of the form rather
            ' than at its start.
            Me.Page.ClientScript.RegisterStartupScript(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert(' " & Session("gs_Employee_CusLabels_0") & " ID is a required field and cannot be left blank.'); </script>")
            Return False
        End If

        If ff_IsDuplicateEmployeeID(Session("txtEmpID").ToString.Trim) Then

        End If
        ' Spaces are removed and the text upper-cased before comparing, so "Current User" or
        ' "current user" both become CURRENTUSER and are rejected.
        If txtEmpID.Text.Replace(" ", "").ToUpper = "CURRENTUSER" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & Session("gs_Employee_CusLabels_0") & " ID cannot be Current User, It is reserved .'); </script>")
            ' fp_ClickNew is called before returning False, so the rejection also runs that method
            ' on the page.
            Call fp_ClickNew()
            Return False
        ElseIf Session("txtEmpID").ToUpper = "SUPERVISOR" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & Session("gs_Employee_CusLabels_0") & " ID cannot be Supervisor, It is reserved .'); </script>")
            Call fp_ClickNew()
            Return False
        End If
        ' VB's Or evaluates both sides, so both name boxes are always trimmed and tested.
        If Trim(txtEmpFName.Text) = "" Or Trim(txtEmpLName.Text) = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('First name and Last name are required fields and cannot be left blank .'); </script>")
            Return False
        End If

        '   Check for Bill Rate and Cost Rate Requirement
        If txtEmpBR.Text = "" Or txtEmpCR.Text = "" Then
            ' PanelToShow is set to 2 before the alert is registered.
            PanelToShow.Text = 2
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript>alert('Bill Rate and Cost Rate are required fields and cannot be left blank .');</script>")
            Return False
        End If

        ' Both arrays hold five entries, indexes 0 to 4. Text box i is paired with session type i,
        ' so the two lists must stay in the same order.
        Dim aTextBoxs(4) As TextBox, aDropDowns(4) As String
        aTextBoxs(0) = txtEmpOther1
        aTextBoxs(1) = txtEmpOther2
        aTextBoxs(2) = txtEmpOther3
        aTextBoxs(3) = txtEmpOther4
        aTextBoxs(4) = txtEmpOther5

        aDropDowns(0) = Session("ProOther1Type").ToString
        aDropDowns(1) = Session("ProOther2Type").ToString
        aDropDowns(2) = Session("ProOther3Type").ToString
        aDropDowns(3) = Session("ProOther4Type").ToString
        aDropDowns(4) = Session("ProOther5Type").ToString

        If fp_ValidateProjectOther(aTextBoxs, aDropDowns) = False Then
            Exit Function
        End If

        'Check Login 
        Try
            ' The reserved login check moves focus back to the login box before leaving the
            ' function.
            If txtLogin.Text.Trim.ToUpper = "SUPERVISOR" Then
                Alert.Show("This is a reserved Login Name. Please enter a different login name.", "alert")
                txtLogin.Focus()
                Exit Function
            End If
            ' Counts other employees already using this login. The row whose EmployeeID equals the
            ' entered ID is excluded, so only a clash with a different employee is counted.
            Dim lsSql As String = "SELECT COUNT(EmployeeID) FROM Employee WHERE LoginID = ? AND EmployeeID <> ?;"
            Dim lcmdLogin As New OleDbCommand(lsSql, Session("cnGlobal"))
            lcmdLogin.Parameters.AddWithValue("@LoginID", txtLogin.Text.Trim)
            lcmdLogin.Parameters.AddWithValue("@EmployeeID", txtEmpID.Text.Trim)
            ' COUNT always returns a single number, so CInt receives a value even when no rows
            ' match.
            Dim count As Integer = CInt(lcmdLogin.ExecuteScalar())
            lcmdLogin.Dispose()
            If count > 0 Then
                ' On a clash, the typed login is replaced by the value from
                ' mdlGProc.gf_ValidateID, and that value is what gets saved at the LoginID step
                ' below.
                txtLogin.Text = mdlGProc.gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim & "", Session("cnGlobal"), True, txtEmpID.Text)
            End If
        Catch ex As Exception
        End Try
        Try
            ' The WHERE 1 = 2 clause returns no rows but still gives Fill the full column schema
            ' of Employee. The command builder then derives the INSERT from this SELECT.
            ls_sql = "SELECT Employee.* FROM Employee WHERE 1 = 2 ;"
            Dim ldadPermissions As New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
            Dim ldtPermissions As New DataTable
            Dim ldcbPermissions As New OleDbCommandBuilder(ldadPermissions)
            Dim ldrwPermissions As DataRow

            Dim Count1 As Integer

            ldadPermissions.Fill(ldtPermissions)
            ' NewRow yields a row with every Employee column, and each column not assigned below
            ' stays at its default until the row is added.
            ldrwPermissions = ldtPermissions.NewRow

            'ID

            ldrwPermissions.Item("EmployeeID") = txtEmpID.Text.Trim
            ldrwPermissions.Item("IsSub") = 0
            ' Each free-text column passes through the same helper,
            ' mdlGProc.gf_ValidateConstraints, with the "String" type.
            ldrwPermissions.Item("EmpSSN") = mdlGProc.gf_ValidateConstraints(txtEmpSS.Text.Trim, "String")
            ldrwPermissions.Item("EmpSalt") = mdlGProc.gf_ValidateConstraints(ddEmpSalute.SelectedValue, "String")
            ldrwPermissions.Item("EmpFName") = mdlGProc.gf_ValidateConstraints(txtEmpFName.Text.Trim, "String")
            ldrwPermissions.Item("EmpMI") = mdlGProc.gf_ValidateConstraints(txtEmpMI.Text.Trim, "String")
            ldrwPermissions.Item("EmpLName") = mdlGProc.gf_ValidateConstraints(txtEmpLName.Text.Trim, "String")
            ldrwPermissions.Item("EmpDepartment") = mdlGProc.gf_ValidateConstraints(txtEmpDept.Text.Trim, "String")
            ldrwPermissions.Item("EmpTitle") = mdlGProc.gf_ValidateConstraints(txtEmpTitle.Text.Trim, "String")
            ldrwPermissions.Item("EmpStreet") = mdlGProc.gf_ValidateConstraints(txtEmpStreet.Text.Trim, "String")
            ldrwPermissions.Item("EmpStreet2") = mdlGProc.gf_ValidateConstraints(txtEmpstreet2.Text.Trim, "String")
            ldrwPermissions.Item("EmpCity") = mdlGProc.gf_ValidateConstraints(txtEmpCity.Text.Trim, "String")
            ldrwPermissions.Item("EmpState") = mdlGProc.gf_ValidateConstraints(txtEmpState.Text.Trim, "String")
            ' The zip code goes through gf_CleanPhoneNumber, the same helper used for the phone
            ' and fax fields, before the constraint helper.
            ldrwPermissions.Item("EmpZip") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanPhoneNumber(txtEmpZip.Text), "String")
            ldrwPermissions.Item("EmpCountry") = mdlGProc.gf_ValidateConstraints(txtEmpCountry.Text.Trim, "String")
            ldrwPermissions.Item("EmpHPhone") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanPhoneNumber(txtEmpPhone.Text), "String")
            ldrwPermissions.Item("EmpExtension") = mdlGProc.gf_ValidateConstraints(txtEmpExt.Text.Trim, "String")
            ldrwPermissions.Item("EmpHFax") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanPhoneNumber(txtEmpFax.Text), "String")
            ldrwPermissions.Item("MobileNumber") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanPhoneNumber(txtMobNo.Text), "String")
            ldrwPermissions.Item("EmpEmail") = mdlGProc.gf_ValidateConstraints(txtEmpEmail.Text.Trim, "String")
            ldrwPermissions.Item("EmpOther1") = mdlGProc.gf_ValidateConstraints(txtEmpOther1.Text.Trim, "String")
            ldrwPermissions.Item("EmpOther2") = mdlGProc.gf_ValidateConstraints(txtEmpOther2.Text.Trim, "String")
            ldrwPermissions.Item("Status") = mdlGProc.gf_ValidateConstraints(ddEmpStatus.SelectedValue, "String")
            ldrwPermissions.Item("EmpMemo") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanString(txtEmpMemo.Text), "String")
            ldrwPermissions.Item("EmpManager") = mdlGProc.gf_ValidateConstraints(txtMangr.Text.Trim, "String")
            ldrwPermissions.Item("EmpNSS") = mdlGProc.gf_ValidateConstraints(ddEmpSecurity.SelectedValue, "String")
            ' CInt of a Boolean in VB gives -1 for True and 0 for False, so a checked box is
            ' stored as -1. The same holds for every CInt(chk...Checked) below.
            ldrwPermissions.Item("BQUser") = CInt(chkEmpBQUser.Checked)
            ' The selected index is stored, not the item value. Inserting or reordering items in
            ' ddEmpRole or ddSubmitTo changes what an existing stored number refers to.
            ldrwPermissions.Item("EmpRole") = ddEmpRole.SelectedIndex
            ldrwPermissions.Item("SubmitTo") = ddSubmitTo.SelectedIndex
            ldrwPermissions.Item("CompTimeHours") = mdlGProc.gf_ValidateConstraints(txtCTHrs.Text.Trim, "String")

            ' Abs converts the text implicitly to a number and drops the sign, so "-25" is stored
            ' as 25. Non-numeric text throws and is caught at the end of the function.
            ldrwPermissions.Item("EmpBillRate") = Abs(txtEmpBR.Text)
            ' A blank box is filled with "0" in the control itself, so Abs receives a number and
            ' the page shows the default after postback.
            If Trim(txtEmpBROT.Text) = "" Then
                txtEmpBROT.Text = "0"
            End If
            ldrwPermissions.Item("EmpOTBillRate") = Abs(txtEmpBROT.Text)

            ldrwPermissions.Item("EmpCostRate") = Abs(txtEmpCR.Text)
            If Trim(txtEmpCROT.Text) = "" Then
                txtEmpCROT.Text = "0"
            End If
            ldrwPermissions.Item("EmpOTCostRate") = Abs(txtEmpCROT.Text)

            ' The overhead multiplier defaults to "1" rather than "0" when blank.
            If Trim(txtOverHeadMult.Text) = "" Then
                txtOverHeadMult.Text = "1"
            End If
            ldrwPermissions.Item("OverheadFactor") = Abs(txtOverHeadMult.Text)

            ldrwPermissions.Item("EPPayPeriod") = mdlGProc.gf_ValidateConstraints(txtEmpPayPeriod.Text.Trim, "String")
            If Trim(txtEmpPayAmt.Text) = "" Then
                txtEmpPayAmt.Text = "0"
            End If
            ' The salary text is assigned without Abs, so its sign is kept and conversion is left
            ' to the DataRow column type.
            ldrwPermissions.Item("EPSalary") = txtEmpPayAmt.Text

            ' When the selected currency equals the string form of Guid.Empty, the column is
            ' stored as DBNull. Any other selection is stored as its value.
            Select Case ddEmpCurrency.SelectedItem.Value
                Case System.Guid.Empty.ToString
                    ldrwPermissions.Item("CurrencyID") = DBNull.Value
                Case Else
                    ldrwPermissions.Item("CurrencyID") = ddEmpCurrency.SelectedItem.Value
            End Select
            ldrwPermissions.Item("EmpAutoDeposit") = CInt(chkEmpAutoDep.Checked)
            ldrwPermissions.Item("EmpBankAcct") = mdlGProc.gf_ValidateConstraints(txtEmpAccNo.Text.Trim, "String")
            ldrwPermissions.Item("EmpBankRtng") = mdlGProc.gf_ValidateConstraints(txtEmpBankRoute.Text.Trim, "String")

            ' If any of the three parts is still at its placeholder (MM, DD or YYYY), today's date
            ' is used. For example, month 03 with day DD saves today's date, not a partial one.
            If ddHireMonth.SelectedValue = "MM" Or ddHireDay.SelectedValue = "DD" Or ddHireYear.SelectedValue = "YYYY" Then
                ls_HireDate = mdlGProc.gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                ' Arguments are passed as day, month, year, the same order as the default branch
                ' above.
                ls_HireDate = mdlGProc.gf_ConvertDateToString(ddHireDay.SelectedItem.Text, ddHireMonth.SelectedItem.Text, ddHireYear.SelectedItem.Text)
            End If
            ldrwPermissions.Item("EmpDateHired") = (ls_HireDate)

            ' Unlike the hire date, an incomplete raise date stores DBNull instead of today. This
            ' check compares the item text, while the hire check compares SelectedValue.
            If ddRaiseMonth.SelectedItem.Text = "MM" Or ddRaiseday.SelectedItem.Text = "DD" Or ddRaiseYear.SelectedItem.Text = "YYYY" Then
                ldrwPermissions.Item("EPDateLastRaise") = DBNull.Value
            Else
                ls_ReleaseDate = mdlGProc.gf_ConvertDateToString(ddRaiseday.SelectedItem.Text, ddRaiseMonth.SelectedItem.Text, ddRaiseYear.SelectedItem.Text)
                ldrwPermissions.Item("EPDateLastRaise") = (ls_ReleaseDate)
            End If

            ' The release, reminder and next-date blocks below use the same rule: if any part is a
            ' placeholder the column is DBNull, otherwise the three parts are combined by
            ' gf_ConvertDateToString.
            If ddReleaseMonth.SelectedItem.Text = "MM" Or ddReleaseDay.SelectedItem.Text = "DD" Or ddReleaseYear.SelectedItem.Text = "YYYY" Then
                ldrwPermissions.Item("EmpDateReleased") = DBNull.Value
            Else
                ls_empReleaseDate = mdlGProc.gf_ConvertDateToString(ddReleaseDay.SelectedItem.Text, ddReleaseMonth.SelectedItem.Text, ddReleaseYear.SelectedItem.Text)
                ldrwPermissions.Item("EmpDateReleased") = (ls_empReleaseDate)
            End If

            If ddRemindMonth.SelectedItem.Text = "MM" Or ddRemindDay.SelectedItem.Text = "DD" Or ddRemindYear.SelectedItem.Text = "YYYY" Then
                ldrwPermissions.Item("EmpReminderDate") = DBNull.Value
            Else
                ls_RemindDate = mdlGProc.gf_ConvertDateToString(ddRemindDay.SelectedItem.Text, ddRemindMonth.SelectedItem.Text, ddRemindYear.SelectedItem.Text)
                ldrwPermissions.Item("EmpReminderDate") = (ls_RemindDate)
            End If

            If ddNxtRemindMonth.SelectedItem.Text = "MM" Or ddNxtRemindDay.SelectedItem.Text = "DD" Or ddNxtRemindYear.SelectedItem.Text = "YYYY" Then
                ldrwPermissions.Item("EmpNextImpDate") = DBNull.Value
            Else
                ls_NxtRemindDate = mdlGProc.gf_ConvertDateToString(ddNxtRemindDay.SelectedItem.Text, ddNxtRemindMonth.SelectedItem.Text, ddNxtRemindYear.SelectedItem.Text)
                ldrwPermissions.Item("EmpNextImpDate") = (ls_NxtRemindDate)
            End If

            ' The number 0 is converted implicitly to the text "0" here.
            If Trim(txtEmpPensPerc.Text) = "" Then
                txtEmpPensPerc.Text = 0
            End If
            ' Percentage columns are stored as entered, keeping their sign, while each matching
            ' amount column goes through Abs. This pattern repeats for medical, dental, vision,
            ' deferred, cafeteria and both other deductions.
            ldrwPermissions.Item("EmpPensionPerc") = (txtEmpPensPerc.Text)
            If Trim(txtEmpPensAmt.Text) = "" Then
                txtEmpPensAmt.Text = "0"
            End If
            ldrwPermissions.Item("EmpPensionAmt") = Abs(txtEmpPensAmt.Text)

            If Trim(txtEmpMedPerc.Text) = "" Then
                txtEmpMedPerc.Text = "0"
            End If
            ldrwPermissions.Item("EmpMedPerc") = (txtEmpMedPerc.Text)
            If Trim(txtEmpMedAmt.Text) = "" Then
                txtEmpMedAmt.Text = "0"
            End If
            ldrwPermissions.Item("EmpMedAmt") = Abs(txtEmpMedAmt.Text)

            If Trim(txtEmpDentalPerc.Text) = "" Then
                txtEmpDentalPerc.Text = "0"
            End If
            ldrwPermissions.Item("EmpDentPerc") = (txtEmpDentalPerc.Text)
            If Trim(txtEmpDentalAmt.Text) = "" Then
                txtEmpDentalAmt.Text = "0"
            End If
            ldrwPermissions.Item("EmpDentAmt") = Abs(txtEmpDentalAmt.Text)

            If Trim(txtEmpVisionPerc.Text) = "" Then
                txtEmpVisionPerc.Text = "0"
            End If
            ldrwPermissions.Item("EmpVisPerc") = (txtEmpVisionPerc.Text)
            If Trim(txtEmpVisionAmt.Text) = "" Then
                txtEmpVisionAmt.Text = "0"
            End If
            ldrwPermissions.Item("EmpVisAmt") = Abs(txtEmpVisionAmt.Text)

            If Trim(txtEmpDeferPerc.Text) = "" Then
                txtEmpDeferPerc.Text = "0"
            End If
            ldrwPermissions.Item("EmpDefPymtPerc") = (txtEmpDeferPerc.Text)
            If Trim(txtEmpDeferAmt.Text) = "" Then
                txtEmpDeferAmt.Text = "0"
            End If
            ldrwPermissions.Item("EmpDefPymt") = Abs(txtEmpDeferAmt.Text)

            If Trim(txtEmpCafPerc.Text) = "" Then
                txtEmpCafPerc.Text = "0"
            End If
            ldrwPermissions.Item("EmpCafeteriaPerc") = (txtEmpCafPerc.Text)
            If Trim(txtEmpCafAmt.Text) = "" Then
                txtEmpCafAmt.Text = "0"
            End If
            ldrwPermissions.Item("EmpCafeteriaAmt") = Abs(txtEmpCafAmt.Text)

            If Trim(txtEmpDedAmt1Perc.Text) = "" Then
                txtEmpDedAmt1Perc.Text = "0"
            End If
            ldrwPermissions.Item("EmpOtherDeduct1Perc") = (txtEmpDedAmt1Perc.Text)
            If Trim(txtEmpDedAmt1Amt.Text) = "" Then
                txtEmpDedAmt1Amt.Text = "0"
            End If
            ldrwPermissions.Item("EmpOtherDeduct1Amt") = Abs(txtEmpDedAmt1Amt.Text)

            If Trim(txtEmpDedAmt2Perc.Text) = "" Then
                txtEmpDedAmt2Perc.Text = "0"
            End If
            ldrwPermissions.Item("EmpOtherDeduct2Perc") = (txtEmpDedAmt2Perc.Text)
            If Trim(txtEmpDedAmt2Amt.Text) = "" Then
                txtEmpDedAmt2Amt.Text = "0"
            End If
            ldrwPermissions.Item("EmpOtherDeduct2Amt") = Abs(txtEmpDedAmt2Amt.Text)

            If Trim(txtEmpFedAllow.Text) = "" Then
                txtEmpFedAllow.Text = "0"
            End If
            ' Allowance and extra fields default to "0" and are stored without Abs.
            ldrwPermissions.Item("EPFedAllow") = (txtEmpFedAllow.Text)
            If Trim(txtEmpFedExtra.Text) = "" Then
                txtEmpFedExtra.Text = "0"
            End If

            ldrwPermissions.Item("EPFedExtra") = (txtEmpFedExtra.Text)
            ldrwPermissions.Item("EPDeferred") = CInt(chkEmpDeffered.Checked)
            ldrwPermissions.Item("EPFuta") = CInt(chkEmpFuta.Checked)
            ldrwPermissions.Item("EPFedTax") = CInt(chkEmpIncTax.Checked)
            ldrwPermissions.Item("EPMCare") = CInt(chkEmpMedicare.Checked)
            ldrwPermissions.Item("EPSSec") = CInt(chkEmpSocSec.Checked)
            ldrwPermissions.Item("EPPension") = CInt(chkEmpPension.Checked)
            ' The status dropdowns store SelectedItem.Value directly, with no constraint helper.
            ldrwPermissions.Item("EPFedStatus") = ddEmpFedStatus.SelectedItem.Value
            ldrwPermissions.Item("EPStateStatus") = ddEmpStateStatus.SelectedItem.Value
            ldrwPermissions.Item("EPStateDI") = mdlGProc.gf_ValidateConstraints(txtEmpStateDI.Text.Trim, "String")
            ldrwPermissions.Item("EPStatesUI") = mdlGProc.gf_ValidateConstraints(txtStateUnemp.Text.Trim, "String")
            ldrwPermissions.Item("EPStateW2ID") = mdlGProc.gf_ValidateConstraints(txtEmpStateW2.Text.Trim, "String")
            ldrwPermissions.Item("EPStatesWH") = mdlGProc.gf_ValidateConstraints(txtStateWith.Text.Trim, "String")
            ldrwPermissions.Item("EPLocalStatus") = ddEmpLocalStatus.SelectedItem.Value
            ldrwPermissions.Item("EPLocalW2ID") = mdlGProc.gf_ValidateConstraints(txtEmpLocalW2.Text.Trim, "String")

            If Trim(txtEmpStateAllow.Text) = "" Then
                txtEmpStateAllow.Text = "0"
            End If
            ldrwPermissions.Item("EPStateAllow") = (txtEmpStateAllow.Text)
            If Trim(txtEmpStateExtra.Text) = "" Then
                txtEmpStateExtra.Text = "0"
            End If
            ldrwPermissions.Item("EPStateExtra") = (txtEmpStateExtra.Text)
            If Trim(txtEmpLocalAllow.Text) = "" Then
                txtEmpLocalAllow.Text = "0"
            End If
            ldrwPermissions.Item("EPLocalAllow") = (txtEmpLocalAllow.Text)

            If Trim(txtEmpStateDis.Text) = "" Then
                txtEmpStateDis.Text = "0"
            End If
            ldrwPermissions.Item("EPPayItemsStateDI") = (txtEmpStateDis.Text)
            If Trim(txtEmpStateUnemp.Text) = "" Then
                txtEmpStateUnemp.Text = "0"
            End If
            ldrwPermissions.Item("EPPayItemsSUI") = (txtEmpStateUnemp.Text)
            If Trim(txtEmpStateWith.Text) = "" Then
                txtEmpStateWith.Text = "0"
            End If
            ldrwPermissions.Item("EPPayItemsWH") = (txtEmpStateWith.Text)
            If Trim(txtEmpStateMisc.Text) = "" Then
                txtEmpStateMisc.Text = "0"
            End If
            ldrwPermissions.Item("EPStateMisc") = (txtEmpStateMisc.Text)

            ldrwPermissions.Item("EmpContact") = mdlGProc.gf_ValidateConstraints(txtEmpDetFName.Text.Trim, "String")
            ldrwPermissions.Item("EmpContactRelation") = mdlGProc.gf_ValidateConstraints(txtEmpRelation.Text.Trim, "String")
            ldrwPermissions.Item("EmpContactPhone") = mdlGProc.gf_ValidateConstraints(mdlGProc.gf_CleanPhoneNumber(txtEmpPh.Text), "String")

            ' The vacation, holiday, sick, other-hours and standard-hours fields all default to
            ' "0" in their boxes before being stored as text.
            If Trim(txtEmpVacc.Text) = "" Then
                txtEmpVacc.Text = "0"
            End If
            ldrwPermissions.Item("EmpVac") = (txtEmpVacc.Text)
            If Trim(txtEmpHol.Text) = "" Then
                txtEmpHol.Text = "0"
            End If
            ldrwPermissions.Item("EmpHol") = (txtEmpHol.Text)
            If Trim(txtEmpSick.Text) = "" Then
                txtEmpSick.Text = "0"
            End If
            ldrwPermissions.Item("EmpSick") = (txtEmpSick.Text)

            If Trim(txtEmpOthHour1.Text) = "" Then
                txtEmpOthHour1.Text = "0"
            End If
            ldrwPermissions.Item("EmpOtherHrs1") = (txtEmpOthHour1.Text)
            If Trim(txtEmpOthHour2.Text) = "" Then
                txtEmpOthHour2.Text = "0"
            End If
            ldrwPermissions.Item("EmpOtherHrs2") = (txtEmpOthHour2.Text)
            If Trim(txtEmpPerDay.Text) = "" Then
                txtEmpPerDay.Text = "0"
            End If
            ldrwPermissions.Item("StandardDayHours") = (txtEmpPerDay.Text)
            If Trim(txtEmpPerWeek.Text) = "" Then
                txtEmpPerWeek.Text = "0"
            End If
            ldrwPermissions.Item("StandardHours") = (txtEmpPerWeek.Text)

            ldrwPermissions.Item("AutoOTCheck") = CInt(chkEmpAutoOvertime.Checked)
            ldrwPermissions.Item("EmpReminderOnOff") = CInt(chkEmpDate.Checked)
            ' As with EmpRole, the frequency is stored as a dropdown index, so item order is part
            ' of the stored meaning.
            ldrwPermissions.Item("CompTimeFreq") = ddCTFreq.SelectedIndex

            ldrwPermissions.Item("EmpLoadReminder") = CInt(chkEmpRemind.Checked)
            ldrwPermissions.Item("EmpReminderMessage") = mdlGProc.gf_ValidateConstraints(txtEmpRemindMess.Text.Trim, "String")

            '  Other 3,4,5
            ldrwPermissions.Item("EmpOther3") = mdlGProc.gf_ValidateConstraints(txtEmpOther3.Text.Trim, "String")
            ldrwPermissions.Item("EmpOther4") = mdlGProc.gf_ValidateConstraints(txtEmpOther4.Text.Trim, "String")
            ldrwPermissions.Item("EmpOther5") = mdlGProc.gf_ValidateConstraints(txtEmpOther5.Text.Trim, "String")

            ' Converts the server's local time to UTC through the current time zone before
            ' storing.
            ldrwPermissions.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            ldrwPermissions.Item("AutoApproveTime") = CInt(chkAutoApproveTE.Checked)
            ldrwPermissions.Item("AutoApproveExpense") = CInt(chkAutoApproveEL.Checked)

            ' A blank login is filled by the same mdlGProc.gf_ValidateID call used in the clash
            ' branch above. A login renamed there is no longer blank and is stored as text.
            If txtLogin.Text.Trim = "" Then
                ldrwPermissions.Item("LoginID") = mdlGProc.gf_ValidateID("Employee", "LoginID", 50, txtEmpID.Text.Trim & "", Session("cnGlobal"), True, txtEmpID.Text)
            Else
                ldrwPermissions.Item("LoginID") = txtLogin.Text.Trim
            End If

            Dim ls_Inc As String = ""
            ' Each grid row must hold a CheckBox at control index 1 of cell 0. Otherwise the cast
            ' throws and the save returns False through the Catch.
            For Count1 = 0 To gridEmployee.Items.Count - 1
                ls_Checked = CType(gridEmployee.Items(Count1).Cells(0).Controls(1), CheckBox).Checked

                If ls_Checked = True Then
                    ' Rows whose cell 6 is "0" go into ls_strRemindersFor followed by "þ". Other
                    ' checked rows go into ls_Inc followed by "þû".
                    If gridEmployee.Items(Count1).Cells(6).Text = "0" Then
                        ls_strRemindersFor += gridEmployee.Items(Count1).Cells(1).Text & "þ"
                    Else
                        ls_Inc = ls_Inc & gridEmployee.Items(Count1).Cells(1).Text & "þû"
                    End If
                End If
            Next Count1

            ls_Inc = "þû" & ls_Inc
            ' Example with rows A (cell 6 "0") and B (cell 6 "1") both checked: the parts give "þ"
            ' + "Aþ" + "þûBþû" = "þAþþûBþû". The Replace on the next step turns this into
            ' "þAþûBþû".
            ls_strRemindersFor = "þ" + ls_strRemindersFor + ls_Inc

            If ls_strRemindersFor <> "" Then
                ' Collapsing "þþ" to "þ" removes the doubled separator where the two lists meet.
                ' With no rows checked, "þþû" becomes "þû".
                ldrwPermissions.Item("ReminderFor") = ls_strRemindersFor.Replace("þþ", "þ").ToString
            Else
                ldrwPermissions.Item("ReminderFor") = txtMangr.Text
            End If

            ' A blank default group is set to "ALL" in the text box and in the row, so the page
            ' and the stored value match.
            If txtEmployeeDefaultGroup.Text.Trim <> "" Then
                ldrwPermissions.Item("DefaultGroupID") = mdlGProc.gf_ValidateConstraints(txtEmployeeDefaultGroup.Text.Trim, "String")
            Else
                txtEmployeeDefaultGroup.Text = "ALL"
                ldrwPermissions.Item("DefaultGroupID") = mdlGProc.gf_ValidateConstraints(txtEmployeeDefaultGroup.Text.Trim, "String")
            End If
            ' The row must be added to the table before Update, because the adapter only sends
            ' INSERTs for rows in the Added state. A rejected insert throws into the Catch and
            ' skips every step after this one.
            ldtPermissions.Rows.Add(ldrwPermissions)
            ldadPermissions.Update(ldtPermissions)

            ' The adapter, table and command builder are disposed only on this success path. An
            ' exception above skips these lines.
            ldadPermissions.Dispose()
            ldadPermissions = Nothing
            ldtPermissions.Dispose()
            ldtPermissions = Nothing
            ldcbPermissions.Dispose()
            ldcbPermissions = Nothing
            ldrwPermissions = Nothing


            '  Write into the ELog file noting the change.
            Try
                ' A logging failure is handled here, so it does not stop the group, security and
                ' web-user steps that follow.
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Employee", "New", txtEmpID.Text.Trim & " ")
            Catch ex As Exception
                mdlGProc.gp_ExceptionHandler(ex)
            End Try
            ' The group tables and security save are keyed by Session("txtEmpID"), not the text
            ' box.
            mdlGProc.gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Session("txtEmpID").ToString, "Employee", Session("gs_DataProvider"), "")
            Call fp_SecuritySave(True, Session("txtEmpID"))

            '  Modify the web users table.
            If chkWebUser.Checked = True Then
                ' Counts existing web-user seats for the session's product code and compares the
                ' count with the paid seat count held in the session.
                Dim lsQuery As String = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = ?;"
                Dim lcmdCheckWebUser As New OleDbCommand(lsQuery, Session("cnGlobal"))
                lcmdCheckWebUser.Parameters.AddWithValue("@ProductID", Convert.ToString(Session("ProdCode")))
                Dim liWebUsers As Short
                ' ExecuteScalar runs twice, once for the DBNull test and once for the value. If
                ' the result is DBNull, liWebUsers keeps its default of 0.
                If IsDBNull(lcmdCheckWebUser.ExecuteScalar) = False Then
                    liWebUsers = lcmdCheckWebUser.ExecuteScalar
                End If
                ' Example: with 5 paid seats and 5 in use, only the alert is shown. The employee
                ' row is already saved, and no WebUsers row is added. With 4 in use, the insert
                ' below runs.
                If liWebUsers >= Session("gvi_NumOfPaidWebUsers") Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Status: You Cannot Mark Employee as BillQuick User as You have already assigned All Paid Users. Record saved successfully'); </script>")
                Else
                    lsQuery = "INSERT INTO WebUsers (EmployeeID,ProductID) VALUES (?,?);"
                    lcmdCheckWebUser = New OleDbCommand(lsQuery, Session("cnGlobal"))
                    ' The employee ID is upper-cased with UCase before being stored in WebUsers.
                    lcmdCheckWebUser.Parameters.AddWithValue("@EmployeeID", Convert.ToString(UCase(Session("txtEmpID"))))
                    lcmdCheckWebUser.Parameters.AddWithValue("@ProductID", Convert.ToString(Session("ProdCode")))
                    lcmdCheckWebUser.ExecuteNonQuery()
                    lcmdCheckWebUser.Dispose()
                End If

            End If

            ' This confirmation is registered even when the seat-limit alert above was also
            ' registered.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data saved successfully','MID'); </script>")
            ' Switching the session mode to Edit and storing the saved ID in NewECloneID runs only
            ' when no exception reached the Catch.
            Session("EmpMode") = "Edit"
            Session("NewECloneID") = Session("txtEmpID")
        Catch exp As Exception
            ' Any exception from the insert or the follow-up steps is passed to the shared
            ' handler, and the function returns False.
            mdlGProc.gp_ExceptionHandler(exp)
            Return False
        Finally
            '   Garbage Collection.
            ls_sql = Nothing
            ls_Provider = Nothing
            ls_Date = Nothing
        End Try
        ' Reached only after the main Try finished without an exception. The early Return False
        ' and Exit Function paths never get here.
        Return True
    End Function
#End Region

End Class
