' Shows one client's transaction history in a paged, sortable DataGrid, with a total of the
' amounts underneath. Page_Load checks the session, sets labels from session values and reads the
' record limit. On the first request it also fills the rows dropdown, clears Session("TotAmt") and
' calls fp_FillHistoryGrid. fp_FillHistoryGrid builds one UNION query over TransactionTable and
' Payment, counts its rows, fetches a page into a DataView and binds it. The sort, page and
' row-count handlers all call it again. The total is summed only on the first load but is shown on
' every request.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Public Class ClientHistory
    Inherits System.Web.UI.Page

    Dim l_ds As New DataSet
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Set only by grdClientHistory_SortCommand just before it refills the grid. A new page
    ''' instance serves each request, so this starts empty every time and a later page change falls
    ''' back to the default sort.
    ''' </summary>
    Dim sortField As String = String.Empty
    ''' <summary>
    ''' Sort direction for this page. It is kept in ViewState between postbacks, so each user's sort
    ''' clicks flip only their own direction.
    ''' </summary>
    Private toggle As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' If the stored ID does not match the current session, the expiry message is written and
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then

            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If

        Page.Title = Session("Client_CustomLabel") & " History"
        lblClientHistory.Text = Session("Client_CustomLabel") & " History"

        ' Column 3's header is renamed only when a custom label exists; otherwise the markup's
        ' header stays.
        If (Session("gs_Project_CusLabels_0") & "") <> "" Then
            grdClientHistory.Columns.Item(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If

        'Show Client Label and Client Name in Title

        If (Session("gs_Project_CusLabels_0") & "") <> "" Then
            If (Session("cClientID") & "") <> "" Then
                lblClientID.Text = Session("Client_CustomLabel") & " ID : " & (Session("cClientID"))
            End If
            If (Session("cClientCompany") & "") <> "" Then
                lblClientName.Text = Session("Client_CustomLabel") & " Name : " & (Session("cClientCompany"))
            End If
        End If

        grdClientHistory.ShowFooter = True

        ' fs_MaxRecords is set on every request, so postbacks pass the configured limit to
        ' gf_GetDataTable as well.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), ("MAX_RECORDS"), Session("MaximumRecords"), False, "")

        If Not (Page.IsPostBack) Then

            ' This must run before fp_FillHistoryGrid, which reads ddRows.SelectedValue for both
            ' the page size and the fetch.
            Call gp_FillNumofGridRowsDropdown(ddRows)

            Session("TotAmt") = 0
            fp_FillHistoryGrid()


        End If

        ' Formatted as currency from the session total, so a postback shows the first load's sum
        ' without recomputing it. For example, an invoice of 100 and a payment of 60 give a total
        ' of 40.
        lblTotAmt.Text = "Total: " & Format(Session("TotAmt"), "C")

    End Sub

    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)

        Try

            Dim ld_dv As DataView

            Dim ld_dt As DataTable = Nothing
            Dim l_ds As New DataSet

            Dim i As Integer
            Dim Count As Integer

            ' Both branches set the grid to the requested page; 0 means the first page.
            If PageNumber = 0 Then
                grdClientHistory.CurrentPageIndex = 0
            Else
                grdClientHistory.CurrentPageIndex = PageNumber
            End If

            grdClientHistory.PageSize = ddRows.SelectedValue
            Dim ls_criteria As String

            ' The client ID is quoted with its single quotes doubled, so ab'c becomes ab''c. The
            ' same clause is appended to all seven SELECTs.
            ls_criteria = " AND (TransactionTable.ClientID='" & Replace(Session("cClientID") & "", "'", "''") & "') "

            Dim ls_SQl As String

            ' Unpaid invoices (no PayID) are listed with positive amounts. The branches below
            ' negate payments, credits, debits and write-offs, but keep applied and used retainer
            ' amounts positive.
            ls_SQl = "SELECT ' Invoice' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, TransactionTable.TransactionInvBillAmt AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID, TransactionTable.ClientID "
            ls_SQl = ls_SQl & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID=Payment.PayID "
            ls_SQl = ls_SQl & " WHERE (((TransactionTable.PayID) Is Null) " & ls_criteria & " ) "
            ls_SQl = ls_SQl & " UNION "
            ls_SQl = ls_SQl & "SELECT '.   Payment' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            ls_SQl = ls_SQl & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' This branch leaves out methods 3, 6 and 4, which have their own branches below. It
            ' keeps 'A', so an 'A' row appears here negated and again under Retainer Used as a
            ' positive amount, and the two cancel in the total.
            ls_SQl = ls_SQl & " WHERE (((TransactionTable.PayID) Is Not Null) " & ls_criteria & " ) AND (Payment.PayMethod<>'3') AND (Payment.PayMethod<>'6') AND (Payment.PayMethod<>'4')"

            ' The preceding string ends in ")", so the missing leading space still yields valid
            ' SQL.
            ls_SQl = ls_SQl & "UNION "
            ls_SQl = ls_SQl & "SELECT '.   Retainer Applied' AS TranType, TransactionTable.InvoiceDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, TransactionTable.InvRetainerAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionID AS TranID, TransactionTable.ClientID "
            ls_SQl = ls_SQl & "FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID=Payment.PayID "
            ls_SQl = ls_SQl & " WHERE (((TransactionTable.PayID) Is Null) AND (TransactionTable.InvRetainerAmtApplied>0) " & ls_criteria & " ) "
            ls_SQl = ls_SQl & " UNION "
            ls_SQl = ls_SQl & "SELECT '.   Retainer Used' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            ls_SQl = ls_SQl & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQl = ls_SQl & " WHERE ((Payment.PayMethod = 'A') AND ((TransactionTable.PayID) Is Not Null) " & ls_criteria & " ) "
            ls_SQl = ls_SQl & " UNION "
            ls_SQl = ls_SQl & "SELECT '.   Credit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            ls_SQl = ls_SQl & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQl = ls_SQl & " WHERE (((TransactionTable.PayID) Is Not Null) " & ls_criteria & " ) AND (Payment.PayMethod='3')"
            ls_SQl = ls_SQl & " UNION "
            ls_SQl = ls_SQl & "SELECT '.   Debit' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            ls_SQl = ls_SQl & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQl = ls_SQl & " WHERE (((TransactionTable.PayID) Is Not Null) " & ls_criteria & " ) AND  (Payment.PayMethod='6')"

            ls_SQl = ls_SQl & " UNION "
            ls_SQl = ls_SQl & "SELECT '.   Writeoff' AS TranType, Payment.PayDate AS TranDate, TransactionTable.TransactionInvNum AS Invoice, -1*TransactionTable.TransactionPayAmtApplied AS Amount, TransactionTable.ProjectID AS ProjectID, TransactionTable.PayID AS TranID, TransactionTable.ClientID "
            ls_SQl = ls_SQl & " FROM TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_SQl = ls_SQl & " WHERE (((TransactionTable.PayID) Is Not Null) " & ls_criteria & " ) AND  (Payment.PayMethod='4')"


            ' The full query runs once just to count its rows. The page fetch below runs it again.
            Count = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQl).Rows.Count
            Dim intCount As Integer

            If Not IsNothing(Count) Or Count < 1 Then
                intCount = Count
            Else
                intCount = 1
            End If


            ' VirtualItemCount is the total the grid's pager uses when custom paging is on, since
            ' only one page of rows is bound.
            grdClientHistory.VirtualItemCount = intCount

            If intCount > 0 Then
                grdClientHistory.Visible = True
            Else
                Exit Sub
            End If

            ' Amounts are added to Session("TotAmt") only on the first load. Postbacks fetch
            ' without summing, so the total is not counted twice. Rows with a null Amount are
            ' skipped.
            If Not Page.IsPostBack Then

                ld_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQl, PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)

                For i = 0 To ld_dt.Rows.Count - 1
                    If Not IsDBNull(ld_dt.Rows(i)("Amount")) Then Session("TotAmt") = Session("TotAmt") + ld_dt.Rows(i)("Amount")
                Next
            Else
                ld_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQl, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)

            End If

            ld_dv = ld_dt.DefaultView
            ' The default order is by invoice number, then date. A sort click replaces it with one
            ' column.
            ld_dv.Sort = "Invoice, TranDate"
            If sortField <> "" Then
                ' A missing ViewState entry reads as False, so the first click sorts ascending and
                ' stores True, and the next click sorts descending.
                toggle = ViewState("toggle") IsNot Nothing AndAlso CBool(ViewState("toggle"))
                If toggle Then
                    ld_dv.Sort = sortField & " DESC "
                Else
                    ld_dv.Sort = sortField & " ASC "
                End If
                toggle = Not toggle
                ViewState("toggle") = toggle
            End If

            grdClientHistory.DataSource = ld_dv
            grdClientHistory.DataBind()

        Catch ex As Exception
            ' Any failure while building, fetching or binding shows a single alert. The grid keeps
            ' whatever it last rendered.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientHistory), "Alert Message", "<script language=Javascript> alert('The history could not be loaded.'); </script>")
        End Try

    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Errors are ignored, so the close script is still registered. This handler and
        ' lnkClose_Click share one type and key, so the script is added once even if both fire.
        On Error Resume Next

        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(ClientHistory), "Close Window", "<script language=Javascript> window.close(); </script>")

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        On Error Resume Next

        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(ClientHistory), "Close Window", "<script language=Javascript> window.close(); </script>")

    End Sub

    Protected Sub grdClientHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdClientHistory.ItemDataBound
        ' Trim is needed because the query emits the type with a leading space.
        If e.Item.Cells(0).Text.Trim() = "Invoice" Then
            e.Item.BackColor = Drawing.Color.AliceBlue
        End If

        ' A row whose third cell is exactly "0" is relabeled as a retainer line. The placeholder
        ' name in cell 3 is replaced, and the number and type cells are rewritten.
        If e.Item.Cells(2).Text = "0" Then
            If e.Item.Cells(3).Text = "{CLIENT RETAINER}" Then
                e.Item.Cells(3).Text = "Retainer (C)"
            End If

            e.Item.Cells(2).Text = ""
            e.Item.Cells(0).Text = "Retainer"
        End If
    End Sub

    Protected Sub grdClientHistory_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs)
        ' The field only lives for this request, which is why the grid is refilled at once with
        ' the current page.
        sortField = e.SortExpression
        fp_FillHistoryGrid(grdClientHistory.CurrentPageIndex)
    End Sub

    Protected Sub grdClientHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Sub grdClientHistory_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs)
        ' The page index is set before the call, and fp_FillHistoryGrid keeps it because it is not
        ' zero, or resets to 0 when the new page is the first.
        grdClientHistory.CurrentPageIndex = e.NewPageIndex
        fp_FillHistoryGrid(grdClientHistory.CurrentPageIndex)
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A new page size starts back at page 0, so the old page index cannot point past the last
        ' page.
        grdClientHistory.CurrentPageIndex = 0
        grdClientHistory.PageSize = ddRows.SelectedValue
        fp_FillHistoryGrid(grdClientHistory.CurrentPageIndex)
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

End Class
