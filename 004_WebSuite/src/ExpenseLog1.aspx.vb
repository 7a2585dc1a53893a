' Shows a paged grid of ExpenseLog rows for one employee, project or vendor, chosen by a view-mode
' combo, with optional billable, non-billable, cost and unit totals underneath.
' cmbViewBy_SelectedIndexChanged relabels the two ID boxes, calls fp_Refresh, then configures
' obj_GetDataTable and caches five lookup tables in session for the page's callbacks. fp_Refresh
' builds the WHERE clause in Session("EL_Where") from the chosen item, date, approval and
' query-string filters. It counts matching rows for the pager, fetches one page into the grid and
' runs SUM queries for the totals panel. The count, page and totals queries all reuse EL_Where
' together with Session("gs_EmpFilter") and Session("cnGlobal"), so EL_Where must be complete
' before any of them runs.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web
Imports System.Web.HttpContext
Imports Jayrock.Json.Conversion
Imports System.Web.UI


Partial Public Class EL1 : Inherits System.Web.UI.Page : Implements ICallbackEventHandler

    ''' <summary>
    ''' Both ID boxes and txtExpense are emptied before fp_Refresh is called. Unless the referrer is
    ''' InvoiceDetails.aspx, fp_Refresh then finds txtEmpProj empty, hides the grid and exits early,
    ''' so a mode change leaves an empty view until an item is picked.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        ' Populate the data bound grid based on the View Mode
        ' - If 'Employee' is selected
        ' Text on the view mode combo box has change to employee
        ' - If 'Project' then the opposite
        txtEmpProj.Text = String.Empty
        txtEmpProj2.Text = String.Empty
        txtExpense.Text = String.Empty
        ' Modes 0 and 2 both store the employee label in Session("ViewBy"), though mode 2 shows
        ' the vendor label on the first box. Only mode 1 enables txtExpense, and mode 1 labels the
        ' second box as employee/vendor.
        If cmbViewBy.SelectedIndex = 0 Then ' Module was opened from Employee section of the menu tree         
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":" 'Module was opened from Employee option on tree
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        ElseIf cmbViewBy.SelectedIndex = 1 Then ' Module was opened from the Project section of the menu tree
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            txtExpense.Enabled = True
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        End If
        ' Must run after the labels and Session("ViewBy") are set, because it reads the view mode
        ' and the cleared text boxes.
        fp_Refresh()

        ' PROPORTION EMPLOYEE AND PROJECT IDs IN CASE THEY GET SWAPPED DYNAMICALLY
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            ' In modes 0 and 2 the first box holds the employee or vendor ID and the second the
            ' project; mode 1 swaps them. Because both boxes were just cleared, both IDs are empty
            ' strings at this point.
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
        End If
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' Falls back to a 1000-record cap when no MaximumRecords value is in session.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        ' Project control defaults to True and is rechecked against the database only when the box
        ' holding the project ID is non-empty: txtEmpProj in mode 1, txtEmpProj2 otherwise.
        Session("UseProjectCtrl") = True
        If cmbViewBy.SelectedIndex = 1 Then 'project screen
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        Else
            If txtEmpProj2.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        End If
        ' assign dropdown values to data-structure variables
        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giEL_ApplyPConEC")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")

        ' save objects into dataset
        Session("ExpEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
        Session("ExpEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
        Session("ExpVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Vendors, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
        Session("ExpProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Expenses, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.ExpenseLogPage, "")
        ' Clearing these keys right after reloading the cached tables drops any values recorded
        ' under the previous view mode.
        Session("LastAjaxSenderID") = Nothing
        Session("LastAjaxEmployeeID") = Nothing
        Session("LastAjaxProjectID") = Nothing
        Session("LastAjaxFilterOn") = Nothing
        Session("LastAjaxExpenseID") = Nothing

    End Sub

    ''' <summary>
    ''' PageNumber 0 means the first page, and the same value is passed on to gf_GetDataTable to
    ''' pick which rows to fetch.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal PageNumber As Integer = 0)
        ' -- PURPOSE : This function refreshes the entire form
        txtBufferState.Value = "0"

        ' In "New" view mode the grid, filters and totals are left untouched.
        If Session("ViewMode") = "New" Then
            Exit Sub
        End If

        ' - if there is no input yet
        If Me.Page.Request.UrlReferrer Is Nothing OrElse Me.Page.Request.UrlReferrer.ToString.Contains("InvoiceDetails.aspx") = False Then
            If txtEmpProj.Text = String.Empty Then
                gridEL.Visible = False
                gridEL.Style.Add("display", "none")
                gridEL.Style.Add("top", "640px")
                txtMsg.Style.Add("display", "block")
                pnlTotal.Style.Item("visibility") = "hidden" 'shold hide 
                pnlTotal.Style.Item("display") = "none" 'shold hide
                chkShowTotals.Checked = False
                Exit Sub
            End If
        End If

        ' -- Initialize the page # if it isn't set yet
        If PageNumber = 0 Then
            gridEL.CurrentPageIndex = 0
        Else
            gridEL.CurrentPageIndex = PageNumber
        End If

        ' -- Initialize the PageSize
        gridEL.PageSize = ddRows.SelectedValue

        Dim recCount As Integer
        Dim sSD As String
        Dim sDateFilter As String
        Dim sItemID As String

        ' -- Assign selected EMPLOYEE/PROJECT to text and session variables
        sItemID = txtEmpProj.Text
        Session("ItemID") = sItemID ' Session Variable used on the Expense Log Details Page - ELD - to determine which info is being shown - i.e. Employee's timelog info or project's timelog info.

        ' -- Build DATE variables
        sSD = mdlGProc.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' -- Date Filter
        sDateFilter = GetDateFilter(sItemID, sSD, False, "", "")

        ' -- Build the WHERE clause for subsequent 
        '    SELECT Statements based both on the EMPLOYEE/PROJECT selected and the date
        '    --- View = Employee ---
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2% Then
            ' Single quotes in the ID are doubled so they stay inside the SQL literal, for example
            ' O'Neil becomes 'O''Neil'. Column 4 is shown and column 5 hidden here; the project
            ' branch does the reverse.
            Session("EL_Where") = " WHERE ExpenseLog.EmployeeID = '" & Replace(sItemID, "'", "''") & "' AND " & sDateFilter & " "
            gridEL.Columns(4).Visible = True
            gridEL.Columns(5).Visible = False
            fp_GetCurrentIDs()
        ElseIf Not (Request.QueryString("ShowExpenseEntryDetails") = "") Then
            Dim sProjectID As String = ""
            Dim sDateFrom As String = ""
            Dim sDateTo As String = ""
            Dim sInvoiceNumber As String = ""
            sProjectID = Request.QueryString("ShowExpenseEntryDetails")
            sDateFrom = mdlGProc.MakeUSDATE(Request.QueryString("DateFrom"), False)
            sDateTo = mdlGProc.MakeUSDATE(Request.QueryString("DateTo"), False)
            sInvoiceNumber = Request.QueryString("InvoiceNo")
            txtEmpProj.Text = sProjectID
            Session("EL_Select") = "SELECT ExpenseLog.ELID, ExpenseLog.ELDate, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpenseLog.ExpID, ExpenseLog.ELUnits, ExpenseLog.ELCost, ExpenseLog.ELDescription, ExpenseLog.ELChgAmt, ExpenseLog.ELBillable, ExpenseLog.ELPosted, ExpenseLog.ELBilled, ExpenseLog.ELMemoFlag,ExpenseLog.VendorBillID,ExpenseLog.CreatedOn,ExpenseLog.ELCostForeign,CurrencyMultiplier.CurrencySymbol,TransactionTable.TransactionInvNum, "
            Session("EL_Select") += "ExpenseLog.ELCostForeign AS ForeignAmount "
            Session("EL_Select") += " FROM (ExpenseLog LEFT JOIN CurrencyMultiplier ON ExpenseLog.CurrencyID = CurrencyMultiplier.CurrencyID) "
            Session("EL_Select") += " INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID"
            Session("EL_Where") = " WHERE ExpenseLog.ProjectID = '" & Replace(sProjectID, "'", "''") & "'"
            ' SQL Server dates are quoted with apostrophes. Every other provider gets #-delimited
            ' dates, with any # stripped from the value first.
            Select Case Session("gs_DataProvider").ToUpper
                Case "SQL"
                    Session("EL_Where") += " AND ExpenseLog.ELDate BETWEEN '" & Replace(sDateFrom, "'", "''") & "' AND "
                    Session("EL_Where") += "'" & Replace(sDateTo, "'", "''") & "'"
                Case Else
                    Session("EL_Where") += " AND ExpenseLog.ELDate BETWEEN #" & Replace(sDateFrom, "#", "") & "# AND "
                    Session("EL_Where") += "#" & Replace(sDateTo, "#", "") & "#"
            End Select
            Session("EL_Where") += " AND TransactionTable.TransactionInvNum='" & Replace(sInvoiceNumber, "'", "''") & "'"
            gridEL.Columns(17).Visible = True
        Else
            '    --- View = Project ---
            gridEL.Columns(17).Visible = False
            Session("EL_Where") = " WHERE ProjectID = '" & Replace(sItemID, "'", "''") & "' AND " & sDateFilter & " "
            gridEL.Columns(4).Visible = False
            gridEL.Columns(5).Visible = True
            fp_GetCurrentIDs()
        End If

        ' Apply the approval filters
        Session("EL_Where") = Session("EL_Where") & gf_ApplyApprovalFiltersEL(ddApplyFilters) & " "
        ' The ShowSubmitted filters apply to one refresh only. After they are appended the four
        ' keys are reset, so the next refresh goes through fp_BuildEmpMgrFilterString instead.
        ' ApprovedBy is skipped for the SUPERVISOR user and for the Rejected filter.
        If Session("ShowSubmitted") = True Then
            If Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") And Session("SelectSubmittedFilter") <> "Rejected" Then
                Session("EL_Where") += Session("ApprovedBy")
            End If
            If Session("ShowOnlyEmployee") <> "" Then
                Session("EL_Where") += " AND (EmployeeID = '" & Session("ShowOnlyEmployee") & "') "
            End If
            Session("ShowSubmitted") = False
            Session("ApprovedBy") = ""
            Session("ShowOnlyEmployee") = ""
            Session("SelectSubmittedFilter") = Nothing
        Else
            fp_BuildEmpMgrFilterString()
        End If


        ' Make the query and Set the data grid's data source

        Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("gs_EmpFilter") & Session("EL_OrderByEL") & ";"

        Dim sSQL As String
        Dim sRecCount As String
        ' The count must use the same FROM as the data query. In details mode EL_Where refers to
        ' TransactionTable, so the join is needed there.
        If Not (Request.QueryString("ShowExpenseEntryDetails") = "") Then
            sSQL = "SELECT COUNT(ExpenseLog.ExpID) FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        Else
            sSQL = "SELECT COUNT(ExpID) FROM ExpenseLog " & Session("EL_Where") & Session("gs_EmpFilter") & ";"
        End If
        sRecCount = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
        ' An empty scalar result counts as 1 rather than 0. VirtualItemCount gives the pager the
        ' full row total, because dt holds only the current page.
        If sRecCount = "" Then
            recCount = 1
        Else
            recCount = CInt(sRecCount)
        End If
        gridEL.VirtualItemCount = recCount
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("EL_sSQL"), PageNumber,
                             ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridEL, dt)
        fp_Bind_VendorBillImage()
        ' A Nothing table falls to the Else branch and shows the grid. The totals panel is shown
        ' here only if chkShowTotals is both enabled and checked.
        If Not dt Is Nothing AndAlso dt.Rows.Count <= 0 Then
            txtMsg.Style.Add("display", "block")
            gridEL.Visible = False
            gridEL.Style.Add("display", "none")
            gridEL.Style.Add("top", "640px")
            pnlTotal.Style.Item("visibility") = "hidden" 'shold hide 
            pnlTotal.Style.Item("display") = "none" 'shold hide
            chkShowTotals.Checked = False
        Else
            txtMsg.Style.Add("display", "none")
            gridEL.Visible = True
            gridEL.Style.Add("display", "block")
            gridEL.Style.Add("top", "96px")
            If chkShowTotals.Enabled = True And chkShowTotals.Checked = True Then
                pnlTotal.Style.Item("visibility") = "visible"
                pnlTotal.Style.Item("display") = "block"
            End If
        End If

        ' From here to the end of the method, a failing statement is skipped and the next one
        ' runs. A failed totals query therefore leaves its label with whatever text it already
        ' had.
        On Error Resume Next
        fp_SetSecurity()

        Dim s_SQL As String = ""
        Dim sCount As String
        Dim sFrom As String = "ExpenseLog "
        ' Mirrors the count query's FROM so that the totals see the same rows as the grid.
        If Not (Request.QueryString("ShowExpenseEntryDetails") = "") Then
            sFrom = "ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID "
        End If

        ' -- Show Totals (per page)
        If Session("DoNotShowTotalsSys") = False Then
            If chkShowTotals.Checked Then
                pnlTotal.Style.Item("visibility") = "visible"
                pnlTotal.Style.Item("display") = "block"
            End If
            ' -- AMOUNT TOTALS ---------------------------------------
            sCount = ""
            Dim sUnitsCount As String = ""

            ' -- Billable Amount
            s_SQL = "SELECT SUM(ELChgAmt)  as Amount FROM " & sFrom & Session("EL_Where") & Session("gs_EmpFilter") & " "
            ' Billable rows have ELBillable = -1 and non-billable rows have 0. Both amount totals
            ' sum ELChgAmt.
            s_SQL += "AND (ELBillable = -1);"
            sCount = gf_ExecuteQueryScalar(s_SQL, Session("cnGlobal"))
            ' SUM over no rows returns empty, which is shown as zero using the current culture's
            ' currency decimal digits.
            If sCount = "0" Or sCount = "" Then
                lblTotalBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalBillableAmt.Text = FormatCurrency(sCount, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            ' -- Non Billable Amount
            s_SQL = "SELECT SUM(ELChgAmt)  as Amount FROM " & sFrom & Session("EL_Where") & Session("gs_EmpFilter") & " "
            s_SQL += "AND (ELBillable = 0);"
            sCount = gf_ExecuteQueryScalar(s_SQL, Session("cnGlobal"))
            If sCount = "0" Or sCount = "" Then
                lblTotalNonBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalNonBillableAmt.Text = FormatCurrency(sCount, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            ' -- Cost Amount
            s_SQL = "SELECT SUM (ELCost*ELUnits) FROM " & sFrom & Session("EL_Where") & Session("gs_EmpFilter") & ";"
            sCount = gf_ExecuteQueryScalar(s_SQL, Session("cnGlobal"))
            If sCount = "0" Or sCount = "" Then
                lblTotalCostAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalCostAmt.Text = FormatCurrency(sCount, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            ' -- UNITS TOTAL
            ' Total units
            sCount = gf_ExecuteQueryScalar("SELECT SUM(ELUnits) FROM " & sFrom & Session("EL_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
            If sCount = "" Then
                sCount = "0"
            End If
            lblTotalUnits.Visible = True
            ' sCount holds the total units here and is reused as the divisor for the billable
            ' percentage.
            lblTotalUnits.Text = FormatNumber(sCount, Session("DecimalPlacesForUnits"))

            ' Billable Units
            s_SQL = "SELECT SUM(ELUnits) FROM " & sFrom & Session("EL_Where") & Session("gs_EmpFilter") & " "
            s_SQL += "AND (ELBillable = -1);"
            sUnitsCount = gf_ExecuteQueryScalar(s_SQL, Session("cnGlobal"))
            If sUnitsCount = "" Then
                sUnitsCount = "0"
            End If
            lblTotalUnits.Visible = True
            lblTotalBillablePerc.Visible = True
            lblBillableUnits.Visible = True
            lblNonBillableUnits.Visible = True
            ' Zero total units skips the division. Otherwise, with 8 total and 6 billable units,
            ' 100 * 6 / 8 gives 75, formatted to No_Decimals places, such as "75%" with 0 places.
            If sCount = "0" Or sCount = "" Then
                lblTotalBillablePerc.Text = 0
                lblBillableUnits.Text = 0
            Else
                lblTotalBillablePerc.Text = FormatNumber(100 * CDbl(sUnitsCount) / CDbl(sCount), CInt(Session("No_Decimals"))) & "%"
                ' The billable and non-billable unit counts show the raw scalar text, unlike the
                ' formatted total units.
                lblBillableUnits.Text = sUnitsCount
            End If

            ' Non-billable Units
            s_SQL = "SELECT SUM(ELUnits) FROM " & sFrom & Session("EL_Where") & Session("gs_EmpFilter") & " "
            s_SQL += "AND (ELBillable = 0);"
            sUnitsCount = gf_ExecuteQueryScalar(s_SQL, Session("cnGlobal"))
            If sUnitsCount = "0" Or sUnitsCount = "" Then
                lblNonBillableUnits.Text = 0
            Else
                lblNonBillableUnits.Text = sUnitsCount
            End If
        Else
            lblTotalUnits.Visible = False
            lblTotalBillablePerc.Visible = False
            lblBillableUnits.Visible = False
            lblNonBillableUnits.Visible = False
            lblTotalCostAmt.Visible = False
            pnlTotal.Style.Item("visibility") = "hidden" 'shold hide 
            pnlTotal.Style.Item("display") = "none" 'shold hide
            chkShowTotals.Checked = False
        End If
    End Sub
End Class
