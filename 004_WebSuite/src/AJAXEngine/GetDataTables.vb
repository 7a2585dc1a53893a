' Builds the SQL for the drop-down lists used by the time card, expense, purchase order and
' project screens, in either the Access or the SQL Server dialect, and returns each list as a
' DataTable. Callers set the connection and the control properties (project, user, employee,
' control switches, filters), then call GetDataTable. GetDataTable stores the status, calling page
' and argument in fields and hands off to one private builder per list. Each builder writes its
' text into the shared _ssql field and narrows it by employee control, project control, the
' project budget or the user's saved filters. It then passes the text to gf_GetDataTable, which
' fills at most MaximumRecords rows.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports WebSuite.BQENUMS
Namespace AJAXEngine
''' <summary>
''' One instance carries one set of settings. GetDataTable and the builders overwrite _Status,
''' _CallingPage, _Arguments, _ssql and _FilterList on every call, so the properties a list depends
''' on have to be set before each GetDataTable call.
''' </summary>
Public Class GetDataTables


    ''' <summary>
    ''' Every scalar lookup and the adapter in gf_GetDataTable use this connection. It comes from
    ''' either constructor or the Connection property, and no method here opens or closes it
    ''' directly.
    ''' </summary>
    Private _Connection As OleDb.OleDbConnection = Nothing
    ''' <summary>
    ''' Names the project whose ProjectControl rows and budget narrow the lists; when it is empty,
    ''' those lookups are skipped. On the ProjectControl calling page several builders compare this
    ''' value with EmployeeControl.EmployeeID rather than with a project column.
    ''' </summary>
    Private _CurrentProjectID As String = String.Empty
    ''' <summary>
    ''' The logged-in user's ID. It is matched against EmployeeControl.EmployeeID and
    ''' Employee.EmpManager, and it is passed to gf_GetSettings so that user's saved filter lists
    ''' are read.
    ''' </summary>
    Private _CurrentUserLoggedIn As String = String.Empty
    ''' <summary>
    ''' Same text as the ' |. ' literal the queries place between the parts of each ID column. The
    ''' account list is the one exception and uses ' . '. Splitting an ID on this text gives its
    ''' parts in the order they are written in the SELECT.
    ''' </summary>
    Private _DelimiterCharacter As String = " |. "
    ''' <summary>
    ''' Only read while GetAllEmployeeData is False. When True, it limits the employee and vendor
    ''' lists to the user plus the people whose EmpManager is the user.
    ''' </summary>
    Private _EmployeeManagerSecurity As Boolean = False

    ''' <summary>
    ''' Employee detail values kept for callers through the properties of the same names.
    ''' </summary>
    Private _Classification As String = ""
    Private _BillRate As Double = 0
    Private _CostRate As Double = 0
    Private _Memo As String = ""
    Private _EmployeeTitle As String = ""
    Private _EFSAmount As Double = 0


    ' Expense Purchase Order 
    Private _ExpPurchaseTaxRate As Double = 0
    ''' <summary>
    ''' Purchase-order tax, markup, billing and account values, held for callers through their
    ''' properties.
    ''' </summary>
    Private _Tax1 As Double = 0
    Private _Tax2 As Double = 0
    Private _Tax3 As Double = 0
    Private _MarkUp As Double = 0
    Private _Reimbursable As Integer = 0
    Private _Billable As Integer = 0
    Private _IncomeAccountID As String = ""
    Private _ExpenseAccountID As String = ""

    ' Multicurrency
    Private _CurrencyID As String = ""
    ''' <summary>
    ''' Kept as text, so whatever format the caller stores is handed back unchanged, with no numeric
    ''' parsing.
    ''' </summary>
    Private _CurrentMultiplier As String = ""
    Private _CurrencySymbol As String = ""
    ''' <summary>
    ''' Inserted into the project queries straight after SELECT and aliased ID, with no quoting.
    ''' GenerateQueryForProject therefore needs ProjectFieldNames set first; an empty value leaves
    ''' an empty select list.
    ''' </summary>
    Private _FieldNames As String = String.Empty
    ''' <summary>
    ''' Holds the last list read from gf_GetSettings. Every builder shares it, so it keeps an
    ''' earlier call's value until the next filter lookup replaces it.
    ''' </summary>
    Private _FilterList As String = String.Empty
    ''' <summary>
    ''' Master switch for the per-user saved filters (EMP_FILTERS, PROJ_FILTERS, EXPENSE_FILTERS,
    ''' ACTIVITY_FILTERS). When it is False, no setting is read and no IN(...) clause is added.
    ''' </summary>
    Private _FiltersONOFF As Boolean = False 'Filter by Criteria 
    ''' <summary>
    ''' Chooses which half of GetEmpVenData runs. False applies manager security; True applies
    ''' project control, the budget restriction and saved filters instead. The two sets are never
    ''' combined in one query.
    ''' </summary>
    Private _GetAllEmployeeData As Boolean = False
    ''' <summary>
    ''' Row cap passed to Fill as maxRecords. Rows after the first 1000 of the sorted result are not
    ''' loaded.
    ''' </summary>
    Private _MaximumRecords As Integer = 1000

    ''' <summary>
    ''' When True, ProjectControl rows for the current project can replace or narrow the employee,
    ''' project, activity, expense and item lists. A project with no matching rows keeps the full
    ''' list.
    ''' </summary>
    Private _ProjectControl As Boolean = False
    ''' <summary>
    ''' Only consulted while employee control is in force (SkipEmployeeControl False) together with
    ''' ProjectControl. In that case activities and expenses become the intersection of the user's
    ''' EmployeeControl rows and the project's ProjectControl rows.
    ''' </summary>
    Private _ProjectControlOnEmployeeControl As Boolean = False
    ''' <summary>
    ''' Defaults to True, so EmployeeControl is ignored unless a caller clears it. False limits
    ''' activities, expenses and items to the logged-in user's EmployeeControl rows, and adds the
    ''' EmployeeControl join to the view-all project query.
    ''' </summary>
    Private _SkipEmployeeControl As Boolean = True
    ''' <summary>
    ''' Status scope for the project queries. Every GetDataTable call overwrites it from its Status
    ''' argument.
    ''' </summary>
    Private _Status As BQWS_Status = BQWS_Status.Active
    ''' <summary>
    ''' Selects the SQL dialect. Access text uses &amp;, IIf and iif(isnull()); SQL Server text uses
    ''' +, CASE, ISNULL and CAST. The default is MSAccess unless the second constructor or the
    ''' DataBaseType property changes it.
    ''' </summary>
    Private _DataBaseType As BQENUMS.BQWS_DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess
    ''' <summary>
    ''' Working SQL shared by all builders. Each builder starts with a plain assignment and then
    ''' appends clauses, so the order of the appends decides where each AND lands in the final text.
    ''' </summary>
    Private _ssql As String = String.Empty
    Private _BudgetID As String = String.Empty
    ''' <summary>
    ''' Employee used for the project-control UNION in GetProjects and GetControlProject, and for
    ''' the EmployeeControl count in GetControlProject. An empty value turns both off.
    ''' </summary>
    Private _CurrentEmployeeID As String = String.Empty
    ''' <summary>
    ''' Raw SQL appended right after the Employee WHERE condition, before any other clause. It must
    ''' therefore read as a continuation of that condition.
    ''' </summary>
    Private _EmpFilter As String = String.Empty


    ''' <summary>
    ''' Holds the calling page as numeric text. GetDataTable writes it from the enum, and the
    ''' CallingPage property converts it back.
    ''' </summary>
    Public _CallingPage As String = String.Empty
    ''' <summary>
    ''' only true in projects.aspx where the project manager will be able to view all projects
    ''' </summary>
    ''' <remarks></remarks>
    Public _View_all_proj As String = "True"
    ''' <summary>
    ''' Set from GetDataTable's pArgument. 'ByProjectName' makes GetProjects put the project name
    ''' before the project ID in the ID column; any other value keeps the ID first.
    ''' </summary>
    Public _Arguments As String = ""

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="Connection"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Connection As OleDbConnection)
        ' This constructor leaves the dialect at its MSAccess default. SQL Server text needs the
        ' second constructor or the DataBaseType property.
        _Connection = Connection
    End Sub
    ''' <summary>
    ''' Sets the connection and the dialect together, so the first query built already uses the
    ''' right syntax.
    ''' </summary>
    Public Sub New(ByVal Connection As OleDbConnection, ByVal DataBaseType As BQENUMS.BQWS_DataBaseType)
        _Connection = Connection
        _DataBaseType = DataBaseType
    End Sub

    ''' <summary>
    ''' DataBase type MS Access / SQL
    ''' </summary>
    ''' <remarks></remarks>
    Public WriteOnly Property DataBaseType() As BQENUMS.BQWS_DataBaseType
        Set(value As BQENUMS.BQWS_DataBaseType)
            _DataBaseType = value
        End Set
    End Property
    ''' <summary>
    ''' Control based on the Project 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProjectControl() As Boolean
        Get
            Return _ProjectControl
        End Get
        Set(ByVal value As Boolean)
            _ProjectControl = value
        End Set
    End Property
    
    ''' <summary>
    ''' Skip Control Based on Employees.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SkipEmployeeControl() As Boolean
        Get
            Return _SkipEmployeeControl
        End Get
        Set(ByVal value As Boolean)
            _SkipEmployeeControl = value
        End Set
    End Property

    ''' <summary>
    ''' Project Control on Employee or Project?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ProjectControlOnEmployeeControl() As Boolean
        Get
            Return _ProjectControlOnEmployeeControl
        End Get
        Set(ByVal value As Boolean)
            _ProjectControlOnEmployeeControl = value
        End Set
    End Property
    ''' <summary>
    ''' Current Employee ID .
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property CurrentEmployeeID() As String
        Set(ByVal value As String)
            _CurrentEmployeeID = value
        End Set
    End Property

    ''' <summary>
    ''' GenerateQueryForProject compares this with the text "True". Any value that does not match
    ''' selects the query limited to projects whose EmployeeID is the logged-in user.
    ''' </summary>
    Public Property Allow_View_all_proj() As String
        Get
            Return _View_all_proj
        End Get
        Set(ByVal value As String)
            _View_all_proj = value
        End Set
    End Property


    ''' <summary>
    ''' The assigned text becomes the project select list, followed by AS ID. It must be set before
    ''' any project list is requested.
    ''' </summary>
    Public WriteOnly Property ProjectFieldNames() As String
        Set(ByVal value As String)
            _FieldNames = value
        End Set
    End Property


    ''' <summary>
    ''' Litaral Used for Separation in the drop down which will combo a table's 2 columns.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property DelimiterCharacter() As String
        Get
            ' Read-only, so clients split IDs on the same text that every query except the account
            ' list builds in.
            Return _DelimiterCharacter
        End Get
    End Property

    ''' <summary>
    ''' On / off switch for Filters.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property FiltersONOFF() As Boolean
        Get
            Return _FiltersONOFF
        End Get
        Set(ByVal value As Boolean)
            _FiltersONOFF = value
        End Set
    End Property

    ''' <summary>
    ''' Logged USER.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property CurrentUserLoggedIn() As String
        Set(ByVal value As String)
            _CurrentUserLoggedIn = value
        End Set
    End Property

    ''' <summary>
    ''' Current Project ID.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property CurrentProjectID() As String
        Set(ByVal value As String)
            _CurrentProjectID = value
        End Set
    End Property

    
    ''' <summary>
    ''' See the field. This flag decides whether manager security or project and budget control
    ''' shapes the employee and vendor lists.
    ''' </summary>
    Public Property GetAllEmployeeData() As Boolean
        Get
            Return _GetAllEmployeeData
        End Get
        Set(ByVal value As Boolean)
            _GetAllEmployeeData = value
        End Set
    End Property
    ''' <summary>
    ''' Connection.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property Connection() As OleDb.OleDbConnection
        Set(ByVal value As OleDb.OleDbConnection)
            ' Replaces the connection used by every later lookup and fill. It does not touch the
            ' dialect, which stays as set.
            _Connection = value
        End Set
    End Property

    ''' <summary>
    ''' Manage by Manager
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EmployeeManagerSecurity() As Boolean
        Get
            Return _EmployeeManagerSecurity
        End Get
        Set(ByVal value As Boolean)
            _EmployeeManagerSecurity = value
        End Set
    End Property

    ''' <summary>
    ''' Maximum Records to be displayed in the drop downs.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' - Set it to 1000 just to improve performance.
    ''' </remarks>
    Public Property MaximumRecords() As Integer
        Get
            Return _MaximumRecords
        End Get
        Set(ByVal value As Integer)
            ' Stored without checks. Fill treats a cap of 0 as no limit and returns every row. A
            ' negative value makes Fill throw, which gf_GetDataTable turns into a Nothing result.
            _MaximumRecords = value
        End Set
    End Property

    ''' <summary>
    ''' Current Employee based filter for the employee / vendor lists
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property EmpFilter() As String
        Set(ByVal value As String)
            _EmpFilter = value
        End Set
    End Property

    ''' <summary>
    ''' Along with the Table, Page will be passed, So as to prevent the Logic fault at the Timeandexpense.asxc, Project.Aspx.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Property CallingPage() As BQENUMS.BQWS_CallingPage
        Get
            ' CType converts the stored numeric text back to the enum. Before GetDataTable or the
            ' setter has run, the field is empty and that conversion cannot succeed.
            Return CType(_CallingPage, BQENUMS.BQWS_CallingPage)
        End Get
        Set(value As BQENUMS.BQWS_CallingPage)
            ' Assigning the enum to the string field stores its numeric value as text, which is
            ' the same form GetDataTable writes.
            _CallingPage = value
        End Set
    End Property

    ''' <summary>
    ''' The *Title* for Employee which will be returned from the GetEmployee Storeed Procedure during the Exec.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EmployeeTitle() As String
        Get
            Return _EmployeeTitle
        End Get
        Set(ByVal value As String)
            _EmployeeTitle = value
        End Set
    End Property

    ''' <summary>
    ''' The *Classification* for Employee which will be returned from the GetEmployee Storeed Procedure during the Exec.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Classification() As String
        Get
            Return _Classification
        End Get
        Set(ByVal value As String)
            _Classification = value
        End Set
    End Property

    ''' <summary>
    ''' The *BillRate* for Employee which will be returned from the GetEmployee Storeed Procedure during the Exec.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property BillRate() As Double
        Get
            Return _BillRate
        End Get
        Set(ByVal value As Double)
            _BillRate = value
        End Set
    End Property

    ''' <summary>
    ''' The *CostRate* for Employee which will be returned from the GetEmployee Storeed Procedure during the Exec.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CostRate() As Double
        Get
            Return _CostRate
        End Get
        Set(ByVal value As Double)
            _CostRate = value
        End Set
    End Property

    ''' <summary>
    ''' The *EFSAmount* for Employee which will be returned from the GetEmployee Storeed Procedure during the Exec.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EFSAmount() As Double
        Get
            Return _EFSAmount
        End Get
        Set(ByVal value As Double)
            _EFSAmount = value
        End Set
    End Property

    ''' <summary>
    ''' The *Memo* for Employee which will be returned from the GetEmployee Storeed Procedure during the Exec.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Memo() As String
        Get
            Return _Memo
        End Get
        Set(ByVal value As String)
            _Memo = value
        End Set
    End Property

    'Expense Purchase Order : Properties
    Public Property ExpPurchaseTaxRate() As Double
        Get
            Return _ExpPurchaseTaxRate
        End Get
        Set(ByVal value As Double)
            _ExpPurchaseTaxRate = value
        End Set
    End Property

    ''' <summary>
    ''' Tax1 to Tax3 hold purchase-order tax figures for callers; nothing in this class changes
    ''' them.
    ''' </summary>
    Public Property Tax1() As Double
        Get
            Return _Tax1
        End Get
        Set(ByVal value As Double)
            _Tax1 = value
        End Set
    End Property

    Public Property Tax2() As Double
        Get
            Return _Tax2
        End Get
        Set(ByVal value As Double)
            _Tax2 = value
        End Set
    End Property

    Public Property Tax3() As Double
        Get
            Return _Tax3
        End Get
        Set(ByVal value As Double)
            _Tax3 = value
        End Set
    End Property

    Public Property MarkUp() As Double
        Get
            Return _MarkUp
        End Get
        Set(ByVal value As Double)
            _MarkUp = value
        End Set
    End Property

    Public Property Reimbursable() As Integer
        Get
            Return _Reimbursable
        End Get
        Set(ByVal value As Integer)
            _Reimbursable = value
        End Set
    End Property

    Public Property Billable() As Integer
        Get
            Return _Billable
        End Get
        Set(ByVal value As Integer)
            _Billable = value
        End Set
    End Property

    Public Property IncomeAccountID() As String
        Get
            Return _IncomeAccountID
        End Get
        Set(ByVal value As String)
            _IncomeAccountID = value
        End Set
    End Property

    Public Property ExpenseAccountID() As String
        Get
            Return _ExpenseAccountID
        End Get
        Set(ByVal value As String)
            _ExpenseAccountID = value
        End Set
    End Property

    ''' <summary>
    ''' The currency fields hold values supplied by callers and are returned as given.
    ''' </summary>
    Public Property CurrencyID() As String
        Get
            Return _CurrencyID
        End Get
        Set(ByVal value As String)
            _CurrencyID = value
        End Set
    End Property

    Public Property CurrentMultiplier() As String
        Get
            Return _CurrentMultiplier
        End Get
        Set(ByVal value As String)
            _CurrentMultiplier = value
        End Set
    End Property

    Public Property CurrencySymbol() As String
        Get
            Return _CurrencySymbol
        End Get
        Set(ByVal value As String)
            _CurrencySymbol = value
        End Set
    End Property


    ''' <summary>
    ''' Doubles the single quotes so that a value can stand inside a quoted SQL literal.
    ''' </summary>
    Private Function SqlSafe(ByVal value As String) As String
        ' Nothing is passed through unchanged, so callers that concatenate the result get an empty
        ' piece in the SQL text.
        If value Is Nothing Then Return value
        ' Doubles each single quote so the value stays inside its quoted literal; for example P'1
        ' is sent as P''1. It is applied to the IDs and names placed between quotes, but not to
        ' _EmpFilter, _FieldNames or the saved filter lists.
        Return value.Replace("'", "''")
    End Function

    'TimeCardExpense Screen control Employee and Vendor
    Private Function GetEmpVenData(ByVal str_TableName As String, Optional ByVal pCallingPage As BQENUMS.BQWS_CallingPage = BQENUMS.BQWS_CallingPage.TimeCardPage) As DataTable
        ' Holds the ProjectControl count as text. It is only set in the GetAllEmployeeData branch
        ' and is compared with the string "0" there.
        Dim dataFilter As String = String.Empty
        ' The budget fields are filled only when a project is set; otherwise they stay empty and
        ' False, which switches the budget restriction off. The lookup runs before the branch
        ' choice, so it also happens on the manager-security path.
        Dim BudgetID As String = String.Empty
        ' Read with CBool from the project's Use_EmpfromBudgetOnly column, and only after a
        ' non-empty BudgetID was found.
        Dim UseEmpFromBudgetOnly As Boolean

        'If the calling page is the TimeCard page find the budget only the ProjectID is non blank
        If Not _CurrentProjectID = String.Empty Then
            'see if there is a budget
            BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
            'only look for Use_EmpFromBudgetOnly if there is a budget
            If BudgetID.Length <> 0 Then
                'see if Use_EmpFromBudgetOnly bit field is set (true) for the project
                UseEmpFromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_EmpfromBudgetOnly FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection))
            End If
        End If

        'Checked str_TableName is E OR V to take entries from Employee table
        If (str_TableName = "E") Then


            ' Access has no two-argument isnull, so iif(isnull(x),'',x) blanks a missing name.
            ' Without it, a null name would make the whole + concatenation null and the row would
            ' have no ID.
            If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then

                ' Active employees only, where IsSub <> -1. Example: EmployeeID E01 with first
                ' name F and last name L gives 'E01 |. F L'. A missing first name gives 'E01 |.
                ' L' with two spaces, because the ' ' separator is still added.
                _ssql = "SELECT EmployeeID + ' |. ' + iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "

            ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                ' SQL Server version of the same list. ISNULL(x,'') is needed because + yields
                ' NULL when any operand is NULL under the usual settings.
                _ssql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
            End If
        ElseIf (str_TableName = "V") Then
            ' Vendors are the Employee rows with IsSub = -1, so the vendor list is the exact
            ' opposite of the employee list.
            If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                _ssql = "SELECT EmployeeID + ' |. ' + iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) as ID FROM Employee WHERE ((Status = 'Active' AND IsSub = -1)) "
            ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                ' SQL Server vendor list, built the same way, with ISNULL guarding the name parts.
                _ssql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub = -1)) "

            End If
        ElseIf (str_TableName = "EV") Then

            ' No IsSub test, so both kinds appear. A third segment tags each row VEN or EMP, for
            ' example 'E01 |. F L |. EMP' and 'V07 |. F L |. VEN'.
            If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                _ssql = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active'))"
            ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                ' The SQL Server form tags rows with CASE in place of IIf; the rest of the list is
                ' the same.
                _ssql = "SELECT EmployeeID + ' |. ' + isnull(EmpFName,'') + ' ' + isnull(EmpLName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active'))"
            End If

        End If
        ' Appended before any security or control clause. Its condition therefore joins the Status
        ' and IsSub test with whatever connector the filter text begins with.
        If _EmpFilter <> "" Then 'Filters employee data based on the current employee 
            _ssql += _EmpFilter
        End If
        ' False runs the manager-security block; True runs the project control, budget and
        ' saved-filter block. With both GetAllEmployeeData and EmployeeManagerSecurity False, the
        ' base list is returned unchanged.
        If _GetAllEmployeeData = False Then
            ' Manager security is applied only when GetAllEmployeeData is False and this switch is
            ' on.
            If _EmployeeManagerSecurity = True Then
                ' Each list type gets its own pair of clauses, so the subquery repeats the
                ' matching IsSub test.
                If (str_TableName = "E") Then
                    'If you are a manager and an employee has you as manager then
                    '1. Display emp and show before time card or view team timecard
                    _ssql += " AND Employee.EmployeeID='" & SqlSafe(_CurrentUserLoggedIn) & "'"
                    ' AND binds before OR, so the WHERE reads (base test AND EmployeeID = user) OR
                    ' EmployeeID IN (people managed by user). The subquery repeats Active and
                    ' IsSub <> -1 because the OR branch skips the base test. Example: manager M
                    ' with reports E02 and E03 sees M, E02 and E03.
                    _ssql += " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (Status = 'Active' AND IsSub <> -1)))) "

                ElseIf (str_TableName = "V") Then
                    'If you are a manager and a vendor has you as manager then
                    '1. Display vendor and show before time card or view team timecard
                    _ssql += " AND Employee.EmployeeID='" & SqlSafe(_CurrentUserLoggedIn) & "'"
                    ' Vendor form: the user, if the user is a vendor, plus the active vendors
                    ' whose EmpManager is the user. The subquery's IsSub = -1 keeps employees out
                    ' of the OR branch.
                    _ssql += " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (Status = 'Active' AND IsSub = -1)))) "

                ElseIf (str_TableName = "EV") Then
                    'If you are a manager and employees & vendors have you as manager then
                    '1. Display employee & vendor and show before time card and view team timecard
                    '2. show only employees in "search for employee(EmployeeID)" dropdown in search page of time card and expense
                    _ssql += " AND Employee.EmployeeID='" & SqlSafe(_CurrentUserLoggedIn) & "'"
                    ' The EV subquery checks only Active, matching its base query, which mixes
                    ' both kinds. A manager therefore sees every managed employee and vendor.
                    _ssql += " OR (((Employee.EmployeeID) IN (SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (Status = 'Active')))) "

                End If

            End If

        Else


            ' Only a set project with ProjectControl switched on triggers the count of type-1
            ' ProjectControl rows. Otherwise dataFilter is zero and the budget and saved-filter
            ' paths stay open.
            If _CurrentProjectID <> String.Empty And _ProjectControl = True Then

                ' The count is used as text; "0" means the project does not control which
                ' employees may be picked.
                dataFilter = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "'", _Connection)
            Else
                ' The integer 0 is stored in the string as "0", which the later string comparisons
                ' rely on.
                dataFilter = 0
            End If


            ' Any nonzero count, for example "3", limits the list to the ControlIDs of those rows.
            ' In that case the budget and saved-filter steps below do not run.
            If dataFilter <> "0" Then

                _ssql += " AND EmployeeID IN("
                ' Keeps only employees named as type-1 controls for this project, on top of the
                ' base Status and IsSub test.
                _ssql += " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "'"


                _ssql += ") "
            ElseIf Not BudgetID.Length = 0 And UseEmpFromBudgetOnly Then
                ' Used only when no project control rows exist and the project has a budget with
                ' Use_EmpfromBudgetOnly set.
                Dim budgetFilter As String

                ' The time card page takes employees from BudgetActivity; every other page takes
                ' them from BudgetExpense. Both accept employees named directly and members of
                ' employee groups linked through EGID.
                If pCallingPage = BQENUMS.BQWS_CallingPage.TimeCardPage Then
                    budgetFilter = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID = '" & SqlSafe(BudgetID) & "'))" & _
                    " OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID = '" & SqlSafe(BudgetID) & "'))) "
                Else
                    ' Non-time-card pages use the expense budget. An employee listed only on
                    ' activity budget lines is therefore left out here.
                    budgetFilter = " AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID = '" & SqlSafe(BudgetID) & "'))" & _
                    " OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID = '" & SqlSafe(BudgetID) & "'))) "
                End If

                _ssql += budgetFilter
            End If


            ' EMP_FILTERS is applied only when there is no project control. It stacks on top of a
            ' budget restriction if one was added, so both must match.
            If dataFilter = "0" And _FiltersONOFF = True Then
                _FilterList = gf_GetSettings(_Connection, "EMP_FILTERS", "", True, _CurrentUserLoggedIn)
                ' An empty setting adds nothing. A non-empty one is placed as it is inside
                ' IN(...), so it must already be a list the database can read there.
                If _FilterList.Length <> 0 Then
                    _ssql += " AND (EmployeeID IN(" & _FilterList & ")) "
                End If
            End If
        End If

        ' Sorting by EmployeeID before the MaximumRecords cap keeps the same first rows on every
        ' call.
        If _ssql <> "" Then
            _ssql += " ORDER BY Employee.EmployeeID ASC "
        End If

        ' The 0 and 10 paging arguments are ignored because GetAllRows is True. The first
        ' MaximumRecords rows come back, or Nothing if the fill fails.
        GetEmpVenData = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

    End Function

    ''' <summary>
    ''' Generate the SQL which is being used in the Projects.Aspx Page 
    ''' </summary>
    ''' <remarks>
    ''' - Projects which have Active / Inactive Status
    ''' - Either Project Manager OR Employee Exists in the EmployeeControl Control for the Projects
    ''' </remarks>
    Public Function GenerateQueryForProject() As String
        ' Returns text without ORDER BY so callers can append more AND clauses and their own sort.
        ' Each row has a single column, the _FieldNames expression, named ID.
        Dim SQLText As String = String.Empty
        ' View-all path: every project in the status scope, limited by EmployeeControl only when
        ' employee control is on.
        If Allow_View_all_proj = "True" Then
            SQLText = "SELECT " & _FieldNames & " AS ID FROM PROJECT  "
            ' With employee control on, the inner join keeps only the projects listed for the user
            ' in EmployeeControl with ControlType 1.
            If _SkipEmployeeControl = False Then
                SQLText += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & SqlSafe(_CurrentUserLoggedIn) & "') EC "
                SQLText += "ON Project.ProjectID = EC.ControlID "
            End If

            ' Active lists every active project with no Prevent test. InActive and All also leave
            ' out projects where both PreventTEEL and PreventEL are -1. Example: a project with
            ' PreventTEEL -1 and PreventEL 0 still appears.
            If _Status = BQWS_Status.Active Then
                SQLText += " WHERE (ProjectStatus = 'Active')"
            ElseIf _Status = BQWS_Status.InActive Then
                SQLText += " WHERE (ProjectStatus = 'InActive') AND ((PreventTEEL <> -1) OR (PreventEL <> -1))"
            ElseIf _Status = BQWS_Status.All Then
                SQLText += " WHERE ((PreventTEEL <> -1) OR (PreventEL <> -1))"
            End If

            Return SQLText.ToString()
        Else
            ' Own-projects path. Unlike the view-all path, Active also applies the Prevent test,
            ' and every status is then limited to rows whose EmployeeID is the logged-in user.
            SQLText = "SELECT " & _FieldNames & " AS ID FROM PROJECT WHERE "
            If _Status = BQWS_Status.Active Then
                SQLText += " (ProjectStatus = 'Active')  AND ((PreventTEEL <> -1) OR (PreventEL <> -1))"
            ElseIf _Status = BQWS_Status.All Then
                SQLText += " ((PreventTEEL <> -1) OR (PreventEL <> -1))"
            ElseIf _Status = BQWS_Status.InActive Then
                SQLText += " (ProjectStatus = 'InActive') AND ((PreventTEEL <> -1) OR (PreventEL <> -1))"
            End If

            ' Added after the status clause, so the status conditions and the user test must all
            ' hold.
            SQLText += " AND ( EmployeeID ='" & SqlSafe(_CurrentUserLoggedIn) & "')"
            Return SQLText.ToString()
        End If
    End Function

    ''' <summary>
    ''' GetProjects
    ''' </summary>
    ''' <returns>
    ''' A Datatable
    ''' </returns>
    ''' <remarks>
    ''' ProjectControl . vS . SkipEmployeeControl 
    ''' 1) Project control = True  and SkipEmployeeControl = False ? It means that there is a permission for this project to be used, so fetch from the ProjectControl,
    ''' 2) Employee Control = True  and SkipEmployeeControl = True ? It means that there is a permission for this project NOT to be used, so only fetch Project which do not have any entry in the ProjectControl.
    ''' </remarks>
    Private Function GetProjects() As DataTable

        ' Base project query. It stays in place unless the project-control branch below replaces
        ' it entirely.
        _ssql = GenerateQueryForProject()



        ' SkipEmployeeControl True means employee control is off. Only then can project control
        ' against a single employee reshape the list.
        If _SkipEmployeeControl = True Then
            ' Needs ProjectControl on and a CurrentEmployeeID. Without either, the
            ' GenerateQueryForProject text is kept.
            If _ProjectControl = True AndAlso Not _CurrentEmployeeID = "" Then
                'Include the Project ID along the Project Name; the Time & Expense parameters decide which comes first in the drop down.
                If _Arguments = "ByProjectName" Then
                    ' ByProjectName puts the name first, for example 'Name1 |. P01'; the Else
                    ' branch gives 'P01 |. Name1'. The separate ProjectID and ProjectName columns
                    ' are returned as well.
                    _ssql = "SELECT Project.ProjectName + ' |. ' + Project.ProjectID as ID, Project.ProjectID, Project.ProjectName  FROM Project "
                Else
                    _ssql = "SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID, Project.ProjectID, Project.ProjectName  FROM Project "
                End If
                ' A LEFT JOIN, but the Is Not Null test below keeps only rows that do have a
                ' matching control row.
                _ssql += " LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "

                ' Unlike GenerateQueryForProject, these status clauses carry no Prevent test. All
                ' uses 1=1 so the AND that follows still parses.
                If _Status = BQWS_Status.Active Then
                    _ssql += "WHERE (ProjectStatus = 'Active') "
                ElseIf _Status = BQWS_Status.All Then
                    'No status condition, All projects are needed
                    _ssql += "WHERE (1=1) "
                ElseIf _Status = BQWS_Status.InActive Then
                    _ssql += "WHERE (ProjectStatus = 'InActive')  "
                End If

                ' First half of the UNION: projects where this employee is named as a type-1
                ' control.
                _ssql += " AND (((ProjectControl.ProjectID) Is Not Null) AND ((ProjectControl.ControlType)=1) AND ((ProjectControl.ControlID)='" & SqlSafe(_CurrentEmployeeID) & "')) "
                ' Show the list of Projects which does not have any control  whatsoever on both Employee, and Project.
                If _Arguments = "ByProjectName" Then
                    ' Second half of the UNION: projects with no type-1 ProjectControl row at all,
                    ' so unrestricted projects stay selectable. UNION also drops duplicate rows.
                    _ssql += " UNION SELECT Project.ProjectName + ' |. ' + Project.ProjectID as ID, Project.ProjectID, Project.ProjectName "
                Else
                    _ssql += " UNION SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID, Project.ProjectID, Project.ProjectName  "
                End If

                ' The derived table holds only type-1 controls. A null join result means the
                ' project has none.
                _ssql += " FROM Project LEFT JOIN (SELECT ProjectControl.ProjectID FROM ProjectControl WHERE ControlType=1) dProjectControl ON Project.ProjectID = dProjectControl.ProjectID "
                If _Status = BQWS_Status.Active Then
                    _ssql += " WHERE (ProjectStatus = 'Active')  "
                ElseIf _Status = BQWS_Status.All Then
                    'No status condition, All projects are needed
                    _ssql += " WHERE (1=1) "
                ElseIf _Status = BQWS_Status.InActive Then
                    _ssql += " WHERE (ProjectStatus = 'InActive') "
                End If

                'Checks whether there is an ENTRY in the ProjectControl TABLE for a PROJECT
                _ssql += "  AND  (((dProjectControl.ProjectID) Is  Null)) "

            End If
            ' Both filter branches append the same PROJ_FILTERS list. After the UNION, an appended
            ' AND extends the WHERE of the second SELECT only.
            If _ProjectControl = False And _FiltersONOFF = True Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                ' Strips one trailing comma; for example 'P01','P02', becomes 'P01','P02' so the
                ' IN list closes properly.
                If _FilterList.EndsWith(",") Then _FilterList = _FilterList.Substring(0, _FilterList.Length - 1)
                If _FilterList.Length <> 0 Then
                    _ssql += "AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            ElseIf _FiltersONOFF = True Then

                ' Same filter lookup when ProjectControl is on. Its leading space separates it
                ' from the preceding clause.
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then _FilterList = _FilterList.Substring(0, _FilterList.Length - 1)
                If _FilterList.Length <> 0 Then
                    _ssql += " AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            End If
        Else
            ' With employee control on, the base query already carries the EmployeeControl join,
            ' and saved filters can narrow it further.
            If _FiltersONOFF = True Then
                _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.EndsWith(",") Then _FilterList = _FilterList.Substring(0, _FilterList.Length - 1)
                If _FilterList.Length <> 0 Then
                    _ssql += " AND (Project.ProjectID IN(" & _FilterList & ")) "
                End If
            End If
        End If
        ' ORDER BY follows any UNION, so it sorts the combined rows by project ID before the row
        ' cap applies.
        If _ssql <> "" Then _ssql = _ssql & " ORDER BY Project.ProjectID ASC "

        ' Returns the first MaximumRecords projects, or Nothing if the query fails.
        GetProjects = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

    End Function


    ''' <summary>
    ''' Expense 
    ''' </summary>
    ''' <returns>
    ''' A Datatable.
    ''' </returns>
    ''' <remarks></remarks>
    Private Function GetExpenses(Optional ByVal pCallingPage As BQENUMS.BQWS_CallingPage = 100) As DataTable

        ' Count kept as text. It starts at "0" so the budget and filter steps stay reachable
        ' whenever no count is taken.
        Dim aProjectControlCount As String = String.Empty
        ' Becomes True only when the project has a budget and its Use_ECfromBudgetOnly column
        ' converts to True.
        Dim UseECfromBudgetOnly As Boolean
        Dim BudgetID As String = String.Empty


        Dim SQLText As String
        Dim dtExpenses As DataTable = Nothing
        ' Reset explicitly because the final branch compares it numerically with CDbl.
        aProjectControlCount = "0"

        ' All building and filling is inside Try, so any failure ends in the Finally block with a
        ' Nothing result.
        Try

            ' Employee-controlled path: expenses come from the user's ControlType 3
            ' EmployeeControl rows. No budget is read here, so BudgetID stays empty and only saved
            ' filters can follow.
            If _SkipEmployeeControl = False Then
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then

                    ' On the ProjectControl page, _CurrentProjectID is matched against
                    ' EmployeeControl.EmployeeID. Groups that contain those expenses are added
                    ' through UNION. The B/NB flag comes from the Expense row.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then 'Getting Data for Projectcontrol Page
                        _ssql = "SELECT  [Expense].[ExpID]& ' |. ' & [Expense].[ExpDescription] & ' |. ' & " & _
                                " (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                        ' Group rows look like 'G1 |. Expenses |. IsGroup', which lets a client
                        ' tell groups from single expenses.
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=3)) "

                    ElseIf _ProjectControl = True And _ProjectControlOnEmployeeControl = True Then

                        ' Combined control. When the project has type-3 rows, only expenses in
                        ' both the user's EmployeeControl and the project's ProjectControl are
                        ' listed, with the billable flag from EmployeeControl.
                        aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                        If aProjectControlCount <> "0" Then
                            _ssql = "SELECT [Expense].[ExpID] & ' |. ' & [Expense].[ExpDescription]& ' |. ' & " & _
                                              "(IIf([EmployeeControl].[Billable]=-1,'B','NB')) & ' |. '& [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                              "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID"

                            _ssql += " FROM (Expense "
                            _ssql += " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Expense.ExpID)"
                            ' The second join applies the project restriction, and the WHERE below
                            ' pins it to this project's type-3 rows.
                            _ssql += " INNER JOIN ProjectControl ON Expense.ExpID = ProjectControl.ControlID "
                            _ssql += " WHERE EmployeeControl.ControlType=3 AND EmployeeControl.EmployeeID='" & SqlSafe(_CurrentUserLoggedIn) & "'"
                            _ssql += " AND (isInActive = 0 OR isInActive IS NULL)"
                            _ssql += " AND (ProjectControl.Controltype=3 AND ProjectControl.ProjectID='" & SqlSafe(_CurrentProjectID.Trim) & "') "


                        Else
                            ' The project has no expense controls, so the user's EmployeeControl
                            ' list stands alone.
                            _ssql = "SELECT [Expense].[ExpID] & ' |. ' & [Expense].[ExpDescription]& ' |. ' & " & _
                                    "(IIf([EmployeeControl].[Billable]=-1,'B','NB')) & ' |. '& [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                    "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID"
                            _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                            _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "

                        End If

                    Else
                        ' Neither the ProjectControl page nor combined control: the user's
                        ' EmployeeControl expenses, with the billable flag from that control row.
                        _ssql = "SELECT [Expense].[ExpID] & ' |. ' & [Expense].[ExpDescription]& ' |. ' & " & _
                                "(IIf([EmployeeControl].[Billable]=-1,'B','NB')) & ' |. '& [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID"
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "

                    End If

                ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then

                    ' SQL Server versions of the same three cases. CAST to varchar is needed
                    ' because + with a number would try numeric addition and fail on the text
                    ' parts.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        ' Example ID: 'X01 |. Mileage |. B |. 0.5 |. 10 |. R' holds ID,
                        ' description, billable, cost, markup and reimbursable.
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + " & _
                                "(CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + " & _
                                "cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=3)) "

                    ElseIf _ProjectControl = True And _ProjectControlOnEmployeeControl = True Then

                        ' Same count as the Access branch; a nonzero result selects the
                        ' intersected list.
                        aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                        If aProjectControlCount <> "0" Then
                            _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + " & _
                                    "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + " & _
                                    "' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "

                            _ssql += " FROM (Expense "
                            _ssql += " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Expense.ExpID)"
                            _ssql += " INNER JOIN ProjectControl ON Expense.ExpID = ProjectControl.ControlID "
                            _ssql += " WHERE EmployeeControl.ControlType=3 AND EmployeeControl.EmployeeID='" & SqlSafe(_CurrentUserLoggedIn) & "'"
                            _ssql += " AND (isInActive = 0 OR isInActive IS NULL)"
                            _ssql += " AND (ProjectControl.Controltype=3 AND ProjectControl.ProjectID='" & SqlSafe(_CurrentProjectID.Trim) & "') "
                        Else
                            ' SQL Server form of the employee-only list used when the project has
                            ' no expense controls.
                            _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + " & _
                                    "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + " & _
                                    "' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                            _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                            _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "

                        End If

                    Else
                        ' SQL Server form of the plain employee-control list, with CAST turning
                        ' cost and markup into text.
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + " & _
                                "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + " & _
                                "' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "

                    End If
                End If
            Else
                'get the budgetID for the selected project, if one exists...only one active budget can be associated with a specific project
                If _CurrentProjectID <> String.Empty Then

                    ' Budget lookup, only for a set project and only on the path without employee
                    ' control.
                    BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    'only look for UseECfromBudgetOnly if there is a budget
                    If BudgetID.Length > 0 Then
                        'see if UseECfromBudgetOnly bit field is set (true) for the project
                        UseECfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ECfromBudgetOnly FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection))
                    End If

                End If


                ' Base list when employee control is off: every active expense, with ExpID as an
                ' extra first column. On the ProjectControl page, active expense groups from
                ' ExpenseGroup are added with an IsGroup tag.
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & " & _
                                "(IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null )" & _
                                "UNION SELECT XGID ,  XGID & ' |. ' & XGName  & ' |. ' & 'IsGroup' AS ID FROM ExpenseGroup WHERE IsInActive<> -1  "
                    Else
                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & " & _
                                "(IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) "
                    End If

                ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    ' The SQL Server ProjectControl-page form takes groups from
                    ' ExpenseGroupDetail, labelled 'Expenses', and has no inactive check on the
                    ' group side.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                    "+ (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                    "+ cast(ExpCost as varchar) + ' |. ' " & _
                                    "+ cast(ExpMarkUp as varchar)  + ' |. ' " & _
                                    "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL)" & _
                                " UNION SELECT DISTINCT ExpenseGroupDetail.XGID as ExpID,(ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail  "
                    Else
                        ' SQL Server form of the plain active-expense list used on every other
                        ' page.
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                "+ (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                "+ cast(ExpCost as varchar) + ' |. ' " & _
                                "+ cast(ExpMarkUp as varchar)  + ' |. ' " & _
                                "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) "
                    End If
                End If


                'If this is not being called from the ProjectControl page and a Projects has Control against an Employee / Expense / activity, then look up that control table and pull the records for the combo.
                aProjectControlCount = "0"
                ' Project-control override. A nonzero type-3 count replaces the base list with the
                ' project's controlled expenses.
                If _ProjectControl = True AndAlso Not _CurrentProjectID = String.Empty Then


                    aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)

                    If aProjectControlCount <> "0" Then
                        If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                            ' ProjectControl page: the controlled expenses with their own B/NB
                            ' flag, plus groups containing them, each tagged IsGroup.
                            If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                                'Included the Expense in the Project Parameters drop down list
                                _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & " & _
                                        "(IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + " & _
                                        "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"

                                _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=3)) "
                            Else
                                'Included the Expense in the Project Parameters drop down list
                                _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & " & _
                                    "(IIf([ProjectControl].[Billable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + " & _
                                    "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID "
                                ' Off the ProjectControl page, the billable flag comes from the
                                ' ProjectControl row, so one expense can be billable on one
                                ' project and not on another.
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql += " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null) "
                            End If
                        Else
                            If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                                ' SQL Server form of the ProjectControl-page list: the controlled
                                ' expenses plus the groups that contain them.
                                _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                             "+ (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                             "+ cast(ExpCost as varchar) + ' |. ' " & _
                                             "+ cast(ExpMarkUp as varchar)  + ' |. ' " & _
                                             "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"
                                _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) +  ' |. ' + 'Expenses' +  ' |. ' +  'IsGroup' AS ID"
                                _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=3)) "

                            Else
                                ' SQL Server form with the billable flag taken from
                                ' ProjectControl.
                                _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                               "+ (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                               "+ CAST(ExpCost as varchar) + ' |. ' " & _
                               "+ CAST(ExpMarkUp as varchar)  + ' |. ' " & _
                               "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql += " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null) "

                            End If
                        End If

                    End If

                End If

            End If

            'get the expenses from the BudgetExpense table...if UseECFromBudgetOnly bit field is set (true) for the project
            If CDbl(aProjectControlCount) = 0 And Not BudgetID.Length = 0 And UseECfromBudgetOnly Then

                ' Budget restriction, used only when no control rows were counted. It keeps
                ' expenses on the budget's BudgetExpense lines, either directly or through an
                ' expense group linked by XGID. The leading AND joins the last WHERE in the text.
                SQLText = "AND ((ExpID IN (SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID = '" & SqlSafe(BudgetID) & "')) OR " &
                    "(ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID " &
                    "WHERE BudgetExpense.BudgetID = '" & SqlSafe(BudgetID) & "'))) "
                _ssql += SQLText

            ElseIf CDbl(aProjectControlCount) = 0 And _FiltersONOFF = True Then
                ' Saved EXPENSE_FILTERS are read only when no control rows were counted and the
                ' budget restriction did not apply.
                _FilterList = gf_GetSettings(_Connection, "EXPENSE_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.Length <> 0 Then
                    _ssql += " AND (ExpID IN(" & _FilterList & ")) "
                End If
            End If
            If _ssql <> "" Then

                ' The ProjectControl page sorts by the combined ID, which exists in both UNION
                ' halves. Other pages sort by [Expense].[ExpID].
                If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then


                    _ssql = _ssql & " ORDER BY ID ASC ;"
                Else

                    _ssql = _ssql & " ORDER BY [Expense].[ExpID] ASC ;"
                End If

            End If

            ' Fills at most MaximumRecords rows. A failed fill leaves dtExpenses as Nothing.
            dtExpenses = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

        Catch ex As Exception

            ' Errors from the lookups, including a count that CDbl cannot convert, are handed to
            ' gp_ExceptionHandler.
            gp_ExceptionHandler(ex)

        Finally

            ' Finally sets the return value on every path: the filled table, or Nothing after an
            ' error.
            If Not dtExpenses Is Nothing Then
                GetExpenses = dtExpenses
            Else
                GetExpenses = Nothing
            End If


        End Try

    End Function



    ''' <summary>
    ''' GetActivities
    ''' </summary>
    ''' <returns>
    ''' A Datatable
    ''' </returns>
    ''' <remarks></remarks>
    Private Function GetActivities(Optional ByVal pCallingPage As BQENUMS.BQWS_CallingPage = 100) As DataTable
        ' Filled only on the path without employee control, and only for a set project.
        Dim BudgetID As String = String.Empty
        ' Becomes True only after a non-empty BudgetID was read. The flag alone therefore decides
        ' the budget restriction below.
        Dim UseACfromBudgetOnly As Boolean = False
        Dim aProjectControlCount As String = String.Empty

        ' Stays "0" unless a count is taken, which keeps the budget and filter steps reachable.
        ' There is no Try here, so lookup errors reach the caller.
        aProjectControlCount = "0"
        ' Same path order as GetExpenses, using ControlType 2 for activities. IDs end with
        ' AC_MinHours, for example 'A01 |. Design |. B |. 0.25'.
        If _SkipEmployeeControl = False Then
            If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                ' On the ProjectControl page under employee control, activities listed in
                ' EmployeeControl for the ID held in _CurrentProjectID are returned, plus groups
                ' containing them.
                If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                    'Getting Data For ProjectControlpage
                    'Include the Activity ID along the Activity Description
                    _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                            "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                    ' Group rows read 'G1 |. Service |. IsGroup', so a client can tell groups from
                    ' single activities.
                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID FROM ActivityGroupDetail"
                    _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                    _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=2)) "

                ElseIf _ProjectControl = True And _ProjectControlOnEmployeeControl = True Then
                    'getting data from Employeecontrol ProjectControlOnEmployeeControl
                    aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    If aProjectControlCount <> "0" Then
                        'Include the Activity ID along the Activity Description
                        _ssql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & " & _
                                    "(IIf(EmployeeControl.Billable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID "
                        ' The two joins keep only activities present in both the user's
                        ' EmployeeControl and the project's ProjectControl rows.
                        _ssql += " FROM (Activity INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID) "
                        _ssql += " INNER JOIN ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        _ssql += " WHERE ((EmployeeControl.EmployeeID='" & SqlSafe(_CurrentUserLoggedIn) & "') AND (EmployeeControl.ControlType=2)) "
                        _ssql += " AND (isInActive = 0 OR isInActive IS NULL) "
                        _ssql += " AND (ProjectControl.Controltype=2 AND ProjectControl.ProjectID='" & SqlSafe(_CurrentProjectID.Trim) & "') "

                    Else
                        'Include the Activity ID along the Activity Description
                        _ssql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & " & _
                                    "(IIf(EmployeeControl.Billable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID "
                        ' No project controls: the user's EmployeeControl activities, with the
                        ' billable flag from EmployeeControl.
                        _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"

                    End If

                Else
                    'Include the Activity ID along the Activity Description
                    _ssql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & " & _
                                "(IIf(EmployeeControl.Billable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID "
                    ' Default employee-control list, also used when combined control is off.
                    _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"

                End If

            Else
                ' Non-Access ProjectControl page form. It also returns ActivityID as a first
                ' column, and the group half supplies AGID there so both halves have two columns.
                If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                    'Getting Data For ProjectControlpage
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                            "(CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' " & _
                            "+  cast(AC_MinHours as varchar) AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                    _ssql += "UNION SELECT DISTINCT ActivityGroupDetail.AGID, (ActivityGroupDetail.AGID)  + ' |. ' + 'Service'  + ' |. ' + 'IsGroup' AS ID FROM ActivityGroupDetail"
                    _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                    _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=2)) "
                ElseIf _ProjectControl = True And _ProjectControlOnEmployeeControl = True Then
                    'getting data from Employeecontrol ProjectControlOnEmployeeControl
                    aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    If aProjectControlCount <> "0" Then
                        ' SQL Server intersected list. CAST turns AC_MinHours into text so +
                        ' concatenates instead of adding.
                        _ssql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + " & _
                                 "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                 "+  cast(AC_MinHours as varchar) AS ID "
                        _ssql += " FROM (Activity INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID) "
                        _ssql += " INNER JOIN ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        _ssql += " WHERE ((EmployeeControl.EmployeeID='" & SqlSafe(_CurrentUserLoggedIn) & "') AND (EmployeeControl.ControlType=2)) "

                        _ssql += " AND (isInActive = 0 OR isInActive IS NULL) "
                        _ssql += " AND (ProjectControl.Controltype=2 AND ProjectControl.ProjectID='" & SqlSafe(_CurrentProjectID.Trim) & "') "
                    Else
                        ' SQL Server employee-only list used when the project has no activity
                        ' controls.
                        _ssql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + " & _
                                 "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                 "+  cast(AC_MinHours as varchar) AS ID "
                        _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"

                    End If
                Else
                    ' SQL Server default employee-control list.
                    _ssql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + " & _
                                 "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                 "+  cast(AC_MinHours as varchar) AS ID "
                    _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"
                End If

            End If

        Else
            ' Budget lookup, only without employee control and only for a set project.
            If _CurrentProjectID <> String.Empty Then

                BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                'only look for UseACfromBudgetOnly if there is a budget
                If BudgetID.Length > 0 Then
                    'see if UseACfromBudgetOnly bit field is set (true) for the project
                    UseACfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ACfromBudgetOnly FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection))
                End If
            End If


            ' Base list without employee control: active activities with ActivityID first. On the
            ' ProjectControl page, active groups from ActivityGroup are added with their
            ' description and IsGroup.
            If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                    'Included the Activity ID along the Activity Description - Project Parameters - Activities
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                            "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity WHERE IsInActive<>-1 " & _
                            "UNION Select AGID ,  AGID & ' |. ' & AGDesc & ' |. ' & 'IsGroup' AS ID FROM ActivityGroup WHERE IsInActive<>-1"

                Else
                    'Included the Activity ID along the Activity Description - Project Parameters - Activities
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                            "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  WHERE IsInActive<>-1"

                End If
            Else

                ' SQL Server form of the same base list.
                If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' " & _
                        "+ (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity WHERE IsInActive<>-1 " & _
                        "UNION Select AGID ,  AGID  + ' |. ' + AGDesc + ' |. ' + 'IsGroup' AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                Else
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' " & _
                        "+ (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  WHERE IsInActive<>-1"
                End If
            End If
            aProjectControlCount = "0"
            ' Project-control override. A nonzero type-2 count replaces the base list with the
            ' project's controlled activities.
            If _CurrentProjectID <> String.Empty And _ProjectControl = True Then

                aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)

                If aProjectControlCount <> "0" Then
                    If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then

                        ' ProjectControl page: the controlled activities plus groups that contain
                        ' them.
                        If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                            'Included the Activity ID along the Activity Description - Project Parameters - Activities
                            _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                            "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"

                            _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                            _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                            _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=2))"

                        Else
                            'Included the Activity ID along the Activity Description - Project Parameters - Activities
                            _ssql = "SELECT  [Activity].[ActivityID]&' |. '& [Activity].[ActivityDescription] &' |. ' & " & _
                                "(IIf([ProjectControl].[Billable]= -1,'B','NB')) &' |. ' &  AC_MinHours AS ID "

                            ' Off the ProjectControl page, the B/NB flag comes from
                            ' ProjectControl, so billability can differ per project.
                            _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                            _ssql += " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null)"

                        End If

                    Else


                        ' SQL Server forms of the two project-controlled lists.
                        If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                            _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' " & _
                            "+ (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"

                            _ssql += "UNION SELECT DISTINCT ActivityGroupDetail.AGID, (ActivityGroupDetail.AGID) + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                            _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                            _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=2))"

                        Else
                            _ssql = "SELECT  [Activity].[ActivityID]+' |. '+[Activity].[ActivityDescription] +' |. ' " & _
                            "+ (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                            "+  cast(AC_MinHours as varchar) AS ID "
                            _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                            _ssql += " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null)"
                        End If
                    End If

                End If


            End If
        End If

        'get the activities from the BudgetActivity table... if UseACfromBudgetOnly bit field is set (true) for the project
        'for Activity combo, including groups
        If aProjectControlCount = "0" And Not BudgetID Is String.Empty And UseACfromBudgetOnly Then
            ' Budget restriction, only when no control rows were counted. It keeps activities on
            ' the budget's BudgetActivity lines, directly or through an activity group linked by
            ' AGID. The leading AND attaches to the last WHERE in the text.
            _ssql += " AND ((ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID = '" & SqlSafe(BudgetID) & "'))" & _
            " OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID = '" & SqlSafe(BudgetID) & "')))"

        ElseIf aProjectControlCount = "0" And _FiltersONOFF = True Then
            ' Saved ACTIVITY_FILTERS apply only when no control rows were counted and the budget
            ' restriction did not run.
            _FilterList = gf_GetSettings(_Connection, "ACTIVITY_FILTERS", "", True, _CurrentUserLoggedIn)
            If _FilterList.Length <> 0 Then
                _ssql += " AND (ActivityID IN(" & _FilterList & ")) "
            End If
        End If
        If _ssql <> "" Then
            ' The ProjectControl page sorts by the combined ID so groups and activities interleave
            ' by text. Other pages sort by Activity.ActivityID.
            If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                'Project Parameters > Activities tab is sorted by the combined ID
                _ssql = _ssql & " ORDER BY ID ASC "
            Else
                _ssql = _ssql & " ORDER BY Activity.ActivityID ASC "
            End If
        End If

        ' Returns the first MaximumRecords rows, or Nothing if the fill fails.
        GetActivities = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

    End Function

    ''' <summary>
    ''' Generate SQL for Account Table
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetIncomeExpenseAccount(Optional ByVal pCallingPage As BQENUMS.BQWS_CallingPage = 100) As DataTable
        ' Account list for the income and expense pickers. The ID joins the account ID, name and
        ' type name with ' . ', for example '4000 . Sales . Income'. AccountID and [Account Type]
        ' are also returned as separate columns.
        If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
            _ssql = "SELECT AccountID & ' . ' & AccountName & ' . ' & AccountTypeName  AS ID, AccountID, AccountTypeName As [Account Type] "
        Else
            _ssql = "SELECT AccountID + ' . ' + AccountName + ' . ' + AccountTypeName AS ID, AccountID, AccountTypeName As [Account Type] "
        End If
        _ssql += "FROM AccountList "
        ' The inner join drops accounts whose AccountTypeID has no row in AccountTypeList.
        _ssql += "INNER JOIN AccountTypeList ON AccountList.AccountTypeID=AccountTypeList.AccountTypeID "
        _ssql += " WHERE IsInActive <> -1"
        ' One account ID is always left out of this list.
        _ssql += " AND AccountID <> '12000'"
        _ssql += " ORDER BY AccountID"
        _ssql += ";"

        ' The sort is already in the text, and the row cap still applies.
        GetIncomeExpenseAccount = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

    End Function

    ''' <summary>
    ''' Used in the Purchase Order for the Item dropdown.
    ''' </summary>
    ''' <returns>
    ''' A Datatable
    ''' </returns>
    ''' <remarks></remarks>
    Private Function GetItems() As DataTable
        ' Holds the type-2 count for the activity half; compared as text against "0".
        Dim aProjectControlCount As String = String.Empty
        ' Holds the type-3 count for the expense half.
        Dim aExpControlCount As String = String.Empty

        ' Builds the purchase-order item list as a UNION of activities and expenses. With employee
        ' control on, both halves come from the user's EmployeeControl rows.
        If _SkipEmployeeControl = False Then
            If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                ' Activity items carry the flag 1, bill rate and three tax rates, for example 'A01
                ' |. Design |. 1 |. 80 |. 0.05 |. 0 |. 0'.
                _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                    " '1' & ' |. ' & AC_BillRate & ' |. ' & " & _
                    " Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate AS ID "
                _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"

            Else
                ' SQL Server form. CAST to nvarchar turns the rates into text for +.
                _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                   " '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  + " & _
                   " ' |. ' +  CAST(Tax2_Rate AS nvarchar) + " & _
                   " ' |. ' +  CAST(Tax3_Rate AS nvarchar) AS ID "
                _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"

            End If
        Else

            'If CurrentProjectID IS Not Blank and ProjectControl = true then open up the ProjectControl and see if there are any Control Entry on the ProjectControl Table , If Not, open up the Activity table.
            aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
            ' Project-controlled activities replace the full list only when a project is set,
            ' ProjectControl is on and the project has type-2 rows.
            If (Not (_CurrentProjectID = "")) And (_ProjectControl = True And Not aProjectControlCount = "0") Then
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                        " '1' & ' |. ' & AC_BillRate & ' |. ' & " & _
                        " Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate AS ID "
                    _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql += " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null)"
                Else
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                         " '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  + " & _
                         " ' |. ' +  CAST(Tax2_Rate AS nvarchar) + " & _
                         " ' |. ' +  CAST(Tax3_Rate AS nvarchar) AS ID "
                    _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    _ssql += " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null)"

                End If

            Else

                ' Otherwise every active activity is used, optionally narrowed by
                ' ACTIVITY_FILTERS.
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                        " '1' & ' |. ' & AC_BillRate & ' |. ' & " & _
                        " Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate AS ID "
                    _ssql += " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                     " '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  + " & _
                     " ' |. ' +  CAST(Tax2_Rate AS nvarchar) + " & _
                     " ' |. ' +  CAST(Tax3_Rate AS nvarchar) AS ID "
                    _ssql += " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If

                ' Saved filters apply only in this uncontrolled branch; a project-controlled list
                ' is never narrowed by them.
                If _FiltersONOFF = True Then
                    _FilterList = gf_GetSettings(_Connection, "ACTIVITY_FILTERS", "", True, _CurrentUserLoggedIn)
                    If _FilterList.Length <> 0 Then
                        _ssql += " AND (ActivityID IN(" & _FilterList & ")) "
                    End If
                End If


            End If
        End If

        ' The activity half never ends with ORDER BY, so UNION can follow. Each half selects two
        ' columns, and the first column takes the name ActivityID from the first half.
        _ssql += " UNION "

        ' The expense half mirrors the activity half's choice of employee control, project control
        ' or the full list.
        If _SkipEmployeeControl = False Then
            If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                ' Expense items carry the flag 0, cost, the three tax rates and markup, so their
                ' IDs have one more segment than activity IDs. Example: 'X01 |. Mileage |. 0 |.
                ' 0.5 |. 0 |. 0 |. 0 |. 10'.
                _ssql += "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' & " & _
                        " '0' & ' |. ' & ExpCost & ' |. ' & " & _
                        " Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup AS ID "
                _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "

            ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then

                ' SQL Server form of the expense half under employee control.
                _ssql += "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' + " & _
                        " '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' + " & _
                        " CAST(Tax1_Rate AS nvarchar)  + " & _
                        " ' |. ' +  CAST(Tax2_Rate AS nvarchar) + " & _
                        " ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) AS ID "
                _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "

            End If
        Else
            ' Same pattern as the activity half: the count runs regardless and is ignored without
            ' a project.
            aExpControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
            If (Not (_CurrentProjectID = "")) And (_ProjectControl = True And Not aExpControlCount = "0") Then
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then

                    ' Project-controlled expenses, used when the project has type-3 rows.
                    _ssql += "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' & " & _
                                           " '0' & ' |. ' & ExpCost & ' |. ' & " & _
                                           " Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup AS ID "
                    _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    _ssql += " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null) "
                ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then
                    ' SQL Server form of the project-controlled expense half.
                    _ssql += "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' + " & _
                            " '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' + " & _
                            " CAST(Tax1_Rate AS nvarchar)  + " & _
                            " ' |. ' +  CAST(Tax2_Rate AS nvarchar) + " & _
                            " ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) AS ID "
                    _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    _ssql += " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null) "
                End If
            Else
                ' Fallback: every active expense.
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    _ssql += "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' & " & _
                                           " '0' & ' |. ' & ExpCost & ' |. ' & " & _
                                           " Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup AS ID "
                    _ssql += " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    _ssql += "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' + " & _
                                 " '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' + " & _
                                 " CAST(Tax1_Rate AS nvarchar)  + " & _
                                 " ' |. ' +  CAST(Tax2_Rate AS nvarchar) + " & _
                                 " ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) AS ID "
                    _ssql += " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If

                ' EXPENSE_FILTERS narrow only the uncontrolled expense half.
                If _FiltersONOFF = True Then
                    _FilterList = gf_GetSettings(_Connection, "EXPENSE_FILTERS", "", True, _CurrentUserLoggedIn)
                    If _FilterList.Length <> 0 Then
                        _ssql += " AND (ExpID IN(" & _FilterList & ")) "
                    End If
                End If
            End If
        End If


        ' One sort for the whole UNION, by the combined ID, so activities and expenses are mixed
        ' in text order.
        If _ssql <> "" Then _ssql = _ssql & " ORDER BY ID ASC "
        _ssql += ";"
        ' Fills at most MaximumRecords rows across both halves together.
        GetItems = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

    End Function

    ''' <summary>
    ''' Using Classic ADO.Net Fill the Datatable and Return.
    ''' </summary>
    ''' <param name="pcnGlobal"></param>
    ''' <param name="SQL"></param>
    ''' <param name="pCurrentPage"></param>
    ''' <param name="pPageSize"></param>
    '''<param name="maxRecords"></param>
    ''' <param name="GetAllRows"></param>
    ''' <returns>
    ''' A Datatable
    ''' </returns>
    ''' <remarks></remarks>
    Private Function gf_GetDataTable(ByRef pcnGlobal As OleDbConnection _
                                    , ByVal SQL As String _
                                    , ByVal pCurrentPage As Int16 _
                                    , ByVal pPageSize As Int16 _
                                    , maxRecords As Integer _
                                    , Optional ByVal GetAllRows As Boolean = False _
                                    ) As DataTable

        ' Built from the text and the connection. Fill opens a closed connection for the call and
        ' closes it again afterwards.
        Dim cmdGetDataTable As New OleDbDataAdapter(SQL, pcnGlobal)
        Dim dstGetDataTable As New DataSet
        Dim dtGetDataTable As New DataTable
       
        Dim llngStartingRecord As Integer

        ' Start row for paging; for example page 2 with size 10 starts at row 20. It is used only
        ' when GetAllRows is False.
        llngStartingRecord = pCurrentPage * pPageSize

        ' to actually populate and return the list of data from sql if there is no data it will return 0 count data table
        Try
            ' With constraints off, Fill loads the rows without checking them against any
            ' constraints.
            dstGetDataTable.EnforceConstraints = False
          
            If GetAllRows Then
                ' Every builder here passes GetAllRows True, so the result is the first maxRecords
                ' rows of the query, loaded into a table named WS.
                cmdGetDataTable.Fill(dstGetDataTable, 0, maxRecords, "WS")
                dtGetDataTable = dstGetDataTable.Tables("WS")

            Else
                ' Paging form: pPageSize rows starting at llngStartingRecord.
                cmdGetDataTable.Fill(dstGetDataTable, llngStartingRecord, pPageSize, "WS")
                dtGetDataTable = dstGetDataTable.Tables("WS")


            End If
            Return dtGetDataTable

        Catch ex As Exception
            ' Any failure, such as invalid SQL or a connection problem, returns Nothing instead of
            ' throwing. Every builder passes that Nothing on to its caller.
            gf_GetDataTable = Nothing

        Finally
            'Releases unmanaged resources
            dtGetDataTable.Dispose()
            dstGetDataTable.Dispose()
            cmdGetDataTable.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Variant of GetExpenses for the control screens. It has no combined employee-and-project
    ''' case, takes the control count from whichever view Session("Viewby") names, and always sorts
    ''' by ID.
    ''' </summary>
    Private Function GetControlExpenses(Optional ByVal pCallingPage As BQENUMS.BQWS_CallingPage = 100) As DataTable

        ' Count text, reset to "0" so budget and filter steps stay reachable when no count is
        ' taken.
        Dim aProjectControlCount As String = String.Empty
        Dim UseECfromBudgetOnly As Boolean
        Dim BudgetID As String = String.Empty


        Dim SQLText As String
        Dim dtExpenses As DataTable = Nothing
        aProjectControlCount = "0"
        Try

            ' Employee-controlled path, the same as GetExpenses without the combined branch.
            ' BudgetID stays empty here.
            If _SkipEmployeeControl = False Then
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then

                    ' On the ProjectControl page, _CurrentProjectID is matched against
                    ' EmployeeControl.EmployeeID, and groups containing those expenses are added.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then 'Getting Data for Projectcontrol Page
                        _ssql = "SELECT  [Expense].[ExpID]& ' |. ' & [Expense].[ExpDescription] & ' |. ' & " & _
                                " (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=3)) "


                    Else
                        ' Other pages: the user's own type-3 EmployeeControl expenses, with the
                        ' billable flag from the control row.
                        _ssql = "SELECT [Expense].[ExpID] & ' |. ' & [Expense].[ExpDescription]& ' |. ' & " & _
                                "(IIf([EmployeeControl].[Billable]=-1,'B','NB')) & ' |. '& [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID"
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "

                    End If

                ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then

                    ' SQL Server forms of the two employee-controlled lists.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + " & _
                                "(CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + " & _
                                "' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense where IsInActive<>-1 AND ExpID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                        _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID = EmployeeControl.ControlID "
                        _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=3)) "
                    Else
                        _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + " & _
                                "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + CAST(ExpCost as varchar) + " & _
                                "' |. ' + CAST(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                        _ssql += " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null) "
                    End If
                End If
            Else
                'get the budgetID for the selected project, if one exists...only one active budget can be associated with a specific project
                If _CurrentProjectID <> String.Empty Then

                    ' Budget lookup for a set project, on the path without employee control.
                    BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    'only look for UseECfromBudgetOnly if there is a budget
                    If BudgetID.Length > 0 Then
                        'see if UseECfromBudgetOnly bit field is set (true) for the project
                        UseECfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ECfromBudgetOnly FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection))
                    End If

                End If


                ' The Access ProjectControl-page base adds active groups from ExpenseGroup as 'G1
                ' |. Name', with no IsGroup tag, unlike GetExpenses.
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then

                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & " & _
                                "(IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null )" & _
                                "UNION SELECT XGID ,  XGID & ' |. ' & XGName AS ID FROM ExpenseGroup WHERE IsInActive<> -1  "

                    Else
                        _ssql = "SELECT [Expense].[ExpID], [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & " & _
                                "(IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & " & _
                                "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) "

                    End If
                ElseIf _DataBaseType = BQENUMS.BQWS_DataBaseType.SQL Then

                    ' The SQL Server ProjectControl-page base takes groups from ExpenseGroupDetail
                    ' and tags them IsGroup.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                    "+ (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                    "+ cast(ExpCost as varchar) + ' |. ' " & _
                                    "+ cast(ExpMarkUp as varchar)  + ' |. ' " & _
                                    "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL)" & _
                                " UNION SELECT DISTINCT ExpenseGroupDetail.XGID as ExpID,(ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID FROM ExpenseGroupDetail  "
                    Else
                        _ssql = "SELECT Expense.ExpID,Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                "+ (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                "+ cast(ExpCost as varchar) + ' |. ' " & _
                                "+ cast(ExpMarkUp as varchar)  + ' |. ' " & _
                                "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) "
                    End If
                End If


                'If this is not being called from the ProjectControl page and a Projects has Control against an Employee / Expense / activity, then look up that control table and pull the records for the combo.
                aProjectControlCount = "0"
                ' A set project with ProjectControl on can switch to a controlled list.
                If _ProjectControl = True AndAlso Not _CurrentProjectID = String.Empty Then

                    ' Viewby equal to the project label counts ProjectControl rows. Equal to the
                    ' employee label, it counts EmployeeControl rows keyed by _CurrentProjectID.
                    ' Any other value leaves the count "0", so the base list stays.
                    If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                        aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 3 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                        aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 3 AND EmployeeID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    End If
                    If aProjectControlCount <> "0" Then
                        If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                            If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                                ' Project view: the project's controlled expenses plus groups that
                                ' contain them.
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & " & _
                                            "(IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + " & _
                                            "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                    _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=3)) "
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                                    _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & " & _
                                            "(IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + " & _
                                            "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE ([Expense].[IsInActive] = 0 Or [Expense].[IsInActive] Is Null) AND ExpID IN (SELECT ControlID FROM employeeControl WHERE ControlType= 3 AND employeeID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) & ' |. ' & 'Expenses' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN employeeControl ON ExpenseGroupDetail.ExpID = employeeControl.ControlID"
                                    _ssql += " WHERE (((employeeControl.employeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((employeeControl.ControlType)=3)) "
                                End If
                            Else
                                ' Off the ProjectControl page, the list always comes from
                                ' ProjectControl, whichever view produced the nonzero count.
                                _ssql = "SELECT  [Expense].[ExpID]+' |. '+[Expense].[ExpDescription] +' |. ' & " & _
                                    "(IIf([ProjectControl].[Billable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' + " & _
                                    "(IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID "
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql += " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null) "
                            End If
                        Else
                            If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                                ' SQL Server forms of the project and employee views.
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                                 "+ (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                                 "+ cast(ExpCost as varchar) + ' |. ' " & _
                                                 "+ cast(ExpMarkUp as varchar)  + ' |. ' " & _
                                                 "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) AND ExpID IN (SELECT ControlID FROM ProjectControl WHERE ControlType= 3 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN ProjectControl ON ExpenseGroupDetail.ExpID = ProjectControl.ControlID"
                                    _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=3)) "
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                                    _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                                 "+ (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                                 "+ cast(ExpCost as varchar) + ' |. ' " & _
                                                 "+ cast(ExpMarkUp as varchar)  + ' |. ' " & _
                                                 "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE (Expense.IsInActive = 0 OR Expense.IsInActive IS NULL) AND ExpID IN (SELECT ControlID FROM EmployeeControl WHERE ControlType= 3 AND  EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ExpenseGroupDetail.XGID) + ' |. ' + 'Expenses' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ExpenseGroupDetail INNER JOIN  EmployeeControl ON ExpenseGroupDetail.ExpID =  EmployeeControl.ControlID"
                                    _ssql += " WHERE ((( EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=3)) "
                                End If
                            Else
                                ' SQL Server form of the ProjectControl-based list, with the
                                ' billable flag from ProjectControl.
                                _ssql = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' " & _
                                   "+ (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                   "+ CAST(ExpCost as varchar) + ' |. ' " & _
                                   "+ CAST(ExpMarkUp as varchar)  + ' |. ' " & _
                                   "+ (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID "
                                _ssql += " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                                _ssql += " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null) "

                            End If
                        End If

                    End If

                End If

            End If

            'get the expenses from the BudgetExpense table...if UseECFromBudgetOnly bit field is set (true) for the project
            If CDbl(aProjectControlCount) = 0 And Not BudgetID.Length = 0 And UseECfromBudgetOnly Then

                ' Budget restriction, only when no control rows were counted and the flag was read
                ' as True.
                SQLText = "AND ((ExpID IN (SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID = '" & SqlSafe(BudgetID) & "')) OR " &
                    "(ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID " &
                    "WHERE BudgetExpense.BudgetID = '" & SqlSafe(BudgetID) & "'))) "
                _ssql += SQLText

            ElseIf CDbl(aProjectControlCount) = 0 And _FiltersONOFF = True Then
                ' Saved EXPENSE_FILTERS apply only without control rows and without the budget
                ' restriction.
                _FilterList = gf_GetSettings(_Connection, "EXPENSE_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.Length <> 0 Then
                    _ssql += " AND (ExpID IN(" & _FilterList & ")) "
                End If
            End If
            If _ssql <> "" Then
                ' Every calling page sorts by the combined ID here.
                _ssql = _ssql & " ORDER BY ID ASC ;"

            End If

            ' Returns up to MaximumRecords rows, or Nothing if the fill fails.
            dtExpenses = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)

        Catch ex As Exception

            ' Errors are reported, and the Finally block returns Nothing.
            gp_ExceptionHandler(ex)

        Finally

            If Not dtExpenses Is Nothing Then
                GetControlExpenses = dtExpenses
            Else
                GetControlExpenses = Nothing
            End If


        End Try

    End Function

    ''' <summary>
    ''' Activity counterpart of GetControlExpenses: the same Viewby-driven control count, group rows
    ''' and ID sort, using ControlType 2.
    ''' </summary>
    Private Function GetControlActivities(Optional ByVal pCallingPage As BQENUMS.BQWS_CallingPage = 100) As DataTable
        Dim BudgetID As String = String.Empty
        ' Set only after a non-empty BudgetID was read, so the flag alone decides the budget
        ' restriction below.
        Dim UseACfromBudgetOnly As Boolean = False
        Dim aProjectControlCount As String = String.Empty
        Dim SQLText As String
        aProjectControlCount = "0"
        ' The Try block covers the lookups and the fill; see the Catch for the result on error.
        Try


            ' Employee-controlled path. On the ProjectControl page the EmployeeControl rows are
            ' keyed by _CurrentProjectID; elsewhere they are keyed by the logged-in user.
            If _SkipEmployeeControl = False Then
                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                                "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                        _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID FROM ActivityGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                        _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=2)) "
                    Else
                        _ssql = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & " & _
                                "(IIf(EmployeeControl.Billable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID "
                        _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"
                    End If
                Else
                    ' Non-Access forms. The ProjectControl page also returns ActivityID, with AGID
                    ' from the group half.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                                "(CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' " & _
                                "+  cast(AC_MinHours as varchar) AS ID FROM Activity where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                        _ssql += "UNION SELECT DISTINCT ActivityGroupDetail.AGID, (ActivityGroupDetail.AGID)  + ' |. ' + 'Service'  + ' |. ' + 'IsGroup' AS ID FROM ActivityGroupDetail"
                        _ssql += " INNER JOIN  EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID "
                        _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=2)) "
                    Else
                        _ssql = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + " & _
                                 "(CASE WHEN EmployeeControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                 "+  cast(AC_MinHours as varchar) AS ID "
                        _ssql += " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                        _ssql += " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & SqlSafe(_CurrentUserLoggedIn) & "' AND (isInActive=0 OR isInActive Is Null)"
                    End If
                End If
            Else
                If _CurrentProjectID <> String.Empty Then

                    ' Budget lookup for a set project, without employee control.
                    BudgetID = gf_ExecuteQueryScalar("SELECT BudgetID FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    'only look for UseACfromBudgetOnly if there is a budget
                    If BudgetID.Length > 0 Then
                        'see if UseACfromBudgetOnly bit field is set (true) for the project
                        UseACfromBudgetOnly = CBool(gf_ExecuteQueryScalar("SELECT Use_ACfromBudgetOnly FROM Project WHERE ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection))
                    End If

                End If

                If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then

                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        ' ProjectControl-page base: every Activity row, with no inactive test on
                        ' this half, plus active groups from ActivityGroup, for example 'G1 |.
                        ' Group name'.
                        _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                       "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity" & _
                            " UNION Select AGID ,  AGID & ' |. ' & AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                    Else

                        ' Other pages: only active activities.
                        _ssql = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                          "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity" & _
                               "  WHERE IsInActive<>-1"
                    End If

                Else
                    ' SQL Server forms of the same two base lists.
                    If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                        _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                                "(CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' " & _
                                "+  cast(AC_MinHours as varchar) AS ID FROM Activity" & _
                                " UNION Select AGID ,  AGID  + ' |. ' + AGDesc AS ID FROM ActivityGroup WHERE IsInActive<>-1"
                    Else
                        _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                                "(CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' " & _
                                "+  cast(AC_MinHours as varchar) AS ID FROM Activity" & _
                                "  WHERE IsInActive<>-1"
                    End If
                End If

                aProjectControlCount = "0"
                ' Project-control override, with the count taken from the table that matches the
                ' current view.
                If _ProjectControl = True AndAlso Not _CurrentProjectID = String.Empty Then
                    ' Viewby picks ProjectControl or EmployeeControl. A value matching neither
                    ' label leaves the count "0" and keeps the base list.
                    If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                        aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM ProjectControl WHERE ControlType= 2 AND ProjectID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                        aProjectControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID ='" & SqlSafe(_CurrentProjectID) & "';", _Connection)
                    End If
                    If aProjectControlCount <> "0" Then
                        If _DataBaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then

                            If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                                ' Project view on the ProjectControl page: the controlled
                                ' activities plus groups that contain them.
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                                    "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                                    _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=2))"
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then
                                    _ssql = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & _
                                   "(IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID) & ' |. ' & 'Service' & ' |. ' & 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID"
                                    _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=2))"
                                End If
                            Else
                                ' Other pages use ProjectControl with its billable flag, whichever
                                ' view produced the count.
                                _ssql = "SELECT  [Activity].[ActivityID]&' |. '& [Activity].[ActivityDescription] &' |. ' & " & _
                                    "(IIf([ProjectControl].[Billable]= -1,'B','NB')) &' |. ' &  AC_MinHours AS ID "
                                _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                                _ssql += " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null)"
                            End If

                        Else

                            ' SQL Server forms of the project-view, employee-view and
                            ' ProjectControl-based lists.
                            If pCallingPage = BQENUMS.BQWS_CallingPage.ProjectControl Then
                                If HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Project_CusLabels_0") Then
                                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                               "(CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' " & _
                               "+  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM ProjectControl WHERE ControlType= 2 AND ProjectID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN ProjectControl ON ActivityGroupDetail.ActivityID = ProjectControl.ControlID"
                                    _ssql += " WHERE (((ProjectControl.ProjectID)='" & SqlSafe(_CurrentProjectID) & "') AND ((ProjectControl.ControlType)=2))"
                                ElseIf HttpContext.Current.Session("Viewby") = HttpContext.Current.Session("gs_Employee_CusLabels_0") Then

                                    _ssql = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & _
                                       "(CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' " & _
                                       "+  cast(AC_MinHours as varchar) AS ID FROM Activity  where IsInActive<>-1 AND ActivityID IN (SELECT ControlID AS ID FROM EmployeeControl WHERE ControlType= 2 AND EmployeeID='" & SqlSafe(_CurrentProjectID) & "')"
                                    _ssql += "UNION SELECT DISTINCT (ActivityGroupDetail.AGID),ActivityGroupDetail.AGID + ' |. ' + 'Service' + ' |. ' + 'IsGroup' AS ID"
                                    _ssql += " FROM ActivityGroupDetail INNER JOIN EmployeeControl ON ActivityGroupDetail.ActivityID = EmployeeControl.ControlID"
                                    _ssql += " WHERE (((EmployeeControl.EmployeeID)='" & SqlSafe(_CurrentProjectID) & "') AND ((EmployeeControl.ControlType)=2))"
                                End If
                            Else
                                _ssql = "SELECT  [Activity].[ActivityID]+' |. '+[Activity].[ActivityDescription] +' |. ' " & _
                                    "+ (CASE WHEN ProjectControl.Billable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' " & _
                                    "+  cast(AC_MinHours as varchar) AS ID "
                                _ssql += " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                                _ssql += " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & SqlSafe(_CurrentProjectID) & "' AND (isInActive=0 OR isInActive Is Null)"
                            End If
                        End If
                    End If
                End If
            End If

            'get the activities from the BudgetActivity table... if UseACfromBudgetOnly bit field is set (true) for the project
            'for Activity combo, including groups
            If aProjectControlCount = "0" And Not BudgetID Is String.Empty And UseACfromBudgetOnly Then
                ' Budget restriction, used only when no control rows were counted; activities on
                ' BudgetActivity lines directly or through an AGID group.
                SQLText = " AND ((ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID = '" & SqlSafe(BudgetID) & "'))" & _
                " OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID = '" & SqlSafe(BudgetID) & "')))"
                _ssql += SQLText

            ElseIf aProjectControlCount = "0" And _FiltersONOFF = True Then
                ' Saved ACTIVITY_FILTERS apply only without control rows and without the budget
                ' restriction.
                _FilterList = gf_GetSettings(_Connection, "ACTIVITY_FILTERS", "", True, _CurrentUserLoggedIn)
                If _FilterList.Length <> 0 Then
                    _ssql += " AND (ActivityID IN(" & _FilterList & ")) "
                End If
            End If
            If _ssql <> "" Then
                ' Every calling page sorts by the combined ID.
                _ssql = _ssql & " ORDER BY ID ASC "
            End If
            ' Returns up to MaximumRecords rows.
            GetControlActivities = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
        Catch ex As Exception

            ' The function value is never assigned on this path, so the caller gets Nothing.
            gp_ExceptionHandler(ex)

        End Try

    End Function
    ''' <summary>
    ''' Project list for the control screens. The SUPERVISOR account gets the plain
    ''' GenerateQueryForProject result. Other users may be limited to their EmployeeControl projects
    ''' or switched to the project-control UNION, then filtered and sorted.
    ''' </summary>
    Private Function GetControlProject() As DataTable

        _ssql = GenerateQueryForProject()

        ' Upper-casing the session value means 'supervisor' and 'Supervisor' also match.
        If HttpContext.Current.Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ' Supervisor path: no control, filter or budget clause, only the sort.
            If _ssql <> "" Then _ssql = _ssql & " ORDER BY Project.ProjectID ASC "
            GetControlProject = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
        Else

            Dim aEmpControlCount As String = String.Empty

            ' Without a CurrentEmployeeID, no EmployeeControl count is taken.
            If Not _CurrentEmployeeID = String.Empty Then
                ' Counts the employee's type-1 EmployeeControl rows. A nonzero text count adds the
                ' project restriction below.
                aEmpControlCount = gf_ExecuteQueryScalar("SELECT Count(*) FROM EmployeeControl WHERE ControlType= 1 AND EmployeeID ='" & SqlSafe(_CurrentEmployeeID) & "'", _Connection)
            Else
                aEmpControlCount = "0"
            End If
            If aEmpControlCount <> "0" Then
                ' Appended after the WHERE from GenerateQueryForProject, so only projects the
                ' employee is set up for remain.
                _ssql += " AND ProjectID IN("
                _ssql += " SELECT ControlID FROM EmployeeControl WHERE ControlType= 1 AND EmployeeID='" & SqlSafe(_CurrentEmployeeID) & "'"
                _ssql += ") "
            End If

            ' With SkipEmployeeControl True, the project-control UNION can replace the query.
            If _SkipEmployeeControl = True Then
                If _ProjectControl = True AndAlso Not _CurrentEmployeeID = "" Then

                    ' This assignment discards everything built above, including the
                    ' EmployeeControl restriction. It always puts ProjectID first because
                    ' _Arguments is not checked here.
                    _ssql = "SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID, Project.ProjectID, Project.ProjectName  FROM Project "
                    _ssql += " LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "

                    If _Status = BQWS_Status.Active Then
                        _ssql += "WHERE (ProjectStatus = 'Active') "
                    ElseIf _Status = BQWS_Status.All Then
                        'No status condition, All projects are needed
                        _ssql += "WHERE (1=1) "
                    ElseIf _Status = BQWS_Status.InActive Then
                        _ssql += "WHERE (ProjectStatus = 'InActive')  "
                    End If

                    ' First half of the UNION: projects where this employee is a type-1 control.
                    _ssql += " AND (((ProjectControl.ProjectID) Is Not Null) AND ((ProjectControl.ControlType)=1) AND ((ProjectControl.ControlID)='" & SqlSafe(_CurrentEmployeeID) & "')) "
                    ' Show the list of Projects which does not have any control  whatsoever on both Employee, and Project.
                    _ssql += " UNION SELECT Project.ProjectID + ' |. ' + Project.ProjectName as ID , Project.ProjectID, Project.ProjectName"
                    ' Second half of the UNION: projects with no type-1 control rows at all.
                    _ssql += " FROM Project LEFT JOIN (SELECT ProjectControl.ProjectID FROM ProjectControl WHERE ControlType=1) dProjectControl ON Project.ProjectID = dProjectControl.ProjectID "
                    If _Status = BQWS_Status.Active Then
                        _ssql += " WHERE (ProjectStatus = 'Active')  "
                    ElseIf _Status = BQWS_Status.All Then
                        'No status condition, All projects are needed
                        _ssql += " WHERE (1=1) "
                    ElseIf _Status = BQWS_Status.InActive Then
                        _ssql += " WHERE (ProjectStatus = 'InActive') "
                    End If

                    'Checks whether there is an ENTRY in the ProjectControl TABLE for a PROJECT
                    _ssql += "  AND  (((dProjectControl.ProjectID) Is  Null)) "

                End If
                ' Same PROJ_FILTERS handling as GetProjects. After a UNION, the appended AND
                ' reaches only the second half.
                If _ProjectControl = False And _FiltersONOFF = True Then
                    _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                    If _FilterList.EndsWith(",") Then _FilterList = _FilterList.Substring(0, _FilterList.Length - 1)
                    If _FilterList.Length <> 0 Then
                        _ssql += "AND (Project.ProjectID IN(" & _FilterList & ")) "
                    End If
                ElseIf _FiltersONOFF = True Then
                    _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                    If _FilterList.EndsWith(",") Then _FilterList = _FilterList.Substring(0, _FilterList.Length - 1)
                    If _FilterList.Length <> 0 Then
                        _ssql += " AND (Project.ProjectID IN(" & _FilterList & ")) "
                    End If
                End If
            Else
                ' Employee control on: saved filters narrow the GenerateQueryForProject text
                ' directly.
                If _FiltersONOFF = True Then
                    _FilterList = gf_GetSettings(_Connection, "PROJ_FILTERS", "", True, _CurrentUserLoggedIn)
                    If _FilterList.EndsWith(",") Then _FilterList = _FilterList.Substring(0, _FilterList.Length - 1)
                    If _FilterList.Length <> 0 Then
                        _ssql += " AND (Project.ProjectID IN(" & _FilterList & ")) "
                    End If
                End If
            End If
            ' Sort is applied after every optional clause and before the row cap.
            If _ssql <> "" Then _ssql = _ssql & " ORDER BY Project.ProjectID ASC "

            GetControlProject = gf_GetDataTable(_Connection, _ssql, 0, 10, _MaximumRecords, True)
        End If
    End Function

    ''' <summary>
    ''' Retrieve the requested table entries from the Database for the requested table constant.
    ''' </summary>
    ''' <returns>
    ''' A Datatable.
    ''' </returns>
    ''' <remarks>
    ''' Handles Activities, Employees, Employees with Vendors, Expenses, Projects, Vendors, Items,
    ''' ControlActivity, ControlExpenses, ControlProject and IncomeExpenseAccount.
    ''' </remarks>    
    Public Function GetDataTable(ByVal TableName As BQWS_TableName, ByVal Status As BQWS_Status, Optional ByVal pCallingPage As BQENUMS.BQWS_CallingPage = BQENUMS.BQWS_CallingPage.TimeCardPage, Optional ByVal pArgument As String = "") As DataTable
        ' Status scope for this call, read by the project builders.
        _Status = Status
        ' Stored as numeric text and passed to each builder, where it converts back to the
        ' BQWS_CallingPage parameter.
        _CallingPage = CType(pCallingPage, Integer)
        ' Only GetProjects reads this argument.
        _Arguments = pArgument

        ' Picks one builder per list. Projects, Items and ControlProject ignore the calling page.
        If TableName = BQWS_TableName.Activities Then
            GetDataTable = GetActivities(_CallingPage)
        ElseIf TableName = BQWS_TableName.Employees Then

            ' Employees, EmpVen and Vendors all go through GetEmpVenData, with E, EV or V choosing
            ' the IsSub test and the ID shape.
            GetDataTable = GetEmpVenData("E", _CallingPage)


        ElseIf TableName = BQWS_TableName.EmpVen Then
            GetDataTable = GetEmpVenData("EV", _CallingPage)
        ElseIf TableName = BQWS_TableName.Expenses Then
            GetDataTable = GetExpenses(_CallingPage)
        ElseIf TableName = BQWS_TableName.Projects Then
            GetDataTable = GetProjects()
        ElseIf TableName = BQWS_TableName.Vendors Then
            GetDataTable = GetEmpVenData("V", _CallingPage)
        ElseIf TableName = BQWS_TableName.Items Then
            GetDataTable = GetItems()
        ElseIf TableName = BQWS_TableName.ControlActivity Then
            GetDataTable = GetControlActivities(_CallingPage)
        ElseIf TableName = BQWS_TableName.ControlExpenses Then
            GetDataTable = GetControlExpenses(_CallingPage)
        ElseIf TableName = BQWS_TableName.ControlProject Then
            GetDataTable = GetControlProject()
        ElseIf TableName = BQWS_TableName.IncomeExpenseAccount Then
            ' The calling page is passed in, but the account query has no page-dependent branch.
            GetDataTable = GetIncomeExpenseAccount(_CallingPage) 'Calling Page Tracker
        Else
            ' Any other table name returns Nothing without running a query.
            GetDataTable = Nothing
        End If

    End Function

End Class
End Namespace
