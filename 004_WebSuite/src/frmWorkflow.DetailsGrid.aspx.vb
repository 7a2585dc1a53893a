' Builds the workflow listing for this page from the WorkFlow table, with one SQL branch per
' module: time entries, expense logs, purchase orders, vendor bills, time-off requests and
' invoices. The procedure has three paths. The child-grid path lists every workflow row for one
' linked record. The schema-only path binds an empty result so the main grid shows its columns.
' The normal path reads the filter controls, builds each branch that applies, joins them with
' UNION ALL and binds the result to gridWorkFlow. Each branch keeps only the latest workflow row
' per linked record. The SQL text varies with the session's data provider for casts, case folding
' and date literals.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Mail
Imports System.Math
Imports System.Net.Mail
Imports System.Web.HttpContext
#End Region

Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' The parameters choose the path. pFillChildGrid is checked first and needs grdObj plus the
    ''' record ID. pSchemaOnly binds only the column structure. Otherwise the page's filter controls
    ''' drive the query. A non-empty ps_ParticularLinkedRecordID narrows every branch to that one
    ''' linked record. Errors are traced and swallowed, so a failed call leaves the grids as they
    ''' were.
    ''' </summary>
    Private Sub fp_getDetailsInGrid(Optional ByVal pSchemaOnly As Boolean = False, Optional ByVal ps_ParticularLinkedRecordID As String = "", Optional ByVal pFillChildGrid As Boolean = False, Optional ByVal grdObj As DataGrid = Nothing)

        ' One SQL fragment per module is built into these strings. An empty string means that
        ' module is left out of the query, and the assembly step relies on this when deciding
        ' where to place UNION ALL.
        Dim ls_SQLTETEXP As String
        Dim ls_SQLEL As String
        Dim ls_SQLPO As String
        Dim ls_SQLVB As String
        Dim ls_SQLPTO As String
        Dim ls_SQLINV As String

        Dim ldt_data As DataTable
        Dim ldt_dataParent As DataTable
        ' li_WFScreens decides which branches are built. It is first set from the incoming
        ' record's module and is then recomputed from cmbModuleId before any branch is built.
        Dim li_WFScreens As enWorkFlowScreens

        ' ls_WorkFlowAction holds the action filter as plain digits, or stays empty when any
        ' action is allowed.
        Dim ls_WorkFlowType As String
        Dim ls_WorkFlowAction As String
        Dim ls_SQLWorkFlow As String
        ' ls_SQLDateClause holds a complete BETWEEN fragment that each branch appends after
        ' EventDate; it stays empty when no time frame is chosen.
        Dim ls_SQLDateClause As String


        Dim ls_SQLTESelect As String
        Dim ls_SQLELSelect As String
        Dim ls_SQLPOSelect As String
        Dim ls_SQLVBSelect As String
        Dim ls_SQLPTOSelect As String
        Dim ls_SQLINVSelect As String

        ' ls_SQLFinal receives the union of the latest-row branches and is the statement that gets
        ' executed. ls_SQLParent is built alongside it, wrapping each branch so that it pulls
        ' every WorkFlow row for the linked records that branch selects.
        Dim ls_SQLFinal As String
        Dim ls_SQLParent As String

        Dim ls_SQLWorkFlowChild As String

        Try

            ls_SQLTETEXP = ""
            ls_WorkFlowType = ""
            ls_WorkFlowAction = ""
            ls_SQLDateClause = ""
            ls_SQLWorkFlow = ""
            ls_SQLWorkFlowChild = ""
            ' The child-grid path and the schema-only path share this base SELECT, and each
            ' appends its own WHERE clause.
            ls_SQLWorkFlow = "SELECT * FROM WorkFlow "

            If pFillChildGrid Then
                ' The ? placeholder is an OleDb positional parameter, so the "@LinkedRecordID"
                ' name below is not matched by name; only its position counts. If(...,"") turns a
                ' Nothing ID into an empty string before it is sent.
                ls_SQLWorkFlow &= " WHERE LinkedRecordID=?;"
                Dim da As New OleDbDataAdapter(ls_SQLWorkFlow, CType(Session("cnGlobal"), OleDbConnection))
                da.SelectCommand.Parameters.AddWithValue("@LinkedRecordID", If(ps_ParticularLinkedRecordID, ""))
                Dim ds As New DataSet
                da.Fill(ds)

                ' grdObj must be supplied on this path. If it is Nothing, the assignment throws
                ' and the Catch block traces the error without binding anything.
                grdObj.DataSource = ds
                grdObj.DataBind()

                Return
            End If


            ' In Visual Basic, comparing a string with Nothing using <> treats Nothing as an empty
            ' string. This test therefore holds only when both request parameters are present and
            ' non-empty.
            If Request.Params("pFromScreen") <> Nothing And Request.Params("pTEID") <> Nothing Then
                If Request.Params("pFromScreen") = "fromTEScreen" Then
                    ' Single quotes are doubled so the ID can sit inside a quoted SQL literal. The
                    ' ID is kept only on a schema-only call; otherwise it is cleared, so the
                    ' lookup below runs with an empty ID and the listing is not narrowed to one
                    ' record.
                    ps_ParticularLinkedRecordID = Replace(Request.Params("pTEID"), "'", "''")
                    If Not pSchemaOnly Then
                        ps_ParticularLinkedRecordID = ""
                    End If
                    Dim ls_sql As String = ""
                    Dim ls_WFModulID As String
                    ls_sql = " SELECT WorkFlow.EntryType FROM  WorkFlow WHERE LinkedRecordID = '" & ps_ParticularLinkedRecordID & "';"
                    ' The module code comes from the EntryType of the record's workflow rows. When
                    ' the scalar query yields an empty string, the current dropdown choice is used
                    ' instead.
                    ls_WFModulID = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))

                    If ls_WFModulID = "" Then ls_WFModulID = cmbModuleId.SelectedValue.ToString.Trim

                    ' Forcing the normal path here means a request from the time-entry screen
                    ' always gets the full listing, never the schema-only bind.
                    pSchemaOnly = False
                    ' A Supervisor value in the action-by box is cleared so it is not used as an
                    ' employee filter further down.
                    If txtActionBy.Text.ToUpper = "SUPERVISOR" Then
                        txtActionBy.Text = ""
                    End If

                    ' Each code is mapped to its screen and written back to cmbModuleId. Writing
                    ' the dropdown matters because the module test further down recomputes
                    ' li_WFScreens from the dropdown; without it the value set here would be
                    ' overwritten. Unknown codes fall back to All with the dropdown at 0.
                    Select Case ls_WFModulID
                        Case "0"
                            li_WFScreens = enWorkFlowScreens.All
                            cmbModuleId.SelectedValue = 0
                        Case "8"
                            li_WFScreens = enWorkFlowScreens.TimeEntry
                            cmbModuleId.SelectedValue = 8
                        Case "7"
                            li_WFScreens = enWorkFlowScreens.ExpenseLog
                            cmbModuleId.SelectedValue = 7
                        Case "11"
                            li_WFScreens = enWorkFlowScreens.VendorBill
                            cmbModuleId.SelectedValue = 11
                        Case "15"
                            li_WFScreens = enWorkFlowScreens.Purchase_Order
                            cmbModuleId.SelectedValue = 15
                        Case "9"
                            li_WFScreens = enWorkFlowScreens.Invoices
                            cmbModuleId.SelectedValue = 9
                        Case "16"
                            li_WFScreens = enWorkFlowScreens.PTO
                            cmbModuleId.SelectedValue = 16
                        Case Else
                            li_WFScreens = enWorkFlowScreens.All
                            cmbModuleId.SelectedValue = 0
                    End Select
                End If
            End If

            ' The condition 1=2 is never true, so no rows come back. FillSchema fills only the
            ' column definitions, which lets the grid bind and render its structure with an empty
            ' body.
            If pSchemaOnly Then
                ls_SQLWorkFlow &= " WHERE 1=2;"
                Dim da As New OleDbDataAdapter(ls_SQLWorkFlow, CType(Session("cnGlobal"), OleDbConnection))
                Dim ds As New DataSet
                da.FillSchema(ds, SchemaType.Source)

                ' The DataSet holds one empty table, and the grid binds to that table's columns.
                gridWorkFlow.DataSource = ds
                gridWorkFlow.DataBind()

                Return
            End If

            ' On the SQL provider the ID is cast to VARCHAR(255) before MAX. Other providers take
            ' MAX of the column directly.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_WorkFlowType = " MAX(CAST(WorkFlow.WorkFlowID AS VARCHAR(255))) "
            Else
                ls_WorkFlowType = " MAX(WorkFlow.WorkFlowID) "
            End If

            ' The action-by box serves as the employee filter for the time, expense, time-off and
            ' invoice branches. It serves as the vendor filter for the purchase-order and
            ' vendor-bill branches. Blank or All means no filter, and quotes are doubled so the
            ' value can sit inside a SQL literal.
            If Not txtActionBy.Text = "" And Not txtActionBy.Text = "All" Then
                ls_SQLTETEXP = Replace(txtActionBy.Text, "'", "''")
            End If

            ' For a DropDownList, Text returns the selected value, so blank, All and 0 all mean
            ' every module. Any other selected value is converted to the screen enum and picks a
            ' single branch.
            If Not cmbModuleId.Text = "" And Not cmbModuleId.Text = "All" And Not cmbModuleId.Text = "0" And Not cmbModuleId.SelectedValue Is Nothing Then
                li_WFScreens = cmbModuleId.SelectedValue
            Else
                li_WFScreens = enWorkFlowScreens.All
            End If

            ' Only text that parses as an Integer becomes the action filter, rewritten with the
            ' invariant culture so it is emitted as plain digits. A selected value of "3" gives
            ' "3", while a non-numeric value leaves the filter empty. The values -1, All and blank
            ' mean any action.
            If Not cmbActionType.Text = "" And Not cmbActionType.Text = "All" And Not cmbActionType.Text = "-1" And Not txtActionBy.Text Is Nothing Then
                Dim li_WorkFlowAction As Integer
                If Integer.TryParse(cmbActionType.SelectedValue, li_WorkFlowAction) Then
                    ls_WorkFlowAction = li_WorkFlowAction.ToString(System.Globalization.CultureInfo.InvariantCulture)
                End If
            End If

            ' Any time frame other than All or blank adds an EventDate range. fp_GetBetweenDates
            ' receives both strings. If both are still empty afterwards, a wide 1900 to 2099 range
            ' is used, written in the provider's expected form and passed through MakeUSDATE.
            If Not cmbTimeFrame.Text = "All" And Not cmbTimeFrame.Text = "" Then
                Dim ls_startDT, ls_EndDt As String

                ls_startDT = ""
                ls_EndDt = ""

                fp_GetBetweenDates(ls_startDT, ls_EndDt)

                If ls_startDT = "" And ls_EndDt = "" Then
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        ls_startDT = "Jan 01 1900"
                        ls_EndDt = "Jan 01 2099"
                    Else
                        ls_startDT = "1/1/1900"
                        ls_EndDt = "1/1/2099"
                    End If
                    ls_startDT = MakeUSDATE(ls_startDT, False)
                    ls_EndDt = MakeUSDATE(ls_EndDt, False)
                End If

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' The end date gets 23:59:59 appended so that events stamped during the final
                    ' day still fall inside the range. SQL Server takes quoted strings, while the
                    ' other provider uses #-delimited date literals.
                    ls_SQLDateClause = " Between '" & ls_startDT & "' AND '" & ls_EndDt & " 23:59:59'"
                Else
                    ls_SQLDateClause = " Between #" & ls_startDT & "# AND #" & ls_EndDt & " 23:59:59#"
                End If
            End If

            '========================================================
            ls_SQLTESelect = ""
            ' Time-entry branch. The inner GROUP BY query finds, per linked record, the newest
            ' LastUpdated along with the entry's details. Joining it back to WorkFlow on both
            ' LinkedRecordID and LastUpdated keeps only the latest workflow row. A record with
            ' rows updated at t1, t2 and t3 yields just the t3 row; two rows sharing the newest
            ' timestamp are both returned.
            If li_WFScreens = enWorkFlowScreens.TimeEntry Or li_WFScreens = enWorkFlowScreens.All Then
                ls_SQLTESelect = "SELECT WorkFlow.*, EmpID, RecordDate"

                ' Extra detail columns are added only when a single module is shown, because UNION
                ' ALL in the All view needs every branch to return the same column list.
                ' fp_CustomiseGridColumns is called so the grid layout matches those extra
                ' columns.
                If li_WFScreens <> enWorkFlowScreens.All Then
                    fp_CustomiseGridColumns(li_WFScreens)
                    ls_SQLTESelect = ls_SQLTESelect & ", ProjectID, ActivityID, Hours, Rate, Amount"
                End If

                ls_SQLTESelect = ls_SQLTESelect & " FROM (WorkFlow "
                ls_SQLTESelect = ls_SQLTESelect & " INNER JOIN "
                ls_SQLTESelect = ls_SQLTESelect & " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(TimeEntry.EmployeeID) AS EmpID, Max(TEDate) AS RecordDate"

                If li_WFScreens <> enWorkFlowScreens.All Then
                    ' Amount is hours times bill rate, plus three tax percentages applied to that
                    ' base. With 2 hours at 50, TETax1 of 5 and the other taxes at 0, the base is
                    ' 100 and the amount is 105. MAX picks the value across the record's joined
                    ' rows.
                    ls_SQLTESelect = ls_SQLTESelect & ",Max(TimeEntry.ProjectID) AS ProjectID, Max(TimeEntry.ActivityID) AS ActivityID, Max(aHours) AS Hours, Max(TECostRate) AS Rate, Max( (TEHours * TEBillRate) + ((((TEHours * TEBillRate) * TETax1) / 100) + (((TEHours * TEBillRate) * TETax2) / 100) + (((TEHours * TEBillRate) * TETax3) / 100))) AS Amount "
                End If

                ls_SQLTESelect = ls_SQLTESelect & " FROM WorkFlow "
                ls_SQLTESelect = ls_SQLTESelect & " INNER JOIN TimeEntry ON "
                ' On SQL Server the entry key is cast to VARCHAR(255) so it compares with
                ' LinkedRecordID as text. The other provider compares an upper-cased
                ' LinkedRecordID with the key directly.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQLTESelect = ls_SQLTESelect & " WorkFlow.LinkedRecordID = CAST(TimeEntry.TEID AS Varchar(255)) "
                Else
                    ls_SQLTESelect = ls_SQLTESelect & " UCASE(WorkFlow.LinkedRecordID) = TimeEntry.TEID  "
                End If
                ' EntryType limits the workflow rows to this module, using the enum's numeric
                ' value concatenated into the SQL.
                ls_SQLTESelect = ls_SQLTESelect & " WHERE EntryType = " & enWorkFlowScreens.TimeEntry

                If ls_SQLTETEXP <> "" Then
                    ls_SQLTESelect = ls_SQLTESelect & " AND TimeEntry.EmployeeID = '" & ls_SQLTETEXP & "' "
                End If

                ' Without the read-all permission, the user sees only rows they acted on or were
                ' sent, plus their own entries. With the manager permission they also see entries
                ' of employees whose EmpManager is the user. These conditions sit inside the GROUP
                ' BY query, so they decide which rows compete for the latest timestamp.
                If Session("TEAllowReadAllEmpData") = False Then
                    If Session("TEAllowReadEmpMgrData") = True Then
                        ls_SQLTESelect = ls_SQLTESelect & " AND ( (ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR (TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString.Trim & "') OR TimeEntry.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString.Trim & "')) "
                    Else
                        ls_SQLTESelect = ls_SQLTESelect & " AND ( (ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString.Trim & "') "
                    End If
                End If

                ' When a particular record is requested, the branch is narrowed to that
                ' LinkedRecordID before grouping.
                If ps_ParticularLinkedRecordID <> "" Then
                    ls_SQLTESelect = ls_SQLTESelect & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If
                ' The date and action filters also apply before grouping. The row shown for a
                ' record is therefore its latest row within the chosen period and action, not
                ' necessarily its newest row overall.
                If ls_SQLDateClause <> "" Then
                    ls_SQLTESelect = ls_SQLTESelect & " AND ( EventDate " & ls_SQLDateClause & " ) "
                End If
                If ls_WorkFlowAction <> "" Then
                    ls_SQLTESelect = ls_SQLTESelect & " AND ( WorkFlowAction = " & ls_WorkFlowAction & " ) "
                End If

                ls_SQLTESelect = ls_SQLTESelect & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_SQLTESelect = ls_SQLTESelect & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_SQLTESelect = ls_SQLTESelect & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            '========================================================
            ls_SQLEL = ""
            ' Expense-log branch, with the same latest-row shape as the time-entry branch. Its
            ' detail columns come from the ExpenseLog units, cost and charge amount.
            If li_WFScreens = enWorkFlowScreens.ExpenseLog Or li_WFScreens = enWorkFlowScreens.All Then
                ls_SQLEL = " SELECT WorkFlow.*, EmpID, RecordDate"

                If li_WFScreens <> enWorkFlowScreens.All Then
                    fp_CustomiseGridColumns(li_WFScreens)
                    ls_SQLEL = ls_SQLEL & ",ProjectID, ExpID, Units, Cost, Amount"
                End If
                ls_SQLEL = ls_SQLEL & " FROM (WorkFlow "
                ls_SQLEL = ls_SQLEL & " INNER JOIN "
                ' The expense line's EmployeeID and ELDate are exposed as EmpID and RecordDate,
                ' the same names every other branch uses, so the union's columns line up.
                ls_SQLEL = ls_SQLEL & " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(ExpenseLog.EmployeeID) AS EmpID, Max(ELDate) AS RecordDate "

                If li_WFScreens <> enWorkFlowScreens.All Then
                    ls_SQLEL = ls_SQLEL & ", Max(ExpenseLog.ProjectID) AS ProjectID, Max(ExpenseLog.ExpID) AS ExpID, Max(ELUnits) AS Units, Max(ELCost) AS Cost, Max(ELChgAmt) AS Amount "
                End If

                ls_SQLEL = ls_SQLEL & " FROM WorkFlow "
                ls_SQLEL = ls_SQLEL & " INNER JOIN ExpenseLog ON "
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQLEL = ls_SQLEL & " WorkFlow.LinkedRecordID = CAST(ExpenseLog.ELID AS Varchar(255)) "
                Else
                    ls_SQLEL = ls_SQLEL & " UCASE(WorkFlow.LinkedRecordID) = ExpenseLog.ELID "
                End If
                ls_SQLEL = ls_SQLEL & " WHERE EntryType = " & enWorkFlowScreens.ExpenseLog

                If ls_SQLTETEXP <> "" Then
                    ls_SQLEL = ls_SQLEL & " AND ExpenseLog.EmployeeID = '" & ls_SQLTETEXP & "' "
                End If
                ' Same permission scheme as time entries, driven by the expense-log session flags.
                If Session("ELAllowReadAllEmpData") = False Then
                    If Session("ELAllowReadEmpMgrData") = True Then
                        ls_SQLEL = ls_SQLEL & " AND ( (ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR (ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString.Trim & "') OR ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString.Trim & "')) "
                    Else
                        ls_SQLEL = ls_SQLEL & " AND ( (ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR ExpenseLog.EmployeeID = '" & Session("gs_UserID").ToString.Trim & "') "
                    End If
                End If

                If ps_ParticularLinkedRecordID <> "" Then
                    ls_SQLEL = ls_SQLEL & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If
                If ls_SQLDateClause <> "" Then
                    ls_SQLEL = ls_SQLEL & " AND ( EventDate " & ls_SQLDateClause & " ) "
                End If
                If ls_WorkFlowAction <> "" Then
                    ls_SQLEL = ls_SQLEL & " AND ( WorkFlowAction = " & ls_WorkFlowAction & " ) "
                End If

                ls_SQLEL = ls_SQLEL & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_SQLEL = ls_SQLEL & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_SQLEL = ls_SQLEL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            '========================================================
            ls_SQLPO = ""
            ' Purchase-order branch. PurchaseOrder here is a derived table, not the base table: it
            ' groups order lines per POID, so Amount is the order total of Units times Rate. An
            ' order with lines of 3 × 10 and 1 × 5 totals 35. An order with no detail lines drops
            ' out because of the inner join.
            If li_WFScreens = enWorkFlowScreens.Purchase_Order Or li_WFScreens = enWorkFlowScreens.All Then
                ls_SQLPO = " SELECT WorkFlow.*, EmpID, RecordDate"

                If li_WFScreens <> enWorkFlowScreens.All Then
                    fp_CustomiseGridColumns(li_WFScreens)
                    ls_SQLPO = ls_SQLPO & ", PONumber, Amount"
                End If

                ls_SQLPO = ls_SQLPO & " FROM (WorkFlow "
                ls_SQLPO = ls_SQLPO & " INNER JOIN "
                ' VendorID is aliased as EmpID so this branch's columns line up with the
                ' employee-based branches in the union.
                ls_SQLPO = ls_SQLPO & " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(PurchaseOrder.VendorID) AS EmpID, Max(PODate) AS RecordDate "

                If li_WFScreens <> enWorkFlowScreens.All Then
                    ls_SQLPO = ls_SQLPO & ", Max(PurchaseOrder.PONumber) AS PONumber, MAX(PurchaseOrder.Amount) AS Amount"
                End If

                ls_SQLPO = ls_SQLPO & " FROM WorkFlow "
                ls_SQLPO = ls_SQLPO & " INNER JOIN (SELECT PurchaseOrder.POID, MAX(PurchaseOrder.PODate) AS PODate, MAX(PurchaseOrder.VendorID) AS VendorID, MAX(PurchaseOrder.PONumber) AS PONumber, SUM(PurchaseOrderDetail.Units*PurchaseOrderDetail.Rate) AS Amount FROM PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID=PurchaseOrderDetail.POID"
                ls_SQLPO = ls_SQLPO & " GROUP BY PurchaseOrder.POID) PurchaseOrder ON "

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQLPO = ls_SQLPO & " WorkFlow.LinkedRecordID = CAST(PurchaseOrder.POID AS Varchar(255)) "
                Else
                    ls_SQLPO = ls_SQLPO & " UCASE(WorkFlow.LinkedRecordID) = PurchaseOrder.POID "
                End If
                ls_SQLPO = ls_SQLPO & " WHERE EntryType = " & enWorkFlowScreens.Purchase_Order

                ' For purchase orders, the action-by filter is matched against the vendor ID.
                If ls_SQLTETEXP <> "" Then
                    ls_SQLPO = ls_SQLPO & " AND PurchaseOrder.VendorID = '" & ls_SQLTETEXP & "' "
                End If

                If ps_ParticularLinkedRecordID <> "" Then
                    ls_SQLPO = ls_SQLPO & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If
                If ls_SQLDateClause <> "" Then
                    ls_SQLPO = ls_SQLPO & " AND ( EventDate " & ls_SQLDateClause & " ) "
                End If
                If ls_WorkFlowAction <> "" Then
                    ls_SQLPO = ls_SQLPO & " AND ( WorkFlowAction = " & ls_WorkFlowAction & " ) "
                End If

                ls_SQLPO = ls_SQLPO & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_SQLPO = ls_SQLPO & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_SQLPO = ls_SQLPO & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            '========================================================
            ls_SQLVB = ""
            ' Vendor-bill branch. VendorBill is a derived table that sums TECostRate times TEHours
            ' from TimeExpense rows per bill, so bills with no TimeExpense rows are excluded by
            ' the inner join. The vendor ID is again exposed as EmpID.
            If li_WFScreens = enWorkFlowScreens.VendorBill Or li_WFScreens = enWorkFlowScreens.All Then
                ls_SQLVB = " SELECT WorkFlow.*, EmpID, RecordDate"

                ' Inside this block, testing for VendorBill is equivalent to testing for not All,
                ' since only those two values reach here.
                If li_WFScreens = enWorkFlowScreens.VendorBill Then
                    fp_CustomiseGridColumns(li_WFScreens)
                    ls_SQLVB = ls_SQLVB & ",BillNumber, Amount"
                End If
                ls_SQLVB = ls_SQLVB & " FROM (WorkFlow "
                ls_SQLVB = ls_SQLVB & " INNER JOIN "
                ls_SQLVB = ls_SQLVB & " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(VendorBill.VendorID) AS EmpID, Max(BillDate) AS RecordDate "

                If li_WFScreens = enWorkFlowScreens.VendorBill Then
                    ls_SQLVB = ls_SQLVB & ",Max(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.Amount) AS Amount"
                End If

                ls_SQLVB = ls_SQLVB & " FROM WorkFlow "
                ls_SQLVB = ls_SQLVB & " INNER JOIN (SELECT VendorBill.VendorBillID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillNumber) AS BillNumber, SUM(TECostRate*TEHours) AS Amount"
                ls_SQLVB = ls_SQLVB & " FROM VendorBill INNER JOIN TimeExpense ON VendorBill.VendorBillID=TimeExpense.VendorBillID GROUP BY VendorBill.VendorBillID) VendorBill ON "

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQLVB = ls_SQLVB & " WorkFlow.LinkedRecordID = CAST(VendorBill.VendorBillID AS Varchar(255)) "
                Else
                    ls_SQLVB = ls_SQLVB & " UCASE(WorkFlow.LinkedRecordID) = VendorBill.VendorBillID  "
                End If
                ls_SQLVB = ls_SQLVB & " WHERE EntryType = " & enWorkFlowScreens.VendorBill

                If ls_SQLTETEXP <> "" Then
                    ls_SQLVB = ls_SQLVB & " AND VendorBill.VendorID = '" & ls_SQLTETEXP & "' "
                End If

                If ps_ParticularLinkedRecordID <> "" Then
                    ls_SQLVB = ls_SQLVB & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If
                If ls_SQLDateClause <> "" Then
                    ls_SQLVB = ls_SQLVB & " AND ( EventDate " & ls_SQLDateClause & " ) "
                End If
                If ls_WorkFlowAction <> "" Then
                    ls_SQLVB = ls_SQLVB & " AND ( WorkFlowAction = " & ls_WorkFlowAction & " ) "
                End If

                ls_SQLVB = ls_SQLVB & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_SQLVB = ls_SQLVB & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_SQLVB = ls_SQLVB & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            '========================================================
            ls_SQLPTO = ""
            ' Time-off branch. Hours comes from TotalHours, and RecordDate comes from
            ' DateRequested.
            If li_WFScreens = enWorkFlowScreens.PTO Or li_WFScreens = enWorkFlowScreens.All Then
                ls_SQLPTO = " SELECT WorkFlow.*, EmpID, RecordDate"
                If li_WFScreens = enWorkFlowScreens.PTO Then
                    fp_CustomiseGridColumns(li_WFScreens)
                    ls_SQLPTO = ls_SQLPTO & ",Hours"
                End If

                ls_SQLPTO = ls_SQLPTO & " FROM (WorkFlow "
                ls_SQLPTO = ls_SQLPTO & " INNER JOIN "
                ' PTORequests supplies the employee and the requested date under the shared EmpID
                ' and RecordDate names.
                ls_SQLPTO = ls_SQLPTO & " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(PTORequests.EmployeeID) AS EmpID, Max(DateRequested) AS RecordDate "

                If li_WFScreens = enWorkFlowScreens.PTO Then
                    ls_SQLPTO = ls_SQLPTO & ",Max(TotalHours) AS Hours "
                End If

                ls_SQLPTO = ls_SQLPTO & " FROM WorkFlow "
                ls_SQLPTO = ls_SQLPTO & " INNER JOIN PTORequests ON "

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQLPTO = ls_SQLPTO & " WorkFlow.LinkedRecordID = CAST(PTORequests.PTOID AS Varchar(255)) "
                Else
                    ls_SQLPTO = ls_SQLPTO & " UCASE(WorkFlow.LinkedRecordID) = PTORequests.PTOID  "
                End If
                ls_SQLPTO = ls_SQLPTO & " WHERE EntryType = " & enWorkFlowScreens.PTO

                If ls_SQLTETEXP <> "" Then
                    ls_SQLPTO = ls_SQLPTO & " AND  PTORequests.EmployeeID = '" & ls_SQLTETEXP & "' "
                End If

                ' Same permission scheme as the time-entry branch, driven by the time-off session
                ' flags.
                If Session("PTOAllowReadAllEmpData") = False Then
                    If Session("PTOAllowReadEmpMgrData") = True Then
                        ls_SQLPTO = ls_SQLPTO & "AND ( (ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR (PTORequests.EmployeeID = '" & Session("gs_UserID").ToString.Trim & "') OR PTORequests.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString.Trim & "')) "
                    Else
                        ls_SQLPTO = ls_SQLPTO & "AND ( (ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR PTORequests.EmployeeID = '" & Session("gs_UserID").ToString.Trim & "') "
                    End If
                End If


                If ps_ParticularLinkedRecordID <> "" Then
                    ls_SQLPTO = ls_SQLPTO & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If
                If ls_SQLDateClause <> "" Then
                    ls_SQLPTO = ls_SQLPTO & " AND ( EventDate " & ls_SQLDateClause & " ) "
                End If
                If ls_WorkFlowAction <> "" Then
                    ls_SQLPTO = ls_SQLPTO & " AND ( WorkFlowAction = " & ls_WorkFlowAction & " ) "
                End If

                ls_SQLPTO = ls_SQLPTO & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_SQLPTO = ls_SQLPTO & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_SQLPTO = ls_SQLPTO & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            '========================================================
            ls_SQLINV = ""
            ' Invoice branch. Linked records are matched to TransactionTable by invoice number
            ' directly, without the provider-specific cast, so for this module LinkedRecordID is
            ' compared with TransactionInvNum.
            If li_WFScreens = enWorkFlowScreens.Invoices Or li_WFScreens = enWorkFlowScreens.All Then
                ls_SQLINV = " SELECT WorkFlow.*, EmpID, RecordDate"
                If li_WFScreens = enWorkFlowScreens.Invoices Then
                    fp_CustomiseGridColumns(li_WFScreens)
                    ls_SQLINV = ls_SQLINV & ",TransactionInvNum, ClientID, ProjectID, TransactionInvBillAmt"
                End If

                ls_SQLINV = ls_SQLINV & " FROM (WorkFlow "
                ls_SQLINV = ls_SQLINV & " INNER JOIN "
                ' Invoice rows expose the transaction's employee and InvoiceDate under the shared
                ' EmpID and RecordDate names.
                ls_SQLINV = ls_SQLINV & " (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated, Max(TransactionTable.EmployeeID) AS EmpID, Max(InvoiceDate) AS RecordDate "

                If li_WFScreens = enWorkFlowScreens.Invoices Then
                    ls_SQLINV = ls_SQLINV & ",MAX(TransactionTable.TransactionInvNum) AS TransactionInvNum, MAX(TransactionTable.ClientID) AS ClientID, MAX(TransactionTable.ProjectID) AS ProjectID, MAX(TransactionTable.TransactionInvBillAmt) AS TransactionInvBillAmt "
                End If

                ls_SQLINV = ls_SQLINV & " FROM WorkFlow "
                ls_SQLINV = ls_SQLINV & " INNER JOIN TransactionTable ON "
                ls_SQLINV = ls_SQLINV & " WorkFlow.LinkedRecordID = TransactionTable.TransactionInvNum "
                ls_SQLINV = ls_SQLINV & " WHERE EntryType = " & enWorkFlowScreens.Invoices

                If ls_SQLTETEXP <> "" Then
                    ls_SQLINV = ls_SQLINV & " AND TransactionTable.EmployeeID = '" & ls_SQLTETEXP & "' "
                End If

                ' Invoices have a single read restriction with no manager variant. Without the
                ' read-all flag, only rows the user acted on or was sent, or whose transaction
                ' employee is the user, remain.
                If Session("INVAllowReadAllEmpData") = False Then
                    ls_SQLINV = ls_SQLINV & " AND ( (ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR TransactionTable.EmployeeID ='" & Session("gs_UserID").ToString.Trim & "') "
                End If

                If ps_ParticularLinkedRecordID <> "" Then
                    ls_SQLINV = ls_SQLINV & " AND WorkFlow.LinkedRecordID = '" & ps_ParticularLinkedRecordID & "' "
                End If
                If ls_SQLDateClause <> "" Then
                    ls_SQLINV = ls_SQLINV & " AND ( EventDate " & ls_SQLDateClause & " ) "
                End If
                If ls_WorkFlowAction <> "" Then
                    ls_SQLINV = ls_SQLINV & " AND ( WorkFlowAction = " & ls_WorkFlowAction & " ) "
                End If

                ls_SQLINV = ls_SQLINV & " GROUP BY WorkFlow.LinkedRecordID) AS WF"
                ls_SQLINV = ls_SQLINV & " ON (WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_SQLINV = ls_SQLINV & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
            End If

            ldt_data = Nothing
            ldt_dataParent = New DataTable

            ls_SQLFinal = ""
            ls_SQLParent = ""

            ' Branches are appended in a fixed order: time entry, expense log, purchase order,
            ' vendor bill, time off, invoice. Each UNION ALL is inserted only when the branch just
            ' before it is non-empty. In the All view every branch is present, and in a
            ' single-module view only one is, so the result is either a full union or a lone
            ' SELECT.
            If ls_SQLTESelect <> "" Then
                ls_SQLFinal = ls_SQLTESelect
                ' The parent query reuses the branch as a derived table named WFParent and joins
                ' WorkFlow on LinkedRecordID alone. It therefore returns every workflow row, not
                ' just the latest, for each record the branch selected, with the branch's EmpID
                ' and RecordDate attached.
                ls_SQLParent = "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_SQLParent = ls_SQLParent & " FROM WorkFlow INNER JOIN (" & ls_SQLTESelect & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"

                ' The permission check is repeated at this outer level over the wider row set,
                ' comparing the user with the EmpID that the branch produced.
                If Session("TEAllowReadAllEmpData") = False Then
                    If Session("TEAllowReadEmpMgrData") = True Then
                        ls_SQLParent = ls_SQLParent & " WHERE ( (WorkFlow.ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR (EmpID = '" & Session("gs_UserID").ToString.Trim & "') OR EmpID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString.Trim & "')) "
                    Else
                        ls_SQLParent = ls_SQLParent & " WHERE ( (WorkFlow.ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR EmpID = '" & Session("gs_UserID").ToString.Trim & "') "
                    End If
                End If
            End If

            ' Each later part repeats the same two-string append, and the UNION ALL goes into both
            ' strings together so they stay in step.
            If ls_SQLEL <> "" Then
                If ls_SQLTESelect <> "" Then
                    ls_SQLFinal = ls_SQLFinal & " UNION ALL "
                    ls_SQLParent = ls_SQLParent & " UNION ALL "
                End If
                ls_SQLFinal = ls_SQLFinal & ls_SQLEL

                ls_SQLParent = ls_SQLParent & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_SQLParent = ls_SQLParent & " FROM WorkFlow INNER JOIN (" & ls_SQLEL & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"

                If Session("ELAllowReadAllEmpData") = False Then
                    If Session("ELAllowReadEmpMgrData") = True Then
                        ls_SQLParent = ls_SQLParent & " WHERE ( (WorkFlow.ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR (EmpID = '" & Session("gs_UserID").ToString.Trim & "') OR EmpID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString.Trim & "')) "
                    Else
                        ls_SQLParent = ls_SQLParent & " WHERE ( (WorkFlow.ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR EmpID = '" & Session("gs_UserID").ToString.Trim & "') "
                    End If
                End If
            End If

            If ls_SQLPO <> "" Then
                If ls_SQLEL <> "" Then
                    ls_SQLFinal = ls_SQLFinal & " UNION ALL "
                    ls_SQLParent = ls_SQLParent & " UNION ALL "
                End If
                ls_SQLFinal = ls_SQLFinal & ls_SQLPO

                ls_SQLParent = ls_SQLParent & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_SQLParent = ls_SQLParent & " FROM WorkFlow INNER JOIN (" & ls_SQLPO & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"
            End If

            If ls_SQLVB <> "" Then
                If ls_SQLPO <> "" Then
                    ls_SQLFinal = ls_SQLFinal & " UNION ALL "
                    ls_SQLParent = ls_SQLParent & " UNION ALL "
                End If
                ls_SQLFinal = ls_SQLFinal & ls_SQLVB

                ls_SQLParent = ls_SQLParent & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_SQLParent = ls_SQLParent & " FROM WorkFlow INNER JOIN (" & ls_SQLVB & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"
            End If

            If ls_SQLPTO <> "" Then
                If ls_SQLVB <> "" Then
                    ls_SQLFinal = ls_SQLFinal & " UNION ALL "
                    ls_SQLParent = ls_SQLParent & " UNION ALL "
                End If
                ls_SQLFinal = ls_SQLFinal & ls_SQLPTO

                ls_SQLParent = ls_SQLParent & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_SQLParent = ls_SQLParent & " FROM WorkFlow INNER JOIN (" & ls_SQLPTO & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"

                If Session("PTOAllowReadAllEmpData") = False Then
                    If Session("PTOAllowReadEmpMgrData") = True Then
                        ls_SQLParent = ls_SQLParent & " WHERE ( (WorkFlow.ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR (EmpID = '" & Session("gs_UserID").ToString.Trim & "') OR EmpID in (Select EmployeeID from Employee where EmpManager='" & Session("gs_UserID").ToString.Trim & "')) "
                    Else
                        ls_SQLParent = ls_SQLParent & " WHERE ( (WorkFlow.ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR EmpID = '" & Session("gs_UserID").ToString.Trim & "') "
                    End If
                End If
            End If

            If ls_SQLINV <> "" Then
                If ls_SQLPTO <> "" Then
                    ls_SQLFinal = ls_SQLFinal & " UNION ALL "
                    ls_SQLParent = ls_SQLParent & " UNION ALL "
                End If
                ls_SQLFinal = ls_SQLFinal & ls_SQLINV

                ls_SQLParent = ls_SQLParent & "SELECT WorkFlow.*, WFParent.EmpID, WFParent.RecordDate "
                ls_SQLParent = ls_SQLParent & " FROM WorkFlow INNER JOIN (" & ls_SQLINV & ") AS WFParent ON WorkFlow.LinkedRecordID = WFParent.LinkedRecordID"

                If Session("INVAllowReadAllEmpData") = False Then
                    ls_SQLParent = ls_SQLParent & " WHERE ( (WorkFlow.ActionBy = '" & Session("gs_UserID").ToString.Trim & "' OR WorkFlow.SentTo = '" & Session("gs_UserID").ToString.Trim & "') OR EmpID ='" & Session("gs_UserID").ToString.Trim & "') "
                End If
            End If

            ' If no branch was built, for example when the module value matches none of the six
            ' screens nor All, the procedure ends without rebinding the grid.
            If ls_SQLFinal = "" Then Exit Sub

            ' In the All view, the grid columns are customised once here; single-module views
            ' already did so inside their branch. After a UNION, ORDER BY must name result
            ' columns, so bare names are used there. The single-SELECT form qualifies them with
            ' WorkFlow because the WF derived table also has a LinkedRecordID. Sorting by
            ' LinkedRecordID then LastUpdated keeps each record's rows together in time order.
            If li_WFScreens = enWorkFlowScreens.All Then
                fp_CustomiseGridColumns(li_WFScreens)
                ls_SQLFinal = ls_SQLFinal & " ORDER BY LinkedRecordID, LastUpdated ASC"
                ls_SQLParent = ls_SQLParent & " ORDER BY LinkedRecordID, WorkflowType, LastUpdated ASC "
            Else
                ls_SQLFinal = ls_SQLFinal & " ORDER BY WorkFlow.LinkedRecordID, WorkFlow.LastUpdated ASC "
                ls_SQLParent = ls_SQLParent & " ORDER BY WorkFlow.LinkedRecordID, WorkFlow.WorkflowType, WorkFlow.LastUpdated ASC "
            End If

            ls_SQLFinal = ls_SQLFinal & ";"
            ls_SQLParent = ls_SQLParent & ";"

            If ls_SQLFinal = "" Then Exit Sub

            ' The latest-row statement runs through gf_GetDataTable2 on the session's OleDb
            ' connection. Each resulting row is one linked record's latest matching workflow
            ' state, and the table is bound to the main grid.
            ldt_dataParent = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQLFinal)
            ldt_dataParent.TableName = "WorkFlowParent"

            gridWorkFlow.DataSource = ldt_dataParent
            gridWorkFlow.DataBind()


        Catch Ex As Exception
            ' Exceptions are written to the trace listeners and not rethrown. A failing query or a
            ' missing grid therefore leaves the page showing its previous grid contents, with no
            ' error shown to the user.
            System.Diagnostics.Trace.TraceError(Ex.ToString())
        End Try
    End Sub

End Class
