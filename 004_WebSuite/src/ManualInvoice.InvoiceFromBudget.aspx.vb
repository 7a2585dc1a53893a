' Turns one stored budget into the lines of a manual invoice. First it reads the project's expense
' tax and no-item-tax settings. Then it reads the budget's activities and expenses through one
' parameterised OLE DB command on the session connection, writing each line into the page's
' parallel lists and into the session DataTable under one running index. A negative "Less Amount
' Billed" line follows, built from invoiced but unpaid transactions. Last, it binds the grid,
' stores the table back in session, fills the misc amount and recomputes the totals from the
' lists.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Drawing.Color
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the invoice grid from one budget: activity rows, then expense rows, then a "Less
    ''' Amount Billed" row. Grid row ArrayNum is the index into the session lists, so the lists and
    ''' the table must be filled in the same order.
    ''' </summary>
    Private Sub fp_CreateInvFromBudget(ByVal pstrBudgetID As String)
        ' Any error jumps to L0, which says the invoice could not be built; the lines added
        ' before it stay in the grid.
        On Error GoTo L0

        ' Both readers run on the one command and the session connection. The error handler closes
        ' whichever reader is still set.
        Dim dtrBudActivity, Budexp As OleDbDataReader
        Dim i As Integer
        ' ld_TotalAmt has two uses: the summed tax rate of an activity, and the percent-complete
        ' total of an expense.
        Dim ld_TotalAmt, ld_ActivRate, ld_T_Amt As Double
        Dim lstrProjectID, lstrBudgetToDisplay, lstrExpenseQuery, strSQL, lstrQuery As String
        Dim Arow, lrowLateFeeline, ltestRow As DataRow
        Dim pblnNoItemTax As Boolean
        Dim ldbBudgetTax As Double
        Dim oCmd As OleDb.OleDbCommand
        ' At first this holds the project tax amount for each expense. After the expense loop it
        ' holds the summed retainer applied.
        Dim ln_InvRetainerAmt As Double
        Dim ln_InvAmt, ln_InvDue As Double
        Dim lrowTestTableLine As DataRow

        ' An empty budget id returns before anything runs, so the grid and lists keep their
        ' previous contents.
        If pstrBudgetID = "" Then Exit Sub

        fp_ShowHiddenGridColumns(True)

        pblnNoItemTax = False
        ' Apostrophes are doubled because the project id is joined straight into the text of the
        ' scalar queries below.
        lstrProjectID = Replace(txtProjectID.Text.Trim, "'", "''")
        'NoItemTax  if exists on project
        strSQL = "SELECT MainExpenseTax FROM Project WHERE ProjectID='" & lstrProjectID & "';"
        ' This rate is a percentage added to each expense line on top of its item tax. Activity
        ' lines never use it.
        ldbBudgetTax = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"), "0")
        ' The project's flag decides first. The client flag is read only when the project's flag
        ' is not "-1". When set, the project tax is taken on the expense amount alone, not on the
        ' amount plus item tax.
        If gf_ExecuteQueryScalar("SELECT MAX(METNoItemTax) FROM Project WHERE ProjectID = '" & lstrProjectID & "'", Session("cnGlobal")) = "-1" Then
            pblnNoItemTax = True
        ElseIf gf_ExecuteQueryScalar("SELECT MAX(METNoItemTax) FROM Client WHERE ClientID IN (SELECT ClientID FROM Project WHERE ProjectID = '" & lstrProjectID & "')", Session("cnGlobal")) = "-1" Then
            pblnNoItemTax = True
        Else
            pblnNoItemTax = False
        End If

        ' Both selections are cleared before the grid is replaced with budget lines.
        ddPrevInvoice.SelectedValue = ""
        ddEstimate.SelectedValue = ""

        ' The @BudgetID parameter stays on this command when CommandText is swapped for the
        ' expense query. OLE DB binds "?" by position, so both queries get the same budget id.
        oCmd = New OleDb.OleDbCommand
        'Build the query to retrieve all activities for the specified project budget
        lstrBudgetToDisplay = "SELECT BADescription, BAHours, BARate , PercentComplete, ActivityID,BATax1_Rate,BATax2_Rate,BATax3_Rate FROM BudgetActivity WHERE BudgetID = ?;"
        With oCmd
            .Connection = Session("cnGlobal")
            .CommandType = CommandType.Text
            .CommandText = lstrBudgetToDisplay
            .Parameters.AddWithValue("@BudgetID", pstrBudgetID)
        End With
        'retrieve the dataset

        dtrBudActivity = oCmd.ExecuteReader
        'reset row count before adding rows
        fp_ResetGlobalVariables(False)


        'ManualInvoice datatable
        f_dtManInv = Session("MInvmyTable")
        ' Rows already in the session table are removed so that only this budget's lines remain.
        f_dtManInv.Clear()

        ' i is never reset between the loops. Expense lines and the billed line carry on the
        ' numbering after the last activity.
        i = 0

        Do While dtrBudActivity.Read
            ld_ActivRate = 0
            ld_T_Amt = 0
            Arow = f_dtManInv.NewRow
            ' Called once for each line, before any list is written at index i.
            fp_AddListEntry()
            fs_MIDescription.Item(i) = dtrBudActivity.Item("BADescription") & ""
            '********BUILD THE DESCRIPTION AND Amount FOR TODAYS MANUAL INVOICE************
            If Not IsDBNull(dtrBudActivity.Item("BARate")) And Not IsDBNull(dtrBudActivity.Item("BAHours")) Then
                If Not IsDBNull(dtrBudActivity.Item("PercentComplete")) Then
                    ' ld_ActivRate is the full budget amount and ld_T_Amt is the part earned so
                    ' far. Rate 100, hours 10, 40% gives 1000 and 400.
                    ld_ActivRate = CDbl(dtrBudActivity.Item("BARate")) * CDbl(dtrBudActivity.Item("BAHours"))
                    ld_T_Amt = CDbl(dtrBudActivity.Item("BARate")) * CDbl(dtrBudActivity.Item("BAHours")) * (CDbl(dtrBudActivity.Item("PercentComplete")) / 100)
                    fd_Rate.Item(i) = CDbl(dtrBudActivity.Item("BARate"))
                    fd_Units.Item(i) = CDbl(dtrBudActivity.Item("BAHours"))
                    ' FormatNumber rounds to two decimals and returns text, which is parsed back
                    ' into the Double, so 1234.567 becomes 1234.57.
                    ld_ActivRate = FormatNumber(ld_ActivRate)
                    fs_MIAmt(i) = CStr(ld_ActivRate)
                    fs_PercentComplete.Item(i) = dtrBudActivity.Item("PercentComplete")
                    ld_T_Amt = FormatNumber(ld_T_Amt)
                    fd_MITot(i) = ld_T_Amt
                    fd_MIPercentCompleteToTal(i) = ld_T_Amt
                Else ' if % not complete amount is same as total
                    ' With no percent complete, the amount billed is the full rate times hours.
                    ld_ActivRate = CDbl(dtrBudActivity.Item("BARate")) * CDbl(dtrBudActivity.Item("BAHours"))
                    fd_Rate.Item(i) = CDbl(dtrBudActivity.Item("BARate"))
                    fd_Units.Item(i) = CDbl(dtrBudActivity.Item("BAHours"))
                    ld_T_Amt = ld_ActivRate
                    fs_PercentComplete.Item(i) = ""
                    ld_ActivRate = FormatNumber(ld_ActivRate)
                    fs_MIAmt(i) = CStr(ld_ActivRate)
                    ld_T_Amt = FormatNumber(ld_T_Amt)
                    fd_MITot(i) = ld_T_Amt
                    fd_MIPercentCompleteToTal(i) = ld_T_Amt
                End If
            End If
            fd_MITax(i) = 0
            fd_MITaxAmt(i) = 0
            fb_ExpFlag(i) = False
            fb_Memo(i) = ""
            fs_ItemID(i) = dtrBudActivity.Item("ActivityID") & ""
            fs_ItemType(i) = "1"

            ltestRow = f_dtManInv.NewRow
            ltestRow.Item("Description") = dtrBudActivity.Item("BADescription") & ""  'copy description from datareader
            ' A zero amount leaves the Amount cell null, so the grid shows it blank.
            If ld_ActivRate <> 0 Then
                ltestRow.Item("Amount") = CStr(ld_ActivRate)    'Amount
            End If
            ' Appending "" turns DBNull into an empty string, so PercentComplete is set only when
            ' the budget has one.
            If dtrBudActivity.Item("PercentComplete") & "" <> "" Then
                ltestRow.Item("PercentComplete") = CDbl(dtrBudActivity.Item("PercentComplete") & "")
            End If
            ld_TotalAmt = 0
            ' An activity's tax is the sum of its own three rates. The project tax is not added to
            ' activities.
            If Not IsDBNull(dtrBudActivity.Item("BATax1_Rate")) Then ld_TotalAmt += CDbl(dtrBudActivity.Item("BATax1_Rate"))
            If Not IsDBNull(dtrBudActivity.Item("BATax2_Rate")) Then ld_TotalAmt += CDbl(dtrBudActivity.Item("BATax2_Rate"))
            If Not IsDBNull(dtrBudActivity.Item("BATax3_Rate")) Then ld_TotalAmt += CDbl(dtrBudActivity.Item("BATax3_Rate"))
            fd_MITax(i) = ld_TotalAmt
            ltestRow.Item("Taxpercent") = ld_TotalAmt
            ' Tax is taken on the earned amount. At 13%, 400 gives 52, and the total below becomes
            ' 452.
            fd_MITaxAmt(i) = ld_T_Amt * (ld_TotalAmt / 100)
            ' Only lines with an amount get a TotalAmt cell. For those, fd_MITot becomes the
            ' tax-inclusive value instead of the pre-tax one.
            If ld_ActivRate <> 0 Then
                ld_T_Amt = ld_T_Amt * (1 + (ld_TotalAmt / 100))
                ltestRow.Item("TotalAmt") = CStr(ld_T_Amt)    'TotalAmount
                fd_MITot(i) = ld_T_Amt
            End If
            ' ArrayNum is how a grid row finds its entries in the parallel lists.
            ltestRow.Item("ArrayNum") = i
            ' Activities are marked 0 here and False in fb_ExpFlag. Expense lines use -1 and True.
            ltestRow.Item("ExpFlag") = 0
            ltestRow.Item("ItemUnits") = CDbl(dtrBudActivity.Item("BAHours"))
            ltestRow.Item("ItemRate") = CDbl(dtrBudActivity.Item("BARate"))
            ltestRow.Item("ManInvItemID") = dtrBudActivity.Item("ActivityID") & ""
            ltestRow.Item("ManInvItemType") = "1"

            ' Both counters end up equal to the number of lines added so far.
            fi_LastRowNum = i + 1 'Track the last row of the array list
            fi_RowNum = i + 1
            i = i + 1
            f_dtManInv.Rows.Add(ltestRow)
        Loop
        ' The reader must be closed before ExecuteReader runs again on the same command and
        ' connection.
        dtrBudActivity.Close()
        dtrBudActivity = Nothing

        lstrExpenseQuery = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt, BETax1_Rate, BETax2_Rate, BETax3_Rate, PercentComplete, ExpID "
        lstrExpenseQuery = lstrExpenseQuery & "FROM BudgetExpense WHERE BudgetID = ?;"
        oCmd.CommandText = lstrExpenseQuery
        Dim rowNum As Integer
        'retrieve the dataset
        Budexp = oCmd.ExecuteReader

        rowNum = 0


        Do While Budexp.Read
            ' In VB, a variable declared inside a loop keeps its value from the last pass unless
            ' it is set again. The resets below stop one expense's values from leaking into the
            ' next.
            Dim pdecExpenseAmount, Taxrate, pdecExpenseLine, TotalAmt, TaxAmt As Double
            pdecExpenseAmount = 0
            Taxrate = 0
            TaxAmt = 0
            TotalAmt = 0
            pdecExpenseLine = 0
            Arow = f_dtManInv.NewRow
            fp_AddListEntry()
            fs_MIDescription.Item(i) = Budexp.Item("BEDescription") & ""
            '********BUILD THE DESCRIPTION AND Amount FOR TODAYS MANUAL INVOICE************
            If Not IsDBNull(Budexp.Item("BEUnits")) And Not IsDBNull(Budexp.Item("BEAmt")) Then
                If Not IsDBNull(Budexp.Item("PercentComplete")) Then
                    ' Markup applies to the full amount only. Units 2, amount 50 and markup 10
                    ' give 100 * 1.1 = 110.
                    pdecExpenseAmount = CDbl(Budexp.Item("BEUnits")) * CDbl(Budexp.Item("BEAmt"))
                    pdecExpenseLine = CDbl(Budexp.Item("BEUnits")) * CDbl(Budexp.Item("BEAmt")) * (CDbl(Budexp.Item("PercentComplete")) / 100)
                    If Not IsDBNull(Budexp.Item("BEMarkUp")) Then
                        pdecExpenseAmount = pdecExpenseAmount * (1 + (Budexp.Item("BEMarkUp") / 100))
                    End If
                    fd_Units.Item(i) = Budexp.Item("BEUnits")
                    fd_Rate.Item(i) = Budexp.Item("BEAmt")

                    ' Tax1 is assigned rather than added. That works only because Taxrate was
                    ' reset to 0 above.
                    If Not IsDBNull(Budexp.Item("BETax1_Rate")) Then
                        Taxrate = Budexp.Item("BETax1_Rate")
                    End If
                    If Not IsDBNull(Budexp.Item("BETax2_Rate")) Then
                        Taxrate = Taxrate + Budexp.Item("BETax2_Rate")
                    End If
                    If Not IsDBNull(Budexp.Item("BETax3_Rate")) Then
                        Taxrate = Taxrate + Budexp.Item("BETax3_Rate")
                    End If
                    TotalAmt = pdecExpenseAmount * (1 + (Taxrate / 100))
                    TaxAmt = pdecExpenseAmount * (Taxrate / 100)
                    fs_PercentComplete.Item(i) = Budexp.Item("PercentComplete") & ""
                    'changed to check for metnoitemtax(project)
                    ln_InvRetainerAmt = ldbBudgetTax

                    ' With rate 1.4, an amount of 110 and 12% item tax (13.2): with the flag set,
                    ' 110 * 1.4 / 100 = 1.54. Without it, 123.2 * 1.4 / 100 is about 1.72.
                    If pblnNoItemTax Then
                        ln_InvRetainerAmt = pdecExpenseAmount * ln_InvRetainerAmt / 100
                    Else
                        ln_InvRetainerAmt = (pdecExpenseAmount + TaxAmt) * ln_InvRetainerAmt / 100
                    End If

                    TaxAmt += ln_InvRetainerAmt
                    ' Effective rate after adding the project tax, e.g. 14.74 / 110 * 100 = 13.4.
                    ' A zero amount keeps the item tax rate.
                    If pdecExpenseAmount <> 0 Then Taxrate = TaxAmt / pdecExpenseAmount * 100

                    'added for percentcomplete amount changes
                    ld_TotalAmt = (pdecExpenseAmount + TaxAmt) * (CDbl(Budexp.Item("PercentComplete")) / 100)
                    ' The total is scaled by percent complete and includes all tax. At 40%, (110 +
                    ' 14.74) * 0.4 = 49.896, which rounds to 49.90 below.
                    TotalAmt = ld_TotalAmt    'TotalAmount
                    pdecExpenseAmount = FormatNumber(pdecExpenseAmount)
                    TotalAmt = FormatNumber(TotalAmt)
                    TaxAmt = FormatNumber(TaxAmt)
                    Taxrate = FormatNumber(Taxrate)
                    ld_TotalAmt = FormatNumber(ld_TotalAmt)

                    ' fs_MIAmt keeps the full marked-up amount. fd_MITot holds the scaled total.
                    fs_MIAmt(i) = CStr(pdecExpenseAmount)
                    fd_MITot(i) = CStr(TotalAmt)
                    fd_MITax(i) = Taxrate
                    ' Both values are scaled by percent complete: the rounded 110 gives 44, and
                    ' 14.74 gives 5.896, which is not rounded. The grid row's TaxAmt cell gets the
                    ' full, unscaled 14.74.
                    fd_MIPercentCompleteToTal(i) = (pdecExpenseAmount * (CDbl(Budexp.Item("PercentComplete")) / 100))
                    fd_MITaxAmt(i) = TaxAmt * (CDbl(Budexp.Item("PercentComplete")) / 100)
                    fs_ItemID.Item(i) = Budexp.Item("ExpID") & ""
                    fs_ItemType.Item(i) = "0"
                Else  'Percent completed does not exist so add expense as normal
                    ' Without a percent, the line is billed in full, markup and both taxes
                    ' included.
                    fs_PercentComplete.Item(i) = ""
                    pdecExpenseAmount = CDbl(Budexp.Item("BEUnits")) * CDbl(Budexp.Item("BEAmt"))
                    If Not IsDBNull(Budexp.Item("BEMarkUp")) Then
                        pdecExpenseAmount = pdecExpenseAmount * (1 + (Budexp.Item("BEMarkUp") / 100))
                    End If
                    fd_Units.Item(i) = Budexp.Item("BEUnits")
                    fd_Rate.Item(i) = Budexp.Item("BEAmt")
                    pdecExpenseLine = pdecExpenseAmount

                    If Not IsDBNull(Budexp.Item("BETax1_Rate")) Then
                        Taxrate = Budexp.Item("BETax1_Rate")
                    End If
                    If Not IsDBNull(Budexp.Item("BETax2_Rate")) Then
                        Taxrate = Taxrate + Budexp.Item("BETax2_Rate")
                    End If
                    If Not IsDBNull(Budexp.Item("BETax3_Rate")) Then
                        Taxrate = Taxrate + Budexp.Item("BETax3_Rate")
                    End If
                    TotalAmt = pdecExpenseAmount * (1 + (Taxrate / 100))
                    TaxAmt = pdecExpenseAmount * (Taxrate / 100)
                    ln_InvRetainerAmt = ldbBudgetTax
                    If pblnNoItemTax Then
                        ln_InvRetainerAmt = pdecExpenseAmount * ln_InvRetainerAmt / 100
                    Else
                        ln_InvRetainerAmt = (pdecExpenseAmount + TaxAmt) * ln_InvRetainerAmt / 100
                    End If

                    TaxAmt += ln_InvRetainerAmt
                    If pdecExpenseAmount <> 0 Then Taxrate = TaxAmt / pdecExpenseAmount * 100
                    ' The total is the amount plus item tax plus project tax, and replaces the
                    ' value worked out two lines up.
                    TotalAmt = pdecExpenseAmount + TaxAmt
                    pdecExpenseAmount = FormatNumber(pdecExpenseAmount)
                    TotalAmt = FormatNumber(TotalAmt)
                    TaxAmt = FormatNumber(TaxAmt)
                    Taxrate = FormatNumber(Taxrate)
                    pdecExpenseLine = FormatNumber(pdecExpenseLine)
                    fs_MIAmt(i) = CStr(pdecExpenseAmount)
                    fd_MITot(i) = CStr(TotalAmt)
                    fd_MITax(i) = Taxrate
                    fd_MITaxAmt(i) = TaxAmt
                    ' Here the "percent complete" total is simply the full marked-up amount.
                    fd_MIPercentCompleteToTal(i) = pdecExpenseLine
                    fs_ItemID.Item(i) = Budexp.Item("ExpID") & ""
                    fs_ItemType.Item(i) = "0"
                End If
            End If
            ' Every expense line is flagged True, even when units or amount were null and no
            ' amounts were set.
            fb_ExpFlag.Item(i) = True
            fb_Memo.Item(i) = ""
            lrowTestTableLine = f_dtManInv.NewRow
            lrowTestTableLine.Item("Description") = Budexp.Item("BEDescription") & ""  'copy description from datareader
            If pdecExpenseAmount <> 0 Then
                lrowTestTableLine.Item("Amount") = CStr(pdecExpenseAmount)    'Amount
            End If
            If Budexp.Item("PercentComplete") & "" <> "" Then
                lrowTestTableLine.Item("PercentComplete") = CDbl(Budexp.Item("PercentComplete") & "")
            End If

            ' Taxpercent is the combined rate, with the project tax folded in by the step above.
            lrowTestTableLine.Item("Taxpercent") = Taxrate
            lrowTestTableLine.Item("TaxAmt") = TaxAmt
            If pdecExpenseAmount <> 0 Then
                lrowTestTableLine.Item("TotalAmt") = CStr(TotalAmt)    'TotalAmount
            End If
            lrowTestTableLine.Item("ArrayNum") = i
            lrowTestTableLine.Item("ExpFlag") = -1
            ' Units and rate are copied from the lists, not from the reader as on activity lines.
            lrowTestTableLine.Item("ItemUnits") = fd_Units.Item(i)
            lrowTestTableLine.Item("ItemRate") = fd_Rate.Item(i)
            lrowTestTableLine.Item("ManInvItemID") = Budexp.Item("ExpID") & ""
            lrowTestTableLine.Item("ManInvItemType") = "0"
            fi_LastRowNum = i + 1 'Track the last row of the array list
            fi_RowNum = i + 1
            i = i + 1
            f_dtManInv.Rows.Add(lrowTestTableLine)
        Loop
        Budexp.Close()
        Budexp = Nothing

        ' The billed line is added only when the page has a project id.
        If txtProjectID.Text.Trim <> "" Then
            ' Sums the bill amount of the project's invoiced transactions that have no payment,
            ' leaving out late-fee invoices.
            lstrQuery = "SELECT SUM(TransactionInvBillAmt) FROM TransactionTable WHERE ProjectID = '" & lstrProjectID & "'" _
                & " AND PayID IS NULL AND TransactionInvNum <> '0' AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0);"
            ln_InvAmt = gf_ExecuteQueryScalar(lstrQuery, Session("cnGlobal"), "0")

            ' The retainer sum uses the same filter but without the late-fee condition.
            lstrQuery = "SELECT SUM(InvRetainerAmtApplied) FROM TransactionTable WHERE ProjectID = '" & lstrProjectID & "'" _
                & " AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            ln_InvRetainerAmt = gf_ExecuteQueryScalar(lstrQuery, Session("cnGlobal"), "0")
            ' The sum is negated to reduce the invoice. Billed 500 with retainer 100 gives -600.
            ln_InvDue = (ln_InvAmt + ln_InvRetainerAmt) * -1

            lrowLateFeeline = f_dtManInv.NewRow
            lrowLateFeeline.Item("Description") = "Less Amount Billed"
            fp_AddListEntry()
            fs_MIDescription.Item(i) = "Less Amount Billed"
            If ln_InvDue <> 0 Then
                lrowLateFeeline.Item("Amount") = CStr(ln_InvDue)
                ' The list keeps a currency-formatted string, while the table cell gets the plain
                ' number as text.
                fs_MIAmt.Item(i) = FormatCurrency(CStr(ln_InvDue))
                fd_MIPercentCompleteToTal(i) = fs_MIAmt(i)
            Else
                lrowLateFeeline.Item("Amount") = 0   'Amount
                fs_MIAmt.Item(i) = "0"
                fd_MIPercentCompleteToTal(i) = fs_MIAmt(i)
            End If
            ' This line has no tax, no item id and no item type.
            lrowLateFeeline.Item("Taxpercent") = DBNull.Value   'Taxpercent
            lrowLateFeeline.Item("TaxAmt") = DBNull.Value
            If ln_InvDue <> 0 Then
                lrowLateFeeline.Item("TotalAmt") = CStr(ln_InvDue)    'TotalAmount
                fd_MITot.Item(i) = FormatCurrency(CStr(ln_InvDue))    'TotalAmount
            Else
                lrowLateFeeline.Item("TotalAmt") = 0   'TotalAmount
                fd_MITot(i) = 0   'TotalAmount
            End If
            lrowLateFeeline.Item("ArrayNum") = i
            lrowLateFeeline.Item("ExpFlag") = -1
            fi_LastRowNum = i + 1 'Track the last row of the array list
            fi_RowNum = i + 1
            i = i + 1
            f_dtManInv.Rows.Add(lrowLateFeeline)
        End If

        ' The grid is bound only after all lines are in the table.
        fp_PopulateManualInvoiceGrid(0, False)
        grdManualInv.SelectedIndex = -1 'add this to prevent errors when row is added but not selected

        ' The filled table goes back into session for later postbacks.
        Session("MInvmyTable") = f_dtManInv

        ' The budget's misc amount is formatted with the configured number of decimal places.
        mskMisc.Text = FormatCurrency(gf_ExecuteQueryScalar("SELECT SUM(BudgetMiscAmt) FROM Budget WHERE BudgetID = '" & Replace(pstrBudgetID, "'", "''") & "';", Session("cnGlobal"), "0"), gs_DecimalPlacesForAmounts)

        ' Totals are recomputed from the lists, so every list entry must exist by this point.
        fp_CalcArrayTotsLoop()

        fs_getSelProjectDetail()
        ' Exit Sub keeps the normal path from running into the error handler.
        Exit Sub
L0:
        ' A reader left open would block the session connection. Each is Nothing once closed.
        If dtrBudActivity IsNot Nothing Then dtrBudActivity.Close()
        If Budexp IsNot Nothing Then Budexp.Close()
        ' The error is not raised again. The user sees only this message, and any lines already
        ' added stay in the grid.
        Alert.Show("The invoice could not be built from the budget.", "alert")
    End Sub

End Class
