' Splits the hours of one new time entry into regular hours and extra hours. It compares them,
' together with hours the employee already logged, against daily, weekly and comp-time limits read
' from the employee's data row. A caller builds the class with a connection, which loads the
' activity codes at once, then sets EmployeeDataTable, TimeEntryDate, FirstDayOfWeek, ActivityCode
' and aHours, calls CalculateOverTimeCompTime, and reads back aHours, ExtraHours, IsOTEntry and
' IsCompTimeEntry. CalculateOverTimeCompTime runs GetLoggedHours to fill three logged-hour totals
' from the TimeEntry table, and GetLoggedHours relies on CalculateStartDateEndDate to set the
' shared _StartDate and _EndDate fields for each period it queries. Because the calculation
' overwrites _aHours with the regular part, aHours has to be set again before another entry is
' calculated.
Imports System.Data.OleDb
Namespace BQTimeEntry
    Public Class CalculateCompTimeOverTime

#Region "Private variables"
        ''' <summary>
        ''' Connection passed to every scalar query, including the parameter lookups run from the
        ''' constructor.
        ''' </summary>
        Private _connection As SqlClient.SqlConnection = Nothing

        ''' <summary>
        ''' Limits copied from the employee row when EmployeeDataTable is set; in
        ''' CalculateOverTimeCompTime a value of 0 turns the matching daily, weekly or comp-time
        ''' check off.
        ''' </summary>
        Private _PerDayHours As Double = 0
        Private _PerWeekHours As Double = 0
        Private _CompTimeHours As Double = 0
        ''' <summary>
        ''' Period length used by CalculateStartDateEndDate; GetLoggedHours switches it to Weekly
        ''' for one query and then restores it.
        ''' </summary>
        Private _CompTimeFrequency As CompTimeFrequency = CompTimeFrequency.Weekly
        Private _DBtype As DataBaseType = DataBaseType.MSAccess
        Private _EmpDataTable As DataTable = Nothing

        ''' <summary>
        ''' Hours of the entry being evaluated; CalculateOverTimeCompTime replaces this with the
        ''' regular part of the split, and ExtraHours holds the rest.
        ''' </summary>
        Private _aHours As Double = 0
        Private _ExtraHours As Double = 0
        ''' <summary>
        ''' When False, only the comp-time limit is checked and daily and weekly overtime are
        ''' skipped.
        ''' </summary>
        Private _IsOTChecked As Boolean = False
        Private _IsOTEntry As Boolean = False
        Private _CompTime As Boolean = False
        Private _TEDate As Date = DateAndTime.Now
        ''' <summary>
        ''' Bounds of the current period, used inclusively in the BETWEEN queries; recomputed
        ''' whenever the date, the first day of week or the frequency changes.
        ''' </summary>
        Private _StartDate As Date
        Private _EndDate As Date
        ''' <summary>
        ''' Compared with Weekday results, which count Sunday as 1 through Saturday as 7 under the
        ''' default first-day setting, so the default 1 starts weeks on Sunday.
        ''' </summary>
        Private _FirstDayOfWeek As Integer = 1

        ''' <summary>
        ''' Sums filled by GetLoggedHours for the entry date, the calendar week holding it, and the
        ''' comp-time period holding it.
        ''' </summary>
        Private _AlreadyLoggedHoursDay As Double = 0
        Private _AlreadyLoggedHoursPerWeek As Double = 0
        Private _AlreadyLoggedHoursCTFrequency As Double = 0

        ''' <summary>
        ''' Declared with five slots (indices 0 to 4); only 0 to 3 are filled, and only those are
        ''' compared against ActivityCode.
        ''' </summary>
        Private _CustomizableActivityCodes(4) As String

        Private _ActivityCode As String = String.Empty

        ''' <summary>
        ''' When True, hours for the four default general activity codes are left out of the daily
        ''' and weekly sums, and an entry whose ActivityCode matches slots 0 to 3 keeps all its
        ''' hours without an overtime or comp-time split.
        ''' </summary>
        Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

#End Region

#Region "Constructor"
        ''' <summary>
        ''' Activity codes are loaded here, so the connection has to be usable before the object is
        ''' built.
        ''' </summary>
        Public Sub New(ByVal Connection As SqlClient.SqlConnection, ByVal DataBaseType As DataBaseType)
            _connection = Connection
            _DBtype = DataBaseType
            GetCustomizableActivityCodes()
        End Sub

#End Region

#Region "Public properties"
        ''' <summary>
        ''' Only row 0 is read, so the table needs at least one row. DBNull.ToString gives an empty
        ''' string, so null and blank hour columns both become 0; a null AutoOTCheck becomes False
        ''' and a null CompTimeFreq becomes enum value 1. The period is not recomputed here;
        ''' GetLoggedHours does that before querying.
        ''' </summary>
        Public WriteOnly Property EmployeeDataTable() As DataTable
            Set(ByVal value As DataTable)
                _EmpDataTable = value
                _PerDayHours = IIf(_EmpDataTable.Rows(0).Item("StandardDayHours").ToString = "", 0, _EmpDataTable.Rows(0).Item("StandardDayHours"))
                _PerWeekHours = IIf(_EmpDataTable.Rows(0).Item("StandardHours").ToString = "", 0, _EmpDataTable.Rows(0).Item("StandardHours"))
                _CompTimeHours = IIf(_EmpDataTable.Rows(0).Item("CompTimeHours").ToString = "", 0, _EmpDataTable.Rows(0).Item("CompTimeHours"))
                _IsOTChecked = IIf(_EmpDataTable.Rows(0).Item("AutoOTCheck") Is System.DBNull.Value, 0, _EmpDataTable.Rows(0).Item("AutoOTCheck"))
                _CompTimeFrequency = IIf(IsDBNull(_EmpDataTable.Rows(0).Item("CompTimeFreq")), 1, _EmpDataTable.Rows(0).Item("CompTimeFreq"))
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
                Return _CompTimeHours
            End Get
        End Property
        Public ReadOnly Property CompTimeFrequency() As CompTimeFrequency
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
                ' Clearing ExtraHours keeps a result from an earlier calculation from being read
                ' alongside new input hours.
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
            Set(ByVal Value As Date)
                _TEDate = Value
                ' The period bounds are recomputed at once with the frequency currently set.
                _StartDate = _TEDate
                Me.CalculateStartDateEndDate()
            End Set
        End Property
        Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
            Get
                Return (_IGNORE_OTRatesFor_COMP_VAC_SICK_HOL)
            End Get
            Set(ByVal value As Boolean)
                _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
            End Set
        End Property

        Public WriteOnly Property FirstDayOfWeek() As Integer
            Set(ByVal value As Integer)
                _FirstDayOfWeek = value
                ' Recomputes the bounds so weekly and biweekly periods use the new week start.
                CalculateStartDateEndDate()
            End Set
        End Property

#End Region

#Region "Private methods"
        ''' <summary>
        ''' Derives _StartDate and _EndDate from _TEDate for the current _CompTimeFrequency.
        ''' Starting each call from _TEDate keeps repeated calls from shifting the period further
        ''' back.
        ''' </summary>
        Private Sub CalculateStartDateEndDate()
            _StartDate = CStr(_TEDate)
            Select Case _CompTimeFrequency
                Case CompTimeFrequency.BiWeekly
                    If Weekday(_StartDate) <> _FirstDayOfWeek Then
                        Dim Number As Int16
                        ' Moves to the latest first day of week on or before the date. With weeks
                        ' starting on Friday (6) and a Wednesday date (4), Number = 2 lands on the
                        ' next Friday, and the -7 step brings it back to the previous Friday. With
                        ' Sunday (1), Number = -3 goes straight back.
                        Number = -1 * (Weekday(_StartDate) - _FirstDayOfWeek)
                        _StartDate = DateAdd(DateInterval.Day, Number, _StartDate)
                        If Number > 0 Then
                            _StartDate = DateAdd(DateInterval.Day, -7, _StartDate)
                        End If
                    End If
                    ' The two-week span begins at that week start, so it covers the entry's own
                    ' week and the following week.
                    _EndDate = DateAdd("d", 13, _StartDate)
                Case CompTimeFrequency.Daily
                    _EndDate = _StartDate
                Case CompTimeFrequency.Monthly
                    Dim dateDifference As Int16
                    ' Day of month minus one; on day 20 this is 19, which moves the start back to
                    ' day 1. One month later minus one day then gives that month's last day.
                    dateDifference = Val(DatePart(DateInterval.Day, _StartDate, , )) - 1
                    _StartDate = DateAdd(DateInterval.Day, -1 * dateDifference, _StartDate)
                    _EndDate = DateAdd(DateInterval.Month, 1, _StartDate)
                    _EndDate = DateAdd(DateInterval.Day, -1, _EndDate)
                Case CompTimeFrequency.SemiMonthly
                    ' The period is day 1-15 or day 16 to month end.
                    If System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d/MM/yyyy" Then
                        If _StartDate.Day < 16 Then
                            _StartDate = "#1/" & _StartDate.Month & "/" & _StartDate.Year & "#"
                            _EndDate = "#15/" & _StartDate.Month & "/" & _StartDate.Year & "#"
                        Else
                            _StartDate = "#16/" & _StartDate.Month & "/" & _StartDate.Year & "#"
                            _EndDate = "#" & DateTime.DaysInMonth(_StartDate.Year, _StartDate.Month) & "/" & _StartDate.Month & "/" & _StartDate.Year & "#"
                        End If
                    Else
                        If _StartDate.Day < 16 Then
                            _StartDate = New Date(_StartDate.Year, _StartDate.Month, 1)
                            _EndDate = New Date(_StartDate.Year, _StartDate.Month, 15)
                        Else
                            _StartDate = New Date(_StartDate.Year, _StartDate.Month, 16)
                            ' DaysInMonth returns 28 to 31, so the second half ends on the month's
                            ' actual last day.
                            _EndDate = New Date(_StartDate.Year, _StartDate.Month, DateTime.DaysInMonth(_StartDate.Year, _StartDate.Month))
                        End If
                    End If
                Case CompTimeFrequency.Weekly
                    If Weekday(_StartDate) <> _FirstDayOfWeek Then
                        Dim Number As Int16
                        Number = -1 * (Weekday(_StartDate) - _FirstDayOfWeek)
                        _StartDate = DateAdd(DateInterval.Day, Number, _StartDate)
                        If Number > 0 Then
                            _StartDate = DateAdd(DateInterval.Day, -7, _StartDate)
                        End If
                    End If
                    ' Seven inclusive days, from the week start through the sixth day after it.
                    _EndDate = DateAdd("d", 6, _StartDate)
                Case CompTimeFrequency.Yearly
                    ' The whole calendar year holding the date, built from text.
                    _StartDate = "#1/1/" & _StartDate.Year & "#"
                    _EndDate = "#December 31 " & _StartDate.Year & "#"
            End Select
        End Sub

        ''' <summary>
        ''' Doubles single quotes so a value can sit inside a single-quoted SQL literal;
        ''' Convert.ToString turns Nothing and DBNull into an empty string.
        ''' </summary>
        Private Shared Function QuoteValue(ByVal value As Object) As String
            Return Replace(Convert.ToString(value), "'", "''")
        End Function

        ''' <summary>
        ''' Totals hours across all dates for one employee, project and activity. An empty scalar
        ''' result gives 0; otherwise the text is converted to Double on return.
        ''' </summary>
        Public Function GetLoggedHours(ByVal EmployeeID As String, ByVal ProjectID As String, ActivityID As String) As Double
            Dim objTemp = Nothing
            Dim SQLQuery As String = String.Empty

            SQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & Replace(EmployeeID, "'", "''") & "' AND ProjectID = '" & Replace(ProjectID, "'", "''") & "' AND ActivityID='" & Replace(ActivityID, "'", "''") & "';"

            Dim TotalLoggedHours As String = gf_ExecuteQueryScalar(SQLQuery, _connection)
            If String.IsNullOrEmpty(TotalLoggedHours) Then Return 0
            Return TotalLoggedHours

        End Function

        ''' <summary>
        ''' Fills the three logged-hour totals and leaves _StartDate and _EndDate on the employee's
        ''' own comp-time period.
        ''' </summary>
        Protected Sub GetLoggedHours()
            Dim objTemp = Nothing
            Dim SQLQuery As String = String.Empty

            ' Uses the entry date itself for the day query, since _StartDate may hold the shifted
            ' start of a period.
            _StartDate = _TEDate

            ' SQL Server takes the date as a quoted string and Access as a #-delimited literal,
            ' both from MakeUSDATE text.
            If _DBtype = DataBaseType.SQL Then
                SQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & QuoteValue(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate = '" & MakeUSDATE(_StartDate) & "'"
            ElseIf _DBtype = DataBaseType.MSAccess Then
                SQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & QuoteValue(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate = #" & MakeUSDATE(_StartDate) & "#"
            End If

            If _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True Then
                ' The four exclusions sit in one parenthesised group, so they combine with AND
                ' after the employee and date conditions.
                SQLQuery = SQLQuery & " AND (TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENHOL) & "' "
                SQLQuery = SQLQuery & " AND TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENVAC) & "' "
                SQLQuery = SQLQuery & " AND TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENSICK) & "' "
                SQLQuery = SQLQuery & " AND TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENCOMP) & "')"
            End If
            SQLQuery = SQLQuery & ";"

            Dim TotalLoggedHours As String = gf_ExecuteQueryScalar(SQLQuery, _connection)
            If String.IsNullOrEmpty(TotalLoggedHours) Then
                _AlreadyLoggedHoursDay = 0
            Else
                _AlreadyLoggedHoursDay = TotalLoggedHours
            End If

            ' Forcing Weekly makes the second sum always cover the calendar week holding the
            ' entry, whatever the comp-time frequency; the saved value is put back after the
            ' query.
            Dim PreviousFreq As Object = _CompTimeFrequency
            _CompTimeFrequency = CompTimeFrequency.Weekly
            Call CalculateStartDateEndDate()


            If _DBtype = DataBaseType.SQL Then
                SQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & QuoteValue(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN '" & MakeUSDATE(_StartDate) & "' AND '" & MakeUSDATE(_EndDate) & "'"
            ElseIf _DBtype = DataBaseType.MSAccess Then
                SQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & QuoteValue(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN #" & MakeUSDATE(_StartDate) & "# AND #" & MakeUSDATE(_EndDate) & "#"
            End If
            If _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True Then
                SQLQuery = SQLQuery & " AND (TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENHOL) & "' "
                SQLQuery = SQLQuery & " AND TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENVAC) & "' "
                SQLQuery = SQLQuery & " AND TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENSICK) & "' "
                SQLQuery = SQLQuery & " AND TimeEntry.ActivityID <> '" & QuoteValue(gs_DefaultGENCOMP) & "')"
            End If
            SQLQuery = SQLQuery & ";"

            TotalLoggedHours = gf_ExecuteQueryScalar(SQLQuery, _connection)
            If String.IsNullOrEmpty(TotalLoggedHours) Then
                _AlreadyLoggedHoursPerWeek = 0
            Else
                _AlreadyLoggedHoursPerWeek = TotalLoggedHours
            End If
            ' Restoring and recomputing puts the bounds back on the employee's own period for the
            ' third sum. That query has no activity exclusions, so it counts every activity in the
            ' period.
            _CompTimeFrequency = PreviousFreq
            Call CalculateStartDateEndDate()
            If _DBtype = DataBaseType.SQL Then
                SQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & QuoteValue(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN '" & MakeUSDATE(_StartDate) & "' AND '" & MakeUSDATE(_EndDate) & "';"
            ElseIf _DBtype = DataBaseType.MSAccess Then
                SQLQuery = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & QuoteValue(_EmpDataTable.Rows(0).Item("EmployeeID")) & "' AND TimeEntry.TEDate BETWEEN #" & MakeUSDATE(_StartDate) & "# AND #" & MakeUSDATE(_EndDate) & "#;"
            End If
            TotalLoggedHours = gf_ExecuteQueryScalar(SQLQuery, _connection)
            If String.IsNullOrEmpty(TotalLoggedHours) Then
                _AlreadyLoggedHoursCTFrequency = 0
            Else
                _AlreadyLoggedHoursCTFrequency = TotalLoggedHours
            End If
        End Sub
#End Region

#Region "Public methods"

        ''' <summary>
        ''' Starts from built-in codes and replaces each with a non-blank value from the parameter
        ''' table. Each lookup has its own Try, so a failing query leaves that default in place.
        ''' Concatenating "" turns a Nothing result into an empty string before Trim. The
        ''' OleDbCommand only carries the query text; gf_ExecuteQueryScalar runs it on the SQL
        ''' connection.
        ''' </summary>
        Private Sub GetCustomizableActivityCodes()
            Dim OledbCommand As OleDbCommand = New OleDbCommand
            _CustomizableActivityCodes(0) = "GEN:VAC"
            _CustomizableActivityCodes(1) = "GEN:SICK"
            _CustomizableActivityCodes(2) = "GEN:HOL"
            _CustomizableActivityCodes(3) = "GEN:COMP"
            Dim temp
            Try
                OledbCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
                temp = gf_ExecuteQueryScalar(OledbCommand.CommandText, _connection) & ""
                If temp.Trim <> "" Then
                    _CustomizableActivityCodes(3) = temp
                End If
            Catch

            End Try

            Try
                OledbCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
                temp = gf_ExecuteQueryScalar(OledbCommand.CommandText, _connection) & ""
                If temp.Trim <> "" Then
                    _CustomizableActivityCodes(2) = temp
                End If
            Catch

            End Try

            Try
                OledbCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
                temp = gf_ExecuteQueryScalar(OledbCommand.CommandText, _connection) & ""
                If temp.Trim <> "" Then
                    _CustomizableActivityCodes(1) = temp
                End If
            Catch

            End Try


            Try
                OledbCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
                temp = gf_ExecuteQueryScalar(OledbCommand.CommandText, _connection) & ""
                If temp.Trim <> "" Then
                    _CustomizableActivityCodes(0) = temp
                End If
            Catch

            End Try



        End Sub

        ''' <summary>
        ''' Splits _aHours against each limit in turn. The weekly result overwrites the daily one,
        ''' and the comp-time split is returned only when no overtime was found. Afterwards, a
        ''' matching activity code can cancel either flag and restore the full hours.
        ''' </summary>
        Public Sub CalculateOverTimeCompTime()

            Dim PerDayExtraHours As Double
            Dim PerWeekExtraHours As Double
            Dim NewCompTimeHours As Double
            Dim FinalOTHours As Double

            ' NewAHours keeps the original input, because _aHours is overwritten before the end.
            Dim NewAHours As Double = _aHours
            _IsOTEntry = False
            _CompTime = False
            FinalOTHours = _aHours
            NewCompTimeHours = _aHours

            Call GetLoggedHours()

            If _IsOTChecked Then
                'OT and Comptime Calculation
                If _aHours + _AlreadyLoggedHoursDay <= _PerDayHours Or _PerDayHours = 0 Then
                Else
                    ' When the day was already over the limit, the whole entry stays in
                    ' FinalOTHours with no extra hours, but the entry is still flagged as
                    ' overtime.
                    If _AlreadyLoggedHoursDay > _PerDayHours Then
                        _IsOTEntry = True
                        FinalOTHours = _aHours
                        PerDayExtraHours = 0
                    Else
                        Dim ReminingHours As Double = _PerDayHours - _AlreadyLoggedHoursDay
                        PerDayExtraHours = _aHours - ReminingHours
                        FinalOTHours = ReminingHours
                        _IsOTEntry = True
                    End If
                End If
                ' The weekly result replaces the daily one. With a 40-hour week, 39 hours logged
                ' and an entry of 4, 1 hour is regular and 3 are extra even if the daily check
                ' found none. If the week was already over, all input hours become extra and none
                ' stay regular.
                If _PerWeekHours > 0 Then
                    If NewAHours + _AlreadyLoggedHoursPerWeek <= _PerWeekHours Or _PerWeekHours = 0 Then
                    Else
                        If _AlreadyLoggedHoursPerWeek > _PerWeekHours Then
                            _IsOTEntry = True
                            PerDayExtraHours = NewAHours
                            FinalOTHours = 0
                        Else
                            Dim ReminingHours As Double = _PerWeekHours - _AlreadyLoggedHoursPerWeek
                            PerDayExtraHours = NewAHours - ReminingHours
                            FinalOTHours = ReminingHours
                            _IsOTEntry = True
                        End If
                    End If
                End If
                ' The same split is made against the comp-time period total. With a limit of 40,
                ' 38 hours logged and an entry of 4, NewCompTimeHours is 2 and PerWeekExtraHours
                ' is 2. If the period was already over, all hours stay in NewCompTimeHours with 0
                ' extra.
                If _CompTimeHours > 0 Then
                    If NewAHours + _AlreadyLoggedHoursCTFrequency <= _CompTimeHours Or _CompTimeHours = 0 Then
                        PerWeekExtraHours = 0
                    Else
                        If _AlreadyLoggedHoursCTFrequency > _CompTimeHours Then
                            NewCompTimeHours = NewAHours
                            PerWeekExtraHours = 0
                        Else
                            Dim ReminingHours As Double = _CompTimeHours - _AlreadyLoggedHoursCTFrequency
                            PerWeekExtraHours = NewAHours - ReminingHours
                            NewCompTimeHours = ReminingHours
                        End If
                        ' Comp time is flagged only when its extra exceeds the overtime extra, or
                        ' when the period was already over and no overtime extra was found.
                        If PerWeekExtraHours > PerDayExtraHours Or (_AlreadyLoggedHoursCTFrequency > _CompTimeHours And PerDayExtraHours = 0) Then
                            _CompTime = True
                        Else
                            _CompTime = False
                        End If
                    End If
                End If

                ' The overtime split takes precedence for the returned hours, while
                ' IsCompTimeEntry can still be True alongside it.
                If _IsOTEntry Then
                    _aHours = FinalOTHours
                    _ExtraHours = PerDayExtraHours
                Else
                    _aHours = NewCompTimeHours
                    _ExtraHours = PerWeekExtraHours
                End If


            Else
                ' Without auto-overtime only the comp-time check runs, and _aHours and _ExtraHours
                ' change only when the comp-time limit is exceeded. PerDayExtraHours is 0 here, so
                ' a positive comp-time extra, or a period that was already over, sets the flag.
                If _CompTimeHours > 0 Then
                    If NewAHours + _AlreadyLoggedHoursCTFrequency <= _CompTimeHours Or _CompTimeHours = 0 Then
                        PerWeekExtraHours = 0
                    Else
                        If _AlreadyLoggedHoursCTFrequency > _CompTimeHours Then
                            NewCompTimeHours = NewAHours
                            PerWeekExtraHours = 0
                        Else
                            Dim ReminingHours As Double = _CompTimeHours - _AlreadyLoggedHoursCTFrequency
                            PerWeekExtraHours = NewAHours - ReminingHours
                            NewCompTimeHours = ReminingHours
                        End If
                        If PerWeekExtraHours > PerDayExtraHours Or (_AlreadyLoggedHoursCTFrequency > _CompTimeHours And PerDayExtraHours = 0) Then
                            _CompTime = True
                        Else
                            _CompTime = False
                        End If
                        _aHours = NewCompTimeHours
                        _ExtraHours = PerWeekExtraHours
                    End If
                End If

            End If

            If _IsOTEntry Then
                ' Length - 2 is 3, so only slots 0 to 3 are checked. A match while the ignore flag
                ' is set clears the overtime flag and joins the split hours back together; in the
                ' case where the day was already over, that sum is just the input hours.
                For Count As Integer = 0 To _CustomizableActivityCodes.Length - 2
                    If _ActivityCode = _CustomizableActivityCodes(Count) And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True Then
                        _IsOTEntry = False
                        _aHours = FinalOTHours + PerDayExtraHours
                        _ExtraHours = 0
                        Exit For
                    End If
                Next
            End If

            If _CompTime Then
                ' NewCompTimeHours plus PerWeekExtraHours equals the input hours in both comp-time
                ' cases, so a matching activity keeps its full entry as regular hours.
                For Count As Integer = 0 To _CustomizableActivityCodes.Length - 2
                    If _ActivityCode = _CustomizableActivityCodes(Count) And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True Then
                        _CompTime = False
                        _aHours = NewCompTimeHours + PerWeekExtraHours
                        _ExtraHours = 0
                        Exit For
                    End If
                Next
            End If

        End Sub
#End Region
    End Class
End Namespace
