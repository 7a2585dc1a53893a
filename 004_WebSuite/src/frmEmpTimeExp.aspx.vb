' Drives a reviewer page that lists time and expense entries in a data grid, lets the user select
' and approve rows, and shows column totals. Binding does the grid's work: each header, item and
' footer row passes through grdReviewer_ItemDataBound, which attaches client-side scripts, formats
' money, adds each row into the page's running totals and colours it by billed status. The footer
' is bound after the item rows, so it can show the finished totals. Paging, sorting, the refresh
' button and the rows dropdown all clear the selected row and then reload data through
' fp_PopulateTEReviewerGrid.
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Partial Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Running totals filled one item row at a time during binding. The footer reads TotHrsTE, the
    ''' cost and bill rates, the charge and cost amounts and TotUnitsEL. A new page instance is
    ''' created per request, so these start at zero each time.
    ''' </summary>
    Private totHrs, totCostRate, totBillRate, totCHargeAmnt, totCostAmnt, totwud, TotHrsTE, TotUnitsEL As Double

#Region "  WebControls "
    ''' <summary>
    ''' The chosen index is stored per user under NUMBER_OF_ROWS_REVIEWER whenever it changes.
    ''' </summary>
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList

#End Region

#Region " Grid Events"

    ''' <summary>
    ''' Handles three row kinds. The header gets select-all scripts, each item row is normalised,
    ''' summed and coloured, and the footer writes out the sums built up from the item rows before
    ''' it.
    ''' </summary>
    Protected Sub grdReviewer_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdReviewer.ItemDataBound
        Dim checkStatus As Boolean
        Dim BilledFlag As String = ""

        checkStatus = True
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    ' The select-all box passes its own client ID, the row checkbox ID to match
                    ' and the grid ID to selectAllChk, so one click sets every chkSelected in
                    ' grdReviewer.
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" + CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID + "','chkSelected','grdReviewer',3)")
                End If
                If Not e.Item.FindControl("chkSelectHeaderApprove") Is Nothing Then
                    ' Besides checking every chkApproved, this select-all also updates each row's
                    ' HdnApprovalSatus hidden field, so the client keeps the approval state in
                    ' step with the boxes.
                    CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" + CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).ClientID + _
                     "','chkApproved','grdReviewer',3);fp_setRowHdnApprovalStatus_OnSelectAll('" + CType(e.Item.FindControl("chkSelectHeaderApprove"), CheckBox).ClientID + "','chkApproved','grdReviewer',3,'HdnApprovalSatus');")
                End If

            Case ListItemType.Item, ListItemType.AlternatingItem
                Dim lchk As CheckBox
                lchk = CType(e.Item.FindControl("chkApproved"), CheckBox)
                ' CStr of a Boolean yields "True" or "False", so the script gets the checkbox's
                ' state as it was at bind time and can compare it with later clicks.
                lchk.Attributes.Add("onclick", "javascript:return fp_setRowHdnApprovalStatus_OnCheckChange(this,'" & CStr(lchk.Checked) & "')")

                ' A null rate, hours or tax leaves its label empty, which the conversions below
                ' cannot read, so it counts as 0.
                For Each lsLabel As String In New String() {"lblHrs", "LblCostRate", "LblBillRate", "LblChrgAmount", "LblCostAmount", "Lblwud"}
                    If CType(e.Item.FindControl(lsLabel), Label).Text = "" Then CType(e.Item.FindControl(lsLabel), Label).Text = "0"
                Next

                ' The lblHrs label holds hours on Time rows and units on Expense rows, so they go
                ' to separate totals. For example, Time rows of 2 and 3.5 plus an Expense row of 4
                ' give a footer of Hrs=5.5 and units 4.
                If CType(e.Item.FindControl("LBLType"), Label).Text = "Time" Then
                    Me.TotHrsTE += CDbl(CType(e.Item.FindControl("lblHrs"), Label).Text)
                    If Session("giTEAllowMemoPC") Then 'for the time billing
                        ' The session flag decides the true/false argument, which sets how the
                        ' memo link acts for time entries. The row's fourth cell text goes to the
                        ' script with it.
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" + e.Item.Cells(3).Text + "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" + e.Item.Cells(3).Text + "')")
                    End If
                ElseIf CType(e.Item.FindControl("LBLType"), Label).Text = "Expense" Then
                    Me.TotUnitsEL += CDbl(CType(e.Item.FindControl("lblHrs"), Label).Text)
                    If Session("giELAllowMemoPC") Then 'for the expense billing
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true,'" + e.Item.Cells(3).Text + "')")
                    Else
                        CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false,'" + e.Item.Cells(3).Text + "')")
                    End If
                End If
                'Format the currency fields
                Try
                    ' Formatting runs before the sums below, so the totals are read back through
                    ' CDbl from the already formatted label text. Rates and amounts use different
                    ' decimal-place settings.
                    CType(e.Item.FindControl("LblCostRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblCostRate"), Label).Text, gs_DecimalPlacesForRates)
                    CType(e.Item.FindControl("LblBillRate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblBillRate"), Label).Text, gs_DecimalPlacesForRates)
                    CType(e.Item.FindControl("LblChrgAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("LblChrgAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                    CType(e.Item.FindControl("lblCostAmount"), Label).Text = FormatCurrency(CType(e.Item.FindControl("lblCostAmount"), Label).Text, gs_DecimalPlacesForAmounts)
                    Me.totHrs += gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("lblHrs"), Label).Text))
                    Me.totCostRate += gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblCostRate"), Label).Text))
                    Me.totBillRate += gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblBillRate"), Label).Text))
                    Me.totCHargeAmnt += gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblChrgAmount"), Label).Text))
                    Me.totCostAmnt += gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("LblCostAmount"), Label).Text))
                    Me.totwud += gf_ConvertNumToUSDecimal(CDbl(CType(e.Item.FindControl("Lblwud"), Label).Text))

                    With e.Item

                        'Visually check or uncheck the rows corresponding to their check boxes
                        checkStatus = CType(e.Item.FindControl("chkBilled"), CheckBox).Checked   ' check the check box status
                        ' Cell 15 holds the row's billed flag, and an empty cell counts as "N".
                        ' Flags "B" and "P" always give the billed colour and are rewritten as
                        ' "Y". Any other flag becomes "N", with the non-billable colour when
                        ' chkBilled is unchecked and the default colour when it is checked. For
                        ' example, flag "P" with the box unchecked shows the billed colour and
                        ' cell 15 becomes "Y".
                        BilledFlag = .Cells(15).Text & "" ' Cell is xbilled flag storage
                        If BilledFlag = "" Then
                            BilledFlag = "N"
                        End If

                        If checkStatus = False Then
                            Select Case BilledFlag
                                Case "B", "P"
                                    .ForeColor = gColor_BilledGridRowTextColor
                                    .Cells(15).Text = "Y"
                                Case Else
                                    .ForeColor = gColor_NonBillableGridRowTextColor
                                    .Cells(15).Text = "N"
                            End Select
                        ElseIf checkStatus = True Then
                            Select Case BilledFlag
                                Case "B", "P"
                                    .ForeColor = gColor_BilledGridRowTextColor
                                    .Cells(15).Text = "Y"
                                Case Else
                                    .Cells(15).Text = "N"
                                    .ForeColor = gColor_DefaultGridRowTextColor
                            End Select
                        End If
                    End With
                Catch ex As Exception
                    ' A bare Throw rethrows and keeps the original stack trace.
                    Throw
                End Try

            Case ListItemType.Footer
                Dim lbl As Label
                lbl = CType(e.Item.FindControl("lblTotHrs"), Label)
                ' The footer's hours count only Time rows. The units total uses the units
                ' decimal-place setting instead of currency formatting.
                lbl.Text = "Hrs=" & TotHrsTE
                lbl = CType(e.Item.FindControl("LblTotCostRate"), Label)
                lbl.Text = FormatCurrency(totCostRate, gs_DecimalPlacesForRates)
                lbl = CType(e.Item.FindControl("LblTotBillRate"), Label)
                lbl.Text = FormatCurrency(totBillRate, gs_DecimalPlacesForRates)
                lbl = CType(e.Item.FindControl("LblTotChrgAmount"), Label)
                lbl.Text = FormatCurrency(totCHargeAmnt, gs_DecimalPlacesForAmounts)
                lbl = CType(e.Item.FindControl("LblTotCostAmount"), Label)
                lbl.Text = FormatCurrency(totCostAmnt, gs_DecimalPlacesForAmounts)
                lbl = CType(e.Item.FindControl("LblTotUnits"), Label)
                lbl.Text = FormatNumber(TotUnitsEL, gs_DecimalPlacesForUnits)
        End Select
    End Sub

    Private Sub grdReviewer_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdReviewer.PageIndexChanged
        Try
            ' The new page index must be set before repopulating, because the populate call is
            ' passed CurrentPageIndex. Resetting SelectedIndex afterwards stops a stale row
            ' staying highlighted on the new page.
            grdReviewer.CurrentPageIndex = e.NewPageIndex
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)
            grdReviewer.SelectedIndex = -1
        Catch ex As Exception
        End Try
    End Sub

    Private Sub grdReviewer_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdReviewer.SortCommand
        Try
            ' Once the stored sort expression is "Approved", it stays in force whatever column
            ' header is clicked. Otherwise the clicked column's expression becomes the sort field.
            ' The grid stays on the current page.
            If Not IsNothing(ViewState("SortExpression")) And ViewState("SortExpression") = "Approved" Then
                fs_sortField = ViewState("SortExpression")
            Else
                fs_sortField = e.SortExpression
            End If
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)
            grdReviewer.SelectedIndex = -1
            txtFrom.Focus()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "  Buttons Click "

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        grdReviewer.SelectedIndex = -1
        ' Unlike paging, sorting and the rows dropdown, refresh reloads from page 0 with the
        ' second argument True. It then saves the display settings.
        fp_PopulateTEReviewerGrid(0, True)
        fp_SaveDisplaySettings()
        txtFrom.Focus()
    End Sub

#End Region

#Region "  DropDownList  "

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' As we get no. of rows from dropdown menu, we should save the selected row value against userID in settings table
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_REVIEWER", CStr(ddRows.SelectedIndex), True, UCase(Session("gs_UserID")))
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, False)
    End Sub

#End Region

End Class
