' Calculates billing amounts for the rows of the billing grid and runs invoice processing from the
' process and draft buttons. The page keeps per-row data in fs_ arrays indexed by grid row;
' PrintAmtPercent reads and rewrites these arrays using the tax settings blnConAmtIncTax,
' decMETCeil and decMSTCeil. Every button handler calls fp_ProcessInvoices and then
' cmdBegin_Click. The draft handlers raise fb_DraftInvoice only for the length of that call.
' fp_ProcessInvoices runs fp_ProcessBills first, and goes on to relink journal entries and call
' fp_GenerateBills only while fb_validProcess is True.
Option Strict Off
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web
Imports CrystalDecisions.Shared

Partial Public Class br
    Inherits System.Web.UI.Page

#Region "Declarations"

#End Region

#Region "Control Events"
    ''' <summary>
    ''' Works out the amount next due for row i from its percent complete and splits it into service
    ''' and expense parts with their taxes, writing the results back into the row's fs_ arrays.
    ''' </summary>
    Private Sub PrintAmtPercent(ByVal i As Integer)
        Try
            Dim lb_DecPCval As Double
            Dim lb_AmtDue As Decimal
            Dim Servicemultiplier As Double

            ' A zero percent leaves every array for this row unchanged.
            lb_DecPCval = fs_PercentComplete(i)
            If lb_DecPCval = 0 Then
                Exit Sub
            End If
            'Below line has changed cause we want Billing Processing to carry over Actual Invoicing
            lb_AmtDue = (lb_DecPCval / 100 * CDec(fs_ConAmt(i))) - (CDec(fs_ServiceAmtBilledtoDate(i)) - CDec(fs_Exp(i)) - CDec(fs_ExtraAmount(i)))
            ' When the amount due is zero or negative, the row's amounts are not recalculated.
            If lb_AmtDue > 0 Then
                Dim decTmpx As Decimal
                Dim decTaxWithCeiling As Decimal
                Dim decTotalTaxWithoutCeiling As Decimal
                Dim decSWOTax As Decimal
                Dim decEWTaxAmt As Decimal
                Dim decSWTaxAmt As Decimal
                Dim decEWOTaxAmt As Decimal
                Dim dblConWithTax As Decimal
                dblConWithTax = Decimal.Parse(fs_ServiceAmt(i), NumberStyles.Currency)
                ' The two branches differ in how tax is treated: here the due amount already holds
                ' tax and the tax is backed out, while the Else branch adds tax on top.
                If blnConAmtIncTax = True Then
                    'Contract amount has taxes included
                    fs_AmtNextDue(i) = lb_AmtDue.ToString
                    decTmpx = lb_AmtDue + CDec(fs_Retainer(i)) + CDec(fs_Discount(i))
                    decEWTaxAmt = CDec(fs_ExpAmt(i)) + CDec(fs_ExpTaxAmt(i))
                    ' Expense tax is the expense total times the expense tax percent, so 100 of
                    ' expenses at 10 percent gives 110 here and 10 as the tax.
                    decTaxWithCeiling = decEWTaxAmt + Decimal.Multiply(decEWTaxAmt, (CDec(fs_MainExpenseTax(i)) / 100))
                    decEWOTaxAmt = decTaxWithCeiling - decEWTaxAmt
                    ' A ceiling of zero or less means no cap. Otherwise expense tax above the
                    ' ceiling is cut to the ceiling, and the total is adjusted by the same amount.
                    If decMETCeil > 0 Then
                        If decEWOTaxAmt > decMETCeil Then
                            decTaxWithCeiling -= decEWOTaxAmt
                            decTaxWithCeiling += decMETCeil
                            decEWOTaxAmt = CDec(decMETCeil.ToString)
                        End If
                    End If

                    decTotalTaxWithoutCeiling = decTmpx - decTaxWithCeiling
                    ' Backs the service tax out of a tax-inclusive figure, so 1100 at 10 percent
                    ' splits into 1000 net and 100 tax.
                    decSWOTax = (decTotalTaxWithoutCeiling / (Decimal.One + (CDec(fs_MainServiceTax(i)) / 100)))
                    decSWTaxAmt = decTotalTaxWithoutCeiling - decSWOTax

                    If decMSTCeil > 0 Then
                        If decSWTaxAmt > decMSTCeil Then
                            decSWOTax += decSWTaxAmt - decMSTCeil
                            decSWTaxAmt = CDec(decMSTCeil.ToString)
                        End If
                    End If

                    fs_MainExpenseTaxAmt(i) = FormatNumber(decEWOTaxAmt, mdlGProc.gs_DecimalPlacesForAmounts).ToString
                    fs_MainServiceTaxAmt(i) = FormatNumber(decSWTaxAmt, mdlGProc.gs_DecimalPlacesForAmounts).ToString

                    ' Services below one cent would make the ratio divide by zero or by a tiny
                    ' number, so the multiplier falls back to 1.
                    If CDbl(fs_ServiceAmt(i)) < 0.01 Then
                        Servicemultiplier = 1
                    Else
                        ' This is the row's earlier gross-to-net service ratio, for example 200
                        ' net with 20 tax gives 1.1.
                        Servicemultiplier = (CDec(fs_ServiceAmt(i)) + CDec(fs_ServiceTaxAmt(i))) / CDec(fs_ServiceAmt(i))
                    End If

                    ' Dividing by the earlier ratio splits the new service figure into net and tax
                    ' in the same proportion the row had before.
                    fs_ServiceAmt(i) = CStr(CDbl(decSWOTax) / Servicemultiplier)
                    fs_ServiceTaxAmt(i) = CStr(decSWOTax - CDec(fs_ServiceAmt(i)))
                Else
                    'contract amount has no taxes
                    decTmpx = lb_AmtDue + CDec(fs_Retainer(i)) + CDec(fs_Discount(i))
                    decEWTaxAmt = CDec(fs_ExpAmt(i)) + CDec(fs_ExpTaxAmt(i))
                    decTaxWithCeiling = decEWTaxAmt + Decimal.Multiply(decEWTaxAmt, (CDec(fs_MainExpenseTax(i)) / 100))
                    decEWOTaxAmt = decTaxWithCeiling - decEWTaxAmt

                    ' The service net is what remains of the amount due, plus retainer and
                    ' discount, once the expense total is taken away.
                    decSWOTax = decTmpx - decEWTaxAmt

                    decTotalTaxWithoutCeiling = decSWOTax + Decimal.Multiply(decSWOTax, (CDec(fs_MainServiceTax(i)) / 100))
                    decSWTaxAmt = decTotalTaxWithoutCeiling - decSWOTax
                    If decMSTCeil > 0 Then
                        ' Here a capped tax does not move any amount into the net figure, unlike
                        ' the tax-included branch.
                        If decSWTaxAmt > decMSTCeil Then decSWTaxAmt = decMSTCeil
                    End If
                    If decMETCeil > 0 Then
                        If decEWOTaxAmt > decMETCeil Then decEWOTaxAmt = decMETCeil
                    End If

                    fs_MainExpenseTaxAmt(i) = FormatNumber(decEWOTaxAmt, mdlGProc.gs_DecimalPlacesForAmounts).ToString
                    fs_MainServiceTaxAmt(i) = FormatNumber(decSWTaxAmt, mdlGProc.gs_DecimalPlacesForAmounts).ToString


                    ' Without included taxes, the amount next due is the base due plus both
                    ' calculated taxes.
                    fs_AmtNextDue(i) = FormatNumber(lb_AmtDue + decEWOTaxAmt + decSWTaxAmt, mdlGProc.gs_DecimalPlacesForAmounts).ToString

                    'If Services Net are 0 , Servicemultiplier is 1
                    If CDbl(fs_ServiceAmt(i)) < 0.01 Then
                        Servicemultiplier = 1
                    Else
                        Servicemultiplier = (CDec(fs_ServiceAmt(i)) + CDec(fs_ServiceTaxAmt(i))) / CDec(fs_ServiceAmt(i))
                    End If

                    fs_ServiceAmt(i) = CStr(CDbl(decSWOTax) / Servicemultiplier)
                    fs_ServiceTaxAmt(i) = CStr(decSWOTax - CDec(fs_ServiceAmt(i)))
                End If

                ' fs_WUD is the new service amount divided by the actual service amount, or "1"
                ' when the actual is zero or less. It is skipped when no actual amount exists.
                If Not fs_ActualServiceAmt(i) Is Nothing Then
                    If Decimal.Parse(fs_ActualServiceAmt(i), NumberStyles.Currency) > 0 Then
                        fs_WUD(i) = CDbl(Decimal.Parse(fs_ServiceAmt(i), NumberStyles.Currency) / Decimal.Parse(fs_ActualServiceAmt(i), NumberStyles.Currency)).ToString
                    Else
                        fs_WUD(i) = "1"
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Totals the payments applied to the client's retainer transactions, meaning those with
    ''' invoice number '0' and the project '{CLIENT RETAINER}'.
    ''' </summary>
    Function gf_GetClientRetainerPaid(ByVal pClientID As String) As Decimal
        Dim lSQLStr As String
        Dim lsDecRet As String

        lSQLStr = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
        lSQLStr = lSQLStr & "FROM TransactionTable "
        lSQLStr = lSQLStr & "WHERE (TransactionTable.TransactionInvNum = '0') "
        ' Doubling single quotes keeps a client ID that contains an apostrophe inside the SQL
        ' string literal.
        lSQLStr = lSQLStr & "AND (TransactionTable.ClientID = '" & Replace(pClientID, "'", "''") & "') "
        lSQLStr = lSQLStr & "AND (ProjectID = '{CLIENT RETAINER}');"
        lsDecRet = gf_ExecuteQueryScalar(lSQLStr, Session("CnGlobal"))
        ' When the query returns no value the result is 0, so the implicit conversion to Decimal
        ' below does not fail.
        If lsDecRet = "" Then lsDecRet = "0"
        gf_GetClientRetainerPaid = lsDecRet

    End Function

    ''' <summary>
    ''' Totals the CRA column over all of the client's transactions, regardless of project or
    ''' invoice. An empty result becomes 0.
    ''' </summary>
    Function gf_GetClientRetainerApplied(ByVal pClientID As String) As Decimal
        Dim lSQLStr As String
        Dim lsDecRet As String

        lSQLStr = "SELECT Sum(TransactionTable.CRA) "
        lSQLStr = lSQLStr & "AS RetAmtApplied From TransactionTable "
        lSQLStr = lSQLStr & "WHERE "
        lSQLStr = lSQLStr & " (((TransactionTable.ClientID)= '" & Replace(pClientID, "'", "''") & "'));"

        lsDecRet = gf_ExecuteQueryScalar(lSQLStr, Session("CnGlobal"))
        If lsDecRet = "" Then lsDecRet = "0"
        gf_GetClientRetainerApplied = lsDecRet

    End Function

    Protected Sub cmdProcess_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
        fp_ProcessInvoices()
        cmdBegin_Click()
    End Sub

    Protected Sub lnkProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
        fp_ProcessInvoices()
        cmdBegin_Click()
    End Sub

    ''' <summary>
    ''' fb_DraftInvoice is raised only while processing and cmdBegin_Click run, so later postbacks
    ''' go back to normal mode.
    ''' </summary>
    Protected Sub cmdProcessDraft_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcessDraft.Click
        fb_DraftInvoice = True
        fp_ProcessInvoices()
        cmdBegin_Click()
        fb_DraftInvoice = False
    End Sub

    Protected Sub lnkProcessDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProcessDraft.Click
        fb_DraftInvoice = True
        fp_ProcessInvoices()
        cmdBegin_Click()
        fb_DraftInvoice = False
    End Sub

    ''' <summary>
    ''' Rebuilds the unrounded percent-complete array from the grid's text boxes, sizes it to the
    ''' grid's row count, and saves it in ViewState so it survives the postback.
    ''' </summary>
    Protected Sub fp_ReFillPercentCompleteArray()
        Dim lieRows As Long = 0
        Dim lR As Integer
        Dim lsPCTxt As String
        Dim lbPercentCompleteNonZero As Double
        lieRows = gridBR.Rows.Count - 1
        fs_PercentCompleteValueWithoutRounding = Nothing
        ReDim fs_PercentCompleteValueWithoutRounding(lieRows)
        fi_Rows = lieRows + 1


        For lR = 0 To lieRows
            Try
                lsPCTxt = gp_GetCellText(gridBR.Rows(lR), "ContractAmount")
                ' A value holding the currency symbol is an amount rather than a percent. It is
                ' turned into a percent of the figure in cell 16, so 250 against 1000 gives 25.
                If CType(gridBR.Rows(lR).FindControl("txtPercentComplete"), TextBox).Text.Contains(gs_decCurrSym) Then
                    lbPercentCompleteNonZero = CDbl(FormatNumber(CType(gridBR.Rows(lR).Cells(16).Text.Replace("&#160;", ""), Double), gs_BQNumberFormatInfo.NumberDecimalDigits))
                    If lbPercentCompleteNonZero > 0 Then
                        fs_PercentCompleteValueWithoutRounding(lR) = FormatNumber((CDbl(gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(lR).FindControl("txtPercentComplete"), TextBox).Text.Replace(gs_decCurrSym, ""))) / lbPercentCompleteNonZero) * 100, 10)
                    Else
                        fs_PercentCompleteValueWithoutRounding(lR) = 0
                    End If
                Else
                    ' Rows whose contract amount is zero or less get 0, whatever was typed. A row
                    ' that fails to parse is skipped and keeps its default value.
                    If CDbl(lsPCTxt) > 0 Then
                        fs_PercentCompleteValueWithoutRounding(lR) = FormatNumber(CDbl(gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(lR).FindControl("txtPercentComplete"), TextBox).Text)), 10)
                    Else
                        fs_PercentCompleteValueWithoutRounding(lR) = 0
                    End If
                End If
            Catch ex As Exception
            End Try
        Next
        ViewState("PercentCompleteArrayWithoutRounding") = fs_PercentCompleteValueWithoutRounding
    End Sub

    ''' <summary>
    ''' Runs bill processing first, and stops unless fb_validProcess is True after that.
    ''' </summary>
    Private Sub fp_ProcessInvoices()
        If gridBR.Rows.Count = 0 Then Exit Sub
        Rem ----------------------------------
        Rem Process Bills
        Rem ----------------------------------
        fp_ProcessBills()
        If fb_validProcess = False Then Exit Sub
        ' Marks the buffer dirty on both the server field and the client script so the page treats
        ' the data as unsaved.
        txtBufferState.Value = "-1"

        Page.ClientScript.RegisterStartupScript(GetType(br), "MakeBRBufferDirty", "<script language=Javascript> isBufferDirty = -1; gi_DirtyBufferCustomMessageNum = 2; </script>")
        ' Journal entries whose LinkID is the row key followed by "{}" are relinked to the new
        ' invoice number. An event log entry is written only when rows were actually updated.
        If fb_DeleteJournalEntries = True Then
            For lsRow As Integer = 0 To gridBR.Rows.Count - 1
                Dim strSQLString As String
                strSQLString = "UPDATE ProjectJournal SET LinkID='" + Replace(fs_InvNum(lsRow), "'", "''") + "' WHERE LinkID='" + Replace(fs_Row(lsRow), "'", "''") + "{}'"
                If gf_ExecuteQuery(Session("cnGlobal"), strSQLString) > 0 Then
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "New", fs_InvNum(lsRow))
                End If
            Next
        End If
        ' Bills are generated only after the journal entries have been relinked.
        fp_GenerateBills()
    End Sub


#End Region
End Class
