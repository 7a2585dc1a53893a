' Loads stored display and time-entry preferences into Session and ViewState and shows, hides or
' enables the time-entry form's controls to match, then checks one time entry against the
' employee's standard daily and weekly hours. fp_GetOtherSettings stores
' Session("FirstDayOfWeek"), which fp_CompOTCheck reads to find the start of the week, so the
' settings must be loaded before the check runs. Both methods use the shared connection in
' Session("cnGlobal"). The check reports its result only through the class fields fi_isOT and
' fi_isComp. It only ever assigns them and never clears them, so a value from an earlier call
' survives when no condition is met.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region " Page Level Declarations "

#End Region
#Region " Local Procedures "

    ''' <summary>
    ''' Reads each setting through gf_GetSettings with a key and a default string, then converts it
    ''' and stores it under its own Session or ViewState key. Controls are shown, hidden or enabled
    ''' as each value is read.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        'Get OTHER settings that are not configured in site master.
        Dim lsDispSettingsDelimitedByCommas As String
        Dim lsTemp As String
        Dim lsDispSettings() As String

        ' Lookups that pass True also pass this upper-cased user ID; lookups that pass False pass
        ' an empty string instead.
        lsTemp = UCase(Session("gs_UserID"))

        lsDispSettingsDelimitedByCommas = gf_GetSettings(Session("cnGlobal"), "TCSV_GRID_SORTFLD", "TEDate", True, lsTemp)
        ' The stored value becomes a complete ORDER BY clause with a trailing space, so it can be
        ' appended directly after a query's WHERE part.
        Session("TCSV_OrderBy") = "ORDER BY " & lsDispSettingsDelimitedByCommas & " "

        Session("TCSV_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_EMP_SORTFLD", "EmployeeID", True, lsTemp)

        Session("TCSV_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_PROJ_SORTFLD", "ProjectID", True, lsTemp)

        Session("TCSV_ActivityListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_ACTIVITY_SORTFLD", "ActivityID", True, lsTemp)

        ' The defaults are strings, so CBool parses them: "True" gives True and "False" gives
        ' False.
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", "True", True, lsTemp))
        Session("RBAddNewModeTE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "True", True, lsTemp))

        Session("ShowTax1FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_TE", "False", True, lsTemp))
        ' Each tax field and its label are always set together, both visible or both hidden, so no
        ' label is left without its box.
        If Session("ShowTax1FieldforTE") = True Then
            txtTETax1.Visible = True
            lblTETax1.Visible = True
        Else
            txtTETax1.Visible = False
            lblTETax1.Visible = False
        End If

        Session("ShowTax2FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_TE", "False", True, lsTemp))
        If Session("ShowTax2FieldforTE") = True Then
            txtTETax2.Visible = True
            lblTETax2.Visible = True
        Else
            txtTETax2.Visible = False
            lblTETax2.Visible = False
        End If

        Session("ShowTax3FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_TE", "False", True, lsTemp))
        If Session("ShowTax3FieldforTE") = True Then
            txtTETax3.Visible = True
            lblTETax3.Visible = True
        Else
            txtTETax3.Visible = False
            lblTETax3.Visible = False
        End If

        ' Only reads the approval flag already held in Session; the approved checkbox stays
        ' visible and is only enabled or disabled.
        If Session("giAllowToApproveTEs") = True Then
            chkApproved.Enabled = True
        Else
            chkApproved.Enabled = False
        End If

        Session("ShowAHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", "True", False, ""))
        Session("ShowBHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", "False", False, ""))


        ' These two blocks only hide controls and never show them, so a true setting leaves the
        ' controls as the markup declared them.
        If Session("ShowAHrs") = False Then
            txtaHours.Visible = False
            lblaHours.Visible = False
        End If
        If Session("ShowBHrs") = False Then
            txtTEHours.Visible = False
            lblTEHours.Visible = False
        End If

        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, ""))

        ' The current Session value is passed as the default, so whatever MaximumRecords already
        ' held is what gets passed on as the fallback.
        Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        Session("UseProjectCtrl") = True
        ' Reads the view-by index as it stands before the saved display settings below are
        ' applied. Project control is only looked up when index 1 is selected and a project text
        ' is present; otherwise it stays True.
        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, Session("cnGlobal"))
            End If
        End If

        ' The default is DayNames(0) of the current culture, which is the culture's name for
        ' Sunday.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", _
                    CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        Session("MinTimeIncrement") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        ' The default "0.25" is written with a period and then passed through
        ' gf_ConvertUSNumToGlobalDecimal.
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))

        Session("SSTimeIncr") = gf_GetSettings(Session("cnGlobal"), "MODULE_FRMTIMECARD_SSTIMEINCR", "15", False, "")

        Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")

        ' CBool("0") gives False and CBool("1") gives True, so numeric strings work as flags here.
        Session("SHOW_START_STOP") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, lsTemp))        '0 AS DEFAULT
        Session("AllowNegTE") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))                      '0 AS DEFAULT

        lsDispSettingsDelimitedByCommas = gf_GetSettings(Session("cnGlobal"), "TCSV_DisplaySettings", "0", True, lsTemp)
        lsDispSettings = Split(lsDispSettingsDelimitedByCommas, ",")
        ' With the default "0" the split yields one element, UBound 0, so nothing is applied. At
        ' least four elements are needed before index 0 sets the view-by combo.
        If UBound(lsDispSettings) > 2 Then
            cmbViewBy.SelectedIndex = lsDispSettings(0)
            ' Indexes 7 and 8 may be missing or not boolean. The swallowed exception then leaves
            ' the checkboxes unchanged, and if index 7 fails, index 8 is not applied either.
            Try
                chkFilters.Checked = CBool(lsDispSettings(7))
                chkMatchByName.Checked = CBool(lsDispSettings(8))
            Catch ex As Exception

            End Try
        End If
        ' These flags go into ViewState rather than Session, so they are kept only across
        ' postbacks of this page.
        ViewState("ShowCustomTE_1_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_TE", "False", True, lsTemp))
        ViewState("ShowCustomTE_2_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_TE", "False", True, lsTemp))
        ViewState("ShowCustomTE_3_UserPref") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_TE", "False", True, lsTemp))
        ViewState("DCAA_Compliant") = CBool(gf_GetSettings(Session("cnGlobal"), "GENERAL_CMPT", "0", False, ""))
    End Sub
    ''' <summary>
    ''' Sets fi_isOT and fi_isComp from the hours already recorded for the employee, compared
    ''' against the employee's StandardDayHours and StandardHours, for a proposed entry of pHours.
    ''' Entries whose activity matches any of the four default vacation, sick, holiday or comp
    ''' activity IDs in Session never set either flag.
    ''' </summary>
    Private Sub fp_CompOTCheck(ByVal ls_TEDate As Date, ByVal pEmployeeID As String, ByVal pHours As Decimal, ByVal pActivityID As String)
        Dim lsSQL As String = String.Empty
        Dim lcmdTemp As New OleDbCommand
        Dim lblnAutoOTCheck As String = "False"
        Dim liStandardHours As Single
        Dim lsStandardHours As String = String.Empty
        Dim liStandardDayHours As Single
        Dim lsStandardDayHours As String = String.Empty
        Dim ldTempStartDate As Date
        Dim ldTempEndDate As Date
        Dim liEmployeeNonOTHours As Single
        Dim liTotalHours As Single
        Dim liWeekDay As Int16

        ' ExecuteScalar needs an open connection, so the session connection must already be open
        ' when this runs.
        lcmdTemp.Connection = Session("cnGlobal")
        ' This positional parameter is reused by every query on lcmdTemp, so the first "?" of
        ' each CommandText assigned here must be for EmployeeID. The date queries add their dates
        ' after it, and remove them before the next query.
        lcmdTemp.Parameters.AddWithValue("@EmployeeID", If(pEmployeeID, String.Empty))
        lsSQL = "SELECT AutoOTCheck FROM Employee WHERE EmployeeID = ?;"
        lcmdTemp.CommandText = lsSQL
        ' Runs the query twice, once to test for an empty or null result and once to read it. When
        ' no row or a null is returned, the flag keeps "False".
        If lcmdTemp.ExecuteScalar & "" <> "" Then
            lblnAutoOTCheck = lcmdTemp.ExecuteScalar
        End If

        lsSQL = "SELECT StandardHours FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
        lsStandardHours = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
        ' A missing standard-hours value becomes 0, which skips both weekly blocks below.
        If lsStandardHours = "" Then
            lsStandardHours = "0"
        End If
        liStandardHours = CSng(lsStandardHours)

        ' The string is converted to Boolean here, so it must hold a value CBool accepts, such as
        ' "True", "False", "0" or "1".
        If lblnAutoOTCheck Then

            lsSQL = "SELECT StandardDayHours FROM Employee WHERE EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"
            lsStandardDayHours = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            If lsStandardDayHours = "" Then
                lsStandardDayHours = "0"
            End If
            liStandardDayHours = CSng(lsStandardDayHours)

            ' The daily check runs only when AutoOTCheck is on and the employee has a positive
            ' StandardDayHours.
            If liStandardDayHours > 0 Then

                'The OT Point should be the Date and as the Date range is only for a day we do not need day of the week here
                ldTempStartDate = ls_TEDate

                ' Both providers take the date as a parameter.
                lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry" & _
                                        " WHERE EmployeeID = ?" & _
                                        " AND TimeEntry.TEDate = ?;"
                lcmdTemp.CommandText = lsSQL
                lcmdTemp.Parameters.AddWithValue("@TEDate", ldTempStartDate)
                ' SUM returns null when the employee has no entries that day, and the running
                ' total then stays 0.
                If Not IsDBNull(lcmdTemp.ExecuteScalar) Then
                    liEmployeeNonOTHours = lcmdTemp.ExecuteScalar()
                End If
                ' Removing the date parameter by name leaves only EmployeeID, matching the single
                ' "?" that each later query starts with.
                lcmdTemp.Parameters.RemoveAt("@TEDate")
                liTotalHours = liEmployeeNonOTHours

                liTotalHours = liTotalHours + CSng(pHours)

                If (liTotalHours > liStandardDayHours) And _
                        ((pActivityID <> Session("gs_DefaultGENVAC")) And _
                         (pActivityID <> Session("gs_DefaultGENSICK")) And _
                         (pActivityID <> Session("gs_DefaultGENHOL")) And _
                         (pActivityID <> Session("gs_DefaultGENCOMP"))) Then
                    ' Overtime is flagged only when the hours already recorded exceed the limit.
                    ' With a limit of 8, recorded 9 and entry 2, both 11 > 8 and 9 > 8 hold, so
                    ' fi_isOT = -1. With recorded 7, 7 > 8 fails and the flag is left as it was.
                    If liTotalHours - CSng(pHours) > liStandardDayHours Then
                        fi_isOT = -1
                    End If
                End If

            End If

            If liStandardHours > 0 Then
                ldTempStartDate = ls_TEDate

                ' Moves back to the week's first day. With FirstDayOfWeek 2 and a Wednesday
                ' (Weekday 4), liWeekDay is -2, giving the Monday before. With a Sunday (Weekday
                ' 1), liWeekDay is +1, which lands on the next day, so the extra -7 steps back to
                ' the previous week.
                If Weekday(ldTempStartDate) <> CInt(Session("FirstDayOfWeek")) Then
                    liWeekDay = -1 * (Weekday(ldTempStartDate) - CInt(Session("FirstDayOfWeek")))
                    ldTempStartDate = DateAdd(DateInterval.Day, liWeekDay, ldTempStartDate)
                    If liWeekDay > 0 Then
                        ldTempStartDate = DateAdd(DateInterval.Day, -7, ldTempStartDate)
                    End If
                End If
                ' The range is seven days inclusive, from the first day through day six, as
                ' BETWEEN includes both ends.
                ldTempEndDate = DateAdd("d", 6, ldTempStartDate)

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' The formatted string is converted back into a Date, which is passed as a
                    ' parameter.
                    ldTempStartDate = FormatDateTime(ldTempStartDate, DateFormat.GeneralDate)
                    ldTempEndDate = FormatDateTime(ldTempEndDate, DateFormat.GeneralDate)
                Else
                    ' ShortDate formatting drops any time part, so the round trip leaves both
                    ' bounds at midnight.
                    ldTempStartDate = FormatDateTime(ldTempStartDate, DateFormat.ShortDate)
                    ldTempEndDate = FormatDateTime(ldTempEndDate, DateFormat.ShortDate)
                End If
                lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry" & _
                                        " WHERE EmployeeID = ?" & _
                                        " AND TimeEntry.TEDate BETWEEN ? AND ?;"
                lcmdTemp.CommandText = lsSQL
                lcmdTemp.Parameters.AddWithValue("@StartDate", ldTempStartDate)
                lcmdTemp.Parameters.AddWithValue("@EndDate", ldTempEndDate)
                If Not IsDBNull(lcmdTemp.ExecuteScalar) Then
                    liEmployeeNonOTHours = lcmdTemp.ExecuteScalar()
                End If
                lcmdTemp.Parameters.RemoveAt("@EndDate")
                lcmdTemp.Parameters.RemoveAt("@StartDate")
                liTotalHours = liEmployeeNonOTHours

                liTotalHours = liTotalHours + CSng(pHours)

                If (liTotalHours > liStandardHours) And _
                            ((pActivityID <> Session("gs_DefaultGENVAC")) And _
                             (pActivityID <> Session("gs_DefaultGENSICK")) And _
                             (pActivityID <> Session("gs_DefaultGENHOL")) And _
                             (pActivityID <> Session("gs_DefaultGENCOMP"))) Then
                    ' Uses the same rule as the daily check: the hours already recorded for the
                    ' week must exceed StandardHours.
                    If liTotalHours - CSng(pHours) > liStandardHours Then
                        If lblnAutoOTCheck Then
                            fi_isOT = -1
                        Else
                            fi_isOT = 0
                        End If
                    End If
                End If

            End If

        End If
        ' The comp check runs whether or not AutoOTCheck is set, and recomputes the week range
        ' from the entry date.
        ldTempStartDate = ls_TEDate

        If liStandardHours > 0 Then

            If Weekday(ldTempStartDate) <> CInt(Session("FirstDayOfWeek")) Then
                liWeekDay = -1 * (Weekday(ldTempStartDate) - CInt(Session("FirstDayOfWeek")))
                ldTempStartDate = DateAdd(DateInterval.Day, liWeekDay, ldTempStartDate)
                If liWeekDay > 0 Then
                    ldTempStartDate = DateAdd(DateInterval.Day, -7, ldTempStartDate)
                End If
            End If
            ldTempEndDate = DateAdd("d", 6, ldTempStartDate)

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ldTempStartDate = FormatDateTime(ldTempStartDate, DateFormat.GeneralDate)
                ldTempEndDate = FormatDateTime(ldTempEndDate, DateFormat.GeneralDate)
            Else
                ldTempStartDate = FormatDateTime(ldTempStartDate, DateFormat.ShortDate)
                ldTempEndDate = FormatDateTime(ldTempEndDate, DateFormat.ShortDate)
            End If
            lsSQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry" & _
                                    " WHERE EmployeeID = ?" & _
                                    " AND TimeEntry.TEDate BETWEEN ? AND ?;"
            lcmdTemp.CommandText = lsSQL
            lcmdTemp.Parameters.AddWithValue("@StartDate", ldTempStartDate)
            lcmdTemp.Parameters.AddWithValue("@EndDate", ldTempEndDate)
            If Not IsDBNull(lcmdTemp.ExecuteScalar) Then
                liEmployeeNonOTHours = lcmdTemp.ExecuteScalar()
            End If
            liTotalHours = liEmployeeNonOTHours

            liTotalHours = liTotalHours + CSng(pHours)

            ' Unlike the overtime checks, this uses >=. With a standard of 40, recorded 40 and
            ' entry 1, 41 >= 40 and 40 >= 40 hold, so fi_isComp = -1.
            If (liTotalHours >= liStandardHours) And _
                    ((pActivityID <> Session("gs_DefaultGENVAC")) And _
                     (pActivityID <> Session("gs_DefaultGENSICK")) And _
                     (pActivityID <> Session("gs_DefaultGENHOL")) And _
                     (pActivityID <> Session("gs_DefaultGENCOMP"))) Then
                If liTotalHours - CSng(pHours) >= liStandardHours Then
                    fi_isComp = -1
                End If
            End If
        End If
        ' The date parameters added for the comp query are not removed, but the command is
        ' discarded here and never reused.
        lcmdTemp.Dispose()
    End Sub

#End Region

End Class
