' Loads a selected budget's header, its service and expense lines and their totals onto the Budget
' page, and switches which entry controls are shown. Choosing a budget runs
' fp_SelectBudgetDetails. It reads the header and sets edit rights, then fills the service grid
' and the expense grid. Each fill binds the current page of rows, stores that table in Session,
' and sums every line of the budget into totalLab or totalExp. It then calls fp_FillAmtGridColumn,
' which looks rows up in that Session table. The grand total is built only after both fills,
' because it reads those two fields. The class-level sSql, dt, cmd and dreader are shared and
' overwritten by each method.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Data.SqlTypes
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web

Partial Public Class Budget
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the employee list for an AJAX lookup and stores the table in
    ''' Session("BudgetEmployeeTableAJAX") instead of binding it. Errors are caught and ignored, so
    ''' a failed query leaves that Session entry unchanged.
    ''' </summary>
    Private Sub fp_FillEmployeeCombo()
        Try

            ' The two providers need different concatenation syntax. SQL uses + with coalesce, so
            ' a null name part becomes empty text. The other branch uses the & operator in
            ' Access-style SQL.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select EmployeeID,  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  coalesce(EmpTitle,'') as ID  "

            Else
                sSql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName & "" |. "" & EmpTitle as ID  "
            End If

            ' When the box is ticked, the IsSub filter is dropped and rows with IsSub set are
            ' listed too. Otherwise only rows with IsSub = 0 are listed. Either way, only Active
            ' rows are included.
            If chkShowVendors.Checked Then
                sSql = sSql + " from Employee WHERE Status ='Active'"
            Else
                sSql = sSql + " from Employee WHERE Status ='Active'and IsSub = 0"

            End If
            dt = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)
            Session("BudgetEmployeeTableAJAX") = dt
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Toggles the entry form between service fields (activity, hours, rate, cost rate) and expense
    ''' fields (expense code, units, cost, markup, taxes), based on which grid is showing. When the
    ''' service grid is hidden, the expense fields are shown.
    ''' </summary>
    Private Sub fp_ShowHideControls()

        If gridService.Visible = False Then

            lblAC.Visible = False
            txtact.Visible = False
            lnkactList.Visible = False
            lblAGID.Visible = False
            ddAGID.Visible = False
            lblHrs.Visible = False
            txtHrs.Visible = False
            lblRate.Visible = False
            txtRate.Visible = False
            lblEC.Visible = True
            txtExp.Visible = True
            lnkExpList.Visible = True
            lblXGID.Visible = True
            ddXGID.Visible = True
            lblUnit.Visible = True
            txtUnit.Visible = True
            lblCost.Visible = True
            txtCost.Visible = True
            lblMU.Visible = True
            txtMU.Visible = True

            ' The tax boxes are set only in this branch. In the service branch they keep whatever
            ' visibility they already had.
            lblTax1.Visible = True
            txtTax1.Visible = True
            lblTax2.Visible = True
            txtTax2.Visible = True
            lblTax3.Visible = True
            txtTax3.Visible = True

            lblCostRate.Visible = False
            TxtCostRate.Visible = False
            ' Getting rates from the activity only applies to service lines, so the option is
            ' disabled while expenses are being entered.
            chkGetRatesFromActivity.Enabled = False
        Else

            lblAC.Visible = True
            txtact.Visible = True
            lnkactList.Visible = True
            lblAGID.Visible = True
            ddAGID.Visible = True
            lblHrs.Visible = True
            txtHrs.Visible = True
            lblRate.Visible = True
            txtRate.Visible = True
            lblEC.Visible = False
            txtExp.Visible = False
            lnkExpList.Visible = False
            lblXGID.Visible = False
            ddXGID.Visible = False
            lblUnit.Visible = False
            txtUnit.Visible = False
            lblCost.Visible = False
            txtCost.Visible = False
            lblMU.Visible = False
            txtMU.Visible = False

            lblCostRate.Visible = True
            TxtCostRate.Visible = True
            chkGetRatesFromActivity.Enabled = True
        End If

    End Sub
    ''' <summary>
    ''' Order matters here. The budget is loaded and both grids are filled first, then the entry
    ''' form is reset and enabled, and then the form is prepared for a new activity.
    ''' </summary>
    Private Sub ddBudgetId_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles ddBudgetId.SelectedIndexChanged

        fp_SelectBudgetDetails()
        fp_CancelBud()
        fp_EnableControls()
        fp_AddActivity()

        ' The service tab is marked as selected to match fp_SelectBudgetDetails, which makes
        ' gridService the visible grid.
        Me.pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        Me.pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"
        txtCreatedby.Focus()

    End Sub
    ''' <summary>
    ''' Empties every entry field for both line types and clears the grid selections.
    ''' </summary>
    Private Sub fp_ClearControls()
        txtEmp.Text = ""
        ddEmpGroupId.SelectedValue = ""
        txtact.Text = ""
        ddAGID.SelectedValue = ""
        txtDesc.Text = ""
        txtHrs.Text = ""
        txtRate.Text = ""
        txtDone.Text = ""

        txtEmp.Text = ""
        ddEmpGroupId.SelectedValue = ""
        txtExp.Text = ""

        ddXGID.SelectedValue = ""
        txtDesc.Text = ""
        txtUnit.Text = ""
        txtCost.Text = ""
        txtMU.Text = ""

        txtTax1.Text = ""
        txtTax2.Text = ""
        txtTax3.Text = ""

        TxtOther1.Text = ""
        TxtOther2.Text = ""
        TxtOther3.Text = ""

        ' A SelectedIndex of -1 removes the highlighted row, so a later save is not tied to a
        ' previously selected line.
        gridService.SelectedIndex = -1
        GridExpense.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Loads the header of the chosen budget, applies the lock rules, fills both grids and shows
    ''' the grand total. The whole body runs inside a Try whose Catch is empty, so any failure stops
    ''' the remaining steps without a message.
    ''' </summary>
    Private Sub fp_SelectBudgetDetails()
        sSql = "Select * from Budget " & _
            "where BudgetID = ?"

        ' OleDb binds ? parameters by position, so the name "@BudgetID" only labels the value.
        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
        cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString())
        Try
            dreader = cmd.ExecuteReader()
            ' If more than one row matched, each row overwrites the fields, and the last one read
            ' stays on screen.
            While dreader.Read()
                txtBudgetDesc.Text = dreader("BudgetGroupDesc") & ""
                txtCreatedby.Text = dreader("EmployeeID") & ""
                ddStatus.SelectedValue = dreader("Status") & ""
                ddSFS.SelectedValue = dreader("FSID") & ""
                ddEFS.SelectedValue = dreader("FSExpID") & ""
                ' IsLocked is turned into text and then into a Boolean. A null value leaves the
                ' box unchecked.
                chkApprove.Checked = Not IsDBNull(dreader("IsLocked")) AndAlso CBool(dreader("IsLocked") & "")
                txtMiscAmt.Text = dreader("BudgetMiscAmt") & ""
            End While
            dreader.Close()
            dreader = Nothing

            'Lock controls when approved only for non Admin Users
            If chkApprove.Checked = True And Session("AllowUpdateApproved_Budget") = False Then
                ' Disable the Update and Delete controls
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                ' The approved-and-locked state is also kept in Session, so other handlers can
                ' check it without re-reading the checkbox.
                Session("chkApproveChkd") = True
                cmdDeleteBudget.Enabled = False
                lnkDeleteBudget.Enabled = False
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
                lnkAddNewAct.Enabled = False
                lnkAddNewExp.Enabled = False
                imgaddAct.Enabled = False
                imgaddExp.Enabled = False
                txtMiscAmt.Enabled = False
                chkApprove.Enabled = False
                gridService.Enabled = False
                GridExpense.Enabled = False
            Else
                Session("chkApproveChkd") = False
                ' Each button and link takes its enabled state directly from the user's Session
                ' rights, so the rights must be Booleans in Session.
                cmdUpdate.Enabled = Session("AllowUpdate_Budget")
                lnkUpdate.Enabled = Session("AllowUpdate_Budget")
                cmdDeleteBudget.Enabled = Session("AllowDelete_Budget")
                lnkDeleteBudget.Enabled = Session("AllowDelete_Budget")
                cmdDelete.Enabled = Session("DeleteRow_Budget")
                lnkDelete.Enabled = Session("DeleteRow_Budget")

                lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
                lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
                imgaddAct.Enabled = Session("AllowUpdate_Budget")
                imgaddExp.Enabled = Session("AllowUpdate_Budget")

                txtMiscAmt.Enabled = True
                chkApprove.Enabled = True
                gridService.Enabled = True
                GridExpense.Enabled = True
            End If

            ' The service grid is always the one shown after a budget loads. fp_ShowHideControls
            ' uses this to decide which entry fields to show.
            GridExpense.Visible = False
            gridService.Visible = True

            ' Both grids must be filled before the sum below, because filling them is what sets
            ' totalLab and totalExp.
            fp_FillServiceGrid()
            fp_FillExpenseGrid()

            ' An empty misc amount is set to 0 so that converting it to a Double does not fail.
            If txtMiscAmt.Text = "" Then
                txtMiscAmt.Text = 0
            End If

            Dim Misc As Double
            Dim tot As Double = 0

            ' If the text is not a number, the conversion throws, and the empty Catch skips the
            ' total and HideShowCombos.
            Misc = txtMiscAmt.Text

            ' Use unformatted variables because you concatenate the amounts through addition
            '  If not converting the amounts you will results like: 1st value---2nd value----RESULT and not the actual addition value
            tot = totalLab + Misc + totalExp

            ' set value with formatting so it can show with comma and decimals of the text field 
            txtTotal.Text = FormatCurrency(tot, Session("No_Decimals"))

            ' reset value with formatting so it can show with comma and decimals of the text field 
            txtMiscAmt.Text = FormatCurrency(txtMiscAmt.Text, Session("No_Decimals"))
            HideShowCombos()

        Catch ex As Exception
        Finally
            ' The reader is closed here as well, in case an exception was thrown before the normal
            ' Close ran.
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Binds the current page of service lines to gridService and sums the charged amount of every
    ''' service line in the budget into totalLab.
    ''' </summary>
    Private Sub fp_FillServiceGrid()

        Dim hrs, ratecharged, rowtotal, tax1, tax2, tax3 As Double
        Dim rowCount As Integer
        Dim TotCharged As Double = 0
        Dim Tax1_Rate As Double = 0
        Dim Tax2_Rate As Double = 0
        Dim Tax3_Rate As Double = 0
        Dim cmdextra As OleDbCommand

        Try

            ' COUNT(*) gives the budget's full number of activity rows. VirtualItemCount passes
            ' that to the DataGrid so it can show the right number of pages while only one page is
            ' bound.
            cmdextra = New OleDb.OleDbCommand("Select COUNT(*) FROM BudgetActivity where BudgetID = ?;", Session("cnGlobal"))
            cmdextra.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString())
            If Not IsDBNull(cmdextra.ExecuteScalar) Then
                rowCount = CType(cmdextra.ExecuteScalar, Integer)
            End If
            cmdextra.Dispose()
            gridService.VirtualItemCount = rowCount

            ' The budget ID is placed inside a quoted literal, with each single quote doubled so
            ' that a quote in the ID stays part of the value.
            sSql = "Select BAID, EmployeeID, EGID, ActivityID, AGID, BADescription,BAHours,BARate,PercentComplete,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate from BudgetActivity where BudgetID ='" & Replace(ddBudgetId.SelectedValue.ToString(), "'", "''") & "'"

            ' The query is saved before any ORDER BY is added, so it can be reused later with a
            ' different sort.
            Session("ls_BudgServSql") = sSql  'Save for later use...
            ' A saved sort clause is appended exactly as stored, so it must include its own
            ' leading space and ORDER BY. With no saved sort, the most recently updated lines come
            ' first.
            If Session("fs_BudgServOrderBy") <> "" Then

                sSql = sSql & Session("fs_BudgServOrderBy")
            Else
                sSql = sSql & " ORDER BY LastUpdated DESC"
            End If
            dt = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, gridService.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            ' The paged table is kept in Session for fp_FillAmtGridColumn, which runs later in
            ' this method.
            Session("ServiceTb") = dt
            mdlGProc.BindGrid(gridService, dt)

            ' A second query reads every line of the budget, not just the page shown, so the total
            ' covers the whole budget.
            sSql = "Select BAHours,BARate,BATax1_Rate,BATax2_Rate,BATax3_Rate from BudgetActivity where BudgetID = ?"

            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString())

            dreader = cmd.ExecuteReader()

            While dreader.Read()
                ' A null hours or rate value counts as 0, as the tax rates do.
                hrs = IIf(IsDBNull(dreader("BAHours")), 0, dreader("BAHours") & "")
                ratecharged = IIf(IsDBNull(dreader("BARate")), 0, dreader("BARate") & "")

                ' Each tax rate is a percentage, and a null rate is read as 0.
                Tax1_Rate = IIf(IsDBNull(dreader("BATax1_Rate")), 0, dreader("BATax1_Rate") & "")
                Tax2_Rate = IIf(IsDBNull(dreader("BATax2_Rate")), 0, dreader("BATax2_Rate") & "")
                Tax3_Rate = IIf(IsDBNull(dreader("BATax3_Rate")), 0, dreader("BATax3_Rate") & "")

                If Not IsDBNull(Tax1_Rate) Then
                    tax1 = Tax1_Rate / 100
                End If
                If Not IsDBNull(Tax2_Rate) Then
                    tax2 = Tax2_Rate / 100
                End If
                If Not IsDBNull(Tax3_Rate) Then
                    tax3 = Tax3_Rate / 100
                End If

                ' For example, 10 hours at a rate of 50 with tax rates of 5, 0 and 0 gives 10 × 50
                ' × 1.05 = 525.
                rowtotal = hrs * ratecharged * (1 + tax1 + tax2 + tax3)

                TotCharged = TotCharged + rowtotal
            End While

            'save total for later use
            totalLab = TotCharged
            ' totalLab keeps the unformatted sum for the grand total, and only this text box shows
            ' the formatted value.
            txtLabTotal.Text = FormatCurrency(TotCharged, mdlGProc.gs_DecimalPlacesForAmounts)
            ' This must run after BindGrid and after Session("ServiceTb") is set, because it reads
            ' both.
            fp_FillAmtGridColumn("Services")

        Catch ex As Exception
        Finally
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If

            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try
    End Sub


    ''' <summary>
    ''' Writes the charged amount of each bound grid row into its template text box. It works on the
    ''' rows of the current page only, using the DataTable saved in Session by the matching fill
    ''' method.
    ''' </summary>
    Private Sub fp_FillAmtGridColumn(ByVal gridtype As String)
        Try
            Dim foundRows() As System.Data.DataRow
            Dim dtRate As New DataTable
            Dim rowtotal As Double

            Dim ltax1_Rate As Double = 0
            Dim ltax2_Rate As Double = 0
            Dim ltax3_Rate As Double = 0
            Dim row As Integer


            Select Case gridtype
                Case "Services"


                    dtRate = Session("ServiceTb")
                    For row = 0 To gridService.Items.Count - 1
                        ' Each grid row is matched to its data row by the ID text in the row's
                        ' first cell. If no data row matches, the resulting error is swallowed by
                        ' the Catch, and the remaining rows are not filled.
                        foundRows = dtRate.Select("BAID='" & gridService.Items(row).Cells(0).Text & "'")
                        ltax1_Rate = IIf(IsDBNull(foundRows(0)("BATax1_Rate")), 0, foundRows(0)("BATax1_Rate"))
                        ltax2_Rate = IIf(IsDBNull(foundRows(0)("BATax2_Rate")), 0, foundRows(0)("BATax2_Rate"))
                        ltax3_Rate = IIf(IsDBNull(foundRows(0)("BATax3_Rate")), 0, foundRows(0)("BATax3_Rate"))
                        rowtotal = 0
                        rowtotal = IIf(IsDBNull(foundRows(0)("BARate")), 0, foundRows(0)("BARate")) * IIf(IsDBNull(foundRows(0)("BAHours")), 0, foundRows(0)("BAHours"))
                        ' This uses the same formula as the service grid total: rate × hours, plus
                        ' each tax percentage of that base. For example, 50 × 10 = 500, and 5% tax
                        ' adds 25, giving 525.
                        rowtotal += (rowtotal * (ltax1_Rate / 100)) + (rowtotal * (ltax2_Rate / 100)) + (rowtotal * (ltax3_Rate / 100))

                        fp_SetTemplateCellValue("gridService", row, "txtAmt", rowtotal)

                    Next
                Case "Expenses"

                    Dim gcostcharged As Double
                    dtRate = Session("ExpenseTb")
                    For row = 0 To GridExpense.Items.Count - 1

                        foundRows = dtRate.Select("BEID='" & GridExpense.Items(row).Cells(0).Text & "'")
                        gcostcharged = 0
                        gcostcharged = IIf(IsDBNull(foundRows(0)("BEUnits")), 0, foundRows(0)("BEUnits")) * IIf(IsDBNull(foundRows(0)("BEAmt")), 0, foundRows(0)("BEAmt"))

                        ' Markup is applied before tax, so tax is also charged on the marked-up
                        ' amount.
                        If Not IsDBNull(foundRows(0)("BEMarkup")) AndAlso foundRows(0)("BEMarkup") <> 0 Then
                            gcostcharged = gcostcharged + (gcostcharged * (foundRows(0)("BEMarkup") / 100))
                        End If

                        ' For example, 2 units at 100 with a 10% markup gives 220. A 5% tax then
                        ' adds 11, giving 231, which matches the expense total formula.
                        gcostcharged = gcostcharged + (gcostcharged * (IIf(IsDBNull(foundRows(0)("BETax1_Rate")), 0, foundRows(0)("BETax1_Rate")) / 100)) + (gcostcharged * (IIf(IsDBNull(foundRows(0)("BETax2_Rate")), 0, foundRows(0)("BETax2_Rate")) / 100) + (gcostcharged * (IIf(IsDBNull(foundRows(0)("BETax3_Rate")), 0, foundRows(0)("BETax3_Rate")) / 100)))
                        fp_SetTemplateCellValue("GridExpense", row, "txtAmountExp", gcostcharged)
                    Next
            End Select
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Finds the grid by its control ID on the page, then finds the named TextBox in the given row.
    ''' Rows without that control are skipped.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal gridname As String, ByVal rowID As Integer, ByVal controlName As String, ByVal value As Double)
        Dim txtBox As TextBox
        txtBox = CType(CType(Me.FindControl(gridname), DataGrid).Items(rowID).FindControl(controlName), TextBox)
        If Not txtBox Is Nothing Then
            txtBox.Text = FormatCurrency(value, Session("No_Decimals"))
        End If
    End Sub

    ''' <summary>
    ''' Binds the current page of expense lines to GridExpense and sums the charged amount of every
    ''' expense line in the budget into totalExp. It follows the same steps as fp_FillServiceGrid.
    ''' </summary>
    Private Sub fp_FillExpenseGrid()
        Dim rowcount As Integer
        Dim charged, Unit, rowtotal, tax1, tax2, tax3, Markup As Double
        Dim Mrate As Double = 0
        Dim Tax1_Rate As Double = 0
        Dim Tax2_Rate As Double = 0
        Dim Tax3_Rate As Double = 0
        Dim TotCharged As Double = 0
        Dim cmdextra As OleDbCommand

        Try

            cmdextra = New OleDb.OleDbCommand("Select COUNT(*) FROM BudgetExpense where BudgetID = ?;", Session("cnGlobal"))
            cmdextra.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString())
            If Not IsDBNull(cmdextra.ExecuteScalar) Then
                rowcount = CType(cmdextra.ExecuteScalar, Integer)
            End If
            cmdextra.Dispose()
            ' As with services, the full row count goes to VirtualItemCount while only one page of
            ' rows is bound.
            GridExpense.VirtualItemCount = rowcount


            sSql = "Select BEID, EmployeeID, EGID, ExpID, XGID, BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,PercentComplete from BudgetExpense where BudgetID ='" & Replace(ddBudgetId.SelectedValue.ToString(), "'", "''") & "'"

            ' As with services, the query is saved without ORDER BY for later reuse, and the
            ' stored sort clause or the newest-first default is added afterwards.
            Session("ls_BudgExpSql") = sSql  'Save for later use...

            If Session("fs_BudgExpOrderBy") <> "" Then
                sSql = sSql & Session("fs_BudgExpOrderBy")

            Else
                sSql = sSql & " ORDER BY LastUpdated DESC"
            End If


            dt = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, GridExpense.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            ' This table is read back by fp_FillAmtGridColumn("Expenses") to fill the amount
            ' column.
            Session("ExpenseTb") = dt
            mdlGProc.BindGrid(GridExpense, dt)
            sSql = "Select BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate from BudgetExpense where BudgetID = ?"

            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString())
            dreader = cmd.ExecuteReader
            While dreader.Read()
                Unit = IIf(IsDBNull(dreader("BEUnits")), 0, dreader("BEUnits") & "")
                charged = IIf(IsDBNull(dreader("BEAmt")), 0, dreader("BEAmt") & "")
                ' Markup and tax values are percentages, and a null value is read as 0.
                Markup = IIf(IsDBNull(dreader("BEMarkup")), 0, dreader("BEMarkup") & "")
                Tax1_Rate = IIf(IsDBNull(dreader("BETax1_Rate")), 0, dreader("BETax1_Rate") & "")
                Tax2_Rate = IIf(IsDBNull(dreader("BETax2_Rate")), 0, dreader("BETax2_Rate") & "")
                Tax3_Rate = IIf(IsDBNull(dreader("BETax3_Rate")), 0, dreader("BETax3_Rate") & "")

                If Not IsDBNull(Markup) Then
                    Mrate = Markup / 100
                End If
                If Not IsDBNull(Tax1_Rate) Then
                    tax1 = Tax1_Rate / 100
                End If
                If Not IsDBNull(Tax2_Rate) Then
                    tax2 = Tax2_Rate / 100
                End If
                If Not IsDBNull(Tax3_Rate) Then
                    tax3 = Tax3_Rate / 100
                End If

                ' Markup and tax multiply together. For example, 2 × 100 × 1.10 × 1.05 = 231.
                rowtotal = Unit * charged * (1 + Mrate) * (1 + tax1 + tax2 + tax3)

                TotCharged = TotCharged + rowtotal
            End While
            'save total for later use
            totalExp = TotCharged

            txtExpTotal.Text = FormatCurrency(TotCharged, mdlGProc.gs_DecimalPlacesForAmounts)


            ' This must run after the grid is bound and Session("ExpenseTb") is set.
            fp_FillAmtGridColumn("Expenses")
        Catch ex As Exception
        Finally
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If

            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try
    End Sub

    Private Sub fp_FillExpAmtGridColumn()

    End Sub


    ''' <summary>
    ''' A delete command from the expense grid reuses the delete link's handler, passing no sender
    ''' or event data.
    ''' </summary>
    Protected Sub GridExpense_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.DeleteCommand
        lnkDelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The chosen action is recorded in ViewState, so it survives to later postbacks on this page.
    ''' Command arguments other than these two leave the stored action unchanged.
    ''' </summary>
    Protected Sub GridExpense_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.ItemCommand


        Select Case e.CommandArgument.ToString
            Case "SelectRow"
                Me.ViewState("ActionExpense") = "Select"
            Case "DeleteRow"
                Me.ViewState("ActionExpense") = "Delete"
        End Select
    End Sub

End Class
