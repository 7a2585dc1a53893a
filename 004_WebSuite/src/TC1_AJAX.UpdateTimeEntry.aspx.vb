' Saves edits to an existing time entry from the edit panel and returns whether the update went
' through. It checks the custom fields, the entry date against the user's allowed range, and the
' sign of the hours. It then loads the stored entry by TEID into a TimeEntry object, overlays the
' form's values (activity and taxes, employee and project, times, rates, flags, memo, approval,
' accounts) and writes it back with UpdateTimeEntry. Every refusal returns False before anything
' is written, and the result message goes to the page as client script.
Imports System.Data.Oledb
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports WS = WebSuite
Imports WebSuite.BQENUMS

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region " Save Edit in Time Entry Mode "

    Private Function updateTimeEntry() As Boolean

        fp_GetCustomLabelAndTypes_CustomFields()

        Dim li_ClosingDateOffetDiff As Integer
        Dim strDate As String = ""
        Dim strEmp As String
        Dim strProj As String
        Dim l_strDefaultTimeActivity As String
        Dim l_strActivityTaskID As String
        Dim l_strUserID As String
        Dim l_strMemo As String

        strDate = mdlGProc.gf_ConvertDateToString(Me.ddDay2.SelectedValue, Me.ddMonth2.SelectedValue, Me.ddYear2.SelectedValue)

        Dim l_TimeEntry As WS.BQWS_TimeEntry.TimeEntry
        Dim l_CustomFieldLabel As String()
        Dim l_dHoursForAlertValidation As Double
        Dim l_CurrentRate As Double
        Dim l_Val As TextBox()

        l_Val = {Me.txtOther1, Me.txtOther2, Me.txtOther3}

        l_CustomFieldLabel = {Session("Other1TypeAct").ToString, Session("Other2TypeAct").ToString, Session("Other3TypeAct").ToString}

        ' A failed custom-field check stops the save and puts the cursor in the first custom box.
        If fp_ValidateActivity_CustomFields(l_Val, l_CustomFieldLabel) = False Then
            Me.txtOther1.Focus()
            Return False
        End If

        ' This is the day count from the entry date to today, both cut to midnight, so it is
        ' positive for past dates. For example, an entry three days ago gives 3 and is refused
        ' when DATE_ENT_OLDER is 2.
        li_ClosingDateOffetDiff = DateDiff(DateInterval.Day, CDate(strDate), CDate(Now.ToShortDateString), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)

        ' CHECK DATE VALIDITY ACCORDING TO THE SECURITY SETTINGS OF EMPLOYEE
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim ls_Days_Date_Old As Integer
            Dim ls_Days_Date_Adv As Integer

            ls_Days_Date_Old = CInt(Session("DATE_ENT_OLDER"))
            ls_Days_Date_Adv = CInt(Session("DATE_ENT_GREATER"))

            Select Case li_ClosingDateOffetDiff

                ' An entry dated today always passes.
                Case Is = 0
                Case Is > 0
                    If li_ClosingDateOffetDiff > ls_Days_Date_Old Then
                        Dim ls_TextAlert As String
                        ls_TextAlert = "Your security settings restrict you from recording a time entry \n"
                        ls_TextAlert = ls_TextAlert & "that is more than " & ls_Days_Date_Old & " days old."

                        ' The \n inside the text is a JavaScript escape, so the alert breaks the
                        ' message over two lines.
                        Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & ls_TextAlert & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    ' A future date gives a negative count. Five days ahead is -5, refused when
                    ' DATE_ENT_GREATER is below 5.
                    If (li_ClosingDateOffetDiff * -1) > ls_Days_Date_Adv Then
                        Dim ls_TextAlert2 As String
                        ls_TextAlert2 = "Your security settings restrict you from recording a time entry \n"
                        ls_TextAlert2 = ls_TextAlert2 & "that is more than " & ls_Days_Date_Adv & " days in advance."

                        Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & ls_TextAlert2 & "') </script>")
                        Return False
                    End If

            End Select

        End If


        If Session("AllowNegTE") = False And (Convert.ToDouble(mdlGProc.gf_ConvertUSNumToGlobalDecimal(Me.txtaHours.Text.Trim)) < 0 Or Convert.ToDouble(mdlGProc.gf_ConvertUSNumToGlobalDecimal(Me.txtTEHours.Text.Trim)) < 0) Then
            Return False
        End If

        ' When one hours box is empty, it takes the other's value, so both carry a number from
        ' here on.
        If Me.txtaHours.Text = "" Then Me.txtaHours.Text = Me.txtTEHours.Text
        If Me.txtTEHours.Text = "" Then Me.txtTEHours.Text = Me.txtaHours.Text

        l_strDefaultTimeActivity = Me.txtActivity.Text

        strEmp = String.Empty
        strProj = String.Empty

        ' The four absence activity codes are read again on each save, with GEN:VAC, GEN:SICK,
        ' GEN:HOL and GEN:COMP as defaults.
        Session("gs_DefaultGENVAC") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")


        ' The ignore flag stays True only when the session flag is already True and the activity
        ' is one of the four absence codes. In every other case the session flag is set False, and
        ' nothing in this method sets it True again.
        If (l_strDefaultTimeActivity = Session("gs_DefaultGENVAC") _
            Or l_strDefaultTimeActivity = Session("gs_DefaultGENSICK") _
            Or l_strDefaultTimeActivity = Session("gs_DefaultGENHOL") _
            Or l_strDefaultTimeActivity = Session("gs_DefaultGENCOMP")) _
            And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then

            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True

        Else
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = False
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False

        End If

        ' Ticking overtime clears only the page field that goes to the entry. The session value is
        ' left as set above.
        If Me.chkOT.Checked = True Then
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        ' A JET provider selects the Access database type, and any other provider selects SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            l_TimeEntry = New WS.BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQWS_DataBaseType.MSAccess)
        Else
            l_TimeEntry = New WS.BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQWS_DataBaseType.SQL)
        End If

        l_TimeEntry.TEID = Me.txtTEID.Text
        ' The stored entry is loaded first, so fields the form does not set keep their saved
        ' values.
        l_TimeEntry.GetTimeEntryDetails("")

        l_TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        l_TimeEntry.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly

        ' The hours and memo from before this edit are kept. The hours go to UpdateTimeEntry, and
        ' the memo is put back in the box when the save is refused.
        l_dHoursForAlertValidation = l_TimeEntry.aHours
        l_CurrentRate = l_TimeEntry.aHours * l_TimeEntry.CostRate
        l_strMemo = l_TimeEntry.Memo

        ' With the activity unchanged, the tax boxes supply the rates, and an empty box sets the
        ' constant shown. With a new activity, the rates come from its Activity row instead.
        If l_TimeEntry.ActivityID = Me.txtActivity.Text Then

            If Me.txtTETax1.Text <> "" Then
                l_TimeEntry.Tax1 = CDbl(Me.txtTETax1.Text)
            Else
                l_TimeEntry.Tax1 = 1234567890.0#
            End If
            If Me.txtTETax2.Text <> "" Then
                l_TimeEntry.Tax2 = CDbl(Me.txtTETax2.Text)
            Else
                l_TimeEntry.Tax2 = 1234567890.0#
            End If
            If Me.txtTETax3.Text <> "" Then
                l_TimeEntry.Tax3 = CDbl(Me.txtTETax3.Text)
            Else
                l_TimeEntry.Tax3 = 1234567890.0#
            End If

            l_TimeEntry.ActivityTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Activity WHERE ActivityID='" & Replace(Me.txtActivity.Text, "'", "''") & "'", 0, 10, 10, False)

        Else 'THIS CONDITION WILL ONLY BE TRUE IF DEFUALT TIME ACTIVITY AND THE SELECTED ACTIVITY ARE NOT THE SAME

            l_TimeEntry.ActivityTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Activity WHERE ActivityID='" & Replace(Me.txtActivity.Text, "'", "''") & "'", 0, 10, 10, False)

            ' A code with no activity row leaves ActivityTable unset: the entry is not updated.
            If l_TimeEntry.ActivityTable Is Nothing Then
                Alert.Show("Invalid " & Session("Activity_CustomLabel") & " ID.", "alert")
                Return False
            End If

            ' RETRIEVE TAX RATES OF THE SELECTED ACTIVITY IF DEFAULT TIME ACTIVITY AND THE SELECTED ACTIVITY ARE NOT THE SAME

            If Not (IsDBNull(l_TimeEntry.ActivityTable.Rows(0)("Tax1_Rate"))) Then
                l_TimeEntry.Tax1 = CDbl(l_TimeEntry.ActivityTable.Rows(0)("Tax1_Rate"))
            Else
                l_TimeEntry.Tax1 = 0
            End If
            If Not (IsDBNull(l_TimeEntry.ActivityTable.Rows(0)("Tax2_Rate"))) Then
                l_TimeEntry.Tax2 = CDbl(l_TimeEntry.ActivityTable.Rows(0)("Tax2_Rate"))
            Else
                l_TimeEntry.Tax2 = 0
            End If
            If Not (IsDBNull(l_TimeEntry.ActivityTable.Rows(0)("Tax3_Rate"))) Then
                l_TimeEntry.Tax3 = CDbl(l_TimeEntry.ActivityTable.Rows(0)("Tax3_Rate"))
            Else
                l_TimeEntry.Tax3 = 0
            End If

        End If


        ' In views 0 and 2, the first box holds the employee and the second the project. Every
        ' other view swaps them.
        If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then

            l_TimeEntry.EmployeeTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(Me.txtEmpProj.Text, "'", "''") & "'", 0, 10, 10, False)
            l_TimeEntry.ProjectTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & Replace(Me.txtEmpProj2.Text, "'", "''") & "'", 0, 10, 10, False)
            strEmp = Me.txtEmpProj.Text.Trim
            strProj = Me.txtEmpProj2.Text.Trim

        Else

            l_TimeEntry.EmployeeTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(Me.txtEmpProj2.Text, "'", "''") & "'", 0, 10, 10, False)
            l_TimeEntry.ProjectTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Project WHERE ProjectID='" & Replace(Me.txtEmpProj.Text, "'", "''") & "'", 0, 10, 10, False)
            strEmp = Me.txtEmpProj2.Text.Trim
            strProj = Me.txtEmpProj.Text.Trim

        End If

        ' The description is replaced, and cut to 100 characters, only when description edits are
        ' allowed. Otherwise it keeps its loaded value.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If Me.txtTEDescription.Text <> String.Empty Then
                If Me.txtTEDescription.Text.Length > 100 Then
                    Me.txtTEDescription.Text = Me.txtTEDescription.Text.Substring(0, 100)
                End If
            End If
            l_TimeEntry.Description = Me.txtTEDescription.Text

        End If

        l_TimeEntry.IsOverTime = Me.chkOT.Checked
        ' CInt of a ticked box is -1, so these fields store -1 or 0.
        l_TimeEntry.ExtraWork = CInt(Me.chkXtra.Checked)
        l_TimeEntry.Billable = CInt(Me.chkBillable.Checked)

        ' Without a session setting, the start/stop increment defaults to "15".
        l_TimeEntry.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))
        If ddStartTime.Visible = True Then


            ' The start and stop times join today's date to the chosen time text, not the entry
            ' date.
            l_TimeEntry.StartTime = (Now.ToShortDateString & " " & Me.ddStartTime.SelectedItem.Text).ToString

            l_TimeEntry.StopTime = (Now.ToShortDateString & " " & Me.ddStopTime.SelectedItem.Text).ToString

            ' When the setting says start/stop drives billable hours only, a positive hours value
            ' moves the stop time to start plus those hours. For example, 09:00 and 2.5 hours
            ' gives 11:30.
            If mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "") = True Then

                Dim ld_TEHours As Double

                ld_TEHours = CDbl(Me.txtTEHours.Text)

                If ld_TEHours > 0 Then
                    l_TimeEntry.StopTime = l_TimeEntry.StartTime.AddHours(ld_TEHours)
                End If

            End If
        Else
            ' CDate(Nothing) gives Date's default value, which marks the entry as having no start
            ' or stop time.
            l_TimeEntry.StartTime = CDate(Nothing)
            l_TimeEntry.StopTime = CDate(Nothing)
        End If

        ' Empty rate boxes leave the loaded rates in place.
        If txtTEBillRate.Text <> "" Then l_TimeEntry.BillRate = CDbl(txtTEBillRate.Text)
        If txtTECostRate.Text <> "" Then l_TimeEntry.CostRate = CDbl(txtTECostRate.Text)

        ' *** SHOULD NO COST RATES/ HOURLY RATES FOR OVERTIME BE APPLIED to COMP/SICK/VAC/HOL TIME ENTRIES? IS YES THEN COST RATES Should BE IGNORED FROM BEING CHECKED. THUS:
        l_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        If txtaHours.Text <> "" Then l_TimeEntry.aHours = CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(Me.txtaHours.Text))
        If txtTEHours.Text <> "" Then l_TimeEntry.TEHours = CDbl(mdlGProc.gf_ConvertUSNumToGlobalDecimal(Me.txtTEHours.Text))

        ' LOGICAL VALUE
        If chkFlag1.Checked = True Then
            l_TimeEntry.Flag1 = True
        Else
            l_TimeEntry.Flag1 = False
        End If

        If chkFlag2.Checked = True Then
            l_TimeEntry.Flag2 = True
        Else
            l_TimeEntry.Flag2 = False
        End If

        If chkFlag3.Checked = True Then
            l_TimeEntry.Flag3 = True
        Else
            l_TimeEntry.Flag3 = False
        End If

        ' An unset minimum increment is stored as "0.25" in the session before use.
        If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
        l_TimeEntry.MinimumTimeIncrement = CDec(mdlGProc.gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))
        l_TimeEntry.TEDate = CDate("#" & strDate & "#")

        l_TimeEntry.Memo = Me.txtTEMemo.Text
        Dim li_MemoReq As Integer

        ' Appending "" turns a DBNull maximum into "", and Val("") is 0. So a project with no
        ' matching row, or a null flag, does not require a memo.
        li_MemoReq = Val(l_TimeEntry.ProjectTable.Compute("MAX(TEMemoRequired)", "ProjectID='" & Replace(strProj, "'", "''") & "'") & "")
        If li_MemoReq Then
            If Me.txtTEMemo.Text.Trim = "" Then
                ' A required but empty memo is filled from the activity's AC_Memo, converted from
                ' RTF. With no activity memo, the save is refused and the old memo is restored to
                ' the box.
                If (l_TimeEntry.ActivityTable.Rows(0)("AC_Memo") & "") <> "" Then
                    Me.txtTEMemo.Text = mdlGProc.CRTF2Text(l_TimeEntry.ActivityTable.Rows(0)("AC_Memo").ToString)

                Else
                    Alert.Show("Memo is a required field.", "alert")
                    Me.txtTEMemo.Text = l_strMemo
                    Return False
                End If
            End If
        End If

        ' Approval fields and the workflow record change only when the checkbox differs from the
        ' stored state. Ticking sets status 2 and records Approved, while unticking sets 0 and
        ' records Cancelled.
        If l_TimeEntry.IsApproved <> CInt(Me.chkApproved.Checked) Then

            l_TimeEntry.IsApproved = CInt(Me.chkApproved.Checked)
            l_TimeEntry.ApprovedBy = UCase(Session("gs_UserID"))
            l_TimeEntry.ApprovalStatus = IIf(Me.chkApproved.Checked = False, 0, 2)

            If Me.chkApproved.Checked = True Then
                mdlGProc.gf_WriteToWorkFlow(l_TimeEntry.TEID.ToString, enWorkFlowScreens.TimeEntry, enWorkFlowAction.Approved, Session("gs_UserID"), strEmp & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
            Else
                mdlGProc.gf_WriteToWorkFlow(l_TimeEntry.TEID.ToString, enWorkFlowScreens.TimeEntry, enWorkFlowAction.Cancelled, Session("gs_UserID"), strEmp & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
            End If

        End If

        ' The session value is compared with the string "True".
        If Session("HasCustomField1") = "True" Then
            l_TimeEntry.TEOther1 = Me.txtTEOther1.Text
        End If
        l_TimeEntry.Other1 = Me.txtOther1.Text
        l_TimeEntry.Other2 = Me.txtOther2.Text
        l_TimeEntry.Other3 = Me.txtOther3.Text
        l_TimeEntry.TEClassification = Me.txtClassification.Text


        ' The account boxes hold text like "ID . name", and only the part before " . " is stored.
        If String.IsNullOrWhiteSpace(Me.txtIncomeAccount.Text) Then
            l_TimeEntry.TEIncomeAccountID = ""
        Else
            l_TimeEntry.TEIncomeAccountID = Split(Me.txtIncomeAccount.Text, " . ")(0)
        End If

        If String.IsNullOrWhiteSpace(Me.txtExpenseAccount.Text) Then
            l_TimeEntry.TEExpenseAccountID = ""
        Else
            l_TimeEntry.TEExpenseAccountID = Split(Me.txtExpenseAccount.Text, " . ")(0)
        End If

        ' Only entries dated after the closing date are written. For other dates an alert is shown
        ' and the function returns its default value, False.
        If CDate(strDate) > CDate(Session("gs_ClosingDate")) Then

            Dim l_blnUpdteTimeEntry As Boolean = l_TimeEntry.UpdateTimeEntry(l_dHoursForAlertValidation)

            ' The exact success text with alerts turned off (-1) goes only to the status bar. Any
            ' other outcome shows the message through gf_DisplayUpdateAddMessage.
            If l_TimeEntry.ReturnMessage.Trim.ToUpper = "DATA UPDATED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>" & "window.status='" & l_TimeEntry.ReturnMessage & "' " & "</script>")
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & l_TimeEntry.ReturnMessage & "','MID'); </script>")
            End If

            Return l_blnUpdteTimeEntry

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('" & "time Entries with date prior to the closing date cannot be updated." & "'); </script>")
        End If

    End Function

#End Region
End Class
