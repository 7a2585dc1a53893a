' Writes estimate changes back through the OleDb connection kept in Session("cnGlobal"). It adds
' activity or expense lines, deletes single lines or a whole estimate, prints, sorts the two grids
' and cancels an edit. Session("EstimateMode") steers the work: the add code acts only on "New
' Activity" or "New Expense", and the line delete only on "Edit Activity" or "Edit Expense". A
' completed save and a delete both clear the mode afterwards. The cmd, sSql and dt fields are
' shared between methods, so commands are built fresh and cmd is disposed in Finally blocks.
' Database errors are shown as a browser alert, not raised, and after a change the grids are
' refilled and the total recomputed.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class Estimate
    Inherits System.Web.UI.Page

#Region "Parts of Screen (Activities/Expense) - Select a Row; Delete; Add"

    ''' <summary>
    ''' Adds one activity or expense line to the selected estimate, chosen by
    ''' Session("EstimateMode"). Validation failures and database errors alert and Exit Sub, which
    ''' skips the refresh at the end, so the mode and the entered values stay for a retry. Any other
    ''' mode, such as an edit mode, saves nothing but still reaches the refresh and clears the mode.
    ''' </summary>
    Private Sub fp_SaveActivityExpense()
        Dim lerrVal As Int16
        Dim iStr As String
        Dim lsTempCreateDte As String
        Dim lstranguid As String

        If ddEstimateId.SelectedValue <> "" Then

            ' The timestamp is taken in UTC, formatted by MakeUSDATE, then wrapped for inlining
            ' into the INSERT text. With SQL as the provider a value X becomes 'X'; with any other
            ' provider it becomes #X#.
            lsTempCreateDte = MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)

            If Session("gs_DataProvider").toUpper = "SQL" Then
                lsTempCreateDte = "'" & lsTempCreateDte & "'"
            Else
                lsTempCreateDte = "#" & lsTempCreateDte & "#"

            End If

            If Session("EstimateMode") = "New Activity" Then

                If txtact.Text = "" Then
                    iStr = "You must enter a value for " & Session("Activity_CustomLabel") & "ID. "

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & iStr & "');</script>")

                    Exit Sub
                Else
                    ' lerrVal is an Int16, so True is stored as -1 and False as 0. These digits
                    ' are concatenated into the UPDATE, giving for example IsLocked =-1 for an
                    ' approved estimate.
                    If chkApprove.Checked = True Then
                        lerrVal = True
                    Else
                        lerrVal = False
                    End If
                    ' A blank misc amount is written back as 0 before conversion, so
                    ' gf_ConvertNumToUSDecimal is never given an empty string and the box shows 0
                    ' after the postback.
                    If txtMiscAmt.Text = "" Then
                        txtMiscAmt.Text = 0
                    End If
                    ' Custom fields are checked against the activity types kept in ViewState, and
                    ' on failure the method leaves before the Budget row is touched.
                    If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateActivity"), ViewState("Other2TypeEstimateActivity"), ViewState("Other3TypeEstimateActivity"), Page, False) = False Then
                        Exit Sub
                    End If
                    ' The estimate header is updated before the line is inserted, so the
                    ' description, creator, status, lock and misc amount on screen are saved with
                    ' each new activity. If this UPDATE fails, no activity is inserted.
                    sSql = "UPDATE Budget SET BudgetGroupDesc=?," & _
                    "EmployeeID =?," & _
                    "Status=?," & _
                    "IsLocked =" & lerrVal & "," & _
                    "BudgetMiscAmt =" & gf_ConvertNumToUSDecimal(txtMiscAmt.Text) & _
                    " WHERE BudgetID =?"

                    Try
                        ' OleDb binds ? markers by position, not by name, so the parameters must
                        ' be added in marker order: description, employee, status, then the
                        ' BudgetID of the WHERE clause.
                        cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
                        cmd.Parameters.AddWithValue("@BudgetGroupDesc", txEstimateDesc.Text)
                        cmd.Parameters.AddWithValue("@EmployeeID", txtcreatedby.Text.Trim)
                        cmd.Parameters.AddWithValue("@Status", ddStatus.SelectedValue)
                        cmd.Parameters.AddWithValue("@BudgetID", ddEstimateId.SelectedValue)
                        cmd.ExecuteNonQuery()
                    Catch excpt As Exception
                        ' Single quotes are removed and line breaks turned into spaces so the
                        ' exception text fits inside the one-line, single-quoted JavaScript string
                        ' passed to alert.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & excpt.Message.Replace("'", "").Replace(vbCr, " ").Replace(vbLf, " ") & "');</script>")
                        Exit Sub

                    Finally
                        ' cmd is a shared field, so it is disposed and cleared here whether or not
                        ' the command ran, leaving no command behind for the INSERT that follows.
                        If Not cmd Is Nothing Then
                            cmd.Dispose()
                            cmd = Nothing
                        End If
                    End Try

                    ' The new line's key is a fresh GUID inlined inside braces, the same brace
                    ' wrapping fp_DeleteActivityExpense puts around a grid cell's text before
                    ' deleting.
                    lstranguid = System.Guid.NewGuid.ToString()
                    Try
                        ' PercentComplete is included only when txtDone holds text; a blank box
                        ' leaves the column out of the INSERT rather than writing a value for it.
                        If txtDone.Text.Trim = "" Then
                            sSql = "INSERT INTO BudgetActivity(BAID,BudgetID,ActivityID,BADescription,BAHours,BARate,Other1,Other2,Other3,LastUpdated,BAMemo) " & _
                              "values('{" + lstranguid + "}',?,?,?," & gf_ConvertNumToUSDecimal(txtHrs.Text) & "," & gf_ConvertNumToUSDecimal(txtRate.Text) & ",?,?,?," & lsTempCreateDte & ",?)"
                        Else
                            sSql = "INSERT INTO BudgetActivity(BAID,BudgetID,ActivityID,BADescription,BAHours,BARate,Other1,Other2,Other3,LastUpdated,PercentComplete,BAMemo) " & _
                              "values('{" + lstranguid + "}',?,?,?," & gf_ConvertNumToUSDecimal(txtHrs.Text) & "," & gf_ConvertNumToUSDecimal(txtRate.Text) & ",?,?,?," & lsTempCreateDte & "," & gf_ConvertNumToUSDecimal(txtDone.Text) & ",?)"
                        End If

                        cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
                        ' Parameters follow the order of the ? markers: BudgetID, ActivityID,
                        ' BADescription, the three Other fields, then BAMemo after the inlined
                        ' date.
                        cmd.Parameters.AddWithValue("@BudgetID", ddEstimateId.SelectedValue)
                        cmd.Parameters.AddWithValue("@ActivityID", txtact.Text)
                        cmd.Parameters.AddWithValue("@BADescription", txtDesc.Text)
                        cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                        cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                        cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                        cmd.Parameters.AddWithValue("@BAMemo", txtEstimateItemMemo.Text.Trim())
                        cmd.ExecuteNonQuery()
                        ' The event log entry carries the estimate ID, not the new line's GUID.
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "New", ddEstimateId.SelectedValue)
                    Catch excpt As Exception
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & excpt.Message.Replace("'", "").Replace(vbCr, " ").Replace(vbLf, " ") & "');</script>")
                        Exit Sub

                    Finally
                        If Not cmd Is Nothing Then
                            cmd.Dispose()
                            cmd = Nothing
                        End If
                    End Try

                End If

            ElseIf Session("EstimateMode") = "New Expense" Then

                ' Unlike the activity path, the expense path does not update the Budget header
                ' row.
                If txtExp.Text = "" Then
                    iStr = "You must enter a value for " & Session("EC_CustomLabel") & "ID."

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & iStr & "');</script>")
                    Exit Sub
                End If

                Dim litemID As String
                litemID = System.Guid.NewGuid.ToString()

                Try

                    ' Each blank numeric box is set to 0 and so shows 0 after the postback. This
                    ' happens inside the Try, before the custom fields are validated.
                    If txtUnit.Text = "" Then
                        txtUnit.Text = 0
                    End If
                    If txtCost.Text = "" Then
                        txtCost.Text = 0
                    End If
                    If txtMU.Text = "" Then
                        txtMU.Text = 0
                    End If
                    If txtTax1.Text = "" Then
                        txtTax1.Text = 0
                    End If
                    If txtTax2.Text = "" Then
                        txtTax2.Text = 0
                    End If
                    If txtTax3.Text = "" Then
                        txtTax3.Text = 0
                    End If
                    ' Expense custom fields are checked against their own ViewState types. An Exit
                    ' Sub here still passes through Finally, where cmd is disposed if it was set.
                    If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeEstimateExpense"), ViewState("Other2TypeEstimateExpense"), ViewState("Other3TypeEstimateExpense"), Page, False) = False Then
                        Exit Sub
                    End If
                    If txtDone.Text.Trim = "" Then

                        sSql = "INSERT INTO BudgetExpense(BEID,BudgetID,ExpID,BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,Other1,Other2,Other3,LastUpdated,BEMemo) " & _
                        "values('{" + litemID + "}',?,?,?," & gf_ConvertNumToUSDecimal(txtUnit.Text) & "," & gf_ConvertNumToUSDecimal(txtCost.Text) & "," & gf_ConvertNumToUSDecimal(txtMU.Text) & "," & gf_ConvertNumToUSDecimal(txtTax1.Text) & "," & gf_ConvertNumToUSDecimal(txtTax2.Text) & "," & gf_ConvertNumToUSDecimal(txtTax3.Text) & ",?,?,?," & lsTempCreateDte & ",?)"

                    Else
                        sSql = "INSERT INTO BudgetExpense(BEID,BudgetID,ExpID,BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,Other1,Other2,Other3,LastUpdated,PercentComplete,BEMemo) " & _
                        "values('{" + litemID + "}',?,?,?," & gf_ConvertNumToUSDecimal(txtUnit.Text) & "," & gf_ConvertNumToUSDecimal(txtCost.Text) & "," & gf_ConvertNumToUSDecimal(txtMU.Text) & "," & gf_ConvertNumToUSDecimal(txtTax1.Text) & "," & gf_ConvertNumToUSDecimal(txtTax2.Text) & "," & gf_ConvertNumToUSDecimal(txtTax3.Text) & ",?,?,?," & lsTempCreateDte & "," & gf_ConvertNumToUSDecimal(txtDone.Text) & ",?)"
                    End If
                    ' Marker order for the expense insert is BudgetID, ExpID, BEDescription, the
                    ' three Other fields, then BEMemo.
                    cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
                    cmd.Parameters.AddWithValue("@BudgetID", ddEstimateId.SelectedValue)
                    cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim)
                    cmd.Parameters.AddWithValue("@BEDescription", txtDesc.Text)
                    cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@BEMemo", txtEstimateItemMemo.Text.Trim())
                    cmd.ExecuteNonQuery()
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "New", ddEstimateId.SelectedValue)
                Catch excpt As Exception
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & excpt.Message.Replace("'", "").Replace(vbCr, " ").Replace(vbLf, " ") & "');</script>")
                    Exit Sub

                Finally
                    If Not cmd Is Nothing Then
                        cmd.Dispose()
                        cmd = Nothing
                    End If
                End Try

            End If
        Else
            ' With no estimate selected nothing is saved. The alert is registered, and execution
            ' still falls through to the refresh below, which also clears the mode.
            iStr = "You can not add " & Session("Activity_CustomLabel") & " without " & Session("Estimate_CustomLabel") & "ID"
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & iStr & "');</script>")
        End If
        ' Both grids go back to page one with no selection before being refilled, so no earlier
        ' page or selected row is carried into the refilled grids.
        gridService.CurrentPageIndex = 0
        gridService.SelectedIndex = -1
        fp_FillServiceGrid()
        GridExpense.CurrentPageIndex = 0
        GridExpense.SelectedIndex = -1
        fp_FillExpenseGrid()
        Dim lTotalCost As Double
        ' The total is summed after both grids are refilled, from the page's totalLab, totalMisc
        ' and totalExp fields. For example, 1200 labour, 50 misc and 300 expense show as 1550,
        ' formatted to gs_DecimalPlacesForAmounts places.
        lTotalCost = totalLab + totalMisc + totalExp
        txtTotal.Text = FormatCurrency(lTotalCost, gs_DecimalPlacesForAmounts)


        ' Save is turned off after every pass that reaches here, including the no-estimate and
        ' edit-mode paths that saved nothing.
        cmdSave.Enabled = False
        lnkSave.Enabled = False


        'Enable Add Activity and Add Expense buttons and text	
        imgaddAct.Enabled = Session("AllowUpdate_Estimate")
        imgaddExp.Enabled = Session("AllowUpdate_Estimate")
        lnkAddNewAct.Enabled = Session("AllowUpdate_Estimate")
        lnkAddNewExp.Enabled = Session("AllowUpdate_Estimate")
        ' Clearing the mode last means a later save inserts nothing, and a later line delete only
        ' alerts, until a new mode is set.
        Session("EstimateMode") = ""

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click

        ' Without the DeleteRow_Estimate permission the click is ignored, with no message.
        If Not Session("DeleteRow_Estimate") Then

            Exit Sub

        End If


        fp_DeleteActivityExpense()

        ' fp_DeleteActivityExpense reads EstimateMode to pick the grid, so the mode is cleared
        ' only after it returns.
        Session("EstimateMode") = ""

        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If
    End Sub


    ''' <summary>
    ''' Same steps as cmdDelete_Click, for the link control; the two handlers must stay in step.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If Not Session("DeleteRow_Estimate") Then

            Exit Sub

        End If
        fp_DeleteActivityExpense()


        Session("EstimateMode") = ""

        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected grid row, with the grid chosen by EstimateMode; any other mode only
    ''' alerts. The row key is the text of the selected row's first cell, wrapped in braces, so abc
    ''' is looked up as {abc}. Exceptions are caught and shown as an alert.
    ''' </summary>
    Private Sub fp_DeleteActivityExpense()

        Dim litemID As String

        Try

            If Session("EstimateMode") = "Edit Expense" Then
                ' A blank first cell means nothing is deleted and no log entry is written, though
                ' the grids and total are still rebuilt below.
                If GridExpense.SelectedItem.Cells(0).Text <> "" Then
                    litemID = GridExpense.SelectedItem.Cells(0).Text

                    sSql = "Delete from BudgetExpense where BEID =?"


                    cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
                    cmd.Parameters.AddWithValue("@BEID", "{" + litemID.ToString + "}")
                    cmd.ExecuteNonQuery()

                    GridExpense.CurrentPageIndex = 0
                    GridExpense.SelectedIndex = -1
                    fp_FillExpenseGrid()
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "Delete", ddEstimateId.SelectedValue)
                End If

            ElseIf Session("EstimateMode") = "Edit Activity" Then
                If gridService.SelectedItem.Cells(0).Text <> "" Then

                    litemID = gridService.SelectedItem.Cells(0).Text
                    sSql = "Delete from BudgetActivity where BAID  =?"

                    cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
                    cmd.Parameters.AddWithValue("@BAID", "{" + litemID.ToString + "}")
                    cmd.ExecuteNonQuery()
                    gridService.CurrentPageIndex = 0
                    gridService.SelectedIndex = -1
                    fp_FillServiceGrid()
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "Delete", ddEstimateId.SelectedValue)

                End If
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> alert('Please select a row to Delete.'); </script>")

            End If
            ' The grand total without the deleted line: both grids' totals, as the estimate shows on opening.
            fp_FillServiceGrid()
            fp_FillExpenseGrid()
            ' Unlike the save, this total takes the misc amount from txtMiscAmt through CDbl and
            ' formats with Session("No_Decimals"). A blank or non-numeric misc box therefore
            ' throws here and ends in the alert below.
            txtTotal.Text = FormatCurrency(totalLab + CDbl(txtMiscAmt.Text) + totalExp, Session("No_Decimals"))

        Catch excep As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> alert('" & excep.Message.Replace("'", "").Replace(vbCr, " ").Replace(vbLf, " ") & "'); </script>")

        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            litemID = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Deletes the whole selected estimate: its activity lines, its expense lines and any project
    ''' link, then the Budget row itself. The list and grids are refilled afterwards. With nothing
    ''' selected it returns at once.
    ''' </summary>
    Private Sub fp_DeleteEstimate()
        Dim iID As String
        Dim iFlag As Integer
        If ddEstimateId.SelectedIndex = -1 Then
            Exit Sub
        End If

        iID = ddEstimateId.SelectedValue

        ' The displayed estimate text is kept in ViewState before anything is deleted, because the
        ' selection can change once fp_FillCombos runs, and the link count below still needs the
        ' deleted estimate's text.
        ViewState("selctd_estimateId") = ddEstimateId.SelectedItem.Text.Trim
        Try

            ' Child lines go first and the Budget row last, so no BudgetActivity or BudgetExpense
            ' row is left holding the BudgetID of an estimate that is gone.
            sSql = "Delete from BudgetActivity where BudgetID=?"
            cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("@BudgetID", iID)
            cmd.ExecuteNonQuery()

            sSql = "Delete from BudgetExpense where BudgetID=?"
            cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("@BudgetID", iID)
            cmd.ExecuteNonQuery()

            ' delete the link frm projects table 
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "Update Project set EstimateID=NULL WHERE EstimateID='" & iID.Replace("'", "''") & "'")

            sSql = "Delete from budget where BudgetID=?"
            cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("@BudgetID", iID)
            cmd.ExecuteNonQuery()
            fp_FillCombos()

            gridService.CurrentPageIndex = 0
            gridService.SelectedIndex = -1
            fp_FillServiceGrid()
            GridExpense.CurrentPageIndex = 0
            GridExpense.SelectedIndex = -1
            fp_FillExpenseGrid()

            txtDesc.Text = ""
            fp_SelectEstimateDetails()

            ' 14 is the same Type that lnkAttachFiles_Click sends to FileAttach.aspx. When iFlag
            ' comes back above zero, the user gets a confirm tied to hid_f about the linked files.
            gf_GetLinkFilesCount(14, ViewState("selctd_estimateId"), iFlag)

            If (iFlag > 0) Then
                JS.Confirm("There are one or more files linked.\n" & _
                            "The links to the file(s) will be removed. ", "hid_f")
            End If

        Catch excep As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert Message", "<script language=Javascript> alert('" & excep.Message.Replace("'", "").Replace(vbCr, " ").Replace(vbLf, " ") & "'); </script>")
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' The service grid selection is cleared again after fp_DeleteEstimate returns, the same as in
    ''' lnkDeleteEstimate_Click.
    ''' </summary>
    Private Sub cmdDeletEstimate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDeletEstimate.Click
        fp_DeleteEstimate()
        gridService.SelectedIndex = -1
    End Sub

    Private Sub lnkDeleteEstimate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDeleteEstimate.Click
        fp_DeleteEstimate()
        gridService.SelectedIndex = -1
    End Sub
#End Region


#Region "Printing"

    ''' <summary>
    ''' The filter is a Crystal record selection formula on Budget.BudgetID; for example, estimate
    ''' E7 gives ({Budget.BudgetID}='E7'). It goes to fp_PrintReportWithFilters with the Estimate
    ''' Details report from the Budget folder under Session("ReportsPath").
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Dim lsReportPath, lsFilterStr As String

        lsReportPath = Session("ReportsPath") & "\Budget" & "\" & "Estimate Details.rpt"

        lsFilterStr = ""
        If Not ddEstimateId.SelectedValue Is Nothing Then
            lsFilterStr = "({Budget.BudgetID}='" & ddEstimateId.SelectedValue & "')"
        End If

        fp_PrintReportWithFilters(lsReportPath, lsFilterStr)
    End Sub

    ''' <summary>
    ''' Same report and filter as cmdPrint_Click; lnkPrintEditTB_Click also routes here.
    ''' </summary>
    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lsReportPath, lsFilterStr As String

        lsReportPath = Session("ReportsPath") & "\Budget" & "\" & "Estimate Details.rpt"

        lsFilterStr = ""
        If Not ddEstimateId.SelectedValue Is Nothing Then
            lsFilterStr = "({Budget.BudgetID}='" & ddEstimateId.SelectedValue & "')"
        End If

        fp_PrintReportWithFilters(lsReportPath, lsFilterStr)
    End Sub
#End Region


#Region "Sorting"

    ''' <summary>
    ''' Clicking the column that was sorted last flips it between ASC and DESC; any other column
    ''' starts at ASC. For example, BEAmt, then BEAmt again, then ExpID gives BEAmt ASC, BEAmt DESC,
    ''' ExpID ASC.
    ''' </summary>
    Private Sub GridExpense_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridExpense.SortCommand
        Dim lsSortBy As String

        If Session("EstGridExp_LastSortField") = e.SortExpression.ToString Then
            If Session("EstGridExp_LastSortOrder") = "ASC" Then
                lsSortBy = e.SortExpression.ToString & " DESC"
                Session("EstGridExp_LastSortOrder") = "DESC"
            Else
                lsSortBy = e.SortExpression.ToString() & " ASC"
                Session("EstGridExp_LastSortOrder") = "ASC"
            End If
        Else
            lsSortBy = e.SortExpression.ToString() & " ASC"
            Session("EstGridExp_LastSortOrder") = "ASC"
        End If

        Session("fs_EstExpOrderBy") = " ORDER BY " & lsSortBy
        ' The ORDER BY clause and a closing semicolon are appended directly to
        ' Session("ls_EstExpSql"), so that stored query must end where an ORDER BY can follow.
        sSql = Session("ls_EstExpSql") & Session("fs_EstExpOrderBy") & ";"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)
        BindGrid(GridExpense, dt)
        fp_FillAmtGridColumn("Expenses")
        ' The field is recorded only after binding, so the next click compares against this one.
        ' The chosen sort is then saved under ESTEXP_GRID_SORTFLD for the upper-cased user ID.
        Session("EstGridExp_LastSortField") = e.SortExpression.ToString
        GridExpense.SelectedIndex = -1 'set the selected index of the grid to be -1
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ESTEXP_GRID_SORTFLD", lsSortBy, True, Session("gs_UserID").ToUpper)
    End Sub

    ''' <summary>
    ''' Same toggle as GridExpense_SortCommand, but kept in separate EstGridServ session keys, so
    ''' each grid keeps its own field and direction, and saved under ESTSERV_GRID_SORTFLD.
    ''' </summary>
    Private Sub gridService_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridService.SortCommand
        Dim lsSortBy As String

        If Session("EstGridServ_LastSortField") = e.SortExpression.ToString Then
            If Session("EstGridServ_LastSortOrder") = "ASC" Then
                lsSortBy = e.SortExpression.ToString & " DESC"
                Session("EstGridServ_LastSortOrder") = "DESC"
            Else
                lsSortBy = e.SortExpression.ToString() & " ASC"
                Session("EstGridServ_LastSortOrder") = "ASC"
            End If
        Else
            lsSortBy = e.SortExpression.ToString() & " ASC"
            Session("EstGridServ_LastSortOrder") = "ASC"
        End If

        Session("fs_EstServOrderBy") = " ORDER BY " & lsSortBy
        sSql = Session("ls_EstServSql") & Session("fs_EstServOrderBy") & ";"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)
        BindGrid(gridService, dt)
        fp_FillAmtGridColumn("Services")
        Session("EstGridServ_LastSortField") = e.SortExpression.ToString
        gridService.SelectedIndex = -1 'set the selected index of the grid to be -1
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ESTSERV_GRID_SORTFLD", lsSortBy, True, Session("gs_UserID").ToUpper)
    End Sub
#End Region

    ''' <summary>
    ''' fp_CancelEst runs first, and then the form is prepared for the grid in view: fp_AddExpense
    ''' when GridExpense is visible, fp_AddActivity otherwise.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        fp_CancelEst() 'cancel the edit

        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If
    End Sub

    ''' <summary>
    ''' Identical to cmdCancel_Click, for the link control.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_CancelEst() 'cancel the edit
        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If
    End Sub


End Class
