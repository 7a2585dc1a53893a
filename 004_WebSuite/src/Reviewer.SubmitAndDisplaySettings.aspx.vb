' Code-behind for a reviewer page of time and expense records. Approve and submit image buttons
' and links share one routine each, and refresh reloads the grid and then saves the current
' filters. Submit gathers the checked grid rows into separate time and expense ID arrays, stores
' them in session, saves the display settings and redirects to SubmitForm.aspx. Display settings
' are copied into TERev session keys and also joined into one comma-separated string for
' gf_WriteSettings. ff_getSelectedTEID builds quoted GUID list fragments in Static variables that
' keep growing from call to call.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine

Imports CrystalDecisions.Web


Partial Public Class Reviewer
    Inherits System.Web.UI.Page

#Region "Local Variable"

#End Region

#Region "User Defined Function"

    ''' <summary>
    ''' Chooses one of ten Static accumulators by record type and approval type, appends the ID and
    ''' returns the whole accumulated string. Static locals keep their value between calls and
    ''' nothing here resets them. For an ID X, a JET provider adds "{guid {X}}," and any other
    ''' provider adds "'{X}',". Two calls with X and then Y on the same pair return a string ending
    ''' with a comma after Y.
    ''' </summary>
    Private Function ff_getSelectedTEID(ByVal ls_SelectedList As String, ByVal strType As String, ByVal approvalType As ApprovalTypes) As String
        Static gs_TimeApprove As String = String.Empty
        Static gs_TimeReject As String = String.Empty
        Static gs_TimeUnApprove As String = String.Empty
        Static gs_ExpenseApprove As String = String.Empty
        Static gs_ExpenseReject As String = String.Empty
        Static gs_ExpenseUnApprove As String = String.Empty
        Static Time_Billed As String = String.Empty
        Static Time_Unbilled As String = String.Empty
        Static Expense_Billed As String = String.Empty
        Static Expense_Unbilled As String = String.Empty

        Select Case strType
            Case "Expense"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE
                        ' The provider name is upper-cased first, so "jet" and "Jet" also take the
                        ' JET syntax.
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            gs_ExpenseApprove = gs_ExpenseApprove & "{guid {" & ls_SelectedList & "}},"
                        Else
                            gs_ExpenseApprove = gs_ExpenseApprove & "'{" & ls_SelectedList & "}',"
                        End If
                        Return gs_ExpenseApprove
                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            gs_ExpenseReject = gs_ExpenseReject & "{guid {" & ls_SelectedList & "}},"
                        Else
                            gs_ExpenseReject = gs_ExpenseReject & "'{" & ls_SelectedList & "}',"
                        End If
                        Return gs_ExpenseReject
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            gs_ExpenseUnApprove = gs_ExpenseUnApprove & "{guid {" & ls_SelectedList & "}},"
                        Else
                            gs_ExpenseUnApprove = gs_ExpenseUnApprove & "'{" & ls_SelectedList & "}',"
                        End If
                        Return gs_ExpenseUnApprove
                    Case ApprovalTypes.Billed
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            Expense_Billed = Expense_Billed & "{guid {" & ls_SelectedList & "}},"
                        Else
                            Expense_Billed = Expense_Billed & "'{" & ls_SelectedList & "}',"
                        End If
                        Return Expense_Billed
                    Case ApprovalTypes.UnBilled
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            Expense_Unbilled = Expense_Unbilled & "{guid {" & ls_SelectedList & "}},"
                        Else
                            Expense_Unbilled = Expense_Unbilled & "'{" & ls_SelectedList & "}',"
                        End If
                        Return Expense_Unbilled
                End Select

            Case "Time"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            gs_TimeApprove = gs_TimeApprove & "{guid {" & ls_SelectedList & "}},"
                        Else
                            gs_TimeApprove = gs_TimeApprove & "'{" & ls_SelectedList & "}',"
                        End If
                        Return gs_TimeApprove
                    Case ApprovalTypes.REJECT
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            gs_TimeReject = gs_TimeReject & "{guid {" & ls_SelectedList & "}},"
                        Else
                            gs_TimeReject = gs_TimeReject & "'{" & ls_SelectedList & "}',"
                        End If
                        Return gs_TimeReject
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            gs_TimeUnApprove = gs_TimeUnApprove & "{guid {" & ls_SelectedList & "}},"
                        Else
                            gs_TimeUnApprove = gs_TimeUnApprove & "'{" & ls_SelectedList & "}',"
                        End If
                        Return gs_TimeUnApprove
                    Case ApprovalTypes.Billed
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            Time_Billed = Time_Billed & "{guid {" & ls_SelectedList & "}},"
                        Else
                            Time_Billed = Time_Billed & "'{" & ls_SelectedList & "}',"
                        End If
                        Return Time_Billed
                    Case ApprovalTypes.UnBilled
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            Time_Unbilled = Time_Unbilled & "{guid {" & ls_SelectedList & "}},"
                        Else
                            Time_Unbilled = Time_Unbilled & "'{" & ls_SelectedList & "}',"
                        End If
                        Return Time_Unbilled
                End Select
        End Select
        ' Reached when strType is neither "Expense" nor "Time", or when approvalType matches none
        ' of the listed cases. No accumulator changes in that case.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns False for DBNull. Any other value is converted to Boolean and returned. If that
    ''' conversion throws, for example on a non-numeric string, the Catch returns False.
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            End If
            Return objParam
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Event Handler"

    ''' <summary>
    ''' The image button and the link run the same approval routine, so both controls always behave
    ''' the same way.
    ''' </summary>
    Protected Sub cmdApprove_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        fp_ApproveTEEL()
    End Sub

    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkApprove.Click
        fp_ApproveTEEL()
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        ' Clears the grid selection before the grid is filled again, so no stale row stays
        ' highlighted.
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, True)
        ' Saves after repopulating, so the stored settings match the filters that were just used
        ' to load the grid.
        fp_SaveDisplaySettings()
        txtFrom.Focus()
    End Sub

    ''' <summary>
    ''' Like approve, the image button and the link both run fp_SubmitAll.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

#End Region

#Region "user defind function"


    Private Sub fp_SubmitAll()
        MaintainScrollPositionOnPostBack = False

        ' This return comes before the session keys are cleared, so with an empty grid any earlier
        ' SubmitTEIDs and SubmitELIDs stay in session.
        If grdReviewer.Items.Count = 0 Then Return ' no point in submitting

        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing
        Dim strTeel_ids() As String
        Dim strTEELIDs() As String
        Dim cb As CheckBox
        Dim dtgItem As DataGridItem
        Dim X, i As Integer
        Dim LblType As Label

        i = 0
        X = 0
        ' Both arrays start at the grid's row count and are cut down after the loop. Example: 5
        ' rows with 2 checked Time rows and 1 checked other row end up with lengths 2 and 1.
        ReDim strTeel_ids(grdReviewer.Items.Count - 1)
        ReDim strTEELIDs(grdReviewer.Items.Count - 1)

        'Get the selected list
        For Each dtgItem In grdReviewer.Items
            ' Expects the row checkbox to be the second control in the first cell, and cell 16 to
            ' hold the record ID text.
            cb = dtgItem.Cells(0).Controls(1)
            If cb.Checked Then
                LblType = dtgItem.FindControl("LBLType")
                ' Any checked row whose type label is not exactly "Time" after trimming goes into
                ' the expense array.
                If LblType.Text.Trim = "Time" Then
                    strTeel_ids(i) = dtgItem.Cells(16).Text
                    i = i + 1
                Else
                    strTEELIDs(X) = dtgItem.Cells(16).Text
                    X = X + 1
                End If
            End If
        Next dtgItem
        ' When i is 0 this becomes ReDim (-1), which gives an empty array, so the Length < 1 test
        ' below still works.
        ReDim Preserve strTeel_ids(i - 1)
        ReDim Preserve strTEELIDs(X - 1)

        ' Shows a client alert only when no row of either type was checked. If at least one row
        ' was checked, the page redirects.
        If strTeel_ids.Length < 1 And strTEELIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('None of the time or expense records have been selected.'); </script>")
        Else
            Session.Add("SubmitTEIDs", strTeel_ids)
            Session.Add("SubmitELIDs", strTEELIDs)
            Session.Add("SubmitFilterOn", True)
            Session.Add("TEReviewer", True)
            MaintainScrollPositionOnPostBack = False
            fp_SaveDisplaySettings()
            ' Looks up the SubmitTo value only when the view-by value differs from the session
            ' label and the From and To boxes hold the same non-empty employee ID. Single quotes
            ' are doubled before the ID goes into the SQL.
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") And txtFrom.Text.Trim = txtTo.Text.Trim And Not (txtFrom.Text.Trim = "") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & txtFrom.Text.Trim.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            End If
            ' Response.Redirect with the default arguments ends the current response, so nothing
            ' after it runs.
            Response.Redirect("SubmitForm.aspx?PSubmit=FrmReveiwer")
        End If
    End Sub

    Private Sub fp_GetReviewerSettings()
        ' Reads the stored row count under NUMBER_OF_ROWS_REVIEWER for the upper-cased user,
        ' passing the current index, and assigns the result to ddRows.
        ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_REVIEWER", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub

    Private Sub fp_SaveDisplaySettings()

        Dim SettValue As String
        Dim ls_User As String
        Try
            ' The session keys hold the same filter values that go into the string below, kept one
            ' value per key.
            Session("TERevViewBy") = cmbViewBy.SelectedIndex
            Session("TERevEmpFrom") = txtFrom.Text.Trim
            Session("TERevEmpTo") = txtTo.Text.Trim
            Session("TERevDateFrom") = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            Session("TERevDateTo") = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            ls_User = Session("gs_UserID").ToUpper

            ' Builds the fields in a fixed order: view-by index, employee from, employee to, date
            ' from, date to, an empty field, then ten checkbox flags. CInt(True) is -1 and
            ' CInt(False) is 0. Example: view index 2, only the Approved box checked, gives
            ' "2,A,B,d1,d2,,-1,0,0,0,0,0,0,0,0,0".
            SettValue = CInt(Session("TERevViewBy"))
            SettValue += "," & Session("TERevEmpFrom")
            SettValue += "," & Session("TERevEmpTo")
            SettValue += "," & Session("TERevDateFrom")
            SettValue += "," & Session("TERevDateTo")
            ' This comma plus the next field's leading comma leave the sixth field empty.
            SettValue += ","
            SettValue += "," & CInt(chkApprovedOnly.Checked)
            SettValue += "," & CInt(chkUnApprovedOnly.Checked)
            SettValue += "," & CInt(chkSubmittedOnly.Checked)
            SettValue += "," & CInt(chkUnSubmittedOnly.Checked)
            SettValue += "," & CInt(chkBilledOnly.Checked)
            SettValue += "," & CInt(chkUnBilledOnly.Checked)
            SettValue += "," & CInt(Chck_ShowBillableOnly.Checked)
            SettValue += "," & CInt(Chck_ShowNonBillableOnly.Checked)
            SettValue += "," & CInt(Chck_ShowTEntryOnly.Checked)
            SettValue += "," & CInt(Chck_ShowExpenseEntryOnly.Checked)

            ' Indexes 3, 4 and 6 each add six more fields: three From/To index pairs. cmbFrom and
            ' cmbTo fill the first, second or third pair, and the other slots are -1. Any other
            ' view index adds nothing, so the string has 16 fields instead of 22.
            If cmbViewBy.SelectedIndex = 3 Then
                SettValue += "," & cmbFrom.SelectedIndex
                SettValue += "," & cmbTo.SelectedIndex
                SettValue += "," & -1
                SettValue += "," & -1
                SettValue += "," & -1
                SettValue += "," & -1
            End If

            If cmbViewBy.SelectedIndex = 4 Then
                SettValue += "," & -1
                SettValue += "," & -1
                SettValue += "," & cmbFrom.SelectedIndex
                SettValue += "," & cmbTo.SelectedIndex
                SettValue += "," & -1
                SettValue += "," & -1
            End If

            If cmbViewBy.SelectedIndex = 6 Then
                SettValue += "," & -1
                SettValue += "," & -1
                SettValue += "," & -1
                SettValue += "," & -1
                SettValue += "," & cmbFrom.SelectedIndex
                SettValue += "," & cmbTo.SelectedIndex
            End If

            ' Saves the whole string under TEREV_Setting for the upper-cased user ID.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TEREV_Setting", SettValue, True, ls_User)

        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
