' Recomputes a project's financial summary and shows it in the page's labels. The summary covers
' labor and expense costs, billable amounts, invoiced and paid amounts, retainers, and unbilled
' work, read from TimeEntry, ExpenseLog, TransactionTable, Payment and TimeExpense. A single
' method runs a fixed sequence of aggregate queries on the session connection "cnGlobal". Each
' stored total is written to the cached row in f_dtProject and appended to one UPDATE statement
' that runs at the very end. The first group of queries covers either the project alone or all of
' its child projects, depending on chkCumulativeData. The later charges and unbilled group always
' filters on the single project ID.
Imports System.Data.OleDb
Imports System.Web.UI.Page
Imports WebSuite.mdlGProc
Imports System.Web
Imports System.Globalization

Partial Public Class ProjectCenter_frmProjectCenterDetailsView
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Preconditions: hdnprojid holds the project ID and Session("cnGlobal") is an open
    ''' OleDbConnection. The method returns early, leaving labels and the database unchanged, when
    ''' the ID is empty or the project has no row in f_dtProject.
    ''' </summary>
    Private Sub fp_RefreshProjectTotals()

        Dim vProjectIDCleaned As String = hdnprojid.Value
        ' Reads the MODULE_MISC_DECIMAL_PLACES setting, with "2" as the default. A negative value
        ' falls back to 2. Every currency label below is formatted with the resulting
        ' Session("Decimal_Places").
        Dim curDecPlaces As Short = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        If curDecPlaces >= 0 Then
            Session("Decimal_Places") = curDecPlaces
        Else
            Session("Decimal_Places") = 2
        End If
        ' This check comes after the decimal-places step, so Session("Decimal_Places") is set even
        ' when no project is selected.
        If vProjectIDCleaned = "" Then
            Exit Sub
        End If
        ' Apostrophes are doubled for SQL string literals, so O'Neil becomes O''Neil. The
        ' uncleaned value is still the one passed to ff_GetAllChildNodes.
        Dim vProjectIDSql As String = vProjectIDCleaned.Replace("'", "''")

        Dim cmbLines As String
        cmbLines = ""
        Dim myRs As OleDbDataReader = Nothing
        Dim ExtraPaid, MainPaid As Double
        Dim ProjectIDList As String
        ProjectIDList = String.Empty
        Dim ResultStr As String
        Dim SQL As String
        Dim TotalCost, TotalAmtBilled, TotalAmtPaid, TotalAmtBillable, RetainerPaid, TotalRetainer As Double
        Dim TECost, ExtraTECost, ExpCost, ExtraExpCost, TotalLaborCost, TotalExpCost As Double
        Dim TEBill, ExtraTEBill, TotalLaborBill, ExpBill As Double
        Dim TEHours, AHours As Double
        Dim RetainerUsed, TotalRetainerApplied As Double
        Dim TotalServiceAmtBilledToDate, TotalExpAmtBilledToDate, TotalInvoiceNetAmount As Double
        Dim TransactionInvNum, TaskCommentStr As String
        Dim NewInvNum, InvRoleID, NewTotals, RpTotalBilled, RpTotalPaid, pLoValue, pHiValue As System.Object
        Dim PayID, PriTC, SecTC As Short
        Dim i, J As Integer
        Try

            'COLLECT the project array
            '********************************************************************************************************************
            If chkCumulativeData.Checked Then
                ' The result is pasted verbatim inside IN(...) in the queries below. It therefore
                ' has to be a ready SQL list in the same quoted form as the single-project branch.
                ProjectIDList = ff_GetAllChildNodes(vProjectIDCleaned)
            Else
                ' A single project gives a one-item list. For example, ID P-100 gives 'P-100', so
                ' the same IN(...) queries serve both modes.
                ProjectIDList = "'" & vProjectIDSql & "'"
            End If
            lblNetLaborCost.Text = String.Format("Currency")

            ' Fills f_dtProject. The selected row then receives every computed total, so the
            ' cached table matches what the final UPDATE writes.
            Call fp_PopulateProjectDataTable(False)
            Dim ResultRows As Data.DataRow() = f_dtProject.Select("ProjectID = '" & vProjectIDSql & "'")
            If ResultRows.Length < 1 Then
                Exit Sub
            End If

            Dim myCmd As OleDb.OleDbCommand

            Dim UpdStr As String = ""
            '*************LABOR COSTING DATA
            '************************************************************************************************************************
            'NEW CODE TO GET THE TOTAL LABOR COSTS FOR INTERNAL TIMEENTRY ON THE PROJECT (ONLY) USING AHOURS AND NOT TEHOURS (NO ALLOCATION)
            SQL = "SELECT Sum(TimeEntry.TECostRate*TimeEntry.aHours) AS qResult, "
            ' Labor cost multiplies the cost rate by aHours, while the bill queries below multiply
            ' by TEHours. Both hour columns are summed here so that the normal and extra-work
            ' queries together give the project's total hours.
            SQL = SQL & "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours "
            SQL = SQL & "FROM timeentry "
            SQL = SQL & "WHERE (((TimeEntry.ProjectID)IN(" & ProjectIDList & ") "
            SQL = SQL & ")AND ((TimeEntry.TEXtraWork)=0));"

            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            myRs = myCmd.ExecuteReader

            ' An aggregate query without GROUP BY always returns exactly one row, so Read needs no
            ' check. When no time entries match, the sums come back as DBNull and the IsDBNull
            ' checks leave the variables at 0.
            myRs.Read()
            If Not IsDBNull(myRs("qResult")) Then
                TECost = myRs("qResult")
            End If
            If Not IsDBNull(myRs("qTEHours")) Then
                TEHours = myRs("qTEHours")
            End If
            If Not IsDBNull(myRs("qaHours")) Then
                AHours = myRs("qaHours")
            End If
            myRs.Close()
            ResultRows(0)("calc_TotLaborCostWOExtra") = CDec(TECost)
            UpdStr = "UPDATE Project Set "
            ' UpdStr starts with the first SET field and no comma. Every later field is appended
            ' with a leading comma, and the WHERE clause is added last. InvariantCulture keeps the
            ' decimal point as '.', so 1234.5 never becomes 1234,5 on a server using another
            ' culture.
            UpdStr = UpdStr & "calc_TotLaborCostWOExtra=" & CDec(TECost).ToString(CultureInfo.InvariantCulture)

            'Get the extra Labor Cost and bill amt (ex: Overtime) 
            SQL = "SELECT Sum(TimeEntry.TECostRate*TimeEntry.aHours) AS qResult, "
            SQL = SQL & "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours "
            SQL = SQL & "From timeentry "
            SQL = SQL & "WHERE (((TimeEntry.ProjectID) IN(" & ProjectIDList & ") "
            SQL = SQL & ")AND ((TimeEntry.TEXtraWork)=-1));"

            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            myRs = myCmd.ExecuteReader

            myRs.Read()
            If Not IsDBNull(myRs("qResult")) Then
                ExtraTECost = myRs("qResult")
            End If
            If Not IsDBNull(myRs("qTEHours")) Then
                ' Hours from extra-work rows are added to the normal-work hours, while their cost
                ' stays separate in ExtraTECost. For example, 30 normal plus 5 extra TEHours
                ' stores 35 in Calc_Total_BHours.
                TEHours = TEHours + CDbl(myRs("qTEHours"))
            End If
            If Not IsDBNull(myRs("qaHours")) Then
                AHours = AHours + CDbl(myRs("qaHours"))
            End If
            myRs.Close()
            ResultRows(0)("calc_TotLaborCostExtra") = CDec(ExtraTECost)

            UpdStr = UpdStr & ",calc_TotLaborCostExtra=" & CDec(ExtraTECost).ToString(CultureInfo.InvariantCulture)

            'NOW UPDATE THE CUMULATIVE TOTAL HOURS
            ResultRows(0)("Calc_Total_BHours") = CDec(TEHours)
            UpdStr = UpdStr & ",Calc_Total_BHours=" & CDec(TEHours).ToString(CultureInfo.InvariantCulture)
            ResultRows(0)("Calc_Total_AHours") = CDec(AHours)
            UpdStr = UpdStr & ",Calc_Total_AHours=" & CDec(AHours).ToString(CultureInfo.InvariantCulture)

            'NEED TO DO ANOTHER QUERY THAT WILL GET THE SUM OF ALL TIMEENTRY.TEBillRate*(1+(TEHours/100)) (LABOR WO THE EXTRA) WHERE TEBILL = YES
            SQL = "SELECT Sum(([TEBillRate]*(1+((TETax1+TETax2+TETax3)/100)))*[TEHours]) AS qResult "
            ' Bill amount per row is rate × (1 + total tax % / 100) × TEHours, counting only rows
            ' with TEBill = -1. Example: rate 100, taxes 5+0+0, 2 hours gives 100 × 1.05 × 2 =
            ' 210.
            SQL = SQL & "From timeentry "
            SQL = SQL & "WHERE (((TimeEntry.ProjectID)IN(" & ProjectIDList & ") "
            SQL = SQL & ")AND ((TimeEntry.TEXtraWork)=0)) AND (TimeEntry.TEBill=-1);"
            'Rates now include tax
            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            myRs = myCmd.ExecuteReader

            myRs.Read()
            If Not IsDBNull(myRs("qResult")) Then
                TEBill = myRs("qResult")
            End If

            myRs.Close()

            'UPDATE THE TABLE AGAIN
            ResultRows(0)("calc_TotalLaborBillAmtWOExtra") = CDec(TEBill)
            UpdStr = UpdStr & ",calc_TotalLaborBillAmtWOExtra=" & CDec(TEBill).ToString(CultureInfo.InvariantCulture)

            SQL = "SELECT Sum(([TEBillRate]*(1+((TETax1+TETax2+TETax3)/100)))*[TEHours]) AS qResult "
            SQL = SQL & "From timeentry "
            SQL = SQL & "WHERE (((TimeEntry.ProjectID)IN(" & ProjectIDList & ") "
            SQL = SQL & ") AND ((TimeEntry.TEXtraWork)=-1) AND ((TimeEntry.TEBill)=-1));"

            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            ' ExecuteScalar returns DBNull when nothing matches, which leaves ExtraTEBill at 0.
            ' CDec(0) is then stored in both the row and the UPDATE.
            If Not IsDBNull(myCmd.ExecuteScalar()) Then
                ExtraTEBill = myCmd.ExecuteScalar()
            End If
            ResultRows(0)("calc_TotalExtraLaborBillAmt") = CDec(ExtraTEBill)
            UpdStr = UpdStr & ",calc_TotalExtraLaborBillAmt=" & CDec(ExtraTEBill).ToString(CultureInfo.InvariantCulture)

            '*************EXPENSE DATA COSTING
            '********************************************************************************************************************
            ExpCost = 0
            ExtraExpCost = 0
            ExpBill = 0.0
            'CALC Total Expense Cost Amount UNBillable so we can use it later for unbilled reporting FROM THE Expenselog TABLE
            SQL = "SELECT Sum(ELCost*ELUnits) AS qResult "
            SQL = SQL & "From ExpenseLog "
            SQL = SQL & "WHERE (((ExpenseLog.ProjectID)IN(" & ProjectIDList & ") "
            ' Non-billable expense cost (ELBillable = 0) goes to calc_TotNonReimbExpCost. The next
            ' query counts only rows that are both billable and extra (ELXtra = -1), so billable
            ' rows with ELXtra = 0 are in neither cost bucket.
            SQL = SQL & ")AND ((ExpenseLog.ELBillable)=0));"

            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            If Not IsDBNull(myCmd.ExecuteScalar()) Then
                ExpCost = myCmd.ExecuteScalar()
            End If
            ResultRows(0)("calc_TotNonReimbExpCost") = CDec(ExpCost)
            UpdStr = UpdStr & ",calc_TotNonReimbExpCost=" & CDec(ExpCost).ToString(CultureInfo.InvariantCulture)

            SQL = "SELECT Sum(ELCost*ELUnits) AS qResult "
            SQL = SQL & "From ExpenseLog "
            SQL = SQL & "WHERE (((ExpenseLog.ProjectID)IN(" & ProjectIDList & ") "
            SQL = SQL & ") AND ((ExpenseLog.ELBillable)=-1 AND (ExpenseLog.ELXtra)=-1));"

            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            If Not IsDBNull(myCmd.ExecuteScalar()) Then
                ExtraExpCost = myCmd.ExecuteScalar()
            End If
            ResultRows(0)("calc_TotReimbExpCost") = CDec(ExtraExpCost)
            UpdStr = UpdStr & ",calc_TotReimbExpCost=" & CDec(ExtraExpCost).ToString(CultureInfo.InvariantCulture)


            'CALC Total Expense Cost Reimbursable
            'GET THE BILL AMOUNT FOR THE EXPENSE FROM THE Expenselog TABLE
            SQL = "SELECT Sum(ExpenseLog.ELChgAmt) AS qResult "
            SQL = SQL & "From ExpenseLog "
            SQL = SQL & "WHERE (((ExpenseLog.ProjectID)IN(" & ProjectIDList & ") "
            ' Expense billable amount sums the charge amount ELChgAmt of billable rows, not cost ×
            ' units.
            SQL = SQL & ")AND ((ExpenseLog.ELBillable)=-1));"

            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            If Not IsDBNull(myCmd.ExecuteScalar()) Then
                ExpBill = myCmd.ExecuteScalar()
            End If

            ResultRows(0)("calc_TotalExpBillAmt") = CDec(ExpBill)
            UpdStr = UpdStr & ",calc_TotalExpBillAmt=" & CDec(ExpBill).ToString(CultureInfo.InvariantCulture)

            '**********************************************************************
            'END EXPENSE DATA CALC

            '******************COLLECT INVOICE BILLING DATA*****************************

            '-------------FIRST- TAKE OUT ALL LATE FEE INVOICES INTO ACCOUNT IN BILLED/APPLIED CALCULATIONS
            ResultStr = "" : MainPaid = 0 : TotalAmtBilled = 0 : TotalAmtPaid = 0
            ' Here to get the totaln tax and fees for the project invoices only.
            SQL = "SELECT Sum(TransactionTable.TransactionPayAmtApplied) AS amtPaid, "
            ' Invoice rows must have a TransactionInvNum that is neither '0' nor empty. Late-fee
            ' invoices are excluded, with a NULL IsLateFeeInvoice counted as not late-fee.
            ' NetBillAmt subtracts service and expense tax: billed 1100 with taxes 60 and 40 gives
            ' 1000.
            SQL = SQL & "Sum(TransactionTable.TransactionInvBillAmt) AS amtBilled, Sum(TransactionInvBillAmt) -(Sum(MainServiceTaxAmt) + Sum(MainExpenseTaxAmt)) AS NetBillAmt, "
            SQL = SQL & "Sum(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, Sum(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate "
            SQL = SQL & "From TransactionTable "
            SQL = SQL & "WHERE (((TransactionTable.ProjectID)IN(" & ProjectIDList & ") "
            SQL = SQL & ") AND ((TransactionTable.TransactionInvNum)<>'0'AND (TransactionTable.IsLateFeeInvoice IS NULL Or TransactionTable.IsLateFeeInvoice=0) "
            SQL = SQL & "And (TransactionTable.TransactionInvNum)<>''));"


            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            myRs = myCmd.ExecuteReader

            myRs.Read()

            If Not IsDBNull(myRs("amtBilled")) Then
                TotalAmtBilled = myRs("amtBilled")
            End If
            If Not IsDBNull(myRs("amtPaid")) Then
                TotalAmtPaid = myRs("amtPaid")
            End If
            If Not IsDBNull(myRs("NetBillAmt")) Then
                TotalInvoiceNetAmount = Convert.ToDouble(myRs("NetBillAmt"))
            End If
            If Not IsDBNull(myRs("ServiceAmtBilledtoDate")) Then
                TotalServiceAmtBilledToDate = Convert.ToDouble(myRs("ServiceAmtBilledtoDate"))
            End If
            If Not IsDBNull(myRs("ExpAmtBilledtoDate")) Then
                TotalExpAmtBilledToDate = Convert.ToDouble(myRs("ExpAmtBilledtoDate"))
            End If

            myRs.Close()
            ' The label shows the tax-excluded net. calc_TotalAmtBilled, stored below, keeps the
            ' gross billed amount.
            lblBillAmt.Text = FormatCurrency(CDec(TotalInvoiceNetAmount), Session("Decimal_Places"))
            'UPDATE THE TABLE AGAIN
            ResultRows(0)("calc_TotalAmtBilled") = CDec(TotalAmtBilled)
            UpdStr = UpdStr & ",calc_TotalAmtBilled=" & CDec(TotalAmtBilled).ToString(CultureInfo.InvariantCulture)
            ResultRows(0)("calc_TotalAmtPaid") = CDec(TotalAmtPaid)
            UpdStr = UpdStr & ",calc_TotalAmtPaid=" & CDec(TotalAmtPaid).ToString(CultureInfo.InvariantCulture)
            '*************RETAINER PAID
            '*****************************************************************************************************************

            SQL = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
            ' Only payments flagged PayRetainer = -1 that are linked to a transaction of the
            ' project set through PayID count as retainer paid.
            SQL = SQL & "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            SQL = SQL & "WHERE (((TransactionTable.ProjectID)IN(" & ProjectIDList & ") "
            SQL = SQL & ")AND ((Payment.PayRetainer)=-1));" ' SELECT on the full project set
            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            If Not IsDBNull(myCmd.ExecuteScalar()) Then
                RetainerPaid = myCmd.ExecuteScalar()
            End If
            ResultRows(0)("calc_RetainerPaid") = CDec(RetainerPaid)
            UpdStr = UpdStr & ",calc_RetainerPaid=" & CDec(RetainerPaid).ToString(CultureInfo.InvariantCulture)

            'Calculate RetainerUsed
            SQL = "SELECT Sum(TransactionTable.PRA) AS RetAmtApplied "
            SQL = SQL & "From TransactionTable "
            ' Retainer used sums PRA over transactions of the project set whose
            ' InvRetainerAmtApplied is nonzero.
            SQL = SQL & "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            SQL = SQL & "AND (TransactionTable.ProjectID IN(" & ProjectIDList & ") "
            SQL = SQL & ");"
            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            If Not IsDBNull(myCmd.ExecuteScalar()) Then
                RetainerUsed = myCmd.ExecuteScalar()
            End If

            lblRetUsed.Text = FormatCurrency(CDec(RetainerUsed), Session("Decimal_Places"))
            ' Project retainer available is paid minus used. For example, 1000 paid and 250 used
            ' shows 250 in lblRetUsed and 750 here.
            lblProjRetainerAvl.Text = FormatCurrency(CDec(RetainerPaid) - CDec(RetainerUsed), Session("Decimal_Places")) 'Single Project Retainer available

            'Calculate Client Retainer available
            TotalRetainerApplied = 0
            ' Sums retainer amounts applied to transactions paid with PayMethod 'A'. The result is
            ' used later only to reduce the gross billed figure.
            SQL = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            SQL = SQL & "FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            SQL = SQL & "WHERE (((TransactionTable.ProjectID)IN(" & ProjectIDList & ") "
            ' SELECT on the full project set
            SQL = SQL & ")AND ((Payment.PayMethod)='A') "
            SQL = SQL & "AND ((TransactionTable.InvRetainerAmtApplied)<>0)) "
            SQL = SQL & ";"

            ' The command object from the retainer-paid query is reused with new text. It has no
            ' parameters, so only CommandText needs to change.
            myCmd.CommandText = SQL
            If Not IsDBNull(myCmd.ExecuteScalar()) Then
                TotalRetainerApplied = myCmd.ExecuteScalar()
            End If

            SQL = "SELECT SUM(Payment.PayAmt) as qResult "
            SQL = SQL & "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' Client-level retainer payments are found under the literal project ID '{CLIENT
            ' RETAINER}' for the client in txtClientAjax. The client ID is bound to the single "?"
            ' placeholder.
            SQL = SQL & "WHERE (TransactionTable.ClientID = ? AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
            SQL = SQL & "AND (Payment.PayRetainer=-1);"

            myCmd = New OleDb.OleDbCommand(SQL, Session("cnGlobal"))
            myCmd.Parameters.AddWithValue("@ClientID", txtClientAjax.Value.Trim)
            myRs = myCmd.ExecuteReader

            Dim TotalRetPaid As Double = 0
            ' The aggregate yields one row, so the loop just picks up that row's sum. A NULL sum
            ' leaves TotalRetPaid at 0.
            While myRs.Read
                If Not IsDBNull(myRs("qResult")) Then
                    TotalRetPaid = myRs("qResult")
                End If
            End While
            myRs.Close()

            SQL = "SELECT SUM(TransactionTable.CRA) as qResult "
            SQL = SQL & "From TransactionTable "
            SQL = SQL & "WHERE (TransactionTable.ClientID = ?) "
            SQL = SQL & "AND (TransactionTable.InvRetainerAmtApplied <> 0);"
            myCmd.CommandText = SQL
            ' The old parameter must be cleared before adding the new one. OleDb binds by
            ' position, and a leftover parameter would make the count exceed the one placeholder.
            myCmd.Parameters.Clear()
            myCmd.Parameters.AddWithValue("@ClientID", txtClientAjax.Value.Trim)
            myRs = myCmd.ExecuteReader

            Dim ClientRetUsed As Double = 0
            While myRs.Read
                If Not IsDBNull(myRs("qResult")) Then
                    ClientRetUsed = myRs("qResult")
                End If
            End While
            myCmd.Dispose()
            myCmd = Nothing

            ' Client retainer available is paid minus used across all of the client's
            ' transactions, not just this project's. For example, 5000 − 1200 = 3800.
            Dim ClientRetAvl As Double = TotalRetPaid - ClientRetUsed
            lblCliRetainerAvl.Text = FormatCurrency(CDec(ClientRetAvl), Session("Decimal_Places"))

            '**********************************************************************
            '***************
            'CALCULATE THE QUERIES AND PUT THE DATA IN THE LABEL FIELDS
            '***************
            '**********************************************************************
            'TOTAL COST CALCS IN ORDER OF FIELDS ON SCREEN
            '================================================================
            TotalLaborCost = TECost + ExtraTECost
            ' The derived totals below are sums of the query results above. They are all written
            ' to both the cached row and UPDATE, so the two stay identical.
            ResultRows(0)("calc_TotalLaborCostAmt") = CDec(TotalLaborCost)
            UpdStr = UpdStr & ",calc_TotalLaborCostAmt=" & CDec(TotalLaborCost).ToString(CultureInfo.InvariantCulture)

            'Expense Costs - Reimbursable + Non Reimbursable
            TotalExpCost = ExpCost + ExtraExpCost
            ResultRows(0)("calc_TotalExpCostAmt") = CDec(TotalExpCost)
            UpdStr = UpdStr & ",calc_TotalExpCostAmt=" & CDec(TotalExpCost).ToString(CultureInfo.InvariantCulture)

            'Project Cost - Total Labor Cost + Total Expense Cost = Total Project Cost
            TotalCost = TotalLaborCost + TotalExpCost
            ResultRows(0)("ProjectCost") = CDec(TotalCost)
            UpdStr = UpdStr & ",ProjectCost=" & CDec(TotalCost).ToString(CultureInfo.InvariantCulture)

            'calc_TotalLaborBillAmt 
            TotalLaborBill = ExtraTEBill + TEBill 'SUM of the Billed Labor and Extra Billed Labor Parts
            ResultRows(0)("calc_TotalLaborBillAmt") = CDec(TotalLaborBill)
            UpdStr = UpdStr & ",calc_TotalLaborBillAmt=" & CDec(TotalLaborBill).ToString(CultureInfo.InvariantCulture)

            'Project Total Billable (Earned Value) - Total Billable Labor + Total Billable Expenses - Total Project Billable Amt
            TotalAmtBillable = TotalLaborBill + ExpBill
            ResultRows(0)("calc_TotalAmtBillable") = CDec(TotalAmtBillable)
            UpdStr = UpdStr & ",calc_TotalAmtBillable=" & CDec(TotalAmtBillable).ToString(CultureInfo.InvariantCulture)


            'Update the Total Amount Billable Display
            lblEarnedValue.Text = FormatCurrency(CDec(TotalAmtBillable), Session("Decimal_Places"))
            lblTotalBillable.Text = FormatCurrency(CDec(TotalAmtBillable), Session("Decimal_Places"))

            'Project earned Value Percent - (Earned value divided by contract value)
            If Not IsDBNull(ResultRows(0)("ProjectConAmt")) Then
                ' The contract amount must be positive to divide by it. A zero or negative amount
                ' shows 0%, and a NULL amount leaves the label unchanged. Example: billable 2500
                ' on a 10000 contract gives 25%. FormatNumber with -1 uses the default digit
                ' count.
                If ResultRows(0)("ProjectConAmt") > 0 Then
                    lblEarnedValuePercent.Text = FormatNumber(CDec(TotalAmtBillable * 100) / ResultRows(0)("ProjectConAmt"), -1) & "%"
                Else
                    lblEarnedValuePercent.Text = FormatNumber(0D, -1) & "%"
                End If
            End If

            '********************************************
            'UPDATE "CHARGES" SECTION

            lblGrossBilled.Text = FormatCurrency(CDec(TotalAmtBilled + RetainerUsed - TotalRetainerApplied), Session("Decimal_Places"))


            'LABOR
            '================
            'Labor Costs - Net Labor Cost (Less Extra Bill) - Normal Time
            lblNetLaborCost.Text = FormatCurrency(CDec(TECost), Session("Decimal_Places"))
            'Labor Costs - Extra Billed Time
            lblExtraLaborCost.Text = FormatCurrency(CDec(ExtraTECost), Session("Decimal_Places"))
            'Labor Costs - Total Labor Costs
            lblTotLbrCostAmt.Text = FormatCurrency(CDec(TotalLaborCost), Session("Decimal_Places"))

            'Labor Bill Amount - Net Labor Bill Amount
            lblNetLaborBillAmt.Text = FormatCurrency(CDec(TEBill), Session("Decimal_Places"))

            'Labor Bill Amount - Extra Billed Labor
            lblExtraLaborAmt.Text = FormatCurrency(CDec(ExtraTEBill), Session("Decimal_Places"))
            'Labor Bill Amount - Total Labor Bill Amount
            lblTotLbrBillAmt.Text = FormatCurrency(CDec(TotalLaborBill), Session("Decimal_Places")) 'Includes extra time amts

            'Total Labor Costs END **************************************************

            'EXPENSES
            '====================
            'Expense Costs - Non Reimbursable
            lblNonReimbExpCost.Text = FormatCurrency(CDec(ExpCost), Session("Decimal_Places"))
            'Expense Costs - Reimbursable
            lblReimbExpCost.Text = FormatCurrency(CDec(ExtraExpCost), Session("Decimal_Places"))
            'Expense Costs - Total Expenses
            lblTotExpCostAmt.Text = FormatCurrency(CDec(TotalExpCost), Session("Decimal_Places"))


            'Total Costs
            'Total Project Cost - Total Labor Cost + Total Expense Cost
            lblTotalCost.Text = FormatCurrency(CDec(TotalCost), Session("Decimal_Places"))


            'Total Expense Bill amount
            lblTotExpBillAmt.Text = FormatCurrency(CDec(ExpBill), Session("Decimal_Places"))

            'Total earned (billable) amount to date
            lblTotAmtBillable.Text = FormatCurrency(CDec(TotalAmtBillable), Session("Decimal_Places"))


            'Total Amount Billed to date
            lblTotAmtBilled.Text = FormatCurrency(CDec(TotalAmtBilled), Session("Decimal_Places"))

            'A hours
            LblTotalAHours.Text = FormatNumber(CDec(AHours))
            ' Hours use FormatNumber's default digits, not the session decimal places.
            LblTotalBHours.Text = FormatNumber(CDec(TEHours))

            'Total amount paid
            lblTotAmtPaid.Text = FormatCurrency(CDec(TotalAmtPaid), Session("Decimal_Places"))
            lblRetainerPaid.Text = FormatCurrency(CDec(RetainerPaid), Session("Decimal_Places"))
            'Total amount owed
            '================================================
            lblTotalAmtOwed.Text = FormatCurrency(CDec(TotalAmtBilled) - CDec(TotalAmtPaid), Session("Decimal_Places"))

            SQL = "SELECT SUM(ExtraAmount) FROM TransactionTable "
            ' From here on, every query uses only the single project ID, ignoring
            ' chkCumulativeData. The transaction queries count only rows with no PayID.
            SQL = SQL & "WHERE ((TransactionTable.ProjectID)='" & vProjectIDSql & "') "
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            ' An empty scalar result is turned into "0" before CDec, because CDec("") raises an
            ' InvalidCastException.
            If ResultStr = "" Then
                ResultStr = "0"
            End If

            Dim ExtraServTotalLessCredits As Decimal = CDec(ResultStr)

            'Update the extra amt
            SQL = "SELECT SUM(ExtraTaxAmount) FROM TRansactionTable "
            SQL = SQL & "WHERE ((TransactionTable.ProjectID)='" & vProjectIDSql & "') "
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            ' Extra services billed is ExtraAmount plus ExtraTaxAmount over unpaid-link
            ' transactions.
            ExtraServTotalLessCredits += CDec(ResultStr)


            lblExtraServicesBilled.Text = FormatCurrency(ExtraServTotalLessCredits, Session("Decimal_Places"))

            SQL = "SELECT SUM(ServiceAmt) FROM TransactionTable "
            SQL = SQL & "WHERE ((TransactionTable.ProjectID) ='" & vProjectIDSql & "') "
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            Dim ServiceTotalNotPaid As Decimal = CDec(ResultStr)

            SQL = "SELECT SUM(ServiceTaxAmt) FROM TransactionTable "
            SQL = SQL & "WHERE ((TransactionTable.ProjectID)='" & vProjectIDSql & "') "
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            'Have to LESS OUT the extra amt- the extra amt is calculated twice!!
            ServiceTotalNotPaid = ServiceTotalNotPaid + CDec(ResultStr) - ExtraServTotalLessCredits
            lblServiceAmtBilledToDt.Text = FormatCurrency(ServiceTotalNotPaid, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            Dim TotalServices As Decimal = ServiceTotalNotPaid + ExtraServTotalLessCredits
            lblTotalServicesBilled.Text = FormatCurrency(TotalServices, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            'Expenses********************
            SQL = "SELECT Sum(ELCost*ELUnits) AS qResult "
            SQL = SQL & "From ExpenseLog "
            SQL = SQL & "WHERE (((ExpenseLog.ProjectID) ='" & vProjectIDSql & "') "
            SQL = SQL & "AND (ELXtra = 0));"


            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            Dim TotNONReimbExpNets As Decimal = CDec(ResultStr)

            ' This overwrites the cumulative non-reimbursable cost shown earlier with a
            ' single-project figure: all ELXtra = 0 rows, billable or not. lblTotExpCostAmt is
            ' later recomputed from this label's text.
            lblNonReimbExpCost.Text = FormatCurrency(TotNONReimbExpNets, Session("Decimal_Places"))



            'EXTRA EXPENSES BILLED UNPAID
            SQL = "SELECT SUM( (ELCost*ELUnits) / (1+(PurchaseTaxRate/100)) ) AS qResult "
            SQL = SQL & "From ExpenseLog "
            SQL = SQL & "WHERE (((ExpenseLog.ProjectID) ='" & vProjectIDSql & "') "
            SQL = SQL & "AND ((ExpenseLog.ELBillable)=-1) AND (ELXtra = 0));"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            Dim ExtraExpenses As Decimal = CDec(ResultStr)

            lblExtraExpBillable.Text = FormatCurrency(ExtraExpenses, Session("Decimal_Places"))

            'exp billed less paid
            '***************************************************************

            Dim TotalExptotalamt As Decimal = ExtraExpenses + CDec(ExpBill)

            lblTotalExpBillable.Text = FormatCurrency(ExpBill, Session("Decimal_Places"))
            ' Reads back the currency text set earlier in this method and subtracts the pretax
            ' billable expenses. CDbl parses the formatted string using the current culture.
            lblTotExpBillAmt.Text = FormatCurrency(CDbl(lblTotExpBillAmt.Text) - CDbl(ExtraExpenses), Session("Decimal_Places"))


            'Expenses Billed (ONLY)
            '**************************************************************
            'UPDATE EXTRA EXPENSES IF ANY
            SQL = "SELECT SUM(ExtraExpAmount) FROM TransactionTable "
            SQL = SQL & "WHERE ((TransactionTable.ProjectID)='" & vProjectIDSql & "') "
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            Dim ExtraExpTotalLessCredits As Decimal = CDec(ResultStr)

            'Update the extra amt
            SQL = "SELECT SUM(ExtraExpTaxAmount) FROM TransactionTable "
            SQL = SQL & "WHERE ((TransactionTable.ProjectID)='" & vProjectIDSql & "') "
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            ' Extra expenses billed is ExtraExpAmount plus ExtraExpTaxAmount over transactions
            ' with no PayID.
            ExtraExpTotalLessCredits += CDec(ResultStr)

            lblExtraExpBIlled.Text = FormatCurrency(ExtraExpTotalLessCredits, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)


            SQL = "SELECT SUM(ExpAmt) FROM TransactionTable "
            SQL = SQL & "WHERE ((TransactionTable.ProjectID)='" & vProjectIDSql & "')"
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If
            Dim ExpTotalLessCredits As Decimal = CDec(ResultStr)
            'Expense billed total amt
            SQL = "SELECT SUM(ExpTaxAmt) FROM TransactionTable "
            SQL = SQL & "WHERE ((TransactionTable.ProjectID)='" & vProjectIDSql & "')"
            SQL = SQL & "AND (TransactionTable.PayID IS NULL);"
            ResultStr = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If ResultStr = "" Then
                ResultStr = "0"
            End If

            'Next 2 for the total Expense Amounts billed less paid
            ExpTotalLessCredits = ExpTotalLessCredits + CDec(ResultStr) - ExtraExpTotalLessCredits
            lblExpBilled.Text = FormatCurrency(ExpTotalLessCredits, Session("Decimal_Places"))
            Dim TotalExp As Decimal = CDec(ExpTotalLessCredits + ExtraExpTotalLessCredits)

            lblExpenseAmtBilledToDt.Text = FormatCurrency(TotalExp, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            ' The expense and overall cost totals are rebuilt from label texts. lblTotalCost
            ' therefore reflects the single-project non-reimbursable figure, while ProjectCost in
            ' the UPDATE keeps the cumulative value computed earlier.
            lblTotExpCostAmt.Text = FormatCurrency(CDec(lblNonReimbExpCost.Text) + CDec(lblReimbExpCost.Text), Session("Decimal_Places"))


            Dim dTotalExpCost As Double = CDbl(lblTotExpCostAmt.Text)
            Dim dTotalLaborCost As Double = CDbl(lblTotLbrCostAmt.Text)

            lblTotalCost.Text = FormatCurrency(dTotalExpCost + dTotalLaborCost, Session("Decimal_Places"))


            ' The billable label set earlier is replaced here with total services billed plus
            ' total expenses billed.
            lblTotAmtBillable.Text = FormatCurrency(TotalServices + TotalExp, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            'Services Unbilled
            '=========================================================================
            SQL = "SELECT Sum((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours) AS qResult "
            SQL = SQL & "From TimeEntry "
            SQL = SQL & "WHERE ((TimeEntry.ProjectID ='" & vProjectIDSql & "') "
            ' Time counts as unbilled when TEBillStatus is NULL, 'N' or 'L'. Only billable rows
            ' are counted, split into normal and extra work by TEXtraWork.
            SQL = SQL & " AND (TEBillStatus IS NULL OR TEBillStatus = 'N' OR TEBillStatus = 'L' ) "
            SQL = SQL & "AND ((TimeEntry.TEXtraWork)<>-1)) AND (TimeEntry.TEBill=-1);"


            Dim TimeTotalToBeBilled As Decimal = CDec(gf_ExecuteQueryScalar(SQL, Session("cnGlobal"), "0"))
            lblServicesUnBilled.Text = FormatCurrency(TimeTotalToBeBilled, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            'Ext Services unbilled
            SQL = "SELECT Sum((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours) AS qResult "
            SQL = SQL & "From TimeEntry "
            SQL = SQL & "WHERE ((TimeEntry.ProjectID ='" & vProjectIDSql & "') "
            SQL = SQL & " AND (TEBillStatus IS NULL OR TEBillStatus = 'N' OR TEBillStatus = 'L' ) "
            SQL = SQL & "AND ((TimeEntry.TEXtraWork)=-1)) AND (TimeEntry.TEBill=-1);"


            Dim TimeTotalExtraToBeBilled As Decimal = CDec(gf_ExecuteQueryScalar(SQL, Session("cnGlobal"), "0"))
            lblExtraServicesUnBilled.Text = FormatCurrency(TimeTotalExtraToBeBilled, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)


            lblTotalServicesUnBilled.Text = FormatCurrency(TimeTotalToBeBilled + TimeTotalExtraToBeBilled, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            '*************************************************************
            'calculate the totals
            SQL = "SELECT Sum(ELChgAmt) AS qResult "
            SQL = SQL & "From ExpenseLog "
            SQL = SQL & "WHERE (ExpenseLog.ProjectID ='" & vProjectIDSql & "') "
            ' Expenses use the same unbilled statuses on ELBilled, counting billable rows only,
            ' and are valued at their charge amount.
            SQL = SQL & "AND (ELBilled IS NULL OR ELBilled = 'N' OR ELBilled = 'L') "
            SQL = SQL & "AND (ELBillable = -1) "
            SQL = SQL & "AND (ELXtra <> -1);"

            Dim UNBilledNONExtraExp As Decimal = CDec(gf_ExecuteQueryScalar(SQL, Session("cnGlobal"), "0"))
            lblExpUnBilled.Text = FormatCurrency(UNBilledNONExtraExp, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            SQL = "SELECT Sum(ELChgAmt) AS qResult "
            SQL = SQL & "From ExpenseLog "
            SQL = SQL & "WHERE (ExpenseLog.ProjectID ='" & vProjectIDSql & "') "
            SQL = SQL & "AND (ELBilled IS NULL OR ELBilled = 'N' OR ELBilled = 'L') "
            SQL = SQL & "AND (ELBillable = -1) "
            SQL = SQL & "AND (ELXtra = -1);"

            Dim UNBilledExtraExp As Decimal = CDec(gf_ExecuteQueryScalar(SQL, Session("cnGlobal"), "0"))
            lblExtraExpUnBilled.Text = FormatCurrency(UNBilledExtraExp, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)
            lblTotalExpUnBilled.Text = FormatCurrency(UNBilledNONExtraExp + UNBilledExtraExp, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            ' Total unbilled is the sum of the four unbilled figures: normal time, extra time,
            ' normal expenses and extra expenses.
            lblTotalUnBilled.Text = FormatCurrency(TimeTotalToBeBilled + TimeTotalExtraToBeBilled + UNBilledNONExtraExp + UNBilledExtraExp, Session("Decimal_Places"), vbTrue, vbTrue, vbTrue)

            Dim vTotalSpent As Double
            ' A Jet provider needs IIF because Jet SQL has no CASE expression. Rows with DataTbl
            ' 'TE' are valued at bill rate and all others at cost rate, counting only TExtraWork =
            ' 0 rows.
            If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
                SQL = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))"
            Else
                SQL = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE  TEHours*TECostRate END) "
            End If
            SQL = SQL & "FROM TimeExpense WHERE ProjectID= '" & vProjectIDSql & "' AND TExtraWork=0;"
            vTotalSpent = gf_ExecuteQueryScalar(SQL, Session("cnGlobal"), "0")
            ' This label uses gs_DecimalPlacesForAmounts rather than Session("Decimal_Places").
            txtTotalSpent.Text = FormatCurrency(vTotalSpent, gs_DecimalPlacesForAmounts, vbTrue, vbTrue, vbTrue)

            ' The UPDATE runs only here, after every query has succeeded. An exception earlier
            ' leaves the Project row in the database unchanged, although the cached row may
            ' already hold new values. In cumulative mode the totals of the whole project set are
            ' stored on this one project's row.
            UpdStr = UpdStr & " WHERE ProjectID='" & vProjectIDSql & "';"
            Call gf_ExecuteQuery(Session("cnGlobal"), UpdStr)


        Catch ex As Exception
            ' Rethrows with the original stack trace so the caller sees the query failure. The
            ' Finally block still runs.
            Throw
        Finally
            vProjectIDCleaned = Nothing
            SQL = Nothing
            cmbLines = Nothing
            MainPaid = Nothing
            ExtraPaid = Nothing
            NewInvNum = Nothing
            TransactionInvNum = Nothing
            ResultStr = Nothing
            TECost = Nothing
            ExtraTECost = Nothing
            TotalLaborCost = Nothing
            TEBill = Nothing
            ExtraTEBill = Nothing
            TotalLaborBill = Nothing
            ExpCost = Nothing
            ExtraExpCost = Nothing
            TotalExpCost = Nothing
            TotalCost = Nothing
            ExpBill = Nothing
            TotalAmtBillable = Nothing
            TotalAmtPaid = Nothing
            RetainerPaid = Nothing
            TotalAmtBilled = Nothing
            TEHours = Nothing
            AHours = Nothing
            RetainerUsed = Nothing
            TotalInvoiceNetAmount = Nothing
            TotalServiceAmtBilledToDate = Nothing
            TotalExpAmtBilledToDate = Nothing
            TotalRetainerApplied = Nothing
            PayID = Nothing
            InvRoleID = Nothing
            PriTC = Nothing
            SecTC = Nothing
            TotalRetainer = Nothing
            ' The reader is closed again if it is still referenced. Closing an OleDbDataReader
            ' that is already closed is allowed, so the normal path passes through this safely.
            If Not (myRs Is Nothing) Then
                myRs.Close()
                myRs = Nothing
            End If
            i = Nothing
            J = Nothing
            NewTotals = Nothing
            RpTotalBilled = Nothing
            RpTotalPaid = Nothing
            pLoValue = Nothing
            pHiValue = Nothing
            TaskCommentStr = Nothing

        End Try

    End Sub


End Class
