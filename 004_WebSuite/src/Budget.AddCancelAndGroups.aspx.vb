' Handles the budget page's events: opening the budget-to-estimate popup, printing the budget
' report, sorting the expense and service grids, switching between activity (service) and expense
' entry, cancelling, and filling rate, cost and tax fields from employee, group and fee-schedule
' lookups. Session("BudgetMode") holds the pending "New Activity" or "New Expense" mode, and
' several handlers re-run the matching add routine after a refresh so that entry mode survives the
' postback. fp_CancelBud copies that mode into ViewState and clears it, and the tab and add
' handlers all call it before fp_EnableControls and the add routine. Which grid is visible,
' gridService or GridExpense, decides whether the activity or the expense path runs. sSql, cmd,
' dreader and dt are not declared in these methods, so they are page-level state shared with the
' rest of the class.
Imports Connection
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Partial Public Class Budget
    Inherits System.Web.UI.Page


#Region "Print"

    ''' <summary>
    ''' With a budget selected, registers a script that opens ConvertBudgettoEstimate.aspx in a
    ''' small popup with the URL-encoded id. With nothing selected it shows an alert instead. Both
    ''' branches use the same script key, which works because only one of them runs per request.
    ''' </summary>
    Private Sub lnkCreateEst_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCreateEst.Click
        If ddBudgetId.SelectedValue <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> var Nwnd=window.open('../Budget/ConvertBudgettoEstimate.aspx?Budgetid=" & Server.UrlEncode(ddBudgetId.SelectedValue) & "','CreateNewEstimateFromBudget','status=0,top=300,left=250,toolbar=0,height=230,scrollbars=0,resizable=0, width=400');Nwnd.focus();</script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript>alert('No budget to convert'); </script>")
        End If
    End Sub

#End Region
    'Common Procedures For Budget 

    Private Sub chkShowVendors_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowVendors.CheckedChanged


        ' Rebuilds the employee combo and the budget details and re-applies combo visibility so
        ' the vendor filter takes effect.
        fp_FillEmpCombo()
        fp_FillEmpCombo()
        fp_SelectBudgetDetails()
        HideShowCombos()

        ' An entry in progress is reopened so the toggle does not drop the user out of
        ' new-activity or new-expense mode.
        If Session("BudgetMode") = "New Activity" Then
            fp_AddActivity()
        ElseIf Session("BudgetMode") = "New Expense" Then
            fp_AddExpense()
        End If

    End Sub

#Region "Bottom Print"

    ''' <summary>
    ''' Builds the report path from Session("ReportsPath") and a selection formula on
    ''' Budget.BudgetID, then passes both to fp_PrintReportWithFilters. Single quotes are doubled,
    ''' so the id B'12 gives ({Budget.BudgetID}='B''12').
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Dim lspath As String
        Dim formulaString As String

        lspath = Session("ReportsPath") & "\Budget" & "\" & "Budget Details.rpt"
        formulaString = ""
        If ddBudgetId.SelectedValue IsNot Nothing Then
            formulaString = "({Budget.BudgetID}='" & Replace(ddBudgetId.SelectedValue, "'", "''") & "')"
        End If
        fp_PrintReportWithFilters(lspath, formulaString)
    End Sub

    ''' <summary>
    ''' Same report and filter as cmdPrint_Click; a change to the report path or formula must be
    ''' made in both handlers.
    ''' </summary>
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Dim lspath As String
        Dim formulaString As String

        lspath = Session("ReportsPath") & "\Budget" & "\" & "Budget Details.rpt"
        formulaString = ""
        If ddBudgetId.SelectedValue IsNot Nothing Then
            formulaString = "({Budget.BudgetID}='" & Replace(ddBudgetId.SelectedValue, "'", "''") & "')"
        End If
        fp_PrintReportWithFilters(lspath, formulaString)
    End Sub

#End Region

#Region "Grid"


    ''' <summary>
    ''' Clicking the field sorted last flips its direction, and any other field starts ascending.
    ''' For example, clicking Amount gives "Amount ASC", clicking it again gives "Amount DESC", and
    ''' then clicking Date gives "Date ASC". The prior order and ORDER BY are captured first so the
    ''' Catch can roll them back.
    ''' </summary>
    Private Sub GridExpense_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridExpense.SortCommand
        Dim llstrsort As String
        Dim loPrevOrder As Object = Session("BudgGridExp_LastSortOrder")
        Dim loPrevOrderBy As Object = Session("fs_BudgExpOrderBy")

        Try
            If Session("BudgGridExp_LastSortField") = e.SortExpression.ToString Then
                If Session("BudgGridExp_LastSortOrder") = "ASC" Then
                    llstrsort = e.SortExpression.ToString & " DESC"
                    Session("BudgGridExp_LastSortOrder") = "DESC"
                Else
                    llstrsort = e.SortExpression.ToString & " ASC"
                    Session("BudgGridExp_LastSortOrder") = "ASC"
                End If
            Else
                llstrsort = e.SortExpression.ToString & " ASC"
                Session("BudgGridExp_LastSortOrder") = "ASC"
            End If
            ' Kept in the session so other rebinds of this grid can reuse the same ordering.
            Session("fs_BudgExpOrderBy") = " ORDER BY " & llstrsort

            ' The full query is the stored base expense SQL, then the ORDER BY clause, then a
            ' semicolon.
            sSql = Session("ls_BudgExpSql") & Session("fs_BudgExpOrderBy") & ";"

            dt = gf_GetDataTable(Session("cnGlobal"), sSql, 0, 10, Session("MaximumRecords"), True)
            BindGrid(GridExpense, dt)
            fp_FillAmtGridColumn("Expenses")
            ' The field is recorded only after the rebind. If an exception occurs above, the
            ' previous field stays and the Catch puts back the order flag.
            Session("BudgGridExp_LastSortField") = e.SortExpression.ToString
            ' Row indexes change after a re-sort, so any selected row would point at a different
            ' record.
            GridExpense.SelectedIndex = -1

            ' Saves the sort string as a per-user setting keyed by the upper-cased user id.
            gf_WriteSettings(Session("cnGlobal"), "BUDGEXP_GRID_SORTFLD", llstrsort, True, Session("gs_UserID").ToUpper)
        Catch ex As Exception
            Session("BudgGridExp_LastSortOrder") = loPrevOrder
            Session("fs_BudgExpOrderBy") = loPrevOrderBy
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Sort Error", "<script language=Javascript>alert('Unable to sort the expense list.'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Same toggle-and-rollback scheme as GridExpense_SortCommand, using the BudgGridServ_* and
    ''' fs_BudgServOrderBy session keys and the ls_BudgServSql base query. As there, the last sort
    ''' field is recorded only after the rebind succeeds.
    ''' </summary>
    Private Sub gridService_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridService.SortCommand
        Dim llstrsort As String
        Dim loPrevOrder As Object = Session("BudgGridServ_LastSortOrder")
        Dim loPrevOrderBy As Object = Session("fs_BudgServOrderBy")

        Try
            If Session("BudgGridServ_LastSortField") = e.SortExpression.ToString Then
                If Session("BudgGridServ_LastSortOrder") = "ASC" Then
                    llstrsort = e.SortExpression.ToString & " DESC"
                    Session("BudgGridServ_LastSortOrder") = "DESC"
                Else
                    llstrsort = e.SortExpression.ToString & " ASC"
                    Session("BudgGridServ_LastSortOrder") = "ASC"
                End If
            Else
                llstrsort = e.SortExpression.ToString & " ASC"
                Session("BudgGridServ_LastSortOrder") = "ASC"
            End If
            Session("fs_BudgServOrderBy") = " ORDER BY " & llstrsort

            sSql = Session("ls_BudgServSql") & Session("fs_BudgServOrderBy") & ";"

            dt = gf_GetDataTable(Session("cnGlobal"), sSql, 0, 10, Session("MaximumRecords"), True)
            BindGrid(gridService, dt)
            fp_FillAmtGridColumn("Services")
            Session("BudgGridServ_LastSortField") = e.SortExpression.ToString
            gridService.SelectedIndex = -1

            gf_WriteSettings(Session("cnGlobal"), "BUDGSERV_GRID_SORTFLD", llstrsort, True, Session("gs_UserID").ToUpper)
        Catch ex As Exception
            Session("BudgGridServ_LastSortOrder") = loPrevOrder
            Session("fs_BudgServOrderBy") = loPrevOrderBy
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Sort Error", "<script language=Javascript>alert('Unable to sort the service list.'); </script>")
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' lnkCancel_Click does not read its arguments, so passing Nothing is enough.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        lnkCancel_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' fp_CancelBud resets the buttons, moves the pending mode into ViewState and clears the
    ''' session mode. If the cancelled mode was not an edit, a fresh new-entry form is reopened for
    ''' whichever grid is showing, and the ViewState mode is then cleared.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click

        fp_CancelBud()

        ' ViewState("BudgetMode") is always a string here because fp_CancelBud has just stored it
        ' with & "".
        If Not Me.ViewState("BudgetMode").ToString.Contains("Edit") Then
            If GridExpense.Visible = True Then
                fp_AddExpense()
            Else
                fp_AddActivity()
            End If
            Me.ViewState("BudgetMode") = ""
        End If

    End Sub

    ''' <summary>
    ''' Returns the page to its idle button state. Save and Cancel are turned off, New and Estimate
    ''' follow AllowAddNew_Budget, and the add links follow AllowUpdate_Budget.
    ''' </summary>
    Sub fp_CancelBud()

        cmdSave.Enabled = False
        lnkSave.Enabled = False

        cmdNew.Enabled = Session("AllowAddNew_Budget")
        lnkNew.Enabled = Session("AllowAddNew_Budget")
        cmdEstimate.Enabled = Session("AllowAddNew_Budget")
        lnkCreateEst.Enabled = Session("AllowAddNew_Budget")


        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

        lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
        lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")

        HideShowCombos()

        gridService.SelectedIndex = -1
        GridExpense.SelectedIndex = -1

        ' For a pending new entry, the add link and image of that kind are re-enabled according to
        ' the update permission.
        If Session("BudgetMode") = "New Expense" Then
            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
            imgaddExp.Enabled = Session("AllowUpdate_Budget")
        ElseIf Session("BudgetMode") = "New Activity" Then
            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
            imgaddAct.Enabled = Session("AllowUpdate_Budget")
        End If
        ' Concatenating "" turns an empty session value into "". The mode is saved before the
        ' session is cleared so that lnkCancel_Click can still tell what was cancelled.
        Me.ViewState("BudgetMode") = Session("BudgetMode") & ""
        Session("BudgetMode") = ""

    End Sub


    ''' <summary>
    ''' Enables both add links according to Session("AllowUpdate_Budget").
    ''' </summary>
    Private Sub fp_EnableControls()

        lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
        lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")

    End Sub

    ''' <summary>
    ''' Shows the service grid and hides the expense grid, refreshes combos and the service grid,
    ''' then reopens any pending new-entry mode.
    ''' </summary>
    Private Sub pf_btnserviceClick()

        fp_EnableControls()
        GridExpense.Visible = False
        gridService.Visible = True
        fp_ShowHideControls()
        HideShowCombos()
        fp_FillServiceGrid()

        If Session("BudgetMode") = "New Activity" Then
            fp_AddActivity()
        ElseIf Session("BudgetMode") = "New Expense" Then
            fp_AddExpense()
        End If
    End Sub

    ''' <summary>
    ''' Cancelling first resets any pending entry state before the activity entry opens. The tab
    ''' images then mark Service as the selected tab.
    ''' </summary>
    Protected Sub btnService_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnService.Click
        fp_CancelBud()
        fp_EnableControls()
        fp_AddActivity()
        pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"


    End Sub

    ''' <summary>
    ''' Expense-tab counterpart of btnService_Click. It also resets pnlService's CssClass.
    ''' </summary>
    Protected Sub btnExpense_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExpense.Click

        fp_CancelBud()
        fp_EnableControls()
        fp_AddExpense()
        pnlService.BackImageUrl = "../Images/skins/normalhoover.gif"
        pnlService.CssClass = "BQTabElementInside"
        pnlExpense.BackImageUrl = "../Images/skins/tabSelected.gif"
    End Sub

    ''' <summary>
    ''' Same as btnService_Click, then hides the grid for a new entry. Update is disabled because a
    ''' new row is being entered and there is no existing row to update.
    ''' </summary>
    Protected Sub lnkAddNewAct_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAddNewAct.Click

        fp_CancelBud()
        fp_EnableControls()
        fp_AddActivity()
        pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"
        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False


    End Sub

    ''' <summary>
    ''' Expense counterpart of lnkAddNewAct_Click.
    ''' </summary>
    Protected Sub lnkAddNewExp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAddNewExp.Click

        fp_CancelBud()
        fp_EnableControls()
        fp_AddExpense()
        pnlService.BackImageUrl = "../Images/skins/normalhoover.gif"
        pnlService.CssClass = "BQTabElementInside"
        pnlExpense.BackImageUrl = "../Images/skins/tabSelected.gif"
        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

    End Sub

    ''' <summary>
    ''' Same as lnkAddNewAct_Click, except that lnkAddNewAct is disabled.
    ''' </summary>
    Protected Sub imgaddAct_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddAct.Click

        fp_CancelBud()
        fp_EnableControls()
        ' fp_EnableControls has just re-enabled this link, so it has to be turned off after that
        ' call.
        lnkAddNewAct.Enabled = False
        fp_AddActivity()

        pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"

        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False


    End Sub

    ''' <summary>
    ''' Image-button twin of lnkAddNewExp_Click.
    ''' </summary>
    Protected Sub imgaddExp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddExp.Click

        fp_CancelBud()
        fp_EnableControls()
        fp_AddExpense()
        pnlService.BackImageUrl = "../Images/skins/normalhoover.gif"
        pnlService.CssClass = "BQTabElementInside"
        pnlExpense.BackImageUrl = "../Images/skins/tabSelected.gif"
        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

    End Sub

    ''' <summary>
    ''' A blank employee is ignored. Otherwise the employee group is cleared, because an employee
    ''' and a group are used as alternatives in the fee-schedule matching.
    ''' </summary>
    Protected Sub txtEmp_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmp.TextChanged
        If txtEmp.Text = "" Then
            Exit Sub
        End If
        ddEmpGroupId.SelectedValue = ""
        Try

            ' In service mode the employee's bill and cost rates are read through a parameterised
            ' query. If several rows come back, the last one read wins. Hours are reset to 0
            ' before the activity code is applied.
            If gridService.Visible = True Then
                sSql = "Select * from Employee where EmployeeID = ?"
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("EmployeeID", txtEmp.Text.Trim)
                dreader = cmd.ExecuteReader()
                While dreader.Read
                    txtRate.Text = dreader("EmpBillRate") & ""
                    TxtCostRate.Text = dreader("EmpCostRate") & ""
                End While
                txtHrs.Text = 0

                ' The objects are closed here and set to Nothing, so the Finally block's Nothing
                ' checks skip them and nothing is closed twice.
                cmd.Dispose()
                cmd = Nothing
                dreader.Close()
                dreader = Nothing

                fp_ActivityCode()
            Else
                fp_ExpenseCode()
            End If

            ' Focus moves to whichever code box is visible, expense or activity.
            If txtExp.Visible = True Then
                txtExp.Focus()
            Else
                txtact.Focus()
            End If

        Catch ex As Exception
            ' On failure the service rates are zeroed so that no stale values remain from a
            ' previous employee.
            If gridService.Visible = True Then
                txtRate.Text = 0
                TxtCostRate.Text = 0
            End If
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Employee Error", "<script language=Javascript>alert('Unable to load the employee details.'); </script>")
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Applies the activity code, then loads Other1 to Other3 from the Activity row, using field
    ''' types held in ViewState. The id's single quotes are doubled before it goes into the SQL
    ''' text.
    ''' </summary>
    Protected Sub txtact_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtact.TextChanged

        fp_ActivityCode()
        mdlGProc.gp_HandleInheritedCustomValuesAndTypes("SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = '" & Replace(txtact.Text, "'", "''") & "';", TxtOther1, ViewState("Other1TypeBudgetActivity"), TxtOther2, ViewState("Other2TypeBudgetActivity"), TxtOther3, ViewState("Other3TypeBudgetActivity"), "Activity Code")
        txtHrs.Focus()



    End Sub

    ''' <summary>
    ''' Expense counterpart of txtact_TextChanged, reading the Expense row by ExpID. Focus then goes
    ''' to units.
    ''' </summary>
    Protected Sub txtExp_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtExp.TextChanged

        fp_ExpenseCode()

        mdlGProc.gp_HandleInheritedCustomValuesAndTypes("SELECT Expense.Other1,Expense.Other2,Expense.Other3 FROM Expense WHERE ExpID = '" & Replace(txtExp.Text, "'", "''") & "';", TxtOther1, ViewState("Other1TypeBudgetExpense"), TxtOther2, ViewState("Other2TypeBudgetExpense"), TxtOther3, ViewState("Other3TypeBudgetExpense"), "Expense Code")
        txtUnit.Focus()


    End Sub
    'combo selected auto tab
    Private Sub fp_EFSExpGrp()
        ' Runs when an expense group is picked. It clears the expense code, shows the group name
        ' as the description, and resets units to 1 and cost, markup and taxes to 0. If an expense
        ' fee schedule is selected, its rows are scanned and each matching row overwrites cost,
        ' markup and taxes, so the last match wins. If nothing matches, the zeros remain.
        Dim llrowcount As Integer
        Dim llrow As Short
        Dim lsemp As String
        Dim lsunits As String
        Dim lsEGID As String
        Dim lsBudgFsID As String
        Dim lsXGID As String
        Dim lsbillrate As String
        Dim lsMName As String
        Dim lstax1, lstax2, lstax3 As String

        If ddXGID.SelectedValue = "" Then
            Exit Sub
        Else
            txtExp.Text = ""
        End If


        sSql = "Select * from ExpenseGroup where XGID = ?"

        Try
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("XGID", ddXGID.SelectedValue)
            dreader = cmd.ExecuteReader()
            While dreader.Read
                txtDesc.Text = dreader("XGName") & ""
            End While
            dreader.Close()
            dreader = Nothing

            txtUnit.Text = 1
            txtCost.Text = 0
            txtMU.Text = 0
            txtTax1.Text = 0
            txtTax2.Text = 0
            txtTax3.Text = 0
            'Not set to zero so no autotab
            txtDone.Text = ""
            If ddEFS.SelectedValue <> "" Then

                ' The column order of this SELECT fixes the Item indexes below. Because of that
                ' order, lsbillrate holds ExpCost and lsunits holds FSExpMarkup.
                sSql = "Select ExpID,ExpCost,Amount,EmployeeID,FSExpMarkup,EGID,XGID,Tax1_Rate,Tax2_Rate,Tax3_Rate from FeeScheduleDetailExp where FSExpID = '" & Replace(ddEFS.SelectedValue, "'", "''") & "'"
                dt = gf_GetDataTable(Session("CnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)

                llrowcount = dt.Rows.Count

                If llrowcount > 0 Then


                    For llrow = 0 To llrowcount - 1

                        lsBudgFsID = dt.Rows(llrow).Item(0).ToString.Trim
                        lsbillrate = dt.Rows(llrow).Item(1).ToString
                        lsMName = dt.Rows(llrow).Item(2).ToString
                        lsemp = dt.Rows(llrow).Item(3).ToString.Trim
                        lsunits = dt.Rows(llrow).Item(4).ToString
                        lsEGID = dt.Rows(llrow).Item(5).ToString.Trim
                        lsXGID = dt.Rows(llrow).Item(6).ToString.Trim
                        lstax1 = dt.Rows(llrow).Item(7).ToString
                        lstax2 = dt.Rows(llrow).Item(8).ToString
                        lstax3 = dt.Rows(llrow).Item(9).ToString

                        ' In VB, And binds tighter than Or. A row therefore matches when it has
                        ' the same group and either names the current employee or names the
                        ' current employee group. Example: txtEmp is blank, ddEmpGroupId is EG1,
                        ' and a row has EGID EG1 with the selected XGID, so that row matches
                        ' through the second clause.
                        If lsemp = txtEmp.Text.Trim And lsemp <> "" And lsXGID = ddXGID.SelectedValue And lsXGID <> "" Or lsEGID = ddEmpGroupId.SelectedValue And lsEGID <> "" And lsXGID = ddXGID.SelectedValue And lsXGID <> "" Then

                            txtCost.Text = lsbillrate
                            txtMU.Text = lsunits
                            txtTax1.Text = lstax1
                            txtTax2.Text = lstax2
                            txtTax3.Text = lstax3


                        End If
                    Next
                End If
                ' Units are set back to 1 after the scan, because no schedule column feeds
                ' txtUnit.
                txtUnit.Text = 1
                'Not set to zero so no autotab
                txtDone.Text = ""
            End If
        Catch ex As Exception

        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Re-runs the expense-group fee-schedule lookup for the new group.
    ''' </summary>
    Protected Sub ddXGID_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddXGID.SelectedIndexChanged

        fp_EFSExpGrp()

    End Sub

    ''' <summary>
    ''' Choosing a group clears the employee, the reverse of txtEmp_TextChanged. In service mode,
    ''' rates and hours are zeroed before the activity code is applied; otherwise the expense code
    ''' is applied.
    ''' </summary>
    Protected Sub ddEmpGroupId_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddEmpGroupId.SelectedIndexChanged

        If ddEmpGroupId.SelectedValue = "" Then
            Exit Sub
        Else
            txtEmp.Text = ""
        End If
        If gridService.Visible = True Then

            txtRate.Text = 0
            TxtCostRate.Text = 0

            txtHrs.Text = 0
            fp_ActivityCode()
        Else
            fp_ExpenseCode()

        End If

    End Sub

    ''' <summary>
    ''' Activity-group counterpart of fp_EFSExpGrp. It shows the group description and scans the
    ''' service fee schedule with the same employee-or-group rule. Unlike the expense version, it
    ''' does not reset the rates first, so when no row matches, the rate fields keep their previous
    ''' values.
    ''' </summary>
    Private Sub fp_SFS_ActGrp()
        Dim llrowcount As Integer
        Dim llrow As Short
        Dim lsemp As String
        Dim lsEGID As String
        Dim lsBudgFsID As String
        Dim lsAGID As String
        Dim lsbillrate As String
        Dim lsCostRate As String

        If ddAGID.SelectedValue = "" Then
            Exit Sub
        Else
            txtact.Text = ""
        End If
        sSql = "Select * from ActivityGroup where AGID = ?"

        Try
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("AGID", ddAGID.SelectedValue)
            dreader = cmd.ExecuteReader()
            While dreader.Read
                txtDesc.Text = dreader("AGDesc") & ""
            End While
            dreader.Close()
            dreader = Nothing

            If ddSFS.SelectedValue <> "" Then
                ' Columns are read by position: ActivityID, FSBillRate, EmployeeID, EGID, AGID,
                ' FSCostRate.
                sSql = "Select ActivityID,FSBillRate,EmployeeID,EGID,AGID,FSCostRate from FeeScheduleDetail where FSID = '" & Replace(ddSFS.SelectedValue, "'", "''") & "'"
                dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, Session("MaximumRecords"), True)

                llrowcount = dt.Rows.Count

                If llrowcount > 0 Then

                    For llrow = 0 To llrowcount - 1

                        lsBudgFsID = dt.Rows(llrow).Item(0).ToString.Trim
                        lsbillrate = dt.Rows(llrow).Item(1).ToString
                        lsemp = dt.Rows(llrow).Item(2).ToString.Trim
                        lsEGID = dt.Rows(llrow).Item(3).ToString.Trim
                        lsAGID = dt.Rows(llrow).Item(4).ToString.Trim
                        lsCostRate = dt.Rows(llrow).Item(5).ToString
                        ' Same grouping as in fp_EFSExpGrp: the same AGID is required, plus either
                        ' the current employee or the current employee group.
                        If lsemp = txtEmp.Text.Trim And lsemp <> "" And lsAGID = ddAGID.SelectedValue And lsAGID <> "" Or lsEGID = ddEmpGroupId.SelectedValue And lsEGID <> "" And lsAGID = ddAGID.SelectedValue And lsAGID <> "" Then

                            ' Hours are zeroed only when a row matches, along with setting the
                            ' bill and cost rates.
                            txtHrs.Text = 0
                            txtRate.Text = lsbillrate
                            TxtCostRate.Text = lsCostRate


                        End If

                    Next
                End If

            End If

        Catch ex As Exception

        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Re-runs the activity-group fee-schedule lookup for the new group.
    ''' </summary>
    Protected Sub ddAGID_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddAGID.SelectedIndexChanged

        fp_SFS_ActGrp()


    End Sub


End Class
