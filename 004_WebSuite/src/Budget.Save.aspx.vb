' Saves the budget edit form when the save link is clicked. The code first requires an employee or
' employee group. It updates the existing budget, then uses the session value "BudgetMode" to
' decide whether to insert a new BudgetActivity row, a new BudgetExpense row, or nothing; each
' insert uses a fresh GUID key and an OleDb command on the connection kept in session. After the
' attempt, both grids are refilled from their first page, the total is recomputed, the save
' controls are disabled, the mode is cleared and one of the add forms is prepared. Validation and
' insert failures show a browser alert and leave the method before that refresh, so the form and
' mode stay as they were.
Imports System
Imports System.Data.OleDb
Imports System.data.sqlClient
Imports System.Globalization

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Partial Public Class Budget
    Inherits System.Web.UI.Page




    ''' <summary>
    ''' HideControls runs after the save call whatever happened inside it, so the edit panel is
    ''' hidden even when a validation alert made the save stop early.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveActivityExpense()

        '120413
        'hide edit panel
        HideControls("Hide Edit Panel", "Edit")

    End Sub


    Private Sub fp_SaveActivityExpense()

        ' Every alert in this method is registered under the same type and key, "Alert message".
        ' ClientScript keeps only the first block registered with a given type and key in a
        ' request.
        Dim msg As String
        ' 082808 an error is shown if neither EmployeeID nor EGID is set.
        ' do not allow someone to make an entry without either the employeeID or budget category.
        If txtEmp.Text = "" And ddEmpGroupId.SelectedValue = "" Then      '120523 11 changed from cboEGID to ddEmpGroupId
            ' Both halves of the message use the same session label. For example, the label
            ' "Employee" gives "You must enter a value for either EmployeeID or Employee GroupID".
            msg = "You must enter a value for either " + CStr(Session("gs_Employee_CusLabels_0")) + "ID or " + CStr(Session("gs_Employee_CusLabels_0")) + " GroupID"
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & msg & "');</script>")
        Else

            ' This runs before the budget-selected check and before the activity or expense
            ' validation, so the existing budget is updated even when no new row is added
            ' afterwards.
            fp_UpdateExistingBudget()

            ' The value is assigned only after both grids are refilled, from totalLab, totalMisc
            ' and totalExp.
            Dim iAmount As Double
            'Add routine Only if BudgetID on Master is Selected 12/16
            If ddBudgetId.SelectedValue <> "" Then      '120523

                ' The current time is converted to UTC and formatted as text. It goes into the SQL
                ' as a literal, not as a parameter, so it needs delimiters that suit the provider.
                Dim sNowDate As String = mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True)

                ' The provider name is upper-cased before the comparison, so "sql" also matches.
                ' The SQL provider gets a quoted string literal; any other provider gets a
                ' #-delimited date literal, as Access/Jet SQL uses.
                If Session("gs_DataProvider").toUpper = "SQL" Then
                    sNowDate = "'" + sNowDate + "'"
                Else
                    sNowDate = "#" + sNowDate + "#"
                End If


                ' The mode is compared as an exact string. Any other value, including the empty
                ' string set at the end of this method, inserts nothing but still refreshes the
                ' screen.
                If Session("BudgetMode") = "New Activity" Then
                    ' 082808 an error is shown if neither ActivityID nor AGID is set.
                    ' do not allow someone to make an entry without either the activityID or activity group.
                    If txtact.Text.Trim = "" And ddAGID.SelectedValue = "" Then       '120523 11 changed from cboAGID to ddAGID
                        msg = "You must enter a value for either " + CStr(Session("Activity_CustomLabel")) + "ID or " + CStr(Session("Activity_CustomLabel")) + " GroupID"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & msg & "');</script>")
                        ' Leaving here skips the grid refresh and the mode reset, so the form
                        ' stays in "New Activity" mode and the user can correct the entry.
                        Exit Sub
                    End If

                    'validate Custom Field data 120209
                    If Not gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Me.Page, False) Then
                        ' A failed custom-field check also leaves before the refresh and keeps the
                        ' current mode.
                        Exit Sub
                    End If

                    'Add new items
                    Dim ID As System.Guid = System.Guid.NewGuid()
                    ' The GUID string is put into the SQL text inside braces and quotes, giving
                    ' the form '{xxxxxxxx-xxxx-...}'. Only this key is concatenated; the other
                    ' values are bound as parameters.
                    Dim BAID As String = ID.ToString()
                    ' Only an exactly empty box is defaulted. The integer 0 is converted to the
                    ' text "0", so fp_ToUSDecimal gets a number to parse, and the user sees 0
                    ' afterwards. A box holding only spaces is left unchanged.
                    If txtTax1.Text = "" Then   '050106
                        txtTax1.Text = 0
                    End If
                    If txtTax2.Text = "" Then   '050106
                        txtTax2.Text = 0
                    End If
                    If txtTax3.Text = "" Then   '050106
                        txtTax3.Text = 0
                    End If
                    Try

                        ' A blank percent-complete box leaves the PercentComplete column out of
                        ' the insert. The first version has 16 placeholders and the second has 17,
                        ' one for each parameter added below.
                        If txtDone.Text.Trim = "" Then
                            '0 PercentComplete so don't write to [PercentComplete]
                            sSql = "INSERT INTO BudgetActivity" & _
                            "(BAID,BudgetID,EmployeeID,EGID,ActivityID,AGID,BADescription," & _
                                   "BAHours,BARate,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate," & _
                                   "Other1,Other2,Other3,LastUpdated,BAMemo) " & _
                            "VALUES('{" & BAID & "}',?,?,?,?,?,?," & _
                                    "?,?,?,?,?,?," & _
                                    "?,?,?," & sNowDate & ",?)"


                        Else
                            sSql = "INSERT INTO BudgetActivity" & _
                            "(BAID,BudgetID,EmployeeID,EGID,ActivityID,AGID,BADescription," & _
                                   "BAHours,BARate,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate," & _
                                   "Other1,Other2,Other3,LastUpdated,PercentComplete,BAMemo) " & _
                            "VALUES('{" & BAID & "}',?,?,?,?,?,?," & _
                                    "?,?,?,?,?,?," & _
                                    "?,?,?," & sNowDate & ",?,?)"
                        End If

                        ' OleDb binds "?" placeholders by position and ignores parameter names.
                        ' The AddWithValue calls must therefore follow the column order in sSql
                        ' exactly. The command runs on the connection kept in session, so that
                        ' connection must already be open.
                        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue())
                        cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim())
                        cmd.Parameters.AddWithValue("@EGID", ddEmpGroupId.SelectedValue())
                        cmd.Parameters.AddWithValue("@ActivityID", txtact.Text.Trim())
                        cmd.Parameters.AddWithValue("@AGID", ddAGID.SelectedValue())
                        cmd.Parameters.AddWithValue("@BADescription", txtDesc.Text)
                        cmd.Parameters.AddWithValue("@BAHours", fp_ToUSDecimal(txtHrs.Text))
                        cmd.Parameters.AddWithValue("@BARate", fp_ToUSDecimal(txtRate.Text))
                        cmd.Parameters.AddWithValue("@BACostRate", fp_ToUSDecimal(TxtCostRate.Text))
                        cmd.Parameters.AddWithValue("@BATax1_Rate", fp_ToUSDecimal(txtTax1.Text))
                        cmd.Parameters.AddWithValue("@BATax2_Rate", fp_ToUSDecimal(txtTax2.Text))
                        cmd.Parameters.AddWithValue("@BATax3_Rate", fp_ToUSDecimal(txtTax3.Text))
                        ' Single quotes are removed from the custom fields before they are stored,
                        ' even though the values go in as parameters.
                        cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                        cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                        cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                        If txtDone.Text.Trim <> "" Then
                            ' This parameter is added only when the SQL includes PercentComplete.
                            ' It comes after Other3 and before the memo, which keeps the positions
                            ' aligned with the placeholders.
                            cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSDecimal(txtDone.Text))
                        End If
                        ' IIf always evaluates both branches, so gf_CleanString runs even on a
                        ' blank memo. A blank memo is stored as an empty string.
                        cmd.Parameters.AddWithValue("@BAMemo", IIf(txtBudget_ItemMemo.Text.Trim = "", "", gf_CleanString(txtBudget_ItemMemo.Text.Trim)))
                        cmd.ExecuteNonQuery()

                        lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
                        ' A failure while writing the log is ignored, so the row still counts as
                        ' saved. For budget "B1", activity "A2" and no group, the log text is "B1
                        ' A2 " with a trailing space.
                        Try
                            WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "New", ddBudgetId.SelectedValue().Trim() + " " + txtact.Text.Trim() + " " + ddAGID.SelectedValue().Trim())
                        Catch ex As Exception
                        End Try
                    Catch ex As Exception
                        ' Any exception while building or running the insert shows one generic
                        ' alert and leaves before the refresh. The Finally block still disposes
                        ' the command.
                        msg = "The " + CStr(Session("Activity_CustomLabel")) + " entry could not be saved."
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & msg & "');</script>")
                        Exit Sub
                    Finally
                        ' cmd and sSql are declared outside this method. The command is disposed
                        ' and cleared here so the next save starts with a new one.
                        If Not cmd Is Nothing Then
                            cmd.Dispose()
                            cmd = Nothing
                        End If
                    End Try

                ElseIf Session("BudgetMode") = "New Expense" Then
                    ' In expense mode, an expense ID or an expense group is required, in the same
                    ' way as the activity check.
                    If txtExp.Text.Trim = "" And ddXGID.SelectedValue = "" Then   '120523 11 changed from cboXGID to ddXGID
                        msg = "You must enter a value for either " + CStr(Session("EC_CustomLabel")) + "ID or " + CStr(Session("EC_CustomLabel")) + " GroupID"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & msg & "');</script>")
                        Exit Sub
                    End If

                    'validate Custom Field data 120209
                    If Not gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Me.Page, False) Then
                        Exit Sub
                    End If

                    'Add new items
                    Dim ID2 As System.Guid = System.Guid.NewGuid()
                    Dim BEID As String = ID2.ToString()
                    Try

                        ' As in the activity path, blank units, cost, markup and tax boxes become
                        ' "0" before parsing. An empty markup therefore gives 0.
                        If txtUnit.Text = "" Then
                            txtUnit.Text = 0
                        End If

                        If txtCost.Text = "" Then
                            txtCost.Text = 0                    '120612
                        End If

                        '120612 try to set to 0
                        If txtMU.Text = "" Then
                            txtMU.Text = 0                      '120612 changed from 1
                        End If

                        If txtTax1.Text = "" Then   '050106
                            txtTax1.Text = 0
                        End If

                        If txtTax2.Text = "" Then   '050106
                            txtTax2.Text = 0
                        End If

                        If txtTax3.Text = "" Then   '050106
                            txtTax3.Text = 0
                        End If

                        ' Each expense version has the same number of placeholders as parameters
                        ' added below: 16 without PercentComplete and 17 with it. The BEID literal
                        ' is not counted.
                        If txtDone.Text.Trim = "" Then
                            '0 PercentComplete so don't write to [PercentComplete]
                            sSql = "INSERT INTO BudgetExpense" & _
                                "(BEID,BudgetID,EmployeeID,EGID,ExpID,XGID,BEDescription," & _
                                "BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate," & _
                                "Other1,Other2,Other3,LastUpdated,BEMemo) " & _
                                "VALUES('{" & BEID & "}',?,?," & _
                                "?,?,?,?," & _
                                "?,?," & _
                                "?,?,?,?," & _
                                "?,?,?," & sNowDate & ",?)"
                        Else
                            sSql = "INSERT INTO BudgetExpense" & _
                                "(BEID,BudgetID,EmployeeID,EGID,ExpID,XGID,BEDescription," & _
                                "BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate," & _
                                "Other1,Other2,Other3,LastUpdated,PercentComplete,BEMemo) " & _
                                "VALUES('{" & BEID & "}',?,?," & _
                                "?,?,?,?," & _
                                "?,?," & _
                                "?,?,?,?," & _
                                "?,?,?," & sNowDate & ",?,?)"
                        End If

                        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue())
                        cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim())
                        cmd.Parameters.AddWithValue("@EGID", ddEmpGroupId.SelectedValue())
                        cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim())
                        cmd.Parameters.AddWithValue("@XGID", ddXGID.SelectedValue())
                        cmd.Parameters.AddWithValue("@BEDescription", txtDesc.Text)
                        cmd.Parameters.AddWithValue("@BEUnits", fp_ToUSDecimal(txtUnit.Text))
                        cmd.Parameters.AddWithValue("@BEAmt", fp_ToUSDecimal(txtCost.Text))
                        cmd.Parameters.AddWithValue("@BEMarkup", fp_ToUSDecimal(txtMU.Text))
                        cmd.Parameters.AddWithValue("@BETax1_Rate", fp_ToUSDecimal(txtTax1.Text))
                        cmd.Parameters.AddWithValue("@BETax2_Rate", fp_ToUSDecimal(txtTax2.Text))
                        cmd.Parameters.AddWithValue("@BETax3_Rate", fp_ToUSDecimal(txtTax3.Text))
                        cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                        cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                        cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                        If txtDone.Text.Trim <> "" Then
                            cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSDecimal(txtDone.Text))
                        End If
                        cmd.Parameters.AddWithValue("@BEMemo", IIf(txtBudget_ItemMemo.Text.Trim = "", "", gf_CleanString(txtBudget_ItemMemo.Text.Trim)))
                        cmd.ExecuteNonQuery()

                        Try
                            ' The log text is the budget, expense ID and expense group joined by
                            ' spaces. A logging error is ignored in the same way as in the
                            ' activity path.
                            WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "New", ddBudgetId.SelectedValue().Trim() + " " + txtExp.Text.Trim() + " " + ddXGID.SelectedValue().Trim())
                        Catch ex As Exception
                        End Try

                        lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")

                    Catch ex As Exception
                        msg = "The " + CStr(Session("EC_CustomLabel")) + " entry could not be saved."
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & msg & "');</script>")
                        Exit Sub
                    Finally
                        If Not cmd Is Nothing Then
                            cmd.Dispose()
                            cmd = Nothing
                        End If
                    End Try

                End If

            Else
                ' This branch shows its alert but does not exit. The grids are still refreshed and
                ' the mode is still cleared below.
                msg = "You can not add " + CStr(Session("Activity_CustomLabel")) + " without " + CStr(Session("Budget_CustomLabel")) + "ID"
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & msg & "');</script>")

            End If

            'Refresh Screen
            gridService.CurrentPageIndex = 0
            ' The first page is shown with no row selected before each grid is refilled, so a
            ' stale selection cannot point at a row that has moved.
            gridService.SelectedIndex = -1
            fp_FillServiceGrid()

            GridExpense.CurrentPageIndex = 0
            GridExpense.SelectedIndex = -1
            fp_FillExpenseGrid()

            iAmount = totalLab + totalMisc + totalExp
            ' The "currency" format uses the current culture's currency symbol and separators.
            txtTotal.Text = Format(iAmount, "currency")

            'Deactivate Buttons
            cmdSave.Enabled = False
            ' Saving stays disabled until another add or edit turns it back on.
            lnkSave.Enabled = False

            ' The add links and images are enabled or disabled from the session budget update
            ' permission.
            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
            imgaddAct.Enabled = Session("AllowUpdate_Budget")

            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
            imgaddExp.Enabled = Session("AllowUpdate_Budget")

            ' Clearing the mode here means a repeated save inserts nothing until an add action
            ' sets the mode again.
            Session("BudgetMode") = ""

            ' The enabled state of btnService decides whether the activity add form or the expense
            ' add form is prepared next.
            If btnService.Enabled = False Then
                'Expense
                fp_AddActivity()
            Else
                'Activity
                fp_AddExpense()
            End If

            ' This runs last, after the mode has been cleared and the add form chosen.
            HideShowCombos()
        End If

    End Sub

    Private Function fp_ToUSDecimal(ByVal sValue As String) As Double
        Return Convert.ToDouble(gf_ConvertNumToUSDecimal(sValue), CultureInfo.InvariantCulture)
    End Function


End Class
