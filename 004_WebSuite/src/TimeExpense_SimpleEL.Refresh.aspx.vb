' Reloads the weekly expense grid for the employee in txtEmpProj and the week around the chosen
' date. That week's log entries are read in project, expense and description order and pivoted
' into dtNew, one row per group with one slot per weekday, while day and week sums go into the
' footers. When fewer rows than Session("AUTOFILL_SIMPLE_ROWCOUNT") result, the grid is topped up
' with groups used in the past twelve months or with blank rows, and then bound. Afterwards the
' GUID tracking lists are cleared, the totals labels are recomputed from Session("ELST_Where") and
' a new edit key is issued.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Partial Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' dtNew must already carry the grid's columns (ProjectID, H0 to H6, A0 to A6, ELID0 to ELID6
    ''' and the rest), because rows come from dtNew.NewRow and are filled by name. This method only
    ''' clears and refills it.
    ''' </summary>
    Private Sub fp_Refresh()
        Dim strSQL As String = ""
        Dim strWhereDateFilter As String = ""
        Dim liCount As Integer
        Dim liColumn As Short
        Dim dattmp As DateTime
        Dim dtHeaderDate As DateTime
        Dim dblColumTotalUnits() As Double
        Dim dblColumTotalCosts() As Double
        Dim rowNew As DataRow
        Dim dtTable As DataTable
        Dim dr As DataRow
        Dim drArray() As DataRow
        Dim dtTableAutoFill As DataTable
        Dim strSelectDate As String = ""
        Dim liPointer As Integer
        Dim dblColumnTotalRunning As Double
        Dim strColumnValue As String
        Dim dblColumnCostTotalRunning As Double

        Dim lintfillBlankRows As Integer

        Dim strID As String
        Dim strContainer1 As String
        Dim strContainer2 As String
        Dim foreColor As Color
        Dim strStartDate As String

        Dim intRowCnt As Integer
        Dim extDate As String
        Dim startDate As String
        Dim rowTemp, rowTemp2, rowTemp1 As DataRow
        Dim strResults As String
        Dim strResults2 As String
        Dim strFilter As String = ""

        Dim tmpEmpProj As String = ""
        Dim lintMRU As Int16

        ' lintMRU starts at the autofill row count and is read again only when the recent-use
        ' query returns no rows.
        lintMRU = Session("AUTOFILL_SIMPLE_ROWCOUNT")

        'Added hidden field, for identifying record change in toggle link
        txtBufferState.Value = "0"
        tmpEmpProj = txtEmpProj.Text

        strStartDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

        'Get the date range to reload
        strWhereDateFilter = GetDateFilter(tmpEmpProj, CDate(strStartDate), False, strFilter, strSelectDate)

        Try
            ' Repeats the header labelling of fp_FloodDateInGrid, starting from strFilter, the
            ' start date that GetDateFilter hands back. An empty value leaves the headers alone,
            ' and any error is swallowed.
            If Not strFilter = "" Then
                'Grab from earliest date found in db... append # of days in week to current header text
                dattmp = CDate(strFilter)

                liCount = 0
                For liColumn = 0 To 12 Step 2
                    dtHeaderDate = DateAdd(DateInterval.Day, liCount, dattmp)
                    gridELSimple.Columns(liColumn + 4).HeaderText = Format(dtHeaderDate, "ddd") & "<BR>" & DateAdd(DateInterval.Day, liCount, dattmp).Day

                    gridELSimple.Columns(liColumn + 5).HeaderText = gridELSimple.Columns(liColumn + 4).HeaderText

                    If dtHeaderDate.DayOfWeek = DayOfWeek.Saturday Or dtHeaderDate.DayOfWeek = DayOfWeek.Sunday Then

                        gridELSimple.Columns(liColumn + 4).HeaderStyle.ForeColor = Color.Firebrick
                        gridELSimple.Columns(liColumn + 5).HeaderStyle.ForeColor = Color.Firebrick

                        If dtHeaderDate.DayOfWeek = DayOfWeek.Saturday Then
                            ViewState("tempSaturday") = liColumn + 4
                        Else
                            ViewState("tempSunday") = liColumn + 4
                        End If

                    Else
                        ' foreColor is the default empty Color, which resets a weekday header that
                        ' was red for a weekend in an earlier week.
                        gridELSimple.Columns(liColumn + 4).HeaderStyle.ForeColor = foreColor
                        gridELSimple.Columns(liColumn + 5).HeaderStyle.ForeColor = foreColor
                    End If
                    liCount = liCount + 1
                Next
            End If
        Catch ex As Exception

        End Try

        ' GrpFld joins project, expense and description into one key. Ordering by it and then by
        ' date keeps each group's entries together in date order, and the pivot loop below depends
        ' on that.
        strContainer2 = ""
        ' build the sql statement to get additional rows
        strContainer2 = "SELECT ExpenseLog.ProjectID + ExpID + ELDescription AS GrpFld, ExpenseLog.ELDate, "
        strContainer2 = strContainer2 & "ExpenseLog.ProjectID, Project.ProjectName As ProjectName, ExpenseLog.ExpID, ExpenseLog.ELDescription, "
        strContainer2 = strContainer2 & "ExpenseLog.ELID, ExpenseLog.ELUnits, ExpenseLog.ELCost, ExpenseLog.ELBillable, "
        strContainer2 = strContainer2 & "ExpenseLog.ELBilled, ExpenseLog.ELPosted, ExpenseLog.ELMemo,"
        ' ELMoreOptions packs eight fields into one pipe-separated string: Reimbursable, ELPaid,
        ' ELxtra, ApprovalStatus, ELBillable, ELBilled, a -1/0 purchase-tax flag and the tax rate.
        ' The JET branch uses & and IIF, and the other branch uses cast, + and CASE, turning a
        ' null ELBilled into N. Both turn a null rate into 0.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            strContainer2 = strContainer2 & " ExpenseLog.PurchaseTaxRate, IIF( ExpenseLog.PurchaseTaxRate <> 0,'-1','0') AS  [PurchaseTaxFlag],"
            strContainer2 = strContainer2 & " ExpenseLog.Reimbursable & '|'& ExpenseLog.ELPaid & '|' & ExpenseLog.ELxtra & '|' & "
            strContainer2 = strContainer2 & " ExpenseLog.ApprovalStatus & '|'& ExpenseLog.ELBillable & '|'& ExpenseLog.ELBilled & '|'& "
            strContainer2 = strContainer2 & " [PurchaseTaxFlag] & '|'& IIF(isnull(PurchaseTaxRate),'0',PurchaseTaxRate)  AS ELMoreOptions "
        Else
            strContainer2 = strContainer2 & " ExpenseLog.PurchaseTaxRate,"
            strContainer2 = strContainer2 & " cast(ExpenseLog.Reimbursable as varchar) + '|' + cast(ExpenseLog.ELPaid as varchar) + '|' + cast(ExpenseLog.ELxtra as varchar) + '|' + "
            strContainer2 = strContainer2 & " cast(ExpenseLog.ApprovalStatus as varchar)  + '|' + cast(ExpenseLog.ELBillable as varchar) + '|' + cast(isnull(ExpenseLog.ELBilled,'N') as varchar) "
            strContainer2 = strContainer2 & " + '|' + CASE WHEN ExpenseLog.PurchaseTaxRate <> 0 THEN '-1' ELSE '0' END + '|' + cast(isnull(ExpenseLog.PurchaseTaxRate,'0') as varchar)  AS ELMoreOptions "
        End If
        strContainer2 = strContainer2 & " FROM ExpenseLog LEFT JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "
        strContainer2 = strContainer2 & " WHERE " & strWhereDateFilter & " "
        ' The employee ID has its apostrophes doubled, and gf_ApplyApprovalFiltersEL appends text
        ' built from ddApplyFilters.
        strContainer2 = strContainer2 & "AND (ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') " & mdlGProc.gf_ApplyApprovalFiltersEL(ddApplyFilters) & " "
        strContainer2 = strContainer2 & "ORDER BY ExpenseLog.ProjectID + ExpID + ELDescription,ExpenseLog.ELDate;"

        'Pass this filter to drop down for add ELs
        Session("ELST_Where") = "WHERE " & strWhereDateFilter & " AND (ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') "

        Session("ItemID") = txtEmpProj.Text
        dtTable = New DataTable
        dtTable.BeginLoadData()

        dtTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strContainer2, 0, 1000, Session("MaximumRecords"), True)

        If Not dtTable Is Nothing Then
            dtTable.EndLoadData()
        End If

        startDate = "01/01/1920"
        strID = ""
        extDate = ""
        strContainer1 = ""
        dr = Nothing
        strColumnValue = ""

        ' Holds one slot per weekday, indices 0 to 6, for the footer sums of units and cost.
        ReDim dblColumTotalUnits(6)
        ReDim dblColumTotalCosts(6)

        dtTableAutoFill = New DataTable

        ' ****************************************************************************
        ' CHECK FOR RECORDS AND POPULATE THE GRID WITH RECORDS
        ' ****************************************************************************

        If dtNew IsNot Nothing Then
            ' dtNew is emptied in place and keeps its columns, so rows made by NewRow still match
            ' the grid's fields.
            If dtNew.Rows.Count > 0 Then
                dtNew.Clear()
            End If
        End If

        ' A Nothing result skips the whole rebuild and the bind, leaving the grid as last bound,
        ' while the totals further down still run.
        If Not dtTable Is Nothing Then
            For intRowCnt = 0 To dtTable.Rows.Count - 1

                extDate = dtTable.Rows(intRowCnt).Item("ELDate") & ""

                strContainer1 = dtTable.Rows(intRowCnt).Item("GrpFld") & ""

                ' A row continues only while the group key is unchanged and the date is later than
                ' the previous entry's. A second entry for the same group on the same day starts a
                ' new grid row, since each row holds one entry per weekday. strID starts empty and
                ' startDate at 1920, so a first entry with a non-empty key opens a new row.
                If strContainer1 = strID And CDate(extDate) > CDate(startDate) Then

                    'Update the rowtotal value, add each 

                    rowTemp("RowTotal") = CDec(rowTemp("RowTotal")) + dtTable.Rows(intRowCnt).Item("ELUnits")
                    ' Each entry's cost is ELCost times ELUnits, so 3 units at 12.50 add 37.50 to
                    ' RowTotalCost, to that day's A slot and to the day's footer sum.
                    rowTemp("RowTotalCost") = CDec(rowTemp("RowTotalCost")) + (dtTable.Rows(intRowCnt).Item("ELCost") * dtTable.Rows(intRowCnt).Item("ELUnits"))

                    ' The slot is the weekday's offset from Session("FirstDayOfWeek"), with
                    ' DayOfWeek running from Sunday 0 to Saturday 6. With a value of 2, Monday
                    ' gives 1 - 2 + 1 = 0, and Sunday gives 0 - 2 + 1 = -1, which wraps to 6.
                    strColumnValue = CDate(dtTable.Rows(intRowCnt).Item("ELDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1
                    If strColumnValue < 0 Then strColumnValue = strColumnValue + 7

                    ' H holds the units and A the amount. Plain assignment is enough because a
                    ' repeated day would have started a new row.
                    rowTemp("H" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELUnits")

                    rowTemp("A" & strColumnValue) = (dtTable.Rows(intRowCnt).Item("ELCost") * dtTable.Rows(intRowCnt).Item("ELUnits"))

                    'expenses

                    rowTemp("ELID" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELID")
                    rowTemp("ELBillable" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELBillable")
                    rowTemp("ELBilled" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELBilled")
                    rowTemp("ELPosted" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELPosted")

                    If IsDBNull(dtTable.Rows(intRowCnt).Item("ELMemo")) = False Then
                        rowTemp("ELMemo" & strColumnValue) = mdlGProc.CRTF2Text(dtTable.Rows(intRowCnt).Item("ELMemo"))
                    Else
                        rowTemp("ELMemo" & strColumnValue) = ""
                    End If

                    startDate = dtTable.Rows(intRowCnt).Item("ELDate") & ""
                    strID = dtTable.Rows(intRowCnt).Item("GrpFld") & ""

                    dblColumTotalUnits(strColumnValue) = dblColumTotalUnits(strColumnValue) + dtTable.Rows(intRowCnt).Item("ELUnits")
                    dblColumTotalCosts(strColumnValue) = dblColumTotalCosts(strColumnValue) + (dtTable.Rows(intRowCnt).Item("ELCost") * dtTable.Rows(intRowCnt).Item("ELUnits"))

                    rowTemp("ELMoreOptions" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELMoreOptions")

                    ' The last entry has no following row to trigger the add, so it is added here.
                    If intRowCnt = dtTable.Rows.Count - 1 Then dtNew.Rows.Add(rowTemp)


                Else
                    ' A key change or a date that is not later closes the previous row by adding
                    ' it, and a new row opens from this entry.
                    If Not rowTemp Is Nothing Then
                        dtNew.Rows.Add(rowTemp)
                    End If

                    rowTemp = dtNew.NewRow

                    startDate = dtTable.Rows(intRowCnt).Item("ELDate") & ""
                    strID = dtTable.Rows(intRowCnt).Item("GrpFld") & ""

                    rowTemp("ProjectID") = dtTable.Rows(intRowCnt).Item("ProjectID") & ""
                    rowTemp("ProjectName") = dtTable.Rows(intRowCnt).Item("ProjectName") & ""
                    rowTemp("ExpID") = dtTable.Rows(intRowCnt).Item("ExpID") & ""
                    rowTemp("ELDescription") = dtTable.Rows(intRowCnt).Item("ELDescription") & ""

                    ' RowTotal and RowTotalCost start as strings, and the continuation branch
                    ' turns them back into numbers with CDec before adding.
                    rowTemp("RowTotal") = dtTable.Rows(intRowCnt).Item("ELUnits") & ""
                    rowTemp("RowTotalCost") = (dtTable.Rows(intRowCnt).Item("ELCost") * dtTable.Rows(intRowCnt).Item("ELUnits")) & ""

                    strColumnValue = CDate(dtTable.Rows(intRowCnt).Item("ELDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1
                    If strColumnValue < 0 Then strColumnValue = strColumnValue + 7

                    rowTemp("H" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELUnits")
                    rowTemp("A" & strColumnValue) = (dtTable.Rows(intRowCnt).Item("ELCost") * dtTable.Rows(intRowCnt).Item("ELUnits"))

                    'expenses

                    rowTemp("ELID" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELID")
                    rowTemp("ELBillable" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELBillable")
                    rowTemp("ELBilled" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELBilled")
                    rowTemp("ELPosted" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELPosted")

                    If IsDBNull(dtTable.Rows(intRowCnt).Item("ELMemo")) = False Then
                        rowTemp("ELMemo" & strColumnValue) = mdlGProc.CRTF2Text(dtTable.Rows(intRowCnt).Item("ELMemo"))
                    Else
                        rowTemp("ELMemo" & strColumnValue) = ""
                    End If

                    dblColumTotalUnits(strColumnValue) = dblColumTotalUnits(strColumnValue) + dtTable.Rows(intRowCnt).Item("ELUnits")
                    dblColumTotalCosts(strColumnValue) = dblColumTotalCosts(strColumnValue) + (dtTable.Rows(intRowCnt).Item("ELCost") * dtTable.Rows(intRowCnt).Item("ELUnits"))

                    rowTemp("ELMoreOptions" & strColumnValue) = dtTable.Rows(intRowCnt).Item("ELMoreOptions")

                    'Handle the last row
                    If intRowCnt = dtTable.Rows.Count - 1 Then
                        dtNew.Rows.Add(rowTemp)
                    End If
                End If

            Next
            ' Day pair n reads slot n, putting units under column 2n+4 and cost under 2n+5, while
            ' running sums collect the week totals.
            liPointer = 0
            For liCount = 0 To 12 Step 2
                gridELSimple.columns(liCount + 4).FooterText = Format(dblColumTotalUnits(liPointer), "###0.##")
                gridELSimple.columns(liCount + 5).FooterText = Format(dblColumTotalCosts(liPointer), "###0.##")
                dblColumnTotalRunning = dblColumnTotalRunning + dblColumTotalUnits(liPointer)
                dblColumnCostTotalRunning = dblColumnCostTotalRunning + dblColumTotalCosts(liPointer)
                liPointer = liPointer + 1
            Next
            ' Column 18 shows the week total for units or cost, as the option selects, with two
            ' fixed decimals, while the day footers drop trailing zeros.
            If optUnits.Checked = True Then
                gridELSimple.columns(18).FooterText = Format(dblColumnTotalRunning, "###0.00")
            Else
                gridELSimple.columns(18).FooterText = Format(dblColumnCostTotalRunning, "###0.00")
            End If

            ' dtTable is not Nothing inside this block, so lintfillBlankRows is the number of data
            ' rows just built.
            If dtTable Is Nothing Then
                lintfillBlankRows = 0
            Else
                lintfillBlankRows = dtNew.Rows.Count
            End If

            ' Handling for top N auto-fill option or show 12 months worth of data
            If lintfillBlankRows < CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT")) Then
                ' the first condition handles if we have something in the database matching this unit/emp/cat combo
                ' the bind source for this part is from the dtnew table which is the source table
                ' if no records matching this unit/emp... combo is present then the else part will be executed 
                ' and the query returns the top 5 or the count that is set in the users preference
                Dim dtELTopNFilled As DateTime
                Dim dtELTopNBacDate As DateTime

                ' The recent-use window runs from twelve months before the week start to the day
                ' before it, so a week starting on the 15th reaches back to the 15th a year
                ' earlier and ends on the 14th.
                dtELTopNFilled = DateAdd(DateInterval.Month, -12, CDate(strStartDate))
                dtELTopNBacDate = DateAdd(DateInterval.Day, -1, CDate(strStartDate))

                ' With data rows present and autofill on, recently used groups are appended after
                ' them. With autofill off, the grid is only padded with blank rows.
                If lintfillBlankRows > 0 Then
                    'execute and add  
                    If Session("AUTOFILL_SIMPLE_TC") = True Then
                        ' Returns up to the autofill count of this employee's groups, most
                        ' recently used first, limited to active expenses and active projects and
                        ' grouped by GrpFld with Max of each shown column.
                        strContainer2 = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        strContainer2 = strContainer2 & " Max(Project.ProjectName) as MaxofProjectName, Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription , MAX(ExpenseLog.ELDate) AS MaxOfELDate"
                        strContainer2 = strContainer2 & " FROM (ExpenseLog"
                        strContainer2 = strContainer2 & " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        strContainer2 = strContainer2 & " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"
                        strContainer2 = strContainer2 & " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                        strContainer2 = strContainer2 & " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"

                        ' SQL Server gets quoted date literals and other providers get #-delimited
                        ' ones, both built by MakeUSDATE.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            strContainer2 = strContainer2 & " AND (ExpenseLog.ELDate BETWEEN '" & MakeUSDATE(dtELTopNFilled, False) & "' AND '" & MakeUSDATE(dtELTopNBacDate, False) & "')"
                        Else
                            strContainer2 = strContainer2 & " AND (ExpenseLog.ELDate BETWEEN #" & MakeUSDATE(dtELTopNFilled, False) & "# AND #" & MakeUSDATE(dtELTopNBacDate, False) & "#)"
                        End If
                        strContainer2 = strContainer2 & " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        strContainer2 = strContainer2 & " ORDER BY MAX(ExpenseLog.ELDate) DESC;"

                        Session("ItemID") = txtEmpProj.Text
                        dtTable.BeginLoadData()
                        dtTable = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strContainer2, 0, 1000, Session("MaximumRecords"), True)
                        If dtTable IsNot Nothing Then
                            dtTable.EndLoadData()
                        End If

                        If dtTable IsNot Nothing Then

                            ' ****************************************************************************
                            ' MAKE SURE WE HAVE RECORDS - THEN POPULATE THE GRID
                            ' ****************************************************************************

                            If dtTable.Rows.Count > 0 Then
                                lintMRU = lintMRU - dtTable.Rows.Count - 1

                                For liCount = 0 To dtTable.Rows.Count - 1
                                    rowNew = dtNew.NewRow
                                    rowNew("ProjectID") = dtTable.Rows(liCount).Item("MaxofProjectID") & ""
                                    rowNew("ProjectName") = dtTable.Rows(liCount).Item("MaxofProjectName") & ""
                                    rowNew("ExpID") = dtTable.Rows(liCount).Item("MaxofExpID") & ""
                                    rowNew("ELDescription") = dtTable.Rows(liCount).Item("MaxofELDescription") & ""

                                    ' A recent group is added only if both IDs pass the prefix
                                    ' checks against the session lookup tables and no grid row
                                    ' already has the same project, expense and description, so a
                                    ' group already in the week is not listed twice.
                                    If IsExpenseIDValid(rowNew("ExpID")) = True And IsProjectIDValid(rowNew("ProjectID")) = True Then
                                        drArray = dtNew.Select("ProjectID = '" & mdlGProc.gf_CleanString(rowNew("ProjectID")) & "' AND ExpID = '" & mdlGProc.gf_CleanString(rowNew("ExpID")) & "' AND ELDescription = '" & mdlGProc.gf_CleanString(rowNew("ELDescription")) & "'")

                                        If drArray.Length = 0 Then
                                            dtNew.Rows.Add(rowNew)
                                            lintMRU = lintMRU - dtTable.Rows.Count - 1
                                        End If
                                    End If
                                Next liCount
                            Else
                                ' With no recent groups, lintMRU blank rows are added. Visual
                                ' Basic fixes the For bound when the loop starts, so decrementing
                                ' lintMRU inside does not shorten it, and on this path lintMRU
                                ' still equals the autofill count.
                                For liCount = 1 To lintMRU
                                    dr = dtNew.NewRow
                                    dtNew.Rows.Add(dr)
                                    lintMRU = lintMRU - 1
                                Next liCount
                            End If
                        End If

                    Else
                        ' Pads from the row after the last data row up to the autofill count, so 3
                        ' rows with a count of 5 gain rows 4 and 5.
                        For liCount = lintfillBlankRows + 1 To Session("AUTOFILL_SIMPLE_ROWCOUNT")
                            rowTemp2 = Nothing
                            rowTemp2 = dtNew.NewRow()
                            dtNew.Rows.Add(rowTemp2)
                        Next
                    End If

                Else
                    ' no data in database .. this code should get executed only if no records for that category 
                    ' so running a normal query
                    If Session("AUTOFILL_SIMPLE_TC") = True Then
                        ' For an empty week the recent groups become the first rows. No duplicate
                        ' check is needed because dtNew is empty and the query already groups by
                        ' GrpFld.
                        strContainer2 = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        strContainer2 = strContainer2 & " Max(Project.ProjectName) as MaxofProjectName, Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription , MAX(ExpenseLog.ELDate) AS MaxOfELDate"
                        strContainer2 = strContainer2 & " FROM (ExpenseLog"
                        strContainer2 = strContainer2 & " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        strContainer2 = strContainer2 & " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"
                        strContainer2 = strContainer2 & " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "
                        strContainer2 = strContainer2 & " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            strContainer2 = strContainer2 & " AND (ExpenseLog.ELDate BETWEEN '" & MakeUSDATE(dtELTopNFilled, False) & "' AND '" & MakeUSDATE(dtELTopNBacDate, False) & "')"
                        Else
                            strContainer2 = strContainer2 & " AND (ExpenseLog.ELDate BETWEEN #" & MakeUSDATE(dtELTopNFilled, False) & "# AND #" & MakeUSDATE(dtELTopNBacDate, False) & "#)"
                        End If
                        strContainer2 = strContainer2 & " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        strContainer2 = strContainer2 & " ORDER BY MAX(ExpenseLog.ELDate) DESC;"

                        Session("ItemID") = txtEmpProj.Text
                        dtTableAutoFill.BeginLoadData()
                        dtTableAutoFill = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strContainer2, 0, 1000, Session("MaximumRecords"), True)
                        dtTableAutoFill.EndLoadData()

                        If dtTableAutoFill IsNot Nothing Then
                            For liCount = 0 To dtTableAutoFill.Rows.Count - 1
                                If IsExpenseIDValid(dtTableAutoFill.Rows(liCount).Item("MaxofExpID")) = True And IsProjectIDValid(dtTableAutoFill.Rows(liCount).Item("MaxofProjectID")) = True Then
                                    rowTemp = dtNew.NewRow
                                    rowTemp("ProjectID") = dtTableAutoFill.Rows(liCount).Item("MaxofProjectID") & ""
                                    rowTemp("ProjectName") = dtTableAutoFill.Rows(liCount).Item("MaxofProjectName") & ""
                                    rowTemp("ExpID") = dtTableAutoFill.Rows(liCount).Item("MaxofExpID") & ""
                                    rowTemp("ELDescription") = dtTableAutoFill.Rows(liCount).Item("MaxofELDescription") & ""
                                    dtNew.Rows.Add(rowTemp)
                                End If
                            Next
                        End If

                    End If

                End If
            End If

            ' Skipping the auto fill option to populate grid with blank rows
            If dtNew IsNot Nothing Then
                ' Final padding to the autofill count for every path above. When dtNew already has
                ' that many rows the loop runs zero times, for example 5 rows with a count of 5
                ' loop from 6 to 5.
                For liCount = dtNew.Rows.Count + 1 To Session("AUTOFILL_SIMPLE_ROWCOUNT")
                    rowTemp1 = Nothing
                    rowTemp1 = dtNew.NewRow()
                    dtNew.Rows.Add(rowTemp1)
                Next
            End If

            gridELSimple.DataSource = dtNew
            gridELSimple.DataBind()
        End If
        dtTable = Nothing


        ' ****************************************************************************

        ' set the form to the last set
        fp_SaveDisplaySettings()

        'Zero out the GUID's
        fs_InsertedGUIDArray = ""
        ' These lists restart empty on every refresh, together with fs_InsertedGUIDArray.
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""

        '---- Add on totals to bottom of current week day log (most recent week) ------------------------------------------
        If Session("DoNotShowTotalsSys") = False Then
            ' When the setting is absent, the Nothing = False comparison is true, so the totals
            ' are computed. Every totals query reuses Session("ELST_Where") plus
            ' Session("gs_EmpFilter"), covering the same employee and dates as the grid, with
            ' ELBillable -1 marking billable entries and 0 non-billable.
            strSQL = "SELECT SUM(ELChgAmt)  as Amount FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            strSQL = strSQL & "AND (ELBillable = -1);"

            strResults = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

            ' An empty or zero sum, as when no rows match, shows zero with the current culture's
            ' currency digits.
            If strResults = "0" Or strResults = "" Then
                lblTotalBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalBillableAmt.Text = FormatCurrency(strResults, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            strSQL = "SELECT SUM(ELChgAmt) as Amount FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            strSQL = strSQL & "AND (ELBillable = 0);"

            strResults = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

            If strResults = "0" Or strResults = "" Then
                lblTotalNonBillableAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalNonBillableAmt.Text = FormatCurrency(strResults, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            strSQL = "SELECT SUM (ELCost*ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & ";"
            strResults = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

            If strResults = "0" Or strResults = "" Then
                lblTotalCostAmt.Text = FormatCurrency("0", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                lblTotalCostAmt.Text = FormatCurrency(strResults, System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If

            ' ADDED 2/26/2010: Add the total units and other pertinent numbers
            strResults = gf_ExecuteQueryScalar("SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
            ' An empty unit sum becomes 0, so the percentage step below takes its zero path.
            If strResults = "" Then
                strResults = "0"
            End If
            lblTotalUnits.Visible = True
            lblTotalUnits.Text = FormatNumber(strResults, CInt(Session("DecimalPlacesForUnits")))

            strSQL = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            strSQL = strSQL & "AND (ELBillable = -1);"
            strResults2 = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strResults2 = "" Then
                strResults2 = "0"
            End If

            lblTotalUnits.Visible = True
            lblTotalBillablePerc.Visible = True
            lblBillableUnits.Visible = True
            lblNonBillableUnits.Visible = True
            If strResults = "0" Or strResults = "" Then
                lblTotalBillablePerc.Text = 0
                lblBillableUnits.Text = 0
            Else
                ' The billable percentage is 100 times billable units over all units, so 8 of 10
                ' gives 80 with Session("No_Decimals") decimals. A zero total skips the division
                ' and shows 0.
                lblTotalBillablePerc.Text = FormatNumber(100 * CDbl(strResults2) / CDbl(strResults), Session("No_Decimals")) & "%"
                lblBillableUnits.Text = strResults2
            End If

            strSQL = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            strSQL = strSQL & "AND (ELBillable = 0);"
            strResults = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If strResults = "0" Or strResults = "" Then
                lblNonBillableUnits.Text = 0
            Else
                lblNonBillableUnits.Text = strResults
            End If
        Else
            lblTotalUnits.Visible = False
            lblTotalBillablePerc.Visible = False
            lblBillableUnits.Visible = False
            lblNonBillableUnits.Visible = False
        End If
        '---------------------------------------------------------------------------------------------------------------------

        'Add Attachment link to Image **************************************************************************************
        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        ' The link and the image button both open the attachment dialog in the browser, and return
        ' false stops the postback.
        cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        '********************************************************************************************************************

        'Add Workflow link to Image ****************************************************************************************
        lnkWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(1);return false;")
        cmdWorkFlow.Attributes.Add("onclick", "javascript:openWorkflow(1);return false;")
        '********************************************************************************************************************

        'Store an edit timestamp for this page at this time, so we know what the value is before we start working with it  NEW 2011.1.2
        Session("SessionEditKey") = System.Guid.NewGuid.ToString
        ' The same new GUID goes to both the session and ViewState, so after each refresh the
        ' page's copy and the session copy match.
        ViewState.Add("SessionEditKey", Session("SessionEditKey"))
    End Sub

End Class
