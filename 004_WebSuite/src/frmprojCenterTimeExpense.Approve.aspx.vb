' Approves or unapproves time and expense entries in the reviewer grid. Each row's checkbox
' becomes an SQL UPDATE plus a workflow record. fp_ApproveTEEL walks the grdReviewer rows, reading
' the row owner from cell 2, the entry key from cell 16 and the entry kind from the LBLType label.
' Session flags decide whether the current user may act on each row. It then trims and runs up to
' four UPDATE statements on the session connection and repopulates the grid at its current page.
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.Services

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

#Region "Functions/Subs"
    ''' <summary>
    ''' Reads every grid row's checkbox state, builds the matching UPDATE text per entry kind and
    ''' direction, writes a workflow entry once per row, then executes the statements and refreshes
    ''' the grid.
    ''' </summary>
    Private Sub fp_ApproveTEEL()
        Try
            ' Set per row from the checkbox: checked means APPROVE, unchecked means UNAPPROVE.
            Dim lenApprovalType As ApprovalTypes
            Dim lhdnApprovalSatus As HiddenField

            ' The four statement strings start empty, so any case that no row reaches stays empty
            ' when the execute calls run.
            Dim lsType As String = String.Empty
            Dim lsTime As String = String.Empty
            Dim lsExp As String = String.Empty
            Dim lsUnApprove As String = String.Empty
            Dim lsCreditCardUnApprove As String = String.Empty

            Dim li_cnt As Integer

            For li_cnt = 0 To grdReviewer.Items.Count - 1
                ' When approving one's own time is not allowed, rows whose owner in cell 2 matches
                ' the session user ignoring case are skipped entirely, with no UPDATE and no
                ' workflow entry.
                If (Session("gi_TEAllowApproveOwnTimePC") = False) _
                        And grdReviewer.Items(li_cnt).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper Then
                    Continue For
                End If
                Dim lChkBox = DirectCast(grdReviewer.Items(li_cnt).FindControl("chkApproved"), CheckBox)
                ' The first row that has no chkApproved control ends the loop, so no row after it
                ' is processed.
                If lChkBox IsNot Nothing Then


                    If lChkBox.Checked Then
                        lenApprovalType = ApprovalTypes.APPROVE
                    Else
                        lenApprovalType = ApprovalTypes.UNAPPROVE
                    End If
                Else
                    Exit For
                End If
                ' The hidden field marks a row whose workflow entry has already been written, so
                ' later submits of the same grid state do not write it again.
                lhdnApprovalSatus = DirectCast(grdReviewer.Items(li_cnt).FindControl("HdnApprovalSatus"), HiddenField)
                lsType = DirectCast(grdReviewer.Items(li_cnt).FindControl("LBLType"), Label).Text.Trim
                ' Only the exact trimmed texts "Expense" and "Time" are handled; any other type
                ' text leaves the row without action.
                Select Case lsType
                    Case "Expense"

                        ' When expense posting is allowed, every visible expense row may be
                        ' approved; otherwise the ElseIf only lets users act on their own expense
                        ' rows, and only when own expenses may be approved.
                        If Session("giELAllowPostPC") = True Then
                            Select Case lenApprovalType
                                Case ApprovalTypes.APPROVE
                                    ' Approving sets ApprovalStatus to 2, ELPosted to -1 and
                                    ' Approvedby to the session user, with single quotes doubled
                                    ' so the ID stays inside the SQL literal. The ELID list comes
                                    ' from ff_getSelectedTEID for cell 16.
                                    lsExp = "UPDATE ExpenseLog SET ApprovalStatus=2,ELPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE ELID in ( " _
                                             & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Expense", ApprovalTypes.APPROVE) & " )"

                                    Try
                                        ' The workflow call receives 7 on expense rows and 2 on
                                        ' approve; any exception is swallowed and leaves the
                                        ' hidden field unchanged, so the write is retried on the
                                        ' next submit.
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 7, 2, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Case ApprovalTypes.UNAPPROVE
                                    ' Unapproving resets status, posting flag and approver, but
                                    ' the ApprovalStatus=2 filter limits it to entries that are
                                    ' currently approved.
                                    lsCreditCardUnApprove = "UPDATE ExpenseLog SET ApprovalStatus=0,ELPosted=0, Approvedby='' WHERE ApprovalStatus=2 and ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Expense", ApprovalTypes.UNAPPROVE) & " )"
                                    Try
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            ' On expense unapprove the workflow call receives 5
                                            ' where approve passes 2.
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 7, 5, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception

                                    End Try

                            End Select

                        ElseIf Session("gi_ELAllowApproveOwnTime") = True And grdReviewer.Items(li_cnt).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper Then

                            ' Own-expense branch; it builds the same statements as the posting
                            ' branch above.
                            Select Case lenApprovalType
                                Case ApprovalTypes.APPROVE
                                    lsExp = "UPDATE ExpenseLog SET ApprovalStatus=2,ELPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE ELID in ( " _
                                             & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Expense", ApprovalTypes.APPROVE) & " )"
                                    Try
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 7, 2, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception

                                    End Try


                                Case ApprovalTypes.UNAPPROVE
                                    lsCreditCardUnApprove = "UPDATE ExpenseLog SET ApprovalStatus=0,ELPosted=0, Approvedby='' WHERE ApprovalStatus=2 and ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Expense", ApprovalTypes.UNAPPROVE) & " )"
                                    Try
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 7, 2, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception

                                    End Try
                            End Select

                        End If

                    Case "Time"
                        ' Time rows use the same pattern against TimeEntry and TEID, gated by
                        ' giAllowToApproveTEs or, for the user's own rows,
                        ' gi_TEAllowApproveOwnTime.
                        If Session("giAllowToApproveTEs") = True Then

                            Select Case lenApprovalType
                                Case ApprovalTypes.APPROVE
                                    ' Sets ApprovalStatus=2, TEPosted=-1 and Approvedby to the
                                    ' quote-escaped session user for the TEIDs returned by
                                    ' ff_getSelectedTEID.
                                    lsTime = "UPDATE TimeEntry SET ApprovalStatus=2,TEPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE TEID IN ( " _
                                          & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Time", ApprovalTypes.APPROVE) & " )"

                                    Try
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            ' Time workflow entries receive 8 instead of the 7
                                            ' used for expenses, with 2 on approve.
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 8, 2, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If

                                    Catch ex As Exception

                                    End Try

                                Case ApprovalTypes.UNAPPROVE
                                    ' As with expenses, only entries whose ApprovalStatus is 2 are
                                    ' reset.
                                    lsUnApprove = "UPDATE TimeEntry SET ApprovalStatus=0,TEPosted=0, Approvedby='' WHERE ApprovalStatus=2 and TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Time", ApprovalTypes.UNAPPROVE) & " )"

                                    Try
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 8, 5, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception

                                    End Try

                            End Select

                        ElseIf Session("gi_TEAllowApproveOwnTime") = True And grdReviewer.Items(li_cnt).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper Then


                            ' Own-time branch; the statements and workflow codes match the branch
                            ' above.
                            Select Case lenApprovalType
                                Case ApprovalTypes.APPROVE
                                    lsTime = "UPDATE TimeEntry SET ApprovalStatus=2,TEPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' WHERE TEID IN ( " _
                                          & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Time", ApprovalTypes.APPROVE) & " )"
                                    Try
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 8, 2, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If

                                    Catch ex As Exception

                                    End Try

                                Case ApprovalTypes.UNAPPROVE
                                    lsUnApprove = "UPDATE TimeEntry SET ApprovalStatus=0,TEPosted=0, Approvedby='' WHERE ApprovalStatus=2 and TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(li_cnt).Cells(16).Text, "Time", ApprovalTypes.UNAPPROVE) & " )"

                                    Try
                                        If Not lhdnApprovalSatus.Value = "99" Then
                                            Call gf_WriteToWorkFlow(grdReviewer.Items(li_cnt).Cells(16).Text, 8, 5, Session("gs_UserID"), grdReviewer.Items(li_cnt).Cells(2).Text, "", "Billing and Payroll", Nothing, Nothing, "", -1)
                                            lhdnApprovalSatus.Value = "99"
                                        End If
                                    Catch ex As Exception

                                    End Try

                            End Select

                        End If
                End Select
            Next

            ' Mid is 1-based and LastIndexOf is 0-based, so Mid(s, 1, k) keeps everything before
            ' the last comma. For example "... TEID IN ( 12,13, )" becomes "... TEID IN ( 12,13
            ' )". This relies on the id list ending in a comma.
            If Not String.IsNullOrEmpty(lsTime) Then
                lsTime = Mid(lsTime, 1, lsTime.LastIndexOf(",")) & " )"
            End If

            ' Same trailing-comma trim for the time unapprove statement.
            If Not String.IsNullOrEmpty(lsUnApprove) Then
                lsUnApprove = Mid(lsUnApprove, 1, lsUnApprove.LastIndexOf(",")) & " )"
            End If

            ' Same trailing-comma trim for the expense approve statement.
            If Not String.IsNullOrEmpty(lsExp) Then
                lsExp = Mid(lsExp, 1, lsExp.LastIndexOf(",")) & " )"
            End If

            ' Same trailing-comma trim for the expense unapprove statement.
            If Not String.IsNullOrEmpty(lsCreditCardUnApprove) Then
                lsCreditCardUnApprove = Mid(lsCreditCardUnApprove, 1, lsCreditCardUnApprove.LastIndexOf(",")) & " )"
            End If

            ' Statements run in this fixed order on the connection held in Session("cnGlobal"):
            ' time approve, time unapprove, expense approve, expense unapprove. An exception in
            ' one skips the rest, because the outer Catch swallows it.
            gf_ExecuteQuery(Session("cnGlobal"), lsTime)
            gf_ExecuteQuery(Session("cnGlobal"), lsUnApprove)
            gf_ExecuteQuery(Session("cnGlobal"), lsExp)
            gf_ExecuteQuery(Session("cnGlobal"), lsCreditCardUnApprove)

        Catch ex As Exception

        End Try


        ' Runs outside the Try, so the grid is reloaded at its current page even when building or
        ' executing the statements failed.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)

    End Sub
#End Region
End Class
