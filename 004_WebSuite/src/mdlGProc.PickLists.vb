' Builds the tables behind the pick-list pop-up. A Select Case on the list name sets the query, an
' optional base condition, and the settings key and column of the user's filter list. After the
' Select, FiltersOn adds that filter list to the condition through AndWhere, and gf_GetDataTable
' runs the query capped at MaxRecords. Some names return early: POACTEXP merges two recursive
' builds, the "AND GROUPS" names return the session table, and unknown names return an empty
' table. Enums at the end name the security module and right numbers.
Imports System.Data.OleDb

Partial Module mdlGProc

    ''' <summary>
    ''' The list that the frmList pick-list pop-up pages through (ListHandler): one row per record, the
    ''' first column "ID" in the program's "code |. description" form, then the columns the list shows.
    ''' With FiltersOn the user's own filter list (CLIENT_FILTERS, PROJ_FILTERS, EMP_FILTERS,
    ''' ACTIVITY_FILTERS, EXPENSE_FILTERS) narrows the records. A name with no list gives an empty table.
    ''' </summary>
    Public Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String,
                                      ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDbConnection,
                                      ByVal pProjectID As String, ByVal pEmployeeID As String) As DataTable
        ' A case that sets no base condition leaves where empty, and a case that leaves filterKey
        ' empty ignores FiltersOn.
        Dim sql As String = "", where As String = "", filterKey As String = "", filterField As String = ""
        ' ISNULL keeps a missing last or first name from turning the whole concatenated ID into
        ' NULL.
        Const EmpID As String = "EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')"
        Select Case pTableName.ToUpper
            Case "EMPLOYEE", "VENDOR", "EMPVEN", "TIMEENTRYEMPLOYEEVENDOR", "ASSIGNED EMPLOYEE"
                sql = "SELECT " & EmpID & " AS ID, EmpLName, EmpFName FROM Employee"
                ' "EMPLOYEE" gives Status = 'Active' AND (IsSub = 0 OR IsSub IS NULL), and
                ' "VENDOR" gives Status = 'Active' AND IsSub = -1. The other three names list
                ' every active record of both kinds. A NULL Status is left out here.
                where = "Status = 'Active'" & If(pTableName.ToUpper = "EMPLOYEE", " AND (IsSub = 0 OR IsSub IS NULL)", If(pTableName.ToUpper = "VENDOR", " AND IsSub = -1", ""))
                filterKey = "EMP_FILTERS" : filterField = "EmployeeID"
            Case "PROJECT", "PARENTPROJECT", "CONTROLPROJECTS", "BILLING SCHEDULE PROJECT"
                sql = "SELECT ProjectID + ' |. ' + ISNULL(ProjectName,'') + ' |. ' + ISNULL(ClientID,'') AS ID, ProjectName, ClientID FROM Project"
                filterKey = "PROJ_FILTERS" : filterField = "ProjectID"
            Case "CLIENT"
                sql = "SELECT ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID, ClientCompany FROM Client"
                filterKey = "CLIENT_FILTERS" : filterField = "ClientID"
            Case "CLIENT CONTACT"
                sql = "SELECT CliConID + ' |. ' + ISNULL(CliConFName,'') + ' ' + ISNULL(CliConLName,'') AS ID, ClientID FROM ClientContact"
            Case "ACTIVITY", "CONTROLACTIVITY", "TIMEENTRYACTIVITY"
                sql = "SELECT ActivityID + ' |. ' + ISNULL(ActivityDescription,'') AS ID, ActivityDescription FROM Activity"
                where = "(IsInActive = 0 OR IsInActive IS NULL)"
                filterKey = "ACTIVITY_FILTERS" : filterField = "ActivityID"
            Case "POACTEXP"
                ' The purchase order's and vendor bill's item box takes an activity (a service) or an expense code.
                Dim items As DataTable = ff_Build_ddTables("ACTIVITY", FiltersOn, pUserID, MaxRecords, pDataProvider, CN, pProjectID, pEmployeeID)
                ' The tables have no primary key, so Merge appends the expense rows after the
                ' activity rows and adds the ExpCode column, which activity rows leave null. Each
                ' half is capped by MaxRecords on its own, so the result can hold up to twice
                ' MaxRecords rows.
                items.Merge(ff_Build_ddTables("EXPENSE", FiltersOn, pUserID, MaxRecords, pDataProvider, CN, pProjectID, pEmployeeID))
                Return items
            Case "EXPENSE", "CONTROLEXPENSES"
                sql = "SELECT ExpID + ' |. ' + ISNULL(ExpCode,'') AS ID, ExpCode FROM Expense"
                where = "(IsInActive = 0 OR IsInActive IS NULL)"
                filterKey = "EXPENSE_FILTERS" : filterField = "ExpID"
            Case "EG", "VG", "EMPLOYEE VENDOR GROUP"
                sql = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID, EGName FROM EmployeeGroup"
                ' EG lists only non-vendor groups (IsVendorGroup = 0), VG lists only vendor
                ' groups, and "EMPLOYEE VENDOR GROUP" lists both.
                where = "isInactive <> -1" & If(pTableName.ToUpper = "EG", " AND IsVendorGroup = 0", If(pTableName.ToUpper = "VG", " AND IsVendorGroup <> 0", ""))
            ' Under SQL comparison rules a NULL isInactive fails "<> -1", so groups with no flag
            ' set are left out. The IsInActive IS NULL tests above keep such rows.
            Case "AG" : sql = "SELECT AGID + ' |. ' + ISNULL(AGDesc,'') AS ID, AGDesc FROM ActivityGroup" : where = "isInactive <> -1"
            Case "EXG" : sql = "SELECT XGID + ' |. ' + ISNULL(XGName,'') AS ID, XGName FROM ExpenseGroup" : where = "isInactive <> -1"
            Case "PG" : sql = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID, PGName FROM ProjectGroup" : where = "isInactive <> -1"
            Case "CG" : sql = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID, CGName FROM ClientGroup" : where = "isInactive <> -1"
            Case "SFS" : sql = "SELECT FSID + ' |. ' + ISNULL(FSName,'') AS ID, FSName FROM FeeSchedule"
            Case "EFS" : sql = "SELECT FSExpID + ' |. ' + ISNULL(FSName,'') AS ID, FSName FROM FeeScheduleExp"
            Case "BUDGET" : sql = "SELECT BudgetID + ' |. ' + ISNULL(BudgetGroupDesc,'') AS ID, BudgetGroupDesc FROM Budget"
            Case "WEBUSERS" : sql = "SELECT DISTINCT EmployeeID AS ID FROM WebUsers"
            Case "PONUMBERS" : sql = "SELECT PONumber AS ID, ClientID FROM PurchaseOrder"
            Case "VBNUMBERS" : sql = "SELECT BillNumber AS ID, EmployeeID FROM VendorBill"
            Case "SECURITYPROFILES" : sql = "SELECT DISTINCT SettingName AS ID FROM EmpSecurityTemplate"
            Case "EMPLOYEE AND GROUPS", "CLIENT AND GROUPS", "VENDOR AND GROUPS", "PROJECT AND GROUPS", "ACTIVITY AND GROUPS", "EXPENSE AND GROUPS"
                ' Change ID builds the records and groups of the kind it shows into Session("SelectedID").
                Return If(TryCast(HttpContext.Current.Session("SelectedID"), DataTable), New DataTable())
            ' DISTINCT covers the pair, so an invoice number billed to two clients shows twice.
            ' Empty invoice numbers are excluded.
            Case "INVNUM" : sql = "SELECT DISTINCT TransactionInvNum AS ID, ClientID FROM TransactionTable" : where = "TransactionInvNum <> ''"
            Case "REFNUM"
                ' The payment screen names the reference column it searches (pReferenceField).
                Dim refField As String = If(HttpContext.Current.Request("pReferenceField") = "RFNumber", "RFNumber", "ReferenceNum")
                ' Only the two fixed column names can reach the SQL text. Any other request value,
                ' or none, falls back to ReferenceNum.
                sql = "SELECT DISTINCT " & refField & " AS ID, ClientID FROM TransactionTable" : where = refField & " <> ''"
            Case "CLASSIFICATIONS"
                ' The WHERE is written into the query, and where stays empty, so no second WHERE
                ' is appended. UNION drops duplicates, so a title that is also a project
                ' classification appears once.
                sql = "SELECT DISTINCT EmpTitle AS ID FROM Employee WHERE EmpTitle <> '' UNION SELECT DISTINCT Classification AS ID FROM ProjectControl WHERE Classification <> ''"
            Case "ESTIMATE" : sql = "SELECT BudgetID + ' |. ' + ISNULL(BudgetGroupDesc,'') AS ID, BudgetGroupDesc FROM Budget" : where = "IsEstimate = -1"
            Case "TEELINCOMEEXPENSEACCOUNTID" : sql = "SELECT AccountID + ' |. ' + ISNULL(AccountName,'') AS ID, AccountName FROM AccountList"
            Case Else
                Return New DataTable()
        End Select
        ' The setting's text goes into the IN clause as written. For example, 'E1','E2' gives
        ' EmployeeID IN ('E1','E2'). An empty setting leaves the records unfiltered.
        If FiltersOn AndAlso filterKey <> "" Then
            Dim list As String = gf_GetSettings(CN, filterKey, "", True, pUserID)
            If list <> "" Then where = AndWhere(where, filterField & " IN (" & list & ")")
        End If
        If where <> "" Then sql &= " WHERE " & where
        Return gf_GetDataTable(CN, sql, 0, 0, MaxRecords, True)
    End Function

    ''' <summary>
    ''' Joins a condition onto an optional one. AndWhere("", c) gives c, and AndWhere("Status =
    ''' 'Active'", c) gives "Status = 'Active' AND c".
    ''' </summary>
    Private Function AndWhere(ByVal where As String, ByVal cond As String) As String
        Return If(where = "", cond, where & " AND " & cond)
    End Function

End Module

''' <summary>Security module numbers (SecurityTable.ModuleID) named by the linked-document screens.</summary>
Public Enum SecurityGrantEnum
    ''' <summary>
    ''' Same number as AdminModulesEnum.FileAttach, so both names read the same module's rights.
    ''' </summary>
    LinkedDocument = 51
End Enum

Public Enum AdminModulesEnum
    FileAttach = 51
End Enum

''' <summary>Position of a right in a module's security string (0 = read/view).</summary>
Public Enum ACQ
    View = 0
End Enum
