' Keeps one expense log entry in memory and writes it to the ExpenseLog table through OleDb, for
' either an Access or a SQL database, building GUID and date literals in the form each one
' expects. Callers set the entry's values and the project, expense and employee tables, then call
' InsertExpenseLog or UpdateExpenseEntry. These fill defaults from the expense row and the fee
' schedule, compute the charge amount, test the unit limit and the contract budget, and then save
' the row. Saving and deleting also adjust the project's running cost and billing totals, and keep
' a ProjectJournal note for the memo. Results come back as a Boolean plus ReturnMessage or
' ErrorMessage, and several reads and deletes retry once after a one second pause.
Imports WebSuite.BQCommon.mdlGProc
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports WebSuite.BQCommon.mod_MultiCurrency
Imports System
Namespace BQExpenseLog
''' <summary>
''' Holds the fields of one entry plus the DataTable, adapter and command builder that all
''' ExpenseLog writes go through. The values -1 and 0 stand for yes and no in the flag fields, the
''' same way the queries and the stored columns compare them.
''' </summary>
Public Class ExpenseEntry
    Private _ELID As String = String.Empty
    ''' <summary>
    ''' Passed to fp_FeeSchedCheck by InsertExpenseLog. When True, the cost the caller entered is
    ''' kept instead of the expense or fee schedule cost, unless UnitMode is on.
    ''' </summary>
    Public _ELNewEntry As Boolean = False
    ''' <summary>
    ''' When True, the fee schedule cost replaces _ELCost even for a new entry.
    ''' </summary>
    Public _SELUnitMode As Boolean = False
    Private _EmployeeID As String = String.Empty
    Private _ProjectID As String = String.Empty
    Private _ExpID As String = String.Empty
    Private _ELDescription As String = String.Empty
    ''' <summary>
    ''' Cost per unit. Amounts throughout the class are built from cost × units.
    ''' </summary>
    Private _ELCost As Double = 0
    Private _ELMarkup As Double = 0
    ''' <summary>
    ''' -1 means billable and 0 means not. An options string value of 1 is turned into -1 so the
    ''' queries that test ELBillable=-1 still match.
    ''' </summary>
    Private _ELBillable As Integer = 0
    Private _ELChgAmt As Double = 0
    Private _ELMemo As String = String.Empty
    ''' <summary>
    ''' Stored as text, and SaveRecord writes N when it is empty.
    ''' </summary>
    Private _ELBilled As String = String.Empty
    Private _ELDate As Date = Nothing
    Private _TransactionID As String = String.Empty
    Private _ELUnits As Double = 0
    Private _TransNumOld As String = String.Empty
    ''' <summary>
    ''' -1 when a memo is present and 0 otherwise. The Memo setter, InsertExpenseLog and
    ''' UpdateExpenseEntry keep it in step with _ELMemo, and on update it gates the ProjectJournal
    ''' insert.
    ''' </summary>
    Private _ELMemoFlag As Integer = 0
    ''' <summary>
    ''' -1 marks the entry posted. Posting also sets ApprovalStatus to 2 and keeps ApprovedBy; an
    ''' unposted entry has ApprovedBy cleared before saving.
    ''' </summary>
    Private _ELPosted As Integer = 0
    Private _ELFlag1 As Integer = 0
    Private _ELFlag2 As Integer = 0
    Private _ELFlag3 As Integer = 0
    Private _ELTax1 As Double = 0
    Private _ELTax2 As Double = 0
    Private _ELTax3 As Double = 0
    ''' <summary>
    ''' When 0, fp_CalcELChgAmt adds no tax even if rates are set. Fee schedule lookups raise it to
    ''' -1 when any rate is positive, and the NoTax and all-zero checks lower it.
    ''' </summary>
    Private _ELTaxFlag As Integer = 0
    ''' <summary>
    ''' Set by fp_FeeSchedCheck from the schedule line as 0 or a negative value, or taken from the
    ''' options string on insert.
    ''' </summary>
    Private _Reimbursable As Integer = 0
    Private _ELPaid As Double = 0
    Private _isSub As Integer = 0
    Private _IsProduct As Integer = 0
    Private _LastUpdated As Date = Nothing
    Private _QBLinkID As String = String.Empty
    Private _ApprovedBy As String = String.Empty
    Private _ApprovalStatus As Integer = 0
    ''' <summary>
    ''' Starts at 1 for a fresh instance. GetExpenseEntryDetails sets 0 when the stored column is
    ''' null, and SaveRecord writes whatever it holds.
    ''' </summary>
    Private _WUD As Double = 1
    Private _SBALinkID As String = String.Empty
    Private _PTLinkID As String = String.Empty
    Private _MYOBLinkID As Integer
    Private _DatePaid As Date = Nothing
    ''' <summary>
    ''' 99 means not set. SaveRecord then leaves the column out of the new row, unless a caller
    ''' assigned a value through ShowMemoOnInvoice.
    ''' </summary>
    Private _ShowMemoOnInvoice As Integer = 99
    ''' <summary>
    ''' Any value other than 0, including the 99 default, lets SaveRecord and UpdateExpenseEntry
    ''' write a ProjectJournal note for the memo.
    ''' </summary>
    Private _ShowMemoOnJournal As Integer = 99
    Private _VendorBillID As String = String.Empty
    Private _ExpType As String
    Private _Other1 As String = String.Empty
    Private _Other2 As String = String.Empty
    Private _Other3 As String = String.Empty
    Private _CreatedOn As Date = Nothing
    Private _LineNumber As Integer = 0
    ''' <summary>
    ''' Starts at -1. The contract budget queries and ff_ContractAmountSpentByCurrentEntry count
    ''' only entries whose ELXtra is 0, and LockAtContractAmount can set it to -1 for an entry it
    ''' forces billable.
    ''' </summary>
    Private _ELXtra As Integer = -1
    Private _Connection As OleDbConnection = Nothing
    ''' <summary>
    ''' Chooses between Access literals ({guid {..}} and #date#) and SQL literals ('{..}' and quoted
    ''' dates) in every statement the class builds.
    ''' </summary>
    Private _databaseType As DataBaseType = DataBaseType.MSAccess
    ''' <summary>
    ''' Only holds the ExpenseEntryDetails table filled by GetExpenseEntryDetails.
    ''' </summary>
    Private _ds_EL As DataSet = Nothing
    ''' <summary>
    ''' _dt_EL, _da_EL and _cb_EL are rebuilt together by GetELDataTableSchema, so _da_EL.Update
    ''' sends the INSERT or UPDATE that the builder derived from the last schema or row query.
    ''' </summary>
    Private _dt_EL As DataTable = Nothing
    Private _da_EL As OleDbDataAdapter = Nothing
    Private _cb_EL As OleDbCommandBuilder = Nothing
    ''' <summary>
    ''' Only row 0 of each caller-supplied table is read. ProjectTable has to carry the rule columns
    ''' (PreventEL, AutoApproveEL, NoTax, StopatLimit, SkipELEVal, ExpPartofContract) and the calc_
    ''' totals used for budgeting.
    ''' </summary>
    Private _ProjectTable As DataTable = Nothing
    Private _ExpenseTable As DataTable = Nothing
    Private _EmployeeTable As DataTable = Nothing
    Private _ErrorMessage As String = String.Empty
    ''' <summary>
    ''' Set on success and on refusals by a project rule. SaveRecord failures go to _ErrorMessage
    ''' instead.
    ''' </summary>
    Private _ReturnMessage As String = String.Empty
    ''' <summary>
    ''' Comma-separated list of ELIDs. InsertExpenseLog clears it first, so after each call it holds
    ''' that call's ELID.
    ''' </summary>
    Private _InsertedGUIDArray As String = String.Empty
    Private _EvaluateTEBillableOnly As Boolean = False
    ''' <summary>
    ''' Set True when the contract budget lock refuses an insert or an update.
    ''' </summary>
    Public lb_NeedsRefresh As Boolean = False
    ''' <summary>
    ''' When True, fp_FeeSchedCheck keeps the caller's markup instead of the expense row's
    ''' ExpMarkup. A matching fee schedule line still overrides it.
    ''' </summary>
    Public _EL_FromMobile As Boolean = False
    Private _PurchaseTaxRate As Double = 0
    Private _ELPurchaseTaxFlag As Boolean = False
    Private _Classification As String = String.Empty
    ''' <summary>
    ''' An empty string means no account. On save, both an empty string and the value 12000 are
    ''' written as DBNull.
    ''' </summary>
    Private _ELIncomeAccountID As String = ""
    Private _ELExpenseAccountID As String = ""

    Public Property Other1() As String
        Get
            Other1 = _Other1
        End Get
        Set(ByVal value As String)
            _Other1 = value
        End Set
    End Property

    Public Property Other2() As String
        Get
            Other2 = _Other2
        End Get
        Set(ByVal value As String)
            _Other2 = value
        End Set
    End Property

    Public Property Other3() As String
        Get
            Other3 = _Other3
        End Get
        Set(ByVal value As String)
            _Other3 = value
        End Set
    End Property

    Public Property Billable() As Integer
        Get
            Billable = _ELBillable
        End Get
        Set(ByVal value As Integer)
            _ELBillable = value
        End Set
    End Property

    Public Property ProjectTable() As DataTable
        Get
            ProjectTable = _ProjectTable
        End Get
        Set(ByVal value As DataTable)
            _ProjectTable = value
            ' Needs at least one row, and overwrites any ProjectID assigned earlier, so set
            ' ProjectID afterwards only to override it.
            _ProjectID = _ProjectTable.Rows(0).Item("ProjectID")
        End Set
    End Property

    Public Property ExpenseTable() As DataTable
        Get
            ExpenseTable = _ExpenseTable
        End Get
        Set(ByVal value As DataTable)
            ' An empty table is ignored, leaving the previous table and ExpID in place. Otherwise
            ' ExpID follows row 0.
            If value.Rows.Count > 0 Then
                _ExpenseTable = value
                _ExpID = _ExpenseTable.Rows(0).Item("ExpID")
            End If
        End Set
    End Property

    Public Property EmployeeTable() As DataTable
        Get
            EmployeeTable = _EmployeeTable
        End Get
        Set(ByVal value As DataTable)
            _EmployeeTable = value
            ' Needs at least one row, and overwrites any EmployeeID assigned earlier.
            _EmployeeID = _EmployeeTable.Rows(0).Item("EmployeeID")
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = _ELDescription
        End Get
        Set(ByVal value As String)
            _ELDescription = value
        End Set
    End Property

    Public Property ELID() As String
        Get
            ELID = _ELID
        End Get
        Set(ByVal value As String)
            _ELID = value
        End Set
    End Property

    Public Property EmployeeID() As String
        Get
            EmployeeID = _EmployeeID
        End Get
        Set(ByVal Value As String)
            _EmployeeID = Value
        End Set
    End Property

    Public Property ProjectID() As String
        Get
            ProjectID = _ProjectID
        End Get
        Set(ByVal value As String)
            _ProjectID = value
        End Set
    End Property

    Public Property ExpenseID() As String
        Get
            ExpenseID = _ExpID
        End Get
        Set(ByVal value As String)
            _ExpID = value
        End Set
    End Property

    Public Property ELDate() As Date
        Get
            ELDate = _ELDate
        End Get
        Set(ByVal value As Date)
            _ELDate = value
        End Set
    End Property

    Public Property CreatedOn() As Date
        Get
            CreatedOn = _CreatedOn
        End Get
        Set(ByVal value As Date)
            _CreatedOn = value
        End Set
    End Property

    Public Property DatePaid() As Date
        Get
            DatePaid = _DatePaid
        End Get
        Set(ByVal value As Date)
            _DatePaid = value
        End Set
    End Property

    Public Property Memo() As String
        Get
            Memo = _ELMemo
        End Get
        Set(ByVal Value As String)
            _ELMemo = Value
            ' Keeps the memo flag in step with the text: a non-empty memo gives -1 and an empty
            ' one gives 0. Assigning Nothing throws on Length.
            If _ELMemo.Length > 0 Then
                _ELMemoFlag = -1
            Else
                _ELMemoFlag = 0
            End If
        End Set
    End Property

    Public Property Flag1() As Integer
        Get
            Flag1 = _ELFlag1
        End Get
        Set(ByVal Value As Integer)
            _ELFlag1 = Value
        End Set
    End Property

    Public Property Flag2() As Integer
        Get
            Flag2 = _ELFlag2
        End Get
        Set(ByVal Value As Integer)
            _ELFlag2 = Value
        End Set
    End Property

    Public Property Flag3() As Integer
        Get
            Flag3 = _ELFlag3
        End Get
        Set(ByVal Value As Integer)
            _ELFlag3 = Value
        End Set
    End Property

    Public Property Tax1() As Double
        Get
            Tax1 = _ELTax1
        End Get
        Set(ByVal Value As Double)
            _ELTax1 = Value
        End Set
    End Property

    Public Property Tax2() As Double
        Get
            Tax2 = _ELTax2
        End Get
        Set(ByVal Value As Double)
            _ELTax2 = Value
        End Set
    End Property

    Public Property Tax3() As Double
        Get
            Tax3 = _ELTax3
        End Get
        Set(ByVal Value As Double)
            _ELTax3 = Value
        End Set
    End Property

    Public Property ApprovedBy() As String
        Get
            ApprovedBy = _ApprovedBy
        End Get
        Set(ByVal Value As String)
            _ApprovedBy = Value
        End Set
    End Property

    Public Property ApprovalStatus() As Integer
        Get
            ApprovalStatus = _ApprovalStatus
        End Get
        Set(ByVal value As Integer)
            _ApprovalStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Boolean over an Integer field. Setting True stores -1 and False stores 0, and
    ''' reading the 99 default yields True.
    ''' </summary>
    Public Property ShowMemoOnInvoice() As Boolean
        Get
            ShowMemoOnInvoice = _ShowMemoOnInvoice
        End Get
        Set(ByVal value As Boolean)
            _ShowMemoOnInvoice = value
        End Set
    End Property

    ''' <summary>
    ''' Same Boolean view as ShowMemoOnInvoice. Only a stored 0 reads as False.
    ''' </summary>
    Public Property ShowMemoOnJournal() As Boolean
        Get
            ShowMemoOnJournal = _ShowMemoOnJournal
        End Get
        Set(ByVal value As Boolean)
            _ShowMemoOnJournal = value
        End Set
    End Property

    Public Property VendorBillID() As String
        Get
            VendorBillID = _VendorBillID
        End Get
        Set(ByVal value As String)
            _VendorBillID = value
        End Set
    End Property

    Public Property IsSub() As Integer
        Get
            IsSub = _isSub
        End Get
        Set(ByVal value As Integer)
            _isSub = value
        End Set
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = _ErrorMessage
        End Get
    End Property

    Public ReadOnly Property ReturnMessage() As String
        Get
            ReturnMessage = _ReturnMessage
        End Get
    End Property

    Public Property InsertedGUIDArray() As String
        Get
            InsertedGUIDArray = _InsertedGUIDArray
        End Get
        Set(ByVal Value As String)
            _InsertedGUIDArray = Value
        End Set
    End Property

    Public Property ELCost() As Double
        Get
            ELCost = _ELCost
        End Get
        Set(ByVal Value As Double)
            _ELCost = Value
        End Set
    End Property

    Public Property Classification() As String
        Get
            Classification = _Classification
        End Get
        Set(value As String)
            _Classification = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the result of fp_CalcELChgAmt. InsertExpenseLog and UpdateExpenseEntry recompute it,
    ''' so a value set here beforehand is replaced unless that calculation throws.
    ''' </summary>
    Public Property ELChargrAmt() As Double
        Get
            ELChargrAmt = _ELChgAmt
        End Get
        Set(ByVal value As Double)
            _ELChgAmt = value
        End Set
    End Property

    Public Property Markup() As Double
        Get
            Markup = _ELMarkup
        End Get
        Set(ByVal Value As Double)
            _ELMarkup = Value
        End Set
    End Property

    Public Property Units() As Double
        Get
            Units = _ELUnits
        End Get
        Set(ByVal Value As Double)
            _ELUnits = Value
        End Set
    End Property

    Public Property ELBilled() As String
        Get
            ELBilled = _ELBilled
        End Get
        Set(ByVal Value As String)
            _ELBilled = Value
        End Set
    End Property

    Public Property ELPosted() As Integer
        Get
            ELPosted = _ELPosted
        End Get
        Set(ByVal Value As Integer)
            _ELPosted = Value
        End Set
    End Property

    Public Property Reimbursable() As Integer
        Get
            Reimbursable = _Reimbursable
        End Get
        Set(ByVal value As Integer)
            _Reimbursable = value
        End Set
    End Property

    ''' <summary>
    ''' Integer view over a Double field. -1 marks the entry paid and makes both save paths write
    ''' DatePaid.
    ''' </summary>
    Public Property ELPaid() As Integer
        Get
            ELPaid = _ELPaid
        End Get
        Set(ByVal value As Integer)
            _ELPaid = value
        End Set
    End Property

    Public Property IsProduct() As Integer
        Get
            IsProduct = _IsProduct
        End Get
        Set(ByVal value As Integer)
            _IsProduct = value
        End Set
    End Property

    Public Property ExpType() As String
        Get
            ExpType = _ExpType
        End Get
        Set(ByVal value As String)
            _ExpType = value
        End Set
    End Property

    Public Property LineNumber() As Integer
        Get
            LineNumber = _LineNumber
        End Get
        Set(ByVal value As Integer)
            _LineNumber = value
        End Set
    End Property

    Public Property ELXtra() As Integer
        Get
            ELXtra = _ELXtra
        End Get
        Set(ByVal value As Integer)
            _ELXtra = value
        End Set
    End Property

    ''' <summary>
    ''' Integer view of a Boolean field: True reads back as -1, and any nonzero value sets it True.
    ''' It chooses which contract-spent formula ff_ContractAmountSpentByCurrentEntry and
    ''' fp_OriginalAmount use.
    ''' </summary>
    Public Property EvaluateTEBillableOnly() As Integer
        Get
            Return _EvaluateTEBillableOnly
        End Get
        Set(ByVal value As Integer)
            _EvaluateTEBillableOnly = value
        End Set
    End Property

    ''' <summary>
    ''' A percentage. fp_CalcELChgAmt divides cost × units by (1 + rate/100) before markup, so a
    ''' rate of 10 turns 110 into 100.
    ''' </summary>
    Public Property PurchaseTaxRate() As Double
        Get
            PurchaseTaxRate = _PurchaseTaxRate
        End Get
        Set(ByVal value As Double)
            _PurchaseTaxRate = value
        End Set
    End Property

    Public Property UnitMode As Boolean
        Get
            Return _SELUnitMode
        End Get
        Set(value As Boolean)
            _SELUnitMode = value
        End Set
    End Property

    Public Property ELIncomeAccountID As String
        Get
            ELIncomeAccountID = _ELIncomeAccountID
        End Get
        Set(value As String)
            _ELIncomeAccountID = value
        End Set
    End Property

    Public Property ELExpenseAccountID As String
        Get
            ELExpenseAccountID = _ELExpenseAccountID
        End Get
        Set(value As String)
            _ELExpenseAccountID = value
        End Set
    End Property

    Public Property PurchaseTaxFlag As Boolean
        Get
            PurchaseTaxFlag = _ELPurchaseTaxFlag
        End Get
        Set(value As Boolean)
            _ELPurchaseTaxFlag = value
        End Set
    End Property


    ''' <summary>
    ''' Binds the instance to a connection and prepares an empty ExpenseLog schema; WHERE 1=2
    ''' returns the columns but no rows. The connection must already be open for the ExecuteNonQuery
    ''' and ExecuteReader calls the class makes directly.
    ''' </summary>
    Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As DataBaseType)
        _Connection = Connection
        _databaseType = DatabaseType

        _ds_EL = New DataSet
        _dt_EL = New DataTable
        Call GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE 1=2")
    End Sub

    ''' <summary>
    ''' Reloads _dt_EL from the given SELECT and rebuilds the command builder on the new adapter, so
    ''' the next _da_EL.Update targets the rows that SELECT returned.
    ''' </summary>
    Private Sub GetELDataTableSchema(ByVal sql As String)
        _da_EL = New OleDbDataAdapter(sql, _Connection)
        _dt_EL.Clear()
        Try
            ' A failed Fill is retried once after one second. A second failure propagates to the
            ' caller.
            _da_EL.Fill(_dt_EL)
        Catch ex As Exception
            System.Threading.Thread.Sleep(1000)
            _da_EL.Fill(_dt_EL)
        End Try

        ' Drops the old builder so that only the one built on the new adapter remains.
        If _cb_EL Is Nothing = False Then
            _cb_EL = Nothing
        End If

        _cb_EL = New OleDbCommandBuilder(_da_EL)
        ' OverwriteChanges makes the generated UPDATE and DELETE match on the primary key alone.
        ' The SELECT must therefore include ExpenseLog's key column, and changes made by others
        ' since the read are overwritten.
        _cb_EL.ConflictOption = ConflictOption.OverwriteChanges
    End Sub

    ''' <summary>
    ''' Loads the stored entry first, so fp_RedoProjectAmtsChg can subtract its stored amounts
    ''' before the row disappears. An unknown ELID ends here with the does-not-exist message and
    ''' nothing is deleted. ProjectTable must already be assigned for the project totals to be
    ''' adjusted.
    ''' </summary>
    Public Sub DeleteExpenseEntry(ByVal ELID As Object)

        If GetExpenseEntryDetails(ELID) = False Then Exit Sub
        _ELID = ELID

        ' (False, True): subtract this entry's stored values from the project totals and add
        ' nothing back. This has to run before the DELETE, because it reads the row being removed.
        Call fp_RedoProjectAmtsChg(False, True)

        Dim cmdDelete As OleDbCommand = Nothing
        If _databaseType = DataBaseType.MSAccess Then
            ' fp_SqlGuid normalises the ID, and the braces and guid wrapper are added here in the
            ' form each database expects.
            cmdDelete = New OleDbCommand("DELETE FROM ExpenseLog WHERE ELID={guid {" & fp_SqlGuid(ELID) & "}};", _Connection)
        ElseIf _databaseType = DataBaseType.SQL Then
            cmdDelete = New OleDbCommand("DELETE FROM ExpenseLog WHERE ELID='{" & fp_SqlGuid(ELID) & "}'", _Connection)
        End If

        Try
            ' Same retry as the reads: one more attempt after one second, with a second failure
            ' propagating.
            cmdDelete.ExecuteNonQuery()
        Catch ex As Exception
            System.Threading.Thread.Sleep(1000)
            cmdDelete.ExecuteNonQuery()
        End Try

        _ReturnMessage = "Data deleted successfully."
    End Sub

    ''' <summary>
    ''' Same steps as the other overload, but it deletes the entry whose ELID the instance already
    ''' holds.
    ''' </summary>
    Public Sub DeleteExpenseEntry()
        If GetExpenseEntryDetails(ELID) = False Then Exit Sub

        Call fp_RedoProjectAmtsChg(False, True)

        Dim cmdDelete As OleDbCommand = Nothing
        If _databaseType = DataBaseType.MSAccess Then
            cmdDelete = New OleDbCommand("DELETE FROM ExpenseLog WHERE ELID={guid {" & fp_SqlGuid(_ELID) & "}};", _Connection)
        ElseIf _databaseType = DataBaseType.SQL Then
            cmdDelete = New OleDbCommand("DELETE FROM ExpenseLog WHERE ELID='{" & fp_SqlGuid(_ELID) & "}'", _Connection)
        End If

        Try
            cmdDelete.ExecuteNonQuery()
        Catch ex As Exception
            System.Threading.Thread.Sleep(1000)
            cmdDelete.ExecuteNonQuery()
        End Try

        _ReturnMessage = "Data deleted successfully."
    End Sub

    ''' <summary>
    ''' Fills cost, markup, taxes, the reimbursable flag and a default memo for the current project,
    ''' expense and employee. Values come first from the expense row in ExpenseTable, and are then
    ''' overridden by the highest-priority fee schedule line that matches. Any exception, such as an
    ''' unassigned ProjectTable or ExpenseTable, is swallowed and leaves whatever was assigned up to
    ''' that point.
    ''' </summary>
    Private Sub fp_FeeSchedCheck(Optional ByVal pIsNewEntry As Boolean = False)
        Dim cmdFSCheck As New OleDbCommand
        Dim readFSCheck As OleDbDataReader = Nothing

        Dim strEmployee As String
        Dim strProject As String
        Dim strExpense As String

        Try
            strEmployee = _EmployeeID
            strProject = _ProjectID
            strExpense = _ExpID

            '** Prepare command for retrieving data from feeScheduleExpense
            Dim strSQL As String

            ' A fee schedule detail line can name the expense directly or through an expense group
            ' (XGID), and the employee directly or through an employee group (EGID). The joins
            ' expose both, so the WHERE accepts either kind of match.
            strSQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable,fsd.Classification,"
            strSQL = strSQL & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
            strSQL = strSQL & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "

            strSQL = strSQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            strSQL = strSQL & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            strSQL = strSQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            strSQL = strSQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            strSQL = strSQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "

            strSQL = strSQL & " WHERE ((FSExpID = ?) "
            strSQL = strSQL & " AND ((fsd.ExpID = ? OR "
            strSQL = strSQL & "ExpenseGroupDetail.ExpID = ?) AND "

            strSQL = strSQL & "(fsd.EmployeeID = ? OR "
            strSQL = strSQL & "EmployeeGroupDetail.EmployeeID = ?))) Order By PriorityNumber ASC;"
            With cmdFSCheck
                .CommandType = CommandType.Text
                .Connection = _Connection
                .CommandText = strSQL
                .CommandTimeout = 180
                ' OleDb binds ? placeholders by position, not by name, so the five values must be
                ' added in placeholder order: schedule, expense twice, employee twice.
                ' Concatenating "" turns a null FSExpID into an empty string.
                .Parameters.AddWithValue("@FSExpID", _ProjectTable.Rows(0).Item("FSExpID") & "")
                .Parameters.AddWithValue("@ExpID", Trim(strExpense))
                .Parameters.AddWithValue("@GroupExpID", Trim(strExpense))
                .Parameters.AddWithValue("@EmployeeID", Trim(strEmployee))
                .Parameters.AddWithValue("@GroupEmployeeID", Trim(strEmployee))
                ' The reader stays open while the expense row is examined and is read afterwards.
                ' The Finally block closes it.
                readFSCheck = .ExecuteReader
            End With

            ' The defaults come from ExpenseTable. If no row matches, the method goes straight to
            ' the fee schedule.
            Dim drRetrieveExp() As DataRow = _ExpenseTable.Select("ExpID = '" & fp_SqlText(_ExpID) & "'")
            If drRetrieveExp.Length > 0 Then
                ' Entries from mobile keep their own markup at this stage.
                If Not _EL_FromMobile Then
                    If Not IsDBNull(drRetrieveExp(0).Item("ExpMarkup")) Then
                        _ELMarkup = drRetrieveExp(0).Item("ExpMarkup") & ""
                    End If
                End If
                ' For an existing entry the stored expense cost replaces _ELCost, with null giving
                ' 0. A new entry keeps the cost the caller entered.
                If pIsNewEntry = False Then
                    _ELCost = IIf(IsDBNull(drRetrieveExp(0).Item("ExpCost")) = True, "0", drRetrieveExp(0).Item("ExpCost"))
                End If

                ' Tax-exempt projects get all three rates zeroed. The check queries Project.NoTax
                ' each time it is called.
                If gf_IsProjectTaxExempted(_ProjectID) Then
                    _ELTax1 = 0
                    _ELTax2 = 0
                    _ELTax3 = 0
                Else
                    _ELTax1 = IIf(IsDBNull(drRetrieveExp(0).Item("Tax1_Rate")) = True, "0", drRetrieveExp(0).Item("Tax1_Rate"))
                    _ELTax2 = IIf(IsDBNull(drRetrieveExp(0).Item("Tax2_Rate")) = True, "0", drRetrieveExp(0).Item("Tax2_Rate"))
                    _ELTax3 = IIf(IsDBNull(drRetrieveExp(0).Item("Tax3_Rate")) = True, "0", drRetrieveExp(0).Item("Tax3_Rate"))
                    ' This only raises the flag. A flag already at -1 is not lowered here, even
                    ' when all rates come back 0.
                    If _ELTax1 > 0 Or _ELTax2 > 0 Or _ELTax3 > 0 Then
                        _ELTaxFlag = -1
                    End If
                End If
                ' Only a null Reimbursable forces 0. A non-null value leaves _Reimbursable as the
                ' caller set it.
                If IsDBNull(drRetrieveExp(0).Item("Reimbursable")) = True Then
                    _Reimbursable = 0
                End If

                ' A memo the caller supplied is kept. Only an empty one takes the expense's
                ' default memo.
                If _ELMemo = "" Then
                    _ELMemo = drRetrieveExp(0).Item("Exp_Memo") & ""
                End If
            End If

            ' The ORDER BY puts the lowest PriorityNumber first and Exit While stops after that
            ' row, so at most one fee schedule line applies.
            While readFSCheck.Read
                If pIsNewEntry = False Then
                    ' For an existing entry the schedule cost overrides both the caller's cost and
                    ' the expense cost.
                    _ELCost = readFSCheck("ExpCost") & ""
                End If

                ' Unit mode applies the schedule cost even to a new entry.
                If _SELUnitMode = True Then
                    _ELCost = readFSCheck("ExpCost") & ""
                End If

                ' The schedule markup always wins over the expense row and the caller, including
                ' entries from mobile.
                _ELMarkup = readFSCheck("FSExpMarkup") & ""

                If gf_IsProjectTaxExempted(_ProjectID) Then
                    _ELTax1 = 0
                    _ELTax2 = 0
                    _ELTax3 = 0
                Else
                    _ELTax1 = IIf(IsDBNull(readFSCheck("Tax1_Rate")) = True, "0", readFSCheck("Tax1_Rate"))
                    _ELTax2 = IIf(IsDBNull(readFSCheck("Tax2_Rate")) = True, "0", readFSCheck("Tax2_Rate"))
                    _ELTax3 = IIf(IsDBNull(readFSCheck("Tax3_Rate")) = True, "0", readFSCheck("Tax3_Rate"))
                    If _ELTax1 > 0 Or _ELTax2 > 0 Or _ELTax3 > 0 Then
                        _ELTaxFlag = -1
                    End If
                End If

                ' Stored as 0 or a negative number: 1 and -1 both become -1, and 0 stays 0.
                _Reimbursable = Math.Abs(readFSCheck("Reimbursable")) * -1

                Exit While
            End While
        Catch ex As Exception
        Finally
            ' Closes the reader even when the query or a conversion fails, so the connection can
            ' run the next command.
            If readFSCheck IsNot Nothing Then
                readFSCheck.Close()
            End If
            cmdFSCheck.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads Project.NoTax for the trimmed ID: 0 gives False and any other value gives True. If
    ''' anything throws, including a Nothing ID, the Catch falls through and the function returns
    ''' the Boolean default, False.
    ''' </summary>
    Public Function gf_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean

        Try
            Dim strSql As String = "SELECT NoTax FROM Project WHERE ProjectID='" & fp_SqlText(strProjectID.Trim) & "';"
            If gf_ExecuteQueryScalar(strSql, _Connection) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Validates and completes the entry, then inserts it as a new ExpenseLog row and adds its
    ''' amounts to the project totals. Returns False with ReturnMessage set when a project rule
    ''' blocks it, or with ErrorMessage set when SaveRecord fails. pMoreOptions, when given, is a
    ''' pipe-separated list read by position: 0 Reimbursable, 1 ELPaid, 2 ELXtra, 3 ApprovalStatus,
    ''' 4 ELBillable, 6 PurchaseTaxFlag, so it needs at least seven parts.
    ''' </summary>
    Public Function InsertExpenseLog(Optional ByVal pMoreOptions As String = "") As Boolean        '*** Expense Entry from Time Entry Multiple coding
        ' Reset on each call, so after a successful insert the list names only this call's row.
        _InsertedGUIDArray = ""

        ' The rule columns are compared to -1, the value used for yes throughout the class.
        If _ProjectTable.Rows(0).Item("PreventEL") = -1 Then
            _ReturnMessage = "Prevent Expense Entry rule has been set for this project. Expense Entry will not be saved."
            Return False
        End If

        '-----------Check for ControlHoursUnits field defined in the project table
        Dim ldb_UnitsEntered As Double = 0
        Dim ldb_CurrentUnits As Double = _ELUnits
        Dim ldb_ControlUnits As Double = 0
        Dim lb_Result As Boolean
        ' The limits compared below are whatever gp_CheckControlHoursUnits leaves in these
        ' variables. The current entry's units are added to the units already entered.
        gp_CheckControlHoursUnits(System.Web.HttpContext.Current.Session, _ProjectID, _EmployeeID, _ExpID, -1, ldb_UnitsEntered, ldb_ControlUnits, lb_Result, _ELID, _ELDate)
        If lb_Result Then
            If ldb_ControlUnits > 0 Then
                ' For example, with 10 control units, 8 already entered and 3 in this entry, 10 -
                ' 11 = -1, so the limit is exceeded by 1. Only a StopatCtrlExp of -1 turns that
                ' into a refusal; otherwise the entry continues.
                If ldb_ControlUnits - (ldb_UnitsEntered + ldb_CurrentUnits) < 0 Then
                    Dim ls_StopAtCtrlExp As String
                    ' This reads through the session's cnGlobal connection rather than
                    ' _Connection.
                    ls_StopAtCtrlExp = gf_ExecuteQueryScalar("SELECT StopatCtrlExp FROM Project WHERE ProjectID = '" & fp_SqlText(_ProjectID) & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
                    If ls_StopAtCtrlExp = "-1" Then
                        Dim ls_ContinueMsg As String
                        ls_ContinueMsg = "By recording this expense you have exceeded the assigned " & ldb_ControlUnits.ToString() & " units "
                        ' In VB "\n" is the two characters backslash and n, not a newline, and it
                        ' is kept as text in the message.
                        ls_ContinueMsg = ls_ContinueMsg & "by " & (ldb_UnitsEntered + ldb_CurrentUnits - ldb_ControlUnits) & " units." & "\n"
                        ls_ContinueMsg += "The settings for this " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " prevent you from recording expenses beyond the "
                        ls_ContinueMsg += "assigned units. Please contact your supervisor." & "\n"
                        _ReturnMessage = ls_ContinueMsg
                        Return False
                    End If
                End If
            End If
        End If

        ' Project or employee auto-approval marks the entry posted. The security checks below can
        ' clear this again, and the auto-approval check made just before saving sets it once more.
        If _ProjectTable.Rows(0).Item("AutoApproveEL") = -1 Then
            _ELPosted = -1
        End If

        '*** Auto Posted -True for expense entry if Auto Approved expense entry = true for employee record
        If Val(_EmployeeTable.Rows(0).Item("AutoApproveExpense") & "") <> 0 Then
            _ELPosted = -1
        End If

        '*** Automatically set In-House or Non-Chargable
        '*** when adding expense to Overhead or Marketing project
        If _ELBillable = -1 Then
            ' Marketing and overhead projects turn a billable entry non-billable. The contract
            ' type is compared case-insensitively.
            Dim ls_ProjectConType As String = _ProjectTable.Rows(0).Item("ProjectConType")
            Select Case ls_ProjectConType.ToUpper
                Case "MARKETING", "OVERHEAD"
                    _ELBillable = 0
            End Select
        End If

        If _ELMemo.Length > 0 Then
            _ELMemoFlag = -1
        Else
            ' An empty memo falls back to the expense's default memo, and the flag follows
            ' whichever text results.
            _ELMemo = IIf(_ExpenseTable.Rows(0).Item("Exp_Memo") IsNot DBNull.Value, _ExpenseTable.Rows(0).Item("Exp_Memo").ToString(), "")

            If _ELMemo.Length > 0 Then
                _ELMemoFlag = -1
            Else
                _ELMemoFlag = 0
            End If
        End If

        ' A zero rate is replaced by the expense row's rate. A non-zero rate set by the caller or
        ' by a fee schedule is kept.
        If _ELTax1 = 0 AndAlso (_ExpenseTable.Rows(0).Item("Tax1_Rate").ToString <> "" Or _ExpenseTable.Rows(0).Item("Tax1_Rate").ToString <> "0") Then
            _ELTax1 = _ExpenseTable.Rows(0).Item("Tax1_Rate")
        End If
        If _ELTax2 = 0 AndAlso (_ExpenseTable.Rows(0).Item("Tax2_Rate").ToString <> "" Or _ExpenseTable.Rows(0).Item("Tax2_Rate").ToString <> "0") Then
            _ELTax2 = _ExpenseTable.Rows(0).Item("Tax2_Rate")
        End If
        If _ELTax3 = 0 AndAlso (_ExpenseTable.Rows(0).Item("Tax3_Rate").ToString <> "" Or _ExpenseTable.Rows(0).Item("Tax3_Rate").ToString <> "0") Then
            _ELTax3 = _ExpenseTable.Rows(0).Item("Tax3_Rate")
        End If

        ' A project NoTax of -1 wipes all three rates and the flag. Otherwise the flag drops to 0
        ' only when all three rates are zero, and it is never raised here.
        If _ProjectTable.Rows(0).Item("NoTax") = -1 Then
            _ELTaxFlag = 0
            _ELTax1 = 0
            _ELTax2 = 0
            _ELTax3 = 0
        Else
            If _ELTax1 = 0 And _ELTax2 = 0 And _ELTax3 = 0 Then
                _ELTaxFlag = 0
            End If
        End If

        If _ELPosted = -1 Then
            ' A posted entry keeps its approver in upper case and gets ApprovalStatus 2. An
            ' unposted one has the approver cleared.
            _ApprovedBy = _ApprovedBy.ToUpper
            _ApprovalStatus = 2
        Else
            _ApprovedBy = String.Empty
        End If

        '*** Build Description
        If _ELDescription.Length <= 0 Then
            ' An empty description takes the expense's ExpDescription.
            _ELDescription = _ExpenseTable.Rows(0).Item("ExpDescription")
        End If

        ' Without the supervisor-level invoice-link permission the entry is not posted.
        If gf_GetSingleSecuritySetting(iModuleCode.ExpenseFeesToClient, iModuleActivityCode.EE_InvoiceLink, iSecurityLevel.Supervisor) = False Then
            _ELPosted = 0
        End If

        If _EmployeeID.ToUpper = System.Web.HttpContext.Current.Session("gs_UserID").ToString.ToUpper Then
            ' When the entry belongs to the signed-in user, the self-link permission is also
            ' required; the comparison ignores case.
            If gf_GetSingleSecuritySetting(iModuleCode.ExpenseFeesToClient, iModuleActivityCode.EE_InvoiceSelf_Link, iSecurityLevel.Supervisor) = False Then
                _ELPosted = 0
            End If
        End If

        If pMoreOptions <> "" Then
            Dim arrOptions As String() = pMoreOptions.Split("|")

            ' Each option treats an empty string or the text undefined as 0. Any other text is
            ' converted to the field's numeric type, and text that is not a number throws.
            _Reimbursable = IIf(arrOptions(0) = "" Or arrOptions(0) = "undefined", 0, arrOptions(0))
            _ELPaid = IIf(arrOptions(1) = "" Or arrOptions(1) = "undefined", 0, arrOptions(1))
            _ELXtra = IIf(arrOptions(2) = "" Or arrOptions(2) = "undefined", 0, arrOptions(2))
            _ApprovalStatus = IIf(arrOptions(3) = "" Or arrOptions(3) = "undefined", 0, arrOptions(3))
            _ELBillable = IIf(arrOptions(4) = "" Or arrOptions(4) = "undefined", 0, arrOptions(4))

            ' 1 is normalised to -1 so ELBillable keeps the -1/0 convention used by the budget
            ' queries.
            If _ELBillable = 1 Then _ELBillable = -1

            _ELPurchaseTaxFlag = IIf(arrOptions(6) = "" Or arrOptions(6) = "undefined", 0, arrOptions(6))

            ' When the project does not auto-approve, ApprovalStatus 2 from the options means
            ' posted and approved by the signed-in user, and anything else means not posted.
            ' Auto-approving projects always post with status 2.
            If _ProjectTable.Rows(0).Item("AutoApproveEL") = 0 Then
                If _ApprovalStatus = 2 Then
                    ELPosted() = -1
                    ApprovedBy() = UCase(System.Web.HttpContext.Current.Session("gs_UserID"))
                Else
                    ELPosted() = 0
                End If
            Else
                ELPosted() = -1
                _ApprovalStatus = 2
            End If

            ' A paid entry is dated paid on its own entry date.
            If _ELPaid = -1 Then _DatePaid = "#" & _ELDate & "#"
        Else
            '***If transfered through OutlookSynch by supervisor
            _ELPurchaseTaxFlag = PurchaseTaxFlag
        End If

        ' With the purchase tax flag on and no rate yet, the expense row's PurchaseTaxRate is
        ' used.
        If _ELPurchaseTaxFlag AndAlso _PurchaseTaxRate = 0 AndAlso (_ExpenseTable.Rows(0).Item("PurchaseTaxRate") & "" <> "" Or _ExpenseTable.Rows(0).Item("PurchaseTaxRate") & "" <> "0") Then
            _PurchaseTaxRate = _ExpenseTable.Rows(0).Item("PurchaseTaxRate")
        End If

        '*** Check if TE billable and exp_chgbackrule is on Billable and Markup. ***
        Call fp_FeeSchedCheck(_ELNewEntry)      'Retrieve exp fee schedule chg amt.
        ' The order matters. fp_FeeSchedCheck settles cost, markup and taxes; fp_CalcELChgAmt then
        ' uses them for the charge amount; LockAtContractAmount then measures the budget with
        ' those final values and may still mark the entry billable and extra.
        Call fp_CalcELChgAmt()                  'Do calculation in case there is markup.

        '**** BILLING - EXPENSE BUDGETING ************************************************************
        '---------Check if the Expense best be recorded as NON BILLABLE if the 'expenses are billable------------------
        '---------only' business parameter (lock at contract) is set.
        'This cannot work for EL recorded from Time Entry if the TE not part of contract amount at 
        'the time the EL is added to Expense log.
        If LockAtContractAmount() = True Then
            ' This message replaces any message LockAtContractAmount set itself. Nothing has been
            ' written to the database when the entry is refused.
            _ReturnMessage = "Settings for this project prevents Expense entries when over-budget."
            lb_NeedsRefresh = True
            Return False
        End If

        '*** Handle Expense Entry from Time Entry Multiple Module
        '***Reason: Expense Entries are not inserted in a sequence 
        Dim ls_Guid As String

        ' The GUID made here becomes the row's ELID in SaveRecord, so InsertedGUIDArray names the
        ' saved row.
        ls_Guid = System.Guid.NewGuid.ToString
        If _InsertedGUIDArray = "" Then
            _InsertedGUIDArray = ls_Guid
        Else
            _InsertedGUIDArray = _InsertedGUIDArray & "," & ls_Guid
        End If

        ' Checked last, project or employee auto-approval posts the entry under the signed-in user
        ' with status 2. This applies even if the security checks above cleared ELPosted.
        If Val(_ProjectTable.Rows(0).Item("AutoApproveEL") & "") <> 0 Or Val(_EmployeeTable.Rows(0).Item("AutoApproveExpense") & "") <> 0 Then
            _ELPosted = -1
            _ApprovedBy = System.Web.HttpContext.Current.Session("gs_UserID").ToString.ToUpper
            _ApprovalStatus = "2"
        End If

        ' SaveRecord reports its own failure in ErrorMessage. The project totals are adjusted with
        ' isNewEntry True, adding only, and only after the row exists.
        If Not SaveRecord(ls_Guid) Then Return False
        '*** Recalculate project amounts after a successful save.
        Call fp_RedoProjectAmtsChg()

        Return True
    End Function

    ''' <summary>
    ''' Rewrites the stored entry named by ELID with the instance's current values. The stored row
    ''' is read first and compared with the new values, so taxes, accounts and fee schedule values
    ''' are fetched again only when the project or expense changed. Project totals and the memo
    ''' journal are updated before the row itself is saved. A False return leaves the stored row and
    ''' the project totals as they were.
    ''' </summary>
    Public Function UpdateExpenseEntry() As Boolean
        Dim ldr_Data As DataRow
        If _databaseType = DataBaseType.MSAccess Then
            ' Rebuilding the adapter on this SELECT makes the final _da_EL.Update write back to
            ' exactly this row.
            Call GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE ELID = {guid {" & fp_SqlGuid(ELID) & "}};")
        ElseIf _databaseType = DataBaseType.SQL Then
            Call GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE ELID = '{" & fp_SqlGuid(ELID) & "}';")
        End If

        If _dt_EL.Rows.Count > 0 Then
            With _dt_EL
                ldr_Data = .Rows(0)
            End With
        Else
            ' An unknown ELID returns False without setting a message.
            Return False
        End If

        '-----------Check for ControlHoursUnits field defined in the project table
        If ldr_Data.Item("ProjectID") <> _ProjectID Then
            ' PreventEL is enforced only when the entry moves to another project. Edits that stay
            ' within a blocked project are still allowed.
            If _ProjectTable.Rows(0).Item("PreventEL") = -1 Then
                _ReturnMessage = "Prevent Expense Entry rule has been set for this project. Expense Entry will not be saved."
                Return False
            End If
        End If

        Dim ldb_UnitsEntered As Double = 0
        Dim ldb_CurrentUnits As Double = _ELUnits
        Dim ldb_ControlUnits As Double = 0
        Dim lb_Result As Boolean

        ' Same unit-limit test as InsertExpenseLog. The entry's ELID and date are passed along
        ' with it.
        gp_CheckControlHoursUnits(System.Web.HttpContext.Current.Session, _ProjectID, _EmployeeID, _ExpID, -1, ldb_UnitsEntered, ldb_ControlUnits, lb_Result, _ELID, ELDate)

        If lb_Result Then
            If ldb_ControlUnits > 0 Then
                If ldb_ControlUnits - (ldb_UnitsEntered + ldb_CurrentUnits) < 0 Then
                    Dim ls_StopAtCtrlExp As String
                    ls_StopAtCtrlExp = gf_ExecuteQueryScalar("SELECT StopatCtrlExp FROM Project WHERE ProjectID = '" & fp_SqlText(_ProjectID) & "';", System.Web.HttpContext.Current.Session("cnGlobal"))
                    If ls_StopAtCtrlExp = "-1" Then
                        Dim ls_ContinueMsg As String
                        ls_ContinueMsg = "By recording this expense you have exceeded the assigned " & ldb_ControlUnits.ToString() & " units "
                        ls_ContinueMsg = ls_ContinueMsg & "by " & (ldb_UnitsEntered + ldb_CurrentUnits - ldb_ControlUnits) & " units." & "\n"
                        ls_ContinueMsg += "The settings for this " & System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") & " prevent you from recording expenses beyond the "
                        ls_ContinueMsg += "assigned units. Please contact your supervisor." & "\n"
                        _ReturnMessage = ls_ContinueMsg
                        Return False
                    End If
                End If
            End If
        End If

        Dim ls_ProjectConType As String
        If _ELBillable = -1 Then
            ' Marketing and overhead projects make a billable entry non-billable, as on insert.
            ls_ProjectConType = _ProjectTable.Rows(0).Item("ProjectConType")
            Select Case ls_ProjectConType.ToUpper
                Case "MARKETING", "OVERHEAD"
                    _ELBillable = 0
            End Select
        End If

        '------------Added for expense tax-------------------
        If _ExpID <> ldr_Data.Item("ExpID") & "" Then
            If _ELTax1 = 0 AndAlso (_ExpenseTable.Rows(0).Item("Tax1_Rate").ToString <> "" Or _ExpenseTable.Rows(0).Item("Tax1_Rate").ToString <> "0") Then
                _ELTax1 = _ExpenseTable.Rows(0).Item("Tax1_Rate")
            End If
            If _ELTax2 = 0 AndAlso (_ExpenseTable.Rows(0).Item("Tax2_Rate").ToString <> "" Or _ExpenseTable.Rows(0).Item("Tax2_Rate").ToString <> "0") Then
                _ELTax2 = _ExpenseTable.Rows(0).Item("Tax2_Rate")
            End If
            If _ELTax3 = 0 AndAlso (_ExpenseTable.Rows(0).Item("Tax3_Rate").ToString <> "" Or _ExpenseTable.Rows(0).Item("Tax3_Rate").ToString <> "0") Then
                _ELTax3 = _ExpenseTable.Rows(0).Item("Tax3_Rate")
            End If
            ' A null account on the expense clears the entry's account, which is then saved as
            ' DBNull.
            If Not IsDBNull(_ExpenseTable.Rows(0).Item("IncomeAccountID")) Then
                _ELIncomeAccountID = _ExpenseTable.Rows(0).Item("IncomeAccountID")
            Else
                _ELIncomeAccountID = ""
            End If

            If Not IsDBNull(_ExpenseTable.Rows(0).Item("ExpenseAccountID")) Then
                _ELExpenseAccountID = _ExpenseTable.Rows(0).Item("ExpenseAccountID")
            Else
                _ELExpenseAccountID = ""
            End If
            '---------------------------------------------------
        End If

        '********* Retrieve PurchaseTaxRate only if PurchaseTaxFlag is True
        If PurchaseTaxFlag = False Then
            ' Without the purchase tax flag the rate is cleared. With it, a zero rate is filled
            ' from the expense row, and a null there gives 0; a non-zero rate of either sign is
            ' kept.
            PurchaseTaxRate = 0
        Else
            Dim lb_chk As Double = _PurchaseTaxRate
            lb_chk = Math.Abs(lb_chk)
            If lb_chk = 0 Then
                If IsDBNull(_ExpenseTable.Rows(0).Item("PurchaseTaxRate")) = False Then
                    PurchaseTaxRate = _ExpenseTable.Rows(0).Item("PurchaseTaxRate")
                Else
                    PurchaseTaxRate = 0
                End If
            End If
        End If

        If ldr_Data.Item("ProjectID") <> _ProjectID Then
            ' NoTax is applied again only when the project changes.
            If _ProjectTable.Rows(0).Item("NoTax") = -1 Then
                _ELTaxFlag = 0
                _ELTax1 = 0
                _ELTax2 = 0
                _ELTax3 = 0
            Else
                If _ELTax1 = 0 And _ELTax2 = 0 And _ELTax3 = 0 Then
                    _ELTaxFlag = 0
                End If
            End If
        End If

        If ldr_Data.Item("ProjectID") <> _ProjectID Or _ExpID <> ldr_Data.Item("ExpID") & "" Then
            ' Fee schedule values are fetched again only when the project or expense changes. The
            ' call uses the not-new default, so the stored expense or schedule cost replaces the
            ' caller's cost.
            fp_FeeSchedCheck()
        End If

        ' Auto-approving projects post every edit. The approver and status then follow the posted
        ' state, as on insert.
        If _ProjectTable.Rows(0).Item("AutoApproveEL") = -1 Then
            _ELPosted = -1
        End If

        If _ELPosted = -1 Then
            _ApprovedBy = _ApprovedBy.ToUpper
            _ApprovalStatus = 2
        Else
            _ApprovedBy = String.Empty
        End If

        '--------------Changes if Exp_Memo Changed----------------
        If (ldr_Data.Item("ELMemo") & "") <> _ELMemo Then
            If _ELMemo.Length > 0 Then
                _ELMemoFlag = -1
            Else
                _ELMemo = IIf(_ExpenseTable.Rows(0).Item("Exp_Memo") IsNot DBNull.Value, _ExpenseTable.Rows(0).Item("Exp_Memo").ToString(), "")

                If _ELMemo.Length > 0 Then
                    _ELMemoFlag = -1
                Else
                    _ELMemoFlag = 0
                End If
            End If
        End If

        ' The charge amount is recomputed after cost, markup and taxes are settled.
        Call fp_CalcELChgAmt()

        With ldr_Data
            ' The edits stay in the DataRow until EndEdit, and nothing reaches ExpenseLog until
            ' _da_EL.Update at the end.
            .BeginEdit()
            '*** assign entered values/formats
            ldr_Data.Item("ProjectID") = _ProjectID
            ldr_Data.Item("ExpID") = _ExpID
            ldr_Data.Item("ELDescription") = _ELDescription
            ldr_Data.Item("ELCost") = _ELCost
            ldr_Data.Item("ELMarkup") = _ELMarkup
            ldr_Data.Item("ELBillable") = _ELBillable
            ldr_Data.Item("ELChgAmt") = _ELChgAmt
            ldr_Data.Item("ELMemo") = _ELMemo
            ldr_Data.Item("ELUnits") = _ELUnits
            ldr_Data.Item("ELMemoFlag") = _ELMemoFlag

            ldr_Data.Item("ELTax1") = _ELTax1
            ldr_Data.Item("ELTax2") = _ELTax2
            ldr_Data.Item("ELTax3") = _ELTax3
            ldr_Data.Item("ELTaxFlag") = _ELTaxFlag

            ldr_Data.Item("Reimbursable") = _Reimbursable
            ldr_Data.Item("IsProduct") = _IsProduct
            ldr_Data.Item("ELPaid") = _ELPaid
            ' DatePaid is written only for a paid entry. An unpaid entry keeps whatever date is
            ' stored.
            If _ELPaid = -1 Then
                ldr_Data.Item("DatePaid") = _DatePaid
            End If
            ldr_Data.Item("ELXtra") = _ELXtra

            '*** Content approvals*********************
            ldr_Data.Item("ApprovalStatus") = _ApprovalStatus
            ' In VB, Nothing compares equal to an empty string, so an unset ExpType is also stored
            ' as DBNull.
            If _ExpType <> "" Then
                ldr_Data.Item("ExpType") = _ExpType
            Else
                ldr_Data.Item("ExpType") = DBNull.Value
            End If
            ldr_Data.Item("Other1") = _Other1
            ldr_Data.Item("Other2") = _Other2
            ldr_Data.Item("Other3") = _Other3

            ' The Other columns store DBNull rather than empty text.
            If ldr_Data.Item("Other1") = "" Then
                ldr_Data.Item("Other1") = DBNull.Value
            End If
            If ldr_Data.Item("Other2") = "" Then
                ldr_Data.Item("Other2") = DBNull.Value
            End If
            If ldr_Data.Item("Other3") = "" Then
                ldr_Data.Item("Other3") = DBNull.Value
            End If
            If Classification <> "" Then
                ' On update an empty Classification is stored as DBNull.
                ldr_Data.Item("Classification") = _Classification
            Else
                ldr_Data.Item("Classification") = DBNull.Value
            End If

            ' An empty account and the value 12000 are both stored as DBNull.
            If _ELIncomeAccountID <> "" AndAlso _ELIncomeAccountID <> "12000" Then
                ldr_Data.Item("IncomeAccountID") = _ELIncomeAccountID
            Else
                ldr_Data.Item("IncomeAccountID") = DBNull.Value
            End If

            If _ELExpenseAccountID <> "" AndAlso _ELExpenseAccountID <> "12000" Then
                ldr_Data.Item("ExpenseAccountID") = _ELExpenseAccountID
            Else
                ldr_Data.Item("ExpenseAccountID") = DBNull.Value
            End If

            '****Added to record ELPaid, LastUpdated
            Dim dbFling As Object = (ldr_Data.Item("CurrencyMultiplier") * (ldr_Data.Item("ELCost")))
            ' The foreign cost uses the row's stored CurrencyMultiplier and the new ELCost written
            ' above, rounded to the session's No_Decimals; for example, 1.25 × 80 = 100.
            dbFling = System.Math.Round(CDbl(dbFling), System.Web.HttpContext.Current.Session("No_Decimals"))
            ldr_Data.Item("ELCostForeign") = dbFling

            ldr_Data.Item("ELPosted") = _ELPosted
            ldr_Data.Item("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            ldr_Data.Item("ShowMemoOnJournal") = _ShowMemoOnJournal
            ' An empty ApprovedBy leaves the stored approver in place, even when the entry is no
            ' longer posted.
            If _ApprovedBy <> "" Then
                ldr_Data.Item("ApprovedBy") = _ApprovedBy
            End If
            ldr_Data.Item("ApprovalStatus") = _ApprovalStatus
            ' LastUpdated is stored in UTC.
            ldr_Data.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ldr_Data.Item("PurchaseTaxRate") = _PurchaseTaxRate

            ' The budget check sees the edited but unsaved values. Refusing here returns before
            ' EndEdit and Update, so neither the row nor the project totals change.
            If LockAtContractAmount() = True Then
                _ReturnMessage = "You cannot update Expense Entry to this Project.Lock at contract amount Rule has been set to this Project."
                lb_NeedsRefresh = True
                Return False
            End If

            ' Must run before _da_EL.Update, because it reads this entry's old amounts from
            ' ExpenseLog, subtracts them and adds the new ones. Run after the save, it would
            ' subtract the new values instead.
            Call fp_RedoProjectAmtsChg(False)
            Dim ls_InsELID As String
            If _ELID.Trim <> "" Then
                ls_InsELID = "DELETE FROM ProjectJournal WHERE LinkID='"
                ls_InsELID = ls_InsELID & fp_SqlText(_ELID)
                ls_InsELID = ls_InsELID & "';"
                ' Journal notes linked to this entry are removed first, so the memo note is
                ' rebuilt rather than duplicated.
                gf_ExecuteQuery(_Connection, ls_InsELID)
            End If

            Dim ls_Guid As String
            ' A journal note with Status -1 and JType 8 is written only when a memo is present and
            ' ShowMemoOnJournal is not 0. Its LinkID ties it to this entry.
            If _ELMemoFlag <> 0 And _ShowMemoOnJournal <> 0 Then
                ls_Guid = System.Guid.NewGuid.ToString

                ls_InsELID = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                ls_InsELID = ls_InsELID & "LinkID,LastUpdated) VALUES("
                If _databaseType = DataBaseType.MSAccess Then
                    ls_InsELID = ls_InsELID & " {guid {" & ls_Guid & "}},'"
                Else
                    ls_InsELID = ls_InsELID & " '{" & ls_Guid & "}','"
                End If

                ls_InsELID = ls_InsELID & fp_SqlText(_ProjectID) & "',"
                If _databaseType = DataBaseType.SQL Then
                    ' Dates go through MakeUSDATE and are wrapped in quotes for SQL or in # for
                    ' Access.
                    ls_InsELID = ls_InsELID & "'" & MakeUSDATE(_ELDate) & "','"
                Else
                    ls_InsELID = ls_InsELID & "#" & MakeUSDATE(_ELDate) & "#,'"
                End If

                ls_InsELID = ls_InsELID & fp_SqlText(_EmployeeID) & "','"
                ' The memo is escaped by doubling single quotes, the same way fp_SqlText does it.
                ls_InsELID = ls_InsELID & Replace(_ELMemo, "'", "''") & "',-1,8,'"
                ls_InsELID = ls_InsELID & fp_SqlText(_ELID) & "',"
                If _databaseType = DataBaseType.SQL Then
                    ls_InsELID = ls_InsELID & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                Else
                    ls_InsELID = ls_InsELID & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                End If

                ' The journal statement runs at once on its own, ahead of the row update below.
                gf_ExecuteQuery(_Connection, ls_InsELID)
            End If

            .EndEdit()
            ' EndEdit commits the changes to the DataRow, and Update sends the UPDATE the command
            ' builder generated for the row loaded at the start.
            _da_EL.Update(_dt_EL)

            _ReturnMessage = "Data updated successfully."
            Return True
        End With
    End Function

    ''' <summary>
    ''' Loads one ExpenseLog row into the instance fields, using the argument or, when that is
    ''' empty, the ELID already held. Nulls become 0, empty text or the defaults noted below.
    ''' Returns False with a does-not-exist message when no row matches. The project, expense and
    ''' employee tables are not touched.
    ''' </summary>
    Public Function GetExpenseEntryDetails(Optional ByVal ELID As String = "") As Boolean
        Dim dr_EL As DataRow

        If ELID = "" Then
            If _databaseType = DataBaseType.SQL Then
                _da_EL = New OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID='{" & fp_SqlGuid(_ELID) & "}'", _Connection)
            Else
                _da_EL = New OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID={guid {" & fp_SqlGuid(_ELID) & "}}", _Connection)
            End If
        Else
            If _databaseType = DataBaseType.SQL Then
                _da_EL = New OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID='{" & fp_SqlGuid(ELID) & "}'", _Connection)
            Else
                _da_EL = New OleDbDataAdapter("SELECT * FROM ExpenseLog WHERE ELID={guid {" & fp_SqlGuid(ELID) & "}}", _Connection)
            End If
        End If
        Dim lt_Data As New DataTable

        ' Constraint checking is off for the DataSet, and the table is emptied before each fill,
        ' so it never holds rows from an earlier load.
        _ds_EL.EnforceConstraints = False

        If _ds_EL.Tables.Contains("ExpenseEntryDetails") Then _ds_EL.Tables("ExpenseEntryDetails").Clear()
        Try
            ' A failed fill is retried once after one second, and a second failure propagates.
            _da_EL.Fill(_ds_EL, "ExpenseEntryDetails")
        Catch ex As Exception
            System.Threading.Thread.Sleep(1000)
            _da_EL.Fill(_ds_EL, "ExpenseEntryDetails")
        End Try

        lt_Data = _ds_EL.Tables("ExpenseEntryDetails")

        If lt_Data.Rows.Count > 0 Then
            With lt_Data
                dr_EL = .Rows(0)
            End With
        Else
            _ReturnMessage = "This Expense Entry does not exist."
            Return False
        End If

        ' Concatenating "" turns null IDs and text into empty strings.
        _EmployeeID = dr_EL.Item("EmployeeID") & ""
        _ProjectID = dr_EL.Item("ProjectID") & ""
        _ExpID = dr_EL.Item("ExpID") & ""
        If Not IsDBNull(dr_EL.Item("ELCost")) Then
            _ELCost = dr_EL.Item("ELCost")
        Else
            _ELCost = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELUnits")) Then
            _ELUnits = dr_EL.Item("ELUnits")
        Else
            _ELUnits = 0
        End If

        _ELDescription = dr_EL.Item("ELDescription") & ""
        ' ELDate is copied without a null check.
        _ELDate = dr_EL.Item("ELDate")
        If Not IsDBNull(dr_EL.Item("ELBilled")) Then
            _ELBilled = dr_EL.Item("ELBilled")
        Else
            ELBilled = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELBillable")) Then
            _ELBillable = dr_EL.Item("ELBillable")
        Else
            _ELBillable = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELChgAmt")) Then
            _ELChgAmt = dr_EL.Item("ELChgAmt")
        Else
            _ELChgAmt = 0
        End If

        ' The stored memo is passed through CRTF2Text before it is kept.
        _ELMemo = IIf(IsDBNull(dr_EL.Item("ELMemo")), "", CRTF2Text(dr_EL.Item("ELMemo") & ""))
        _ELMarkup = IIf(IsDBNull(dr_EL.Item("ELMarkup")), 0, dr_EL.Item("ELMarkup"))

        If Not IsDBNull(dr_EL.Item("ELMemoFlag")) Then
            _ELMemoFlag = dr_EL.Item("ELMemoFlag")
        Else
            _ELMemoFlag = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELTax1")) Then
            _ELTax1 = dr_EL.Item("ELTax1")
        Else
            _ELTax1 = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELTax2")) Then
            _ELTax2 = dr_EL.Item("ELTax2")
        Else
            _ELTax2 = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELTax3")) Then
            _ELTax3 = dr_EL.Item("ELTax3")
        Else
            _ELTax3 = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELFlag1")) Then
            _ELFlag1 = dr_EL.Item("ELFlag1")
        Else
            _ELFlag1 = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELFlag2")) Then
            _ELFlag2 = dr_EL.Item("ELFlag2")
        Else
            _ELFlag2 = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELFlag3")) Then
            _ELFlag3 = dr_EL.Item("ELFlag3")
        Else
            _ELFlag3 = 0
        End If
        If Not IsDBNull(dr_EL.Item("ELPosted")) Then
            _ELPosted = dr_EL.Item("ELPosted")
        Else
            _ELPosted = 0
        End If
        If Not IsDBNull(dr_EL.Item("IsSub")) Then
            _isSub = dr_EL.Item("IsSub")
        Else
            _isSub = 0
        End If
        _Other1 = dr_EL.Item("Other1") & ""
        _Other2 = dr_EL.Item("Other2") & ""
        _Other3 = dr_EL.Item("Other3") & ""

        If Not IsDBNull(dr_EL.Item("DatePaid")) Then
            _DatePaid = dr_EL.Item("DatePaid")
        Else
            _DatePaid = Nothing
        End If
        If Not IsDBNull(dr_EL.Item("CreatedOn")) Then
            _CreatedOn = dr_EL.Item("CreatedOn")
        Else
            _CreatedOn = Nothing
        End If
        If Not IsDBNull(dr_EL.Item("LastUpdated")) Then
            _LastUpdated = dr_EL.Item("LastUpdated")
        Else
            ' A null LastUpdated is replaced by the current UTC time.
            _LastUpdated = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
        End If
        ' A null LineNumber becomes Nothing, which is 0 for an Integer.
        _LineNumber = IIf(IsDBNull(dr_EL.Item("LineNumber")), Nothing, dr_EL.Item("LineNumber"))

        If Not IsDBNull(dr_EL.Item("ELXtra")) Then
            _ELXtra = dr_EL.Item("ELXtra")
        Else
            ' A null ELXtra defaults to -1, the same as the field's initial value.
            _ELXtra = -1
        End If
        _ApprovedBy = IIf(IsDBNull(dr_EL.Item("ApprovedBy")), "", dr_EL.Item("ApprovedBy"))

        If Not IsDBNull(dr_EL.Item("ApprovalStatus")) Then
            _ApprovalStatus = dr_EL.Item("ApprovalStatus")
        Else
            _ApprovalStatus = 0
        End If

        ' A null ExpType becomes Nothing, so SaveRecord would leave the column unset and an update
        ' would store DBNull.
        _ExpType = IIf(IsDBNull(dr_EL.Item("ExpType")), Nothing, dr_EL.Item("ExpType"))
        If Not IsDBNull(dr_EL.Item("ShowMemoOnInvoice")) Then
            _ShowMemoOnInvoice = dr_EL.Item("ShowMemoOnInvoice")
        Else
            ' A null ShowMemoOnInvoice reads as -1 but a null ShowMemoOnJournal reads as 0, so an
            ' update made from these values writes no journal note.
            _ShowMemoOnInvoice = -1
        End If

        If Not IsDBNull(dr_EL.Item("ShowMemoOnJournal")) Then
            _ShowMemoOnJournal = dr_EL.Item("ShowMemoOnJournal")
        Else
            _ShowMemoOnJournal = 0
        End If

        If Not IsDBNull(dr_EL.Item("ELTaxFlag")) Then
            _ELTaxFlag = dr_EL.Item("ELTaxFlag")
        Else
            _ELTaxFlag = 0
        End If
        If Not IsDBNull(dr_EL.Item("WUD")) Then
            _WUD = dr_EL.Item("WUD")
        Else
            ' A null WUD becomes 0 here, unlike the field's initial value of 1.
            _WUD = 0
        End If
        If Not IsDBNull(dr_EL.Item("IsProduct")) Then
            _IsProduct = dr_EL.Item("IsProduct")
        Else
            _IsProduct = 0
        End If
        If Not IsDBNull(dr_EL.Item("Reimbursable")) Then
            _Reimbursable = dr_EL.Item("Reimbursable")
        Else
            _Reimbursable = 0
        End If

        If Not IsDBNull(dr_EL.Item("IncomeAccountID")) Then
            _ELIncomeAccountID = dr_EL.Item("IncomeAccountID")
        Else
            _ELIncomeAccountID = ""
        End If

        If Not IsDBNull(dr_EL.Item("ExpenseAccountID")) Then
            _ELExpenseAccountID = dr_EL.Item("ExpenseAccountID")
        Else
            _ELExpenseAccountID = ""
        End If

        ' A null purchase tax rate becomes 0, which the update path treats as missing and may fill
        ' from the expense row.
        If Not IsDBNull(dr_EL.Item("PurchaseTaxRate")) Then
            _PurchaseTaxRate = dr_EL.Item("PurchaseTaxRate")
        Else
            _PurchaseTaxRate = 0
        End If

        Return True

    End Function

    ''' <summary>
    ''' Computes the charge amount from cost, units, purchase tax, markup and sales taxes. Cost ×
    ''' units is first taken net of PurchaseTaxRate, then marked up, then taxed when the tax flag is
    ''' set. For example, cost 50, units 2, no purchase tax, markup 10 and Tax1 5 with the flag at
    ''' -1 give 100 × 1.10 = 110 plus 5.50 tax, so 115.50. Any exception is swallowed, and
    ''' ELChargrAmt keeps its previous value.
    ''' </summary>
    Private Sub fp_CalcELChgAmt()
        Dim ldb_ELUnits As Double
        Dim ldb_ELCost As Double
        Dim ldb_ELMarkup As Double
        Dim lb_ELBillable As Boolean
        Dim ldb_tax1 As Double
        Dim ldb_tax2 As Double
        Dim ldb_tax3 As Double
        '***************************************************************

        Try
            Dim dec_CalcChgAmt As Decimal
            Dim dec_CalcFinalAmt As Decimal
            Dim dec_TaxAmount As Decimal
            Dim dec_temp As Decimal

            '***Get values for calculation from entered data
            ldb_ELUnits = _ELUnits
            ldb_ELCost = _ELCost
            ' Markup and tax rates are percentages turned into fractions. Tax rates of 0 or less
            ' count as 0, while markup is used as given.
            ldb_ELMarkup = _ELMarkup * 0.01
            lb_ELBillable = IIf(_ELBillable = 0, False, True)

            If _ELTax1 <= 0 Then
                ldb_tax1 = 0
            Else
                ldb_tax1 = (_ELTax1 * 0.01)
            End If
            If _ELTax2 <= 0 Then
                ldb_tax2 = 0
            Else
                ldb_tax2 = (_ELTax2 * 0.01)
            End If
            If _ELTax3 <= 0 Then
                ldb_tax3 = 0
            Else
                ldb_tax3 = (_ELTax3 * 0.01)
            End If

            ' With a purchase tax rate of 10, cost 55 × 2 units = 110 becomes 110 / 1.1 = 100
            ' before markup.
            dec_CalcChgAmt = CType((ldb_ELCost * ldb_ELUnits) / (1 + PurchaseTaxRate / 100), Decimal)
            dec_temp = dec_CalcChgAmt
            dec_CalcChgAmt = dec_temp
            dec_CalcFinalAmt = CType((dec_CalcChgAmt * (1 + ldb_ELMarkup)), Decimal)

            '***Apply Tax on the marked up amount. The markup from the TE is assumed to
            'include the tax.


            If _ELTaxFlag = 0 Then

                ' With the flag at 0, the marked-up amount is used without rounding.
                dec_TaxAmount = 0
                dec_temp = dec_CalcFinalAmt
            Else
                ' The three rates are added and applied once to the marked-up amount; for example,
                ' 5 and 3 on 110 give 110 × 0.08 = 8.80.
                dec_TaxAmount = CType(dec_CalcFinalAmt * (ldb_tax1 + ldb_tax2 + ldb_tax3), Decimal)
                dec_temp = dec_CalcFinalAmt + dec_TaxAmount
                ' Rounded half away from zero to the session's DecimalPlacesForAmounts, so 115.505
                ' at two places becomes 115.51.
                dec_temp = decimal.round(dec_temp, CType(System.Web.HttpContext.Current.Session("DecimalPlacesForAmounts"),Integer), MidPointRounding.AwayFromZero)
                dec_temp = decimal.round(dec_temp, CType(System.Web.HttpContext.Current.Session("DecimalPlacesForAmounts"),Integer), MidPointRounding.AwayFromZero)
            End If

            ELChargrAmt = dec_temp
        Catch ex As Exception

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the instance as a new ExpenseLog row through a fresh empty schema and the INSERT the
    ''' command builder generates. pGUID, when given, becomes the ELID and is copied back into the
    ''' ELID field; otherwise a new GUID is used. It also writes the memo journal note and the
    ''' employee's currency values. Any exception is caught, reported in ErrorMessage and returned
    ''' as False.
    ''' </summary>
    Private Function SaveRecord(Optional ByVal pGUID As String = "") As Boolean
        Try
            ' **** Get the data structure to add the record to. ****

            Call GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE 1=2;")
            ' The WHERE 1=2 schema gives an empty table with ExpenseLog's columns. The row added
            ' to it is what the command builder turns into an INSERT.
            Dim dr_EL As DataRow = _dt_EL.NewRow

            ' **** Set the value for the autonum field for the record that is to be added. ****'
            If pGUID <> "" Then
                ' New Guid throws on malformed text, which ends in the Catch below.
                dr_EL("ELID") = New Guid(pGUID)
            Else
                dr_EL("ELID") = Guid.NewGuid
            End If
            ' Guid.ToString gives the hyphenated form without braces. The journal note's LinkID
            ' below reuses this value.
            _ELID = dr_EL("ELID").ToString

            ' **** Assign values to all the fields in the record. Only writing those values that have been supplied. will write all values.****'
            dr_EL("EmployeeID") = _EmployeeID
            dr_EL("ProjectID") = _ProjectID
            dr_EL("ExpID") = _ExpID

            ' An empty description is left unset in the row.
            If _ELDescription <> "" Then
                dr_EL("ELDescription") = _ELDescription
            End If

            dr_EL("ELDate") = _ELDate

            '*** Record the ELTax Flag
            dr_EL("ELTax1") = _ELTax1
            dr_EL("ELTax2") = _ELTax2
            dr_EL("ELTax3") = _ELTax3
            dr_EL("ELTaxFlag") = _ELTaxFlag

            dr_EL("IsSub") = _isSub
            ' An empty ELBilled is stored as N, and the field is updated to match.
            If _ELBilled = "" Then
                _ELBilled = "N"
            End If
            dr_EL("ELBilled") = _ELBilled
            dr_EL("ELBillable") = _ELBillable
            dr_EL("ELPosted") = _ELPosted
            dr_EL("ELCost") = _ELCost
            dr_EL("ELChgAmt") = _ELChgAmt
            dr_EL("ELUnits") = _ELUnits
            dr_EL("ELMarkup") = _ELMarkup

            dr_EL("ELMemoFlag") = _ELMemoFlag

            '*** Field "Show memo on Journal Entries" is supposed to automatically default to 
            'Yes when memo is not blank ***'
            If _ShowMemoOnInvoice <> 99 Then
                dr_EL("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            End If

            If _ShowMemoOnJournal <> 99 Then
                dr_EL("ShowMemoOnJournal") = _ShowMemoOnJournal
            End If

            If _ELMemo <> "" Then
                dr_EL("ELMemo") = _ELMemo
                ' The journal note is written at once with its own statement, before the expense
                ' row is added, and it is linked to the new ELID.
                If _ShowMemoOnJournal <> 0 Then
                    Dim ls_InsELID, InsGUID As String

                    Dim li_Guid As Guid
                    li_Guid = Guid.NewGuid
                    InsGUID = li_Guid.ToString

                    ls_InsELID = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    ls_InsELID = ls_InsELID & "LinkID,LastUpdated) VALUES("

                    ' The JournalID literal follows the database type. The closing date below uses
                    ' the Access form for MSAccess and the quoted form for anything else.
                    If _databaseType = DataBaseType.MSAccess Then
                        ls_InsELID = ls_InsELID & " {guid {" & InsGUID & "}},'"
                    Else
                        ls_InsELID = ls_InsELID & " '{" & InsGUID & "}','"
                    End If

                    ls_InsELID = ls_InsELID & fp_SqlText(_ProjectID) & "',"
                    If _databaseType = DataBaseType.SQL Then
                        ls_InsELID = ls_InsELID & "'" & MakeUSDATE(_ELDate) & "','"
                    Else
                        ls_InsELID = ls_InsELID & "#" & MakeUSDATE(_ELDate) & "#,'"
                    End If

                    ls_InsELID = ls_InsELID & fp_SqlText(_EmployeeID) & "','"
                    ls_InsELID = ls_InsELID & Replace(_ELMemo, "'", "''") & "',-1,8,'"
                    ls_InsELID = ls_InsELID & fp_SqlText(_ELID) & "',"
                    If _databaseType = DataBaseType.MSAccess Then
                        ls_InsELID = ls_InsELID & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                    Else
                        ls_InsELID = ls_InsELID & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                    End If

                    gf_ExecuteQuery(_Connection, ls_InsELID)
                End If
            End If

            If _VendorBillID <> "" Then
                ' VendorBillID must hold GUID text, or New Guid throws and the save fails.
                dr_EL("VendorBillID") = New Guid(_VendorBillID)
            End If

            dr_EL("WUD") = _WUD
            ' LastUpdated and CreatedOn are both set to the current UTC time; the _CreatedOn field
            ' is not used here.
            dr_EL("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            '-------ApprovedBy----------
            If _ApprovedBy <> "" Then
                ' An empty approver leaves ApprovedBy unset in the new row.
                dr_EL("ApprovedBy") = _ApprovedBy
            End If

            dr_EL("ApprovalStatus") = _ApprovalStatus

            dr_EL("ELFlag1") = _ELFlag1
            dr_EL("ELFlag2") = _ELFlag2
            dr_EL("ELFlag3") = _ELFlag3
            dr_EL("ELPaid") = _ELPaid
            If _ELPaid = -1 Then
                dr_EL("DatePaid") = _DatePaid
            End If

            dr_EL("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' An ExpType of Nothing leaves the column unset, while an empty string is written as
            ' it is.
            If _ExpType IsNot Nothing Then
                dr_EL("ExpType") = _ExpType
            End If
            dr_EL("Other1") = _Other1
            dr_EL("Other2") = _Other2
            dr_EL("Other3") = _Other3
            If Classification <> "" Then
                dr_EL("Classification") = _Classification
            Else
                ' On insert an empty Classification is written as empty text, whereas an update
                ' writes DBNull.
                dr_EL("Classification") = ""
            End If
            ' The Other columns are written first and then swapped for DBNull when empty.
            If dr_EL("Other1") = "" Then
                dr_EL("Other1") = DBNull.Value
            End If
            If dr_EL("Other2") = "" Then
                dr_EL("Other2") = DBNull.Value
            End If
            If dr_EL("Other3") = "" Then
                dr_EL("Other3") = DBNull.Value
            End If

            dr_EL("IsProduct") = _IsProduct
            dr_EL("Reimbursable") = _Reimbursable
            dr_EL("ELXtra") = _ELXtra
            dr_EL("PurchaseTaxRate") = _PurchaseTaxRate '*** PurchaseTaxRate is used in calculating Tax Sub Account of 'Accrued Sales tax' in QB
            '-------Currency------------
            Dim ls_StrCurrID, ls_CurrMul As String
            ' The employee's CurrencyID decides the multiplier. No currency gives 1; otherwise the
            ' current multiplier for that currency is used, or 1 if none is stored.
            ls_StrCurrID = gf_ExecuteQueryScalar("SELECT CurrencyID From Employee Where EmployeeID='" & fp_SqlText(_EmployeeID) & "'", _Connection) & ""
            If ls_StrCurrID = "" Then
                dr_EL("CurrencyMultiplier") = 1
            Else
                dr_EL("CurrencyID") = ls_StrCurrID
                Dim ls_Sql As String = "SELECT CurrentMultiplier From CurrencyMultiplier Where "
                If _databaseType = DataBaseType.MSAccess Then
                    ls_Sql &= "CurrencyID={guid {" & ls_StrCurrID & "}}"
                Else
                    ls_Sql &= "CurrencyID='{" & ls_StrCurrID & "}'"
                End If
                ls_CurrMul = gf_ExecuteQueryScalar(ls_Sql, _Connection) & ""

                If ls_CurrMul.Trim = "" Then
                    ls_CurrMul = 1
                End If
                dr_EL("CurrencyMultiplier") = CType(ls_CurrMul, Double)
            End If
            ' ELCostForeign is multiplier × ELCost, not rounded here; for example, 1.25 × 80 =
            ' 100.
            dr_EL("ELCostForeign") = dr_EL("CurrencyMultiplier") * dr_EL("ELCost")

            ' An empty account and the value 12000 are both stored as DBNull, as on update.
            If _ELIncomeAccountID <> "" AndAlso _ELIncomeAccountID <> "12000" Then
                dr_EL("IncomeAccountID") = _ELIncomeAccountID
            Else
                dr_EL("IncomeAccountID") = DBNull.Value
            End If

            If _ELExpenseAccountID <> "" AndAlso _ELExpenseAccountID <> "12000" Then
                dr_EL("ExpenseAccountID") = _ELExpenseAccountID
            Else
                dr_EL("ExpenseAccountID") = DBNull.Value
            End If

            ' **** Insert record code ****'
            _dt_EL.Rows.Add(dr_EL)
            ' Update sends the INSERT built by the command builder from the schema query.
            _da_EL.Update(_dt_EL)

            _ReturnMessage = "Data saved successfully."
        Catch ex As Exception
            _ErrorMessage = "Error:--- " & ex.Message
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Adjusts the project's running cost and billing totals for this entry and writes them back to
    ''' Project. When isNewEntry is False, the entry's stored values are subtracted first, and
    ''' unless lb_Delete is True the instance's current values are then added. The totals start from
    ''' the caller's ProjectTable row rather than the fresh read, and that table is not updated
    ''' here, so it must hold the project's current totals. Errors are swallowed and leave Project
    ''' unchanged.
    ''' </summary>
    Private Sub fp_RedoProjectAmtsChg(Optional ByVal isNewEntry As Boolean = True, Optional ByVal lb_Delete As Boolean = False)
        '******************************************************************************************
        '******** Function is to calculate ELChargeAmount when ELBillable Column = True *********
        '*********   and assign calculated value to ProjExpAmt and ReimbExpAmt         *************
        '******************************************************************************************
        Dim OriginalELBillable As Boolean
        Dim OriginalChgAmount As Double
        Dim OriginalBillAmount As Double

        '******************************************************************************************
        Dim lb_ELBillable As Short = _ELBillable
        ' Holds the entry's units. The charge amount comes from _ELChgAmt.
        Dim db_ELChgAmt As Double = _ELUnits
        Dim dec_ELCost As Decimal = _ELCost
        Dim dec_ExpChgAmt As Decimal = _ELChgAmt
        Dim db_ELCostAmt As Double
        Dim db_Units As Double

        Dim ldt_CalcAmt As New DataSet
        Dim da_Proj As OleDbDataAdapter
        Dim cb_Proj As OleDbCommandBuilder
        Dim dr_Proj() As DataRow

        '*****Total Amounts from project table******************************
        Dim str_ProjCost, str_ReimbCost, str_TotalExpCost, str_ProjectCost, str_TotalExpBill, str_TotalAmtBill, str_Units As String

        '******************************************************************************************
        '**** retrieve the required values from project table
        Dim str_SQL As String = "SELECT ProjectID,calc_TotNonReimbExpCost,calc_TotReimbExpCost,calc_TotalExpCostAmt,calc_TotalExpBillAmt,ProjectCost,calc_TotalAmtBillable FROM PROJECT WHERE ProjectID = ?;"

        ' The adapter reads back only the columns it writes, including ProjectID, so the command
        ' builder can generate the UPDATE for this one row.
        da_Proj = New OleDbDataAdapter(str_SQL, _Connection)
        da_Proj.SelectCommand.Parameters.AddWithValue("@ProjectID", _ProjectID & "")
        cb_Proj = New OleDbCommandBuilder(da_Proj)

        Try
            ' A failed fill is retried once after one second; a second failure propagates out of
            ' this method.
            da_Proj.Fill(ldt_CalcAmt, "Proj")
        Catch ex As Exception
            System.Threading.Thread.Sleep(1000)
            da_Proj.Fill(ldt_CalcAmt, "Proj")
        End Try

        '**** calculate the values after adding to( or deduction) the amount of current LogEntry 
        Try
            str_ProjCost = CType(_ProjectTable.Rows(0).Item("calc_TotNonReimbExpCost"), Double)
            str_ReimbCost = CType(_ProjectTable.Rows(0).Item("calc_TotReimbExpCost"), Double)
            str_TotalExpCost = CType(_ProjectTable.Rows(0).Item("calc_TotalExpCostAmt"), Double)
            str_ProjectCost = CType(_ProjectTable.Rows(0).Item("ProjectCost"), Double)
            str_TotalExpBill = CType(_ProjectTable.Rows(0).Item("calc_TotalExpBillAmt"), Double)
            str_TotalAmtBill = CType(_ProjectTable.Rows(0).Item("calc_TotalAmtBillable"), Double)

            ' ELBillable -1 converts to True and 0 to False.
            Dim lb_IsBillable As Boolean = lb_ELBillable

            '*** Cost amount of the current entry
            str_Units = db_ELChgAmt
            If str_Units = "" Then
                db_Units = "1"
            Else
                db_Units = db_ELChgAmt
            End If
            ' The cost amount is units × cost, rounded through FormatNumber to
            ' DecimalPlacesForAmounts; 3 units at 12.50 give 37.50.
            db_ELCostAmt = FormatNumber(db_Units * dec_ELCost, System.Web.HttpContext.Current.Session("DecimalPlacesForAmounts"))

            '***** When New Expense Entry is edited - then subtract the entry of original amount*******
            '*** Check ELBillable, LogChgAmt of original entry
            If isNewEntry = False Then
                ' For edits and deletes the entry's stored values are read back from ExpenseLog,
                ' so this must run while the row still holds its old values.
                Dim ld_CheckOrgEntryData As System.Data.OleDb.OleDbCommand
                Dim ldr_CheckOrgEntryData As System.Data.OleDb.OleDbDataReader
                Dim ls_chkELBilbl As String
                ls_chkELBilbl = "SELECT ELBillable,(ELCost*ELUnits) AS OrginalAmount,ELChgAmt FROM ExpenseLog WHERE "
                If _databaseType = DataBaseType.MSAccess Then
                    ls_chkELBilbl = ls_chkELBilbl & "ELID={guid {" & fp_SqlGuid(_ELID) & "}};"
                ElseIf _databaseType = DataBaseType.SQL Then
                    ls_chkELBilbl = ls_chkELBilbl & "ELID='{" & fp_SqlGuid(_ELID) & "}';"
                End If

                ld_CheckOrgEntryData = New OleDbCommand(ls_chkELBilbl, _Connection)
                ldr_CheckOrgEntryData = ld_CheckOrgEntryData.ExecuteReader

                Try
                    Do While ldr_CheckOrgEntryData.Read
                        OriginalELBillable = ldr_CheckOrgEntryData(0)
                        OriginalChgAmount = FormatCurrency(CDbl(ldr_CheckOrgEntryData(1)), System.Web.HttpContext.Current.Session("DecimalPlacesForAmounts"))
                        ' A null stored ELChgAmt falls back to the stored cost amount as the
                        ' billing amount.
                        OriginalBillAmount = IIf(IsDBNull(ldr_CheckOrgEntryData(2)), OriginalChgAmount, ldr_CheckOrgEntryData(2))
                    Loop
                Finally
                    ld_CheckOrgEntryData.Dispose()
                    ldr_CheckOrgEntryData.Close()
                End Try

                '*** Process if Entry 'Is Billable'
                If OriginalELBillable = False Then
                ElseIf OriginalELBillable = True Then
                    ' A billable original is taken out of reimbursable cost, total expense cost
                    ' and ProjectCost at its cost amount, and out of the two billing totals at its
                    ' charge amount. For example, stored cost 40 and charge 44 replaced by cost 50
                    ' and charge 55 raises the cost totals by 10 and the billing totals by 11.
                    str_ProjCost = str_ProjCost
                    str_ReimbCost = CType(str_ReimbCost, Double) - OriginalChgAmount
                    str_TotalExpCost = CType(str_TotalExpCost, Double) - OriginalChgAmount
                    str_ProjectCost = CType(str_ProjectCost, Double) - OriginalChgAmount
                    str_TotalExpBill = CType(str_TotalExpBill, Double) - OriginalBillAmount
                    str_TotalAmtBill = CType(str_TotalAmtBill, Double) - OriginalBillAmount
                Else
                    str_ProjCost = CType(str_ProjCost, Double) - OriginalChgAmount
                    str_ReimbCost = str_ReimbCost
                    str_TotalExpCost = CType(str_TotalExpCost, Double) - OriginalChgAmount
                    str_ProjectCost = CType(str_ProjectCost, Double) - OriginalChgAmount
                    str_TotalExpBill = str_TotalExpBill
                    str_TotalAmtBill = str_TotalAmtBill
                End If
            End If
            If lb_Delete = False Then
                '*** Process if Entry 'Is Billable'
                If lb_IsBillable = False Then

                ElseIf lb_IsBillable = True Then
                    ' A billable entry adds its cost amount to reimbursable cost, total expense
                    ' cost and ProjectCost, and its charge amount to the two billing totals. A
                    ' non-billable entry adds nothing.
                    str_ProjCost = str_ProjCost
                    str_ReimbCost = CType(str_ReimbCost, Double) + db_ELCostAmt
                    str_TotalExpCost = CType(str_TotalExpCost, Double) + db_ELCostAmt
                    str_ProjectCost = CType(str_ProjectCost, Double) + db_ELCostAmt
                    str_TotalExpBill = CType(str_TotalExpBill, Double) + dec_ExpChgAmt
                    str_TotalAmtBill = CType(str_TotalAmtBill, Double) + dec_ExpChgAmt
                Else
                    str_ProjCost = CType(str_ProjCost, Double) + db_ELCostAmt
                    str_ReimbCost = str_ReimbCost
                    str_TotalExpCost = CType(str_TotalExpCost, Double) + db_ELCostAmt
                    str_ProjectCost = CType(str_ProjectCost, Double) + db_ELCostAmt
                    str_TotalExpBill = str_TotalExpBill
                    str_TotalAmtBill = str_TotalAmtBill
                End If
            End If

            ' The freshly read Project row receives the new totals, which the command builder then
            ' writes back.
            dr_Proj = ldt_CalcAmt.Tables("Proj").Select("ProjectID = '" & fp_SqlText(_ProjectID) & "'")
            '***Update project table with the updated values
            If dr_Proj.Length > 0 Then
                dr_Proj(0).BeginEdit()
                dr_Proj(0).Item("calc_TotNonReimbExpCost") = str_ProjCost
                dr_Proj(0).Item("calc_TotReimbExpCost") = str_ReimbCost
                dr_Proj(0).Item("calc_TotalExpCostAmt") = str_TotalExpCost
                dr_Proj(0).Item("ProjectCost") = str_ProjectCost
                dr_Proj(0).Item("calc_TotalExpBillAmt") = str_TotalExpBill
                dr_Proj(0).Item("calc_TotalAmtBillable") = str_TotalAmtBill
                dr_Proj(0).EndEdit()
                Try
                    ' A failed write of the totals is ignored, and the entry's own save goes
                    ' ahead.
                    da_Proj.Update(ldt_CalcAmt.Tables("Proj"))
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
        Finally
            dr_Proj = Nothing
        End Try

    End Sub
    '***************************CONTRACT AMOUNT BUDGETING ***********************************************************
    Private Function LockAtContractAmount() As Boolean
        ' Returns True when the entry must be refused: PreventEL is set, or the project has a
        ' contract amount that the spend including this entry exceeds while StopatLimit is on.
        ' Spend is the gp_ContractAmountSpent amount plus this entry's value minus its stored
        ' value; for example, contract 1000, spent 950, entry 100 and stored 40 give 1010, which
        ' is over. Errors go to ErrorMessage and return False.
        Try
            Dim dbl_ConAmt, dbl_TotalLaborBillAmtWOExtra, dbl_ContractAmtSpent, dbl_OriginalAmt As Double
            Dim dbl_totalExpCostAmt As Double
            Dim dbl_ReimbExpCostAmt As Double
            If Not IsDBNull(_ProjectTable.Rows(0).Item("calc_TotalLaborBillAmtWOExtra")) Then
                dbl_TotalLaborBillAmtWOExtra = _ProjectTable.Rows(0).Item("calc_TotalLaborBillAmtWOExtra")
            Else
                dbl_TotalLaborBillAmtWOExtra = 0
            End If

            If Not IsDBNull(_ProjectTable.Rows(0).Item("calc_TotNonReimbExpCost")) Then
                dbl_totalExpCostAmt = _ProjectTable.Rows(0).Item("calc_TotNonReimbExpCost")
            Else
                dbl_totalExpCostAmt = 0
            End If

            If Not IsDBNull(_ProjectTable.Rows(0).Item("ProjectConAmt")) Then
                dbl_ConAmt = _ProjectTable.Rows(0).Item("ProjectConAmt")
            Else
                dbl_ConAmt = 0
            End If

            If Not IsDBNull(_ProjectTable.Rows(0).Item("calc_TotReimbExpCost")) Then
                dbl_ReimbExpCostAmt = _ProjectTable.Rows(0).Item("calc_TotReimbExpCost")
            Else
                dbl_ReimbExpCostAmt = 0
            End If

            ' A project blocked by PreventEL is refused whatever the budget says.
            If _ProjectTable.Rows(0).Item("PreventEL") = -1 Then
                _ReturnMessage = "You cannot record entries, because Prevent EL rule is set ON for the selected project."
                Return True
            End If

            ' A contract amount of 0 means no budget, so the entry is not locked.
            If dbl_ConAmt = 0 Then
            Else
                Call gp_ContractAmountSpent(_ProjectTable.Rows(0).Item("ProjectID"), _EvaluateTEBillableOnly, _ProjectTable.Rows(0).Item("ExpPartofContract"), dbl_ContractAmtSpent, dbl_OriginalAmt)
                '-----------------------List of parameters to function GetContractAmounSpent()------------------------
                '1)ProjectID
                '2)EvaluateBillableOnly
                '3)lb_ExpPartofContract
                '4)ContractAmtSpent - OutPut Parameter
                '5)OriginalAmt - Output Parameter
                '------------------------------------------------------------------------------------------------------

                '***************ORIGINAL TOTAL AMT(Excluding Extra Entries)*************************************
                '*** Get the amount of the entry being edited *********
                dbl_ContractAmtSpent += ff_ContractAmountSpentByCurrentEntry(_ProjectTable.Rows(0).Item("ExpPartofContract"))

                '*** Deduct the entry amount being edited to avoid including the original amt of the
                'entry in the total. Just entered amt (amt being edited is included in the 'original' amt calc hence subtract the amt being edited then add current amt to get true total.
                'Why have this here and not in GetContractAmountSpent() because it varies b/w EL hence parameters would be changed.
                dbl_ContractAmtSpent -= fp_OriginalAmount(_ProjectTable.Rows(0).Item("ProjectID"), _ProjectTable.Rows(0).Item("ExpPartofContract"), _ELID)


                If dbl_ConAmt < dbl_ContractAmtSpent Then
                    ' Over budget with StopatLimit on refuses the entry. With it off, the entry is
                    ' accepted; when SkipELEVal is 0 and expenses are outside the contract, it is
                    ' first made billable and flagged extra below.
                    If _ProjectTable.Rows(0).Item("StopatLimit") <> 0 Then
                        _ReturnMessage = "Settings for this project prevent entries when over-budget."
                        Return True
                    ElseIf _ProjectTable.Rows(0).Item("StopatLimit") = 0 And _ProjectTable.Rows(0).Item("SkipELEVal") = 0 Then
                        ' Lock at Contract Amount = FALSE,Budget Conrols : StopAt Activated = False and Skip EL- Enter Anyway=False
                        'When Entry is NON-BILLABLE and expense entry does not impact project budget then foll.code is added.
                        'When Billable entry reaches budget then this entry will be added as BillForClient
                        '*** Check if the Expense best be recorded as NON BILLABLE in Expense Log 
                        'if the 'expenses are billable only' business parameter (lock at contract) is set.
                        '******************************** Look into contract budgeting
                        If _ProjectTable.Rows(0).Item("ExpPartofContract") = 0 Then
                            ' Forcing billable and ELXtra -1 takes the entry out of the ELXtra=0
                            ' sums that measure contract spend.
                            If _ELBillable = 0 Then
                                _ELBillable = -1
                            End If
                            If _ELBillable = -1 Then
                                _ELXtra = -1
                            End If
                        End If
                        Return False

                    ElseIf _ProjectTable.Rows(0).Item("StopatLimit") = 0 And _ProjectTable.Rows(0).Item("SkipELEVal") <> 0 Then
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            _ErrorMessage = ex.Message
        Finally
        End Try
    End Function

    '*** Calculation of current level of expense when an entry is being edited *****
    Public Function fp_OriginalAmount(ByVal ls_ProjectID As String, ByVal lb_ExpPartOfContractAmt As Boolean, ByVal ls_CurELID As String) As Double

        '******************************************************************************************
        Dim ls_DBAmt As String
        ' Returns the stored contract value of entry ls_CurELID under the same rules
        ' ff_ContractAmountSpentByCurrentEntry applies to the new values, so LockAtContractAmount
        ' can swap one for the other. Each query is limited to that single ELID, so the SUM covers
        ' at most one row, and when the scalar comes back empty the result stays 0.
        Dim ld_OrigningAmt As Double = 0
        Dim str_SQL As String
        ls_ProjectID = fp_SqlText(ls_ProjectID)
        ls_CurELID = fp_SqlGuid(ls_CurELID)
        '******************************************************************************************
        If lb_ExpPartOfContractAmt = False Then
            'False-Expenses Not Part of Contract Amount.
            If _EvaluateTEBillableOnly = False Then
                'False-Billably Status of Expense is not considered.
                str_SQL = " SELECT SUM(ELCost*ELUnits) as Amount"
                ' **** Modified on 1/30/2006 not to include extra expenses in this calculation.
                'Used at the time of calculating contract amt spent
                str_SQL &= " From ExpenseLog"
                ' Expenses outside the contract with billability ignored: cost × units of a
                ' non-extra entry.
                str_SQL &= " Where ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                'Deduct the current entry amount (at original time) from the total.
                If _databaseType = DataBaseType.MSAccess Then
                    str_SQL &= " AND ELID={guid {" & ls_CurELID & "}};"
                Else
                    str_SQL &= " AND ELID='{" & ls_CurELID & "}';"
                End If
                ls_DBAmt = gf_ExecuteQueryScalar(str_SQL, _Connection)

                If ls_DBAmt <> "" Then
                    ld_OrigningAmt = CType(ls_DBAmt, Double)
                End If

            Else
                'Billably Status of Expense is considered to calculate contract amt spent
                'Billable&Extra -expenses to be considered in calculating contract amt spent
                str_SQL = " SELECT SUM(ELCost*ELUnits) as Amount"
                ' **** Modified on 1/30/2006 not to include extra expenses in this calculation.
                'Used at the time of calculating contract amt spent
                str_SQL &= " From ExpenseLog"

                ' Billable-only evaluation: the entry counts only if it is billable and not extra.
                str_SQL &= " Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"

                'Deduct the current entry amount (at original time) from the total.
                If _databaseType = DataBaseType.MSAccess Then
                    str_SQL &= " AND ELID={guid {" & ls_CurELID & "}};"
                Else
                    str_SQL &= " AND ELID='{" & ls_CurELID & "}';"
                End If

                ls_DBAmt = gf_ExecuteQueryScalar(str_SQL, _Connection)

                If ls_DBAmt <> "" Then
                    ld_OrigningAmt = CType(ls_DBAmt, Double)
                End If
            End If
        Else
            'True-Expense is considered Part of Contract Amount
            If _EvaluateTEBillableOnly = False Then
                ' Expenses inside the contract: a non-billable entry counts at plain cost, and a
                ' billable non-extra one at cost with markup and tax. The two sums are added, but
                ' only one can match a single row.
                str_SQL = " SELECT SUM(ELCost*ELUnits)  as Amount"
                str_SQL &= " From ExpenseLog"
                str_SQL &= " Where ELBillable=0 AND ProjectID='" & ls_ProjectID & "'"
                If _databaseType = DataBaseType.MSAccess Then
                    str_SQL &= " AND ELID={guid {" & ls_CurELID & "}}"
                Else
                    str_SQL &= " AND ELID='{" & ls_CurELID & "}'"
                End If

                ls_DBAmt = gf_ExecuteQueryScalar(str_SQL, _Connection)
                If ls_DBAmt <> "" Then
                    ld_OrigningAmt = CType(ls_DBAmt, Double)
                End If
                ' The expression equals cost × units × (1 + markup/100) × (1 +
                ' (Tax1+Tax2+Tax3)/100); for 100 with markup 10 and taxes 5 it gives 115.5.
                str_SQL = " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                str_SQL &= " From ExpenseLog"
                str_SQL &= " Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                'Include markup and tax in formula

                If _databaseType = DataBaseType.MSAccess Then
                    str_SQL &= " AND ELID={guid {" & ls_CurELID & "}};"
                Else
                    str_SQL &= " AND ELID='{" & ls_CurELID & "}';"
                End If

                ls_DBAmt = gf_ExecuteQueryScalar(str_SQL, _Connection)

                If ls_DBAmt <> "" Then
                    ld_OrigningAmt = ld_OrigningAmt + CType(ls_DBAmt, Double)
                End If
            Else
                'Billably Status of Expense is considered to calculate contract amt spent
                str_SQL = " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                ' Billable-only evaluation inside the contract counts only billable, non-extra
                ' entries, with markup and tax.
                str_SQL &= " From ExpenseLog Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"

                If _databaseType = DataBaseType.MSAccess Then
                    str_SQL &= " AND ELID={guid {" & ls_CurELID & "}};"
                Else
                    str_SQL &= " AND ELID='{" & ls_CurELID & "}';"
                End If

                ls_DBAmt = gf_ExecuteQueryScalar(str_SQL, _Connection)

                If ls_DBAmt <> "" Then
                    ld_OrigningAmt = CType(ls_DBAmt, Double)
                End If
            End If
        End If

        Return ld_OrigningAmt
    End Function

    ''' <summary>
    ''' Values the entry's current fields the way the contract budget counts them, mirroring
    ''' fp_OriginalAmount. Entries that match no rule count as 0.
    ''' </summary>
    Private Function ff_ContractAmountSpentByCurrentEntry(ByVal lb_ExpPartOfContractAmt As Boolean) As Double
        Dim ldb_ContractAmtSpentCurrEnt As Double = 0

        If lb_ExpPartOfContractAmt = False Then
            'False-Expenses Not Part of Contract Amount.
            If _EvaluateTEBillableOnly = False Then
                'False-Billably Status of Expense is not considered.

                '***Modified on 1/30/2006 not to include extra expenses in this calculation.
                'Used at the time of calculating contract amt spent
                If _ELXtra = 0 Then
                    ' For example, 3 units at 20 with ELXtra 0 count as 60. An extra entry counts
                    ' as 0.
                    ldb_ContractAmtSpentCurrEnt = _ELCost * _ELUnits
                End If
            Else
                'Billably Status of Expense is considered to calculate contract amt spent

                '***Modified on 1/30/2006 not to include extra expenses in this calculation.
                'Used at the time of calculating contract amt spent
                If _ELBillable = -1 And _ELXtra = 0 Then
                    ldb_ContractAmtSpentCurrEnt = _ELCost * _ELUnits
                End If
            End If
        Else
            'True-Expense is considered Part of Contract Amount
            If _EvaluateTEBillableOnly = False Then
                'False-Billably Status of Expense is not considered.
                'here check for extraInClientBilling of CT....

                If _ELBillable = 0 Then
                    ' Inside the contract without billable-only evaluation, a non-billable entry
                    ' counts at plain cost even when it is marked extra.
                    ldb_ContractAmtSpentCurrEnt = _ELCost * _ELUnits
                ElseIf _ELBillable = -1 And _ELXtra = 0 Then
                    ' For example, cost 100 × 1 unit, markup 10 and taxes 5 give 100 × 1.10 × 1.05
                    ' = 115.5.
                    ldb_ContractAmtSpentCurrEnt = (_ELCost * _ELUnits) * (1 + (_ELMarkup / 100)) * (1 + ((_ELTax1 + _ELTax2 + _ELTax3) / 100))
                End If

            Else
                'Billably Status of Expense is considered to calculate contract amt spent
                If _ELBillable = -1 And _ELXtra = 0 Then
                    ldb_ContractAmtSpentCurrEnt = (_ELCost * _ELUnits) * (1 + (_ELMarkup / 100)) * (1 + ((_ELTax1 + _ELTax2 + _ELTax3) / 100))
                End If
            End If
        End If

        Return ldb_ContractAmtSpentCurrEnt
    End Function

    Private Function fp_SqlText(ByVal pValue As String) As String
        ' Doubles single quotes for use inside a quoted SQL literal, so it's becomes it''s.
        ' Nothing becomes an empty string through the concatenation.
        Return (pValue & "").Replace("'", "''")
    End Function

    Private Function fp_SqlGuid(ByVal pValue As String) As String
        ' Returns the GUID in hyphenated form without braces, for callers to wrap in {guid {..}}
        ' or '{..}'. Nothing or blank text gives an empty string, and text that is not a GUID
        ' throws a FormatException.
        If pValue Is Nothing OrElse pValue.Trim = "" Then Return ""
        Return New Guid(pValue.Trim).ToString
    End Function

End Class
End Namespace
