' Adds blank rows to the time-entry grid and validates and saves single time entries for the page.
' Most settings come from Session, including the "cnGlobal" connection, closing date,
' negative-hour and zero-hour rules, and date-window limits. The page also reads the cmbViewBy,
' chkMemoOnJournal, chkMemoOnInvoice and txtEmpProj controls. fp_ValidatebeforeSave returns a
' message string, and an empty string means the entry passed. saveTimeEntry rejects bad hours or
' dates, then fills a TimeEntry object from database lookups and settings. It resolves the
' billable flag in several layered steps, inserts the entry, adds the new GUIDs to
' fs_InsertedGUIDArray, and registers a client script that reports the outcome.
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports WebSuite.BQWS_TimeEntry
Imports System.DateTime
Imports WebSuite.BQENUMS
Imports System.Web.Services
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The image button and the link both call fp_AddNewRow2, so either control gives the same
    ''' result.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_AddNewRow2()
    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_AddNewRow2()
    End Sub
    ''' <summary>
    ''' Appends one empty DataRow to f_dtNew and rebinds the grid to the whole table, so rows
    ''' already in f_dtNew stay on screen with a blank row after them.
    ''' </summary>
    Private Sub fp_AddNewRow()

        Dim drNew As DataRow
        drNew = f_dtNew.NewRow

        f_dtNew.Rows.Add(drNew)

        ''To display a blank row

        gridTESimple.DataSource = f_dtNew
        gridTESimple.DataBind()

    End Sub

    ''' <summary>
    ''' Returns the first rule violation as text, or an empty string when the entry passes. The
    ''' caller must check for a non-empty result.
    ''' </summary>
    Private Function fp_ValidatebeforeSave(ByVal pdate As String, ByVal paHours As String, ByVal pTEHours As String) As String

        Dim li_AbsDate As Integer

        Dim ls_ExceedTEGREATER As String
        ' The signed day count from today to pdate is positive for future dates and negative for
        ' past ones. For a date three days ago it is -3, so the "older" test compares 3 with
        ' DATE_ENT_OLDER. This runs before the outer Try, so a pdate that CDate cannot parse
        ' throws to the caller instead of returning a message.
        li_AbsDate = DateDiff(DateInterval.Day, Now, CDate(pdate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        Try
            ' The past and future limits apply only when this setting is on. A limit of 0 turns
            ' that side off. Each inner Try swallows conversion errors, so a missing or
            ' non-numeric limit skips its check.
            If CBool(Session("giTEAdjustDateBeyondSystemSettings")) = True Then

                Try

                    If Session("DATE_ENT_OLDER") <> 0 Then
                        If -li_AbsDate > CInt(Session("DATE_ENT_OLDER")) Then
                            ls_ExceedTEGREATER = "You are not allowed to record more than " & Session("DATE_ENT_OLDER") & " days past."
                            fp_ValidatebeforeSave = ls_ExceedTEGREATER
                            Exit Function
                        End If
                    End If
                Catch ex As Exception
                End Try
                Try
                    If Session("DATE_ENT_GREATER") <> 0 Then
                        If li_AbsDate > CInt(Session("DATE_ENT_GREATER")) Then
                            ls_ExceedTEGREATER = "You are not allowed to record more than " & Session("DATE_ENT_GREATER") & " days ahead."
                            fp_ValidatebeforeSave = ls_ExceedTEGREATER
                            Exit Function
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

            'allow negative TE entry
            Try
                ' Because this uses And rather than AndAlso, both hour strings are always
                ' converted. If either is non-numeric, the exception is swallowed and the
                ' negative-time check passes.
                If Session("AllowNegTE") = False And (CDbl(paHours) < 0 Or CDbl(pTEHours) < 0) Then
                    ls_ExceedTEGREATER = "You are not allowed to record a negative time."
                    fp_ValidatebeforeSave = ls_ExceedTEGREATER
                    Exit Function
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Any unexpected error counts as a pass, not a rejection.
            fp_ValidatebeforeSave = ""
            Exit Function
        End Try

        fp_ValidatebeforeSave = ""
    End Function
    ''' <summary>
    ''' Returns True only when InsertTimeEntry succeeds, and rtnMessage carries the reason either
    ''' way. rtnMessage must be empty on entry: a non-empty incoming message makes the function
    ''' return False before anything is built.
    ''' </summary>
    Private Function saveTimeEntry(ByVal pDate As String, ByVal pHours As String, _
        ByVal pActivity As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pTEDescription As String, ByRef rtnMessage As String, _
        ByVal pMemo As String, ByVal pBillable As Integer, ByVal pTEOT As Integer, ByVal pTEXtra As Integer, ByVal pBHours As String, Optional ByVal pCopyPasteOption As Boolean = False) As Boolean

        Dim lb_AllowZeroHoursEntry As Boolean
        Dim lsTempDate As String
        Dim lbRetVal As Boolean
        Dim ls_Activity As String

        Dim lo_TimeEntry As TimeEntry
        Dim ls_GetSiteSetting As String
        Dim li_ApplyToBHoursonly As Short

        Dim ls_ActivityExpense As String
        Dim li_ActivityBillable As Short
        Dim lds_Activity As OleDbDataReader
        Dim lcmd_Activity As OleDbCommand

        Session("dtTemp") = Nothing

        ' The zero-hour setting falls back to 0, read as False, so zero-hour entries are refused
        ' unless the site allows them.
        lb_AllowZeroHoursEntry = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", 0, False, "")

        lsTempDate = pDate

        ' Blank hours become "0". Blank billable hours then copy the converted hours, so pBHours
        ' is never empty after this block. If both are blank, both become "0" and the zero-hour
        ' check below rejects them unless zero is allowed.
        If pHours <> "" Then
            pHours = gf_ConvertUSNumToGlobalDecimal(pHours)

        Else
            pHours = "0"
        End If

        If pBHours <> "" Then
            pBHours = gf_ConvertUSNumToGlobalDecimal(pBHours)
        Else
            pBHours = pHours
        End If

        '-- Double check for zero hours being entered
        '--not disabling but validating during save Zero Hr. TE
        If lb_AllowZeroHoursEntry = False And CDbl(pHours) = 0 Then
            rtnMessage = " Zero hour Time Entry is not allowed."
            Return False
        End If
        ' The comparison is less-than-or-equal, so an entry dated exactly on the closing date is
        ' refused too.
        If CDate(lsTempDate) <= Session("gs_ClosingDate") Then
            rtnMessage = "Time Entries with date prior to the closing date are not permitted."
            Return False
        End If
        ' This rejection leaves rtnMessage unset, so the caller gets False with whatever message
        ' it passed in.
        If (Session("AllowNegTE") = False And (CDbl(pHours) < 0 OrElse CDbl(pBHours) < 0)) Then
            Return False
        End If
        If rtnMessage <> "" Then
            Return False
        End If
        ls_Activity = pActivity

        ' These four default activity IDs for vacation, sick, holiday and comp time are refreshed
        ' in Session on every save. Built-in IDs are used when a setting is absent.
        Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' A "JET" provider is matched case-insensitively and selects the Access database type. Any
        ' other provider selects SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lo_TimeEntry = New TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lo_TimeEntry = New TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        lo_TimeEntry.AllowOverTime = CBool(Session("gi_TEAllow_OT"))
        lo_TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

        ' The activity, employee and project rows are loaded by ID with quotes doubled. Both
        ' view-mode branches run the same employee and project queries.
        lo_TimeEntry.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then
            lo_TimeEntry.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            lo_TimeEntry.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        Else
            lo_TimeEntry.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            lo_TimeEntry.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "SELECT * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        End If

        lo_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        'Check for b=1 and employee requirement
        If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "1" Then
            Dim ls_BudgetID As String = ""
            Dim li_Use_EmpfromBudgetOnly As Int16 = 0

            If Not lo_TimeEntry.ProjectTable Is Nothing And lo_TimeEntry.ProjectTable.Rows.Count > 0 Then
                ls_BudgetID = lo_TimeEntry.ProjectTable.Rows(0).Item("BudgetID") & ""
                li_Use_EmpfromBudgetOnly = lo_TimeEntry.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & ""
            End If

            If li_Use_EmpfromBudgetOnly = -1 And ls_BudgetID <> "" Then
                Dim ls_EmpQuery As String
                Dim lds_EmpCheck As OleDbDataReader
                Dim lcmd_EmpCheck As OleDbCommand

                ls_EmpQuery = "SELECT EmployeeID FROM BudgetActivity WHERE "
                ls_EmpQuery = ls_EmpQuery & "BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "' AND "
                ls_EmpQuery = ls_EmpQuery & "EmployeeID = '" & Replace(lo_TimeEntry.EmployeeID, "'", "''") & "';"

                lcmd_EmpCheck = New OleDbCommand(ls_EmpQuery, Session("cnGlobal"))

                lds_EmpCheck = lcmd_EmpCheck.ExecuteReader()

                ' The reader is closed before the same command runs again. The second query looks
                ' for the employee in the budget's groups, and any row it returns lets the entry through.
                If Not lds_EmpCheck.Read() Then
                    lds_EmpCheck.Close()
                    ls_EmpQuery = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                    ls_EmpQuery = ls_EmpQuery & "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                    ls_EmpQuery = ls_EmpQuery & "((BudgetActivity.BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "') AND "
                    ls_EmpQuery = ls_EmpQuery & "(EmployeeGroupDetail.EmployeeID = '" & Replace(lo_TimeEntry.EmployeeID, "'", "''") & "'));"

                    lcmd_EmpCheck.CommandText = ls_EmpQuery

                    lds_EmpCheck = lcmd_EmpCheck.ExecuteReader()

                    If Not lds_EmpCheck.Read() Then
                        If Not lds_EmpCheck.IsClosed Then
                            lds_EmpCheck.Close()
                        End If
                        lds_EmpCheck = Nothing
                        lcmd_EmpCheck = Nothing
                        ' The refusal text is built from Session custom labels, so it uses the
                        ' site's own names for project, budget and employee.
                        rtnMessage = "You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted."

                        Return False
                    Else
                        If Not lds_EmpCheck.IsClosed Then
                            lds_EmpCheck.Close()
                        End If

                        lds_EmpCheck = Nothing
                        lcmd_EmpCheck = Nothing
                    End If
                Else
                    If Not lds_EmpCheck.IsClosed Then
                        lds_EmpCheck.Close()
                    End If

                    lds_EmpCheck = Nothing
                    lcmd_EmpCheck = Nothing
                End If
            End If
        End If

        ' The description is cut to 100 characters only when description editing is allowed.
        ' Otherwise the TimeEntry description is left untouched.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If Not pTEDescription = String.Empty Then
                If pTEDescription.Length > 100 Then
                    pTEDescription = pTEDescription.Substring(0, 100)
                End If
            End If
            lo_TimeEntry.Description = pTEDescription
        End If

        ' Both helper objects share the same Session connection as the TimeEntry itself.
        lo_TimeEntry.GeneralTimeEntry = New GeneralTimeEntry(Session("cnGlobal"))
        lo_TimeEntry.GetCorrectRates = New DORVEDOR_TimeEntry.RatesForTimeEntry(Session("cnGlobal"))

        ' Any non-zero pTEOT marks the entry as overtime.
        If pTEOT = 0 Then
            lo_TimeEntry.IsOverTime = False
        Else
            lo_TimeEntry.IsOverTime = True
        End If

        lo_TimeEntry.ExtraWork = pTEXtra


        ''following condition will override the billing 
        ''if Activity has No Billing flag with NB.
        If Not Session("TcSTActivityTableAJAX") Is Nothing Then
            Dim dtWorktable As DataTable
            dtWorktable = Session("TcSTActivityTableAJAX")
            If Not dtWorktable Is Nothing Then
                Dim dtRow() As DataRow = dtWorktable.Select("ID Like '" & lo_TimeEntry.ActivityID & " |. %'")

                If Not dtRow Is Nothing Then
                    If dtRow.Length > 0 Then
                        Dim sArr As Array
                        If dtRow(0).ItemArray.Length = 2 Then
                            sArr = Split(dtRow(0)(1), " |. ")
                        Else
                            sArr = Split(dtRow(0)(0), " |. ")
                        End If

                        If sArr.Length > 0 Then

                            If sArr(2).ToString.Trim = "NB" Then
                                lo_TimeEntry.Billable = 0
                            Else
                                lo_TimeEntry.Billable = -1
                            End If
                        End If
                    End If

                End If
            End If
        End If

        ' A pBillable of 0 means "derive it". The activity's ActivityBillable overrides the NB
        ' result above. EmployeeControl is then consulted, or ProjectControl when employee control
        ' is skipped and the project does not have ProjectControlOff = -1. A found value of "0"
        ' gives 0 and anything else gives -1. If no row is found, the earlier value stays.
        If pBillable = "0" Then
            If Not lo_TimeEntry.ActivityTable Is Nothing _
                    AndAlso lo_TimeEntry.ActivityTable.Rows.Count > 0 Then

                lo_TimeEntry.Billable = lo_TimeEntry.ActivityTable.Rows(0).Item("ActivityBillable")
            End If



            Dim lsSql As String = ""
            Dim lsBillable As String = ""
            Dim ls_ProjectControlOff As String


            ' ProjectControlOff is read from the loaded project row that matches pProject.
            ls_ProjectControlOff = lo_TimeEntry.ProjectTable.Select("ProjectID='" & Replace(pProject, "'", "''") & "'")(0).Item("ProjectControlOff") & ""

            If Session("giTE_SkipEmployeeControl") = False Then
                lsSql = "SELECT Billable FROM EmployeeControl WHERE ControlType=2 AND EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ControlID = '" & Replace(pActivity, "'", "''") & "';"
                lsBillable = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            Else
                If ls_ProjectControlOff <> "-1" Then
                    lsSql = "SELECT Billable FROM ProjectControl WHERE ControlType=2 AND ProjectID ='" & Replace(pProject, "'", "''") & "' AND ControlID = '" & Replace(pActivity, "'", "''") & "';"
                    lsBillable = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                End If
            End If

            If lsBillable <> "" Then
                If lsBillable = "0" Then
                    lo_TimeEntry.Billable = "0"
                Else
                    lo_TimeEntry.Billable = "-1"
                End If
            End If
        Else
            lo_TimeEntry.Billable = pBillable
        End If

        ' In copy-paste mode, the caller's billable value wins over everything derived above.
        If pCopyPasteOption = True Then
            lo_TimeEntry.Billable = pBillable
        End If

        lo_TimeEntry.Tax1 = 0
        lo_TimeEntry.Tax2 = 0
        lo_TimeEntry.Tax3 = 0

        ' Start and stop are both set to 8:00 AM today, giving a zero-length span. The hours come
        ' from aHours and TEHours instead.
        lo_TimeEntry.StartTime = CDate(Now.ToShortDateString & " 8:00 AM")
        lo_TimeEntry.StopTime = CDate(Now.ToShortDateString & " 8:00 AM")
        ' aHours keeps the entered hours. TEHours is then replaced by the billable hours, which
        ' always hold a value here because of the defaulting above.
        If pHours <> "" Then
            lo_TimeEntry.aHours = pHours
            lo_TimeEntry.TEHours = pHours
        End If
        If pBHours <> "" Then
            lo_TimeEntry.TEHours = pBHours
        End If

        If pCopyPasteOption = True Then
            If pBHours <> "" Then
                lo_TimeEntry.TEHours = pBHours
            End If
        End If


        '//set the MinimumTimeIncrement field value//
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If

        lo_TimeEntry.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))
        '//Set the FRMTIMECARD_B_HOURS_ONLY value based on site-system settings of WELLEZA's Timecard......//
        ls_GetSiteSetting = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
        ' A non-numeric B-hours setting is treated as 0, which turns EvaluateApplyToBHoursOnly
        ' off.
        If (Not (IsNumeric(ls_GetSiteSetting))) Then
            ls_GetSiteSetting = 0
        End If
        If CInt(ls_GetSiteSetting) = 0 Then
            lo_TimeEntry.EvaluateApplyToBHoursOnly = False
        Else
            lo_TimeEntry.EvaluateApplyToBHoursOnly = True
        End If

        lo_TimeEntry.IsApproved = 0
        ' The date is stored wrapped in # delimiters, the VB and Access date-literal form, not as
        ' a Date value.
        lo_TimeEntry.TEDate = "#" & pDate & "#"
        lo_TimeEntry.ApprovalStatus = 0
        lo_TimeEntry.Memo = pMemo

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

        ' Account IDs and Other1 to Other3 are copied from the activity row only when one was
        ' found. A null column becomes an empty string through the & "" concatenation.
        If Not lo_TimeEntry.ActivityTable Is Nothing Then
            If lo_TimeEntry.ActivityTable.Rows.Count > 0 Then

                lo_TimeEntry.TEIncomeAccountID = lo_TimeEntry.ActivityTable.Rows(0).Item("IncomeAccountID") & ""
                lo_TimeEntry.TEExpenseAccountID = lo_TimeEntry.ActivityTable.Rows(0).Item("ExpenseAccountID") & ""

                lo_TimeEntry.Other1 = lo_TimeEntry.ActivityTable.Rows(0).Item("Other1") & ""
                lo_TimeEntry.Other2 = lo_TimeEntry.ActivityTable.Rows(0).Item("Other2") & ""
                lo_TimeEntry.Other3 = lo_TimeEntry.ActivityTable.Rows(0).Item("Other3") & ""
            End If
        End If

        ' The SFS classification is tried first. gf_GetClassification is the fallback when it
        ' returns an empty string.
        lo_TimeEntry.TEClassification = gf_CheckSFSClassification(pProject, pActivity, txtEmpProj.Text.Trim)
        If lo_TimeEntry.TEClassification = "" Then
            lo_TimeEntry.TEClassification = gf_GetClassification(lo_TimeEntry.TEClassification, pProject, pEmployee)
        End If
        lbRetVal = lo_TimeEntry.InsertTimeEntry()
        rtnMessage = lo_TimeEntry.ReturnMessage
        ''code added to show the common success message
        If fs_InsertedGUIDArray = "" Then
            fs_InsertedGUIDArray = lo_TimeEntry.InsertedGUIDArray
        Else
            fs_InsertedGUIDArray = fs_InsertedGUIDArray & "," & lo_TimeEntry.InsertedGUIDArray
        End If
        ' The outcome is matched on the trimmed, upper-cased return message. Success with alerts
        ' turned off (-1) goes to the browser status bar. Any other message raises an alert.
        ' Success otherwise calls gf_DisplayUpdateAddMessage. ClientScriptManager ignores a second
        ' block with the same type and key, so only the first "Alert Message" registered in a
        ' request is emitted.
        If lo_TimeEntry.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", _
"<script language=Javascript>window.status='" & _
lo_TimeEntry.ReturnMessage & "' </script>")

        ElseIf lo_TimeEntry.ReturnMessage.Trim.ToUpper <> "DATA SAVED SUCCESSFULLY." Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", _
"<script language=Javascript>alert('" & _
lo_TimeEntry.ReturnMessage & "') </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Confirmation Message", _
"<script language=Javascript> gf_DisplayUpdateAddMessage('" & lo_TimeEntry.ReturnMessage & "','TOP'); </script>")
        End If

        Return lbRetVal

    End Function

    ''' <summary>
    ''' The save button only delegates to fp_Save.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub
End Class
