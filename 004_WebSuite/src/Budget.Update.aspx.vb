' Saves changes on the budget page and switches it into adding a new activity or expense. The
' saved data is the header row in Budget and, depending on Session("BudgetMode"), one
' BudgetActivity or BudgetExpense line. fp_UpdateBudget first writes the header through
' fp_UpdateExistingBudget, then checks and writes the selected grid row, refreshes both grids and
' recomputes the total. The methods share class-level fields: sSql, cmd and strLastUpdated are set
' by one step and read or disposed by a later one, and Session("BudgetMode") carries the current
' mode between postbacks. Numbers typed into text boxes pass through gf_ConvertNumToUSDecimal and
' fp_ToUSNumber before they become OleDb parameters.
#Region "Imports"
Imports System
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region
Partial Public Class Budget
    Inherits System.Web.UI.Page
    
    ''' <summary>
    ''' Saves the budget header, then updates the selected activity or expense line when the page is
    ''' in an edit mode, refreshes both grids and the total, and resets the mode. Any error is
    ''' reported to the user in an alert.
    ''' </summary>
    Private Sub fp_UpdateBudget()
            Dim sMessage As String
            Dim dblTotal As Double
            Dim strMessage As String
            Dim strEditId As String
            Dim strExId As String
            Dim dblHours As Double
            Try
                'Check if the budget is selected in the dropdownlist of budget id
                If ddBudgetId.SelectedValue = "" Then
                    ' The label comes from the session, so the wording follows the configured name
                    ' for a budget. Exiting here happens before anything is written.
                    strMessage = "No " & Session("Budget_CustomLabel") & " Selected"
                    ' ASP.NET registers a script block only once per type and key in a request, so
                    ' every alert in this class shares the key "Alert message".
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" + strMessage + "');</script>")
                    Exit Sub
                End If
                                
                'Check if Percent complete field is empty
                If txtDone.Text.Trim = "" Then
                End If
                'Check if miscellaneous field is empty
                If txtMiscAmt.Text.Trim = "" Then
                    ' Assigning 0 stores the text "0". This lets both the header write and the
                    ' CDbl in the total calculation read a number instead of an empty string.
                    txtMiscAmt.Text = 0
                End If
                
                ' SQL Server takes a date literal in single quotes. The other provider path uses
                ' the # delimiters of Access/Jet SQL. The literal is placed straight into the
                ' statement text, not passed as a parameter.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    strLastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
                Else
                    strLastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
                End If
                
                ' The header is written before any line-item check. If a check below fails and
                ' exits, the header change is already saved.
                fp_UpdateExistingBudget()
                'Update existing record in the budget group
                Try
                    ' Logging sits in its own Try with an empty Catch, so a logging failure does
                    ' not stop the line-item update that follows.
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "Modify", ddBudgetId.SelectedValue.Trim & " ")
                Catch ex As Exception
                
                End Try
                'Check if there are anymore validation for employees
                sMessage = ""
                
                ' Only the two edit modes write a line item. In "New Activity", "New Expense" or
                ' an empty mode this method saves only the header and refreshes the page.
                If Session("BudgetMode") = "Edit Activity" Or Session("BudgetMode") = "Edit Expense" Then
                    'Check if employee id or group id is empty
                    If txtEmp.Text = "" And ddEmpGroupId.SelectedValue = "" Then
                        sMessage = "You must enter a value for either " & Session("gs_Employee_CusLabels_0") & "ID or " & Session("gs_Employee_CusLabels_0") & " GroupID"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" + sMessage + "');</script>")
                        Exit Sub
                    End If
                End If
                
                ' Session("BudgetMode") is set by other page handlers. Here it decides whether the
                ' selected activity row, the selected expense row or neither is updated.
                If Session("BudgetMode") = "Edit Activity" Then
                    ' The ViewState entries give the type of each of the three custom fields for
                    ' activities. A failed check exits without writing the line, and
                    ' gf_ValidateCustomFields receives the page.
                    If Not gf_ValidateCustomFields(Me.TxtOther1, Me.TxtOther2, Me.TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Page, False) Then
                        Exit Sub
                    End If
                    
                    ' The key of the row being edited is read from the first cell of the selected
                    ' grid row. If nothing is selected, SelectedItem is Nothing, and the outer
                    ' Catch shows the generic failure alert.
                    strEditId = gridService.SelectedItem.Cells(0).Text
                                        
                    'Check if textbox of tax 1 is empty
                    If txtTax1.Text = "" Then
                        ' Blank tax rates become "0" so that the conversion below always gets a
                        ' number.
                        txtTax1.Text = 0
                    End If
                    'Check if textbox of tax 2 is empty
                    If txtTax2.Text = "" Then
                        txtTax2.Text = 0
                    End If
                    'Check if textbox of tax 3 is empty
                    If txtTax3.Text = "" Then
                        txtTax3.Text = 0
                    End If
                    
                    'validate all data entry. if empty show error message
                    If txtact.Text.Trim = "" And ddAGID.SelectedValue = "" Then
                        sMessage = "You must enter a value for either " & Session("Activity_CustomLabel") & "ID or " & Session("Activity_CustomLabel") & " GroupID"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" + sMessage + "');</script>")
                        Exit Sub
                    End If
                    
                    ' With Percent Complete left blank, the PercentComplete column is left out of
                    ' the SET list, so its stored value stays unchanged. When a value is typed,
                    ' the second statement also writes it.
                    If txtDone.Text.Trim = "" Then
                        'Update the recordset with data on the screen
                        dblHours = fp_ToUSNumber(gf_ConvertNumToUSDecimal(IIf(txtHrs.Text.Trim = "", 0, txtHrs.Text)))
                        ' The key is placed inside braces in the WHERE clause, so it matches only
                        ' a BAID stored in that braced form.
                        sSql = "UPDATE BudgetActivity SET EmployeeID=?,EGID =?,ActivityID=?" & _
                            ",AGID=?,BADescription=?,BAHours=?" & _
                            ",BARate=?,BACostRate=?,BATax1_Rate=?" & _
                            ",BATax2_Rate=?,BATax3_Rate=?,Other1=?" & _
                            ",Other2=?,Other3=?,BAMemo=?" & _
                            ",LastUpdated=" & strLastUpdated & " where BAID ='{" & strEditId & "}'"
                      
                    Else
                        'Update the recordset
                        dblHours = fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtHrs.Text))
                        sSql = "Update BudgetActivity Set EmployeeID=?,EGID =?,ActivityID=?" & _
                            ",AGID=?,BADescription=?,BAHours=?" & _
                            ",BARate=?,BACostRate=?,BATax1_Rate=?" & _
                            ",BATax2_Rate=?,BATax3_Rate=?,PercentComplete=?,Other1=?" & _
                            ",Other2=?,Other3=?,BAMemo=?,LastUpdated=" & strLastUpdated & _
                               " where BAID ='{" & strEditId & "}'"
                    End If
                    
                    
                    ' OleDb binds "?" placeholders by position and ignores parameter names. The
                    ' AddWithValue calls below must therefore follow the exact order of the "?"
                    ' marks in sSql.
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                    cmd.Parameters.AddWithValue("@EGID", ddEmpGroupId.SelectedValue)
                    cmd.Parameters.AddWithValue("@ActivityID", txtact.Text)
                    cmd.Parameters.AddWithValue("@AGID", ddAGID.SelectedValue)
                    cmd.Parameters.AddWithValue("@BADescription", txtDesc.Text)
                    cmd.Parameters.AddWithValue("@BAHours", dblHours)
                    cmd.Parameters.AddWithValue("@BARate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(IIf(txtRate.Text.Trim = "", 0, txtRate.Text))))
                    cmd.Parameters.AddWithValue("@BACostRate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(IIf(TxtCostRate.Text.Trim = "", 0, TxtCostRate.Text))))
                    cmd.Parameters.AddWithValue("@BATax1_Rate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtTax1.Text)))
                    cmd.Parameters.AddWithValue("@BATax2_Rate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtTax2.Text)))
                    cmd.Parameters.AddWithValue("@BATax3_Rate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtTax3.Text)))
                    ' PercentComplete is added only when the statement built above contains its
                    ' placeholder. It goes after the third tax rate and before Other1, which keeps
                    ' the positional binding aligned.
                    If txtDone.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtDone.Text)))
                    End If
                    ' Single quotes are removed from the custom field values before they are
                    ' stored.
                    cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@BAMemo", gf_CleanString(txtBudget_ItemMemo.Text.Trim))
                    ' The number of affected rows is not checked. If no BAID matches, the
                    ' statement changes nothing and raises no error.
                    cmd.ExecuteNonQuery()
                ElseIf Session("BudgetMode") = "Edit Expense" Then
                    If Not gf_ValidateCustomFields(Me.TxtOther1, Me.TxtOther2, Me.TxtOther3, ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Page, False) Then
                        Exit Sub
                    End If
                    
                    ' The expense key comes from the first cell of the selected expense grid row
                    ' and is matched against BEID in the same braced form.
                    strExId = GridExpense.SelectedItem.Cells(0).Text
                    
                    'Check if Expense id or group id is blank
                    If txtExp.Text.Trim = "" And ddXGID.SelectedValue = "" Then
                        sMessage = "You must enter a value for either " & Session("EC_CustomLabel") & "ID or " & Session("EC_CustomLabel") & " GroupID"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" + sMessage + "');</script>")
                        Exit Sub
                    End If
                    
                    'Check if textbox of units is empty
                    If txtUnit.Text = "" Then
                        ' Blank units, cost, markup and tax boxes are set to "0" so that every
                        ' numeric parameter below converts without error.
                        txtUnit.Text = 0
                    End If
                    
                    'Check if textbox of cost is empty
                    If txtCost.Text = "" Then
                        txtCost.Text = 0
                    End If
                    'Check if textbox of markup is empty
                    If txtMU.Text = "" Then
                        txtMU.Text = 0
                    End If
                    
                    'Check if textbox of tax 1 is empty
                    If txtTax1.Text = "" Then
                        txtTax1.Text = 0
                    End If
                    'Check if textboxof tax 2 is empty
                    If txtTax2.Text = "" Then
                        txtTax2.Text = 0
                    End If
                    'Check if textbox of tax 3 is empty
                    If txtTax3.Text = "" Then
                        txtTax3.Text = 0
                    End If
                    
                    ' As with activities, a blank Percent Complete leaves PercentComplete out of
                    ' the statement so the stored value is kept. In this statement its placeholder
                    ' comes after Other3 and before BEMemo.
                    If txtDone.Text.Trim = "" Then
                        
                        sSql = "UPDATE BudgetExpense SET EmployeeID=?, EGID =?,ExpID=?,XGID=?,BEDescription=?,BEUnits=?" & _
                            ",BEAmt=?,BEMarkup=?,BETax1_Rate=?" & _
                            ",BETax2_Rate=?,BETax3_Rate=?,Other1=?" & _
                            ",Other2=?,Other3=?,BEMemo=?,LastUpdated=" & strLastUpdated & _
                               " where BEID ='{" & strExId & "}'"
                    Else
                        'Update the recordset
                        sSql = "UPDATE BudgetExpense SET EmployeeID=?, EGID =?,ExpID=?,XGID=?,BEDescription=?,BEUnits=?" & _
                        ",BEAmt=?,BEMarkup=?,BETax1_Rate=?" & _
                            ",BETax2_Rate=?,BETax3_Rate=?,Other1=?" & _
                            ",Other2=?,Other3=?, PercentComplete=?,BEMemo=?,LastUpdated=" & strLastUpdated & _
                               " where BEID ='{" & strExId & "}'"
                    End If
                    
                    ' The parameters below follow the "?" order of the expense statement. The
                    ' conditional PercentComplete comes after Other3 and before BEMemo.
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text)
                    cmd.Parameters.AddWithValue("@EGID", ddEmpGroupId.SelectedValue)
                    cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim)
                    cmd.Parameters.AddWithValue("@XGID", ddXGID.SelectedValue)
                    cmd.Parameters.AddWithValue("@BEDescription", txtDesc.Text)
                    cmd.Parameters.AddWithValue("@BEUnits", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtUnit.Text)))
                    cmd.Parameters.AddWithValue("@BEAmt", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtCost.Text)))
                    cmd.Parameters.AddWithValue("@BEMarkup", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtMU.Text)))
                    cmd.Parameters.AddWithValue("@BETax1_Rate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtTax1.Text)))
                    cmd.Parameters.AddWithValue("@BETax2_Rate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtTax2.Text)))
                    cmd.Parameters.AddWithValue("@BETax3_Rate", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtTax3.Text)))
                    cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                    If txtDone.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtDone.Text)))
                    End If
                    cmd.Parameters.AddWithValue("@BEMemo", gf_CleanString(txtBudget_ItemMemo.Text.Trim))
                    cmd.ExecuteNonQuery()
                End If
                
                ' The grids are reloaded after the write so they show the saved values. Clearing
                ' each SelectedIndex drops the row that was being edited.
                fp_FillServiceGrid()
                gridService.SelectedIndex = -1
                
                fp_FillExpenseGrid()
                GridExpense.SelectedIndex = -1
                
                ' totalLab and totalExp are class-level values, and the sum is taken after both
                ' grid refreshes. For example, 1200 + 50 misc + 300 gives 1550, which is formatted
                ' as currency in the current culture.
                dblTotal = totalLab + CDbl(txtMiscAmt.Text) + totalExp
                txtTotal.Text = Format(dblTotal, "currency")
                txtMiscAmt.Text = Format(txtMiscAmt.Text, "currency")
                
                ' The mode is cleared only on this success path. Early exits keep the edit mode so
                ' the user can correct the input and save again.
                Session("BudgetMode") = ""
         
            Catch ex As Exception
                ' Any exception ends here, including one rethrown by fp_UpdateExistingBudget.
                ' Writes that finished before the failure are not undone.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('The changes could not be saved.');</script>")
            Finally
                ' Finally also runs after each Exit Sub. It disposes the command currently held in
                ' the shared cmd field and sets the field to Nothing.
                If Not cmd Is Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
            End Try
            
        End Sub
        
        ''' <summary>
        ''' Writes the header fields and miscellaneous amount to the Budget row chosen in the
        ''' dropdown. Errors are passed on to the caller, so it can tell whether the write failed.
        ''' </summary>
        Private Sub fp_UpdateExistingBudget()
            ' Short holds the numeric value of the approval flag that goes into the statement
            ' text.
            Dim lApprove As Short
            'Update existing record in the budgetGroup table
            
            If chkApprove.Checked = True Then
                ' -1 is the numeric value VB and Access use for True, and 0 is False. The flag is
                ' placed directly into the SQL as a number.
                lApprove = -1
            Else
                lApprove = 0
            End If
            
            ' strLastUpdated is recomputed here because this method can run without the caller
            ' having set it.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strLastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
            Else
                strLastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
            End If
            
            ' Both provider branches build the same statement text. The provider difference lives
            ' only in the date quoting of strLastUpdated.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "UPDATE Budget SET BudgetGroupDesc=?,EmployeeID =?,Status=?,FSID=?" &
                     ",FSExpID=?,IsLocked =" & lApprove & ",BudgetMiscAmt =?" &
                     ",LastUpdated=" & strLastUpdated & " WHERE BudgetID =?"
            Else
                
                sSql = "UPDATE Budget SET BudgetGroupDesc=?,EmployeeID =?,Status=?,FSID=?" &
                     ",FSExpID=?,IsLocked =" & lApprove & ",BudgetMiscAmt =?" &
                     ",LastUpdated=" & strLastUpdated & " WHERE BudgetID =?"
            End If
            
            Try
                ' The "?" marks are bound by position: description, creator, status, the two
                ' selections, the misc amount, and last the BudgetID from the WHERE clause.
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@BudgetGroupDesc", txtBudgetDesc.Text)
                cmd.Parameters.AddWithValue("@EmployeeID", txtCreatedby.Text.Trim)
                cmd.Parameters.AddWithValue("@Status", ddStatus.SelectedValue)
                cmd.Parameters.AddWithValue("@FSID", ddSFS.SelectedValue)
                cmd.Parameters.AddWithValue("@FSExpID", ddEFS.SelectedValue)
                ' The caller sets a blank misc box to "0" first, so this conversion gets a number
                ' in that path.
                cmd.Parameters.AddWithValue("@BudgetMiscAmt", fp_ToUSNumber(gf_ConvertNumToUSDecimal(txtMiscAmt.Text.Trim)))
                cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                ' A bare Throw passes the original exception and stack trace to fp_UpdateBudget,
                ' whose Catch shows the failure alert.
                Throw
            End Try
            
        End Sub
        
        ''' <summary>
        ''' Switches the page to entering a new activity: it clears the entry fields when no mode is
        ''' active, sets the buttons and permissions, and stores "New Activity" as the mode.
        ''' </summary>
        Private Sub fp_AddActivity()
			
            'Check mode and reset all controls
            If Session("BudgetMode") = "" Then
                ' Fields are cleared only when no mode is active. An entry already in progress
                ' keeps its values when this runs again.
                txtEmp.Text = ""
                TxtOther1.Text = ""
                TxtOther2.Text = ""
                TxtOther3.Text = ""
                txtTax1.Text = ""
                txtTax2.Text = ""
                txtTax3.Text = ""
                ' Setting SelectedValue to "" needs a list item with that value. ASP.NET list
                ' controls throw if the value is not in the list.
                ddEmpGroupId.SelectedValue = ""
                txtact.Text = ""
                ddAGID.SelectedValue = ""
                txtDesc.Text = ""
                txtHrs.Text = ""
                txtRate.Text = ""
                TxtCostRate.Text = ""
                txtDone.Text = ""
                txtBudget_ItemMemo.Text = ""
            End If
            
            ' The activity button is disabled and the expense button enabled, so the page shows
            ' which of the two lists is active.
            btnService.Enabled = False
            btnExpense.Enabled = True
            
            ' The add-expense controls follow the update permission stored in the session.
            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
            imgaddExp.Enabled = Session("AllowUpdate_Budget")
            
            'Show and Hide Controls
            gridService.Visible = True
            GridExpense.Visible = False
            
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            
            ' This mode tells other handlers that a new activity is being entered. fp_UpdateBudget
            ' does not write a line in this mode.
            Session("BudgetMode") = "New Activity"
            
            HideShowCombos()
            
            'Show save button if disabled
            cmdSave.Enabled = Session("AllowUpdate_Budget")
            lnkSave.Enabled = Session("AllowUpdate_Budget")
            If Session("chkApproveChkd") = True And Session("AllowUpdateApproved_Budget") = False Then
                cmdSave.Enabled = False
                lnkSave.Enabled = False
            End If
            fp_ShowHideControls()
            
            'fill grid with activities
            fp_FillServiceGrid()
        End Sub
        
        ''' <summary>
        ''' Mirrors fp_AddActivity for expenses: it clears the expense entry fields when no mode is
        ''' active, shows the expense grid, and stores "New Expense" as the mode.
        ''' </summary>
        Private Sub fp_AddExpense()
			
            'Check mode and reset all controls
            If Session("BudgetMode") = "" Then
                txtEmp.Text = ""
                ' As above, each dropdown must contain an item with the value "", or setting
                ' SelectedValue throws.
                ddEmpGroupId.SelectedValue = ""
                txtExp.Text = ""
                txtact.Text = ""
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
                txtBudget_ItemMemo.Text = ""
            End If
            
            btnService.Enabled = True
            btnExpense.Enabled = False
            
            
            ' The add-activity controls follow the update permission, the counterpart of the
            ' expense controls in fp_AddActivity.
            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
            imgaddAct.Enabled = Session("AllowUpdate_Budget")
            
            'Show and Hide Controls
            gridService.Visible = False
            GridExpense.Visible = True
            
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            
            Session("BudgetMode") = "New Expense"
            
            HideShowCombos()
            
            'Show save button if disabled
            cmdSave.Enabled = Session("AllowUpdate_Budget")
            lnkSave.Enabled = Session("AllowUpdate_Budget")
            If Session("chkApproveChkd") = True And Session("AllowUpdateApproved_Budget") = False Then
                cmdSave.Enabled = False
                lnkSave.Enabled = False
            End If
            fp_ShowHideControls()
            
            'fill grid with expense
            fp_FillExpenseGrid()
        End Sub

    ''' <summary>
    ''' Parses with the invariant culture, so "." is always the decimal separator whatever the
    ''' server culture is. For example, "1234.5" gives 1234.5. A value that is already numeric, such
    ''' as the 0 from IIf, is converted directly.
    ''' </summary>
    Private Function fp_ToUSNumber(ByVal value As Object) As Double
        Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The save runs first, and only then is the edit panel hidden.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Call fp_SaveActivityExpense()
        Call HideControls("Hide Edit Panel", "Edit")

    End Sub

End Class
