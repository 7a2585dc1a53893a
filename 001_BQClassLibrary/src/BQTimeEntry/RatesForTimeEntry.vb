' Works out the bill rate and cost rate for one time entry from the project, activity and employee
' rows it is given, together with a memo and a classification. A caller builds it with a
' connection, assigns ProjectTable, ActivityTable and EmployeeTable (each setter captures an ID
' from row 0), sets IsOverTime and the ignore flag, then calls either GetRates overload. GetRates
' picks a fee schedule ID from the project's FSID and FSID2, using gf_GetCorrectFSID whenever
' FSID2 is set. It prices from the first matching fee schedule row and, when none matches, falls
' back to activity or employee rates according to the project's ACRateSwitch. Results stay in
' instance fields that are never reset, so a reused instance can carry earlier rates into paths
' that do not assign both.
Option Explicit On

Imports System.Data.SqlClient

Namespace BQTimeEntry
Public Class RatesForTimeEntry
    ''' <summary>
    ''' Used for the fee schedule query, the cost scalar query, the WIP sums and the classification
    ''' check; gf_GetCorrectFSID reads its project rows through cnGlobal instead.
    ''' </summary>
    Private _connection As SqlClient.SqlConnection = Nothing
    Private _IsOT As Boolean = False
    ''' <summary>
    ''' When True together with overtime, the activity and employee lookups use standard rates
    ''' instead of OT rates; the fee schedule path does not read this flag.
    ''' </summary>
    Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' Bill and cost results start at 0 and keep whatever value was last assigned when a branch
    ''' leaves them untouched.
    ''' </summary>
    Private _BillRate As Double = 0UL
    Private _CostRate As Double = 0UL
    ''' <summary>
    ''' Filled from FSMemo only by the fee schedule path.
    ''' </summary>
    Private _Memo As String = String.Empty
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _ActivityID As String = String.Empty
    ''' <summary>
    ''' Only row 0 of each table is ever read, so each must hold at least one row before GetRates
    ''' runs.
    ''' </summary>
    Private _ProjectTable As DataTable = Nothing
    Private _ActivityTable As DataTable = Nothing
    Private _EmployeeTable As DataTable = Nothing
    ''' <summary>
    ''' Scratch value shared by the activity, employee and fee schedule methods; each use overwrites
    ''' it before reading it.
    ''' </summary>
    Private ls_TempRate As String = String.Empty
    Private _FSID As String = String.Empty
    Private _DFSID As String = String.Empty

    ''' <summary>
    ''' May be set by the caller, overwritten by a non-null fee schedule Classification, and then
    ''' replaced by gf_Classification_priority_Chk in GetRates.
    ''' </summary>
    Private _Classification As String = String.Empty

    Public Property IsOverTime() As Boolean
        Get
            Return _IsOT
        End Get
        Set(ByVal Value As Boolean)
            _IsOT = Value
        End Set
    End Property

    Public ReadOnly Property BillRate() As Double
        Get
            Return _BillRate
        End Get
    End Property

    Public ReadOnly Property CostRate() As Double
        Get
            Return _CostRate
        End Get
    End Property

    Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
        Get
            Return _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        End Get
        Set(ByVal Value As Boolean)
            _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = Value
        End Set
    End Property

    Public Property ProjectTable() As DataTable
        Get
            Return _ProjectTable
        End Get
        Set(ByVal Value As DataTable)
            _ProjectTable = Value
            ' The ID is captured at assignment, so the table must already contain a row; Nothing
            ' throws a NullReferenceException and an empty table throws on Rows(0).
            _ProjectID = _ProjectTable.Rows(0).Item("ProjectID")
        End Set
    End Property

    Public Property ActivityTable() As DataTable
        Get
            Return _ActivityTable
        End Get
        Set(ByVal Value As DataTable)
            _ActivityTable = Value
            _ActivityID = _ActivityTable.Rows(0).Item("ActivityID")
        End Set
    End Property

    Public Property EmployeeTable() As DataTable
        Get
            Return _EmployeeTable
        End Get
        Set(ByVal Value As DataTable)
            _EmployeeTable = Value
            _EmployeeID = _EmployeeTable.Rows(0).Item("EmployeeID")
        End Set
    End Property

    Public Property Memo() As String
        Set(ByVal Value As String)
            _Memo = Value
        End Set
        Get
            Return _Memo
        End Get
    End Property

    Public Property Classification() As String
        Set(ByVal Value As String)
            _Classification = Value
        End Set
        Get
            Return _Classification
        End Get
    End Property

    ''' <summary>
    ''' Only stores the connection; ProjectTable must be assigned before GetRates because GetRates
    ''' reads its row 0 directly.
    ''' </summary>
    Public Sub New(ByVal connection As SqlClient.SqlConnection)
        _connection = connection
    End Sub

    ''' <summary>
    ''' EmpBillRate comes from the employee reached through the employee group, so it is null when
    ''' the fee schedule row names the employee directly; then the bill rate of Employee_1, joined
    ''' on fsd.EmployeeID, is used instead.
    ''' </summary>
    Private Function EmpBillRateOf(ByVal row As DataRow) As Object
        If IsDBNull(row.Item("EmpBillRate")) Then Return row.Item("Emp1BillRate")
        Return row.Item("EmpBillRate")
    End Function

    ''' <summary>
    ''' Returns False only when no fee schedule detail row matches, which lets GetRates fall back to
    ''' activity or employee rates; every other outcome returns True, including the early exits that
    ''' leave the cost rate unset.
    ''' </summary>
    Private Function GetRatesFromFeeSchedule(ByVal FSID As String) As Boolean
        Dim ls_TempCostRate As String = String.Empty
        Dim ls_TempBillRate As String = String.Empty
        Dim ls_TempMemo As String = String.Empty
        Dim ls_TempDirectMulti As String = String.Empty
        Dim ls_TempBRMarkup As String = String.Empty
        Dim ls_TempRate2 As String = String.Empty
        Dim ls_TempOTMulti As String = String.Empty
        Dim ls_STCommand As String
        Dim rtnStr As String
        Dim lds_TempRate As DataSet
        Dim lda_DBNamesAdapter As SqlDataAdapter
        Dim lcmd_DBNameCommand As SqlCommand
        Dim bol_YesThereIsAnOTRate As New Boolean

        bol_YesThereIsAnOTRate = False

        ls_STCommand = String.Empty

        ' Selects fee schedule details whose activity matches directly or through its activity
        ' group and whose employee matches directly or through its employee group. Employee is
        ' joined twice: through the group detail (bill, OT bill, and cost times overhead) and as
        ' Employee_1 through fsd.EmployeeID (bill, and OT cost times overhead). Rows are ordered
        ' by PriorityNumber and only the first is used.
        ls_STCommand = "SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate, fsd.FSCostRate, fsd.FSOTMulti, "
        ls_STCommand &= "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours,fsd.FSMemo,fsd.Classification, "
        ls_STCommand &= "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
        ls_STCommand &= "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
        ls_STCommand &= "Employee.EmpOTBillRate, Employee_1.EmpBillRate AS Emp1BillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
        ls_STCommand &= " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
        ls_STCommand &= "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
        ls_STCommand &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
        ls_STCommand &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
        ls_STCommand &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
        ls_STCommand &= " WHERE ((FSID = @FSID) "
        ls_STCommand &= " AND ((fsd.ActivityID = @ActivityID OR "
        ls_STCommand &= "ActivityGroupDetail.ActivityID = @ActivityID) AND "
        ls_STCommand &= "(fsd.EmployeeID = @EmployeeID OR "
        ls_STCommand &= "EmployeeGroupDetail.EmployeeID = @EmployeeID))) Order By PriorityNumber;"

        lds_TempRate = New DataSet
        lda_DBNamesAdapter = New SqlDataAdapter()
        lcmd_DBNameCommand = New SqlCommand(ls_STCommand, _connection)
        lcmd_DBNameCommand.Parameters.AddWithValue("@FSID", FSID)
        ' IDs are trimmed before matching, so padded values captured from the tables still match
        ' stored keys.
        lcmd_DBNameCommand.Parameters.AddWithValue("@ActivityID", _ActivityID.Trim)
        lcmd_DBNameCommand.Parameters.AddWithValue("@EmployeeID", _EmployeeID.Trim)

        lda_DBNamesAdapter.SelectCommand = lcmd_DBNameCommand

        lda_DBNamesAdapter.Fill(lds_TempRate, "FSDetail")
        If lds_TempRate.Tables("FSDetail").Rows.Count = 0 Then
            Return False
        End If
        With lds_TempRate.Tables("FSDetail")
            ' Appending an empty string turns DBNull into "", so the emptiness tests below treat
            ' null columns as missing.
            ls_TempBillRate = .Rows(0).Item("FSBillRate") & ""
            ls_TempCostRate = .Rows(0).Item("FSCostRate") & ""
            ls_TempOTMulti = .Rows(0).Item("FSOTMulti") & ""
            ls_TempDirectMulti = .Rows(0).Item("FSDirectMulti") & ""
            ls_TempBRMarkup = .Rows(0).Item("FSBRMarkup") & ""
            ' A null Classification leaves any earlier value in place.
            If Not .Rows(0).Item("Classification") Is DBNull.Value Then
                _Classification = .Rows(0).Item("Classification")
            End If

            ls_TempMemo = .Rows(0).Item("FSMemo") & ""
            _Memo = ls_TempMemo

            ' Four cases follow: a fee schedule bill rate with an OT multiplier in effect, a bill
            ' rate without one, no bill rate with an OT multiplier, and no bill rate without one.
            ' An OT entry whose FSOTMulti is empty or "0" is priced like standard time from the
            ' fee schedule rates.
            If ls_TempBillRate <> "" Then
                If _IsOT = True Then
                    ' The flag bol_YesThereIsAnOTRate is set False above and never changed, so
                    ' each "And bol_YesThereIsAnOTRate = False" test here reduces to its first
                    ' condition.
                    If ls_TempOTMulti <> "" And ls_TempOTMulti <> "0" Then
                        ls_TempRate2 = .Rows(0).Item("FSBillRate") & ""
                        If ls_TempRate2 = "" Then
                            ls_TempRate2 = EmpBillRateOf(.Rows(0))
                        ElseIf ls_TempRate2 = "0" And bol_YesThereIsAnOTRate = False Then
                            ls_TempRate2 = EmpBillRateOf(.Rows(0))
                        End If
                        ' The product is taken through Decimal and back to Double, then
                        ' FormatNumber rounds it to two places; for example 85.5 × 1.5 = 128.25,
                        ' and 100.333 would become 100.33.
                        _BillRate = CDbl(CDec(CDbl(ls_TempRate2) * CDbl(.Rows(0).Item("FSOTMulti"))))
                        _BillRate = FormatNumber(_BillRate, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

                        'SET COST
                        ls_TempCostRate = .Rows(0).Item("FSCostRate") & ""
                        If ls_TempCostRate = "" Then
                            ' EmpOTCostRate was already multiplied by the overhead factor in the
                            ' query, so the OT multiplier below is applied on top of that.
                            ls_TempCostRate = .Rows(0).Item("EmpOTCostRate") & ""
                        ElseIf ls_TempCostRate = "0" And bol_YesThereIsAnOTRate = False Then
                            ls_TempCostRate = .Rows(0).Item("EmpOTCostRate") & ""
                        End If
                        ls_TempCostRate = Trim(ls_TempCostRate) & ""
                        'No Cost is available so no calculation can take place
                        If ls_TempCostRate = "" Then Return True

                        If ls_TempCostRate = "0" And bol_YesThereIsAnOTRate = False Then Return True

                        ' Unlike the bill rate, the OT cost rate is not rounded to two places.
                        _CostRate = CDbl(CDec(CDbl(ls_TempCostRate) * CDbl(.Rows(0).Item("FSOTMulti"))))

                    Else
                        ' OT was requested but the schedule has no usable multiplier, so the
                        ' straight fee schedule rates are used without rounding; a null cost
                        ' leaves _CostRate unchanged.
                        _BillRate = CDbl(CDec(.Rows(0).Item("FSBillRate")))
                        If Not IsDBNull(.Rows(0).Item("FSCostRate")) Then
                            _CostRate = CDbl(CDec(.Rows(0).Item("FSCostRate")))
                        End If
                    End If
                Else
                    ' Standard time: the fee schedule bill rate, rounded to two places.
                    _BillRate = CDbl(CDec(.Rows(0).Item("FSBillRate")))
                    _BillRate = FormatNumber(_BillRate, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    If Not IsDBNull(.Rows(0).Item("FSCostRate")) Then
                        ' A zero fee schedule cost falls back to the employee's cost times
                        ' overhead from the group join, or to a separate lookup when that column
                        ' is null.
                        If CDec(.Rows(0).Item("FSCostRate")) = 0 And bol_YesThereIsAnOTRate = False Then
                            If Not IsDBNull(.Rows(0).Item("EmpCostRate")) Then
                                _CostRate = CDbl(CDec(.Rows(0).Item("EmpCostRate")))
                            Else
                                ' Re-reads cost times overhead for this entry's employee;
                                ' apostrophes in the ID are doubled so the literal stays intact.
                                rtnStr = "SELECT (EmpCostRate*OverheadFactor) FROM Employee WHERE EmployeeID = '" & _EmployeeID.Trim.Replace("'", "''") & "';"
                                rtnStr = gf_ExecuteQueryScalar(rtnStr, _connection)
                                ' An empty result falls back to the raw EmpCostRate from
                                ' EmployeeTable, which has no overhead factor applied.
                                If rtnStr = "" Then rtnStr = _EmployeeTable.Rows(0).Item("EmpCostRate") & ""
                                If rtnStr <> "" AndAlso CDbl(rtnStr) <> 0 Then
                                    _CostRate = CDbl(rtnStr)
                                Else
                                    _CostRate = 0
                                End If
                                ' When the project's ACRateSwitch is -1, a non-empty activity
                                ' AC_CostRate overrides the employee-based cost found just above.
                                If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                                    ls_TempRate = _ActivityTable.Rows(0).Item("AC_CostRate")
                                    If ls_TempRate <> "" Then
                                        _CostRate = CDec(ls_TempRate)
                                    End If
                                End If
                            End If
                        Else
                            _CostRate = CDbl(CDec(.Rows(0).Item("FSCostRate")))
                        End If
                    Else
                        If Not IsDBNull(.Rows(0).Item("EmpCostRate")) Then
                            _CostRate = CDbl(CDec(.Rows(0).Item("EmpCostRate")))
                        End If
                    End If
                End If
            Else
                ' No fee schedule bill rate: an OT multiplier, when present, is applied to the
                ' employee's standard bill rate.
                If _IsOT = True And ls_TempOTMulti <> "" And ls_TempOTMulti <> "0" Then
                    ls_TempRate2 = .Rows(0).Item("FSBillRate") & ""
                    If ls_TempRate2 = "" Then
                        ' Only an empty bill rate is replaced here; this branch runs only when
                        ' FSBillRate is empty, so the employee bill rate is always used.
                        ls_TempRate2 = EmpBillRateOf(.Rows(0))
                    End If
                    ' This OT product is not rounded, unlike the one in the branch with a fee
                    ' schedule bill rate.
                    _BillRate = CDbl(CDec(CDbl(ls_TempRate2) * CDbl(.Rows(0).Item("FSOTMulti"))))

                    'SET COST
                    ls_TempCostRate = .Rows(0).Item("FSCostRate") & ""
                    If ls_TempCostRate = "" Then
                        ls_TempCostRate = .Rows(0).Item("EmpOTCostRate") & ""
                    ElseIf ls_TempCostRate = "0" And bol_YesThereIsAnOTRate = False Then
                        ls_TempCostRate = .Rows(0).Item("EmpOTCostRate") & ""
                    End If
                    ls_TempCostRate = Trim(ls_TempCostRate) & ""
                    'No Cost is available so no calculation can take place
                    If ls_TempCostRate = "" Then Return True

                    If ls_TempCostRate = "0" And bol_YesThereIsAnOTRate = False Then Return True

                    _CostRate = CDbl(CDec(CDbl(ls_TempCostRate) * CDbl(.Rows(0).Item("FSOTMulti"))))
                Else
                    ' Markup is preferred over the direct multiplier; for example EmpBillRate 100
                    ' × FSBRMarkup 1.1 gives 110, while EmpCostRate 40 (already including
                    ' overhead) × FSDirectMulti 2.5 gives 100. With neither set, the previous bill
                    ' rate is kept but still rounded.
                    If ls_TempBRMarkup <> "" Then
                        _BillRate = CDbl(CDec(CDbl(EmpBillRateOf(.Rows(0))) * CDbl(.Rows(0).Item("FSBRMarkup"))))
                    ElseIf ls_TempDirectMulti <> "" Then
                        _BillRate = CDbl(CDec(CDbl(.Rows(0).Item("EmpCostRate")) * CDbl(.Rows(0).Item("FSDirectMulti"))))
                    End If
                    _BillRate = FormatNumber(_BillRate, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    'SET COST
                    If Not IsDBNull(.Rows(0).Item("FSCostRate")) Then
                        ' A zero fee schedule cost is replaced by the employee's cost times
                        ' overhead when that column is not null; otherwise the cost is left
                        ' unchanged.
                        If CDec(.Rows(0).Item("FSCostRate")) = 0 And bol_YesThereIsAnOTRate = False Then
                            If Not IsDBNull(.Rows(0).Item("EmpCostRate")) Then
                                _CostRate = CDbl(CDec(.Rows(0).Item("EmpCostRate")))
                            End If
                        Else
                            _CostRate = CDbl(CDec(.Rows(0).Item("FSCostRate")))
                        End If
                    Else
                        If Not IsDBNull(.Rows(0).Item("EmpCostRate")) Then
                            _CostRate = CDbl(CDec(.Rows(0).Item("EmpCostRate")))
                        End If
                    End If
                End If
            End If
        End With
        ' Reached after any branch that did not return early, whether or not both rates were
        ' assigned.
        Return True
    End Function

    ''' <summary>
    ''' Prices from the activity row, substituting the employee's rates where the activity rate is
    ''' zero, and falls through to the employee table when neither rate ends up positive. The two
    ''' branches cover every combination of the two flags, so exactly one of them runs.
    ''' </summary>
    Private Sub GetRatesFromActivityTable()
        If _IsOT = True And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False Then
            ' A null OTBR becomes 0, which then selects the employee's OT bill rate.
            ls_TempRate = IIf(_ActivityTable.Rows(0).Item("OTBR") Is DBNull.Value, 0, _ActivityTable.Rows(0).Item("OTBR"))
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _BillRate = _EmployeeTable.Rows(0).Item("EmpOTBillRate")
                Else
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            'Here we multiply the employee OT Rate by employees' overhead factor
            ls_TempRate = _EmployeeTable.Rows(0).Item("EmpOTCostRate") * _
                IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))
            ' The employee's OT cost is multiplied by the overhead factor, with a null factor
            ' treated as 1; for example 30 × 1.2 = 36. A zero product leaves _CostRate unchanged.
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) <> 0 Then
                    _CostRate = CDec(ls_TempRate)
                End If
            End If
        ElseIf (_IsOT = True And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True) Or _IsOT = False Then
            'bill rate
            ls_TempRate = _ActivityTable.Rows(0).Item("AC_BillRate")
            ' A zero activity bill rate means the employee's standard bill rate is used.
            If ls_TempRate <> "" Then
                If CDec(ls_TempRate) = 0 Then
                    _BillRate = _EmployeeTable.Rows(0).Item("EmpBillRate")
                Else
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            'Cost Rate
            ls_TempRate = _ActivityTable.Rows(0).Item("AC_CostRate")
            If ls_TempRate <> "" Then
                ' A zero activity cost rate is replaced by the employee's standard cost times
                ' overhead, with a null factor treated as 1; for example 40 × 1.25 = 50.
                If CDec(ls_TempRate) = 0 Then
                    'Here we multiply the employee standard Rate by employees' overhead factor
                    _CostRate = _EmployeeTable.Rows(0).Item("EmpCostRate") * _
                        IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))
                Else
                    _CostRate = CDec(ls_TempRate)
                End If
            End If
        End If

        ' Only when both rates are zero or negative does the employee path overwrite them; a
        ' single positive rate keeps the activity result as it stands.
        If _BillRate <= 0 And _CostRate <= 0 Then
            GetRatesFromEmployeeTable()
        End If
    End Sub

    ''' <summary>
    ''' Prices purely from the employee row: OT bill and cost rates when overtime applies and is not
    ''' ignored, standard rates otherwise, with the cost always scaled by the overhead factor.
    ''' </summary>
    Private Sub GetRatesFromEmployeeTable()
        If _IsOT = True And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False Then
            'bill rate
            ls_TempRate = IIf(_EmployeeTable.Rows(0).Item("EmpOTBillRate") Is DBNull.Value, "", _EmployeeTable.Rows(0).Item("EmpOTBillRate"))
            ' A null OT bill rate becomes "", so the standard EmpBillRate is used instead.
            If ls_TempRate <> "" Then
                _BillRate = CDec(ls_TempRate)
            Else
                ls_TempRate = _EmployeeTable.Rows(0).Item("EmpBillRate")
                If ls_TempRate <> "" Then
                    _BillRate = CDec(ls_TempRate)
                End If
            End If

            'cost Rate
            ls_TempRate = IIf(_EmployeeTable.Rows(0).Item("EmpOTCostRate") Is DBNull.Value, 0, _EmployeeTable.Rows(0).Item("EmpOTCostRate"))
            ' A null OT cost becomes 0, which then triggers the fallback to the standard cost
            ' below.
            If ls_TempRate <> "" Then
                'Here we had a rule that said if the overtime rate is zero then use the Standard rate
                _CostRate = CDec(ls_TempRate)
                ' For example an OT cost of 0, a standard cost of 40 and an overhead factor of
                ' 1.25 give a cost rate of 50 after the multiplication below.
                If _CostRate = 0 Then
                    ls_TempRate = _EmployeeTable.Rows(0).Item("EmpCostRate")
                    If ls_TempRate <> "" Then
                        _CostRate = CDec(ls_TempRate)
                    End If
                End If
            End If
            'Here we multiply the employee OT Rate by employees' overhead factor
            _CostRate *= IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))
        ElseIf (_IsOT = True And _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True) Or _IsOT = False Then
            'bill rate
            ls_TempRate = _EmployeeTable.Rows(0).Item("EmpBillRate").ToString
            ' ToString turns DBNull into "", so a null EmpBillRate leaves the bill rate unchanged.
            If ls_TempRate <> "" Then
                _BillRate = CDec(ls_TempRate)
            End If

            'Cost Rate
            ls_TempRate = _EmployeeTable.Rows(0).Item("EmpCostRate").ToString
            ' The overhead factor that follows scales whatever _CostRate holds, so when
            ' EmpCostRate is null an earlier cost value is multiplied instead.
            If ls_TempRate <> "" Then
                _CostRate = CDec(ls_TempRate)
            End If
            'Here we multiply the employee standard Rate by employees' overhead factor
            _CostRate *= IIf(_EmployeeTable.Rows(0).Item("OverHeadFactor") Is DBNull.Value, 1, _EmployeeTable.Rows(0).Item("OverHeadFactor"))
        End If
    End Sub

    ''' <summary>
    ''' Runs the rate selection and also copies the resulting rates into the ByRef arguments; the
    ''' parameterless overload repeats the same logic and must be changed in step with this one.
    ''' </summary>
    Public Sub GetRates(ByRef BillRate As Double, ByRef CostRate As Double)
        Dim str_FSIDToUse As String = String.Empty
        Dim dou_AmountToCombine As Double = 0

        dou_AmountToCombine = IIf(IsDBNull(_ProjectTable.Rows(0).Item("calc_RetainerPaid")), 0, _ProjectTable.Rows(0).Item("calc_RetainerPaid")) _
            - IIf(IsDBNull(_ProjectTable.Rows(0).Item("ProjectRetainApply")), 0, _ProjectTable.Rows(0).Item("ProjectRetainApply"))

        ' Null fee schedule columns become empty strings, so the checks below treat null and blank
        ' alike.
        _FSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID")), String.Empty, _ProjectTable.Rows(0).Item("FSID"))
        _DFSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID2")), String.Empty, _ProjectTable.Rows(0).Item("FSID2"))
        ' Whenever FSID2 is set, the choice is delegated to gf_GetCorrectFSID, which re-reads the
        ' project; with neither ID set, str_FSIDToUse stays empty and no fee schedule is tried.
        If Not _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            str_FSIDToUse = gf_GetCorrectFSID(_ProjectTable.Rows(0).Item("ProjectID"))
        ElseIf Not _FSID.Equals(String.Empty) And _DFSID.Equals(String.Empty) Then
            str_FSIDToUse = _FSID
        ElseIf _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            str_FSIDToUse = gf_GetCorrectFSID(_ProjectTable.Rows(0).Item("ProjectID"))
        End If

        If str_FSIDToUse.Length > 0 Then
            ' Fee schedule rates take precedence; the activity or employee rates are used only
            ' when no detail row matched.
            If Not GetRatesFromFeeSchedule(str_FSIDToUse) Then
                If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                    GetRatesFromActivityTable()
                Else
                    GetRatesFromEmployeeTable()
                End If
            End If
        Else
            If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                GetRatesFromActivityTable()
            Else
                GetRatesFromEmployeeTable()
            End If
        End If

        ' The classification check runs after pricing, using the project and employee IDs captured
        ' by the table setters.
        _Classification = gf_Classification_priority_Chk(_Classification, _ProjectID, _EmployeeID, _connection)

        ' The ByRef arguments receive the final field values, which may include values from an
        ' earlier call if this call assigned neither rate.
        BillRate = _BillRate
        CostRate = _CostRate

    End Sub

    ''' <summary>
    ''' Chooses between a project's primary and secondary fee schedule: FSID2 is returned once the
    ''' project's delay trigger is met, otherwise FSID.
    ''' </summary>
    Public Function gf_GetCorrectFSID(ByVal pProjectID As String) As String
        Dim lds_Project As DataTable
        Dim lst_SQL As String = ""
        Dim lst_FSID As String
        Dim lst_FS2ID As String
        Dim lst_Answer As String = ""

        Dim lst_DelayFSTriggerValue As Decimal
        Dim lst_ProjectBillSchedRecurrAmt As Decimal

        Dim li_DelayFSTriggerType As Short
        Dim lst_ProjectBillSchedFreq As String

        Dim lst_ProjectConType As String

        lst_SQL = "SELECT FSID, FSID2 FROm Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"

        ' A non-Nothing result is read at Rows(0), so the project must exist; an empty table would
        ' throw there.
        lds_Project = gf_GetDataTable(lst_SQL, cnGlobal)

        If Not lds_Project Is Nothing Then
            lst_FSID = lds_Project.Rows(0).Item("FSID") & ""
            lst_FS2ID = lds_Project.Rows(0).Item("FSID2") & ""
            ' With neither ID set, an empty string is returned and GetRates prices without a fee
            ' schedule.
            If lst_FSID = "" And lst_FS2ID = "" Then
                Return String.Empty
            ElseIf lst_FS2ID <> "" Then
                lst_SQL = "SELECT DelayFSTriggerType, DelayFSTriggerValue,ProjectBillSchedFreq,ProjectBillSchedRecurrAmt,ProjectConType "
                lst_SQL &= "FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
                Dim lds_2ndFS As DataTable
                lds_2ndFS = gf_GetDataTable(lst_SQL, cnGlobal)
                If Not lds_2ndFS Is Nothing Then
                    lst_ProjectBillSchedFreq = lds_2ndFS.Rows(0).Item("ProjectBillSchedFreq") & ""

                    lst_ProjectConType = lds_2ndFS.Rows(0).Item("ProjectConType") & ""

                    If Not IsDBNull(lds_2ndFS.Rows(0).Item("ProjectBillSchedRecurrAmt")) Then
                        lst_ProjectBillSchedRecurrAmt = lds_2ndFS.Rows(0).Item("ProjectBillSchedRecurrAmt")
                    Else
                        lst_ProjectBillSchedRecurrAmt = 0
                    End If

                    If Not IsDBNull(lds_2ndFS.Rows(0).Item("DelayFSTriggerType")) Then
                        li_DelayFSTriggerType = lds_2ndFS.Rows(0).Item("DelayFSTriggerType")
                    Else
                        li_DelayFSTriggerType = 0
                    End If


                    ' A null trigger value defaults to the recurring billing amount when the
                    ' trigger type is 0, and to 0 otherwise.
                    If Not IsDBNull(lds_2ndFS.Rows(0).Item("DelayFSTriggerValue")) Then
                        lst_DelayFSTriggerValue = lds_2ndFS.Rows(0).Item("DelayFSTriggerValue")
                    ElseIf li_DelayFSTriggerType = 0 Then
                        lst_DelayFSTriggerValue = lst_ProjectBillSchedRecurrAmt
                    Else
                        lst_DelayFSTriggerValue = 0
                    End If

                    ' A zero recurring amount takes the trigger value; for example an amount of 0
                    ' and a trigger value of 5000 make the threshold 5000.
                    If lst_ProjectBillSchedRecurrAmt = 0 And lst_DelayFSTriggerValue > 0 Then
                        lst_ProjectBillSchedRecurrAmt = lst_DelayFSTriggerValue
                    End If

                    Select Case li_DelayFSTriggerType
                        Case 1 '$ Spent On WIP
                            lst_SQL = "SELECT SUM(TEHours*TEBillRate) FROM TimeEntry "
                            lst_SQL &= "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                            lst_SQL &= "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"

                            ' Sums billable hours times bill rate over entries with TEBill = -1
                            ' and a status of 'N', null or empty; for example a sum of 5200
                            ' against a recurring amount of 5000 selects FSID2.
                            lst_Answer = gf_ExecuteQueryScalar(lst_SQL, _connection)

                            If lst_Answer <> "" Then
                                If CDbl(lst_Answer) >= CDbl(lst_ProjectBillSchedRecurrAmt) Then
                                    lst_Answer = lst_FS2ID
                                Else
                                    lst_Answer = lst_FSID
                                End If
                            Else
                                ' No matching entries give an empty scalar result, which keeps the
                                ' primary schedule.
                                lst_Answer = lst_FSID
                            End If
                        Case 2 'Change on Hours
                            lst_SQL = "SELECT SUM(TEHours) FROM TimeEntry "
                            lst_SQL &= "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                            lst_SQL &= "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"

                            ' Compares the hours total with the trigger value; for example 40
                            ' hours against a trigger of 40 selects FSID2, since the test is
                            ' "greater than or equal to".
                            lst_Answer = gf_ExecuteQueryScalar(lst_SQL, _connection)

                            If lst_Answer <> "" Then
                                If CDbl(lst_Answer) >= CDbl(lst_DelayFSTriggerValue) Then
                                    lst_Answer = lst_FS2ID
                                Else
                                    lst_Answer = lst_FSID
                                End If
                            Else
                                lst_Answer = lst_FSID
                            End If
                        Case 3 '$ Spent On WIP
                            lst_SQL = "SELECT SUM(TEHours*TEBillRate) FROM TimeEntry "
                            lst_SQL &= "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                            lst_SQL &= "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"

                            ' Uses the same dollar sum as case 1, but compares it with
                            ' DelayFSTriggerValue instead of the recurring amount.
                            lst_Answer = gf_ExecuteQueryScalar(lst_SQL, _connection)

                            If lst_Answer <> "" Then
                                If CDbl(lst_Answer) >= CDbl(lst_DelayFSTriggerValue) Then
                                    lst_Answer = lst_FS2ID
                                Else
                                    lst_Answer = lst_FSID
                                End If
                            Else
                                lst_Answer = lst_FSID
                            End If
                        Case Else 'based on retainer
                            ' For trigger type 0 and any unlisted type, a retainer balance of zero
                            ' or less selects FSID2. If only FSID2 is set, the other outcome
                            ' returns an empty FSID, so GetRates skips the fee schedule.
                            If gp_CheckRetainer(pProjectID) <= 0 Then 'retainer has been depleted
                                lst_Answer = lst_FS2ID
                            Else
                                lst_Answer = lst_FSID
                            End If
                    End Select
                    lds_Project = Nothing
                Else
                    ' When the trigger columns cannot be read, the primary schedule is used.
                    lst_Answer = lst_FSID
                End If

                lds_2ndFS = Nothing

                Return lst_Answer
            Else
                Return lst_FSID
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Performs the same selection as the ByRef overload, but leaves the results only in BillRate,
    ''' CostRate, Memo and Classification for the caller to read.
    ''' </summary>
    Public Sub GetRates()
        Dim str_FSIDToUse As String = String.Empty
        Dim dou_AmountToCombine As Double = 0

        dou_AmountToCombine = IIf(IsDBNull(_ProjectTable.Rows(0).Item("calc_RetainerPaid")), 0, _ProjectTable.Rows(0).Item("calc_RetainerPaid")) _
            - IIf(IsDBNull(_ProjectTable.Rows(0).Item("ProjectRetainApply")), 0, _ProjectTable.Rows(0).Item("ProjectRetainApply"))

        _FSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID")), String.Empty, _ProjectTable.Rows(0).Item("FSID"))
        _DFSID = IIf(IsDBNull(_ProjectTable.Rows(0).Item("FSID2")), String.Empty, _ProjectTable.Rows(0).Item("FSID2"))
        If Not _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            str_FSIDToUse = gf_GetCorrectFSID(_ProjectTable.Rows(0).Item("ProjectID"))
        ElseIf Not _FSID.Equals(String.Empty) And _DFSID.Equals(String.Empty) Then
            str_FSIDToUse = _FSID
        ElseIf _FSID.Equals(String.Empty) And Not _DFSID.Equals(String.Empty) Then
            str_FSIDToUse = gf_GetCorrectFSID(_ProjectTable.Rows(0).Item("ProjectID"))
        End If

        If str_FSIDToUse.Length > 0 Then
            If Not GetRatesFromFeeSchedule(str_FSIDToUse) Then
                If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                    GetRatesFromActivityTable()
                Else
                    GetRatesFromEmployeeTable()
                End If
            End If
        Else
            If _ProjectTable.Rows(0).Item("ACRateSwitch") = -1 Then
                GetRatesFromActivityTable()
            Else
                GetRatesFromEmployeeTable()
            End If
        End If

        _Classification = gf_Classification_priority_Chk(_Classification, _ProjectID, _EmployeeID, _connection)

    End Sub

End Class
End Namespace
