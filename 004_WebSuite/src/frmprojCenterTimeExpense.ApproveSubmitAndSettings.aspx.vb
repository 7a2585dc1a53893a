' Handles the reviewer grid's approve, submit and refresh actions for time and expense entries,
' and keeps the reviewer's filter choices. Submitting reads the checked grid rows, splits their
' IDs into a time list and an expense list, stores both in session and redirects to the submit
' form. Refresh clears the grid selection, repopulates the grid and then saves the filters.
' fp_SaveDisplaySettings copies the filter controls into session and writes them as one
' comma-separated string per user, and it must run before any redirect because nothing after
' Response.Redirect executes. ff_getSelectedTEID builds quoted ID lists in the SQL literal style
' of the current data provider.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Appends one ID to a running list chosen by strType ("Time" or "Expense") and approvalType,
    ''' then returns the whole list with a trailing comma. For example, adding "A" and then "B" as
    ''' approved time on a non-JET provider returns "'{A}'," and then "'{A}','{B}',". Any other
    ''' strType or approval type appends nothing and returns an empty string.
    ''' </summary>
    Private Function ff_getSelectedTEID(ByVal ls_SelectedList As String, ByVal strType As String, ByVal approvalType As ApprovalTypes) As String
        ' Static locals in an instance method belong to the page object, so each list keeps
        ' growing across calls on the same page instance and is never cleared here.
        Static STR_TIME_APPROVED_TEIDS As String = String.Empty
        Static STR_TIME_REJECTED_TEIDS As String = String.Empty
        Static STR_TIME_UNAPPROVED_TEIDS As String = String.Empty
        Static STR_EXPENSE_APPROVED_TEIDS As String = String.Empty
        Static STR_EXPENSE_REJECTED_TEIDS As String = String.Empty
        Static STR_EXPENSE_UNAPPROVED_TEIDS As String = String.Empty
        Static STR_TIME_BILLED_TEIDS As String = String.Empty
        Static STR_TIME_UNBILLED_TEIDS As String = String.Empty
        Static STR_EXPENSE_BILLED_TEIDS As String = String.Empty
        Static STR_EXPENSE_UNBILLED_TEIDS As String = String.Empty

        Select Case strType
            Case "Expense"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE
                        ' JET gets each ID as a {guid {...}} literal, while every other provider
                        ' gets a quoted '{...}' string. The provider name is upper-cased first, so
                        ' "jet" also matches.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_EXPENSE_APPROVED_TEIDS = STR_EXPENSE_APPROVED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_EXPENSE_APPROVED_TEIDS = STR_EXPENSE_APPROVED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        ' The returned list still ends in a comma, so the caller has to trim it
                        ' before using it in an IN (...) clause.
                        Return STR_EXPENSE_APPROVED_TEIDS
                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_EXPENSE_REJECTED_TEIDS = STR_EXPENSE_REJECTED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_EXPENSE_REJECTED_TEIDS = STR_EXPENSE_REJECTED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_EXPENSE_REJECTED_TEIDS
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_EXPENSE_UNAPPROVED_TEIDS = STR_EXPENSE_UNAPPROVED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_EXPENSE_UNAPPROVED_TEIDS = STR_EXPENSE_UNAPPROVED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_EXPENSE_UNAPPROVED_TEIDS
                    Case ApprovalTypes.Billed
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_EXPENSE_BILLED_TEIDS = STR_EXPENSE_BILLED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_EXPENSE_BILLED_TEIDS = STR_EXPENSE_BILLED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_EXPENSE_BILLED_TEIDS
                    Case ApprovalTypes.UnBilled
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_EXPENSE_UNBILLED_TEIDS = STR_EXPENSE_UNBILLED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_EXPENSE_UNBILLED_TEIDS = STR_EXPENSE_UNBILLED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_EXPENSE_UNBILLED_TEIDS
                End Select
            Case "Time"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_TIME_APPROVED_TEIDS = STR_TIME_APPROVED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_TIME_APPROVED_TEIDS = STR_TIME_APPROVED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_TIME_APPROVED_TEIDS
                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_TIME_REJECTED_TEIDS = STR_TIME_REJECTED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_TIME_REJECTED_TEIDS = STR_TIME_REJECTED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_TIME_REJECTED_TEIDS
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_TIME_UNAPPROVED_TEIDS = STR_TIME_UNAPPROVED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_TIME_UNAPPROVED_TEIDS = STR_TIME_UNAPPROVED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_TIME_UNAPPROVED_TEIDS
                    Case ApprovalTypes.Billed
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_TIME_BILLED_TEIDS = STR_TIME_BILLED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_TIME_BILLED_TEIDS = STR_TIME_BILLED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_TIME_BILLED_TEIDS
                    Case ApprovalTypes.UnBilled
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            STR_TIME_UNBILLED_TEIDS = STR_TIME_UNBILLED_TEIDS & "{guid {" & ls_SelectedList & "}},"
                        Else
                            STR_TIME_UNBILLED_TEIDS = STR_TIME_UNBILLED_TEIDS & "'{" & ls_SelectedList & "}',"
                        End If
                        Return STR_TIME_UNBILLED_TEIDS
                End Select
        End Select
        ' Reached only when strType or approvalType matches none of the cases.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Converts a value to Boolean. DBNull gives False, other values are converted by late binding
    ''' (1 or "True" give True), and a value that cannot be converted, such as "abc", throws inside
    ''' the Try and also gives False.
    ''' </summary>
    Function ff_IsNull(ByVal objParam) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return objParam
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ' ----------------------------------------------------------------
    ' Procedure Name: cmdApprove_Click
    ' Purpose:Handles Event when approve is clicked
    ' Processing:
    ' Algorithm Notes:
    ' Inputs: Sender  Parameters Type Purpose
    '                  e As System.Web.UI.ImageClickEventArgs 
    ' Returns: Nothing
    ' ----------------------------------------------------------------
    Protected Sub cmdApprove_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        ' The image button and the link share the same approval routine, so both controls behave
        ' the same way.
        fp_ApproveTEEL()

    End Sub
    ' ----------------------------------------------------------------
    ' Procedure Name: lnkApprove_Click
    ' Purpose:Handles Event when approve is clicked
    ' Processing:
    ' Algorithm Notes:
    ' Inputs: Sender  Parameters Type Purpose
    '          As System.Object 
    '          e As System.EventArgs 
    ' Returns: Nothing
    ' ----------------------------------------------------------------
    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkApprove.Click
        fp_ApproveTEEL()

    End Sub
    ' ----------------------------------------------------------------
    ' Procedure Name: lnkRefresh_Click
    ' Purpose:Handles Event when refresh is clicked
    ' Processing:
    ' Algorithm Notes:
    ' Inputs: Sender  Parameters Type Purpose
    '          As System.Object 
    '          e As System.EventArgs 
    ' Returns: Nothing
    ' ----------------------------------------------------------------
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click

        ' Clearing the selected index first keeps a row highlighted before the refresh from
        ' staying selected in the rebuilt grid.
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, True)
        ' Saving after repopulating stores the filters that produced the grid now shown.
        fp_SaveDisplaySettings()
        txtFrom.Focus()

    End Sub
    ' ----------------------------------------------------------------
    ' Procedure Name: cmdSubmit_Click
    ' Purpose:Handles Event when Submit is clicked
    ' Processing:
    ' Algorithm Notes:
    ' ----------------------------------------------------------------
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        ' Both submit controls share fp_SubmitAll.
        fp_SubmitAll()

    End Sub
    ' ----------------------------------------------------------------
    ' Procedure Name: lnkSubmit_Click
    ' Purpose:Handles Event when Submit is clicked
    ' Processing:
    ' Algorithm Notes:
    ' ----------------------------------------------------------------
    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()

    End Sub
    ' ----------------------------------------------------------------
    ' Procedure Name: fp_SubmitAll
    ' Purpose:This procedure loops through the grid and stores selected TEIDs(Time,Expense) and invokes SubmitForm.aspx
    ' Processing:
    ' Algorithm Notes:
    ' ----------------------------------------------------------------
    Private Sub fp_SubmitAll()
        ' Turning scroll restore off means the reviewer is not returned to an old scroll offset
        ' when an alert or a redirect follows.
        Me.MaintainScrollPositionOnPostBack = False

        Dim chkSelect As CheckBox
        Dim liApproveCountTime As Integer
        Dim liApproveCountExpense As Integer
        Dim eachDataGridItem As DataGridItem
        Dim larrSelectedExpenseItemList() As String
        Dim larrSelectedTimeItemList() As String

        ' An empty grid does nothing at all, not even the "none selected" alert below.
        If grdReviewer.Items.Count <> 0 Then

            '2 sessio variables are stored. SubmitTeIDs and SubmitFilterOn. The formvalues 
            'of AddEditTESUBMIT page is assigned with these 2 session variables. SubmitTeIDs is a SET 
            'datatype to collect the TEids. 
            Session("SubmitTEIDsPC") = Nothing
            Session("SubmitFilterOnPC") = Nothing
            Session("SubmitELIDsPC") = Nothing
            liApproveCountTime = 0
            liApproveCountExpense = 0
            ' Each array is sized to the full row count, which is an upper bound on the number of
            ' checked rows of either type, and is trimmed after the loop.
            ReDim larrSelectedTimeItemList(grdReviewer.Items.Count - 1)
            ReDim larrSelectedExpenseItemList(grdReviewer.Items.Count - 1)

            'loops through the grid to get the TEid of the selected item. 

            For Each eachDataGridItem In grdReviewer.Items
                ' The cast assumes the second control in the first cell is the checkbox. Any other
                ' control type there throws an invalid cast exception.
                chkSelect = eachDataGridItem.Cells(0).Controls(1)
                If chkSelect.Checked Then
                    ' Only the exact trimmed label "Time" counts as time, and every other label
                    ' value goes to the expense list.
                    If CType(eachDataGridItem.FindControl("LBLType"), System.Web.UI.WebControls.Label).Text.Trim() = "Time" Then
                        ' The entry ID is read as the text of the seventeenth cell (index 16), so
                        ' reordering grid columns changes which value is collected.
                        larrSelectedTimeItemList(liApproveCountTime) = eachDataGridItem.Cells(16).Text
                        liApproveCountTime = liApproveCountTime + 1
                    Else
                        larrSelectedExpenseItemList(liApproveCountExpense) = eachDataGridItem.Cells(16).Text
                        liApproveCountExpense = liApproveCountExpense + 1
                    End If
                End If
            Next

            ' When a count is zero, ReDim to -1 leaves a zero-length array, which the Length test
            ' below relies on.
            ReDim Preserve larrSelectedTimeItemList(liApproveCountTime - 1)
            ReDim Preserve larrSelectedExpenseItemList(liApproveCountExpense - 1)
            ' The alert appears only when both lists are empty. With three time rows and no
            ' expense rows checked, the expense array has length 0 but the submit still proceeds.
            If larrSelectedTimeItemList.Length < 1 And larrSelectedExpenseItemList.Length < 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Reviewer), "Alert Message", "<script language=Javascript> alert('None of the time or expense records have been selected.'); </script>")
                Exit Sub
            Else
                ' Session.Add replaces any value already stored under the same key, so the lists
                ' from an earlier submit are overwritten.
                Session.Add("SubmitTEIDs", larrSelectedTimeItemList)
                Session.Add("SubmitELIDs", larrSelectedExpenseItemList)
                Session.Add("SubmitFilterOn", False)
                Session.Add("TEReviewerPC", True)

                Me.MaintainScrollPositionOnPostBack = False
                ' Settings are saved here because Response.Redirect below ends the request and
                ' nothing after it runs.
                fp_SaveDisplaySettings()
                ' The submit-to target is looked up only when the view is not the first custom
                ' project label and the From and To boxes hold the same non-empty value, meaning a
                ' single employee is in view.
                If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") And txtFrom.Text.Trim() = txtTo.Text.Trim() And txtFrom.Text.Trim() <> "" Then
                    ' Single quotes in the typed ID are doubled so the literal stays closed. For
                    ' example, AB'C becomes 'AB''C'.
                    Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtFrom.Text.Trim(), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
                End If
                ' Redirect ends the current response, so the session values set above are what the
                ' submit form sees.
                Response.Redirect("../TimeExpense/SubmitForm.aspx?PSubmit=FrmReveiwer")
            End If
        End If
    End Sub

    Private Sub fp_GetReviewerSettings()

        ' Restores the rows-per-page dropdown from the per-user NUMBER_OF_ROWS_REVIEWER setting.
        ' The current index is passed as a string along with the upper-cased user ID. CInt throws
        ' if the stored value is not numeric, and an index outside the dropdown's range also
        ' throws.
        ddRows.SelectedIndex = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_REVIEWER", CStr(ddRows.SelectedIndex), True, CStr(Session("gs_UserID").ToUpper)))
        'Page Size
    End Sub

    ' ----------------------------------------------------------------
    ' Procedure Name: fp_SaveDisplaySettings
    ' Purpose: to save display settings
    ' Processing:
    ' Algorithm Notes:
    ' Inputs: Sender  Parameters Type Purpose
    '          N/A
    '          
    ' Returns: N/A
    ' ----------------------------------------------------------------
    Private Sub fp_SaveDisplaySettings()
        Dim lstrOption As String
        Dim lstrEmpUserId As String

        ' Any exception in the body, including a failed write, is swallowed. Session values
        ' assigned before the failure stay set, and the caller continues as if nothing happened.
        Try

            ' The filter values go into session before the string is built because the string is
            ' assembled from these session entries, not from the controls.
            Session("TERevViewByPC") = cmbViewBy.SelectedIndex
            Session("TERevEmpFromPC") = txtFrom.Text.Trim()
            Session("TERevEmpToPC") = txtTo.Text.Trim()
            ' Each date is rebuilt from its separate day, month and year dropdowns.
            Session("TERevDateFromPC") = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim(), ddFromMonth.SelectedValue.Trim(), ddFromYear.SelectedValue.Trim())
            Session("TERevDateToPC") = gf_ConvertDateToString(ddToDay.SelectedValue.Trim(), ddToMonth.SelectedValue.Trim(), ddToYear.SelectedValue.Trim())
            lstrEmpUserId = Session("gs_UserID").ToUpper
            ' Field 1 is the view-by index, followed by employee from, employee to, date from and
            ' date to as fields 2 to 5.
            lstrOption = CStr(CInt(Session("TERevViewByPC")))
            lstrOption = lstrOption + ("," & Session("TERevEmpFromPC"))
            lstrOption = lstrOption + ("," & Session("TERevEmpToPC"))
            lstrOption = lstrOption + ("," & Session("TERevDateFromPC"))
            lstrOption = lstrOption + ("," & Session("TERevDateToPC"))

            ' The empty sixth field keeps every later field at a fixed position.
            lstrOption = lstrOption + "," + "" ' Part of code to not maintain filters

            ' CInt of a Boolean in Visual Basic gives -1 for True and 0 for False. The next ten
            ' fields (7 to 16) are therefore each "-1" or "0", in the order of the six status
            ' checkboxes and then the four billable and entry-type checkboxes.
            lstrOption = lstrOption + "," + CStr(CInt(chkApprovedOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(chkUnApprovedOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(chkSubmittedOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(chkUnSubmittedOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(chkBilledOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(chkUnBilledOnly.Checked))

            lstrOption = lstrOption + "," + CStr(CInt(Chck_ShowBillableOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(Chck_ShowNonBillableOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(Chck_ShowTEntryOnly.Checked))
            lstrOption = lstrOption + "," + CStr(CInt(Chck_ShowExpenseEntryOnly.Checked))

            ' View-by indexes 3, 4 and 6 add six more fields (17 to 22) made of three From/To
            ' pairs. Only the pair for the chosen view holds the cmbFrom and cmbTo indexes, and
            ' the other pairs are "-1". Any other view writes just 16 fields.
            If cmbViewBy.SelectedIndex = 3 Then
                lstrOption = lstrOption + "," + cmbFrom.SelectedIndex.ToString
                lstrOption = lstrOption + "," + cmbTo.SelectedIndex.ToString
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
            End If

            ' For example, view index 4 with cmbFrom at 2 and cmbTo at 5 appends
            ' ",-1,-1,2,5,-1,-1".
            If cmbViewBy.SelectedIndex = 4 Then

                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + cmbFrom.SelectedIndex.ToString
                lstrOption = lstrOption + "," + cmbTo.SelectedIndex.ToString
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
            End If

            ' Index 6 uses the third pair, so its values land in fields 21 and 22.
            If cmbViewBy.SelectedIndex = 6 Then

                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + "-1"
                lstrOption = lstrOption + "," + cmbFrom.SelectedIndex.ToString
                lstrOption = lstrOption + "," + cmbTo.SelectedIndex.ToString
            End If

            ' The string is stored under TEREV_Setting for the upper-cased user ID, so the
            ' settings are kept per user.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TEREV_Setting", lstrOption, True, lstrEmpUserId)

        Catch ex As Exception

        End Try


    End Sub


End Class
