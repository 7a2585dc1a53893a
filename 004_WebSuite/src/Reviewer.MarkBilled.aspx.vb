' Handles the reviewer grid's column chooser, its linked-file icons and the marking of selected
' time and expense rows as billed or unbilled. Grid rows are matched to f_DT rows by position, and
' cells are read by fixed index: cell 1 holds the date, cell 15 is compared with the P and N flags
' the updates write, cell 16 feeds ff_getSelectedTEID and cell 36 is the classification cell.
' Moving grid columns therefore changes what every method here reads. Both mark links go through
' fp_MarkTEEL_BilledOrUnBilled. It walks the checked rows and skips those blocked by the closing
' date, by unapproved status or by missing rights. It then runs at most four UPDATE statements and
' reloads the grid.
#Region " Imports "

Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.IO

#End Region

Partial Public Class Reviewer
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

#Region " Class Memebers "

    '*******************************************************************************
    '
    ' Page            :     TimeEntry/Reviewer
    '
    '*******************************************************************************

    Private Enum ApprovalTypes
        SUBMIT = 1
        APPROVE = 2
        FORWARD = 3
        REJECT = 4
        UNSUBMIT = 0
        UNAPPROVE = 5
        ''' <summary>
        ''' Only Billed and UnBilled are used here, passed as the flag to
        ''' fp_MarkTEEL_BilledOrUnBilled and ff_getSelectedTEID.
        ''' </summary>
        Billed = 8
        UnBilled = 9
    End Enum

#End Region

#Region " fp_ShowMoreGridColumns "
    ''' <summary>
    ''' Builds pipe-delimited lists of header texts for gp_OpenColumnChooser under the key
    ''' "Reviewer". The headers of columns 15 and 16 form the default-hidden list. The lists carry
    ''' whatever header text the columns hold at call time, including custom labels set by
    ''' fp_SetCustomLabelsViewBy.
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()
        Dim lsGridColumns As String
        Dim lsDefaultHidden As String = ""

        lsDefaultHidden = grdReviewer.Columns(15).HeaderText + "|"
        lsDefaultHidden &= grdReviewer.Columns(16).HeaderText + "|"

        lsGridColumns = ""
        lsGridColumns = grdReviewer.Columns(1).HeaderText + "|"
        lsGridColumns = lsGridColumns + grdReviewer.Columns(3).HeaderText + "|"
        lsGridColumns = lsGridColumns + grdReviewer.Columns(4).HeaderText + "|"
        lsGridColumns = lsGridColumns + grdReviewer.Columns(5).HeaderText + "|"
        lsGridColumns = lsGridColumns + grdReviewer.Columns(7).HeaderText + "|"
        lsGridColumns = lsGridColumns + grdReviewer.Columns(8).HeaderText + "|"
        ' The base list has seven headers, each closed by a pipe.
        lsGridColumns = lsGridColumns + grdReviewer.Columns(17).HeaderText + "|"

        '' shows columns based on the security Badges
        '' Conditions:shows all fields when user has both security in place
        If Session("gi_TEShowBill_CostRates") = False Then
            ' When bill and cost rates are not shown, headers 7 and 8 are appended a second time,
            ' so each appears twice in the list. When cost rates are hidden, only header 7 is
            ' repeated. Apart from the list, all three branches make the same call.
            lsGridColumns = lsGridColumns + grdReviewer.Columns(7).HeaderText + "|"
            lsGridColumns = lsGridColumns + grdReviewer.Columns(8).HeaderText + "|"
            gp_OpenColumnChooser(grdReviewer, Session, Me.Page, "Reviewer", lsGridColumns, lsDefaultHidden, 300)
        ElseIf ViewState("gi_TEHideCostRates") = True Then
            lsGridColumns = lsGridColumns + grdReviewer.Columns(7).HeaderText + "|"
            gp_OpenColumnChooser(grdReviewer, Session, Me.Page, "Reviewer", lsGridColumns, lsDefaultHidden, 300)
        Else
            gp_OpenColumnChooser(grdReviewer, Session, Me.Page, "Reviewer", lsGridColumns, lsDefaultHidden, 300)
        End If
    End Sub
#End Region

#Region " Shows Image for TimeEntry with Linked Files "

    Public Sub fp_Bind_LinkFileImage()

        Dim lrow As Integer = 0
        Dim lrowItem As DataGridItem = Nothing
        Dim lEntType As Integer
        Dim lsLinkedRecID As String
        Dim limage As System.Web.UI.WebControls.Image
        Dim lsType As String = ""
        Dim lsEType As String = ""
        Dim lsCount As Object
        lsLinkedRecID = ""
        For lrow = 0 To f_DT.Rows.Count - 1
            ' Table and grid rows are matched by index, so the loop stops at the grid's last item
            ' when the table has more rows.
            If grdReviewer.Items.Count = lrow Then Exit For
            lsType = CType(grdReviewer.Items(lrow).FindControl("LBLType"), Label).Text.Trim
            ' Only "Time" (entry type 2) and "Expense" (type 1) set the type and record ID. Any
            ' other label keeps the previous row's values, which before the first match are 0 and
            ' an empty string.
            Select Case lsType
                Case "Time"
                    lEntType = 2
                    lsLinkedRecID = f_DT.Rows(lrow).Item("ID").ToString()
                    ' Without the classification right for the row's kind, cell 36 is blanked,
                    ' greyed and italicised, and a tooltip explains why.
                    If ViewState("gi_TEShowClassification") = False Then
                        grdReviewer.Items(lrow).Cells(36).ToolTip = "Your security setting prevents you from viewing classification"
                        grdReviewer.Items(lrow).Cells(36).Text = ""
                        grdReviewer.Items(lrow).Cells(36).ForeColor = Drawing.Color.LightGray
                        grdReviewer.Items(lrow).Cells(36).Font.Italic = True
                    End If
                Case "Expense"
                    lEntType = 1
                    lsLinkedRecID = f_DT.Rows(lrow).Item("ID").ToString()
                    If ViewState("gi_ELShowClassification") = False Then
                        grdReviewer.Items(lrow).Cells(36).ToolTip = "Your security setting prevents you from viewing classification"
                        grdReviewer.Items(lrow).Cells(36).Text = ""
                        grdReviewer.Items(lrow).Cells(36).ForeColor = Drawing.Color.LightGray
                        grdReviewer.Items(lrow).Cells(36).Font.Italic = True
                    End If
            End Select

            limage = CType(grdReviewer.Items(lrow).FindControl("imgBtnAddLinkFile"), System.Web.UI.WebControls.Image)

            ' Appending "" turns DBNull into an empty string, so only the exact text "-1" takes
            ' the has-files branch, and every other value gets the add icon.
            Select Case f_DT.Rows(lrow).Item("HasLinkedFiles") & ""
                Case "-1"   ''Do not need to add link
                    If limage IsNot Nothing Then
                        ' Runs one scalar query per row that has files, doubling single quotes in
                        ' the ID. The result goes into the tooltip as returned, e.g. "Has (3)
                        ' Linked File(s)".
                        lsCount = gf_ExecuteQueryScalar("SELECT COUNT(LinkedFileID) FROM LinkedFiles where LinkedRecordID='" & lsLinkedRecID.Replace("'", "''") & "' and EntryType=" & lEntType & ";" _
                                                        , CType(Session("cnGlobal"), OleDbConnection))
                        limage.ImageUrl = "~/images/Buttons/LinkFiles.png"
                        limage.ToolTip = "Has (" & lsCount & ") Linked File(s)"
                        ' Double-clicking opens FileAttach.aspx in a 630 by 430 popup, with the
                        ' record ID and entry type in the query string.
                        limage.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & lsLinkedRecID & "&Type=" & lEntType & "','','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Nwnd.focus(); return false;")
                    End If
                Case Else
                    If limage IsNot Nothing Then
                        limage.ImageUrl = "~/images/Buttons/LinkFilesAdd.png"
                        limage.ToolTip = "Double click to attach a file"
                        ' The add action is wired only when the row has a TeEl_ID text box whose
                        ' text differs from the zero GUID literal. Otherwise the add icon shows
                        ' but double-clicking does nothing.
                        If CType(grdReviewer.Items(lrow).FindControl("TeEl_ID"), System.Web.UI.WebControls.TextBox) IsNot Nothing Then
                            If CType(grdReviewer.Items(lrow).FindControl("TeEl_ID"), System.Web.UI.WebControls.TextBox).Text <> "00000000-0000-0000-0000-000000000000" Then
                                limage.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & lsLinkedRecID & "&Type=" & lEntType & "','','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Nwnd.focus(); return false;")
                            End If
                        End If
                    End If
            End Select
        Next
    End Sub
#End Region

#Region " EVENTS "

    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        '' the following method fills the from and to comboboxes.
        fp_FillFromToCombos()
        fp_setListAttributes()
    End Sub

    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkFilterEmpVen.Click
        ' Both filter links clear ReturnURL before opening the filter window in Employee or
        ' Project mode, passing txtFrom as the target field name.
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtFrom")

    End Sub

    Protected Sub lnkFilterProj_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkFilterProj.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Me.Page, "txtFrom")
    End Sub

    Private Sub lnkPrintRV1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintRV1.Click
        fp_PrintReport("TimeExpense\Time & Expense details.rpt")

    End Sub

    Private Sub lnkPrintRV2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintRV2.Click
        fp_PrintReport("TimeExpense\Approved TimeExpense.rpt")
    End Sub

    ''' <summary>
    ''' Both mark links share one routine and differ only in the flag passed.
    ''' </summary>
    Private Sub LnkBtnMarkBilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkBtnMarkBilled.Click
        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.Billed)
    End Sub

    Private Sub LnkBtnMarkUnBilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkBtnMarkUnBilled.Click
        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.UnBilled)
    End Sub
#End Region

#Region " Bill / UnBill TimeExpense "
    ''' <summary>
    ''' Builds UPDATE statements from the checked grid rows and then runs them. Each skipped row
    ''' sets one of three flags, which together decide whether the closing alert is shown. Every
    ''' error inside the Try is swallowed.
    ''' </summary>
    Private Sub fp_MarkTEEL_BilledOrUnBilled(ByVal pSetBilledFlag As ApprovalTypes)
        Dim lsTimeEntrySql As String
        Dim lsExpLogSql As String

        Dim lsApprovedExpLogSql As String
        Dim lsApprovedTimeEntrySql As String

        Dim lsEntryType As String
        Dim llCnt As Integer
        Dim DeniedTime As Boolean
        Dim DeniedExpense As Boolean
        Dim ShowClosingMsg As Boolean
        Try
            lsEntryType = String.Empty
            lsTimeEntrySql = String.Empty
            lsExpLogSql = String.Empty
            lsApprovedTimeEntrySql = String.Empty
            lsApprovedExpLogSql = String.Empty
            Dim LblApprovalStatusValue As String = String.Empty
            Dim lpApproveType As ApprovalTypes = pSetBilledFlag
            For llCnt = 0 To grdReviewer.Items.Count - 1
                Dim lChkApproveRow As CheckBox = DirectCast(grdReviewer.Items(llCnt).FindControl("chkSelected"), CheckBox)

                If lChkApproveRow IsNot Nothing Then
                    If lChkApproveRow.Checked = False Then
                        Continue For
                    End If
                Else
                    ' A row without the chkSelected check box ends the whole loop, not just that
                    ' row, so later rows are never examined.
                    Exit For
                End If
                '' allows reviewer to approve on the same date
                If Not IsNothing(Session("gs_ClosingDate")) AndAlso CDate(grdReviewer.Items(llCnt).Cells(1).Text.Trim()) <= (Session("gs_ClosingDate")) Then
                    ShowClosingMsg = True
                    Continue For
                End If
                lsEntryType = DirectCast(grdReviewer.Items(llCnt).FindControl("LBLType"), Label).Text.Trim()
                ' Unbilling needs the billed-edit right for the row's kind, and any label other
                ' than "Time" is checked against the expense right. A denial ends the loop, so
                ' later selected rows are not processed, but statements built from earlier rows
                ' still run.
                If lpApproveType = ApprovalTypes.UnBilled Then
                    If lsEntryType = "Time" Then
                        If Session("gi_TEAllowBilledEdit") = False Then
                            DeniedTime = True
                            Exit For
                        End If
                    ElseIf Session("gi_ELAllowBilledEdit") = False Then
                        DeniedExpense = True
                        Exit For
                    End If
                End If

                Select Case lsEntryType
                    Case "Time"
                        Select Case pSetBilledFlag
                            Case ApprovalTypes.Billed
                                ' The approval status comes from the row's hidden field. A value
                                ' of "0" cannot be billed, so the row is flagged and skipped.
                                LblApprovalStatusValue = DirectCast(grdReviewer.Items(llCnt).FindControl("HdnApprovalSatusValue"), HiddenField).Value

                                If LblApprovalStatusValue = "0" Then ''Unapproved
                                    DeniedTime = True
                                    Continue For
                                Else
                                    If grdReviewer.Items(llCnt).Cells(15).Text.Trim() <> "P" Then
                                        ' Each matching row reassigns the whole statement rather
                                        ' than appending to it, so only the text built for the
                                        ' last matching row survives. The IN list is whatever
                                        ' ff_getSelectedTEID returns for cell 16, the entry kind
                                        ' and the flag. Rows already showing P are left out.
                                        lsApprovedTimeEntrySql = "UPDATE TimeEntry SET TEBillStatus = 'P' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(llCnt).Cells(16).Text, "Time", ApprovalTypes.Billed) & " )"
                                    End If
                                End If
                            Case ApprovalTypes.UnBilled
                                ' A row is unbilled only when cell 9 is empty once "&nbsp;" is
                                ' removed and cell 15 is not already N.
                                If grdReviewer.Items(llCnt).Cells(9).Text.Replace("&nbsp;", "") = "" AndAlso grdReviewer.Items(llCnt).Cells(15).Text.Trim <> "N" Then
                                    lsTimeEntrySql = "UPDATE TimeEntry SET TEBillStatus  = 'N' WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(llCnt).Cells(16).Text, "Time", ApprovalTypes.UnBilled) & " )"
                                End If
                        End Select
                    Case "Expense"
                        Select Case pSetBilledFlag
                            Case ApprovalTypes.Billed
                                LblApprovalStatusValue = DirectCast(grdReviewer.Items(llCnt).FindControl("HdnApprovalSatusValue"), HiddenField).Value
                                If LblApprovalStatusValue = "0" Then
                                    '' this is a unapproved
                                    DeniedExpense = True
                                    Continue For
                                Else
                                    If grdReviewer.Items(llCnt).Cells(15).Text.Trim <> "P" Then
                                        ' Follows the same pattern as time rows, against
                                        ' ExpenseLog.ELBilled keyed by ELID.
                                        lsApprovedExpLogSql = "UPDATE ExpenseLog SET ELBilled = 'P' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(llCnt).Cells(16).Text, "Expense", ApprovalTypes.Billed) & " )"
                                    End If
                                End If
                            Case ApprovalTypes.UnBilled
                                If grdReviewer.Items(llCnt).Cells(9).Text.Replace("&nbsp;", "") = "" AndAlso grdReviewer.Items(llCnt).Cells(15).Text.Trim <> "N" Then
                                    lsExpLogSql = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(llCnt).Cells(16).Text, "Expense", ApprovalTypes.UnBilled) & " )"
                                End If
                        End Select
                End Select
            Next

            If Not String.IsNullOrEmpty(lsTimeEntrySql) Then
                ' Mid keeps the characters before the last comma, and " )" closes the list again,
                ' so the IN list is expected to end with a comma. For example, "IN ( 'a','b', )"
                ' becomes "IN ( 'a','b' )". If there is no comma, LastIndexOf gives -1 and Mid
                ' rejects the negative length, so the exception skips all four updates.
                lsTimeEntrySql = Mid(lsTimeEntrySql, 1, lsTimeEntrySql.LastIndexOf(",")) + " )"
            End If
            If Not String.IsNullOrEmpty(lsExpLogSql) Then
                lsExpLogSql = Mid(lsExpLogSql, 1, lsExpLogSql.LastIndexOf(",")) + " )"
            End If
            If Not String.IsNullOrEmpty(lsApprovedExpLogSql) Then
                lsApprovedExpLogSql = Mid(lsApprovedExpLogSql, 1, lsApprovedExpLogSql.LastIndexOf(",")) + " )"
            End If
            If Not String.IsNullOrEmpty(lsApprovedTimeEntrySql) Then
                lsApprovedTimeEntrySql = Mid(lsApprovedTimeEntrySql, 1, lsApprovedTimeEntrySql.LastIndexOf(",")) + " )"
            End If

            ' The statements run in this order: time unbill, expense unbill, expense bill, time
            ' bill, each only if it was built. They are separate calls with no transaction opened
            ' here, so a later failure leaves earlier updates applied.
            If Not String.IsNullOrEmpty(lsTimeEntrySql) Then
                gf_ExecuteQuery(Session("cnGlobal"), lsTimeEntrySql)
            End If
            If Not String.IsNullOrEmpty(lsExpLogSql) Then
                gf_ExecuteQuery(Session("cnGlobal"), lsExpLogSql)
            End If
            If Not String.IsNullOrEmpty(lsApprovedExpLogSql) Then
                gf_ExecuteQuery(Session("cnGlobal"), lsApprovedExpLogSql)
            End If
            If Not String.IsNullOrEmpty(lsApprovedTimeEntrySql) Then
                gf_ExecuteQuery(Session("cnGlobal"), lsApprovedTimeEntrySql)
            End If

            ' One message covers all three skip reasons: time denial, expense denial and closing
            ' date.
            If DeniedTime Or DeniedExpense Or ShowClosingMsg Then
                Alert.Show("Some entries were skipped,due to your settings\nor they were found unapproved.", "alert")
            End If
        Catch ex As Exception

        End Try
        ' This call sits outside the Try, so the grid reloads on its current page even after a
        ' failure that the empty Catch hid.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub
#End Region

End Class
