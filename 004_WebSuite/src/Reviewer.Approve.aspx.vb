' Applies the reviewer's approve and unapprove choices in grdReviewer to time and expense entries
' in the database. fp_ApproveTEEL walks the grid rows and decides for each row whether it is an
' approval or an unapproval. It checks whether the session permissions allow that action and
' writes a workflow record once per row. It also builds up to four UPDATE statements whose ID
' lists come from ff_getSelectedTEID. After the loop each statement is closed off and run through
' gf_ExecuteQuery, and the grid is reloaded whether or not anything failed.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Web
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient

Partial Class Reviewer
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rows are read through fixed cell indexes and named controls. Cell 2 is compared with the
    ''' current user ID, and cell 16 supplies the entry ID passed to ff_getSelectedTEID and the
    ''' workflow call.
    ''' </summary>
    Private Sub fp_ApproveTEEL()

        Dim iIndx As Integer
        Dim lcheckAll As CheckBox
        Dim lHdnApprovalSatus As HiddenField
        Dim ApprovalType As ApprovalTypes
        ' The code, not the names, decides what each string holds: strSQLVTOContainer holds time
        ' approvals, strBillQuery time unapprovals, strExQuery expense approvals and
        ' strPayrollQuery expense unapprovals.
        Dim strSQLVTOContainer, strBillQuery, strPayrollQuery, strExQuery As String
        Dim strApprovalStres As String
        ' Set only when gf_ExecuteQuery returns -1 for a non-empty batch, and it drives the alert
        ' at the end.
        Dim lbFailed As Boolean = False
        Try

            strApprovalStres = String.Empty
            strSQLVTOContainer = String.Empty
            strBillQuery = String.Empty
            strPayrollQuery = String.Empty
            strExQuery = String.Empty

            For iIndx = 0 To grdReviewer.Items.Count - 1
                'Condition is added to restrict current user to approve or unapprove his own CE/TE
                If Session("gi_TEAllowApproveOwnTime") = False And grdReviewer.Items(iIndx).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper Then
                    ' The check uses the time-entry setting for both types, so when it is False a
                    ' user's own expense rows are skipped too.
                    Continue For
                End If
                lcheckAll = grdReviewer.Items(iIndx).FindControl("chkApproved")
                If lcheckAll IsNot Nothing Then
                    ' A ticked box always yields an approval, even for a row already approved,
                    ' because the approve UPDATE has no status condition.
                    If lcheckAll.Checked = True Then
                        ApprovalType = ApprovalTypes.Approve
                    Else
                        ApprovalType = ApprovalTypes.Unapprove
                        ' Only a row that was approved when the grid was shown is unapproved.
                        If CType(grdReviewer.Items(iIndx).FindControl("HdnApprovalSatusValue"), HiddenField).Value <> "2" Then Continue For
                    End If
                Else
                    ' A row without a chkApproved control ends the whole loop, so no rows after it
                    ' are processed.
                    Exit For
                End If
                ' HdnApprovalSatus is a different field from HdnApprovalSatusValue. It is set to
                ' "99" after the row's workflow record is written, so the write is not repeated
                ' while it holds that value.
                lHdnApprovalSatus = grdReviewer.Items(iIndx).FindControl("HdnApprovalSatus")

                strApprovalStres = (CType(grdReviewer.Items(iIndx).FindControl("LBLType"), Label)).Text.Trim

                ' The trimmed LBLType text must be exactly "Expense" or "Time". Any other text
                ' leaves the row unprocessed.
                Select Case strApprovalStres
                    Case "Expense"

                        ' An expense row is handled when posting is allowed, or otherwise when the
                        ' user may approve their own expenses and the row is their own. Both
                        ' branches build identical statements.
                        If Session("giELAllowPost") = True Then
                            Select Case ApprovalType
                                Case ApprovalTypes.Approve
                                    ' Single quotes in the user ID are doubled before it goes into
                                    ' the literal. Each matching row reassigns the string rather
                                    ' than appending to it, so the statement run is the one built
                                    ' for the last matching row.
                                    strExQuery = "UPDATE ExpenseLog SET ApprovalStatus=" & 2 & "," & "ELPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Expense", ApprovalTypes.Approve) & " )"
                                    ' A workflow failure is swallowed so the SQL is still built.
                                    ' The "99" marker is set only when the call returns without
                                    ' throwing.
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 7, 2, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Case ApprovalTypes.Unapprove
                                    ' The extra ApprovalStatus=2 condition limits the reset to
                                    ' entries still approved in the database, and it clears
                                    ' ELPosted and Approvedby along with the status.
                                    strPayrollQuery = "UPDATE ExpenseLog SET ApprovalStatus=0,ELPosted=0, Approvedby='' WHERE ApprovalStatus=" & 2 & " and ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Expense", ApprovalTypes.Unapprove) & " )"
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 7, 5, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                            End Select

                        ElseIf Session("gi_ELAllowApproveOwnTime") = True And grdReviewer.Items(iIndx).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper Then
                            Select Case ApprovalType
                                Case ApprovalTypes.Approve
                                    strExQuery = "UPDATE ExpenseLog SET ApprovalStatus=" & 2 & "," & "ELPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Expense", ApprovalTypes.Approve) & " )"
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 7, 2, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Case ApprovalTypes.Unapprove
                                    strPayrollQuery = "UPDATE ExpenseLog SET ApprovalStatus=0,ELPosted=0, Approvedby='' WHERE ApprovalStatus=" & 2 & " and ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Expense", ApprovalTypes.Unapprove) & " )"
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 7, 5, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                            End Select

                        End If
                    Case "Time"

                        ' Time rows follow the same two-branch permission pattern as expense rows,
                        ' using giAllowToApproveTEs and then gi_TEAllowApproveOwnTime.
                        If Session("giAllowToApproveTEs") = True Then
                            Select Case ApprovalType
                                Case ApprovalTypes.Approve
                                    strSQLVTOContainer = "UPDATE TimeEntry SET ApprovalStatus=" & 2 & "," & "TEPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Time", ApprovalTypes.Approve) & " )"
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 8, 2, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Case ApprovalTypes.Unapprove
                                    strBillQuery = "UPDATE TimeEntry SET ApprovalStatus=0,TEPosted=0, Approvedby='' WHERE ApprovalStatus=" & 2 & " and TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Time", ApprovalTypes.Unapprove) & " )"
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 8, 5, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                            End Select
                        ElseIf Session("gi_TEAllowApproveOwnTime") = True And grdReviewer.Items(iIndx).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper Then
                            Select Case ApprovalType
                                Case ApprovalTypes.Approve
                                    strSQLVTOContainer = "UPDATE TimeEntry SET ApprovalStatus=" & 2 & "," & "TEPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Time", ApprovalTypes.Approve) & " )"
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 8, 2, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Case ApprovalTypes.Unapprove
                                    strBillQuery = "UPDATE TimeEntry SET ApprovalStatus=0,TEPosted=0, Approvedby='' WHERE ApprovalStatus=" & 2 & " and TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(iIndx).Cells(16).Text, "Time", ApprovalTypes.Unapprove) & " )"
                                    Try
                                        If lHdnApprovalSatus.Value <> "99" Then
                                            gf_WriteToWorkFlow(CType(grdReviewer.Items(iIndx).Cells(16).Text, String), 8, 5, CStr(Session("gs_UserID")), grdReviewer.Items(iIndx).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lHdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception
                                    End Try
                            End Select

                        End If
                End Select
            Next
            'check for empty string
            If Not String.IsNullOrEmpty(strSQLVTOContainer) Then strSQLVTOContainer = Mid(strSQLVTOContainer, 1, strSQLVTOContainer.LastIndexOf(",")) + " )"
            ' Each non-empty statement is cut just before its last comma and closed again. For
            ' example, "WHERE TEID IN ( 5,7, )" keeps "WHERE TEID IN ( 5,7" and becomes "WHERE
            ' TEID IN ( 5,7 )". The cut assumes the last comma in the string follows the final ID.
            If Not String.IsNullOrEmpty(strBillQuery) Then strBillQuery = Mid(strBillQuery, 1, strBillQuery.LastIndexOf(",")) + " )"
            If Not String.IsNullOrEmpty(strExQuery) Then strExQuery = Mid(strExQuery, 1, strExQuery.LastIndexOf(",")) + " )"
            If Not String.IsNullOrEmpty(strPayrollQuery) Then strPayrollQuery = Mid(strPayrollQuery, 1, strPayrollQuery.LastIndexOf(",")) + " )"
            'execute the sqlString 
            ' gf_ExecuteQuery catches its own errors and returns -1, as it does for an empty batch.
            For Each strBatch As String In New String() {strSQLVTOContainer, strBillQuery, strExQuery, strPayrollQuery}
                ' Batches run in a fixed order: time approvals, time unapprovals, expense
                ' approvals, then expense unapprovals. AndAlso skips empty strings, so a batch
                ' with no rows is never sent and never marks a failure. Each batch runs on its
                ' own, so earlier batches stay applied if a later one fails.
                If Not String.IsNullOrEmpty(strBatch) AndAlso gf_ExecuteQuery(Session("cnGlobal"), strBatch) = -1 Then lbFailed = True
            Next
        Catch ex As Exception
        End Try
        ' This sits after the Try block, so the current page of the grid is reloaded from the
        ' database even when an exception was swallowed. An exception before the batches run
        ' leaves lbFailed False, so no alert is shown in that case.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
        ' The script is registered under the key "ApproveError", so at most one alert is added to
        ' the response.
        If lbFailed Then ClientScript.RegisterStartupScript(Me.GetType(), "ApproveError", "alert('Some approvals could not be saved.');", True)
    End Sub
End Class
