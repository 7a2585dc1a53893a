' Lists purchase orders that still have units to receive in a paged, sortable grid, after checking
' the session and the receive-items permission. Page_Load runs those gates, then on first load
' restores the user's saved rows-per-page and sort order and binds the grid. fp_BindGridRI builds
' one SQL statement from the checkbox, an approval setting and the sort order held in ViewState.
' Paging, sorting, row-count changes and the checkbox all rebind through it. Sort order and rows
' per page are saved back to per-user settings so the next visit restores them.
Imports System.Data.OleDb
Imports System.Data


Public Class PurchaseOrder_ShowReceiveItems
    Inherits System.Web.UI.Page
    Dim sortfield As String = ""
    Dim ls_LastSortOderField As String
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        ' A mismatch between the stored ID and the current session ID ends the response here, so
        ' nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Response.End stops processing, so a user without the receive-items flag never reaches
        ' the grid binding.
        If Session("MainSecurity_ReceiveItems") = False Then 'Check Security
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then

            ' The dropdown must be filled before its SelectedIndex is restored below, and the sort
            ' order must be in ViewState before fp_BindGridRI reads it.
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_CheckSecurityRI(Session("gs_UserID").ToString)

            If Session("VNDRCustonLabel") & "" <> "" Then
                gridShowReceiveItems.Columns(0).HeaderText = Session("VNDRCustonLabel")
            End If

            'set last items sort
            ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PO", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper())
            ' "PONumber Asc" is passed as the fallback, so the Asc/Desc toggle in the sort handler
            ' always has a value to test.
            ViewState("ls_LastSortOderField") = gf_GetSettings(Session("cnGlobal"), "ReciveItems_LastSortOrder", "PONumber Asc", True, Session("gs_UserID"))

            fp_BindGridRI()
            'HELP
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Purchase_Order_List.htm',false)")
            'HELP
        End If


    End Sub

    ''' <summary>
    ''' The first query branch keeps active POs with at least one detail line still open. For
    ''' example, 10 ordered and 4 received gives 6, which is over zero, so the PO is listed. A line
    ''' with no receipts yields NULL from the LEFT JOIN and is also listed. 5 ordered and 5 received
    ''' gives 0, which is excluded.
    ''' </summary>
    Private Sub fp_BindGridRI(Optional ByVal PageNumber As Integer = 0)

        Dim where1 As String = ""
        Dim UseApprStatus As String = ""
        Dim _DL2 As Boolean = False
        ' When this setting is true, both union branches are limited to ApprovalStatus=2.
        _DL2 = gf_GetSettings(Session("cnGlobal"), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
        Dim dt As DataTable

        If PageNumber = 0 Then
            gridShowReceiveItems.CurrentPageIndex = 0
        Else
            gridShowReceiveItems.CurrentPageIndex = PageNumber
        End If

        ' The page size comes straight from the dropdown, so it matches the page size passed to
        ' gf_GetDataTable below.
        gridShowReceiveItems.PageSize = ddRows.SelectedValue

        where1 = "SELECT PurchaseOrder.* , 0 as Recieved  FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID IN " & _
                " (SELECT PurchaseOrderDetail.POID " & _
                 " FROM PurchaseOrderDetail LEFT JOIN " & _
                " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " & _
                " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " & _
                " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL) "

        If _DL2 = True Then
            where1 = where1 & " AND PurchaseOrder.ApprovalStatus=2 "
        End If

        ' The second branch adds active POs with no open line and tags them Recieved=1. The row
        ' binding uses that tag to colour rows and word their tooltips.
        If chkShowAll.Checked = True Then     ' 'Show all which has no received items
            where1 = where1 & " Union ALL "
            where1 = where1 & "SELECT PurchaseOrder.*, 1 as Recieved  FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID NOT IN " & _
                " (SELECT PurchaseOrderDetail.POID " & _
                 " FROM PurchaseOrderDetail LEFT JOIN " & _
                " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " & _
                " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " & _
                " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL) "

            If _DL2 = True Then
                where1 = where1 & " AND PurchaseOrder.ApprovalStatus=2 "
            End If
        End If


        ' The ORDER BY is appended after any UNION ALL, so it sorts the combined result.
        If ViewState("ls_LastSortOderField") <> "" Then
            where1 += "ORDER BY " & ViewState("ls_LastSortOderField") & ";"
        Else
            where1 = where1 & "ORDER BY PONumber Asc;"
        End If

        ' The full query runs once only to count rows.
        Dim RecordCount As Integer = gf_GetDataTable2(Session("cnGlobal"), where1).Rows.Count
        Dim ListCount As Integer  'for paging

        If Not IsNothing(RecordCount) Or RecordCount < 1 Then
            ListCount = RecordCount
        Else
            ListCount = 1
        End If
        ' The count is set as VirtualItemCount, and gf_GetDataTable is passed the page number and
        ' page size.
        gridShowReceiveItems.VirtualItemCount = ListCount

        dt = New DataTable
        dt = gf_GetDataTable(Session("CnGlobal"), where1, PageNumber, ddRows.SelectedValue, System.Web.HttpContext.Current.Session("MaximumRecords"), False)
        gridShowReceiveItems.DataSource = dt
        gridShowReceiveItems.DataBind()

    End Sub

    Private Sub gridShowReceiveItems_ItemCreated(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridShowReceiveItems.ItemCreated

        If e.Item.ItemType = ListItemType.Header Then
            ' Tooltips go only on the header row and cover the first three columns.
            e.Item.Cells(0).ToolTip = "Vendor ID"
            e.Item.Cells(1).ToolTip = "Puchase Order Date"
            e.Item.Cells(2).ToolTip = "Puchase Order Number"
        End If

    End Sub


    Protected Sub gridShowReceiveItems_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridShowReceiveItems.ItemDataBound
        Dim RecCount As String = Nothing
        'Change background color for alternating rows
        If (e.Item.ItemType = ListItemType.Item) Or _
             (e.Item.ItemType = ListItemType.EditItem) Or _
             (e.Item.ItemType = ListItemType.AlternatingItem) Then

            ' Clicking the first cell opens the receiving popup. It passes the PO number taken
            ' from the third cell and the current checkbox state in the query string.
            e.Item.Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=" & e.Item.Cells(2).Text & " &ParamchkShowAll=" & chkShowAll.Checked() & "','ReceiveItems','status=0,top=200,left=50,toolbar=0,width=930,height=600,scrollbars=1,resizable=0');Nwnd.focus();")
            e.Item.Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")

            ' A "1" here is the Recieved tag from the fully received branch, so those rows get the
            ' billed text colour.
            If e.Item.Cells(4).Text.Trim = "1" Then
                e.Item.ForeColor = gColor_BilledGridRowTextColor
                e.Item.ToolTip = "Received " & Session("PurchaseOrder_CustomLabel")
            Else
                e.Item.ToolTip = "Receive " & Session("PurchaseOrder_CustomLabel")
            End If
        End If
    End Sub


    Protected Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAll.CheckedChanged
        ' Called with no argument, so it rebinds from the first page.
        fp_BindGridRI()
    End Sub

    ''' <summary>
    ''' Reads the user's security string and applies it. If entry 0 is zero, the page stops. If
    ''' entry 4 is zero, both print controls are disabled.
    ''' </summary>
    Public Sub fp_CheckSecurityRI(ByVal UID As String)
        Dim ii1 As Short
        Dim bytSecurity(7) As Byte
        Dim ls1 As String = Nothing

        ' Checks are skipped when security is off or the user is SUPERVISOR.
        If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then 'Check Security

            ls1 = gf_GetSecuritySettings(44, UID, Session("cnGlobal"), True, False)

            ' Each empty field between pipes becomes 1. For example, "|1||0|" becomes "|1|1|0|".
            ls1 = ls1.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' When the string starts with a pipe, Mid drops the first and last characters, leaving
            ' "1|1|0".
            If Left(ls1, 1) = "|" Then ls1 = Mid(ls1, 2, ls1.Length - 2)

            Dim ii As Integer = 0
            ' Stepping by 2 reads every other character, so each field is taken as a single digit.
            For ii1 = 0 To Len(Trim(ls1)) - 1 Step 2
                Try
                    ' Each slot first defaults to 1. A non-numeric character then leaves it at 1,
                    ' and fields past the eighth slot are dropped by the empty Catch blocks.
                    bytSecurity(ii) = "1"
                Catch
                End Try
                Try
                    bytSecurity(ii) = CByte(ls1.Substring(ii1, 1))
                Catch
                End Try

                ii = ii + 1
            Next
            If bytSecurity(0) = 0 Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If bytSecurity(4) = 0 Then
                lnkPrint.Enabled = False
                cmdPrint.Enabled = False
            End If

        End If

    End Sub

    Protected Sub gridShowReceiveItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridShowReceiveItems.PageIndexChanged
        Try
            gridShowReceiveItems.CurrentPageIndex = e.NewPageIndex()
            fp_BindGridRI(gridShowReceiveItems.CurrentPageIndex)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Sub gridShowReceiveItems_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridShowReceiveItems.SortCommand

        Try
            ' The direction flips on the previous order whatever column was clicked. For example,
            ' after "PONumber Asc", clicking VendorID gives "VendorID Desc".
            If ViewState("ls_LastSortOderField").Contains("Asc") Then
                sortfield = e.SortExpression & " Desc"
            Else
                sortfield = e.SortExpression & " Asc"
            End If
            ViewState("ls_LastSortOderField") = sortfield
            fp_BindGridRI(gridShowReceiveItems.CurrentPageIndex)
            ' The setting is saved only after the rebind succeeds, because an exception is
            ' rethrown before this line.
            gf_WriteSettings(Session("cnGlobal"), "ReciveItems_LastSortOrder", ViewState("ls_LastSortOderField"), True, Session("gs_UserID"))
        Catch ex As Exception
            Throw
        End Try

    End Sub
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' The page index resets to 0 because the old index may exceed the page count at the
            ' new size.
            gridShowReceiveItems.CurrentPageIndex = 0
            gridShowReceiveItems.PageSize = ddRows.SelectedValue

            ' With an empty grid the handler exits early, so the new row count is neither bound
            ' nor saved.
            If gridShowReceiveItems.Items.Count > 0 Then

                fp_BindGridRI(gridShowReceiveItems.CurrentPageIndex)
            Else

                Exit Sub
            End If
            gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PO", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' This shares a report with lnkPrint. Both are disabled together when security entry 4 is
        ' zero.
        gp_OpenReport("Open Purchase Orders", Session, Page, True, False)
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Any error is ignored, so the client script is still registered.
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_ShowReceiveItems), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Same behaviour as cmdClose, for the link version of the button.
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_ShowReceiveItems), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ' Same report call as cmdPrint.
        gp_OpenReport("Open Purchase Orders", Session, Page, True, False)
    End Sub

End Class
