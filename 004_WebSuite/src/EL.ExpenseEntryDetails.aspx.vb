' Fills the expense entry edit panel from the row selected in the expense grid.
' GetExpenseEntryDetails switches the page to edit mode, takes the entry ID from the selected grid
' row, loads that entry joined to its project over the session's OleDb connection, and copies its
' fields into the date lists, text boxes and check boxes. It then sets whether save and delete are
' enabled from the entry's billed and posted state, session permission flags and the closing date.
' Account IDs are resolved through a session table and the currency through a second query.
' Several loaded values are also kept in session keys, and the workflow links are pointed at this
' entry.
#Region " Imports "
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
#End Region

Partial Class EL1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs whether or not a row is selected: the view mode and edit panel are set first, so even
    ''' the empty-filter branch leaves the page in edit mode.
    ''' </summary>
    Private Sub GetExpenseEntryDetails()

        Session("ViewMode") = "Edit"
        Call fp_HideEditPanel(False)

        ' An empty employee/project filter means nothing can be shown, so the grid is hidden, the
        ' message box is shown and the totals panel is hidden with its checkbox cleared.
        If txtEmpProj.Text = String.Empty Then
            gridEL.Visible = False
            gridEL.Style.Add("display", "none")
            gridEL.Style.Add("top", "640px")
            txtMsg.Style.Add("display", "block")
            pnlTotal.Style.Item("visibility") = "hidden"
            pnlTotal.Style.Item("display") = "none"
            chkShowTotals.Checked = False
        Else

            ' If the grid has rows but none is selected, the first row becomes the selection, so
            ' the panel always reflects some entry when data exists.
            If gridEL.Items.Count > 0 Then
                If gridEL.SelectedItem Is Nothing Then
                    gridEL.SelectedIndex = 0
                End If
            End If

            ' The page size is set from the rows list before the ID is read; an empty grid still
            ' has no selected item, and the method stops here.
            gridEL.PageSize = ddRows.SelectedValue
            If gridEL.SelectedItem Is Nothing Then Exit Sub
            ' The third cell holds the entry ID as text. It must be non-empty and parse as a Guid,
            ' or nothing below runs.
            Dim sID As String = gridEL.SelectedItem.Cells(2).Text

            'get name from Grid
            If sID = String.Empty Then Exit Sub
            Dim gELID As Guid
            If Not Guid.TryParse(sID, gELID) Then Exit Sub
            Dim dtEL As New System.Data.DataTable
            Dim sSQL As String = ""
            Dim dDate, dDatePaid As Date
            Dim stmpEmpProj2 As String = String.Empty
            Dim sNote As String = String.Empty

            ' Both branches query through the same OleDb connection. For JET the ID is written as
            ' a {guid {...}} literal; for any other provider it is written as a quoted, braced
            ' string.
            If UCase(Session("gs_DataProvider")) = "JET" Then

                sSQL = "SELECT Project.ProjectName, ExpenseLog.CurrencyID AS CurrencyID, * FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID WHERE ExpenseLog.ELID={guid {" & sID & "}};"
                dtEL = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, CInt(Session("MaximumRecords")), False)
            Else ' IS SQL

                sSQL = "SELECT Project.ProjectName, ExpenseLog.CurrencyID AS CurrencyID, * FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID WHERE ExpenseLog.ELID='{" & sID & "}';"
                dtEL = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, CInt(Session("MaximumRecords")), False)
            End If

            txtELID.Text = sID
            ' Column positions count the two leading columns (ProjectName, CurrencyID) that come
            ' before the expanded ExpenseLog columns. This expects the query to return the entry's
            ' row, because every read below uses row 0. Column 13 is read as the entry date and
            ' later compared against the closing date.
            dDate = dtEL.Rows(0).Item(13)
            ddMonth2.SelectedValue = dDate.Month
            ddDay2.SelectedValue = dDate.Day
            ddYear2.SelectedValue = dDate.Year
            ' A null column 38 means no paid date, so the lists fall back to their MM/DD/YYYY
            ' placeholder items.
            If Not IsDBNull(dtEL.Rows(0).Item(38)) Then
                dDatePaid = dtEL.Rows(0).Item(38)
                ddMonthPaid.SelectedValue = dDatePaid.Month
                ddDayPaid.SelectedValue = dDatePaid.Day
                ddYearPaid.SelectedValue = dDatePaid.Year
            Else
                ddMonthPaid.SelectedValue = "MM"
                ddDayPaid.SelectedValue = "DD"
                ddYearPaid.SelectedValue = "YYYY"
            End If

            stmpEmpProj2 = dtEL.Rows(0).Item(4)
            'get employee name from dept employee table since this might change if the data was imported


            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                txtEmpProj2.Text = dtEL.Rows(0).Item(4)
                txtProjectName.Text = dtEL.Rows(0).Item("ProjectName")

                txtEmpProj.Text = dtEL.Rows(0).Item(3)

            Else
                txtEmpProj2.Text = dtEL.Rows(0).Item(3)
                txtEmpProj.Text = dtEL.Rows(0).Item(4)
                txtProjectName.Text = dtEL.Rows(0).Item("ProjectName")

            End If

            ' The session keeps column 3 under PreviousEmpID whatever the view mode, alongside the
            ' loaded expense, units, cost and markup under their own Previous… keys.
            Session("PreviousEmpID") = dtEL.Rows(0).Item(3)

            'Get Expense Name
            txtExpense.Text = dtEL.Rows(0).Item(5)
            Session("PreviousExpID") = dtEL.Rows(0).Item(5)

            txtELDescription.Text = dtEL.Rows(0).Item(6)
            txtUnits.Text = dtEL.Rows(0).Item("ELUnits")
            Session("PreviousELUnits") = dtEL.Rows(0).Item("ELUnits")
            txtCost.Text = dtEL.Rows(0).Item(7)
            Session("PreviousELCost") = dtEL.Rows(0).Item("ELCost")
            txtMU.Text = dtEL.Rows(0).Item("ELMarkup")
            Session("PreviousMarkUP") = dtEL.Rows(0).Item("ELMarkup")
            txtchgAmt.Text = dtEL.Rows(0).Item("ELChgAmt")
            ' The values typed for the entry shown before (hdnActual…, which the save reads before the boxes) are not this one's.
            hdnActualChargeAmt.Value = "" : hdnActualForeignAmount.Value = "" : hdnActualForeignCost.Value = "" : hdnActualMU.Value = "" : hdnActualUnits.Value = ""


            txtELTax1.Text = dtEL.Rows(0).Item("ELTax1")
            txtELTax2.Text = dtEL.Rows(0).Item("ELTax2")
            txtELTax3.Text = dtEL.Rows(0).Item("ELTax3")
            txtELPurchaseTaxRate.Text = dtEL.Rows(0).Item("PurchaseTaxRate")

            sNote = dtEL.Rows(0).Item("ELMemo") & ""
            ' Only a non-empty memo is passed to CRTF2Text. A null memo becomes "" through the
            ' concatenation and is shown blank.
            If sNote <> "" Then sNote = CRTF2Text(sNote)
            txtELMemo.Text = sNote

            ' Each flag checkbox is set only when its column is non-null, so a null flag leaves
            ' the checkbox as it was from the previously shown entry.
            If Not IsDBNull(dtEL.Rows(0).Item("ELBillable")) Then
                chkBillable.Checked = dtEL.Rows(0).Item("ELBillable")
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("ELPosted")) Then
                chkApproved.Checked = dtEL.Rows(0).Item("ELPosted")
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("Reimbursable")) Then
                chkReimb.Checked = dtEL.Rows(0).Item("Reimbursable")
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("ELPaid")) Then
                chkPaid.Checked = dtEL.Rows(0).Item("ELPaid")
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("ELFlag1")) Then
                chkFlag1.Checked = dtEL.Rows(0).Item("ELFlag1")
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("ELFlag2")) Then
                chkFlag2.Checked = dtEL.Rows(0).Item("ELFlag2")
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("ELFlag3")) Then
                chkFlag3.Checked = dtEL.Rows(0).Item("ELFlag3")
            End If

            'added 7/13/07 these checkboxes
            If chkPaid.Checked = True Then
                chkReimb.Enabled = False
            Else
                chkReimb.Enabled = True
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("ApprovalStatus")) Then
                chkSubmit.Checked = dtEL.Rows(0).Item("ApprovalStatus")
            Else
                chkSubmit.Checked = False
            End If


            ' Billed status "P" ties save and delete solely to gi_ELAllowBilledEdit. Any other
            ' status, or null, only turns them on when the update and delete permissions allow it,
            ' and never turns them off.
            If Not IsDBNull(dtEL.Rows(0).Item("ELBilled")) Then
                If dtEL.Rows(0).Item("ELBilled") = "P" Then
                    chkBillStatus.Checked = True
                    If Session("gi_ELAllowBilledEdit") = False Then
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                    Else
                        cmdSave.Enabled = True
                        lnkSave.Enabled = True
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    End If
                Else
                    chkBillStatus.Checked = False
                    If Session("giELAllowUpdate") = True Then
                        cmdSave.Enabled = True
                        lnkSave.Enabled = True
                    End If
                    If Session("giELAllowDelete") = True Then
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    End If
                End If
            Else
                If Session("giELAllowUpdate") = True Then
                    cmdSave.Enabled = True
                    lnkSave.Enabled = True
                End If
                If Session("giELAllowDelete") = True Then
                    cmdDelete.Enabled = True
                    lnkDelete.Enabled = True
                End If
            End If

            ' An approved entry loses save and delete unless gi_ELAllowPostedEdit is set.
            If chkApproved.Checked = True Then
                If Session("gi_ELAllowPostedEdit") = False Then
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If

            End If
            ' This block can turn save back on after the one above turned it off. Example: an
            ' approved entry with status "P", posted edit off, billed edit and update on. The
            ' block above disables save, and this else branch enables save again while delete
            ' stays disabled.
            If chkApproved.Checked = True Then
                If Not IsDBNull(dtEL.Rows(0).Item("ELBilled")) AndAlso (dtEL.Rows(0).Item("ELBilled") <> "P" And dtEL.Rows(0).Item("ELBilled") <> "B") Then
                    If Session("gi_ELAllowPostedEdit") = False Then
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                    End If
                Else
                    If Session("gi_ELAllowBilledEdit") = True And Session("giELAllowUpdate") = True Then
                        cmdSave.Enabled = True
                        lnkSave.Enabled = True
                    End If
                End If

            End If


            ' Each tax box is hidden or shown with both display and visibility styles, and its
            ' label's Visible is set to match, according to its session flag.
            If Session("ShowTax1FieldforEE") = False Then
                txtELTax1.Style.Add("display", "none")
                txtELTax1.Style.Add("visibility", "hidden")
                lblELTax1.Visible = False
            Else
                txtELTax1.Style.Add("display", "block")
                txtELTax1.Style.Add("visibility", "visible")
                lblELTax1.Visible = True
            End If


            If Session("ShowTax2FieldforEE") = False Then
                txtELTax2.Style.Add("display", "none")
                txtELTax2.Style.Add("visibility", "hidden")
                lblELTax2.Visible = False
            Else
                txtELTax2.Style.Add("display", "block")
                txtELTax2.Style.Add("visibility", "visible")
                lblELTax2.Visible = True
            End If

            If Session("ShowTax3FieldforEE") = False Then
                txtELTax3.Style.Add("display", "none")
                txtELTax3.Style.Add("visibility", "hidden")
                lblELTax3.Visible = False
            Else
                txtELTax3.Style.Add("display", "block")
                txtELTax3.Style.Add("visibility", "visible")
                lblELTax3.Visible = True
            End If

            'Populate additional info
            If Not IsDBNull(dtEL.Rows(0).Item("ELBillable")) Then chkBillable.Checked = dtEL.Rows(0).Item("ELBillable") & ""
            txtClassification.Text = dtEL.Rows(0).Item("Classification") & ""

            ' Status "L" locks the panel and then also disables the four status checkboxes after
            ' fp_SetSecurity runs. Every other case unlocks the panel before calling
            ' fp_SetSecurity.
            If Not IsDBNull(dtEL.Rows(0).Item("ELBilled")) Then
                If dtEL.Rows(0).Item("ELBilled") = "L" Then
                    Call fp_LockForEdit(True)
                    Call fp_SetSecurity()
                    chkBillable.Enabled = False
                    chkPaid.Enabled = False
                    chkApproved.Enabled = False
                    chkReimb.Enabled = False
                Else
                    Call fp_LockForEdit(False)
                    Call fp_SetSecurity()
                End If
            Else
                Call fp_LockForEdit(False)
                Call fp_SetSecurity()
            End If

            Dim strExpenseAccountID As String = vbNullString
            Dim strIncomeAccountID As String = vbNullString

            strIncomeAccountID = ""
            strExpenseAccountID = ""

            ' Null account IDs become "", which skips the lookup below.
            If Not IsDBNull(dtEL.Rows(0).Item("IncomeAccountID")) Then
                strIncomeAccountID = dtEL.Rows(0).Item("IncomeAccountID")
            Else
                strIncomeAccountID = ""
            End If

            If Not IsDBNull(dtEL.Rows(0).Item("ExpenseAccountID")) Then
                strExpenseAccountID = dtEL.Rows(0).Item("ExpenseAccountID")
            Else
                strExpenseAccountID = ""
            End If

            ' The lookup runs only when the session holds a non-empty account table. Both account
            ' boxes are cleared first, so an ID that is empty or equal to 12000 leaves its box
            ' blank.
            If Not Session("ELIncomeExpenseAccountTableAJAX") Is Nothing Then

                Dim tblIncomeExpenseAccountsAJAX As DataTable
                Dim rowTES1Details As DataRow
                tblIncomeExpenseAccountsAJAX = Session("ELIncomeExpenseAccountTableAJAX")

                If Not tblIncomeExpenseAccountsAJAX Is Nothing Then

                    If tblIncomeExpenseAccountsAJAX.Rows.Count > 0 Then

                        txtIncomeAccount.Text = ""
                        txtExpenseAccount.Text = ""

                        If strIncomeAccountID <> "" Then
                            If strIncomeAccountID <> "12000" Then
                                Try
                                    ' Select returns an empty array when no AccountID matches, and
                                    ' indexing it throws. The catch then shows the raw ID instead
                                    ' of the table's ID column.
                                    rowTES1Details = tblIncomeExpenseAccountsAJAX.Select("AccountID='" & strIncomeAccountID & "'")(0)
                                    txtIncomeAccount.Text = rowTES1Details("ID")
                                Catch ex As Exception
                                    txtIncomeAccount.Text = strIncomeAccountID
                                End Try
                            End If
                        End If

                        If strExpenseAccountID <> "" Then
                            If strExpenseAccountID <> "12000" Then
                                Try
                                    rowTES1Details = tblIncomeExpenseAccountsAJAX.Select("AccountID='" & strExpenseAccountID & "'")(0)
                                    txtExpenseAccount.Text = rowTES1Details("ID")
                                Catch ex As Exception
                                    txtExpenseAccount.Text = strExpenseAccountID
                                End Try
                            End If
                        End If

                        rowTES1Details = Nothing

                    End If

                End If
                tblIncomeExpenseAccountsAJAX = Nothing

            End If

            TxtCstm1.Text = dtEL.Rows(0).Item("Other1") & ""
            TxtCstm2.Text = dtEL.Rows(0).Item("Other2") & ""
            TxtCstm3.Text = dtEL.Rows(0).Item("Other3") & ""

            Try

                ' Null columns concatenate to "", which is not "0", so a null ELXtra or show-memo
                ' flag checks its box.
                If (dtEL.Rows(0).Item("ELXtra") & "" = "0") Then
                    chkELXtra.Checked = False
                Else
                    chkELXtra.Checked = True
                End If

                If (dtEL.Rows(0).Item("ShowMemoOnInvoice") & "" = "0") Then
                    chkShowELMemoOnInvoice.Checked = False
                Else
                    chkShowELMemoOnInvoice.Checked = True
                End If

                If (dtEL.Rows(0).Item("ShowMemoOnJournal") & "" = "0") Then
                    chkShowELMemoOnJournal.Checked = False
                Else
                    chkShowELMemoOnJournal.Checked = True
                End If

                Dim dForeignAmount As Decimal = 0
                Dim sForeignCurrencySymbol As String = ""
                Dim sForeignCurrencyAbbreviation As String = ""
                Dim sForeignCurrencyID As String = ""
                Dim sForeignCurrencyMultiplier As String = ""
                Dim rows As DataRowCollection


                'Check if Currency ID field is populated

                If Not IsDBNull(dtEL.Rows(0).Item("CurrencyID")) Then

                    ' The currency row is looked up with the same provider-specific Guid syntax as
                    ' the entry query. The first returned row supplies the multiplier, symbol and
                    ' country.
                    sSQL = "SELECT Country,CurrencySymbol,CurrencyID,CurrentMultiplier FROM CurrencyMultiplier WHERE "

                    If (Session("gs_DataProvider").ToString.ToUpper = "SQL") Then
                        sSQL = sSQL & " CurrencyID = '{" & dtEL.Rows(0).Item("CurrencyID").ToString & "}';"
                    Else
                        sSQL = sSQL & " CurrencyID = {guid {" & dtEL.Rows(0).Item("CurrencyID").ToString & "}};"
                    End If

                    rows = Nothing
                    rows = gf_GetDataRows(sSQL)

                    sForeignCurrencyID = dtEL.Rows(0).Item("CurrencyID").ToString
                    sForeignCurrencyMultiplier = rows(0).Item("CurrentMultiplier") & ""
                    sForeignCurrencySymbol = rows(0).Item("CurrencySymbol") & ""
                    sForeignCurrencyAbbreviation = rows(0).Item("Country") & ""

                    ' The currency list is matched on a value built as "ID|multiplier|symbol". If
                    ' no item has that exact value, FindByValue returns Nothing, IndexOf gives -1,
                    ' and the list ends up with no selection.
                    ddELCurrency.SelectedIndex = ddELCurrency.Items.IndexOf(ddELCurrency.Items.FindByValue(sForeignCurrencyID & "|" & sForeignCurrencyMultiplier & "|" & sForeignCurrencySymbol))
                    rows = Nothing
                    sSQL = ""

                Else

                    ddELCurrency.SelectedIndex = 0

                End If

                txtForeignCost.Text = dtEL.Rows(0).Item("ELCostForeign") & ""

                ' The foreign amount is taken out of purchase tax, then has markup and the three
                ' taxes applied. Example: 2 units at foreign cost 55 with a 10% purchase tax give
                ' 110 / 1.1 = 100. A 20% markup gives 120, and taxes of 5, 0 and 0 give 126.
                dForeignAmount = dtEL.Rows(0).Item("ELUnits") * dtEL.Rows(0).Item("ELCostForeign") / (1 + gf_ConvertNumToUSDecimal(txtELPurchaseTaxRate.Text.Trim) / 100)

                txtForeignAmount.Text = FormatNumber(dForeignAmount * (1 + dtEL.Rows(0).Item("ELMarkup") / 100) * (1 + ((dtEL.Rows(0).Item("ELTax1") + dtEL.Rows(0).Item("ELTax2") + dtEL.Rows(0).Item("ELTax3")) / 100)), gs_DecimalPlacesForAmounts, , TriState.UseDefault, TriState.UseDefault)

                If Not IsDBNull(dtEL.Rows(0).Item("CurrencyMultiplier")) Then
                    txtCurrencyMultiplier.Text = CDbl(dtEL.Rows(0).Item("CurrencyMultiplier"))
                End If

                ' The key is cleared first, so if anything earlier in this Try throws, it stays
                ' Nothing rather than keeping the previous entry's amount.
                Session("ELOriginalTotalAmount") = Nothing

                ' The eight values are passed in the order ELCost, ELUnits, ELMarkup, ELTax1,
                ' ELTax2, ELTax3, ELXtra, ELBillable, along with the contract entry from session.
                Dim strELFieldValues(7) As Object
                Dim objELFieldValues() As Object

                'ELCost, ELUnits, ELMarkup, ELTax1, ELTax2, ELTax3,ELXtra, ELBillable
                strELFieldValues(0) = dtEL.Rows(0).Item("ELCost")
                strELFieldValues(1) = dtEL.Rows(0).Item("ELUnits")
                strELFieldValues(2) = dtEL.Rows(0).Item("ELMarkup")
                strELFieldValues(3) = dtEL.Rows(0).Item("ELTax1")
                strELFieldValues(4) = dtEL.Rows(0).Item("ELTax2")
                strELFieldValues(5) = dtEL.Rows(0).Item("ELTax3")
                'ELXtra, ELBillable
                strELFieldValues(6) = dtEL.Rows(0).Item("ELXtra")
                strELFieldValues(7) = dtEL.Rows(0).Item("ELBillable")

                objELFieldValues = strELFieldValues
                Session("ELOriginalTotalAmount") = ff_ContractAmountSpentByCurrentEntry(Session("ExpPartofContract"), objELFieldValues, True)

            Catch ex As Exception

            End Try

            ' An entry dated on or before a non-blank closing date cannot be saved; delete is left
            ' as set above.
            If Not (Session("gs_ClosingDate") Is Nothing) Then

                If (Session("gs_ClosingDate").ToString.Trim <> "") Then
                    If (dDate <= CType(Session("gs_ClosingDate"), Date)) Then
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False

                    End If
                End If
            End If

            ' Lacking update permission turns save off last of all, overriding every earlier
            ' branch that enabled it.
            If Session("giELAllowUpdate") = False Then
                cmdSave.Enabled = False
                lnkSave.Enabled = False
            End If


            ' The row checkbox in the selected grid row is ticked to mark which entry the panel
            ' shows.
            CType(gridEL.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = True


            dtEL.Dispose()

            If (sID.ToString <> "") Then
                ' Both workflow controls open the same popup, passing this entry's ID as pTEID.
                lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & sID.ToString & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
                cmdWorkFlow.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & sID.ToString & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
            End If
            fp_PopulateClassification()
        End If
    End Sub

End Class
