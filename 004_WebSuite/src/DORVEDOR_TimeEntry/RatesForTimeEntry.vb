' Works out the bill rate and cost rate for one time entry from a project, an employee and an
' activity. It tries a fee schedule first and falls back to activity or employee rates. Callers
' construct it with a database connection, assign ProjectTable, EmployeeTable and ActivityTable
' (each read only at row 0), optionally set the overtime flags, then call GetRates. GetRates picks
' a schedule ID, using gf_GetCorrectFSID to choose between the project's FSID and FSID2, and
' GetRatesFromFeeSchedule fills the rates, memo, minimum hours and classification from the best
' matching row. When no schedule applies or none matches, ACRateSwitch selects the activity or
' employee path. Results live in private fields, so an instance carries its rates into later
' calls.
Option Explicit On

Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Drawing.Color
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Reflection.Missing
Imports WebSuite.ReportsTimeEntry

Namespace DORVEDOR_TimeEntry
Public Class RatesForTimeEntry
    ''' <summary>
    ''' Connection used for the fee schedule, project and employee queries; the zero-rate setting is
    ''' read instead through the connection held in session under cnGlobal.
    ''' </summary>
    Private _connection As OleDbConnection = Nothing
    ''' <summary>
    ''' When set, the activity and employee paths use overtime rates, and the fee schedule path
    ''' applies FSOTMulti, but only when that multiplier is non-empty and not "0".
    ''' </summary>
    Private _IsOT As Boolean = False
    Public Property IsOverTime() As Boolean
        Get
            Return _IsOT
        End Get
        Set(ByVal value As Boolean)
            _IsOT = value
        End Set
    End Property

    ''' <summary>
    ''' When true together with IsOverTime, the activity and employee paths use regular rates as if
    ''' the entry were not overtime; the fee schedule path never reads this flag.
    ''' </summary>
    Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' The result fields start at 0 and are only overwritten by branches that find a value, so a
    ''' branch that finds nothing leaves the earlier value in place.
    ''' </summary>
    Private _BillRate As Double = 0
    Public ReadOnly Property BillRate() As Double
        Get
            Return _BillRate
        End Get
    End Property

    Private _CostRate As Double = 0
    Public ReadOnly Property CostRate() As Double
        Get
            Return _CostRate
        End Get
    End Property

    Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
        Get
            Return _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        End Get
        Set(ByVal value As Boolean)
            _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
        End Set
    End Property


    Private _Memo As String = String.Empty
    ''' <summary>
    ''' IDs taken from row 0 of the tables assigned below; they feed the fee schedule query
    ''' parameters, the direct employee cost lookup and the classification lookup.
    ''' </summary>
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _ActivityID As String = String.Empty
    Private _ProjectTable As DataTable = Nothing
    Private _ActivityTable As DataTable = Nothing
    Private _EmployeeTable As DataTable = Nothing

    Public Sub New(ByVal connection As OleDbConnection)
        _connection = connection
    End Sub

    Public Property ProjectTable() As DataTable
        Get
            Return _ProjectTable
        End Get
        Set(ByVal value As DataTable)
            ' Nothing or an empty table is ignored, keeping the previous table and ID; otherwise
            ' the first row's ProjectID becomes the project key.
            If Not (value Is Nothing) AndAlso value.Rows.Count > 0 Then
                _ProjectTable = value
                _ProjectID = _ProjectTable.Rows(0)("ProjectID")
            End If
        End Set
    End Property

    Public Property ActivityTable() As DataTable
        Get
            Return _ActivityTable
        End Get
        Set(ByVal value As DataTable)
            ' Same rule as ProjectTable: the first row's ActivityID becomes the activity key.
            If Not (value Is Nothing) AndAlso value.Rows.Count > 0 Then
                _ActivityTable = value
                _ActivityID = _ActivityTable.Rows(0)("ActivityID")
            End If
        End Set
    End Property

    Public Property EmployeeTable() As DataTable
        Get
            Return _EmployeeTable
        End Get
        Set(ByVal value As DataTable)
            ' Same rule again: the first row's EmployeeID becomes the employee key.
            If Not (value Is Nothing) AndAlso value.Rows.Count > 0 Then
                _EmployeeTable = value
                _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID")
            End If
        End Set
    End Property

    Public Property Memo() As String
        Get
            Return _Memo
        End Get
        Set(ByVal value As String)
            _Memo = value
        End Set
    End Property


    ''' <summary>
    ''' Minimum hours text copied from the matched fee schedule row; empty when the column is null.
    ''' </summary>
    Private _FSMinHrs As String = String.Empty
    Public Property FeeSchedMinHrs() As String
        Get
            Return _FSMinHrs
        End Get
        Set(ByVal Value As String)
            _FSMinHrs = Value
        End Set
    End Property


    Private _Classification As String = String.Empty
    Public Property Classification() As String
        Get
            Return _Classification
        End Get
        Set(ByVal Value As String)
            _Classification = Value
        End Set
    End Property


    ''' <summary>
    ''' Scratch text shared by the fee schedule, activity and employee paths to hold a rate before
    ''' it is tested and converted with CDec.
    ''' </summary>
    Private ls_TempRate As String = String.Empty
    ''' <summary>
    ''' Project schedule IDs read by GetRates from the FSID and FSID2 columns; empty when the column
    ''' is null.
    ''' </summary>
    Private _FSID As String = String.Empty
    Private _DFSID As String = String.Empty

    ''' <summary>
    ''' Compared with "0" in the fee schedule path: when it equals "0", a zero schedule rate is
    ''' replaced by an employee rate. GetRatesFromFeeSchedule reloads it from the
    ''' GENERAL_ALLOW_ZERO_RATES_IN_SFS setting before use, so a value assigned through this
    ''' property is overwritten whenever a schedule row matches.
    ''' </summary>
    Private _AllowZeroRatesInSFS As String = String.Empty
    Public Property AllowZeroRatesInSFS() As String
        Get
            Return _AllowZeroRatesInSFS
        End Get
        Set(ByVal Value As String)
            _AllowZeroRatesInSFS = Value
        End Set
    End Property


    ''' <summary>
    ''' Prefers the bill rate of the employee reached through the employee group, and falls back to
    ''' Emp1BillRate, the rate of the employee named directly on the schedule row, when the group
    ''' value is null. The result can still be DBNull when both are null.
    ''' </summary>
    Private Function EmpBillRateOf(ByVal row As DataRow) As Object
        If IsDBNull(row("EmpBillRate")) Then Return row("Emp1BillRate")
        Return row("EmpBillRate")
    End Function

    ''-------------------------------------
    Private Function GetRatesFromFeeSchedule(ByVal FSID As String) As Boolean
        ' Returns False with no rate fields changed when no schedule row matches; otherwise sets
        ' the rates from row 0 and returns True.
        Dim lSQLMainQuery As String = String.Empty
        Dim ls_TempCostRate As String
        Dim ls_TempBillRate As String
        Dim ls_EmpBillRate As String
        Dim ls_TempOTMulti As String
        Dim ls_TempDirectMulti As String
        Dim ls_BRMarkup As String
        Dim ls_FSMemo As String
        Dim ls_FSMinHrs As String
        '----------------------------------------------------------------------------------------------------
        ls_TempCostRate = String.Empty
        ls_TempBillRate = String.Empty
        ls_TempOTMulti = String.Empty
        ls_TempDirectMulti = String.Empty
        ls_EmpBillRate = String.Empty
        ls_BRMarkup = String.Empty
        ls_FSMemo = String.Empty
        ls_FSMinHrs = String.Empty
        '----------------------------------------------------------------------------------------------------
        lSQLMainQuery = "SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate, fsd.FSCostRate, fsd.FSOTMulti,fsd.Classification,"
        ' Employee is joined through the employee group, so EmpBillRate, EmpCostRate and
        ' EmpOTBillRate belong to the group member. Employee_1 is the employee named on the
        ' schedule row and supplies Emp1BillRate and EmpOTCostRate. Both cost columns come back
        ' already multiplied by their employee's OverheadFactor.
        lSQLMainQuery = lSQLMainQuery & "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours,fsd.FSMemo,"
        lSQLMainQuery = lSQLMainQuery & "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
        lSQLMainQuery = lSQLMainQuery & "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
        lSQLMainQuery = lSQLMainQuery & "Employee.EmpOTBillRate, Employee_1.EmpBillRate AS Emp1BillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
        lSQLMainQuery = lSQLMainQuery & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
        lSQLMainQuery = lSQLMainQuery & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
        lSQLMainQuery = lSQLMainQuery & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
        lSQLMainQuery = lSQLMainQuery & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
        lSQLMainQuery = lSQLMainQuery & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
        ' A row matches when its activity is the entry's activity directly or through an activity
        ' group, and its employee is the entry's employee directly or through an employee group.
        ' Only row 0 is read later, so the lowest PriorityNumber wins when several rows match.
        lSQLMainQuery = lSQLMainQuery & " WHERE ((FSID = ?) "
        lSQLMainQuery = lSQLMainQuery & " AND ((fsd.ActivityID = ? OR "
        lSQLMainQuery = lSQLMainQuery & "ActivityGroupDetail.ActivityID = ?) AND "
        lSQLMainQuery = lSQLMainQuery & "(fsd.EmployeeID = ? OR "
        lSQLMainQuery = lSQLMainQuery & "EmployeeGroupDetail.EmployeeID = ?))) ORDER BY PriorityNumber ASC;"
        '----------------------------------
        Dim lDataSet As New DataSet
        Dim lDataAdapter As New OleDbDataAdapter
        Dim l_Command As OleDbCommand = New OleDbCommand(lSQLMainQuery, _connection)
        ' OleDb binds ? placeholders by position and ignores these names, so the five values must
        ' stay in this order. The activity and employee IDs are each passed twice, once for the
        ' direct match and once for the group match.
        l_Command.Parameters.AddWithValue("@FSID", FSID)
        l_Command.Parameters.AddWithValue("@ActivityID", _ActivityID.Trim)
        l_Command.Parameters.AddWithValue("@GroupActivityID", _ActivityID.Trim)
        l_Command.Parameters.AddWithValue("@EmployeeID", _EmployeeID.Trim)
        l_Command.Parameters.AddWithValue("@GroupEmployeeID", _EmployeeID.Trim)
        lDataAdapter.SelectCommand = l_Command
        lDataSet.EnforceConstraints = False
        Try
            ' Any failure is retried once after a one-second pause; a second failure propagates to
            ' the caller.
            lDataAdapter.Fill(lDataSet, "FSDetail")
        Catch ex As Exception
            System.Threading.Thread.Sleep(1000)
            lDataAdapter.Fill(lDataSet, "FSDetail")
        End Try
        '----------------------------------------------------------------------------------------------------
        If lDataSet.Tables("FSDetail").Rows.Count = 0 Then
            Return False
        Else
            With lDataSet.Tables("FSDetail")
                ' Each column is turned into text with & "", so a null reads as "" and the empty
                ' checks below treat null and blank alike.
                ls_TempBillRate = .Rows(0)("FSBillRate") & ""
                ls_TempCostRate = .Rows(0)("FSCostRate") & ""
                ls_TempOTMulti = .Rows(0)("FSOTMulti") & ""
                ls_TempDirectMulti = .Rows(0)("FSDirectMulti") & ""
                ls_BRMarkup = .Rows(0)("FSBRMarkup") & ""
                ' Memo and minimum hours replace earlier values even when they are empty;
                ' classification only changes when the row has one.
                If .Rows(0)("Classification") IsNot DBNull.Value Then
                    _Classification = .Rows(0)("Classification")
                End If
                ls_FSMemo = .Rows(0)("FSMemo") & ""
                _Memo = ls_FSMemo
                ls_FSMinHrs = .Rows(0)("FSMinHours") & ""
                _FSMinHrs = ls_FSMinHrs

                _AllowZeroRatesInSFS = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False, "")

                ' Four cases follow: schedule bill rate present or absent, crossed with overtime
                ' using a non-zero multiplier or not.
                If ls_TempBillRate <> "" Then
                    If _IsOT Then
                        ' Overtime with a multiplier: the base bill rate is the schedule rate, or
                        ' the employee rate when the schedule rate is a zero that is not allowed.
                        ' Example: FSBillRate 50 and FSOTMulti 1.5 give 75; FormatNumber then
                        ' rounds to the session's DecimalPlacesForRates, and the text converts
                        ' back to Double.
                        If ls_TempOTMulti <> "" And ls_TempOTMulti <> "0" Then
                            ls_EmpBillRate = .Rows(0)("FSBillRate") & ""
                            If ls_EmpBillRate = "" Then
                                ls_EmpBillRate = EmpBillRateOf(.Rows(0))
                            ElseIf ls_EmpBillRate = "0" And AllowZeroRatesInSFS = "0" Then
                                ls_EmpBillRate = EmpBillRateOf(.Rows(0))
                            End If
                            _BillRate = CDec(CDbl(ls_EmpBillRate) * CDbl(.Rows(0)("FSOTMulti")))
                            _BillRate = FormatNumber(_BillRate, CInt(HttpContext.Current.Session("DecimalPlacesForRates")))


                            ' Cost falls back the same way to EmpOTCostRate; if the result is
                            ' still empty, or is a disallowed zero, _CostRate is left as it was.
                            ' Example: FSCostRate null, EmpOTCostRate 30 and multiplier 1.5 give
                            ' 45.
                            ls_TempCostRate = .Rows(0)("FSCostRate") & ""
                            If ls_TempCostRate = "" Then
                                ls_TempCostRate = .Rows(0)("EmpOTCostRate") & ""
                            ElseIf ls_TempCostRate = "0" And AllowZeroRatesInSFS = "0" Then
                                ls_TempCostRate = .Rows(0)("EmpOTCostRate") & ""
                            End If
                            ls_TempCostRate = Trim(ls_TempCostRate) & ""
                            If ls_TempCostRate = "" Then
                            Else
                                If ls_TempCostRate = "0" And AllowZeroRatesInSFS = "0" Then
                                Else
                                    _CostRate = CDec(CDbl(ls_TempCostRate) * CDbl(.Rows(0)("FSOTMulti")))
                                End If
                            End If

                        Else
                            ' Overtime whose multiplier is empty or "0" takes the schedule rates
                            ' as they are, without rounding, and leaves the cost rate unchanged
                            ' when FSCostRate is null.
                            _BillRate = CDec(.Rows(0)("FSBillRate"))
                            If Not IsDBNull(.Rows(0)("FSCostRate")) Then
                                _CostRate = CDec(.Rows(0)("FSCostRate"))
                            End If
                        End If
                    Else
                        ' Regular time with a schedule bill rate: the rate is rounded to the
                        ' session's DecimalPlacesForRates.
                        _BillRate = CDec(.Rows(0)("FSBillRate"))
                        _BillRate = FormatNumber(_BillRate, CInt(HttpContext.Current.Session("DecimalPlacesForRates")))
                        If Not IsDBNull(.Rows(0)("FSCostRate")) Then
                            ' When zero rates are disallowed, a zero schedule cost rate is
                            ' replaced by the group employee's overhead-loaded EmpCostRate. If
                            ' that is null, a direct Employee lookup of EmpCostRate times
                            ' OverheadFactor is made for the entry's employee.
                            If CDec(.Rows(0)("FSCostRate")) = 0 And AllowZeroRatesInSFS = "0" Then
                                If Not IsDBNull(.Rows(0)("EmpCostRate")) Then
                                    _CostRate = CDec(.Rows(0)("EmpCostRate"))
                                Else
                                    Dim ls_SQL As String = ""
                                    Dim ls_CostRate As String = ""
                                    ' Single quotes in the ID are doubled so the ID stays inside
                                    ' the SQL string literal.
                                    ls_SQL = "SELECT (EmpCostRate*OverheadFactor) FROM Employee WHERE EmployeeID = '" & Replace(_EmployeeID.Trim, "'", "''") & "';"
                                    ls_CostRate = gf_ExecuteQueryScalar(ls_SQL, _connection)
                                    ' If the lookup yields no value, the EmployeeTable's
                                    ' EmpCostRate is used as is, without the overhead factor; a
                                    ' zero or empty result sets the cost to 0.
                                    If ls_CostRate = "" Then ls_CostRate = _EmployeeTable.Rows(0)("EmpCostRate") & ""
                                    If ls_CostRate <> "" AndAlso CDbl(ls_CostRate) <> 0 Then
                                        _CostRate = CDbl(ls_CostRate)
                                    Else
                                        _CostRate = 0
                                    End If
                                    ' When the project uses activity rates (ACRateSwitch -1), a
                                    ' non-empty AC_CostRate on the activity overrides the employee
                                    ' cost found above.
                                    If _ProjectTable.Rows(0)("ACRateSwitch") = -1 Then
                                        ls_TempRate = _ActivityTable.Rows(0)("AC_CostRate")
                                        If ls_TempRate <> "" Then
                                            _CostRate = CDec(ls_TempRate)
                                        End If
                                    End If
                                End If
                            Else
                                _CostRate = CDec(.Rows(0)("FSCostRate"))
                            End If
                        Else
                            ' A null schedule cost rate falls back to EmpCostRate; if that is null
                            ' too, _CostRate keeps its earlier value.
                            If Not IsDBNull(.Rows(0)("EmpCostRate")) Then
                                _CostRate = CDec(.Rows(0)("EmpCostRate"))
                            End If
                        End If
                    End If
                Else

                    ' No schedule bill rate, overtime with a multiplier: FSBillRate is empty here,
                    ' so the multiplier is applied to the employee bill rate, with no rounding.
                    ' Cost follows the same rules as the overtime branch above.
                    If _IsOT And ls_TempOTMulti <> "" And ls_TempOTMulti <> "0" Then
                        ls_EmpBillRate = .Rows(0)("FSBillRate") & ""
                        If ls_EmpBillRate = "" Then ls_EmpBillRate = EmpBillRateOf(.Rows(0))
                        _BillRate = CDec(CDbl(ls_EmpBillRate) * CDbl(.Rows(0)("FSOTMulti")))

                        ls_TempCostRate = .Rows(0)("FSCostRate") & ""
                        If ls_TempCostRate = "" Then
                            ls_TempCostRate = .Rows(0)("EmpOTCostRate") & ""
                        ElseIf ls_TempCostRate = "0" And AllowZeroRatesInSFS = "0" Then
                            ls_TempCostRate = .Rows(0)("EmpOTCostRate") & ""
                        End If
                        ls_TempCostRate = Trim(ls_TempCostRate) & ""
                        If ls_TempCostRate = "" Then
                        Else
                            If ls_TempCostRate = "0" And AllowZeroRatesInSFS = "0" Then
                            Else
                                _CostRate = CDec(CDbl(ls_TempCostRate) * CDbl(.Rows(0)("FSOTMulti")))
                            End If
                        End If

                    Else
                        ' Regular time without a schedule bill rate: a markup on the employee bill
                        ' rate wins over a direct multiplier on the overhead-loaded cost rate, and
                        ' if neither is set the bill rate keeps its earlier value. Example:
                        ' EmpBillRate 40 and FSBRMarkup 1.25 give 50; with no markup, EmpCostRate
                        ' 30 and FSDirectMulti 2.5 give 75.
                        If ls_BRMarkup <> "" Then
                            _BillRate = CDec(CDbl(EmpBillRateOf(.Rows(0))) * CDbl(.Rows(0)("FSBRMarkup")))
                        ElseIf ls_TempDirectMulti <> "" Then
                            _BillRate = CDec(CDbl(.Rows(0)("EmpCostRate")) * CDbl(.Rows(0)("FSDirectMulti")))
                        End If
                        _BillRate = FormatNumber(_BillRate, CInt(HttpContext.Current.Session("DecimalPlacesForRates")))
                        ' Cost uses the schedule value unless it is null or a disallowed zero, in
                        ' which case the employee's overhead-loaded cost is used. Unlike the
                        ' branch with a schedule bill rate, no direct Employee lookup and no
                        ' activity override is tried.
                        If Not IsDBNull(.Rows(0)("FSCostRate")) Then
                            If CDec(.Rows(0)("FSCostRate")) = 0 And AllowZeroRatesInSFS = "0" Then
                                If Not IsDBNull(.Rows(0)("EmpCostRate")) Then
                                    _CostRate = CDec(.Rows(0)("EmpCostRate"))
                                End If
                            Else
                                _CostRate = CDec(.Rows(0)("FSCostRate"))
                            End If
                        Else
                            If Not IsDBNull(.Rows(0)("EmpCostRate")) Then
                                _CostRate = CDec(.Rows(0)("EmpCostRate"))
                            End If
                        End If
                    End If
                End If
            End With
            Return True
        End If

    End Function


    ''-------------------------------------
    Private Sub GetRatesFromActivityTable()

        ' Requires EmployeeTable and ActivityTable to hold a row. Overtime that is not ignored
        ' uses the activity's OTBR: a null OTBR counts as 0, and a zero falls back to the
        ' employee's EmpOTBillRate.
        If _IsOT And Not _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL Then
            ls_TempRate = IIf(_ActivityTable.Rows(0)("OTBR") Is DBNull.Value, 0, _ActivityTable.Rows(0)("OTBR"))
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _BillRate = _EmployeeTable.Rows(0)("EmpOTBillRate")
                Else
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            ' Overtime cost is EmpOTCostRate times OverHeadFactor, with a null factor counted as
            ' 1, and a zero product keeps whatever cost rate was already set. Example: 25 × 1.2
            ' gives 30.
            ls_TempRate = _EmployeeTable.Rows(0)("EmpOTCostRate") * IIf(_EmployeeTable.Rows(0)("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0)("OverHeadFactor"))
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    'stick with the employee cost rate
                Else
                    _CostRate = CDec(ls_TempRate)
                End If
            End If

        ElseIf (_IsOT And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL) Or Not _IsOT Then
            ' Regular time, or overtime treated as regular: a zero AC_BillRate falls back to
            ' EmpBillRate, and a zero AC_CostRate falls back to EmpCostRate times the overhead
            ' factor.
            ls_TempRate = _ActivityTable.Rows(0)("AC_BillRate")
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _BillRate = _EmployeeTable.Rows(0)("EmpBillRate")
                Else
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            ls_TempRate = _ActivityTable.Rows(0)("AC_CostRate")
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _CostRate = _EmployeeTable.Rows(0)("EmpCostRate") * IIf(_EmployeeTable.Rows(0)("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0)("OverHeadFactor"))
                Else
                    _CostRate = CDec(ls_TempRate)
                End If
            End If
        End If

        ' The employee table gets a second try only when both rates end at or below zero; one
        ' positive rate is enough to keep the activity result.
        If _BillRate <= 0 And _CostRate <= 0 Then
            ' Search Employe Table To See if Rates are present
            GetRatesFromEmployeeTable()
        End If
    End Sub


    ''-------------------------------------
    Private Sub GetRatesFromEmployeeTable()
        ' Requires EmployeeTable to hold a row. Unlike the activity path, the overhead factor is
        ' applied once at the end to whichever cost rate was chosen.
        If _IsOT And Not _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL Then
            ' A null overtime bill rate is replaced by the regular bill rate.
            ls_TempRate = IIf(_EmployeeTable.Rows(0)("EmpOTBillRate") Is DBNull.Value, "", _EmployeeTable.Rows(0)("EmpOTBillRate"))
            If ls_TempRate <> "" Then
                _BillRate = CDec(ls_TempRate)
            Else
                ls_TempRate = _EmployeeTable.Rows(0)("EmpBillRate")
                If ls_TempRate <> "" Then
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            ' A null overtime cost counts as 0, and a zero overtime cost falls back to EmpCostRate
            ' before the overhead factor is applied. Example: EmpOTCostRate null, EmpCostRate 30
            ' and OverHeadFactor 1.2 give 36.
            ls_TempRate = IIf(_EmployeeTable.Rows(0)("EmpOTCostRate") Is DBNull.Value, 0, _EmployeeTable.Rows(0)("EmpOTCostRate"))
            If ls_TempRate <> "" Then
                _CostRate = CDec(ls_TempRate)
                If _CostRate = 0 Then
                    ls_TempRate = _EmployeeTable.Rows(0)("EmpCostRate")
                    If ls_TempRate <> "" Then _CostRate = CDec(ls_TempRate)
                End If
            End If
            _CostRate = _CostRate * IIf(_EmployeeTable.Rows(0)("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0)("OverHeadFactor"))

        ElseIf (_IsOT And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL) Or Not _IsOT Then
            ' Regular time, or overtime treated as regular: a null EmpBillRate or EmpCostRate
            ' becomes "" through ToString, so that rate is not assigned here. The cost is then
            ' multiplied by OverHeadFactor, with null counted as 1.
            If Not (_EmployeeTable Is Nothing) Then
                If _EmployeeTable.Rows.Count > 0 Then
                    ls_TempRate = _EmployeeTable.Rows(0)("EmpBillRate").ToString
                End If
            End If
            If ls_TempRate <> "" Then
                _BillRate = CDec(ls_TempRate)
            End If

            ls_TempRate = _EmployeeTable.Rows(0)("EmpCostRate").ToString
            If ls_TempRate <> "" Then
                _CostRate = CDec(ls_TempRate)
            End If
            _CostRate = _CostRate * IIf(_EmployeeTable.Rows(0)("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0)("OverHeadFactor"))
        End If
    End Sub

    ''' <summary>
    ''' Runs the same selection as the parameterless overload and also copies the final rates into
    ''' the caller's variables. ProjectTable must hold a row with FSID, FSID2, ProjectID,
    ''' ACRateSwitch, calc_RetainerPaid and ProjectRetainApply; the fallback paths also need
    ''' EmployeeTable and ActivityTable.
    ''' </summary>
    Public Sub GetRates(ByRef BillRate As Double, ByRef CostRate As Double)
        Dim ls_FSID As String = String.Empty
        Dim ldb_Retainer As Double = 0

        'get the retainer is possible
        ldb_Retainer = IIf(IsDBNull(_ProjectTable.Rows(0)("calc_RetainerPaid")), 0, _ProjectTable.Rows(0)("calc_RetainerPaid")) - _
                       IIf(IsDBNull(_ProjectTable.Rows(0)("ProjectRetainApply")), 0, _ProjectTable.Rows(0)("ProjectRetainApply"))

        'check for the FSID first
        _FSID = IIf(IsDBNull(_ProjectTable.Rows(0)("FSID")), String.Empty, _ProjectTable.Rows(0)("FSID"))
        _DFSID = IIf(IsDBNull(_ProjectTable.Rows(0)("FSID2")), String.Empty, _ProjectTable.Rows(0)("FSID2"))

        ' With both IDs, or with only FSID2, gf_GetCorrectFSID decides which schedule applies.
        ' With only FSID, that ID is used directly. With neither, ls_FSID stays empty and no
        ' schedule is tried.
        If Not _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            ls_FSID = gf_GetCorrectFSID(_ProjectTable.Rows(0)("ProjectID"))
        ElseIf Not _FSID.Equals(String.Empty) And _DFSID.Equals(String.Empty) Then
            ls_FSID = _FSID
        ElseIf _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            ls_FSID = gf_GetCorrectFSID(_ProjectTable.Rows(0)("ProjectID"))
        End If

        If ls_FSID.Length > 0 Then
            ' A schedule that matches no row falls back exactly as if the project had no schedule,
            ' with ACRateSwitch -1 selecting activity rates.
            If Not GetRatesFromFeeSchedule(ls_FSID) Then
                'try the activity table
                If _ProjectTable.Rows(0)("ACRateSwitch") = -1 Then
                    GetRatesFromActivityTable()
                Else
                    GetRatesFromEmployeeTable()
                End If
            End If
        Else
            If _ProjectTable.Rows(0)("ACRateSwitch") = -1 Then
                GetRatesFromActivityTable()
            Else
                GetRatesFromEmployeeTable()
            End If
        End If

        ' Classification is passed through gf_GetClassification after the rates are settled, so a
        ' value taken from a matched schedule row is what it receives.
        _Classification = gf_GetClassification(_Classification, _ProjectID, _EmployeeID)
        ' PARAMETER  SOURCE/DESTINATION  --> OVERWRITEN/EMPTY
        BillRate = _BillRate
        CostRate = _CostRate
    End Sub


    ''' <summary>
    ''' Queries the project directly rather than reading ProjectTable. Returns "" when both IDs are
    ''' empty, FSID when FSID2 is empty, and otherwise FSID or FSID2 according to
    ''' DelayFSTriggerType, with FSID2 chosen once the trigger is reached.
    ''' </summary>
    Public Function gf_GetCorrectFSID(ByVal pProjectID As String) As String
        Dim lsSQLMainQuery As String
        Dim ldt_ProjectFS As DataTable
        Dim ldt_ProjectFSFields As DataTable
        Dim ls_Temp As String
        Dim ls_FSID As String
        Dim ls_DFSID As String

        'DelayFSTrigger Variables
        Dim lsProjectConType As String
        Dim lsProjectBillSchedFreq As String
        Dim ldecProjectBillSchedRecurrAmt As Decimal
        Dim ldecDelayFSTriggerValue As Decimal
        Dim ldecDelayFSTriggerType As Int16

        '-------------------------------------
        ls_Temp = ""

        lsSQLMainQuery = "SELECT FSID, FSID2 FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
        ldt_ProjectFS = gf_GetDataTable(_connection, lsSQLMainQuery, 0, 10, 0, True)
        ' Row 0 is read without a count check, so the project row must exist whenever a table is
        ' returned; null columns become "" through & "".
        If Not ldt_ProjectFS Is Nothing Then
            ls_FSID = ldt_ProjectFS.Rows(0)("FSID") & ""
            ls_DFSID = ldt_ProjectFS.Rows(0)("FSID2") & ""

            If ls_FSID = "" And ls_DFSID = "" Then
                gf_GetCorrectFSID = String.Empty
            ElseIf ls_DFSID <> "" Then
                'Get all fields dealing with DelayFSTriggers
                lsSQLMainQuery = "SELECT DelayFSTriggerType, DelayFSTriggerValue,ProjectBillSchedFreq,ProjectBillSchedRecurrAmt,ProjectConType "
                lsSQLMainQuery = lsSQLMainQuery & "FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
                ldt_ProjectFSFields = gf_GetDataTable(_connection, lsSQLMainQuery, 0, 10, 0, True)
                If Not ldt_ProjectFSFields Is Nothing Then
                    lsProjectBillSchedFreq = ldt_ProjectFSFields.Rows(0)("ProjectBillSchedFreq") & ""
                    lsProjectConType = ldt_ProjectFSFields.Rows(0)("ProjectConType") & ""
                    If Not IsDBNull(ldt_ProjectFSFields.Rows(0)("ProjectBillSchedRecurrAmt")) Then
                        ldecProjectBillSchedRecurrAmt = CDec(ldt_ProjectFSFields.Rows(0)("ProjectBillSchedRecurrAmt"))
                    Else
                        ldecProjectBillSchedRecurrAmt = 0
                    End If
                    'Set the DelayFS Variables
                    If Not IsDBNull(ldt_ProjectFSFields.Rows(0)("DelayFSTriggerType")) Then
                        ldecDelayFSTriggerType = CType(ldt_ProjectFSFields.Rows(0)("DelayFSTriggerType"), Int16)
                    Else
                        ldecDelayFSTriggerType = 0
                    End If

                    ' A null trigger type counts as 0. A null trigger value takes the recurring
                    ' amount when the type is 0, and is 0 otherwise.
                    If Not IsDBNull(ldt_ProjectFSFields.Rows(0)("DelayFSTriggerValue")) Then
                        ldecDelayFSTriggerValue = CDec(ldt_ProjectFSFields.Rows(0)("DelayFSTriggerValue"))
                    ElseIf (ldecDelayFSTriggerType = 0) Then
                        ldecDelayFSTriggerValue = ldecProjectBillSchedRecurrAmt
                    Else
                        ldecDelayFSTriggerValue = 0
                    End If

                    ' A zero recurring amount takes a positive trigger value. Example: type 1,
                    ' value 500 and a null recurring amount leave both values at 500.
                    If ldecProjectBillSchedRecurrAmt = 0 And ldecDelayFSTriggerValue > 0 Then
                        ldecProjectBillSchedRecurrAmt = ldecDelayFSTriggerValue
                    End If

                    Select Case ldecDelayFSTriggerType
                        Case 1    'Billing Amount is Greater than DelayFSTriggerValue
                            ' Type 1 compares the value of unbilled billable time (hours × rate,
                            ' for entries with TEBill -1 and a status of N, null or empty) with
                            ' the recurring amount, not with the trigger value. Example: 600
                            ' against 500 selects FSID2, while 400 keeps FSID.
                            lsSQLMainQuery = "SELECT SUM(TEHours*TEBillRate) FROM TimeEntry "
                            lsSQLMainQuery = lsSQLMainQuery & "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                            lsSQLMainQuery = lsSQLMainQuery & "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"

                            Dim ls_TempAmount As String
                            'Select all Billable Time for this Project
                            ls_TempAmount = gf_ExecuteQueryScalar(lsSQLMainQuery, _connection)
                            ' An empty scalar, as when no unbilled entries exist, keeps FSID.
                            If ls_TempAmount <> "" Then
                                If CDbl(ls_TempAmount) >= CDbl(ldecProjectBillSchedRecurrAmt) Then
                                    ls_Temp = ls_DFSID  ' Use DFSID - Retainer Used
                                Else
                                    ls_Temp = ls_FSID   ' Use FSID  - Retainer 
                                End If
                            Else
                                ls_Temp = ls_FSID       ' Use the FSID - Nothing has been billed
                            End If

                        Case 2    'Billing Hours is greater than DelayFSTriggerValue
                            ' Type 2 compares the sum of unbilled billable hours with the trigger
                            ' value; reaching it exactly already selects FSID2.
                            lsSQLMainQuery = "SELECT SUM(TEHours) FROM TimeEntry "
                            lsSQLMainQuery = lsSQLMainQuery & "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                            lsSQLMainQuery = lsSQLMainQuery & "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"

                            Dim ls_TempHours As String
                            'Select all Billable Hours for this Project
                            ls_TempHours = gf_ExecuteQueryScalar(lsSQLMainQuery, _connection)
                            If ls_TempHours <> "" Then
                                If CDbl(ls_TempHours) >= CDbl(ldecDelayFSTriggerValue) Then
                                    ls_Temp = ls_DFSID  'Use DFSID - Retainer Used
                                Else
                                    ls_Temp = ls_FSID   'Use FSID  - Retainer 
                                End If
                            Else
                                ls_Temp = ls_FSID       'Use the FSID - Nothing has been billed
                            End If

                        Case 3
                            ' Type 3 runs the same amount query as type 1 but compares the result
                            ' with the trigger value.
                            lsSQLMainQuery = "SELECT SUM(TEHours*TEBillRate) FROM TimeEntry "
                            lsSQLMainQuery = lsSQLMainQuery & "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                            lsSQLMainQuery = lsSQLMainQuery & "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"

                            Dim ls_TempAmount As String
                            'Select all Billable Time for this Project
                            ls_TempAmount = gf_ExecuteQueryScalar(lsSQLMainQuery, _connection)
                            If ls_TempAmount <> "" Then
                                If CDbl(ls_TempAmount) >= CDbl(ldecDelayFSTriggerValue) Then
                                    ls_Temp = ls_DFSID   ' Use DFSID - Retainer Used
                                Else
                                    ls_Temp = ls_FSID   ' Use FSID  - Retainer 
                                End If
                            Else
                                ls_Temp = ls_FSID     ' Use the FSID - Nothing has been billed
                            End If

                        Case Else
                            ' Type 0 or any unlisted type decides by retainer: a positive
                            ' gp_CheckRetainer result keeps FSID, and zero or less switches to
                            ' FSID2.
                            If gp_CheckRetainer(pProjectID) > 0 Then  'There is Remaining Retainer
                                ls_Temp = ls_FSID
                            Else
                                ls_Temp = ls_DFSID
                            End If
                    End Select
                    ldt_ProjectFS = Nothing
                Else
                    ' When the trigger query returns no table, FSID is used.
                    ls_Temp = ls_FSID
                End If
                ldt_ProjectFSFields = Nothing

                gf_GetCorrectFSID = ls_Temp
            Else
                gf_GetCorrectFSID = ls_FSID
            End If
        Else
            gf_GetCorrectFSID = String.Empty
        End If
    End Function


    ''' <summary>
    ''' Same rate selection as the ByRef overload; callers read the results through BillRate,
    ''' CostRate, Memo, FeeSchedMinHrs and Classification.
    ''' </summary>
    Public Sub GetRates()
        Dim ls_FSID As String = String.Empty
        Dim ldb_Retainer As Double = 0

        'get the retainer is possible
        ldb_Retainer = IIf(IsDBNull(_ProjectTable.Rows(0)("calc_RetainerPaid")), 0, _ProjectTable.Rows(0)("calc_RetainerPaid")) - _
                       IIf(IsDBNull(_ProjectTable.Rows(0)("ProjectRetainApply")), 0, _ProjectTable.Rows(0)("ProjectRetainApply"))

        'check for the FSID first
        _FSID = IIf(IsDBNull(_ProjectTable.Rows(0)("FSID")), String.Empty, _ProjectTable.Rows(0)("FSID"))
        _DFSID = IIf(IsDBNull(_ProjectTable.Rows(0)("FSID2")), String.Empty, _ProjectTable.Rows(0)("FSID2"))

        If Not _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            ls_FSID = gf_GetCorrectFSID(_ProjectTable.Rows(0)("ProjectID"))
        ElseIf Not _FSID.Equals(String.Empty) And _DFSID.Equals(String.Empty) Then
            ls_FSID = _FSID
        ElseIf _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            ls_FSID = gf_GetCorrectFSID(_ProjectTable.Rows(0)("ProjectID"))
        End If

        If ls_FSID.Length > 0 Then
            If Not GetRatesFromFeeSchedule(ls_FSID) Then
                'try the activity table
                If _ProjectTable.Rows(0)("ACRateSwitch") = -1 Then
                    GetRatesFromActivityTable()
                Else
                    GetRatesFromEmployeeTable()
                End If
            End If
        Else
            If _ProjectTable.Rows(0)("ACRateSwitch") = -1 Then
                GetRatesFromActivityTable()
            Else
                GetRatesFromEmployeeTable()
            End If
        End If

        _Classification = gf_GetClassification(_Classification, _ProjectID, _EmployeeID)
    End Sub
End Class

End Namespace
