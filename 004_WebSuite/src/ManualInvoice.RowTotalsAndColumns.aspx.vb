' Recalculates the manual invoice grid's line totals and writes them to a DataTable kept in
' Session under "MInvmyTable", and controls which grid columns are shown. fp_CalcRowTot reads each
' grid row's text boxes, check box and drop-downs. It fills per-index lists held as class fields
' (amount, tax, total, units, rate, accounts, expense flag), then writes those values into the
' session table. In edit mode it overwrites the table's rows by position; otherwise it appends a
' new table row for each filled grid row. The column methods split the grid into two sets: columns
' 5, 6, 8 and 9 are toggled directly, and the others are handed to the shared column chooser.
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Both branches compute the same figures for each row. Tax is the tax percent applied to the
    ''' amount, or only to the completed share of the amount when a percent complete is entered. The
    ''' row total is that completed share plus its tax. Rows with a blank description are skipped in
    ''' both branches, so the lists and table are only touched at the positions of filled rows.
    ''' </summary>
    Private Sub fp_CalcRowTot(Optional ByVal isRowUpdate As Boolean = False)

        'PURPOSE: Add row contents to the data table stored in the session
        'PARAMETERS: isRowUpdate - update the existing rows instead of clearing the table
        'LOGIC: Add content to Dataset

        Try
            Dim fs_MIAmtTemp As String
            Dim i As Int32
            ' These String locals hold numbers that are assigned and read back through implicit
            ' conversion, so each value passes through its text form between steps.
            Dim ls_Percomp As String = "0"
            Dim ls_Tax As String
            Dim lsPercentComtPlusAmt As String
            Dim TaxforPercent_Press As String

            ' The table object is taken from Session and written back to the same key later.
            ' Clearing it when isRowUpdate is False leaves the non-edit branch to rebuild it from
            ' the grid alone.
            f_dtManInv = Session("MInvmyTable")
            If isRowUpdate Then
                i = 0
            Else
                i = 0
                f_dtManInv.Clear()
            End If

            ' fi_LastRowNum starts at 0 here. Only the non-edit branch moves it, to the index of
            ' the last filled row it processed.
            fi_LastRowNum = i
            ' A missing grid leaves the table as loaded, or empty if it was just cleared. The
            ' ViewState flag "EditModeMI" picks between updating rows in place and appending new
            ' rows.
            If grdManualInv Is Nothing Then
            ElseIf Me.ViewState("EditModeMI") <> False Then

                For i = 0 To grdManualInv.Items.Count - 1

                    ' fp_AddListEntry is called only when i reaches the last grid index, so across
                    ' the loop it runs once, on the final row.
                    If grdManualInv.Items.Count - 1 <= i Then
                        fp_AddListEntry()
                    End If

                    Try

                        ' A blank description skips the row entirely, so its list entries and its
                        ' table row at index i keep whatever they held before.
                        If CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text = "" Then
                            Continue For
                        End If


                        ls_Percomp = "0"
                        fs_MIAmtTemp = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text & ""
                        If fs_MIAmtTemp = "" Then
                            fs_MIAmtTemp = "0"
                        End If
                        ls_Tax = CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text & ""
                        If ls_Tax = "" Then
                            ls_Tax = "0"
                        End If

                        'Taxable only on Percent Complete'
                        If Not IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                            ' Worked example: amount 200, tax 10 and percent complete 50 give 10 *
                            ' 0.01 * (200 * 50 / 100) = 10. Without a percent, the same row gives
                            ' 10 * 0.01 * 200 = 20.
                            TaxforPercent_Press = CDbl(ls_Tax) * 0.01 * (CDbl(fs_MIAmtTemp) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100))

                        Else
                            ' Taxable
                            TaxforPercent_Press = CDbl(ls_Tax) * 0.01 * CDbl(fs_MIAmtTemp)

                        End If

                        fd_MITaxAmt.Item(i) = CDbl(TaxforPercent_Press)
                        ' TaxAmt is overwritten on every processed row, so after the loop it shows
                        ' the tax of the last filled row only.
                        TaxAmt.Text = CDbl(TaxforPercent_Press)

                        'Only consider percent complete when the Percent Complete Number is entered
                        If Not IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                            ' calculate amount + TAx.
                            lsPercentComtPlusAmt = (CDbl(fs_MIAmtTemp) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100)) + CDbl(TaxforPercent_Press)


                            ' ls_Percomp is the amount before tax that counts toward the row.
                            ' Continuing the example, it is 100 with 50% complete, so the total is
                            ' 100 + 10 = 110. With no percent it is the full 200, and the total is
                            ' 200 + 20 = 220.
                            ls_Percomp = (CDbl(fs_MIAmtTemp) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100))

                        Else
                            lsPercentComtPlusAmt = CDbl(fs_MIAmtTemp) + CDbl(TaxforPercent_Press)


                            ls_Percomp = CDbl(fs_MIAmtTemp)

                        End If

                        fd_MITot.Item(i) = CDbl(lsPercentComtPlusAmt)

                        fd_MIPercentCompleteToTal.Item(i) = CDbl(ls_Percomp)

                        fs_MIDescription.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text

                        fs_ItemID.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewItemID"), TextBox).Text & ""

                        ' Units and rate are stored as the raw text typed in. In this branch they
                        ' are not normalised or defaulted first.
                        fd_Units.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text
                        fd_Rate.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text

                        f_AL_IncomeAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("DDIncAccntID"), DropDownList).SelectedValue
                        f_AL_ExpenseAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("ddExpAccntID"), DropDownList).SelectedValue


                        fs_MIAmt.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text
                        fs_PercentComplete.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text
                        fd_MITax.Item(i) = CDbl(ls_Tax)
                        fd_MITaxAmt.Item(i) = CDbl(TaxforPercent_Press)
                        fd_MITot.Item(i) = lsPercentComtPlusAmt

                        ' Set the expense flag based on the check box in Row

                        If (CType(grdManualInv.Items(i).FindControl("chkNewIsExpense"), CheckBox)).Checked = False Then
                            fb_ExpFlag.Item(i) = False
                        Else
                            fb_ExpFlag.Item(i) = True
                        End If

                        ' Edit mode writes into the existing table row at the grid row's position.
                        ' Row i of the session table must therefore already exist, and table rows
                        ' must stay in the same order as the grid rows.
                        f_dtManInv.Rows(i)("Description") = fs_MIDescription.Item(i) & ""

                        'Register ItemID
                        f_dtManInv.Rows(i)("ManInvItemID") = fs_ItemID.Item(i) & ""

                        'item type A (Account) is 0, item type I (Inventory) is 1
                        If fb_ExpFlag.Item(i) = True Then
                            ' An expense row is stored as item type "0" and a non-expense row as
                            ' "1". This value goes into ManInvItemType.
                            fs_ItemType.Item(i) = "0"
                        Else
                            fs_ItemType.Item(i) = "1"
                        End If

                        f_dtManInv.Rows(i)("ManInvItemType") = fs_ItemType.Item(i) & ""

                        f_dtManInv.Rows(i)("Amount") = fs_MIAmt.Item(i)
                        ' A blank percent clears the table's stored value.
                        If fs_PercentComplete.Item(i) & "" <> "" Then
                            f_dtManInv.Rows(i)("PercentComplete") = CDbl(fs_PercentComplete.Item(i) & "")
                        Else
                            f_dtManInv.Rows(i)("PercentComplete") = DBNull.Value
                        End If
                        f_dtManInv.Rows(i)("Taxpercent") = fd_MITax.Item(i)
                        f_dtManInv.Rows(i)("TaxAmt") = fd_MITaxAmt.Item(i)

                        If lsPercentComtPlusAmt.Trim = "" Then
                            f_dtManInv.Rows(i)("TotalAmt") = 0
                        Else
                            f_dtManInv.Rows(i)("TotalAmt") = CDbl(lsPercentComtPlusAmt)
                        End If

                        f_dtManInv.Rows(i)("ArrayNum") = i
                        f_dtManInv.Rows(i)("ExpFlag") = fb_ExpFlag.Item(i)
                        f_dtManInv.Rows(i)("ItemUnits") = fd_Units.Item(i)
                        f_dtManInv.Rows(i)("ItemRate") = fd_Rate.Item(i)
                        f_dtManInv.Rows(i)("IncomeAccountID") = f_AL_IncomeAccountID.Item(i)
                        f_dtManInv.Rows(i)("ExpenseAccountID") = f_AL_ExpenseAccountID.Item(i)
                        ' The Session entry is set again after each updated row, not once after
                        ' the loop.
                        Session("MInvmyTable") = f_dtManInv

                    Catch ex As Exception
                        ' Pass the error on to the caller
                        Throw
                    End Try

                Next

            Else

                ' No inner Try here, unlike the edit branch: any exception in a row (a missing
                ' control, an out-of-range list index, a bad conversion) reaches the outer Catch
                ' and skips every later row too, then is passed on to the caller.
                For i = 0 To grdManualInv.Items.Count - 1
                    'Handle empty row
                    If CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text = "" Then
                        Continue For
                    End If

                    ' In this branch fp_AddListEntry runs once for each filled row, before the
                    ' lists are written at index i.
                    fp_AddListEntry()

                    'added to convert any decimal to US number. It will take care of any issues while converting the data types from string to decimal or integers
                    Dim num As Double = 0.0
                    If grdManualInv.Items(i).FindControl("txtNewAmount") IsNot Nothing Then
                        ' Each numeric box is passed through
                        ' mdlGProc.gf_ConvertUSNumToGlobalDecimal, and the result is written back
                        ' into the box, so the grid also shows the normalised text. Text that
                        ' still fails Double.TryParse falls back to "0" for amount and tax. This
                        ' keeps the CDbl calls below from failing on those two fields.
                        CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text = mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text)
                        If Not Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text, num) Then CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text = "0"
                    End If
                    If grdManualInv.Items(i).FindControl("txtNewTaxPerc") IsNot Nothing Then
                        CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text = mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text)
                        If Not Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text, num) Then CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text = "0"
                    End If
                    If grdManualInv.Items(i).FindControl("txtNewPercentComplete") IsNot Nothing Then
                        CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text = mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text)
                        ' Percent complete, rate and units fall back to an empty string instead of
                        ' "0". A failed percent is then treated as not entered, and the full
                        ' amount is taxed.
                        If Not Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text, num) Then CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text = ""
                    End If
                    If grdManualInv.Items(i).FindControl("txtNewRate") IsNot Nothing Then
                        CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text = mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text)
                        If Not Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text, num) Then CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text = ""
                    End If
                    If grdManualInv.Items(i).FindControl("txtNewUnits") IsNot Nothing Then
                        CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text = mdlGProc.gf_ConvertUSNumToGlobalDecimal(CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text)
                        If Not Double.TryParse(CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text, num) Then CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text = ""
                    End If

                    ' From here the calculation matches the edit branch. The amount and tax text
                    ' have already been cleaned, so CDbl gets parseable text or "0".
                    ls_Percomp = "0"
                    fs_MIAmtTemp = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text & ""
                    If fs_MIAmtTemp = "" Then
                        fs_MIAmtTemp = "0"
                    End If
                    ls_Tax = CType(grdManualInv.Items(i).FindControl("txtNewTaxPerc"), TextBox).Text & ""
                    If ls_Tax = "" Then
                        ls_Tax = "0"
                    End If

                    'Taxable only on Percent Complete'
                    If Not IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                        TaxforPercent_Press = CDbl(ls_Tax) * 0.01 * (CDbl(fs_MIAmtTemp) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100))

                    Else
                        ' Taxable
                        TaxforPercent_Press = CDbl(ls_Tax) * 0.01 * CDbl(fs_MIAmtTemp)

                    End If

                    fd_MITaxAmt.Item(i) = CDbl(TaxforPercent_Press)
                    TaxAmt.Text = CDbl(TaxforPercent_Press)

                    'Only consider percent complete when the Percent Complete Number is entered
                    If Not IsDBNull(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) And CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                        ' calculate amount + TAx.
                        lsPercentComtPlusAmt = (CDbl(fs_MIAmtTemp) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100)) + CDbl(TaxforPercent_Press)


                        ls_Percomp = (CDbl(fs_MIAmtTemp) * (CDbl(CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text) / 100))

                    Else
                        lsPercentComtPlusAmt = CDbl(fs_MIAmtTemp) + CDbl(TaxforPercent_Press)


                        ls_Percomp = CDbl(fs_MIAmtTemp)

                    End If

                    fd_MITot.Item(i) = CDbl(lsPercentComtPlusAmt)

                    fd_MIPercentCompleteToTal.Item(i) = CDbl(ls_Percomp)

                    fs_MIDescription.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewDescription"), TextBox).Text

                    fd_Units.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewUnits"), TextBox).Text
                    fd_Rate.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewRate"), TextBox).Text

                    f_AL_IncomeAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("DDIncAccntID"), DropDownList).SelectedValue
                    f_AL_ExpenseAccountID.Item(i) = CType(grdManualInv.Items(i).FindControl("ddExpAccntID"), DropDownList).SelectedValue

                    fs_ItemID.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewItemID"), TextBox).Text & ""


                    fs_MIAmt.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewAmount"), TextBox).Text
                    fs_PercentComplete.Item(i) = CType(grdManualInv.Items(i).FindControl("txtNewPercentComplete"), TextBox).Text
                    fd_MITax.Item(i) = CDbl(ls_Tax)
                    fd_MITaxAmt.Item(i) = CDbl(TaxforPercent_Press)
                    fd_MITot.Item(i) = lsPercentComtPlusAmt

                    ' Set the expense flag based on the check box in Row

                    If (CType(grdManualInv.Items(i).FindControl("chkNewIsExpense"), CheckBox)).Checked = False Then
                        fb_ExpFlag.Item(i) = False
                    Else
                        fb_ExpFlag.Item(i) = True
                    End If

                    'Create new row of data table (needed for dynamic row numbering)
                    Dim drNew As System.Data.DataRow
                    ' A new row is built for every filled grid row. Because the table was cleared
                    ' unless isRowUpdate is True, the table holds only rows from the current grid.
                    drNew = f_dtManInv.NewRow

                    drNew("Description") = fs_MIDescription.Item(i) & ""

                    'Register ItemID
                    drNew("ManInvItemID") = fs_ItemID.Item(i) & ""

                    'item type A (Account) is 0, item type I (Inventory) is 1
                    If fb_ExpFlag.Item(i) = True Then
                        fs_ItemType.Item(i) = "0"
                    Else
                        fs_ItemType.Item(i) = "1"
                    End If

                    drNew("ManInvItemType") = fs_ItemType.Item(i) & ""

                    drNew("Amount") = fs_MIAmt.Item(i)
                    If fs_PercentComplete.Item(i) & "" <> "" Then
                        ' A blank percent complete is not assigned here, so the column keeps the
                        ' new row's default value.
                        drNew("PercentComplete") = CDbl(fs_PercentComplete.Item(i) & "")
                    End If
                    drNew("Taxpercent") = fd_MITax.Item(i)
                    drNew("TaxAmt") = fd_MITaxAmt.Item(i)

                    drNew("TotalAmt") = CDbl(lsPercentComtPlusAmt)

                    drNew("ArrayNum") = i
                    drNew("ExpFlag") = fb_ExpFlag.Item(i)
                    ' Blank units or rate are stored as 0 in the new row. The edit branch instead
                    ' copies the raw text.
                    If fd_Units.Item(i) <> "" Then
                        drNew("ItemUnits") = fd_Units.Item(i)
                    Else
                        drNew("ItemUnits") = 0
                    End If
                    If fd_Rate.Item(i) <> "" Then
                        drNew("ItemRate") = fd_Rate.Item(i)
                    Else
                        drNew("ItemRate") = 0
                    End If
                    ' Account IDs are copied only when the list entry is not DBNull.Value.
                    ' Otherwise the columns keep their defaults.
                    If f_AL_IncomeAccountID.Item(i) IsNot DBNull.Value Then drNew("IncomeAccountID") = f_AL_IncomeAccountID.Item(i)
                    If f_AL_ExpenseAccountID.Item(i) IsNot DBNull.Value Then drNew("ExpenseAccountID") = f_AL_ExpenseAccountID.Item(i)

                    ' Store the index in a class variable to use it here
                    fi_LastRowNum = i
                    ' Both class fields end up holding the grid index of the last filled row this
                    ' loop processed.
                    fi_RowNum = i

                    'Removes an empty rows so index numbers are dynamic
                    Dim iCount As Int16 = f_dtManInv.Rows.Count - 1
                    Dim x As Int16 = 0
                    ' The loop always checks the table's current last row. When that row's first
                    ' column converts to an empty string, it removes the row and moves down one.
                    ' Trailing blank rows are stripped this way, and the check against iCount < 0
                    ' stops before Rows(-1) on an emptied table. iCount and x are Int16, so the
                    ' table must stay under 32768 rows.
                    For x = 0 To iCount
                        If f_dtManInv.Rows(iCount).Item(0).ToString = "" Then
                            f_dtManInv.Rows.Remove(f_dtManInv.Rows(iCount))
                            iCount = iCount - 1
                            If iCount < 0 Then
                                Exit For
                            End If
                        End If
                    Next
                    'End of remove empty rows
                    drNew("ArrayNum") = f_dtManInv.Rows.Count 'Update index numbers if row removed

                    ' ArrayNum is reset to the row count just before adding, so it equals the
                    ' row's index after Rows.Add. For example, three rows with a blank last row
                    ' become two, and the new row gets ArrayNum 2 at index 2.
                    f_dtManInv.Rows.Add(drNew) 'Add row to dataset
                    Session("MInvmyTable") = f_dtManInv 'Update dataset
                Next
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Builds a "|"-separated list of header texts, each followed by "|", and passes it to the
    ''' shared column chooser under the "ManualInvoice" key. The hidden-title list is passed as an
    ''' empty string.
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()
        'Opens the column chooser to allow the user to modify the columns to be displayed
        'or hidden in a grid control. 

        Dim ls_NewColTitles As String = ""

        'Showing only these columns where user needs the information
        ls_NewColTitles = grdManualInv.Columns(0).HeaderText & "|"
        ls_NewColTitles &= grdManualInv.Columns(1).HeaderText & "|"
        ls_NewColTitles &= grdManualInv.Columns(2).HeaderText & "|"
        ls_NewColTitles &= grdManualInv.Columns(3).HeaderText & "|"
        ls_NewColTitles &= grdManualInv.Columns(4).HeaderText & "|"

        ' Columns 5, 6, 8 and 9 are left out of the chooser's list. Those are the columns
        ' fp_ShowHiddenGridColumns shows and hides as a group.
        ls_NewColTitles &= grdManualInv.Columns(7).HeaderText & "|"
        ls_NewColTitles &= grdManualInv.Columns(10).HeaderText & "|"
        ls_NewColTitles &= grdManualInv.Columns(11).HeaderText & "|"
        ls_NewColTitles &= grdManualInv.Columns(12).HeaderText & "|"

        'Opens the column chooser
        Dim ls_HiddenColTitles As String = ""
        ' The column indexes above must exist in grdManualInv, or the Columns lookups throw before
        ' the chooser opens.
        mdlGProc.gp_OpenColumnChooser(grdManualInv, Session, Page, "ManualInvoice", ls_HiddenColTitles, ls_NewColTitles, 310)


    End Sub

    ''' <summary>
    ''' Sets Visible on columns 5, 6, 8 and 9 together from pShowCol. The other columns are left
    ''' unchanged.
    ''' </summary>
    Public Sub fp_ShowHiddenGridColumns(ByVal pShowCol As Boolean)

        If pShowCol Then
            'Show hidden columns
            grdManualInv.Columns(5).Visible = True
            grdManualInv.Columns(6).Visible = True
            grdManualInv.Columns(8).Visible = True
            grdManualInv.Columns(9).Visible = True

        Else
            'Hide columns
            grdManualInv.Columns(5).Visible = False
            grdManualInv.Columns(6).Visible = False
            grdManualInv.Columns(8).Visible = False
            grdManualInv.Columns(9).Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Clicking the link only forwards to fp_ShowMoreGridColumns. It does no work of its own.
    ''' </summary>
    Private Sub LnkBtnShowMoreCols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkBtnShowMoreCols.Click

        'PURPOSE: This subroutine calls the column chooser to allow the user to modify the columns to be displayed
        'or hidden in the grid

        fp_ShowMoreGridColumns()

    End Sub
End Class
