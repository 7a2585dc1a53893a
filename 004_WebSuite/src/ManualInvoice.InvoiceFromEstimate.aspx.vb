' Builds a manual invoice from a saved estimate, and arranges the page panels when an invoice is
' loaded from another source. The estimate loader reads the estimate's activity rows and then its
' expense rows, and can add one negative "Less Amount Billed" row for the project. Each line is
' written twice: once into a set of parallel session lists at a shared index, and once as a row of
' the session DataTable that feeds grdManualInv. The grid is then rebuilt, the table is saved back
' to Session("MInvmyTable"), and the totals are recalculated. The budget drop-down handler loads a
' budget and then moves the panels so the load section shows above the grid.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Data

Partial Public Class ManualInvoice
	Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set to the number of lines added so far, so after a load it equals the count of list entries
    ''' and table rows. fi_LastRowNum is given the same value.
    ''' </summary>
    Private fi_RowNum As Integer
    Private fi_LastRowNum As Integer

	'------------------------------------------------------------------------------------------------------------------------------------
	Private Sub fp_CreateInvFromEstimate(ByVal pstrEstimateID As String)
		' Runtime errors are not skipped here, so a failed query or a missing session table
		' stops the load instead of leaving the grid partly filled.
		On Error GoTo 0
		Dim datareaderItems As System.Data.OleDb.OleDbDataReader
        Dim mintCounter As Integer
        Dim mintCounter2 As Integer
		Dim mstrSQLQuery As String
        Dim mdblMIAmt As Double
		Dim mdblTot As Double
		Dim mdblTaxAmt As Double
		Dim mdblTax As Double
		Dim mdblTotalAmount As Double
        Dim drMI As DataRow
        Dim drMI2 As DataRow
        Dim drMI4 As DataRow
        Dim mdblAmountBilled As Double
        Dim mdblAmountRetainer As Double
        Dim mdblLessAmountBilled As Double
		'---------------------------------------------------------------------------------------------------
		' Choose Estimate
		'---------------------------------------------------------------------------------------------------
		If pstrEstimateID = "" Then Exit Sub
		' Both load drop-downs are cleared so neither shows a selection while the grid holds
		' estimate lines.
		fp_ShowHiddenGridColumns(True)
		ddPrevInvoice.SelectedValue = ""
		ddBudget.SelectedValue = ""

        Dim objCommand As New System.Data.OleDb.OleDbCommand

        mstrSQLQuery = "SELECT BADescription, BAHours, BARate, PercentComplete, ActivityID FROM BudgetActivity "
        ' Apostrophes are doubled so the estimate ID stays inside the quoted SQL literal. The same
        ' escaping is used for every ID placed in a query below.
        mstrSQLQuery = mstrSQLQuery & "WHERE BudgetID = '" & Replace(pstrEstimateID, "'", "''") & "';"

        With objCommand
            .Connection = Session("cnGlobal")
            .CommandType = CommandType.Text
            .CommandText = mstrSQLQuery
        End With
        ' Reads each activity of the estimate through the session connection. The command is
        ' reused later for the expense query.
        datareaderItems = objCommand.ExecuteReader

		' The loops below write each value at index mintCounter just after fp_AddListEntry, so the
		' lists have to start empty for the list indexes to match the ArrayNum values in the
		' table.
		fp_ResetGlobalVariables(False)

        f_dtManInv = Session("MInvmyTable")
        ' The table object from the session is cleared and refilled, then stored back under the
        ' same key once the grid is built.
        f_dtManInv.Clear()

		mintCounter = 0
		' mintCounter is not reset between the activity loop and the expense loop, so expense
		' entries follow the activity entries at the next free index.
		Do While datareaderItems.Read
            mdblMIAmt = 0.0
            mdblTotalAmount = 0.0

            drMI = f_dtManInv.NewRow

			fp_AddListEntry()

			fs_MIDescription.Item(mintCounter) = datareaderItems.Item("BADescription") & ""
            ' When BARate or BAHours is null, the amounts stay 0 and the rate, units and amount
            ' entries keep whatever fp_AddListEntry put there.
            If Not IsDBNull(datareaderItems("BARate")) And Not IsDBNull(datareaderItems("BAHours")) Then
                If Not IsDBNull(datareaderItems("PercentComplete")) Then
                    mdblMIAmt = CDbl(datareaderItems("BARate")) * CDbl(datareaderItems("BAHours"))

                    fd_Rate.Item(mintCounter) = CDbl(datareaderItems("BARate"))
                    fd_Units.Item(mintCounter) = CDbl(datareaderItems("BAHours"))

                    ' Example: BARate 50, BAHours 10 and PercentComplete 40 give an amount of 500
                    ' and a billed total of 50 * 10 * 0.40 = 200.
                    mdblTotalAmount = CDbl(datareaderItems("BARate")) * CDbl(datareaderItems("BAHours")) * (CDbl(datareaderItems("PercentComplete")) / 100.0)
                    ' FormatNumber with -1 uses the default number of decimal places from regional
                    ' settings. Assigning the text back to a Double rounds the value to that
                    ' precision.
                    mdblMIAmt = FormatNumber(mdblMIAmt, -1, , , )

                    fs_MIAmt.Item(mintCounter) = CStr(mdblMIAmt)
                    fs_PercentComplete.Item(mintCounter) = datareaderItems("PercentComplete")

                    mdblTotalAmount = FormatNumber(mdblTotalAmount, -1, , , )

                    fd_MITot.Item(mintCounter) = CDbl(mdblTotalAmount)
                    fd_MIPercentCompleteToTal.Item(mintCounter) = CDbl(mdblTotalAmount)
                Else
                    mdblMIAmt = CDbl(datareaderItems("BARate")) * CDbl(datareaderItems("BAHours"))

                    fd_Rate.Item(mintCounter) = CDbl(datareaderItems("BARate"))
                    fd_Units.Item(mintCounter) = CDbl(datareaderItems("BAHours"))

                    ' With no percent complete, the full rate times hours is billed, so the total
                    ' equals the amount.
                    mdblTotalAmount = mdblMIAmt
                    fs_PercentComplete.Item(mintCounter) = ""

                    mdblMIAmt = FormatNumber(mdblMIAmt, -1, , , )

                    fs_MIAmt.Item(mintCounter) = CStr(mdblMIAmt)

                    mdblTotalAmount = FormatNumber(mdblTotalAmount, -1, , , )

                    fd_MITot.Item(mintCounter) = CDbl(mdblTotalAmount)
                    fd_MIPercentCompleteToTal.Item(mintCounter) = CDbl(mdblTotalAmount)
                End If
            End If

			' Activity lines carry no tax. Their tax percent and tax amount are fixed at zero.
			fd_MITax.Item(mintCounter) = 0
			fd_MITaxAmt.Item(mintCounter) = 0
			fb_ExpFlag.Item(mintCounter) = False
			fb_Memo.Item(mintCounter) = ""
			fs_ItemID.Item(mintCounter) = datareaderItems.Item("ActivityID") & ""
			' Type "1" marks an activity line and "0" marks an expense line. The same code goes
			' into the row's ManInvItemType.
			fs_ItemType.Item(mintCounter) = "1"


            drMI2 = f_dtManInv.NewRow
            drMI2.Item("Description") = datareaderItems.Item("BADescription") & ""
            ' A zero amount leaves the Amount cell unset instead of storing 0.
            If mdblMIAmt <> 0 Then drMI2.Item("Amount") = CStr(mdblMIAmt)
            If (datareaderItems("PercentComplete") & "") <> "" Then
                drMI2.Item("PercentComplete") = CDbl(datareaderItems("PercentComplete") & "")
            End If
            drMI2.Item("Taxpercent") = 0
            drMI2.Item("TaxAmt") = 0
            drMI2.Item("TotalAmt") = CDbl(mdblTotalAmount)
            ' ArrayNum ties the grid row back to its index in the session lists.
            drMI2.Item("ArrayNum") = mintCounter
            ' ExpFlag is 0 for activity rows and -1 for expense rows, matching the False and True
            ' stored in fb_ExpFlag.
            drMI2.Item("ExpFlag") = 0
            drMI2.Item("ItemUnits") = fd_Units.Item(mintCounter)
            drMI2.Item("ItemRate") = fd_Rate.Item(mintCounter)
            drMI2.Item("ManInvItemID") = datareaderItems.Item("ActivityID") & ""
            drMI2.Item("ManInvItemType") = "1"

            fi_LastRowNum = mintCounter + 1
            fi_RowNum = mintCounter + 1
            mintCounter = mintCounter + 1

            f_dtManInv.Rows.Add(drMI2)
		Loop
		' The first reader is closed before the command runs again, since the second ExecuteReader
		' uses the same connection.
		datareaderItems.Close()
		datareaderItems = Nothing

		'search expenses
		'---------------------------------------------------------------------------------------------------------------
        mstrSQLQuery = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt, BETax1_Rate, BETax2_Rate, BETax3_Rate, PercentComplete, ExpID "
        mstrSQLQuery = mstrSQLQuery & "FROM BudgetExpense WHERE BudgetID = '" & Replace(pstrEstimateID, "'", "''") & "';"

        objCommand.CommandText = mstrSQLQuery

        datareaderItems = objCommand.ExecuteReader

		mintCounter2 = 0
		Do While datareaderItems.Read
            mdblMIAmt = 0.0
            mdblTax = 0.0
            mdblTaxAmt = 0.0
            mdblTot = 0.0
            mdblTotalAmount = 0.0

            drMI4 = f_dtManInv.NewRow
            fp_AddListEntry()

            fs_MIDescription.Item(mintCounter) = datareaderItems("BEDescription") & ""
            If Not IsDBNull(datareaderItems("BEUnits")) And Not IsDBNull(datareaderItems("BEAmt")) Then
                If Not IsDBNull(datareaderItems("PercentComplete")) Then
                    mdblMIAmt = CDbl(datareaderItems("BEUnits")) * CDbl(datareaderItems("BEAmt"))
                    If Not IsDBNull(datareaderItems("BEMarkUp")) Then
                        ' BEMarkUp is a percentage added to units times amount. For example, 2
                        ' units at 100 with a 10 markup gives 220.
                        mdblMIAmt = mdblMIAmt * (1 + (datareaderItems("BEMarkUp") / 100))
                    End If

                    fd_Units.Item(mintCounter) = datareaderItems("BEUnits")

                    fd_Rate.Item(mintCounter) = datareaderItems("BEAmt")

                    If Not IsDBNull(datareaderItems("BETax1_Rate")) Then
                        mdblTax = CDbl(datareaderItems("BETax1_Rate"))
                    End If
                    ' Up to three tax rates are added into one percentage, and null rates are
                    ' skipped. For example, rates of 5 and 3 give 8.
                    If Not IsDBNull(datareaderItems("BETax2_Rate")) Then
                        mdblTax = mdblTax + datareaderItems("BETax2_Rate")
                    End If
                    If Not IsDBNull(datareaderItems("BETax3_Rate")) Then
                        mdblTax = mdblTax + datareaderItems("BETax3_Rate")
                    End If

                    mdblTot = mdblMIAmt * (1 + (mdblTax / 100))
                    mdblTaxAmt = mdblMIAmt * (mdblTax / 100)

                    ' Continuing the example with PercentComplete 50: the tax amount is 220 * 0.08
                    ' = 17.6, and the total is (220 + 17.6) * 0.50 = 118.8, which replaces the
                    ' full total in mdblTot.
                    mdblTotalAmount = (mdblMIAmt + mdblTaxAmt) * (CDbl(datareaderItems("PercentComplete")) / 100.0)
                    mdblTot = mdblTotalAmount

                    fs_PercentComplete.Item(mintCounter) = datareaderItems("PercentComplete") & ""

                    mdblMIAmt = FormatNumber(mdblMIAmt, -1, , , )
                    mdblTot = FormatNumber(mdblTot, -1, , , )
                    mdblTaxAmt = FormatNumber(mdblTaxAmt, -1, , , )
                    mdblTax = FormatNumber(mdblTax, -1, , , )
                    mdblTotalAmount = FormatNumber(mdblTotalAmount, -1, , , ) '*** Use for table.

                    fs_MIAmt.Item(mintCounter) = CStr(mdblMIAmt)
                    fd_MITot.Item(mintCounter) = CStr(mdblTot)
                    ' The list keeps the percent-complete share of the pre-tax amount (220 * 0.50
                    ' = 110) and of the tax (17.6 * 0.50 = 8.8). The row keeps the full amount and
                    ' the full tax.
                    fd_MIPercentCompleteToTal.Item(mintCounter) = CDbl(mdblMIAmt * (CDbl(datareaderItems.Item("PercentComplete")) / 100.0))
                    fd_MITax.Item(mintCounter) = mdblTax
                    fd_MITaxAmt.Item(mintCounter) = CDbl(mdblTaxAmt * (CDbl(datareaderItems.Item("PercentComplete")) / 100.0))
                    fs_ItemID.Item(mintCounter) = datareaderItems.Item("ExpID") & ""
                    fs_ItemType.Item(mintCounter) = "0"
                Else
                    mdblMIAmt = CDbl(datareaderItems("BEUnits")) * CDbl(datareaderItems("BEAmt"))

                    ' With no percent complete, the full amount is billed. The markup, tax and
                    ' totals below are worked out the same way as in the percent branch, but
                    ' without the percentage factor.
                    mdblTotalAmount = mdblMIAmt

                    If Not IsDBNull(datareaderItems("BEMarkUp")) Then
                        mdblMIAmt = mdblMIAmt * (1 + (datareaderItems("BEMarkUp") / 100))
                    End If

                    fd_Units.Item(mintCounter) = datareaderItems("BEUnits")

                    fd_Rate.Item(mintCounter) = datareaderItems("BEAmt")

                    If Not IsDBNull(datareaderItems("BETax1_Rate")) Then
                        mdblTax = CDbl(datareaderItems("BETax1_Rate"))
                    End If
                    If Not IsDBNull(datareaderItems("BETax2_Rate")) Then
                        mdblTax = mdblTax + datareaderItems("BETax2_Rate")
                    End If
                    If Not IsDBNull(datareaderItems("BETax3_Rate")) Then
                        mdblTax = mdblTax + datareaderItems("BETax3_Rate")
                    End If

                    mdblTot = mdblMIAmt * (1 + (mdblTax / 100))
                    mdblTaxAmt = mdblMIAmt * (mdblTax / 100)

                    fs_PercentComplete.Item(mintCounter) = ""

                    mdblMIAmt = FormatNumber(mdblMIAmt, -1, , , )
                    mdblTot = FormatNumber(mdblTot, -1, , , )
                    mdblTaxAmt = FormatNumber(mdblTaxAmt, -1, , , )
                    mdblTax = FormatNumber(mdblTax, -1, , , )
                    mdblTotalAmount = FormatNumber(mdblTotalAmount, -1, , , ) '*** Use for table.

                    fs_MIAmt.Item(mintCounter) = CStr(mdblMIAmt)
                    fd_MITot.Item(mintCounter) = CStr(mdblTot)
                    fd_MIPercentCompleteToTal.Item(mintCounter) = CDbl(mdblMIAmt)
                    fd_MITax.Item(mintCounter) = mdblTax
                    fd_MITaxAmt.Item(mintCounter) = mdblTaxAmt
                    fs_ItemID.Item(mintCounter) = datareaderItems.Item("ExpID") & ""
                    fs_ItemType.Item(mintCounter) = "0"
                End If
            End If

            ' These values are set after both branches, so an expense with null units or amount
            ' still gets its flag, ID and type.
            fb_ExpFlag.Item(mintCounter) = True
            fb_Memo.Item(mintCounter) = ""
            fs_ItemID.Item(mintCounter) = datareaderItems.Item("ExpID") & ""
            fs_ItemType.Item(mintCounter) = "0"

            drMI = f_dtManInv.NewRow
            drMI.Item("Description") = datareaderItems.Item("BEDescription") & ""
            If mdblMIAmt <> 0 Then drMI.Item("Amount") = CStr(mdblMIAmt)
            If (datareaderItems("PercentComplete") & "") <> "" Then
                drMI.Item("PercentComplete") = CDbl(datareaderItems("PercentComplete") & "")
            End If
            drMI.Item("Taxpercent") = mdblTax
            drMI.Item("TaxAmt") = mdblTaxAmt
            ' TotalAmt is written only when the amount is non-zero. Otherwise it stays unset, like
            ' Amount.
            If mdblMIAmt <> 0 Then drMI.Item("TotalAmt") = CStr(mdblTot)
            drMI.Item("ArrayNum") = mintCounter
            drMI.Item("ExpFlag") = -1
            drMI.Item("ItemUnits") = fd_Units.Item(mintCounter)
            drMI.Item("ItemRate") = fd_Rate.Item(mintCounter)
            drMI.Item("ManInvItemID") = datareaderItems.Item("ExpID") & ""
            drMI.Item("ManInvItemType") = "0"

            fi_LastRowNum = mintCounter + 1
            fi_RowNum = mintCounter + 1
            mintCounter = mintCounter + 1

            f_dtManInv.Rows.Add(drMI)
		Loop
		datareaderItems.Close()
		datareaderItems = Nothing

        ' The deduction row is added only when a project is entered, because both sums are
        ' filtered on that project ID.
        If txtProjectID.Text.Trim <> "" Then '**********************************************************************************

            ' Sums invoice bill amounts over the project's transactions that have no PayID and
            ' whose invoice number is not '0'. The next query sums the retainer amounts applied
            ' over the same rows.
            mstrSQLQuery = "SELECT SUM(TransactionInvBillAmt) FROM TransactionTable WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            mdblAmountBilled = gf_ExecuteQueryScalar(mstrSQLQuery, Session("cnGlobal"), "0")

            mstrSQLQuery = "SELECT SUM(InvRetainerAmtApplied) FROM TransactionTable WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            mdblAmountRetainer = gf_ExecuteQueryScalar(mstrSQLQuery, Session("cnGlobal"), "0")

            ' Billed and retainer amounts are added together and negated, so the row reduces the
            ' invoice. For example, 1000 billed and 200 retainer give -1200.
            mdblLessAmountBilled = (mdblAmountBilled + mdblAmountRetainer) * -1.0

            drMI4 = f_dtManInv.NewRow
            drMI4.Item("Description") = "Less Amount Billed"

            fp_AddListEntry()

            fs_MIDescription.Item(mintCounter) = "Less Amount Billed"

            If mdblLessAmountBilled <> 0 Then
                drMI4.Item("Amount") = CStr(mdblLessAmountBilled)
                ' The row stores the amount as plain number text, while the list stores it as
                ' currency text.
                fs_MIAmt.Item(mintCounter) = FormatCurrency(CStr(mdblLessAmountBilled), , , , )
            Else
                ' A zero amount is stored as 0 in the row and as "0" in the
                ' list. A non-zero amount is stored as plain number text in the row and as
                ' currency text in the list.
                drMI4.Item("Amount") = 0
                fs_MIAmt.Item(mintCounter) = "0"
            End If
            ' The deduction row has no tax, so its tax cells are set to DBNull instead of 0.
            drMI4.Item("Taxpercent") = DBNull.Value
            drMI4.Item("TaxAmt") = DBNull.Value
            If mdblLessAmountBilled <> 0 Then
                drMI4.Item("TotalAmt") = CStr(mdblLessAmountBilled)
                fd_MITot.Item(mintCounter) = FormatCurrency(CStr(mdblLessAmountBilled), , , , )
            Else
                drMI4.Item("TotalAmt") = 0
                fd_MITot.Item(mintCounter) = 0
            End If
            drMI4.Item("ArrayNum") = mintCounter
            drMI4.Item("ExpFlag") = -1
            fi_LastRowNum = mintCounter + 1
            fi_RowNum = mintCounter + 1
            mintCounter = mintCounter + 1

            f_dtManInv.Rows.Add(drMI4)

        End If '************************************************************************************************************
		' The grid is filled only after every row has been added to the table. Setting
		' SelectedIndex to -1 then clears any row selection left over from before.
		fp_PopulateManualInvoiceGrid(0, False)
		grdManualInv.SelectedIndex = -1
        Session("MInvmyTable") = f_dtManInv

		'get misc amt, grid populated at save
		mskMisc.Text = FormatCurrency(gf_ExecuteQueryScalar("SELECT SUM(BudgetMiscAmt) FROM Budget WHERE BudgetID = '" & Replace(pstrEstimateID, "'", "''") & "';", Session("cnGlobal"), "0"), gs_DecimalPlacesForAmounts, , , )

		' Totals are recalculated after the misc amount is placed in mskMisc. The project details
		' are then refreshed.
		fp_CalcArrayTotsLoop()
        fs_getSelProjectDetail()

    End Sub

    ''' <summary>
    ''' Loads an earlier invoice by its transaction ID. An empty ID returns at once. Because of On
    ''' Error Resume Next, an ID string that is not a valid GUID does not raise an error, and
    ''' execution goes on to the next statement.
    ''' </summary>
    Private Sub fp_CreateInvFromExistingInv(ByVal pstrTransactionID As String)
        On Error Resume Next

        '---------------------------------------------------------------------------------------------------
        ' Choose Previous Invoice
        '---------------------------------------------------------------------------------------------------
        If pstrTransactionID = "" Then Exit Sub
        Dim gidInvToExport As Guid
        gidInvToExport = New Guid(pstrTransactionID)
        ' fp_GetOldInv does the actual loading, keyed by the parsed GUID.
        fp_GetOldInv(gidInvToExport)
    End Sub

    ''' <summary>
    ''' Loads the chosen budget's lines, then rearranges the panels so the load section is
    ''' displayed.
    ''' </summary>
    Protected Sub ddBudget_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddBudget.SelectedIndexChanged
        fp_CreateInvFromBudget(ddBudget.SelectedValue.Trim)

        fp_SetPannelLoadFromVisible()
    End Sub

    ''' <summary>
    ''' Shows the load panel at a fixed position and moves the grid, the main panel and the memo
    ''' panel down to fixed pixel offsets below it. It also resets the toggle image.
    ''' </summary>
    Private Sub fp_SetPannelLoadFromVisible()
        'Set panel location.
        pnlMainLoad.Style.Item("display") = "block"

        pnlMainLoad.Style.Item("top") = "119px"
        pnlMainLoad.Style.Item("left") = "3px"
        dvGrdMI.Style.Item("top") = "250px"

        ' These offsets are fixed pixel values set for the load panel being displayed above the
        ' grid.
        pnlMain.Style.Item("top") = "589px"

        pnlMemo.Style.Item("top") = "689px"

        'Set button to initial state.
        Dim imageBtnShowFrom As New HtmlControls.HtmlImage
        ' FindControl returns Nothing when no control has that ID, so the image is changed only
        ' when the control is found.
        imageBtnShowFrom = CType(Me.Page.FindControl("imgShowFRomDetail1"), HtmlControls.HtmlImage)
        If Not imageBtnShowFrom Is Nothing Then
            imageBtnShowFrom.Src = "../Images/Buttons/Minus.gif"
        End If
    End Sub
End Class
