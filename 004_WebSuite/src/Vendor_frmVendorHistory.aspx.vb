' Shows one vendor's bills and purchase orders in two grids, each row with a computed amount and
' status, plus a currency total under each grid. Page_Load checks the session first. On the first
' request it zeroes the two session totals, sets the headings from session-held custom labels, and
' calls fp_FillHistoryGrid. That method loads the rows, works out Amount and Status in memory from
' the detail, receipt, time, expense, transaction and payment tables, adds the amounts into the
' session totals, and binds both grids. The ItemDataBound handlers make each row open its bill or
' purchase order in a new window on double-click.
Imports System.Data.OleDb
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math

#Region "frmVendorHistory"

Partial Public Class Vendor_frmVendorHistory
    Inherits System.Web.UI.Page

    Dim l_ds As New DataSet
    ''' <summary>
    ''' While this stays empty, the bill grid is sorted by BillNumber and the purchase order grid by
    ''' PONumber.
    ''' </summary>
    Dim sortField As String = String.Empty
    ''' <summary>
    ''' Because this is Shared, its value outlives each request and is common to every user of the
    ''' application.
    ''' </summary>
    Private Shared toggle1 As Boolean

    ''' <summary>
    ''' Both close handlers register the same script under the same type and key, so the
    ''' window-closing block is emitted only once per response even if both fire.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_frmVendorHistory), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_frmVendorHistory), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Add a check for MultipleInstances
        If Not Session("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()

            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Totals are reset and the grids filled only on the first request; on postbacks the labels
        ' below show the totals kept in session from that first fill.
        If Not Page.IsPostBack Then
            Session("TotAmt") = 0
            Session("TotPOAmt") = 0
            fp_DisplayCustomLabels()
            fp_FillHistoryGrid()
        End If
        ' The "C" format follows the current culture, so a total of 1234.5 shows as "Total:
        ' $1,234.50" under en-US.
        lblTotAmt.Text = "Total: " & Format(Session("TotAmt"), "C")
        lblTotAmtPO.Text = "Total: " & Format(Session("TotPOAmt"), "C")
    End Sub

#Region "Display Custom Label"

    ''' <summary>
    ''' Builds the two headings from custom labels held in session, e.g. a label of "Supplier" gives
    ''' "Supplier History:"; any error leaves the headings unchanged.
    ''' </summary>
    Private Sub fp_DisplayCustomLabels()
        Try
            lblVendorHistory.Text = Session("VNDRCustonLabel") & " History:"
            lblHeadingPO.Text = Session("PurchaseOrder_CustomLabel") & ":"

        Catch ex As Exception

        End Try
    End Sub

#End Region
    ''' <summary>
    ''' PageNumber sets the page index of both grids together, and 0 returns both to the first page.
    ''' </summary>
    Private Sub fp_FillHistoryGrid(Optional ByVal PageNumber As Integer = 0)
        ' Any exception ends the fill with no message; session totals keep whatever was added
        ' before the failure, and a grid not yet bound keeps its earlier content.
        Try
            Dim l_Dt As DataTable
            Dim l_Dt1 As DataTable
            Dim l_OleDbCommand As OleDbCommand
            Dim l_VendorID As String
            Dim VBQuery As String
            Dim POQuery As String
            Dim l_RowCount As Integer
            Dim objOleCommandBuilder As OleDbCommandBuilder
            Dim objOleDbDataAdapterVB As OleDbDataAdapter
            Dim objOleDbDataAdapter As OleDbDataAdapter
            Dim objOleDbDataAdapterPOD As OleDbDataAdapter
            Dim objOleDbDataAdapterPOR As OleDbDataAdapter
            Dim l_VBDs As DataSet
            Dim l_PODs As DataSet
            Dim dRows() As DataRow
            Dim drPOD() As DataRow
            Dim drPOR() As DataRow
            Dim l_TVBCounter As Integer
            Dim l_PofRR As Integer

            l_VendorID = Session("VendorID")
            ' A missing session value compares equal to "" in Visual Basic, so a missing or empty
            ' vendor ID also returns before any query runs.
            If l_VendorID = "" Then Exit Sub

            If PageNumber = 0 Then
                grdVendorHistory.CurrentPageIndex = 0
                grdPO.CurrentPageIndex = 0
            Else
                grdVendorHistory.CurrentPageIndex = PageNumber
                grdPO.CurrentPageIndex = PageNumber
            End If

            ' The count runs on the shared session connection, which must already be open, because
            ' ExecuteScalar throws on a closed connection.
            l_OleDbCommand = New OleDbCommand("Select COUNT(*) FROM VendorBill Where VendorBill.VendorID = ?;", Session("cnGlobal"))
            l_OleDbCommand.Parameters.AddWithValue("@VendorID", l_VendorID)
            If Not IsDBNull(l_OleDbCommand.ExecuteScalar()) Then
                l_RowCount = l_OleDbCommand.ExecuteScalar
                ' A zero count is raised to 1, so VirtualItemCount is at least 1 even for a vendor
                ' with no bills.
                If l_RowCount = 0 Then l_RowCount = 1
            Else
                l_RowCount = 1
            End If
            l_OleDbCommand.Dispose()

            grdVendorHistory.VirtualItemCount = l_RowCount
            If l_RowCount > 0 Then
                grdVendorHistory.Visible = True
            Else
                Exit Sub
            End If

            VBQuery = " SELECT VendorBill.VendorBillID, VendorBill.BillNumber, VendorBill.BillDate, VendorBill.VendorID, VendorBill.BillDueDate "

            ' The vendor ID is trimmed and each single quote doubled before going inside the
            ' literal, so O'Neil becomes O''Neil.
            VBQuery = VBQuery & "FROM VendorBill WHERE VendorBill.VendorID='" & l_VendorID.Trim().Replace("'", "''") & "'"
            VBQuery = VBQuery & " ORDER BY BillDate ;"

            ' Status starts as an empty string in every row and is set from the detail lines in
            ' the loop below.
            POQuery = "SELECT POID, PONumber, ClientID, PODate, IsInActive, '' AS Status FROM PurchaseOrder WHERE "
            POQuery = POQuery & "VendorID='" & l_VendorID.Trim().Replace("'", "''") & "'"
            POQuery = POQuery & " ORDER BY PODate"

            ' From here l_RowCount no longer holds the bill count; it is passed as this fixed
            ' value to gf_GetDataTable.
            l_RowCount = 1000

            If Not Page.IsPostBack Then
                l_Dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), VBQuery, PageNumber, l_RowCount, 10, False)
                l_Dt1 = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), POQuery, PageNumber, l_RowCount, 10, False)

                ' The columns are added before their defaults are set, so rows already loaded hold
                ' DBNull in Status and Amount; the loops below turn DBNull into 0 before adding to
                ' it.
                l_Dt.Columns.Add("Status", GetType(String))
                l_Dt.Columns("Status").DefaultValue = ""

                l_Dt.Columns.Add("Amount", GetType(Decimal))
                l_Dt.Columns("Amount").DefaultValue = 0

                l_Dt1.Columns.Add("Amount", GetType(Decimal))
                l_Dt1.Columns("Amount").DefaultValue = 0

                l_PODs = New DataSet

                ''''''''''''''''''''''''''''''''''''
                ''''''Fill PurchaseOrderDetail'''''
                ''''''''''''''''''''''''''''''''''''
                POQuery = "SELECT PODetailID, POID, Units, Rate, (Units * Rate) AS Amount FROM PurchaseOrderDetail"
                ' Loads the detail lines of every purchase order, not only this vendor's, with
                ' each line's amount as Units times Rate, e.g. 4 units at 2.5 gives 10.
                objOleDbDataAdapterPOD = New OleDbDataAdapter(POQuery, CType(Session("cnGlobal"), OleDbConnection))
                objOleDbDataAdapterPOD.Fill(l_PODs, "PurchaseOrderDetail")

                ' Gives one row per detail line with its total received units, e.g. receipts of 3
                ' and 2 on one line give UnitsReceived 5; under the SQL provider the ID is cast to
                ' text before MAX.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    POQuery = "SELECT MAX(CAST(PODetailID AS VARCHAR(100))) "
                Else
                    POQuery = "SELECT MAX(PODetailID) "
                End If
                POQuery = POQuery & " AS PODetailID, SUM(UnitsReceived) AS UnitsReceived FROM PurchaseOrderReceived GROUP BY PODetailID"
                objOleDbDataAdapterPOR = New OleDbDataAdapter(POQuery, CType(Session("cnGlobal"), OleDbConnection))
                objOleDbDataAdapterPOR.Fill(l_PODs, "PurchaseOrderReceived")

                ' A purchase order's status depends on the order of its detail lines. A line with
                ' no receipts gives Open, or Partial Received if the order was already Closed. A
                ' line with receipts gives Closed when ordered units are at most those received,
                ' else Partial Received. So a full line then an unreceived one ends as Partial
                ' Received, while the reverse ends as Closed. An order with no detail lines keeps
                ' an empty status.
                For Each drSource As DataRow In l_Dt1.Rows
                    drPOD = l_PODs.Tables("PurchaseOrderDetail").Select("POID='" + drSource("POID").ToString + "'")
                    For Each drPODetail As DataRow In drPOD
                        drPOR = l_PODs.Tables("PurchaseOrderReceived").Select("PODetailID='" + drPODetail("PODetailID").ToString.Trim + "'")
                        If drPOR.Length = 0 Then
                            If drSource("Status").ToString = "Closed" Then
                                drSource("Status") = "Partial Received"
                            ElseIf drSource("Status").ToString <> "Partial Received" Then
                                drSource("Status") = "Open"
                            End If
                        Else
                            ' Column 2 of the detail row is Units and column 1 of the receipt row
                            ' is UnitsReceived.
                            If Not Double.Parse(drPODetail(2).ToString) <= Double.Parse(drPOR(0)(1).ToString) Then
                                drSource("Status") = "Partial Received"
                            Else
                                drSource("Status") = "Closed"
                            End If
                        End If
                        If drSource("Amount") Is DBNull.Value Then
                            drSource("Amount") = 0
                        End If

                        ' Line amounts add up, so detail lines of 10 and 15 give the order an
                        ' Amount of 25.
                        drSource("Amount") = Double.Parse(drSource("Amount").ToString) + Double.Parse(drPODetail("Amount").ToString)

                        If drSource("IsInActive") Is DBNull.Value Then
                            drSource("IsInActive") = 0
                        End If
                    Next drPODetail
                Next drSource

                For l_PofRR = 0 To l_Dt1.Rows.Count - 1
                    ' The purchase order total in session is the sum of every order's Amount.
                    Session("TotPOAmt") = Session("TotPOAmt") + l_Dt1.Rows(l_PofRR).Item("Amount")
                Next l_PofRR

                Dim drTimeEntry As DataRow
                Dim drTransaction As DataRow()
                Dim drPayment As DataRow
                Dim dstrPayments As DataRow()
                Dim drExpenseLog As DataRow
                Dim strCurTransactionID As String
                Dim strCurPayID As String
                Dim dblTotBilledAmount As Double
                Dim dblTotPayAmt As Double

                l_VBDs = New DataSet

                ''''''''''''''''''''''''''''''''''''
                ''''''Fill TimeEntry dataset/'''''''
                ''''''''''''''''''''''''''''''''''''
                VBQuery = "SELECT TransactionID, VendorBillID, TEBillStatus,"
                ' Each time entry's amount is hours times rate plus three percentage taxes on that
                ' base, e.g. 2 hours at 50 with TETax1 of 10 and the others 0 gives 100 + 10 =
                ' 110.
                VBQuery = VBQuery & "((TEHours * TEBillRate) + (((TEHours * TEBillRate) * TETax1) / 100) + (((TEHours * TEBillRate) * TETax2) / 100) + (((TEHours * TEBillRate) * TETax3) / 100)) AS TEAmount "
                ' Takes time entries on any vendor bill; they are matched to this vendor's bills
                ' in memory below.
                VBQuery = VBQuery & "FROM TimeEntry WHERE VendorBillID IN (SELECT VendorBillID FROM VendorBill)"
                objOleDbDataAdapterVB = New OleDbDataAdapter(VBQuery, CType(Session("cnGlobal"), OleDbConnection))
                objOleCommandBuilder = New OleDbCommandBuilder(objOleDbDataAdapterVB)
                objOleDbDataAdapterVB.Fill(l_VBDs, "TimeEntry")

                ''''''''''''''''''''''''''''''''''''''''
                ''' ''Fill ExpenseLog dataset/''
                ''''''''''''''''''''''''''''''''''''''''
                VBQuery = "SELECT TransactionID, VendorBillID, ELBilled, ELChgAmt FROM ExpenseLog WHERE VendorBillID IN (SELECT VendorBillID FROM VendorBill)"
                objOleDbDataAdapter = New OleDbDataAdapter(VBQuery, CType(Session("cnGlobal"), OleDbConnection))
                objOleDbDataAdapter.Fill(l_VBDs, "ExpenseLog")

                ''''''''''''''''''''''''''''''''''
                ''' ''Fill Transaction dataset/''
                ''''''''''''''''''''''''''''''''''
                VBQuery = "SELECT TransactionID, PayId, TransactionInvBillAmt, TransactionPayAmtApplied, TransactionInvNum FROM TransactionTable WHERE (IsDraft=0 OR IsDraft IS NULL)"
                ' Draft transactions are left out, with a null IsDraft counted as not draft.
                objOleDbDataAdapter = New OleDbDataAdapter(VBQuery, CType(Session("cnGlobal"), OleDbConnection))
                objOleDbDataAdapter.Fill(l_VBDs, "TransactionTable")

                ''''''''''''''''''''''''''''''''''
                ''' ''Fill Payment dataset/''''''
                ''''''''''''''''''''''''''''''''''
                VBQuery = "SELECT PayId, PayAmt FROM Payment"
                objOleDbDataAdapterVB = New OleDbDataAdapter(VBQuery, CType(Session("cnGlobal"), OleDbConnection))
                objOleDbDataAdapterVB.Fill(l_VBDs, "Payment")

                ' The billed and paid totals and the last-seen transaction and payment IDs are set
                ' once here, not for each bill, so their values carry from one bill to the next in
                ' the order the rows were loaded.
                strCurTransactionID = "" : strCurPayID = "" : dblTotBilledAmount = 0 : dblTotPayAmt = 0
                For Each drSource As DataRow In l_Dt.Rows
                    If drSource("Amount") Is DBNull.Value Then
                        drSource("Amount") = 0
                    End If
                    For Each drTimeEntry In l_VBDs.Tables("TimeEntry").Select("VendorBillID='" & drSource("VendorBillID").ToString & "'")
                        If drTimeEntry("TransactionID").ToString <> "" Then
                            drTransaction = l_VBDs.Tables("TransactionTable").Select("TransactionID='" & drTimeEntry("TransactionID").ToString & "'")
                        End If

                        ' A transaction's billed amount and payments are added only when its ID
                        ' differs from the previous entry's, so consecutive entries on one
                        ' transaction count it once.
                        If strCurTransactionID <> drTimeEntry("TransactionID").ToString Then
                            strCurTransactionID = drTimeEntry("TransactionID").ToString
                            If drTransaction.Length > 0 Then
                                If drTransaction(0)("TransactionInvBillAmt") Is DBNull.Value Then
                                    drTransaction(0)("TransactionInvBillAmt") = 0
                                End If
                                dblTotBilledAmount += Double.Parse(drTransaction(0)("TransactionInvBillAmt").ToString)
                                ' Payments are found through every non-draft transaction row with
                                ' the same invoice number and a PayID, and each payment amount is
                                ' added only when its PayID differs from the last one counted.
                                dstrPayments = l_VBDs.Tables("TransactionTable").Select("TransactionInvNum='" & drTransaction(0)("TransactionInvNum").ToString & "' AND PayID IS NOT NULL")
                                For Each drPayment In dstrPayments
                                    dRows = l_VBDs.Tables("Payment").Select("PayID='" & drPayment("PayID").ToString & "'")
                                    If strCurPayID <> drPayment("PayID").ToString Then
                                        strCurPayID = drPayment("PayID").ToString
                                        If dRows.Length > 0 Then
                                            If dRows(0)("PayAmt") Is DBNull.Value Then
                                                dRows(0)("PayAmt") = 0
                                            End If
                                            dblTotPayAmt += Double.Parse(dRows(0)("PayAmt").ToString)
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        If drTimeEntry("TEAmount") Is DBNull.Value Then
                            drTimeEntry("TEAmount") = 0
                        End If
                        ' The bill's Amount grows by each time entry's TEAmount, whatever the
                        ' billing state.
                        drSource("Amount") = Double.Parse(drSource("Amount").ToString) + Double.Parse(drTimeEntry("TEAmount").ToString)
                    Next

                    ' Expense lines go through the same transaction and payment steps as time
                    ' entries, and their ELChgAmt is added to the bill's Amount.
                    For Each drExpenseLog In l_VBDs.Tables("ExpenseLog").Select("VendorBillID='" & drSource("VendorBillID").ToString & "'")
                        If drExpenseLog("TransactionID").ToString <> "" Then
                            drTransaction = l_VBDs.Tables("TransactionTable").Select("TransactionID='" & drExpenseLog("TransactionID").ToString & "'")
                        End If

                        If strCurTransactionID <> drExpenseLog("TransactionID").ToString Then
                            strCurTransactionID = drExpenseLog("TransactionID").ToString
                            If drTransaction.Length > 0 Then
                                If drTransaction(0)("TransactionInvBillAmt") Is DBNull.Value Then
                                    drTransaction(0)("TransactionInvBillAmt") = 0
                                End If
                                dblTotBilledAmount += Double.Parse(drTransaction(0)("TransactionInvBillAmt").ToString)

                                dstrPayments = l_VBDs.Tables("TransactionTable").Select("TransactionInvNum='" & drTransaction(0)("TransactionInvNum").ToString & "' AND PayID IS NOT NULL")
                                For Each drPayment In dstrPayments
                                    dRows = l_VBDs.Tables("Payment").Select("PayID='" & drPayment("PayID").ToString & "'")
                                    If strCurPayID <> drPayment("PayID").ToString Then
                                        strCurPayID = drPayment("PayID").ToString
                                        If dRows.Length > 0 Then
                                            If dRows(0)("PayAmt") Is DBNull.Value Then
                                                dRows(0)("PayAmt") = 0
                                            End If
                                            dblTotPayAmt += Double.Parse(dRows(0)("PayAmt").ToString)
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        If drExpenseLog("ELChgAmt") Is DBNull.Value Then
                            drExpenseLog("ELChgAmt") = 0
                        End If
                        drSource("Amount") = Double.Parse(drSource("Amount").ToString) + Double.Parse(drExpenseLog("ELChgAmt").ToString)
                    Next

                    ' No billed amount gives Not Billed; payments at least equal to the billed
                    ' amount give Billed and Paid. Otherwise the billed total and the bill's
                    ' Amount are compared as text: a billed 110 and paid 50 with Amount 110 gives
                    ' Billed, and Amount 150 gives Partial Billed.
                    If dblTotBilledAmount = 0 Then
                        drSource("Status") = "Not Billed"
                    ElseIf dblTotPayAmt >= dblTotBilledAmount Then
                        drSource("Status") = "Billed and Paid"
                    Else
                        If dblTotBilledAmount.ToString = drSource("Amount").ToString Then
                            drSource("Status") = "Billed"
                        Else
                            drSource("Status") = "Partial Billed"
                        End If
                    End If
                Next

                For l_TVBCounter = 0 To l_Dt.Rows.Count - 1
                    ' The bill total in session is the sum of every bill's Amount.
                    Session("TotAmt") = Session("TotAmt") + l_Dt.Rows(l_TVBCounter).Item("Amount")
                Next l_TVBCounter
            Else
                ' On a postback only the bill rows are reloaded, without Amount or Status, and
                ' l_Dt1 stays Nothing, so the purchase order grid is not rebound.
                l_Dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), VBQuery, PageNumber, l_RowCount, 10, False)
            End If

            If Not l_Dt Is Nothing Then
                Dim dsViewVB As New DataView(l_Dt)
                dsViewVB.Sort = "BillNumber"
                ' A non-empty sortField replaces the default sort and flips the shared toggle1,
                ' once here and again for the purchase order grid.
                If sortField <> "" Then
                    If toggle1 Then
                        dsViewVB.Sort = sortField
                    Else
                        dsViewVB.Sort = sortField
                    End If
                    toggle1 = Not toggle1
                End If
                grdVendorHistory.DataSource = dsViewVB
                grdVendorHistory.DataBind()
            End If

            If Not l_Dt1 Is Nothing Then

                Dim dsViewPO As New DataView(l_Dt1)
                dsViewPO.Sort = "PONumber"
                If sortField <> "" Then
                    If toggle1 Then
                        dsViewPO.Sort = sortField
                    Else
                        dsViewPO.Sort = sortField
                    End If
                    toggle1 = Not toggle1
                End If

                grdPO.DataSource = dsViewPO
                grdPO.DataBind()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

    End Sub

    Protected Sub grdVendorHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdVendorHistory.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item Or _
         ListItemType.EditItem) And _
         Not e.Item.ItemType = ListItemType.Footer Then
            ' Double-clicking a bill row opens the bill page in a new window, passing the text of
            ' cell index 5 as the bill ID; the tooltip uses the vendor label from session.
            e.Item.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & e.Item.Cells(5).Text & "');Nwnd.focus();")
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")
            e.Item.ToolTip = "Open " & Session("VNDRCustonLabel") & " Bill"
        End If
    End Sub
    Protected Sub grdPO_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdPO.ItemDataBound
        If (e.Item.ItemType = ListItemType.Item Or _
         ListItemType.EditItem) And _
         Not e.Item.ItemType = ListItemType.Footer Then
            ' Double-clicking a purchase order row opens the purchase order page in a new window,
            ' passing the text of the first cell as the order number.
            e.Item.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../PurchaseOrder/PurchaseOrder.aspx?PONumberFrmVendorHistory=" & e.Item.Cells(0).Text & "');Nwnd.focus();")
            e.Item.Attributes.Add("onmouseover", "this.style.cursor='hand'")
            e.Item.ToolTip = "Open " & Session("PurchaseOrder_CustomLabel") & ""
        End If
    End Sub
End Class
#End Region
