' Validates and saves edits to one stored time entry, and deletes time entries while recording an
' outcome for each. updateTimeEntry applies setting and session checks (zero hours, allowed date
' window, negative hours, approval, closing date) and stops at the first that fails. Otherwise it
' loads the stored entry into a TimeEntry object over the session's "cnGlobal" connection,
' overlays activity data, hours, flags, description, memo and classification, and saves it.
' fp_Delete checks permission, closing date and vendor bill before deleting. It appends
' "TEID,message" pairs to fs_deletedGUIDArray or fs_notdeletedGUIDArray. fs_GuidDigits cleans IDs
' for Access GUID literals.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports WebSuite.BQENUMS
Imports System.Configuration

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page


#Region "Time Entry Functions"

    ''' <summary>
    ''' Returns True only when lo_TimeEntry.UpdateTimeEntry does. Zero-hour and date-window
    ''' rejections explain themselves through rtnMessage. Negative-hour, approval and closing-date
    ''' rejections return False without setting it.
    ''' </summary>
    Private Function updateTimeEntry(ByVal pDate As String, ByVal pHours As String, ByVal pActivity As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pTEDescription As String, ByVal pTEID As String, ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String, ByVal pBillable As Integer, ByVal pTEOT As Integer, ByVal pTEXtra As Integer, ByVal pBHours As String) As Boolean '15165.1950
        Dim lb_AllowZeroEntry As Boolean
        Dim ls_CloseDate As String

        ' The entry date itself serves as the start of the day-difference check below.
        ls_CloseDate = pDate

        Dim ll_DateDiff As Int32

        Dim l_cnGlobal As OleDbConnection
        Dim ls_SettingName As String

        l_cnGlobal = Session("cnGlobal")
        ls_SettingName = "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY"


        ' The default "0" means zero-hour entries are refused unless the setting turns them on.
        lb_AllowZeroEntry = gf_GetSettings(l_cnGlobal, ls_SettingName, "0", False, "")

        ' Blank hours become "0" so the numeric comparisons and CType conversions below have a
        ' value. Other input is converted from US number format to the global decimal format.
        If Not (pHours = "") Then
            pHours = gf_ConvertUSNumToGlobalDecimal(pHours)
        Else
            pHours = "0"
        End If

        If Not (pBHours = "") Then
            pBHours = gf_ConvertUSNumToGlobalDecimal(pBHours)
        Else
            pBHours = "0"
        End If

        ' pHours is a string here and is converted for the numeric comparison, so "0" with the
        ' setting off is rejected.
        If Not lb_AllowZeroEntry And pHours = 0 Then
            rtnMessage = " Zero hour Time Entry is not allowed."
            Return False
        End If

        ' Days from the entry date to today. An entry two days old gives 2, checked against
        ' DATE_ENT_OLDER. An entry dated tomorrow gives -1, negated to 1 and checked against
        ' DATE_ENT_GREATER. Today gives 0 and always passes.
        ll_DateDiff = DateDiff(DateInterval.Day, CType(ls_CloseDate, Date), CType(Now().ToShortDateString, Date))


        ' The window is enforced only for users not allowed to adjust dates beyond system
        ' settings.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim iOlder As Integer = Session("DATE_ENT_OLDER")
            Dim iGreater As Integer = Session("DATE_ENT_GREATER")

            Dim strReturnMessage As String
            Select Case ll_DateDiff
                Case Is = 0
                Case Is > 0
                    If ll_DateDiff <= iOlder Then
                        'Continue
                    Else
                        strReturnMessage = "Your security settings restrict you from recording a time entry \n"
                        strReturnMessage = strReturnMessage + "that is more than " & iOlder & " days old."
                        rtnMessage = strReturnMessage
                        Return False
                    End If
                Case Is < 0
                    If ll_DateDiff * -1 <= iGreater Then
                        'Continue 
                    Else
                        strReturnMessage = "Your security settings restrict you from recording a time entry \n"
                        strReturnMessage = strReturnMessage + "that is more than " & iGreater & " days in advance."
                        rtnMessage = strReturnMessage
                        Return False
                    End If
            End Select
        End If
        'Enhancement-1419 - To Prevent negative TE
        'CDbl is used as the value was coming as negative incorrectly from form_unload
        If Session("AllowNegTE") = False And (CType(pHours, Double) < 0 Or CType(pBHours, Double) < 0) Then Return False


        ' rtnMessage is ByRef, so any message the caller already placed in it also stops the
        ' update here.
        If rtnMessage <> "" Then
            Return False
        End If

        Dim ls_DefaultActivityID As String

        ls_DefaultActivityID = pActivity   ''15165.1950-'' To pass Activity Value Id in ls_DefaultActivityID Codes
        ' Reloads the vacation, sick, holiday and comp activity IDs into the session on each
        ' update, falling back to the GEN codes when unset.
        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        Dim lo_TimeEntry As WebSuite.BQWS_TimeEntry.TimeEntry
        ' "JET" (any case) selects the Access database type; every other provider is treated as
        ' SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lo_TimeEntry = New WebSuite.BQWS_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lo_TimeEntry = New WebSuite.BQWS_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        ' TEID must be set before GetTimeEntryDetails so the stored values load into the object
        ' before the edits overlay them.
        lo_TimeEntry.TEID = pTEID

        lo_TimeEntry.GetTimeEntryDetails("")


        ' Both branches run the same lookups: employee and project rows by ID, with single quotes
        ' doubled for the SQL literal.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then
            lo_TimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            lo_TimeEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        Else
            lo_TimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
            lo_TimeEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        End If
        lo_TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
        ' Captured before aHours is overwritten further down, so UpdateTimeEntry receives the
        ' entry's previous hours.
        Dim lastHours As Double = lo_TimeEntry.aHours
        '1644 - TimeEntry Activity Name And Description Is Not Getting Modified In GL 
        '--STARTS HERE--
        If lo_TimeEntry.ActivityID = pActivity Then
            ' Same activity as stored: only the table is reloaded, and the stored tax rates,
            ' billable flag and accounts stay as loaded.
            lo_TimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
        Else
            ' Activity changed: tax rates, billable flag and income and expense accounts are
            ' copied from the new activity row. Null rates become 0 and null accounts become empty
            ' strings.
            lo_TimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
            If Not lo_TimeEntry.ActivityTable Is Nothing AndAlso lo_TimeEntry.ActivityTable.Rows.Count > 0 Then
                If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0)("Tax1_Rate")) Then
                    lo_TimeEntry.Tax1 = CType(lo_TimeEntry.ActivityTable.Rows(0)("Tax1_Rate"), Double)
                Else
                    lo_TimeEntry.Tax1 = 0
                End If
                If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0)("Tax2_Rate")) Then
                    lo_TimeEntry.Tax2 = CType(lo_TimeEntry.ActivityTable.Rows(0)("Tax2_Rate"), Double)
                Else
                    lo_TimeEntry.Tax2 = 0
                End If
                If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0)("Tax3_Rate")) Then
                    lo_TimeEntry.Tax3 = CType(lo_TimeEntry.ActivityTable.Rows(0)("Tax3_Rate"), Double)
                Else
                    lo_TimeEntry.Tax3 = 0
                End If
                lo_TimeEntry.Billable = CType(lo_TimeEntry.ActivityTable.Rows(0)("ActivityBillable"), Integer)
                '12973
                If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0)("IncomeAccountID")) Then
                    lo_TimeEntry.TEIncomeAccountID = CType(lo_TimeEntry.ActivityTable.Rows(0)("IncomeAccountID"), String)
                Else
                    lo_TimeEntry.TEIncomeAccountID = ""
                End If
                If Not IsDBNull(lo_TimeEntry.ActivityTable.Rows(0)("ExpenseAccountID")) Then
                    lo_TimeEntry.TEExpenseAccountID = CType(lo_TimeEntry.ActivityTable.Rows(0)("ExpenseAccountID"), String)
                Else
                    lo_TimeEntry.TEExpenseAccountID = ""
                End If
                '-ends here-
                'TimesheetEntry111 Begin
                If Not Session("TcSTActivityTableAJAX") Is Nothing Then
                    ' A cached activity table from the session can override the billable flag. It
                    ' matches rows whose ID starts with the object's ActivityID followed by " |.
                    ' ".
                    Dim ldt_ActivityTable As DataTable = CType(Session("TcSTActivityTableAJAX"), DataTable)
                    If Not ldt_ActivityTable Is Nothing Then
                        Dim drow() As DataRow
                        drow = ldt_ActivityTable.Select("ID Like '" & lo_TimeEntry.ActivityID & " |. %'")
                        Dim values As Array
                        If Not drow Is Nothing AndAlso drow.Length > 0 Then
                            ' With two columns the delimited text is in the second column,
                            ' otherwise in the first. For "A |. Desc |. NB" the third part is
                            ' "NB", so Billable becomes 0; any other third part gives -1.
                            If drow(0).ItemArray.Length = 2 Then
                                values = Split(CType(drow(0)(1), String), " |. ")
                            Else
                                values = Split(CType(drow(0)(0), String), " |. ")
                            End If
                            'TimesheetEntry111 End
                            If values.Length > 0 Then
                                If values(2).ToString.Trim = "NB" Then
                                    lo_TimeEntry.Billable = 0
                                Else
                                    lo_TimeEntry.Billable = -1

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' The caller's description is used only when description editing is allowed. Otherwise the
        ' activity's description is used, and failing that the stored text stays.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            lo_TimeEntry.Description = pTEDescription
        ElseIf Not lo_TimeEntry.ActivityTable Is Nothing AndAlso lo_TimeEntry.ActivityTable.Rows.Count > 0 Then
            lo_TimeEntry.Description = CType(lo_TimeEntry.ActivityTable.Rows(0)("ActivityDescription"), String)
        End If

        ' These caller values come after the activity lookups, so pBillable below replaces any
        ' billable flag taken from the activity row or the cached table.
        lo_TimeEntry.IsOverTime = pTEOT <> 0
        lo_TimeEntry.ExtraWork = pTEXtra
        '86805
        lo_TimeEntry.Billable = pBillable
        lo_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")

        ' When the stored billable hours equal the stored actual hours, billable hours follow the
        ' new actual hours unless the caller changed them. Stored 8/8 with pHours 6 and pBHours 8
        ' gives TEHours 6; with pBHours 7 it gives 7. If the stored values differed, TEHours takes
        ' pBHours.
        If Not pBHours = "" Then
            If lo_TimeEntry.TEHours = lo_TimeEntry.aHours Then
                If CType(pBHours, Double) = lo_TimeEntry.aHours Then
                    lo_TimeEntry.TEHours = CType(pHours, Double)
                Else
                    lo_TimeEntry.TEHours = CType(pBHours, Double)
                End If
            Else
                lo_TimeEntry.TEHours = CType(pBHours, Double)
            End If
        End If
        ' Billable hours still equal to the old actual hours are moved to the new actual hours.
        ' aHours is then replaced, which is why lastHours was saved earlier.
        If Not pHours = "" Then
            If lo_TimeEntry.TEHours = lo_TimeEntry.aHours Then
                lo_TimeEntry.TEHours = CType(pHours, Double)
            End If

            lo_TimeEntry.aHours = CType(pHours, Double)

        End If

        ' An empty session value falls back to a quarter-hour minimum increment.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If
        Dim llsBillOnly As String
        ' A non-numeric setting counts as 0. The flag is stored as the string form of False or
        ' True.
        llsBillOnly = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", CStr(0), False, "")

        If Not IsNumeric(llsBillOnly) Then llsBillOnly = CStr(0)

        If CType(llsBillOnly, Integer) = 0 Then
            lo_TimeEntry.EvaluateApplyToBHoursOnly = CType(False, String)
        Else
            lo_TimeEntry.EvaluateApplyToBHoursOnly = CType(True, String)
        End If

        ' The increment is converted from US format the same way as the hours.
        lo_TimeEntry.MinimumTimeIncrement = Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement")))))

        'If IsApproved and gi_TEAllowPostedEdit setting is false, exit and don't let the user edit time entry
        If Not lo_TimeEntry.IsApproved = 0 Then
            ' An approved entry (IsApproved nonzero) can be edited only with posted-edit
            ' permission; otherwise the function returns False with no message.
            If Session("gi_TEAllowPostedEdit") = False Then
                Return False
            End If
        End If

        ' pDate is wrapped in # delimiters before conversion to a Date.
        lo_TimeEntry.TEDate = CType("#" & pDate & "#", Date)

        ' The memo is replaced only when flagged as updated, so an unchanged empty pMemo never
        ' clears the stored memo.
        If pMemoUpdated = True Then
            lo_TimeEntry.Memo = pMemo
        End If

        'update work step from employee project 
        lo_TimeEntry.TEClassification = gf_CheckSFSClassification(pProject, pActivity, txtEmpProj.Text.Trim)

        ' If the check based on project, activity and txtEmpProj finds no classification, it is
        ' taken from project and employee instead.
        If lo_TimeEntry.TEClassification = "" Then
            lo_TimeEntry.TEClassification = gf_GetClassification(lo_TimeEntry.TEClassification, pProject, pEmployee)
        End If

        'Check that time entry is after close date
        If Session("gs_ClosingDate") Is Nothing OrElse Session("gs_ClosingDate").ToString.Trim = "" OrElse CType(pDate, Date) > CType(Session("gs_ClosingDate"), Date) Then
            ' Saves only when no closing date is set or the entry date is strictly after it.
            Return lo_TimeEntry.UpdateTimeEntry(lastHours)
        Else
            ' Otherwise a client alert is registered and the function reaches End Function without
            ' Return, so it yields the default False.
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date cannot be updated.'); </script>")

        End If

    End Function

    ''' <summary>
    ''' Reports through the page fields fs_deletedGUIDArray and fs_notdeletedGUIDArray. Each outcome
    ''' adds two comma-separated fields, the TEID and a message, so repeated calls build one list
    ''' per field.
    ''' </summary>
    Private Sub fp_Delete(ByVal pTEID As String)
        Dim ls_msg As String
        If Session("giTEAllowDelete") = True Then
            Dim l_QueryStr As String
            Dim ls_TEDate As String
            l_QueryStr = "SELECT TEDate FROM TimeEntry WHERE "
            ' For SQL the ID goes inside quoted braces with quotes doubled. Otherwise a Jet GUID
            ' literal is built from fs_GuidDigits, which keeps only hex digits and hyphens.
            If Session("gs_DataProvider") = "SQL" Then
                l_QueryStr = l_QueryStr & "TEID = '{" & Replace(pTEID, "'", "''") & "}';"
            Else
                l_QueryStr = l_QueryStr & "TEID = {guid {" & fs_GuidDigits(pTEID) & "}};"
            End If
            ls_TEDate = gf_ExecuteQueryScalar(l_QueryStr, CType(Session("cnGlobal"), OleDbConnection))
            ' An ID with no matching entry gets a date of 01/01/1900. When a closing date is set,
            ' that date is on or before it, so the entry is reported as blocked by the closing
            ' date.
            If ls_TEDate = "" Then
                ls_TEDate = "01/01/1900"
            End If
            If Not (Session("gs_ClosingDate") Is Nothing) AndAlso Session("gs_ClosingDate").ToString.Trim <> "" AndAlso ls_TEDate <= CType(Session("gs_ClosingDate"), Date) Then
                ls_msg = pTEID & ",This entry can not be deleted due to company closing date."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = ls_msg
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & ls_msg
                End If

            Else
                Dim l_QueryStr2 As String
                Dim ls_WorkFlow As String

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    l_QueryStr2 = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & Replace(pTEID, "'", "''") & "}';"
                Else
                    l_QueryStr2 = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {guid {" & fs_GuidDigits(pTEID) & "}};"
                End If
                ls_WorkFlow = ""

                ' A non-empty VendorBillID means the entry is tied to a vendor bill and is kept.
                ls_WorkFlow = gf_ExecuteQueryScalar(l_QueryStr2, CType(Session("cnGlobal"), OleDbConnection))
                If ls_WorkFlow <> "" Then
                    ls_msg = pTEID & ",This entry can not be deleted due to vendor bill."
                    If fs_notdeletedGUIDArray = "" Then
                        fs_notdeletedGUIDArray = ls_msg
                    Else
                        fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & ls_msg
                    End If

                Else
                    Dim lo_TimeEntry As WebSuite.BQWS_TimeEntry.TimeEntry
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lo_TimeEntry = New WebSuite.BQWS_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.MSAccess)
                    Else
                        lo_TimeEntry = New WebSuite.BQWS_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), BQENUMS.BQWS_DataBaseType.SQL)
                    End If

                    ' Deletion removes the entry, then its workflow records, then adds an ID
                    ' history record with code 1 under the session user.
                    lo_TimeEntry.DeleteTimeEntry(pTEID)
                    gf_DeleteFromWorkFlow(pTEID, True, Nothing, enWorkFlowScreens.TimeEntry)
                    gp_ChangeIDHistoryAddRecord(1, "TimeEntry", pTEID, pTEID, CType(Session("gs_UserID"), String))
                    ls_msg = pTEID & ",This entry was deleted sucessfully."
                    If fs_deletedGUIDArray = "" Then
                        fs_deletedGUIDArray = ls_msg
                    Else
                        fs_deletedGUIDArray = fs_deletedGUIDArray & "," & ls_msg
                    End If

                End If
            End If
        Else
            ls_msg = pTEID & ",This entry can not be deleted due to security permissions."
            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = ls_msg
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & ls_msg
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps only hex digits and hyphens, so "{AB-12}'x" becomes "AB-12" and braces or quotes
    ''' cannot end the GUID literal early. Nothing yields an empty string.
    ''' </summary>
    Private Shared Function fs_GuidDigits(ByVal pID As String) As String
        Dim lsb As New System.Text.StringBuilder()
        If pID IsNot Nothing Then
            For Each c As Char In pID
                If Uri.IsHexDigit(c) OrElse c = "-"c Then lsb.Append(c)
            Next
        End If
        Return lsb.ToString()
    End Function
#End Region

End Class
