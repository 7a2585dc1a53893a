' Code-behind for a pop-up page that applies one set of edits to several Activity rows at once.
' Page_Load checks the session, then on first load sets the labels, wires the client-side
' handlers, fills the two account drop-downs and keeps the selected IDs from the query string in
' ViewState. A save button or link calls fp_ApplyBatchChange. It reads those IDs back, loads the
' matching rows, and sets only the fields whose checkbox is ticked. It then writes the rows back
' with a generated UPDATE command, and PreRender sets which rate boxes are enabled on every
' request.
Imports System.Data.OleDb
Imports System.Text
Imports System.Web.UI

Public Class ActivityCodesBatchChange
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The stored session ID is compared with the live one; on a mismatch the expiry message is
        ' written and Response.End stops the page, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The decimal-places setting goes into a hidden field on every request so client script
        ' can read it.
        txtDecPlaces.Value = CStr(Session("No_Decimals"))

        gp_AddGlobalClientVar(Me.Page)
        If Not Page.IsPostBack Then
            'DIsplay the selected Activity Codes
            fp_ApplyCustomLabels()
            fp_ControlAttributes()
            fp_FillAccountCombos()
            ' The IDs are kept in ViewState because the query string is read only on first load,
            ' while saving happens on a postback. For example "AIDs=_12_15" splits to {"", "12",
            ' "15"}.
            ViewState("SelectedActivityIDs") = Request.QueryString("AIDs").Split("_"c)
        End If
    End Sub
    Private Sub fp_ApplyCustomLabels()
        Page.Title = Session("Activity_CustomLabel") & " Batch Change"
        lblChangeActivity.Text = "Change " & Session("Activity_CustomLabel") & "(s):"
        cHkTax1.Text = CStr(Session("AC_CustomLabel_1")) 'Added 31-07-2009
        chkTax2.Text = CStr(Session("AC_CustomLabel_2"))
        ChkTax3.Text = CStr(Session("AC_CustomLabel_3"))
    End Sub
    Private Sub fp_FillAccountCombos()
        Dim l_sql As String
        Dim l_dtrow As DataRow
        Dim l_dt_AccountCodes As DataTable = Nothing
        l_sql = ""

        l_sql =
              "SELECT AccountList.AccountID as ID, AccountList.AccountName AS ActName, AccountTypeList.AccountTypeName AS ActType " &
              "FROM AccountTypeList INNER JOIN AccountList ON AccountTypeList.AccountTypeID = AccountList.AccountTypeID " &
              "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"

        l_dtrow = Nothing

        Try
            ' The same connection object from the session is used here and by the batch update.
            l_dt_AccountCodes = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sql, 1, 10, CInt(Session("MaximumRecords")), True)

            cmbChangeACTIncAccID.DataSource = l_dt_AccountCodes
            cmbChangeACTIncAccID.DataTextField = "ActName"
            cmbChangeACTIncAccID.DataValueField = "ID"
            ' A blank row is inserted at position 0 of the shared table before the first DataBind.
            ' The second combo binds the same table afterwards, so both lists start with an empty
            ' entry.
            l_dtrow = l_dt_AccountCodes.NewRow
            l_dt_AccountCodes.Rows.InsertAt(l_dtrow, 0)
            cmbChangeACTIncAccID.DataBind()

            cmbChangeACTExpAccID.DataSource = l_dt_AccountCodes
            cmbChangeACTExpAccID.DataTextField = "ActName"
            cmbChangeACTExpAccID.DataValueField = "ID"
            cmbChangeACTExpAccID.DataBind()

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' Only the local reference is cleared; the combos still hold the table as their
            ' DataSource.
            l_dt_AccountCodes = Nothing
        End Try

    End Sub
    Private Sub fp_ApplyBatchChange()
        Dim l_StrSQLQuery As String = String.Empty
        Dim l_da As OleDbDataAdapter = Nothing
        Dim l_dt As DataTable = New DataTable
        Dim l_StrSQL As StringBuilder = New StringBuilder()
        Dim i As Short = 0

        Try
            l_StrSQL.Append("SELECT Activity.* FROM Activity WHERE ActivityID IN(")

            If Not ViewState("SelectedActivityIDs") Is Nothing Then
                ' The loop starts at index 1, so element 0 of the split array is never added. With
                ' {"", "12", "15"} the clause gets '12' and '15'.
                For i = 1 To CType(ViewState("SelectedActivityIDs"), Array).Length - 1
                    ' Each ID is quoted as a string literal, with embedded single quotes doubled.
                    l_StrSQL.Append("'" + Replace(ViewState("SelectedActivityIDs")(i).ToString(), "'", "''") + "',")
                Next
                ' Substring drops the trailing comma before the closing parenthesis, giving
                ' "...IN('12','15')". If ViewState holds no IDs, the query stays empty.
                l_StrSQLQuery = l_StrSQL.ToString().Substring(0, l_StrSQL.ToString().Length - 1) + ")"
            End If

            l_da = New OleDbDataAdapter(l_StrSQLQuery, CType(Session("cnGlobal"), OleDbConnection))
            Dim ocb As New OleDbCommandBuilder(l_da)
            ' OverwriteChanges makes the generated UPDATE match rows by primary key only, without
            ' comparing original column values.
            ocb.ConflictOption = ConflictOption.OverwriteChanges
            l_da.SelectCommand.CommandText = l_StrSQLQuery
            ' Bracket quoting lets the builder handle column names that are reserved words or
            ' contain spaces.
            ocb.QuotePrefix = "["
            ocb.QuoteSuffix = "]"
            l_da.Fill(l_dt)
            For i = 0 To l_dt.Rows.Count - 1
                ' Each non-blank entry that IsNumeric rejects is replaced by "0" before use. These
                ' checks change the textboxes, not the rows, so they give the same result on every
                ' pass.
                If txTAx1.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(CStr(txTAx1.Text))) Then
                        txTAx1.Text = "0"
                    End If
                End If
                If Txtax2.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(CStr(Txtax2.Text))) Then
                        Txtax2.Text = "0"
                    End If
                End If
                If txTax3.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(CStr(txTax3.Text))) Then
                        txTax3.Text = "0"
                    End If
                End If
                If txtBillRate.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(CStr(txtBillRate.Text))) Then
                        txtBillRate.Text = "0"
                    End If
                End If
                If txtCostRate.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(CStr(txtCostRate.Text))) Then
                        txtCostRate.Text = "0"
                    End If
                End If
                If txtMinHrs.Text.ToString.Trim <> "" Then
                    If Not IsNumeric(Trim(CStr(txtMinHrs.Text))) Then
                        txtMinHrs.Text = "0"
                    End If
                End If
                ' Returning here skips the Update call, so none of the rows are saved, even ones
                ' already changed in memory on earlier passes.
                If Val(txtCostRate.Text.Trim) > 999999999999 Then
                    Alert.Show("Value is too large to fit", "alert")
                    txtCostRate.Text = Format(0, "Currency")
                    Return
                End If

                If Val(txtBillRate.Text.Trim) > 999999999999 Then
                    Alert.Show("Value is too large to fit", "alert")
                    txtBillRate.Text = Format(0, "Currency")
                    Return
                End If
                ' Every field below follows the same rule: a row column is set only when its
                ' checkbox is ticked and, for text fields, the box is not blank. Unticked fields
                ' keep their stored values.
                If ChkAcDescription.Checked And txtDesc.Text.Trim <> "" Then
                    l_dt.Rows(i)("ActivityDescription") = txtDesc.Text
                End If
                If chkBillrate.Checked And txtBillRate.Text.Trim <> "" Then
                    l_dt.Rows(i)("AC_BillRate") = CDec(txtBillRate.Text)

                End If
                If chkCostRate.Checked And txtCostRate.Text.Trim <> "" Then
                    l_dt.Rows(i)("AC_CostRate") = CDec(txtCostRate.Text)
                End If
                If chkBill.Checked Then
                    ' chkBill chooses whether to change the flag, and chkBill1 gives the value.
                    ' CInt turns True into -1 and False into 0.
                    l_dt.Rows(i)("ActivityBillable") = CInt(chkBill1.Checked)
                End If
                If chkMinHrs.Checked And txtMinHrs.Text.Trim <> "" Then
                    l_dt.Rows(i)("AC_MinHours") = txtMinHrs.Text
                End If
                If cHkTax1.Checked And txTAx1.Text.Trim <> "" Then
                    ' The currency symbol in gs_decCurrSym is removed before the text is stored as
                    ' the tax rate.
                    l_dt.Rows(i)("Tax1_Rate") = Replace(CStr(txTAx1.Text), gs_decCurrSym, "")
                End If

                If chkTax2.Checked And Txtax2.Text.Trim <> "" Then
                    l_dt.Rows(i)("Tax2_Rate") = Replace(CStr(Txtax2.Text), gs_decCurrSym, "")
                End If

                If ChkTax3.Checked And txTax3.Text.Trim <> "" Then
                    l_dt.Rows(i)("Tax3_Rate") = Replace(CStr(txTax3.Text), gs_decCurrSym, "")
                End If

                If chkInactive.Checked Then
                    l_dt.Rows(i)("IsInActive") = CInt(chkInactive1.Checked)
                End If
                ' Only SelectedIndex is tested, so the blank first entry counts as a selection and
                ' its empty value is assigned.
                If (cmbChangeACTIncAccID.SelectedIndex <> -1) And chkIncAccIDActivity.Checked Then
                    l_dt.Rows(i)("IncomeAccountID") = cmbChangeACTIncAccID.SelectedItem.Value
                End If

                If (cmbChangeACTExpAccID.SelectedIndex <> -1) And chkExpAccIDActivity.Checked Then
                    l_dt.Rows(i)("ExpenseAccountID") = cmbChangeACTExpAccID.SelectedItem.Value
                End If

                'Write to the Log File
                WriteToEventLogFile(Session("gs_UserID").Trim.ToUpper & "~" & "Activity" & "~" & "Modify" & "~" & l_dt.Rows(i)("ActivityID"), "Activity Batch Update", "Update", l_dt.Rows(i)("ActivityID"))
            Next i
            ' The UPDATE command is generated from the SELECT against Activity. Update then sends
            ' one statement for each row that was changed.
            l_da.UpdateCommand = ocb.GetUpdateCommand
            l_da.Update(l_dt)

            ' The success message is shown by client script once the page is returned to the
            ' browser.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodesBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")

            l_dt.Dispose()

        Catch ex As Exception
            ' Any failure, including a failed Update, is passed to the shared handler and then
            ' shown to the user as a generic alert.
            gp_ExceptionHandler(ex)
            Alert.Show("An Unknown Error Occurred while applying the changes." &
                         "Please Contact Technical Support for Assistance", "alert")
        End Try
    End Sub
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/activity_batch_change.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/activity_batch_change.htm',false);return false;")

        txtBillRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The bill and cost rate handlers receive the configured decimal places for rates; the
        ' other fields call RatesEdited with the field name only.
        txtBillRate.Attributes.Add("onblur", "javascript:RatesEdited('txtBillRate','" & gs_DecimalPlacesForRates & "');")
        ' NumericOnly limits keystrokes in the browser; server-side checks in fp_ApplyBatchChange
        ' still handle pasted or non-numeric text.
        txtBillRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtCostRate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtCostRate.Attributes.Add("onblur", "javascript:RatesEdited('txtCostRate','" & gs_DecimalPlacesForRates & "');")
        txtCostRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMinHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMinHrs.Attributes.Add("onblur", "javascript:RatesEdited('txtMinHrs');")
        txtMinHrs.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txTAx1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txTAx1.Attributes.Add("onblur", "javascript:RatesEdited('txTAx1');")
        txTAx1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        Txtax2.Attributes.Add("onfocus", "javascript:Focused(this)")
        Txtax2.Attributes.Add("onblur", "javascript:RatesEdited('Txtax2');")
        Txtax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txTax3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txTax3.Attributes.Add("onblur", "javascript:RatesEdited('txTax3');")
        txTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

    End Sub

    Private Sub cmbSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmbSave.Click
        ' The image button only forwards to the link handler, so both controls save the same way;
        ' the sender and event arguments are not used.
        lnkSave_Click(Nothing, Nothing)

    End Sub
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub
    Private Sub ActivityCodesBatchChange_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Cancel closes the window in the browser without a postback, so nothing is saved.
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        ' This runs on every request, including postbacks, so access to editing bill and cost
        ' rates follows the current session flag.
        txtBillRate.Enabled = Session("gi_AccesstoBRandCR")
        txtCostRate.Enabled = Session("gi_AccesstoBRandCR")
    End Sub
End Class
