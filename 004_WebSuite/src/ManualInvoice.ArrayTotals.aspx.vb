' Recomputes a manual invoice's totals from the page's per-line lists and writes them into the
' form's text boxes and labels. Lines that have an amount are summed into service and expense
' buckets by their expense flag. Those sums then feed, in order, the fixed fee, the MST and MET
' amounts with their configured ceilings, an optional automatic retainer, the invoice total,
' retainage and the balance due. Each later figure reads the text an earlier step wrote, so the
' order of steps matters. Settings, project rates and retainage history come through the
' connection in Session("cnGlobal"), and view state flags decide which fields keep values a user
' entered.
Option Explicit On
Imports System.data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region "Private Method(s)"
    ''' <summary>
    ''' Perform calculations on each item in tables and load totals.
    ''' </summary>
    Private Sub fp_CalcArrayTotsLoop()
        Dim LTotExp As Double
        Dim LTotExpTax As Double
        Dim lrow As Int16
        Dim LMISubTot As String
        Dim LMIPCT As String
        Dim LMITax As Double
        Dim LTotServ As Double
        Dim lColTotPct As Double
        Dim LColTotTax As Double

        ' Any exception ends the recalculation with a message, and fields already set keep their
        ' new values.
        Try
            LMISubTot = "0"
            LMIPCT = "0"
            LMITax = 0
            LTotServ = 0
            ' The loop runs to fs_MIDescription.Count, so every parallel list indexed by lrow must
            ' hold at least that many entries. Rows whose amount text is empty are skipped
            ' entirely and add to no total.
            For lrow = 0 To fs_MIDescription.Count - 1
                If CStr(fs_MIAmt(lrow)) <> "" Then
                    LMISubTot = LMISubTot + CDbl(fs_MIAmt(lrow))
                    LMIPCT = CDbl(LMIPCT) + fd_MIPercentCompleteToTal.Item(lrow)
                    LMITax = LMITax + fd_MITaxAmt.Item(lrow)
                    LTotServ = LTotServ + fd_MITot.Item(lrow)

                    ' Flagged rows go to the expense buckets and all others to the service
                    ' buckets, so each counted row lands in exactly one pair.
                    If fb_ExpFlag.Item(lrow) = True Then
                        LTotExp = LTotExp + fd_MIPercentCompleteToTal.Item(lrow)
                        LTotExpTax = LTotExpTax + fd_MITaxAmt.Item(lrow)
                    Else
                        lColTotPct = lColTotPct + fd_MIPercentCompleteToTal.Item(lrow)
                        LColTotTax = LColTotTax + fd_MITaxAmt.Item(lrow)
                    End If
                End If
            Next lrow

            ' Line taxes are taken out here and added back after the fixed fee and tax steps, so
            ' LTotServ finally equals the sum of fd_MITot over the counted rows.
            LTotServ = LTotServ - LColTotTax
            LTotServ = LTotServ - LTotExpTax

            ' When fb_IsoldInv is set, this whole block is skipped, and the fixed fee, MST and MET
            ' boxes keep whatever text they already hold.
            If fb_IsoldInv = False Then
                fd_fixedfeeamount = 0.0
                If fb_isfixedfee Then
                    If fb_Expensepartofcontract Then
                        ' Example: service 1000, service tax 50, fixed fee percent 10 gives 105.
                        ' Expenses and their tax join the base only when expenses are part of the
                        ' contract.
                        fd_fixedfeeamount = ((lColTotPct + LColTotTax + LTotExp + LTotExpTax) * fd_fixedfeepercent) / 100
                    Else
                        fd_fixedfeeamount = ((lColTotPct + LColTotTax) * fd_fixedfeepercent) / 100
                    End If
                    ' A maximum of 0 means no cap. Otherwise the fee is limited to what remains;
                    ' with a maximum of 500 and 450 billed to date, a fee of 105 becomes 50.
                    If fd_Maxfixedfee <> 0 AndAlso fd_fixedfeeamount > fd_Maxfixedfee - fd_fixedfeeTillDate Then
                        fd_fixedfeeamount = fd_Maxfixedfee - fd_fixedfeeTillDate
                    End If
                    ' The fixed fee is folded into the service total, so the service amount box
                    ' and the MST base below both include it.
                    lColTotPct = lColTotPct + fd_fixedfeeamount
                    txtFixedFee.Text = FormatCurrency(fd_fixedfeeamount, gs_DecimalPlacesForAmounts)
                ElseIf fb_isfixedfee = False Then

                End If
                Dim LApplyPreTaxObj As Object = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, "")
                ' An empty setting is treated as 0. The discount is applied before tax only when
                ' the value equals -1, the number VB gives for True.
                If LApplyPreTaxObj = "" Then
                    LApplyPreTaxObj = 0
                End If

                ' A blank discount is set to 0 so the numeric comparisons below can convert the
                ' text.
                If mskDisc.Text.Trim = "" Then
                    mskDisc.Text = 0
                End If

                ' Rates are reread from the Project row only outside edit mode. An empty query
                ' result leaves the previous MST or MET value in place.
                If ViewState("EditModeMI") <> True Then

                    Dim LSQLStr As String
                    Dim LRtnStr As String

                    LSQLStr = "SELECT MainServiceTax FROM Project WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
                    LRtnStr = gf_ExecuteQueryScalar(LSQLStr, Session("cnGlobal"))

                    If LRtnStr <> "" Then
                        MST = CDec(LRtnStr)
                    End If

                    LSQLStr = "SELECT MainExpenseTax FROM Project WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
                    LRtnStr = gf_ExecuteQueryScalar(LSQLStr, Session("cnGlobal"))

                    If LRtnStr <> "" Then
                        MET = CDec(LRtnStr)
                    End If

                    ' A true fb_MSTEdit keeps a value the user typed into txtMST.
                    If ViewState("fb_MSTEdit") = False Then
                        ' Example with the discount applied before tax: service 1000, line tax 50,
                        ' discount 100 and MST 8. Excluding line taxes gives (1000-100)*8/100 =
                        ' 72, and including them gives (1050-100)*8/100 = 76. A discount at or
                        ' above the base gives 0.
                        If fb_ExcludeServiceLineTaxes = True Then
                            If LApplyPreTaxObj = -1 Then
                                If lColTotPct > mskDisc.Text Then
                                    txtMST.Text = FormatNumber((lColTotPct - mskDisc.Text) * MST / 100, gs_DecimalPlacesForAmounts)
                                Else
                                    txtMST.Text = 0
                                End If
                            Else

                                txtMST.Text = FormatNumber(lColTotPct * MST / 100, gs_DecimalPlacesForAmounts)
                            End If
                        Else
                            If LApplyPreTaxObj = -1 Then
                                If lColTotPct + LColTotTax > mskDisc.Text Then
                                    txtMST.Text = FormatNumber(((lColTotPct + LColTotTax) - mskDisc.Text) * MST / 100, gs_DecimalPlacesForAmounts)
                                Else
                                    txtMST.Text = 0
                                End If
                            Else

                                txtMST.Text = FormatNumber((lColTotPct + LColTotTax) * MST / 100, gs_DecimalPlacesForAmounts)
                            End If

                        End If
                    End If

                    If ViewState("fb_METEdit") = False Then
                        If fb_ExcludeExpenseLineTaxes = True Then
                            ' If the service base exceeds the discount, the discount is fully
                            ' absorbed there and MET applies to the whole expense amount.
                            ' Otherwise the leftover discount reduces the expense base, floored at
                            ' 0. For example, service 100, expenses 300 and discount 150 give a
                            ' base of 250.
                            If LApplyPreTaxObj = -1 Then
                                If lColTotPct > mskDisc.Text Then
                                    txtMET.Text = FormatNumber(LTotExp * MET / 100, gs_DecimalPlacesForAmounts)
                                Else
                                    txtMET.Text = FormatNumber(Math.Max(0.0, ((lColTotPct + LTotExp) - mskDisc.Text)) * MET / 100, gs_DecimalPlacesForAmounts)
                                End If
                            Else

                                txtMET.Text = LTotExp * MET / 100
                            End If

                        Else
                            If LApplyPreTaxObj = -1 Then
                                If lColTotPct + LColTotTax > mskDisc.Text Then
                                    txtMET.Text = FormatNumber((LTotExp + LTotExpTax) * MET / 100, gs_DecimalPlacesForAmounts)
                                Else
                                    txtMET.Text = FormatNumber(Math.Max(0.0, ((lColTotPct + LColTotTax + LTotExp + LTotExpTax) - mskDisc.Text)) * MET / 100, gs_DecimalPlacesForAmounts)
                                End If
                            Else

                                txtMET.Text = FormatNumber((LTotExp + LTotExpTax) * MET / 100, gs_DecimalPlacesForAmounts)
                            End If

                        End If
                    End If

                End If
                ' Any failure while reading or applying the ceilings is swallowed, which leaves
                ' MST and MET uncapped without ending the recalculation.
                Try
                    Dim lMSTCeiling As Object = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTCEILING", "0", False, "")
                    If lMSTCeiling = "" Then
                        lMSTCeiling = 0
                    End If
                    ' A ceiling of 0, or an empty setting, means no cap. Otherwise the tax text is
                    ' replaced by the ceiling when it is larger.
                    If lMSTCeiling <> 0 Then
                        If Val(txtMST.Text) > lMSTCeiling Then
                            txtMST.Text = lMSTCeiling
                        End If
                    Else
                    End If
                    Dim lMETCeiling As Object = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METCEILING", "0", False, "")
                    If lMETCeiling = "" Then
                        lMETCeiling = 0
                    End If
                    If lMETCeiling <> 0 Then
                        If Val(txtMET.Text) > lMETCeiling Then
                            txtMET.Text = lMETCeiling
                        End If
                    Else
                    End If
                Catch LExp As Exception
                End Try
            End If

            'Add totals together       
            LMITax = LColTotTax + LTotExpTax
            LTotServ = LTotServ + LMITax
            ' The service amount shown is lColTotPct, which already includes any fixed fee added
            ' above.
            txtServiceAmt.Text = FormatCurrency(CStr(CDec(lColTotPct)), gs_DecimalPlacesForAmounts)
            txtServiceTaxAmt.Text = FormatCurrency(CStr(CDec(LColTotTax)), gs_DecimalPlacesForAmounts)
            txtExpAmt.Text = FormatCurrency(CStr(CDec(LTotExp)), gs_DecimalPlacesForAmounts)
            txtExpTaxAmt.Text = FormatCurrency(CStr(CDec(LTotExpTax)), gs_DecimalPlacesForAmounts)

            ' The subtotal is the percent-complete total over every counted row, service and
            ' expense alike.
            lblsubtotal.Text = FormatCurrency(CDbl(LMIPCT), gs_DecimalPlacesForAmounts)
            lblTaxTot.Text = FormatCurrency(CDbl(LMITax), gs_DecimalPlacesForAmounts)
            ' Blank money fields are set to 0 before formatting, so FormatCurrency and the CDbl
            ' calls further down receive a number.
            If mskMisc.Text.Trim = "" Then
                mskMisc.Text = 0
            Else
            End If
            mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)
            If mskDisc.Text.Trim = "" Then
                mskDisc.Text = 0
            End If
            mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)
            If mskRetainer.Text.Trim = "" Then
                mskRetainer.Text = 0
            End If
            mskRetainer.Text = FormatCurrency(mskRetainer.Text, gs_DecimalPlacesForAmounts)
            If txtRetainage.Text.Trim = "" Then
                txtRetainage.Text = 0
            End If
            txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)
            If mskPaidToday.Text.Trim = "" Then
                mskPaidToday.Text = 0
            End If
            mskPaidToday.Text = FormatCurrency(mskPaidToday.Text, gs_DecimalPlacesForAmounts)

            If txtClientRetainer.Text.Trim = "" Then
                txtClientRetainer.Text = 0
            End If
            txtClientRetainer.Text = FormatCurrency(txtClientRetainer.Text, gs_DecimalPlacesForAmounts)
            If txtRetAva.Text.Trim = "" Then
                txtRetAva.Text = 0
            End If
            txtRetAva.Text = FormatCurrency(txtRetAva.Text, gs_DecimalPlacesForAmounts)
            If mskMisc.Text.Trim = "" Then
                mskMisc.Text = 0
            End If
            mskMisc.Text = FormatCurrency(mskMisc.Text, gs_DecimalPlacesForAmounts)
            If mskDisc.Text.Trim = "" Then
                mskDisc.Text = 0
            End If
            mskDisc.Text = FormatCurrency(mskDisc.Text, gs_DecimalPlacesForAmounts)
            ' The fixed fee is not formatted here, but a blank value must still become 0 because
            ' the retainer and total formulas convert it.
            If txtFixedFee.Text.Trim = "" Then
                txtFixedFee.Text = 0
            End If
            Dim LRetAppliedObj As Object = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, "")
            ' With auto-apply on and a project chosen, the prior retainer text is saved in
            ' fs_GotFocusAmt before it is overwritten. The retainer covers the full pre-retainer
            ' total when the client and available retainers together reach it. Otherwise, outside
            ' edit mode only, it takes everything that is available.
            If LRetAppliedObj = True And txtProjectID.Text.Trim <> "" Then
                fs_GotFocusAmt = Me.mskRetainer.Text
                If CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text) >= LTotServ + CDbl(mskMisc.Text) + CDbl(txtMST.Text) + CDbl(txtMET.Text) + CDbl(txtFixedFee.Text) - CDbl(mskDisc.Text) Then
                    mskRetainer.Text = FormatCurrency(LTotServ + CDbl(mskMisc.Text) + CDbl(txtMST.Text) + CDbl(txtMET.Text) + CDbl(txtFixedFee.Text) - CDbl(mskDisc.Text), gs_DecimalPlacesForAmounts)
                Else
                    If ViewState("EditModeMI") <> True Then
                        mskRetainer.Text = FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text), gs_DecimalPlacesForAmounts)
                    Else
                    End If
                End If
            Else
            End If
            ' The total is service lines, plus miscellaneous, fixed fee, MET and MST, minus
            ' discount and retainer. It reads the tax and fee text before it is reformatted below.
            lblTotal.Text = FormatCurrency(LTotServ + CDbl(mskMisc.Text) - CDbl(mskDisc.Text) - CDbl(mskRetainer.Text) + CDbl(txtFixedFee.Text) + CDbl(txtMET.Text) + CDbl(txtMST.Text), Session("DecimalPlacesForAmounts"))

            txtMST.Text = FormatCurrency(CDbl(txtMST.Text), Session("DecimalPlacesForAmounts"))
            txtMET.Text = FormatCurrency(CDbl(txtMET.Text), Session("DecimalPlacesForAmounts"))
            txtFixedFee.Text = FormatCurrency(CDbl(txtFixedFee.Text), Session("DecimalPlacesForAmounts"))

            ' The amount-due recalculation runs once here and again after retainage is set, and
            ' only outside edit mode.
            If ViewState("EditModeMI") <> True Then
                fp_RecalcAmountDue("None")
            End If
            If txtProjectID.Text.Trim <> "" Then
                'Get Invoice Values
                Dim lRowToDelete() As DataRow
                ' Retainage is recomputed only when the project ID matches a row in the project
                ' table held in session; otherwise txtRetainage keeps its earlier value.
                lRowToDelete = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Trim(txtProjectID.Text).Replace("'", "''") & "'")

                If lRowToDelete.Length > 0 Then
                    Dim lMaxRetainageStr As String
                    Dim lRetainedToDate As String
                    Dim lRetainagePercentStr As String
                    Dim lRetainageAmount As Decimal
                    ' A project with no recorded retainage returns empty, which is treated as 0,
                    ' as are an empty maximum and an empty percent.
                    lRetainedToDate = gf_ExecuteQueryScalar("SELECT Sum(TransactionTable.RetainageAmount) FROM TransactionTable WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal"))
                    lRetainagePercentStr = lRowToDelete(0).Item("RetainagePercent") & ""
                    lMaxRetainageStr = lRowToDelete(0).Item("MaxRetainageAmt") & ""
                    If lMaxRetainageStr.Trim = "" Then
                        lMaxRetainageStr = "0"
                    End If
                    If lRetainedToDate.Trim = "" Then
                        lRetainedToDate = "0"
                    End If
                    If lRetainagePercentStr.Trim = "" Then
                        lRetainagePercentStr = "0"
                    End If
                    'Set the Invoice values
                    lRetainageAmount = Decimal.Parse(CDbl((Decimal.Parse(lRetainagePercentStr, System.Globalization.NumberStyles.Currency) / 100)) * lblTotal.Text, System.Globalization.NumberStyles.Currency)
                    ' A maximum of 0 means unlimited. Otherwise the amount is trimmed to the room
                    ' left: a maximum of 500 with 450 already retained turns 100 into 50, and
                    ' never below 0.
                    If Decimal.Parse(lMaxRetainageStr, System.Globalization.NumberStyles.Currency) = 0 OrElse lRetainageAmount + CType(lRetainedToDate, Decimal) <= Decimal.Parse(lMaxRetainageStr, System.Globalization.NumberStyles.Currency) Then
                        txtRetainage.Text = FormatCurrency(lRetainageAmount, gs_DecimalPlacesForAmounts)
                    Else
                        txtRetainage.Text = FormatCurrency(Math.Max(0D, CType(lMaxRetainageStr, Decimal) - CType(lRetainedToDate, Decimal)), gs_DecimalPlacesForAmounts)
                    End If
                End If
            End If
            If txtRetainage.Text.Trim = "" Then
                txtRetainage.Text = 0
            End If
            txtRetainage.Text = FormatCurrency(txtRetainage.Text, gs_DecimalPlacesForAmounts)

            If ViewState("EditModeMI") <> True Then
                fp_RecalcAmountDue("None")
            End If
            ' The balance due is the total minus the amount paid today and minus retainage, all
            ' read back from their formatted text.
            lblBalDue.Text = FormatCurrency(CDbl(lblTotal.Text) - CDbl(mskPaidToday.Text) - CDbl(txtRetainage.Text), Session("DecimalPlacesForAmounts"))

        Catch ex As Exception
            ' The message is shown to the user, and the exception itself is discarded.
            Alert.Show("The invoice totals could not be calculated.", "alert")
        End Try
    End Sub
#End Region
End Class
