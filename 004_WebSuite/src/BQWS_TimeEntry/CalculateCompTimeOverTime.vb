' Splits the hours of one time entry into a regular part and an extra part, treated as overtime or
' comp time, by comparing them with an employee's daily, weekly and comp-time-period thresholds
' plus the hours already stored in the TimeEntry table. A caller sets EmployeeDataTable,
' TimeEntryDate, FirstDayOfWeek, ActivityCode and aHours, then calls CalculateOverTimeCompTime and
' reads back aHours, ExtraHours, IsOTEntry and IsCompTimeEntry. Period windows live in the shared
' _StartDate and _EndDate fields, which CalculateStartDateEndDate rewrites and GetLoggedHours
' reuses across several queries. Activity codes loaded at construction can exempt an entry from
' the split.
Option Explicit On

Imports System.Web

Imports WebSuite.BQENUMS

Namespace BQWS_TimeEntry

Public Class CalculateCompTimeOverTime
    ''' <summary>
    ''' Shared by every query in the class. When the constructor receives Nothing,
    ''' GetCustomizableActivityCodes replaces it with the connection held in the session under
    ''' "cnGlobal". A closed connection is opened there.
    ''' </summary>
    Dim _connection As OleDb.OleDbConnection = Nothing
    ''' <summary>
    ''' These thresholds are read from the first employee row. A value of 0 turns off the matching
    ''' check in CalculateOverTimeCompTime.
    ''' </summary>
    Dim _PerDayHours As Double = 0
    Dim _PerWeekHours As Double = 0
    Dim _CompTimeHours As Double = 0
    ''' <summary>
    ''' Sets the window shape in CalculateStartDateEndDate and the period of the third total in
    ''' GetLoggedHours. GetLoggedHours switches it to Weekly for a moment and then restores it.
    ''' </summary>
    Dim _CompTimeFrequency As BQENUMS.BQWS_CompTimeFrequency = BQWS_CompTimeFrequency.Weekly
    Dim _DBtype As BQWS_DataBaseType = BQWS_DataBaseType.MSAccess
    Dim _EmpDataTable As DataTable = Nothing
    ''' <summary>
    ''' Holds the entry's hours on input and the regular part after CalculateOverTimeCompTime, so
    ''' only read it back after that call.
    ''' </summary>
    Dim _aHours As Double = 0.0
    Dim _ExtraHours As Double = 0.0
    ''' <summary>
    ''' Read from the AutoOTCheck column. When it is False, only the comp-time check runs.
    ''' </summary>
    Dim _IsOTChecked As Boolean = False
    Dim _IsOTEntry As Boolean = False
    Dim _CompTime As Boolean = False
    Dim _TEDate As Date = Now
    ''' <summary>
    ''' Window boundaries are overwritten on every CalculateStartDateEndDate call, so their meaning
    ''' depends on which frequency was active at the last call.
    ''' </summary>
    Dim _StartDate As Date
    Dim _EndDate As Date
    ''' <summary>
    ''' Compared with Microsoft.VisualBasic.Weekday, whose default numbering gives 1 for Sunday
    ''' through 7 for Saturday.
    ''' </summary>
    Dim _FirstDayOfWeek As Integer = 1
    ''' <summary>
    ''' The parameterless GetLoggedHours fills these totals for the entry day, its week and its
    ''' comp-time period before each calculation.
    ''' </summary>
    Dim _AlreadyLoggedHoursDay As Double = 0.0
    Dim _AlreadyLoggedHoursPerWeek As Double = 0.0
    Dim _AlreadyLoggedHoursCTFrequency As Double = 0.0
    ''' <summary>
    ''' Indices 0 to 3 hold the four codes that default to GEN:VAC, GEN:SICK, GEN:HOL and GEN:COMP.
    ''' These are the indices the exemption loops at the end of CalculateOverTimeCompTime walk.
    ''' </summary>
    Dim _CustomizableActivityCodes(4) As String
    Dim _ActivityCode As String = String.Empty
    Dim _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' The activity codes are loaded at once, so the connection is opened, or taken from the
    ''' session, during construction.
    ''' </summary>
    Public Sub New(ByVal Connection As OleDb.OleDbConnection, ByVal DataBaseType As BQWS_DataBaseType)
        _connection = Connection
        _DBtype = DataBaseType
        Call GetCustomizableActivityCodes()
    End Sub
    ''' <summary>
    ''' Only the first row is read. Nothing or an empty table is ignored, and the earlier thresholds
    ''' stay.
    ''' </summary>
    Public WriteOnly Property EmployeeDataTable() As DataTable
        Set(ByVal value As DataTable)
            If IsNothing(value) = False Then
                If value.Rows.Count > 0 Then
                    _EmpDataTable = value
                    ' An empty text value becomes 0. This also covers DBNull, whose ToString is
                    ' empty.
                    Me._PerDayHours = CDbl(IIf(_EmpDataTable.Rows(0)("StandardDayHours").ToString = "", 0, _EmpDataTable.Rows(0)("StandardDayHours")))
                    Me._PerWeekHours = CDbl(IIf(_EmpDataTable.Rows(0)("StandardHours").ToString = "", 0, _EmpDataTable.Rows(0)("StandardHours")))
                    Me._CompTimeHours = CDbl(IIf(_EmpDataTable.Rows(0)("CompTimeHours").ToString = "", 0, _EmpDataTable.Rows(0)("CompTimeHours")))
                    ' A DBNull flag becomes False.
                    Me._IsOTChecked = CBool(IIf(_EmpDataTable.Rows(0)("AutoOTCheck") Is DBNull.Value, 0, _EmpDataTable.Rows(0)("AutoOTCheck")))
                    ' A DBNull frequency becomes enum value 1. Setting it here does not recompute
                    ' the window, but CalculateOverTimeCompTime recomputes the windows anyway.
                    Me._CompTimeFrequency = CType(IIf(IsDBNull(Me._EmpDataTable.Rows(0)("CompTimeFreq")) = True, CInt(1), _EmpDataTable.Rows(0)("CompTimeFreq")), BQENUMS.BQWS_CompTimeFrequency)
                End If
            End If
        End Set
    End Property
    Public WriteOnly Property ActivityCode() As String
        Set(ByVal value As String)
            _ActivityCode = value
        End Set
    End Property
    Public ReadOnly Property EmpPerDayHours() As Double
        Get
            Return _PerDayHours
        End Get
    End Property
    Public ReadOnly Property EmpPerWeekHours() As Double
        Get
            Return _PerWeekHours
        End Get
    End Property
    Public ReadOnly Property IsOTEntry() As Boolean
        Get
            Return _IsOTEntry
        End Get
    End Property
    Public ReadOnly Property IsCompTimeEntry() As Boolean
        Get
            Return _CompTime
        End Get
    End Property
    Public ReadOnly Property CompTimeHours() As Double
        Get
            Return CDbl(_CompTimeHours)
        End Get
    End Property
    Public ReadOnly Property CompTimeFrequency() As BQENUMS.BQWS_CompTimeFrequency
        Get
            Return _CompTimeFrequency
        End Get
    End Property
    Public Property aHours() As Double
        Get
            Return _aHours
        End Get
        Set(ByVal value As Double)
            _aHours = value
            ' Clearing ExtraHours on every set stops a split left from an earlier calculation
            ' being read alongside new hours.
            _ExtraHours = 0
        End Set
    End Property
    Public ReadOnly Property ExtraHours() As Double
        Get
            Return _ExtraHours
        End Get
    End Property
    Public Property TimeEntryDate() As Date
        Get
            Return _TEDate
        End Get
        Set(ByVal value As Date)
            _TEDate = value
            ' Recomputes the window with the current frequency and first day of week. A later
            ' change to either takes effect only after another recompute.
            _StartDate = _TEDate
            Call CalculateStartDateEndDate()
        End Set
    End Property
    Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
        Get
            Return _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        End Get
        Set(ByVal value As Boolean)
            _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
        End Set
    End Property
    Public WriteOnly Property FirstDayOfWeek() As Integer
        Set(ByVal value As Integer)
            _FirstDayOfWeek = value
            ' Realigns the current window to the new first day of week.
            Call CalculateStartDateEndDate()
        End Set
    End Property
    ''' <summary>
    ''' Turns _TEDate into the period that contains it, following _CompTimeFrequency, and writes
    ''' _StartDate and _EndDate. The frequency must be set before the call.
    ''' </summary>
    Private Sub CalculateStartDateEndDate()
        ' Rebuilding from _TEDate each time means a window left from an earlier call never carries
        ' into the next one.
        _StartDate = CDate(CStr(_TEDate))
        Select Case Me._CompTimeFrequency
            Case BQWS_CompTimeFrequency.BiWeekly
                ' Aligns back to the first day of week. lDayDiff is FirstDay minus the weekday,
                ' and a negative value steps back. A positive value means the first day comes
                ' later in the calendar week, so the date steps forward and then back 7 days.
                ' Example: with FirstDay 2 (Monday), a Sunday (weekday 1) gives +1 to Monday, then
                ' -7 to the Monday before.
                If Microsoft.VisualBasic.Weekday(_StartDate) <> _FirstDayOfWeek Then
                    Dim lDayDiff As Int16 = CType(-1 * (Microsoft.VisualBasic.Weekday(_StartDate) - _FirstDayOfWeek), Int16)
                    _StartDate = DateAdd(DateInterval.Day, lDayDiff, _StartDate)
                    If lDayDiff > 0 Then
                        _StartDate = DateAdd(DateInterval.Day, -7, _StartDate)
                    End If
                End If
                ' The fortnight starts at the week that holds the date, not at a fixed two-week
                ' grid.
                _EndDate = DateAdd("d", 13, _StartDate)
            Case BQWS_CompTimeFrequency.Daily
                _EndDate = _StartDate
            Case BQWS_CompTimeFrequency.Monthly
                Dim lDayDiff As Int16
                ' Example: 17 Feb 2024 gives lDayDiff 16 and a start of 1 Feb. The end is 1 Mar
                ' minus one day, which is 29 Feb.
                lDayDiff = CType(Val(CStr(DatePart(DateInterval.Day, _StartDate))) - 1, Int16)
                _StartDate = DateAdd(DateInterval.Day, -1 * lDayDiff, _StartDate)
                _EndDate = DateAdd(DateInterval.Month, 1, _StartDate)
                _EndDate = DateAdd(DateInterval.Day, -1, _EndDate)
            Case BQWS_CompTimeFrequency.SemiMonthly
                ' In the first branch the day and month order in the built string must match the
                ' current short date pattern or CDate reads them swapped. Only these three patterns
                ' are treated as day first; otherwise the dates are built from their parts.
                If (System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d/MM/yyyy") Or (System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "dd/MM/yyyy") Or (System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d.M.yyyy") Then
                    ' Days 1 to 15 form the first half, and days 16 to the month's last day form
                    ' the second. For example, 20 Apr gives 16 Apr to 30 Apr.
                    If _StartDate.Day < 16 Then
                        _StartDate = CDate("#1" & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                        _EndDate = CDate("#15" & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                    Else
                        _StartDate = CDate("#16" & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                        _EndDate = CDate("#" & DateTime.DaysInMonth(_StartDate.Year, _StartDate.Month) & mdlGProc.gs_DateSeparator & _StartDate.Month & mdlGProc.gs_DateSeparator & _StartDate.Year & "#")
                    End If
                Else
                    If _StartDate.Day < 16 Then
                        _StartDate = New Date(_StartDate.Year, _StartDate.Month, 1)
                        _EndDate = New Date(_StartDate.Year, _StartDate.Month, 15)
                    Else
                        _StartDate = New Date(_StartDate.Year, _StartDate.Month, 16)
                        _EndDate = New Date(_StartDate.Year, _StartDate.Month, DateTime.DaysInMonth(_StartDate.Year, _StartDate.Month))
                    End If
                End If
            Case BQWS_CompTimeFrequency.Weekly
                ' Same alignment as BiWeekly. With FirstDay 1 (Sunday), a Wednesday (weekday 4)
                ' gives lDayDiff -3, so the start is that Sunday and the end is the Saturday six
                ' days later.
                If Microsoft.VisualBasic.Weekday(_StartDate) <> _FirstDayOfWeek Then
                    Dim lDayDiff As Int16 = CType(-1 * (Microsoft.VisualBasic.Weekday(_StartDate) - _FirstDayOfWeek), Int16)
                    _StartDate = DateAdd(DateInterval.Day, lDayDiff, _StartDate)
                    If lDayDiff > 0 Then
                        _StartDate = DateAdd(DateInterval.Day, -7, _StartDate)
                    End If
                End If
                _EndDate = DateAdd("d", 6, _StartDate)
            Case BQWS_CompTimeFrequency.Yearly
                ' Covers the calendar year of the entry date.
                _StartDate = CDate("#1/1/" & _StartDate.Year & "#")
                _EndDate = CDate("#December 31 " & _StartDate.Year & "#")
        End Select

    End Sub
    ''' <summary>
    ''' Sums all hours ever logged by the employee on one project and activity, with no date limit.
    ''' No matching rows give DBNull, which becomes 0.
    ''' </summary>
    Public Function GetLoggedHours(ByVal EmployeeID As String, ByVal ProjectID As String, ByVal ActivityID As String) As Double
        Dim lcmd As OleDb.OleDbCommand
        Dim lAmount As Double
        Dim lTMP As Object = Nothing
        Dim _SQL As String = String.Empty
        _SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = ? AND ProjectID = ? AND ActivityID = ?;"
        lcmd = New OleDb.OleDbCommand(_SQL, _connection)
        ' OleDb binds ? placeholders by position, so the AddWithValue order must match the
        ' placeholder order, and the names play no part in matching. Appending "" turns Nothing
        ' into an empty string.
        lcmd.Parameters.AddWithValue("@EmployeeID", EmployeeID & "")
        lcmd.Parameters.AddWithValue("@ProjectID", ProjectID & "")
        lcmd.Parameters.AddWithValue("@ActivityID", ActivityID & "")
        'I have Noted that sometime my table have timely issue, either it took more time to insert or retreive so thats what I am trying to handle here
        Try
            ' A failed query is retried once after a two-second pause. A second failure is not
            ' caught and reaches the caller.
            lTMP = lcmd.ExecuteScalar
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            lTMP = lcmd.ExecuteScalar
        End Try
        If lTMP IsNot DBNull.Value Then
            lAmount = CDbl(lTMP)
        Else
            lAmount = 0
        End If
        Return lAmount
    End Function
    ''' <summary>
    ''' Fills the three already-logged totals used by CalculateOverTimeCompTime: the entry date, the
    ''' week holding it and the comp-time period. It reads the employee ID from the first row of
    ''' _EmpDataTable, so EmployeeDataTable must have been set with at least one row.
    ''' </summary>
    Protected Sub GetLoggedHours() 'gets previously logged time for Day and Frequency [Isssue#:00005928]
        Dim lcmd As OleDb.OleDbCommand
        Dim lTMP As Object = Nothing
        Dim _SQL As String = String.Empty
        _StartDate = _TEDate
        'Calculate Current Day logged hours
        If _DBtype = BQWS_DataBaseType.SQL Then
            ' Date literals are quoted for SQL Server and wrapped in # for Access. Only the dates
            ' go in as text; the employee ID stays a parameter.
            _SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = ? AND TimeEntry.TEDate = '" & MakeUSDATE(_StartDate, False) & "' "
        ElseIf _DBtype = BQWS_DataBaseType.MSAccess Then
            _SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = ? AND TimeEntry.TEDate = #" & MakeUSDATE(_StartDate, False) & "# "
        End If
        ' When this session flag is True, the day and week totals leave out four activity IDs.
        ' These come from the session values gs_DefaultGENHOL, gs_DefaultGENVAC, gs_DefaultGENSICK
        ' and gs_DefaultGENCOMP, added in the same order as the four placeholders.
        If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL_GlobalSettings") = True Then
            _SQL += " AND (TimeEntry.ActivityID <> ? "
            _SQL += " AND TimeEntry.ActivityID <> ? "
            _SQL += " AND TimeEntry.ActivityID <> ? "
            _SQL += " AND TimeEntry.ActivityID <> ?)"
        End If

        _SQL += ";"
        lcmd = New OleDb.OleDbCommand(_SQL, _connection)
        lcmd.Parameters.AddWithValue("@EmployeeID", _EmpDataTable.Rows(0)("EmployeeID") & "")
        If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL_GlobalSettings") = True Then
            lcmd.Parameters.AddWithValue("@HOL", HttpContext.Current.Session("gs_DefaultGENHOL") & "")
            lcmd.Parameters.AddWithValue("@VAC", HttpContext.Current.Session("gs_DefaultGENVAC") & "")
            lcmd.Parameters.AddWithValue("@SICK", HttpContext.Current.Session("gs_DefaultGENSICK") & "")
            lcmd.Parameters.AddWithValue("@COMP", HttpContext.Current.Session("gs_DefaultGENCOMP") & "")
        End If
        'I have Noted that sometime my table have timely issue, either it took more time to insert or retreive so thats what I am trying to handle here
        Try
            lTMP = lcmd.ExecuteScalar
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            lTMP = lcmd.ExecuteScalar
        End Try
        If lTMP IsNot DBNull.Value Then
            _AlreadyLoggedHoursDay = CDbl(lTMP)
        Else
            _AlreadyLoggedHoursDay = 0
        End If
        'Calculate Current Week logged hours
        Dim lCTFrequency As Object = _CompTimeFrequency
        ' The week total must use a Weekly window whatever the comp-time frequency is. So the
        ' frequency is saved, forced to Weekly for this window, and restored before the third
        ' window is built.
        _CompTimeFrequency = BQWS_CompTimeFrequency.Weekly
        Call CalculateStartDateEndDate()
        If _DBtype = BQWS_DataBaseType.SQL Then
            _SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = ? AND TimeEntry.TEDate BETWEEN '" & MakeUSDATE(_StartDate, False) & "' AND '" & MakeUSDATE(_EndDate, False) & "' "
        ElseIf _DBtype = BQWS_DataBaseType.MSAccess Then
            _SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = ? AND TimeEntry.TEDate BETWEEN #" & MakeUSDATE(_StartDate, False) & "# AND #" & MakeUSDATE(_EndDate, False) & "# "
        End If
        If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL_GlobalSettings") = True Then
            _SQL += " AND (TimeEntry.ActivityID <> ? "
            _SQL += " AND TimeEntry.ActivityID <> ? "
            _SQL += " AND TimeEntry.ActivityID <> ? "
            _SQL += " AND TimeEntry.ActivityID <> ?)"
        End If
        _SQL += ";"
        lcmd = New OleDb.OleDbCommand(_SQL, _connection)
        lcmd.Parameters.AddWithValue("@EmployeeID", _EmpDataTable.Rows(0)("EmployeeID") & "")
        If HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL_GlobalSettings") = True Then
            lcmd.Parameters.AddWithValue("@HOL", HttpContext.Current.Session("gs_DefaultGENHOL") & "")
            lcmd.Parameters.AddWithValue("@VAC", HttpContext.Current.Session("gs_DefaultGENVAC") & "")
            lcmd.Parameters.AddWithValue("@SICK", HttpContext.Current.Session("gs_DefaultGENSICK") & "")
            lcmd.Parameters.AddWithValue("@COMP", HttpContext.Current.Session("gs_DefaultGENCOMP") & "")
        End If
        'I have Noted that sometime my table have timely issue, either it took more time to insert or retreive so thats what I am trying to handle here
        Try
            lTMP = lcmd.ExecuteScalar
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            lTMP = lcmd.ExecuteScalar
        End Try
        If lTMP IsNot DBNull.Value Then
            _AlreadyLoggedHoursPerWeek = CDbl(lTMP)
        Else
            _AlreadyLoggedHoursPerWeek = 0
        End If
        'Calculate Current Frequency logged hours
        _CompTimeFrequency = CType(lCTFrequency, BQENUMS.BQWS_CompTimeFrequency)
        ' Restoring the frequency before this recompute is what makes the third total cover the
        ' real comp-time period.
        Call CalculateStartDateEndDate()
        If _DBtype = BQWS_DataBaseType.SQL Then
            ' This total has no activity exclusion, so every activity in the period counts toward
            ' the comp-time threshold.
            _SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = ? AND TimeEntry.TEDate BETWEEN '" & MakeUSDATE(_StartDate, False) & "' AND '" & MakeUSDATE(_EndDate, False) & "';"
        ElseIf _DBtype = BQWS_DataBaseType.MSAccess Then
            _SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = ? AND TimeEntry.TEDate BETWEEN #" & MakeUSDATE(_StartDate, False) & "# AND #" & MakeUSDATE(_EndDate, False) & "#;"
        End If
        lcmd = New OleDb.OleDbCommand(_SQL, _connection)
        lcmd.Parameters.AddWithValue("@EmployeeID", _EmpDataTable.Rows(0)("EmployeeID") & "")
        'I have Noted that sometime my table have timely issue, either it took more time to insert or retreive so thats what I am trying to handle here
        Try
            lTMP = lcmd.ExecuteScalar
        Catch ex As Exception
            System.Threading.Thread.Sleep(2000)
            lTMP = lcmd.ExecuteScalar
        End Try
        If lTMP IsNot DBNull.Value Then
            _AlreadyLoggedHoursCTFrequency = CDbl(lTMP)
        Else
            _AlreadyLoggedHoursCTFrequency = 0
        End If
    End Sub
    ''' <summary>
    ''' Starts from four default codes and replaces each with a non-empty ParamValue from BQSTable.
    ''' Any query error is swallowed and leaves that default in place.
    ''' </summary>
    Private Sub GetCustomizableActivityCodes()
        Dim _cmd As New OleDb.OleDbCommand
        'set default
        _CustomizableActivityCodes(0) = "GEN:VAC"
        _CustomizableActivityCodes(1) = "GEN:SICK"
        _CustomizableActivityCodes(2) = "GEN:HOL"
        _CustomizableActivityCodes(3) = "GEN:COMP"
        If _connection IsNot Nothing Then
            If _connection.State <> ConnectionState.Open Then
                _connection.Open()
            End If
        Else
            Call mdlGProc.gp_cnGlobal(True)
            _connection = CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection)
        End If
        _cmd.Connection = _connection
        Dim lObj As Object
        Try
            _cmd.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            ' Appending "" turns a missing row (Nothing) into an empty string, so the Trim check
            ' then keeps the default.
            lObj = _cmd.ExecuteScalar & ""
            If lObj.Trim <> "" Then
                _CustomizableActivityCodes(3) = CStr(lObj)
            End If
        Catch ex As Exception

        End Try
        Try
            _cmd.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            lObj = _cmd.ExecuteScalar & ""
            If lObj.Trim <> "" Then
                _CustomizableActivityCodes(2) = CStr(lObj)
            End If
        Catch ex As Exception

        End Try
        Try
            _cmd.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            lObj = _cmd.ExecuteScalar & ""
            If lObj.Trim <> "" Then
                _CustomizableActivityCodes(1) = CStr(lObj)
            End If
        Catch ex As Exception

        End Try
        Try
            _cmd.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            lObj = _cmd.ExecuteScalar & ""
            If lObj.Trim <> "" Then
                _CustomizableActivityCodes(0) = CStr(lObj)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Resets the flags, refreshes the logged totals through GetLoggedHours, then splits the entry.
    ''' laHours keeps the original hours because _aHours is overwritten at the end.
    ''' </summary>
    Public Sub CalculateOverTimeCompTime()
        Dim lCompTaken As Double
        Dim lOvertimeTaken As Double
        Dim laHours As Double = _aHours
        Dim lNewOvertimeHours As Double = _aHours
        Dim lNewCTHours As Double = _aHours
        _IsOTEntry = False
        _CompTime = False
        Call GetLoggedHours()
        'BQWS_CompTimeFrequency.Daily is clear and No need of OT entry but it can auto calculate comp time if user set the frequncy to daily [Issue#:00009220]

            If _IsOTChecked Then 'User clicked OT checkbox
                ' Day check. With an 8-hour day, 6 hours already logged and an entry of 5, the
                ' room is 2, so 2 stay regular and 3 become extra. At exactly the limit the room
                ' is 0 and all hours are extra. When the day was already over the limit, the entry
                ' is flagged with all hours left regular and no extra.
                If _aHours + _AlreadyLoggedHoursDay <= _PerDayHours Or _PerDayHours = 0 Then 'Per day OT check not required
                    'Nothing
                ElseIf _AlreadyLoggedHoursDay > _PerDayHours Then
                    _IsOTEntry = True
                    lNewOvertimeHours = _aHours
                    lOvertimeTaken = 0
                Else
                    Dim lRooom As Double = _PerDayHours - _AlreadyLoggedHoursDay
                    lOvertimeTaken = _aHours - lRooom
                    lNewOvertimeHours = lRooom
                    _IsOTEntry = True
                End If
                ' The week check runs after the day check and replaces the day's split whenever
                ' the week limit is passed. With day 8 and 6 logged, week 40 and 39 logged, and an
                ' entry of 5, the day gives 2 and 3, then the week gives 1 regular and 4 extra.
                ' When the week was already over the limit, all hours are extra.
                If _PerWeekHours > 0 Then 'Per week OT check not required
                    If laHours + _AlreadyLoggedHoursPerWeek <= _PerWeekHours Or _PerWeekHours = 0 Then
                        'Nothing
                    ElseIf _AlreadyLoggedHoursPerWeek > _PerWeekHours Then
                        _IsOTEntry = True
                        lOvertimeTaken = laHours
                        lNewOvertimeHours = 0
                    Else
                        Dim lRooom As Double = _PerWeekHours - _AlreadyLoggedHoursPerWeek
                        lOvertimeTaken = laHours - lRooom
                        lNewOvertimeHours = lRooom
                        _IsOTEntry = True
                    End If
                End If

                ' The comp-time split works on the original hours. With 80 comp-time hours, 78
                ' logged and an entry of 5, lNewCTHours is 2 and lCompTaken is 3.
                If _CompTimeHours > 0 Then
                    If laHours + _AlreadyLoggedHoursCTFrequency <= _CompTimeHours Or _CompTimeHours = 0 Then
                        lCompTaken = 0
                    Else
                        If _AlreadyLoggedHoursCTFrequency > _CompTimeHours Then
                            lNewCTHours = laHours
                            lCompTaken = 0
                        Else
                            Dim lRooom As Double = _CompTimeHours - _AlreadyLoggedHoursCTFrequency
                            lCompTaken = laHours - lRooom
                            lNewCTHours = lRooom

                        End If
                        ' And binds tighter than Or, so this reads: lCompTaken is greater than
                        ' lOvertimeTaken, or the period was already over the threshold and no
                        ' overtime was taken. In the example above with no overtime, 3 > 0 marks
                        ' the entry as comp time.
                        If lCompTaken > lOvertimeTaken Or _AlreadyLoggedHoursCTFrequency > _CompTimeHours And lOvertimeTaken = 0 Then
                            _CompTime = True
                        Else
                            _CompTime = False
                        End If
                    End If
                End If
                ' When overtime was flagged, its split sets the returned hours even if the comp
                ' flag is also set. Otherwise the comp split is used, which leaves the hours whole
                ' when no comp limit was passed.
                If _IsOTEntry = True Then
                    _aHours = lNewOvertimeHours
                    _ExtraHours = lOvertimeTaken
                Else
                    _aHours = lNewCTHours
                    _ExtraHours = lCompTaken
                End If
            Else 'No ot checkbox
            'BQWS_CompTimeFrequency.Daily is clear and No need of OT entry but it can auto calculate comp time if user set the frequncy to daily [Issue#:00009220]
            If _CompTimeHours > 0 Then
                    ' Without the checkbox only comp time is considered, and aHours and ExtraHours
                    ' change only when the period threshold is passed.
                    If laHours + _AlreadyLoggedHoursCTFrequency <= _CompTimeHours Or _CompTimeHours = 0 Then
                        lCompTaken = 0
                    Else
                        If _AlreadyLoggedHoursCTFrequency > _CompTimeHours Then
                            lNewCTHours = laHours
                            lCompTaken = 0
                        Else
                            Dim lRooom As Double = _CompTimeHours - _AlreadyLoggedHoursCTFrequency
                            lCompTaken = laHours - lRooom
                            lNewCTHours = lRooom
                        End If
                        ' lOvertimeTaken is still 0 here, so the flag is set whenever any comp
                        ' hours were taken or the period was already over.
                        If lCompTaken > lOvertimeTaken Or _AlreadyLoggedHoursCTFrequency > _CompTimeHours And lOvertimeTaken = 0 Then
                            _CompTime = True
                        Else
                            _CompTime = False
                        End If
                        _aHours = lNewCTHours
                        _ExtraHours = lCompTaken
                    End If
                End If
            End If
        ' This is a different session key from the one GetLoggedHours reads. When it is True and
        ' the activity code matches one of the four codes, the entry is unflagged and the hours go
        ' back into aHours with no extra.
        If _IsOTEntry = True AndAlso HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            ' Length - 2 is 3 for the five-slot array, so the loop checks indices 0 to 3.
            For i As Integer = 0 To _CustomizableActivityCodes.Length - 2
                If _ActivityCode = _CustomizableActivityCodes(i) Then
                    _IsOTEntry = False 'Make this false it true entry not required
                    ' In every overtime split above, the regular and extra parts add up to the
                    ' original hours, so this restores the entry's full hours.
                    _aHours = lNewOvertimeHours + lOvertimeTaken
                    _ExtraHours = 0
                    Exit For
                End If
            Next
        End If

        If _CompTime = True AndAlso HttpContext.Current.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
            For i As Integer = 0 To _CustomizableActivityCodes.Length - 2
                If _ActivityCode = _CustomizableActivityCodes(i) Then
                    _CompTime = False 'Make this false it true entry not required
                    ' In both comp splits above, lNewCTHours plus lCompTaken equals the original
                    ' hours, so the entry keeps its full hours.
                    _aHours = lNewCTHours + lCompTaken
                    _ExtraHours = 0
                    Exit For
                End If
            Next
        End If
    End Sub
End Class

End Namespace
