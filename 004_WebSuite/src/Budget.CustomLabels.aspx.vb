' Puts the user's own terms for budgets, estimates, employees, activities, expense codes and
' vendors into the budget page's labels, tooltips, link text and grid column headers, using names
' held in Session. Each term is applied only when its session entry is present. The two loader
' methods read the Budget rows of the CustomLabel table and store captions and field types for the
' three Other fields in ViewState. fp_BudgetCustomLabel calls both loaders before it reads those
' ViewState entries. Both loaders share the connection held in Session("cnGlobal").
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class Budget
    Inherits System.Web.UI.Page

    Private Sub fp_BudgetCustomLabel()
        ' Joining with "" makes a missing (Nothing) session entry compare as empty, so the default
        ' design-time text is kept when no custom term exists.
        If Session("Budget_CustomLabel") & "" <> "" Then
            lblBudgetID.Text = Session("Budget_CustomLabel") & " ID:"

            cmdNew.ToolTip = "Create new " & Session("Budget_CustomLabel")
            lnkNew.ToolTip = "Create new " & Session("Budget_CustomLabel")
            cmdDelete.ToolTip = "Delete selected " & Session("Budget_CustomLabel") & " item"
            lnkDelete.ToolTip = "Delete selected " & Session("Budget_CustomLabel") & " item"
            cmdDeleteBudget.ToolTip = "Delete " & Session("Budget_CustomLabel")
            lnkDeleteBudget.ToolTip = "Delete " & Session("Budget_CustomLabel")
            cmdUpdate.ToolTip = "Update " & Session("Budget_CustomLabel")
            lnkUpdate.ToolTip = "Update " & Session("Budget_CustomLabel")
            cmdEstimate.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to estimate"
            lnkCreateEst.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to estimate"
            ' When both terms exist, this replaces the tooltips set just above, so "estimate"
            ' appears only when no estimate term is set.
            If Session("Estimate_CustomLabel") & "" <> "" Then
                cmdEstimate.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to " & Session("Estimate_CustomLabel")
                lnkCreateEst.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to " & Session("Estimate_CustomLabel")
            End If
            cmdPrint.ToolTip = "Print " & Session("Budget_CustomLabel") & " reports"
            lnkPrint.ToolTip = "Print " & Session("Budget_CustomLabel") & " reports"
            cmdAssign.ToolTip = "Assign " & Session("Budget_CustomLabel") & ""
            lnkAssign.ToolTip = "Assign " & Session("Budget_CustomLabel") & ""
        End If

        If Session("Estimate_CustomLabel") & "" <> "" Then
            ' Left keeps at most 10 characters of the term, or all of it if shorter. For example,
            ' "Quotation Request" becomes "Show Quotation ...".
            lnkbtnshowEst.Text = "Show " & Left(Session("Estimate_CustomLabel"), 10) & "..."
        End If


        If Session("Budget_CustomLabel") & "" <> "" Then
            ' The cut is applied after the prefix, so "Del " takes 4 of the 10 characters. For
            ' example, "Project Budget" becomes "Del Projec".
            lnkDeleteBudget.Text = Left("Del " & Session("Budget_CustomLabel"), 10)
        End If

        If Session("Budget_CustomLabel") & "" <> "" Then
            ' The same 10-character cap applies, so "Project Budget" becomes "New Projec".
            lnkNew.Text = Left("New " & Session("Budget_CustomLabel"), 10)

        End If

        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            Label13.Text = Session("gs_Employee_CusLabels_0") & ":"
            Label14.Text = Session("gs_Employee_CusLabels_0") & " Group:"
            ' Headers are addressed by fixed column index, so reordering the grid columns would
            ' relabel the wrong ones. Columns 2 and 3 of both grids hold the employee term.
            GridExpense.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0")
            GridExpense.Columns(3).HeaderText = Session("gs_Employee_CusLabels_0") & " Group"
            gridService.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0")
            gridService.Columns(3).HeaderText = Session("gs_Employee_CusLabels_0") & " Group"
        End If

        If Session("Activity_CustomLabel") & "" <> "" Then
            lblAC.Text = Session("Activity_CustomLabel") & ":"
            lblAGID.Text = Left(Session("Activity_CustomLabel"), 10) & " Group"
            ' Activity headers go to columns 4 and 5 of the service grid only.
            gridService.Columns(4).HeaderText = Session("Activity_CustomLabel")
            gridService.Columns(5).HeaderText = Session("Activity_CustomLabel") & " Group"
            imgaddAct.ToolTip = "Add new " & Session("Activity_CustomLabel")
            lnkAddNewAct.ToolTip = "Add new " & Session("Activity_CustomLabel")
            lnkAddNewAct.Text = "Add " & Session("Activity_CustomLabel")

        End If

        If Session("EC_CustomLabel") & "" <> "" Then
            lblEC.Text = Session("EC_CustomLabel") & ":"
            lblXGID.Text = Session("EC_CustomLabel") & " Group:"
            ' Expense-code headers go to columns 4 and 5 of the expense grid only.
            GridExpense.Columns(4).HeaderText = Session("EC_CustomLabel")
            GridExpense.Columns(5).HeaderText = Session("EC_CustomLabel") & " Group"
            imgaddExp.ToolTip = "Add new " & Session("EC_CustomLabel")
            lnkAddNewExp.ToolTip = "Add new " & Session("EC_CustomLabel")
            Label2.Text = Session("EC_CustomLabel") & " Total:"
            btnExpense.Text = IIf(Session("EC_CustomLabel") = "Expense", "Expenses", Session("EC_CustomLabel") & "")
            ' The button text is capped at 11 characters, while the tooltip on the next line keeps
            ' the full term.
            btnExpense.Text = Left(Session("EC_CustomLabel"), 11)
            btnExpense.ToolTip = Session("EC_CustomLabel")
            lnkAddNewExp.Text = "Add " & Session("EC_CustomLabel")

        End If

        ' The save tooltips name both terms, so they change only when the activity and
        ' expense-code terms are both set.
        If Session("Activity_CustomLabel") & "" <> "" And Session("EC_CustomLabel") & "" <> "" Then
            cmdSave.ToolTip = "Save new " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
            lnkSave.ToolTip = "Save new " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
        End If

        If Session("VNDRCustonLabel") & "" <> "" Then
            ' The plural is formed by appending "s" to the vendor term.
            chkShowVendors.Text = "Show " & Session("VNDRCustonLabel") & "s"

        End If
        ' These loaders must run first because they fill the ViewState captions read just below.
        ' They also reset those captions to their defaults on every call.
        Call fp_GetBudgetCustomTypesActivity()
        Call fp_GetBudgetCustomTypesExpense()
        Lbl1Other1.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other1")) = True, Lbl1Other1.Text, ViewState("BudgetActivity_CustomLabel_Other1"))
        Lbl1Other1.Text += ":"
        Lbl1Other2.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other2")) = True, Lbl1Other2.Text, ViewState("BudgetActivity_CustomLabel_Other2"))
        Lbl1Other2.Text += ":"
        Lbl1Other3.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other3")) = True, Lbl1Other3.Text, ViewState("BudgetActivity_CustomLabel_Other3"))
        Lbl1Other3.Text += ":"

    End Sub
    ''' <summary>
    ''' Seeds default captions and "String" types for Other1 to Other3, then overwrites them from
    ''' the matching CustomLabel rows. Matching on field name ignores case, rows with other names
    ''' are ignored, and a later duplicate row overwrites an earlier one.
    ''' </summary>
    Private Sub fp_GetBudgetCustomTypesActivity()
        Dim dt As OleDbDataReader = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim strSQL As String = String.Empty

        ViewState("BudgetActivity_CustomLabel_Other1") = "Custom1"
        ViewState("BudgetActivity_CustomLabel_Other2") = "Custom2"
        ViewState("BudgetActivity_CustomLabel_Other3") = "Custom3"
        ViewState("Other1TypeBudgetActivity") = "String"
        ViewState("Other2TypeBudgetActivity") = "String"
        ViewState("Other3TypeBudgetActivity") = "String"
        strSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Budget'"
        ' The method neither opens nor closes the shared session connection, so that connection
        ' must already be open when this runs.
        Cmd = New OleDbCommand(strSQL, Session("cnGlobal"))
        Try
            dt = Cmd.ExecuteReader
            While dt.Read
                ' Any exception in the loop, such as a null field name, goes to the empty Catch.
                ' The page then keeps the defaults, plus any values read before the error.
                Select Case CStr(dt.Item("cFieldName")).ToUpper
                    Case "OTHER1"
                        ' A null caption keeps the default "CustomN". The type, however, is taken
                        ' from the row whether or not it is null.
                        If Not IsDBNull(dt.Item("cFieldCaption")) Then
                            ViewState("BudgetActivity_CustomLabel_Other1") = dt.Item("cFieldCaption")
                        End If
                        ViewState("Other1TypeBudgetActivity") = dt.Item("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(dt.Item("cFieldCaption")) Then
                            ViewState("BudgetActivity_CustomLabel_Other2") = dt.Item("cFieldCaption")
                        End If
                        ViewState("Other2TypeBudgetActivity") = dt.Item("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(dt.Item("cFieldCaption")) Then
                            ViewState("BudgetActivity_CustomLabel_Other3") = dt.Item("cFieldCaption")
                        End If
                        ViewState("Other3TypeBudgetActivity") = dt.Item("cFieldType") & ""
                End Select
            End While

        Catch ex As Exception
        Finally
            ' The reader may still be Nothing if ExecuteReader failed. Closing it here frees the
            ' shared connection for the expense loader, which runs the next query on it.
            If dt IsNot Nothing Then
                dt.Close()
            End If
            dt = Nothing
            Cmd.Dispose()
            Cmd = Nothing
            strSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same query as the activity loader but records only the field types, under separate
    ''' Expense keys, and reads no captions.
    ''' </summary>
    Private Sub fp_GetBudgetCustomTypesExpense()
        Dim dt As OleDbDataReader = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim strSQL As String = String.Empty

        ViewState("Other1TypeBudgetExpense") = "String"
        ViewState("Other2TypeBudgetExpense") = "String"
        ViewState("Other3TypeBudgetExpense") = "String"
        strSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Budget'"
        Cmd = New OleDbCommand(strSQL, Session("cnGlobal"))
        Try
            dt = Cmd.ExecuteReader
            While dt.Read
                ' Names are compared in upper case, so rows stored as "other1" or "Other1" also
                ' match.
                Select Case CStr(dt.Item("cFieldName")).ToUpper
                    Case "OTHER1"
                        ViewState("Other1TypeBudgetExpense") = dt.Item("cFieldType") & ""
                    Case "OTHER2"
                        ViewState("Other2TypeBudgetExpense") = dt.Item("cFieldType") & ""
                    Case "OTHER3"
                        ViewState("Other3TypeBudgetExpense") = dt.Item("cFieldType") & ""
                End Select
            End While

        Catch ex As Exception
        Finally
            ' Closing the reader in Finally happens even after an error, so the shared connection
            ' is not left with an open reader for later commands.
            If dt IsNot Nothing Then
                dt.Close()
            End If
            dt = Nothing
            Cmd.Dispose()
            Cmd = Nothing
            strSQL = Nothing
        End Try
    End Sub
End Class
