' Recalculates one row of the billing grid gridBR after the user edits one of its inputs, and
' writes the results back into that row. fp_UpdateRowTotals reads the row's cell texts through
' gp_GetCellText and its editable text boxes, sets a subset of non-numeric inputs to zero, then
' branches on the changed column: expense, discount, retainer, percent complete or amount next
' due. Each branch recomputes the amount next due and related figures and writes them back as
' currency strings rounded to gs_DecimalPlacesForAmounts. Some branches read the Project or
' TransactionTable tables through gf_ExecuteQueryScalar on the Session("cnGlobal") connection, and
' the expense branch keeps a running list of edited rows in ViewState.
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math
Imports Jayrock.Json.Conversion
Imports Jayrock.Json
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Partial Public Class br
    Inherits System.Web.UI.Page

#Region "Methods"
    ''' <summary>
    ''' Works entirely on the grid row at rowNumber, which must be a valid index into gridBR.Rows.
    ''' colChanged is compared in upper case, so its casing does not matter; a value matching no
    ''' branch reads the row and changes nothing. Every amount is held as a String and converted
    ''' with CDec or CDbl at each use, so any cell text that is not defaulted below must already
    ''' parse as a number or the conversion throws.
    ''' </summary>
    Protected Sub fp_UpdateRowTotals(ByVal rowNumber As Integer, ByVal colChanged As String)
        Dim amountBilled As String
        Dim amtNextDue As String
        Dim contractBalUnpaid As String
        Dim serviceTaxAmt As String
        Dim ServiceAmt As String
        Dim newAmt As String
        Dim ExpenseTaxAmt As String
        Dim ExpAmt As String
        Dim MST As String
        Dim MET As String
        Dim contractAmount As String
        Dim serviceAmountBilledtoDate As String
        Dim serviceTaxAmountBilledtoDate As String
        Dim expenseAmountBilledtoDate As String
        Dim expenseTaxAmountBilledToDate As String
        Dim intExpenseChange As Double
        Dim strSQL As String
        Dim ExpPartofContract As Boolean
        Dim txtExpenseAmt As String
        Dim gridR As GridViewRow
        Dim discountAmount As String
        Dim retainerAmount As String
        Dim lineTotal As String
        Dim percentCompleteTilldate As String
        Dim fixedFeeAmt As String
        Dim mainServiceTaxAmt As String
        Dim mainExpenseTaxAmt As String
        Dim clientID As String
        Dim clientRetainerUsed As String
        Dim extraAmount As String
        Dim extraTaxAmount As String
        Dim extraExpAmount As String
        Dim extraExpTaxAmount As String
        Dim extraAmountBilledToDate As String
        Dim extraTaxAmtBilledToDate As String
        Dim extraExpAmtBilledtoDate As String
        Dim extraExpTaxAmtBilledToDate As String
        Dim retAvail As String
        Dim clientRetAvail As String

        Dim retainageAmount As String
        Dim maxRetainageAmt As String
        Dim retainageTillDate As String
        Dim projectID As String

        Dim mExpTaxAmtBillbl As String
        Dim mExpAmtBillbl As String
        Dim mServAmtBillbl As String
        Dim gpct As String
        Dim newServTaxAmount As String
        Dim newServAmount As String
        Dim newMainServiceTaxAmt As String

        'Get Project ID
        gridR = gridBR.Rows(rowNumber)
        ' The project ID is placed inside quoted SQL text in several branches below, with each
        ' apostrophe doubled first.
        projectID = gp_GetCellText(gridR, "ProjectID")

        'Assign next due amount as that made by entered retainer and discounts from main row
        amtNextDue = CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text
        retainerAmount = CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text
        discountAmount = CType(gridBR.Rows(rowNumber).FindControl("txtDiscount"), TextBox).Text
        ' Passed through gf_ConvertUSNumToGlobalDecimal before use; the PERCENTCOMPLETE branch
        ' also accepts text containing gs_decCurrSym and converts it from an amount into a
        ' percentage.
        percentCompleteTilldate = gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(rowNumber).FindControl("txtPercentComplete"), TextBox).Text)

        gridR = gridBR.Rows(rowNumber)
        ' Every cell read below takes the same row again, so the order of these reads does not
        ' matter.
        ServiceAmt = gp_GetCellText(gridR, "ServiceAmt")

        gridR = gridBR.Rows(rowNumber)
        ExpAmt = gp_GetCellText(gridR, "ExpAmt")

        gridR = gridBR.Rows(rowNumber)
        serviceTaxAmt = gp_GetCellText(gridR, "ServiceTaxAmt")

        gridR = gridBR.Rows(rowNumber)
        ExpenseTaxAmt = gp_GetCellText(gridR, "ExpTaxAmt")

        gridR = gridBR.Rows(rowNumber)
        retainageAmount = gp_GetCellText(gridR, "RetainageAmt")

        gridR = gridBR.Rows(rowNumber)
        maxRetainageAmt = gp_GetCellText(gridR, "MaxRetainageAmt")

        gridR = gridBR.Rows(rowNumber)
        retainageTillDate = gp_GetCellText(gridR, "RetainageTillDate")


        gridR = gridBR.Rows(rowNumber)
        fixedFeeAmt = gp_GetCellText(gridR, "FixedFeeAmt")

        gridR = gridBR.Rows(rowNumber)
        mainServiceTaxAmt = gp_GetCellText(gridR, "MainServiceTaxAmt")

        gridR = gridBR.Rows(rowNumber)
        mainExpenseTaxAmt = gp_GetCellText(gridR, "MainExpenseTaxAmt")


        gridR = gridBR.Rows(rowNumber)
        lineTotal = gp_GetCellText(gridR, "TotalLabour") 'The column totalLabour would be the line total

        gridR = gridBR.Rows(rowNumber)
        ' Starts as the row's TotalExpense text; only the PERCENTCOMPLETE branch replaces it, with
        ' the billed amount implied by the percentage.
        amountBilled = gp_GetCellText(gridR, "TotalExpense")

        gridR = gridBR.Rows(rowNumber)
        newAmt = gp_GetCellText(gridR, "AmtBillable")

        txtExpenseAmt = CType(gridBR.Rows(rowNumber).FindControl("txtExpenses"), TextBox).Text

        gridR = gridBR.Rows(rowNumber)
        ' MST and MET are percentage rates and are always divided by 100 before use, so a value of
        ' 8 means 8 percent.
        MST = gp_GetCellText(gridR, "MST")

        gridR = gridBR.Rows(rowNumber)
        MET = gp_GetCellText(gridR, "MET")

        gridR = gridBR.Rows(rowNumber)
        contractAmount = gp_GetCellText(gridR, "ContractAmount")

        gridR = gridBR.Rows(rowNumber)
        serviceAmountBilledtoDate = gp_GetCellText(gridR, "ServiceAmtBilledtoDate")
        gridR = gridBR.Rows(rowNumber)
        serviceTaxAmountBilledtoDate = gp_GetCellText(gridR, "ServiceTaxAmtBilledtoDate")

        gridR = gridBR.Rows(rowNumber)
        expenseAmountBilledtoDate = gp_GetCellText(gridR, "ExpAmtBilledtoDate")
        gridR = gridBR.Rows(rowNumber)
        expenseTaxAmountBilledToDate = gp_GetCellText(gridR, "ExpTaxAmtBilledToDate")

        gridR = gridBR.Rows(rowNumber)
        extraAmountBilledToDate = gp_GetCellText(gridR, "ExtraAmountBilledToDate")
        gridR = gridBR.Rows(rowNumber)
        extraTaxAmtBilledToDate = gp_GetCellText(gridR, "ExtraTaxAmtBilledToDate")
        gridR = gridBR.Rows(rowNumber)
        extraExpAmtBilledtoDate = gp_GetCellText(gridR, "ExtraExpAmountBilledToDate")
        gridR = gridBR.Rows(rowNumber)
        extraExpTaxAmtBilledToDate = gp_GetCellText(gridR, "ExtraExpTaxAmtBilledToDate")

        gridR = gridBR.Rows(rowNumber)
        extraAmount = gp_GetCellText(gridR, "ExtraAmount")
        gridR = gridBR.Rows(rowNumber)
        extraTaxAmount = gp_GetCellText(gridR, "ExtraTaxAmount")
        gridR = gridBR.Rows(rowNumber)
        extraExpAmount = gp_GetCellText(gridR, "ExtraExpAmount")
        gridR = gridBR.Rows(rowNumber)
        extraExpTaxAmount = gp_GetCellText(gridR, "ExtraExpTaxAmount")

        gridR = gridBR.Rows(rowNumber)
        retAvail = gp_GetCellText(gridR, "RetAvail")
        gridR = gridBR.Rows(rowNumber)
        clientRetAvail = gp_GetCellText(gridR, "ClientRetAvail")
        gridR = gridBR.Rows(rowNumber)
        clientID = gp_GetCellText(gridR, "ClientID")

        ' Only these nine values fall back to zero when blank or non-numeric; the remaining cell
        ' texts are converted as read.
        If IsNumeric(discountAmount) = False Then
            discountAmount = 0
        End If
        If IsNumeric(retainerAmount) = False Then
            retainerAmount = 0
        End If
        If IsNumeric(amtNextDue) = False Then
            amtNextDue = 0
        End If
        If IsNumeric(contractAmount) = False Then
            contractAmount = 0
        End If
        If IsNumeric(serviceAmountBilledtoDate) = False Then
            serviceAmountBilledtoDate = 0
        End If
        If IsNumeric(serviceTaxAmountBilledtoDate) = False Then
            serviceTaxAmountBilledtoDate = 0
        End If
        If IsNumeric(expenseTaxAmountBilledToDate) = False Then
            expenseTaxAmountBilledToDate = 0
        End If
        If IsNumeric(expenseAmountBilledtoDate) = False Then
            expenseAmountBilledtoDate = 0
        End If
        If IsNumeric(txtExpenseAmt) = False Then
            txtExpenseAmt = 0
        End If

        Select Case colChanged.ToUpper
            Case "EXPENSE"
                ' Only the difference between the newly entered expense and the row's current
                ' expense is added to the amount due. Example: 150 entered over an ExpAmt of 100
                ' gives a change of 50; with MET 8 the tax on it is 4, so an amount due of 500
                ' becomes 554.
                intExpenseChange = CDbl(txtExpenseAmt) - CDbl(ExpAmt)

                mainExpenseTaxAmt = MET * intExpenseChange / 100

                amtNextDue = CDbl(amtNextDue) + intExpenseChange + CDbl(mainExpenseTaxAmt) 'Add the difference to its amount due

                contractBalUnpaid = CDec(ServiceAmt) + CDec(serviceTaxAmt) + CDec(ExpAmt) + CDec(ExpenseTaxAmt) + CDec(mainServiceTaxAmt) + CDec(mainExpenseTaxAmt) + intExpenseChange

                ' These cells are addressed by fixed position rather than through gp_GetCellIndex,
                ' so adding or reordering grid columns changes which cells receive the entered
                ' amount.
                gridBR.Rows(rowNumber).Cells(38).Text = txtExpenseAmt   'Remove do not discard.
                gridBR.Rows(rowNumber).Cells(48).Text = txtExpenseAmt   'Remove do not discard

                strSQL = ""
                strSQL = "SELECT ExpPartofContract From Project Where  ProjectID='" & Replace(projectID, "'", "''") & "';"
                ExpPartofContract = False
                ' When the project's ExpPartofContract flag is false, the entered expense is also
                ' copied into one further fixed-position cell.
                ExpPartofContract = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If ExpPartofContract = False Then
                    gridBR.Rows(rowNumber).Cells(59).Text = txtExpenseAmt   'Remove do not discard
                End If

                ' This tax is computed on the full entered expense, not on the change: 8 percent
                ' of 150 gives 12.
                gridBR.Rows(rowNumber).Cells(44).Text = CDbl(MET) * CDbl(txtExpenseAmt) / 100

                CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(amtNextDue, mdlGProc.gs_DecimalPlacesForAmounts)
                CType(gridBR.Rows(rowNumber).FindControl("txtExpenses"), TextBox).Text = FormatCurrency(txtExpenseAmt, mdlGProc.gs_DecimalPlacesForAmounts)

                ' Appends the row's Row value followed by "||", so across postbacks
                ' ViewState("ExpenseModified") holds a list of every row whose expense was edited,
                ' including repeats.
                ViewState("ExpenseModified") += CType(gp_GetCellText(gridBR.Rows(rowNumber), "Row"), String) & "||"
            Case "DISCOUNT"
                'At this point (end user enters discount) contractBalUnpaid will contain the sub total.
                contractBalUnpaid = CDec(ServiceAmt) + CDec(serviceTaxAmt) + CDec(ExpAmt) + CDec(ExpenseTaxAmt) + CDec(mainServiceTaxAmt) + CDec(mainExpenseTaxAmt)
                ' Example: a subtotal of 1000, a retainer of 100 and a discount of 50 give an
                ' amount next due of 850.
                amtNextDue = CDec(contractBalUnpaid) - CDec(retainerAmount) - CDec(discountAmount)  'Remove retainage amount as retainage amount is not deducted but added.
                CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(amtNextDue, mdlGProc.gs_DecimalPlacesForAmounts)
                CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text = FormatCurrency(retainerAmount, mdlGProc.gs_DecimalPlacesForAmounts)
                CType(gridBR.Rows(rowNumber).FindControl("txtDiscount"), TextBox).Text = FormatCurrency(discountAmount, mdlGProc.gs_DecimalPlacesForAmounts)

                'Get the percentage retainage for this project
                strSQL = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" & Replace(projectID, "'", "''") & "'"
                ' An empty result, meaning no retainage percentage is stored, is treated as zero
                ' percent.
                retainageAmount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If retainageAmount = "" Then
                    retainageAmount = "0"
                End If
                ' Retainage is a percentage of the new amount next due: 10 percent of 850 gives
                ' 85.
                retainageAmount = (CDec(amtNextDue) * CDec(retainageAmount)) / 100

                ' A MaxRetainageAmt of zero means no cap. Otherwise retainage is limited to what
                ' remains under the maximum: with a maximum of 500 and 450 already retained, the
                ' 85 is reduced to 50.
                If CDec(maxRetainageAmt) <> 0 _
                AndAlso CDec(retainageAmount) > (CDec(maxRetainageAmt) - CDec(retainageTillDate)) Then
                    retainageAmount = CDec(maxRetainageAmt) - CDec(retainageTillDate)
                End If

                ' When retainage already held exceeds the maximum, the cap above comes out
                ' negative, so the value is reset to zero, written with gs_decChar as the decimal
                ' separator.
                If CDec(retainageAmount) < 0 Then
                    retainageAmount = "0" & gs_decChar & "00"
                End If

                ' Unlike the expense branch, this cell is located by its column name.
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "RetainageAmt")).Text = FormatCurrency(retainageAmount, gs_DecimalPlacesForAmounts)

            Case "RETAINER"
                ' The retainer is first capped at the amount next due as it stood in the text box,
                ' before any recalculation.
                If CDec(retainerAmount) > CDec(amtNextDue) Then
                    retainerAmount = CDec(amtNextDue)
                End If
                CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text = FormatCurrency(retainerAmount, mdlGProc.gs_DecimalPlacesForAmounts)

                ' The retainer is funded first from the project's RetAvail and then from the
                ' client's balance, after subtracting what fp_GetClientRetainerUsed reports as
                ' already used; a used figure above the client balance is ignored. Example:
                ' RetAvail 100, ClientRetAvail 200, used 50, request 400: 400 exceeds 300, the
                ' client balance becomes 150, and the retainer is cut to 250.
                If CDec(retainerAmount) > (CDec(retAvail) + CDec(clientRetAvail)) Then
                    clientRetainerUsed = fp_GetClientRetainerUsed(clientID)
                    If CDec(clientRetainerUsed) > CDec(clientRetAvail) Then
                        clientRetainerUsed = "0"
                    End If
                    clientRetAvail = CDec(clientRetAvail) - CDec(clientRetainerUsed)
                    retainerAmount = CDec(retAvail) + CDec(clientRetAvail)
                ElseIf CDec(retainerAmount) > CDec(retAvail) Then
                    clientRetainerUsed = fp_GetClientRetainerUsed(clientID)
                    If CDec(clientRetainerUsed) > CDec(clientRetAvail) Then
                        clientRetainerUsed = "0"
                    End If
                    clientRetAvail = CDec(clientRetAvail) - CDec(clientRetainerUsed)
                    If CDec(clientRetAvail) < CDec(retainerAmount) - CDec(retAvail) Then
                        retainerAmount = CDec(retAvail) + CDec(clientRetAvail)
                    End If
                End If

                ' The amount next due is rebuilt from the subtotal with the final retainer and the
                ' current discount, so the two text boxes stay consistent with each other.
                contractBalUnpaid = CDec(ServiceAmt) + CDec(serviceTaxAmt) + CDec(ExpAmt) + CDec(ExpenseTaxAmt) + CDec(mainServiceTaxAmt) + CDec(mainExpenseTaxAmt)

                amtNextDue = CDec(contractBalUnpaid) - CDec(retainerAmount) - CDec(discountAmount)
                CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(amtNextDue, mdlGProc.gs_DecimalPlacesForAmounts)
                CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text = FormatCurrency(retainerAmount, mdlGProc.gs_DecimalPlacesForAmounts)
                CType(gridBR.Rows(rowNumber).FindControl("txtDiscount"), TextBox).Text = FormatCurrency(discountAmount, mdlGProc.gs_DecimalPlacesForAmounts)

            Case "PERCENTCOMPLETE"
                ' Nothing is recalculated unless the contract amount is positive, which also keeps
                ' the division just below from dividing by zero.
                If CDbl(contractAmount) > 0 Then
                    If percentCompleteTilldate.Contains(gs_decCurrSym) Then    'Remove currency symbol in the first case
                        ' Example: a text of 2500 carrying gs_decCurrSym, with a contract of
                        ' 10000, becomes 25 percent.
                        percentCompleteTilldate = (Double.Parse(percentCompleteTilldate.Remove(percentCompleteTilldate.IndexOf(gs_decCurrSym), 1)) / CDbl(contractAmount)) * 100
                    End If

                    ' 25 percent of a 10000 contract gives a billed amount of 2500.
                    amountBilled = CDec(percentCompleteTilldate) / 100 * CDbl(contractAmount)

                    'Get the fixed fee amount billed to date
                    strSQL = "SELECT "
                    strSQL &= " Sum(TransactionTable.fixedfee) AS SumfixedfeeAmountToDate"
                    strSQL &= " From TransactionTable "
                    strSQL &= " WHERE (TransactionTable.TransactionInvNum <> '0') AND (TransactionTable.ProjectID= '" & Replace(projectID, "'", "''") & "');"
                    ' Sums the fixed fees on transactions whose invoice number is not '0'; an
                    ' empty result counts as zero.
                    fixedFeeAmt = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                    If fixedFeeAmt = "" Then
                        fixedFeeAmt = "0"
                    End If

                    ' Starts from the billed amount and subtracts everything billed to date for
                    ' services and expenses, with their taxes, adding back the fixed fee, then
                    ' adds the extra amounts together with their billed-to-date figures and taxes.
                    amtNextDue = CDec(amountBilled) - CDec(serviceAmountBilledtoDate) - CDec(serviceTaxAmountBilledtoDate) + CDec(fixedFeeAmt)
                    amtNextDue = CDec(amtNextDue) - CDec(expenseAmountBilledtoDate) - CDec(expenseTaxAmountBilledToDate)
                    amtNextDue = CDec(amtNextDue) + CDec(extraAmount) + CDec(extraAmountBilledToDate) + CDec(extraTaxAmount) + CDec(extraTaxAmtBilledToDate)
                    amtNextDue = CDec(amtNextDue) + CDec(extraExpAmount) + CDec(extraExpAmtBilledtoDate) + CDec(extraExpTaxAmount) + CDec(extraExpTaxAmtBilledToDate)

                    ' Service tax at MST is applied to the running total less the row's expense
                    ' and expense tax. Example: 1100 less 100 of expense is 1000, which at MST 10
                    ' adds 100 to give 1200.
                    amtNextDue = CDec(amtNextDue) + ((CDec(amtNextDue) - CDec(ExpAmt) - CDec(ExpenseTaxAmt)) * (CDec(MST) / 100))

                    amtNextDue = CDec(amtNextDue) + CDec(mainExpenseTaxAmt)
                    amtNextDue = CDec(amtNextDue) - CDec(discountAmount) - CDec(retainerAmount)

                    ' A negative result is discarded and the text box keeps its previous value.
                    If CDec(amtNextDue) >= 0 Then CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(amtNextDue, mdlGProc.gs_DecimalPlacesForAmounts)
                End If

            Case "AMTNEXTDUE"
                ' Works backwards from the entered amount next due: adding back the retainer and
                ' discount gives the gross amount to split between expenses and services.
                contractBalUnpaid = CDec(amtNextDue) + CDec(retainerAmount) + CDec(discountAmount)
                ' Despite the names, the first value is expense plus expense tax and the second
                ' adds MET on top of it. Example: 100 plus 8 is 108, and MET 10 makes it 118.8, so
                ' the MET share is 10.8, which is written to MainExpenseTaxAmt below.
                mExpTaxAmtBillbl = CDec(ExpAmt) + CDec(ExpenseTaxAmt)
                mExpAmtBillbl = CDec(mExpTaxAmtBillbl) + CDec(mExpTaxAmtBillbl) * (CDec(MET) / 100)
                mServAmtBillbl = CDbl(mExpAmtBillbl) - CDbl(mExpTaxAmtBillbl)
                ' gpct is the ratio of service amount plus tax to service amount, leaving the
                ' fixed fee out of both; it falls back to 1 when the non-fixed-fee service amount
                ' is under 0.01. Example: service 1100, tax 100, fixed fee 100 give 1100 / 1000 =
                ' 1.1.
                If CDec(ServiceAmt) - CDec(fixedFeeAmt) < 0.01 Then
                    gpct = 1
                Else
                    gpct = CDbl(CDec(ServiceAmt) + CDec(serviceTaxAmt) - CDec(fixedFeeAmt)) / CDbl(CDec(ServiceAmt) - CDec(fixedFeeAmt))
                End If
                ' What remains after the expense part is service plus MST. Example: 1218.8 less
                ' 118.8 is 1100, which divided by 1.1 at MST 10 gives 1000, leaving 100 as main
                ' service tax.
                newServTaxAmount = CDec(contractBalUnpaid) - CDec(mExpAmtBillbl)
                newServAmount = FormatNumber(CDec(newServTaxAmount) / (1 + CDec(MST) / 100), mdlGProc.gs_DecimalPlacesForAmounts)
                newMainServiceTaxAmt = CDec(newServTaxAmount) - CDec(newServAmount)
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "MainExpenseTaxAmt")).Text = FormatCurrency(mServAmtBillbl, mdlGProc.gs_DecimalPlacesForAmounts)
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "MainServiceTaxAmt")).Text = FormatCurrency(newMainServiceTaxAmt, mdlGProc.gs_DecimalPlacesForAmounts)

                If CDec(ServiceAmt) - CDec(fixedFeeAmt) < 0.01 Then   'Avoid a divide by zero error
                    gpct = 1
                Else
                    gpct = (CDbl(CDec(ServiceAmt)) + CDbl(CDec(serviceTaxAmt)) - CDbl(CDec(fixedFeeAmt))) / CDbl(CDec(ServiceAmt) - CDec(fixedFeeAmt))
                End If
                ' The non-fixed-fee part is split using gpct and the fixed fee is added back
                ' afterwards. Example: (1000 − 100) / 1.1 = 818.18 and 900 − 818.18 = 81.82 of
                ' tax, so the service amount becomes 918.18.
                ServiceAmt = (CDec(newServAmount) - CDec(fixedFeeAmt)) / CDec(gpct)
                serviceTaxAmt = CDec(newServAmount) - CDec(fixedFeeAmt) - CDec(ServiceAmt)

                ServiceAmt = CDec(ServiceAmt) + CDec(fixedFeeAmt)
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "ServiceAmt")).Text = FormatCurrency(ServiceAmt, mdlGProc.gs_DecimalPlacesForAmounts)
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "ServiceTaxAmt")).Text = FormatCurrency(serviceTaxAmt, mdlGProc.gs_DecimalPlacesForAmounts)

                'Get the percentage retainage for this project
                strSQL = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" & Replace(projectID, "'", "''") & "'"
                retainageAmount = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                If retainageAmount = "" Then
                    retainageAmount = "0"
                End If
                ' Retainage follows the same percentage, cap and zero floor as the DISCOUNT
                ' branch, applied to the amount next due the user entered.
                retainageAmount = (CDec(amtNextDue) * CDec(retainageAmount)) / 100

                If CDec(maxRetainageAmt) <> 0 _
                AndAlso CDec(retainageAmount) > (CDec(maxRetainageAmt) - CDec(retainageTillDate)) Then
                    retainageAmount = CDec(maxRetainageAmt) - CDec(retainageTillDate)
                End If

                If CDec(retainageAmount) < 0 Then
                    retainageAmount = "0" & gs_decChar & "00"
                End If

                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "RetainageAmt")).Text = FormatCurrency(retainageAmount, gs_DecimalPlacesForAmounts)
        End Select
    End Sub

#End Region

End Class
