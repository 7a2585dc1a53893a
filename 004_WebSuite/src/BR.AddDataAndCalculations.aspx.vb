' Turns per-project values held in parallel arrays into rows of the billing review table, and
' recalculates the derived amounts for one project: main service tax, fixed fee and retainage.
' fp_AddData can first total the project's time and expense entries, then pulls in the project
' memo and appends one row to f_dtBillingReview. The calculate methods read a rate from the
' Project table and rewrite the array entries at the given index. fs_AmtNextDue is changed only by
' the difference between the new and old amounts, so a recalculation replaces the earlier amount
' instead of adding to it. Their results appear in the grid only when fp_AddData later copies that
' index into a row.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Security.Cryptography
Imports System.Web.UI
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Net.Mail

Partial Public Class br
    Inherits System.Web.UI.Page



    '******
    'NOTE:  The code for Billing Review generates lots of information. Most of the info is saved to a new table as well as dt. Later on, as displayed, most of the information
    'is called from the dt.  However, some is simply added to the dt and further manipulated once the data is called from dt.  Some of the values are still called from arrays, including:
    'fs_MainServiceTaxAmt, fs_MainExpenseTaxAmt, fs_RetainageAmt, fs_fixedFee, fs_ExcludeServiceLineTaxes, fs_ExtraTaxAmount, fs_ExtraExpAmount, fs_ExtraExpTaxAmount, fs_ExtraAmount,
    'and fs_AmtNextDue.  If changing the values for any of these items, their arrays should also be changed.  
    '******

    Private Sub fp_AddData(ByVal ai_Index As Short, Optional ByVal pSkipRecalc As Boolean = False)

        'Purpose: Add Project Data to the DataTable for the DataGrid
        On Error GoTo PROC_ERR

        Dim ls_sql As String
        Dim lr_row As DataRow
        Dim lcmd1 As New OleDbCommand
        ' The session number format is used as the Access FORMAT pattern, with any comma changed
        ' to a period.
        Dim ls_NumberFormat As String = CStr(Session("NumberFormat")).Replace(",", ".")

        ' When the recalculation is skipped, both totals are set to 0 instead of being queried.
        If Not pSkipRecalc Then
            'To calculate the Total Labour for each project in BR during Generate BR as the display columns were changed from Query to Table.
            With lcmd1
                .Connection = CType(Session("CnGlobal"), OleDbConnection)
                ' SQL Server rounds each entry to 2 decimals inside the query. Other providers
                ' format each entry with the session number pattern before SUM adds them up.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        ls_sql = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS DECIMAL(14,4))," & 2 & ")) FROM TimeEntry WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                    Case Else
                        ls_sql = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & ls_NumberFormat & "')) FROM TimeEntry WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                End Select
                .CommandText = ls_sql
                ' SUM returns NULL when the project has no entries, so the total becomes 0.
                ' Otherwise it is formatted to gs_DecimalPlacesForAmounts decimals and stored as
                ' text.
                If Not IsDBNull(.ExecuteScalar) Then
                    fs_TotalLabour(ai_Index) = FormatNumber(.ExecuteScalar, gs_DecimalPlacesForAmounts) & ""
                Else
                    fs_TotalLabour(ai_Index) = 0
                End If

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        ls_sql = "SELECT SUM(ROUND(CAST(ELCost*ELUnits AS DECIMAL(14,4))," & 2 & ")) FROM ExpenseLog WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                    Case Else
                        ls_sql = "SELECT SUM(FORMAT(ELCost*ELUnits,'" & ls_NumberFormat & "')) FROM ExpenseLog WHERE ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                End Select
                .CommandText = ls_sql
                If Not IsDBNull(.ExecuteScalar) Then
                    fs_TotalExpense(ai_Index) = FormatNumber(.ExecuteScalar, gs_DecimalPlacesForAmounts) & ""
                Else
                    fs_TotalExpense(ai_Index) = 0
                End If
            End With
        Else
            fs_TotalLabour(ai_Index) = 0
            fs_TotalExpense(ai_Index) = 0
        End If

        lr_row = f_dtBillingReview.NewRow()

        lr_row("ProjectID") = fs_ProjID(ai_Index)
        ' Builds a quoted, comma-terminated list of project IDs in the session. Starting from
        ' empty, adding P1 and then P2 gives "P1","P2",.
        Session("BR_TEDProjectID") += """" & fs_ProjID(ai_Index) & """" & ","
        lr_row("Description") = fs_Description(ai_Index)
        lr_row("ContractType") = fs_ConType(ai_Index)
        lr_row("ContractAmount") = fs_ConAmt(ai_Index)
        lr_row("ProjectPONum") = fs_PONum(ai_Index)
        lr_row("DueDate") = fs_DueDate(ai_Index)
        ' An empty retainage value is replaced with "0" in the array as well, so later readers of
        ' the array also see 0.
        If fs_ClientRetAvail(ai_Index) = "" Then
            fs_ClientRetAvail(ai_Index) = "0"
        End If
        lr_row("ClientRetAvail") = fs_ClientRetAvail(ai_Index)
        lr_row("AmtBilled") = fs_AmtBilled(ai_Index)
        lr_row("AmtPaid") = fs_AmtPaid(ai_Index)
        lr_row("AmtOwed") = fs_AmtOwed(ai_Index)
        lr_row("Hrs") = fs_Hrs(ai_Index)
        lr_row("AmtBillable") = fs_AmtBillable(ai_Index)
        lr_row("Exp") = fs_Exp(ai_Index)
        lr_row("Discount") = fs_Discount(ai_Index)
        lr_row("Retainer") = fs_Retainer(ai_Index)

        lr_row("RetainageAmt") = fs_RetainageAmt(ai_Index)
        lr_row("RetainageTillDate") = fs_retainageTillDate(ai_Index)
        lr_row("MaxRetainageAmt") = fs_MaxRetainageAmt(ai_Index)
        lr_row("FixedFeeAmt") = fs_fixedFee(ai_Index)
        ' Rounds by formatting as currency and parsing the text back. With 2 decimals, 1234.567
        ' becomes 1234.57.
        lr_row("AmtNextDue") = CStr(Double.Parse(FormatCurrency(fs_AmtNextDue(ai_Index), gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency))
        ' Bill, Joint, BillSched and ProjJointFlag are all set only when fs_Bill is non-empty, and
        ' each is otherwise left unassigned in the new row.
        If fs_Bill(ai_Index) <> "" Then
            lr_row("Bill") = CBool(fs_Bill(ai_Index))
        End If
        If fs_Bill(ai_Index) <> "" Then
            lr_row("Joint") = CBool(fs_Joint(ai_Index))
        End If
        lr_row("ClientID") = fs_ClientID(ai_Index)
        lr_row("ParentProject") = fs_ParentProject(ai_Index)
        lr_row("PhaseDescription") = fs_PhaseDescription(ai_Index)
        lr_row("ProjectStatus") = fs_ProjectStatus(ai_Index)
        lr_row("ProjMgr") = fs_ProjMgr(ai_Index)
        lr_row("Row") = fs_Row(ai_Index)
        If fs_Bill(ai_Index) <> "" Then
            lr_row("BillSched") = CBool(fs_BillSched(ai_Index))
        End If
        lr_row("BSDCounter") = fs_BSDCounter(ai_Index)
        Dim strProjMemo As String
        strProjMemo = "SELECT UseProjectMemoOnInv From Project Where ProjectID='" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
        strProjMemo = gf_ExecuteQueryScalar(strProjMemo, CType(Session("cnGlobal"), OleDbConnection))
        ' When the project is flagged to use its memo on invoices, a non-empty ProjectMemo
        ' replaces Memo2 and clears Memo. Both arrays are changed too, not just the row.
        If strProjMemo <> "0" Then 'Fetching project memo from project and shows in Billing Review Memo column
            strProjMemo = "SELECT ProjectMemo From Project Where ProjectID='" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
            strProjMemo = gf_ExecuteQueryScalar(strProjMemo, CType(Session("cnGlobal"), OleDbConnection))
            If strProjMemo <> "" Then
                fs_Memo2(ai_Index) = strProjMemo
                fs_Memo(ai_Index) = ""
            End If
        End If
        lr_row("Memo") = fs_Memo(ai_Index)
        lr_row("Memo2") = fs_Memo2(ai_Index)
        lr_row("RetPaid") = fs_RetPaid(ai_Index)
        lr_row("RetApply") = fs_RetApply(ai_Index)
        lr_row("RetAvail") = fs_RetAvail(ai_Index)

        lr_row("ExtraAmount") = fs_ExtraAmount(ai_Index)
        lr_row("ExtraAmountBilledToDate") = fs_ExtraAmountBilledToDate(ai_Index)

        lr_row("ExtraTaxAmtBilledToDate") = fs_ExtraTaxAmtBilledToDate(ai_Index)

        lr_row("ExtraExpAmountBilledToDate") = fs_ExtraExpAmountBilledToDate(ai_Index)
        lr_row("ExtraExpTaxAmtBilledToDate") = fs_ExtraExpTaxAmtBilledToDate(ai_Index)

        lr_row("ServiceAmt") = fs_ServiceAmt(ai_Index)
        lr_row("ExpAmt") = fs_ExpAmt(ai_Index)
        lr_row("ServiceTaxAmt") = fs_ServiceTaxAmt(ai_Index)
        lr_row("ExpTaxAmt") = fs_ExpTaxAmt(ai_Index)
        If fs_Bill(ai_Index) <> "" Then
            lr_row("ProjJointFlag") = fs_ProjJointFlag(ai_Index)
        End If
        lr_row("InvDate") = fs_InvDate(ai_Index)
        lr_row("CliConID") = fs_CliConID(ai_Index)
        lr_row("MainServiceTaxAmt") = fs_MainServiceTaxAmt(ai_Index)
        lr_row("MainExpenseTaxAmt") = fs_MainExpenseTaxAmt(ai_Index)

        lr_row("MST") = fs_MainServiceTax(ai_Index)
        lr_row("MET") = fs_MainExpenseTax(ai_Index)
        ' The percentage text is parsed and rounded to gs_DecimalPlaces.
        lr_row("PercentComplete") = Math.Round(Double.Parse(fs_PercentComplete(ai_Index)), gs_DecimalPlaces)
        lr_row("TotalLabour") = fs_TotalLabour(ai_Index)
        lr_row("TotalExpense") = fs_TotalExpense(ai_Index)
        lr_row("ServiceAmtBilledtoDate") = fs_ServiceAmtBilledtoDate(ai_Index)
        lr_row("ServiceTaxAmtBilledtoDate") = fs_ServiceTaxAmtBilledtoDate(ai_Index)
        lr_row("MSTBilledToDate") = fs_MSTBilledToDate(ai_Index)
        lr_row("METBilledToDate") = fs_METBilledToDate(ai_Index)

        lr_row("ExpTaxAmtBilledToDate") = fs_ExpTaxAmtBilledToDate(ai_Index)
        lr_row("ExpAmtBilledtoDate") = fs_ExpAmtBilledtoDate(ai_Index)

        lr_row("WUD") = fs_WUD(ai_Index)

        ' total invoice column should be consistent from billing review to invoice
        'do not touch these three lines
        lr_row("ExtraTaxAmount") = fs_ExtraTaxAmount(ai_Index)
        lr_row("ExtraExpAmount") = fs_ExtraExpAmount(ai_Index)
        lr_row("ExtraExpTaxAmount") = fs_ExtraExpTaxAmount(ai_Index)

        lr_row("TermID") = fs_TermID(ai_Index)
        lr_row("CurrencyID") = fs_CurID(ai_Index)

        f_dtBillingReview.Rows.Add(lr_row)
        ' fi_Rows counts the rows this method has added.
        fi_Rows += 1
        lr_row = Nothing

        Exit Sub
' Any error resumes at the statement after the one that failed. A failing column assignment
' therefore leaves that column unset, and the row is still added.
PROC_ERR:
        Resume Next
        lr_row = Nothing

    End Sub

    ''' <summary>
    ''' Recomputes the main service tax for project i from the Project table's MainServiceTax
    ''' percentage and puts it into the amount due.
    ''' </summary>
    Friend Sub fp_CalculateFinalMST(ByVal i As Integer)
        Dim strMSTPer As String
        Dim strSql As String
        Dim dblMSTamount As Double

        strSql = "Select MainServiceTax from Project where ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
        strMSTPer = gf_ExecuteQueryScalar(strSql, CType(Session("CnGlobal"), OleDbConnection)) & ""

        ' A missing percentage is treated as 0, which makes the tax 0.
        If strMSTPer = "" Then
            strMSTPer = "0"
        End If
        ' When service line taxes are not excluded, the base includes the service tax. With
        ' service 1000, tax 50 and 10%, the result is 105; with the tax excluded, it is 100.
        If (fs_ExcludeServiceLineTaxes(i) = "0") Then
            dblMSTamount = (CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i))) * Convert.ToDouble(CDec(strMSTPer)) / 100
        Else
            dblMSTamount = fs_ServiceAmt(i) * Convert.ToDouble(CDec(strMSTPer)) / 100
        End If

        Try
            dblMSTamount = Double.Parse(FormatCurrency(dblMSTamount, mdlGProc.gs_DecimalPlacesForAmounts), System.Globalization.NumberStyles.Currency)
            ' The previous main service tax is subtracted before the new one is added, so calling
            ' this again does not count the tax twice. An exception at any of these steps is
            ' swallowed.
            fs_AmtNextDue(i) = fs_AmtNextDue(i) - fs_MainServiceTaxAmt(i) + dblMSTamount
            fs_MainServiceTaxAmt(i) = dblMSTamount
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Recalculates the fixed fee for the two cost-plus contract types and leaves the other types
    ''' unchanged. fs_ServiceAmt already contains the previous fee (dblFFamount), so that fee is
    ''' removed from the base before the new one is computed.
    ''' </summary>
    Friend Sub fp_calculateFixedFee(ByVal i As Integer)
        Dim ls_sql As String = ""
        Dim dblFFamount As Double
        dblFFamount = CDbl(fs_fixedFee(i))


        ' The fee is the contract's share of the project fixed fee. With base 1000, project fee
        ' 5000 and contract 50000, the fee is 100.
        If fs_ConType(i) = "Cost + Fixed Fee" Then

            If fs_ExpensesPartOfContract(i) = "1" Then
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) + CDbl(fs_ExpAmt(i)) + CDbl(fs_ExpTaxAmt(i)) - dblFFamount) * fs_ProjectFixedFee(i) / fs_ConAmt(i))
            Else
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) - dblFFamount) * fs_ProjectFixedFee(i) / fs_ConAmt(i))
            End If


            ' The fee is capped at what remains of the project fee. With 4950 already billed out
            ' of 5000, the 100 above becomes 50. A negative result is set to zero, written with
            ' the configured decimal character.
            If fs_fixedFee(i) > (fs_ProjectFixedFee(i) - fs_fixedFeeToDate(i)) Then
                fs_fixedFee(i) = fs_ProjectFixedFee(i) - fs_fixedFeeToDate(i)
            End If
            If fs_fixedFee(i) < 0 Then
                fs_fixedFee(i) = "0" & gs_decChar & "00"
            End If
            ' Only the change in fee (new minus previous) is added to the amount due and to the
            ' service amount.
            fs_AmtNextDue(i) = CDbl(fs_AmtNextDue(i)) + CDbl(fs_fixedFee(i)) - dblFFamount
            fs_ServiceAmt(i) = CDbl(fs_ServiceAmt(i)) + CDbl(fs_fixedFee(i)) - dblFFamount
        ElseIf fs_ConType(i) = "Cost + Percentage" Then
            ' The fee is a percentage of the base, taken from Project.FixedFeePercentage. With
            ' base 1000 and 10%, it is 100. This branch applies no cap and no floor.
            ls_sql = "SELECT FixedFeePercentage FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
            Dim ls_FFperc As String = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
            If fs_ExpensesPartOfContract(i) = "1" Then
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) + CDbl(fs_ExpAmt(i)) + CDbl(fs_ExpTaxAmt(i)) - dblFFamount) * ls_FFperc / 100)
            Else
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) - dblFFamount) * ls_FFperc / 100)
            End If

            fs_AmtNextDue(i) = CDbl(fs_AmtNextDue(i)) + CDbl(fs_fixedFee(i)) - dblFFamount
            fs_ServiceAmt(i) = CDbl(fs_ServiceAmt(i)) + CDbl(fs_fixedFee(i)) - dblFFamount
        End If
    End Sub

    ''' <summary>
    ''' Sets the retainage as RetainagePercent of the current amount due. It does not change
    ''' fs_AmtNextDue.
    ''' </summary>
    Friend Sub fp_calculateRetainage(ByVal i As Integer)
        Dim ls_sql As String = ""
        ls_sql = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
        Dim ls_retainageP As String = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
        fs_RetainageAmt(i) = (fs_AmtNextDue(i) * ls_retainageP / 100)
        ' A maximum of 0 means no cap. Otherwise the retainage is limited to the maximum minus
        ' what has already been retained. With 2000 due at 5%, the retainage is 100; with a
        ' maximum of 500 and 450 already retained, it becomes 50.
        If fs_MaxRetainageAmt(i) <> 0 Then
            If fs_RetainageAmt(i) > (fs_MaxRetainageAmt(i) - fs_retainageTillDate(i)) Then
                fs_RetainageAmt(i) = fs_MaxRetainageAmt(i) - fs_retainageTillDate(i)
            End If
        End If
        ' A negative result, for example when more than the maximum has already been retained, is
        ' set to zero.
        If fs_RetainageAmt(i) < 0 Then
            fs_RetainageAmt(i) = "0" & gs_decChar & "00"
        End If


    End Sub

    ''' <summary>
    ''' Limits the main service and main expense taxes to the ceilings in decMSTCeil and decMETCeil,
    ''' which apply only when greater than zero. Any excess is removed from the bill amount. With
    ''' MST 120, a ceiling of 100 and a bill of 1120, the results are MST "100" and bill "1100". The
    ''' arguments are ByRef, so the caller's strings are replaced.
    ''' </summary>
    Private Sub subApplyTaxCeiling(ByRef strMST As String, ByRef strMET As String, ByRef strBillAmt As String)
        If decMSTCeil > 0 AndAlso Convert.ToDecimal(strMST) > decMSTCeil Then
            strBillAmt = ((Convert.ToDecimal(strBillAmt) - Convert.ToDecimal(strMST)) + decMSTCeil).ToString
            strMST = decMSTCeil.ToString
        End If
        If decMETCeil > 0 AndAlso Convert.ToDecimal(strMET) > decMETCeil Then
            strBillAmt = ((Convert.ToDecimal(strBillAmt) - Convert.ToDecimal(strMET)) + decMETCeil).ToString
            strMET = decMETCeil.ToString
        End If
    End Sub

End Class
