' Computes a client's cost, billing, payment and retainer totals over every dated row for that
' client and writes them into the page's summary labels. The single method runs its queries in a
' fixed order against the session connection, each filtered by the client ID in txtCliID. It
' starts with a scalar over TimeExpense. It then reads TimeEntry, ExpenseLog, TransactionTable,
' retainer payments and applied retainers, and ends with a scalar over method 'A' payments. Each
' reader's running sums feed the label arithmetic at the end, so every query must finish before
' the derived labels are set. SQL text is built per data provider: "SQL" gets quoted dates and a
' bare table name, while any other provider gets # dates, IIF and a bracketed table name.
#Region "Imports"
Imports WebSuite.mdlGlobal
Imports WebSuite.mdlGProc
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Web.UI
#End Region

Partial Public Class Client_Edit
    Inherits Page


    ''' <summary>
    ''' Fills the totals panel for the client in txtCliID, using Session("gs_DataProvider") to pick
    ''' the SQL dialect and Session("cnGlobal") as the connection, then calls
    ''' fp_CopySessionVariables.
    ''' </summary>
    Private Sub fp_CalcClientTotals()

        ' Any runtime error before the On Error Resume Next further down jumps to PROC_ERR. A type
        ' mismatch (error 13) there resumes at the statement after the failing one, so a bad
        ' conversion skips only that one accumulation or assignment.
        On Error GoTo PROC_ERR

        Dim cmdQuerys As OleDbCommand
        Dim rdoQuerys As OleDbDataReader

        Dim RetainerAmtPaid As Double
        Dim RetainerAmtAvailable As Double
        Dim strQuery As String
        Dim LocClientID As String

        Dim TotLbrCostAmt As Double
        Dim ELUnits As String
        Dim NumOfELUnits As Double
        Dim TotExpCostAmt As Double
        Dim TotCostAmt As Double

        Dim TotalTESpents As Double
        Dim TotalStdPayAmt As Double
        Dim TotExpStdPayAmt As Double
        Dim TotPayAmt As Double
        Dim TotInvAmtApplied As Double
        Dim TotElChg As Double
        Dim TotExpChgAmt As Double
        Dim TotExtraExpChgAmt As Double
        Dim TotLbrBillAmt As Double

        Dim TotAmtBillable As Double

        Dim TotBilledAmount As Decimal
        Dim TotTEXTBill As Decimal
        Dim TotElNoXtrNet As Decimal
        Dim TotExtraELNet As Decimal
        Dim TotExpBilledAmt As Decimal
        Dim TotExtraExpBilledAmt As Decimal
        Dim TotExtraLbrAmt As Decimal
        Dim TotServicesBilled As Decimal

        ' These bounds are wide enough that the BETWEEN filters in every query admit each dated
        ' row for the client; they are written month/day/year straight into the SQL text.
        Dim pnStartDate As String
        Dim pnEndDate As String
        pnStartDate = "1/1/1900"
        pnEndDate = "1/1/2099"

        RetainerAmtAvailable = 0
        TotalStdPayAmt = 0
        TotalTESpents = 0

        ' Resetting the labels first means an early exit through PROC_ERR leaves zero amounts on
        ' screen instead of whatever the labels showed before.
        lbl_TotalSpents.Text = Format("0", "Currency")
        lblRetainerAvail.Text = Format("0", "Currency")
        lblPreTaxBilled.Text = Format("0", "Currency")
        lblNetLaborCost.Text = Format("0", "Currency")
        lblExtraLaborCost.Text = Format("0", "Currency")
        lblTotLbrCostAmt.Text = Format("0", "Currency")

        lblNonReimbExpCost.Text = Format("0", "Currency")
        lblReimbExpCost.Text = Format("0", "Currency")
        lblTotExpCostAmt.Text = Format("0", "Currency")

        lblTotalCost.Text = Format("0", "Currency")

        lblNetLaborBillAmt.Text = Format("0", "Currency")
        lblExtraLaborAmt.Text = Format("0", "Currency")
        lblTotLbrBillAmt.Text = Format("0", "Currency")
        lblTotExpBillAmt.Text = Format("0", "Currency")

        lblTotAmtBillable.Text = Format("0", "Currency")

        lblNetAmtBilled.Text = Format("0", "Currency")
        lblRetainerPaid.Text = Format("0", "Currency")
        lblTotAmtPaid.Text = Format("0", "Currency")
        lblTotalAmtOwed.Text = Format("0", "Currency")

        lblaHours.Text = "0.00"

        lblServicesBilled.Text = Format("0", "Currency")
        lblExtraServicesBilled.Text = Format("0", "Currency")
        lblTotalServicesBilled.Text = Format("0", "Currency")
        lblExpBilled.Text = Format("0", "Currency")
        lblExtraExpBilled.Text = Format("0", "Currency")
        lblTotalExpBilled.Text = Format("0", "Currency")
        lblTotalBilled.Text = Format("0", "Currency")

        Dim sql_OLD As String
        ' Jet gets IIF instead of CASE. Both forms price rows whose DataTbl is 'TE' at the bill
        ' rate and every other row at the cost rate, e.g. 3 hours at bill rate 100 adds 300,
        ' counting only rows with TExtraWork = 0.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            sql_OLD = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))"
        Else
            sql_OLD = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE  TEHours*TECostRate END) "
        End If

        sql_OLD = sql_OLD & "FROM TimeExpense INNER JOIN Project ON TimeExpense.ProjectID=Project.ProjectID WHERE Project.ClientID='" & Replace(txtCliID.Text.Trim(), "'", "''") & "' AND TExtraWork=0 "


        If Session("gs_DataProvider").ToUpper = "JET" Then
            sql_OLD = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))"
        Else
            sql_OLD = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE  TEHours*TECostRate END) "
        End If
        sql_OLD = sql_OLD & "FROM TimeExpense INNER JOIN Project ON TimeExpense.ProjectID=Project.ProjectID WHERE Project.ClientID='" & Replace(Trim(txtCliID.Text), "'", "''") & "' AND TExtraWork=0 "

        Dim TotExpUnbilled As Decimal
        Dim TotServUnbilled As Decimal
        Dim TotalUnbilled As Decimal

        ' The "SQL" provider takes date literals in single quotes and every other provider in #
        ' delimiters; the same split recurs for each query below.
        Select Case Session("gs_DataProvider").ToUpper
            Case "SQL"
                sql_OLD = sql_OLD & "AND TimeExpense.TEDate BETWEEN '" & pnStartDate & "' AND "
                sql_OLD = sql_OLD & "'" & pnEndDate & "';"
            Case Else
                sql_OLD = sql_OLD & "AND TimeExpense.TEDate BETWEEN #" & pnStartDate & "# AND "
                sql_OLD = sql_OLD & "#" & pnEndDate & "#;"
        End Select

        ' If the scalar result cannot convert to Double, error 13 goes to PROC_ERR and execution
        ' resumes after this line, leaving TotalTESpents at 0 for lbl_TotalSpents.
        TotalTESpents = CDbl(gf_ExecuteQueryScalar(sql_OLD, Session("cnGlobal")))


        Dim TotalTEHours As Double
        Dim TotalaHours As Double


        ' Fetches every time entry for the client with its extra-work flag, rates, three tax
        ' percentages, billed and actual hours and billing status; the loop below splits these
        ' into cost, billed and unbilled sums.
        strQuery = "SELECT TimeEntry.TEXtraWork,TimeEntry.TEBillRate,"
        strQuery = strQuery + "TimeEntry.TETax1,TimeEntry.TETax2,TimeEntry.TETax3,"
        strQuery = strQuery + "TimeEntry.TEBillRate,TEHours,aHours, TECostRate, TEBill,TEBillStatus FROM TimeEntry"
        strQuery = strQuery + " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID"
        strQuery = strQuery + " WHERE (Project.ClientID = '" & Replace(Trim(txtCliID.Text), "'", "''") & "') "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strQuery = strQuery + "AND TimeEntry.TEDate BETWEEN '" & pnStartDate & "' AND "
                strQuery = strQuery + "'" & pnEndDate & "';"
            Case Else
                strQuery = strQuery + "AND TimeEntry.TEDate BETWEEN #" & pnStartDate & "# AND "
                strQuery = strQuery + "#" & pnEndDate & "#;"
        End Select

        ' One command object on the session connection serves all four reader queries by swapping
        ' CommandText. Each reader is closed before the next ExecuteReader because an OleDb
        ' connection allows only one open reader.
        cmdQuerys = New OleDbCommand(strQuery, Session("cnGlobal"))
        rdoQuerys = cmdQuerys.ExecuteReader()

        Dim TotTEXTAmt As Double
        Dim TotTENoXTAmt As Double
        Dim TotTEXTNetBill As Double
        Dim TotTENoXTNetBill As Double
        Dim TotElNoXtr As Double
        Dim TotElXtr As Double

        TotTENoXTAmt = 0
        TotTEXTAmt = 0
        TotTENoXTNetBill = 0
        TotTEXTNetBill = 0
        TotElNoXtr = 0
        TotElXtr = 0
        TotExpCostAmt = 0
        TotCostAmt = 0
        TotElChg = 0
        TotAmtBillable = 0
        TotInvAmtApplied = 0
        TotPayAmt = 0
        TotalTEHours = 0
        TotalaHours = 0

        ' TEXtraWork and TEBill hold -1 for true and 0 for false, so a row with any other value
        ' falls into neither the regular nor the extra bucket.
        Do While rdoQuerys.Read()

            If rdoQuerys("TEXtraWork") = 0 Then
                ' Cost uses actual hours (aHours) at the cost rate, e.g. 40 x 1.5 = 60. If aHours
                ' is null, CDbl raises error 13 and that row adds no cost.
                TotTENoXTAmt = TotTENoXTAmt + (CDbl(rdoQuerys("TECostRate")) * CDbl(rdoQuerys("aHours")))

            End If

            If rdoQuerys("TEXtraWork") = -1 Then
                TotTEXTAmt = TotTEXTAmt + (CDbl(rdoQuerys("TECostRate")) * CDbl(rdoQuerys("aHours")))

            End If

            ' Billed labor uses billed hours (TEHours) at the bill rate, grossed up by the sum of
            ' the three tax percentages, and counts only rows flagged TEBill. For example, 100 x 2
            ' hours with taxes 5, 3 and 0 gives 200 x 1.08 = 216.
            If rdoQuerys("TEXtraWork") = 0 Then
                If rdoQuerys("TEBill") = -1 Then
                    TotTENoXTNetBill = TotTENoXTNetBill + ((CDbl(rdoQuerys.Item("TEBillRate")) * CDbl(rdoQuerys.Item("TEHours"))) *
                    (1 + ((rdoQuerys.Item("TETax1") + rdoQuerys.Item("TETax2") + rdoQuerys.Item("TETax3")) / 100)))

                End If
            End If

            If rdoQuerys("TEXtraWork") = -1 Then
                If rdoQuerys("TEBill") = -1 Then
                    TotTEXTNetBill = TotTEXTNetBill + ((CDbl(rdoQuerys.Item("TEBillRate")) * CDbl(rdoQuerys.Item("TEHours"))) *
                    (1 + ((rdoQuerys.Item("TETax1") + rdoQuerys.Item("TETax2") + rdoQuerys.Item("TETax3")) / 100)))

                End If
            End If


            ' Hours are null-guarded, so a null leaves the running total unchanged; TotalaHours
            ' ends up on lblaHours.
            If Not IsDBNull(rdoQuerys("TEHours")) Then
                TotalTEHours = TotalTEHours + CDbl(rdoQuerys("TEHours"))
            End If

            If Not IsDBNull(rdoQuerys("aHours")) Then
                TotalaHours = TotalaHours + CDbl(rdoQuerys("aHours"))
            End If

            'Include criteria for Time Entries that have NO BillStatus
            Dim bPassed As Boolean = False
            ' An entry counts as unbilled when TEBillStatus is null or exactly "N"; any other
            ' status keeps it out of the unbilled sums.
            If IsDBNull(rdoQuerys("TEBillStatus")) Then bPassed = True
            If Not IsDBNull(rdoQuerys("TEBillStatus")) Then
                If rdoQuerys("TEBillStatus") = "N" Then bPassed = True
            End If


            'only do if it was not made during the billing session
            If bPassed Then

                ' Applies the same taxed amount as above, split by extra-work flag into
                ' TotBilledAmount and TotTEXTBill, which end up on the services-unbilled labels.
                ' These Decimal locals start at VB's default of 0.
                If rdoQuerys("TEXtraWork") = 0 Then
                    If rdoQuerys("TEBill") = -1 Then
                        TotBilledAmount = TotBilledAmount + ((CDbl(rdoQuerys.Item("TEBillRate")) * CDbl(rdoQuerys.Item("TEHours"))) *
                        (1 + ((rdoQuerys.Item("TETax1") + rdoQuerys.Item("TETax2") + rdoQuerys.Item("TETax3")) / 100)))

                    End If
                End If

                If rdoQuerys("TEXtraWork") = -1 Then
                    If rdoQuerys("TEBill") = -1 Then
                        TotTEXTBill = TotTEXTBill + ((CDbl(rdoQuerys.Item("TEBillRate")) * CDbl(rdoQuerys.Item("TEHours"))) *
                        (1 + ((rdoQuerys.Item("TETax1") + rdoQuerys.Item("TETax2") + rdoQuerys.Item("TETax3")) / 100)))

                    End If
                End If

            End If

        Loop

        rdoQuerys.Close()

        ' Unbilled services are regular plus extra, e.g. 216 + 54 = 270.
        TotServUnbilled = TotBilledAmount + TotTEXTBill


        ' Reads expense rows for the client with units, unit cost, charge amount, extra flag,
        ' billable flag and billed status.
        strQuery = "SELECT ExpenseLog.ELBillable,ExpenseLog.ELUnits,"
        strQuery = strQuery + " ExpenseLog.ELCost,ExpenseLog.ELChgAmt,ExpenseLog.ELXtra,ELBilled"
        strQuery = strQuery + " FROM ExpenseLog"
        strQuery = strQuery + " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"
        strQuery = strQuery + " WHERE (Project.ClientID = '" & Replace(Trim(txtCliID.Text), "'", "''") & "') "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strQuery = strQuery + "AND ExpenseLog.ELDate BETWEEN '" & pnStartDate & "' AND "
                strQuery = strQuery + "'" & pnEndDate & "';"
            Case Else
                strQuery = strQuery + "AND ExpenseLog.ELDate BETWEEN #" & pnStartDate & "# AND "
                strQuery = strQuery + "#" & pnEndDate & "#;"
        End Select

        ' Reuses the command; the time-entry reader was closed above, so the connection is free
        ' for this reader.
        cmdQuerys.CommandText = strQuery
        rdoQuerys = cmdQuerys.ExecuteReader()

        TotElNoXtr = 0
        TotElXtr = 0
        TotElChg = 0

        Do While rdoQuerys.Read()

            ELUnits = ""
            NumOfELUnits = 0

            If rdoQuerys("ELXtra") = 0 Then

                ' Concatenating with "" turns a null ELUnits into an empty string, which counts as
                ' one unit. Otherwise cost is ELCost x units, e.g. 12.5 x 4 = 50.
                ELUnits = rdoQuerys("ELUnits") & ""

                If ELUnits = "" Then
                    NumOfELUnits = 1
                Else
                    NumOfELUnits = rdoQuerys("ELUnits")
                End If

                TotElNoXtr = TotElNoXtr + (CDbl(rdoQuerys("ELCost")) * NumOfELUnits)

            End If

            ELUnits = ""
            NumOfELUnits = 0

            ' Extra expenses follow the same unit rule, but a null ELCost is skipped here rather
            ' than raising an error.
            If rdoQuerys("ELXtra") = -1 Then

                ELUnits = rdoQuerys("ELUnits") & ""

                If ELUnits = "" Then
                    NumOfELUnits = 1
                Else
                    NumOfELUnits = rdoQuerys("ELUnits")
                End If

                If Not IsDBNull(rdoQuerys("ELCost")) Then
                    TotElXtr = TotElXtr + (CDbl(rdoQuerys("ELCost")) * NumOfELUnits)
                End If

            End If

            ' TotElChg takes every billable charge, extra or not, and is the expense part of
            ' TotAmtBillable. The next block splits the same charges into extra and regular for
            ' the two charge labels.
            If rdoQuerys("ELBillable") = -1 Then
                TotElChg = TotElChg + CDbl(rdoQuerys("ELChgAmt"))
            End If

            If rdoQuerys("ELBillable") = -1 Then

                If rdoQuerys("ELXtra") = -1 Then
                    TotExtraExpChgAmt = TotExtraExpChgAmt + rdoQuerys("ELChgAmt")
                Else
                    TotExpChgAmt = TotExpChgAmt + rdoQuerys("ELChgAmt")
                End If

            End If

            'Exclude all expense entries which have been billed during the Billing session
            Dim bPassed As Boolean = False
            ' As with time entries, an expense is unbilled when ELBilled is null or "N"; only
            ' billable ones are added, split by ELXtra.
            If IsDBNull(rdoQuerys("ELBilled")) Then bPassed = True
            If Not IsDBNull(rdoQuerys("ELBilled")) Then
                If rdoQuerys("ELBilled") = "N" Then bPassed = True
            End If
            If bPassed Then

                If rdoQuerys("ELBillable") = -1 Then

                    If rdoQuerys("ELXtra") = -1 Then
                        TotExtraELNet = TotExtraELNet + rdoQuerys("ELChgAmt")
                    Else
                        TotElNoXtrNet = TotElNoXtrNet + rdoQuerys("ELChgAmt")
                    End If

                End If
            End If
        Loop

        rdoQuerys.Close()

        ' The grand unbilled total combines services and expenses, e.g. 270 + 80 = 350.
        TotExpUnbilled = TotElNoXtrNet + TotExtraELNet
        TotalUnbilled = TotServUnbilled + TotExpUnbilled


        ' Reads invoice rows for the client, excluding drafts and late-fee invoices; a null flag
        ' is treated the same as 0.
        strQuery = "SELECT TransactionInvNum, TransactionInvBillAmt, MainServiceTaxAmt, MainExpenseTaxAmt,"
        strQuery = strQuery + "ServiceAmt, ServiceTaxAmt, ExpAmt, ExpTaxAmt, ExtraAmount, ExtraTaxAmount, ExtraExpAmount, ExtraExpTaxAmount,"
        strQuery = strQuery + " PayID, TransactionPayAmtApplied"

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strQuery = strQuery + " FROM TransactionTable"
            Case Else
                strQuery = strQuery + " FROM [TransactionTable]"
        End Select
        strQuery = strQuery + " INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE ("
        strQuery = strQuery + " Project.ClientID = '" & Replace(Trim(txtCliID.Text), "'", "''") & "') AND (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft = 0) "
        strQuery = strQuery + "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "


        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strQuery = strQuery + "AND TransactionTable.InvoiceDate BETWEEN '" & pnStartDate & "' AND "
                strQuery = strQuery + "'" & pnEndDate & "';"
            Case Else
                strQuery = strQuery + "AND TransactionTable.InvoiceDate BETWEEN #" & pnStartDate & "# AND "
                strQuery = strQuery + "#" & pnEndDate & "#;"
        End Select

        cmdQuerys.CommandText = strQuery
        rdoQuerys = cmdQuerys.ExecuteReader()

        ELUnits = ""
        NumOfELUnits = 0
        TotExpStdPayAmt = 0
        TotalStdPayAmt = 0

        Do While rdoQuerys.Read()

            'Note: When fixing this procedure for more than RTL, the variable "gb_UseStdInvoicing"
            '      would need to be incorporated into the logic below.

            LocClientID = CStr(rdoQuerys("TransactionInvNum") & "")

            ' Only rows whose invoice number is neither blank nor "0" count toward the billed and
            ' paid totals; the per-column sums further down take every row.
            If (LocClientID.Trim() <> "") And (LocClientID <> "0") Then

                ' TotExpStdPayAmt keeps the full invoice amount, with a null amount counted as 0.
                ' TotalStdPayAmt below keeps the amount net of the main service and expense taxes.
                TotExpStdPayAmt = TotExpStdPayAmt + Convert.ToDouble(IIf(IsDBNull(rdoQuerys("TransactionInvBillAmt")), 0, rdoQuerys("TransactionInvBillAmt")))

                If IsDBNull(rdoQuerys("TransactionInvBillAmt")) Then
                    TotalStdPayAmt = TotalStdPayAmt + 0.0
                Else
                    Dim TotTaxes As Double
                    If IsDBNull(rdoQuerys("MainServiceTaxAmt")) Then
                        TotTaxes = 0.0
                    Else
                        TotTaxes = CDbl(rdoQuerys("MainServiceTaxAmt"))
                    End If
                    Dim TotTaxesNonSrvc As Double
                    If IsDBNull(rdoQuerys("MainExpenseTaxAmt")) Then
                        TotTaxesNonSrvc = 0.0
                    Else
                        TotTaxesNonSrvc = CDbl(rdoQuerys("MainExpenseTaxAmt"))
                    End If
                    ' For example, an invoice of 1100 with service tax 70 and expense tax 30 adds
                    ' 1000 to the pre-tax total, while 1100 goes into TotExpStdPayAmt.
                    TotalStdPayAmt = TotalStdPayAmt + Convert.ToDouble(rdoQuerys("TransactionInvBillAmt") - (TotTaxes + TotTaxesNonSrvc))
                End If

            End If

            ' Payments applied to invoices accumulate into TotInvAmtApplied, which is shown as the
            ' total paid and subtracted in the amount owed.
            If Not ((LocClientID = "") Or (LocClientID = "0")) Then
                If Not IsDBNull(rdoQuerys("TransactionPayAmtApplied")) Then
                    TotInvAmtApplied = TotInvAmtApplied + CDbl(rdoQuerys("TransactionPayAmtApplied"))
                End If
            End If

            ' Extra labor adds both amount and tax, so TotExtraLbrAmt is a taxed figure, matching
            ' the taxed TotServicesBilled it is later subtracted from.
            If Not IsDBNull(rdoQuerys("ExtraAmount")) Then TotExtraLbrAmt = TotExtraLbrAmt + rdoQuerys("ExtraAmount")


            If Not IsDBNull(rdoQuerys("ExtraTaxAmount")) Then TotExtraLbrAmt = TotExtraLbrAmt + rdoQuerys("ExtraTaxAmount")


            ' For example, ServiceAmt 900 plus ServiceTaxAmt 90 gives 990 services billed. With
            ' ExtraAmount 200 and ExtraTaxAmount 20, the regular services label shows 990 - 220 =
            ' 770.
            If Not IsDBNull(rdoQuerys("ServiceAmt")) Then TotServicesBilled = TotServicesBilled + rdoQuerys("ServiceAmt")


            If Not IsDBNull(rdoQuerys("ServiceTaxAmt")) Then TotServicesBilled = TotServicesBilled + rdoQuerys("ServiceTaxAmt")


            If Not IsDBNull(rdoQuerys("ExtraExpAmount")) Then TotExtraExpBilledAmt = TotExtraExpBilledAmt + rdoQuerys("ExtraExpAmount")


            If Not IsDBNull(rdoQuerys("ExtraExpTaxAmount")) Then TotExtraExpBilledAmt = TotExtraExpBilledAmt + rdoQuerys("ExtraExpTaxAmount")


            If Not IsDBNull(rdoQuerys("ExpAmt")) Then TotExpBilledAmt = TotExpBilledAmt + rdoQuerys("ExpAmt")


            If Not IsDBNull(rdoQuerys("ExpTaxAmt")) Then TotExpBilledAmt = TotExpBilledAmt + rdoQuerys("ExpTaxAmt")
        Loop

        rdoQuerys.Close()


        RetainerAmtPaid = 0
        ' Retainer payments are matched to the client through TransactionTable.ClientID and
        ' Payment.PayRetainer = -1, not through the Project join used above.
        strQuery = "SELECT Payment.PayAmt,  TransactionTable.ProjectID "

        strQuery = strQuery + "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "

        strQuery = strQuery + "WHERE (TransactionTable.ClientID = '" & Replace(txtCliID.Text.Trim(), "'", "''") & "') "

        strQuery = strQuery + "AND (Payment.PayRetainer=-1) "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strQuery = strQuery + "AND Payment.PayDate BETWEEN '" & pnStartDate & "' AND "
                strQuery = strQuery + "'" & pnEndDate & "';"
            Case Else
                strQuery = strQuery + "AND Payment.PayDate BETWEEN #" & pnStartDate & "# AND "
                strQuery = strQuery + "#" & pnEndDate & "#;"
        End Select

        cmdQuerys.CommandText = strQuery
        rdoQuerys = cmdQuerys.ExecuteReader()

        Do While rdoQuerys.Read()

            If Not IsDBNull(rdoQuerys("PayAmt")) Then

                'this represents the total amount received for drawing down retainer
                'its use must not be the base for percentage collected
                TotPayAmt = TotPayAmt + CDbl(rdoQuerys("PayAmt"))

                If Not IsDBNull(rdoQuerys("ProjectID")) Then

                    If rdoQuerys("ProjectID") = "{CLIENT RETAINER}" Then

                        'this is the amount received in addition to the retainer that is meant to cover
                        'the opening balance
                        RetainerAmtPaid = RetainerAmtPaid + CDbl(rdoQuerys("PayAmt"))
                    End If

                End If
            End If
        Loop

        rdoQuerys.Close()


        ' Sums every retainer amount applied on the client's invoices; rows with 0 are filtered
        ' out in SQL.
        strQuery = "SELECT TransactionTable.InvRetainerAmtApplied "
        strQuery = strQuery + "From TransactionTable "
        strQuery = strQuery + "WHERE (TransactionTable.ClientID = '" & Replace(txtCliID.Text.Trim(), "'", "''") & "') "
        strQuery = strQuery + "AND (TransactionTable.InvRetainerAmtApplied <> 0) "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strQuery = strQuery + "AND TransactionTable.InvoiceDate BETWEEN '" & pnStartDate & "' AND "
                strQuery = strQuery + "'" & pnEndDate & "';"
            Case Else
                strQuery = strQuery + "AND TransactionTable.InvoiceDate BETWEEN #" & pnStartDate & "# AND "
                strQuery = strQuery + "#" & pnEndDate & "#;"
        End Select

        cmdQuerys.CommandText = strQuery
        rdoQuerys = cmdQuerys.ExecuteReader()

        Dim ResultRetainerAmtUsed As Double

        ResultRetainerAmtUsed = 0

        Do While rdoQuerys.Read()

            If Not IsDBNull(rdoQuerys("InvRetainerAmtApplied")) Then
                ResultRetainerAmtUsed = ResultRetainerAmtUsed + CDbl(rdoQuerys("InvRetainerAmtApplied"))
            End If

        Loop

        ' For example, retainer payments of 5000 with 3200 applied leave 1800 available; TotPayAmt
        ' minus this value later recovers the 3200 used.
        RetainerAmtAvailable = TotPayAmt - ResultRetainerAmtUsed
        rdoQuerys.Close()

        cmdQuerys = Nothing

        Dim ResultPayAmt As Decimal
        Dim strResult As String

        ResultPayAmt = Decimal.Parse("0.00", Globalization.NumberStyles.Any)
        ' Sums client payments with PayMethod 'A'. An empty result is replaced by "0" before CDec,
        ' and the total is subtracted from both net and pre-tax billed.
        strQuery = "SELECT SUM(PayAmt) FROM Payment "
        strQuery = strQuery + "WHERE (PayMethod = 'A') AND (ClientID = '" & Replace(txtCliID.Text.Trim(), "'", "''") & "') "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strQuery = strQuery + "AND Payment.PayDate BETWEEN '" & pnStartDate & "' AND "
                strQuery = strQuery + "'" & pnEndDate & "';"
            Case Else
                strQuery = strQuery + "AND Payment.PayDate BETWEEN #" & pnStartDate & "# AND "
                strQuery = strQuery + "#" & pnEndDate & "#;"
        End Select

        strResult = gf_ExecuteQueryScalar(strQuery, Session("cnGlobal"))
        If strResult = "" Then strResult = "0"
        ResultPayAmt = CDec(strResult)

        ' Cost combines labor at cost rate with expense unit costs. Billable combines taxed
        ' billable labor with billable expense charges.
        TotLbrCostAmt = TotTENoXTAmt + TotTEXTAmt
        TotExpCostAmt = TotElNoXtr + TotElXtr
        TotCostAmt = TotLbrCostAmt + TotExpCostAmt
        TotLbrBillAmt = TotTEXTNetBill + TotTENoXTNetBill
        TotAmtBillable = TotLbrBillAmt + TotElChg

        lblNetLaborCost.Text = FormatCurrency(CDec(TotTENoXTAmt), gs_DecimalPlacesForAmounts)
        lblExtraLaborCost.Text = FormatCurrency(CDec(TotTEXTAmt), gs_DecimalPlacesForAmounts)
        lblTotLbrCostAmt.Text = FormatCurrency(CDec(TotTENoXTAmt) + CDec(TotTEXTAmt), gs_DecimalPlacesForAmounts)
        lblExpCost.Text = FormatCurrency(CDec(TotElNoXtr), gs_DecimalPlacesForAmounts)
        lblExtraExpCost.Text = FormatCurrency(CDec(TotElXtr), gs_DecimalPlacesForAmounts)
        lblTotExpCostAmt.Text = FormatCurrency(CDec(TotElNoXtr) + CDec(TotElXtr), gs_DecimalPlacesForAmounts)
        ' Parses back the formatted text of the two labels set just above, so those lines must run
        ' first and CDec must accept the current culture's currency format.
        lblTotalCost.Text = FormatCurrency(CDec(lblTotLbrCostAmt.Text) + CDec(lblTotExpCostAmt.Text), gs_DecimalPlacesForAmounts)
        lblNetLaborBillAmt.Text = FormatCurrency(CDec(TotTENoXTNetBill), gs_DecimalPlacesForAmounts)
        lblExtraLaborAmt.Text = FormatCurrency(CDec(TotTEXTNetBill), gs_DecimalPlacesForAmounts)
        lblTotLbrBillAmt.Text = FormatCurrency(CDec(TotTENoXTNetBill) + CDec(TotTEXTNetBill), gs_DecimalPlacesForAmounts)
        lblNonReimbExpCost.Text = FormatCurrency(TotExpChgAmt, gs_DecimalPlacesForAmounts)
        lblReimbExpCost.Text = FormatCurrency(TotExtraExpChgAmt, gs_DecimalPlacesForAmounts)
        lblTotExpBillAmt.Text = FormatCurrency(CDec(TotElChg), gs_DecimalPlacesForAmounts)
        lblTotAmtBillable.Text = FormatCurrency(CDec(TotAmtBillable), gs_DecimalPlacesForAmounts)

        ' From here on, errors no longer reach PROC_ERR: each failing line is skipped, and the
        ' remaining labels and fp_CopySessionVariables still run.
        On Error Resume Next

        'In this case we add the unbillable unused retainer to the total amount billed.
        'Support references frequently only the billed column in BV and we find that there is a considerable
        'amount of unbilled amounts which makes it difficult to tell which billed amount came from where.

        TotExpStdPayAmt = TotExpStdPayAmt + (TotPayAmt - RetainerAmtAvailable)
        ' Adds the retainer used (payments minus available, e.g. 5000 - 1800 = 3200) to both the
        ' full and the pre-tax billed totals, which the labels below depend on.
        TotalStdPayAmt = TotalStdPayAmt + (TotPayAmt - RetainerAmtAvailable)


        lbl_TotalSpents.Text = FormatCurrency(CDec(TotalTESpents), gs_DecimalPlacesForAmounts)

        ' lblaHours keeps "0.00" unless actual hours are positive; the digit count comes from
        ' gs_BQNumberFormatInfo.
        If TotalaHours > 0 Then
            lblaHours.Text = FormatNumber(CDec(TotalaHours), gs_BQNumberFormatInfo.NumberDecimalDigits)
        End If


        ' Net billed is invoice totals plus retainer used minus method 'A' payments, e.g. 10000 +
        ' 3200 - 500 = 12700.
        lblNetAmtBilled.Text = FormatCurrency(CDec(TotExpStdPayAmt) - ResultPayAmt, gs_DecimalPlacesForAmounts)
        lblTotAmtPaid.Text = FormatCurrency(CDec(TotInvAmtApplied), gs_DecimalPlacesForAmounts)
        lblRetainerPaid.Text = FormatCurrency(CDec(TotPayAmt), gs_DecimalPlacesForAmounts)
        lblRetainerAvail.Text = FormatCurrency(RetainerAmtAvailable, gs_DecimalPlacesForAmounts)
        lblRetainerUsed.Text = FormatCurrency(CDec(TotPayAmt) - CDec(RetainerAmtAvailable), gs_DecimalPlacesForAmounts)

        ' Same subtraction as net billed, but starting from the pre-tax invoice total.
        lblPreTaxBilled.Text = FormatCurrency(TotalStdPayAmt - ResultPayAmt, gs_DecimalPlacesForAmounts)

        ' TotExpStdPayAmt already includes the retainer used, so the two cancel here. With
        ' invoices of 10000, 6000 applied and 3200 retainer used, the amount owed is (13200 -
        ' 6000) - 3200 = 4000.
        lblTotalAmtOwed.Text = FormatCurrency((CDec(TotExpStdPayAmt) - CDec(TotInvAmtApplied)) - (TotPayAmt - RetainerAmtAvailable), gs_DecimalPlacesForAmounts)

        ' Regular services and expenses billed are shown net of their extra parts; the totals keep
        ' both.
        lblServicesBilled.Text = FormatCurrency(TotServicesBilled - TotExtraLbrAmt, gs_DecimalPlacesForAmounts)
        lblExtraServicesBilled.Text = FormatCurrency(TotExtraLbrAmt, gs_DecimalPlacesForAmounts)
        lblTotalServicesBilled.Text = FormatCurrency(TotServicesBilled, gs_DecimalPlacesForAmounts)
        lblExpBilled.Text = FormatCurrency(TotExpBilledAmt - TotExtraExpBilledAmt, gs_DecimalPlacesForAmounts)
        lblExtraExpBilled.Text = FormatCurrency(TotExtraExpBilledAmt, gs_DecimalPlacesForAmounts)
        lblTotalExpBilled.Text = FormatCurrency(TotExpBilledAmt, gs_DecimalPlacesForAmounts)
        lblTotalBilled.Text = FormatCurrency(TotServicesBilled + TotExpBilledAmt, gs_DecimalPlacesForAmounts)
        ' This reads back the text of lblNetAmtBilled, so it must stay below
        ' the line that sets it. Otherwise it would parse the initial zero or a stale value.
        lblTotAmtBilled.Text = FormatCurrency(CDec(lblNetAmtBilled.Text), gs_DecimalPlacesForAmounts)
        ' Unbilled labels show the taxed sums from the unbilled time entries and expenses gathered
        ' in the first two reader loops.
        lblServicesUnbilled.Text = FormatCurrency(TotBilledAmount, gs_DecimalPlacesForAmounts)
        lblExtraServicesUnbilled.Text = FormatCurrency(TotTEXTBill, gs_DecimalPlacesForAmounts)
        lblTotalServicesUnbilled.Text = FormatCurrency(TotServUnbilled, gs_DecimalPlacesForAmounts)
        lblExpUnbilled.Text = FormatCurrency(TotElNoXtrNet, gs_DecimalPlacesForAmounts)
        lblExtraExpUnbilled.Text = FormatCurrency(TotExtraELNet, gs_DecimalPlacesForAmounts)
        lblTotalExpUnbilled.Text = FormatCurrency(TotExpUnbilled, gs_DecimalPlacesForAmounts)
        lblTotalUnbilled.Text = FormatCurrency(TotalUnbilled, gs_DecimalPlacesForAmounts)


        ' Runs unless an error other than type mismatch reached PROC_ERR before the Resume Next
        ' point.
        fp_CopySessionVariables()

' Keeps the normal path from falling into the error handler.
PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' Error 13 is VB's type mismatch, such as a null column passed to CDbl. Resuming skips the
        ' failing statement and continues with the next one.
        If Err.Number = 13 Then
            Resume Next
        End If

        ' For any other error, closes the current reader and drops the command, then leaves the
        ' sub without setting later labels or copying session variables.
        On Error Resume Next
        If rdoQuerys IsNot Nothing Then rdoQuerys.Close()
        cmdQuerys = Nothing

    End Sub


End Class
