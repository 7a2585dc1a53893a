' Fills the employee form's controls either with blank starting values or with one employee's
' stored record read through OLE DB. One routine takes two independent switches. The reset pass
' puts every field back to its default and sets the session's employee mode to "New". The load
' pass reads the Employee row for a given ID, copies each column into its control and sets the
' mode to "Edit". When both switches are set, reset runs first, so a null column skipped by the
' load keeps its reset default; the load then checks the WebUsers table to set the web-user box.
Imports System.Data.OleDb
Imports System.Web

Partial Class Employee_EmployeeView
    Inherits System.Web.UI.Page

#Region "Procedures"


    'Ver 5.8
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False,
                                           Optional pID As String = "")

        ' These locals serve both queries in the load pass: the command and statement text are
        ' built once for the Employee row and again for the WebUsers check.
        Dim mSQLst As String
        Dim mReader As OleDbDataReader
        Dim mCmd As OleDbCommand

        ' Holds the raw memo text so that its length can be tested before conversion.
        Dim mStr As String
        ' Reused in turn for the hire, raise, release and reminder dates; each use assigns it
        ' before reading it.
        Dim mDate As Date

        ' Reset and load are separate switches, so a caller can clear the form, load a record, or
        ' do both in that order.
        If pDoReset = True Then

            ' Other code reads this session value to tell a new employee from an edited one; the
            ' load pass sets it to "Edit" only when a row is actually found.
            Session("EmpMode") = "New"

            txtEmpID.Text = ""
            txtEmpSS.Text = ""
            txtEmpFName.Text = ""
            txtEmpMI.Text = ""
            txtEmpLName.Text = ""
            txtEmpDept.Text = ""
            txtEmpTitle.Text = ""
            txtEmpStreet.Text = ""
            txtEmpstreet2.Text = ""
            txtEmpCity.Text = ""
            txtEmpState.Text = ""
            txtEmpZip.Text = ""
            txtEmpCountry.Text = ""
            txtEmpPhone.Text = ""
            txtMobNo.Text = ""
            txtEmpExt.Text = ""
            txtEmpFax.Text = ""
            txtEmpEmail.Text = ""
            txtEmpOther1.Text = ""
            txtEmpOther2.Text = ""
            ' DropDownList.SelectedValue must name a value present in the list, so each preset
            ' value here ("Active", "Default", "Anyone", "MM" and the like) relies on the page's
            ' list items containing it.
            ddEmpStatus.SelectedValue = "Active"
            txtLogin.Text = ""
            txtEmpMemo.Text = ""
            txtMangr.Text = ""
            ddEmpSecurity.SelectedValue = "Default"
            ddEmpRole.SelectedItem.Value = "Default"
            ddSubmitTo.SelectedValue = "Anyone"
            ' Index 0 selects whichever currency is listed first.
            ddEmpCurrency.SelectedIndex = 0

            chkEmpBQUser.Checked = False
            txtEmpBR.Text = ""
            txtEmpBROT.Text = ""
            txtEmpCR.Text = ""
            txtEmpCROT.Text = ""
            ' The integer 1 is converted to the text "1", so a new employee starts with an
            ' overhead multiplier of one.
            txtOverHeadMult.Text = 1
            txtEmpPayPeriod.Text = ""
            ' Money and deduction fields start at "0" rather than blank, while several text and ID
            ' fields below start empty.
            txtEmpPayAmt.Text = "0"
            chkEmpAutoDep.Checked = False
            txtEmpAccNo.Text = ""
            txtEmpBankRoute.Text = ""

            ' The hire date defaults to today; each integer part becomes its plain text, so month
            ' 3 looks for an item valued "3", not "03".
            ddHireMonth.SelectedValue = Today.Month
            ddHireDay.SelectedValue = Today.Day
            ddHireYear.SelectedValue = Today.Year
            ' "MM", "DD" and "YYYY" are the placeholder items that stand for "no date" in every
            ' month/day/year trio on the form.
            ddRaiseMonth.SelectedValue = "MM"
            ddRaiseday.SelectedValue = "DD"
            ddRaiseYear.SelectedValue = "YYYY"

            ddReleaseMonth.SelectedValue = "MM"
            ddReleaseDay.SelectedValue = "DD"
            ddReleaseYear.SelectedValue = "YYYY"

            txtEmpPensPerc.Text = "0"
            txtEmpPensAmt.Text = "0"

            txtEmpMedPerc.Text = "0"
            txtEmpMedAmt.Text = "0"

            txtEmpDentalAmt.Text = "0"
            txtEmpDentalPerc.Text = "0"

            txtEmpVisionPerc.Text = "0"
            txtEmpVisionAmt.Text = "0"

            txtEmpDeferPerc.Text = "0"
            txtEmpDeferAmt.Text = "0"

            txtEmpCafPerc.Text = "0"
            txtEmpCafAmt.Text = "0"

            txtEmpDedAmt1Perc.Text = "0"
            txtEmpDedAmt1Amt.Text = "0"

            txtEmpDedAmt2Perc.Text = "0"
            txtEmpDedAmt2Amt.Text = "0"

            txtEmpFedAllow.Text = "0"
            txtEmpFedExtra.Text = "0"

            chkEmpDeffered.Checked = False
            chkEmpFuta.Checked = False
            chkEmpIncTax.Checked = False
            chkEmpMedicare.Checked = False
            chkEmpSocSec.Checked = False
            chkEmpPension.Checked = False

            txtEmpStateAllow.Text = "0"
            txtEmpStateExtra.Text = "0"
            ' These state and local tax fields start blank here, whereas the load pass shows "0"
            ' for the same fields when their columns are null.
            txtEmpStateDI.Text = ""
            txtStateUnemp.Text = ""
            txtEmpStateW2.Text = ""
            txtStateWith.Text = ""

            txtEmpLocalAllow.Text = ""
            txtEmpLocalW2.Text = ""

            txtEmpStateDis.Text = ""
            txtEmpStateUnemp.Text = ""
            txtEmpStateWith.Text = ""
            txtEmpStateMisc.Text = ""

            txtEmpDetFName.Text = ""
            txtEmpRelation.Text = ""
            txtEmpPh.Text = ""

            txtEmpVacc.Text = "0"
            txtEmpHol.Text = "0"
            txtEmpSick.Text = "0"
            txtEmpOthHour1.Text = "0"
            txtEmpOthHour2.Text = "0"

            txtEmpPerDay.Text = ""
            txtEmpPerWeek.Text = ""
            ' Comp-time hours start at "0" and the frequency list at its first item, the same
            ' index the load pass uses for a null frequency.
            txtCTHrs.Text = "0"
            ddCTFreq.SelectedIndex = 0

            chkEmpAutoOvertime.Checked = False

            ' The reminder switch, both reminder dates and the reminder flag are cleared together
            ' so no stale reminder is carried into a new record.
            chkEmpDate.Checked = False
            ddRemindMonth.SelectedValue = "MM"
            ddRemindDay.SelectedValue = "DD"
            ddRemindYear.SelectedValue = "YYYY"
            ddNxtRemindMonth.SelectedValue = "MM"
            ddNxtRemindDay.SelectedValue = "DD"
            ddNxtRemindYear.SelectedValue = "YYYY"
            chkEmpRemind.Checked = False
            txtEmpRemindMess.Text = ""

            txtEmpOther3.Text = ""
            txtEmpOther4.Text = ""
            txtEmpOther5.Text = ""
            chkWebUser.Checked = False

            '2018/05/11 - Employee Auto Approve
            chkAutoApproveTE.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                            "FRMEMP_AUTO_APPROVE_TE_EMP", "0", False, ""))

            ' As with the time-entry box above, the stored setting text goes through CBool, so it
            ' must be "True", "False" or numeric text; "0" leaves the expense box unchecked.
            chkAutoApproveEL.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                        "FRMEMP_AUTO_APPROVE_EL_EMP", "0", False, ""))

            ' New employees are placed in the "ALL" group unless changed.
            txtEmployeeDefaultGroup.Text = "ALL"

        End If ' reset

        ' I'ma flooding it...
        If pDoFlood = True Then
            ' A blank ID skips the whole load, leaving the form and the session mode as they were.
            If pID <> "" Then
                ' OLE DB binds "?" placeholders by position, so the parameter name given below is
                ' ignored and only the order of added parameters matters.
                mSQLst = "SELECT * FROM Employee WHERE EmployeeID = ?;"
                ' The command runs on the connection kept in session state, which has to be open
                ' already for ExecuteReader to succeed; session keys match regardless of case, so
                ' "CnGlobal" and "cnGlobal" name the same entry.
                mCmd = New OleDb.OleDbCommand(mSQLst, Session("CnGlobal"))
                mCmd.Parameters.AddWithValue("@EmployeeID", pID)
                Try
                    ' Each row read overwrites the controls, so if several rows matched the ID,
                    ' the last one read would be shown.
                    mReader = mCmd.ExecuteReader()
                    Do While mReader.Read() = True


                        ' Reaching this line means the ID exists, so the page switches to editing
                        ' that employee.
                        Session("EmpMode") = "Edit"

                        ' Concatenating with "" turns a DBNull column into an empty string instead
                        ' of raising an error; the same idiom protects the many plain text fields
                        ' below.
                        txtEmpID.Text = mReader("EmployeeID") & ""
                        ' The ID is the lookup key of the record being edited, so the box is
                        ' locked once a record is loaded.
                        txtEmpID.Enabled = False

                        ' The formatter gets the raw value, a session value and a type tag ("SSN",
                        ' "Zip" or "Phone"); the same call shape is used for zip, phone, mobile
                        ' and fax.
                        txtEmpSS.Text = gf_FormatPhoneNumber2(mReader("EmpSSN") & "", Session("EmpSSN"), "SSN")
                        ' Only set the drop down to the value from the database
                        ' if it is a non-Null value.
                        If mReader("EmpSalt") & "" <> "" Then
                            ' The helper runs on the list with the stored salutation before the
                            ' next line selects it, and is skipped for a null or blank value.
                            gf_HandleMissingComboItem(ddEmpSalute, mReader("EmpSalt"))
                        End If
                        ddEmpSalute.Text = mReader("EmpSalt") & ""
                        txtEmpFName.Text = mReader("EmpFName") & ""
                        txtEmpMI.Text = mReader("EmpMI") & ""
                        txtEmpLName.Text = mReader("EmpLName") & ""
                        txtEmpDept.Text = mReader("EmpDepartment") & ""
                        txtEmpTitle.Text = mReader("EmpTitle") & ""
                        txtEmpStreet.Text = mReader("EmpStreet") & ""
                        txtEmpstreet2.Text = mReader("EmpStreet2") & ""
                        txtEmpCity.Text = mReader("EmpCity") & ""
                        txtEmpState.Text = mReader("EmpState") & ""

                        txtEmpZip.Text = gf_FormatPhoneNumber2(mReader("EmpZip") & "", Session("Emp_Zip"), "Zip")

                        txtEmpCountry.Text = mReader("EmpCountry") & ""

                        txtEmpPhone.Text = gf_FormatPhoneNumber2(mReader("EmpHPhone") & "", Session("EmpPhone"), "Phone")

                        txtMobNo.Text = gf_FormatPhoneNumber2(mReader("MobileNumber") & "", Session("EmpMobile"), "Phone")

                        txtEmpExt.Text = mReader("EmpExtension") & ""

                        txtEmpFax.Text = gf_FormatPhoneNumber2(mReader("EmpHFax") & "", Session("EmpFax"), "Phone")

                        txtEmpEmail.Text = mReader("EmpEmail") & ""
                        txtEmpOther1.Text = mReader("EmpOther1") & ""
                        txtEmpOther2.Text = mReader("EmpOther2") & ""
                        ' Status is selected directly with no helper, so a stored status must
                        ' match one of the list's values.
                        ddEmpStatus.SelectedValue = mReader("Status") & ""

                        mStr = mReader("EmpMemo") & ""
                        ' An empty memo skips CRTF2Text, so the box keeps what it already held:
                        ' blank after a reset, or the previous text when the load runs without
                        ' one.
                        If mStr.Length > 0 Then
                            txtEmpMemo.Text = CRTF2Text(mStr)
                        End If

                        txtMangr.Text = mReader("EmpManager") & ""

                        ' Only set the drop down to the value from the database
                        ' if it is a non-Null value.
                        If mReader("EmpNSS") & "" <> "" Then
                            ' Same guarded helper call as for the salutation, applied to the
                            ' security list.
                            gf_HandleMissingComboItem(ddEmpSecurity, mReader("EmpNSS"))
                        End If
                        ddEmpSecurity.Text = mReader("EmpNSS") & ""
                        ' ViewState keeps the security value exactly as loaded, including an empty
                        ' string for a null, for the saves that follow.
                        ViewState("fsLastNSS") = ddEmpSecurity.Text

                        ' The column holds a list position: a stored 2 selects the third role, and
                        ' the submit-to list below works the same way.
                        ddEmpRole.SelectedIndex = mReader("EmpRole") & ""
                        ddSubmitTo.SelectedIndex = mReader("SubmitTo") & ""

                        If Not IsDBNull(mReader("BQUser")) Then
                            ' The inner CBool turns the column into a Boolean, which is then
                            ' written as "True" or "False" and read back, so any nonzero value
                            ' checks the box; a null leaves the box as it was.
                            chkEmpBQUser.Checked = CBool(CBool(mReader("BQUser")) & "")
                        End If

                        ' FormatCurrency uses the current culture's currency symbol with
                        ' gs_DecimalPlacesForRates digits; with two places, 45.5 shows as "$45.50"
                        ' under a US culture.
                        txtEmpBR.Text = FormatCurrency(mReader("EmpBillRate"), gs_DecimalPlacesForRates,,,) & ""
                        txtEmpBROT.Text = FormatCurrency(mReader("EmpOTBillRate"), gs_DecimalPlacesForRates,,,) & ""
                        txtEmpCR.Text = FormatCurrency(mReader("EmpCostRate"), gs_DecimalPlacesForRates,,,) & ""
                        txtEmpCROT.Text = FormatCurrency(mReader("EmpOTCostRate"), gs_DecimalPlacesForRates,,,) & ""

                        ' The overhead factor is shown as stored, with a null becoming an empty
                        ' box rather than the reset default of 1.
                        txtOverHeadMult.Text = mReader("OverheadFactor") & ""

                        txtEmpPayPeriod.Text = mReader("EPPayPeriod") & ""
                        ' Try to set the Currency value...
                        If Not IsDBNull(mReader("CurrencyID")) Then
                            ' The currency list is matched on the ID's text form, for example a
                            ' stored 3 selects the item valued "3".
                            ddEmpCurrency.SelectedValue = CType(mReader("CurrencyID").ToString(), String)
                        End If

                        If Not IsDBNull(mReader("EPSalary")) Then
                            txtEmpPayAmt.Text = mReader("EPSalary") & ""
                        Else
                            txtEmpPayAmt.Text = "0"
                        End If
                        txtEmpPayAmt.Text = mReader("EPSalary") & ""

                        If Not IsDBNull(mReader("EmpAutoDeposit")) Then
                            chkEmpAutoDep.Checked = CBool(CBool(mReader("EmpAutoDeposit")) & "")
                        End If

                        txtEmpAccNo.Text = mReader("EmpBankAcct") & ""
                        txtEmpBankRoute.Text = mReader("EmpBankRtng") & ""

                        ' With no "Else", a null hire date leaves the trio unchanged, which after
                        ' a reset means today's date.
                        If Not IsDBNull(mReader("EmpDateHired")) Then
                            mDate = CDate(mReader("EmpDateHired"))
                            ddHireMonth.SelectedValue = mDate.Month
                            ddHireDay.SelectedValue = mDate.Day
                            ddHireYear.SelectedValue = mDate.Year
                        End If

                        ' Unlike the hire date, a null raise date is written back as the
                        ' placeholders, so a value from an earlier load cannot remain.
                        If Not IsDBNull(mReader("EPDateLastRaise")) Then
                            mDate = CDate(mReader("EPDateLastRaise"))
                            ddRaiseMonth.SelectedValue = mDate.Month
                            ddRaiseday.SelectedValue = mDate.Day
                            ddRaiseYear.SelectedValue = mDate.Year
                        Else
                            ddRaiseMonth.SelectedValue = "MM"
                            ddRaiseday.SelectedValue = "DD"
                            ddRaiseYear.SelectedValue = "YYYY"
                        End If

                        If Not IsDBNull(mReader("EmpDateReleased")) Then
                            mDate = CDate(mReader("EmpDateReleased"))
                            ddReleaseMonth.SelectedValue = mDate.Month
                            ddReleaseDay.SelectedValue = mDate.Day
                            ddReleaseYear.SelectedValue = mDate.Year
                        Else
                            ddReleaseMonth.SelectedValue = "MM"
                            ddReleaseDay.SelectedValue = "DD"
                            ddReleaseYear.SelectedValue = "YYYY"
                        End If

                        ' Each deduction column follows the same rule: a stored number is shown as
                        ' text in the current culture and a null shows "0".
                        If Not IsDBNull(mReader("EmpPensionPerc")) Then
                            txtEmpPensPerc.Text = CType(mReader("EmpPensionPerc"), String)
                        Else
                            txtEmpPensPerc.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CType(mReader("EmpPensionAmt"), String)
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CType(mReader("EmpPensionAmt"), String)
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CType(mReader("EmpPensionAmt"), String)
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpPensionAmt")) Then
                            txtEmpPensAmt.Text = CType(mReader("EmpPensionAmt"), String)
                        Else
                            txtEmpPensAmt.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EmpMedPerc")) Then
                            txtEmpMedPerc.Text = CType(mReader("EmpMedPerc"), String)
                        Else
                            txtEmpMedPerc.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpMedAmt")) Then
                            txtEmpMedAmt.Text = CType(mReader("EmpMedAmt"), String)
                        Else
                            txtEmpMedAmt.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EmpDentAmt")) Then
                            txtEmpDentalAmt.Text = CType(mReader("EmpDentAmt"), String)
                        Else
                            txtEmpDentalAmt.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpDentPerc")) Then
                            txtEmpDentalPerc.Text = CType(mReader("EmpDentPerc"), String)
                        Else
                            txtEmpDentalPerc.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EmpVisPerc")) Then
                            txtEmpVisionPerc.Text = CType(mReader("EmpVisPerc"), String)
                        Else
                            txtEmpVisionPerc.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpVisAmt")) Then
                            txtEmpVisionAmt.Text = CType(mReader("EmpVisAmt"), String)
                        Else
                            txtEmpVisionAmt.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EmpDefPymtPerc")) Then
                            txtEmpDeferPerc.Text = CType(mReader("EmpDefPymtPerc"), String)
                        Else
                            txtEmpDeferPerc.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpDefPymt")) Then
                            txtEmpDeferAmt.Text = CType(mReader("EmpDefPymt"), String)
                        Else
                            txtEmpDeferAmt.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EmpCafeteriaPerc")) Then
                            txtEmpCafPerc.Text = CType(mReader("EmpCafeteriaPerc"), String)
                        Else
                            txtEmpCafPerc.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpCafeteriaAmt")) Then
                            txtEmpCafAmt.Text = CType(mReader("EmpCafeteriaAmt"), String)
                        Else
                            txtEmpCafAmt.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EmpOtherDeduct1Perc")) Then
                            txtEmpDedAmt1Perc.Text = CType(mReader("EmpOtherDeduct1Perc"), String)
                        Else
                            txtEmpDedAmt1Perc.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpOtherDeduct1Amt")) Then
                            txtEmpDedAmt1Amt.Text = CType(mReader("EmpOtherDeduct1Amt"), String)
                        Else
                            txtEmpDedAmt1Amt.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EmpOtherDeduct2Perc")) Then
                            txtEmpDedAmt2Perc.Text = CType(mReader("EmpOtherDeduct2Perc"), String)
                        Else
                            txtEmpDedAmt2Perc.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EmpOtherDeduct2Amt")) Then
                            txtEmpDedAmt2Amt.Text = CType(mReader("EmpOtherDeduct2Amt"), String)
                        Else
                            txtEmpDedAmt2Amt.Text = "0"
                        End If

                        Try
                            ' The text is mapped to fixed list positions: "Single" to 1, "Married"
                            ' to 2 and "HeadofHousehold" to 3, with position 0 used when the
                            ' lookup raises an error; any other stored text leaves the selection
                            ' as it was.
                            If Not IsDBNull(mReader("EPFedStatus")) Then
                                If mReader("EPFedStatus") = "Single" Then
                                    ddEmpFedStatus.Items(1).Selected = True
                                ElseIf mReader("EPFedStatus") = "Married" Then
                                    ddEmpFedStatus.Items(2).Selected = True
                                ElseIf mReader("EPFedStatus") = "HeadofHousehold" Then
                                    ddEmpFedStatus.Items(3).Selected = True
                                End If
                            End If
                        Catch ex As Exception
                            ddEmpFedStatus.Items(0).Selected = True
                        End Try

                        If Not IsDBNull(mReader("EPFedAllow")) Then
                            txtEmpFedAllow.Text = CType(mReader("EPFedAllow"), String)
                        Else
                            txtEmpFedAllow.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EPFedExtra")) Then
                            txtEmpFedExtra.Text = CType(mReader("EPFedExtra"), String)
                        Else
                            txtEmpFedExtra.Text = "0"
                        End If

                        ' Each tax-flag box is set only when its column is non-null, so a null
                        ' keeps the box's current state.
                        If Not IsDBNull(mReader("EPDeferred")) Then
                            chkEmpDeffered.Checked = CType(mReader("EPDeferred"), Boolean)
                        End If
                        If Not IsDBNull(mReader("EPFuta")) Then
                            chkEmpFuta.Checked = CType(mReader("EPFuta"), Boolean)
                        End If
                        If Not IsDBNull(mReader("EPFedTax")) Then
                            chkEmpIncTax.Checked = CType(mReader("EPFedTax"), Boolean)
                        End If
                        If Not IsDBNull(mReader("EPMCare")) Then
                            chkEmpMedicare.Checked = CType(mReader("EPMCare"), Boolean)
                        End If
                        If Not IsDBNull(mReader("EPSSec")) Then
                            chkEmpSocSec.Checked = CType(mReader("EPSSec"), Boolean)
                        End If
                        If Not IsDBNull(mReader("EPPension")) Then
                            chkEmpPension.Checked = CType(mReader("EPPension"), Boolean)
                        End If

                        Try
                            ' State filing status uses the same text-to-position mapping as the
                            ' federal status above.
                            If Not IsDBNull(mReader("EPStateStatus")) Then
                                If mReader("EPStateStatus") = "Single" Then
                                    ddEmpStateStatus.Items(1).Selected = True
                                ElseIf mReader("EPStateStatus") = "Married" Then
                                    ddEmpStateStatus.Items(2).Selected = True
                                ElseIf mReader("EPStateStatus") = "HeadofHousehold" Then
                                    ddEmpStateStatus.Items(3).Selected = True
                                End If
                            End If
                        Catch ex As Exception
                            ddEmpStateStatus.Items(0).Selected = True
                        End Try

                        If Not IsDBNull(mReader("EPStateAllow")) Then
                            txtEmpStateAllow.Text = CType(mReader("EPStateAllow"), String)
                        Else
                            txtEmpStateAllow.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EPStateExtra")) Then
                            txtEmpStateExtra.Text = CType(mReader("EPStateExtra"), String)
                        Else
                            txtEmpStateExtra.Text = "0"
                        End If
                        ' From here on, a null tax column shows "0", even though the reset pass
                        ' blanks these same boxes.
                        If Not IsDBNull(mReader("EPStateDI")) Then
                            txtEmpStateDI.Text = CType(mReader("EPStateDI"), String)
                        Else
                            txtEmpStateDI.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EPStatesUI")) Then
                            txtStateUnemp.Text = CType(mReader("EPStatesUI"), String)
                        Else
                            txtStateUnemp.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EPStateW2ID")) Then
                            txtEmpStateW2.Text = CType(mReader("EPStateW2ID"), String)
                        Else
                            txtEmpStateW2.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EPStatesWH")) Then
                            txtStateWith.Text = CType(mReader("EPStatesWH"), String)
                        Else
                            txtStateWith.Text = "0"
                        End If

                        Try
                            ' Local filing status repeats the federal mapping against its own
                            ' list.
                            If Not IsDBNull(mReader("EPLocalStatus")) Then
                                If mReader("EPLocalStatus") = "Single" Then
                                    ddEmpLocalStatus.Items(1).Selected = True
                                ElseIf mReader("EPLocalStatus") = "Married" Then
                                    ddEmpLocalStatus.Items(2).Selected = True
                                ElseIf mReader("EPLocalStatus") = "HeadofHousehold" Then
                                    ddEmpLocalStatus.Items(3).Selected = True
                                End If
                            End If
                        Catch ex As Exception
                            ddEmpLocalStatus.Items(0).Selected = True
                        End Try

                        If Not IsDBNull(mReader("EPLocalAllow")) Then
                            txtEmpLocalAllow.Text = CType(mReader("EPLocalAllow"), String)
                        Else
                            txtEmpLocalAllow.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EPLocalW2ID")) Then
                            txtEmpLocalW2.Text = CType(mReader("EPLocalW2ID"), String)
                        Else
                            txtEmpLocalW2.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EPPayItemsStateDI")) Then
                            txtEmpStateDis.Text = CType(mReader("EPPayItemsStateDI"), String)
                        Else
                            txtEmpStateDis.Text = "0"
                        End If
                        If Not IsDBNull(mReader("EPPayItemsSUI")) Then
                            txtEmpStateUnemp.Text = CType(mReader("EPPayItemsSUI"), String)
                        Else
                            txtEmpStateUnemp.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EPPayItemsWH")) Then
                            txtEmpStateWith.Text = CType(mReader("EPPayItemsWH"), String)
                        Else
                            txtEmpStateWith.Text = "0"
                        End If

                        If Not IsDBNull(mReader("EPStateMisc")) Then
                            txtEmpStateMisc.Text = CType(mReader("EPStateMisc"), String)
                        Else
                            txtEmpStateMisc.Text = "0"
                        End If

                        txtEmpDetFName.Text = mReader("EmpContact") & ""
                        txtEmpRelation.Text = mReader("EmpContactRelation") & ""
                        If Not IsDBNull(mReader("EmpContactPhone")) Then
                            ' The contact phone uses the one-argument formatter rather than the
                            ' typed one used for the employee's own numbers, and is skipped
                            ' entirely when null.
                            txtEmpPh.Text = gf_FormatPhoneNumber(CType(mReader("EmpContactPhone"), String)) & ""
                        End If
                        ' Leave and hour balances are copied as stored, so a null becomes an empty
                        ' box rather than the reset value of "0".
                        txtEmpVacc.Text = mReader("EmpVac") & ""
                        txtEmpHol.Text = mReader("EmpHol") & ""
                        txtEmpSick.Text = mReader("EmpSick") & ""
                        txtEmpOthHour1.Text = mReader("EmpOtherHrs1") & ""
                        txtEmpOthHour2.Text = mReader("EmpOtherHrs2") & ""

                        txtEmpPerDay.Text = mReader("StandardDayHours") & ""
                        txtEmpPerWeek.Text = mReader("StandardHours") & ""
                        txtCTHrs.Text = mReader("CompTimeHours") & ""
                        If Not IsDBNull(mReader("CompTimeFreq")) Then
                            ' The stored frequency is a list position; a null falls back to
                            ' position 0.
                            ddCTFreq.SelectedIndex = CType(mReader("CompTimeFreq"), Integer)
                        Else
                            ddCTFreq.SelectedIndex = CInt("0")
                        End If


                        If Not IsDBNull(mReader("AutoOTCheck")) Then
                            chkEmpAutoOvertime.Checked = CBool(CBool(mReader("AutoOTCheck")) & "")
                        End If

                        ' The reminder switch and flag below keep their current state when their
                        ' columns are null, like the other guarded boxes.
                        If Not IsDBNull(mReader("EmpReminderOnOff")) Then
                            chkEmpDate.Checked = CBool(CBool(mReader("EmpReminderOnOff")) & "")
                        End If

                        If Not IsDBNull(mReader("EmpReminderDate")) Then
                            mDate = CDate(mReader("EmpReminderDate"))
                            ddRemindMonth.SelectedValue = mDate.Month
                            ddRemindDay.SelectedValue = mDate.Day
                            ddRemindYear.SelectedValue = mDate.Year
                        Else
                            ddRemindMonth.SelectedValue = "MM"
                            ddRemindDay.SelectedValue = "DD"
                            ddRemindYear.SelectedValue = "YYYY"
                        End If

                        ' The next-reminder date uses its own local but follows the same rule as
                        ' the reminder date: a value fills the trio and a null writes the
                        ' placeholders.
                        If Not IsDBNull(mReader("EmpNextImpDate")) Then
                            Dim mDate2 As Date
                            mDate2 = CDate(mReader("EmpNextImpDate"))
                            ddNxtRemindMonth.SelectedValue = mDate2.Month
                            ddNxtRemindDay.SelectedValue = mDate2.Day
                            ddNxtRemindYear.SelectedValue = mDate2.Year
                        Else
                            ddNxtRemindMonth.SelectedValue = "MM"
                            ddNxtRemindDay.SelectedValue = "DD"
                            ddNxtRemindYear.SelectedValue = "YYYY"
                        End If

                        If Not IsDBNull(mReader("EmpLoadReminder")) Then
                            chkEmpRemind.Checked = CBool(CBool(mReader("EmpLoadReminder")) & "")
                        End If
                        txtEmpRemindMess.Text = mReader("EmpReminderMessage") & ""

                        txtEmpOther3.Text = mReader("EmpOther3") & ""
                        txtEmpOther4.Text = mReader("EmpOther4") & ""
                        txtEmpOther5.Text = mReader("EmpOther5") & ""

                        ' OrElse stops at the DBNull test, so a null never reaches the comparison
                        ' with 0; null or 0 leaves the box unchecked and any other number checks
                        ' it.
                        If mReader("AutoApproveTime") Is System.DBNull.Value OrElse mReader("AutoApproveTime") = 0 Then
                            chkAutoApproveTE.Checked = False
                        Else
                            chkAutoApproveTE.Checked = True
                        End If

                        ' Same rule for expense approval: only a non-null, nonzero value checks
                        ' the box.
                        If mReader("AutoApproveExpense") Is System.DBNull.Value OrElse mReader("AutoApproveExpense") = 0 Then
                            chkAutoApproveEL.Checked = False
                        Else
                            chkAutoApproveEL.Checked = True
                        End If

                        ' Ver 4.1
                        If Not IsDBNull(mReader("LoginID")) Then
                            ' A null login keeps the box's current text instead of clearing it.
                            txtLogin.Text = mReader("LoginID") & ""
                        End If
                        If Not IsDBNull(mReader("DefaultGroupID")) Then
                            ' A null group keeps the current text, which is "ALL" after a reset.
                            txtEmployeeDefaultGroup.Text = mReader("DefaultGroupID") & ""
                        End If


                    Loop
                    ' Closing the reader frees the shared connection for the WebUsers query that
                    ' follows on the same connection.
                    mReader.Close()
                    mReader = Nothing

                    ' Now check if the Employee is a Web User
                    mSQLst = "SELECT EmployeeID FROM WebUsers WHERE " & " WebUsers.ProductID = ? AND EmployeeID=?;"

                    mCmd = New OleDb.OleDbCommand(mSQLst, Session("CnGlobal"))
                    ' Appending "" turns a missing session product code into an empty string, so
                    ' the parameter is never Nothing.
                    mCmd.Parameters.AddWithValue("@ProductID", CStr(Session("ProdCode")) & "")
                    mCmd.Parameters.AddWithValue("@EmployeeID", pID)
                    ' ExecuteScalar returns Nothing only when no row matches, so any matching row
                    ' checks the web-user box.
                    If mCmd.ExecuteScalar Is Nothing Then
                        chkWebUser.Checked = False
                    Else
                        chkWebUser.Checked = True
                    End If
                    mCmd.Dispose()
                    mCmd = Nothing

                Catch ex As Exception
                Finally
                    ' This runs on success and failure alike; since the Catch above is empty, an
                    ' exception partway through keeps the controls set so far, skips the rest, and
                    ' is not passed to the caller.
                    mSQLst = Nothing
                    mStr = Nothing

                End Try
            End If ' ID not blank
        End If ' pDoFlood = true
    End Sub
#End Region

End Class
