' Handles the closing of the detail grid for a billing review row, and the record locks that
' billing review places on time and expense entries. When the time or expense detail list closes,
' each row in gridTEDetails is compared with its stored billable flag. The IDs of the affected
' rows are grouped into OR-joined UPDATE statements that run on Session("cnGlobal"). The net
' change is then written back into the gridBR row whose index is held in CurrentRowIndex, and
' fp_UpdateRowTotals is called for that row. The lock checks count TimeEntry and ExpenseLog rows
' whose BRID is set and compare that BRID with the session's BR_SessionGUID, using GUID literal
' syntax chosen by the data provider.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class br
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Applies the time-entry detail choices to the database in batches, then adjusts Hrs,
    ''' AmtBillable and the next-due textbox on the current gridBR row by the net amount and hours
    ''' it gathered.
    ''' </summary>
    Private Sub fp_AfterTimeDetailsClose()
        Dim ls_orderby As String
        Dim li_i As Integer
        Dim i As Integer
        Dim ls_update As String
        Dim ls_update2 As String
        Dim ls_update3 As String
        Dim ls_update4 As String
        Dim ls_Included As String
        Dim ls_Excluded As String
        Dim ls_MarkBilled As String
        Dim ls_ExcludeMarkBilled As String
        Dim ls_ChkBilled As String
        Dim ls_ChkMarkBilled As String
        Dim ls_ChkExclude As String
        Dim ls_TEID As String
        Dim ldec_AmtBillable As Decimal
        Dim ls_Billable As String
        Dim ls_Billed As String
        Dim ldec_Nondue As Decimal
        Dim ldec_TEHrs As Decimal
        Dim ldec_UnbilledHrs As Decimal
        Dim lb_beingused As Boolean
        Dim ls_AmtBillable As String
        Dim ls_ServiceAmt As String
        Dim ls_MainServiceTaxAmt As String
        Dim ldec_TaxPct As String
        Dim li_setRowIndex As Integer
        Dim ls_AmtNextDue As String
        Dim ldec_Amt As Decimal
        Dim ls_Amount As String
        Dim ls_Hrs As String
        Dim ls_TEHours As String
        Dim ls_CleanedFormattedAmount As String
        Dim ls_CleanedFormattedCurrency As String
        Dim ldec_TESalesTaxAmt As Decimal
        Dim ls_TESalesTaxAmt As String

        ' CurrentRowIndex must already hold the gridBR row being edited, since every read and
        ' write below targets that single row.
        li_setRowIndex = CurrentRowIndex.Value

        'Handle Empty Next Due Amount
        ls_AmtNextDue = CType(gridBR.Rows(li_setRowIndex).FindControl("txtAmtNextDue"), TextBox).Text
        ' Blank text becomes "0" here and in the checks that follow, so the later CDec conversions
        ' get a number.
        If ls_AmtNextDue = "" Then
            ls_AmtNextDue = "0"
        End If

        'Handle Empty Hrs
        ls_Hrs = gp_GetCellText(gridBR.Rows(li_setRowIndex), "Hrs")
        If ls_Hrs = "" Then
            ls_Hrs = "0"
        End If

        'Handle Empty AmtBillable
        ls_AmtBillable = gp_GetCellText(gridBR.Rows(li_setRowIndex), "AmtBillable")
        If ls_AmtBillable = "" Then
            ls_AmtBillable = "0"
        End If

        ls_ServiceAmt = gp_GetCellText(gridBR.Rows(li_setRowIndex), "ServiceAmt")
        ls_MainServiceTaxAmt = gp_GetCellText(gridBR.Rows(li_setRowIndex), "MainServiceTaxAmt")

        If ls_ServiceAmt = "" Then
            ls_ServiceAmt = "0"
        End If

        If ls_MainServiceTaxAmt = "" Then
            ls_MainServiceTaxAmt = "0"
        End If

        'Determine Tax Pct
        If CDec(ls_ServiceAmt) <> 0 Then
            ' The tax share is the main service tax divided by the service amount, e.g. 80 / 1000
            ' = 0.08. It is stored as a string and converted again where it is used, and a zero
            ' service amount gives "0" instead of a division.
            ldec_TaxPct = CDec(ls_MainServiceTaxAmt) / CDec(ls_ServiceAmt)
        Else
            ldec_TaxPct = "0"
        End If

        ' Ratios below 0.00001, including negative ones, count as no tax.
        If CDec(ldec_TaxPct) < 0.00001 Then
            ldec_TaxPct = "0"
        End If


        For li_i = 0 To gridTEDetails.Rows.Count - 1

            ' In the time path only, the amount text passes through gf_ConvertUSNumToGlobalDecimal
            ' before it is summed, while hours are used as read.
            ls_Amount = gf_ConvertUSNumToGlobalDecimal(gp_GetCellText(gridTEDetails.Rows(li_i), "Amount"))
            If ls_Amount = "" Then
                ls_Amount = "0"
            End If
            ls_TEHours = gp_GetCellText(gridTEDetails.Rows(li_i), "TEHours")
            If ls_TEHours = "" Then
                ls_TEHours = "0"
            End If

            ' fp_GuidText throws on text that is not a hyphenated GUID, which ends the loop;
            ' batches already flushed for earlier rows stay written.
            ls_TEID = fp_GuidText(gp_GetCellText(gridTEDetails.Rows(li_i), "TEID"))

            'Increment Row Count
            i += 1

            'Mark as Billed / not mark as billed
            ls_ChkBilled = CType(gridTEDetails.Rows(li_i).FindControl("chkBillable"), CheckBox).Checked
            ' The Billable cell holds the stored state and chkBillable holds the user's choice,
            ' and only a mismatch between the two counts as a change.
            ls_Billable = gp_GetCellText(gridTEDetails.Rows(li_i), "Billable")

            ' Stored true with the box now clear adds the amount to the running total and the ID
            ' to the TEBill = 0 batch. The opposite mismatch subtracts the amount and goes to the
            ' TEBill = -1 batch. Each batch is a chain of (TEID = '{id}') terms joined by OR.
            If CBool(ls_Billable) = True And CBool(ls_ChkBilled) = False Then
                'Transaction changing from Non-Billable to Billable
                ldec_AmtBillable += CDec(ls_Amount)
                ' lb_beingused marks the row as already counted, so the mark-billed or exclude
                ' branch below does not add its amount a second time; it is cleared at the end of
                ' each pass.
                lb_beingused = True
                If ls_update = "" Then
                    ls_update += "(TEID = '{" & ls_TEID & "}') "
                Else
                    ls_update += "OR (TEID = '{" & ls_TEID & "}') "
                End If
            ElseIf CBool(ls_Billable) = False And CBool(ls_ChkBilled) = True Then
                'Transaction changing from Billable to Non-Billable
                ldec_AmtBillable -= CDec(ls_Amount)
                lb_beingused = True
                If ls_update2 = "" Then
                    ls_update2 += "(TEID = '{" & ls_TEID & "}') "
                Else
                    ls_update2 += "OR (TEID = '{" & ls_TEID & "}') "
                End If
            End If


            'Exclude / Don't exclude
            ls_ChkMarkBilled = CType(gridTEDetails.Rows(li_i).FindControl("chkMarkBilled"), CheckBox).Checked
            ls_ChkExclude = CType(gridTEDetails.Rows(li_i).FindControl("chkExclude"), CheckBox).Checked

            ' Mark-billed wins when both boxes are checked, because Exclude is only tested in the
            ' ElseIf. In either branch, a row that is not yet counted and is stored as billable
            ' adds both its amount and its hours; only these branches gather hours. Mark-billed
            ' IDs go to the TEBillStatus 'P' batch and excluded IDs to the 'N' batch, and both
            ' clear BRID.
            If CBool(ls_ChkMarkBilled) = True Then
                If lb_beingused = False Then
                    If CBool(ls_Billable) = True Then
                        ldec_AmtBillable += CDec(ls_Amount)
                        ldec_TEHrs += CDec(ls_TEHours)
                    End If
                End If
                If ls_update3 = "" Then
                    ls_update3 += "(TEID = '{" & ls_TEID & "}') "
                Else
                    ls_update3 += "OR (TEID = '{" & ls_TEID & "}') "
                End If
            ElseIf CBool(ls_ChkExclude) = True Then
                If lb_beingused = False Then
                    If CBool(ls_Billable) = True Then
                        'Was Billable, Transaction NOT an exclude transaction already, and is going to be an exclude transaction (ls_ChkExclude) means we have to subtract this amount from the total
                        ldec_AmtBillable += CDec(ls_Amount)
                        ldec_TEHrs += CDec(ls_TEHours)
                    End If
                End If
                If ls_update4 = "" Then
                    ls_update4 += "(TEID = '{" & ls_TEID & "}') "
                Else
                    ls_update4 += "OR (TEID = '{" & ls_TEID & "}') "
                End If
            End If


            'SAVE TIME ENTRY DATA IF INCREMENT COUNT IS 20 AND RESET VARIABLES (SQL-STATMENT-TOO-LONG PREVENTION)
            If i > 19 Or (li_i = gridTEDetails.Rows.Count - 1) Then
                ' A flush happens after every 20th row and on the last row, e.g. 45 rows flush
                ' after rows 20, 40 and 45. Each non-empty batch becomes one UPDATE, run in the
                ' order billable, non-billable, mark-billed, exclude.
                If ls_update <> "" Then
                    ls_orderby = "UPDATE TimeEntry SET TEBill = 0 WHERE "
                    ls_orderby += ls_update
                    ls_orderby += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_orderby)

                End If
                If ls_update2 <> "" Then
                    ls_orderby = "UPDATE TimeEntry SET TEBill = -1 WHERE "
                    ls_orderby += ls_update2
                    ls_orderby += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_orderby)

                End If
                If ls_update3 <> "" Then
                    ls_orderby = "UPDATE TimeEntry SET TEBillStatus = 'P', BRID = NULL WHERE "
                    ls_orderby += ls_update3
                    ls_orderby += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_orderby)

                End If
                If ls_update4 <> "" Then
                    ls_orderby = "UPDATE TimeEntry SET TEBillStatus = 'N', BRID = NULL WHERE "
                    ls_orderby += ls_update4
                    ls_orderby += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_orderby)

                End If

                ' Resetting the counter and all four batches starts the next group empty, so no ID
                ' is sent twice.
                i = 0

                ls_update = ""
                ls_update2 = ""
                ls_update3 = ""
                ls_update4 = ""
            End If

            'Reset lb_beingused
            lb_beingused = False
        Next


        ' The grid row is rewritten only when the net amount is non-zero; the database updates
        ' above have run either way.
        If ldec_AmtBillable <> 0 Then

            'Update Current Row in the grid
            gridBR.Rows(li_setRowIndex).Cells(gp_GetCellIndex(gridBR, "Hrs")).Text = CDec(ls_Hrs) - ldec_TEHrs
            ' Hrs and AmtBillable drop by the gathered hours and net amount, so a negative net
            ' from rows turned non-billable raises AmtBillable.
            gridBR.Rows(li_setRowIndex).Cells(gp_GetCellIndex(gridBR, "AmtBillable")).Text = FormatNumber(CDec(ls_AmtBillable) - ldec_AmtBillable, gs_DecimalPlacesForAmounts)

            'Recalculate Next Due
            ldec_AmtBillable += ldec_AmtBillable * CDbl(ldec_TaxPct)
            ' By this point the net has been grossed up by the tax share, e.g. a net of 100 at
            ' 0.08 becomes 108, so an AmtNextDue of 500 becomes 392.
            ldec_Nondue = CDec(ls_AmtNextDue) - ldec_AmtBillable
            CType(gridBR.Rows(li_setRowIndex).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(ldec_Nondue, gs_DecimalPlacesForAmounts)

            'Update Row Totals
            fp_UpdateRowTotals(li_setRowIndex, "AmtNextDue")

        End If

    End Sub

    ''' <summary>
    ''' The expense counterpart of the time close: it walks the same gridTEDetails rows but writes
    ''' ELID terms into ExpenseLog, using ELBillable and ELBilled in place of TEBill and
    ''' TEBillStatus, and it tracks amounts only, with no hours. After the loop it rewrites ExpAmt,
    ''' ExpTaxAmt, txtExpenses and txtAmtNextDue on the current gridBR row.
    ''' </summary>
    Private Sub fp_AfterExpenseDetailsClose()
        Dim li_i As Integer
        Dim i As Integer
        Dim ldec_ExpenseAmt As Decimal
        Dim ls_ExpenseAmt As String
        Dim ls_ExpTaxAmt As String
        Dim ls_MainExpTaxAmt As String
        Dim ls_update3 As String
        Dim ls_update4 As String
        Dim ls_TEID As String
        Dim ls_update As String
        Dim ls_update2 As String
        Dim ls_ChkExclude As String
        Dim ls_ChkMarkBilled As String
        Dim ls_Billable As String
        Dim ls_Build As String
        Dim ls_Exclude As String
        ' Holds the net amount before tax is added, for use in the txtExpenses offset.
        Dim ld_ExpensesAfterCloseholdbox As Decimal
        Dim lb_beingused As Boolean
        Dim ldec_TaxPct As String
        Dim li_setRowIndex As Integer
        Dim ldec_Nondue As Decimal
        Dim ls_AmtNextDue As String
        Dim ls_BilledAmt As String
        Dim ls_Amount As String
        Dim ls_CleanedFormattedAmount As String
        Dim ldec_TaxRate As Decimal
        Dim ls_CleanedFormattedCurrency As String

        Dim ldec_ELTaxRate As String
        Dim ls_ExpTaxRate As String

        li_setRowIndex = CurrentRowIndex.Value


        'Handle Empty Next Due Amount
        ls_AmtNextDue = CType(gridBR.Rows(li_setRowIndex).FindControl("txtAmtNextDue"), TextBox).Text
        If ls_AmtNextDue = "" Then
            ls_AmtNextDue = "0"
        End If


        ls_ExpenseAmt = gp_GetCellText(gridBR.Rows(li_setRowIndex), "ExpAmt")
        ls_MainExpTaxAmt = gp_GetCellText(gridBR.Rows(li_setRowIndex), "MainExpenseTaxAmt")

        If ls_ExpenseAmt = "" Then
            ls_ExpenseAmt = "0"
        End If

        If ls_MainExpTaxAmt = "" Then
            ls_MainExpTaxAmt = "0"
        End If

        'Determine Tax Pct
        If CDec(ls_ExpenseAmt) <> 0 Then
            ' The tax share here is MainExpenseTaxAmt over ExpAmt, e.g. 20 / 200 = 0.1.
            ldec_TaxPct = CDec(ls_MainExpTaxAmt) / CDec(ls_ExpenseAmt)
        End If

        If CDec(ldec_TaxPct) < 0.00001 Then
            ldec_TaxPct = "0"
        End If


        ls_ChkExclude = ""
        ls_ChkMarkBilled = ""

        For li_i = 0 To gridTEDetails.Rows.Count - 1

            ' Unlike the time path, the amount text goes straight to CDec without
            ' gf_ConvertUSNumToGlobalDecimal.
            ls_Amount = gp_GetCellText(gridTEDetails.Rows(li_i), "Amount")
            If ls_Amount = "" Then
                ls_Amount = "0"
            End If
            ' The ID column is read under the name TEID, but its value is written into ELID terms.
            ls_TEID = fp_GuidText(gp_GetCellText(gridTEDetails.Rows(li_i), "TEID"))

            'Increment Row Count
            i += 1

            'Get Billable
            ls_Build = CType(gridTEDetails.Rows(li_i).FindControl("chkBillable"), CheckBox).Checked
            ls_Billable = gp_GetCellText(gridTEDetails.Rows(li_i), "Billable")

            'Mark as Billed / not mark as billed
            If CBool(ls_Billable) = True And CBool(ls_Build) = False Then
                'Transaction changing from Non-Billable to Billable
                ldec_ExpenseAmt += CDec(ls_Amount)
                ' Follows the same rule as the time close: the row is marked as counted so the
                ' mark-billed or exclude branch does not add it again.
                lb_beingused = True
                If ls_update = "" Then
                    ls_update += "(ELID = '{" & ls_TEID & "}') "
                Else
                    ls_update += "OR (ELID = '{" & ls_TEID & "}') "
                End If
            ElseIf CBool(ls_Billable) = False And CBool(ls_Build) = True Then
                'Transaction changing from Billable to Non-Billable
                ldec_ExpenseAmt -= CDec(ls_Amount)
                lb_beingused = True
                If ls_update2 = "" Then
                    ls_update2 += "(ELID = '{" & ls_TEID & "}') "
                Else
                    ls_update2 += "OR (ELID = '{" & ls_TEID & "}') "
                End If
            End If


            'Exclude / Don't exclude
            ls_ChkMarkBilled = CType(gridTEDetails.Rows(li_i).FindControl("chkMarkBilled"), CheckBox).Checked
            ls_ChkExclude = CType(gridTEDetails.Rows(li_i).FindControl("chkExclude"), CheckBox).Checked

            ' Mark-billed takes precedence over Exclude. Either branch adds the amount of a
            ' billable row not yet counted, with 'P' or 'N' written to ELBilled and BRID cleared.
            If CBool(ls_ChkMarkBilled) = True Then
                If lb_beingused = False Then
                    If CBool(ls_Billable) = True Then
                        ldec_ExpenseAmt += CDec(ls_Amount)
                    End If
                End If
                If ls_update3 = "" Then
                    ls_update3 += "(ELID = '{" & ls_TEID & "}') "
                Else
                    ls_update3 += "OR (ELID = '{" & ls_TEID & "}') "
                End If
            ElseIf CBool(ls_ChkExclude) = True Then
                If lb_beingused = False Then
                    If CBool(ls_Billable) = True Then
                        'Was Billable, Transaction NOT an exclude transaction already, and is going to be an exclude transaction (ls_ChkExclude) means we have to subtract this amount from the total
                        ldec_ExpenseAmt += CDec(ls_Amount)
                    End If
                End If
                If ls_update4 = "" Then
                    ls_update4 += "(ELID = '{" & ls_TEID & "}') "
                Else
                    ls_update4 += "OR (ELID = '{" & ls_TEID & "}') "
                End If
            End If

            'SAVE EXPENSE DATA IF INCREMENT COUNT IS 20 AND RESET VARIABLES (SQL-STATMENT-TOO-LONG PREVENTION)
            If i > 19 Or (li_i = gridTEDetails.Rows.Count - 1) Then
                ' Uses the same 20-row grouping as the time close, so each UPDATE carries at most
                ' 20 ELID terms.
                If ls_update <> "" Then
                    ls_Exclude = "UPDATE ExpenseLog SET ELBillable = 0 WHERE "
                    ls_Exclude += ls_update
                    ls_Exclude += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Exclude)

                End If
                If ls_update2 <> "" Then
                    ls_Exclude = "UPDATE ExpenseLog SET ELBillable = -1 WHERE "
                    ls_Exclude += ls_update2
                    ls_Exclude += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Exclude)

                End If
                If ls_update3 <> "" Then
                    ls_Exclude = "UPDATE ExpenseLog SET ELBilled = 'P', BRID = NULL WHERE "
                    ls_Exclude += ls_update3
                    ls_Exclude += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Exclude)

                End If
                If ls_update4 <> "" Then
                    ls_Exclude = "UPDATE ExpenseLog SET ELBilled = 'N', BRID = NULL WHERE "
                    ls_Exclude += ls_update4
                    ls_Exclude += ";"
                    gf_ExecuteQuery(Session("cnGlobal"), ls_Exclude)

                End If


                i = 0
                ls_update = ""
                ls_update2 = ""
                ls_update3 = ""
                ls_update4 = ""
            End If

            'Reset lb_beingused
            lb_beingused = False
        Next


        If ldec_ExpenseAmt <> 0 Then
            ' The untaxed net is saved before the next line grosses ldec_ExpenseAmt up by the tax
            ' share.
            ld_ExpensesAfterCloseholdbox = ldec_ExpenseAmt

            ldec_ExpenseAmt += ldec_ExpenseAmt * CDbl(ldec_TaxPct)
            ldec_Nondue = CDec(ls_AmtNextDue) - ldec_ExpenseAmt


            ls_ExpTaxAmt = gp_GetCellText(gridBR.Rows(li_setRowIndex), "ExpTaxAmt")

            If ls_ExpTaxAmt = "" Then
                ls_ExpTaxAmt = "0"
            End If

            ' A cell reading exactly "0" gives a zero rate. Otherwise the row's own rate is
            ' ExpTaxAmt over the ExpAmt text read earlier, and a rate below 0.00001 is dropped.
            If ls_ExpTaxAmt = "0" Then
                ls_ExpTaxRate = "0"
            Else
                ls_ExpTaxRate = CDec(ls_ExpTaxAmt) / CDec(ls_ExpenseAmt)
                If CDbl(ls_ExpTaxRate) < 0.00001 Then
                    ls_ExpTaxRate = "0"
                End If
            End If

            ' Take ExpAmt 200, ExpTaxAmt 20 and a net of 50 at 0.1 tax: the grossed net is 55, so
            ' the new tax is (200 + 20 - 55) * 0.1 = 16.5.
            ldec_ELTaxRate = ((CDec(ls_ExpenseAmt) + CDec(ls_ExpTaxAmt) - ldec_ExpenseAmt) * CDec(ls_ExpTaxRate))


            'Update Current Row in the grid
            gridBR.Rows(li_setRowIndex).Cells(gp_GetCellIndex(gridBR, "ExpAmt")).Text = FormatNumber((CDec(ls_ExpenseAmt) + CDec(ls_ExpTaxAmt)) - ldec_ExpenseAmt, gs_DecimalPlacesForAmounts)
            ' With the same numbers, ExpAmt shows the tax-inclusive 220 - 55 = 165 and ExpTaxAmt
            ' shows 16.5. The txtExpenses line below subtracts the untaxed net instead, giving 220
            ' - 50 = 170.
            gridBR.Rows(li_setRowIndex).Cells(gp_GetCellIndex(gridBR, "ExpTaxAmt")).Text = FormatNumber(ldec_ELTaxRate, gs_DecimalPlacesForAmounts)

            'Offset Holdbox Expenses
            CType(gridBR.Rows(li_setRowIndex).FindControl("txtExpenses"), TextBox).Text = FormatNumber((CDec(ls_ExpenseAmt) + CDec(ls_ExpTaxAmt)) - ld_ExpensesAfterCloseholdbox, gs_DecimalPlacesForAmounts)

            'Recalculate Next Due
            CType(gridBR.Rows(li_setRowIndex).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(ldec_Nondue, gs_DecimalPlacesForAmounts)

            'Update Row Totals
            fp_UpdateRowTotals(li_setRowIndex, "AmtNextDue")

        End If

    End Sub


    ''' <summary>
    ''' Warns when entries appear to be held by another billing review session. It counts rows in
    ''' each table whose BRID is set and differs from BR_SessionGUID, and if either count is
    ''' positive it asks the user in the browser whether to unlock them, running
    ''' UnlockTEELWithWait() on OK.
    ''' </summary>
    Private Sub fp_IsBRLocked()
        Dim ls_SQL As String
        Dim ls_SQL2 As String
        Dim ls_Message As String

        ' Any error during the check is swallowed, so a failed query shows no prompt and the page
        ' carries on.
        Try
            ls_SQL = "SELECT COUNT(*) FROM TimeEntry WHERE BRID IS NOT NULL"

            ls_SQL2 = "SELECT COUNT(*) FROM ExpenseLog WHERE BRID IS NOT NULL"

            ' Jet needs the {guid {...}} literal, while other providers compare against a quoted,
            ' braced GUID string.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ls_SQL = ls_SQL & " AND BRID <> {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    ls_SQL2 = ls_SQL2 & " AND BRID <> {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else
                    ls_SQL = ls_SQL & " AND BRID <> '{" & Session("BR_SessionGUID").ToString & "}';"
                    ls_SQL2 = ls_SQL2 & " AND BRID <> '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select


            ' Or evaluates both counts even when the first is already positive.
            If (gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"), "") > 0) Or (gf_ExecuteQueryScalar(ls_SQL2, Session("cnGlobal"), "") > 0) Then
                ls_Message = "It appears someone else is using Billing Review and some of the time and expense entries you are about to review for billing may be locked."
                ls_Message = ls_Message & "\n\n"
                ls_Message = ls_Message & "Please click on OK to unlock them and proceed to billing?"
                JS.ConfirmWithactionScript(ls_Message, "UnlockTEELWithWait()")
            End If

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns True only when neither table has a row whose BRID equals this session's
    ''' BR_SessionGUID, so the session holds no entries. Any row found, or any exception, returns
    ''' False.
    ''' </summary>
    Private Function ff_IsBRIDSessionReset() As Boolean

        Dim ls_SQL As String
        Dim ls_SQL2 As String

        Try
            ls_SQL = ""
            ls_SQL2 = ""

            ls_SQL = "SELECT COUNT(*) FROM TimeEntry WHERE BRID IS NOT NULL"

            ls_SQL2 = "SELECT COUNT(*) FROM ExpenseLog WHERE BRID IS NOT NULL"

            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    ls_SQL = ls_SQL & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    ls_SQL2 = ls_SQL2 & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else
                    ls_SQL = ls_SQL & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                    ls_SQL2 = ls_SQL2 & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select


            ' OrElse skips the expense count when time entries already match.
            If gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"), "") > 0 OrElse gf_ExecuteQueryScalar(ls_SQL2, Session("cnGlobal"), "") > 0 Then
                ff_IsBRIDSessionReset = False
            Else
                ff_IsBRIDSessionReset = True
            End If

        Catch ex As Exception
            ff_IsBRIDSessionReset = False
        End Try

    End Function


    ''' <summary>
    ''' Trims the text, with Nothing becoming empty, and lets Guid.ParseExact with format "D" throw
    ''' unless the text is hyphenated hex digit groups without braces. The trimmed text is returned
    ''' unchanged, so callers add their own braces.
    ''' </summary>
    Private Shared Function fp_GuidText(ByVal as_Value As String) As String
        Dim ls_Value As String = If(as_Value, "").Trim()
        Guid.ParseExact(ls_Value, "D")
        Return ls_Value
    End Function

    Private Sub gridTEDetails_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTEDetails.Init

        ' Columns 8, 9 and 10 are paired by position with "Amount", "Rate" and "Rate". Because
        ' they are picked by index, reordering the grid's columns changes which ones get
        ' formatted.
        gf_ApplyDecimalFormatterToGridColumn(New Object() _
                                     {gridTEDetails.Columns(8), _
                                      gridTEDetails.Columns(9), _
                                      gridTEDetails.Columns(10)}, _
                                 New Object() {"Amount", "Rate", "Rate"}, True)

    End Sub

    Private Sub gridTEDetails_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTEDetails.RowDataBound

        If Not (e.Row.RowType = DataControlRowType.Footer) And Not (e.Row.RowType = DataControlRowType.Header) Then
            ' GridView renders an empty cell as &nbsp;, so it is stripped before the empty check.
            ' Header and footer rows are skipped.
            If e.Row.Cells(7).Text.Replace("&nbsp;", "") <> "" Then
                ' This cell uses the units precision gs_DecimalPlacesForUnits rather than the
                ' amount precision used elsewhere in this file, and it is also addressed by fixed
                ' index.
                e.Row.Cells(7).Text = FormatNumber(e.Row.Cells(7).Text, gs_DecimalPlacesForUnits) 'rate
            End If
        End If

    End Sub

End Class
