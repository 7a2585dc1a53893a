' Backs the expense-code maintenance page: it saves edits to an expense row, deletes a row,
' filters and sorts the expense grid, opens the printed report and turns a dollar markup into a
' percentage of cost. Find and sort share their state through session keys: fs_ExpSelect,
' fs_ExpWhere and fs_ExpOrderBy are joined into fs_ExpsSQL each time the grid is rebound, so a
' sort keeps the current filter and a find keeps the current order. ExpSortField names the column
' that Find searches and picks the hint text shown after a sort. The update reads most of its
' values from session keys named after the form's text boxes, which it fills by calling
' fp_SwapSessionVariables(True) before building its SQL.
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Data
Imports System.Web.UI.DataVisualization.Charting

Partial Public Class ExpenseCodes : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes the edited expense back to the row whose ExpID is code:sub. The statement mixes
    ''' inline literals with four positional ? markers. OleDb binds parameters by position and
    ''' ignores their names, so the AddWithValue calls below must stay in the same order as
    ''' ExpBillable, Reimbursable, IsProduct and IsInActive appear in the text.
    ''' </summary>
    Private Sub fp_RateUpdate()
        ' Only the code is trimmed before the blank test, so a description made only of spaces
        ' passes this check.
        If Trim(txtExpCode.Text) = "" Or txtExpDesc.Text = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Expense Code,Description are required field and cannot be left blank.'); </script>")
            Exit Sub
        End If
        Dim cmdExpenseUPD As OleDbCommand
        Dim sSQLCmd As String

        ' The key is rebuilt from code and sub, e.g. code "TRAVEL" with sub "A" gives "TRAVEL:A",
        ' and an empty sub gives "TRAVEL:". The WHERE clause matches on this value, so it must
        ' follow the format stored in ExpID.
        txtExpID.Text = txtExpCode.Text & ":" & txtExpSub.Text

        ' Called before the session-based fields below are read. The matching call with False is
        ' made only after a successful update, so an early exit or an exception skips it.
        fp_SwapSessionVariables(True)

        ' A failed check ends the update before any SQL runs. Any message is left to the
        ' validator.
        If objCustomUIExpense.ValidateOtherFieldsForTypes(Me.Page) = False Then
            Exit Sub
        End If

        'Save Expense Code Information
        Try
            sSQLCmd = "UPDATE Expense SET "
            ' Text columns go through gf_CleanString, while the two account IDs further down have
            ' their single quotes doubled inline.
            sSQLCmd = sSQLCmd & "ExpDescription = '" & gf_CleanString(Session("txtExpDesc")) & "', "
            sSQLCmd = sSQLCmd & "ExpCost = " & gf_ConvertNumToUSDecimal(Session("txtExpCost")) & ", "
            sSQLCmd = sSQLCmd & "ExpMarkup = " & gf_ConvertNumToUSDecimal(Session("txtExpMark")) & ", "
            sSQLCmd = sSQLCmd & "Tax1_Rate = " & gf_ConvertNumToUSDecimal(Session("txtExpTax1")) & ", "
            sSQLCmd = sSQLCmd & "Tax2_Rate = " & gf_ConvertNumToUSDecimal(Session("txtExpTax2")) & ", "
            sSQLCmd = sSQLCmd & "Tax3_Rate = " & gf_ConvertNumToUSDecimal(Session("txtExpTax3")) & ", "
            sSQLCmd = sSQLCmd & "Exp_Memo = '" & gf_CleanString(Session("txtExpMemo")) & "', "
            sSQLCmd = sSQLCmd & "ExpBillable = ?, "
            sSQLCmd = sSQLCmd & "Reimbursable = ?, "
            sSQLCmd = sSQLCmd & "IsProduct = ?, "
            sSQLCmd = sSQLCmd & "IsInActive = ?, "
            sSQLCmd = sSQLCmd & "IncomeAccountID = '" & Replace(Session("txtincomeaccountid") & "", "'", "''") & "', "
            sSQLCmd = sSQLCmd & "ExpenseAccountID = '" & Replace(Session("txtexpenseaccountid") & "", "'", "''") & "', "
            ' CInt throws on a non-numeric session value. The outer Catch then shows the generic
            ' save error and nothing is written.
            sSQLCmd = sSQLCmd & "ExpType = " & (CInt(Session("ddexpensetype"))) & ", " 'ddexpensetype
            ' The three Other fields come straight from the text boxes rather than from session.
            sSQLCmd = sSQLCmd & "Other1 = '" & gf_CleanString(TxtOther1.Text) & "', "
            sSQLCmd = sSQLCmd & "Other2 = '" & gf_CleanString(TxtOther2.Text) & "', "
            sSQLCmd = sSQLCmd & "Other3 = '" & gf_CleanString(TxtOther3.Text) & "', "


            ' Jet takes a date literal delimited by #, while other providers get a quoted string.
            ' Both forms store the current time converted to UTC.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQLCmd = sSQLCmd & "LastUpdated = " & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# , "
            Else
                sSQLCmd = sSQLCmd & "LastUpdated = " & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "', "
            End If

            ' The comma separates this fragment from PurchaseTaxRate, which must stay the last
            ' assignment because no comma follows it before WHERE.
            sSQLCmd = sSQLCmd & gf_AppendSQLUpdateString("DefaultGroupID", txtExpenseDefaultGroup.Text, "String", "JET") & ","

            ' An empty purchase-tax box stores 0 instead of leaving the column unchanged.
            If txtExpPurchaseTax.Text <> "" Then
                sSQLCmd = sSQLCmd & "PurchaseTaxRate= " & gf_ConvertNumToUSDecimal(txtExpPurchaseTax.Text)
            Else
                sSQLCmd = sSQLCmd & "PurchaseTaxRate= " & (0)
            End If

            sSQLCmd = sSQLCmd & " WHERE ExpID = '" & Replace(txtExpID.Text, "'", "''") & "';"

            cmdExpenseUPD = New OleDbCommand(sSQLCmd, Session("cnGlobal"))
            cmdExpenseUPD.Parameters.AddWithValue("@ExpBillable", Session("chkExpBillable") & "")
            cmdExpenseUPD.Parameters.AddWithValue("@Reimbursable", Session("chkExpRem"))
            cmdExpenseUPD.Parameters.AddWithValue("@IsProduct", Session("chkExpProd") & "")
            cmdExpenseUPD.Parameters.AddWithValue("@IsInActive", Session("chkExpInActive") & "")
            cmdExpenseUPD.ExecuteNonQuery()

            ' A logging failure is swallowed, so a row that has already been saved is not reported
            ' as a failed save.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "Modify", txtExpID.Text)
            Catch ex As Exception

            End Try

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")

            ' The grid is reloaded from page 0 so the saved values show at once.
            fp_fillExpenseGrid(0, True)

            cmdExpenseUPD.Dispose()
            cmdExpenseUPD = Nothing

            fp_SwapSessionVariables(False)
        Catch ex As Exception
            ' Any exception ends up here, including one raised after ExecuteNonQuery, so the row
            ' may already be updated even though this error is shown.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        Finally
            sSQLCmd = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the expense whose ID is held in Session("txtExpID") and logs the delete before the
    ''' result is checked.
    ''' </summary>
    Private Sub fp_DeleteCP()
        Dim iRecAffected As Short = 0
        Dim sSQLCmd As String = String.Empty

        Try
            iRecAffected = gf_DeleteRecord(Session("txtExpID"), "ExpID", "Expense", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
            'for event log
            WriteToEventLogFile(Session("gs_UserID").ToString, "Expense", "Delete", Session("txtExpID"))
            ' The follow-up steps run only when gf_DeleteRecord returns 0: the form is reset, an
            ' ID-history record is added and the status bar is set. Any other return value skips
            ' all three without a message.
            If iRecAffected = 0 Then
                fp_CancelCP()
                gp_ChangeIDHistoryAddRecord(1, "Expense", Session("txtExpID"), Session("txtExpID"), Session("gs_UserID").ToString)
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> window.status= 'Data Deleted Successfully'; </script>")
            End If

        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Error Message", "<script language=Javascript> alert('Error! Ocurred while deleting data.' ); </script>")
        Finally
            iRecAffected = 0
        End Try
    End Sub

    ''' <summary>
    ''' Runs a "contains" search on the current sort column, counts the matches first and rebinds
    ''' the grid only when the count is non-zero.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim sFindString As String = String.Empty
        Dim temptxt As String = String.Empty
        Dim cmdExpenseSearch As OleDbCommand
        Dim irecCount As Integer
        Dim sSQL1 As String
        Try
            gridExp.CurrentPageIndex = 0

            ' With no sort chosen yet, the search runs on ExpID.
            If Session("ExpSortField") = "" Then Session("ExpSortField") = "ExpID"

            If Session("ExpSortField") = "ExpBillable" Or
                Session("ExpSortField") = "Reimbursable" Or
                Session("ExpSortField") = "IsInActive" Or
                Session("ExpSortField") = "IsProduct" Then

                ' For the yes/no columns, any "y" in the text becomes "-1" and any "n" becomes
                ' "0". The "n" test runs on the text after the first replacement, and "-1"
                ' contains no "n", so "Yes" gives "-1" and "No" gives "0". The typed text is kept
                ' in temptxt so it can be restored later.
                If InStr(txtFind.Text.ToLower().Trim(), "y") <> 0 Then
                    temptxt = txtFind.Text
                    txtFind.Text = "-1"
                End If
                If InStr(txtFind.Text.ToLower().Trim(), "n") <> 0 Then
                    temptxt = txtFind.Text
                    txtFind.Text = "0"
                End If
            End If
            If Session("ExpSortField") = "ExpType" Then

                ' Each test here also sees the result of the one before it: "Item" becomes "1",
                ' "None" becomes "2", and any text containing "0" becomes "0".
                If InStr(txtFind.Text.ToLower().Trim(), "i") <> 0 Then
                    temptxt = txtFind.Text
                    txtFind.Text = "1"
                End If
                If InStr(txtFind.Text.ToLower().Trim(), "n") <> 0 Then
                    temptxt = txtFind.Text
                    txtFind.Text = "2"
                End If

                If InStr(txtFind.Text.ToLower().Trim(), "0") <> 0 Then
                    temptxt = txtFind.Text
                    txtFind.Text = "0"
                End If
            End If

            ' When chk_Status is checked the filter starts with AND, so it must follow another
            ' WHERE. In the count query below, that WHERE comes from sFindString.
            If txtFind.Text <> "" Then
                If chk_Status.Checked = True Then
                    Session("fs_ExpWhere") = " AND (" & Session("ExpSortField") & " Like '%" & Replace(txtFind.Text, "'", "''") & "%') "
                Else
                    Session("fs_ExpWhere") = " WHERE (" & Session("ExpSortField") & " Like '%" & Replace(txtFind.Text, "'", "''") & "%') "
                End If
            Else
                Session("fs_ExpWhere") = ""
            End If


            If chk_Status.Checked = True Then 'Inactive
                sFindString = " WHERE (" & Session("ExpSortField") & " Like '%" & Replace(txtFind.Text, "'", "''") & "%') "
            Else
                sFindString = ""
            End If
            sSQL1 = "SELECT COUNT(*)FROM Expense "
            ' Unless the control is skipped, security is off or the user is SUPERVISOR, the count
            ' covers only expense IDs listed in EmployeeControl with ControlType 3 for this user.
            If Session("giEC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSQL1 += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                sSQL1 += " ON Expense.ExpID = EC.ControlID "
            End If
            cmdExpenseSearch = New OleDbCommand(sSQL1 & sFindString & Session("fs_ExpWhere"), Session("cnGlobal"))
            ' ExecuteScalar runs twice: once for the DBNull test and once to read the count.
            If Not IsDBNull(cmdExpenseSearch.ExecuteScalar) Then
                irecCount = CType(cmdExpenseSearch.ExecuteScalar(), Int32)
                ' No match: the grid is rebound with the current order and no filter, and both the
                ' search box and the stored filter are cleared, so the next sort is unfiltered
                ' too.
                If irecCount = 0 Then
                    cmdExpenseSearch.Dispose()
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                    Session("fs_ExpsSQL") = Session("fs_ExpSelect") & Session("fs_ExpOrderBy") & ";"
                    ' The search rebinds page 0 with a fixed page size of 10, while the sort
                    ' handler uses ddRows.
                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_ExpsSQL"), 0, 10, Session("MaximumRecords"), True)
                    BindGrid(gridExp, dt, False)
                    txtFind.Text = ""
                    Session("fs_ExpWhere") = ""
                    SetGridEditMode(False)
                    Exit Sub
                Else
                    Session("fs_ExpsSQL") = Session("fs_ExpSelect") & Session("fs_ExpWhere") & Session("fs_ExpOrderBy") & ";"

                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_ExpsSQL"), 0, 10, Session("MaximumRecords"), True)
                    BindGrid(gridExp, dt, False)
                    ' Puts back the user's words (e.g. "Yes") in place of the mapped value ("-1").
                    If temptxt <> "" Then
                        txtFind.Text = temptxt
                    End If
                    cmdCancel.Enabled = True
                    lnkCancel.Enabled = True
                    SetGridEditMode(False)
                End If
            Else
                If temptxt <> "" Then
                    txtFind.Text = temptxt
                End If
                irecCount = 1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                Session("fs_ExpWhere") = ""
                ' This branch leaves cmdCancel and lnkCancel unchanged and calls SetGridEditMode
                ' with True, unlike the two paths above.
                SetGridEditMode(True)
            End If

            cmdExpenseSearch.Dispose()
            cmdExpenseSearch = Nothing

        Catch Exception As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Error Message", "<script language=Javascript> alert('Error! Ocurred while searching data.' ); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the order for a repeated column and starts any new column ascending. Clicking
    ''' ExpCost three times gives "ExpCost ASC", then "ExpCost DESC", then "ExpCost ASC" again, and
    ''' then clicking ExpType gives "ExpType ASC".
    ''' </summary>
    Private Sub gridExp_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridExp.SortCommand
        'Purpose: The sort command for DataGrid gridExp
        Try
            Dim sSortString As String
            If Session("fs_LastSortField") = e.SortExpression.ToString Then
                If Session("fs_ExpLastSortOrder") = "ASC" Then
                    sSortString = e.SortExpression.ToString & " DESC"
                    Session("fs_ExpLastSortOrder") = "DESC"
                Else
                    sSortString = e.SortExpression.ToString & " ASC"
                    Session("fs_ExpLastSortOrder") = "ASC"
                End If
            Else
                sSortString = e.SortExpression.ToString & " ASC"
                Session("fs_ExpLastSortOrder") = "ASC"
            End If
            Session("ExpSortField") = e.SortExpression.ToString
            ' Puts a hint in the search box naming the column Find will search next. Any column
            ' not listed falls to the code hint.
            Select Case CStr(Session("ExpSortField"))
                Case "IsProduct"
                    txtFind.Text = "Search Product ..."
                Case "ExpSub"
                    txtFind.Text = "Search Sub ..."
                Case "ExpDescription"
                    txtFind.Text = "Search Description ..."
                Case "ExpCost"
                    txtFind.Text = "Search Cost ..."
                Case "ExpMarkup"
                    txtFind.Text = "Search Markup ..."
                Case "ExpBillable"
                    txtFind.Text = "Search Billable ..."
                Case "Reimbursable"
                    txtFind.Text = "Search Reimbursable ..."
                Case "Tax1_Rate"
                    txtFind.Text = "Search Tax1_Rate ..."
                Case "Tax2_Rate"
                    txtFind.Text = "Search Tax2_Rate ..."
                Case "Tax3_Rate"
                    txtFind.Text = "Search Tax3_Rate ..."
                Case "IsInActive"
                    txtFind.Text = "Search InActive ..."
                Case "IncomeAccountID"
                    txtFind.Text = "Search Income AccID ..."
                Case "ExpenseAccountID"
                    txtFind.Text = "Search Expense AccID ..."
                Case "ExpType"
                    txtFind.Text = "Search Expense Type ..."
                Case Else
                    txtFind.Text = "Search Code ..."
            End Select

            ' Only the ORDER BY part is replaced, so any active filter in fs_ExpWhere carries
            ' over.
            Session("fs_ExpOrderBy") = " ORDER BY " & sSortString
            Session("fs_ExpsSQL") = Session("fs_ExpSelect") & Session("fs_ExpWhere") & Session("fs_ExpOrderBy") & ";"
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_ExpsSQL"), gridExp.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            BindGrid(gridExp, dt, False)
            Session("fs_LastSortField") = e.SortExpression.ToString

            ' The sort string is saved as a per-user setting under EXP_GRID_SORTFLD.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EXP_GRID_SORTFLD", sSortString, True, Session("gs_UserID").ToUpper)
            fp_ProcessSessionVariables(True, False, "")

            ' After a sort the selection is cleared and the save and update controls are disabled
            ' until a row is picked again.
            imgCover.Visible = True
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            SetGridEditMode(False)
            gridExp.SelectedIndex = -1
        Catch Exception As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ExpenseCodes), "Error Message", "<script language=Javascript> alert('Error! Ocurred while sorting data.' ); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' The image button and the link below open the same report with the same arguments.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Expense Codes", Session, Me.Page, True, False)
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Expense Codes", Session, Me.Page, True, False)
    End Sub

    ''' <summary>
    ''' A markup typed with a leading "$" is read as an amount and rewritten as a percentage of
    ''' cost. With cost 200 and markup "$50", the result is 100 / 200 * 50 = 25, formatted to
    ''' Session("No_Decimals") places. Text without "$" is left as typed.
    ''' </summary>
    Private Sub txtExpMark_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtExpMark.TextChanged
        If txtExpMark.Text.Trim.StartsWith("$") Then
            Dim markval As String = txtExpMark.Text.Trim().Substring(1, txtExpMark.Text.Trim().Length() - 1)

            ' An empty cost is set to "0", which then forces the markup to 0 in the next test.
            If (txtExpCost.Text = "") Then
                txtExpCost.Text = "0"
            End If
            If (txtExpCost.Text.Trim() = "0" Or txtExpCost.Text.Trim() = "0.0000") Then
                txtExpMark.Text = 0
            ElseIf (markval <> "" And txtExpMark.Text.Trim() <> "" And txtExpCost.Text.Trim() <> "0") Then
                txtExpMark.Text = FormatNumber((100 / Convert.ToDouble(IIf(txtExpCost.Text.Trim().StartsWith("$"), txtExpCost.Text.Trim().Substring(1, txtExpCost.Text.Trim().Length() - 1), txtExpCost.Text.Trim()))) * Convert.ToDouble(markval), Session("No_Decimals"))
            Else
                txtExpMark.Text = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the index of the first column whose AccessibleHeaderText matches, ignoring case, or
    ''' -1 when none matches.
    ''' </summary>
    Private Function findColumnIndex(ByVal gridView As GridView, ByVal accessibleHeaderText As String) As Integer
        For colIndex As Integer = 0 To gridView.Columns.Count - 1
            Dim headerText As String = gridView.Columns(colIndex).AccessibleHeaderText
            If String.Compare(headerText, accessibleHeaderText, True) = 0 Then
                Return colIndex
            End If
        Next
        Return (-1)
    End Function
End Class
