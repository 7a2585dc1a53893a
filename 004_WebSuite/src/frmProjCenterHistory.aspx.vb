' Shows a project's history in one DataGrid, switching between three views picked from a radio
' list. The views are invoice transactions with their payments and retainer movements, purchase
' orders with receipt status, and vendor bills with billing status. Every query and row filter is
' limited to Session("ProjectID_projcenter") and runs on the OleDb connection kept in
' Session("cnGlobal"). On first load the security check selects and builds an allowed view, or
' Page_Load falls back to the invoice view; later postbacks rebuild the grid from the radio,
' paging, page-size and sort events. As rows bind, ItemDataBound adds amounts into
' Session("TotAmt_projcenter"), so each path zeroes that total before binding and the total label
' reflects the rows just bound.
Imports Microsoft.VisualBasic

Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Partial Class ProjectCenter_frmProjCenterHistory
    Inherits System.Web.UI.Page
    Private f_ds As New DataSet
    ''' <summary>
    ''' Holds the clicked sort expression only for the request in which
    ''' grdProjectHistory_SortCommand sets it, since page fields start fresh on every request.
    ''' </summary>
    Private fs_sortField As String = String.Empty
    '' To store sorting 
    Private Shared fb_toggle As Boolean
    ''' <summary>
    ''' Filled by GetVendorBillsAndPurchaseOrders with tables named PurchaseOrder and VendorBills,
    ''' which the view builders then read by name; it is rebuilt on each request that selects one of
    ''' those views.
    ''' </summary>
    Public _dsVendorBillsAndPruchaseOrder As New DataSet
    ''' <summary>
    ''' Takes the transaction count that sizes the pager through VirtualItemCount, and is also
    ''' passed as an argument to the gf_GetDataTable calls.
    ''' </summary>
    Dim fi_TotalRows As Integer
    ''' <summary>
    ''' Nonzero only in a request handled by the sort event, where ItemDataBound then skips adding
    ''' invoice amounts to the session total.
    ''' </summary>
    Dim fi_SortVisited As Int16 = 0
    ''' <summary>
    ''' Starts at 0 on each request; declared As Object, so the = 0 test in Page_Load is a
    ''' late-bound comparison.
    ''' </summary>
    Dim lv_check As Object = 0
    ''' <summary>
    ''' Checks the session first. On the first request it zeroes the running total, applies security
    ''' (which may build a grid itself), writes the custom labels, then fills the invoice grid only
    ''' if security left lv_check at 0.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'load call when page is requested
        ' Check to see if page has been requested with no session
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGProc.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            ' Response.End stops the page here, so nothing below runs for a new or expired session
            ' whose stored ID no longer matches the current one.
            Response.End()
        End If

        If Not Page.IsPostBack Then
            ' The total must start at zero because whichever grid is built below adds each bound
            ' row's amount into it.
            Session("TotAmt_projcenter") = 0
            ' If uaer does not have right to access
            fp_implementsecruity()

            '' Display proper custom labels
            fp_DisplayCustomLabels()
            'radio buttion selected changed for projecth history calling functions to load the tables if required
            If lv_check = 0 Then
                ' lv_check becomes 1 once the security checks have handled the grid, by building it
                ' or by matching no option text. In that case the invoice grid is not filled.
                fp_FillHistoryGrid()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the grid's bound columns from the columns of the given table.
    ''' Key columns are hidden; dates and decimals get a date and a currency format.
    ''' </summary>
    ''' <param name="dt"></param>
    ''' <remarks></remarks>
    Private Sub fp_MakeGridColumns(ByVal dt As DataTable)
        Dim lv_loop As Integer

        'Remove all existing columns from the grid

        For lv_loop = 0 To grdProjectHistory.Columns.Count - 1
            ' The upper bound is read once when the loop starts, so removing index 0 that many
            ' times empties the collection even though it shrinks on each pass.
            grdProjectHistory.Columns.RemoveAt(0)

        Next

        Dim tCol As BoundColumn
        For lv_loop = 0 To dt.Columns.Count - 1
            ' Columns captioned Sel get no grid column; every other column is added in table
            ' order. A cell's index in ItemDataBound therefore equals the column's position among
            ' the non-Sel columns: Amount, the ninth column of both generated tables, is Cells(8).
            If dt.Columns(lv_loop).Caption <> "Sel" Then
                tCol = New BoundColumn
                tCol.HeaderText = dt.Columns(lv_loop).Caption
                tCol.DataField = dt.Columns(lv_loop).ColumnName
                ' Hidden columns still get a cell in each row, so hiding them does not shift the
                ' cell indexes ItemDataBound reads.
                If dt.Columns(lv_loop).ColumnName = "ClientID" Or dt.Columns(lv_loop).ColumnName = "PODetailID" Or dt.Columns(lv_loop).ColumnName = "Units" Or dt.Columns(lv_loop).ColumnName = "UR" Or dt.Columns(lv_loop).ColumnName = "ProjectID" Then
                    tCol.Visible = False
                Else
                    tCol.Visible = True
                End If
                ' For the VendorBills table this second test decides visibility on its own and
                ' overrides the one above; that table's ProjectID stays hidden.
                If dt.TableName = "VendorBills" Then
                    If dt.Columns(lv_loop).ColumnName = "VendorBillID" Or dt.Columns(lv_loop).ColumnName = "TransactionID" Or dt.Columns(lv_loop).ColumnName = "TEBillStatus" Or dt.Columns(lv_loop).ColumnName = "ProjectID" Then
                        tCol.Visible = False
                    Else
                        tCol.Visible = True

                    End If
                End If

                ' The tests compare runtime types, so DateTime columns show as short dates ({0:d})
                ' and Decimal columns as currency ({0:c}) in the current culture; other types are
                ' shown unformatted.
                If dt.Columns(lv_loop).DataType Is Type.GetType("System.DateTime") Then
                    tCol.DataFormatString = "{0:d}"
                End If
                If dt.Columns(lv_loop).DataType Is Type.GetType("System.Decimal") Then
                    tCol.DataFormatString = "{0:c}"
                End If

                grdProjectHistory.Columns.Add(tCol)

            End If
        Next

    End Sub
    ''' <summary>
    ''' Appending "" turns a missing session value into an empty string, so absent and empty labels
    ''' are treated alike. The texts written to items 1 and 2 are the exact strings the radio
    ''' handlers compare against, so a change to one format must be matched there. Any exception,
    ''' such as a list with fewer than three items, is swallowed and leaves the remaining labels as
    ''' they were.
    ''' </summary>
    Private Sub fp_DisplayCustomLabels()
        ''fp_DisplayCustomLabels
        Try
            lblProjHistory.Text = Session("gs_Project_CusLabels_0") & " History:"
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                If (Session("ProjectID_projcenter") & "") <> "" Then
                    ' The ID and name lines are written only when a project label exists and the
                    ' value is non-empty; otherwise they keep their markup text.
                    lblProjID.Text = Session("gs_Project_CusLabels_0") & " ID : " & Session("ProjectID_projcenter")
                End If
                If (Session("ProjectName_projcenter") & "") <> "" Then
                    lblProjName.Text = Session("gs_Project_CusLabels_0") & " Name : " & Session("ProjectName_projcenter")
                End If
            End If

            If Session("PurchaseOrder_CustomLabel") & "" <> "" Then
                rblProjectHistory.Items(1).Text = Session("PurchaseOrder_CustomLabel")
            End If
            If Session("VNDRCustonLabel") & "" <> "" Then
                rblProjectHistory.Items(2).Text = Session("VNDRCustonLabel") & " Bill"
            End If
        Catch ex As Exception
            ' Do nothing
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------- 
    ' Added on to show transactions of invoice from transaction table
    ' ------------------------------------------------------------------------------------- 
    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)
        ' Builds the invoice view. It counts the project's transactions for the pager, runs a
        ' seven-part UNION query, and binds a DataView over the rows returned. PageNumber 0 means
        ' the first page; any other value becomes the grid's current page index.
        grdProjectHistory.PageSize = CInt(ddRows.SelectedValue)
        Try
            Dim lv_sql As String = ""
            Dim lv_ProjectID As String = Session("ProjectID_projcenter")
            ' In VB a Nothing string equals "", so a missing session project also returns here,
            ' before any database work, leaving the grid as it was.
            If lv_ProjectID = "" Then
                Exit Sub
            End If
            ' Quotes are doubled because the ID goes inside quoted SQL literals in both the count
            ' query and the history query.
            lv_ProjectID = lv_ProjectID.Replace("'", "''")
            If PageNumber = 0 Then
                grdProjectHistory.CurrentPageIndex = 0
            Else
                grdProjectHistory.CurrentPageIndex = PageNumber
            End If
            grdProjectHistory.PageSize = CInt(ddRows.SelectedValue)
            Dim l_OleDbCommand As New OleDbCommand("Select COUNT(*) FROM TransactionTable Where TransactionTable.ProjectID = '" & lv_ProjectID & "';", CType(Session("cnGlobal"), OleDbConnection))
            ' ExecuteScalar runs the count once for the DBNull test and again to read it; a DBNull
            ' result sets the row count to 1.
            If Not IsDBNull(l_OleDbCommand.ExecuteScalar) Then
                fi_TotalRows = CInt(l_OleDbCommand.ExecuteScalar)
            Else
                fi_TotalRows = 1
            End If

            l_OleDbCommand.Dispose()
            ' With custom paging on, the pager divides this total by PageSize; for example, 60
            ' rows at 25 per page give three page links.
            grdProjectHistory.VirtualItemCount = fi_TotalRows
            If fi_TotalRows > 0 Then
                ' Visibility is switched on here; only a failed fill switches it off.
                grdProjectHistory.Visible = True
            End If

            ' Every UNION branch returns the same six columns in the same order: TranType,
            ' TranDate, Invoice, Amount, ProjectID and TranID. The grid and ItemDataBound rely on
            ' that order. Unpaid transactions (PayID null) supply Invoice and Retainer Applied
            ' rows dated by invoice date. Paid ones supply Payment, Retainer Used, Credit, Debit
            ' and Writeoff rows dated by payment date.
            lv_sql = "SELECT ' Invoice' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            lv_sql = lv_sql & "TransactionTable.TransactionInvBillAmt AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            lv_sql = lv_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            lv_sql = lv_sql & "WHERE (TransactionTable.PayID IS NULL) AND (TransactionTable.ProjectID = '" & lv_ProjectID & "') "

            ' UNION drops only rows equal in all six columns, so one transaction listed under two
            ' TranType labels yields two rows.
            lv_sql = lv_sql & "UNION "

            lv_sql = lv_sql & "SELECT '.   Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ' Payment, Credit, Debit and Writeoff amounts are negated so they offset the invoice
            ' amount when summed.
            lv_sql = lv_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            lv_sql = lv_sql & "TransactionTable.PayID AS TranID "
            lv_sql = lv_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' PayMethod '3', '6' and '4' are left out here because those rows come out below as
            ' Credit, Debit and Writeoff. Method 'A' is not left out, so such a row appears twice:
            ' an applied amount of 100 gives a Payment row of -100 and a Retainer Used row of
            ' +100.
            lv_sql = lv_sql & "WHERE (TransactionTable.PayID IS NOT NULL) AND (TransactionTable.ProjectID = '" & lv_ProjectID & "') AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4')"

            lv_sql = lv_sql & "UNION "

            lv_sql = lv_sql & "SELECT '.   Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            lv_sql = lv_sql & "TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            lv_sql = lv_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' An unpaid transaction with a retainer applied appears both as an Invoice row with
            ' its bill amount and as a Retainer Applied row with the retainer amount, kept
            ' positive.
            lv_sql = lv_sql & "WHERE (TransactionTable.InvRetainerAmtApplied>0) AND (TransactionTable.PayID IS NULL) "
            lv_sql = lv_sql & "AND (TransactionTable.ProjectID = '" & lv_ProjectID & "') "

            lv_sql = lv_sql & "UNION "

            lv_sql = lv_sql & "SELECT '.   Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            lv_sql = lv_sql & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            lv_sql = lv_sql & "TransactionTable.PayID AS TranID "
            lv_sql = lv_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            lv_sql = lv_sql & "WHERE (Payment.PayMethod = 'A') AND (TransactionTable.PayID IS NOT NULL) "
            lv_sql = lv_sql & "AND (TransactionTable.ProjectID = '" & lv_ProjectID & "') "

            lv_sql = lv_sql & "UNION "

            lv_sql = lv_sql & "SELECT '.   Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            lv_sql = lv_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            lv_sql = lv_sql & "TransactionTable.PayID AS TranID "
            lv_sql = lv_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            lv_sql = lv_sql & "WHERE (TransactionTable.PayID IS NOT NULL) "
            lv_sql = lv_sql & "AND (TransactionTable.ProjectID = '" & lv_ProjectID & "') AND (Payment.PayMethod='3') "

            lv_sql = lv_sql & "UNION "

            lv_sql = lv_sql & "SELECT '.   Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            lv_sql = lv_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            lv_sql = lv_sql & "TransactionTable.PayID AS TranID "
            lv_sql = lv_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            lv_sql = lv_sql & "WHERE (TransactionTable.PayID IS NOT NULL) "
            lv_sql = lv_sql & "AND (TransactionTable.ProjectID = '" & lv_ProjectID & "') AND (Payment.PayMethod='6') "

            lv_sql = lv_sql & "UNION "

            lv_sql = lv_sql & "SELECT '.   Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            lv_sql = lv_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            lv_sql = lv_sql & "TransactionTable.PayID AS TranID "
            lv_sql = lv_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            lv_sql = lv_sql & "WHERE (TransactionTable.PayID IS NOT NULL) "
            lv_sql = lv_sql & "AND (TransactionTable.ProjectID = '" & lv_ProjectID & "') AND (Payment.PayMethod='4');"

            Dim lv_ds As DataTable = Nothing
            ' The count from above is overwritten before this value is passed as the fifth
            ' argument, so the counted total reaches the grid only through VirtualItemCount. Both
            ' branches below make the same call with the page number and the ddRows page size.
            fi_TotalRows = 1000
            ''18574-If sort is felt inside gf_GetDataTable the page number is always 0 after page is loaded.
            If Not Page.IsPostBack Then
                lv_ds = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lv_sql, PageNumber, ddRows.SelectedValue, fi_TotalRows, False)
            Else
                'sort is felt above  
                lv_ds = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lv_sql, PageNumber, ddRows.SelectedValue, fi_TotalRows, False)
            End If

            ' A Nothing result skips binding and leaves whatever the grid showed before.
            If Not lv_ds Is Nothing Then
                Dim dv As New DataView(lv_ds)

                ' The default order groups each invoice's rows by Invoice number, in date order
                ' within it. The view sorts only the rows returned for this page.
                dv.Sort = "Invoice, TranDate"
                ' A column sort replaces the default order entirely with the clicked expression.
                If fs_sortField <> "" Then
                    ' The sort direction is kept in this page's view state, so each sort flips it
                    ' only for the current user's page.
                    Dim lb_toggle As Boolean = (ViewState("fb_toggle") IsNot Nothing AndAlso CBool(ViewState("fb_toggle")))
                    ' With nothing stored yet, the first sort is ascending and stores True, so the
                    ' next sort, on the same header or another, is descending and the one after
                    ' that ascending again.
                    If (lb_toggle = True) Then
                        dv.Sort = fs_sortField & " DESC "
                    Else
                        dv.Sort = fs_sortField & " ASC "
                    End If
                    ViewState("fb_toggle") = Not lb_toggle

                End If
                ' DataSource stays a DataView, which ItemDataBound casts to read the table name.
                grdProjectHistory.DataSource = dv
                grdProjectHistory.DataBind()
            End If


        Catch ex As Exception
            ' A failure anywhere in counting, querying or binding hides the grid and shows the
            ' message in the total label.
            grdProjectHistory.Visible = False
            lblTotAmt.Text = "Project history could not be loaded."
        End Try

    End Sub
    ''' <summary>
    ''' Runs for every item created, header and footer included: the shading and relabel tests read
    ''' cell text for all of them, while totals are added for data items only. The cell indexes
    ''' assume the column order of the invoice query or of fp_MakeGridColumns. DataSource must be a
    ''' DataView, which every bind path here sets.
    ''' </summary>
    Protected Sub grdProjectHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectHistory.ItemDataBound
        If e.Item.Cells(0).Text = "Invoice" Then
            ''Shading color for diffentiating between multiple invoices
            e.Item.BackColor = System.Drawing.Color.AliceBlue
        End If
        'ie, a retainer that has been billed will have a BI value of 0 BI, or a retainer that has been applied to some invoice in the past will have a BI value of 0 even under retainer used 
        If e.Item.Cells(2).Text = "0" Then
            ' Only the displayed type text changes; the bound data row keeps its values.
            e.Item.Cells(0).Text = "Retainer"
        End If


        Select Case e.Item.ItemType
            Case System.Web.UI.WebControls.ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                Dim lv_table As String = String.Empty

                ' Rows of a table named WS are summed from Cells(3), the fourth column. When a
                ' sort in this request has set fi_SortVisited they are skipped, since the sort
                ' path does not zero the session total and would otherwise add the same amounts
                ' again.
                If CType(grdProjectHistory.DataSource(), System.Data.DataView).Table.TableName = "WS" Then
                    lv_table = CType(grdProjectHistory.DataSource(), System.Data.DataView).Table.TableName
                    If Me.fi_SortVisited = 0 AndAlso lv_table = "WS" Then
                        ' The total grows row by row: a row of 150 then one of -100 leave 50, and
                        ' the label is rewritten after each row with Decimal_Places digits.
                        Session("TotAmt_projcenter") += CDbl(e.Item.Cells(3).Text)
                        ' Display total 
                        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt_projcenter")), CInt(Session("Decimal_Places")), , , )

                    End If
                Else
                    lv_table = CType(grdProjectHistory.DataSource(), System.Data.DataView).Table.TableName
                    ' The PurchaseOrder and VendorBills tables both carry Amount as their ninth
                    ' column, so Cells(8) holds the amount in either view.
                    If lv_table = "PurchaseOrder" Then
                        Session("TotAmt_projcenter") += CDbl(e.Item.Cells(8).Text)
                        ' Display total 
                        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt_projcenter")), CInt(Session("Decimal_Places")), , , )
                    ElseIf lv_table = "VendorBills" Then
                        Session("TotAmt_projcenter") += CDbl(e.Item.Cells(8).Text)
                        ' Display total 
                        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt_projcenter")), CInt(Session("Decimal_Places")), , , )
                    End If

                End If
        End Select

    End Sub

    Protected Sub grdProjectHistory_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles grdProjectHistory.PageIndexChanged
        ' The new index is passed on as the page to fetch, after the total is zeroed for the rows
        ' about to bind.
        grdProjectHistory.CurrentPageIndex = e.NewPageIndex
        ' The session total is reset here, so the total shows the amounts of the page shown.
        Session("TotAmt_projcenter") = 0
        fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddRows.SelectedIndexChanged
        ' A new page size returns to the first page, since the old index can lie past the last
        ' page at the new size: page index 4 at 10 rows per page starts at row 41, which is on the
        ' first page at 50 rows. fp_FillHistoryGrid reads the size from ddRows itself.
        grdProjectHistory.CurrentPageIndex = 0
        fp_FillHistoryGrid()
    End Sub

    Protected Sub grdProjectHistory_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles grdProjectHistory.SortCommand
        ' Marks this request as a sort so ItemDataBound does not add amounts. It then stores the
        ' clicked expression and refills the invoice query at the current page, whichever option
        ' is selected.
        fi_SortVisited = -1

        fs_sortField = e.SortExpression
        fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)

    End Sub

    ''' <summary>
    ''' Rebuilds the grid for the chosen option by matching the item text: the literal Invoices, the
    ''' purchase order label, or the vendor label plus " Bill", as fp_DisplayCustomLabels wrote
    ''' them. If none match, the grid stays as it was and only the total label is rewritten. Apart
    ''' from lv_check, fp_radiobutton_indexchanged repeats this, so a change to a view's build
    ''' belongs in both.
    ''' </summary>
    Protected Sub rblProjectHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rblProjectHistory.SelectedIndexChanged
        '' Like GP; call to generate the grid 
        If rblProjectHistory.Text = "Invoices" Then
            ' Paging is on only for the invoice view; the other two views bind all their rows at
            ' once.
            grdProjectHistory.AllowPaging = True
            Session("TotAmt_projcenter") = 0
            fp_FillHistoryGrid()
        ElseIf rblProjectHistory.Text = Session("PurchaseOrder_CustomLabel") Then
            grdProjectHistory.AllowPaging = False
            ' The dataset is rebuilt from the database on every selection, then the columns are
            ' regenerated from the PurchaseOrder table before binding.
            GetVendorBillsAndPurchaseOrders()
            grdProjectHistory.DataSource = Nothing
            fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))
            _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
            ' Zeroed just before DataBind so ItemDataBound sums this view's Amount cells from
            ' zero.
            Session("TotAmt_projcenter") = 0
            If Not _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder") Is Nothing Then
                Dim nvx As New DataView(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))

                nvx.Sort = "PONumber, PODate"
                If fs_sortField <> "" Then
                    If (fb_toggle = True) Then
                        nvx.Sort = fs_sortField
                    Else
                        nvx.Sort = fs_sortField
                    End If
                    fb_toggle = Not fb_toggle

                End If
                ' The view is limited to the session project, with the ID trimmed and its quotes
                ' doubled for DataView expression syntax.
                nvx.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
                grdProjectHistory.DataSource = nvx
                grdProjectHistory.DataBind()
            End If
        ElseIf rblProjectHistory.Text = Session("VNDRCustonLabel") & " Bill" Then
            ' Same steps as the purchase order branch, driven by the VendorBills table and ordered
            ' by bill number and date.
            grdProjectHistory.AllowPaging = False
            GetVendorBillsAndPurchaseOrders()
            grdProjectHistory.DataSource = Nothing
            fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))
            _dsVendorBillsAndPruchaseOrder.Tables("VendorBills").DefaultView.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
            Session("TotAmt_projcenter") = 0
            If Not _dsVendorBillsAndPruchaseOrder.Tables("VendorBills") Is Nothing Then
                Dim nvx As New DataView(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))

                nvx.Sort = "BillNumber, BillDate"
                If fs_sortField <> "" Then
                    If (fb_toggle = True) Then
                        nvx.Sort = fs_sortField
                    Else
                        nvx.Sort = fs_sortField
                    End If
                    fb_toggle = Not fb_toggle

                End If
                nvx.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
                grdProjectHistory.DataSource = nvx
                grdProjectHistory.DataBind()
            End If
        End If
        ' Display total 
        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt_projcenter")), CInt(Session("Decimal_Places")), , , )

    End Sub

    ''' <summary>
    ''' Clears and refills _dsVendorBillsAndPruchaseOrder with two tables for the session project.
    ''' PurchaseOrder has one row per project and PO number, with summed units, received units and
    ''' amount and a receipt status. VendorBills has one row per bill, with summed time and expense
    ''' amounts and a billing status. Callers read both tables by name right after this returns.
    ''' </summary>
    Private Sub GetVendorBillsAndPurchaseOrders()
        Dim ldpt_PurchaseOrder As DataTable
        Dim lds_VendorBills As DataTable

        Dim l_dataadapter As OleDbDataAdapter
        Dim lv_ProjectID As String = Session("ProjectID_projcenter")
        Dim lv_min_statDEfault As String, lv_max_statDEfault As String
        '' Get amounts for each record for a project
        Dim ldpt_Received As New DataTable
        Dim l_sql_string As String = ""
        Dim lv_ProjectID_Sql As String = (lv_ProjectID & "").Replace("'", "''")
        ' Clearing first makes the table added next Tables(0), which the rename below relies on.
        _dsVendorBillsAndPruchaseOrder.Tables.Clear()
        ' Grouping by PODetailID gives one row per detail line, with MAX picking that line's other
        ' values. Amount is units times rate summed over the line. Status and UR start as
        ' placeholders filled in the loop below.
        l_sql_string = "SELECT MAX(PurchaseOrder.PONumber) AS PONumber, MAX(PurchaseOrder.VendorID) AS VendorID, MAX(PurchaseOrder.ClientID) AS ClientID, MAX(PurchaseOrder.PODate) AS PODate, "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' For the SQL provider the ID is cast to text before MAX, so the column arrives as a
            ' string.
            l_sql_string = l_sql_string & "MAX(CAST(PurchaseOrderDetail.PODetailID AS VARCHAR(100))) "

        Else
            l_sql_string = l_sql_string & "MAX(PurchaseOrderDetail.PODetailID) "

        End If
        l_sql_string = l_sql_string & "AS PODetailID, MAX(PurchaseOrderDetail.ProjectID) AS ProjectID, SUM(PurchaseOrderDetail.Units) AS Units, SUM(PurchaseOrderDetail.Units * PurchaseOrderDetail.Rate) AS Amount, "
        l_sql_string = l_sql_string & "'' AS Status, 0 AS UR FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID = PurchaseOrderDetail.POID) "
        l_sql_string = l_sql_string & "WHERE PurchaseOrderDetail.ProjectID = '" & lv_ProjectID_Sql & "' "
        l_sql_string = l_sql_string & "GROUP BY PurchaseOrderDetail.PODetailID;"
        ldpt_PurchaseOrder = New DataTable

        l_dataadapter = New OleDbDataAdapter(l_sql_string, CType(Session("cnGlobal"), OleDbConnection))
        l_dataadapter.Fill(ldpt_PurchaseOrder)

        _dsVendorBillsAndPruchaseOrder.Tables.Add(ldpt_PurchaseOrder)


        _dsVendorBillsAndPruchaseOrder.Tables(0).TableName = "PurchaseOrder"
        ldpt_PurchaseOrder = Nothing
        l_dataadapter.Dispose()

        ' Received units are summed per detail line across all its receipts, for lines of this
        ' project only.
        l_sql_string = "SELECT  PurchaseOrderReceived.PODetailID, SUM(UnitsReceived) AS UR FROM PurchaseOrderReceived INNER JOIN PurchaseOrderDetail "
        l_sql_string = l_sql_string & "ON PurchaseOrderReceived.PODetailID = PurchaseOrderDetail.PODetailID "
        l_sql_string = l_sql_string & "WHERE PurchaseOrderDetail.ProjectID = '" & lv_ProjectID_Sql & "' "
        l_sql_string = l_sql_string & "GROUP BY PurchaseOrderReceived.PODetailID;"

        ldpt_Received.TableName = "PurchaseOrderReceived"
        ldpt_Received = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sql_string, 1, CShort(fi_TotalRows), 10, False)

        Dim lav_dr_h As DataRow
        Dim lav_dr As DataRow
        Dim lv_SumOfUR As Decimal
        ' Case-insensitive matching applies to Select on the dataset's tables, such as the PO
        ' number match in the grouping loop below.
        _dsVendorBillsAndPruchaseOrder.CaseSensitive = False
        ' Each detail line gets its received total and a status. Nothing received is Open,
        ' received equal to ordered is Closed, and less than ordered is Partially Received. For
        ' example, 10 ordered with receipts of 3 and 1 gives UR 4 and Partially Received; if
        ' receipts exceed the order, Status keeps its empty placeholder.
        For Each dr As DataRow In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Rows
            lv_SumOfUR = 0
            For Each drProjectDetailHeader As DataRow In ldpt_Received.Select("PODetailID='" & dr("PODetailID").ToString & "'")
                lv_SumOfUR = lv_SumOfUR + Decimal.Parse(drProjectDetailHeader("UR").ToString)


            Next

            If lv_SumOfUR = 0 Then
                dr("Status") = "Open"
            ElseIf Decimal.Parse(dr("Units").ToString) = lv_SumOfUR Then
                dr("Status") = "Closed"
            ElseIf Decimal.Parse(dr("Units").ToString) > lv_SumOfUR Then
                dr("Status") = "Partially Received"
            End If
            dr("UR") = lv_SumOfUR

        Next
        ' A typed table takes the regrouped rows, one per project and PO number, and takes over
        ' the PurchaseOrder name once the original is removed.
        Dim ltbl_ProjectDetailReceivedGrouped As New DataTable("PurchaseOrder")
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("PONumber", GetType(String))
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("VendorID", GetType(String))
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("ClientID", GetType(String))

        ltbl_ProjectDetailReceivedGrouped.Columns.Add("PODate", GetType(DateTime))
        Dim lav_nr_received_h As DataRow
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("PODetailID", GetType(Guid))
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("ProjectID", GetType(String))
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("Units", GetType(Decimal))
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("UR", GetType(Decimal))
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("Amount", GetType(Decimal))
        ltbl_ProjectDetailReceivedGrouped.Columns.Add("Status", GetType(String))
        ' ToTable(True, ...) yields the distinct ProjectID and PONumber pairs; each pair becomes
        ' one output row.
        For Each lav_dr_h In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.ToTable(True, "ProjectID", "PONumber").Rows
            lav_nr_received_h = ltbl_ProjectDetailReceivedGrouped.NewRow
            lav_nr_received_h("UR") = 0
            lav_nr_received_h("Units") = 0
            lav_nr_received_h("Amount") = 0
            ' Units, UR and Amount are summed over the pair's detail lines. The descriptive
            ' fields, PODetailID included, are overwritten on each pass, so the last matching
            ' line's values remain. Quotes are doubled for the Select expression.
            For Each lav_dr In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Select("ProjectID='" & lav_dr_h("ProjectID").ToString.Replace("'", "''") & "' AND PONumber='" & lav_dr_h("PONumber").ToString.Replace("'", "''") & "'")


                lav_nr_received_h("Units") = lav_nr_received_h("Units") + Decimal.Parse(lav_dr("Units").ToString)

                lav_nr_received_h("UR") = lav_nr_received_h("UR") + Decimal.Parse(lav_dr("UR").ToString)
                lav_nr_received_h("Amount") = lav_nr_received_h("Amount") + Decimal.Parse(lav_dr("Amount").ToString)
                lav_nr_received_h("PODetailID") = lav_dr("PODetailID")
                lav_nr_received_h("PONumber") = lav_dr("PONumber").ToString
                lav_nr_received_h("VendorID") = lav_dr("VendorID").ToString
                lav_nr_received_h("ClientID") = lav_dr("ClientID").ToString
                lav_nr_received_h("PODate") = lav_dr("PODate").ToString
                lav_nr_received_h("ProjectID") = lav_dr("ProjectID").ToString
            Next
            '' See if any of hte descendats have received goods

            If Decimal.Parse(lav_nr_received_h("UR").ToString) = 0 Then
                ' Same rule as for detail lines, applied to the PO totals. Two lines of 5 units
                ' with 5 and 0 received give Units 10 and UR 5, so Partially Received; Open here
                ' means nothing was received on any line.
                lav_nr_received_h("Status") = "Open"
            ElseIf Decimal.Parse(lav_nr_received_h("Units").ToString) = Decimal.Parse(lav_nr_received_h("UR").ToString) Then
                lav_nr_received_h("Status") = "Closed"
            ElseIf Decimal.Parse(lav_nr_received_h("Units").ToString) > Decimal.Parse(lav_nr_received_h("UR").ToString) Then
                lav_nr_received_h("Status") = "Partially Received"
            End If
            ltbl_ProjectDetailReceivedGrouped.Rows.Add(lav_nr_received_h)

        Next
        ' The original must be removed before the grouped table is added, as a DataSet rejects two
        ' tables with the same name.
        _dsVendorBillsAndPruchaseOrder.Tables.Remove("PurchaseOrder")
        _dsVendorBillsAndPruchaseOrder.Tables.Add(ltbl_ProjectDetailReceivedGrouped)

        ' Two grouped queries joined by UNION give per-bill amounts from time entries and from
        ' expense log rows, each limited to the project's own entries. A bill with both kinds
        ' yields one row per source, merged in the loop below. Status here is the constant Not
        ' Billed and is not copied into the final table.
        l_sql_string = "SELECT "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            l_sql_string = l_sql_string & "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "

        Else
            l_sql_string = l_sql_string & "MAX(VendorBill.VendorBillID) "

        End If
        l_sql_string = l_sql_string & "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            l_sql_string = l_sql_string & "MAX(CAST(TimeEntry.TransactionID AS VARCHAR(100))) "

        Else
            l_sql_string = l_sql_string & "MAX(TimeEntry.TransactionID) "

        End If
        l_sql_string = l_sql_string & "AS TransactionID, MAX(TimeEntry.TEBillStatus) AS TEBillStatus, "
        ' Each time entry's charge is WUD × hours × bill rate, plus three tax percentages of that
        ' base: WUD 1, 2 hours at 50 and taxes of 5, 0 and 0 give 100 + 5 = 105.
        l_sql_string = l_sql_string & "SUM(((TimeEntry.WUD * TEHours * TEBillRate) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax1) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax2) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax3) / 100))) AS Amount "
        l_sql_string = l_sql_string & "FROM VendorBill, TimeEntry WHERE (VendorBill.VendorBillID = TimeEntry.VendorBillID) "

        l_sql_string = l_sql_string & "AND (TimeEntry.ProjectID = '" & lv_ProjectID_Sql & "') "
        l_sql_string = l_sql_string & "GROUP BY VendorBill.VendorBillID "

        l_sql_string = l_sql_string & "UNION SELECT "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            l_sql_string = l_sql_string & "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "

        Else
            l_sql_string = l_sql_string & "MAX(VendorBill.VendorBillID) "

        End If
        l_sql_string = l_sql_string & "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            l_sql_string = l_sql_string & "MAX(CAST(ExpenseLog.TransactionID AS VARCHAR(100))) "

        Else
            l_sql_string = l_sql_string & "MAX(ExpenseLog.TransactionID) "

        End If
        ' Expense rows return ELBilled under the TEBillStatus name so both halves of the UNION
        ' have matching columns.
        l_sql_string = l_sql_string & "AS TransactionID, MAX(ExpenseLog.ELBilled) AS TEBillStatus, SUM(ExpenseLog.ELChgAmt) AS Amount "
        l_sql_string = l_sql_string & "FROM VendorBill, ExpenseLog WHERE (VendorBill.VendorBillID = ExpenseLog.VendorBillID) "

        l_sql_string = l_sql_string & "AND (ExpenseLog.ProjectID = '" & lv_ProjectID_Sql & "') "
        l_sql_string = l_sql_string & "GROUP BY VendorBill.VendorBillID;"

        ' The result replaces the received-units table in ldpt_Received, which the PO grouping has
        ' finished using.
        ldpt_Received = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sql_string, 1, CShort(fi_TotalRows), 10, False)

        Dim ldt_VendorBill As New DataTable("VendorBills")

        ldt_VendorBill.Columns.Add("BillNumber", GetType(String))
        ldt_VendorBill.Columns.Add("VendorID", GetType(String))
        ldt_VendorBill.Columns.Add("BillDate", GetType(DateTime))
        ldt_VendorBill.Columns.Add("BillDueDate", GetType(DateTime))
        ldt_VendorBill.Columns.Add("VendorBillID", GetType(Guid))
        ldt_VendorBill.Columns.Add("TransactionID", GetType(Guid))
        ldt_VendorBill.Columns.Add("TEBillStatus", GetType(String))
        ldt_VendorBill.Columns.Add("ProjectID", GetType(String))
        ldt_VendorBill.Columns.Add("Amount", GetType(Decimal))
        ldt_VendorBill.Columns.Add("Status", GetType(String))


        Dim ldt_Distinct_VendorBill As New DataTable
        ' Distinct bill IDs drive the merge, so each bill gets exactly one output row.
        ldt_Distinct_VendorBill = ldpt_Received.DefaultView.ToTable(True, "VendorBillID")


        Dim lav_nr_h As DataRow
        Dim lav_SumOfTransactionAmt As Decimal
        For Each lav_dr_h In ldt_Distinct_VendorBill.Rows
            lav_nr_h = ldt_VendorBill.NewRow
            lav_SumOfTransactionAmt = 0
            ' The bill's descriptive fields are copied from each of its rows, keeping the last,
            ' while the amounts of all its rows are added: 105 of time and 20 of expense give 125.
            For Each lav_dr In ldpt_Received.Select("VendorBillID='" & lav_dr_h("VendorBillID").ToString & "'")
                lav_nr_h("VendorBillID") = lav_dr("VendorBillID")
                lav_nr_h("BillNumber") = lav_dr("BillNumber")
                lav_nr_h("VendorID") = lav_dr("VendorID")
                lav_nr_h("BillDate") = lav_dr("BillDate")
                lav_nr_h("BillDueDate") = lav_dr("BillDueDate")
                lav_nr_h("TransactionID") = lav_dr("TransactionID")
                lav_nr_h("TEBillStatus") = lav_dr("TEBillStatus")
                lav_SumOfTransactionAmt = lav_SumOfTransactionAmt + Decimal.Parse(lav_dr("Amount").ToString)
            Next
            lav_nr_h("Amount") = lav_SumOfTransactionAmt
            ' ProjectID comes from the untrimmed session value rather than the query, since every
            ' source row was already limited to this project.
            lav_nr_h("ProjectID") = lv_ProjectID
            ldt_VendorBill.Rows.Add(lav_nr_h)
        Next

        '' so that time and other expense is calculated for all expenst


        '' 1. For VendorBills
        lds_VendorBills = New DataTable

        ' An error on one bill leaves that bill's status empty, and lookups go on for the
        ' remaining bills.
        For Each dr As DataRow In ldt_VendorBill.Rows
            Try
                ' The bill's status follows the MIN and MAX of its TimeExpense TEBillStatus
                ' values, as the comment below lists; any other pair leaves Status empty. The GUID
                ' literal is written '{...}' for the SQL provider and {guid {...}} for JET.
                l_sql_string = "SELECT MIN(TimeExpense.TEBillStatus) AS BS_MIN,MAX( TimeExpense.TEBillStatus) AS BS_MAX "
                l_sql_string = l_sql_string & "FROM TimeExpense WHERE VendorBillID="
                If UCase(Session("gs_DataProvider")) = "JET" OrElse UCase(Session("gs_DataProvider")) = "SQL" Then
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        l_sql_string = l_sql_string & "'{" & dr("VendorBillID").ToString & "}';"
                    Else
                        l_sql_string = l_sql_string & " {guid {" & dr("VendorBillID").ToString & "}};"
                    End If
                End If
                'Status = MIN(TEBillStatus) & MAX(TEBillStatus)
                'N+P = Partially Billed
                'P+P = Billed
                'N+N = Not Billed

                lds_VendorBills = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), l_sql_string, 1, CShort(fi_TotalRows), 10, False)
                If lds_VendorBills.Rows.Count > 0 Then

                    ' Appending "" turns a DBNull MIN or MAX into an empty string, so a bill with
                    ' no matching rows fits none of the status pairs.
                    lv_min_statDEfault = lds_VendorBills.Rows(0).Item("BS_MIN") & ""

                    lv_max_statDEfault = lds_VendorBills.Rows(0).Item("BS_MAX") & ""
                    If lv_min_statDEfault = "N" AndAlso lv_max_statDEfault = "P" Then
                        dr("Status") = "Partially Billed"
                    ElseIf lv_min_statDEfault = "P" AndAlso lv_max_statDEfault = "P" Then
                        dr("Status") = "Billed"
                    ElseIf lv_min_statDEfault = "N" AndAlso lv_max_statDEfault = "N" Then
                        dr("Status") = "Not Billed"
                    End If
                End If

            Catch ex As Exception
            End Try
        Next

        ' Added only after every status lookup, so callers receive the finished VendorBills table.
        _dsVendorBillsAndPruchaseOrder.Tables.Add(ldt_VendorBill)

    End Sub

    ''' <summary>
    ''' Derives read flags for vendor bills and purchase orders from the security settings, then
    ''' enables or disables the three radio options and builds the grid for the one it selects.
    ''' Security applies only when gb_SecurityOn is True and the user is not SUPERVISOR. Any
    ''' exception is swallowed; if it comes before the grid is built, lv_check stays 0.
    ''' </summary>
    Private Sub fp_implementsecruity()
        'Check for security

        ' Initialize all to true so that if Session is not Nothing  we will get value in Session
        ' Else will return default value.
        Session("giVB_AllowRead_pc") = True
        ' Both flags default to allowed, so only an explicit 0 read digit below revokes access.
        Session("giPurchaseOrder_AllowRead_pc") = True

        Dim lv_loop As Short
        Dim lv_i As Short
        Dim lv_j As Integer

        Dim arPermissions(12) As Byte
        Dim arPermissions_PO(14) As Byte

        Try
            ' And evaluates both sides, so gs_UserID is read even when security is off; a missing
            ' user ID throws into the Catch before any option is selected.
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                Dim ls_result As String
                For lv_loop = 0 To 12
                    ' Every slot starts as 1, so permissions missing from a short settings string
                    ' count as allowed.
                    arPermissions(lv_loop) = "1"
                Next

                ls_result = gf_GetSecuritySettings(46, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
                ' Empty slots between separators become 1. Three passes are needed because each
                ' Replace skips overlapping matches: "|0|||" becomes "|0|1||" after one pass and
                ' "|0|1|1|" after the next.
                ls_result = ls_result.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(ls_result, 1) = "|" Then
                    ' Mid with length minus 2 drops the first and last characters, so "|0|1|1|"
                    ' becomes "0|1|1", with a digit at every even index.
                    ls_result = Mid(ls_result, 2, (ls_result.Length - 2))
                End If

                ' Each even index holds one digit, which goes into the next slot, so "0|1|1" fills
                ' slots 0, 1 and 2 with 0, 1 and 1. A character that is not a digit fails CByte,
                ' and the slot keeps the 1 written by the first Try.
                For lv_loop = 0 To CShort(Len(Trim(ls_result)) - 1) Step 2
                    Try
                        arPermissions(lv_i) = CByte("1")
                    Catch
                    End Try
                    Try
                        arPermissions(lv_i) = CByte(ls_result.Substring(lv_loop, 1))
                    Catch
                    End Try
                    lv_i = lv_i + 1
                Next

                'The first item on the array is the Read permission 		
                'arPermissions(0) contains the first permission type

                If arPermissions(0) = 0 Then 'Read Permission

                    Session("giVB_AllowRead_pc") = False
                End If
                For lv_loop = 0 To 14
                    arPermissions_PO(lv_loop) = "1"
                Next
                ' The purchase order settings are cleaned the same way; its read flag also comes
                ' from slot 0, which holds the first character of the cleaned string.
                ls_result = gf_GetSecuritySettings(44, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True, False)
                ls_result = ls_result.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(ls_result, 1) = "|" Then
                    ls_result = Mid(ls_result, 2, (ls_result.Length - 2))
                End If

                For lv_j = 0 To Len(Trim(ls_result)) - 1 Step 2
                    Try
                        arPermissions_PO(lv_j) = CByte("1")
                    Catch
                    End Try
                    Try

                        arPermissions_PO(lv_j) = CByte(ls_result.Substring(lv_j, 1))
                    Catch
                    End Try

                    lv_j = lv_j + 1
                Next

                'The first item on the array is the Read permission 
                'arPermissions(0) contains the first permission type

                If arPermissions_PO(0) = 0 Then 'Read Permission
                    Session("giPurchaseOrder_AllowRead_pc") = False
                End If

                ' Each option is disabled unless both its main security flag and its read flag are
                ' True. Allowed options overwrite SelectedIndex in turn, so the last allowed one
                ' wins: with all three allowed, the vendor bill view is selected and built.
                If Not Session("MainSecurity_IR") = True Then
                    rblProjectHistory.Items(0).Enabled = False
                ElseIf Not Session("AllowRead_IR") = True Then
                    rblProjectHistory.Items(0).Enabled = False
                Else
                    rblProjectHistory.SelectedIndex = 0
                End If
                If Not Session("MainSecurity_PurchaseOrder") = True Then
                    rblProjectHistory.Items(1).Enabled = False
                ElseIf Not Session("giPurchaseOrder_AllowRead_pc") = True Then
                    rblProjectHistory.Items(1).Enabled = False
                Else
                    rblProjectHistory.SelectedIndex = 1
                End If
                If Not Session("MainSecurity_VendorBill") = True Then
                    rblProjectHistory.Items(2).Enabled = False
                ElseIf Not Session("giVB_AllowRead_pc") = True Then
                    rblProjectHistory.Items(2).Enabled = False
                Else
                    rblProjectHistory.SelectedIndex = 2
                End If
                ' Builds the grid for the chosen option now; lv_check then stops Page_Load from
                ' replacing it with the invoice grid.
                fp_radiobutton_indexchanged()
                lv_check = 1
            Else
                ' Without security the Invoices option is selected and lv_check stays 0, so
                ' Page_Load fills the invoice grid.
                rblProjectHistory.SelectedIndex = 0
            End If
        Catch

        End Try
    End Sub
    ''' <summary>
    ''' Same view selection as the radio list's change handler, called by the security check on
    ''' first load. That call comes before fp_DisplayCustomLabels in Page_Load, so items 1 and 2
    ''' still carry their markup text when compared with the session labels.
    ''' </summary>
    Private Sub fp_radiobutton_indexchanged()
        '' Like GP; call to generate the grid 
        If rblProjectHistory.Text = "Invoices" Then
            grdProjectHistory.AllowPaging = True
            Session("TotAmt_projcenter") = 0
            fp_FillHistoryGrid()
        ElseIf rblProjectHistory.Text = Session("PurchaseOrder_CustomLabel") Then
            grdProjectHistory.AllowPaging = False
            GetVendorBillsAndPurchaseOrders()
            grdProjectHistory.DataSource = Nothing
            fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))
            _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
            Session("TotAmt_projcenter") = 0
            If Not _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder") Is Nothing Then
                Dim nvx As New DataView(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))

                nvx.Sort = "PONumber, PODate"
                If fs_sortField <> "" Then
                    If (fb_toggle = True) Then
                        nvx.Sort = fs_sortField
                    Else
                        nvx.Sort = fs_sortField
                    End If
                    fb_toggle = Not fb_toggle

                End If
                nvx.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
                grdProjectHistory.DataSource = nvx
                grdProjectHistory.DataBind()
            End If
        ElseIf rblProjectHistory.Text = Session("VNDRCustonLabel") & " Bill" Then
            grdProjectHistory.AllowPaging = False
            GetVendorBillsAndPurchaseOrders()
            grdProjectHistory.DataSource = Nothing
            fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))
            _dsVendorBillsAndPruchaseOrder.Tables("VendorBills").DefaultView.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
            Session("TotAmt_projcenter") = 0
            If Not _dsVendorBillsAndPruchaseOrder.Tables("VendorBills") Is Nothing Then
                Dim nvx As New DataView(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))

                nvx.Sort = "BillNumber, BillDate"
                If fs_sortField <> "" Then
                    If (fb_toggle = True) Then
                        nvx.Sort = fs_sortField
                    Else
                        nvx.Sort = fs_sortField
                    End If
                    fb_toggle = Not fb_toggle

                End If
                nvx.RowFilter = "ProjectID='" & Session("ProjectID_projcenter").ToString.Trim.Replace("'", "''") & "'"
                grdProjectHistory.DataSource = nvx
                grdProjectHistory.DataBind()
            End If
        Else
            ' No option text matched, so lv_check is set to keep Page_Load from filling the
            ' invoice grid, and the grid stays unbound.
            lv_check = 1
        End If
        ' Display total 
        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt_projcenter")), CInt(Session("Decimal_Places")), , , )
    End Sub

    ''' <summary>
    ''' Wires the help link and button on every request. The button's onclick returns false, so
    ''' clicking it opens help without posting the page back.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_history_tab.htm','false')")
        btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_center_history_tab.htm','false');return false;")

    End Sub

End Class
