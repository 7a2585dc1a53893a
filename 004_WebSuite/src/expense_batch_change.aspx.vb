' Lets a user change chosen fields on several expense records at once. Page_Load first checks the
' session. On the first request it sets the labels, attaches the client scripts, fills both
' account lists from one shared table, and keeps the expense IDs from the query string in
' ViewState. Either save control runs fp_ApplyBatchChange. That method loads those expenses with a
' parameterised IN query, overwrites only the fields whose check box is ticked, logs each row and
' writes the changes back through a command builder. PreRender enables cost and markup input from
' the same session permission that the save step checks.
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI.Page
Imports System.Text
Imports System.Drawing.Color

Public Class ExpenseCodesBatchChange
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Check for Valid Session
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Place the decimals places for Rates & rates in this hidden field.
        txtDecPlaces.Value = Session("No_Decimals")

        gp_AddGlobalClientVar(Page)

        ' Setup runs only on the first request. Later postbacks rely on ViewState to keep the
        ' labels, the combo items and the ID list.
        If Not Page.IsPostBack Then
            fp_ApplyCustomLabels()
            fp_ControlAttributes()
            fp_FillAccountCombos()
            ' The IDs arrive joined by underscores. fp_ApplyBatchChange skips index 0, so "_12_15"
            ' splits into {"", "12", "15"} and updates expenses 12 and 15.
            ViewState("SelectedExpenseIDs") = Request.QueryString("EIDs").Split("_"c)
        End If
    End Sub

    Private Sub fp_ApplyCustomLabels()
        Page.Title = CStr(Session("EC_CustomLabel") & " Batch Change")
        lblChangeExpense.Text = "Change " & Session("EC_CustomLabel") & "(s):"
        cHkTax1.Text = Session("EC_CustomLabel_1")
        chkTax2.Text = Session("EC_CustomLabel_2")
        ChkTax3.Text = Session("EC_CustomLabel_3")
    End Sub

    Private Sub fp_FillAccountCombos()
        Dim lsSQL As String = ""
        'Filling Income account combo
        lsSQL = "SELECT AccountList.AccountID as ID, AccountList.AccountName AS ActName, AccountTypeList.AccountTypeName AS ActType "
        lsSQL = lsSQL & "FROM AccountTypeList INNER JOIN AccountList ON AccountTypeList.AccountTypeID = AccountList.AccountTypeID "
        lsSQL = lsSQL & "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"

        Dim ldr_NewRow As DataRow = Nothing
        Dim dtl_ExpenseIncome As DataTable
        Try
            dtl_ExpenseIncome = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 1, 10, CInt(Session("MaximumRecords")), True)

            cmbChangeIncAccID.DataSource = dtl_ExpenseIncome
            cmbChangeIncAccID.DataTextField = "ActName"
            cmbChangeIncAccID.DataValueField = "ID"
            ' A blank row goes in at index 0 before binding, so the list opens with an empty
            ' entry. The expense combo binds to the same table, so it gets that entry too.
            ldr_NewRow = dtl_ExpenseIncome.NewRow()
            dtl_ExpenseIncome.Rows.InsertAt(ldr_NewRow, 0)
            cmbChangeIncAccID.DataBind()

            'Filling Expense Account combo
            cmbChangeExpAccID.DataSource = dtl_ExpenseIncome
            cmbChangeExpAccID.DataTextField = "ActName"
            cmbChangeExpAccID.DataValueField = "ID"
            cmbChangeExpAccID.DataBind()
        Catch l_Ex As Exception
            gp_ExceptionHandler(l_Ex)
            Alert.Show("An Unknown Error Occurred while loading the accounts.Please Contact Technical Support for Assistance", "alert")

        Finally
            ' Only the local reference is cleared here; the combos keep their bound items.
            dtl_ExpenseIncome = Nothing
        End Try
    End Sub

    Private Sub fp_ApplyBatchChange()
        Dim lsSQL As String = String.Empty
        Dim cmd_Expense As OleDbDataAdapter = Nothing
        Dim cmdBuilder_Expense As OleDbCommandBuilder
        Dim lsb_SQLBuilder As StringBuilder = New StringBuilder
        Dim dt_Expense As New DataTable
        Dim i As Int16 = 0

        Try
            ' One "?" is appended for each ID from index 1 onward, and Substring removes the last
            ' comma. A three-element array {"", "12", "15"} gives "IN(?,?)".
            lsb_SQLBuilder.Append("SELECT Expense.* FROM Expense WHERE ExpID IN(")
            If Not ViewState("SelectedExpenseIDs") Is Nothing Then
                For i = 1 To CType(ViewState("SelectedExpenseIDs"), Array).Length - 1
                    lsb_SQLBuilder.Append("?,")
                Next
                lsSQL = lsb_SQLBuilder.ToString.Substring(0, lsb_SQLBuilder.ToString.Length - 1) & ")"
            End If

            cmd_Expense = New OleDbDataAdapter(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
            If Not ViewState("SelectedExpenseIDs") Is Nothing Then
                For i = 1 To CType(ViewState("SelectedExpenseIDs"), Array).Length - 1
                    ' OleDb binds parameters by position, so the "@p" names are ignored. The loop
                    ' must run in the same order and over the same range as the placeholder loop.
                    cmd_Expense.SelectCommand.Parameters.AddWithValue("@p" & i, ViewState("SelectedExpenseIDs")(i).ToString)
                Next
            End If
            cmdBuilder_Expense = New OleDbCommandBuilder(cmd_Expense)
            ' With OverwriteChanges the generated UPDATE finds each row by key alone, without
            ' comparing original values. Edits made elsewhere after loading are therefore
            ' overwritten.
            cmdBuilder_Expense.ConflictOption = ConflictOption.OverwriteChanges

            cmd_Expense.SelectCommand.CommandText = lsSQL
            ' The brackets quote table and column names in the commands the builder generates.
            cmdBuilder_Expense.QuotePrefix = "["
            cmdBuilder_Expense.QuoteSuffix = "]"

            cmd_Expense.Fill(dt_Expense)

            For i = 0 To dt_Expense.Rows.Count - 1
                ' Each field is written only when its own check box is ticked, so unticked fields
                ' keep their stored values. Text fields also need non-blank input.
                If chkDescription.Checked And txtDescription.Text.Trim <> "" Then dt_Expense.Rows(i).Item("ExpDescription") = txtDescription.Text
                If chkBillable.Checked Then
                    If chkBill1.Checked Then
                        ' Flags are stored as -1 for true and 0 for false.
                        dt_Expense.Rows(i).Item("ExpBillable") = -1
                    Else
                        dt_Expense.Rows(i).Item("ExpBillable") = 0
                    End If

                End If
                ' Markup and cost also need the same permission flag that PreRender uses. Cost is
                ' converted with CDbl, while markup and tax text is left to the DataTable column
                ' to convert.
                If chkMU.Checked And txtMU.Text.Trim <> "" And CType(Session("AllowAccessToCostRateMarkup_Exp"), Boolean) Then dt_Expense.Rows(i).Item("ExpMarkup") = txtMU.Text
                If chkCost.Checked And txtCost.Text.Trim <> "" And CType(Session("AllowAccessToCostRateMarkup_Exp"), Boolean) Then dt_Expense.Rows(i).Item("ExpCost") = CDbl(txtCost.Text)
                If chkReimb.Checked Then
                    If chkRemb.Checked Then
                        dt_Expense.Rows(i).Item("Reimbursable") = -1
                    Else
                        dt_Expense.Rows(i).Item("Reimbursable") = 0
                    End If

                End If
                If cHkTax1.Checked And txtTax1.Text.Trim <> "" Then dt_Expense.Rows(i).Item("tax1_Rate") = txtTax1.Text
                If chkTax2.Checked And txtTax2.Text.Trim <> "" Then dt_Expense.Rows(i).Item("tax2_Rate") = txtTax2.Text
                If ChkTax3.Checked And txtTax3.Text.Trim <> "" Then dt_Expense.Rows(i).Item("tax3_Rate") = txtTax3.Text
                If chkInactive.Checked Then
                    If chkInactive1.Checked Then
                        dt_Expense.Rows(i).Item("IsInActive") = -1
                    Else
                        dt_Expense.Rows(i).Item("IsInActive") = 0
                    End If
                End If
                ' The selected item's Value is written as the account ID, including when the blank
                ' first entry is chosen.
                If (cmbChangeIncAccID.SelectedIndex <> -1) And chkIncAccID.Checked Then dt_Expense.Rows(i).Item("IncomeAccountID") = cmbChangeIncAccID.SelectedItem.Value
                If (cmbChangeExpAccID.SelectedIndex <> -1) And chkExpAccID.Checked Then dt_Expense.Rows(i).Item("ExpenseAccountID") = cmbChangeExpAccID.SelectedItem.Value

                Try
                    If uchkExpenseType.Checked Then
                        If ucmbExpenseType.SelectedIndex <> -1 Then
                            ' The expense type is stored as the combo's index, and index 1 also
                            ' marks the expense as a product. Any error here is swallowed, so the
                            ' row's other changes still go through.
                            dt_Expense.Rows(i).Item("ExpType") = ucmbExpenseType.SelectedIndex
                            If ucmbExpenseType.SelectedIndex = 1 Then dt_Expense.Rows(i).Item("IsProduct") = -1 Else dt_Expense.Rows(i).Item("IsProduct") = 0
                        End If
                    End If
                Catch ex As Exception
                    '. . . do nothing
                End Try

                ' One log entry per row joins user, entity, action and ExpID with "~". It is
                ' written before Update, so a row is logged even if the later Update fails.
                WriteToEventLogFile(CStr(Session("gs_UserID").Trim.ToUpper & "~" & "Expense" & "~" & "Modify" & "~" & dt_Expense.Rows(i).Item("ExpID")), "Expense Batch Update", "Update", CStr(dt_Expense.Rows(i).Item("ExpID")))
            Next

            ' Update sends one UPDATE for each modified row and skips rows that were not changed.
            cmd_Expense.UpdateCommand = cmdBuilder_Expense.GetUpdateCommand
            cmd_Expense.Update(dt_Expense)
            ' The confirmation script is registered only after Update returns. Any failure jumps
            ' to the Catch block, which shows the alert instead.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodesBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")

            dt_Expense.Dispose()
        Catch lex_Exception As Exception
            gp_ExceptionHandler(lex_Exception)
            Alert.Show("An Unknown Error Occurred while applying the changes.Please Contact Technical Support for Assistance", "alert")

        End Try
    End Sub

    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/expense_batch_change.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/expense_batch_change.htm',false);return false;")

        txtCost.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        ' Only the cost field passes the decimal places to RatesEdited; the tax fields call it
        ' with the field name alone.
        txtCost.Attributes.Add("onblur", "javascript:RatesEdited('txtCost','" & gs_DecimalPlacesForRates & "');")

        txtMU.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMU.Attributes.Add("onblur", "javascript:markupValid(this)")

        txtTax1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax1.Attributes.Add("onblur", "javascript:RatesEdited('txtTax1')")
        txtTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtTax2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax2.Attributes.Add("onblur", "javascript:RatesEdited('txtTax2')")
        txtTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")


        txtTax3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtTax3.Attributes.Add("onblur", "javascript:RatesEdited('txtTax3')")
        txtTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtDescription.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")


    End Sub

    ''' <summary>
    ''' This runs on every request, including postbacks, so the Cancel handlers and the
    ''' permission-based enabled state are set again each time.
    ''' </summary>
    Private Sub ExpenseCodesBatchChange_PreRender(ByVal sender As Object, _
                                                  ByVal e As System.EventArgs) Handles Me.PreRender
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        txtCost.Enabled = CType(Session("AllowAccessToCostRateMarkup_Exp"), Boolean)
        txtMU.Enabled = CType(Session("AllowAccessToCostRateMarkup_Exp"), Boolean)
    End Sub

    ''' <summary>
    ''' Both save controls take the same path through fp_ApplyBatchChange.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub

    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_ApplyBatchChange()
    End Sub
End Class
