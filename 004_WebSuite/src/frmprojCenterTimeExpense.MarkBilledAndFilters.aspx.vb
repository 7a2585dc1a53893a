' Provides the page's column chooser, linked-file icons, filter and print link handlers, and the
' Mark Billed / Mark Unbilled actions for its time and expense review grid, grdReviewer. Each grid
' row is matched to a row of f_DT by position, and cells are read by fixed column indexes, so the
' grid's column layout and the table's row order must stay in step with this code. The billing
' action walks the checked rows and builds one UPDATE statement per entry type and direction. It
' runs those statements and then rebuilds the grid through fp_PopulateTEReviewerGrid.
#Region " Imports "

Imports System.Data
Imports System.Configuration
Imports System.Data.OleDb
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing

#End Region

Partial Public Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Action codes used by this page; Billed and UnBilled are the members this file passes, and
    ''' they pick the direction for fp_MarkTEEL_BilledOrUnBilled.
    ''' </summary>
    Private Enum ApprovalTypes
        ''' <summary>
        ''' Approvals for submit
        ''' </summary>
        ''' <remarks></remarks>
        SUBMIT = 1
        ''' <summary>
        ''' Approvals for approval
        ''' </summary>
        ''' <remarks></remarks>
        APPROVE = 2

        ''' <summary>
        ''' Approvals for Forward
        ''' </summary>
        ''' <remarks></remarks>
        FORWARD = 3

        ''' <summary>
        ''' Approvals for Reject
        ''' </summary>
        ''' <remarks></remarks>
        REJECT = 4

        ''' <summary>
        ''' Approvals for unsubmit
        ''' </summary>
        ''' <remarks></remarks>
        UNSUBMIT = 0


        ''' <summary>
        ''' Approvals for unapprove
        ''' </summary>
        ''' <remarks></remarks>
        UNAPPROVE = 5

        ''' <summary>
        ''' Mark as billed
        ''' </summary>
        ''' <remarks></remarks>
        Billed = 8

        ''' <summary>
        ''' Mark as unbilled
        ''' </summary>
        ''' <remarks></remarks>
        UnBilled = 9

    End Enum


    ''' <summary>
    ''' Opens the column chooser for grdReviewer with pipe-delimited header texts, and passes the
    ''' headers of columns 15 and 16 as the default hidden set.
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()
        Dim lsGridColumns As String

        Dim lsDefaultHiddenIndices As String = ""
        lsDefaultHiddenIndices = grdReviewer.Columns(15).HeaderText & "|"
        lsDefaultHiddenIndices = lsDefaultHiddenIndices & grdReviewer.Columns(16).HeaderText & "|"

        lsGridColumns = ""
        lsGridColumns = grdReviewer.Columns(1).HeaderText & "|"
        lsGridColumns = lsGridColumns & grdReviewer.Columns(3).HeaderText & "|"
        lsGridColumns = lsGridColumns & grdReviewer.Columns(4).HeaderText & "|"
        lsGridColumns = lsGridColumns & grdReviewer.Columns(5).HeaderText & "|"
        lsGridColumns = lsGridColumns & grdReviewer.Columns(7).HeaderText & "|"
        lsGridColumns = lsGridColumns & grdReviewer.Columns(8).HeaderText & "|"
        lsGridColumns = lsGridColumns & grdReviewer.Columns(17).HeaderText & "|"
        ' When the session denies bill and cost rates, the headers of columns 7 and 8 are appended
        ' a second time; when only the view state hides cost rates, column 7's header alone is
        ' appended again. Every branch then makes the same chooser call with the resulting list.
        If Session("gi_TEShowBill_CostRatesPC") = False Then

            lsGridColumns = lsGridColumns & grdReviewer.Columns(7).HeaderText & "|"
            lsGridColumns = lsGridColumns & grdReviewer.Columns(8).HeaderText & "|"
            gp_OpenColumnChooser(grdReviewer, Session, Page, "Reviewer", lsGridColumns, lsDefaultHiddenIndices, 300)
        ElseIf ViewState("gi_TEHideCostRates") = True Then

            lsGridColumns = lsGridColumns & grdReviewer.Columns(7).HeaderText & "|"
            gp_OpenColumnChooser(grdReviewer, Session, Page, "Reviewer", lsGridColumns, lsDefaultHiddenIndices, 300)
        Else
            gp_OpenColumnChooser(grdReviewer, Session, Page, "Reviewer", lsGridColumns, lsDefaultHiddenIndices, 300)
        End If
    End Sub


    ''' <summary>
    ''' Sets the linked file image, tooltip and attach link for each row of the grid
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub fp_Bind_LinkFileImage()
        Dim row As DataGridItem = Nothing
        Dim i As Integer = 0
        Dim imgLinkFiles As System.Web.UI.WebControls.Image
        Dim LinkID As String = ""
        Dim type As Integer
        Dim lstype As String = ""
        Dim lsLinkFileCount As Object
        Dim sSQLstring As String = ""

        ' Walks f_DT and the grid by the same index, so row i of the table must be the data for
        ' grid item i; the loop stops once the grid has fewer items than the table, for example on
        ' a paged grid.
        For i = 0 To f_DT.Rows.Count - 1
            If grdReviewer.Items.Count = i Then
                Exit For
            End If
            lstype = CType(grdReviewer.Items(i).FindControl("LBLType"), Label).Text.Trim
            Select Case lstype
                ' Time entries use link type 2 and Expense entries type 1. For any other label
                ' text, type and LinkID keep the values from the previous row.
                Case "Time"

                    type = 2
                    LinkID = f_DT.Rows(i)("ID").ToString
                    ' When the user may not see classification, cell 36 is emptied and shown
                    ' greyed and italic with a tooltip giving the reason.
                    If ViewState("gi_TEShowClassification") = False Then
                        grdReviewer.Items(i).Cells(36).ToolTip = "Your security setting prevents you from viewing classification"
                        grdReviewer.Items(i).Cells(36).Text = ""
                        grdReviewer.Items(i).Cells(36).ForeColor = Color.LightGray
                        grdReviewer.Items(i).Cells(36).Font.Italic = True
                    End If
                Case "Expense"

                    type = 1
                    LinkID = f_DT.Rows(i)("ID").ToString
                    If ViewState("gi_ELShowClassification") = False Then
                        grdReviewer.Items(i).Cells(36).ToolTip = "Your security setting prevents you from viewing classification"
                        grdReviewer.Items(i).Cells(36).Text = ""
                        grdReviewer.Items(i).Cells(36).ForeColor = Color.LightGray
                        grdReviewer.Items(i).Cells(36).Font.Italic = True
                    End If

            End Select

            imgLinkFiles = CType(grdReviewer.Items(i).FindControl("imgBtnAddLinkFile"), System.Web.UI.WebControls.Image)
            ' Appending an empty string turns a DBNull flag into text, so a missing value falls to
            ' the no-files branch; only "-1" counts as having linked files.
            Select Case (f_DT.Rows(i)("HasLinkedFiles") & "")
                Case "-1"
                    If Not imgLinkFiles Is Nothing Then

                        ' Counts the linked files for this record and entry type so the tooltip
                        ' can show the number, for example "Has (3) Linked File(s)".
                        lsLinkFileCount = gf_ExecuteQueryScalar("SELECT COUNT(LinkedFileID) FROM LinkedFiles where LinkedRecordID='" & Replace(LinkID, "'", "''") & "' and EntryType=" & type & ";", Session("cnGlobal"))
                        imgLinkFiles.ImageUrl = "~/images/Buttons/LinkFiles.png"
                        imgLinkFiles.ToolTip = "Has (" & lsLinkFileCount & ") Linked File(s)"
                        ' Double-clicking opens the attach window for this record ID and type and
                        ' keeps the click from posting back.
                        imgLinkFiles.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & LinkID & "&Type=" & type & "','','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Nwnd.focus(); return false;")
                    End If
                Case Else

                    ' Rows without linked files get the add-file icon. The double-click attach
                    ' handler is added only when the row has a TeEl_ID textbox whose text passes
                    ' the check below.
                    If Not imgLinkFiles Is Nothing Then
                        imgLinkFiles.ImageUrl = "~/images/Buttons/LinkFilesAdd.png"
                        imgLinkFiles.ToolTip = "Double click to attach a file"
                        If Not CType(grdReviewer.Items(i).FindControl("TeEl_ID"), TextBox) Is Nothing Then
                            If CType(grdReviewer.Items(i).FindControl("TeEl_ID"), TextBox).Text <> "00000000-0000-0000-0000-000000000000" Then
                                imgLinkFiles.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & LinkID & "&Type=" & type & "','','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Nwnd.focus(); return false;")
                            End If
                        End If
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Refills the From and To lists first, so the enable and disable styling applied next matches
    ''' the new contents.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged
        'To Fill From and To Combo Based on the filters selection
        fp_FillFromToCombos()

        'To set appearence for combo boxes when it enable or disbale
        fp_setListAttributes()
    End Sub

    ''' <summary>
    ''' Clears ReturnURL before opening the employee filter window, which targets the txtFrom field.
    ''' </summary>
    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFilterEmpVen.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "txtFrom")
    End Sub

    ''' <summary>
    ''' Same as the employee filter, but for projects.
    ''' </summary>
    Protected Sub lnkFilterProj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFilterProj.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Page, "txtFrom")
    End Sub

    Private Sub lnkPrintRV1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintRV1.Click
        ' The report path is relative, and the report is produced by fp_PrintReport.
        fp_PrintReport("TimeExpense\Time & Expense details.rpt")
    End Sub


    Private Sub lnkPrintRV2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrintRV2.Click

        fp_PrintReport("TimeExpense\Approved TimeExpense.rpt")

    End Sub

    ''' <summary>
    ''' Marks the checked rows as billed.
    ''' </summary>
    Private Sub LnkBtnMarkBilled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnMarkBilled.Click
        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.Billed)
    End Sub
    ''' <summary>
    ''' Marks the checked rows as unbilled.
    ''' </summary>
    Private Sub LnkBtnMarkUnBilled_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnMarkUnBilled.Click

        fp_MarkTEEL_BilledOrUnBilled(ApprovalTypes.UnBilled)
    End Sub

    ''' <summary>
    ''' Scans the checked grid rows, skipping those that are closed, unapproved or outside the
    ''' user's rights, and builds one UPDATE each for Time billed, Time unbilled, Expense billed and
    ''' Expense unbilled.
    ''' </summary>
    Private Sub fp_MarkTEEL_BilledOrUnBilled(ByVal pSetBilledFlag As ApprovalTypes)

        'True if an entry falls on or before the closing date
        Dim lbReviewer As Boolean
        Dim ApprovalID As Integer
        ' Set when a row is skipped for lack of rights or for being unapproved; either flag
        ' triggers the skipped-entries alert.
        Dim lsSkippedUnbilledTE As Boolean
        Dim lsSkippedUnbilledEL As Boolean
        Dim lsSQLString_Time As String
        Dim lsSQLString_Expense As String
        Dim lsSQLString_end_Time As String
        Dim lsSQLString_end_Expense As String
        Dim lsEntryType As String
        Dim lochkSelect As CheckBox

        Dim lsApproval_desc As ApprovalTypes

        Try
            lsEntryType = String.Empty
            lsSQLString_Time = String.Empty
            lsSQLString_Expense = String.Empty
            lsSQLString_end_Time = String.Empty
            lsSQLString_end_Expense = String.Empty

            lsApproval_desc = pSetBilledFlag

            For ApprovalID = 0 To grdReviewer.Items.Count - 1

                'Get the checkbox selected
                lochkSelect = CType(grdReviewer.Items(ApprovalID).FindControl("chkSelected"), CheckBox)

                ' A row without the select checkbox ends the scan, so no later rows are
                ' considered.
                If Not lochkSelect Is Nothing Then
                    'Continue only if checkbox is checked
                    If lochkSelect.Checked = False Then
                        Continue For
                    End If
                Else
                    Exit For
                End If

                'Validate if period closing date
                If Not IsNothing(Session("gs_ClosingDate")) Then

                    ' Cell 1 holds the entry date. Entries dated on or before the session closing
                    ' date are skipped and flagged; for example, with a closing date of 31 March,
                    ' a 31 March entry is skipped.
                    If CDate(grdReviewer.Items(ApprovalID).Cells(1).Text.Trim) <= Session("gs_ClosingDate") Then
                        lbReviewer = True
                        Continue For
                    End If
                End If

                'Get Entry type
                lsEntryType = CType(grdReviewer.Items(ApprovalID).FindControl("LBLType"), Label).Text.Trim


                'Check if login person has rights to unbill this type of data
                If lsApproval_desc = ApprovalTypes.UnBilled Then
                    If lsEntryType = "Time" Then
                        If Session("gi_TEAllowBilledEditPC") = False Then
                            'True indicates that records are skipped due to rights...
                            lsSkippedUnbilledTE = True
                            Exit For
                        End If
                    ElseIf Session("gi_ELAllowBilledEditPC") = False Then
                        lsSkippedUnbilledEL = True
                        Exit For
                    End If

                End If

                'Build the queries for TE and EL
                Select Case lsEntryType

                    Case "Time"
                        Select Case pSetBilledFlag
                            Case ApprovalTypes.Billed
                                'CHECK IF ENTRY IS APPROVED OR NOT(PERIOD STATUS = 0(UNApproved),1(SUBMITTED),2(APPROVED))

                                If CType(grdReviewer.Items(ApprovalID).FindControl("HdnApprovalSatusValue"), HiddenField).Value = "0" Then
                                    lsSkippedUnbilledTE = True
                                    Continue For
                                Else
                                    ' Cell 15 holds the current bill status, so rows already at
                                    ' 'P' add no statement. Cell 16 is passed to
                                    ' ff_getSelectedTEID, which supplies the ID list for the IN
                                    ' clause. Each qualifying row reassigns the statement, so the
                                    ' text run is the one built at the last qualifying row.
                                    If Not grdReviewer.Items(ApprovalID).Cells(15).Text.Trim = "P" Then
                                        lsSQLString_Time = "UPDATE TimeEntry SET TEBillStatus = 'P' WHERE TEID IN ( " + ff_getSelectedTEID(grdReviewer.Items(ApprovalID).Cells(16).Text, "Time", ApprovalTypes.Billed) + " )"
                                    End If
                                End If

                                Exit Select


                            Case ApprovalTypes.UnBilled
                                ' Unbilling applies only when cell 9 is blank once
                                ' non-breaking-space markup is removed, and only when the status
                                ' is not already 'N'.
                                If grdReviewer.Items(ApprovalID).Cells(9).Text.Replace("&nbsp;", "") = "" Then
                                    If Not grdReviewer.Items(ApprovalID).Cells(15).Text.Trim = "N" Then

                                        lsSQLString_end_Time = "UPDATE TimeEntry SET TEBillStatus  = 'N' WHERE TEID IN ( " + ff_getSelectedTEID(grdReviewer.Items(ApprovalID).Cells(16).Text, "Time", ApprovalTypes.UnBilled) + " )"
                                    End If

                                End If
                                Exit Select
                        End Select

                    Case "Expense"

                        Select Case pSetBilledFlag
                            Case ApprovalTypes.Billed
                                'CHECK IF ENTRY IS APPROVED OR NOT
                                If CType(grdReviewer.Items(ApprovalID).FindControl("HdnApprovalSatusValue"), HiddenField).Value = "0" Then
                                    lsSkippedUnbilledEL = True
                                    Continue For
                                Else
                                    If Not grdReviewer.Items(ApprovalID).Cells(15).Text.Trim = "P" Then
                                        lsSQLString_Expense = "UPDATE ExpenseLog SET ELBilled = 'P' WHERE ELID in ( " + ff_getSelectedTEID(grdReviewer.Items(ApprovalID).Cells(16).Text, "Expense", ApprovalTypes.Billed) + " )"
                                    End If
                                End If
                            Case ApprovalTypes.UnBilled

                                ' Same cell 9 and status 'N' gates as the Time unbill branch, but
                                ' it targets ExpenseLog.
                                If grdReviewer.Items(ApprovalID).Cells(9).Text.Replace("&nbsp;", "") = "" Then

                                    If Not grdReviewer.Items(ApprovalID).Cells(15).Text.Trim = "N" Then

                                        lsSQLString_end_Expense = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE ELID in ( " + ff_getSelectedTEID(grdReviewer.Items(ApprovalID).Cells(16).Text, "Expense", ApprovalTypes.UnBilled) + " )"
                                    End If
                                End If

                        End Select

                End Select

            Next

            ' Cuts each statement at its last comma and re-closes the bracket. For example, if the
            ' ID list ends in a comma, "IN ( 'a','b', )" becomes "IN ( 'a','b' )".
            If Not String.IsNullOrEmpty(lsSQLString_Time) Then
                lsSQLString_Time = Mid(lsSQLString_Time, 1, lsSQLString_Time.LastIndexOf(",")) & " )"
            End If

            If Not String.IsNullOrEmpty(lsSQLString_end_Time) Then
                lsSQLString_end_Time = Mid(lsSQLString_end_Time, 1, lsSQLString_end_Time.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(lsSQLString_Expense) Then
                lsSQLString_Expense = Mid(lsSQLString_Expense, 1, lsSQLString_Expense.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(lsSQLString_end_Expense) Then
                lsSQLString_end_Expense = Mid(lsSQLString_end_Expense, 1, lsSQLString_end_Expense.LastIndexOf(",")) & " )"
            End If

            'Execute query to mark TE Billed.
            If Not String.IsNullOrEmpty(lsSQLString_Time) Then
                ' Statements run in a fixed order: Time billed, Time unbilled, Expense billed,
                ' then Expense unbilled. An empty string means nothing was built for that case.
                gf_ExecuteQuery(Session("cnGlobal"), lsSQLString_Time)

            End If

            'Execute query to mark TE UnBilled.
            If Not String.IsNullOrEmpty(lsSQLString_end_Time) Then
                gf_ExecuteQuery(Session("cnGlobal"), lsSQLString_end_Time)
            End If

            'Execute query to mark EL Billed.
            If Not String.IsNullOrEmpty(lsSQLString_Expense) Then
                gf_ExecuteQuery(Session("cnGlobal"), lsSQLString_Expense)
            End If

            'Execute query to mark EL UnBilled.
            If Not String.IsNullOrEmpty(lsSQLString_end_Expense) Then
                gf_ExecuteQuery(Session("cnGlobal"), lsSQLString_end_Expense)

            End If

            'Display Messages for skipped reviewer
            If lsSkippedUnbilledTE Or lsSkippedUnbilledEL Or lbReviewer Then
                Alert.Show("Some entries were skipped,due to your settings\nor they were found unapproved.", "alert")
            End If

        Catch ex As Exception
        End Try
        ' Runs after the Try block, whatever happened inside it, and rebuilds the grid on its
        ' current page so the new bill statuses are shown.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)
    End Sub

End Class
