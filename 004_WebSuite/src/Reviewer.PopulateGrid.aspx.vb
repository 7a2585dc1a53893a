' Loads the reviewer grid of time and expense entries. fp_PopulateTEReviewerGrid builds a SQL
' statement from ff_getTEQuery and a matching expense query, fetches one page into the shared
' table f_DT, sorts it and binds it to grdReviewer. The image binders then walk f_DT and the grid
' items side by side by index, so f_DT must hold exactly the shown rows, in grid order, before
' they run. Grand totals are computed over the full result by fp_calculateTotals and kept in
' ViewState, so later page changes reuse them without a full fetch.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Imports System.Web.UI.Page
Imports System.Web.UI

Partial Public Class Reviewer
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' PageNumber is the zero-based grid page to fetch and show. lb_AllRows forces a full refetch
    ''' so the row count and totals are recomputed, which callers need after data has changed.
    ''' </summary>
    Public Sub fp_PopulateTEReviewerGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal lb_AllRows As Boolean = False)
        Dim dvSortedView As DataView
        Dim SqlWhere As String = String.Empty 'This should be loaded with the where condition based upon the user selection
        Dim VirtualCount As Integer
        Try

            ' Page size follows the rows drop-down, and the same value is passed to
            ' gf_GetDataTable below, so the fetched page and the grid page agree.
            grdReviewer.PageSize = CInt(ddRows.SelectedValue)

            'code added on 08 sep 08 for TE and EL Read Access

            If Session("TEAllowRead") = True And Session("ELAllowRead") = True Then
                Chck_ShowTEntryOnly.Enabled = True
                Chck_ShowExpenseEntryOnly.Enabled = True

            ElseIf Session("TEAllowRead") = False Then
                Chck_ShowTEntryOnly.Enabled = False
                Chck_ShowExpenseEntryOnly.Enabled = True
            ElseIf Session("ELAllowRead") = False Then
                Chck_ShowTEntryOnly.Enabled = True
                Chck_ShowExpenseEntryOnly.Enabled = False


            End If
            ' Exactly one of the two boxes checked gives that single query, while both or neither
            ' checked joins time and expense rows with UNION ALL, which relies on both queries
            ' returning the same columns in the same order.
            If Session("TEAllowRead") = True And Session("ELAllowRead") = True Then
                If (Chck_ShowTEntryOnly.Checked = True And Chck_ShowExpenseEntryOnly.Checked = False) Then
                    SqlWhere = ff_getTEQuery()
                ElseIf (Chck_ShowExpenseEntryOnly.Checked = True And Chck_ShowTEntryOnly.Checked = False) Then
                    SqlWhere = ff_getELQuery()
                Else
                    SqlWhere = ff_getTEQuery() & " UNION ALL " & ff_getELQuery()
                End If
            ElseIf Session("TEAllowRead") = False Then
                ' With no time-entry read right, a checked time-only box leaves SqlWhere empty, so
                ' the grid is not reloaded.
                If Not (Chck_ShowTEntryOnly.Checked = True) And Session("ELAllowRead") = True Then
                    SqlWhere = ff_getELQuery()
                End If
            ElseIf Session("ELAllowRead") = False Then
                If Not (Chck_ShowExpenseEntryOnly.Checked = True) Then
                    SqlWhere = ff_getTEQuery()
                End If
            End If
            ' An empty SqlWhere means nothing readable was selected; leaving the Try skips all
            ' binding, so the grid keeps whatever it showed before.
            If SqlWhere = String.Empty Then
                Exit Try
            End If

            ' store where condition in view state for later use 
            Me.ViewState("SqlSelect_Reviewer") = SqlWhere
            ' A full fetch runs on first load or when forced and feeds the totals and the virtual
            ' row count that drives the pager. Example: 0 rows stores 1 and 45 rows stores 45.
            ' Plain postbacks skip it and reuse the count in Session and the totals in ViewState.
            If lb_AllRows Or (Page.IsPostBack = False) Then
                f_DT = Nothing
                f_DT = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), SqlWhere)
                fp_calculateTotals(f_DT)
                VirtualCount = f_DT.Rows.Count
                If VirtualCount >= 1 Then
                    Session("VirtualItemCount") = VirtualCount
                Else
                    Session("VirtualItemCount") = 1
                End If
                ' After the full table has served the totals, f_DT is replaced by only the
                ' requested page, limited by fs_MaxRecords.
                f_DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SqlWhere, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            Else
                f_DT = Nothing
                f_DT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SqlWhere, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            End If

            ' VirtualItemCount falls back to 1 when no count was ever stored in this session.
            grdReviewer.VirtualItemCount = IIf(Session("VirtualItemCount") Is Nothing, 1, Session("VirtualItemCount"))

            dvSortedView = Nothing
            dvSortedView = f_DT.DefaultView

            ' Newest entries come first by default; a chosen sort field overrides this.
            dvSortedView.Sort = "dDate DESC "


            ' Each call with a sort field flips fb_Toggle, so repeated calls alternate DESC and
            ' ASC on the same field, giving DESC when fb_Toggle is True on entry.
            If fs_sortField <> "" Then
                dvSortedView.Sort = ""
                If fb_Toggle = True Then
                    dvSortedView.Sort = fs_sortField & " DESC "
                Else
                    dvSortedView.Sort = fs_sortField & " ASC "
                End If
                fb_Toggle = Not fb_Toggle
            End If

            grdReviewer.DataSource = Nothing

            f_DT = Nothing
            ' ToTable puts the sorted order into f_DT itself, so the lookups by row index in the
            ' image binders match the grid items as bound.
            f_DT = dvSortedView.ToTable

            BindGrid(grdReviewer, f_DT) ' send the datagrid to bind

            If PageNumber = 0 Then
                grdReviewer.CurrentPageIndex = 0
            Else
                grdReviewer.CurrentPageIndex = PageNumber
            End If

            ' The binders run after binding because they look up controls inside the created grid
            ' items, and the totals run last so they see the final page count and index.
            fp_BindSubmitImages()
            fp_BindTypeImages()
            fp_Bind_VendorBillImage()
            fp_Bind_LinkFileImage()
            fp_AssignTotals(grdReviewer.PageCount, grdReviewer.CurrentPageIndex)

        Catch ex As Exception
            ' Any failure, including one rethrown from ff_getTEQuery, ends in a client alert that
            ' names no cause instead of an error page.
            ClientScript.RegisterStartupScript(Me.GetType(), "ReviewerGridError", "alert('Unable to load the reviewer grid.');", True)
        End Try
    End Sub

    'Aug4-2008 Modified the function to enable the addition & formatting for the FooterLabels
    Private Sub fp_AssignTotals(ByVal pPageCount As Integer, ByVal pCurrentPageIndex As Integer)
        ' Fills the footer labels with the grand totals from ViewState and shows them only on the
        ' last page. The footer is taken as the second-to-last row of the grid's inner table,
        ' Controls(0), so the grid layout must keep it in that place. Example: with 3 pages the
        ' labels show only at index 2. Any error, such as a missing label, is swallowed and leaves
        ' the remaining labels untouched.
        Dim lab As Label
        Try

            lab = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("lblTotHrs")
            If Not IsNothing(lab) Then
                lab.Text = "Hrs.=" & Me.ViewState("dblsumHrs")
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lab.Visible = True
            Else
                lab.Visible = False
            End If

            lab = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotUnits")
            If Not IsNothing(lab) Then
                ' Units and amounts are formatted with the configured decimal places, while hours
                ' are appended unformatted.
                lab.Text = "Units=" & FormatNumber(Me.ViewState("dblsumUnits"), gs_DecimalPlacesForUnits)
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lab.Visible = True
            Else
                lab.Visible = False
            End If

            lab = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotCostAmount")
            If Not IsNothing(lab) Then
                lab.Text = FormatCurrency((Me.ViewState("dblsumCostAmount")), gs_DecimalPlacesForAmounts)
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lab.Visible = True
            Else
                lab.Visible = False
            End If

            lab = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotChrgAmount")
            If Not IsNothing(lab) Then
                lab.Text = FormatCurrency((Me.ViewState("dblsumChargeAmount")), gs_DecimalPlacesForAmounts)
            End If
            If pPageCount - 1 = pCurrentPageIndex Then
                lab.Visible = True
            Else
                lab.Visible = False
            End If

            ' The footer caption follows the same last-page rule but gets no text here.
            lab = grdReviewer.Controls(0).Controls(grdReviewer.Controls(0).Controls.Count - 2).FindControl("LblTotFooter")
            If pPageCount - 1 = pCurrentPageIndex Then
                lab.Visible = True
            Else
                lab.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sums over every row of the full result, not just one page, and stores the sums in ViewState
    ''' for fp_AssignTotals. Indexes follow the column order of ff_getTEQuery's select, which the
    ''' UNION also uses: 26 is ChgAmount, 33 is CAmount and 5 is Units. DBNull values are skipped.
    ''' </summary>
    Private Sub fp_calculateTotals(ByVal dt As DataTable)
        Dim dblSumChg As Double
        Dim dblSumCost As Double
        Dim dblSumHrs As Double
        Dim dblSumUnits As Double

        For Each oDataRow In dt.Rows()
            If Not IsDBNull(oDataRow(26)) Then dblSumChg += oDataRow(26)
            If Not IsDBNull(oDataRow(33)) Then dblSumCost += oDataRow(33)
            ' Column 5 holds hours for time rows and units for expense rows, so the TYPE value
            ' splits it into two sums. Example: a Time row with 2 and an Expense row with 3 give 2
            ' hours and 3 units.
            If oDataRow(0) = "Time" Then
                If Not IsDBNull(oDataRow(5)) Then dblSumHrs += oDataRow(5)
            ElseIf oDataRow(0) = "Expense" Then
                If Not IsDBNull(oDataRow(5)) Then dblSumUnits += oDataRow(5)
            End If
        Next
        Me.ViewState("dblsumHrs") = dblSumHrs
        Me.ViewState("dblsumUnits") = dblSumUnits
        Me.ViewState("dblsumCostAmount") = dblSumCost
        Me.ViewState("dblsumChargeAmount") = dblSumChg
    End Sub
    ''' <summary>
    ''' Shows a vendor-bill icon on each grid row whose f_DT row has a VendorBillID and hides it on
    ''' the others. Row i of f_DT is paired with grid item i, and the loop stops when the grid has
    ''' fewer items than f_DT.
    ''' </summary>
    Public Sub fp_Bind_VendorBillImage()

        Dim gritem As DataGridItem = Nothing
        Dim i As Integer
        Dim imgVendorBill As Image

        Dim gs_VendorBillID As String = ""

        For i = 0 To f_DT.Rows.Count - 1

            If grdReviewer.Items.Count = i Then
                Exit For
            End If

            imgVendorBill = grdReviewer.Items(i).FindControl("imgVendorBill")
            If IsDBNull(f_DT.Rows(i).Item("VendorBillID")) = False Then
                If imgVendorBill Is Nothing = False Then
                    imgVendorBill.ImageUrl = "~/images/VendorLink_14x14.png"
                    imgVendorBill.ToolTip = "Double click to open the " & Session("gs_VendorCusLabels_0") & " Bill"
                    ' Double-clicking opens the vendor bill page in a new window, passing the bill
                    ' ID and the trimmed text of grid cell 3 as the vendor ID.
                    imgVendorBill.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & f_DT.Rows(i).Item("VendorBillID").ToString() & "&teVendorID=" & grdReviewer.Items(i).Cells(3).Text.Trim() & "&VBcaldFrm=TEEL');Nwnd.focus(); return false;")

                    imgVendorBill.Attributes.Add("onmouseover", "this.style.cursor='hand'")
                End If
            Else
                If imgVendorBill Is Nothing = False Then
                    CType(grdReviewer.Items(i).FindControl("imgVendorBill"), Image).Visible = False
                End If
            End If

        Next
    End Sub

    'Sep19-2006
    Public Sub fp_BindTypeImages()
        ' Sets the type icon and the tooltips of the item and category cells on each grid row,
        ' pairing f_DT row i with grid item i as fp_Bind_VendorBillImage does.
        Dim gritem As DataGridItem = Nothing
        Dim i As Integer
        Dim imgType As Image

        Dim gs_VendorBillID As String = ""

        For i = 0 To f_DT.Rows.Count - 1

            If grdReviewer.Items.Count = i Then
                Exit For
            End If

            imgType = grdReviewer.Items(i).FindControl("imgType")
            ' Appending an empty string turns DBNull into text; any type other than Time, an empty
            ' one included, is handled as an expense.
            Select Case f_DT.Rows(i).Item("Type") & ""
                Case "Time"
                    If imgType Is Nothing = False Then
                        imgType.ImageUrl = "~/images/Time16x16.png"
                        imgType.ToolTip = "Time"
                        ' A non-blank custom activity label from Session replaces the default
                        ' tooltip text.
                        If Session("Activity_CustomLabel") & "" <> "" Then
                            grdReviewer.Items(i).Cells(4).ToolTip = CStr(Session("Activity_CustomLabel") & "")
                        Else
                            grdReviewer.Items(i).Cells(4).ToolTip = "Activity"
                        End If
                    End If
                Case Else
                    If imgType Is Nothing = False Then
                        imgType.ImageUrl = "~/images/expenselog16x16.png"
                        imgType.ToolTip = "Expense"
                    End If
                    ' Expense tooltips are set even when the row has no type image.
                    If Session("EC_CustomLabel") & "" <> "" Then
                        grdReviewer.Items(i).Cells(17).ToolTip = CStr(Session("EC_CustomLabel") & "") 'expense category header
                        grdReviewer.Items(i).Cells(4).ToolTip = CStr(Session("EC_CustomLabel") & "") ' item header
                    Else
                        grdReviewer.Items(i).Cells(17).ToolTip = "Expense"
                        grdReviewer.Items(i).Cells(4).ToolTip = "Expense"
                    End If

            End Select
        Next
    End Sub


    ''' <summary>
    ''' Shows the approval-status icon on each grid row and sets the Yes/No tooltip of cell 15,
    ''' pairing f_DT rows with grid items by index.
    ''' </summary>
    Private Sub fp_BindSubmitImages()
        Dim gritem As DataGridItem = Nothing
        Dim htValues As Hashtable
        Dim i As Integer
        Dim imgSubmit As Image
        Dim lb_ApprovalStatus As String
        Dim gs_ApprovalStatus As String = ""
        ' Maps status codes to tooltip text; the same codes name the button image files.
        htValues = New Hashtable
        htValues.Add("0", "Un Submitted")
        htValues.Add("1", "Submitted")
        htValues.Add("2", "Approved")
        htValues.Add("3", "Forwarded")
        htValues.Add("4", "Rejected")
        For i = 0 To f_DT.Rows.Count - 1
            If grdReviewer.Items.Count = i Then Exit For
            imgSubmit = grdReviewer.Items(i).FindControl("imgSubmit")
            ' A null status counts as 0, un-submitted.
            If IsDBNull(f_DT.Rows(i).Item("ApprovalStatus")) = True Then
                lb_ApprovalStatus = "0"
            Else
                lb_ApprovalStatus = f_DT.Rows(i).Item("ApprovalStatus")
            End If
            Select Case lb_ApprovalStatus & ""
                ' Example: status 2 shows ~/images/Buttons/2.png with the tooltip Approved; any
                ' code outside 0 to 4 hides the image.
                Case "1", "2", "3", "4", "0"
                    If imgSubmit Is Nothing = False Then
                        imgSubmit.ImageUrl = "~/images/Buttons/" & lb_ApprovalStatus & ".png"
                        imgSubmit.ToolTip = htValues.Item(lb_ApprovalStatus)

                    End If
                Case Else
                    If imgSubmit Is Nothing = False Then
                        CType(grdReviewer.Items(i).FindControl("imgSubmit"), Image).Visible = False
                    End If
            End Select

            If grdReviewer.Items(i).Cells(15).Text = "Y" Then
                grdReviewer.Items(i).Cells(15).ToolTip = "Yes"

            Else
                grdReviewer.Items(i).Cells(15).ToolTip = "No"
            End If

        Next
    End Sub

    ''' <summary>
    ''' Builds the time-entry SELECT and its WHERE clause from the filter controls and user rights,
    ''' records the WHERE part in Session and returns the whole statement. Errors are rethrown to
    ''' the caller.
    ''' </summary>
    Private Function ff_getTEQuery() As String
        Dim SqlSelect As String = ""
        Dim SqlWhere As String = String.Empty
        Try

            ' Column order matters: fp_calculateTotals reads columns by position, and UNION ALL
            ' matches the expense query by position. MU turns the WUD multiplier into a
            ' percentage, so 1.1 gives 10.
            SqlSelect = "  SELECT 'Time' as TYPE,TimeEntry.TEID as ID, TimeEntry.EmployeeID as EmployeeID, " & _
               " TimeEntry.ProjectID as ProjectID, TimeEntry.ActivityID as ItemID, " & _
               " TimeEntry.TEHours as Units, TimeEntry.TEDescription as Description, " & _
               " TimeEntry.TEDate as dDate, TimeEntry.TEBill as Billed, " & _
               " TimeEntry.TECostRate as CRate, TimeEntry.TEBillRate as BRate, TimeEntry.ApprovalStatus " & _
               " as ApprovalStatus, TimeEntry.ApprovedBy as ApprovedBy, TimeEntry.TEPosted as Approved, " & _
               " TransactionTable.TransactionInvNum as InvNum, TimeEntry.TEBillStatus as BillStatus, TEMemoExists as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal,TimeEntry.VendorBillID as VendorBillID,CreatedOn,TEMemo AS Memo22,  " & _
               " TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3, WUD*100-100 as MU,"
            'assuming default datatype is double
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' ChgAmount is rate times hours times WUD, plus the three tax percentages on that
                ' amount. Example: rate 100, 2 hours, WUD 1 and taxes 5, 0, 0 give 200 + 10 = 210.
                ' On SQL it is cast to DECIMAL(14,4) and rounded to Session("No_Decimals") places;
                ' other providers get the unrounded value.
                SqlSelect = SqlSelect & " ROUND(CAST(((TEBillRate*TEHours*WUD )+"
                SqlSelect = SqlSelect & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                SqlSelect += "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") AS ChgAmount "
            Else
                'start checking from here if LCID is other than finnish
                Dim ls_DecimalSeparator As String
                ls_DecimalSeparator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator()
                Dim gs_Zero As String
                gs_Zero = "0.00"
                gs_Zero = gs_Zero.Replace(".", ls_DecimalSeparator)
                SqlSelect = SqlSelect & " ((TEBillRate*TEHours*WUD )+"
                SqlSelect = SqlSelect & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                SqlSelect = SqlSelect & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS ChgAmount "
            End If


            SqlSelect = SqlSelect & " , TimeEntry.TEXtraWork as Xtra, TimeEntry.TEOT as OT, TimeEntry.TECompTime as CT, "

            ' CAmount uses aHours rather than TEHours, so cost and charge can rest on different
            ' hour values.
            SqlSelect = SqlSelect & " TimeEntry.TEFlag1 as Flag1, TimeEntry.TEFlag2 as Flag2, TimeEntry.TEFlag3 as Flag3, TimeEntry.TECostRate*TimeEntry.aHours as CAmount ,TimeEntry.HasLinkedFiles,TimeEntry.Classification,TimeEntry.aHours as aHours"


            ' The LEFT JOIN keeps entries with no transaction, whose InvNum is then null.
            SqlSelect = SqlSelect & " FROM TimeEntry  LEFT JOIN TransactionTable ON TimeEntry.TransactionID =  TransactionTable.TransactionID "

            SqlWhere = " WHERE (TimeEntry.TEDate BETWEEN "

            ' The inclusive BETWEEN range comes from the day, month and year drop-downs. Non-SQL
            ' providers need # around date literals and SQL Server needs quotes; both get the
            ' US-format text from MakeUSDATE.
            fs_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim(), ddFromMonth.SelectedValue.Trim(), ddFromYear.SelectedValue.Trim())
            fs_tempdateto = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            If UCase(Session("gs_DataProvider")) <> "SQL" Then
                SqlWhere = SqlWhere & "#" & MakeUSDATE(fs_tempdatefrom, False) & "# AND #" & MakeUSDATE(fs_tempdateto, False) & "#)"
            Else
                SqlWhere = SqlWhere & "'" & MakeUSDATE(fs_tempdatefrom, False) & "' AND '" & MakeUSDATE(fs_tempdateto, False) & "')"
            End If

            ' Each checked filter adds one AND condition, so filters combine; checking both boxes
            ' of a pair, such as billed and unbilled, matches no rows.
            If chkBilledOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.TEBillStatus = 'P') "
            End If
            If chkUnBilledOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.TEBillStatus IS NULL OR TimeEntry.TEBillStatus <> 'P') "
            End If
            If chkApprovedOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.TEPosted = -1) "
            End If
            If chkUnApprovedOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.TEPosted <> -1) "
            End If
            If chkSubmittedOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.ApprovalStatus = 1 ) "
            End If
            If chkUnSubmittedOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If
            If chkRejectedOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.ApprovalStatus = 4) "
            End If
            If Chck_ShowVendorBills.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.VendorBillID is not null) "
            End If
            If Chck_ShowBillableOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.TEBill=-1) "
            End If

            If Chck_ShowNonBillableOnly.Checked = True Then
                SqlWhere = SqlWhere & " AND (TimeEntry.TEBill=0) "
            End If

            ' Unless the session allows reviewing other users' entries, only the user's own
            ' entries remain, plus those of employees whose manager is the user when that right is
            ' set. Quotes in the user ID are doubled so the literal stays intact.
            If Session("giTERUDNUrTEs") = False Then

                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    SqlWhere = SqlWhere + " AND ((TimeEntry.EmployeeID = '" + Session("gs_UserID").ToString.Replace("'", "''") + "') OR (TimeEntry.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" + Session("gs_UserID").ToString.Replace("'", "''") + "'))) "
                Else
                    SqlWhere = SqlWhere + " AND (TimeEntry.EmployeeID = '" + Session("gs_UserID").ToString.Replace("'", "''") + "') "
                End If
            End If

            ' The view-by mode picks the range filter: project modes filter ProjectID and other
            ' modes EmployeeID through the subquery from ff_GetEmpQuery, while Approved By keeps
            ' status 2 entries and, when both boxes are filled, those whose approver falls in the
            ' From to To range.
            If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                SqlWhere = SqlWhere + " AND TimeEntry.ProjectID IN (" & ff_GetEmpQuery() & ") "
            ElseIf cmbViewBy.Text = "Approved By" Then
                SqlWhere = SqlWhere + " AND TimeEntry.ApprovalStatus=2 "
                If Not txtFrom.Text = "" And Not txtTo.Text = "" Then
                    SqlWhere = SqlWhere + " AND (TimeEntry.ApprovedBy Between '" & txtFrom.Text.Replace("'", "''") & "' and  '" & txtTo.Text.Replace("'", "''") & "')"
                End If
            Else
                SqlWhere = SqlWhere + " AND TimeEntry.EmployeeID IN (" & ff_GetEmpQuery() & ") "
            End If

            'Condition Added to displays the projects  of PM   

            If ViewState("giViewTEndExpForProjsImanage") = True Then
                ' With this ViewState flag set, only entries on projects whose EmployeeID is the
                ' current user are kept.
                SqlWhere = SqlWhere & " AND ((TimeEntry.ProjectID in (Select ProjectID from Project where EmployeeID='" + Session("gs_UserID").ToString.Replace("'", "''") + "'))) "
            End If

            ' The WHERE part alone is kept in Session so other code can reuse it.
            Session("TERevSqlWhere") = SqlWhere

            SqlSelect = SqlSelect & SqlWhere

            ff_getTEQuery = SqlSelect

        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
