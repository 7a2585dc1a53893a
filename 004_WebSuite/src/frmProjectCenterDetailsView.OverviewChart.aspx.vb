' Fills the cost-comparison panel and analysis charts of a project details page. It picks budget
' or contract mode from a label, queries planned and spent amounts and hours, writes them to
' labels, and then feeds the profit, billability, efficiency and twelve-month earned-value charts.
' Every query runs on the OleDb connection held in Session("cnGlobal") and is filtered by the
' condition that fp_ProjectIDStringInWhereClause returns. Each query is written twice: with IIF
' for the JET provider and with CASE for any other provider. Between the label stage and the chart
' stage, the method sets the page flag for the chosen mode and passes that mode to
' fp_ProjectTimeLine.
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Drawing
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only an exact match of lblComparisonType.Text with "BUDGET COMPARISON" selects budget mode,
    ''' and any other text selects contract mode. The mode decides where the planned amounts and
    ''' planned hours come from. The spent figures are formatted into the comparison labels, and
    ''' later queries drive the charts.
    ''' </summary>
    Private Sub fp_OverviewComparionChart(ByRef pIsToggle As Boolean)
        ' Declared outside the Try block and defaulting to False, so contract mode is the fallback
        ' whenever the label check below does not set it.
        Dim mIsBudgeted As Boolean
        ' Any exception ends the method here and is written to the trace log. Labels and charts
        ' set before the failure stay as they are.
        Try

            Dim mDT As Data.DataTable
            Dim mDTBudgetExpense As Data.DataTable
            Dim mDR As Data.DataRow
            Dim mSQLStr As String
            Dim mServiceBilled, mExpenseBilled As Double

            Dim mServiceAmount, mExpenseAmount As Double
            Dim mComparison_Total As Double
            Dim mServiceSpent, mServiceRemaining As Double
            Dim mExpenseSpent, mTotalSpent, mExpenseRemaining, mTotalRemaining As Double
            Dim mUnBilledService, mTotalBilled, mTotalUnBilled As Double
            Dim mSpentHrs As Double
            Dim mComparisonHrs As Double
            Dim mProjBilled As Double

            mDT = New Data.DataTable

            mServiceAmount = 0
            mExpenseAmount = 0
            mTotalBilled = 0
            mServiceSpent = 0
            mServiceRemaining = 0
            mExpenseSpent = 0
            mExpenseRemaining = 0
            mTotalSpent = 0
            mTotalRemaining = 0
            mTotalUnBilled = 0
            mUnBilledService = 0
            mComparison_Total = 0


            ' The comparison is exact and case-sensitive, so text differing only in case also
            ' falls to the contract branch.
            If lblComparisonType.Text = "BUDGET COMPARISON" Then
                mIsBudgeted = True
                lblComparisonType_Cost.Text = "Budgeted"
                ' The session custom label is joined with the & operator, so a missing session
                ' value leaves the caption as just " Vs Spent".
                lbl_cost.Text = Session("Budget_CustomLabel") & " Vs Spent"
            Else
                lblComparisonType_Cost.Text = "Contract"
                lbl_cost.Text = "Contract Vs Spent"
            End If

            If mIsBudgeted = True Then

                ' Budgeted service is the sum of hours times rate over the budget activities
                ' linked through the project's BudgetID. The summed hours become the planned-hours
                ' figure held in mSpentHrs.
                mSQLStr = "SELECT SUM(BudgetActivity.BAHours*BudgetActivity.BARate) AS [Budget Service],SUM(BudgetActivity.BAHours) AS [BudgetUnits] "
                mSQLStr &= "FROM Project LEFT JOIN BudgetActivity ON Project.BudgetID=BudgetActivity.BudgetID "
                ' The same project filter is applied to every query in this method, so all figures
                ' describe the same set of projects.
                mSQLStr += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID")
                ' Only the first row of the result is read, because each of these aggregate
                ' queries has no GROUP BY and returns at most one row.
                mDT = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), mSQLStr, 1, 10, fs_MaxRecords, True)

                If Not (mDT Is Nothing) Then
                    If mDT.Rows.Count > 0 Then
                        mDR = mDT.Rows(0)
                        ' A SUM over no matching rows comes back as DBNull, and DBNull & "" is an
                        ' empty string, so that case reads as 0. For example, a project whose
                        ' budget has no activities shows "-" for planned service.
                        mServiceAmount = If(mDR("Budget Service") & "" <> "", mDR("Budget Service"), 0)
                        mSpentHrs = If(mDR("BudgetUnits") & "" <> "", mDR("BudgetUnits"), 0)
                    End If
                End If
                mDT = Nothing
                ' Both branches compute the same three sums, and only the conditional syntax
                ' differs between the JET and other providers.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' TE rows add hours times bill rate to service spent, and EL rows add their
                    ' Amount to expense spent. Spent hours count only TE rows.
                    mSQLStr = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,0)) AS [Service Spent], SUM(IIF(DataTbl='EL',Amount,0)) AS [Expense Spent], SUM(IIF(DataTbl='TE',TEHours,0)) AS [SPENT_HOURS] "
                Else
                    mSQLStr = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE 0 END) AS [Service Spent], SUM(CASE WHEN DataTbl='EL' THEN Amount ELSE 0 END) AS [Expense Spent],SUM(CASE WHEN DataTbl='TE' THEN TEHours ELSE 0 END) AS [SPENT_HOURS] "
                End If
                ' The LEFT JOIN keeps a project with no time or expense entries, and its sums then
                ' come back as null and read as 0.
                mSQLStr &= "FROM Project LEFT JOIN TimeExpense ON Project.ProjectID=TimeExpense.ProjectID "
                mSQLStr += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID")
                mDT = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), mSQLStr, 1, 10, fs_MaxRecords, True)

                If Not (mDT Is Nothing) Then
                    If mDT.Rows.Count > 0 Then
                        mDR = mDT.Rows(0)
                        mServiceBilled = If(mDR("Service Spent") & "" <> "", mDR("Service Spent"), 0)
                        mExpenseBilled = If(mDR("Expense Spent") & "" <> "", mDR("Expense Spent"), 0)
                        mProjBilled = If(mDR("SPENT_HOURS") & "" <> "", mDR("SPENT_HOURS"), 0)
                    End If
                End If
                ' Budgeted expense per line is units times amount, raised by the markup percent.
                ' For example, 10 units at 50 with a 20 markup gives 10*50*1.2 = 600.
                mSQLStr = "SELECT SUM(BudgetExpense.BEUnits*BudgetExpense.BEAmt*(1+(BEMarkup/100))) AS [Budget Expense],SUM(BudgetExpense.BEUnits) AS [BudgetUnits] "
                mSQLStr &= "FROM Project LEFT JOIN BudgetExpense ON Project.BudgetID=BudgetExpense.BudgetID "
                mSQLStr += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID")
                mDTBudgetExpense = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), mSQLStr, 1, 10, fs_MaxRecords, True)
                If Not (mDTBudgetExpense Is Nothing) Then
                    If mDTBudgetExpense.Rows.Count > 0 Then
                        mDR = mDTBudgetExpense.Rows(0)
                        ' Only the expense amount is taken from this result. The planned hours
                        ' stay as read from the activity query.
                        mExpenseAmount = If(mDR("Budget Expense") & "" <> "", mDR("Budget Expense"), 0)

                    End If
                End If
            Else
                ' In contract mode, planned amounts come from the project's contract columns
                ' rather than from a budget, and mSpentHrs is never assigned. The comparison-hours
                ' and remaining-hours labels therefore show "-".
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' The join repeats the contract columns on every TimeExpense row, and MAX
                    ' collapses them into one value instead of adding up the repeats. Spent
                    ' amounts here skip rows with TEXtraWork set, while spent hours count every TE
                    ' row. Expense spent is hours times cost rate.
                    mSQLStr = "SELECT MAX(Project.ContractLaborAmount) AS [PROJECT_SERVICE_CONTRACT],MAX(Project.ContractExpAmount) AS [PROJECT_EXPENSE_CONTRACT], SUM(IIF(DataTbl='TE' AND TEXtraWork=0,TEHours*TEBillRate,0)) AS [SERVICE_SPENT_AMOUNT],SUM(IIF(DataTbl='EL' AND TEXtraWork=0,TEHours*TECostRate,0)) AS [EXPENSE_SPENT_AMOUNT], SUM(IIF(DataTbl='TE',TEHours,0)) AS [SPENT_HOURS] "
                Else
                    mSQLStr = "SELECT MAX(Project.ContractLaborAmount) AS [PROJECT_SERVICE_CONTRACT],MAX(Project.ContractExpAmount) AS [PROJECT_EXPENSE_CONTRACT], SUM(CASE WHEN DataTbl='TE' AND TEXtraWork=0 THEN TEHours*TEBillRate ELSE 0 END) AS [SERVICE_SPENT_AMOUNT],SUM(CASE WHEN DataTbl='EL' AND TEXtraWork=0 THEN TEHours*TECostRate ELSE 0 END) AS [EXPENSE_SPENT_AMOUNT],SUM(CASE WHEN DataTbl='TE' THEN TEHours ELSE 0 END) AS [SPENT_HOURS] "
                End If
                mSQLStr &= "FROM PROJECT LEFT JOIN TimeExpense ON Project.ProjectID=TimeExpense.ProjectID "
                mSQLStr += "WHERE " & fp_ProjectIDStringInWhereClause("Project.ProjectID") & " "

                mDT = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), mSQLStr, 1, 10, fs_MaxRecords, True)
                If Not (mDT Is Nothing) Then
                    If mDT.Rows.Count > 0 Then
                        mDR = mDT.Rows(0)
                        ' The null-to-zero reads follow the same rule as in the budget branch.
                        mServiceAmount = If(mDR("PROJECT_SERVICE_CONTRACT") & "" <> "", mDR("PROJECT_SERVICE_CONTRACT"), 0)
                        mExpenseAmount = If(mDR("PROJECT_EXPENSE_CONTRACT") & "" <> "", mDR("PROJECT_EXPENSE_CONTRACT"), 0)
                        mServiceBilled = If(mDR("SERVICE_SPENT_AMOUNT") & "" <> "", mDR("SERVICE_SPENT_AMOUNT"), 0)
                        mExpenseBilled = If(mDR("EXPENSE_SPENT_AMOUNT") & "" <> "", mDR("EXPENSE_SPENT_AMOUNT"), 0)
                        mProjBilled = If(mDR("SPENT_HOURS") & "" <> "", mDR("SPENT_HOURS"), 0)

                    End If
                End If
            End If

            ' Only the flag for the active mode is written, so the other flag keeps whatever value
            ' it already had. A combined amount of zero or less sets the flag to False.
            If mIsBudgeted = True Then
                fb_HasBudgetNumbers = ((mServiceAmount + mExpenseAmount) > 0)
            Else
                fb_HasContractNumbers = ((mServiceAmount + mExpenseAmount) > 0)
            End If

            ' A planned amount of zero is shown as "-" instead of a currency value, and the
            ' remaining-amount labels below follow the same test.
            lblCompServiceAmount.Text = If(mServiceAmount <> 0, FormatCurrency(CType(mServiceAmount, Decimal), gs_DecimalPlacesForAmounts), "-")

            lblCompExpenseAmount.Text = If(mExpenseAmount <> 0, FormatCurrency(CType(mExpenseAmount, Decimal), gs_DecimalPlacesForAmounts), "-")

            lblCompTotalAmount.Text = If(mServiceAmount + mExpenseAmount <> 0, FormatCurrency(CType(mServiceAmount + mExpenseAmount, Decimal), gs_DecimalPlacesForAmounts), "-")
            '_____________________________________________________

            lblServiceSpentAmount.Text = FormatCurrency(CType(mServiceBilled, Decimal), gs_DecimalPlacesForAmounts)
            ' Spent figures are always formatted, so a project with no entries shows a zero
            ' currency value rather than "-".
            lblExpenseSpentAmount.Text = FormatCurrency(CType(mExpenseBilled, Decimal), gs_DecimalPlacesForAmounts)
            lblTotalSpentAmount.Text = FormatCurrency(CType(mServiceBilled + mExpenseBilled, Decimal), gs_DecimalPlacesForAmounts)

            ' Remaining is planned minus spent. For example, 1000 planned against 1200 spent gives
            ' -200, which the colour checks below turn red.
            lblServiceRemainingAmount.Text = If(mServiceAmount <> 0, FormatCurrency(CType(mServiceAmount - mServiceBilled, Decimal), gs_DecimalPlacesForAmounts), "-")
            lblExpenseRemainingAmount.Text = If(mExpenseAmount <> 0, FormatCurrency(CType(mExpenseAmount - mExpenseBilled, Decimal), gs_DecimalPlacesForAmounts), "-")
            ' The total uses combined planned minus combined spent, so a shortfall on one side can
            ' be hidden by a surplus on the other.
            lblTotalRemainingAmount.Text = If(mServiceAmount + mExpenseAmount <> 0, FormatCurrency((mServiceAmount + mExpenseAmount) - (mServiceBilled + mExpenseBilled), gs_DecimalPlacesForAmounts), "-")

            ' The comparison hours are the budgeted units, and the spent hours are the TE hour
            ' total read into mProjBilled. These labels must be written before mProjBilled is
            ' reused for the billed amount further down.
            lblComparisonHours.Text = If(mSpentHrs <> 0, FormatNumber(CType(mSpentHrs, Decimal), gs_DecimalPlacesForUnits), "-")
            lblSpentHours.Text = FormatNumber(CType(mProjBilled, Decimal), gs_DecimalPlacesForUnits)
            ' Remaining hours are planned minus spent. For example, 100 planned and 120 spent
            ' gives -20, shown in red.
            lblRemainingHours.Text = If(mSpentHrs <> 0, FormatNumber(CType(mSpentHrs - mProjBilled, Decimal), gs_DecimalPlacesForUnits), "-")
            ' Grid styling is set on every call, before any data is bound to the three charts.
            cht_ProfitAnalysis.ChartAreas("ChartArea1").AxisX.MajorGrid.Enabled = False
            cht_ProfitAnalysis.ChartAreas("ChartArea1").AxisY.MajorGrid.LineColor = Color.AntiqueWhite

            cht_BillabilityAnalysis.ChartAreas("ChartArea1").AxisX.MajorGrid.Enabled = False
            cht_BillabilityAnalysis.ChartAreas("ChartArea1").AxisY.MajorGrid.LineColor = Color.AntiqueWhite

            cht_EVGridProjects.ChartAreas("MainChartArea").AxisX.MajorGrid.Enabled = False
            cht_EVGridProjects.ChartAreas("MainChartArea").AxisY.MajorGrid.LineColor = Color.AntiqueWhite


            ' The sign is read back from the formatted label text. The "-" placeholder is not
            ' numeric, so it takes the black branch.
            If IsNumeric(lblServiceRemainingAmount.Text) Then
                If CType(lblServiceRemainingAmount.Text, Decimal) < 0 Then
                    lblServiceRemainingAmount.ForeColor = Color.Red
                Else
                    lblServiceRemainingAmount.ForeColor = Color.Black
                End If
            Else
                lblServiceRemainingAmount.ForeColor = Color.Black
            End If

            ' Same rule for the expense remaining label: a negative value is red, and a value of
            ' zero or more or the placeholder is black.
            If IsNumeric(lblExpenseRemainingAmount.Text) Then
                If CType(lblExpenseRemainingAmount.Text, Decimal) < 0 Then
                    lblExpenseRemainingAmount.ForeColor = Color.Red
                Else
                    lblExpenseRemainingAmount.ForeColor = Color.Black
                End If
            Else
                lblExpenseRemainingAmount.ForeColor = Color.Black
            End If

            ' Same rule for the total remaining label.
            If IsNumeric(lblTotalRemainingAmount.Text) Then
                If CType(lblTotalRemainingAmount.Text, Decimal) < 0 Then
                    lblTotalRemainingAmount.ForeColor = Color.Red
                Else
                    lblTotalRemainingAmount.ForeColor = Color.Black
                End If
            Else
                lblTotalRemainingAmount.ForeColor = Color.Black
            End If

            ' Same rule for the remaining-hours label, which holds a number rather than currency.
            If IsNumeric(lblRemainingHours.Text) Then
                If CType(lblRemainingHours.Text, Decimal) < 0 Then
                    lblRemainingHours.ForeColor = Color.Red
                Else
                    lblRemainingHours.ForeColor = Color.Black
                End If
            Else
                lblRemainingHours.ForeColor = Color.Black
            End If

            '______________________________Timeline Tab_______________________________
            fp_ProjectTimeLine(mIsBudgeted)

            '______________________________Billability Tab ->Profit Analysis_________________________


            If Session("gs_DataProvider").ToUpper = "JET" Then
                ' For rows with TEBill set, Billable takes EL rows at cost plus markup percent and
                ' TE rows at hours times bill rate. TE rows with status 'P' are also multiplied by
                ' WUD. For example, 8 hours at 100 with WUD 0.9 gives 720.
                mSQLStr = "SELECT SUM(IIF(TimeExpense.TEBill <> 0,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),(TEHours*TEBillRate* IIF(TEBillStatus='P',WUD,1))),0)) AS Billable,"
                ' A 0.00 placeholder column reserves the Billed slot in the result so it can be
                ' filled from the transaction table below.
                mSQLStr &= "0.00 AS Billed,"
                ' Un-Billed takes billable rows whose status is not 'P' or is null, and it never
                ' applies WUD.
                mSQLStr &= "SUM(IIF(TimeExpense.TEBill <> 0 AND (TimeExpense.TEBillStatus <> 'P' OR TimeExpense.TEBillStatus IS NULL) ,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),TEHours*TEBillRate),0)) AS [Un-Billed],"
                ' Non Billable uses the same formulas but only for rows with TEBill equal to zero.
                mSQLStr &= "SUM(IIF(TimeExpense.TEBill = 0 ,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),TEHours*TEBillRate),0)) AS [Non Billable],"

                ' Cost uses TEHours times cost rate for EL rows and aHours times cost rate for all
                ' other rows. Profit repeats the Billable expression and subtracts this cost. For
                ' example, 720 billable against 8 aHours at 40 gives 720 - 320 = 400.
                mSQLStr &= "SUM(IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate),aHours*TECostRate)) AS Cost,"
                mSQLStr &= "SUM(IIF(TimeExpense.TEBill <> 0,IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100),(TEHours*TEBillRate*IIF(TEBillStatus='P',WUD,1))),0)) - SUM(IIF(TimeExpense.DataTbl='EL',(TEHours*TECostRate),aHours*TECostRate))  AS Profit "
            Else
                ' This is the CASE form of the same five measures, with the Billed placeholder
                ' between them. The alias order fixes the column positions that the charts read by
                ' index.
                mSQLStr = "SELECT SUM(CASE  WHEN TimeExpense.TEBill <>  0 THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN  (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) ELSE (TEHours*TEBillRate* CASE WHEN TEBillStatus='P' THEN WUD ELSE 1 END) END ELSE 0 END) AS Billable,"
                mSQLStr &= "0.00 AS Billed,"
                mSQLStr &= "SUM(CASE  WHEN TimeExpense.TEBill <>  0 AND (TimeExpense.TEBillStatus <> 'P' OR TimeExpense.TEBillStatus IS NULL) THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) ELSE (TEHours*TEBillRate) END ELSE 0 END) AS [Un-Billed],"
                mSQLStr &= "SUM(CASE  WHEN TimeExpense.TEBill =  0  THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN  (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100)  ELSE (TEHours*TEBillRate) END ELSE 0 END) AS [Non Billable],"
                mSQLStr &= "SUM(CASE  WHEN TimeExpense.DataTbl='EL' THEN (TEHours*TECostRate) ELSE (aHours*TECostRate) END) AS Cost,"
                mSQLStr &= "SUM(CASE  WHEN TimeExpense.TEBill <>  0 THEN CASE  WHEN TimeExpense.DataTbl='EL'THEN  (TEHours*TECostRate)+(TEHours*TECostRate*ELMarkUp/100) ELSE (TEHours*TEBillRate * CASE WHEN TEBillStatus='P' THEN WUD ELSE 1 END) END ELSE 0 END)- SUM(CASE  WHEN TimeExpense.DataTbl='EL' THEN (TEHours*TECostRate) ELSE (aHours*TECostRate) END) AS Profit "

            End If
            ' The INNER JOIN and the filter on TimeExpense.ProjectID limit the figures to entries
            ' of the selected projects. With no entries, the aggregate still returns one row of
            ' nulls.
            mSQLStr += "FROM TimeExpense INNER JOIN Project ON Project.ProjectID=TimeExpense.ProjectID WHERE " & fp_ProjectIDStringInWhereClause("TimeExpense.ProjectID")

            mDT = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), mSQLStr, 1, 10, fs_MaxRecords, True)
            ' Billed is the sum of service, service tax, expense and expense tax amounts on
            ' transactions with no PayID.
            mSQLStr = "SELECT (SUM(ServiceAmt)+ SUM(ServiceTaxAmt)+ SUM(ExpAmt)+ SUM(ExpTaxAmt)) AS Billed  FROM TransactionTable "

            mSQLStr += "WHERE " & fp_ProjectIDStringInWhereClause("TransactionTable.ProjectID") & " "
            mSQLStr &= "AND (TransactionTable.PayID IS NULL);"
            ' mProjBilled is reused for this amount. The spent-hours label was already filled from
            ' its earlier value, so that label is not affected.
            mProjBilled = gf_ExecuteQueryScalar(mSQLStr, CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "Double")

            If mDT IsNot Nothing Then
                If mDT.Rows.Count > 0 Then
                    'Assigning billed amount to column billed
                    If CType(mProjBilled, String) & "" <> "" Then
                        ' The scalar result replaces the 0.00 placeholder, so the Billed column
                        ' that the billability chart reads holds the transaction total.
                        mDT.Rows(0).Item("Billed") = mProjBilled
                    Else
                        If mDT.Rows(0).Item("Billed") = 0 Then
                            mDT.Rows(0).Item("Billed") = 0
                        Else
                            mDT.Rows(0).Item("Billed") = mProjBilled
                        End If
                    End If
                End If
                ' Three copies of the same row are trimmed to different column sets, because
                ' Columns.Remove changes the table it is called on. The remaining column order
                ' sets the point order in each chart.
                Dim dt_ProjectProfitAnalysis, dt_ProjectBillablilityAnalysis, dt_ProjectEfficiency As Data.DataTable
                dt_ProjectProfitAnalysis = New Data.DataTable
                dt_ProjectBillablilityAnalysis = New Data.DataTable
                dt_ProjectEfficiency = New Data.DataTable

                ' The profit copy keeps Billable, Cost and Profit, in that order.
                dt_ProjectProfitAnalysis = mDT.Copy
                dt_ProjectProfitAnalysis.Columns.Remove(dt_ProjectProfitAnalysis.Columns("Billed"))
                dt_ProjectProfitAnalysis.Columns.Remove(dt_ProjectProfitAnalysis.Columns("Un-Billed"))
                dt_ProjectProfitAnalysis.Columns.Remove(dt_ProjectProfitAnalysis.Columns("Non Billable"))

                ' The billability copy keeps Billable, Billed, Un-Billed and Non Billable, in that
                ' order.
                dt_ProjectBillablilityAnalysis = mDT.Copy
                dt_ProjectBillablilityAnalysis.Columns.Remove(dt_ProjectBillablilityAnalysis.Columns("Cost"))
                dt_ProjectBillablilityAnalysis.Columns.Remove(dt_ProjectBillablilityAnalysis.Columns("Profit"))





                ' The efficiency copy keeps only Billable and Non Billable.
                dt_ProjectEfficiency = mDT.Copy
                dt_ProjectEfficiency.Columns.Remove(dt_ProjectEfficiency.Columns("Billed"))
                dt_ProjectEfficiency.Columns.Remove(dt_ProjectEfficiency.Columns("Un-Billed"))
                dt_ProjectEfficiency.Columns.Remove(dt_ProjectEfficiency.Columns("Cost"))
                dt_ProjectEfficiency.Columns.Remove(dt_ProjectEfficiency.Columns("Profit"))


                '*************************************************************************************




                cht_ProfitAnalysis.DataSource = dt_ProjectProfitAnalysis
                ' Points are updated in place by index, so the series must already hold at least
                ' three points. If it does not, indexing throws and the Catch ends the method.
                ' DataTable column lookup ignores case, so "BILLABLE" finds the Billable column.
                cht_ProfitAnalysis.Series("BILLABLE").Points(0).YValues = {IIf(dt_ProjectProfitAnalysis.Rows(0)("BILLABLE") & "" <> "", dt_ProjectProfitAnalysis.Rows(0)("BILLABLE"), 0.0)}
                cht_ProfitAnalysis.Series("BILLABLE").Points(1).YValues = {IIf(dt_ProjectProfitAnalysis.Rows(0)("COST") & "" <> "", dt_ProjectProfitAnalysis.Rows(0)("COST"), 0.0)}
                cht_ProfitAnalysis.Series("BILLABLE").Points(2).YValues = {IIf(dt_ProjectProfitAnalysis.Rows(0)("PROFIT") & "" <> "", dt_ProjectProfitAnalysis.Rows(0)("PROFIT"), 0.0)}
                ' SetValueXY replaces the Y value just set and uses the column name as the X
                ' value, so the category labels come from the SQL aliases.
                cht_ProfitAnalysis.Series("BILLABLE").Points(0).SetValueXY(CType(dt_ProjectProfitAnalysis.Columns(0).ToString(), String), CType(IIf(dt_ProjectProfitAnalysis.Rows(0)(0) & "" <> "", dt_ProjectProfitAnalysis.Rows(0)(0), 0.0), Double))
                cht_ProfitAnalysis.Series("BILLABLE").Points(1).SetValueXY(CType(dt_ProjectProfitAnalysis.Columns(1).ToString(), String), CType(IIf(dt_ProjectProfitAnalysis.Rows(0)(1) & "" <> "", dt_ProjectProfitAnalysis.Rows(0)(1), 0.0), Double))
                cht_ProfitAnalysis.Series("BILLABLE").Points(2).SetValueXY(CType(dt_ProjectProfitAnalysis.Columns(2).ToString(), String), CType(IIf(dt_ProjectProfitAnalysis.Rows(0)(2) & "" <> "", dt_ProjectProfitAnalysis.Rows(0)(2), 0.0), Double))
                ' Each point label is its value formatted as currency under the current culture,
                ' with null read as 0.0.
                cht_ProfitAnalysis.Series("BILLABLE").Points(0).Label = Format(CType(IIf(dt_ProjectProfitAnalysis.Rows(0)(0) & "" <> "", dt_ProjectProfitAnalysis.Rows(0)(0), 0.0), Double), "Currency")
                cht_ProfitAnalysis.Series("BILLABLE").Points(1).Label = Format(CType(IIf(dt_ProjectProfitAnalysis.Rows(0)(1) & "" <> "", dt_ProjectProfitAnalysis.Rows(0)(1), 0.0), Double), "Currency")
                cht_ProfitAnalysis.Series("BILLABLE").Points(2).Label = Format(CType(IIf(dt_ProjectProfitAnalysis.Rows(0)(2) & "" <> "", dt_ProjectProfitAnalysis.Rows(0)(2), 0.0), Double), "Currency")


                ' Binds the profit chart after its points have been set.
                cht_ProfitAnalysis.DataBind()

                ' The billability chart gets four points: Billable, Billed, Un-Billed and Non
                ' Billable.
                cht_BillabilityAnalysis.DataSource = dt_ProjectBillablilityAnalysis
                cht_BillabilityAnalysis.Series("BILLABLE").Points(0).YValues = {IIf(dt_ProjectBillablilityAnalysis.Rows(0)("BILLABLE") & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)("BILLABLE"), 0.0)}
                cht_BillabilityAnalysis.Series("BILLABLE").Points(1).YValues = {IIf(dt_ProjectBillablilityAnalysis.Rows(0)("BILLED") & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)("BILLED"), 0.0)}
                cht_BillabilityAnalysis.Series("BILLABLE").Points(2).YValues = {IIf(dt_ProjectBillablilityAnalysis.Rows(0)("UN-BILLED") & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)("UN-BILLED"), 0.0)}
                cht_BillabilityAnalysis.Series("BILLABLE").Points(3).YValues = {IIf(dt_ProjectBillablilityAnalysis.Rows(0)("NON BILLABLE") & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)("NON BILLABLE"), 0.0)}
                ' As for the profit chart, X comes from the column name and Y is the value, with
                ' null read as 0.
                cht_BillabilityAnalysis.Series("BILLABLE").Points(0).SetValueXY(CType(dt_ProjectBillablilityAnalysis.Columns(0).ToString(), String), CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(0) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(0), 0.0), Double))
                cht_BillabilityAnalysis.Series("BILLABLE").Points(1).SetValueXY(CType(dt_ProjectBillablilityAnalysis.Columns(1).ToString(), String), CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(1) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(1), 0.0), Double))
                cht_BillabilityAnalysis.Series("BILLABLE").Points(2).SetValueXY(CType(dt_ProjectBillablilityAnalysis.Columns(2).ToString(), String), CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(2) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(2), 0.0), Double))
                cht_BillabilityAnalysis.Series("BILLABLE").Points(3).SetValueXY(CType(dt_ProjectBillablilityAnalysis.Columns(3).ToString(), String), CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(3) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(3), 0.0), Double))
                cht_BillabilityAnalysis.Series("BILLABLE").Points(0).Label = Format(CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(0) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(0), 0.0), Double), "Currency")
                cht_BillabilityAnalysis.Series("BILLABLE").Points(1).Label = Format(CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(1) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(1), 0.0), Double), "Currency")
                cht_BillabilityAnalysis.Series("BILLABLE").Points(2).Label = Format(CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(2) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(2), 0.0), Double), "Currency")
                cht_BillabilityAnalysis.Series("BILLABLE").Points(3).Label = Format(CType(IIf(dt_ProjectBillablilityAnalysis.Rows(0)(3) & "" <> "", dt_ProjectBillablilityAnalysis.Rows(0)(3), 0.0), Double), "Currency")

                ' The efficiency chart shows the split between billable and non-billable amounts.
                ' Tooltips are built from the values' text.
                cht_Efficiency.DataSource = dt_ProjectEfficiency
                If dt_ProjectEfficiency.Rows.Count > 0 Then
                    cht_Efficiency.Series("BILLABLE").Points(0).ToolTip = Format(IIf(CType(dt_ProjectEfficiency.Rows(0)("BILLABLE").ToString() & "", String) <> "", (dt_ProjectEfficiency.Rows(0)("BILLABLE").ToString()), ""), "currency")
                    cht_Efficiency.Series("BILLABLE").Points(1).ToolTip = Format(IIf(CType(dt_ProjectEfficiency.Rows(0)("NON BILLABLE").ToString() & "", String) <> "", (dt_ProjectEfficiency.Rows(0)("NON BILLABLE").ToString()), ""), "currency")
                    cht_Efficiency.Series("BILLABLE").Points(0).YValues = {IIf(CType(dt_ProjectEfficiency.Rows(0)("BILLABLE").ToString() & "", String) <> "", dt_ProjectEfficiency.Rows(0)("BILLABLE").ToString(), 0.0)}
                    cht_Efficiency.Series("BILLABLE").Points(1).YValues = {IIf(CType(dt_ProjectEfficiency.Rows(0)("NON BILLABLE").ToString() & "", String) <> "", dt_ProjectEfficiency.Rows(0)("NON BILLABLE").ToString(), 0.0)}
                    ' Only a value whose text is exactly "0" hides its label. Because the second
                    ' test is an ElseIf, at most one of the two labels is cleared.
                    If dt_ProjectEfficiency.Rows(0)("BILLABLE").ToString() = "0" Then
                        cht_Efficiency.Series("BILLABLE").Points(0).IsValueShownAsLabel = False
                        cht_Efficiency.Series("BILLABLE").Points(0).Label = ""
                    ElseIf dt_ProjectEfficiency.Rows(0)("NON BILLABLE").ToString() = "0" Then
                        cht_Efficiency.Series("BILLABLE").Points(1).IsValueShownAsLabel = False
                        cht_Efficiency.Series("BILLABLE").Points(1).Label = ""
                    End If

                End If
                cht_Efficiency.DataBind()

            Else
                ' With no result table, all three analysis charts are hidden instead of showing
                ' stale points.
                cht_BillabilityAnalysis.Visible = False
                cht_Efficiency.Visible = False
                cht_ProfitAnalysis.Visible = False
            End If


            '___________________________________________________________________________________________
            Dim dt_EVGridProjects As DataTable
            ' The earned-value section builds a three-row query with one column per month for the
            ' last twelve whole months.
            dt_EVGridProjects = New DataTable
            mSQLStr = String.Empty
            Dim mArrMonth As ArrayList
            mArrMonth = New ArrayList
            Dim mArrMonthShortName As ArrayList
            mArrMonthShortName = New ArrayList
            Dim mArrYear As ArrayList
            mArrYear = New ArrayList
            Dim mddStartDate, mddEndDate As String
            Dim mMonth As Integer
            ' mMonth fixes the window at twelve months.
            mMonth = 12

            ' The bound works out to 12 - 1 = 11, giving indices 0 to 11. Index 0 is the current
            ' month one year ago and index 11 is last month, so the current month is excluded.
            For mI As Integer = 0 To (Abs(DateDiff(DateInterval.Month, _
              DateAdd(DateInterval.Month, mMonth, Today), Today)) - 1)
                'Adding Month to Month variable
                mArrMonth.Add(DateAdd(DateInterval.Month, mI, DateAdd(DateInterval.Month, -mMonth, Today)).Month)
                ' The abbreviated month names follow the current culture and become the column
                ' aliases, and so the chart's X labels.
                mArrMonthShortName.Add(DateAdd(DateInterval.Month, mI, DateAdd(DateInterval.Month, -mMonth, Today)).ToString("MMM"))
                mArrYear.Add(DateAdd(DateInterval.Month, mI, DateAdd(DateInterval.Month, -mMonth, Today)).Year())
            Next
            ' Three SELECTs joined by UNION ALL produce one row each: Actual Cost, Earned Value
            ' Actual and Earned Value. The column names come from the first SELECT.
            mSQLStr = "SELECT 'Actual Cost',"

            For mInt As Integer = 0 To mArrMonth.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Actual cost per month uses aHours times cost rate for TE rows and TEHours
                    ' times cost rate for other rows, matched on both month and year of TEDate.
                    mSQLStr += "SUM(IIF(MONTH((TEDate))=" & mArrMonth(mInt) & " AND YEAR((TEDate))=" & mArrYear(mInt) & ",IIF(DataTbl='TE',(aHours*TECostRate),(TEHours*TeCostRate)),0)) AS '" & mArrMonthShortName(mInt) & "', "
                Else
                    mSQLStr += "SUM(CASE WHEN MONTH(TEDate)=" & mArrMonth(mInt) & " AND YEAR(TEDate)=" & mArrYear(mInt) & " THEN CASE WHEN DataTbl='TE' THEN (aHours*TECostRate) ELSE (TEHours*TeCostRate) END ELSE 0 END) AS '" & mArrMonthShortName(mInt) & "', "
                End If
            Next

            ' Cuts the string at the last comma, removing the trailing ", " left by the loop,
            ' before FROM is appended.
            mSQLStr = mSQLStr.Remove(mSQLStr.LastIndexOf(","))
            mSQLStr += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " "
            mSQLStr = mSQLStr & "UNION ALL "
            mSQLStr = mSQLStr & "SELECT 'Earned Value Actual',"

            For mInt As Integer = 0 To mArrMonth.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Earned Value Actual counts only rows with TEBill set: TE rows at hours times
                    ' bill rate, and other rows at their Amount.
                    mSQLStr += "SUM(IIF(MONTH((TEDate))=" & mArrMonth(mInt) & " AND YEAR((TEDate))=" & mArrYear(mInt) & " AND TEBill <> 0,IIF(DataTbl='TE',(TEHours*TEBillRate),(Amount)),0)) AS '" & mArrMonthShortName(mInt) & "', "
                Else
                    mSQLStr += "SUM(CASE WHEN MONTH(TEDate)=" & mArrMonth(mInt) & " AND YEAR(TEDate)=" & mArrYear(mInt) & " AND TEBill <> 0 THEN CASE WHEN DataTbl='TE' THEN (TEHours*TEBillRate) ELSE (Amount) END ELSE 0 END) AS '" & mArrMonthShortName(mInt) & "', "
                End If
            Next

            ' Removes the trailing separator of the second SELECT in the same way.
            mSQLStr = mSQLStr.Remove(mSQLStr.LastIndexOf(","))
            mSQLStr += "FROM TimeExpense WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " "
            mSQLStr = mSQLStr & "UNION ALL "
            mSQLStr = mSQLStr & "SELECT 'Earned Value',"

            For mInt As Integer = 0 To mArrMonth.Count - 1
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    ' Earned Value sums invoice bill amounts by the month and year of InvoiceDate.
                    mSQLStr += "SUM(IIF(MONTH((InvoiceDate))=" & mArrMonth(mInt) & " AND YEAR((InvoiceDate))=" & mArrYear(mInt) & ",(TransactionInvBillAmt),0)) AS '" & mArrMonthShortName(mInt) & "', "
                Else
                    mSQLStr += "SUM(CASE WHEN MONTH(InvoiceDate)=" & mArrMonth(mInt) & " AND YEAR(InvoiceDate)=" & mArrYear(mInt) & " THEN (TransactionInvBillAmt) ELSE 0 END) AS '" & mArrMonthShortName(mInt) & "', "
                End If
            Next

            ' Removes the trailing separator of the third SELECT in the same way.
            mSQLStr = mSQLStr.Remove(mSQLStr.LastIndexOf(","))
            ' Only unpaid transactions with an invoice number other than '0' are counted.
            mSQLStr += "FROM Transactiontable WHERE " & fp_ProjectIDStringInWhereClause("ProjectID") & " AND PayID IS NULL AND TransactionInvNum <> '0'  "

            dt_EVGridProjects = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), mSQLStr, 1, 10, fs_MaxRecords, True)

            If dt_EVGridProjects IsNot Nothing Then
                ' Dropping the label column leaves exactly the twelve month columns at positions 0
                ' to 11, which the loop below indexes.
                dt_EVGridProjects.Columns.Remove(dt_EVGridProjects.Columns(0))
                cht_EVGridProjects.DataSource = dt_EVGridProjects
                Dim mChartValuePass As Double
                mChartValuePass = 0
                ' Series are matched to result rows by position: row 0 to series 0, and so on. The
                ' chart therefore needs a series and twelve points for each returned row.
                If dt_EVGridProjects.Rows.Count > 0 Then
                    For mRow As Integer = 0 To dt_EVGridProjects.Rows.Count - 1
                        For mCol As Integer = 0 To 11
                            ' A null month sum is plotted as mChartValuePass, which is zero, with
                            ' a matching zero-currency tooltip, so the lines have no gaps.
                            If dt_EVGridProjects.Rows(mRow)(mCol) & "" <> "" Then
                                cht_EVGridProjects.Series(mRow).Points(mCol).YValues = { _
                                    dt_EVGridProjects.Rows(mRow)(mCol)}
                                cht_EVGridProjects.Series(mRow).Points(mCol). _
                                SetValueXY(dt_EVGridProjects.Columns(mCol).ToString(), _
                                CType(dt_EVGridProjects.Rows(mRow)(mCol), Double))
                                cht_EVGridProjects.Series(mRow).Points(mCol).ToolTip = Format(CType(dt_EVGridProjects.Rows(mRow)(mCol), Double), "Currency")
                            Else
                                cht_EVGridProjects.Series(mRow).Points(mCol).YValues = { _
                                    mChartValuePass}
                                cht_EVGridProjects.Series(mRow).Points(mCol). _
                                SetValueXY(dt_EVGridProjects.Columns(mCol).ToString(), _
                                mChartValuePass)
                                cht_EVGridProjects.Series(mRow).Points(mCol).ToolTip = Format(mChartValuePass, "Currency")
                            End If
                        Next mCol
                    Next mRow
                End If
                ' Binds only after every point has been set.
                cht_EVGridProjects.DataBind()
            Else
                ' With no result table, the earned-value chart is hidden.
                cht_EVGridProjects.Visible = False
            End If

        Catch ex As Exception
            ' The full exception text, including the stack trace, goes to the trace log under the
            ' method's name.
            System.Diagnostics.Trace.TraceError("fp_OverviewComparionChart failed: " & ex.ToString())
        End Try

    End Sub


End Class
