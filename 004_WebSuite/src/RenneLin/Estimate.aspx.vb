' Code-behind for a page that edits an estimate header (the Budget row) and its activity and
' expense lines. The add links clear the entry fields and set Session("EstimateMode") to "New
' Activity" or "New Expense", and the save buttons pass the work to fp_SaveActivityExpense.
' fp_UpdateEstimate first writes the header, then updates the line selected in the grid when the
' mode is "Edit Activity" or "Edit Expense". It then refills both grids, totals expenses, labour
' and the misc amount, and clears the mode. Session("EstimateMode") carries the page's state
' between postbacks, and the shared connection also lives in Session.
Imports WebSuite
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Partial Public Class Estimate
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Expense subtotal read when fp_UpdateEstimate builds the estimate total. The page object is
    ''' created again for each request, so the value does not survive between postbacks.
    ''' </summary>
    Dim totalExp As Double


#Region "EstimateUpdate"
    ''' <summary>
    ''' Saves the header, then saves one selected line if the mode asks for it. The header UPDATE
    ''' runs before any line validation, so a line that fails a check below exits with the header
    ''' already written.
    ''' </summary>
    Private Sub fp_UpdateEstimate()
        Try
            Dim intLocked As Int16
            Dim dblTot As Double
            Dim sMsg, sMsgAct, sMsgExp, sActivity, sExpense, sError As String

            Try
                If ddEstimateId.SelectedValue = "" Then
                    sMsg = "You can not Update without " & Session("Estimate_CustomLabel") & "ID "
                    ' RegisterClientScriptBlock adds a script only once for each type and key
                    ' pair, so the fixed key "Alert message" allows one alert per response.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & "No Estimate Selected" & "');</script>")
                    Exit Sub
                Else
                    If chkApprove.Checked = True Then
                        ' A checked Approve box is stored as -1 and unchecked as 0, the integer
                        ' values of VB True and False.
                        intLocked = -1
                    Else
                        intLocked = 0
                    End If

                    If txtDone.Text = "" Then
                    End If
                    If txtMiscAmt.Text = "" Then
                        txtMiscAmt.Text = 0
                    End If

                    ' OleDb binds "?" markers by position, not by name, so the AddWithValue calls
                    ' must follow the column order of this statement.
                    sSql = "UPDATE Budget SET BudgetGroupDesc=?,EmployeeID =?,Status=?,IsLocked =?,BudgetMiscAmt =? WHERE BudgetID =?"
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@BudgetGroupDesc", txEstimateDesc.Text)
                    cmd.Parameters.AddWithValue("@EmployeeID", txtcreatedby.Text.Trim)
                    cmd.Parameters.AddWithValue("@Status", ddStatus.SelectedValue)
                    cmd.Parameters.AddWithValue("@IsLocked", intLocked)
                    cmd.Parameters.AddWithValue("@BudgetMiscAmt", fp_ToUSNumber(txtMiscAmt.Text.Replace("$", "")))
                    cmd.Parameters.AddWithValue("@BudgetID", ddEstimateId.SelectedValue)
                    cmd.ExecuteNonQuery()
                End If
                If Session("EstimateMode") = "Edit Activity" Then
                    sActivity = Me.gridService.SelectedItem.Cells(0).Text

                    If txtact.Text = "" Then
                        sMsgAct = "You must enter a value for " & Session("Activity_CustomLabel") & "ID. "
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & sMsgAct & "');</script>")
                        Exit Sub
                    End If


                    ' The three custom fields are checked against the types kept in ViewState for
                    ' estimate activities. On failure the method stops without writing the line.
                    If gf_ValidateCustomFields(Me.TxtOther1, Me.TxtOther2, Me.TxtOther3, Me.ViewState("Other1TypeEstimateActivity"), Me.ViewState("Other2TypeEstimateActivity"), Me.ViewState("Other3TypeEstimateActivity"), Me.Page, False) = False Then
                        Exit Sub
                    End If

                    ' Two statement variants exist so that a blank Done field leaves
                    ' PercentComplete unchanged instead of overwriting it.
                    If Me.txtDone.Text.Trim = "" Then
                        sSql = "UPDATE BudgetActivity SET ActivityID=?,BADescription=?,BAHours=?,BARate=?,Other1=?,Other2=?,Other3=?,BAMemo=? WHERE BAID =?"
                    Else
                        sSql = "UPDATE BudgetActivity SET ActivityID=?,BADescription=?,BAHours=?,BARate=?,Other1=?,Other2=?,Other3=?,PercentComplete =?,BAMemo=? WHERE BAID =?"
                    End If

                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@ActivityID", txtact.Text.Trim)
                    cmd.Parameters.AddWithValue("@BADescription", Me.txtDesc.Text)
                    cmd.Parameters.AddWithValue("@BAHours", fp_ToUSNumber(Me.txtHrs.Text))
                    cmd.Parameters.AddWithValue("@BARate", fp_ToUSNumber(Me.txtRate.Text))
                    ' Single quotes are stripped from the custom field values before they are
                    ' stored.
                    cmd.Parameters.AddWithValue("@Other1", Me.TxtOther1.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other2", Me.TxtOther2.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other3", Me.TxtOther3.Text.Replace("'", ""))
                    ' PercentComplete is added only with the second statement variant, which keeps
                    ' each value in the same position as its "?" marker.
                    If Me.txtDone.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSNumber(Me.txtDone.Text))
                    End If
                    cmd.Parameters.AddWithValue("@BAMemo", gf_CleanString(Me.txtEstimateItemMemo.Text.Trim))
                    cmd.Parameters.AddWithValue("@BAID", "{" & sActivity & "}")
                    cmd.ExecuteNonQuery()
                    'Write to EventLogFile
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Estimate", "Modify", Me.ddEstimateId.SelectedValue)

                ElseIf Session("EstimateMode") = "Edit Expense" Then
                    ' Expense lines use the same key lookup as activities, taken from
                    ' GridExpense's selected row.
                    sExpense = GridExpense.SelectedItem.Cells(0).Text
                    If txtExp.Text = "" Then
                        sMsgExp = "You must enter a value for " & Session("EC_CustomLabel") & " ID."
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & sMsgExp & "');</script>")
                        Exit Sub
                    End If
                    ' Blank quantity, cost, markup and tax fields are set to "0" so fp_ToUSNumber
                    ' gets a parsable value for each one.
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

                    ' The same custom-field check as for activities, using the ViewState types for
                    ' estimate expenses.
                    If gf_ValidateCustomFields(Me.TxtOther1, Me.TxtOther2, Me.TxtOther3, Me.ViewState("Other1TypeEstimateExpense"), Me.ViewState("Other2TypeEstimateExpense"), Me.ViewState("Other3TypeEstimateExpense"), Me.Page, False) = False Then
                        Exit Sub
                    End If

                    If Me.txtDone.Text.Trim = "" Then
                        sSql = "UPDATE BudgetExpense SET ExpID=?,BEDescription=?,BEUnits=?,BEAmt=?,BEMarkup=?,BETax1_Rate=?,BETax2_Rate=?,BETax3_Rate=?,Other1=?,Other2=?,Other3=?,BEMemo=? WHERE BEID =?"
                    Else
                        sSql = "UPDATE BudgetExpense SET ExpID=?,BEDescription=?,BEUnits=?,BEAmt=?,BEMarkup=?,BETax1_Rate=?,BETax2_Rate=?,BETax3_Rate=?,Other1=?,Other2=?,Other3=?,PercentComplete=?,BEMemo=? WHERE BEID =?"
                    End If

                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim)
                    cmd.Parameters.AddWithValue("@BEDescription", Me.txtDesc.Text)
                    cmd.Parameters.AddWithValue("@BEUnits", fp_ToUSNumber(Me.txtUnit.Text))
                    cmd.Parameters.AddWithValue("@BEAmt", fp_ToUSNumber(Me.txtCost.Text))
                    cmd.Parameters.AddWithValue("@BEMarkup", fp_ToUSNumber(Me.txtMU.Text))
                    cmd.Parameters.AddWithValue("@BETax1_Rate", fp_ToUSNumber(Me.txtTax1.Text))
                    cmd.Parameters.AddWithValue("@BETax2_Rate", fp_ToUSNumber(Me.txtTax2.Text))
                    cmd.Parameters.AddWithValue("@BETax3_Rate", fp_ToUSNumber(Me.txtTax3.Text))
                    cmd.Parameters.AddWithValue("@Other1", Me.TxtOther1.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other2", Me.TxtOther2.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other3", Me.TxtOther3.Text.Replace("'", ""))
                    ' Matches the choice between the two statements above, so the parameter count
                    ' equals the marker count, either 13 or 14.
                    If Me.txtDone.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSNumber(Me.txtDone.Text))
                    End If
                    cmd.Parameters.AddWithValue("@BEMemo", gf_CleanString(Me.txtEstimateItemMemo.Text.Trim))
                    cmd.Parameters.AddWithValue("@BEID", "{" & sExpense & "}")
                    cmd.ExecuteNonQuery()
                    'Write to EventLogFile
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Estimate", "Modify", Me.ddEstimateId.SelectedValue)

                End If

                ' Both grids are refilled and their selections cleared, so no line stays selected
                ' for the next edit.
                fp_FillServiceGrid()
                Me.gridService.SelectedIndex = -1
                fp_FillExpenseGrid()
                Me.GridExpense.SelectedIndex = -1


                ' The total is built after the grids are refilled. For example, totalExp 100, misc
                ' "$25.00" and totalLab 300 give 425, which is shown as currency with
                ' gs_DecimalPlacesForAmounts decimals.
                dblTot = totalExp + Convert.ToDouble(Me.txtMiscAmt.Text.Replace("$", "")) + totalLab
                txtTotal.Text = FormatCurrency(dblTot, gs_DecimalPlacesForAmounts)
                txtMiscAmt.Text = FormatCurrency(txtMiscAmt.Text, gs_DecimalPlacesForAmounts)
                ' Clearing the mode lets the next Add click empty the entry fields, because
                ' fp_AddActivity and fp_AddExpense clear them only when the mode is "".
                Session("EstimateMode") = ""

            Catch exp As Exception
                sError = "The estimate could not be saved."
                Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate), "Alert message", "<script language = javascript> alert('" & sError & "');</script>")
            End Try
        Finally
            ' Runs on every exit path, including the early Exit Sub returns, and releases the
            ' command used by the last update.
            If cmd Is Nothing = False Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Parses the helper's output with the invariant culture, so the result does not depend on the
    ''' server's regional settings.
    ''' </summary>
    Private Function fp_ToUSNumber(ByVal sValue As String) As Double
        Return Convert.ToDouble(gf_ConvertNumToUSDecimal(sValue), System.Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "ADD Activity"
    ''' <summary>
    ''' Cancels any current edit before preparing a new activity. It then marks the activity tab as
    ''' selected by swapping the panel background images.
    ''' </summary>
    Private Sub lnkAddNewAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewAct.Click
        fp_CancelEst()
        fp_AddActivity()
        Panel3.BackImageUrl = ("../Images/skins/tabSelected.gif")
        Panel4.BackImageUrl = ("../Images/skins/normalhoover.gif")
        HideControls("Hide Grid")
    End Sub

    Private Sub fp_AddActivity()
        ' Leftover text is cleared only when no mode is active.
        If Session("EstimateMode") = "" Then
            Me.txtact.Text = ""
            Me.txtDesc.Text = ""
            Me.txtHrs.Text = ""
            Me.txtRate.Text = ""
            Me.txtDone.Text = ""
            Me.txtEstimateItemMemo.Text = ""
            Me.TxtOther1.Text = ""
            Me.TxtOther2.Text = ""
            Me.TxtOther3.Text = ""
        End If
        Me.gridService.Visible = True
        Me.GridExpense.Visible = False
        Me.cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        Session("EstimateMode") = "New Activity"

        'Added condition for permissions
        Me.cmdSave.Enabled = Session("AllowUpdate_Estimate")
        ' The save controls follow the update permission. The check below then turns them off for
        ' an approved estimate when the user may not change approved ones.
        lnkSave.Enabled = Session("AllowUpdate_Estimate")
        ' "And" evaluates both session values, so each must be present and comparable to a
        ' Boolean.
        If Session("chkApproveEstimateChkd") = True And Session("AllowUpdateApproved_Estimate") = False Then
            Me.cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        ' The entry controls are arranged for the new mode before the activity grid is refilled.
        Call fp_ShowHideControls()
        Call fp_FillServiceGrid()
    End Sub
#End Region

#Region "ADD Expense"

    ''' <summary>
    ''' Expense version of the add handler. It highlights the expense tab and resets the activity
    ''' tab's style.
    ''' </summary>
    Private Sub lnkAddNewExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewExp.Click
        fp_CancelEst()
        fp_AddExpense()
        Panel4.BackImageUrl = ("../Images/skins/tabSelected.gif")
        Panel3.BackImageUrl = ("../Images/skins/normalhoover.gif")
        Panel3.CssClass = "BQTabElementInside"

        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Mirrors fp_AddActivity for expense fields. It shows only the expense grid and applies the
    ''' same permission and approval rules to the save controls.
    ''' </summary>
    Private Sub fp_AddExpense()
        If Session("EstimateMode") = "" Then
            Me.txtExp.Text = ""
            Me.txtDesc.Text = ""
            Me.txtUnit.Text = ""
            Me.txtCost.Text = ""
            Me.txtMU.Text = ""
            Me.txtTax1.Text = ""
            Me.txtTax2.Text = ""
            Me.txtTax3.Text = ""
            Me.txtEstimateItemMemo.Text = ""
            Me.TxtOther1.Text = ""
            Me.TxtOther2.Text = ""
            Me.TxtOther3.Text = ""
        End If

        Me.gridService.Visible = False
        Me.GridExpense.Visible = True
        Me.cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        Session("EstimateMode") = "New Expense"
        Me.cmdSave.Enabled = Session("AllowUpdate_Estimate")
        lnkSave.Enabled = Session("AllowUpdate_Estimate")
        If Session("chkApproveEstimateChkd") = True And Session("AllowUpdateApproved_Estimate") = False Then
            Me.cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        Call fp_ShowHideControls()
        Call fp_FillExpenseGrid()
    End Sub
#End Region

#Region "lnkSaveClickEvent"
    ''' <summary>
    ''' The image button and the link share one save path. Both save the line and then hide the edit
    ''' panel.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Call fp_SaveActivityExpense()
        Call HideControls("Hide Edit Panel")
    End Sub
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call fp_SaveActivityExpense()
        Call HideControls("Hide Edit Panel")
    End Sub
#End Region

End Class
