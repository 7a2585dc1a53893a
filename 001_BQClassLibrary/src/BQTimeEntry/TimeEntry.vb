' Records, edits, loads and deletes TimeEntry rows one entry at a time. For some project contract
' types it also keeps the matching Project row's running cost and billing totals in step. Callers
' fill the instance through its properties, normally assigning ProjectTable, ActivityTable and
' EmployeeTable first because the insert, update and contract checks read their row 0. They then
' call InsertTimeEntry, UpdateTimeEntry, GetTimeEntryDetails or DeleteTimeEntry. An insert runs a
' contract-amount check, a control-hours check, a rate lookup through RatesForTimeEntry and an
' overtime/comp-time calculation through CalculateCompTimeOverTime, then saves one or two rows
' through SaveRecord. Results come back as Boolean returns plus ErrorMessage, ReturnMessage and
' InsertedGUIDArray.
#Region "Imports"

Imports System.Data.OleDb
Imports System.Web
Imports System.Web.HttpServerUtility
Imports BQClassLibrary.BQTimeEntry.EmployeeProjectData
Imports BQClassLibrary.BQTimeEntry.CalculateCompTimeOverTime
Imports BQClassLibrary.BQTimeEntry.RatesForTimeEntry
Imports BQClassLibrary.BQTimeEntry.GeneralTimeEntry
Imports System.Data.SqlClient

#End Region

Namespace BQTimeEntry
Public Class TimeEntry

#Region "Member Variables"

    ''' <summary>
    ''' Holds the entry's GUID as text. SaveRecord replaces it with the GUID of the row it writes,
    ''' and the SQL built in this class wraps it in braces.
    ''' </summary>
    Private _TEID As String = String.Empty
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _ActivityID As String = String.Empty
    Private _TEDescription As String = String.Empty
    Private _IncomeAccountID As String = String.Empty
    Private _ExpenseAccountID As String = String.Empty
    Private _TEDate As Date = New Date
    ''' <summary>
    ''' -1 marks a billable entry and 0 a non-billable one. The contract sums filter on TEBill=-1.
    ''' Comparing this field with True, or assigning False to it, works because VB converts True to
    ''' -1 and False to 0.
    ''' </summary>
    Private _TEBill As Integer = -1
    Private _TEBillRate As Double = 0.0
    Private _TEBillStatus As String = String.Empty
    Private _TEMemo As String = String.Empty
    Private _Classification As String = String.Empty
    Private _TransactionID As String = String.Empty
    Private _TECostRate As Double = 0.0
    ''' <summary>
    ''' -1 marks extra work. UpdateProjectTable books such entries into the Extra cost and bill
    ''' totals, and only entries with 0 count toward the contract amount.
    ''' </summary>
    Private _TEXtraWork As Integer = 0
    ''' <summary>
    ''' Hours split off by UpdateProjectTable when a billable entry would run past the contract
    ''' amount. InsertTimeEntry reads it after that call to decide whether to save a second,
    ''' non-billable row.
    ''' </summary>
    Private _ExtraHours As Double = 0.0
    Private _TransNumOld As Integer = 0
    Private _ProjectName As String
    Private _TEOT As Integer = 0
    ''' <summary>
    ''' -1 when _TEMemo is non-empty and 0 otherwise. The Memo setter, InsertTimeEntry and
    ''' UpdateTimeEntry each recompute it, so the stored flag follows the memo text.
    ''' </summary>
    Private _TEMemoExists As Integer = 0
    Private _TEFlag1 As Integer = 0
    Private _TEFlag2 As Integer = 0
    Private _TEFlag3 As Integer = 0
    Private _TEPosted As Integer = 0
    Private _TETax1 As Double = 0.0
    Private _TETax2 As Double = 0.0
    Private _TETax3 As Double = 0.0
    ''' <summary>
    ''' Starts at -1. InsertTimeEntry sets it to 0 when the project has NoTax set or all three tax
    ''' rates end up zero.
    ''' </summary>
    Private _TETaxFlag As Integer = -1
    ''' <summary>
    ''' 99 means not set: SaveRecord and UpdateTimeEntry write the ShowMemoOnInvoice and
    ''' ShowMemoOnJournal columns only when the field differs from 99, otherwise the column default
    ''' applies. Because 99 is nonzero, the journal-memo checks treat an unset _ShowMemoOnJournal as
    ''' on.
    ''' </summary>
    Private _ShowMemoOnInvoice As Integer = 99
    Private _ShowMemoOnJournal As Integer = 99
    Private _VendorBillID As String = String.Empty

    Private _aHours As Double = 0.0
    Private _TEHours As Double = 0.0
    Private _isSub As Integer = 0
    ''' <summary>
    ''' Integer slot values that GetTimeSlotValue derives from the Date fields _sstartTime and
    ''' _sstopTime. These, not the Dates, are what the StartTime and StopTime columns receive.
    ''' </summary>
    Private _StartTime As Integer = 0
    Private _StopTime As Integer = 0
    Private _TECompTime As Integer = 0
    Private _LastUpdated As Date = New Date
    Private _ApprovedBy As String = String.Empty

    Private _QBLinkID As String = String.Empty
    Private _ApprovalStatus As Integer = 0
    ''' <summary>
    ''' Written unchanged into the WUD column of every row SaveRecord inserts.
    ''' </summary>
    Private _WUD As Double = 1
    Private _SBALinkID As String = String.Empty
    Private _PTLinkID As String = String.Empty

    Private _MYOBLinkID As Integer

    Private _Connection As SqlConnection = Nothing
    ''' <summary>
    ''' Chooses the TEID literal syntax in UpdateTimeEntry and in the DeleteTimeEntry overload that
    ''' takes an id. Most other SQL text in the class branches on the global gs_DataProvider
    ''' instead, and the two settings are read independently.
    ''' </summary>
    Private _databaseType As DataBaseType = DataBaseType.MSAccess
    ''' <summary>
    ''' GetTEDataTableSchema replaces _da_TE and _cb_TE together. _cb_TE derives the insert and
    ''' update commands that _da_TE.Update uses from the adapter's SELECT, so Update sends changes
    ''' to the TimeEntry table named there.
    ''' </summary>
    Private _ds_TE As DataSet = Nothing
    Private _dt_TE As DataTable = Nothing
    Private _da_TE As SqlDataAdapter = Nothing
    Private _cb_TE As SqlCommandBuilder = Nothing
    Private _ProjectTable As DataTable = Nothing
    Private _ActivityTable As DataTable = Nothing
    Private _EmployeeTable As DataTable = Nothing
    Private _ErrorMessage As String = String.Empty
    Private _ReturnMessage As String = String.Empty

    Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    Private _GeneralTEFunction As GeneralTimeEntry = Nothing
    Private _sstartTime As Date = Now
    Private _sstopTime As Date = Now
    ''' <summary>
    ''' Hour increment passed to RedoHours when TEHours and aHours are stored, and passed as text to
    ''' GetTimeSlotValue. The default is 0.25.
    ''' </summary>
    Private _minTimeIncr As Double = 0.25
    Private _allowOTEntry As Boolean = True
    Private _calCompTimeOtime As CalculateCompTimeOverTime = Nothing
    Private _objCorrectrates As RatesForTimeEntry = Nothing
    Private _objEmpProjData As EmployeeProjectData = Nothing
    Private _TEOther1 As String = String.Empty
    ''' <summary>
    ''' Passed as the third argument to GetTimeSlotValue, alongside _minTimeIncr.
    ''' </summary>
    Private _SSTimeIncr As String = "15"
    ''' <summary>
    ''' UpdateProjectTable sets this when a stop-at-limit project would go over budget.
    ''' InsertTimeEntry checks it, saves nothing and resets it to False.
    ''' </summary>
    Private _IsContractAmountExceeding As Boolean = False
    ''' <summary>
    ''' Comma-separated TEIDs of the rows saved by the last InsertTimeEntry call, for example two
    ''' ids when the entry was split. It is cleared at the start of each insert.
    ''' </summary>
    Private _InsertedGUIDArray As String = String.Empty
    Private _Other1 As String = String.Empty
    Private _Other2 As String = String.Empty
    Private _Other3 As String = String.Empty
    Private _CreatedOn As DateTime = New Date
    Private _EvaluateTEBillableOnly As Boolean = False
    Private _ApplyTimeIncrToBHrsOnly As Boolean = False
    ''' <summary>
    ''' Defaults to 12. Only values above 12 make the save, update and load paths touch
    ''' IncomeAccountID and ExpenseAccountID.
    ''' </summary>
    Private _WebSuiteVersion As Integer = 12

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Builds every helper on the same connection, then loads an empty TimeEntry schema. The 1=2
    ''' filter returns no rows, so _dt_TE gets only the columns SaveRecord needs for NewRow. Fill
    ''' runs here, so the connection must already be able to reach the database.
    ''' </summary>
    Public Sub New(ByVal Connection As SqlConnection, ByVal DatabaseType As DataBaseType)
        _Connection = Connection
        _databaseType = DatabaseType
        _ds_TE = New DataSet()
        _dt_TE = New DataTable()
        _GeneralTEFunction = New GeneralTimeEntry(Connection)
        _calCompTimeOtime = New CalculateCompTimeOverTime(Connection, DatabaseType)
        _objCorrectrates = New RatesForTimeEntry(Connection)
        _objEmpProjData = New EmployeeProjectData(Connection, DatabaseType)

        'get table schema at the time of instantiating the class.
        GetTEDataTableSchema("Select * from TimeEntry where 1=2")
    End Sub


    ''' <summary>
    ''' Same setup as the other constructor, then records the version that gates the account-ID
    ''' columns.
    ''' </summary>
    Public Sub New(ByVal Connection As SqlConnection, ByVal DatabaseType As DataBaseType, ByVal WebSuiteVersion As Integer)
        Me.New(Connection, DatabaseType)
        _WebSuiteVersion = WebSuiteVersion
    End Sub
#End Region

#Region "Public Properties"
    Public WriteOnly Property ApplyTimeIncrToBHrsOnly() As Boolean
        Set(ByVal value As Boolean)
            _ApplyTimeIncrToBHrsOnly = value
        End Set
    End Property

    Public WriteOnly Property MinimumTimeIncrement() As Double
        Set(ByVal value As Double)
            _minTimeIncr = value
        End Set
    End Property

    Public WriteOnly Property AllowOverTime() As Boolean
        Set(ByVal value As Boolean)
            _allowOTEntry = value
        End Set
    End Property

    Public Property SSTimeIncr() As String
        Get
            Return _SSTimeIncr
        End Get
        Set(ByVal value As String)
            _SSTimeIncr = value
        End Set
    End Property

    Public Property StartTime() As Date
        Get
            Return _sstartTime
        End Get
        Set(ByVal value As Date)
            _sstartTime = value
        End Set
    End Property

    Public Property StopTime() As Date
        Get
            Return _sstopTime
        End Get
        Set(ByVal value As Date)
            _sstopTime = value
        End Set
    End Property

    Public Property ProjectTable() As DataTable
        Get
            Return _ProjectTable
        End Get
        Set(ByVal value As DataTable)
            _ProjectTable = value
            ' Row 0 of the assigned table supplies ProjectID and ProjectName, so assigning an
            ' empty table throws. The contract, tax, approval and rule checks elsewhere in the
            ' class also read this row 0.
            _ProjectID = _ProjectTable.Rows(0)("ProjectID")
            _ProjectName = _ProjectTable.Rows(0)("ProjectName")
        End Set
    End Property

    Public Property ActivityTable() As DataTable
        Get
            Return _ActivityTable
        End Get
        Set(ByVal value As DataTable)
            ' An empty activity table is ignored, leaving the previous table and ActivityID in
            ' place.
            If (value.Rows.Count > 0) Then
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
            _EmployeeTable = value
            ' Row 0 supplies EmployeeID. InsertTimeEntry later reads AutoApproveTime from the same
            ' row.
            _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID")
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _TEDescription
        End Get
        Set(ByVal Value As String)
            _TEDescription = Value
        End Set
    End Property

    Public Property IncomeAccountID() As String
        Get
            ' VB names are case-insensitive, so _incomeAccountID here and _expenseAccountID
            ' elsewhere are the fields declared as _IncomeAccountID and _ExpenseAccountID.
            Return _incomeAccountID
        End Get
        Set(ByVal Value As String)
            _incomeAccountID = Value
        End Set
    End Property

    Public Property ExpenseAccountID() As String
        Get
            Return _ExpenseAccountID
        End Get
        Set(ByVal Value As String)
            _ExpenseAccountID = Value
        End Set
    End Property

    Public Property TEOther1() As String
        Get
            Return _TEOther1
        End Get
        Set(ByVal value As String)
            _TEOther1 = value
        End Set
    End Property

    Public Property TEID() As String
        Get
            Return _TEID
        End Get
        Set(ByVal Value As String)
            _TEID = Value
        End Set
    End Property

    Public Property EmployeeID() As String
        Get
            Return _EmployeeID
        End Get
        Set(ByVal Value As String)
            _EmployeeID = Value
        End Set
    End Property

    Public Property ProjectID() As String
        Get
            Return _ProjectID
        End Get
        Set(ByVal Value As String)
            _ProjectID = Value
        End Set
    End Property

    Public Property ActivityID() As String
        Get
            Return _ActivityID
        End Get
        Set(ByVal Value As String)
            _ActivityID = Value
        End Set
    End Property

    Public ReadOnly Property ProjectName() As String
        Get
            Return _ProjectName
        End Get
    End Property

    Public Property TEDate() As Date
        Get
            Return _TEDate
        End Get
        Set(ByVal Value As Date)
            _TEDate = Value
        End Set
    End Property

    Public Property Billable() As Integer
        Get
            Return _TEBill
        End Get
        Set(ByVal Value As Integer)
            _TEBill = Value
        End Set
    End Property

    Public Property BillRate() As Double
        Get
            Return _TEBillRate
        End Get
        Set(ByVal Value As Double)
            _TEBillRate = Value
        End Set
    End Property

    Public Property CostRate() As Double
        Get
            Return _TECostRate
        End Get
        Set(ByVal Value As Double)
            _TECostRate = Value
        End Set
    End Property

    Public Property BillStatus() As String
        Get
            Return _TEBillStatus
        End Get
        Set(ByVal Value As String)
            _TEBillStatus = Value
        End Set
    End Property

    Public Property Memo() As String
        Get
            Return _TEMemo
        End Get
        Set(ByVal Value As String)
            _TEMemo = Value
            If _TEMemo.Length > 0 Then
                _TEMemoExists = -1
            Else
                _TEMemoExists = 0
            End If
        End Set
    End Property

    Public Property ExtraWork() As Integer
        Get
            Return _TEXtraWork
        End Get
        Set(ByVal Value As Integer)
            _TEXtraWork = Value
        End Set
    End Property

    Public Property IsOverTime() As Boolean
        Get
            ' Stored as an Integer: True becomes -1 and False becomes 0, and any nonzero _TEOT
            ' reads back as True.
            Return CType(_TEOT, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            _TEOT = CType(Value, Integer)
        End Set
    End Property

    Public Property Flag1() As Integer
        Get
            Return _TEFlag1
        End Get
        Set(ByVal Value As Integer)
            _TEFlag1 = Value
        End Set
    End Property

    Public Property Flag2() As Integer
        Get
            Return _TEFlag2
        End Get
        Set(ByVal Value As Integer)
            _TEFlag2 = Value
        End Set
    End Property

    Public Property Flag3() As Integer
        Get
            Return _TEFlag3
        End Get
        Set(ByVal Value As Integer)
            _TEFlag3 = Value
        End Set
    End Property

    Public Property IsApproved() As Integer
        Get
            Return _TEPosted
        End Get
        Set(ByVal Value As Integer)
            _TEPosted = Value
        End Set
    End Property

    Public Property ApprovedBy() As String
        Get
            Return _ApprovedBy
        End Get
        Set(ByVal Value As String)
            _ApprovedBy = Value
        End Set
    End Property

    Public Property ApprovalStatus() As Integer
        Get
            Return _ApprovalStatus
        End Get
        Set(ByVal Value As Integer)
            _ApprovalStatus = Value
        End Set
    End Property

    Public Property Tax1() As Double
        Get
            Return _TETax1
        End Get
        Set(ByVal Value As Double)
            _TETax1 = Value
        End Set
    End Property

    Public Property Tax2() As Double
        Get
            Return _TETax2
        End Get
        Set(ByVal Value As Double)
            _TETax2 = Value
        End Set
    End Property

    Public Property Tax3() As Double
        Get
            Return _TETax3
        End Get
        Set(ByVal Value As Double)
            _TETax3 = Value
        End Set
    End Property

    Public Property ShowMemoOnInvoice() As Boolean
        Get
            ' While the field still holds its 99 default this getter returns True, because any
            ' nonzero Integer converts to True.
            Return CType(_ShowMemoOnInvoice, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            _ShowMemoOnInvoice = CType(Value, Integer)
        End Set
    End Property

    Public Property ShowMemoOnJournal() As Boolean
        Get
            Return CType(_ShowMemoOnJournal, Boolean)
        End Get
        Set(ByVal Value As Boolean)
            _ShowMemoOnJournal = CType(Value, Integer)
        End Set
    End Property

    Public Property VendorBillID() As String
        Get
            Return _VendorBillID
        End Get
        Set(ByVal Value As String)
            _VendorBillID = Value
        End Set
    End Property

    Public Property Other1() As String
        Get
            Return _Other1
        End Get
        Set(ByVal Value As String)
            _Other1 = Value
        End Set
    End Property

    Public Property Other2() As String
        Get
            Return _Other2
        End Get
        Set(ByVal Value As String)
            _Other2 = Value
        End Set
    End Property

    Public Property Other3() As String
        Get
            Return _Other3
        End Get
        Set(ByVal Value As String)
            _Other3 = Value
        End Set
    End Property

    Public Property CreatedOn() As DateTime
        Get
            Return _CreatedOn
        End Get
        Set(ByVal value As DateTime)
            _CreatedOn = value
        End Set
    End Property

    Public Property EvaluateTEBillableOnly() As String
        Get
            ' The Boolean field is exposed as String, so VB converts on both sides. The getter
            ' returns "True" or "False", and the setter needs text that VB can read as a Boolean.
            Return _EvaluateTEBillableOnly
        End Get
        Set(ByVal value As String)
            _EvaluateTEBillableOnly = value
        End Set
    End Property
    Public Property aHours() As Double
        Get
            Return _aHours
        End Get
        Set(ByVal Value As Double)
            _aHours = Value
        End Set
    End Property

    Public Property TEHours() As Double
        Get
            Return _TEHours
        End Get
        Set(ByVal Value As Double)
            _TEHours = Value
        End Set
    End Property

    Public Property IsSub() As Integer
        Get
            Return _isSub
        End Get
        Set(ByVal Value As Integer)
            _isSub = Value
        End Set
    End Property

    Public Property IsCompTime() As Integer
        Get
            Return _TECompTime
        End Get
        Set(ByVal Value As Integer)
            _TECompTime = Value
        End Set
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
    End Property

    Public ReadOnly Property ReturnMessage() As String
        Get
            Return _ReturnMessage
        End Get
    End Property

    Public WriteOnly Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
        Set(ByVal value As Boolean)
            _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
        End Set
    End Property
    Public WriteOnly Property GeneralTimeEntry() As GeneralTimeEntry
        Set(ByVal value As GeneralTimeEntry)
            _GeneralTEFunction = value
        End Set
    End Property

    Public Property ComputeCompTime() As CalculateCompTimeOverTime
        Get
            Return _calCompTimeOtime
        End Get
        Set(ByVal value As CalculateCompTimeOverTime)
            _calCompTimeOtime = value
        End Set
    End Property

    Public Property GetCorrectRates() As RatesForTimeEntry
        Get
            Return _objCorrectrates
        End Get
        Set(ByVal value As RatesForTimeEntry)
            _objCorrectrates = value
        End Set
    End Property

    Public Property InsertedGUIDArray() As String
        Get
            Return _InsertedGUIDArray
        End Get
        Set(ByVal value As String)
            _InsertedGUIDArray = value
        End Set
    End Property
#End Region


#Region "Private Functions"

    ''' <summary>
    '''  it gets time entry data table schema at the time of instantiating the class.
    ''' </summary>
    ''' <param name="sql"></param>
    ''' <remarks></remarks>
    Private Sub GetTEDataTableSchema(ByVal sql As String)
        ' Each call makes a new adapter and command builder for the given SELECT and fills _dt_TE
        ' with its result. Rows already in _dt_TE are not removed here, which is why
        ' UpdateTimeEntry clears the table before calling it.
        _da_TE = New SqlDataAdapter(sql, _Connection)
        _da_TE.Fill(_dt_TE)
        _cb_TE = New SqlCommandBuilder(_da_TE)
    End Sub

    ''' <summary>
    ''' Doubles single quotes so that a value can be placed inside a quoted SQL literal.
    ''' </summary>
    Private Function ff_SqlValue(ByVal ls_Value As String) As String
        ' Concatenating with an empty string turns Nothing into "", so a null input yields an
        ' empty literal. Example: it's becomes it''s.
        Return (ls_Value & "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns True when the entry must not be saved, with the reason in ReturnMessage. False lets
    ''' the caller continue, possibly after _TEBill was switched to non-billable. An exception puts
    ''' its text in ErrorMessage and falls through to VB's default result of False.
    ''' </summary>
    Private Function LockAtContractAmount() As Boolean
        Try
            Dim contractAmt As Double
            Dim totLaborBillWOExtraAmt As Double
            ' NULL project figures are read as 0.
            If Not IsDBNull(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra")) Then
                totLaborBillWOExtraAmt = CDbl(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra"))
            Else
                totLaborBillWOExtraAmt = 0.0
            End If

            Dim totNonReimbExpCost As Double
            If Not IsDBNull(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost")) Then
                totNonReimbExpCost = CDbl(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost"))
            Else
                totNonReimbExpCost = 0.0
            End If

            If Not IsDBNull(_ProjectTable.Rows(0)("ProjectConAmt")) Then
                contractAmt = CDbl(_ProjectTable.Rows(0)("ProjectConAmt"))
            Else
                contractAmt = 0.0
            End If

            'Check whether 'preventTEEL' rule is set ON, if yes than prevent recording the time entry
            If (_ProjectTable.Rows(0)("PreventTEEL") = -1) Then
                _ReturnMessage = "You cannot record entries, because Prevent TE/EL rule is set ON for the selected project."
                Return True
            End If

            ' A contract amount of 0 skips every over-budget check that follows.
            If contractAmt <> 0 Then
                Dim bafter As Double
                Dim bprior As Double

                'Call the procedure to calculate the amount spent
                gp_ContractAmountSpent(CType(_ProjectTable.Rows(0)("ProjectID"), String), _EvaluateTEBillableOnly, CBool(_ProjectTable.Rows(0)("ExpPartofContract")), bprior, bafter, _Connection)
                ' The amount in bprior after gp_ContractAmountSpent is corrected for this entry.
                ' Its current amount is added and the amount already stored under the same TEID is
                ' subtracted, so editing an entry does not count it twice. Example: 950 including
                ' a stored 50 for this TEID, plus a new amount of 80, gives 950 + 80 - 50 = 980.
                bprior = bprior + ff_ContractAmountSpentByCurrentEntry(CBool(_ProjectTable.Rows(0)("ExpPartofContract"))) - fp_OriginalAmount(CType(_ProjectTable.Rows(0)("ProjectID"), String), _EvaluateTEBillableOnly, _TEID)

                ' When over budget, StopatLimit -1 blocks the entry. StopatLimit 0 with SkipTEEVal
                ' 0 continues, and for contract types other than Hourly, Cost + Percentage and
                ' Cost + Fixed Fee it also turns a billable entry non-billable and sets a warning.
                ' StopatLimit 0 with SkipTEEVal -1 continues silently.
                If contractAmt < bprior Then
                    If (_ProjectTable.Rows(0)("StopatLimit") = -1) Then
                        _ReturnMessage = "Settings for this project prevent entries when over-budget."
                        Return True
                    ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = 0 Then
                        If (_ProjectTable.Rows(0)("ProjectConType") <> "Hourly" And _ProjectTable.Rows(0)("ProjectConType") <> "Cost + Percentage" And _ProjectTable.Rows(0)("ProjectConType") <> "Cost + Fixed Fee") Then
                            If (_TEBill = -1) Then _TEBill = 0
                            _ReturnMessage = "You have exceeded the contract amount. Hours will be adjusted to fit within the contract amount. If applicable a Non-Billable time entry will be added for the remaining time."
                        End If
                        Return False
                    ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = -1 Then
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            _ErrorMessage = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns the tax-inclusive amount already stored for ls_CurTEID on the project: TEHours ×
    ''' TEBillRate × (1 + (TETax1+TETax2+TETax3)/100). Only non-extra-work rows count, and when
    ''' lb_EvaluateTEBillableOnly is True only billable ones do. Example: 8 hours at 100 with taxes
    ''' 5, 3 and 0 gives 800 + 64 = 864.
    ''' </summary>
    Public Function fp_OriginalAmount(ByVal ls_ProjectID As String, ByVal lb_EvaluateTEBillableOnly As Boolean, ByVal ls_CurTEID As String) As Double
        Dim ls_Sql As String
        Dim ls_Amount As String
        Dim ld_Amount As Double = 0


        If lb_EvaluateTEBillableOnly = False Then

            ls_Sql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
            ls_Sql = ls_Sql & " From TimeEntry Where TEXtraWork=0 AND ProjectID='" & ff_SqlValue(ls_ProjectID) & "'"
            ' The JET branch re-parses the id through New Guid, which throws a FormatException for
            ' an empty or malformed TEID. The other branch only places the id inside quoted
            ' braces.
            If gs_DataProvider = "JET" Then
                ls_Sql = ls_Sql & " AND TEID={guid {" & New Guid(ls_CurTEID).ToString() & "}};"

            Else
                ls_Sql = ls_Sql & " AND TEID='{" & ff_SqlValue(ls_CurTEID) & "}';"
            End If

            ls_Amount = gf_ExecuteQueryScalar(ls_Sql, _Connection)

            ' An empty scalar result leaves the amount at 0.
            If ls_Amount <> "" Then ld_Amount = CDbl(ls_Amount)

            Return ld_Amount
        Else

            ls_Sql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
            ls_Sql = ls_Sql & " From TimeEntry Where TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & ff_SqlValue(ls_ProjectID) & "'"
            If gs_DataProvider = "JET" Then
                ls_Sql = ls_Sql & " AND TEID={guid {" & New Guid(ls_CurTEID).ToString() & "}};"
            Else
                ls_Sql = ls_Sql & " AND TEID='{" & ff_SqlValue(ls_CurTEID) & "}';"
            End If

            ls_Amount = gf_ExecuteQueryScalar(ls_Sql, _Connection)

            If ls_Amount <> "" Then ld_Amount = CDbl(ls_Amount)

            Return ld_Amount

        End If

    End Function

    ''' <summary>
    ''' Uses the same tax-inclusive formula that fp_OriginalAmount applies to stored rows, so the
    ''' two cancel out when an entry is saved unchanged. Extra-work entries contribute 0, and when
    ''' _EvaluateTEBillableOnly is True so do non-billable ones. Both branches on
    ''' lb_ExpPartOfContractAmt compute the same amount, so that flag does not change the result.
    ''' </summary>
    Private Function ff_ContractAmountSpentByCurrentEntry(ByVal lb_ExpPartOfContractAmt As Boolean) As Double
        Dim ld_CurEntryAmt As Double = 0
        If lb_ExpPartOfContractAmt = False Then
            If _EvaluateTEBillableOnly = False Then
                If _TEXtraWork = 0 Then
                    Try
                        ld_CurEntryAmt = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                    Catch ex As Exception

                    End Try
                End If
            Else
                If _TEXtraWork = 0 And _TEBill = -1 Then
                    Try
                        ld_CurEntryAmt = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Else
            If _EvaluateTEBillableOnly = False Then
                If _TEXtraWork = 0 Then
                    Try
                        ld_CurEntryAmt = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                    Catch ex As Exception

                    End Try
                End If
            Else
                If _TEXtraWork = 0 And _TEBill = -1 Then
                    Try
                        ld_CurEntryAmt = _TEHours * _TEBillRate + _TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100)
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If
        Return ld_CurEntryAmt

    End Function

#End Region

    ''' <summary>
    ''' Inserts the current field values as one new TimeEntry row. If a memo is present and the
    ''' journal flag is nonzero, it also inserts a linked ProjectJournal row. A non-empty pGUID
    ''' becomes the TEID after a round trip through Guid, so a malformed value throws into the catch
    ''' and the method returns False. Otherwise a new GUID is generated.
    ''' </summary>
    Private Function SaveRecord(Optional ByVal pGUID As String = "") As Boolean


        Dim LsSql As String
        Dim lsGUID As String
        Dim lv_dtrnew As DataRow
        ' When AllowOverTime was set to False, an overtime entry is refused before anything is
        ' written and no message is set.
        If _allowOTEntry = False And _TEOT <> 0 Then Return False

        Try
            ' Rebuilds the adapter and command builder on a no-row SELECT, so the _da_TE.Update
            ' below inserts through freshly generated commands.
            GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE 1=2;")
            lv_dtrnew = _dt_TE.NewRow

            'Get new guid when pGUID is empty
            If pGUID <> "" Then
                _TEID = (New Guid(pGUID)).ToString
            Else
                _TEID = Guid.NewGuid.ToString
            End If

            lv_dtrnew("TEID") = _TEID
            lv_dtrnew("EmployeeID") = _EmployeeID
            lv_dtrnew("ProjectID") = _ProjectID
            lv_dtrnew("ActivityID") = _ActivityID

            ' Billed hours always pass through RedoHours with the minimum increment. Actual hours
            ' skip that step when ApplyTimeIncrToBHrsOnly is set.
            lv_dtrnew("TEHours") = RedoHours(_TEHours, CDec(_minTimeIncr))

            If _ApplyTimeIncrToBHrsOnly <> True Then
                lv_dtrnew("aHours") = RedoHours(_aHours, CDec(_minTimeIncr))
            Else
                lv_dtrnew("aHours") = _aHours
            End If

            If _TEDescription <> "" Then lv_dtrnew("TEDescription") = _TEDescription
            lv_dtrnew("TEDate") = _TEDate
            lv_dtrnew("TEBill") = _TEBill
            lv_dtrnew("TEBillRate") = _TEBillRate
            ' An unset bill status is stored as N, and N is also written back to the field.
            If _TEBillStatus = "" Then _TEBillStatus = "N"
            lv_dtrnew("TEBillStatus") = _TEBillStatus
            If _TEMemo <> "" Then
                lv_dtrnew("TEMemo") = _TEMemo

                ' LsSql stays Nothing when this block is skipped, and VB compares Nothing as equal
                ' to "", so the later execute step runs only if the text was built here. That step
                ' runs after the TimeEntry row is saved, with LinkID set to the row's TEID.
                If _ShowMemoOnJournal Then

                    lsGUID = Guid.NewGuid.ToString()
                    LsSql = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType," _
                        & "LinkID,LastUpdated) VALUES("

                    ' Literal syntax follows gs_DataProvider. The GUID uses {guid {...}} only for
                    ' JET and a quoted '{...}' otherwise. The dates are quoted, with ISO text for
                    ' LastUpdated, only for SQL; other providers get #...# and gf_GetDecimalDate.
                    If UCase(gs_DataProvider) = "JET" Then
                        LsSql = LsSql & " {guid {" & lsGUID & "}},'"
                    Else
                        LsSql = LsSql & " '{" & lsGUID & "}','"
                    End If

                    LsSql = LsSql & ff_SqlValue(_ProjectID) & "',"

                    If UCase(gs_DataProvider) = "SQL" Then
                        LsSql = LsSql & "'" & MakeUSDATE(_TEDate) & "','"
                    Else
                        LsSql = LsSql & "#" & MakeUSDATE(_TEDate) & "#,'"
                    End If

                    LsSql = LsSql & ff_SqlValue(_EmployeeID) & "','"
                    LsSql = LsSql & ff_SqlValue(_TEMemo) & "',-1,7,'"
                    LsSql = LsSql & lv_dtrnew("TEID").ToString & "',"

                    If UCase(gs_DataProvider) = "SQL" Then
                        LsSql = LsSql & "'" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "')"
                    Else
                        LsSql = LsSql & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & ")"
                    End If
                End If
            End If
            lv_dtrnew("TECostRate") = _TECostRate
            lv_dtrnew("TEXtraWork") = _TEXtraWork
            If _ProjectName <> "" Then lv_dtrnew("ProjectName") = _ProjectName
            lv_dtrnew("TEOT") = _TEOT
            lv_dtrnew("TECompTime") = _TECompTime
            lv_dtrnew("TEMemoExists") = _TEMemoExists
            lv_dtrnew("TEFlag1") = _TEFlag1
            lv_dtrnew("TEFlag2") = _TEFlag2
            lv_dtrnew("TEFlag3") = _TEFlag3
            lv_dtrnew("TEPosted") = _TEPosted
            lv_dtrnew("TETax1") = _TETax1
            lv_dtrnew("TETax2") = _TETax2
            lv_dtrnew("TETax3") = _TETax3
            lv_dtrnew("TETaxFlag") = _TETaxFlag
            lv_dtrnew("IsSub") = _isSub
            lv_dtrnew("StartTime") = _StartTime
            lv_dtrnew("StopTime") = _StopTime
            ' Skipped while the field still holds 99, leaving the database default.
            If Me._ShowMemoOnInvoice <> 99 Then lv_dtrnew("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            If Me._ShowMemoOnJournal <> 99 Then lv_dtrnew("ShowMemoOnJournal") = _ShowMemoOnJournal
            ' VendorBillID is stored as a Guid value. A non-GUID string throws, and the whole save
            ' returns False.
            If _VendorBillID <> "" Then lv_dtrnew("VendorBillID") = New Guid(_VendorBillID)
            lv_dtrnew("Other1") = _Other1
            lv_dtrnew("Other2") = _Other2
            lv_dtrnew("Other3") = _Other3
            ' CreatedOn and LastUpdated are stamped with the current UTC time; the CreatedOn
            ' property is not used.
            lv_dtrnew("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' The account columns are written only for versions above 12. At 12 or below the row
            ' never references them.
            If _WebSuiteVersion > 12 Then
                If _incomeAccountID <> "" Then lv_dtrnew("IncomeAccountID") = _incomeAccountID
                If _expenseAccountID <> "" Then lv_dtrnew("ExpenseAccountID") = _expenseAccountID
            End If
            lv_dtrnew("WUD") = _WUD
            lv_dtrnew("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            If _ApprovedBy <> "" Then lv_dtrnew("ApprovedBy") = _ApprovedBy
            lv_dtrnew("ApprovalStatus") = _ApprovalStatus
            ' Empty Other1 to Other3 values are stored as NULL rather than as empty text.
            If lv_dtrnew("Other1") = ("") Then lv_dtrnew("Other1") = DBNull.Value
            If lv_dtrnew("Other2") = ("") Then lv_dtrnew("Other2") = DBNull.Value
            If lv_dtrnew("Other3") = ("") Then lv_dtrnew("Other3") = DBNull.Value
            lv_dtrnew("Classification") = _Classification
            ' Adding the row and calling Update sends one INSERT through the command builder. The
            ' journal insert comes after it, so a failed TimeEntry insert never leaves a journal
            ' row behind.
            _dt_TE.Rows.Add(lv_dtrnew)
            _da_TE.Update(_dt_TE)
            If LsSql <> "" Then gf_ExecuteQuery(LsSql, _Connection)

            ' Code for checking if the Time entry is approved or not. If entry is approved then we are about to send WorkFlow Email.
            Try
                ' Only a row saved with ApprovalStatus 2, which InsertTimeEntry sets for approved
                ' entries, is sent to gf_WriteToWorkFlow. The key list holds its date, employee,
                ' project, activity and actual hours. Any failure there is swallowed, and the save
                ' still reports success.
                If (lv_dtrnew("ApprovalStatus").ToString() = "2") Then

                    Dim strKeyValueList(4) As String
                    strKeyValueList(0) = lv_dtrnew("TEDate")
                    strKeyValueList(1) = lv_dtrnew("EmployeeID")
                    strKeyValueList(2) = lv_dtrnew("ProjectID")
                    strKeyValueList(3) = lv_dtrnew("ActivityID")
                    strKeyValueList(4) = lv_dtrnew("aHours")

                    Call gf_WriteToWorkFlow(lv_dtrnew("TEID").ToString(), _
                                            8, _
                                            2, _
                                            gs_UserID, _
                                            lv_dtrnew("EmployeeID") & "", _
                                            "", _
                                            "Billing and Payroll", _
                                            Nothing, _
                                            Nothing, _
                                            "", _
                                            True, _
                                            strKeyValueList, _
                                            Nothing)
                End If
            Catch ex As Exception

            End Try


            _ReturnMessage = "Data saved successfully."
            Return True

        Catch ex As Exception
            ' Any failure in the save ends here: ErrorMessage gets the prefixed exception text,
            ' and ReturnMessage is left as it was.
            _ErrorMessage = "Error:--- " & ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Adds lv_Time hours of this entry to the Project row's labor cost and billing totals. For a
    ''' billable, non-extra entry it may first trim the hours to what remains under the contract
    ''' amount. Projects of type Hourly, Marketing, Overhead, Recurring, Recurring + Expense, Cost +
    ''' Percentage or Cost + Fixed Fee are left untouched. The possibly reduced hours go back to
    ''' _TEHours and the cut-off part to _ExtraHours, and the result is True only when hours were
    ''' split off. Deletes pass negative hours with isDelete True.
    ''' </summary>
    Private Function UpdateProjectTable(ByVal lv_Time As Double, Optional ByVal isDelete As Boolean = False, Optional ByVal pBillRate As Double = 0.0, Optional ByVal pCostRate As Double = 0.0) As Boolean
        ' Function that updates the project table for the costs and such

        ' Variables for project table update
        Dim cbProj As SqlCommandBuilder
        Dim daProj As SqlDataAdapter
        Dim dsProj As DataSet
        Dim drProj() As DataRow
        Dim lb_Check As Boolean
        Dim ll_ExtraHours As Double
        Dim lv_ProjectType As String = "0.0"
        Dim lv_TotalExtraLaborBillAmt As String = "0.0"
        Dim lv_TotalBillAmt As String = "0.0"
        Dim lv_TotalExpBillAmt As String = "0.0"
        Dim lv_TotalExpCostAmt As String = "0.0"
        Dim lv_ProjectCost As String = "0.0"


        Dim lv_ProjectConAmt As String = "0.0"
        Dim lv_TotalExpCost As String = String.Empty
        Dim lv_TotalCost As String = String.Empty
        Dim lv_TotalExtraCost As String = String.Empty
        Dim lv_TotalTotalCost As String = String.Empty
        Dim lv_TotalBill As String = String.Empty
        Dim lv_TotalExtraBill As String = String.Empty
        Dim lv_TotalTotalBill As String = String.Empty
        Dim lv_TotalTotalBillAmount As String = String.Empty
        Dim lv_TotalTotalCostAmount As String = String.Empty
        Dim lv_TotalProjectCostAmount As String = String.Empty
        Dim lv_TotalExpenseExcluded As String = String.Empty
        Dim lv_TotalProjectConAmt As String = "0.0"
        Dim lv_TotalExpensesForOneTimeEntry As String = String.Empty
        Dim ldbl_BillAmount As Double = 0
        Dim ldbl_CurrentAmount As Double = 0
        Dim ldbl_CostAmount As Double = 0
        Dim ls_SQL As String
        Dim ldbl_TotalAmount As Double
        Dim ll_CompTime As Double
        Dim ll_BillTime As Double
        Dim ls_msg As String
        Dim ld_ContractSpent As Double

        dsProj = New DataSet()


        ls_SQL = "SELECT ProjectID,SkipTEEVal,ProjectConAmt,ProjectConType,calc_TotLaborCostWOExtra," _
                 & "calc_TotLaborCostExtra,calc_TotalLaborCostAmt,ProjectCost,calc_TotalLaborBillAmtWOExtra," _
                 & "calc_TotalExtraLaborBillAmt,calc_TotalAmtBillable,calc_TotNonReimbExpCost,calc_TotalExpCostAmt," _
                 & "calc_TotalExpBillAmt,calc_TotalLaborBillAmt, StopatLimit, ExpPartofContract FROM PROJECT WHERE ProjectID = '" & ff_SqlValue(_ProjectID) & "';"

        daProj = New SqlDataAdapter(ls_SQL, _Connection)
        cbProj = New SqlCommandBuilder(daProj)
        daProj.Fill(dsProj, "Proj")
        ' Row 0 is read without a check, so an unknown ProjectID throws here and the exception
        ' reaches the caller.
        lv_ProjectType = CStr(dsProj.Tables("Proj").Rows(0)("ProjectConType"))

        ' UCase makes the contract-type comparison case-insensitive.
        If ((UCase(lv_ProjectType) <> "HOURLY") And (UCase(lv_ProjectType) <> "MARKETING") And (UCase(lv_ProjectType) <> "OVERHEAD") And (UCase(lv_ProjectType) <> "RECURRING") And (UCase(lv_ProjectType) <> "RECURRING + EXPENSE") And (UCase(lv_ProjectType) <> "COST + PERCENTAGE") And (UCase(lv_ProjectType) <> "COST + FIXED FEE")) Then
            drProj = dsProj.Tables("Proj").Select("ProjectID = '" & ff_SqlValue(_ProjectID) & "'")
            If drProj.Length > 0 Then
                lb_Check = False

                ll_ExtraHours = 0
                ' Each total is read as text, with NULL mapped to "0", so the CDbl calls below
                ' never see an empty string.
                lv_ProjectConAmt = dsProj.Tables("Proj").Rows(0)("ProjectConAmt") & ""
                If lv_ProjectConAmt = "" Then
                    lv_ProjectConAmt = "0"
                End If
                lv_TotalCost = dsProj.Tables("Proj").Rows(0)("calc_TotLaborCostWOExtra") & ""
                If lv_TotalCost = "" Then
                    lv_TotalCost = "0"
                End If
                lv_TotalExtraCost = dsProj.Tables("Proj").Rows(0)("calc_TotLaborCostExtra") & ""
                If lv_TotalExtraCost = "" Then
                    lv_TotalExtraCost = "0"
                End If
                lv_TotalTotalCost = dsProj.Tables("Proj").Rows(0)("calc_TotalLaborCostAmt") & ""
                If lv_TotalTotalCost = "" Then
                    lv_TotalTotalCost = "0"
                End If
                lv_ProjectCost = dsProj.Tables("Proj").Rows(0)("ProjectCost") & ""
                If lv_ProjectCost = "" Then
                    lv_ProjectCost = "0"
                End If
                lv_TotalBill = dsProj.Tables("Proj").Rows(0)("calc_TotalLaborBillAmtWOExtra") & ""
                If lv_TotalBill = "" Then
                    lv_TotalBill = "0"
                End If
                lv_TotalExtraBill = dsProj.Tables("Proj").Rows(0)("calc_TotalExtraLaborBillAmt") & ""
                If lv_TotalExtraBill = "" Then
                    lv_TotalExtraBill = "0"
                End If
                lv_TotalTotalBill = dsProj.Tables("Proj").Rows(0)("calc_TotalLaborBillAmt") & ""
                If lv_TotalTotalBill = "" Then
                    lv_TotalTotalBill = "0"
                End If
                lv_TotalTotalBillAmount = dsProj.Tables("Proj").Rows(0)("calc_TotalAmtBillable") & ""
                If lv_TotalTotalBillAmount = "" Then
                    lv_TotalTotalBillAmount = "0"
                End If

                lv_TotalExpenseExcluded = dsProj.Tables("Proj").Rows(0)("calc_TotNonReimbExpCost") & ""
                If lv_TotalExpenseExcluded = "" Then
                    lv_TotalExpenseExcluded = "0"
                End If

                lv_TotalProjectConAmt = CDbl(lv_ProjectConAmt) - (CDbl(lv_TotalBill) + CDbl(lv_TotalExpenseExcluded))

                'Calculate Contract amount used so far including this time entry
                If isDelete = False Then
                    ' The amount used so far is the sum of aHours × TEBillRate over every entry on
                    ' the project, with no tax and no billable or extra-work filter. A delete
                    ' starts from 0 instead.
                    Dim lv_ContractUsed As String = gf_ExecuteQueryScalar("SELECT Sum(Ahours*TEBillRate)FROM Timeentry WHERE  ProjectID ='" & ff_SqlValue(_ProjectID) & "'", _Connection)

                    If String.IsNullOrEmpty(lv_ContractUsed) Then
                        ldbl_TotalAmount = 0.0
                    Else
                        ldbl_TotalAmount = CDbl(lv_ContractUsed)
                    End If
                Else
                    ldbl_TotalAmount = 0.0

                End If

                gp_ContractAmountSpent(CType((dsProj.Tables("Proj").Rows(0)("ProjectID")), String), _EvaluateTEBillableOnly, CBool(dsProj.Tables("Proj").Rows(0)("ExpPartofContract")), ldbl_TotalAmount, ld_ContractSpent, Me._Connection)
                ' The amount in ldbl_TotalAmount after gp_ContractAmountSpent is corrected the
                ' same way as in LockAtContractAmount. If the contract is exceeded and StopatLimit
                ' is set (True compares equal to -1), the function exits early and returns False.
                ' It also flags _IsContractAmountExceeding for InsertTimeEntry and leaves _TEHours
                ' and _ExtraHours unchanged.
                If isDelete = False And CDbl(lv_ProjectConAmt) < (ldbl_TotalAmount + ff_ContractAmountSpentByCurrentEntry(CBool(dsProj.Tables("Proj").Rows(0)("ExpPartofContract"))) - fp_OriginalAmount(CType((dsProj.Tables("Proj").Rows(0)("ProjectID")), String), _EvaluateTEBillableOnly, _TEID)) And dsProj.Tables("Proj").Rows(0)("StopatLimit") = True Then

                    _ReturnMessage = " Settings for this Project  prevent time entries when over-budget"
                    _IsContractAmountExceeding = True
                    Exit Function
                Else
                    lb_Check = True
                End If

                ' Only a non-delete call for a billable, non-extra entry on a project with
                ' SkipTEEVal off is fitted to the remaining contract. If the pre-tax amount
                ' exceeds a positive remainder, billable hours become remainder ÷ (rate × tax
                ' factor), rounded to 2 places. Example: contract 1000, used 900, 8 hours at 20
                ' with no tax gives remainder 100 < 160, so 5 billable hours and 3 extra. A
                ' negative remainder makes the entry non-billable, and a remainder of exactly 0
                ' changes nothing.
                If isDelete = False And (_TEXtraWork = 0) And (_TEBill = -1) And (dsProj.Tables("Proj").Rows(0)("SkipTEEVal") = False) Then
                    ldbl_BillAmount = (CDbl(lv_ProjectConAmt) - ldbl_TotalAmount)
                    ldbl_CurrentAmount = lv_Time * _TEBillRate
                    If (ldbl_CurrentAmount > ldbl_BillAmount) And ldbl_BillAmount > 0 Then
                        ll_CompTime = (ldbl_BillAmount / (_TEBillRate * (1 + (((_TETax1 + _TETax2 + _TETax3) / 100)))))

                        ll_CompTime = Math.Round(ll_CompTime, 2)

                        ll_ExtraHours = lv_Time - ll_CompTime
                        ' The extra part is rounded through RedoHours and the billed part is
                        ' whatever is left, so the two always add back up to the original lv_Time.
                        ll_ExtraHours = Convert.ToDouble(RedoHours(ll_ExtraHours, CDec(_minTimeIncr)))
                        ll_BillTime = lv_Time - ll_ExtraHours
                        lv_Time = ll_BillTime
                    ElseIf ldbl_BillAmount < 0 Then
                        _TEBill = 0
                    End If
                Else
                    ldbl_CurrentAmount = 0
                End If

                ' In the split case, the Counter 0 pass adds the billed hours' cost and
                ' tax-inclusive bill, and the Counter 1 pass adds only the extra hours' cost. The
                ' non-billable remainder therefore raises cost but not billing. Both passes write
                ' to the non-extra columns and each one writes the row, so the Project row is
                ' updated twice.
                If ll_ExtraHours > 0 And _TEBill = -1 Then
                    For Counter As Int16 = 0 To 1
                        Select Case Counter
                            Case 0
                                ldbl_CurrentAmount = lv_Time * _TEBillRate * (1 + (((_TETax1 + _TETax2 + _TETax3) / 100)))
                                ldbl_CostAmount = lv_Time * _TECostRate

                                lv_TotalCost = CStr(CDbl(lv_TotalCost) + ldbl_CostAmount)
                                lv_TotalBill = CStr(CDbl(lv_TotalBill) + ldbl_CurrentAmount)
                            Case 1
                                ldbl_CurrentAmount = ll_ExtraHours * _TEBillRate * (1 + (((_TETax1 + _TETax2 + _TETax3) / 100)))
                                ldbl_CostAmount = ll_ExtraHours * _TECostRate
                                lv_TotalCost = CStr(CDbl(lv_TotalCost) + ldbl_CostAmount)
                        End Select

                        lv_TotalCost = lv_TotalCost
                        lv_TotalExtraCost = lv_TotalExtraCost
                        lv_TotalTotalCost = CStr(CDbl(lv_TotalCost) + CDbl(lv_TotalExtraCost))

                        ' ProjectCost is labor cost plus the stored expense cost total.
                        ' calc_TotalAmtBillable is labor billing, regular plus extra, plus the
                        ' stored expense bill total.
                        lv_TotalExpensesForOneTimeEntry = drProj(0)("calc_TotalExpCostAmt") & ""
                        If lv_TotalExpensesForOneTimeEntry = "" Then
                            lv_TotalExpensesForOneTimeEntry = "0"
                        End If
                        lv_ProjectCost = CStr(CDbl(lv_TotalTotalCost) + CDbl(lv_TotalExpensesForOneTimeEntry))

                        lv_TotalBill = lv_TotalBill
                        lv_TotalExtraBill = lv_TotalExtraBill

                        lv_TotalBillAmt = CStr(CDbl(lv_TotalBill) + CDbl(lv_TotalExtraBill))  'Getting total billamt

                        lv_TotalExpensesForOneTimeEntry = drProj(0)("calc_TotalExpBillAmt") & ""
                        If lv_TotalExpensesForOneTimeEntry = "" Then
                            lv_TotalExpensesForOneTimeEntry = "0"
                        End If
                        lv_TotalTotalBillAmount = CStr(CDbl(lv_TotalBillAmt) + CDbl(lv_TotalExpensesForOneTimeEntry))

                        drProj(0).BeginEdit()
                        drProj(0)("calc_TotLaborCostWOExtra") = CDec(lv_TotalCost)
                        drProj(0)("ProjectCost") = CDec(lv_ProjectCost)
                        drProj(0)("calc_TotLaborCostExtra") = CDec(lv_TotalExtraCost)
                        drProj(0)("calc_TotalLaborCostAmt") = CDec(lv_TotalTotalCost)
                        drProj(0)("calc_TotalLaborBillAmtWOExtra") = CDec(lv_TotalBill)
                        drProj(0)("calc_TotalExtraLaborBillAmt") = CDec(lv_TotalExtraBill)
                        drProj(0)("calc_TotalLaborBillAmt") = CDec(lv_TotalBillAmt)
                        drProj(0)("calc_TotalAmtBillable") = CDec(lv_TotalTotalBillAmount)
                        drProj(0).EndEdit()
                        daProj.Update(dsProj.Tables("Proj"))

                    Next
                Else
                    ldbl_CurrentAmount = lv_Time * _TEBillRate * (1 + (((_TETax1 + _TETax2 + _TETax3) / 100)))
                    ldbl_CostAmount = lv_Time * _TECostRate
                    Select Case _TEBill
                        Case -1
                            If _TEXtraWork = -1 Then
                                lv_TotalExtraCost = CStr(CDbl(lv_TotalExtraCost) + ldbl_CostAmount)
                                lv_TotalExtraBill = CStr(CDbl(lv_TotalExtraBill) + ldbl_CurrentAmount)
                            Else
                                lv_TotalCost = CStr(CDbl(lv_TotalCost) + ldbl_CostAmount)
                                lv_TotalBill = CStr(CDbl(lv_TotalBill) + ldbl_CurrentAmount)
                            End If
                        Case 0
                            If _TEXtraWork = -1 Then
                                lv_TotalExtraCost = CStr(CDbl(lv_TotalExtraCost) + ldbl_CostAmount)
                            Else
                                lv_TotalCost = CStr(CDbl(lv_TotalCost) + ldbl_CostAmount)
                            End If
                    End Select

                    If isDelete = True Then

                        Try
                            Dim ll_Dblamount As Double
                            ll_Dblamount = lv_Time * pCostRate
                            ldbl_CostAmount = ll_Dblamount

                            If _TEBill = -1 Then
                                ll_Dblamount = lv_Time * pBillRate * (1 + (((_TETax1 + _TETax2 + _TETax3) / 100)))
                                ldbl_CurrentAmount = ll_Dblamount
                            Else
                                ldbl_CurrentAmount = 0
                            End If
                        Catch ex As Exception

                        End Try

                    End If


                    lv_TotalCost = lv_TotalCost
                    lv_TotalExtraCost = lv_TotalExtraCost
                    lv_TotalTotalCost = CStr(CDbl(lv_TotalCost) + CDbl(lv_TotalExtraCost))

                    lv_TotalExpensesForOneTimeEntry = drProj(0)("calc_TotalExpCostAmt") & ""
                    If lv_TotalExpensesForOneTimeEntry = "" Then
                        lv_TotalExpensesForOneTimeEntry = "0"
                    End If

                    lv_ProjectCost = CStr(CDbl(lv_TotalTotalCost) + CDbl(lv_TotalExpensesForOneTimeEntry))

                    lv_TotalBill = lv_TotalBill
                    lv_TotalExtraBill = lv_TotalExtraBill

                    lv_TotalBillAmt = CStr(CDbl(lv_TotalBill) + CDbl(lv_TotalExtraBill))  'Getting total billamt
                    lv_TotalExpensesForOneTimeEntry = drProj(0)("calc_TotalExpBillAmt") & ""

                    If lv_TotalExpensesForOneTimeEntry = "" Then
                        lv_TotalExpensesForOneTimeEntry = "0"
                    End If

                    lv_TotalTotalBillAmount = CStr(CDbl(lv_TotalBillAmt) + CDbl(lv_TotalExpensesForOneTimeEntry))

                    drProj(0).BeginEdit()
                    drProj(0)("calc_TotLaborCostWOExtra") = CDec(lv_TotalCost)
                    drProj(0)("ProjectCost") = CDec(lv_ProjectCost)
                    drProj(0)("calc_TotLaborCostExtra") = CDec(lv_TotalExtraCost)
                    drProj(0)("calc_TotalLaborCostAmt") = CDec(lv_TotalTotalCost)
                    drProj(0)("calc_TotalLaborBillAmtWOExtra") = CDec(lv_TotalBill)
                    drProj(0)("calc_TotalExtraLaborBillAmt") = CDec(lv_TotalExtraBill)
                    drProj(0)("calc_TotalLaborBillAmt") = CDec(lv_TotalBillAmt)
                    drProj(0)("calc_TotalAmtBillable") = CDec(lv_TotalTotalBillAmount)
                    drProj(0).EndEdit()
                    daProj.Update(dsProj.Tables("Proj"))

                End If

            End If

        End If

        ' Every path reaches this point except the over-budget early exit. InsertTimeEntry relies
        ' on both fields after the call.
        _TEHours = lv_Time
        _ExtraHours = ll_ExtraHours
        If ll_ExtraHours > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Rewrites the stored row for _TEID from the current fields after the contract and
    ''' control-hours checks. Rates are recomputed only when the employee, project, activity or
    ''' overtime flag changed. This method does not call UpdateProjectTable, so project totals are
    ''' not adjusted here. It returns False when blocked or when no row matches.
    ''' </summary>
    Public Function UpdateTimeEntry(ByVal PrevHrs As Double) As Boolean
        Dim dr As DataRow
        Dim lbCheckForControlHrs As Boolean
        Dim ldblTimeEntered As Double
        Dim ldblControlHrs As Double
        Dim lvLastControlHrs As Double
        Dim lvEndTime As Double
        Dim lvconPassFailHrs As Double
        Dim sSqls As String
        Dim lsSql As String
        Dim lsReturnValuePostSql As String
        Dim lsGUID As String
        Dim lsBillType As String
        Dim lsBillTypeUpdate As String
        Dim db_ExpEnteredInJournal As Double
        Dim db_TimeEnteredInJournal As Double
        Dim ls_OldMemo As String
        Dim lb_FoundOldJournalEntry As Boolean
        Dim lx_TimeAlreadyEnteredInJournal As Decimal
        Dim lx_ExpAlreadyEnteredInJournal As Decimal
        Dim lx_ExpEntryDate As Date
        Dim lx_TimeEntryDate As Date
        Dim ls_UpdatedBy As String
        ' A block from LockAtContractAmount returns False with its ReturnMessage. A pass that does
        ' not block may already have switched the entry to non-billable.
        If LockAtContractAmount() Then Return False
        'check if the Employee Is Sub or not
        Dim Sql As String = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & ff_SqlValue(_EmployeeID) & "';"
        Dim EmpID As String

        Try
            EmpID = gf_ExecuteQueryScalar(Sql, Me._Connection)
            ' The employee's IsSub value decides _isSub: "-1" stores True, which VB converts to
            ' -1, and anything else stores 0. A failed lookup keeps the previous value.
            If EmpID = "-1" Then
                _isSub = True
            Else
                _isSub = False
            End If


        Catch ex As Exception

        End Try

        If _objEmpProjData Is Nothing Then _objEmpProjData = New EmployeeProjectData(_Connection, _databaseType)
        If _calCompTimeOtime Is Nothing Then _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)

        _objEmpProjData.ActivityID = _ActivityID
        _objEmpProjData.EmployeeID = _EmployeeID
        _objEmpProjData.ProjectID = _ProjectID
        _objEmpProjData.TEELDate = _TEDate.ToString
        ldblTimeEntered = 0.0
        ldblControlHrs = _TEHours
        lvconPassFailHrs = 0
        ' The check uses ldblTimeEntered, lvconPassFailHrs and lbCheckForControlHrs as they stand
        ' after this call. Example: limit 40, 36 hours entered and 6 now gives 40 - 42 = -2, so
        ' with StopatCtrlHrs set the update is refused as exceeding 40 hours by 2. A limit of 0 or
        ' less skips the check.
        _objEmpProjData.GetControlHoursUnits(_ProjectID, _EmployeeID, _ActivityID, 0, ldblTimeEntered, lvconPassFailHrs, lbCheckForControlHrs, _TEID, _TEDate.ToString)
        Dim str As String
        If (lbCheckForControlHrs And (lvconPassFailHrs > 0) And (lvconPassFailHrs - (ldblTimeEntered + ldblControlHrs)) < 0) Then
            If (_ProjectTable.Rows(0)("StopatCtrlHrs") = True) Then
                str = "By recording this time you have exceeded the assigned " & lvconPassFailHrs.ToString & " hours "
                str = str & "by " & (ldblTimeEntered + ldblControlHrs) - lvconPassFailHrs & " hours." & vbCrLf & vbCrLf
                str = str & "The settings for this project prevent you from recording time beyond the" & vbCrLf
                str = str & "assigned hours. Please contact your supervisor." & vbCrLf
                _ReturnMessage = str
                Return False
            End If
        End If


        ' Clears _dt_TE and reloads just this TEID through a new adapter, so the Update at the end
        ' issues an UPDATE for that one row. The Access form goes through New Guid and throws on a
        ' malformed TEID.
        _dt_TE.Clear()
        If _databaseType = DataBaseType.MSAccess Then
            GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = {guid {" & New Guid(Me.TEID).ToString() & "}};")
        ElseIf _databaseType = DataBaseType.SQL Then
            GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = '{" & ff_SqlValue(Me.TEID) & "}';")

        End If


        'if billable, make it NON-BILL for MARKETING and OVERHEAD
        If _TEBill = True Then
            Dim contypeValue As String
            contypeValue = _ProjectTable.Rows(0)("ProjectConType")
            Select Case contypeValue.ToUpper
                Case "MARKETING", "OVERHEAD"
                    _TEBill = False
                Case Else

            End Select
        End If

        ' When no row matches, the method returns False while ReturnMessage carries the success
        ' text, so callers must go by the Boolean.
        If _dt_TE.Rows.Count > 0 Then
            dr = _dt_TE.Rows(0)
        Else
            _ReturnMessage = "Data updated successfully."
            Return False
        End If

        dr.BeginEdit()

        ' Rates and classification are looked up again only when the employee, project, activity
        ' or overtime flag differs from the stored row. Otherwise the caller's BillRate and
        ' CostRate are written as given.
        If dr("EmployeeID") <> _EmployeeID Or dr("ProjectID") <> _ProjectID Or dr("ActivityID") <> _ActivityID Or dr("TEOT") <> _TEOT Then

            _objCorrectrates.ActivityTable = _ActivityTable
            _objCorrectrates.EmployeeTable = _EmployeeTable
            _objCorrectrates.ProjectTable = _ProjectTable
            _objCorrectrates.IsOverTime = CType(_TEOT, Boolean)
            _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
            _objCorrectrates.GetRates(_TEBillRate, _TECostRate)
            _Classification = _objCorrectrates.Classification

            dr("Classification") = _Classification
        End If

        dr("EmployeeID") = _EmployeeID
        dr("ProjectID") = _ProjectID
        dr("ActivityID") = _ActivityID

        dr("TEHours") = RedoHours(_TEHours, CDec(_minTimeIncr))

        If _ApplyTimeIncrToBHrsOnly <> True Then
            dr("aHours") = RedoHours(_aHours, CDec(_minTimeIncr))
        Else
            dr("aHours") = _aHours
        End If

        If _TEDescription <> "" Then dr("TEDescription") = _TEDescription
        If _WebSuiteVersion > 12 Then
            If _incomeAccountID <> "" Then dr("IncomeAccountID") = _incomeAccountID
            If _expenseAccountID <> "" Then dr("ExpenseAccountID") = _expenseAccountID
        End If
        dr("TEDate") = _TEDate
        dr("TEBill") = _TEBill
        dr("TEBillRate") = _TEBillRate
        If _TEBillStatus = "" Then _TEBillStatus = "N"
        dr("TEBillStatus") = _TEBillStatus

        ' The memo flag and memo column follow the current memo, and an empty memo clears the
        ' stored one to NULL.
        If _TEMemo.Length > 0 Then
            _TEMemoExists = -1
        Else
            _TEMemoExists = 0
        End If

        If _TEMemo <> "" Then
            dr("TEMemo") = _TEMemo
        Else
            dr("TEMemo") = DBNull.Value
        End If
        dr("TECostRate") = _TECostRate
        dr("TEXtraWork") = _TEXtraWork
        If _ProjectName <> "" Then dr("ProjectName") = _ProjectName
        dr("TEOT") = _TEOT
        dr("TECompTime") = _TECompTime
        dr("TEMemoExists") = _TEMemoExists
        dr("TEFlag1") = _TEFlag1
        dr("TEFlag2") = _TEFlag2
        dr("TEFlag3") = _TEFlag3
        dr("TEPosted") = _TEPosted
        dr("TETax1") = _TETax1
        dr("TETax2") = _TETax2
        dr("TETax3") = _TETax3
        dr("TETaxFlag") = _TETaxFlag
        dr("IsSub") = _isSub
        Try
            ' Start and stop slots are recomputed from the Date properties. If GetTimeSlotValue
            ' throws, the column keeps its stored value.
            _StartTime = GetTimeSlotValue(_sstartTime.ToLongTimeString, _minTimeIncr.ToString, _SSTimeIncr)
            dr("StartTime") = _StartTime
        Catch ex As Exception

        End Try

        Try
            _StopTime = GetTimeSlotValue(_sstopTime.ToLongTimeString, _minTimeIncr.ToString, _SSTimeIncr)
            dr("StopTime") = _StopTime
        Catch ex As Exception

        End Try

        dr("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)

        If Me._ShowMemoOnInvoice <> 99 Then dr("ShowMemoOnInvoice") = _ShowMemoOnInvoice
        If Me._ShowMemoOnJournal <> 99 Then dr("ShowMemoOnJournal") = _ShowMemoOnJournal

        dr("Other1") = _Other1
        dr("Other2") = _Other2
        dr("Other3") = _Other3

        If dr("Other1") = ("") Then dr("Other1") = DBNull.Value
        If dr("Other2") = ("") Then dr("Other2") = DBNull.Value
        If dr("Other3") = ("") Then dr("Other3") = DBNull.Value

        If _ApprovedBy <> "" Then dr("ApprovedBy") = _ApprovedBy
        dr("ApprovalStatus") = _ApprovalStatus
        If _TEOther1 <> String.Empty Then dr("TEOther1") = _TEOther1

        If Me._ShowMemoOnInvoice <> 99 Then dr("ShowMemoOnInvoice") = _ShowMemoOnInvoice
        If Me._ShowMemoOnJournal <> 99 Then dr("ShowMemoOnJournal") = _ShowMemoOnJournal


        If _VendorBillID <> "" Then dr("VendorBillID") = New Guid(_VendorBillID)


        ' Each update with a memo and a nonzero journal flag (99 counts) inserts a new
        ' ProjectJournal row linked to the TEID. lsGUID is unassigned here, so Trim returns "" and
        ' a fresh GUID is made every time. This insert runs before the TimeEntry update, so it
        ' remains even if that update fails.
        If _TEMemoExists <> 0 And _ShowMemoOnJournal <> 0 Then
            If Trim(lsGUID) = "" Then
                lsGUID = Guid.NewGuid.ToString()
            End If
            lsSql = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType," _
            & "LinkID,LastUpdated) VALUES("

            If (UCase(gs_DataProvider) = "JET") Then
                lsSql = lsSql & " {guid {" & lsGUID & "}},'"
            Else
                lsSql = lsSql & " '{" & lsGUID & "}','"
            End If

            lsSql = lsSql & ff_SqlValue(_ProjectID) & "',"

            If (UCase(gs_DataProvider) = "SQL") Then
                lsSql = lsSql & "'" & MakeUSDATE(_TEDate) & "','"
            Else
                lsSql = lsSql & "#" & MakeUSDATE(_TEDate) & "#,'"
            End If

            lsSql = lsSql & ff_SqlValue(_EmployeeID) & "','"
            lsSql = lsSql & ff_SqlValue(_TEMemo) & "',-1,7,'"
            lsSql = lsSql & ff_SqlValue(_TEID) & "',"

            If UCase(gs_DataProvider) = "SQL" Then
                lsSql = lsSql & "'" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "')"
            Else
                lsSql = lsSql & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & ")"
            End If
            gf_ExecuteQuery(lsSql, _Connection)
        End If

        dr.EndEdit()
        ' The command builder derives the UPDATE from the SELECT * that loaded the row, which
        ' requires the table's primary key to be in that result.
        _da_TE.Update(_dt_TE)

        _ReturnMessage = "Data updated successfully."
        Return True

    End Function

    ''' <summary>
    ''' Passes the paging arguments straight through to gf_GetDataTable.
    ''' </summary>
    Public Function GetDataTable(ByRef pcnGlobal As System.Data.SqlClient.SqlConnection, _
                                 ByVal SQL As String, _
                                 ByVal pCurrentPage As Int16, _
                                 ByVal pPageSize As Int16, _
                                 ByVal maxRecords As Integer, _
                                 Optional ByVal GetAllRows As Boolean = False) As DataTable
        Return gf_GetDataTable(pcnGlobal, SQL, pCurrentPage, pPageSize, maxRecords, GetAllRows)
    End Function

    ''' <summary>
    ''' Fills defaults from the activity, project and employee rows, applies the tax, approval and
    ''' billing rules, checks the contract lock and control hours, then saves one or two rows. If
    ''' UpdateProjectTable trims a billable entry to fit the contract, it is saved as a billed row
    ''' plus a non-billable row. Otherwise CalculateCompTimeOverTime may split it into a regular row
    ''' and an overtime or comp-time row. The result is the last SaveRecord result, or False when
    ''' blocked.
    ''' </summary>
    Public Function InsertTimeEntry() As Boolean
        Dim lb_Flag As Boolean
        Dim lb_CheckForControlUnits As Boolean
        Dim ld_PassFailHours As Double

        Dim ld_CalculatedTEHours As Double = Me._TEHours
        Dim ld_CalculatedAHours As Double = Me._aHours

        Dim ll_ControlHours As Double
        Dim ll_TimeEntered As Double
        Dim ls_SQL As String
        Dim lv_isSub As String
        Dim guid As String = ""


        _InsertedGUIDArray = ""

        'check if the Employee Is Sub or not

        Dim Sql As String
        Dim EmpID As String
        Sql = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & ff_SqlValue(_EmployeeID) & "';"
        Try
            EmpID = gf_ExecuteQueryScalar(Sql, Me._Connection)
            If EmpID = "-1" Then
                _isSub = True
            Else
                _isSub = False
            End If

        Catch ex As Exception

        End Try

        'CHECK WHETHER 'PreventTE/EL' rule of the project is set to true, if yes than donot allow 'time entry'
        If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then
            ' This refusal reports through ErrorMessage, while the later blocks use ReturnMessage.
            _ErrorMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. TimeEntry will not be saved."
            Return False
        End If

        If _TEMemo.Length > 0 Then
            _TEMemoExists = -1
        Else
            ' An empty memo falls back to the activity's AC_Memo, with NULL read as empty.
            _TEMemo = IIf(_ActivityTable.Rows(0)("AC_Memo") Is DBNull.Value, "", _ActivityTable.Rows(0)("AC_Memo").ToString)
            If _TEMemo.Length > 0 Then
                _TEMemoExists = -1
            End If
        End If

        'add Value for other1,other2,other3 from ActivityTable
        If Not (_ActivityTable Is Nothing) Then
            If _ActivityTable.Rows.Count > 0 Then

            ' Other1 to Other3 are taken from the activity row here, replacing any values the
            ' caller set.
            _Other1 = IIf(_ActivityTable.Rows(0)("Other1") Is DBNull.Value, "", _ActivityTable.Rows(0)("Other1").ToString)

            _Other2 = IIf(_ActivityTable.Rows(0)("Other2") Is DBNull.Value, "", _ActivityTable.Rows(0)("Other2").ToString)

            _Other3 = IIf(_ActivityTable.Rows(0)("Other3") Is DBNull.Value, "", _ActivityTable.Rows(0)("Other3").ToString)

            End If
        End If


        ' The slot values come from the StartTime and StopTime Dates. Unlike in UpdateTimeEntry,
        ' an exception from GetTimeSlotValue is not caught here and ends the insert.
        _StartTime = GetTimeSlotValue(_sstartTime.ToLongTimeString, _minTimeIncr.ToString, _SSTimeIncr)

        _StopTime = GetTimeSlotValue(_sstopTime.ToLongTimeString, _minTimeIncr.ToString, _SSTimeIncr)


        ' A tax rate the caller left at 0 takes the activity's rate, unless that column reads as
        ' empty or "0". Example: Tax1 at 0 with an activity Tax1_Rate of 8 becomes 8, while a
        ' caller's 5 stays 5.
        If _TETax1 = 0.0 AndAlso _
        (_ActivityTable.Rows(0)("Tax1_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax1_Rate").ToString <> "0") Then _TETax1 = CDbl(_ActivityTable.Rows(0)("Tax1_Rate"))
        If _TETax2 = 0.0 AndAlso _
        (_ActivityTable.Rows(0)("Tax2_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax2_Rate").ToString <> "0") Then _TETax2 = CDbl(_ActivityTable.Rows(0)("Tax2_Rate"))
        If _TETax3 = 0.0 AndAlso _
        (_ActivityTable.Rows(0)("Tax3_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax3_Rate").ToString <> "0") Then _TETax3 = CDbl(_ActivityTable.Rows(0)("Tax3_Rate"))

        'Check whether Project is applicable for Tax - if no than Make Tax Rates zero and 
        'tetaxflag as False
        If (_ProjectTable.Rows(0)("NoTax") = -1) Then
            _TETaxFlag = 0
            _TETax1 = 0.0
            _TETax2 = 0.0
            _TETax3 = 0.0
        ElseIf _TETax1 = 0.0 And _TETax2 = 0.0 And _TETax3 = 0.0 Then
            _TETaxFlag = 0
        End If

        'if autoapprove is set on at project level, change the approvestatus of the timeentry to 2
        If _ProjectTable.Rows(0)("AutoApproveTE") = -1 Then
            _TEPosted = True
        End If
        ' An employee AutoApproveTime that Val reads as nonzero also approves the entry. NULL
        ' becomes "", which Val reads as 0.
        If Val(_EmployeeTable.Rows(0)("AutoApproveTime") & "") <> 0 Then
            _TEPosted = True
        End If

        ' Approved entries get ApprovalStatus 2 and an upper-cased ApprovedBy, which later makes
        ' SaveRecord write a workflow record. Unapproved entries get ApprovedBy cleared and keep
        ' the caller's status.
        If _TEPosted = True Then
            _ApprovedBy = _ApprovedBy.ToUpper
            _ApprovalStatus = CInt("2")
        Else
            _ApprovedBy = String.Empty
        End If

        ' An empty description falls back to the activity's ActivityDescription.
        If _TEDescription.Length <= 0 Then
            _TEDescription = _ActivityTable.Rows(0)("ActivityDescription")
        End If
        '21081:always allow marketing and overhead projects to be non-billable
        If (_TEBill = True) Then
            Dim contypeValue As String = _ProjectTable.Rows(0)("ProjectConType")
            Select Case contypeValue.ToUpper
                Case "MARKETING", "OVERHEAD"
                    _TEBill = False
                Case Else

            End Select
        End If

        ' A block here replaces whatever message LockAtContractAmount set with this fixed text.
        ' When the check passes, it may already have set a warning and turned off billing.
        If LockAtContractAmount() = True Then
            _ReturnMessage = "You cannot make Time Entry to this Project. Lock at contract amount Rule has been set to this Project."
            Return False
        End If


        _objCorrectrates.ActivityTable = _ActivityTable
        _objCorrectrates.EmployeeTable = _EmployeeTable
        _objCorrectrates.ProjectTable = _ProjectTable
        _objCorrectrates.IsOverTime = CType(_TEOT, Boolean)
        _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
        ' After GetRates, BillRate and CostRate replace only rates the caller left at 0, and Memo
        ' replaces only an empty memo. Classification is always taken from the lookup.
        _objCorrectrates.GetRates()

        If _TEBillRate = 0.0 Then
            _TEBillRate = _objCorrectrates.BillRate
        End If
        If _TECostRate = 0.0 Then
            _TECostRate = _objCorrectrates.CostRate
        End If
        If _TEMemo = "" Then
            _TEMemo = _objCorrectrates.Memo
            If _TEMemo <> "" Then _TEMemoExists = -1
        End If

        _Classification = _objCorrectrates.Classification
        If _objEmpProjData Is Nothing Then _objEmpProjData = New EmployeeProjectData(_Connection, _databaseType)
        If _calCompTimeOtime Is Nothing Then _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)

        _objEmpProjData.ActivityID = _ActivityID
        _objEmpProjData.EmployeeID = _EmployeeID
        _objEmpProjData.ProjectID = _ProjectID
        _objEmpProjData.TEELDate = _TEDate.ToString
        ll_TimeEntered = 0.0
        ll_ControlHours = _TEHours
        ld_PassFailHours = 0
        Dim str As String
        ' Same control-hours check as in UpdateTimeEntry: the entry is refused only when
        ' StopatCtrlHrs is set and the limit would be exceeded.
        _objEmpProjData.GetControlHoursUnits(_ProjectID, _EmployeeID, _ActivityID, 0, ll_TimeEntered, ld_PassFailHours, lb_CheckForControlUnits, _TEID, _TEDate.ToString)


        If lb_CheckForControlUnits = True Then
            If (ld_PassFailHours > 0 And ld_PassFailHours - (ll_TimeEntered + ll_ControlHours) < 0) Then
                If (_ProjectTable.Rows(0)("StopatCtrlHrs") = True) Then
                    str = "By recording this time you have exceeded the assigned " & ld_PassFailHours.ToString & " hours "
                    str = str & "by " & (ll_TimeEntered + ll_ControlHours) - ld_PassFailHours & " hours." & vbCrLf & vbCrLf
                    str = str & "The settings for this project prevent you from recording time beyond the" & vbCrLf
                    str = str & "assigned hours. Please contact your supervisor." & vbCrLf
                    _ReturnMessage = str
                    Return False
                End If
            End If
        End If

        ' Only non-extra-work entries go through the contract fitting. VB's And evaluates both
        ' sides, so UpdateProjectTable runs and books project totals even when _TEHours is 0. A
        ' True result means it split the hours and _TEHours now holds only the billed part.
        If _TEXtraWork = 0 Then
            If UpdateProjectTable(_TEHours) And _TEHours <> 0 Then
                'insert record
                _aHours = _TEHours

                ' A caller-supplied TEID is used for the first row, otherwise a new GUID is made.
                ' Either way the id is appended to InsertedGUIDArray before saving, and that row's
                ' actual hours equal the billed part.
                If _TEID <> String.Empty Then
                    guid = _TEID
                Else
                    guid = System.Guid.NewGuid.ToString
                End If


                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = guid
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray & "," & guid
                End If

                If Not Me.SaveRecord(guid) Then Return False

                ' The second row holds the leftover of the original TEHours and aHours, is
                ' non-billable, and gets a new GUID because _TEID is cleared first. Example: 8
                ' hours fitted to 5 billed gives a second row of 3 and 3. Its warning is placed in
                ' front of SaveRecord's success message.
                If _ExtraHours > 0 Then

                    _TEHours = ld_CalculatedTEHours - _aHours
                    _aHours = ld_CalculatedAHours - _aHours
                    _TEBill = False
                    _TEID = String.Empty
                    'insert record
                    If _TEID <> String.Empty Then
                        guid = _TEID
                    Else
                        guid = System.Guid.NewGuid.ToString
                    End If


                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = guid
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray & "," & guid
                    End If

                    If Not Me.SaveRecord(guid) Then Return False

                    _ReturnMessage = "You have exceeded the contract amount." _
                 & " System will adjust the hours to fit within the contract and if applicable a Non-Billable time entry will be added for the remaining time. " & _ReturnMessage

                End If

                Return True
            End If
        End If

        ' Reached when no contract split happened. If UpdateProjectTable refused the entry as over
        ' budget, nothing is saved and the flag is reset. The function then ends with lb_Flag,
        ' which is never assigned and so returns False.
        If _IsContractAmountExceeding = True Then
            'If contract amount has exceeded, the time entry is not saved
            _IsContractAmountExceeding = False
        Else

            If _calCompTimeOtime Is Nothing Then _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)

            _calCompTimeOtime.ActivityCode = _ActivityID
            _calCompTimeOtime.EmployeeDataTable = _EmployeeTable
            _calCompTimeOtime.aHours = _aHours
            _calCompTimeOtime.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
            _calCompTimeOtime.TimeEntryDate = _TEDate

            ' The calculator gets the activity, employee table, actual hours and date. Its aHours
            ' becomes this row's hours, and ExtraHours, IsOTEntry and IsCompTimeEntry decide
            ' whether a second row is needed.
            _calCompTimeOtime.CalculateOverTimeCompTime()

            _aHours = _calCompTimeOtime.aHours
            _TEHours = _aHours

            ' Overflow case: any regular part is saved first, with missing rates filled from
            ' non-overtime rates and its stop slot set to start + regular hours. Example: if the
            ' calculator reports 8 regular and 2 extra for 10 hours, rows of 8 and 2 hours are
            ' saved. The first SaveRecord's result is not checked, and the method returns the
            ' second one's.
            If _calCompTimeOtime.ExtraHours > 0 Then
                If _calCompTimeOtime.aHours > 0 Then
                    Dim Dblamount As Double

                    ' Dblamount keeps the original stop slot, so the second row can end where the
                    ' entry did while starting where the first row stopped.
                    Dblamount = _StopTime

                    If _TEBillRate = 0.0 Or _TECostRate = 0.0 Then
                        _objCorrectrates.IsOverTime = False
                        _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                        _objCorrectrates.GetRates(_TEBillRate, _TECostRate)
                    End If

                    If _TEID <> String.Empty Then
                        guid = _TEID
                    Else
                        guid = System.Guid.NewGuid.ToString
                    End If


                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = guid
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray & "," & guid
                    End If

                    Try
                        _StopTime = GetTimeSlotValue(_sstartTime.AddHours(_aHours).ToLongTimeString, _minTimeIncr.ToString, _SSTimeIncr)
                    Catch ex As Exception

                    End Try

                    SaveRecord(guid)
                    _TEID = String.Empty

                    _StartTime = _StopTime
                    _StopTime = Dblamount
                End If
                ' For the second row, TEHours is the original minus the regular hours and aHours
                ' is the calculator's ExtraHours. The overtime and comp flags come from the
                ' calculator, with True becoming -1. Rates are cleared so GetRates can supply the
                ' ones for that flag.
                _TEHours = ld_CalculatedTEHours - _aHours
                _aHours = _calCompTimeOtime.ExtraHours
                _TEOT = CInt(_calCompTimeOtime.IsOTEntry)
                _TECompTime = CInt(_calCompTimeOtime.IsCompTimeEntry)
                _TEBillRate = 0.0
                _TECostRate = 0.0

                'Get Non billable Rates
                _objCorrectrates.IsOverTime = CType(_TEOT, Boolean)
                _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                _objCorrectrates.GetRates(_TEBillRate, _TECostRate)

                If _TEID <> String.Empty Then
                    guid = _TEID
                Else
                    guid = System.Guid.NewGuid.ToString
                End If

                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = guid
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray & "," & guid
                End If
                Return SaveRecord(guid)
            Else
                ' With no overflow, the calculator's overtime flag is applied only if the caller
                ' did not already mark overtime. Marking it clears the rates so that overtime
                ' rates are looked up. Comp time always follows the calculator.
                If _TEOT = 0 Then
                    _TEOT = CInt(_calCompTimeOtime.IsOTEntry)

                    If _TEOT Then
                        _TEBillRate = 0.0
                        _TECostRate = 0.0
                    End If
                End If

                _TECompTime = CInt(_calCompTimeOtime.IsCompTimeEntry)

                ' If either rate is 0, both are replaced from the lookup, including a rate the
                ' caller had set.
                If _TEBillRate = 0.0 Or _TECostRate = 0.0 Then
                    _objCorrectrates.IsOverTime = CType(_TEOT, Boolean)
                    _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                    _objCorrectrates.GetRates()

                    _TEBillRate = _objCorrectrates.BillRate
                    _TECostRate = _objCorrectrates.CostRate
                End If

                'insert record
                _TEHours = ld_CalculatedTEHours

                If _TEID <> String.Empty Then
                    guid = _TEID
                Else
                    guid = System.Guid.NewGuid.ToString
                End If

                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = guid
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray & "," & guid
                End If


                ' The row is saved with the originally entered TEHours, while aHours keeps the
                ' calculator's value.
                _TEHours = ld_CalculatedTEHours

                Return SaveRecord(guid)
            End If

        End If


        Return lb_Flag
    End Function


    ''' <summary>
    ''' Loads the stored entry, takes its hours back out of the project totals, deletes the row and
    ''' removes its workflow record, in that order. Nothing here ties these steps together, so a
    ''' failure partway leaves the earlier steps applied. This overload does not check the bill
    ''' status, and its DELETE syntax follows _databaseType.
    ''' </summary>
    Public Sub DeleteTimeEntry(ByVal TEID As Object)

        If GetTimeEntryDetails(CStr(TEID)) = False Then
            Exit Sub
        End If

        ' Negative hours with isDelete True make UpdateProjectTable subtract this entry's cost and
        ' billing, using the rates GetTimeEntryDetails just loaded.
        UpdateProjectTable(CDbl(_TEHours) * -1, True, _TEBillRate, _TECostRate)
        Dim cmd As SqlCommand = Nothing
        If _databaseType = DataBaseType.MSAccess Then
            cmd = New SqlCommand("DELETE FROM TimeEntry WHERE TEID={guid {" & New Guid(CStr(TEID)).ToString() & "}};", Me._Connection)

        ElseIf _databaseType = DataBaseType.SQL Then
            cmd = New SqlCommand("DELETE FROM TimeEntry WHERE TEID='{" & ff_SqlValue(CStr(TEID)) & "}'", Me._Connection)

        End If
        cmd.ExecuteNonQuery()

        'Remove the entry from the workflow
        gf_DeleteFromWorkFlow(enTables.TimeEntries, CStr(TEID), True, Nothing, Nothing)
        _ReturnMessage = "Data deleted successfully."

    End Sub

    ''' <summary>
    ''' Deletes the entry for the TEID property, refusing any entry whose bill status is P or B. The
    ''' DELETE always uses the quoted '{...}' form, whatever _databaseType is, and follows the same
    ''' ordered steps as the other overload.
    ''' </summary>
    Public Sub DeleteTimeEntry()

        If GetTimeEntryDetails(Me.TEID) = False Then
            Exit Sub
        Else
            '21065 : [Application] Preventing the deletion of time entry if time entry is billed.
            If BillStatus <> "" Then
                If BillStatus = "P" Or BillStatus = "B" Then
                    _ReturnMessage = "Billed time entry cannot be deleted."
                    Exit Sub
                End If
            End If
        End If

        UpdateProjectTable(CDbl(_TEHours) * -1, True, _TEBillRate, _TECostRate)
        Dim cmd As SqlCommand = Nothing
        cmd = New SqlCommand("DELETE FROM TimeEntry WHERE TEID='{" & ff_SqlValue(_TEID) & "}'", Me._Connection)


        cmd.ExecuteNonQuery()

        'Remove the entry from the workflow
        gf_DeleteFromWorkFlow(enTables.TimeEntries, TEID, True, Nothing, Nothing)
        _ReturnMessage = "Data deleted successfully."

    End Sub

    ''' <summary>
    ''' gets the timeentry details for aprrove timeentry form.
    ''' </summary>
    ''' <param name="TEID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetTimeEntryDetails(Optional ByVal TEID As String = "") As Boolean

        ' An empty argument reads _TEID instead. _da_TE is replaced with this lookup's adapter,
        ' and the result goes into the TimeEntryDetails table of _ds_TE, which is cleared first so
        ' it holds only the latest row.
        If TEID = "" Then
            _da_TE = New SqlDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & ff_SqlValue(_TEID) & "}'", _Connection)
        Else
            _da_TE = New SqlDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & ff_SqlValue(TEID) & "}'", _Connection)
        End If
        Dim drtesp As DataRow
        Dim dtTEDetails As New DataTable
        If _ds_TE.Tables.Contains("TimeEntryDetails") Then _ds_TE.Tables("TimeEntryDetails").Clear()
        _da_TE.Fill(_ds_TE, "TimeEntryDetails")
        dtTEDetails = _ds_TE.Tables("TimeEntryDetails")

        ' A missing row returns False with a message and leaves every field untouched.
        If dtTEDetails.Rows.Count > 0 Then
            drtesp = dtTEDetails.Rows(0)
        Else
            _ReturnMessage = "This Time Entry does not exist."
            Return False
        End If
        ' Every column is copied into its field. NULL numbers fall back to 0, except TEBill and
        ' ShowMemoOnInvoice, which fall back to -1. A NULL TEDate makes CDate throw.
        _EmployeeID = drtesp("EmployeeID") & ""
        _ProjectID = drtesp("ProjectID") & ""
        _ActivityID = drtesp("ActivityID") & ""
        If Not IsDBNull(drtesp("TEHours")) Then _TEHours = CDbl(drtesp("TEHours")) Else _TEHours = 0.0
        If Not IsDBNull(drtesp("aHours")) Then _aHours = CDbl(drtesp("aHours")) Else _aHours = 0.0
        _TEDescription = drtesp("TEDescription") & ""
        _TEDate = CDate(drtesp("TEDate"))
        If Not IsDBNull(drtesp("TEBill")) Then _TEBill = CInt(drtesp("TEBill")) Else _TEBill = -1
        If Not IsDBNull(drtesp("TEBillRate")) Then _TEBillRate = CDbl(drtesp("TEBillRate")) Else _TEBillRate = 0.0
        _TEBillStatus = IIf(IsDBNull(drtesp("TEBillStatus")), "", drtesp("TEBillStatus"))
        _TEMemo = IIf(IsDBNull(drtesp("TEMemo")), "", drtesp("TEMemo") & "")

        If Not IsDBNull(drtesp("TECostRate")) Then _TECostRate = CDbl(drtesp("TECostRate")) Else _TECostRate = 0.0
        If Not IsDBNull(drtesp("TEXtraWork")) Then _TEXtraWork = CInt(drtesp("TEXtraWork")) Else _TEXtraWork = 0
        _ProjectName = drtesp("ProjectName") & ""
        If Not IsDBNull(drtesp("TEOT")) Then _TEOT = CInt(drtesp("TEOT")) Else _TEOT = 0
        If Not IsDBNull(drtesp("TECompTime")) Then _TECompTime = CInt(drtesp("TECompTime")) Else _TECompTime = 0
        If Not IsDBNull(drtesp("TEMemoExists")) Then _TEMemoExists = CInt(drtesp("TEMemoExists")) Else _TEMemoExists = 0
        If Not IsDBNull(drtesp("TEFlag1")) Then _TEFlag1 = CInt(drtesp("TEFlag1")) Else _TEFlag1 = 0
        If Not IsDBNull(drtesp("TEFlag2")) Then _TEFlag2 = CInt(drtesp("TEFlag2")) Else _TEFlag2 = 0
        If Not IsDBNull(drtesp("TEFlag3")) Then _TEFlag3 = CInt(drtesp("TEFlag3")) Else _TEFlag3 = 0
        If Not IsDBNull(drtesp("TEPosted")) Then _TEPosted = CInt(drtesp("TEPosted")) Else _TEPosted = 0
        If Not IsDBNull(drtesp("TETax1")) Then _TETax1 = CDbl(drtesp("TETax1")) Else _TETax1 = 0.0
        If Not IsDBNull(drtesp("TETax2")) Then _TETax2 = CDbl(drtesp("TETax2")) Else _TETax2 = 0.0
        If Not IsDBNull(drtesp("TETax3")) Then _TETax3 = CDbl(drtesp("TETax3")) Else _TETax3 = 0.0
        If Not IsDBNull(drtesp("TETaxFlag")) Then _TETaxFlag = drtesp("TETaxFlag") Else _TETaxFlag = 0
        If Not IsDBNull(drtesp("IsSub")) Then _isSub = drtesp("IsSub") Else _isSub = 0
        _Other1 = drtesp("Other1") & ""
        _Other2 = drtesp("Other2") & ""
        _Other3 = drtesp("Other3") & ""
        If Not IsDBNull(drtesp("CreatedOn")) Then _CreatedOn = CDate(drtesp("CreatedOn")) Else _CreatedOn = New Date
        Try
            ' Stored slot values are turned back into times through ConvertToTimeFormat, with NULL
            ' read as 0. A failed conversion keeps the previous time.
            _sstartTime = CDate(_GeneralTEFunction.ConvertToTimeFormat(CDbl(IIf(IsDBNull(drtesp("StartTime")), 0, (drtesp("StartTime"))))))

        Catch ex As Exception

        End Try
        Try
            _sstopTime = CDate(_GeneralTEFunction.ConvertToTimeFormat(CDbl(IIf(IsDBNull(drtesp("StopTime")), 0, drtesp("StopTime")))))

        Catch ex As Exception

        End Try

        _ApprovedBy = IIf(IsDBNull(drtesp("ApprovedBy")), "", drtesp("ApprovedBy"))
        If Not IsDBNull(drtesp("ApprovalStatus")) Then _ApprovalStatus = CInt(drtesp("ApprovalStatus")) Else _ApprovalStatus = 0

        Try
            ' Reading a column absent from the result throws, so TEOther1 falls back to empty when
            ' the table lacks it.
            _TEOther1 = drtesp("TEOther1") & ""
        Catch ex As Exception
            _TEOther1 = String.Empty
        End Try

        ' After a load neither memo flag is 99, so a later UpdateTimeEntry always writes both
        ' columns.
        If Not IsDBNull(drtesp("ShowMemoOnInvoice")) Then _ShowMemoOnInvoice = CInt(drtesp("ShowMemoOnInvoice")) Else _ShowMemoOnInvoice = -1
        If Not IsDBNull(drtesp("ShowMemoOnJournal")) Then _ShowMemoOnJournal = CInt(drtesp("ShowMemoOnJournal")) Else _ShowMemoOnJournal = 0
        ' Account IDs are read only for versions above 12, matching the save and update paths.
        If _WebSuiteVersion > 12 Then
            _IncomeAccountID = drtesp("IncomeAccountID") & ""
            _ExpenseAccountID = drtesp("ExpenseAccountID") & ""
        End If

        Return True
    End Function

End Class
End Namespace
