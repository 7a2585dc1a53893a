' Models one expense log entry for a project and employee. It reads the entry from and writes it
' to the ExpenseLog table through a SqlDataAdapter whose command builder generates the INSERT and
' UPDATE, and it keeps the project's running expense totals in step. Callers assign ProjectTable,
' EmployeeTable and ExpenseTable, each read only at row 0, and the entry fields, then call
' InsertExpenseLog or UpdateExpenseEntry; both delete overloads first reload the saved row through
' GetExpenseEntryDetails. Saves apply project and resource rules, the fee schedule, the charge
' calculation and the contract-amount lock before writing. fp_RedoProjectAmtsChg subtracts the
' saved row's amounts and adds the current ones, so it must run while the database still holds the
' old row.
Imports BQClassLibrary.BQExpenseLog
Namespace BQExpenseLog
    Public Class ExpenseEntry
#Region "Private Properties"
        Private _ELID As String = String.Empty
        Public _ELNewEntry As Boolean = False
        Private _EmployeeID As String = String.Empty
        Private _ProjectID As String = String.Empty
        Private _ExpID As String = String.Empty
        Private _ELDescription As String = String.Empty
        ''' <summary>
        ''' Numeric fields initialised with Nothing start at 0, because Nothing for a value type is
        ''' its default value.
        ''' </summary>
        Private _ELCost As Double = Nothing
        Private _ELMarkup As Double = Nothing
        ''' <summary>
        ''' Billable uses the VB True value -1, and comparisons such as _ELBillable = True later in
        ''' the class match only -1, so a new entry starts out billable.
        ''' </summary>
        Private _ELBillable As Integer = -1
        Private _ELChgAmt As Double = Nothing
        Private _ELMemo As String = String.Empty
        ''' <summary>
        ''' Billing state text; the parameterless delete refuses "P" and "B", and SaveRecord stores
        ''' "N" when this is still empty.
        ''' </summary>
        Private _ELBilled As String = String.Empty
        ' date properties
        Private _ELDate As Date = Nothing
        Private _TransactionID As String = String.Empty
        Private _ELUnits As Double = Nothing
        Private _TransNumOld As String = String.Empty
        ''' <summary>
        ''' Set to -1 or 0 from whether the memo has text, by the Memo setter, InsertExpenseLog and
        ''' UpdateExpenseEntry; a nonzero value together with ShowMemoOnJournal adds a
        ''' ProjectJournal row on update.
        ''' </summary>
        Private _ELMemoFlag As Integer = -1
        ''' <summary>
        ''' Approval flag; both save paths set it to -1 when auto approval applies, which also
        ''' stamps ApprovedBy with the current user and ApprovalStatus with 2.
        ''' </summary>
        Private _ELPosted As Integer = 0
        Private _ELFlag1 As Integer = -1
        Private _ELFlag2 As Integer = -1
        Private _ELFlag3 As Integer = -1
        Private _ELTax1 As Double = Nothing
        Private _ELTax2 As Double = Nothing
        Private _ELTax3 As Double = Nothing
        ''' <summary>
        ''' When this is 0, fp_CalcELChgAmt ignores the three tax rates completely; fp_FeeSchedCheck
        ''' raises it to -1 when any schedule rate is positive.
        ''' </summary>
        Private _ELTaxFlag As Integer = -1
        Private _Reimbursable As Integer = Nothing
        Private _ELPaid As Double = Nothing
        Private _isSub As Integer = Nothing
        Private _IsProduct As Integer = Nothing
#Region " QBLinkID & LastUpdated & WUD "
        Private _LastUpdated As Date = Nothing
        Private _QBLinkID As String = String.Empty
        Private _ApprovedBy As String = String.Empty
        ''' <summary>
        ''' Status 2 marks an approved entry: both save paths set it together with ApprovedBy, and
        ''' SaveRecord writes a workflow record only for this value.
        ''' </summary>
        Private _ApprovalStatus As Integer = Nothing
        Private _WUD As Double = 1 ' Used for Order of Precedence
#End Region
        'Sage BA Linking Field
        Private _SBALinkID As String = String.Empty
        Private _PTLinkID As String = String.Empty

        Private _MYOBLinkID As Integer

        Private _DatePaid As Date = Nothing
        ''' <summary>
        ''' 99 is a not-set marker: SaveRecord leaves these columns out while they hold 99, so the
        ''' table default applies, and the Boolean properties turn any write into -1 or 0.
        ''' </summary>
        Private _ShowMemoOnInvoice As Integer = 99
        Private _ShowMemoOnJournal As Integer = 99
        ' G5 
        Private _VendorBillID As String = String.Empty
        Private _ExpType As String

        Private _Other1 As String = String.Empty
        Private _Other2 As String = String.Empty
        Private _Other3 As String = String.Empty
#Region " CreatedOn,LineNumber,ELXtra "
        Private _CreatedOn As Date = Nothing
        Private _LineNumber As Integer = Nothing
        Private _ELXtra As Integer = Nothing
#End Region
        Private _Connection As SqlClient.SqlConnection = Nothing
        Private _databaseType As DataBaseType = DataBaseType.MSAccess
        ''' <summary>
        ''' GetELDataTableSchema rebuilds the adapter, table and command builder for each read; the
        ''' builder attached to _da_EL supplies the INSERT and UPDATE commands that _da_EL.Update
        ''' runs.
        ''' </summary>
        Private _ds_EL As DataSet = Nothing
        Private _dt_EL As DataTable = Nothing
        Private _da_EL As SqlClient.SqlDataAdapter = Nothing
        Private _cb_EL As SqlClient.SqlCommandBuilder = Nothing
        ''' <summary>
        ''' Lookup rows supplied by the caller; every rule in this class reads only row 0, so each
        ''' table needs at least one row before InsertExpenseLog or UpdateExpenseEntry runs.
        ''' </summary>
        Private _ProjectTable As DataTable = Nothing
        Private _ExpenseTable As DataTable = Nothing
        Private _EmployeeTable As DataTable = Nothing
        Private _ErrorMessage As String = String.Empty
        Private _ReturnMessage As String = String.Empty
        ''' <summary>
        ''' Comma-separated list of ELIDs written by InsertExpenseLog and reset at the start of each
        ''' insert.
        ''' </summary>
        Private _InsertedGUIDArray As String = String.Empty
        ' JF003
        Private _EvaluateTEBillableOnly As Boolean = False
        ' JL001
        Public lb_NeedsRefresh As Boolean = False
        ''' <summary>
        ''' Purchase tax percent contained in ELCost; fp_CalcELChgAmt divides it out before markup,
        ''' so 10 turns a gross 110 into a net 100.
        ''' </summary>
        Private _PurchaseTaxRate As Double = 0
        'PRB0041506 For backward compatibility add classification property
        Private _Classification As String = String.Empty
        ' Webnewsuite 2.0.47 - CurrencyAmount - Start
        Private _IncomeAccountID As String = String.Empty
        Private _ExpenseAccountID As String = String.Empty
        ''' <summary>
        ''' Values above 12 enable the account and currency columns in SaveRecord and
        ''' UpdateExpenseEntry; the default 12 leaves them alone.
        ''' </summary>
        Private _WebSuiteVersion As Integer = 12
        ' Webnewsuite 2.0.47 - CurrencyAmount - End
#End Region

        Public Property Other1() As String
            Get
                Return _Other1
            End Get
            Set(ByVal value As String)
                _Other1 = value
            End Set
        End Property
        Public Property Other2() As String
            Get
                Return _Other2
            End Get
            Set(ByVal value As String)
                _Other2 = value
            End Set
        End Property
        Public Property Other3() As String
            Get
                Return _Other3
            End Get
            Set(ByVal value As String)
                _Other3 = value
            End Set
        End Property

        Public Property Billable() As Integer
            Get
                Return _ELBillable
            End Get
            Set(ByVal Value As Integer)
                _ELBillable = Value
            End Set
        End Property
        Public Property ProjectTable() As DataTable
            Get
                Return _ProjectTable
            End Get
            Set(ByVal Value As DataTable)
                Me._ProjectTable = Value
                ' Setting the table also overwrites ProjectID with row 0's value, so assign
                ' ProjectID afterwards if a different id is wanted; an empty table throws here.
                _ProjectID = _ProjectTable.Rows(0)("ProjectID")
            End Set
        End Property
        Public Property ExpenseTable() As DataTable
            Get
                Return _ExpenseTable
            End Get
            Set(ByVal Value As DataTable)
                ' An empty table is ignored, and both the table and ExpID keep their earlier
                ' values.
                If Value.Rows.Count > 0 Then
                    _ExpenseTable = Value
                    _ExpID = _ExpenseTable.Rows(0)("ExpID")
                End If
            End Set
        End Property
        Public Property EmployeeTable() As DataTable
            Get
                Return _EmployeeTable
            End Get
            Set(ByVal Value As DataTable)
                Me._EmployeeTable = Value
                ' Copies EmployeeID from row 0 and replaces any earlier value; the table must have
                ' at least one row.
                _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID")
            End Set
        End Property
        Public Property Description() As String
            Get
                Description = _ELDescription
            End Get
            Set(ByVal Value As String)
                _ELDescription = Value
            End Set
        End Property
        Public Property ELID() As String
            Get
                ELID = _ELID
            End Get
            Set(ByVal Value As String)
                _ELID = Value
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
        Public Property IncomeAccountID() As String
            Get
                Return _IncomeAccountID
            End Get
            Set(ByVal Value As String)
                _IncomeAccountID = Value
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
        Public Property ProjectID() As String
            Get
                ProjectID = _ProjectID
            End Get
            Set(ByVal Value As String)
                _ProjectID = Value
            End Set
        End Property
        Public Property ExpenseID() As String
            Get
                ExpenseID = _ExpID
            End Get
            Set(ByVal Value As String)
                _ExpID = Value
            End Set
        End Property
        Public Property ELDate() As Date
            Get
                ELDate = _ELDate
            End Get
            Set(ByVal Value As Date)
                _ELDate = Value
            End Set
        End Property
        Public Property CreatedOn() As Date
            Get
                CreatedOn = _CreatedOn
            End Get
            Set(ByVal Value As Date)
                _CreatedOn = Value
            End Set
        End Property
        Public Property DatePaid() As Date
            Get
                DatePaid = _DatePaid
            End Get
            Set(ByVal Value As Date)
                _DatePaid = Value
            End Set
        End Property
        Public Property Memo() As String
            Get
                Return _ELMemo
            End Get
            Set(ByVal Value As String)
                _ELMemo = Value
                ' check if contain any character
                If _ELMemo.Length > 0 Then
                    _ELMemoFlag = True
                Else
                    _ELMemoFlag = False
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
            Set(ByVal Value As Integer)
                _ApprovalStatus = Value
            End Set
        End Property
        Public Property ShowMemoOnInvoice() As Boolean
            Get
                ' The getter returns False only for 0, so both the 99 marker and -1 read as True;
                ' the setter stores -1 or 0 and so clears the marker.
                Return _ShowMemoOnInvoice
            End Get
            Set(ByVal value As Boolean)
                _ShowMemoOnInvoice = value
            End Set
        End Property
        Public Property ShowMemoOnJournal() As Boolean
            Get
                Return _ShowMemoOnJournal
            End Get
            Set(ByVal value As Boolean)
                _ShowMemoOnJournal = value
            End Set
        End Property

        Public Property VendorBillID() As String
            Get
                VendorBillID = _VendorBillID
            End Get
            Set(ByVal Value As String)
                _VendorBillID = Value
            End Set
        End Property

        Public Property IsSub() As Integer
            Get
                IsSub = _isSub
            End Get
            Set(ByVal Value As Integer)
                _isSub = Value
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

        Public Property InsertedGUIDArray() As String
            Get
                Return _InsertedGUIDArray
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
                Return _Classification
            End Get

            Set(ByVal Value As String)
                _Classification = Value
            End Set
        End Property

        Public Property ELChargeAmt() As Double
            Get
                ELChargeAmt = _ELChgAmt
            End Get
            Set(ByVal Value As Double)
                _ELChgAmt = Value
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
                Return _Reimbursable
            End Get
            Set(ByVal Value As Integer)
                _Reimbursable = Value
            End Set
        End Property
        ''' <summary>
        ''' Exposed as Integer over a Double field, so reading rounds the stored amount to a whole
        ''' number.
        ''' </summary>
        Public Property ELPaid() As Integer
            Get
                Return _ELPaid
            End Get
            Set(ByVal Value As Integer)
                _ELPaid = Value
            End Set
        End Property
        Public Property IsProduct() As Integer
            Get
                IsProduct = _IsProduct
            End Get
            Set(ByVal Value As Integer)
                _IsProduct = Value
            End Set
        End Property
        Public Property ExpType() As String
            Get
                ExpType = _ExpType
            End Get
            Set(ByVal Value As String)
                _ExpType = Value
            End Set
        End Property
        Public Property LineNumber() As Integer
            Get
                LineNumber = _LineNumber
            End Get
            Set(ByVal Value As Integer)
                _LineNumber = Value
            End Set
        End Property
        Public Property ELXtra() As Integer
            Get
                ELXtra = _ELXtra
            End Get
            Set(ByVal Value As Integer)
                _ELXtra = Value
            End Set
        End Property
        ''' <summary>
        ''' Exposed as Integer over a Boolean field: the getter yields -1 or 0, and any nonzero
        ''' value that is set becomes True. It selects the billable-only rules in fp_OriginalAmount
        ''' and ff_ContractAmountSpentByCurrentEntry and is passed on to gp_ContractAmountSpent.
        ''' </summary>
        Public Property EvaluateTEBillableOnly() As Integer
            ' JF003
            Get
                Return _EvaluateTEBillableOnly
            End Get
            Set(ByVal Value As Integer)
                _EvaluateTEBillableOnly = Value
            End Set
        End Property
        Public Property PurchaseTaxRate() As Double
            Get
                Return (_PurchaseTaxRate)
            End Get
            Set(ByVal value As Double)
                _PurchaseTaxRate = value
            End Set
        End Property
#Region " Constructor "
        ''' <summary>
        ''' The constructor runs a query on the connection right away to load the ExpenseLog schema,
        ''' so the connection must be usable when it is passed in.
        ''' </summary>
        Public Sub New(ByVal Connection As SqlClient.SqlConnection, ByVal DatabaseType As DataBaseType)
            _Connection = Connection
            _databaseType = DatabaseType
            _ds_EL = New DataSet
            _dt_EL = New DataTable
            ' The condition 1=2 returns no rows, so Fill loads only the column schema into _dt_EL,
            ' and the command builder can then generate insert and update commands for that table.
            GetELDataTableSchema("Select * from ExpenseLog where 1=2")
        End Sub
        Public Sub New(ByVal Connection As SqlClient.SqlConnection, ByVal DatabaseType As DataBaseType, ByVal WebSuiteVersion As Integer)
            ' Webnewsuite 2.0.47 - CurrencyAmount
            Me.New(Connection, DatabaseType)
            _WebSuiteVersion = WebSuiteVersion
        End Sub
#End Region
        ''' <summary>
        ''' Replaces the adapter and command builder with new ones for the given query and reloads
        ''' _dt_EL, discarding its earlier rows; the generated commands cover only the columns the
        ''' query selects, so callers select every ExpenseLog column.
        ''' </summary>
        Private Sub GetELDataTableSchema(ByVal sql As String)
            _da_EL = New SqlClient.SqlDataAdapter(sql, _Connection)
            _dt_EL.Clear()
            _da_EL.Fill(_dt_EL)
            _cb_EL = New SqlClient.SqlCommandBuilder(_da_EL)
        End Sub
        Public Sub DeleteExpenseEntry(ByVal ELID)
            ' Written for handeling expenseentry from workflow screen
            Dim vmyOLECmd As SqlClient.SqlCommand = Nothing
            ' Loading the saved row fills the entry fields with their stored values, which the
            ' totals step needs; for a missing entry GetExpenseEntryDetails sets ReturnMessage and
            ' nothing is deleted.
            If Not GetExpenseEntryDetails(ELID) Then Exit Sub
            ' GetExpenseEntryDetails does not copy its argument into _ELID, so it is set here for
            ' the totals step, which looks up the saved row by _ELID.
            _ELID = ELID
            gp_SetDecFormat(_Connection)
            ' With isNewEntry False and lb_Delete True, the totals step subtracts the stored
            ' amounts and adds nothing back, so it has to run before the DELETE while the row
            ' still exists.
            fp_RedoProjectAmtsChg(False, True)
            vmyOLECmd = New SqlClient.SqlCommand("DELETE FROM ExpenseLog WHERE ELID=@ELID", _Connection)
            ' The id is passed in braced form, such as {id}, which matches how the other SQL
            ' Server ExpenseLog lookups in this class write it.
            vmyOLECmd.Parameters.AddWithValue("@ELID", "{" & ELID & "}")
            vmyOLECmd.ExecuteNonQuery()
            _ReturnMessage = "Data deleted successfully."
            ' The workflow record is removed only after ExecuteNonQuery returns; if the delete
            ' throws, this line does not run.
            gf_DeleteFromWorkFlow(enTables.ExpenseLog, ELID, True, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Deletes the entry whose id is already held in ELID. Unlike the overload that takes an
        ''' id, it refuses entries whose ELBilled is "P" or "B".
        ''' </summary>
        Public Sub DeleteExpenseEntry()
            ' signature oveload added for fro webnewsuitewebui
            Dim vmyOLECmd As SqlClient.SqlCommand = Nothing
            If Not GetExpenseEntryDetails(Me.ELID) Then Exit Sub
            ' ELBilled was just reloaded from the saved row, so this check uses the stored billing
            ' state and not a value the caller assigned.
            If ELBilled <> "" AndAlso (ELBilled = "P" Or ELBilled = "B") Then
                _ReturnMessage = "Billed expense entry cannot be deleted."
                Exit Sub
            End If
            gp_SetDecFormat(_Connection)
            ' Same reversal as the other overload: the stored amounts are subtracted and nothing
            ' is added, before the row is deleted.
            fp_RedoProjectAmtsChg(False, True)
            vmyOLECmd = New SqlClient.SqlCommand("DELETE FROM ExpenseLog WHERE ELID=@ELID", _Connection)
            vmyOLECmd.Parameters.AddWithValue("@ELID", "{" & _ELID & "}")
            vmyOLECmd.ExecuteNonQuery()
            _ReturnMessage = "Data deleted successfully."
            gf_DeleteFromWorkFlow(enTables.ExpenseLog, ELID, True, Nothing, Nothing)
        End Sub
        ''' <summary>
        ''' Applies the project's fee schedule to this entry. It looks for schedule lines under the
        ''' project's FSExpID that match the expense directly or through an expense group, and the
        ''' employee directly or through an employee group. Markup, classification and tax rates
        ''' come from the line with the lowest PriorityNumber. With no match the fields keep their
        ''' values, and any error is swallowed.
        ''' </summary>
        Private Sub fp_FeeSchedCheck(Optional ByVal lb_NewEntry As Boolean = False)
            Dim myDR As SqlClient.SqlDataReader = Nothing
            Dim lCmd As New SqlClient.SqlCommand
            Try
                Dim ls_EmpID, ls_ExpID, ls_ProjectID, ls_SQL As String
                ls_EmpID = _EmployeeID
                ls_ProjectID = _ProjectID
                ls_ExpID = _ExpID
                ls_SQL = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                ls_SQL = ls_SQL & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID,fsd.Classification, "
                ls_SQL = ls_SQL & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                ls_SQL = ls_SQL & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                ls_SQL = ls_SQL & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                ls_SQL = ls_SQL & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                ls_SQL = ls_SQL & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                ls_SQL = ls_SQL & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                ls_SQL = ls_SQL + " WHERE ((FSExpID = @FSExpID) "
                ls_SQL = ls_SQL & " AND ((fsd.ExpID = @ExpID OR "
                ls_SQL = ls_SQL & "ExpenseGroupDetail.ExpID = @ExpID) AND "
                ls_SQL = ls_SQL & "(fsd.EmployeeID = @EmployeeID OR "
                ' Sorting by PriorityNumber makes the first row read the winning line, because the
                ' loop below exits after that row.
                ls_SQL = ls_SQL & "EmployeeGroupDetail.EmployeeID = @EmployeeID))) Order By PriorityNumber ASC;"

                With lCmd
                    .CommandType = CommandType.Text
                    .Connection = _Connection
                    .CommandText = ls_SQL
                    ' FSExpID comes from the caller's project row, while ExpID and EmployeeID are
                    ' trimmed copies of the entry fields, so those ids must be final before this
                    ' runs.
                    .Parameters.AddWithValue("@FSExpID", _ProjectTable.Rows(0)("FSExpID"))
                    .Parameters.AddWithValue("@ExpID", Trim(ls_ExpID))
                    .Parameters.AddWithValue("@EmployeeID", Trim(ls_EmpID))
                    myDR = .ExecuteReader
                End With
                While myDR.Read
                    If Not IsDBNull(myDR!FSExpMarkup) Then
                        ' Appending an empty string turns the value into text, which is converted
                        ' back to Double on assignment; a null markup becomes 0.
                        _ELMarkup = myDR!FSExpMarkup & ""
                    Else
                        _ELMarkup = 0
                    End If
                    'PRB0041506 For backward compatibility begin
                    If Not myDR!Classification Is DBNull.Value Then _Classification = myDR!Classification
                    'PRB0041506 For backward compatibility end
                    If gf_IsProjectTaxExempted(_ProjectID) Then
                        _ELTax1 = 0
                        _ELTax2 = 0
                        _ELTax3 = 0
                    Else
                        _ELTax1 = IIf(IsDBNull(myDR!Tax1_Rate), "0", myDR!Tax1_Rate)
                        _ELTax2 = IIf(IsDBNull(myDR!Tax2_Rate), "0", myDR!Tax2_Rate)
                        _ELTax3 = IIf(IsDBNull(myDR!Tax3_Rate), "0", myDR!Tax3_Rate)
                        ' The flag is only raised here and never lowered: rates 0, 0 and 7 set it
                        ' to -1, while three zero rates leave its earlier value.
                        If _ELTax1 > 0 Or _ELTax2 > 0 Or _ELTax3 > 0 Then
                            _ELTaxFlag = True
                        End If
                    End If
                    ' Leaves after the first row, so lines with a higher PriorityNumber are never
                    ' applied.
                    Exit Sub
                End While
            Catch ex As Exception
            Finally
                ' The reader is closed in Finally so that later commands on the same connection
                ' can run even when a conversion above throws.
                If Not (myDR Is Nothing) Then
                    If Not myDR.IsClosed Then
                        myDR.Close()
                        myDR = Nothing
                    Else
                        myDR = Nothing
                    End If
                End If
                lCmd.Dispose()
            End Try
        End Sub
        ''' <summary>
        ''' Applies the project, resource and expense-type rules to the current fields, computes the
        ''' charge, saves a new row and then raises the project totals. It returns False with
        ''' ErrorMessage set for a prevented project or a failed save, or with ReturnMessage set
        ''' when the contract lock blocks. ProjectTable, EmployeeTable and ExpenseTable must each
        ''' hold a row.
        ''' </summary>
        Public Function InsertExpenseLog() As Boolean
            Dim ls_GUID As String = ""
            _InsertedGUIDArray = ""
            gp_SetDecFormat(_Connection)
            ' A PreventEL value of -1 stops the insert before any field has been changed.
            If _ProjectTable.Rows(0).Item("PreventEL") = -1 Then
                _ErrorMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. ExpenseEntry will not be saved."
                Return False
            End If
            ' if the auto approve is set at project level
            If _ProjectTable.Rows(0).Item("AutoApproveEL") = -1 Then
                _ELPosted = True
            End If
            ' if the auto approve is set at resource level
            If Val(_EmployeeTable.Rows(0)("AutoApproveExpense") & "") Then _ELPosted = True
            ' Billable here means -1, and MARKETING or OVERHEAD projects turn it off whatever the
            ' letter case of the contract type.
            If _ELBillable = True Then
                Dim ls_ConType As String = _ProjectTable.Rows(0).Item("ProjectConType")
                Dim ls_ConTypeUpper As String = ls_ConType.ToUpper
                If ls_ConTypeUpper = "MARKETING" OrElse ls_ConTypeUpper = "OVERHEAD" Then
                    _ELBillable = False
                End If

            End If

            ' A memo typed by the caller is kept; otherwise the expense type's Exp_Memo fills it,
            ' and the flag follows whichever text results.
            If _ELMemo.Length > 0 Then
                _ELMemoFlag = True
            Else
                _ELMemo = IIf(Not _ExpenseTable.Rows(0).Item("Exp_Memo") Is DBNull.Value, _ExpenseTable.Rows(0).Item("Exp_Memo").ToString, "")
                If _ELMemo.Length > 0 Then
                    _ELMemoFlag = True
                Else
                    _ELMemoFlag = False
                End If
            End If
            ' Each rate still at 0 takes the expense type's rate when that rate is positive: Tax1
            ' 0 with a type rate of 8 becomes 8, while a caller rate of 5 stays 5.
            If _ELTax1 = 0 Then
                If Not IsDBNull(_ExpenseTable.Rows(0).Item("Tax1_Rate")) AndAlso _ExpenseTable.Rows(0).Item("Tax1_Rate") > 0 Then
                    _ELTax1 = _ExpenseTable.Rows(0).Item("Tax1_Rate")
                End If
            End If
            If _ELTax2 = 0 Then
                If Not IsDBNull(_ExpenseTable.Rows(0).Item("Tax2_Rate")) AndAlso _ExpenseTable.Rows(0).Item("Tax2_Rate") > 0 Then
                    _ELTax2 = _ExpenseTable.Rows(0).Item("Tax2_Rate")
                End If
            End If
            If _ELTax3 = 0 Then
                If Not IsDBNull(_ExpenseTable.Rows(0).Item("Tax3_Rate")) AndAlso _ExpenseTable.Rows(0).Item("Tax3_Rate") > 0 Then
                    _ELTax3 = _ExpenseTable.Rows(0).Item("Tax3_Rate")
                End If
            End If
            ' NoTax -1 clears all rates and the flag and overrides the defaults just applied;
            ' otherwise the flag is cleared only when every rate is 0. fp_FeeSchedCheck below can
            ' still replace the rates, subject only to its own exemption check.
            If _ProjectTable.Rows(0).Item("NoTax") = -1 Then
                _ELTaxFlag = False
                _ELTax1 = 0
                _ELTax2 = 0
                _ELTax3 = 0
            Else
                If _ELTax1 = 0 And _ELTax2 = 0 And _ELTax3 = 0 Then
                    _ELTaxFlag = False
                End If
            End If
            'PRB0040206
            If _ProjectTable.Rows(0).Item("ExpPartofContract") = 0 Then
                If _ELBillable = True Then
                    _ELXtra = True
                Else
                    _ELXtra = 0
                End If
            Else
                _ELXtra = 0
            End If
            ' Auto approval from either level stamps the current user id in upper case and status
            ' 2; otherwise ApprovedBy is cleared but ApprovalStatus keeps its value.
            If _ELPosted = True Then
                _ApprovedBy = gs_UserID & ""
                _ApprovedBy = _ApprovedBy.ToUpper
                _ApprovalStatus = 2
            Else
                _ApprovedBy = String.Empty
            End If

            ' Order from here: description default, fee schedule, classification, charge, contract
            ' lock, save, totals. When a schedule line matches, its markup and rates replace the
            ' ones settled above.
            If _ELDescription.Length <= 0 Then
                _ELDescription = _ExpenseTable.Rows(0)("ExpDescription")
            End If
            'PRB0041506 For backward compatibility begin
            fp_FeeSchedCheck(True)
            _Classification = gf_Classification_priority_Chk(_Classification, _ProjectID, _EmployeeID, _Connection)
            ' Stores the computed charge in ELChargeAmt, which SaveRecord writes and the totals
            ' step adds to the billed totals.
            fp_CalcELChgAmt()
            ' A True result aborts before any row is written; ReturnMessage explains the block,
            ' while an error inside the check goes to ErrorMessage.
            If LockAtContractAmount() Then
                _ReturnMessage = "You cannot make Expense Entry to this Project. Lock at contract amount Rule has been set to this Project."
                lb_NeedsRefresh = True
                Return False
            End If
            ' A caller-supplied ELID becomes the new row's key and must therefore be GUID text;
            ' otherwise a fresh GUID is generated.
            If Not _ELID = String.Empty Then
                ls_GUID = _ELID
            Else
                ls_GUID = Guid.NewGuid.ToString()
            End If
            If _InsertedGUIDArray = "" Then
                _InsertedGUIDArray = ls_GUID
            Else
                _InsertedGUIDArray = _InsertedGUIDArray & "," & ls_GUID
            End If
            ' SaveRecord returns False when the save fails, with the reason in ErrorMessage. The
            ' project totals are raised only after a successful save.
            If Not SaveRecord(ls_GUID) Then Return False
            ' The default arguments (new entry, not a delete) add this entry's cost and charge to
            ' the totals without subtracting any stored row.
            fp_RedoProjectAmtsChg()
            Return True
        End Function
        ''' <summary>
        ''' Passes the connection, query and paging values straight to gf_GetDataTable and does not
        ''' touch this entry's fields.
        ''' </summary>
        Public Function GetDataTable(ByRef pcnGlobal As SqlClient.SqlConnection, ByVal SQL As String, _
         ByVal pCurrentPage As Short, ByVal pPageSize As Short, ByVal maxRecords As Integer, _
         Optional ByVal GetAllRows As Boolean = False) As DataTable
            Return gf_GetDataTable(pcnGlobal, SQL, pCurrentPage, pPageSize, maxRecords, GetAllRows)
        End Function
        ''' <summary>
        ''' Reloads the saved row for _ELID, reapplies the rules whose inputs changed (project,
        ''' expense type, memo), recomputes the charge, adjusts the project totals and writes the
        ''' row back. It returns False when the row is missing, the project prevents entries, or the
        ''' contract lock blocks.
        ''' </summary>
        Public Function UpdateExpenseEntry() As Boolean
            ' for Web Module
            Dim lDataRow As DataRow
            Dim ls_Guid As String = String.Empty
            Dim ls_SQL_Journal As String
            gp_SetDecFormat(_Connection)

            ' The id literal is built in Access form with a GUID normalised by ff_GuidText, or in
            ' SQL Server form with quotes doubled.
            If _databaseType = DataBaseType.MSAccess Then
                GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE ELID = {guid {" & ff_GuidText(_ELID) & "}};")
            ElseIf _databaseType = DataBaseType.SQL Then
                GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE ELID = '{" & Replace(_ELID, "'", "''") & "}';")
            End If
            If _dt_EL.Rows.Count > 0 Then
                lDataRow = _dt_EL.Rows(0)
                ' PreventEL is checked here only when the entry moves to another project and gives
                ' ErrorMessage; on an unchanged project the contract-lock check stops it later
                ' with ReturnMessage instead.
                If lDataRow("ProjectID") <> _ProjectID Then
                    If _ProjectTable.Rows(0).Item("PreventEL") = -1 Then
                        _ErrorMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. ExpenseEntry will not be saved."
                        Return False
                    End If
                End If
                If _ELBillable = True Then
                    Dim ls_ConType As String = _ProjectTable.Rows(0).Item("ProjectConType")
                    Dim ls_ConTypeUpper As String = ls_ConType.ToUpper
                    If ls_ConTypeUpper = "MARKETING" OrElse ls_ConTypeUpper = "OVERHEAD" Then
                        _ELBillable = False
                    End If

                End If
                'BJLPRB00052584--Billable set to false if ProjectConType is MARKETING or OVERHEAD -ENDS Here
                If Not _ExpID = lDataRow("ExpID") & "" Then
                    If _ELTax1 = 0 Then
                        If Not IsDBNull(_ExpenseTable.Rows(0).Item("Tax1_Rate")) AndAlso _ExpenseTable.Rows(0).Item("Tax1_Rate") > 0 Then
                            _ELTax1 = _ExpenseTable.Rows(0).Item("Tax1_Rate")
                        End If
                    End If
                    If _ELTax2 = 0 Then
                        If Not IsDBNull(_ExpenseTable.Rows(0).Item("Tax2_Rate")) AndAlso _ExpenseTable.Rows(0).Item("Tax2_Rate") > 0 Then
                            _ELTax2 = _ExpenseTable.Rows(0).Item("Tax2_Rate")
                        End If
                    End If
                    If _ELTax3 = 0 Then
                        If Not IsDBNull(_ExpenseTable.Rows(0).Item("Tax3_Rate")) AndAlso _ExpenseTable.Rows(0).Item("Tax3_Rate") > 0 Then
                            _ELTax3 = _ExpenseTable.Rows(0).Item("Tax3_Rate")
                        End If
                    End If
                End If
                ' NoTax is applied again only when the project changed, in the same way as on
                ' insert.
                If lDataRow("ProjectID") <> _ProjectID Then
                    If _ProjectTable.Rows(0).Item("NoTax") = -1 Then
                        _ELTaxFlag = False
                        _ELTax1 = 0
                        _ELTax2 = 0
                        _ELTax3 = 0
                    Else
                        If _ELTax1 = 0 And _ELTax2 = 0 And _ELTax3 = 0 Then
                            _ELTaxFlag = False
                        End If
                    End If

                End If
                ' The fee schedule and classification are re-evaluated only when the project or
                ' the expense type changed, so a markup the caller edits on an unchanged pair is
                ' kept.
                If lDataRow("ProjectID") <> _ProjectID Or _ExpID <> lDataRow("ExpID") & "" Then
                    fp_FeeSchedCheck()
                    'PRB0041506 For backward compatibility
                    _Classification = gf_Classification_priority_Chk(_Classification, _ProjectID, _EmployeeID, _Connection)
                End If
                ' if the auto approve is set at project level
                If _ProjectTable.Rows(0).Item("AutoApproveEL") = -1 Then
                    _ELPosted = True
                End If
                If _ELPosted = True Then
                    _ApprovedBy = gs_UserID & ""
                    _ApprovedBy = _ApprovedBy.ToUpper
                    _ApprovalStatus = 2
                Else
                    _ApprovedBy = String.Empty
                End If
                ' The memo is derived again only when it differs from the stored one; clearing a
                ' stored memo on edit pulls in the expense type's Exp_Memo when there is one.
                If Not lDataRow("ELMemo") & "" = _ELMemo Then
                    If _ELMemo.Length > 0 Then
                        _ELMemoFlag = True
                    Else
                        _ELMemo = IIf(Not _ExpenseTable.Rows(0).Item("Exp_Memo") Is DBNull.Value, _ExpenseTable.Rows(0).Item("Exp_Memo").ToString, "")
                        If _ELMemo.Length > 0 Then
                            _ELMemoFlag = True
                        Else
                            _ELMemoFlag = False
                        End If
                    End If
                End If

                fp_CalcELChgAmt()
                'PRB0040206
                If _ProjectTable.Rows(0).Item("ExpPartofContract") = 0 Then
                    If _ELBillable = True Then
                        _ELXtra = True
                    Else
                        _ELXtra = 0
                    End If
                Else
                    _ELXtra = 0
                End If
                ' A non-reimbursable entry has its paid amount reset to 0.
                If _Reimbursable = 0 Then
                    _ELPaid = 0
                End If
                _ELChgAmt = ELChargeAmt
                ' Computed before the row is edited, because the next lines overwrite ProjectID
                ' and ExpID with the new values, after which the comparison would always be false.
                Dim lb_ProjOrExpChanged As Boolean = lDataRow("ProjectID") <> _ProjectID Or _ExpID <> lDataRow("ExpID") & ""
                lDataRow.BeginEdit()
                lDataRow("ProjectID") = _ProjectID
                lDataRow("ExpID") = _ExpID
                lDataRow("ELDescription") = _ELDescription
                lDataRow("ELCost") = _ELCost
                lDataRow("ELMarkup") = _ELMarkup
                lDataRow("ELBillable") = _ELBillable
                lDataRow("ELChgAmt") = _ELChgAmt
                lDataRow("ELMemo") = _ELMemo
                lDataRow("ELUnits") = _ELUnits
                lDataRow("ELMemoFlag") = _ELMemoFlag
                lDataRow("ELTax1") = _ELTax1
                lDataRow("ELTax2") = _ELTax2
                lDataRow("ELTax3") = _ELTax3
                lDataRow("ELTaxFlag") = _ELTaxFlag
                lDataRow("Reimbursable") = _Reimbursable
                lDataRow("ELPaid") = _ELPaid
                lDataRow("IsProduct") = _IsProduct
                ' Empty text is stored as null for ExpType and for the three Other columns.
                If Not _ExpType = "" Then
                    lDataRow("ExpType") = _ExpType
                Else
                    lDataRow("ExpType") = DBNull.Value
                End If
                lDataRow("Other1") = _Other1
                lDataRow("Other2") = _Other2
                lDataRow("Other3") = _Other3

                If lDataRow("Other1") = "" Then lDataRow("Other1") = DBNull.Value
                If lDataRow("Other2") = "" Then lDataRow("Other2") = DBNull.Value
                If lDataRow("Other3") = "" Then lDataRow("Other3") = DBNull.Value
                ' Classification is written only when it was re-evaluated above; otherwise the
                ' stored value stays.
                If lb_ProjOrExpChanged Then
                    lDataRow("Classification") = _Classification ' PRB0041506 For backward compatibility
                End If
                lDataRow("ELDate") = _ELDate
                lDataRow("ELPosted") = _ELPosted
                lDataRow("ShowMemoOnInvoice") = _ShowMemoOnInvoice
                lDataRow("ShowMemoOnJournal") = _ShowMemoOnJournal
                ' An empty ApprovedBy leaves the stored approver untouched instead of clearing it.
                If Not _ApprovedBy = "" Then
                    lDataRow("ApprovedBy") = _ApprovedBy
                End If
                lDataRow("ApprovalStatus") = _ApprovalStatus
                lDataRow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                lDataRow("PurchaseTaxRate") = _PurchaseTaxRate
                ' Webnewsuite 2.0.47 - CurrencyAmount - Start
                If _WebSuiteVersion > 12 Then
                    If Not _IncomeAccountID = "" Then
                        lDataRow("IncomeAccountID") = _IncomeAccountID
                    End If
                    If Not _ExpenseAccountID = "" Then
                        lDataRow("ExpenseAccountID") = _ExpenseAccountID
                    End If
                    ' Foreign cost uses the row's stored CurrencyMultiplier and the cost just
                    ' assigned, so a multiplier of 1.5 and a cost of 20 give 30.
                    lDataRow("ELCostForeign") = lDataRow("CurrencyMultiplier") * lDataRow("ELCost")
                End If
                ' Webnewsuite 2.0.47 - CurrencyAmount - End

                'PRB0040930 For backward compatibility
                If LockAtContractAmount() Then
                    _ReturnMessage = "You cannot update Expense Entry to this Project.Lock at contract amount Rule has been set to this Project."
                    lb_NeedsRefresh = True
                    Return False
                End If
                ' Must run before _da_EL.Update: with isNewEntry False it reads the still-saved
                ' cost, units and charge for this ELID, subtracts them and then adds the new ones.
                fp_RedoProjectAmtsChg(False)
                '--PRB0040539 starts here
                If _ELMemoFlag <> 0 And _ShowMemoOnJournal <> 0 Then   'BJLPRB00059875
                    If ls_Guid.Trim = "" Then
                        ls_Guid = Guid.NewGuid.ToString
                    End If

                    ' -- The below code is written for inserting records in to the NEW journaling screen
                    ls_SQL_Journal = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    ls_SQL_Journal = ls_SQL_Journal & "LinkID,LastUpdated) VALUES("
                    ' Jet takes the {guid {...}} literal and a #date# value, while SQL Server
                    ' takes a quoted braced string and a quoted date; quotes in text values are
                    ' doubled.
                    If UCase(gs_DataProvider) = "JET" Then
                        ls_SQL_Journal = ls_SQL_Journal & " {guid {" & ls_Guid & "}},'"
                    Else
                        ls_SQL_Journal = ls_SQL_Journal & " '{" & ls_Guid & "}','"
                    End If
                    ls_SQL_Journal = ls_SQL_Journal & Replace(_ProjectID, "'", "''") & "',"
                    If UCase(gs_DataProvider) = "SQL" Then
                        ls_SQL_Journal = ls_SQL_Journal & "'" & MakeUSDATE(_ELDate) & "','"
                    Else
                        ls_SQL_Journal = ls_SQL_Journal & "#" & MakeUSDATE(_ELDate) & "#,'"
                    End If
                    ls_SQL_Journal = ls_SQL_Journal & Replace(_EmployeeID, "'", "''") & "','"
                    ls_SQL_Journal = ls_SQL_Journal & Replace(_ELMemo, "'", "''") & "',-1,8,'"
                    ls_SQL_Journal = ls_SQL_Journal & Replace(_ELID, "'", "''") & "',"
                    If UCase(gs_DataProvider) = "SQL" Then
                        ls_SQL_Journal = ls_SQL_Journal & "'" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "')"
                    Else
                        ls_SQL_Journal = ls_SQL_Journal & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & ")"
                    End If
                    ' The journal row and the project totals are written before the ExpenseLog
                    ' row, and nothing here undoes them if the update below throws.
                    gf_ExecuteQuery(ls_SQL_Journal, _Connection)
                End If
                '--code ends here
                lDataRow.EndEdit()
                ' The command builder created in GetELDataTableSchema supplies the UPDATE; it
                ' needs the table's key among the selected columns to build that command.
                _da_EL.Update(_dt_EL)
                _ReturnMessage = "updated"
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' An empty argument looks up _ELID instead. Either way the saved row's values replace the
        ''' entry fields, but _ELID itself is not set from the argument. Returns False with
        ''' ReturnMessage set when no row matches.
        ''' </summary>
        Public Function GetExpenseEntryDetails(Optional ByVal ELID As String = "") As Boolean
            'For getting the details of Expense entry for  Webmodule
            Dim myTable As DataTable
            Dim myRow As DataRow

            If ELID = "" Then
                ' The adapter built here replaces the one from GetELDataTableSchema, so both save
                ' paths call GetELDataTableSchema again to get an adapter that has a command
                ' builder.
                _da_EL = New SqlClient.SqlDataAdapter("SELECT * FROM ExpenseLog WHERE ELID=@ELID", _Connection)
                _da_EL.SelectCommand.Parameters.AddWithValue("@ELID", "{" & _ELID & "}")
            Else
                _da_EL = New SqlClient.SqlDataAdapter("SELECT * FROM ExpenseLog WHERE ELID=@ELID", _Connection)
                _da_EL.SelectCommand.Parameters.AddWithValue("@ELID", "{" & ELID & "}")
            End If
            ' Clearing the named table first stops Fill from adding to the rows left by an earlier
            ' call.
            If _ds_EL.Tables.Contains("ExpenseEntryDetails") Then _ds_EL.Tables("ExpenseEntryDetails").Clear()
            _da_EL.Fill(_ds_EL, "ExpenseEntryDetails")

            myTable = _ds_EL.Tables("ExpenseEntryDetails")

            If myTable.Rows.Count <= 0 Then
                _ReturnMessage = "This Expense Entry does not exist."
                Return False
            End If
            myRow = myTable.Rows(0)
            _EmployeeID = myRow("EmployeeID") & ""
            _ProjectID = myRow("ProjectID") & ""
            _ExpID = myRow("ExpID") & ""

            If Not IsDBNull(myRow("ELCost")) Then
                _ELCost = myRow("ELCost")
            Else
                _ELCost = 0
            End If
            If Not IsDBNull(myRow("ELUnits")) Then
                _ELUnits = myRow("ELUnits")
            Else
                _ELUnits = 0
            End If
            _ELDescription = myRow("ELDescription") & ""
            ' ELDate and, further down, LastUpdated are read without a null check, so a null in
            ' either column throws.
            _ELDate = myRow("ELDate")

            If Not IsDBNull(myRow("ELBilled")) Then
                _ELBilled = myRow("ELBilled")
            Else
                ' A null ELBilled becomes the text "0" through the property.
                ELBilled = 0
            End If
            If Not IsDBNull(myRow("ELBillable")) Then
                _ELBillable = myRow("ELBillable")
            Else
                _ELBillable = 0
            End If
            If Not IsDBNull(myRow("ELChgAmt")) Then
                _ELChgAmt = myRow("ELChgAmt")
            Else
                _ELChgAmt = 0
            End If
            _ELMemo = IIf(IsDBNull(myRow("ELMemo")), "", myRow("ELMemo") & "")
            _ELMarkup = IIf(IsDBNull(myRow("ELMarkup")), 0, myRow("ELMarkup"))
            If Not IsDBNull(myRow("ELMemoFlag")) Then
                _ELMemoFlag = myRow("ELMemoFlag")
            Else
                _ELMemoFlag = 0
            End If
            If Not IsDBNull(myRow("ELTax1")) Then
                _ELTax1 = myRow("ELTax1")
            Else
                _ELTax1 = 0
            End If
            If Not IsDBNull(myRow("ELTax2")) Then
                _ELTax2 = myRow("ELTax2")
            Else
                _ELTax2 = 0
            End If
            If Not IsDBNull(myRow("ELTax3")) Then
                _ELTax3 = myRow("ELTax3")
            Else
                _ELTax3 = 0
            End If
            If Not IsDBNull(myRow("ELFlag1")) Then
                _ELFlag1 = myRow("ELFlag1")
            Else
                _ELFlag1 = 0
            End If
            If Not IsDBNull(myRow("ELFlag2")) Then
                _ELFlag2 = myRow("ELFlag2")
            Else
                _ELFlag2 = 0
            End If
            If Not IsDBNull(myRow("ELFlag3")) Then
                _ELFlag3 = myRow("ELFlag3")
            Else
                _ELFlag3 = 0
            End If
            If Not IsDBNull(myRow("ELPosted")) Then
                _ELPosted = myRow("ELPosted")
            Else
                _ELPosted = 0
            End If

            If Not IsDBNull(myRow("IsSub")) Then
                _isSub = myRow("IsSub")
            Else
                _isSub = 0
            End If
            _Other1 = myRow("Other1") & ""
            _Other2 = myRow("Other2") & ""
            _Other3 = myRow("Other3") & ""

            If Not IsDBNull(myRow("DatePaid")) Then
                _DatePaid = myRow("DatePaid")
            Else
                _DatePaid = Nothing
            End If
            If Not IsDBNull(myRow("CreatedOn")) Then
                _CreatedOn = myRow("CreatedOn")
            Else
                _CreatedOn = Nothing
            End If

            _LastUpdated = myRow("LastUpdated")
            _LineNumber = IIf(IsDBNull(myRow("LineNumber")), Nothing, myRow("LineNumber"))

            If Not IsDBNull(myRow("ELXtra")) Then
                _ELXtra = myRow("ELXtra")
            Else
                ' A null ELXtra is read as -1, while the other flags read null as 0.
                _ELXtra = -1
            End If

            _ApprovedBy = IIf(IsDBNull(myRow("ApprovedBy")), "", myRow("ApprovedBy"))
            If Not IsDBNull(myRow("ApprovalStatus")) Then
                _ApprovalStatus = myRow("ApprovalStatus")
            Else
                _ApprovalStatus = 0
            End If
            _ExpType = IIf(IsDBNull(myRow("ExpType")), Nothing, myRow("ExpType"))

            If Not IsDBNull(myRow("ShowMemoOnInvoice")) Then
                _ShowMemoOnInvoice = myRow("ShowMemoOnInvoice")
            Else
                ' Null memo-display columns read as shown on invoices (-1) and hidden on journals
                ' (0).
                _ShowMemoOnInvoice = True
            End If

            If Not IsDBNull(myRow("ShowMemoOnJournal")) Then
                _ShowMemoOnJournal = myRow("ShowMemoOnJournal")
            Else
                _ShowMemoOnJournal = False
            End If
            If Not IsDBNull(myRow("ELTaxFlag")) Then
                _ELTaxFlag = myRow("ELTaxFlag")
            Else
                _ELTaxFlag = 0
            End If
            If Not IsDBNull(myRow("WUD")) Then
                _WUD = myRow("WUD")
            Else
                ' A null WUD becomes 0, not the field's starting value of 1.
                _WUD = 0
            End If
            If Not IsDBNull(myRow("IsProduct")) Then
                _IsProduct = myRow("IsProduct")
            Else
                _IsProduct = 0
            End If
            'G5 Vendor Payment
            If Not IsDBNull(myRow("Reimbursable")) Then
                _Reimbursable = myRow("Reimbursable")
            Else
                _Reimbursable = 0
            End If
            'G5 Vendor Payment
            Return True
        End Function

        ''' <summary>
        ''' Computes the charge from cost, units, markup percent and tax percents, with
        ''' PurchaseTaxRate taken out first. Example: cost 10, units 3, purchase tax 0 and markup 20
        ''' give 30 and then 36. With the tax flag set and rates 5, 0 and 0 it adds 1.8, giving 37.8
        ''' rounded to DecimalPlaces. Any error is swallowed and leaves ELChargeAmt unchanged.
        ''' </summary>
        Private Sub fp_CalcELChgAmt()
            Try
                Dim lu_Units, lu_Cost, lu_Markup As Double
                Dim lb_Bill As Boolean
                Dim ldec_Cost, ldec_ChgAmt, ldec_Amount As Decimal
                Dim ldou_TaxRate1, ldou_TaxRate2, ldou_TaxRate3 As Double
                lu_Units = _ELUnits
                lu_Cost = _ELCost
                lu_Markup = _ELMarkup * 0.01
                lb_Bill = _ELBillable
                ' Rates are percents, so 7.5 becomes 0.075; zero or negative rates count as 0.
                If _ELTax1 <= 0 Then ldou_TaxRate1 = 0 Else ldou_TaxRate1 = _ELTax1 * 0.01
                If _ELTax2 <= 0 Then ldou_TaxRate2 = 0 Else ldou_TaxRate2 = _ELTax2 * 0.01
                If _ELTax3 <= 0 Then ldou_TaxRate3 = 0 Else ldou_TaxRate3 = _ELTax3 * 0.01
                ' Webnewsuite 2.0.47 - CurrencyAmount
                'JIRA-WEBDEV-1696
                ldec_Cost = (lu_Cost * lu_Units) / (1 + (PurchaseTaxRate / 100))
                ldec_Amount = ldec_Cost
                ldec_Cost = ldec_Amount
                ldec_ChgAmt = ldec_Cost * (1 + lu_Markup)
                ' With the tax flag at 0 the marked-up amount is kept unrounded; with it set, the
                ' sum of the three rates is applied to the marked-up amount and the result is
                ' rounded away from zero.
                If _ELTaxFlag = 0 Then
                    ldec_Amount = 0
                    ldec_Amount = ldec_ChgAmt
                Else
                    ldec_Amount = ldec_ChgAmt * (ldou_TaxRate1 + ldou_TaxRate2 + ldou_TaxRate3)
                    ldec_Amount = ldec_ChgAmt + ldec_Amount
                    ldec_Amount = Decimal.Round(ldec_Amount, DecimalPlaces, MidpointRounding.AwayFromZero)
                    ldec_Amount = Decimal.Round(ldec_Amount, DecimalPlaces, MidpointRounding.AwayFromZero)
                End If
                ELChargeAmt = ldec_Amount
            Catch ex As Exception
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Builds a new ExpenseLog row from the fields and inserts it. Any exception lands in
        ''' ErrorMessage prefixed "Error:--- ", and the function returns False.
        ''' </summary>
        Private Function SaveRecord(Optional ByVal pGUID As String = "") As Boolean
            Try
                Dim ld_myRecord As DataRow
                ' Loads an empty schema so the new row is the only row in _dt_EL and the command
                ' builder generates the INSERT for it.
                GetELDataTableSchema("SELECT * FROM ExpenseLog WHERE 1=2;")
                ld_myRecord = _dt_EL.NewRow
                If Not pGUID = "" Then
                    ' pGUID must be parseable GUID text; otherwise the Guid constructor throws,
                    ' and the outer Catch turns that into ErrorMessage.
                    ld_myRecord("ELID") = New Guid(pGUID)
                Else
                    ld_myRecord("ELID") = Guid.NewGuid
                End If
                ' _ELID takes the GUID's plain text form without braces, and the later lookups
                ' wrap it in braces.
                _ELID = ld_myRecord("ELID").ToString
                ld_myRecord("EmployeeID") = _EmployeeID
                ld_myRecord("ProjectID") = _ProjectID
                ld_myRecord("ExpID") = _ExpID
                If Not _ELDescription = "" Then ld_myRecord("ELDescription") = _ELDescription
                ld_myRecord("ELDate") = _ELDate
                ld_myRecord("ELTax1") = _ELTax1
                ld_myRecord("ELTax2") = _ELTax2
                ld_myRecord("ELTax3") = _ELTax3
                ld_myRecord("ELTaxFlag") = _ELTaxFlag
                ld_myRecord("IsSub") = _isSub
                If _ELBilled = "" Then _ELBilled = "N"
                ld_myRecord("ELBilled") = _ELBilled
                ld_myRecord("ELBillable") = _ELBillable
                ld_myRecord("ELPosted") = _ELPosted
                ld_myRecord("ELCost") = _ELCost
                ld_myRecord("ELChgAmt") = _ELChgAmt
                ld_myRecord("ELUnits") = _ELUnits
                ld_myRecord("ELMarkup") = _ELMarkup
                ld_myRecord("ELMemoFlag") = _ELMemoFlag
                ' G5 Memo on Invoice and Memo on Journal choice
                If _ShowMemoOnInvoice <> 99 Then
                    ld_myRecord("ShowMemoOnInvoice") = _ShowMemoOnInvoice
                End If
                If _ShowMemoOnJournal <> 99 Then
                    ld_myRecord("ShowMemoOnJournal") = _ShowMemoOnJournal
                End If
                'G5 Memo on Invoice and Memo on Journal choice
                If _ELMemo <> "" Then
                    ld_myRecord("ELMemo") = _ELMemo
                    ' Compared with False (0), so both -1 and the 99 marker add a ProjectJournal
                    ' row of type 8 linked to the new ELID; that row is written before the
                    ' ExpenseLog row.
                    If _ShowMemoOnJournal <> False Then
                        Dim ls_Guid As String = Guid.NewGuid.ToString
                        Dim ls_SQL_Journal As String
                        ' G5 Insert into Project Journal 
                        ls_SQL_Journal = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        ls_SQL_Journal &= "LinkID,LastUpdated) VALUES("
                        If UCase(gs_DataProvider) = "JET" Then
                            ls_SQL_Journal &= " {guid {" & ls_Guid & "}},'"
                        Else
                            ls_SQL_Journal &= " '{" & ls_Guid & "}','"
                        End If
                        ls_SQL_Journal &= Replace(_ProjectID, "'", "''") & "',"
                        If UCase(gs_DataProvider) = "SQL" Then
                            ls_SQL_Journal &= "'" & MakeUSDATE(_ELDate) & "','"
                        Else
                            ls_SQL_Journal &= "#" & MakeUSDATE(_ELDate) & "#,'"
                        End If
                        ls_SQL_Journal &= Replace(_EmployeeID, "'", "''") & "','"
                        ls_SQL_Journal &= Replace(_ELMemo, "'", "''") & "',-1,8,'"
                        ls_SQL_Journal &= Replace(_ELID, "'", "''") & "',"
                        If UCase(gs_DataProvider) = "SQL" Then
                            ls_SQL_Journal &= "'" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "')"
                        Else
                            ls_SQL_Journal &= gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & ")"
                        End If
                        gf_ExecuteQuery(ls_SQL_Journal, _Connection)
                    End If
                End If
                If Not _VendorBillID = "" Then
                    ' VendorBillID must be GUID text; any other text throws and fails the save.
                    ld_myRecord("VendorBillID") = New Guid(_VendorBillID)
                End If
                '-- G5 : fix for if Vendor Bill is applied more than one time with WUD > .5
                ld_myRecord("WUD") = _WUD
                ld_myRecord("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                If Not _ApprovedBy = "" Then
                    ld_myRecord("ApprovedBy") = _ApprovedBy
                End If
                ld_myRecord("ApprovalStatus") = _ApprovalStatus
                ld_myRecord("ELFlag1") = _ELFlag1
                ld_myRecord("ELFlag2") = _ELFlag2
                ld_myRecord("ELFlag3") = _ELFlag3
                ld_myRecord("ELPaid") = _ELPaid
                ld_myRecord("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                ' ExpType is written only when it is set; GetExpenseEntryDetails leaves it Nothing
                ' for a null column.
                If _ExpType IsNot Nothing Then ld_myRecord("ExpType") = _ExpType

                ld_myRecord("Other1") = _Other1
                ld_myRecord("Other2") = _Other2
                ld_myRecord("Other3") = _Other3
                ld_myRecord("Classification") = _Classification ' For non taxable program
                ' Webnewsuite 2.0.47 - CurrencyAmount - Start
                If _WebSuiteVersion > 12 Then
                    If Not _IncomeAccountID = "" Then
                        ld_myRecord("IncomeAccountID") = _IncomeAccountID
                    End If
                    If Not _ExpenseAccountID = "" Then
                        ld_myRecord("ExpenseAccountID") = _ExpenseAccountID
                    End If
                End If
                ' Webnewsuite 2.0.47 - CurrencyAmount - End

                If ld_myRecord("Other1") = "" Then ld_myRecord("Other1") = DBNull.Value
                If ld_myRecord("Other2") = "" Then ld_myRecord("Other2") = DBNull.Value
                If ld_myRecord("Other3") = "" Then ld_myRecord("Other3") = DBNull.Value
                ld_myRecord("IsProduct") = _IsProduct
                ld_myRecord("Reimbursable") = _Reimbursable
                ld_myRecord("ELXtra") = _ELXtra
                ld_myRecord("PurchaseTaxRate") = _PurchaseTaxRate
                ' Webnewsuite 2.0.47 - CurrencyAmount - Start
                If _WebSuiteVersion > 12 Then
                    Dim ls_currency As String = ""
                    Dim ls_currencyMultiplier As String = ""
                    Dim ls_sql As String = ""
                    ' The employee's currency decides the multiplier: no currency gives 1,
                    ' otherwise the currency's CurrentMultiplier is used, with 1 when that value
                    ' is empty. A multiplier of 1.25 and an ELCost of 40 give an ELCostForeign of
                    ' 50.
                    ls_currency = gf_ExecuteQueryScalar("SELECT CurrencyID From Employee Where EmployeeID='" & Replace(_EmployeeID, "'", "''") & "'", _Connection) & ""
                    If ls_currency = "" Then
                        ld_myRecord("CurrencyMultiplier") = 1
                    Else
                        ld_myRecord("CurrencyID") = ls_currency
                        ls_sql = "SELECT CurrentMultiplier From CurrencyMultiplier Where "
                        If UCase(gs_DataProvider) = "SQL" Then
                            ls_sql = ls_sql + "CurrencyID='{" & ls_currency & "}'"
                        Else
                            ls_sql = ls_sql + "CurrencyID={guid {" & ls_currency & "}}"
                        End If
                        ls_currencyMultiplier = gf_ExecuteQueryScalar(ls_sql, _Connection) & ""
                        If ls_currencyMultiplier.Trim = "" Then ls_currencyMultiplier = 1
                        ld_myRecord("CurrencyMultiplier") = CDbl(ls_currencyMultiplier)
                    End If
                    ld_myRecord("ELCostForeign") = ld_myRecord("CurrencyMultiplier") * ld_myRecord("ELCost")
                End If
                ' Webnewsuite 2.0.47 - CurrencyAmount - End
                _dt_EL.Rows.Add(ld_myRecord)
                ' Writes the new row through the builder's INSERT; any exception after this point
                ' is swallowed, so the save counts as done.
                _da_EL.Update(_dt_EL)
                Try
                    ' Only approved entries (status 2) get a workflow record, and errors from
                    ' writing it are swallowed so they never fail the save.
                    If ld_myRecord("ApprovalStatus").ToString = "2" Then
                        Dim ar_Values(4) As String
                        ar_Values(0) = ld_myRecord("ELDate")
                        ar_Values(1) = ld_myRecord("EmployeeID")
                        ar_Values(2) = ld_myRecord("ProjectID")
                        ar_Values(3) = ld_myRecord("ExpID")
                        ar_Values(4) = ld_myRecord("ELUnits")
                        gf_WriteToWorkFlow(ld_myRecord("ELID").ToString, enTables.ExpenseLog, enUserType.Employee, gs_UserID, ld_myRecord("EmployeeID") & "", "", "Billing and Payroll", Nothing, Nothing, "", True, ar_Values, Nothing)
                    End If
                Catch ex As Exception
                End Try
                _ReturnMessage = "Data saved successfully."
            Catch ex As Exception
                _ErrorMessage = "Error:--- " & ex.Message
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Adjusts the project's stored expense totals for this entry. It starts from the totals in
        ''' ProjectTable row 0, subtracts the saved row's amounts when isNewEntry is False, adds the
        ''' current amounts unless lb_Delete is True, and writes six columns back to the PROJECT row
        ''' it loads. Billable entries move the reimbursable and billed totals, and non-billable
        ''' entries move the non-reimbursable total; both kinds move the expense total and the
        ''' project cost.
        ''' </summary>
        Private Sub fp_RedoProjectAmtsChg(Optional ByVal isNewEntry As Boolean = True, Optional ByVal lb_Delete As Boolean = False)
            Dim lds_Exp As DataSet = Nothing
            Dim lb_ELBillable As Boolean = True
            Dim lb_OldELBillable As Boolean = False
            Dim lc_OldAmountInDB As Double
            Dim lc_OldChgAmtInDB As Double
            '-- G5 : Vendor Bill Payment
            Dim ldr_Projects() As DataRow
            Dim lsng_ELBillable As Short
            '-- End G5 Vendor Bill Payment
            Dim lsng_ELUnits As Double
            Dim ldec_CurCostAmt As Decimal
            Dim ldec_CurChgAmt As Decimal
            lsng_ELBillable = _ELBillable
            lsng_ELUnits = _ELUnits
            ldec_CurCostAmt = _ELCost
            ldec_CurChgAmt = _ELChgAmt
            lds_Exp = New DataSet
            Dim ls_ProjSQL, ls_NonReimbEXPTotal, ls_ReimbEXPTotal, ls_ExpTotal, ls_ProjCost, ls_ExpBilledTotal, ls_TotalBill As String
            ls_ProjSQL = "SELECT ProjectID,calc_TotNonReimbExpCost,calc_TotReimbExpCost,calc_TotalExpCostAmt,calc_TotalExpBillAmt,ProjectCost,calc_TotalAmtBillable FROM PROJECT WHERE ProjectID = @ProjectID;"
            Dim vmyDA_Proj = New SqlClient.SqlDataAdapter(ls_ProjSQL, _Connection)
            vmyDA_Proj.SelectCommand.Parameters.AddWithValue("@ProjectID", _ProjectID)
            Dim vmyCB_Proj As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(vmyDA_Proj)
            ' The fetched row is only the target of the write; the starting values come from
            ' _ProjectTable, so they reflect the project as the caller loaded it.
            vmyDA_Proj.Fill(lds_Exp, "Proj")
            Try
                ' The totals are held as text between steps, and each arithmetic step converts
                ' them back with CDbl.
                ls_NonReimbEXPTotal = CDbl(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost"))
                ls_ReimbEXPTotal = CDbl(_ProjectTable.Rows(0)("calc_TotReimbExpCost"))
                ls_ExpTotal = CDbl(_ProjectTable.Rows(0)("calc_TotalExpCostAmt"))
                ls_ProjCost = CDbl(_ProjectTable.Rows(0)("ProjectCost"))
                ls_ExpBilledTotal = CDbl(_ProjectTable.Rows(0)("calc_TotalExpBillAmt"))
                ls_TotalBill = CDbl(_ProjectTable.Rows(0)("calc_TotalAmtBillable"))
                ' The Short value converts to True for any nonzero value, so here any nonzero
                ' billable counts as billable.
                lb_ELBillable = lsng_ELBillable

                Dim lf_CurCost As Double
                Dim ls_Unit As String = lsng_ELUnits
                Dim ld_Unit As Double
                If ls_Unit = "" Then
                    ld_Unit = "1"
                Else
                    ld_Unit = lsng_ELUnits
                End If
                ' Current cost is units times unit cost formatted to DecimalPlaces, so 3 units at
                ' 12.5 give 37.5.
                lf_CurCost = FormatNumber(ld_Unit * CDec(ldec_CurCostAmt), DecimalPlaces)
                If Not isNewEntry Then
                    Dim cmd As SqlClient.SqlCommand
                    Dim dr As SqlClient.SqlDataReader
                    Dim ls_SQL_OriginalAmount As String
                    ' The old cost is read as ELCost*ELUnits straight from the database, so this
                    ' must run before the row is updated or deleted.
                    ls_SQL_OriginalAmount = "SELECT ELBillable,(ELCost*ELUnits) AS OrginalAmount,ELChgAmt FROM ExpenseLog WHERE "
                    If _databaseType = DataBaseType.MSAccess Then
                        ls_SQL_OriginalAmount = ls_SQL_OriginalAmount + "ELID={guid {" & ff_GuidText(_ELID) & "}};"
                    ElseIf _databaseType = DataBaseType.SQL Then
                        ls_SQL_OriginalAmount = ls_SQL_OriginalAmount & "ELID=@ELID;"
                    End If
                    cmd = New SqlClient.SqlCommand(ls_SQL_OriginalAmount, _Connection)
                    cmd.Parameters.AddWithValue("@ELID", "{" & _ELID & "}")
                    dr = cmd.ExecuteReader
                    Try
                        While dr.Read
                            ' Any nonzero stored ELBillable counts as billable here.
                            lb_OldELBillable = dr(0)
                            lc_OldAmountInDB = FormatCurrency(CDbl(dr(1)), DecimalPlaces)
                            If Not IsDBNull(dr(2)) Then
                                lc_OldChgAmtInDB = CDbl(dr(2))
                            Else
                                ' A null stored charge falls back to the old cost amount.
                                lc_OldChgAmtInDB = lc_OldAmountInDB
                            End If
                        End While
                    Finally
                        cmd.Dispose()
                        dr.Close()
                    End Try

                    ' The stored billable flag decides which totals lose the old amounts. An old
                    ' billable row with cost 50 and charge 60 takes 50 off the reimbursable total,
                    ' expense total and project cost, and 60 off the billed and billable totals.
                    Select Case lb_OldELBillable
                        Case True
                            '   if editing an old expense entry which was billable make calculation and update total
                            ls_NonReimbEXPTotal = ls_NonReimbEXPTotal
                            ls_ReimbEXPTotal = CDbl(ls_ReimbEXPTotal) - lc_OldAmountInDB
                            '-- THis value has markup added to it and billed to the client. 
                            ls_ExpTotal = CDbl(ls_ExpTotal) - lc_OldAmountInDB
                            ls_ProjCost = CDbl(ls_ProjCost) - lc_OldAmountInDB
                            ls_ExpBilledTotal = CDbl(ls_ExpBilledTotal) - lc_OldChgAmtInDB
                            ls_TotalBill = CDbl(ls_TotalBill) - lc_OldChgAmtInDB
                        Case False
                            '   if editing an old expense entry which was not billable make calculation and update total
                            ls_NonReimbEXPTotal = CDbl(ls_NonReimbEXPTotal) - lc_OldAmountInDB
                            ls_ReimbEXPTotal = ls_ReimbEXPTotal
                            ls_ExpTotal = CDbl(ls_ExpTotal) - lc_OldAmountInDB
                            ls_ProjCost = CDbl(ls_ProjCost) - lc_OldAmountInDB
                            ls_ExpBilledTotal = ls_ExpBilledTotal
                            ls_TotalBill = ls_TotalBill
                    End Select
                End If
                ' A delete skips this step, so the totals are only reduced by the stored amounts.
                ' For an edit from billable 50 and 60 to billable 40 and 48, the net changes are
                ' -10 and -12.
                If Not lb_Delete Then
                    Select Case lb_ELBillable
                        Case True
                            '   if the expense entry is billable than tot reimb cost will increase
                            ' the billeable amount will increase
                            ls_NonReimbEXPTotal = ls_NonReimbEXPTotal
                            ls_ReimbEXPTotal = CDbl(ls_ReimbEXPTotal) + lf_CurCost
                            ls_ExpTotal = CDbl(ls_ExpTotal) + lf_CurCost
                            ls_ProjCost = CDbl(ls_ProjCost) + lf_CurCost
                            ls_ExpBilledTotal = CDbl(ls_ExpBilledTotal) + ldec_CurChgAmt
                            ls_TotalBill = CDbl(ls_TotalBill) + ldec_CurChgAmt
                        Case False
                            '   if the expense entry is not billable than not reimb cost will increase
                            ls_NonReimbEXPTotal = CDbl(ls_NonReimbEXPTotal) + lf_CurCost
                            ls_ReimbEXPTotal = ls_ReimbEXPTotal
                            ls_ExpTotal = CDbl(ls_ExpTotal) + lf_CurCost
                            ls_ProjCost = CDbl(ls_ProjCost) + lf_CurCost
                            ls_ExpBilledTotal = ls_ExpBilledTotal
                            ls_TotalBill = ls_TotalBill
                    End Select
                End If
                ' Single quotes in the id are doubled for the DataTable filter expression.
                ldr_Projects = lds_Exp.Tables("Proj").Select("ProjectID = '" & Replace(_ProjectID, "'", "''") & "'")
                If ldr_Projects.Length > 0 Then
                    ldr_Projects(0).BeginEdit()
                    ldr_Projects(0)("calc_TotNonReimbExpCost") = ls_NonReimbEXPTotal
                    ldr_Projects(0)("calc_TotReimbExpCost") = ls_ReimbEXPTotal
                    ldr_Projects(0)("calc_TotalExpCostAmt") = ls_ExpTotal
                    ldr_Projects(0)("ProjectCost") = ls_ProjCost
                    ldr_Projects(0)("calc_TotalExpBillAmt") = ls_ExpBilledTotal
                    ldr_Projects(0)("calc_TotalAmtBillable") = ls_TotalBill
                    ldr_Projects(0).EndEdit()
                    ' Update errors are swallowed, as are errors anywhere above, so a failed
                    ' totals write never stops the calling save or delete.
                    Try
                        vmyDA_Proj.Update(lds_Exp.Tables("Proj"))
                    Catch
                    End Try
                End If
            Catch ex As Exception
            Finally
                ldr_Projects = Nothing
            End Try

        End Sub

        ''' <summary>
        ''' Returns True when the entry must not be recorded: the project prevents entries, or its
        ''' contract amount would be exceeded while StopatLimit is set. Otherwise it returns False,
        ''' and in one case it first forces the entry billable and extra. An error sets ErrorMessage
        ''' and gives False.
        ''' </summary>
        Private Function LockAtContractAmount() As Boolean

            ' JF003, add an extra option to make evaluate Billable + markup + tax + units * Cost
            ' function created to check if we have to post the entry into the ExpenseLog
            'In case the project is locked at a contract amount  we don't need a ExpenseLog entry
            ' old name CalcExpenseAmounts()
            'in the project table is a field ExpPartOfContractAmt stored
            'this value determines that the expensentry is calculated into the projectCost
            'if this value is true then the SumOfExpTotal will be caluclated in the Project Cost
            'if this value is false these expenses will not be count in the Project Cost
            Dim lsng_spent, lsng_Budget As Double
            Try
                Dim lsng_LaborTotalAmt As Double
                If Not IsDBNull(_ProjectTable.Rows(0).Item("calc_TotalLaborBillAmtWOExtra")) Then
                    lsng_LaborTotalAmt = _ProjectTable.Rows(0).Item("calc_TotalLaborBillAmtWOExtra")
                Else
                    lsng_LaborTotalAmt = 0
                End If
                Dim lsng_NonReimbEXPTotal As Double
                If Not IsDBNull(_ProjectTable.Rows(0).Item("calc_TotNonReimbExpCost")) Then
                    lsng_NonReimbEXPTotal = _ProjectTable.Rows(0).Item("calc_TotNonReimbExpCost")
                Else
                    lsng_NonReimbEXPTotal = 0
                End If
                Dim lsng_ContractAmount As Double
                If Not IsDBNull(_ProjectTable.Rows(0).Item("ProjectConAmt")) Then
                    lsng_ContractAmount = _ProjectTable.Rows(0).Item("ProjectConAmt")
                Else
                    lsng_ContractAmount = 0
                End If
                Dim lsng_ReimbEXPTotal As Double
                If Not IsDBNull(_ProjectTable.Rows(0).Item("calc_TotReimbExpCost")) Then
                    lsng_ReimbEXPTotal = _ProjectTable.Rows(0).Item("calc_TotReimbExpCost")
                Else
                    lsng_ReimbEXPTotal = 0
                End If

                ' PreventEL is tested here too, so both save paths stop on it; this case returns
                ' True before the contract logic runs.
                If _ProjectTable.Rows(0).Item("PreventEL") = -1 Then
                    _ReturnMessage = "You cannot record entries, because Prevent TE/EL rule is set ON for the selected project."
                    Return True
                End If


                ' A contract amount of 0 means no limit, and the function falls through to False.
                If Not lsng_ContractAmount = 0 Then
                    ' calculate how much has already been spent on the current contract...
                    ' returns spent as a parameter -- and returns budget as a parameter
                    'PRB0040206
                    gp_ContractAmountSpent(_ProjectTable.Rows(0).Item("ProjectID"), _EvaluateTEBillableOnly, _ProjectTable.Rows(0).Item("ExpPartofContract"), lsng_spent, lsng_Budget, _Connection)
                    '--Cost is to be added in the deducted amount here and should not effect the sp to retrieve the amount spent
                    lsng_spent = lsng_spent + ff_ContractAmountSpentByCurrentEntry(_ProjectTable.Rows(0).Item("ExpPartofContract")) - fp_OriginalAmount(_ProjectTable.Rows(0).Item("ProjectID"), _ProjectTable.Rows(0).Item("ExpPartofContract"), _ELID)
                    ' Spent is the stored total plus this entry's share minus the share its saved
                    ' row already counted, so an edit is not counted twice. With contract 1000,
                    ' stored spent 950, a new share of 90 and a saved share of 30, spent becomes
                    ' 1010, which is over the contract.
                    If (lsng_ContractAmount < lsng_spent) Then
                        ' Any nonzero StopatLimit blocks an over-budget entry.
                        If _ProjectTable.Rows(0).Item("StopatLimit") <> 0 Then
                            ' if the only difference is that their hide val is smaller than budget but spent is larger than
                            ' contract amount , then will display error message when user was trying to save the entry.

                            _ReturnMessage = "Settings for this project prevent entries when over-budget."

                            Return True
                        ElseIf ((_ProjectTable.Rows(0).Item("StopatLimit") = 0) And (_ProjectTable.Rows(0).Item("SkipELEVal") = 0)) Then
                            ' JF004
                            ' when it reach here should fix the billable value
                            If _ProjectTable.Rows(0).Item("ExpPartofContract") = 0 Then
                                ' With StopatLimit and SkipELEVal both 0 the entry is allowed;
                                ' when expenses are outside the contract it is also made billable
                                ' and marked extra (-1).
                                If _ELBillable = 0 Then
                                    _ELBillable = True
                                End If
                                If _ELBillable = True Then
                                    _ELXtra = True
                                End If
                            End If
                            Return False
                        Else
                            If ((_ProjectTable.Rows(0).Item("StopatLimit") = 0) And (_ProjectTable.Rows(0).Item("SkipELEVal") <> 0)) Then
                                Return False
                            End If

                        End If
                    End If

                End If

            Catch ex As Exception
                ' An error records its message and the function returns False, so a faulty project
                ' row does not block saving.
                _ErrorMessage = ex.Message
            Finally

            End Try

        End Function

        ' JF003 begin
        Public Function fp_OriginalAmount(ByVal ls_ProjectID As String, ByVal lb_ExpPartOfContractAmt As Boolean, _
                                       ByVal ls_CurELID As String) As Double
            ' function to get amount expense entry cost amount if any 
            fp_OriginalAmount = 0

            ' Returns the contract share of the saved row with this ELID, using the same four
            ' rules as ff_ContractAmountSpentByCurrentEntry, so LockAtContractAmount can swap the
            ' old share for the new one. The result starts at 0 and stays 0 when a query yields
            ' empty text.
            Dim ls_SQLExp, ls_AmountSpent As String
            ls_ProjectID = Replace(ls_ProjectID, "'", "''")
            ls_CurELID = Replace(ls_CurELID, "'", "''")
            Dim ls_CurELIDJet As String = ff_GuidText(ls_CurELID)
            ' Expenses outside the contract count cost times units for non-extra rows, and only
            ' billable rows when EvaluateTEBillableOnly is set.
            If lb_ExpPartOfContractAmt = False Then
                If _EvaluateTEBillableOnly = False Then
                    ls_SQLExp = "SELECT SUM(ELCost*ELUnits) as Amount"
                    ls_SQLExp = ls_SQLExp & " From ExpenseLog"
                    ls_SQLExp = ls_SQLExp & " Where ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                    If gs_DataProvider = "JET" Then
                        ls_SQLExp = ls_SQLExp & " AND ELID={guid {" & ls_CurELIDJet & "}};"
                    Else
                        ls_SQLExp = ls_SQLExp & " AND ELID='{" & ls_CurELID & "}';"
                    End If
                    ls_AmountSpent = gf_ExecuteQueryScalar(ls_SQLExp, _Connection)
                    If ls_AmountSpent <> "" Then
                        fp_OriginalAmount = CDbl(ls_AmountSpent)
                    End If
                Else
                    ' JF003  find the Sum (cost * units) from the Exp log where billable =true
                    ls_SQLExp = "SELECT SUM(ELCost*ELUnits) as Amount"
                    ls_SQLExp = ls_SQLExp & " From ExpenseLog"
                    ls_SQLExp = ls_SQLExp & " Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                    If gs_DataProvider = "JET" Then
                        ls_SQLExp = ls_SQLExp & " AND ELID={guid {" & ls_CurELIDJet & "}};"
                    Else
                        ls_SQLExp = ls_SQLExp & " AND ELID='{" & ls_CurELID & "}';"
                    End If
                    ls_AmountSpent = gf_ExecuteQueryScalar(ls_SQLExp, _Connection)
                    If ls_AmountSpent <> "" Then
                        fp_OriginalAmount = CDbl(ls_AmountSpent)
                    End If
                End If

            Else
                ' Expenses inside the contract count non-billable rows at cost times units, plus
                ' billable non-extra rows at cost plus markup plus tax.
                If _EvaluateTEBillableOnly = False Then
                    ls_SQLExp = "SELECT SUM(ELCost*ELUnits)  as Amount"
                    ls_SQLExp = ls_SQLExp & " From ExpenseLog"
                    ls_SQLExp = ls_SQLExp & " Where ELBillable=0 AND ProjectID='" & ls_ProjectID & "'"
                    If gs_DataProvider = "JET" Then
                        ls_SQLExp = ls_SQLExp & " AND ELID={guid {" & ls_CurELIDJet & "}}"
                    Else
                        ls_SQLExp = ls_SQLExp & " AND ELID='{" & ls_CurELID & "}'"
                    End If
                    ls_AmountSpent = gf_ExecuteQueryScalar(ls_SQLExp, _Connection)
                    If ls_AmountSpent <> "" Then
                        fp_OriginalAmount = CDbl(ls_AmountSpent)
                    End If
                    ' Only one of the two sums can be nonzero for a single row, because one
                    ' requires ELBillable 0 and the other -1, so adding them keeps whichever
                    ' applies.
                    ls_SQLExp = "SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                    ls_SQLExp = ls_SQLExp & " From ExpenseLog"
                    ls_SQLExp = ls_SQLExp & " Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                    If gs_DataProvider = "JET" Then
                        ls_SQLExp = ls_SQLExp & " AND ELID={guid {" & ls_CurELIDJet & "}};"
                    Else
                        ls_SQLExp = ls_SQLExp & " AND ELID='{" & ls_CurELID & "}';"
                    End If
                    ls_AmountSpent = gf_ExecuteQueryScalar(ls_SQLExp, _Connection)
                    If ls_AmountSpent <> "" Then
                        fp_OriginalAmount = fp_OriginalAmount + CDbl(ls_AmountSpent)
                    End If
                Else
                    ' JF003  find the Sum (cost + markup + tax)* units from the Exp log where billable =true
                    ls_SQLExp = "SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                    ls_SQLExp = ls_SQLExp & " From ExpenseLog Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'"
                    If gs_DataProvider = "JET" Then
                        ls_SQLExp = ls_SQLExp & " AND ELID={guid {" & ls_CurELIDJet & "}};"
                    Else
                        ls_SQLExp = ls_SQLExp & " AND ELID='{" & ls_CurELID & "}';"
                    End If
                    ls_AmountSpent = gf_ExecuteQueryScalar(ls_SQLExp, _Connection)
                    If ls_AmountSpent <> "" Then
                        fp_OriginalAmount = CDbl(ls_AmountSpent)
                    End If
                End If
            End If
        End Function
        ' JF003 end 
        Private Function ff_GuidText(ByVal ls_ID As String) As String
            ' Normalises the text to the plain 36-character GUID form without braces; text that
            ' does not parse gives Guid.Empty's text instead of throwing.
            Dim lg_ID As Guid
            If Not Guid.TryParse(ls_ID, lg_ID) Then lg_ID = Guid.Empty
            Return lg_ID.ToString
        End Function
        ' JF004 begin 
        Private Function ff_ContractAmountSpentByCurrentEntry(ByVal lb_ExpPartOfContractAmt As Boolean) As Double
            ' function to get amount expense entry cost amount if any 
            ff_ContractAmountSpentByCurrentEntry = 0

            ' Computes this entry's contract share from the in-memory fields, using the same rules
            ' as the stored-row queries in fp_OriginalAmount; billable here means -1 and ELXtra 0
            ' means not extra. Returns 0 when no rule matches.
            If lb_ExpPartOfContractAmt = False Then
                If _EvaluateTEBillableOnly = False Then
                    If _ELXtra = 0 Then
                        ff_ContractAmountSpentByCurrentEntry = _ELCost * _ELUnits
                    End If
                Else
                    ' JF003  find the Sum (cost * units) from the Exp log where billable =true
                    If _ELBillable = True And _ELXtra = 0 Then
                        ff_ContractAmountSpentByCurrentEntry = _ELCost * _ELUnits
                    End If
                End If
            Else
                If _EvaluateTEBillableOnly = False Then
                    If _ELBillable = 0 Then
                        ff_ContractAmountSpentByCurrentEntry = _ELCost * _ELUnits
                    Else
                        If _ELBillable = True And _ELXtra = 0 Then
                            ' Marked-up, taxed amount: cost 10, units 2, markup 20 and taxes 5, 0
                            ' and 0 give 20 + 4 + 24 × 0.05 = 25.2.
                            ff_ContractAmountSpentByCurrentEntry = _ELCost * _ELUnits + _
                                (_ELCost * _ELUnits * (_ELMarkup / 100)) + _
                                ((_ELCost * _ELUnits) + (_ELCost * _ELUnits * (_ELMarkup / 100))) * ((_ELTax1 + _ELTax2 + _ELTax3) / 100)
                        End If
                    End If
                Else
                    ' JF003  find the Sum (cost + markup + tax)* units from the Exp log where billable =true
                    If _ELBillable = True And _ELXtra = 0 Then
                        ff_ContractAmountSpentByCurrentEntry = _ELCost * _ELUnits + _
                               (_ELCost * _ELUnits * (_ELMarkup / 100)) + _
                               ((_ELCost * _ELUnits) + (_ELCost * _ELUnits * (_ELMarkup / 100))) * ((_ELTax1 + _ELTax2 + _ELTax3) / 100)
                    End If
                End If
            End If
        End Function
        ' JF004 end 
    End Class
End Namespace
