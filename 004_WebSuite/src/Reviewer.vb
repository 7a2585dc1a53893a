' Builds a review page around the grdReviewer DataGrid of time and expense rows. The ItemDataBound
' handler attaches client-side select-all and approval scripts, formats rates and amounts, and
' colors each row by its billing status. As each row binds, it adds that row's values to totals
' kept in page fields, and the footer shows those totals. Because ASP.NET creates a new page
' instance per request, the totals start at zero on every bind and are complete once the footer
' binds after all item rows. Paging and sorting query again through gf_GetDataTable using SQL text
' kept in ViewState; a sort saves an ordered query that later paging reuses.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.web.UI.WebControls
Imports System.web.UI
Imports Microsoft.VisualBasic


Partial Public Class Reviewer
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Running sums over the item rows bound in this request, read back when the footer binds.
    ''' </summary>
    Dim totHrs As Double
    Dim totCostRate As Double
    Dim totBillRate As Double
    Dim totCHargeAmnt As Double
    Dim totCostAmnt As Double
    Dim totwud As Double

    ''' <summary>
    ''' Each row's lblHrs value is added to exactly one of these, chosen by LBLType: "Time" rows go
    ''' to TotHrsTE and "Expense" rows to TotUnitsEL.
    ''' </summary>
    Dim TotHrsTE As Double
    Dim TotUnitsEL As Double

    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList


    ''' <summary>
    ''' Handles header, item and footer rows in turn; the footer relies on the sums that earlier
    ''' item rows added to the page fields.
    ''' </summary>
    Protected Sub grdReviewer_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles grdReviewer.ItemDataBound
        Dim l_blnBilled As Boolean
        Dim l_BillStatus As String
        Dim l_blnApp As Boolean = True
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    ' The header checkbox passes its own client id, the id fragment of the row
                    ' checkboxes it toggles, and the grid id to the page script.
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelected','grdReviewer',3)")
                End If
                If Not e.Item.FindControl("chkSelectHeaderApprove") Is Nothing Then
                    'Append the new code to the Attributes collection to update row status on select all
                    CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).ClientID & "','chkApproved','grdReviewer',3);fp_setRowHdnApprovalStatus_OnSelectAll('" & CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).ClientID & "','chkApproved','grdReviewer',3,'HdnApprovalSatus');")
                End If

            Case ListItemType.Item, ListItemType.AlternatingItem
                Dim cbApproved As CheckBox = CType(e.Item.FindControl("chkApproved"), CheckBox)
                ' The row's bound Checked state is put into the script as the text "True" or
                ' "False", so the client script receives the value the row had when it was bound.
                cbApproved.Attributes.Add("onclick", "javascript:return fp_setRowHdnApprovalStatus_OnCheckChange(this,'" & cbApproved.Checked & "')")

                If CType(e.Item.FindControl("LBLType"), Label).Text = "Time" Then
                    ' The same lblHrs column holds hours for Time rows and units for Expense rows,
                    ' so the sum it feeds depends on the type.
                    TotHrsTE += CType(e.Item.FindControl("lblHrs"), Label).Text
                    If CType(Session("giTEAllowMemo"), Boolean) Then

                        ' The memo link sends the text of cell 3 and a session flag that says
                        ' whether memos are allowed for time entries.
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" & e.Item.Cells(3).Text & "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" & e.Item.Cells(3).Text & "')")
                    End If
                ElseIf CType(e.Item.FindControl("LBLType"), Label).Text = "Expense" Then
                    TotUnitsEL += CType(e.Item.FindControl("lblHrs"), Label).Text
                    If CType(Session("giELAllowMemo"), Boolean) Then

                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" & e.Item.Cells(3).Text & "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" & e.Item.Cells(3).Text & "')")
                    End If
                End If


                Try
                    ' The labels are reformatted in place, so the totals block below reads the
                    ' formatted text, not the raw values.
                    CType(e.Item.FindControl("LblCostRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblCostRate"), Label).Text, gs_DecimalPlacesForRates)
                    CType(e.Item.FindControl("LblBillRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblBillRate"), Label).Text, gs_DecimalPlacesForRates)
                    If CType(e.Item.FindControl("LBLType"), Label).Text = "Expense" Then
                        ' Expense charge amounts keep their raw text and are only shown or hidden
                        ' by the ViewState flag; only non-expense rows get currency formatting
                        ' here.
                        If CType(ViewState("gi_ELShowChargeAmount").ToString, Boolean) = False Then
                            CType(e.Item.FindControl("LblChrgAmount"), Label).Style.Add("display", "none")
                        Else
                            CType(e.Item.FindControl("LblChrgAmount"), Label).Style.Add("display", "block")
                        End If
                    Else
                        CType(e.Item.FindControl("LblChrgAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblChrgAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                    End If
                    CType(e.Item.FindControl("lblCostAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("lblCostAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                Catch ex As Exception
                    'Rather than halt execution if the above fails, simply use the raw string
                End Try

                ' fp_NumOrZero turns any text that is not numeric into 0, so one bad cell adds
                ' nothing to the sum and does not stop the other sums.
                Try
                    totHrs += gf_ConvertNumToUSDecimal(fp_NumOrZero(CType(e.Item.FindControl("lblHrs"), Label).Text))
                    totCostRate += gf_ConvertNumToUSDecimal(fp_NumOrZero(CType(e.Item.FindControl("LblCostRate"), Label).Text))
                    totBillRate += gf_ConvertNumToUSDecimal(fp_NumOrZero(CType(e.Item.FindControl("LblBillRate"), Label).Text))
                    totCHargeAmnt += gf_ConvertNumToUSDecimal(fp_NumOrZero(CType(e.Item.FindControl("LblChrgAmount"), Label).Text))
                    totCostAmnt += gf_ConvertNumToUSDecimal(fp_NumOrZero(CType(e.Item.FindControl("LblCostAmount"), Label).Text))
                    totwud += gf_ConvertNumToUSDecimal(fp_NumOrZero(CType(e.Item.FindControl("Lblwud"), Label).Text))

                    'Check Billed Status of this TE
                    With e
                        l_blnBilled = CType(.Item.FindControl("chkBilled"), CheckBox).Checked
                        ' Appending an empty string turns a Nothing cell into "", which the next
                        ' line then treats as "N".
                        l_BillStatus = .Item.Cells(15).Text & ""
                        If l_BillStatus = "" Then l_BillStatus = "N"
                        ' l_blnApp is always True, so the ElseIf branch runs whenever the Billed
                        ' box is checked. Example: if the box is unchecked and the status is "P",
                        ' the row gets the billed color and the cell shows "Y". If the box is
                        ' checked and the status is "N", the row gets the default color and the
                        ' cell shows "N".
                        If l_blnBilled = False Then
                            Select Case l_BillStatus
                                Case "B", "P"
                                    .Item.ForeColor = gColor_BilledGridRowTextColor
                                    ' Cell 15 is overwritten with Y or N, so its original status
                                    ' letter is gone once the row is bound.
                                    .Item.Cells(15).Text = "Y"
                                Case Else
                                    .Item.ForeColor = gColor_NonBillableGridRowTextColor
                                    .Item.Cells(15).Text = "N"
                            End Select
                        ElseIf l_blnBilled = l_blnApp Then
                            Select Case l_BillStatus
                                Case "B", "P"
                                    .Item.ForeColor = gColor_BilledGridRowTextColor
                                    .Item.Cells(15).Text = "Y"
                                Case Else
                                    .Item.Cells(15).Text = "N"
                                    .Item.ForeColor = gColor_DefaultGridRowTextColor
                            End Select
                        End If
                    End With

                Catch ex As Exception
                    'Rather than halt execution if the above fails, simply use the raw string
                End Try

            Case ListItemType.Footer
                ' The footer shows only the Time hours, with the prefix "Hrs="; Expense units
                ' appear in LblTotUnits instead.
                CType(e.Item.FindControl("lblTotHrs"), Label).Text = "Hrs=" & TotHrsTE
                CType(e.Item.FindControl("LblTotCostRate"), Label).Text = FormatCurrency(totCostRate, gs_DecimalPlacesForRates)
                CType(e.Item.FindControl("LblTotBillRate"), Label).Text = FormatCurrency(totBillRate, gs_DecimalPlacesForRates)
                ' The charge total is written only when the charge-amount flag is true, to match
                ' the per-row hiding above.
                If CType(ViewState("gi_ELShowChargeAmount").ToString, Boolean) Then
                    CType(e.Item.FindControl("LblTotChrgAmount"), Label).Text = FormatCurrency(totCHargeAmnt, gs_DecimalPlacesForAmounts)
                End If

                CType(e.Item.FindControl("LblTotCostAmount"), Label).Text = FormatCurrency(totCostAmnt, gs_DecimalPlacesForAmounts)
                CType(e.Item.FindControl("LblTotUnits"), Label).Text = FormatNumber(TotUnitsEL, gs_DecimalPlacesForUnits)

        End Select
    End Sub

    Private Sub grdReviewer_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles grdReviewer.PageIndexChanged
        Try
            'If sorting has been used to change the default ordering of the DataGrid,
            'the ViewState("SqlSelect_Sorted") will contain the Sorted Sql, so be sure to use it,
            'otherwise use the default ViewState("SqlSelect_Reviewer")
            If Not ViewState("SqlSelect_Sorted") Is Nothing Then
                ' The sorted query wins when one exists, so paging keeps the order the user
                ' picked; rows per page come from ddRows.
                f_DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ViewState("SqlSelect_Sorted"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            Else
                f_DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ViewState("SqlSelect_Reviewer"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            End If
            ' CurrentPageIndex is set before binding so the grid shows the page that was just
            ' fetched.
            grdReviewer.CurrentPageIndex = e.NewPageIndex
            BindGrid(grdReviewer, f_DT)
            grdReviewer.SelectedIndex = -1

        Catch
            ' errors occur when page index changes after sort
        End Try
    End Sub

    Private Sub grdReviewer_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles grdReviewer.SortCommand

        Dim l_SortString As String

        Try
            ' Clicking the same column again flips its order; a new column always starts
            ' ascending. Example: clicking one column twice sorts ASC and then DESC, and clicking
            ' another column after that sorts it ASC.
            If ViewState("Reviewer_LastSortField") = e.SortExpression.ToString Then
                'toggle sort order
                If ViewState("Reviewer_LastSortOrder") = "ASC" Then
                    l_SortString = e.SortExpression.ToString & " DESC"
                    ViewState("Reviewer_LastSortOrder") = "DESC"
                Else
                    l_SortString = e.SortExpression.ToString & " ASC"
                    ViewState("Reviewer_LastSortOrder") = "ASC"
                End If
            Else
                l_SortString = e.SortExpression.ToString & " ASC"
                ViewState("Reviewer_LastSortOrder") = "ASC"
            End If

            ViewState("ReviewerOrderBy") = " ORDER BY " & l_SortString

            ' The sorted query is always rebuilt from the unsorted base query, so clauses from
            ' earlier sorts never pile up.
            ViewState("SqlSelect_Sorted") = ViewState("SqlSelect_Reviewer") & ViewState("ReviewerOrderBy") & ";"

            ' The current page index is kept, so a sort reorders the rows without moving to the
            ' first page.
            f_DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ViewState("SqlSelect_Sorted"), grdReviewer.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            BindGrid(grdReviewer, f_DT)

            ' The field is recorded only after a successful bind, but the order was already stored
            ' above, so an exception between the two leaves them out of step.
            ViewState("Reviewer_LastSortField") = e.SortExpression.ToString

            grdReviewer.SelectedIndex = -1
            txtFrom.Focus()

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Clears the selection, fills the grid again from page 0, and saves the display settings.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click

        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, True)
        fp_SaveDisplaySettings()
        txtFrom.Focus()
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' The index of the chosen item, not its value, is stored under a key for the upper-cased
        ' user id; the grid is then filled again from page 0.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_REVIEWER", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, False)

    End Sub

    ''' <summary>
    ''' Returns 0 for any text IsNumeric rejects, including empty text, so callers can always add
    ''' the result.
    ''' </summary>
    Private Function fp_NumOrZero(ByVal s As String) As Double
        If IsNumeric(s) Then Return CDbl(s)
        Return 0
    End Function

End Class
