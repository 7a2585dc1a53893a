' Creates, edits, loads and deletes rows of the TimeEntry table through OleDb, for an Access or a
' SQL database type, and keeps the matching Project row's labor cost and bill totals in step. A
' caller fills the Project, Activity and Employee tables and the entry properties, then calls
' InsertTimeEntry, UpdateTimeEntry or DeleteTimeEntry. Each of these runs its checks first: the
' prevent rule, the contract budget, control hours, zero or negative hours, and the approval
' settings. InsertTimeEntry may pass hours to UpdateProjectTable and to the comp-time calculator,
' which can split one request into several rows, each written by SaveRecord under a new GUID. The
' shared adapter and table are rebuilt by GetTEDataTableSchema before each write, and results come
' back through ReturnMessage, ErrorMessage and InsertedGUIDArray. Several steps read
' HttpContext.Current session values, so calls need a live web request.
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports WebSuite.BQENUMS
Imports WebSuite.BQWS_EmployeeProjectData
Imports WebSuite.DORVEDOR_TimeEntry

Namespace BQWS_TimeEntry

    Public Class TimeEntry
        ''' <summary>
        ''' Key of the entry; empty means a new entry, for which fp_OriginalAmount returns 0.
        ''' SaveRecord replaces it with the GUID it writes, and UpdateTimeEntry, GetTimeEntryDetails
        ''' and the parameterless DeleteTimeEntry use it to find the stored row.
        ''' </summary>
        Private _TEID As String = String.Empty
        Private _EmployeeID As String = String.Empty
        Private _ProjectID As String = String.Empty
        Private _ActivityID As String = String.Empty
        Private _TEDescription As String = String.Empty
        ''' <summary>
        ''' Nothing gives the Date default of 1 January in year 1; the value is written to the row
        ''' and the journal as is, so callers set a real date before saving.
        ''' </summary>
        Private _TEDate As Date = Nothing
        ''' <summary>
        ''' Billable flag in the VB convention of -1 for True and 0 for False; every billable test
        ''' in this class compares to -1, so any other nonzero value counts as non-billable.
        ''' </summary>
        Private _TEBill As Integer = -1
        Private _TEBillRate As Double = 0.0
        Private _TEBillStatus As String = String.Empty
        Private _TEMemo As String = String.Empty
        Private _TEClassification As String = String.Empty
        Private _TransactionID As String = String.Empty
        Private _TECostRate As Double = 0.0
        Private _TEXtraWork As Integer = 0
        Private _ExtraHours As Double = 0.0
        Private _TransNumOld As Integer = Nothing
        ''' <summary>
        ''' Starts as Nothing; VB string comparison treats Nothing as equal to an empty string, so
        ''' SaveRecord skips the ProjectName column until a project table or a loaded row supplies a
        ''' name.
        ''' </summary>
        Private _ProjectName As String
        ''' <summary>
        ''' The overtime, memo-exists, flag and posted fields are Integers; assigning True to them,
        ''' as several methods do, stores -1, and False stores 0.
        ''' </summary>
        Private _TEOT As Integer = 0
        Private _TEMemoExists As Integer = 0
        Private _TEFlag1 As Integer = 0
        Private _TEFlag2 As Integer = 0
        Private _TEFlag3 As Integer = 0
        Private _TEPosted As Integer = 0
        ''' <summary>
        ''' Tax percentages; the contract amounts in fp_OriginalAmount,
        ''' ff_ContractAmountSpentByCurrentEntry and the totals in UpdateProjectTable use hours ×
        ''' rate × (1 + (Tax1 + Tax2 + Tax3) / 100), so 8 hours at 100 with taxes 5, 0 and 0 give
        ''' 840.
        ''' </summary>
        Private _TETax1 As Double = 0.0
        Private _TETax2 As Double = 0.0
        Private _TETax3 As Double = 0.0
        ''' <summary>
        ''' Stays -1 until InsertTimeEntry sets it to False (0) for a NoTax project or when all
        ''' three taxes end at zero; it is written on both insert and update.
        ''' </summary>
        Private _TETaxFlag As Integer = -1
        ''' <summary>
        ''' Both memo switches start at 99; while a switch is still 99, SaveRecord and
        ''' UpdateTimeEntry leave its column out of the row, and the journal step treats 99 like any
        ''' other nonzero value.
        ''' </summary>
        Private _ShowMemoOnInvoice As Integer = 99
        Private _ShowMemoOnJournal As Integer = 99
        Private _VendorBillID As String = String.Empty
        ''' <summary>
        ''' Two hour counts kept apart: saves round both with GeneralTimeEntry.RedoHours to the
        ''' minimum increment, except that EvaluateApplyToBHoursOnly stores aHours as given; the
        ''' contract math uses _TEHours, while the control-hours check and the comp-time calculator
        ''' use _aHours.
        ''' </summary>
        Private _aHours As Double = 0.0
        Private _TEHours As Double = 0.0
        Private _isSub As Integer = Nothing
        ''' <summary>
        ''' Integer time slots derived from the StartTime and StopTime properties through
        ''' GetTimeSlotValue; InsertTimeEntry and UpdateTimeEntry derive them just before writing.
        ''' </summary>
        Private _StartTime As Integer = Nothing
        Private _StopTime As Integer = Nothing
        Private _TECompTime As Integer = 0
        Private _LastUpdated As Date = Nothing
        Private _ApprovedBy As String = String.Empty
        Private _QBLinkID As String = String.Empty
        Private _ApprovalStatus As Integer = 0
        ''' <summary>
        ''' Written to the WUD column only by SaveRecord; nothing in this class changes it from 1.0.
        ''' </summary>
        Private _WUD As Double = 1.0
        Private _SBALinkID As String = String.Empty
        Private _PTLinkID As String = String.Empty
        Private _MYOBLinkID As Integer
        ''' <summary>
        ''' One connection shared by this object and its helpers; the adapter and command builder
        ''' below are replaced by GetTEDataTableSchema and GetTimeEntryDetails, so only the latest
        ''' query's adapter is live.
        ''' </summary>
        Private _Connection As OleDbConnection = Nothing
        Private _databaseType As BQWS_DataBaseType = BQWS_DataBaseType.MSAccess
        ''' <summary>
        ''' Used only by GetTimeEntryDetails, which fills and then clears its TimeEntryDetails
        ''' table; writes go through _dt_TE instead.
        ''' </summary>
        Private _ds_TE As DataSet = Nothing
        Private _dt_TE As DataTable = Nothing
        Private _da_TE As OleDbDataAdapter = Nothing
        Private _cb_TE As OleDbCommandBuilder = Nothing
        ''' <summary>
        ''' Lookup rows for the entry, set through the table properties, which also copy the IDs
        ''' from the first row. InsertTimeEntry reads Rows(0) of all three without a null check, so
        ''' all three must be set before it is called.
        ''' </summary>
        Private _ProjectTable As DataTable = Nothing
        Private _ActivityTable As DataTable = Nothing
        Private _EmployeeTable As DataTable = Nothing
        ''' <summary>
        ''' ErrorMessage holds exception text and ReturnMessage the user-facing outcome; neither is
        ''' reset at the start of a call, so each keeps its value until a later step overwrites it.
        ''' </summary>
        Private _ErrorMessage As String = String.Empty
        Private _ReturnMessage As String = String.Empty
        ''' <summary>
        ''' Passed on to the rates helper and the comp-time calculator whenever they are configured.
        ''' </summary>
        Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
        Private _GeneralTEFunction As GeneralTimeEntry = Nothing
        ''' <summary>
        ''' Both default to the moment the object was built; start and stop slots are computed from
        ''' their time of day formatted as h:mm:ss tt.
        ''' </summary>
        Private _sstartTime As DateTime = Now()
        Private _sstopTime As DateTime = Now()
        ''' <summary>
        ''' Step used for rounding hours with RedoHours and for converting times to slots with
        ''' GetTimeSlotValue.
        ''' </summary>
        Private _minTimeIncr As Double = 0.25
        ''' <summary>
        ''' When False, SaveRecord refuses any row whose overtime flag is nonzero, returning False
        ''' without setting a message.
        ''' </summary>
        Private _allowOTEntry As Boolean = True
        Private _calCompTimeOtime As CalculateCompTimeOverTime = Nothing
        Private _objCorrectRates As RatesForTimeEntry = Nothing
        Private _objEmpProjData As EmployeeProjectData = Nothing
        Private _TEOther1 As String = String.Empty
        ''' <summary>
        ''' Passed as text to GetTimeSlotValue together with the minimum increment.
        ''' </summary>
        Private _SSTimeIncr As String = "15"
        ''' <summary>
        ''' Set by UpdateProjectTable when a stop-at-limit project would go over its contract;
        ''' InsertTimeEntry resets it at the start and returns False when it is set.
        ''' </summary>
        Private _IsContractAmountExceeding As Boolean = False
        ''' <summary>
        ''' Comma-separated TEIDs written by the last InsertTimeEntry call, in save order, for
        ''' example a billable row followed by its non-billable remainder; reset to empty at the
        ''' start of each insert.
        ''' </summary>
        Private _InsertedGUIDArray As String = String.Empty
        Private _Other1 As String = String.Empty
        Private _Other2 As String = String.Empty
        Private _Other3 As String = String.Empty
        Private _CreatedOn As Date = Nothing
        ''' <summary>
        ''' Set through string properties; when EvaluateTEBillableOnly is True, only billable
        ''' (TEBill -1) entries count toward the contract amount.
        ''' </summary>
        Private _EvaluateTEBillableOnly As Boolean = False
        Private _EvaluateApplyToBHoursOnly As Boolean = False
        Private _TEIncomeAccountID As String = ""
        Private _TEExpenseAccountID As String = ""

        ''' <summary>
        ''' Every helper gets the same connection and database type, and the schema-only query (1=2
        ''' matches no row) gives _dt_TE its columns and readies the adapter and command builder, so
        ''' the object can save immediately.
        ''' </summary>
        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As BQWS_DataBaseType)
            _Connection = Connection
            _databaseType = DatabaseType
            _ds_TE = New DataSet
            _dt_TE = New DataTable
            _GeneralTEFunction = New GeneralTimeEntry(Connection)
            _calCompTimeOtime = New CalculateCompTimeOverTime(Connection, DatabaseType)
            _objCorrectRates = New RatesForTimeEntry(Connection)
            _objEmpProjData = New EmployeeProjectData(Connection, DatabaseType)
            GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE 1=2")
        End Sub

        ''' <summary>
        ''' Write-only rounding step for hours and for the start and stop slots.
        ''' </summary>
        WriteOnly Property MinimumTimeIncrement() As Double
            Set(ByVal value As Double)
                _minTimeIncr = value
            End Set
        End Property

        ''' <summary>
        ''' Write-only switch checked at the top of SaveRecord.
        ''' </summary>
        WriteOnly Property AllowOverTime() As Boolean
            Set(ByVal value As Boolean)
                _allowOTEntry = value
            End Set
        End Property

        Property SSTimeIncr() As String
            Get
                Return _SSTimeIncr
            End Get
            Set(ByVal value As String)
                _SSTimeIncr = value
            End Set
        End Property

        ''' <summary>
        ''' Time-of-day sources for the start and stop slots; only the time part matters, since it
        ''' is formatted as h:mm:ss tt before conversion. GetTimeEntryDetails overwrites both from
        ''' the stored slots.
        ''' </summary>
        Property StartTime() As DateTime
            Get
                Return _sstartTime
            End Get
            Set(ByVal value As DateTime)
                _sstartTime = value
            End Set
        End Property

        Property StopTime() As DateTime
            Get
                Return _sstopTime
            End Get
            Set(ByVal value As DateTime)
                _sstopTime = value
            End Set
        End Property

        Property ProjectTable() As DataTable
            Get
                Return _ProjectTable
            End Get
            Set(ByVal value As DataTable)
                ' A null or empty table is ignored and the previous one kept. Setting a table also
                ' overwrites ProjectID and ProjectName from its first row, so assign ProjectID
                ' after the table if they must differ. Later checks read PreventTEEL, StopatLimit,
                ' ProjectConType, NoTax and AutoApproveTE from that same first row.
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then
                    _ProjectTable = value
                    _ProjectID = _ProjectTable.Rows(0)("ProjectID")
                    _ProjectName = _ProjectTable.Rows(0)("ProjectName")
                End If
            End Set
        End Property

        Property TEClassification() As String
            Get

                Return _TEClassification
            End Get
            Set(ByVal value As String)
                _TEClassification = value
            End Set
        End Property

        Property TEIncomeAccountID() As String
            Get
                Return _TEIncomeAccountID
            End Get
            Set(ByVal value As String)
                _TEIncomeAccountID = value
            End Set
        End Property

        Property TEExpenseAccountID() As String
            Get
                Return _TEExpenseAccountID
            End Get
            Set(ByVal value As String)
                _TEExpenseAccountID = value
            End Set
        End Property

        Property ActivityTable() As DataTable
            Get
                Return _ActivityTable
            End Get
            Set(ByVal value As DataTable)
                ' Same ignore-empty rule; InsertTimeEntry reads AC_Memo, Tax1_Rate to Tax3_Rate
                ' and ActivityDescription from the first row as defaults.
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then
                    _ActivityTable = value
                    _ActivityID = _ActivityTable.Rows(0)("ActivityID")
                End If
            End Set
        End Property

        Property EmployeeTable() As DataTable
            Get
                Return _EmployeeTable
            End Get
            Set(ByVal value As DataTable)
                ' Same ignore-empty rule; the first row's AutoApproveTime drives automatic
                ' approval on insert and update.
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then
                    _EmployeeTable = value
                    _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID")
                End If
            End Set
        End Property

        Property Description() As String
            Get
                Return _TEDescription
            End Get
            Set(ByVal value As String)
                _TEDescription = value
            End Set
        End Property

        Property TEOther1() As String
            Get
                Return _TEOther1
            End Get
            Set(ByVal value As String)
                _TEOther1 = value
            End Set
        End Property

        Property TEID() As String
            Get
                Return _TEID
            End Get
            Set(ByVal value As String)
                _TEID = value
            End Set
        End Property

        Property EmployeeID() As String
            Get
                Return _EmployeeID
            End Get
            Set(ByVal value As String)
                _EmployeeID = value
            End Set
        End Property

        Property ProjectID() As String
            Get
                Return _ProjectID
            End Get
            Set(ByVal value As String)
                _ProjectID = value
            End Set
        End Property

        Property ActivityID() As String
            Get
                Return _ActivityID
            End Get
            Set(ByVal value As String)
                _ActivityID = value
            End Set
        End Property

        ReadOnly Property ProjectName() As String
            Get
                Return _ProjectName
            End Get
        End Property

        Property TEDate() As Date
            Get
                Return _TEDate
            End Get
            Set(ByVal value As Date)
                _TEDate = value
            End Set
        End Property

        Property Billable() As Integer
            Get
                Return _TEBill
            End Get
            Set(ByVal value As Integer)
                _TEBill = value
            End Set
        End Property

        Property BillRate() As Double
            Get
                Return _TEBillRate
            End Get
            Set(ByVal value As Double)
                _TEBillRate = value
            End Set
        End Property

        Property CostRate() As Double
            Get
                Return _TECostRate
            End Get
            Set(ByVal value As Double)
                _TECostRate = value
            End Set
        End Property

        Property BillStatus() As String
            Get
                Return _TEBillStatus
            End Get
            Set(ByVal value As String)
                _TEBillStatus = value
            End Set
        End Property

        Property Memo() As String
            Get
                Return _TEMemo
            End Get
            Set(ByVal value As String)
                _TEMemo = value
                ' Keeps the memo flag in step: -1 when the memo has text, 0 when it is empty. A
                ' Nothing value would throw on Length.
                If _TEMemo.Length > 0 Then
                    _TEMemoExists = True
                Else
                    _TEMemoExists = False
                End If
            End Set
        End Property

        Property ExtraWork() As Integer
            Get
                Return _TEXtraWork
            End Get
            Set(ByVal value As Integer)
                _TEXtraWork = value
            End Set
        End Property

        Property IsOverTime() As Boolean
            Get
                ' Boolean view over the Integer overtime field: any nonzero value reads as True,
                ' and assigning True stores -1.
                Return _TEOT
            End Get
            Set(ByVal value As Boolean)
                _TEOT = value
            End Set
        End Property

        Property Flag1() As Integer
            Get
                Return _TEFlag1
            End Get
            Set(ByVal value As Integer)
                _TEFlag1 = value
            End Set
        End Property

        Property Flag2() As Integer
            Get
                Return _TEFlag2
            End Get
            Set(ByVal value As Integer)
                _TEFlag2 = value
            End Set
        End Property

        Property Flag3() As Integer
            Get
                Return _TEFlag3
            End Get
            Set(ByVal value As Integer)
                _TEFlag3 = value
            End Set
        End Property

        Property IsApproved() As Integer
            Get
                Return _TEPosted
            End Get
            Set(ByVal value As Integer)
                _TEPosted = value
            End Set
        End Property

        Property ApprovedBy() As String
            Get
                Return _ApprovedBy
            End Get
            Set(ByVal value As String)
                _ApprovedBy = value
            End Set
        End Property

        Property ApprovalStatus() As Integer
            Get
                Return _ApprovalStatus
            End Get
            Set(ByVal value As Integer)
                _ApprovalStatus = value
            End Set
        End Property

        Property Tax1() As Double
            Get
                Return _TETax1
            End Get
            Set(ByVal value As Double)
                _TETax1 = value
            End Set
        End Property

        Property Tax2() As Double
            Get
                Return _TETax2
            End Get
            Set(ByVal value As Double)
                _TETax2 = value
            End Set
        End Property

        Property Tax3() As Double
            Get
                Return _TETax3
            End Get
            Set(ByVal value As Double)
                _TETax3 = value
            End Set
        End Property

        Property ShowMemoOnInvoice() As Boolean
            Get
                ' Boolean over an Integer that starts at 99, so the getter reports True until it
                ' is set; assigning either Boolean replaces 99, which makes saves write the
                ' column.
                Return _ShowMemoOnInvoice
            End Get
            Set(ByVal value As Boolean)
                _ShowMemoOnInvoice = value
            End Set
        End Property

        Property ShowMemoOnJournal() As Boolean
            Get
                Return _ShowMemoOnJournal
            End Get
            Set(ByVal value As Boolean)
                _ShowMemoOnJournal = value
            End Set
        End Property

        Property VendorBillID() As String
            Get
                Return _VendorBillID
            End Get
            Set(ByVal value As String)
                _VendorBillID = value
            End Set
        End Property

        Property Other1() As String
            Get
                Return _Other1
            End Get
            Set(ByVal value As String)
                _Other1 = value
            End Set
        End Property

        Property Other2() As String
            Get
                Return _Other2
            End Get
            Set(ByVal value As String)
                _Other2 = value
            End Set
        End Property

        Property Other3() As String
            Get
                Return _Other3
            End Get
            Set(ByVal value As String)
                _Other3 = value
            End Set
        End Property

        Property CreatedOn() As Date
            Get
                Return _CreatedOn
            End Get
            Set(ByVal value As Date)
                _CreatedOn = value
            End Set
        End Property

        Property EvaluateTEBillableOnly() As String
            Get
                ' Stored as a Boolean but exposed as text: the setter uses CBool, so values such
                ' as "True", "False" or "0" work and other text throws InvalidCastException; the
                ' getter returns "True" or "False".
                Return _EvaluateTEBillableOnly
            End Get
            Set(ByVal value As String)
                _EvaluateTEBillableOnly = CBool(value)
            End Set
        End Property

        Property EvaluateApplyToBHoursOnly() As String
            Get
                ' Same text handling; when True, the aHours column is saved exactly as given
                ' instead of being rounded.
                Return _EvaluateApplyToBHoursOnly
            End Get
            Set(ByVal value As String)
                _EvaluateApplyToBHoursOnly = CBool(value)
            End Set
        End Property

        Property aHours() As Double
            Get
                Return _aHours
            End Get
            Set(ByVal value As Double)
                _aHours = value
            End Set
        End Property

        Property TEHours() As Double
            Get
                Return _TEHours
            End Get
            Set(ByVal value As Double)
                _TEHours = value
            End Set
        End Property

        Property IsSub() As Integer
            Get
                Return _isSub
            End Get
            Set(ByVal value As Integer)
                _isSub = value
            End Set
        End Property

        Property IsCompTime() As Integer
            Get
                Return _TECompTime
            End Get
            Set(ByVal value As Integer)
                _TECompTime = value
            End Set
        End Property

        ''' <summary>
        ''' Exception text from LockAtContractAmount or SaveRecord; the class never resets it.
        ''' </summary>
        ReadOnly Property ErrorMessage() As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' Outcome text for the user; check the Boolean result as well, since UpdateTimeEntry can
        ''' return False alongside a success message.
        ''' </summary>
        ReadOnly Property ReturnMessage() As String
            Get
                Return _ReturnMessage
            End Get
        End Property

        WriteOnly Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
            Set(ByVal value As Boolean)
                _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the helper whose ConvertToTimeFormat turns stored slots back into times in
        ''' GetTimeEntryDetails; RedoHours and GetTimeSlotValue are called through the type name and
        ''' are unaffected.
        ''' </summary>
        WriteOnly Property GeneralTimeEntry() As GeneralTimeEntry
            Set(ByVal value As GeneralTimeEntry)
                _GeneralTEFunction = value
            End Set
        End Property

        ''' <summary>
        ''' Injectable comp-time and overtime calculator; UpdateTimeEntry and InsertTimeEntry
        ''' rebuild it if it was set to Nothing.
        ''' </summary>
        Property ComputeCompTime() As CalculateCompTimeOverTime
            Get
                Return _calCompTimeOtime
            End Get
            Set(ByVal value As CalculateCompTimeOverTime)
                _calCompTimeOtime = value
            End Set
        End Property

        ''' <summary>
        ''' Injectable rates helper; unlike the calculator it is never rebuilt, so it must not be
        ''' Nothing when InsertTimeEntry runs.
        ''' </summary>
        Property GetCorrectRates() As RatesForTimeEntry
            Get
                Return _objCorrectRates
            End Get
            Set(ByVal value As RatesForTimeEntry)
                _objCorrectRates = value
            End Set
        End Property

        Property InsertedGUIDArray() As String
            Get
                Return _InsertedGUIDArray
            End Get
            Set(ByVal value As String)
                _InsertedGUIDArray = value
            End Set
        End Property

        ''' <summary>
        ''' Points the shared adapter at sql, fills _dt_TE and builds a command builder so that
        ''' _da_TE.Update can generate INSERT and UPDATE commands; updates need a primary key in the
        ''' selected table. Fill appends to rows already in _dt_TE, so a caller that wants only the
        ''' query's rows clears the table first, as UpdateTimeEntry does.
        ''' </summary>
        Private Sub GetTEDataTableSchema(ByVal sql As String)
            _da_TE = New OleDbDataAdapter(sql, _Connection)
            Try
                ' A failing fill is retried once after one second; a second failure propagates to
                ' the caller.
                _da_TE.Fill(_dt_TE)
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                _da_TE.Fill(_dt_TE)
            End Try

            If _cb_TE IsNot Nothing Then
                _cb_TE = Nothing
            End If
            ' OverwriteChanges makes generated UPDATE commands match on the primary key only, so
            ' the last writer wins instead of a concurrency error being raised.
            _cb_TE = New OleDbCommandBuilder(_da_TE)
            _cb_TE.ConflictOption = ConflictOption.OverwriteChanges
        End Sub

        ''' <summary>
        ''' Returns True when the entry must be refused, with the reason in ReturnMessage. It reads
        ''' the first row of ProjectTable, and when no branch returns it falls through with the
        ''' default False. A zero contract amount, an amount still within the contract, or an
        ''' unmatched StopatLimit value therefore lets the entry through.
        ''' </summary>
        Function LockAtContractAmount(Optional ByVal pPrevAmt As Double = 0.0) As Boolean
            Dim lv_ProjectSpent As Double
            Dim lv_ContractAmount As Double
            Dim lv_ContractType As String = ""
            Try

                Dim lv_CurBudWoExp As Double
                Dim lv_CurExpAmountSpent As Double
                Dim lv_ContractAmountSpent As Double

                ' Null totals default to zero and a null contract type to Hourly.
                If IsDBNull(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra")) = False Then
                    lv_CurBudWoExp = _ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra")
                Else
                    lv_CurBudWoExp = 0.0
                End If
                If IsDBNull(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost")) = False Then
                    lv_CurExpAmountSpent = _ProjectTable.Rows(0)("calc_TotNonReimbExpCost")
                Else
                    lv_CurExpAmountSpent = 0.0
                End If


                If IsDBNull(_ProjectTable.Rows(0)("ProjectConAmt")) = False Then
                    lv_ContractAmount = _ProjectTable.Rows(0)("ProjectConAmt")
                Else
                    lv_ContractAmount = 0.0
                End If


                If IsDBNull(_ProjectTable.Rows(0)("ProjectConType")) = False Then
                    lv_ContractType = _ProjectTable.Rows(0)("ProjectConType")
                Else
                    lv_ContractType = "Hourly"
                End If
                ' The prevent rule blocks before any budget math, even on projects without a
                ' contract amount.
                If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then
                    _ReturnMessage = "You cannot record entries, because Prevent TE rule is set ON for the selected project."
                    Return True
                End If

                ' A zero or null contract amount skips the budget check entirely.
                If lv_ContractAmount <> 0 Then

                    '03/19/07 - Added to add a parameter to tell whether to evaluate this based on the Projects Prev. Spent or Total Spent.
                    gp_ContractAmountSpent(_ProjectTable.Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _ProjectTable.Rows(0)("ExpPartofContract"), lv_ContractAmountSpent, lv_ProjectSpent) '02/27/06
                    ' Spent is the amount gp_ContractAmountSpent leaves in lv_ContractAmountSpent,
                    ' plus this entry, minus what the stored copy of this entry already counted,
                    ' so an edit is not counted twice. Example: contract 1000 and spent 950,
                    ' including this entry's stored 50; a new amount of 80 gives 980 and passes,
                    ' while 120 gives 1020 and is over.
                    lv_ContractAmountSpent = lv_ContractAmountSpent + ff_ContractAmountSpentByCurrentEntry(_ProjectTable.Rows(0)("ExpPartofContract")) - fp_OriginalAmount(_ProjectTable.Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _TEID)

                    If lv_ContractAmount < lv_ContractAmountSpent Then 'If yes

                        ' StopatLimit -1 refuses over-budget entries outright.
                        If _ProjectTable.Rows(0)("StopatLimit") = -1 Then
                            _ReturnMessage = "Settings for this project prevent entries when over-budget."
                            Return True
                        ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = 0 Then
                            ' For contract types other than Hourly, Cost + Percentage and Cost +
                            ' Fixed Fee, an over-budget billable entry is turned non-billable and
                            ' allowed, with a notice; the three listed types are allowed unchanged
                            ' and without a notice.
                            If _ProjectTable.Rows(0)("ProjectConType") <> "Hourly" And _ProjectTable.Rows(0)("ProjectConType") <> "Cost + Percentage" And _ProjectTable.Rows(0)("ProjectConType") <> "Cost + Fixed Fee" Then
                                If _TEBill = -1 Then _TEBill = 0 '04/06/08
                                _ReturnMessage = "You have exceeded the contract amount. Hours will be adjusted to fit within the contract amount. If applicable a Non-Billable time entry will be added for the remaining time."
                            End If
                            Return False
                        ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = -1 Then
                            Return False
                        End If
                    End If
                End If 'If lv_ContractAmount=0 then



            Catch Exp As Exception
                ' Any exception, such as a missing column, is kept in ErrorMessage and the
                ' function returns False, so the caller proceeds.
                _ErrorMessage = Exp.Message
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Returns the contract amount already stored for entry ls_CurTEID in the project: hours ×
        ''' rate plus tax, so 8 h at 100 with taxes 5, 0 and 0 give 840. Extra-work rows never
        ''' count, and with lb_EvaluateTEBillableOnly only a billable row counts; an empty scalar
        ''' result gives 0.
        ''' </summary>
        Function fp_OriginalAmount(ByVal ls_ProjectID As String, ByVal lb_EvaluateTEBillableOnly As Boolean, ByVal ls_CurTEID As String) As Double
            Dim i As Double = 0.0

            If ls_CurTEID = "" Then 'No original amount for new time entry
                Return i
            End If

            Dim ldbSql As String
            Dim ls_AmountSpent As String

            If lb_EvaluateTEBillableOnly = False Then

                ' The tax factor is applied inside the SQL with the same formula as
                ' ff_ContractAmountSpentByCurrentEntry, so both sides of the limit test are priced
                ' alike.
                ldbSql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                '04/25/05 - Added to take care of Extra Work Hrs.
                ldbSql = ldbSql & " From TimeEntry Where TEXtraWork=0 AND ProjectID='" & SqlText(ls_ProjectID) & "'"

                ' Access needs a {guid {...}} literal, while the other type gets the braced GUID
                ' as quoted text; on the Access path GuidText throws FormatException for non-GUID
                ' text before any query runs.
                If _databaseType = BQWS_DataBaseType.MSAccess Then
                    ldbSql = ldbSql & " AND TEID={guid {" & GuidText(ls_CurTEID) & "}};"
                Else
                    ldbSql = ldbSql & " AND TEID='{" & SqlText(ls_CurTEID) & "}';"
                End If

                ls_AmountSpent = gf_ExecuteQueryScalar(ldbSql, _Connection) 'Executes the Sql
                If ls_AmountSpent <> "" Then
                    i = CDbl(ls_AmountSpent)
                End If

            Else

                ' Same query, restricted to billable rows (TEBill = -1).
                ldbSql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                ldbSql = ldbSql & " From TimeEntry Where TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & SqlText(ls_ProjectID) & "'"

                If _databaseType = BQWS_DataBaseType.MSAccess Then
                    ldbSql = ldbSql & " AND TEID={guid {" & GuidText(ls_CurTEID) & "}};"
                Else
                    ldbSql = ldbSql & " AND TEID='{" & SqlText(ls_CurTEID) & "}';"
                End If

                ls_AmountSpent = gf_ExecuteQueryScalar(ldbSql, _Connection) 'Executes the Sql
                If ls_AmountSpent <> "" Then
                    i = CDbl(ls_AmountSpent)
                End If
            End If

            Return i

        End Function

        ''' <summary>
        ''' Amount this object's in-memory entry adds to the contract: hours × bill rate × (1 +
        ''' taxes / 100), so 7.5 h at 120 with taxes 8, 0 and 0 give 972. Extra-work entries add 0,
        ''' and so do non-billable ones when EvaluateTEBillableOnly is set. Both branches on
        ''' lb_ExpPartOfContractAmt apply the same rules.
        ''' </summary>
        Private Function ff_ContractAmountSpentByCurrentEntry(ByVal lb_ExpPartOfContractAmt As Boolean) As Double
            Dim lv_ContractAmtRunningTotal As Double = 0.0
            Dim ls_ContractStop As String = ""
            If _ProjectTable Is Nothing Then
                ls_ContractStop = "0"
            Else
                ' StopatLimit is compared as text; a missing table or a null value counts as "0".
                ls_ContractStop = (_ProjectTable.Rows(0)("StopatLimit")) & ""
            End If
            If ls_ContractStop = "" Then
                ls_ContractStop = "0"
            End If

            ' A new entry (empty TEID) on a project whose StopatLimit text is "0" contributes 0
            ' here.
            If _TEID = "" AndAlso ls_ContractStop = "0" Then
                Return lv_ContractAmtRunningTotal
            End If

            If lb_ExpPartOfContractAmt = False Then
                'Time Entries, when over-budget do not count this
                '03/19/07 - Added to add a parameter to tell whether to evaluate this based on the Projects Prev. Spent or Total Spent.
                If _EvaluateTEBillableOnly = False Then
                    If _TEXtraWork = 0 Then
                        Try
                            lv_ContractAmtRunningTotal = _TEHours * _TEBillRate + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100.0))
                        Catch Exp As Exception
                        End Try
                    End If
                Else
                    If _TEXtraWork = 0 And _TEBill = -1 Then
                        Try
                            lv_ContractAmtRunningTotal = _TEHours * _TEBillRate + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100.0))
                        Catch Exp As Exception
                        End Try
                    End If
                End If
            Else
                If _EvaluateTEBillableOnly = False Then
                    If _TEXtraWork = 0 Then
                        Try
                            lv_ContractAmtRunningTotal = _TEHours * _TEBillRate + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100.0))
                        Catch Exp As Exception
                        End Try
                    End If
                Else
                    If _TEXtraWork = 0 And _TEBill = -1 Then
                        Try
                            lv_ContractAmtRunningTotal = _TEHours * _TEBillRate + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100.0))
                        Catch Exp As Exception
                        End Try
                    End If
                End If
            End If
            Return lv_ContractAmtRunningTotal
        End Function

        ''' <summary>
        ''' Writes the current field values as one new TimeEntry row under pGUID, or under a fresh
        ''' GUID, optionally adds a ProjectJournal row for the memo, logs the event and returns
        ''' True; on any failure it returns False with ErrorMessage set. It is called only from
        ''' InsertTimeEntry, which may call it several times for one request.
        ''' </summary>
        Private Function SaveRecord(Optional ByVal pGUID As String = "") As Boolean
            ' With AllowOverTime off, any nonzero overtime flag is refused without a message.
            If _allowOTEntry = False And _TEOT <> False Then Return False

            Try
                Dim row As DataRow
                Dim lv_JournalSql As String = ""
                ' The empty-result query refreshes the adapter and builder without loading rows;
                ' rows from an earlier save stay in _dt_TE marked unchanged after their Update, so
                ' the next Update inserts only the new row.
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE 1=2;")
                'Use the given Guid as TEID, otherwise generate a new one.
                row = _dt_TE.NewRow
                ' pGUID is parsed, so malformed text throws into the catch; Guid.ToString gives
                ' the lowercase dashed form without braces, and that form is also kept in _TEID.
                If pGUID <> "" Then
                    _TEID = New Guid(pGUID).ToString
                Else
                    _TEID = Guid.NewGuid.ToString
                End If
                row("TEID") = _TEID
                row("EmployeeID") = _EmployeeID
                row("ProjectID") = _ProjectID
                row("ActivityID") = _ActivityID
                If _EvaluateApplyToBHoursOnly Then
                    row("aHours") = _aHours
                Else
                    row("aHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_aHours, _minTimeIncr)
                End If
                row("TEHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_TEHours, _minTimeIncr)
                'CHECK FOR ZERO HOUR ENTRY
                If row("aHours") = 0 Then
                    ' The zero test uses the rounded aHours, so an entry that rounds to 0 is
                    ' stopped here even after InsertTimeEntry's own test; the setting is read
                    ' through the session's cnGlobal connection with default "0", and nothing has
                    ' been written yet.
                    If gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "") = 0 Then
                        _ReturnMessage = "Zero Hour Time Entry is not allowed."
                        Return False
                    End If
                End If
                If _TEDescription <> "" Then
                    row("TEDescription") = _TEDescription
                End If
                row("TEDate") = _TEDate
                row("TEBill") = _TEBill
                row("TEBillRate") = _TEBillRate
                ' An empty status becomes "N" and stays in the field for later saves by the same
                ' object.
                If _TEBillStatus = "" Then _TEBillStatus = "N"
                row("TEBillStatus") = _TEBillStatus
                If _TEMemo <> "" Then
                    row("TEMemo") = _TEMemo
                    ' The journal INSERT is only built here and runs after the TimeEntry row is
                    ' saved, so a failed row insert leaves no journal row; a switch value of 99
                    ' counts as on.
                    If _ShowMemoOnJournal <> 0 Then
                        Dim lv_JournalEntryGuid As String = Guid.NewGuid.ToString

                        'if ShowMemoOnJournal then Insert the Memo onto Project Journal.
                        Dim i_sql As String = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        i_sql = i_sql & "LinkID,LastUpdated) VALUES("

                        ' GUID and date literals follow the database type: {guid {...}} and #date#
                        ' for Access, quoted text otherwise, with dates formatted by MakeUSDATE.
                        If _databaseType = BQWS_DataBaseType.MSAccess Then
                            i_sql = i_sql & " {guid {" & lv_JournalEntryGuid & "}},'"
                        Else
                            i_sql = i_sql & " '{" & lv_JournalEntryGuid & "}','"
                        End If
                        i_sql = i_sql & SqlText(_ProjectID) & "',"
                        If _databaseType = BQWS_DataBaseType.MSAccess Then
                            i_sql = i_sql & "#" & MakeUSDATE(_TEDate, False) & "#,'"
                        Else
                            i_sql = i_sql & "'" & MakeUSDATE(_TEDate, False) & "','"
                        End If

                        i_sql = i_sql & SqlText(_EmployeeID) & "','"
                        ' Notes receive the memo with quotes doubled; Status -1 and JType 7 are
                        ' fixed, and LinkID ties the journal row to this entry's TEID, which
                        ' UpdateTimeEntry later uses to delete it.
                        i_sql = i_sql & SqlText(_TEMemo) & "',-1,7,"

                        If _databaseType = BQWS_DataBaseType.MSAccess Then
                            i_sql = i_sql & " {guid {" & row("TEID").ToString & "}},"

                        Else
                            i_sql = i_sql & " '{" & row("TEID").ToString & "}',"
                        End If

                        If _databaseType = BQWS_DataBaseType.MSAccess Then
                            ' LastUpdated is the current time converted to UTC.
                            i_sql = i_sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# )"
                        Else
                            i_sql = i_sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' )"
                        End If
                        lv_JournalSql = i_sql
                    End If
                End If 'End If of _TEMemo <>""
                row("TECostRate") = _TECostRate

                row("TEXtraWork") = _TEXtraWork
                If _ProjectName <> "" Then
                    row("ProjectName") = _ProjectName
                End If
                row("TEOT") = _TEOT
                row("TECompTime") = _TECompTime
                row("TEMemoExists") = _TEMemoExists
                row("TEFlag1") = _TEFlag1
                row("TEFlag2") = _TEFlag2
                row("TEFlag3") = _TEFlag3
                row("TEPosted") = _TEPosted
                row("TETax1") = _TETax1
                row("TETax2") = _TETax2
                row("TETax3") = _TETax3
                row("TETaxFlag") = _TETaxFlag
                ' IsSub is always re-read from the Employee table through the session connection,
                ' replacing any value the caller set; an empty result stores 0, and non-numeric
                ' text would throw into the catch.
                Dim lv_IsSubText As String = gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & SqlText(EmployeeID.ToString()) & "';", Current.Session("cnGlobal"))
                If lv_IsSubText = "" Then _isSub = 0 Else _isSub = CInt(lv_IsSubText)
                row("IsSub") = _isSub

                ' The slot values InsertTimeEntry derived, possibly shifted for split rows.
                row("StartTime") = _StartTime
                row("StopTime") = _StopTime
                If _ShowMemoOnInvoice <> 99 Then
                    row("ShowMemoOnInvoice") = _ShowMemoOnInvoice
                End If
                If _ShowMemoOnJournal <> 99 Then
                    row("ShowMemoOnJournal") = _ShowMemoOnJournal
                End If
                If _VendorBillID <> "" Then
                    ' VendorBillID must be GUID text; invalid text throws into the catch.
                    row("VendorBillID") = New Guid(_VendorBillID)
                End If
                row("Other1") = _Other1
                row("Other2") = _Other2
                row("Other3") = _Other3
                ' CreatedOn is always UTC now on insert; the CreatedOn property is not used here.
                row("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                row("WUD") = _WUD
                row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                If _ApprovedBy <> "" Then
                    row("ApprovedBy") = _ApprovedBy
                End If
                row("ApprovalStatus") = _ApprovalStatus

                ' Empty Other fields are stored as null rather than as empty strings.
                If row("Other1") = "" Then row("Other1") = DBNull.Value
                If row("Other2") = "" Then row("Other2") = DBNull.Value
                If row("Other3") = "" Then row("Other3") = DBNull.Value

                ' Classification is never null: an empty value is stored as an empty string.
                If _TEClassification <> "" Then
                    row("Classification") = _TEClassification
                Else
                    row("Classification") = ""
                End If

                If _TEIncomeAccountID <> "" AndAlso _TEIncomeAccountID <> "12000" Then  '12000 is our mapped ID,No need to insert that in TE table 
                    row("IncomeAccountID") = _TEIncomeAccountID
                Else
                    row("IncomeAccountID") = DBNull.Value
                End If

                If _TEExpenseAccountID <> "" AndAlso _TEExpenseAccountID <> "12000" Then  '12000 is our mapped ID,No need to insert that in TE table 
                    row("ExpenseAccountID") = _TEExpenseAccountID
                Else
                    row("ExpenseAccountID") = DBNull.Value
                End If

                ' Adding the row and calling Update sends a single INSERT through the command
                ' builder; the journal row follows only after this succeeds.
                _dt_TE.Rows.Add(row)
                _da_TE.Update(_dt_TE)
                If lv_JournalSql <> "" Then gf_ExecuteQuery(_Connection, lv_JournalSql)
                _ReturnMessage = "Data saved successfully."
                ' An entry saved with approval status 2 is also written to the workflow log.
                If _ApprovalStatus = 2 Then gf_WriteToWorkFlow(_TEID.ToString, 8, 2, Current.Session("gs_UserID"), _EmployeeID & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)
                WriteToEventLogFile(Current.Session("gs_UserID").ToString, "Time Entry", "New", _ProjectID)
                ' The session keeps the TEID of the last row saved.
                Current.Session("TC1_AJAX_LinkFileGuid") = _TEID.ToString
                Return True
            Catch ex As Exception
                ' Failures after the Update, such as in the journal insert or the event log, also
                ' land here, so False does not prove that the row was not written.
                _ErrorMessage = "Error:--- " & ex.Message
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rewrites the stored row for TEID from the current fields after the contract and
        ''' control-hours checks. Rates are recomputed when the employee, project, activity or
        ''' overtime flag changed, approval is worked out again, and the journal row is replaced.
        ''' Returns True once the row is saved, and False when a check fails or no row matches.
        ''' Unlike insert, it leaves the project totals alone.
        ''' </summary>
        Function UpdateTimeEntry(ByVal PrevHrs As Double) As Boolean
            ' Same budget rule as insert; the reason is left in ReturnMessage.
            If LockAtContractAmount(PrevHrs) Then Return False
            Dim l_sql As String
            ' Only the text "-1" marks a sub; a failed query keeps the previous value.
            l_sql = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & SqlText(_EmployeeID) & "';"
            Try
                Dim lv_IsSub As String = gf_ExecuteQueryScalar(l_sql, _Connection)
                If lv_IsSub = "-1" Then
                    _isSub = -1
                Else
                    _isSub = 0
                End If
            Catch ex As Exception
            End Try
            If _objEmpProjData Is Nothing Then _objEmpProjData = New EmployeeProjectData(_Connection, _databaseType)
            If _calCompTimeOtime Is Nothing Then _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)

            _objEmpProjData.ActivityID = _ActivityID
            _objEmpProjData.EmployeeID = _EmployeeID
            _objEmpProjData.ProjectID = _ProjectID
            _objEmpProjData.TEELDate = _TEDate.ToString
            Dim ContHrs As Double = 0.0, aHoursVar As Double = _aHours, ApUnits As Double = 0.0
            Dim flagg As Boolean
            Dim linemsg As String = ""
            ' gp_CheckControlHoursUnits reports through ContHrs, ApUnits and flagg. The entry is
            ' refused only when the check applies, units are assigned, the new total exceeds them,
            ' and the project's StopatCtrlHrs is -1. Example: 40 assigned, 36 recorded and 6 more
            ' give 40 - 42 = -2, refused as over by 2 hours.
            gp_CheckControlHoursUnits(Current.Session, _ProjectID, _EmployeeID, _ActivityID, 0, ContHrs, ApUnits, flagg, _TEID, _TEDate.ToString) '08/29/15 Modified
            If flagg Then
                If ApUnits > 0 Then
                    If ApUnits - (ContHrs + aHoursVar) < 0 Then
                        Dim st As String
                        st = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & SqlText(_ProjectID) & "';", _Connection)
                        If st = "-1" Then
                            '========================
                            'CheckControlHourUnits for the selected _ProjectID & _EmployeeID
                            '========================
                            linemsg = "By recording this time you have exceeded the assigned " & (ApUnits.ToString) & " hours "
                            ' The backslash-n stays as two literal characters, because VB string
                            ' literals have no escape sequences.
                            linemsg = linemsg & "by " & (ContHrs + aHoursVar - ApUnits) & " hours.\n"
                            linemsg += "The settings for this " & Current.Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the "
                            linemsg = linemsg & "assigned hours. Please contact your supervisor."
                            _ReturnMessage = linemsg
                            Return False
                        End If
                    End If
                End If
            End If
            ' Clears earlier rows, then loads only this entry's row so the adapter's update
            ' targets it; for a database type other than Access or SQL nothing is loaded and the
            ' method returns below.
            _dt_TE.Clear()
            If _databaseType = BQWS_DataBaseType.MSAccess Then
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = {guid {" & GuidText(TEID) & "}};")
            ElseIf _databaseType = BQWS_DataBaseType.SQL Then
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = '{" & SqlText(TEID) & "}';")
            End If


            ' Marketing and Overhead projects never keep an entry billable; assigning False stores
            ' 0.
            If _TEBill = -1 Then 'evaluate only if its a BILLable time entry
                Dim lv_ProjectConType As String = ""
                If _ProjectTable IsNot Nothing AndAlso _ProjectTable.Rows.Count > 0 Then lv_ProjectConType = _ProjectTable.Rows(0).Item("ProjectConType")
                Select Case lv_ProjectConType.ToUpper()
                    Case "MARKETING", "OVERHEAD"
                        _TEBill = False
                End Select
            End If
            ' When no row matches, nothing is written and False is returned, even though the
            ' message reads as success.
            If _dt_TE.Rows.Count <= 0 Then
                _ReturnMessage = "Data updated successfully."
                Return False
            Else
                Dim row As DataRow
                row = _dt_TE.Rows(0)
                row.BeginEdit()

                ' Rates are looked up again only when the entry moved to another employee, project
                ' or activity, or its overtime flag changed; otherwise the caller's rates are
                ' saved. GetRates receives the two rate fields to fill.
                If row("EmployeeID") <> _EmployeeID Or row("ProjectID") <> _ProjectID Or row("ActivityID") <> _ActivityID Then
                    _objCorrectRates.ActivityTable = _ActivityTable
                    _objCorrectRates.EmployeeTable = _EmployeeTable
                    _objCorrectRates.ProjectTable = _ProjectTable
                    _objCorrectRates.IsOverTime = _TEOT
                    _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                    _objCorrectRates.GetRates(_TEBillRate, _TECostRate)
                ElseIf _TEOT <> row("TEOT") Then  '10/29/14 For getting correct rates  
                    _objCorrectRates.ActivityTable = _ActivityTable
                    _objCorrectRates.EmployeeTable = _EmployeeTable
                    _objCorrectRates.ProjectTable = _ProjectTable
                    _objCorrectRates.IsOverTime = _TEOT
                    _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                    _objCorrectRates.GetRates(_TEBillRate, _TECostRate)
                End If

                If _TEClassification <> "" Then
                    row("Classification") = _TEClassification
                Else
                    row("Classification") = ""
                End If

                If _TEIncomeAccountID <> "" AndAlso _TEIncomeAccountID <> "12000" Then  '12000 is our mapped ID,No need to insert that in TE table 
                    row("IncomeAccountID") = _TEIncomeAccountID
                Else
                    row("IncomeAccountID") = DBNull.Value
                End If

                If _TEExpenseAccountID <> "" AndAlso _TEExpenseAccountID <> "12000" Then  '12000 is our mapped ID,No need to insert that in TE table 
                    row("ExpenseAccountID") = _TEExpenseAccountID
                Else
                    row("ExpenseAccountID") = DBNull.Value
                End If

                row("EmployeeID") = _EmployeeID
                row("ProjectID") = _ProjectID
                row("ActivityID") = _ActivityID
                If _EvaluateApplyToBHoursOnly Then
                    row("aHours") = _aHours
                Else
                    row("aHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_aHours, _minTimeIncr)
                End If

                row("TEHours") = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(_TEHours, _minTimeIncr)
                If _TEDescription <> "" Then
                    row("TEDescription") = _TEDescription
                End If
                row("TEDate") = _TEDate
                row("TEBill") = _TEBill
                row("TEBillRate") = _TEBillRate
                If _TEBillStatus = "" Then _TEBillStatus = "N"
                row("TEBillStatus") = _TEBillStatus
                ' The memo flag is recomputed from the memo, and an empty memo clears the stored
                ' one to null.
                If _TEMemo.Length > 0 Then
                    _TEMemoExists = True
                Else
                    _TEMemoExists = False
                End If
                If _TEMemo <> "" Then row("TEMemo") = _TEMemo Else row("TEMemo") = DBNull.Value

                row("TECostRate") = _TECostRate

                row("TEXtraWork") = _TEXtraWork
                If _ProjectName <> "" Then
                    row("ProjectName") = _ProjectName
                End If
                row("TEOT") = _TEOT
                row("TECompTime") = _TECompTime
                row("TEMemoExists") = _TEMemoExists
                row("TEFlag1") = _TEFlag1
                row("TEFlag2") = _TEFlag2
                row("TEFlag3") = _TEFlag3
                ' A tax of exactly 1234567890 is stored as 0; any other value, including 0, is
                ' stored as given.
                If _TETax1 = CDbl(1234567890) Then
                    row("TETax1") = 0
                Else
                    row("TETax1") = _TETax1
                End If
                If _TETax2 = CDbl(1234567890) Then
                    row("TETax2") = 0
                Else
                    row("TETax2") = _TETax2
                End If
                If _TETax3 = CDbl(1234567890) Then
                    row("TETax3") = 0
                Else
                    row("TETax3") = _TETax3
                End If
                row("TETaxFlag") = _TETaxFlag
                row("IsSub") = _isSub
                ' Unapproved edits keep the stored approval status, read using the session's
                ' provider setting and connection; approved edits get posted -1 and status 2.
                If IsApproved = 0 Then
                    Dim lv_Status As String, lv_ApprovalStatuSql As String = ""
                    If Current.Session("gs_DataProvider") = "SQL" Then
                        lv_ApprovalStatuSql = "SELECT ApprovalStatus FROM TimeEntry WHERE TEID = '{" & SqlText(TEID) & "}';"
                    Else
                        lv_ApprovalStatuSql = "SELECT ApprovalStatus FROM TimeEntry WHERE TEID = {guid {" & GuidText(TEID) & "}};"
                    End If
                    lv_Status = gf_ExecuteQueryScalar(lv_ApprovalStatuSql, Current.Session("cnGlobal"))
                    _TEPosted = 0
                    If lv_Status <> "" Then
                        _ApprovalStatus = CInt(lv_Status)
                    Else
                        _ApprovalStatus = 0
                    End If
                Else
                    _TEPosted = -1
                    _ApprovalStatus = 2
                End If

                If _EmployeeTable IsNot Nothing AndAlso _EmployeeTable.Rows.Count > 0 AndAlso Val(_EmployeeTable.Rows(0).Item("AutoApproveTime") & "") AndAlso IsApproved <> 0 Then
                    _TEPosted = True
                End If

                ' Either security setting can force the entry back to unapproved, the second only
                ' when users edit their own entry (employee ID equal to the session user ID,
                ' ignoring case).
                If gf_GetSingleSecuritySetting(8, 6, 28) = False Then
                    _TEPosted = 0 'force to save as NOT-APPROVED
                End If

                If _EmployeeID.ToUpper = Current.Session("gs_UserID").ToString.ToUpper Then
                    If gf_GetSingleSecuritySetting(8, 21, 28) = False Then
                        _TEPosted = 0 'force to save as NOT-APPROVED
                    End If
                End If

                ' Final state: a posted entry stores its approver in upper case with status 2;
                ' otherwise the approver field is emptied, which leaves the stored ApprovedBy
                ' column as it was.
                If _TEPosted = -1 Then
                    _ApprovedBy = _ApprovedBy.ToUpper
                    _ApprovalStatus = "2"
                Else
                    _ApprovedBy = String.Empty
                End If

                Dim lcl_atime As String = ""
                Try
                    ' GetTimeSlotValue receives the invariant h:mm:ss tt form, such as 1:30:00 PM;
                    ' if the conversion fails, the stored slot is kept.
                    lcl_atime = _sstartTime.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    _StartTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(lcl_atime, _minTimeIncr.ToString, _SSTimeIncr)
                    row("StartTime") = _StartTime
                Catch ex As Exception
                End Try
                Try
                    lcl_atime = _sstopTime.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
                    _StopTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(lcl_atime, _minTimeIncr.ToString, _SSTimeIncr)
                    row("StopTime") = _StopTime
                Catch ex As Exception
                End Try
                ' LastUpdated is UTC now; CreatedOn is left as stored.
                row("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                row("Other1") = _Other1
                row("Other2") = _Other2
                row("Other3") = _Other3
                If row("Other1") = "" Then row("Other1") = DBNull.Value
                If row("Other2") = "" Then row("Other2") = DBNull.Value
                If row("Other3") = "" Then row("Other3") = DBNull.Value
                If _ApprovedBy <> "" Then
                    row("ApprovedBy") = _ApprovedBy
                End If
                row("ApprovalStatus") = _ApprovalStatus
                row("TEPosted") = _TEPosted
                ' TEOther1 is written only when it is non-empty, so an update cannot clear it.
                If _TEOther1 <> String.Empty Then row("TEOther1") = _TEOther1
                If _ShowMemoOnInvoice <> 99 Then
                    row("ShowMemoOnInvoice") = _ShowMemoOnInvoice
                End If
                If _ShowMemoOnJournal <> 99 Then
                    row("ShowMemoOnJournal") = _ShowMemoOnJournal
                End If
                If _VendorBillID <> "" Then
                    row("VendorBillID") = New Guid(_VendorBillID)
                End If
                ' Every journal row linked to this TEID is deleted first, then one is added back
                ' below when the entry has a memo and ShowMemoOnJournal is not 0, with 99
                ' included. Both steps run before the row update, so a failed update still leaves
                ' the journal changed.
                If _TEID.Trim() <> "" Then
                    Dim lv_DeleteSql As String = "DELETE FROM ProjectJournal WHERE LinkID='"
                    lv_DeleteSql += SqlText(_TEID)
                    lv_DeleteSql += "';"
                    gf_ExecuteQuery(_Connection, lv_DeleteSql)   '08/10/07  
                End If
                If Not (_TEMemoExists = 0) And Not (_ShowMemoOnJournal = 0) Then
                    Dim lv_JournalEntryGuid As String = Guid.NewGuid.ToString
                    'if ShowMemoOnJournal then Insert the Memo onto Project Journal.
                    Dim i_sql As String = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    i_sql = i_sql & "LinkID,LastUpdated) VALUES("

                    If _databaseType = BQWS_DataBaseType.MSAccess Then
                        i_sql = i_sql & " {guid {" & lv_JournalEntryGuid & "}},'"
                    Else
                        i_sql = i_sql & " '{" & lv_JournalEntryGuid & "}','"
                    End If

                    i_sql = i_sql & SqlText(_ProjectID) & "',"
                    If _databaseType = BQWS_DataBaseType.SQL Then
                        i_sql = i_sql & "'" & MakeUSDATE(_TEDate, False) & "','"
                    Else
                        i_sql = i_sql & "#" & MakeUSDATE(_TEDate, False) & "#,'"
                    End If
                    i_sql = i_sql & SqlText(_EmployeeID) & "','"
                    i_sql = i_sql & SqlText(_TEMemo) & "',-1,7,'"
                    ' LinkID is written here as quoted TEID text for both database types.
                    i_sql = i_sql & SqlText(_TEID) & "',"
                    If _databaseType = BQWS_DataBaseType.SQL Then
                        i_sql = i_sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' )"
                    Else
                        i_sql = i_sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# )"
                    End If
                    gf_ExecuteQuery(_Connection, i_sql)
                End If 'End If of _TEMemoExists <>""
                row.EndEdit()
                'If the update fails, wait a second and try it once more.
                Try
                    ' A failed update is retried once after one second; a second failure
                    ' propagates to the caller, since this method has no outer handler.
                    _da_TE.Update(_dt_TE)
                Catch ex As Exception
                    ' Sleep for 1 sec and then update again
                    Threading.Thread.Sleep(1000)
                    _da_TE.Update(_dt_TE)

                End Try
                WriteToEventLogFile(Current.Session("gs_UserID").ToString, "Time Entry", "Modify", _ProjectID)
                _ReturnMessage = "Data updated successfully."
                Return True
            End If
        End Function

        ''' <summary>
        ''' Runs every check for a new entry and saves it as one or more rows. Defaults for memo,
        ''' taxes, approval and description come first, then rates, then the contract lock, which
        ''' needs the rates. The fee-schedule minimum and the zero, negative and control-hours
        ''' checks follow. Last comes either a contract split by UpdateProjectTable or an overtime
        ''' or comp-time split by CalculateCompTimeOverTime. Each saved row gets a fresh GUID
        ''' recorded in InsertedGUIDArray.
        ''' </summary>
        Function InsertTimeEntry() As Boolean
            ' Hours as entered, kept to size the remainder rows after a split.
            Dim lv_temphr As Double = _TEHours
            Dim lv_tmphr1 As Double = _aHours
            Dim TEGuid As String = ""
            _InsertedGUIDArray = ""
            _IsContractAmountExceeding = False

            Dim l_sql As String = "SELECT IsSub FROM Employee WHERE EmployeeID = '" & SqlText(_EmployeeID) & "';"
            Dim lv_IsSub As String
            Try
                lv_IsSub = gf_ExecuteQueryScalar(l_sql, _Connection)
                If lv_IsSub = "-1" Then
                    _isSub = -1
                Else
                    _isSub = 0
                End If
            Catch ex As Exception
            End Try

            ' ProjectTable must be set; its first row decides the prevent rule.
            If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then
                _ReturnMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. TimeEntry will not be saved."
                Return False
            End If

            'Remove in HTML version
            If _TEMemo.Length > 0 Then
                _TEMemoExists = True
            Else
                ' An empty memo takes the activity's AC_Memo, or stays empty when that is null.
                _TEMemo = IIf(Not _ActivityTable.Rows(0)("AC_Memo") Is DBNull.Value, _ActivityTable.Rows(0)("AC_Memo").ToString, "")
                If _TEMemo.Length > 0 Then
                    _TEMemoExists = True
                End If
            End If

            Dim lcl_atime As String = ""
            ' Slots are derived here without a handler, so a conversion error escapes to the
            ' caller.
            lcl_atime = _sstartTime.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            _StartTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(lcl_atime, _minTimeIncr.ToString, _SSTimeIncr)
            lcl_atime = _sstopTime.ToString("h:mm:ss tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            _StopTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(lcl_atime, _minTimeIncr.ToString, _SSTimeIncr)

            ' A tax of 0 takes the activity's rate when that is neither empty nor "0", so Tax1 0
            ' with Tax1_Rate 6.5 becomes 6.5; 1234567890 becomes 0 without the activity default;
            ' any other value stays.
            If _TETax1 = CDbl(0.0) Then
                If _ActivityTable.Rows(0)("Tax1_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax1_Rate").ToString <> "0" Then
                    _TETax1 = _ActivityTable.Rows(0)("Tax1_Rate")
                End If
            ElseIf _TETax1 = CDbl(1234567890) Then
                _TETax1 = 0.0
            End If

            If _TETax2 = CDbl(0.0) Then
                If _ActivityTable.Rows(0)("Tax2_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax2_Rate").ToString <> "0" Then
                    _TETax2 = _ActivityTable.Rows(0)("Tax2_Rate")
                End If
            ElseIf _TETax2 = CDbl(1234567890) Then
                _TETax2 = 0.0
            End If

            If _TETax3 = CDbl(0.0) Then
                If _ActivityTable.Rows(0)("Tax3_Rate").ToString <> "" And _ActivityTable.Rows(0)("Tax3_Rate").ToString <> "0" Then
                    _TETax3 = _ActivityTable.Rows(0)("Tax3_Rate")
                End If
            ElseIf _TETax3 = CDbl(1234567890) Then
                _TETax3 = 0.0
            End If

            ' NoTax -1 zeroes all three taxes and clears the tax flag; otherwise the flag is
            ' cleared only when all three are 0.
            If _ProjectTable.Rows(0)("NoTax") = -1 Then
                _TETaxFlag = False
                _TETax1 = 0.0
                _TETax2 = 0.0
                _TETax3 = 0.0
            ElseIf _TETax1 = CDbl(0.0) And _TETax2 = CDbl(0.0) And _TETax3 = CDbl(0.0) Then
                _TETaxFlag = False
            End If

            ' IsApproved shares the _TEPosted field, so each pair sets it twice. An unapproved
            ' request is approved when the project's AutoApproveTE is -1; an approved request gets
            ' status 2.
            If IsApproved = 0 Then
                If _ProjectTable.Rows(0)("AutoApproveTE") = -1 Then
                    _TEPosted = True
                    IsApproved = True
                    _ApprovalStatus = 2
                Else
                    _TEPosted = False
                    IsApproved = False
                    _ApprovalStatus = 0
                End If
            Else
                _TEPosted = True
                IsApproved = True
                _ApprovalStatus = 2
            End If
            ' Employee auto-approval marks the entry as posted.
            If _EmployeeTable IsNot Nothing AndAlso _EmployeeTable.Rows.Count > 0 AndAlso Val(_EmployeeTable.Rows(0).Item("AutoApproveTime") & "") Then
                _TEPosted = True
            End If

            ' The same two security overrides as in UpdateTimeEntry.
            If gf_GetSingleSecuritySetting(8, 6, 28) = False Then
                _TEPosted = 0 'force to save as NOT-APPROVED
            End If

            If _EmployeeID.ToUpper = Current.Session("gs_UserID").ToString.ToUpper Then
                If gf_GetSingleSecuritySetting(8, 21, 28) = False Then
                    _TEPosted = 0 'force to save as NOT-APPROVED
                End If
            End If

            If _TEPosted = -1 Then
                _ApprovedBy = _ApprovedBy.ToUpper
                _ApprovalStatus = "2"
            Else
                _ApprovedBy = String.Empty
            End If

            ' Runs after the security overrides: a nonzero project or employee auto-approve value
            ' always posts the entry with the session user as approver, so auto-approval wins over
            ' those settings. Both sides of the Or are evaluated, so EmployeeTable must have a
            ' row.
            If Val(_ProjectTable.Rows(0).Item("AutoApproveTE") & "") <> 0 Or Val(_EmployeeTable.Rows(0).Item("AutoApproveTime") & "") <> 0 Then
                _TEPosted = True
                _ApprovedBy = Current.Session("gs_UserID").ToString.ToUpper
                _ApprovalStatus = "2"
            End If

            ' An empty description takes the activity's description.
            If _TEDescription.Length <= 0 Then
                _TEDescription = _ActivityTable.Rows(0)("ActivityDescription")
            End If

            If _TEBill = -1 Then 'evaluate only if its a BILLable time entry
                Dim lv_ProjectConType As String = _ProjectTable.Rows(0).Item("ProjectConType")
                Select Case lv_ProjectConType.ToUpper()
                    Case "MARKETING", "OVERHEAD"
                        _TEBill = False
                End Select
            End If

            '05/23/05 - Added to comp time
            '06/13/07 - Modified to fix a bug.  Move correct rates before lock at contract.
            '03/26/07 - Modified. We first need to figure out the extra work-hrs/over-time, 
            'except for the last one and then we need to check for contract amount.
            _objCorrectRates.ActivityTable = _ActivityTable
            _objCorrectRates.EmployeeTable = _EmployeeTable
            _objCorrectRates.ProjectTable = _ProjectTable
            _objCorrectRates.IsOverTime = _TEOT
            _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL        '03/16/10
            _objCorrectRates.GetRates()
            ' A caller's nonzero rate is kept unless the entry is overtime (-1), in which case
            ' both rates come from the helper. Example: caller bill rate 0 and cost 40, not
            ' overtime, gives the helper's bill rate and keeps cost 40.
            If _TEBillRate = 0.0 OrElse _TEOT = -1 Then _TEBillRate = _objCorrectRates.BillRate
            If _TECostRate = 0.0 OrElse _TEOT = -1 Then _TECostRate = _objCorrectRates.CostRate

            ' Any refusal from the lock is reported with this generic message, which replaces the
            ' one the lock set.
            If LockAtContractAmount() Then
                _ReturnMessage = "Settings for this project prevents Time Entries when over-budget."
                Return False
            End If
            '01/03/09 - Start---Added
            If _objCorrectRates.gf_GetCorrectFSID(_ProjectTable.Rows(0)("ProjectID")) <> "" Then
                If _objCorrectRates.FeeSchedMinHrs <> "" And _objCorrectRates.FeeSchedMinHrs <> "0" Then
                    _aHours = CDbl(_objCorrectRates.FeeSchedMinHrs)
                    _TEHours = _aHours 'HTML Version
                End If
            End If
            '01/03/09 - End---
            Dim lv_IsZeroHours As Boolean = _aHours = 0
            ' The zero test comes after the fee-schedule step and uses unrounded hours; SaveRecord
            ' repeats it on rounded hours.
            If lv_IsZeroHours And gf_GetSettings(CType(Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "") = 0 Then
                _ReturnMessage = "Zero Hour Time Entry is not allowed."
                Return False
            End If
            ' Negative hours are allowed only when the session's AllowNegTE is not False.
            If Current.Session("AllowNegTE") = False And (_aHours < 0 Or _TEHours < 0) Then
                _ReturnMessage = "Negative Time Entry is not allowed."
                Return False
            End If

            '05/23/05 - Added to take care of Extra Work Time Entry.

            If _TEMemo = "" Then
                ' If there is still no memo, the rates helper's memo is used.
                _TEMemo = _objCorrectRates.Memo
            End If

            '========================
            'CheckControlHourUnits for the selected _ProjectID & _EmployeeID
            '========================
            If _objEmpProjData Is Nothing Then _objEmpProjData = New EmployeeProjectData(_Connection, _databaseType)
            If _calCompTimeOtime Is Nothing Then _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)

            _objEmpProjData.ActivityID = _ActivityID
            _objEmpProjData.EmployeeID = _EmployeeID
            _objEmpProjData.ProjectID = _ProjectID
            _objEmpProjData.TEELDate = _TEDate.ToString
            Dim ContHrs As Double = 0.0, aHoursVar As Double = _aHours, ApUnits As Double = 0.0

            Dim flagg As Boolean
            Dim linemsg As String = ""
            ' Same control-hours rule as in UpdateTimeEntry.
            gp_CheckControlHoursUnits(Current.Session, _ProjectID, _EmployeeID, _ActivityID, 0, ContHrs, ApUnits, flagg, _TEID, _TEDate.ToString) '08/29/15 Modified
            If flagg Then
                If ApUnits > 0 Then
                    If ApUnits - (ContHrs + aHoursVar) < 0 Then
                        Dim st As String
                        st = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & SqlText(_ProjectID) & "';", _Connection)
                        If st = "-1" Then
                            '========================
                            'CheckControlHourUnits for the selected _ProjectID & _EmployeeID
                            '========================
                            linemsg = "By recording this time you have exceeded the assigned " & (ApUnits.ToString) & " hours "
                            linemsg = linemsg & "by " & (ContHrs + aHoursVar - ApUnits) & " hours.\n"
                            linemsg += "The settings for this " & Current.Session("gs_Project_CusLabels_0") & " prevent you from recording time beyond the "
                            linemsg = linemsg & "assigned hours. Please contact your supervisor."
                            _ReturnMessage = linemsg
                            Return False
                        End If
                    End If
                End If
            End If

            'first evaluates billable amount and updates project Table accordingly 
            If UpdateProjectTable(_TEHours) AndAlso _TEXtraWork = 0 Then
                'finally saves the billable record to the TimeEntry Table
                _aHours = _TEHours
                TEGuid = Guid.NewGuid.ToString
                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = TEGuid
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray & "," & TEGuid
                End If
                If Not SaveRecord(TEGuid) Then Return False

                ' Second row: the remainder of both entered hour counts, saved non-billable; if
                ' UpdateProjectTable kept 2 of 4 entered hours, this row gets the other 2 h.
                If _ExtraHours > 0 Then
                    _TEHours = lv_temphr - _aHours 'ExtraHours
                    _aHours = lv_tmphr1 - _aHours
                    _TEBill = 0
                    TEGuid = Guid.NewGuid.ToString
                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = TEGuid
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray & "," & TEGuid
                    End If
                    If Not SaveRecord(TEGuid) Then Return False
                    ' The split notice is placed before SaveRecord's success message.
                    _ReturnMessage = "You have exceeded the contract amount. " + Current.Session("gs_MyProductName") + " will adjust the hours to fit within the contract and if applicable a Non-Billable time entry will be added for the remaining time. " & _ReturnMessage
                End If
                Return True

            Else
                Dim lcl_time As Double
                ' A stop-at-limit refusal from UpdateProjectTable ends here with its message.
                If _IsContractAmountExceeding Then Return False
                If _calCompTimeOtime Is Nothing Then _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)
                _calCompTimeOtime.ActivityCode = _ActivityID
                _calCompTimeOtime.EmployeeDataTable = _EmployeeTable
                _calCompTimeOtime.aHours = _aHours
                _calCompTimeOtime.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL '03/16/10
                _calCompTimeOtime.TimeEntryDate = _TEDate

                ' After the calculation, _aHours takes the calculator's aHours, and a positive
                ' ExtraHours splits the entry into two rows.
                _calCompTimeOtime.CalculateOverTimeCompTime()
                _aHours = _calCompTimeOtime.aHours
                If (_calCompTimeOtime.ExtraHours > 0.0) Then
                    If (_calCompTimeOtime.aHours > 0.0) Then
                        ' First row: the regular hours, ending at the start time plus those hours;
                        ' the stop slot is kept so the second row runs from where the first ended
                        ' to the original stop. Example: a 9:00 start with 8 regular hours gives a
                        ' first row ending at 17:00.
                        lcl_time = _StopTime
                        ' Missing rates are filled with non-overtime rates for the regular row.
                        If _TEBillRate = 0.0 Or _TECostRate = 0.0 Then
                            _objCorrectRates.IsOverTime = False
                            _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL    '03/16/10
                            _objCorrectRates.GetRates(_TEBillRate, _TECostRate)
                        End If
                        TEGuid = Guid.NewGuid.ToString
                        If _InsertedGUIDArray = "" Then
                            _InsertedGUIDArray = TEGuid
                        Else
                            _InsertedGUIDArray = _InsertedGUIDArray & "," & TEGuid
                        End If
                        Try
                            _StopTime = BQWS_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(_sstartTime.AddHours(_aHours).ToLongTimeString, _minTimeIncr.ToString, _SSTimeIncr)
                        Catch ex As Exception
                        End Try
                        ' The first row's billed hours drop by the extra hours.
                        _TEHours = _TEHours - _calCompTimeOtime.ExtraHours

                        SaveRecord(TEGuid)
                        _StartTime = _StopTime
                        _StopTime = lcl_time
                    End If
                    ' The second row's billed hours are the entered hours minus the regular hours,
                    ' or the calculator's extra hours when the regular hours exceed those entered.
                    If lv_temphr >= _aHours Then
                        _TEHours = lv_temphr - _aHours
                    Else
                        _TEHours = _calCompTimeOtime.ExtraHours
                    End If
                    ' The notice is written straight into the HTTP response as a script alert.
                    If (_calCompTimeOtime.IsOTEntry = True) Then
                        Dim lv_msg_Ot As String = "By recording this time you have exceeded the Daily Standard hours(" & _aHours & "). A portion or all of this time entry qualifies for Overtime. Websuite will automatically make that adjustment by splitting this Time Entry."
                        Current.Response.Write("<script language=Javascript> alert('" & lv_msg_Ot & "'); </script>")
                    ElseIf (_calCompTimeOtime.IsCompTimeEntry) Then
                        Dim lv_msg_CompTime As String = "By recording this time you have exceeded the Standard Comp. Time hours(" & _aHours & "). Therefore a portion or all of this time entry qualifies for Compensation Time. Websuite will automatically make that adjustment by splitting this Time Entry."
                        Current.Response.Write("<script language=Javascript> alert('" & lv_msg_CompTime & "'); </script>")
                    End If

                    ' Second row: the extra hours with the calculator's overtime and comp-time
                    ' flags, and rates cleared so that GetRates supplies the overtime ones.
                    _aHours = _calCompTimeOtime.ExtraHours
                    _TEOT = _calCompTimeOtime.IsOTEntry
                    _TECompTime = _calCompTimeOtime.IsCompTimeEntry
                    _TEBillRate = 0.0
                    _TECostRate = 0.0
                    _objCorrectRates.IsOverTime = _TEOT
                    _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL    '03/16/10
                    _objCorrectRates.GetRates(_TEBillRate, _TECostRate)

                    TEGuid = Guid.NewGuid.ToString
                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = TEGuid
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray & "," & TEGuid
                    End If
                    Return SaveRecord(TEGuid)
                Else
                    ' No split: the calculator's overtime flag applies only if the caller set
                    ' none, and taking it clears both rates to force a lookup.
                    If _TEOT = 0 Then
                        _TEOT = _calCompTimeOtime.IsOTEntry
                        If _TEOT <> 0 Then
                            _TEBillRate = 0.0
                            _TECostRate = 0.0
                        End If
                    End If
                    _TECompTime = _calCompTimeOtime.IsCompTimeEntry

                    ' If either rate is still zero, both are replaced from the helper.
                    If _TEBillRate = 0.0 Or _TECostRate = 0.0 Then
                        _objCorrectRates.IsOverTime = _TEOT
                        _objCorrectRates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL    '03/16/10
                        _objCorrectRates.GetRates()
                        _TEBillRate = _objCorrectRates.BillRate
                        _TECostRate = _objCorrectRates.CostRate
                    End If
                    _TEHours = lv_temphr
                    TEGuid = Guid.NewGuid.ToString
                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = TEGuid
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray & "," & TEGuid
                    End If
                    '01/05/09 - Start---Added
                    _TEHours = lv_temphr 'By default set equal to lv_temphr
                    ' With a fee-schedule minimum, billed hours follow aHours, which is the
                    ' minimum, instead of the entered hours.
                    If _objCorrectRates.FeeSchedMinHrs <> "" And _objCorrectRates.FeeSchedMinHrs <> "0" Then
                        _TEHours = _aHours
                    End If
                    '01/05/09 - End---
                    Return SaveRecord(TEGuid)
                End If

            End If

        End Function

        ''' <summary>
        ''' Loads the entry by TEID (an untyped, so Object, parameter), then passes negative hours
        ''' with the stored rates to UpdateProjectTable, which backs the amounts out of the project
        ''' totals it tracks, and then deletes the row. A missing entry only sets the not-found
        ''' message.
        ''' </summary>
        Sub DeleteTimeEntry(ByVal TEID)
            If GetTimeEntryDetails(TEID) = False Then
                Exit Sub
            End If

            UpdateProjectTable(-_TEHours, True, _TEBillRate, _TECostRate)
            Dim myCommand As OleDbCommand = Nothing

            If _databaseType = BQWS_DataBaseType.MSAccess Then
                myCommand = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID={guid {" & GuidText(TEID & "") & "}};", _Connection)
            ElseIf _databaseType = BQWS_DataBaseType.SQL Then
                myCommand = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID='{" & SqlText(TEID & "") & "}'", _Connection)
            End If
            Try
                ' Retried once after one second; a second failure propagates.
                myCommand.ExecuteNonQuery()
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                myCommand.ExecuteNonQuery()
            End Try
            WriteToEventLogFile(Current.Session("gs_UserID").ToString, "Time Entry", "Delete", _ProjectID)

            _ReturnMessage = "Data deleted successfully."
        End Sub

        ''' <summary>
        ''' Same as the overload above, keyed by the TEID property.
        ''' </summary>
        Sub DeleteTimeEntry()
            If GetTimeEntryDetails(TEID) = False Then
                Exit Sub
            End If

            UpdateProjectTable(-_TEHours, True, _TEBillRate, _TECostRate)
            Dim myCommand As OleDbCommand = Nothing

            If _databaseType = BQWS_DataBaseType.MSAccess Then
                myCommand = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID={guid {" & GuidText(_TEID) & "}};", _Connection)
            ElseIf _databaseType = BQWS_DataBaseType.SQL Then
                myCommand = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID='{" & SqlText(_TEID) & "}'", _Connection)
            End If
            Try
                myCommand.ExecuteNonQuery()
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                myCommand.ExecuteNonQuery()
            End Try
            WriteToEventLogFile(Current.Session("gs_UserID").ToString, "Time Entry", "Delete", _ProjectID)
            _ReturnMessage = "Data deleted successfully."
        End Sub

        ''' <summary>
        ''' Loads one TimeEntry row into the fields, keyed by the argument or, when that is empty,
        ''' by _TEID; an explicit argument does not change _TEID. Returns False with a not-found
        ''' message when no row matches. Only IDs and entry values are loaded; the Project, Activity
        ''' and Employee tables stay as they were.
        ''' </summary>
        Function GetTimeEntryDetails(Optional ByVal TEID As String = "") As Boolean
            Dim row As DataRow
            If TEID = "" Then
                If _databaseType = BQWS_DataBaseType.SQL Then
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & SqlText(_TEID) & "}';", _Connection)
                Else
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID={guid {" & GuidText(_TEID) & "}};", _Connection)
                End If
            Else

                If _databaseType = BQWS_DataBaseType.SQL Then
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & SqlText(TEID) & "}';", _Connection)
                Else
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID={guid {" & GuidText(TEID) & "}};", _Connection)
                End If
            End If

            Dim dt As New DataTable
            ' Constraints are off so that filling the dataset cannot fail on key rules.
            _ds_TE.EnforceConstraints = False
            Try
                ' Retried once after one second.
                _da_TE.Fill(_ds_TE, "TimeEntryDetails")
            Catch ex As Exception
                Threading.Thread.Sleep(1000)
                _da_TE.Fill(_ds_TE, "TimeEntryDetails")
            End Try
            dt = _ds_TE.Tables("TimeEntryDetails")
            If dt.Rows.Count <= 0 Then
                _ReturnMessage = "This Time Entry does not exist."
                Return False
            Else
                row = dt.Rows(0)
                ' Appending "" turns null text columns into empty strings.
                _EmployeeID = row("EmployeeID") & ""
                _ProjectID = row("ProjectID") & ""
                _ActivityID = row("ActivityID") & ""
                If IsDBNull(row("TEHours")) = False Then
                    _TEHours = row("TEHours")
                Else
                    _TEHours = 0
                End If
                If IsDBNull(row("aHours")) = False Then
                    _aHours = row("aHours")
                Else
                    _aHours = 0
                End If
                _TEDescription = row("TEDescription") & ""
                ' TEDate is read without a null check.
                _TEDate = row("TEDate")
                If IsDBNull(row("TEBill")) = False Then
                    _TEBill = row("TEBill")
                Else
                    ' A null billable flag reads as billable (-1).
                    _TEBill = -1
                End If
                If IsDBNull(row("TEBillRate")) = False Then
                    _TEBillRate = row("TEBillRate")
                Else
                    _TEBillRate = 0
                End If
                _TEBillStatus = IIf(IsDBNull(row("TEBillStatus")) = True, "", row("TEBillStatus"))
                _TEMemo = IIf(IsDBNull(row("TEMemo")) = True, "", CRTF2Text((row("TEMemo") & "")))
                If IsDBNull(row("TECostRate")) = False Then
                    _TECostRate = row("TECostRate")
                Else
                    _TECostRate = 0
                End If

                If IsDBNull(row("TEXtraWork")) = False Then
                    _TEXtraWork = row("TEXtraWork")
                Else
                    _TEXtraWork = 0
                End If
                _ProjectName = row("ProjectName") & ""

                If IsDBNull(row("TEOT")) = False Then
                    _TEOT = row("TEOT")
                Else
                    _TEOT = 0
                End If

                If IsDBNull(row("TECompTime")) = False Then
                    _TECompTime = row("TECompTime")
                Else
                    _TECompTime = 0
                End If

                If IsDBNull(row("TEMemoExists")) = False Then
                    _TEMemoExists = row("TEMemoExists")
                Else
                    _TEMemoExists = 0
                End If


                If IsDBNull(row("TEFlag1")) = False Then
                    _TEFlag1 = row("TEFlag1")
                Else
                    _TEFlag1 = 0
                End If
                If IsDBNull(row("TEFlag2")) = False Then
                    _TEFlag2 = row("TEFlag2")
                Else
                    _TEFlag2 = 0
                End If
                If IsDBNull(row("TEFlag3")) = False Then
                    _TEFlag3 = row("TEFlag3")
                Else
                    _TEFlag3 = 0
                End If

                If IsDBNull(row("TEPosted")) = False Then
                    _TEPosted = row("TEPosted")
                Else
                    _TEPosted = 0
                End If

                If IsDBNull(row("TETax1")) = False Then
                    _TETax1 = row("TETax1")
                Else
                    _TETax1 = 0
                End If
                If IsDBNull(row("TETax2")) = False Then
                    _TETax2 = row("TETax2")
                Else
                    _TETax2 = 0
                End If
                If IsDBNull(row("TETax3")) = False Then
                    _TETax3 = row("TETax3")
                Else
                    _TETax3 = 0
                End If

                If IsDBNull(row("TETaxFlag")) = False Then
                    _TETaxFlag = row("TETaxFlag")
                Else
                    _TETaxFlag = 0
                End If

                If IsDBNull(row("IsSub")) = False Then
                    _isSub = row("IsSub")
                Else
                    _isSub = 0
                End If

                _Other1 = row("Other1") & ""
                _Other2 = row("Other2") & ""
                _Other3 = row("Other3") & ""

                If IsDBNull(row("CreatedOn")) = False Then
                    _CreatedOn = row("CreatedOn")
                Else
                    _CreatedOn = Nothing
                End If
                Try
                    ' Stored slots are turned back into times by the GeneralTimeEntry helper, with
                    ' null read as 0; on failure the previous time is kept.
                    _sstartTime = _GeneralTEFunction.ConvertToTimeFormat(IIf(IsDBNull(row("StartTime")) = True, 0, row("StartTime")))
                Catch ex As Exception
                End Try
                Try
                    _sstopTime = _GeneralTEFunction.ConvertToTimeFormat(IIf(IsDBNull(row("StopTime")) = True, 0, row("StopTime")))
                Catch ex As Exception
                End Try
                _ApprovedBy = IIf(IsDBNull(row("ApprovedBy")) = True, "", row("ApprovedBy"))

                If IsDBNull(row("ApprovalStatus")) = False Then
                    _ApprovalStatus = row("ApprovalStatus")
                Else
                    _ApprovalStatus = 0
                End If
                Try
                    ' TEOther1 is read only when the column exists.
                    If _ds_TE.Tables("TimeEntryDetails").Columns.Contains("TEOther1") Then _TEOther1 = row("TEOther1") & ""
                Catch ex As Exception
                    _TEOther1 = String.Empty
                End Try

                If IsDBNull(row("ShowMemoOnInvoice")) = False Then
                    _ShowMemoOnInvoice = row("ShowMemoOnInvoice")
                Else
                    ' Null memo switches read as shown on the invoice (True, stored as -1) and not
                    ' on the journal (0).
                    _ShowMemoOnInvoice = True
                End If


                If IsDBNull(row("ShowMemoOnJournal")) = False Then
                    _ShowMemoOnJournal = row("ShowMemoOnJournal")
                Else
                    _ShowMemoOnJournal = 0
                End If

                If IsDBNull(row("Classification")) = False Then
                    TEClassification = row("Classification")
                Else
                    TEClassification = ""
                End If

                If IsDBNull(row("IncomeAccountID")) = False Then
                    TEIncomeAccountID = row("IncomeAccountID")
                Else
                    TEIncomeAccountID = ""
                End If

                If IsDBNull(row("ExpenseAccountID")) = False Then
                    TEExpenseAccountID = row("ExpenseAccountID")
                Else
                    TEExpenseAccountID = ""
                End If

                ' The table is cleared because Fill appends; without this, the next call would
                ' find this row at index 0.
                If _ds_TE.Tables("TimeEntryDetails") Is Nothing = False Then
                    _ds_TE.Tables("TimeEntryDetails").Clear()
                End If
                Return True
            End If
        End Function

        ''' <summary>
        ''' Applies an entry's hours to the Project row's labor cost and bill totals and trims
        ''' billable hours at the contract limit. lv_Time is the hours, negative to back an entry
        ''' out on delete. On return _TEHours holds the hours kept within the contract and
        ''' _ExtraHours the remainder, and the result is True only when there is a remainder.
        ''' Projects whose type is in the exclusion list are left untouched and return False.
        ''' </summary>
        Private Function UpdateProjectTable(ByVal lv_Time As Double, Optional ByVal isDelete As Boolean = False, Optional ByVal pBillRate As Double = Nothing, Optional ByVal pCostRate As Double = Nothing) As Boolean

            Dim lv_ContractAmount As String = "0.0"
            Dim lv_ContractAmountSpent As Double
            Dim lv_CurBudgExp As String = "0.0"
            Dim lv_CurTotCostAmt As String = "0.0"
            Dim lv_CurTotExpCostAmt As String = "0.0"
            Dim lv_ProjRows() As DataRow
            Dim lv_CurEstExpAmt As String = String.Empty
            Dim lv_CurEstExpBill As String = "0.0"
            Dim lv_CurBilAhr As String = String.Empty
            Dim lv_CurCostTE As Double = 0.0
            Dim lv_EntryCost As Double = 0.0
            Dim lv_LastSpent As Double = 0.0
            Dim lv_ExtraHr As Double = 0.0
            Dim lv_CurTotLabour As String = "0.0"
            Dim lv_CurProjectCost As String = "0.0"
            Dim lv_CurTotBillAmt As String = "0.0"
            Dim lv_BillRate As Double = 0.0
            Dim lv_QTY As Double = 0.0
            Dim ds As New DataSet
            Dim la_da As OleDbDataAdapter
            Dim la_cb As OleDbCommandBuilder
            Dim i As Short
            Dim lv_CurTotExpBillAmt As String

            Dim tesql As String
            tesql = "SELECT ProjectID,SkipTEEVal,ProjectConAmt,ProjectConType,calc_TotLaborCostWOExtra,calc_TotLaborCostExtra,calc_TotalLaborCostAmt,ProjectCost,calc_TotalLaborBillAmtWOExtra,calc_TotalExtraLaborBillAmt,calc_TotalAmtBillable,calc_TotNonReimbExpCost,calc_TotalExpCostAmt,calc_TotalExpBillAmt,calc_TotalLaborBillAmt, StopatLimit, ExpPartofContract FROM PROJECT WHERE ProjectID = '" & SqlText(_ProjectID) & "';"

            ' A separate adapter and command builder load only the columns this method reads or
            ' writes; the builder needs the Project table's primary key to write the row back.
            la_da = New OleDbDataAdapter(tesql, _Connection)
            la_cb = New OleDbCommandBuilder(la_da)
            ds.EnforceConstraints = False
            Try
                la_da.Fill(ds, "Proj")
            Catch ex As Exception

                Threading.Thread.Sleep(1000)
                la_da.Fill(ds, "Proj")
            End Try

            'New code add to handle project when projecpricemetho is not hourly
            lv_ContractAmount = ds.Tables("Proj").Rows(0)("ProjectConType")
            ' lv_ContractAmount holds the contract type here and is reused for the amount below;
            ' only types outside this list get any update.
            If UCase(lv_ContractAmount) <> "HOURLY" And UCase(lv_ContractAmount) <> "MARKETING" And UCase(lv_ContractAmount) <> "OVERHEAD" And UCase(lv_ContractAmount) <> "RECURRING" And UCase(lv_ContractAmount) <> "RECURRING + EXPENSE" And UCase(lv_ContractAmount) <> "COST + PERCENTAGE" And UCase(lv_ContractAmount) <> "COST + FIXED FEE" Then

                lv_ProjRows = ds.Tables("Proj").Select("ProjectID = '" & SqlText(_ProjectID) & "'")

                If lv_ProjRows.Length > 0 Then

                    lv_ExtraHr = 0

                    lv_ContractAmount = ds.Tables("Proj").Rows(0)("ProjectConAmt") & ""
                    If lv_ContractAmount = "" Then lv_ContractAmount = "0"

                    lv_CurBudgExp = ds.Tables("Proj").Rows(0)("calc_TotLaborCostWOExtra") & ""
                    If lv_CurBudgExp = "" Then lv_CurBudgExp = "0"

                    lv_CurEstExpAmt = ds.Tables("Proj").Rows(0)("calc_TotLaborCostExtra") & ""
                    If lv_CurEstExpAmt = "" Then lv_CurEstExpAmt = "0"

                    lv_CurTotCostAmt = ds.Tables("Proj").Rows(0)("calc_TotalLaborCostAmt") & ""
                    If lv_CurTotCostAmt = "" Then lv_CurTotCostAmt = "0"

                    lv_CurProjectCost = ds.Tables("Proj").Rows(0)("ProjectCost") & ""
                    If lv_CurProjectCost = "" Then lv_CurProjectCost = "0"


                    lv_CurBilAhr = ds.Tables("Proj").Rows(0)("calc_TotalLaborBillAmtWOExtra") & ""
                    If lv_CurBilAhr = "" Then lv_CurBilAhr = "0"

                    lv_CurEstExpBill = ds.Tables("Proj").Rows(0)("calc_TotalExtraLaborBillAmt") & ""
                    If lv_CurEstExpBill = "" Then lv_CurEstExpBill = "0"

                    lv_CurTotLabour = ds.Tables("Proj").Rows(0)("calc_TotalLaborBillAmt") & ""
                    If lv_CurTotLabour = "" Then lv_CurTotLabour = "0"

                    lv_CurTotBillAmt = ds.Tables("Proj").Rows(0)("calc_TotalAmtBillable") & ""
                    If lv_CurTotBillAmt = "" Then lv_CurTotBillAmt = "0"

                    lv_CurTotExpCostAmt = ds.Tables("Proj").Rows(0)("calc_TotNonReimbExpCost") & ""
                    If lv_CurTotExpCostAmt = "" Then lv_CurTotExpCostAmt = "0"

                    lv_LastSpent = CDbl(lv_ContractAmount) - (CDbl(lv_CurBilAhr) + CDbl(lv_CurTotExpCostAmt))

                    Dim lv_Cmd As OleDbCommand

                    '12/18/06
                    lv_Cmd = New OleDbCommand("SELECT Sum(Ahours*TEBillRate) FROM Timeentry WHERE  ProjectID ='" & SqlText(_ProjectID) & "'", _Connection)
                    ' Spent so far is the sum of aHours × bill rate over the project's entries,
                    ' without tax; on delete it is 0.
                    If isDelete = False Then
                        If IsDBNull(lv_Cmd.ExecuteScalar) = False Then
                            lv_CurCostTE = CDbl(lv_Cmd.ExecuteScalar)
                        Else
                            lv_CurCostTE = 0
                        End If
                    Else
                        lv_CurCostTE = 0
                    End If
                    lv_Cmd.Dispose() : lv_Cmd = Nothing

                    '03/19/07 - Added to add a parameter to tell whether to evaluate this based on the Projects Prev. Spent or Total Spent.
                    Dim lv_ccs As Double
                    lv_ccs = ff_ContractAmountSpentByCurrentEntry(ds.Tables("Proj").Rows(0)("ExpPartofContract"))
                    gp_ContractAmountSpent(ds.Tables("Proj").Rows(0)("ProjectID"), _EvaluateTEBillableOnly, ds.Tables("Proj").Rows(0)("ExpPartofContract"), lv_CurCostTE, lv_ContractAmountSpent) '02/27/06
                    ' 09/03/04 There are two cases to be taken care of for this condition.
                    If isDelete = False And lv_ContractAmount < lv_CurCostTE + ff_ContractAmountSpentByCurrentEntry(ds.Tables("Proj").Rows(0)("ExpPartofContract")) - fp_OriginalAmount(ds.Tables("Proj").Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _TEID) And ds.Tables("Proj").Rows(0)("StopatLimit") = True Then
                        _ReturnMessage = " Settings for this Project  prevent time entries when over-budget"
                        _IsContractAmountExceeding = True
                        Return False
                    End If


                    Dim lv_AllowTime As Boolean = True

                    'Code Modified on 10/01/2003
                    'On line two of this If condition a new AND condition was added
                    If isDelete = False And _TEXtraWork = 0 And _TEBill = -1 And ds.Tables("Proj").Rows(0)("SkipTEEVal") = False Then
                        'Change made on 09/11/2003
                        Dim lv_ContMinusAmtSpent As Double
                        ' Trimming applies to a billable, non-extra insert on a project that does
                        ' not skip evaluation: the hours that fit in what is left stay billable
                        ' and the rest become extra. Example: contract 1000, spent 900, rate 50,
                        ' no tax, 4 h worth 200 gives qty = 100 / 50 = 2.00 and extra 2 before
                        ' rounding to the increment.
                        lv_ContMinusAmtSpent = CDbl(lv_ContractAmount) - lv_CurCostTE
                        lv_BillRate = lv_Time * _TEBillRate
                        If lv_BillRate > lv_ContMinusAmtSpent And lv_ContMinusAmtSpent > 0 Then
                            ' What is left is divided by the tax-inclusive rate: with 10% tax, 100
                            ' / 55 = 1.818, rounded to 1.82.
                            lv_QTY = (lv_ContMinusAmtSpent / (_TEBillRate * (1.0 + ((_TETax1 + _TETax2 + _TETax3) / 100.0))))
                            'Change made on 09/08/2004
                            lv_QTY = Math.Round(lv_QTY, 2)
                            ' The remainder is rounded to the time increment and the kept hours
                            ' are recomputed from it, so kept plus extra always equals the
                            ' incoming hours.
                            lv_ExtraHr = lv_Time - lv_QTY 'Added to take care of the extra work hr.
                            'Added to take care of consceutiveTE in HTML version of websuite
                            lv_ExtraHr = BQWS_TimeEntry.GeneralTimeEntry.RedoHours(lv_ExtraHr, _minTimeIncr)
                            lv_QTY = lv_Time - lv_ExtraHr
                            lv_Time = lv_QTY
                        ElseIf lv_ContMinusAmtSpent <= 0 Then
                            _TEBill = 0 ' If contract budget is already exceeded then the time entry should be saved as Non-Billable
                        End If
                    Else
                        lv_BillRate = 0.0
                    End If

                    ' With a split, the project row is saved twice: first the kept hours add cost
                    ' and bill, then the extra hours add cost only, since they become a
                    ' non-billable entry.
                    If lv_ExtraHr > 0 And _TEBill = -1 Then
                        For i = 0 To 1

                            If i = 0 Then
                                lv_BillRate = lv_Time * _TEBillRate * (1.0 + ((_TETax1 + _TETax2 + _TETax3) / 100.0))

                                lv_EntryCost = lv_Time * _TECostRate
                                lv_CurBudgExp = CDbl(lv_CurBudgExp) + lv_EntryCost
                                lv_CurBilAhr = CDbl(lv_CurBilAhr) + lv_BillRate
                            ElseIf i = 1 Then
                                lv_BillRate = lv_ExtraHr * _TEBillRate * (1.0 + ((_TETax1 + _TETax2 + _TETax3) / 100.0))

                                lv_EntryCost = lv_ExtraHr * _TECostRate
                                lv_CurBudgExp = CDbl(lv_CurBudgExp) + lv_EntryCost
                            End If

                            lv_CurTotCostAmt = CDbl(lv_CurBudgExp) + CDbl(lv_CurEstExpAmt)
                            'Get Current Total Expense Cost
                            lv_CurTotExpCostAmt = lv_ProjRows(0).Item("calc_TotalExpCostAmt") & ""
                            If lv_CurTotExpCostAmt = "" Then lv_CurTotExpCostAmt = "0"

                            'HHT Version
                            lv_CurProjectCost = CDbl(lv_CurTotCostAmt) + CDbl(lv_CurTotExpCostAmt)

                            lv_CurTotLabour = CDbl(lv_CurBilAhr) + CDbl(lv_CurEstExpBill)

                            'Added to get the total expense amount for the project
                            lv_CurTotExpBillAmt = lv_ProjRows(0).Item("calc_TotalExpBillAmt") & ""
                            If lv_CurTotExpBillAmt = "" Then lv_CurTotExpBillAmt = "0"

                            lv_CurTotBillAmt = CDbl(lv_CurTotLabour) + CDbl(lv_CurTotExpBillAmt)

                            lv_ProjRows(0).BeginEdit()
                            lv_ProjRows(0)("calc_TotLaborCostWOExtra") = CDec(lv_CurBudgExp)
                            lv_ProjRows(0)("ProjectCost") = CDec(lv_CurProjectCost)


                            lv_ProjRows(0)("calc_TotLaborCostExtra") = CDec(lv_CurEstExpAmt)
                            lv_ProjRows(0)("calc_TotalLaborCostAmt") = CDec(lv_CurTotCostAmt)

                            lv_ProjRows(0)("calc_TotalLaborBillAmtWOExtra") = CDec(lv_CurBilAhr)
                            lv_ProjRows(0)("calc_TotalExtraLaborBillAmt") = CDec(lv_CurEstExpBill)
                            lv_ProjRows(0)("calc_TotalLaborBillAmt") = CDec(lv_CurTotLabour)
                            lv_ProjRows(0)("calc_TotalAmtBillable") = CDec(lv_CurTotBillAmt)
                            lv_ProjRows(0).EndEdit()

                            Try
                                la_da.Update(ds.Tables("Proj"))
                            Catch ex As Exception
                                Threading.Thread.Sleep(1000)
                                la_da.Update(ds.Tables("Proj"))
                            End Try

                        Next
                    Else

                        ' No split: the bill amount includes tax, the cost does not.
                        lv_BillRate = lv_Time * _TEBillRate * (1.0 + ((_TETax1 + _TETax2 + _TETax3) / 100.0))

                        lv_EntryCost = lv_Time * _TECostRate

                        ' Select on the negated flag: -1 (billable) adds cost and bill, to the
                        ' extra-labor totals for extra work or to the regular ones otherwise; 0
                        ' adds cost only; any other value adds nothing. On delete, the negative
                        ' hours turn these additions into subtractions.
                        Select Case -_TEBill
                            Case 1
                                If _TEXtraWork = -1 Then
                                    lv_CurEstExpAmt = CDbl(lv_CurEstExpAmt) + lv_EntryCost
                                    lv_CurEstExpBill = CDbl(lv_CurEstExpBill) + lv_BillRate
                                Else
                                    lv_CurBudgExp = CDbl(lv_CurBudgExp) + lv_EntryCost
                                    lv_CurBilAhr = CDbl(lv_CurBilAhr) + lv_BillRate
                                End If

                            Case 0
                                If _TEXtraWork = -1 Then
                                    lv_CurEstExpAmt = CDbl(lv_CurEstExpAmt) + lv_EntryCost
                                Else
                                    lv_CurBudgExp = CDbl(lv_CurBudgExp) + lv_EntryCost
                                End If
                        End Select
                        Try

                            ' On delete, cost and bill are recomputed from the passed rates; the
                            ' totals above were already adjusted with the rate fields, which
                            ' DeleteTimeEntry loads with the same stored values.
                            If isDelete = True Then
                                lv_EntryCost = (lv_Time * pCostRate)

                                If _TEBill = -1 Then
                                    lv_BillRate = (lv_Time * pBillRate * (1.0 + ((_TETax1 + _TETax2 + _TETax3) / 100.0)))

                                Else
                                    lv_BillRate = 0.0
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                        ' Derived totals: labor cost = regular + extra labor cost; project cost =
                        ' labor cost + calc_TotalExpCostAmt; labor bill = regular + extra labor
                        ' bill; total billable = labor bill + calc_TotalExpBillAmt. Example: labor
                        ' cost of 5000 + 500 with 1200 in expenses gives a project cost of 6700.
                        lv_CurTotCostAmt = CDbl(lv_CurBudgExp) + CDbl(lv_CurEstExpAmt)
                        'Get Current Total Expense Cost
                        lv_CurTotExpCostAmt = lv_ProjRows(0).Item("calc_TotalExpCostAmt") & ""
                        If lv_CurTotExpCostAmt = "" Then lv_CurTotExpCostAmt = "0"

                        lv_CurProjectCost = CDbl(lv_CurTotCostAmt) + CDbl(lv_CurTotExpCostAmt)

                        lv_CurTotLabour = CDbl(lv_CurBilAhr) + CDbl(lv_CurEstExpBill)

                        'Added to get the total expense amount for the project
                        lv_CurTotExpBillAmt = lv_ProjRows(0).Item("calc_TotalExpBillAmt") & ""
                        If lv_CurTotExpBillAmt = "" Then lv_CurTotExpBillAmt = "0"

                        lv_CurTotBillAmt = CDbl(lv_CurTotLabour) + CDbl(lv_CurTotExpBillAmt)

                        lv_ProjRows(0).BeginEdit()
                        lv_ProjRows(0)("calc_TotLaborCostWOExtra") = CDec(lv_CurBudgExp)
                        lv_ProjRows(0)("ProjectCost") = CDec(lv_CurProjectCost)
                        lv_ProjRows(0)("calc_TotLaborCostExtra") = CDec(lv_CurEstExpAmt)
                        lv_ProjRows(0)("calc_TotalLaborCostAmt") = CDec(lv_CurTotCostAmt)

                        lv_ProjRows(0)("calc_TotalLaborBillAmtWOExtra") = CDec(lv_CurBilAhr)
                        lv_ProjRows(0)("calc_TotalExtraLaborBillAmt") = CDec(lv_CurEstExpBill)
                        lv_ProjRows(0)("calc_TotalLaborBillAmt") = CDec(lv_CurTotLabour)
                        lv_ProjRows(0)("calc_TotalAmtBillable") = CDec(lv_CurTotBillAmt)

                        lv_ProjRows(0).EndEdit()
                        Try
                            ' Retried once after one second; a second failure propagates.
                            la_da.Update(ds.Tables("Proj"))
                        Catch ex As Exception
                            Threading.Thread.Sleep(1000)
                            la_da.Update(ds.Tables("Proj"))
                        End Try
                    End If
                    ' summary update parameteres recalled
                    '06/16/05 - added the time entry billable flag as a check to add summary deduction
                    '03/22/07 - added the code to stop time entries beyond contract budget
                End If

            End If

            ' _TEHours is replaced even when nothing was trimmed, in which case it receives
            ' lv_Time unchanged.
            _TEHours = lv_Time
            _ExtraHours = lv_ExtraHr
            If lv_ExtraHr > 0 Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Doubles single quotes so a value can sit inside a quoted SQL literal; Nothing becomes an
        ''' empty string.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            If value Is Nothing Then Return ""
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Parses and reformats GUID text into the lowercase dashed form without braces; anything
        ''' that is not a GUID throws FormatException.
        ''' </summary>
        Private Shared Function GuidText(ByVal value As String) As String
            Return New Guid(value).ToString
        End Function

    End Class

End Namespace
