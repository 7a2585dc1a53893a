' Refreshes the employee totals panel on the employee view page. It builds one aggregate query
' over the employee's time entries and runs it on the connection kept in session, then fills the
' page labels with hours, billing, profit, leave balances and comp time. The SQL dialect follows
' the session's data provider. The date range comes from the start and end text boxes unless the
' shortcut list says all dates. Raw sums are read into local doubles, then ratios and differences
' are formatted for display. Some of these read text already written to other labels, so the label
' assignments must keep their order.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Partial Public Class Employee_EmployeeView
    Inherits System.Web.UI.Page




#Region " CODE TO REFRESH TOTALS "
    ''' <summary>
    ''' Takes the employee ID from txtEmpID and the vacation, sick, holiday and comp activity IDs
    ''' from session. Any exception, including a date that CDate cannot parse, ends the method with
    ''' no message, and labels already set keep their new text.
    ''' </summary>
    Private Sub fp_RefreshEmployeeTotals()
        Try
            Dim cmd As New OleDbCommand
            Dim dr As OleDbDataReader
            Dim criteria As Boolean
            Dim StartDate As Date
            Dim EndDate As Date
            Dim blnUsedDates As Boolean
            Dim TotalBillableHrs As Double
            Dim TotalNonBillableHrs As Double
            Dim TotalHrs As Double
            Dim BilledHrs As Double
            Dim BilledAmount As Double
            Dim GrossBillableValue As Double
            Dim NetBillable As Double
            Dim BillableAmount As Double
            Dim BillableAmountCost As Double
            Dim BillableCost As Double
            Dim EmpTotalHours As Double
            Dim VacBal As Double
            Dim AlloHrs_HOL As Double
            Dim AlloHrs_SICK As Double
            Dim LVEveryWeek As Double
            Dim AlloHrs_VAC As Double
            Dim UsedHrs_VAC As Double
            Dim UsedHrs_HOL As Double
            Dim UsedHrs_SICK As Double
            Dim CompAccrued As Double
            Dim CompUsed As Double
            Dim strSQLText As String
            Dim strTable As String
            Dim strTotalHrs As String
            '
            ' Initialize values
            '
            TotalBillableHrs = 0
            ' These zeros are what the labels show for any sum that comes back NULL, as happens
            ' when the employee has no time entries in the range.
            TotalNonBillableHrs = 0
            TotalHrs = 0
            BilledHrs = 0
            BilledAmount = 0
            GrossBillableValue = 0
            NetBillable = 0
            BillableAmount = 0
            BillableAmountCost = 0
            BillableCost = 0
            EmpTotalHours = 0
            VacBal = 0
            AlloHrs_HOL = 0
            AlloHrs_SICK = 0
            LVEveryWeek = 0
            AlloHrs_VAC = 0
            UsedHrs_VAC = 0
            UsedHrs_HOL = 0
            UsedHrs_SICK = 0
            CompAccrued = 0
            CompUsed = 0
            '
            If cmbDateShortCuts.Text.ToUpper <> "ALL DATES" Then
                ' Any shortcut other than all dates turns on the date filter, so both text boxes
                ' must then hold dates that CDate can parse.
                StartDate = CDate(Me.txtStartDate.Text)
                EndDate = CDate(Me.txtEndDate.Text)
                criteria = True
            End If
            '
            strSQLText = "SELECT "
            ' The Jet branch writes each conditional sum with IIF and the other branch uses CASE
            ' for the same columns. In both branches the aliases must match the names read back
            ' from the reader below.
            If Session("gs_DataProvider").ToUpper = "JET" Then
                strSQLText &= "SUM(IIF(TEBill <> 0,TEHours,0)) AS [BILLABLEHOURS],"
                strSQLText &= "SUM(IIF(TEBill = 0,TEHours,0)) AS [NONBILLABLEHOURS],"
                strSQLText &= "SUM(aHours) AS [TOTALHOURS],"
                ' Billed hours and billed amount count only entries whose bill status is P, and
                ' multiply by WUD and TEBill and then by -1.
                strSQLText &= "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*WUD*TEBill*-1,0)) AS [BILLEDHOURS],"
                strSQLText &= "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*TEBillRate*WUD*TEBill*-1,0)) AS [BILLEDAMOUNT],"
                strSQLText &= "SUM(IIF(TEBill <> 0,TEHours*TEBillRate,0)) AS [GBV],"
                strSQLText &= "SUM(IIF(TEBill <> 0,TEHours*TEBillRate*WUD,0)) AS [NETBILLABLE],"
                strSQLText &= "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*TEBillRate,0)) AS [BILLABLEAMT],"
                strSQLText &= "SUM(IIF(TimeEntry.TEBillStatus='P',aHours*TECostRate,0)) AS [BILLABLECOST],"
                strSQLText &= "SUM(IIF(TimeEntry.TEBillStatus='P',TEHours*TECostRate,0)) AS [BILLEDCOST],"
                ' Allowances come from the Employee row, which repeats on every joined time entry,
                ' so MAX returns that single value where SUM would multiply it by the number of
                ' entries.
                strSQLText &= "MAX(EmpVac) AS [VACALLOWED],"
                strSQLText &= "MAX(EmpSick) AS [SICKALLOWED],"
                strSQLText &= "MAX(EmpHol) AS [HOLALLOWED],"
                ' These four ? markers take the activity IDs in the order vacation, sick, holiday,
                ' comp, matching the first four parameters added below.
                strSQLText &= "SUM(IIF(ActivityID =?,TEHours,0)) AS [VACUSED],"
                strSQLText &= "SUM(IIF(ActivityID =?,TEHours,0) )AS [SICKUSED],"
                strSQLText &= "SUM(IIF(ActivityID =?,TEHours,0)) AS [HOLUSED],"
                strSQLText &= "SUM(IIF(TimeEntry.TECompTime <> 0,aHours,0)) AS [COMPEARNED],"
                strSQLText &= "SUM(IIF(ActivityID =?,TEHours,0)) AS [COMPUSED]"
            Else
                strSQLText &= "SUM(CASE WHEN TEBill <> 0 THEN TEHours ELSE 0 END) AS [BILLABLEHOURS],"
                strSQLText &= "SUM(CASE WHEN TEBill = 0 THEN TEHours ELSE 0 END) AS [NONBILLABLEHOURS],"
                strSQLText &= "SUM(aHours) AS [TOTALHOURS],"
                strSQLText &= "SUM(CASE WHEN TimeEntry.TEBillStatus='P'THEN TEHours*WUD*TEBill*-1 ELSE 0 END) AS [BILLEDHOURS],"
                strSQLText &= "SUM(CASE WHEN TimeEntry.TEBillStatus='P'THEN TEHours*TEBillRate*WUD*TEBill*-1 ELSE 0 END) AS [BILLEDAMOUNT],"
                strSQLText &= "SUM(CASE WHEN TEBill <> 0 THEN TEHours*TEBillRate ELSE 0 END) AS [GBV],"
                strSQLText &= "SUM(CASE WHEN TEBill <> 0 THEN TEHours*TEBillRate*WUD ELSE 0 END) AS [NETBILLABLE],"
                strSQLText &= "SUM(CASE WHEN TimeEntry.TEBillStatus='P' THEN TEHours*TEBillRate ELSE 0 END) AS [BILLABLEAMT],"
                strSQLText &= "SUM(CASE WHEN TimeEntry.TEBillStatus='P' THEN aHours*TECostRate ELSE 0 END) AS [BILLABLECOST],"
                strSQLText &= "SUM(CASE WHEN TimeEntry.TEBillStatus='P' THEN TEHours*TECostRate ELSE 0 END) AS [BILLEDCOST],"
                strSQLText &= "MAX(EmpVac) AS [VACALLOWED],"
                strSQLText &= "MAX(EmpSick) AS [SICKALLOWED],"
                strSQLText &= "MAX(EmpHol) AS [HOLALLOWED],"
                strSQLText &= "SUM(CASE WHEN ActivityID =? THEN TEHours ELSE 0 END) AS [VACUSED],"
                strSQLText &= "SUM(CASE WHEN ActivityID =? THEN TEHours ELSE 0 END )AS [SICKUSED],"
                strSQLText &= "SUM(CASE WHEN ActivityID =? THEN TEHours ELSE 0 END) AS [HOLUSED],"
                strSQLText &= "SUM(CASE WHEN TimeEntry.TECompTime <> 0 THEN aHours ELSE 0 END) AS [COMPEARNED],"
                strSQLText &= "SUM(CASE WHEN ActivityID =? THEN TEHours ELSE 0 END) AS [COMPUSED]"
            End If
            '
            ' Add in the From Portion
            '
            strSQLText &= "FROM Employee INNER JOIN TimeEntry ON Employee.EmployeeID=TimeEntry.EmployeeID "
            '
            ' Add in the WHERE portion
            '
            strSQLText &= "WHERE Employee.EmployeeID=? "
            '
            If criteria = True Then
                ' Only the SQL provider gets quoted date literals, and every other provider gets #
                ' delimiters. Both take the text box dates as reformatted by MakeUSDATE, and both
                ' bounds are inclusive.
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    strSQLText &= "AND TimeEntry.TEDate >= '" & MakeUSDATE(CDate(txtStartDate.Text), False) & "' AND TimeEntry.TEDate <='" & MakeUSDATE(CDate(txtEndDate.Text), False) & "'"
                Else
                    strSQLText &= "AND TimeEntry.TEDate >= #" & MakeUSDATE(CDate(txtStartDate.Text), False) & "# AND TimeEntry.TEDate <=#" & MakeUSDATE(CDate(txtEndDate.Text), False) & "#"
                End If
            End If
            '
            ' Add in the ending ; at the end of the SQL Statement
            '
            strSQLText &= ";"
            '
            With cmd
                .CommandText = strSQLText
                .CommandType = CommandType.Text
                ' The command runs on the shared connection kept in session, which must already be
                ' open for ExecuteReader to succeed.
                .Connection = Session("cnGlobal")
                ' OleDb binds ? placeholders by position, not by the @ names. These five
                ' parameters must follow the order of the markers: the four activity IDs in the
                ' select list, then the employee ID in the WHERE clause. Reordering either the SQL
                ' or these lines silently swaps the values.
                .Parameters.AddWithValue("@VACID", Convert.ToString(HttpContext.Current.Session("gs_DefaultGENVAC")))
                .Parameters.AddWithValue("@SICKID", Convert.ToString(HttpContext.Current.Session("gs_DefaultGENSICK")))
                .Parameters.AddWithValue("@HOLID", Convert.ToString(HttpContext.Current.Session("gs_DefaultGENHOL")))
                .Parameters.AddWithValue("@COMPID", Convert.ToString(HttpContext.Current.Session("gs_DefaultGENCOMP")))
                .Parameters.AddWithValue("@EmployeeID", Me.txtEmpID.Text.Trim)
            End With
            '
            ' Now execute the Query
            '
            dr = cmd.ExecuteReader
            '
            Do Until dr.Read() = False
                ' Aggregates with no GROUP BY yield a single row. SUM and MAX give NULL when no
                ' entries match, so each column is copied only when it is not DBNull and otherwise
                ' keeps its zero.
                If dr.Item("BILLABLEHOURS") IsNot System.DBNull.Value Then
                    TotalBillableHrs = dr.Item("BILLABLEHOURS")
                End If
                If dr.Item("NONBILLABLEHOURS") IsNot System.DBNull.Value Then
                    TotalNonBillableHrs = dr.Item("NONBILLABLEHOURS")
                End If
                If dr.Item("TOTALHOURS") IsNot System.DBNull.Value Then
                    TotalHrs = dr.Item("TOTALHOURS")
                End If
                If dr.Item("BILLEDHOURS") IsNot System.DBNull.Value Then
                    BilledHrs = dr.Item("BILLEDHOURS")
                End If
                If dr.Item("BILLEDAMOUNT") IsNot System.DBNull.Value Then
                    BilledAmount = dr.Item("BILLEDAMOUNT")
                End If
                If dr.Item("GBV") IsNot System.DBNull.Value Then
                    GrossBillableValue = dr.Item("GBV")
                End If
                If dr.Item("NETBILLABLE") IsNot System.DBNull.Value Then
                    NetBillable = dr.Item("NETBILLABLE")
                End If
                If dr.Item("BILLABLEAMT") IsNot System.DBNull.Value Then
                    BillableAmount = dr.Item("BILLABLEAMT")
                End If
                If dr.Item("BILLABLECOST") IsNot System.DBNull.Value Then
                    BillableAmountCost = dr.Item("BILLABLECOST")
                End If
                If dr.Item("BILLEDCOST") IsNot System.DBNull.Value Then
                    BillableCost = dr.Item("BILLEDCOST")
                End If
                If dr.Item("VACALLOWED") IsNot System.DBNull.Value Then
                    AlloHrs_VAC = dr.Item("VACALLOWED")
                End If
                If dr.Item("SICKALLOWED") IsNot System.DBNull.Value Then
                    AlloHrs_SICK = dr.Item("SICKALLOWED")
                End If
                If dr.Item("HOLALLOWED") IsNot System.DBNull.Value Then
                    AlloHrs_HOL = dr.Item("HOLALLOWED")
                End If
                If dr.Item("VACUSED") IsNot System.DBNull.Value Then
                    UsedHrs_VAC = dr.Item("VACUSED")
                End If
                If dr.Item("SICKUSED") IsNot System.DBNull.Value Then
                    UsedHrs_SICK = dr.Item("SICKUSED")
                End If
                If dr.Item("HOLUSED") IsNot System.DBNull.Value Then
                    UsedHrs_HOL = dr.Item("HOLUSED")
                End If
                If dr.Item("COMPEARNED") IsNot System.DBNull.Value Then
                    CompAccrued = dr.Item("COMPEARNED")
                End If
                If dr.Item("COMPUSED") IsNot System.DBNull.Value Then
                    CompUsed = dr.Item("COMPUSED")
                End If
            Loop
            '
            dr.Close()
            ' The reader is closed before formatting. Hour totals use the decimal digits of
            ' gs_BQNumberFormatInfo, while most other figures use gs_DecimalPlacesForAmounts.
            Me.lblBillableHrs.Text = FormatNumber(CDec(TotalBillableHrs), gs_BQNumberFormatInfo.NumberDecimalDigits)
            Me.lblNonBillableHrs.Text = FormatNumber(CDec(TotalNonBillableHrs), gs_BQNumberFormatInfo.NumberDecimalDigits)
            Me.lblTotalHrs.Text = FormatNumber(CDec(TotalHrs), gs_BQNumberFormatInfo.NumberDecimalDigits)
            ' Utilization is billable hours as a share of all hours: 30 of 40 gives 75.00%. A zero
            ' total shows a dash instead of dividing by zero.
            If TotalHrs <> 0 Then
                Me.lblUtilPercent.Text = FormatNumber((CDec(TotalBillableHrs * 100) / CDec(TotalHrs)), gs_DecimalPlacesForAmounts) & "%"
            Else
                Me.lblUtilPercent.Text = "-"
            End If
            Me.lblBilledHrs.Text = FormatNumber(CDec(BilledHrs), gs_DecimalPlacesForAmounts)
            Me.lblBilledAmt.Text = FormatCurrency(CDec(BilledAmount), gs_DecimalPlacesForAmounts)
            If TotalBillableHrs <> 0 Then
                ' Realization rate is billed amount per billable hour: 3000 over 30 hours gives
                ' 100.00 in currency.
                Me.lblRealizationRate.Text = FormatCurrency((CDec(BilledAmount) / CDec(TotalBillableHrs)), gs_DecimalPlacesForAmounts)
            Else
                Me.lblRealizationRate.Text = "-"
            End If
            If BillableAmount <> 0 Then
                ' Realization percent compares the billed amount with the full-rate amount of P
                ' status entries: 2700 of 3000 gives 90.00%.
                Me.lblRealizationPercent.Text = FormatNumber((CDec(BilledAmount * 100) / CDec(BillableAmount)), gs_DecimalPlacesForAmounts) & "%"
            Else
                Me.lblRealizationPercent.Text = "-"
            End If
            Me.lblGrossBillableValue.Text = FormatNumber(CDec(GrossBillableValue), gs_DecimalPlacesForAmounts)
            Me.lblNetBillable.Text = FormatCurrency(NetBillable, gs_DecimalPlacesForAmounts)
            ' WUD is shown as net minus gross: net 2700 and gross 3000 display as -300.00.
            Me.lblWUD.Text = FormatCurrency(CDec(NetBillable) - CDec(GrossBillableValue), gs_DecimalPlacesForAmounts)
            If NetBillable <> 0 Then
                ' Net billable percent is net as a share of gross: 2700 over 3000 gives 90.00%.
                Me.lblNetBillablePercent.Text = FormatNumber(((CDec(NetBillable) * 100) / CDec(GrossBillableValue)), gs_DecimalPlacesForAmounts) & "%"
            Else
                Me.lblNetBillablePercent.Text = "-"
            End If
            Me.lblBillableAmt.Text = FormatCurrency(CDec(BillableAmount), gs_DecimalPlacesForAmounts)
            Me.lblBillableAmt_Cost.Text = FormatCurrency(CDec(BillableAmountCost), gs_DecimalPlaces)
            ' Profit is computed from the two label texts, so it uses the rounded displayed
            ' figures. The cost label is rounded with gs_DecimalPlaces rather than the amount
            ' precision, and CDec parses the formatted currency text back into a number.
            Me.lblBillableAmt_Profit.Text = FormatCurrency(CDec(Me.lblBillableAmt.Text) - CDec(Me.lblBillableAmt_Cost.Text), gs_DecimalPlacesForAmounts)
            If BillableAmount <> 0 Then
                ' Reads the profit and amount labels written just above, so it must run after
                ' them. An amount of 3000 and cost of 1800 give a profit of 1200 and 40.00%.
                Me.lblBillableAmt_Profit_Percent.Text = FormatNumber(((CDec(Me.lblBillableAmt_Profit.Text) * 100) / CDec(Me.lblBillableAmt.Text)), gs_DecimalPlacesForAmounts) & "%"
            Else
                Me.lblBillableAmt_Profit_Percent.Text = "-"
            End If
            Me.lblBilledAmt_1.Text = FormatCurrency(CDec(BilledAmount), gs_DecimalPlacesForAmounts)
            Me.lblBilledAmt1_Cost.Text = FormatCurrency(CDec(BillableCost), gs_DecimalPlacesForAmounts)
            ' Billed profit subtracts the raw billed cost value from the raw billed amount, unlike
            ' the billable profit above, and its percent then reads this profit label back.
            Me.lblBilledAmt1_Profit.Text = FormatCurrency(CDec(BilledAmount) - CDec(BillableCost), gs_DecimalPlacesForAmounts)
            If BilledAmount <> 0 Then
                Me.lblBilledAmt1_Profit_Percent.Text = FormatNumber(((CDec(Me.lblBilledAmt1_Profit.Text) * 100) / CDec(BilledAmount)), gs_DecimalPlacesForAmounts) & "%"
            Else
                Me.lblBilledAmt1_Profit_Percent.Text = "-"
            End If
            Me.lblAllowedHrs_VAC.Text = FormatNumber(CDec(AlloHrs_VAC), gs_DecimalPlacesForAmounts)
            Me.lblUsedHrs_VAC.Text = FormatNumber(CDec(UsedHrs_VAC), gs_DecimalPlacesForAmounts)
            ' Remaining leave is allowance minus used: 80 allowed and 24 used leaves 56. The
            ' figure goes negative when used hours exceed the allowance.
            Me.lblPerHrsRem_VAC.Text = FormatNumber(CDec(AlloHrs_VAC) - CDec(UsedHrs_VAC), gs_DecimalPlacesForAmounts)
            Me.lblAllowedHrs_HOL.Text = FormatNumber(CDec(AlloHrs_HOL), gs_DecimalPlacesForAmounts)
            ' Used holiday and sick hours are rounded with gs_DecimalPlaces, while allowed and
            ' remaining hours use gs_DecimalPlacesForAmounts.
            Me.lblUsedHrs_HOL.Text = FormatNumber(CDec(UsedHrs_HOL), gs_DecimalPlaces)
            Me.lblPerHrsRem_HOL.Text = FormatNumber(CDec(AlloHrs_HOL) - CDec(UsedHrs_HOL), gs_DecimalPlacesForAmounts)
            Me.lblAllowedHrs_SICK.Text = FormatNumber(CDec(AlloHrs_SICK), gs_DecimalPlacesForAmounts)
            Me.lblUsedHrs_SICK.Text = FormatNumber(CDec(UsedHrs_SICK), gs_DecimalPlaces)
            Me.lblPerHrsRem_SICK.Text = FormatNumber(CDec(AlloHrs_SICK) - CDec(UsedHrs_SICK), gs_DecimalPlacesForAmounts)
            '
            Me.lblAllowedHrs_TOTAL.Text = FormatNumber(CDec(AlloHrs_VAC) + CDec(AlloHrs_HOL) + CDec(AlloHrs_SICK), gs_DecimalPlacesForAmounts)
            Me.lblUsedHrs_TOTAL.Text = FormatNumber(CDec(UsedHrs_VAC) + CDec(UsedHrs_HOL) + CDec(UsedHrs_SICK), gs_DecimalPlacesForAmounts)
            ' Total remaining adds the three rounded remaining labels, so it can differ slightly
            ' from total allowed minus total used computed from the raw values.
            Me.lblPerHrsRem_TOTAL.Text = FormatNumber(CDec(lblPerHrsRem_HOL.Text) + CDec(lblPerHrsRem_VAC.Text) + CDec(lblPerHrsRem_SICK.Text), gs_DecimalPlacesForAmounts)
            '
            Me.lblCompEarnedHrs.Text = FormatNumber(CDec(CompAccrued), gs_DecimalPlacesForAmounts)
            Me.lblCompUsedHrs.Text = FormatNumber(CDec(CompUsed), gs_DecimalPlacesForAmounts)
            ' Comp earned sums aHours on entries with a nonzero TECompTime, and comp used sums
            ' TEHours on the comp activity. The balance is their difference: 16 earned and 6 used
            ' leaves 10.
            Me.lblCompRemHrs.Text = FormatNumber(CDec(CompAccrued) - CDec(CompUsed), gs_DecimalPlacesForAmounts)
            ' Appends the currency symbol in gs_decCurrSym to the amount and margin captions.
            Label54.Text = "Amount " & gs_decCurrSym
            Label58.Text = "Margin " & gs_decCurrSym
        Catch Excep As Exception
            '
            ' Do Nothing Yet
            '
        End Try
    End Sub
#End Region
End Class
