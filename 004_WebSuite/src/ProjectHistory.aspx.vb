' Shows a project's history in one grid, switching between an invoice ledger, purchase orders and
' vendor bills according to the radio list. On first load the page checks the session, sets the
' labels, fills the invoice ledger and sets the opening-balance button. The invoice view is
' rebuilt from one UNION query on each page, size or sort change. The purchase order and vendor
' bill views come from GetVendorBillsAndPurchaseOrders, which fills the shared dataset that the
' radio handler then binds. Session("TotAmt") is a running total that the row-binding handler adds
' to and the label shows, so each view resets it before binding.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Partial Public Class ProjectHistory
    Inherits System.Web.UI.Page

    Dim f_ds As New DataSet
    ''' <summary>
    ''' Plain field, so it is empty at the start of every request. Only the sort handler sets it
    ''' before a refill, so the sort code in the fill methods only runs during that refill.
    ''' </summary>
    Dim fs_sortField As String = String.Empty
    ''' <summary>
    ''' The sort direction, kept in the page's view state, so each sort flips it only for the
    ''' user's own page.
    ''' </summary>
    Private Property fb_toggle As Boolean
        Get
            ' A missing entry reads as False, so the first sort after load is descending. The flag
            ' is shared by all columns, so clicking a new column continues the alternation rather
            ' than restarting it.
            Return ViewState("fb_toggle") IsNot Nothing AndAlso CBool(ViewState("fb_toggle"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_toggle") = value
        End Set
    End Property
    ''' <summary>
    ''' Rebuilt from scratch by each call to GetVendorBillsAndPurchaseOrders. It holds the tables
    ''' named "PurchaseOrder" and "VendorBills" that the radio handler binds by name.
    ''' </summary>
    Public _dsVendorBillsAndPruchaseOrder As New DataSet
    Dim fi_TotalRows As Integer
    ''' <summary>
    ''' Reset to 0 on every request. The sort handler sets it to -1 so that rows rebound during a
    ''' sort are not added again to Session("TotAmt").
    ''' </summary>
    Dim fi_SortVisited As Short = 0

#Region "Declarations"
#End Region
#Region "Page_Load"

    ''' <summary>
    ''' Runs before any control event, so a failed session check stops every postback handler as
    ''' well.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Verify that the current user has access to this page
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        'Check to see whether this is an initial load of the page or a post back
        If Not Me.Page.IsPostBack Then
            ' The total must start at zero before the first bind, because ItemDataBound adds each
            ' bound row's amount to it.
            Session("TotAmt") = 0
            fp_DisplayCustomLabels()
            fp_FillHistoryGrid()
            ' Selecting the first option keeps the radio list in step with the invoice ledger that
            ' has just been bound.
            rblProjectHistory.SelectedIndex = 0
            fp_CheckInvoiceWithBalance()

        End If
    End Sub
#End Region

#Region "Page_Functions"

    ''' <summary>
    ''' Sets the opening-balance button's caption and popup target from the project's IsBBF
    ''' transactions.
    ''' </summary>
    Private Sub fp_CheckInvoiceWithBalance()
        Dim ls_InvNum As String = ""
        ' Sorting by invoice number in descending order makes the scalar return the highest such
        ' number when several exist.
        Dim ls_sqlStatement As String = "SELECT TransactionInvNum FROM TransactionTable WHERE ProjectID='" & Replace(Session("ProjectID") & "", "'", "''") & "' AND IsBBF=-1 ORDER BY TransactionInvNum DESC;"
        ls_InvNum = gf_ExecuteQueryScalar(ls_sqlStatement, CType(Session("CnGlobal"), OleDbConnection))
        ' If an invoice is found, the caption's "Enter" becomes "Edit"; if not, it goes back. Each
        ' Replace does nothing when its word is missing, so repeated calls are harmless.
        If ls_InvNum <> "" Then
            btnOpeningBalance.Text = btnOpeningBalance.Text.Replace("Enter", "Edit")
        Else
            btnOpeningBalance.Text = btnOpeningBalance.Text.Replace("Edit", "Enter")
        End If
        ' The popup receives the invoice number in its query string. When no invoice was found,
        ' the parameter is sent empty.
        btnOpeningBalance.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Billing/CreateManualInvoice.aspx?fBBFInvNum=" & ls_InvNum & "','" & "CreateMI" & "','status=0,top=230,left=212,toolbar=0,height=710,scrollbars=0,resizable=0, width=810');Nwnd.focus();")

    End Sub
    ''' <summary>
    ''' Rebuilds the grid's bound columns from a table's schema. It is used for the purchase order
    ''' and vendor bill views, whose tables are built in GetVendorBillsAndPurchaseOrders.
    ''' </summary>
    Private Sub fp_MakeGridColumns(ByVal dt As DataTable)
        Dim I As Integer
        Dim bndcolumn As BoundColumn
        Dim II As Integer

        ' Removing index 0 once for each original column empties the collection. Removing by a
        ' rising index would skip columns as the collection shrinks.
        For II = 0 To grdProjectHistory.Columns.Count - 1
            grdProjectHistory.Columns.RemoveAt(0)
        Next

        For I = 0 To dt.Columns.Count - 1
            ' A column captioned "Sel" gets no grid column at all. Hidden columns still get one,
            ' so cell positions match the table's column order.
            If dt.Columns.Item(I).Caption <> "Sel" Then
                bndcolumn = New Global.System.Web.UI.WebControls.BoundColumn()
                bndcolumn.HeaderText = dt.Columns.Item(I).Caption
                bndcolumn.DataField = dt.Columns.Item(I).ColumnName
                ' These columns are bound but hidden, so their values stay in each row's cells
                ' without being shown.
                If dt.Columns.Item(I).ColumnName = "ClientID" Or _
                    dt.Columns.Item(I).ColumnName = "PODetailID" Or _
                    dt.Columns.Item(I).ColumnName = "Units" Or _
                    dt.Columns.Item(I).ColumnName = "UR" Or _
                    dt.Columns.Item(I).ColumnName = "ProjectID" Then
                    bndcolumn.Visible = False
                Else
                    bndcolumn.Visible = True
                End If

                ' For vendor bills this visibility rule replaces the one above. Every column not
                ' listed here is shown, including ClientID, Units and UR if present.
                If dt.TableName = "VendorBills" Then
                    If dt.Columns.Item(I).ColumnName = "VendorBillID" Or _
                    dt.Columns.Item(I).ColumnName = "TransactionID" Or _
                    dt.Columns.Item(I).ColumnName = "TEBillStatus" Or _
                    dt.Columns.Item(I).ColumnName = "ProjectID" Then
                        bndcolumn.Visible = False
                    Else
                        bndcolumn.Visible = True
                    End If
                End If
                ' Dates show as short dates and decimals as currency. For example, Amount 1234.5
                ' renders with the culture's currency symbol and separators.
                If dt.Columns.Item(I).DataType Is System.Type.GetType("System.DateTime") Then
                    bndcolumn.DataFormatString = "{0:d}"
                End If
                If dt.Columns.Item(I).DataType Is System.Type.GetType("System.Decimal") Then
                    bndcolumn.DataFormatString = "{0:c}"
                End If
                grdProjectHistory.Columns.Add(bndcolumn)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the session's custom entity names into the headings and the radio list. Any exception
    ''' is swallowed, so a missing session value or too few list items just leaves the markup text.
    ''' </summary>
    Private Sub fp_DisplayCustomLabels()

        Try
            lblProjHistory.Text = Session("gs_Project_CusLabels_0") & " History:"
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                If Session("ProjectID") & "" <> "" Then
                    lblProjID.Text = Session("gs_Project_CusLabels_0") & " ID : " & Session("ProjectID")
                End If
                If Session("ProjectName") & "" <> "" Then
                    lblProjName.Text = Session("gs_Project_CusLabels_0") & " Name : " & Session("ProjectName")
                End If
            End If

            If Session("PurchaseOrder_CustomLabel") & "" <> "" Then
                ' The radio handler compares the selected value with these same session strings,
                ' so the text set here decides which branch runs.
                rblProjectHistory.Items(1).Text = Session("PurchaseOrder_CustomLabel")
            End If
            If Session("VNDRCustonLabel") & "" <> "" Then
                ' The " Bill" suffix must match the comparison in
                ' rblProjectHistory_SelectedIndexChanged.
                rblProjectHistory.Items(2).Text = Session("VNDRCustonLabel") & " Bill"
            End If
        Catch ex As Exception

        End Try
    End Sub

    'Populates Project History grid
    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)
        ' Page size comes from the rows dropdown, which must hold a whole number.
        grdProjectHistory.PageSize = CInt(ddRows.SelectedValue)
        Try
            Dim dt As DataTable
            Dim sds As DataView

            Dim ls_ProjectID As String = ""
            Dim ls_sql As String = ""

            ls_ProjectID = Replace(Session("ProjectID") & "", "'", "''")

            ' With no project in the session, the method returns before touching the grid, leaving
            ' it as the markup or last bind left it.
            If ls_ProjectID = "" Then Exit Sub

            ' The grid's page index follows the requested page; the default of 0 also resets it.
            If PageNumber = 0 Then
                grdProjectHistory.CurrentPageIndex = 0
            Else
                grdProjectHistory.CurrentPageIndex = PageNumber
            End If

            ' Count Record Query
            grdProjectHistory.PageSize = CInt(ddRows.SelectedValue)
            ' The count covers every transaction row of the project. VirtualItemCount then tells
            ' the grid's pager how many rows exist across all pages.
            Dim CountRecordCommand As OleDbCommand = New OleDbCommand("Select COUNT(*) FROM TransactionTable Where TransactionTable.ProjectID = '" & Replace(Session("ProjectID") & "", "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            If Not IsDBNull(CountRecordCommand.ExecuteScalar) Then
                fi_TotalRows = CInt(CountRecordCommand.ExecuteScalar)
            Else
                fi_TotalRows = 1
            End If
            CountRecordCommand.Dispose()

            grdProjectHistory.VirtualItemCount = CInt(fi_TotalRows)

            If fi_TotalRows > 0 Then grdProjectHistory.Visible = True
            ' Seven UNION branches label each transaction row and give it a signed amount.
            ' Invoices and retainer entries stay positive; payments, credits, debits and
            ' write-offs are negated with -1*. Every branch filters on the same escaped project
            ' ID.
            ls_sql = "SELECT ' Invoice' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql = ls_sql & "TransactionTable.TransactionInvBillAmt AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            ls_sql = ls_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql = ls_sql & "WHERE (TransactionTable.PayID IS NULL) AND (TransactionTable.ProjectID = '" & ls_ProjectID & "') "
            ls_sql = ls_sql & "UNION "
            ls_sql = ls_sql & "SELECT '.   Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql = ls_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql = ls_sql & "TransactionTable.PayID AS TranID "
            ls_sql = ls_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' PayMethod values 3, 6 and 4 are left out here because the Credit, Debit and Writeoff
            ' branches below pick them up.
            ls_sql = ls_sql & "WHERE (TransactionTable.PayID IS NOT NULL) AND (TransactionTable.ProjectID = '" & ls_ProjectID & "') AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4')"
            ls_sql = ls_sql & "UNION "
            ls_sql = ls_sql & "SELECT '.   Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql = ls_sql & "TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID "
            ls_sql = ls_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql = ls_sql & "WHERE (TransactionTable.InvRetainerAmtApplied>0) AND (TransactionTable.PayID IS NULL) "
            ls_sql = ls_sql & "AND (TransactionTable.ProjectID = '" & ls_ProjectID & "') "
            ls_sql = ls_sql & "UNION "
            ' Rows with PayMethod 'A' also pass the Payment branch's filter, so each appears twice
            ' with opposite signs under different labels. Because the labels differ, UNION keeps
            ' both rows.
            ls_sql = ls_sql & "SELECT '.   Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql = ls_sql & "TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql = ls_sql & "TransactionTable.PayID AS TranID "
            ls_sql = ls_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql = ls_sql & "WHERE (Payment.PayMethod = 'A') AND (TransactionTable.PayID IS NOT NULL) "
            ls_sql = ls_sql & "AND (TransactionTable.ProjectID = '" & ls_ProjectID & "') "
            ls_sql = ls_sql & "UNION "
            ls_sql = ls_sql & "SELECT '.   Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql = ls_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql = ls_sql & "TransactionTable.PayID AS TranID "
            ls_sql = ls_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql = ls_sql & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_sql = ls_sql & "AND (TransactionTable.ProjectID = '" & ls_ProjectID & "') AND (Payment.PayMethod='3') "
            ls_sql = ls_sql & "UNION "
            ls_sql = ls_sql & "SELECT '.   Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql = ls_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql = ls_sql & "TransactionTable.PayID AS TranID "
            ls_sql = ls_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql = ls_sql & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_sql = ls_sql & "AND (TransactionTable.ProjectID = '" & ls_ProjectID & "') AND (Payment.PayMethod='6') "
            ls_sql = ls_sql & "UNION "
            ls_sql = ls_sql & "SELECT '.   Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, "
            ls_sql = ls_sql & "-1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, "
            ls_sql = ls_sql & "TransactionTable.PayID AS TranID "
            ls_sql = ls_sql & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_sql = ls_sql & "WHERE (TransactionTable.PayID IS NOT NULL) "
            ls_sql = ls_sql & "AND (TransactionTable.ProjectID = '" & ls_ProjectID & "') AND (Payment.PayMethod='4');"

            dt = Nothing

            fi_TotalRows = 1000
            If IsPostBack = False Then
                ' The page number and row count go to the shared helper along with the SQL. The
                ' same call is made for first loads and postbacks.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, CShort(PageNumber), CShort(ddRows.SelectedValue), CInt(fi_TotalRows), False)
            Else
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, CShort(PageNumber), CShort(ddRows.SelectedValue), CInt(fi_TotalRows), False)
            End If

            If Not dt Is Nothing Then

                sds = New DataView(dt)
                ' The default order groups each invoice with its related entries by date. A column
                ' sort replaces it.
                sds.Sort = "Invoice, TranDate"

                If fs_sortField <> "" Then
                    ' Worked example: the first click on Amount reads the flag as False, sorts
                    ' "Amount DESC" and stores True. The next click sorts "Amount" ascending and
                    ' stores False.
                    If fb_toggle Then
                        ' Sort in Ascending order
                        sds.Sort = fs_sortField
                    Else
                        ' Sort in Descending order
                        sds.Sort = fs_sortField & " DESC"
                    End If
                    fb_toggle = Not fb_toggle
                End If

                grdProjectHistory.DataSource = sds
                grdProjectHistory.DataBind()
            End If
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "Control Eventsd"

    ''' <summary>
    ''' Runs for every grid row, including header, footer and pager rows. Only data rows from the
    ''' Select Case below add to the total.
    ''' </summary>
    Protected Sub grdProjectHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectHistory.ItemDataBound
        If e.Item.Cells(0).Text = "Invoice" Then e.Item.BackColor = Color.AliceBlue
        ' When the third cell reads "0", the first cell's text is replaced with "Retainer".
        If e.Item.Cells(2).Text = "0" Then
            e.Item.Cells(0).Text = "Retainer"
        End If
        Select Case e.Item.ItemType
            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                Dim TableName As String = String.Empty
                ' Reads the table name back from the bound DataView, which is why the fill methods
                ' must bind a DataView and not a DataTable.
                If CType(grdProjectHistory.DataSource, DataView).Table.TableName = "WS" Then
                    TableName = CType(grdProjectHistory.DataSource, DataView).Table.TableName
                    ' This IF statemenstops the problem where every pass through this procedure incremented the grand total 
                    If fi_SortVisited = 0 AndAlso TableName = "WS" Then
                        Session("TotAmt") += CDbl(e.Item.Cells(3).Text)
                        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt")), CInt(Session("Decimal_Places")))
                    End If
                Else
                    TableName = CType(grdProjectHistory.DataSource, DataView).Table.TableName
                    If TableName = "PurchaseOrder" Then
                        ' In both built tables the ninth column is Amount (index 8). Hidden
                        ' columns still occupy cells, so this index holds even though several
                        ' columns are not shown.
                        Session("TotAmt") += CDbl(e.Item.Cells(8).Text)
                        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt")), CInt(Session("Decimal_Places")))
                    ElseIf TableName = "VendorBills" Then
                        Session("TotAmt") += CDbl(e.Item.Cells(8).Text)
                        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt")), CInt(Session("Decimal_Places")))
                    End If
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Refills the invoice ledger for the chosen page. The page index is passed on so the query
    ''' fetches that page.
    ''' </summary>
    Protected Sub grdProjectHistory_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectHistory.PageIndexChanged
        grdProjectHistory.CurrentPageIndex = e.NewPageIndex
        fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' Returning to page 0 avoids an index past the new last page. For example, page 4 of 50
        ' rows at 10 per page does not exist at 25 per page.
        grdProjectHistory.CurrentPageIndex = 0
        fp_FillHistoryGrid()
    End Sub

    Protected Sub grdProjectHistory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectHistory.SortCommand
        ' Suppresses the running total during this rebind, since these rows were already counted.
        fi_SortVisited = -1
        fs_sortField = e.SortExpression
        fp_FillHistoryGrid(grdProjectHistory.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Each option picks a data source and resets Session("TotAmt") before binding, so the label at
    ''' the end shows only the new view's sum.
    ''' </summary>
    Protected Sub rblProjectHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rblProjectHistory.SelectedIndexChanged
        If rblProjectHistory.Text = "Invoices" Then
            ' Only the invoice ledger is paged; the other two views bind every row at once.
            grdProjectHistory.AllowPaging = True
            Session("TotAmt") = 0
            fp_FillHistoryGrid()
        ElseIf rblProjectHistory.Text = Session("PurchaseOrder_CustomLabel") Then
            grdProjectHistory.AllowPaging = False
            GetVendorBillsAndPurchaseOrders()

            ' The data source is cleared before the columns are rebuilt, so the old ledger view is
            ' not bound against the new columns.
            grdProjectHistory.DataSource = Nothing
            fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))
            ' Single quotes are doubled because DataView filter expressions use the same quoting
            ' rule as SQL strings.
            _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.RowFilter = "ProjectID='" & Session("ProjectID").ToString.Trim.Replace("'", "''") & "'"
            Session("TotAmt") = 0

            If Not _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder") Is Nothing Then

                Dim dv As DataView
                dv = New DataView(_dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder"))
                dv.Sort = "PONumber, PODate"

                If fs_sortField <> "" Then
                    If fb_toggle Then
                        ' Sort in Ascending order
                        dv.Sort = fs_sortField
                    Else
                        ' Sort in Descending order
                        dv.Sort = fs_sortField & " DESC"
                    End If
                    fb_toggle = Not fb_toggle
                End If
                ' Limits the bound view to the current project. The table was already queried for
                ' this project, so the filter is a second narrowing on the same ID.
                dv.RowFilter = "ProjectID='" & Session("ProjectID").ToString.Trim.Replace("'", "''") & "'"
                grdProjectHistory.DataSource = dv
                grdProjectHistory.DataBind()
            End If
        ElseIf rblProjectHistory.Text = (Session("VNDRCustonLabel") & " Bill") Then
            grdProjectHistory.AllowPaging = False
            GetVendorBillsAndPurchaseOrders()

            grdProjectHistory.DataSource = Nothing
            fp_MakeGridColumns(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))
            _dsVendorBillsAndPruchaseOrder.Tables("VendorBills").DefaultView.RowFilter = "ProjectID='" & Session("ProjectID").ToString.Trim.Replace("'", "''") & "'"
            Session("TotAmt") = 0

            If Not _dsVendorBillsAndPruchaseOrder.Tables("VendorBills") Is Nothing Then

                Dim dv As DataView
                dv = New DataView(_dsVendorBillsAndPruchaseOrder.Tables("VendorBills"))
                dv.Sort = "BillNumber, BillDate"

                If fs_sortField <> "" Then
                    If fb_toggle Then
                        ' Sort in Ascending order
                        dv.Sort = fs_sortField
                    Else
                        ' Sort in Descending order
                        dv.Sort = fs_sortField & " DESC"
                    End If
                    fb_toggle = Not fb_toggle
                End If
                dv.RowFilter = "ProjectID='" & Session("ProjectID").ToString.Trim.Replace("'", "''") & "'"
                grdProjectHistory.DataSource = dv
                grdProjectHistory.DataBind()
            End If


        End If

        ' Runs after whichever branch bound the grid, so it shows the sum that ItemDataBound
        ' built.
        lblTotAmt.Text = "Total: " & FormatCurrency(CDec(Session("TotAmt")), CInt(Session("Decimal_Places")))
    End Sub

    ''' <summary>
    ''' Builds two summary tables for the session's project in the shared dataset. "PurchaseOrder"
    ''' has one row per project and PO number. "VendorBills" has one row per vendor bill. Each table
    ''' has a Status column worked out from quantities or billing flags.
    ''' </summary>
    Private Sub GetVendorBillsAndPurchaseOrders()

        Dim da As OleDbDataAdapter
        Dim ls_ProjectID As String = Session("ProjectID").ToString.Trim
        Dim ls_SqlProjectID As String = ls_ProjectID.Replace("'", "''")
        Dim dtPODetailReceived As New DataTable
        Dim dt_PODetail As DataTable
        Dim dt_PurchaseOrder As DataTable
        Dim dt_BilledVendorBill As DataTable
        Dim dt_VendorBill As DataTable
        Dim ls_sql As String = ""

        ' Tables are cleared first, so each call replaces both tables rather than adding copies.
        _dsVendorBillsAndPruchaseOrder.Tables.Clear()
        ' One row for each purchase order detail line. Header fields come through MAX, Units are
        ' summed, and Amount is the sum of Units times Rate. Status and UR are empty placeholders
        ' filled in below.
        ls_sql = "SELECT MAX(PurchaseOrder.PONumber) AS PONumber, MAX(PurchaseOrder.VendorID) AS VendorID, MAX(PurchaseOrder.ClientID) AS ClientID, MAX(PurchaseOrder.PODate) AS PODate, "
        ' On the SQL provider the ID is cast to text before MAX; other providers aggregate it as
        ' stored.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(PurchaseOrderDetail.PODetailID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(PurchaseOrderDetail.PODetailID) "
        End If
        ls_sql = ls_sql & "AS PODetailID, MAX(PurchaseOrderDetail.ProjectID) AS ProjectID, SUM(PurchaseOrderDetail.Units) AS Units, SUM(PurchaseOrderDetail.Units * PurchaseOrderDetail.Rate) AS Amount, "
        ls_sql = ls_sql & "'' AS Status, 0 AS UR FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID = PurchaseOrderDetail.POID) "
        ls_sql = ls_sql & "WHERE PurchaseOrderDetail.ProjectID = '" & ls_SqlProjectID & "' "
        ls_sql = ls_sql & "GROUP BY PurchaseOrderDetail.PODetailID;"
        '*** Purchase Order First Part
        dt_PurchaseOrder = New DataTable
        da = New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
        da.Fill(dt_PurchaseOrder)
        _dsVendorBillsAndPruchaseOrder.Tables.Add(dt_PurchaseOrder)
        _dsVendorBillsAndPruchaseOrder.Tables(0).TableName = "PurchaseOrder"
        dt_PurchaseOrder = Nothing
        da.Dispose()
        '*** PurchaseOrderReceived Table  to find Incoming
        ls_sql = "SELECT  PurchaseOrderReceived.PODetailID, SUM(UnitsReceived) AS UR FROM PurchaseOrderReceived INNER JOIN PurchaseOrderDetail "
        ls_sql = ls_sql & "ON PurchaseOrderReceived.PODetailID = PurchaseOrderDetail.PODetailID "
        ls_sql = ls_sql & "WHERE PurchaseOrderDetail.ProjectID = '" & ls_SqlProjectID & "' "
        ls_sql = ls_sql & "GROUP BY PurchaseOrderReceived.PODetailID;"
        dtPODetailReceived.TableName = "PurchaseOrderReceived"
        dtPODetailReceived = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 1, CShort(fi_TotalRows), 10, False)


        ' With CaseSensitive off, string comparisons in Select and RowFilter on the dataset's
        ' tables ignore letter case.
        _dsVendorBillsAndPruchaseOrder.CaseSensitive = False


        ' Find Incoming value from PurchaseOrderReceived and select Open, Closed, Partially Received 
        For Each dr_PurchaseOrder As DataRow In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Rows
            Dim SumUnitsReceived As Decimal = 0
            ' Matches received rows to the detail line by the text of its ID.
            For Each dr_PurchaseOrderReceived As DataRow In dtPODetailReceived.Select("PODetailID='" + dr_PurchaseOrder("PODetailID").ToString + "'")
                SumUnitsReceived += Decimal.Parse(dr_PurchaseOrderReceived("UR").ToString)
            Next

            ' Worked example: 10 units ordered with 4 received gives Partially Received, and with
            ' 10 received gives Closed. If more were received than ordered, no branch matches and
            ' Status keeps the query's empty string.
            If SumUnitsReceived = 0 Then
                dr_PurchaseOrder("Status") = "Open"
            ElseIf Decimal.Parse(dr_PurchaseOrder("Units").ToString) = SumUnitsReceived Then
                dr_PurchaseOrder("Status") = "Closed"
            ElseIf Decimal.Parse(dr_PurchaseOrder("Units").ToString) > SumUnitsReceived Then
                dr_PurchaseOrder("Status") = "Partially Received"
            End If
            dr_PurchaseOrder("UR") = SumUnitsReceived
        Next


        'Create new PurchaseOrder Table
        dt_PODetail = New DataTable("PurchaseOrder")
        dt_PODetail.Columns.Add("PONumber", GetType(String))
        dt_PODetail.Columns.Add("VendorID", GetType(String))
        dt_PODetail.Columns.Add("ClientID", GetType(String))
        dt_PODetail.Columns.Add("PODate", GetType(Date))
        dt_PODetail.Columns.Add("PODetailID", GetType(Guid))
        dt_PODetail.Columns.Add("ProjectID", GetType(String))
        dt_PODetail.Columns.Add("Units", GetType(Decimal))
        dt_PODetail.Columns.Add("UR", GetType(Decimal))
        dt_PODetail.Columns.Add("Amount", GetType(Decimal))
        dt_PODetail.Columns.Add("Status", GetType(String))

        ' Add no duplicate PONumber to PurchaseOrder Detail by Summing up the same PONumber
        For Each dr_NoDup As DataRow In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").DefaultView.ToTable(True, "ProjectID", "PONumber").Rows

            Dim dr_New As DataRow = dt_PODetail.NewRow
            dr_New("UR") = 0
            dr_New("Units") = 0
            dr_New("Amount") = 0

            ' Units, UR and Amount add up across matching lines. The remaining fields, including
            ' PODetailID, take their values from the last matching line.
            For Each dr_PODetail As DataRow In _dsVendorBillsAndPruchaseOrder.Tables("PurchaseOrder").Select("ProjectID='" & dr_NoDup("ProjectID").ToString.Replace("'", "''") & "' AND PONumber='" & dr_NoDup("PONumber").ToString.Replace("'", "''") + "'")

                dr_New("Units") += Decimal.Parse(dr_PODetail("Units").ToString)
                dr_New("UR") += Decimal.Parse(dr_PODetail("UR").ToString)
                dr_New("Amount") += Decimal.Parse(dr_PODetail("Amount").ToString)
                dr_New("PODetailID") = dr_PODetail("PODetailID")
                dr_New("PONumber") = dr_PODetail("PONumber").ToString
                dr_New("VendorID") = dr_PODetail("VendorID").ToString
                dr_New("ClientID") = dr_PODetail("ClientID").ToString
                dr_New("PODate") = dr_PODetail("PODate").ToString
                dr_New("ProjectID") = dr_PODetail("ProjectID").ToString

            Next
            ' Status is worked out again from the merged totals. For example, lines with 5/5 and
            ' 3/0 units ordered/received sum to 8/5, giving Partially Received.
            If Decimal.Parse(dr_New("UR").ToString) = 0 Then
                dr_New("Status") = "Open"
            ElseIf Decimal.Parse(dr_New("Units").ToString) = Decimal.Parse(dr_New("UR").ToString) Then
                dr_New("Status") = "Closed"
            ElseIf Decimal.Parse(dr_New("Units").ToString) > Decimal.Parse(dr_New("UR").ToString) Then
                dr_New("Status") = "Partially Received"
            End If

            dt_PODetail.Rows.Add(dr_New)

        Next
        ' The merged table is also named "PurchaseOrder", so it takes the per-line table's place
        ' under the same name.
        _dsVendorBillsAndPruchaseOrder.Tables.Remove("PurchaseOrder")
        _dsVendorBillsAndPruchaseOrder.Tables.Add(dt_PODetail)

        '***  Vendor Bill
        ls_sql = "SELECT "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(VendorBill.VendorBillID) "
        End If

        ' The time-entry half gives one row per vendor bill, with a default status of 'Not
        ' Billed'.
        ls_sql = ls_sql & "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(TimeEntry.TransactionID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(TimeEntry.TransactionID) "
        End If

        ls_sql = ls_sql & "AS TransactionID, MAX(TimeEntry.TEBillStatus) AS TEBillStatus, "

        ' The amount is the base charge plus three percentage taxes on it. For example, WUD 1, 2
        ' hours and rate 50 give 100; TETax1 of 10 adds 10, for 110.
        ls_sql = ls_sql & "SUM(((TimeEntry.WUD * TEHours * TEBillRate) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax1) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax2) / 100) + (((TimeEntry.WUD * TEHours * TEBillRate) * TETax3) / 100))) AS Amount "
        ' The comma join with an equality in WHERE acts as an inner join, so bills with no time
        ' entries for the project are left out of this half.
        ls_sql = ls_sql & "FROM VendorBill, TimeEntry WHERE (VendorBill.VendorBillID = TimeEntry.VendorBillID) "
        ls_sql = ls_sql & "AND (TimeEntry.ProjectID = '" & ls_SqlProjectID & "') "
        ls_sql = ls_sql & "GROUP BY VendorBill.VendorBillID "

        ' The expense-log half has the same columns. A bill with both time and expense charges
        ' therefore comes back as two rows, which the loop below merges.
        ls_sql = ls_sql & "UNION SELECT "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(VendorBill.VendorBillID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(VendorBill.VendorBillID) "
        End If

        ls_sql = ls_sql & "AS VendorBillID, MAX(VendorBill.BillNumber) AS BillNumber, MAX(VendorBill.VendorID) AS VendorID, MAX(VendorBill.BillDate) AS BillDate, MAX(VendorBill.BillDueDate) AS BillDueDate, MAX('Not Billed') AS Status, "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_sql = ls_sql & "MAX(CAST(ExpenseLog.TransactionID AS VARCHAR(100))) "
        Else
            ls_sql = ls_sql & "MAX(ExpenseLog.TransactionID) "
        End If

        ls_sql = ls_sql & "AS TransactionID, MAX(ExpenseLog.ELBilled) AS TEBillStatus, SUM(ExpenseLog.ELChgAmt) AS Amount "
        ls_sql = ls_sql & "FROM VendorBill, ExpenseLog WHERE (VendorBill.VendorBillID = ExpenseLog.VendorBillID) "
        ls_sql = ls_sql & "AND (ExpenseLog.ProjectID = '" & ls_SqlProjectID & "') "
        ls_sql = ls_sql & "GROUP BY VendorBill.VendorBillID;"

        dtPODetailReceived = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 1, CShort(fi_TotalRows), 10, False)

        dt_VendorBill = New DataTable("VendorBills")
        dt_VendorBill.Columns.Add("BillNumber", GetType(String))
        dt_VendorBill.Columns.Add("VendorID", GetType(String))
        dt_VendorBill.Columns.Add("BillDate", GetType(Date))
        dt_VendorBill.Columns.Add("BillDueDate", GetType(Date))
        dt_VendorBill.Columns.Add("VendorBillID", GetType(Guid))
        dt_VendorBill.Columns.Add("TransactionID", GetType(Guid))
        dt_VendorBill.Columns.Add("TEBillStatus", GetType(String))
        dt_VendorBill.Columns.Add("ProjectID", GetType(String))
        dt_VendorBill.Columns.Add("Amount", GetType(Decimal))
        dt_VendorBill.Columns.Add("Status", GetType(String))
        Dim dt_vb_distinct As New DataTable
        ' One row for each distinct bill ID drives the merge.
        dt_vb_distinct = dtPODetailReceived.DefaultView.ToTable(True, "VendorBillID")

        For Each dr_VBNoDup As DataRow In dt_vb_distinct.Rows
            Dim dr_New As DataRow = dt_VendorBill.NewRow
            Dim SumUnitsReceived As Decimal = 0
            ' The amounts of a bill's time and expense rows are added together. The other fields
            ' come from the last matching row.
            For Each dr_VB As DataRow In dtPODetailReceived.Select("VendorBillID='" + dr_VBNoDup("VendorBillID").ToString + "'")
                dr_New("VendorBillID") = dr_VB("VendorBillID")
                dr_New("BillNumber") = dr_VB("BillNumber")
                dr_New("VendorID") = dr_VB("VendorID")
                dr_New("BillDate") = dr_VB("BillDate")
                dr_New("BillDueDate") = dr_VB("BillDueDate")
                dr_New("TransactionID") = dr_VB("TransactionID")
                dr_New("TEBillStatus") = dr_VB("TEBillStatus")
                SumUnitsReceived += Decimal.Parse(dr_VB("Amount").ToString)
            Next
            dr_New("Amount") = SumUnitsReceived
            ' ProjectID is the trimmed session value, which is the same one the radio handler
            ' filters on.
            dr_New("ProjectID") = ls_ProjectID
            dt_VendorBill.Rows.Add(dr_New)
        Next

        'Status: Partially Billed, Billed, Not Billed
        dt_BilledVendorBill = New DataTable
        Try
            For Each dr_VendorBill As DataRow In dt_VendorBill.Rows
                ' MIN and MAX of the billing flag show whether a bill's entries all share one
                ' value. Since "N" sorts before "P", MIN N with MAX P means a mix.
                ls_sql = "SELECT MIN(TimeExpense.TEBillStatus) AS BS_MIN,MAX( TimeExpense.TEBillStatus) AS BS_MAX "
                ls_sql = ls_sql & "FROM TimeExpense WHERE VendorBillID="
                ' The SQL provider gets the GUID as a quoted braced string; other providers get it
                ' in the {guid {...}} literal form.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_sql = ls_sql & "'{" & dr_VendorBill("VendorBillID").ToString & "}';"
                Else
                    ls_sql = ls_sql & " {guid {" & dr_VendorBill("VendorBillID").ToString & "}};"
                End If
                dt_BilledVendorBill = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 1, CShort(fi_TotalRows), 10, False)
                Dim ls_min As String
                Dim ls_max As String
                ' Status is only set here, because the merge loop does not copy the query's 'Not
                ' Billed'. Any other flag pair, or an empty result, leaves the bill's Status
                ' empty.
                If dt_BilledVendorBill.Rows.Count > 0 Then
                    ls_min = dt_BilledVendorBill.Rows(0).Item("BS_MIN") & ""
                    ls_max = dt_BilledVendorBill.Rows(0).Item("BS_MAX") & ""
                    If ls_min = "N" AndAlso ls_max = "P" Then
                        dr_VendorBill("Status") = "Partially Billed"
                    ElseIf ls_min = "P" AndAlso ls_max = "P" Then
                        dr_VendorBill("Status") = "Billed"
                    ElseIf ls_min = "N" AndAlso ls_max = "N" Then
                        dr_VendorBill("Status") = "Not Billed"
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        ' The table is added even if the status loop failed partway. Bills not reached by then
        ' have an empty Status.
        _dsVendorBillsAndPruchaseOrder.Tables.Add(dt_VendorBill)
    End Sub
#End Region

End Class
