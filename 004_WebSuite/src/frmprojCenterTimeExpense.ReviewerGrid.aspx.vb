' Loads time and expense entries for a project center reviewer grid and decorates each row.
' fp_PopulateTEReviewerGrid uses the read rights in session and the two show-only boxes to pick
' the time query, the expense query or their UNION ALL, fetches the rows and binds a sorted copy
' to grdReviewer. On a first load, or when all rows are requested, it also stores the full row
' count in session and has fp_calculateTotals store sums in ViewState; later page changes reuse
' both. After binding, helper methods walk f_DT and grdReviewer.Items together by index to set row
' icons and tooltips, and fp_AssignTotals writes the sums into the footer.
Imports System
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic


Partial Class ProjectCenter_frmprojCenterTimeExpense
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' PageNumber is a zero-based grid page index. Passing lb_AllRows as True forces a recount and
    ''' a new totals pass even on a postback.
    ''' </summary>
    Public Sub fp_PopulateTEReviewerGrid(Optional PageNumber As Integer = 0, Optional lb_AllRows As Boolean = False)
        Dim ls_SQL As String = String.Empty

        Try
            If PageNumber = 0 Then
                grdReviewer.CurrentPageIndex = 0
            Else
                grdReviewer.CurrentPageIndex = PageNumber
            End If
            grdReviewer.PageSize = CType(ddRows.SelectedValue, Integer)

            ' When both read rights are granted, both show-only boxes stay usable. When time read
            ' is denied, the time-only box is disabled, and this also covers the case where both
            ' rights are denied.
            If Session("TEAllowReadPC") = True And Session("ELAllowReadPC") = True Then
                Chck_ShowTEntryOnly.Enabled = True
                Chck_ShowExpenseEntryOnly.Enabled = True
            Else
                If Session("TEAllowReadPC") = False Then
                    Chck_ShowTEntryOnly.Enabled = False
                    Chck_ShowExpenseEntryOnly.Enabled = True
                ElseIf Session("ELAllowReadPC") = False Then
                    Chck_ShowTEntryOnly.Enabled = True
                    Chck_ShowExpenseEntryOnly.Enabled = False
                End If
            End If
            ' With both rights, a single checked box picks one query, and neither or both checked
            ' gives the union. Because UNION ALL matches columns by position, the two queries must
            ' return their columns in the same order.
            If Session("TEAllowReadPC") = True And Session("ELAllowReadPC") = True Then
                If Chck_ShowTEntryOnly.Checked = True And Chck_ShowExpenseEntryOnly.Checked = False Then
                    ls_SQL = ff_getTEQuery()
                ElseIf Chck_ShowExpenseEntryOnly.Checked = True And Chck_ShowTEntryOnly.Checked = False Then
                    ls_SQL = ff_getELQuery()
                Else
                    ls_SQL = ff_getTEQuery() & " UNION ALL " & ff_getELQuery()
                End If
            ElseIf Session("TEAllowReadPC") = False Then
                ' With only expense read, checking the time-only box leaves ls_SQL empty, so the
                ' method exits below without rebinding.
                If Chck_ShowTEntryOnly.Checked = False Then
                    ls_SQL = ff_getELQuery()
                End If
            ElseIf Session("ELAllowReadPC") = False Then
                If Chck_ShowExpenseEntryOnly.Checked = False Then
                    ls_SQL = ff_getTEQuery()
                End If
            End If
            ' An empty query leaves the grid, totals and page count as they were.
            If ls_SQL = String.Empty Then Exit Sub

            ' The unpaged fetch is used only to count rows and compute totals. The page actually
            ' shown comes from the paged fetch that follows.
            If lb_AllRows = True Or Page.IsPostBack = False Then
                f_DT = Nothing
                f_DT = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)
                fp_calculateTotals(f_DT)
                Dim li_VirtualItemCount As Integer

                ' The count is kept in session so that later postbacks can set VirtualItemCount
                ' without running the full query again.
                li_VirtualItemCount = f_DT.Rows.Count

                If IsNothing(li_VirtualItemCount) = False Or li_VirtualItemCount < 1 Then
                    Session("VirtualItemCountPC") = li_VirtualItemCount
                Else
                    Session("VirtualItemCountPC") = 1
                End If
                f_DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            Else 'Added to improve performance by not counting everytime
                f_DT = Nothing
                'Get the Datatable 
                f_DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)

            End If
            ' Custom paging needs VirtualItemCount to build the pager. If no count has been stored
            ' yet, 1 is used.
            grdReviewer.VirtualItemCount = CType(IIf(Session("VirtualItemCountPC") Is Nothing, 1, Session("VirtualItemCountPC")), Integer)
            Dim dv As DataView = Nothing
            dv = f_DT.DefaultView
            'sorting 
            dv.Sort = "dDate DESC "

            ' A chosen sort field replaces the default newest-first order. fb_Toggle flips on
            ' every call, so repeated calls alternate between DESC and ASC. The sort only reorders
            ' the rows of the fetched page.
            If fs_sortField <> "" Then
                dv.Sort = ""
                If fb_Toggle = True Then
                    dv.Sort = fs_sortField & " DESC "
                Else
                    dv.Sort = fs_sortField & " ASC "
                End If
                fb_Toggle = Not fb_Toggle
            End If
            grdReviewer.DataSource = Nothing
            f_DT = Nothing
            ' ToTable copies the rows in sorted order, so f_DT row i matches grid item i. The bind
            ' helpers below depend on that match.
            f_DT = dv.ToTable()
            grdReviewer.DataSource = f_DT
            grdReviewer.DataBind()

            fp_BindSubmitImages()
            fp_BindTypeImages()
            fp_Bind_VendorBillImage()
            fp_Bind_LinkFileImage()
            fp_AssignTotals(grdReviewer.PageCount, grdReviewer.CurrentPageIndex)
        Catch ex As Exception
            ' Any failure in querying or binding is reported to the user only as a generic browser
            ' alert.
            ClientScript.RegisterStartupScript(Me.GetType(), "PopulateTEReviewerGridError", "alert('Unable to load the entries.');", True)
        End Try

    End Sub
    ''' <summary>
    ''' Totals are shown only on the last page. For example, with 3 pages the labels are visible
    ''' only when the current index is 2.
    ''' </summary>
    Private Sub fp_AssignTotals(ByVal pPageCount As Integer, ByVal pCurrentPageIndex As Integer)
        Try
            ' The footer is taken as the next-to-last row of the grid's inner table, which holds
            ' when a bottom pager row follows the footer.
            Dim lbl_Hrs As Label = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("lblTotHrs"), Label)
            If IsNothing(lbl_Hrs) = False Then
                lbl_Hrs.Text = "Hrs.=" & ViewState("dblsumHrs")
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lbl_Hrs.Visible = True
            Else
                lbl_Hrs.Visible = False
            End If
            lbl_Hrs = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotUnits"), Label)
            If IsNothing(lbl_Hrs) = False Then
                ' Units and the two amounts are formatted with the application's decimal-place
                ' settings. Hours are shown unformatted.
                lbl_Hrs.Text = "Units=" & FormatNumber(ViewState("dblsumUnits"), gs_DecimalPlacesForUnits, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lbl_Hrs.Visible = True
            Else
                lbl_Hrs.Visible = False
            End If
            lbl_Hrs = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotCostAmount"), Label)
            If IsNothing(lbl_Hrs) = False Then
                lbl_Hrs.Text = FormatCurrency(ViewState("dblsumCostAmount"), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lbl_Hrs.Visible = True
            Else
                lbl_Hrs.Visible = False
            End If
            lbl_Hrs = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotChrgAmount"), Label)
            If IsNothing(lbl_Hrs) = False Then
                lbl_Hrs.Text = FormatCurrency(ViewState("dblsumChargeAmount"), gs_DecimalPlacesForAmounts, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lbl_Hrs.Visible = True
            Else
                lbl_Hrs.Visible = False
            End If
            lbl_Hrs = CType(grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotFooter"), Label)
            If pPageCount - 1 = pCurrentPageIndex Then
                lbl_Hrs.Visible = True
            Else
                lbl_Hrs.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Columns are read by position from the time query's layout: 0 is TYPE, 5 is Units, 26 is
    ''' ChgAmount and 33 is CAmount. Adding or reordering select columns shifts these indexes.
    ''' </summary>
    Private Sub fp_calculateTotals(ByVal dt As DataTable)
        Dim lsum_ChargeAmount As Double, lsum_UnitsTimeExpense As Double, lsum_Hrs As Double, lsum_Units As Double
        For Each dr As Object In dt.Rows
            ' Charge and cost amounts are summed across both row types, but units are split by
            ' type. For example, Time rows with Units 2 and 3 plus an Expense row with Units 4
            ' give Hrs 5 and Units 4.
            If Not IsDBNull(dr(26)) Then lsum_ChargeAmount = lsum_ChargeAmount + dr(26) 'ChargeAmount
            If Not IsDBNull(dr(33)) Then lsum_UnitsTimeExpense = lsum_UnitsTimeExpense + dr(33) 'CostAmount
            If dr(0) = "Time" Then
                If Not IsDBNull(dr(5)) Then lsum_Hrs = lsum_Hrs + dr(5) 'TE Unit
            ElseIf dr(0) = "Expense" Then
                If Not IsDBNull(dr(5)) Then lsum_Units = lsum_Units + dr(5) 'EL Unit  Qty
            End If
        Next
        ' Sums are kept in ViewState, so pages fetched later without a recount still show the
        ' totals from the last full load.
        ViewState("dblsumHrs") = lsum_Hrs
        ViewState("dblsumUnits") = lsum_Units
        ViewState("dblsumCostAmount") = lsum_UnitsTimeExpense
        ViewState("dblsumChargeAmount") = lsum_ChargeAmount
    End Sub
    Public Sub fp_Bind_VendorBillImage()
        Dim dgi As System.Web.UI.WebControls.DataGridItem = Nothing
        Dim img_VendorBill As Image
        Dim ls_TEItemID As String = ""

        ' The loop stops at whichever is smaller, the row count or the number of grid items.
        For li_Loop As Integer = 0 To f_DT.Rows.Count - 1 'to avoid looping if there are no records or reached bound limit
            If grdReviewer.Items.Count = li_Loop Then Exit For
            img_VendorBill = CType(grdReviewer.Items(li_Loop).FindControl("imgVendorBill"), Image)
            ' A row linked to a vendor bill gets a double-click handler that opens the bill window
            ' with the bill ID and the text of cell 3. An unlinked row has the icon hidden.
            If IsDBNull(f_DT.Rows(li_Loop)("VendorBillID")) = False Then
                If img_VendorBill IsNot Nothing Then
                    img_VendorBill.ImageUrl = "~/images/VendorLink_14x14.png"
                    img_VendorBill.ToolTip = "Double click to open the " & Session("gs_VendorCusLabels_0") & " Bill"
                    img_VendorBill.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & f_DT.Rows(li_Loop)("VendorBillID").ToString & "&teVendorID=" & grdReviewer.Items(li_Loop).Cells(3).Text.Trim & "&VBcaldFrm=TEEL');Nwnd.focus(); return false;")
                    img_VendorBill.Attributes.Add("onmouseover", "this.style.cursor='hand'")
                End If
            Else
                If img_VendorBill IsNot Nothing Then
                    CType(grdReviewer.Items(li_Loop).FindControl("imgVendorBill"), Image).Visible = False
                End If
            End If
        Next li_Loop
    End Sub
    Public Sub fp_BindTypeImages()
        Dim dgi As System.Web.UI.WebControls.DataGridItem = Nothing
        Dim img_Except As Image
        Dim ls_TEItemID As String = ""


        For li_Loop As Integer = 0 To f_DT.Rows.Count - 1 'to avoid looping if there are no records or reached bound limit
            If grdReviewer.Items.Count = li_Loop Then Exit For
            img_Except = CType(grdReviewer.Items(li_Loop).FindControl("imgType"), Image)


            ' Appending an empty string turns a DBNull type into an empty string, so a row with no
            ' type falls into the expense branch.
            Select Case f_DT.Rows(li_Loop)("Type") & ""
                Case "Time"
                    If img_Except IsNot Nothing Then
                        img_Except.ImageUrl = "~/images/Time16x16.png"
                        img_Except.ToolTip = "Time"
                        If Session("Activity_CustomLabel") & "" <> "" Then
                            grdReviewer.Items(li_Loop).Cells(4).ToolTip = Session("Activity_CustomLabel") & ""
                        Else
                            grdReviewer.Items(li_Loop).Cells(4).ToolTip = "Activity"
                        End If
                    End If
                ' In this branch the cell tooltips for columns 4 and 17 are set even when the type
                ' image is missing. The Time branch sets them only when the image exists.
                Case Else
                    If img_Except IsNot Nothing Then
                        img_Except.ImageUrl = "~/images/expenselog16x16.png"
                        img_Except.ToolTip = "Expense"
                    End If
                    If Session("EC_CustomLabel") & "" <> "" Then
                        grdReviewer.Items(li_Loop).Cells(17).ToolTip = Session("EC_CustomLabel") & ""
                        grdReviewer.Items(li_Loop).Cells(4).ToolTip = Session("EC_CustomLabel") & ""
                    Else
                        grdReviewer.Items(li_Loop).Cells(17).ToolTip = "Expense"
                        grdReviewer.Items(li_Loop).Cells(4).ToolTip = "Expense"
                    End If

            End Select
        Next li_Loop
    End Sub

    Private Sub fp_BindSubmitImages()
        Dim dgi As System.Web.UI.WebControls.DataGridItem = Nothing
        Dim ls_SubmitStatus As String
        Dim img_Submit As Image
        Dim ls_TEItemID As String = ""
        Dim imgURL As String
        Dim ls_txt As String
        Dim htSubmitStatus As Hashtable
        htSubmitStatus = New Hashtable
        ' The keys are status codes kept as strings, matching both the ApprovalStatus text and the
        ' names of the button image files, for example "2" gives 2.png with the tooltip Approved.
        htSubmitStatus.Add("0", "Un Submitted")
        htSubmitStatus.Add("1", "Submitted")
        htSubmitStatus.Add("2", "Approved")
        htSubmitStatus.Add("3", "Forwarded")
        htSubmitStatus.Add("4", "Rejected")

        For li_Loop As Integer = 0 To f_DT.Rows.Count - 1 'to avoid looping if there are no records or reached bound limit
            If grdReviewer.Items.Count = li_Loop Then Exit For
            img_Submit = CType(grdReviewer.Items(li_Loop).FindControl("imgSubmit"), Image)
            ' A null approval status is treated as status 0.
            If IsDBNull(f_DT.Rows(li_Loop)("ApprovalStatus")) = True Then
                ls_SubmitStatus = "0"
            Else
                ls_SubmitStatus = f_DT.Rows(li_Loop)("ApprovalStatus")
            End If
            ls_txt = ls_SubmitStatus & ""
            Select Case ls_txt
                Case "1", "2", "3", "4", "0"
                    If img_Submit IsNot Nothing Then
                        img_Submit.ImageUrl = "~/images/Buttons/" & ls_SubmitStatus & ".png"
                        img_Submit.ToolTip = htSubmitStatus(ls_SubmitStatus)
                    End If
                ' Any status outside 0 to 4 hides the submit icon for that row.
                Case Else
                    If img_Submit IsNot Nothing Then
                        CType(grdReviewer.Items(li_Loop).FindControl("imgSubmit"), Image).Visible = False
                    End If
            End Select
            ' Cell 15 holds the literal text "Y" for yes, and any other text gets the tooltip No.
            If grdReviewer.Items(li_Loop).Cells(15).Text = "Y" Then
                grdReviewer.Items(li_Loop).Cells(15).ToolTip = "Yes"
            Else
                grdReviewer.Items(li_Loop).Cells(15).ToolTip = "No"
            End If
        Next li_Loop
    End Sub
     
    ''' <summary>
    ''' Builds the time-entry half of the reviewer query from the date drop-downs, the filter boxes,
    ''' the view-by choice and the session rights.
    ''' </summary>
    Private Function ff_getTEQuery() As String
        Dim ls_SQL As String = ""
        Dim ls_wherestring As String = String.Empty
        Dim ls_AvgCostRate As String
        Try
            ' The column order here fixes the positional indexes read in fp_calculateTotals. MU
            ' turns the WUD multiplier into a percentage, for example WUD 1.25 gives 25.
            ls_SQL = "  SELECT 'Time' as TYPE,TimeEntry.TEID as ID, TimeEntry.EmployeeID as EmployeeID, " & _
                     " TimeEntry.ProjectID as ProjectID, TimeEntry.ActivityID as ItemID, " & _
                     " TimeEntry.TEHours as Units, TimeEntry.TEDescription as Description, " & _
                     " TimeEntry.TEDate as dDate, TimeEntry.TEBill as Billed, " & _
                     " TimeEntry.TECostRate as CRate, TimeEntry.TEBillRate as BRate, TimeEntry.ApprovalStatus " & _
                     " as ApprovalStatus, TimeEntry.ApprovedBy as ApprovedBy, TimeEntry.TEPosted as Approved, " & _
                     " TransactionTable.TransactionInvNum as InvNum, TimeEntry.TEBillStatus as BillStatus, TEMemoExists as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal,TimeEntry.VendorBillID as VendorBillID,CreatedOn,TEMemo AS Memo22, " & _
                     "  TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3, WUD*100-100 as MU,"

            ' ChgAmount is rate times hours times WUD, plus that same product times the summed tax
            ' percentages. For example, rate 100, hours 2, WUD 1.1 and taxes 5, 0 and 0 give 220 +
            ' 11 = 231. On SQL the value is cast to DECIMAL(14,4) and then rounded to No_Decimals
            ' places.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = ls_SQL & " ROUND(CAST(((TEBillRate*TEHours*WUD )+" &
                         "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ " &
                         "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") AS ChgAmount "
            Else
                ls_AvgCostRate = "0.00"
                ls_AvgCostRate = ls_AvgCostRate.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
                ls_SQL = ls_SQL & " ((TEBillRate*TEHours*WUD )+" &
                         "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ " &
                         "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS ChgAmount "
            End If

            ls_SQL = ls_SQL & " , TimeEntry.TEXtraWork as Xtra, TimeEntry.TEOT as OT, TimeEntry.TECompTime as CT, "
            ' CAmount multiplies the cost rate by aHours, not by TEHours.
            ls_SQL = ls_SQL & " TimeEntry.TEFlag1 as Flag1, TimeEntry.TEFlag2 as Flag2, TimeEntry.TEFlag3 as Flag3, " & _
                              "TimeEntry.TECostRate*TimeEntry.aHours as CAmount ,TimeEntry.HasLinkedFiles,TimeEntry.Classification,TimeEntry.aHours as aHours"
            ls_SQL = ls_SQL & " FROM TimeEntry " & _
                     " LEFT JOIN TransactionTable " & _
                     "ON TimeEntry.TransactionID = " & _
                     " TransactionTable.TransactionID "

            ls_wherestring = " WHERE (TimeEntry.TEDate BETWEEN "
            fs_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            fs_tempdateto = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            ' Non-SQL providers get #-delimited date literals and SQL gets quoted strings. BETWEEN
            ' includes both end dates.
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                ls_wherestring = ls_wherestring & "#" & MakeUSDATE(CDate(fs_tempdatefrom), False) & "# AND #" & MakeUSDATE(CDate(fs_tempdateto), False) & "#)"
            Else
                ls_wherestring = ls_wherestring & "'" & MakeUSDATE(CDate(fs_tempdatefrom), False) & "' AND '" & MakeUSDATE(CDate(fs_tempdateto), False) & "')"
            End If

            ' Each checked box adds one AND clause. Opposite boxes checked together, such as
            ' billed and unbilled, leave no row that can match both.
            If chkBilledOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.TEBillStatus = 'P') "
            If chkUnBilledOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.TEBillStatus IS NULL OR TimeEntry.TEBillStatus <> 'P') "
            ' Posted and billable flags are compared with -1, the stored true value for these
            ' columns.
            If chkApprovedOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.TEPosted = -1) "
            If chkUnApprovedOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.TEPosted <> -1) "
            If chkSubmittedOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.ApprovalStatus = 1 ) "
            If chkUnSubmittedOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            If chkRejectedOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.ApprovalStatus = 4) "
            If Chck_ShowVendorBills.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.VendorBillID is not null) "
            If Chck_ShowBillableOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.TEBill=-1) "
            If Chck_ShowNonBillableOnly.Checked = True Then ls_wherestring = ls_wherestring & " AND (TimeEntry.TEBill=0) "

            ' When the read-all right is denied, the user sees only their own entries, plus those
            ' of employees they manage if the manager right is granted. Single quotes in the user
            ' ID are doubled.
            If Session("giTERUDNUrTEs") = False Then ' Allows Employee to see only their TE entries
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    ls_wherestring = ls_wherestring & " AND ((TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') OR (TimeEntry.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session("gs_UserID").ToString.Replace("'", "''") & "'))) "
                Else
                    ls_wherestring = ls_wherestring & " AND (TimeEntry.EmployeeID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "') "
                End If
            End If
            ' A project view filters on ProjectID and any other view except Approved By filters on
            ' EmployeeID, both through the same subquery from ff_GetEmpQuery.
            If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                ls_wherestring = ls_wherestring & " AND TimeEntry.ProjectID IN (" & ff_GetEmpQuery() & ") "
            ElseIf cmbViewBy.Text = "Approved By" Then
                ls_wherestring = ls_wherestring & " AND TimeEntry.ApprovalStatus=2 "
                ' The approver range applies only when both text boxes are filled. Otherwise every
                ' approved entry passes.
                If txtFrom.Text <> "" And txtTo.Text <> "" Then
                    ls_wherestring = ls_wherestring & " AND (TimeEntry.ApprovedBy Between '" & txtFrom.Text.Replace("'", "''") & "' and  '" & txtTo.Text.Replace("'", "''") & "')"
                End If
            Else
                ls_wherestring = ls_wherestring & " AND TimeEntry.EmployeeID IN (" & ff_GetEmpQuery() & ") "
            End If
            ' This further limits entries to projects whose EmployeeID is the signed-in user.
            If ViewState("giViewTEndExpForProjsImanage") = True Then
                ls_wherestring = ls_wherestring & " AND ((TimeEntry.ProjectID in (Select ProjectID from Project where EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "'))) "
            End If
            ' The WHERE clause is stored in session as well as appended to the query.
            Session("TERevSqlWherePC") = ls_wherestring
            ls_SQL = ls_SQL & ls_wherestring

            ff_getTEQuery = ls_SQL
        Catch ex As Exception
            ' The exception is rethrown, so the caller's handler shows the load-failure alert.
            Throw
        End Try
    End Function
 
End Class
