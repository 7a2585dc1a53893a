' Shows one purchase order's history of ordered, received and billed items and its payments in a
' paged, sortable grid, above header fields read from the order record. Every path that loads an
' order ends in TxtBxAjxPON_TextChanged: typing a number, the refresh controls, the show-active
' checkbox and the query string on first load. That handler fills the header through
' fp_FillPurchaseOrder and then calls fp_fillGrid. fp_fillGrid sets the escaped number in sPONo
' and reuses strSQL, and fp_fillPayments reads sPONo, so it has to run after fp_fillGrid sets it.
' ViewState carries POID, IsPOInActive and LastPONumber between postbacks.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class PurchaseOrder_POTransHistory
    Inherits System.Web.UI.Page

    Dim dtPoDet As DataTable
    Dim lsTemp As String
    Dim dt As DataTable
    Dim msg As String = ""
    ''' <summary>
    ''' Instance fields start again on each request, so a sort field set here only affects the grid
    ''' fill in the postback that the sort click raised.
    ''' </summary>
    Dim sortfield As String = ""
    ''' <summary>
    ''' Shared, so one value is kept for every instance of this page in the application and the sort
    ''' direction alternates across all users' sort clicks.
    ''' </summary>
    Shared toggle As Boolean
    ''' <summary>
    ''' Overwritten in turn by fp_fillGrid and by each query in fp_fillPayments.
    ''' </summary>
    Dim strSQL As String = "" 'Variable to store SQL Statement
    ''' <summary>
    ''' PO number with its single quotes doubled, written by fp_fillGrid and read by
    ''' fp_fillPayments's queries.
    ''' </summary>
    Dim sPONo As String = ""
    Dim PageNumber As Int16
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the session's stored ID no longer matches the current session, a timeout message is
        ' written and Response.End stops the request, so nothing below runs.
        If Not Session("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        Me.Page.Title = CStr(Session("PurchaseOrder_CustomLabel") & " History")
        gp_AddGlobalClientVar(Me.Page)


        ' Runs on the first request only; on postbacks the controls keep their values through
        ' ViewState and the event handlers do the loading.
        If Not Page.IsPostBack Then
            fp_SetCustomLabels()

            fp_DisplayPOHistory()

            GridPOHistory.EditItemIndex = -1

            fp_FillPOAjaxList() 'Function to fill the Ajax List with POnumbers

            fp_SetControlAttributes()
            ' A False session flag disables both print controls.
            If Session("giPurchaseOrder_AllowPrint") = False Then
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Callers can open this page with a PO already chosen, for example ?ParamPONumber=PO100, which
    ''' fills the textbox and runs the same load as typing the number.
    ''' </summary>
    Sub fp_DisplayPOHistory()
        If Not IsNothing(Request.QueryString("ParamchkShowAll")) Then
            ViewState("Preserved_ChkAllState_RI") = Request.QueryString("ParamchkShowAll").ToString
        End If
        If Not IsNothing(Request.QueryString("ParamPONumber")) Then
            TxtBxAjxListPON.Text = Request.QueryString("ParamPONumber").ToString
            TxtBxAjxPON_TextChanged(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Blank or whitespace-only text rebinds the grid without loading any order. Otherwise the
    ''' header is filled first and the grid is then rebuilt from page 0.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then
                GridPOHistory.DataBind()
                Exit Sub
            End If

            If Trim(TxtBxAjxListPON.Text) <> "" Then

                PageNumber = GridPOHistory.CurrentPageIndex
                fp_FillPurchaseOrder()                                                                                        'PO Header & Detail
                fp_fillGrid(0)

            End If

            ' Focus is set on the receive date after each load.
            txtReciveDate.Focus()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the list read by the client autocomplete. Each entry is the PO number and the vendor
    ''' ID joined with ' |. '. With the active-only box checked, rows whose IsInActive is -1 are
    ''' left out.
    ''' </summary>
    Sub fp_FillPOAjaxList()
        Try
            Dim POIDTableAjax As DataTable
            Dim sSQL As String = "SELECT PONumber + ' |. ' + VendorID as ID"
            If ChkShowActive.Checked Then
                sSQL = sSQL & " FROM PurchaseOrder where IsInActive<>-1 order by PONumber Asc"
            Else
                sSQL = sSQL & " FROM PurchaseOrder order by PONumber "
            End If

            POIDTableAjax = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), sSQL, 1, 50, 1000, True)
            ' This session key must match the name passed to GetItems in Page_PreRender.
            Session("POIDTableAjax_POHist") = POIDTableAjax
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clearing first means a PO number with no matching row leaves the header empty instead of
    ''' still showing the previous order.
    ''' </summary>
    Sub fp_ClearPurchaseOrder() 'Function To Clear POHeader FormView
        TxtVendor.Text = ""
        txtMemo.Text = ""
        txtVendorAddress.Text = ""
        txtReciveDate.Text = ""
    End Sub

    ''' <summary>
    ''' Two steps: the PO number is turned into a POID kept in ViewState, and the full row is then
    ''' read by that POID. Quotes are doubled for the lookup, so O'Neil becomes O''Neil.
    ''' </summary>
    Sub fp_FillPurchaseOrder() 'Function Returns VendorID & POdate

        fp_ClearPurchaseOrder()

        Dim SqlComm As OleDbCommand, DR As OleDbDataReader = Nothing
        Dim CmdStr As String = String.Empty
        Dim ssqlCommand As String = String.Empty
        Dim stmpString As String = String.Empty
        Dim sDocImagePath As String = String.Empty
        SqlComm = Nothing
        Try
            ViewState("POID") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)).ToString
            CmdStr = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & ViewState("POID") & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                CmdStr = "SELECT * FROM PurchaseOrder WHERE POID = '{" & ViewState("POID") & "}';"
            End If

            SqlComm = New OleDbCommand(CmdStr, CType(Session("cnGlobal"), OleDbConnection))
            DR = SqlComm.ExecuteReader
            ' If more than one row comes back, the last row's values are the ones left in the
            ' controls and ViewState.
            While DR.Read

                TxtVendor.Text = CStr(DR("VendorID"))
                TxtVendor.ReadOnly = True
                ' Appending "" turns a DBNull memo into an empty string before CStr and CRTF2Text.
                txtMemo.Text = CRTF2Text(CStr(DR("POMemo") & ""))
                txtVendorAddress.Text = CStr(DR("ShipToAddress"))
                txtReciveDate.Text = CStr(DR("PODATE"))

                ViewState("POID_RI") = ViewState("POID")
                ViewState("ApprovalStatus_RI") = DR("ApprovalStatus") & ""
                ViewState("ApprovedBy_RI") = DR("ApprovedBy")
                fp_BindSubmitImages(ViewState("ApprovalStatus_RI"))
                ' CBool turns -1 into True. fp_fillGrid and the checkbox handler read this flag
                ' later.
                ViewState("IsPOInActive") = CBool(DR("IsInActive"))

            End While
            DR.Close()
            DR = Nothing
        Catch ex As Exception

        Finally
            ' Closes the reader when an exception skipped the Close inside the Try.
            If Not DR Is Nothing Then
                DR.Close()
                DR = Nothing
            End If

            SqlComm = Nothing
            CmdStr = Nothing
            ssqlCommand = Nothing
            stmpString = Nothing
            sDocImagePath = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Statuses "1" to "4" each show an image named after the status, so "2" shows
    ''' ~/images/Buttons/2.png. Any other value, including empty or Nothing (made "" by the
    ''' concatenation), hides the image.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByVal pApprovalStatus As String)

        Select Case pApprovalStatus & ""
            Case "1", "2", "3", "4"
                imgApprovalStatus.ImageUrl = "~/images/Buttons/" & pApprovalStatus & ".png"
                imgApprovalStatus.Visible = True

            Case Else
                imgApprovalStatus.Visible = False
        End Select

    End Sub


    ''' <summary>
    ''' PreRender runs on every request, including postbacks, so these client attributes are added
    ''' on each render.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDTableAjax_POHist',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxListPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")

    End Sub

    ''' <summary>
    ''' The tooltips are set by column position, so they must be moved if the grid's columns are
    ''' reordered.
    ''' </summary>
    Private Sub GridPOHistory_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPOHistory.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = "Type"
            e.Item.Cells(1).ToolTip = "Date"
            e.Item.Cells(2).ToolTip = "Project ID"
            e.Item.Cells(3).ToolTip = "Item ID ( Item / Invoice No ) "
            e.Item.Cells(4).ToolTip = "Units / Amount"
            e.Item.Cells(5).ToolTip = "Memo attached if any"
        End If
    End Sub

    ''' <summary>
    ''' Only data rows carry the LnkMemo control. Header and pager rows are skipped.
    ''' </summary>
    Protected Sub GridPOHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPOHistory.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim LnkMemoimage As LinkButton = e.Item.FindControl("LnkMemo")
            LnkMemoimage.Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this)")
        End If
    End Sub

    ''' <summary>
    ''' The sort expression lives only for this request. The grid is refilled at its current page,
    ''' and the shared toggle decides the direction.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPOHistory.SortCommand

        Try

            sortfield = e.SortExpression
            fp_fillGrid(GridPOHistory.CurrentPageIndex)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both close handlers register the same script under the same key.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POTransHistory), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    Protected Sub LnlClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnlClose.Click

        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POTransHistory), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    ''' <summary>
    ''' The trimmed PO number is passed to the report through Session("PONumber").
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim()
        gp_OpenReport("Purchase Orders History", Session, Page, True, False)
    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim()
        gp_OpenReport("Purchase Orders History", Session, Page, True, False)
    End Sub
    ''' <summary>
    ''' Empty or missing session labels leave the markup's default text in place. Concatenating ""
    ''' makes Nothing compare as empty.
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        'Field Labels
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            GridPOHistory.Columns(2).HeaderText = CStr(Session("gs_Project_CusLabels_0") & " ID")
        End If

        If Session("VNDRCustonLabel") & "" <> "" Then
            lblVendorID.Text = CStr(Session("VNDRCustonLabel") & " ID:")
            lblAddress.Text = CStr(Session("VNDRCustonLabel") & " Address:")
        End If

        If Session("PurchaseOrder_CustomLabel") & "" <> "" Then
            txtMsg.InnerText = CStr(" No transaction history exists for the selected " & Session("PurchaseOrder_CustomLabel") & ".Please make sure")
            txtMsg.InnerText += "  you have entered the above values correctly and click on the Refresh button again."
        End If
    End Sub

    ''' <summary>
    ''' Builds one UNION ALL of three branches: ordered detail lines, received lines, and
    ''' time/expense entries on vendor bills tied to this PO's receipts. Each branch returns the
    ''' same nine columns in the same order (Type, POID, CreatedOn, Date, ProjectID, Units, ItemID,
    ''' Memo, ID). The positional indexes used later depend on that order.
    ''' </summary>
    Private Sub fp_fillGrid(Optional ByVal PageNumber As Integer = 0)
        '-------------------------------------------------------------------
        ' SUB-ROUTINE NAME : fp_FillGrid
        '-------------------------------------------------------------------
        ' PURPOSE : Sub Routine to fill the data in datagrid
        '---------------------------------------------------------------------

        sPONo = Replace(TxtBxAjxListPON.Text.Trim(), "'", "''")

        ' Page 0 and any other value both end up as the current page index. Page size is fixed at
        ' 10.
        If PageNumber = 0 Then
            GridPOHistory.CurrentPageIndex = 0
        Else
            GridPOHistory.CurrentPageIndex = PageNumber
        End If
        GridPOHistory.PageSize = 10

        strSQL = "SELECT 'Item Ordered' AS Type"
        strSQL += ",PurchaseOrder.POID, PurchaseOrderDetail.CreatedOn AS CreatedOn, PODate AS [Date]"
        strSQL += ",PurchaseOrderDetail.ProjectID, PurchaseOrderDetail.Units AS Units"
        strSQL += ",PurchaseOrderDetail.ItemID AS ItemID"
        strSQL += ",PODMemo AS [Memo], PurchaseOrder.POID AS ID "
        strSQL += " FROM PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID = PurchaseOrderDetail.POID"
        strSQL += " WHERE PurchaseOrder.PONumber ='" & sPONo & "'"
        strSQL += " UNION ALL "
        strSQL += " SELECT 'Item Received' AS Type"
        strSQL += ",PurchaseOrder.POID, PurchaseOrderReceived.LastUpdated AS CreatedOn, DateReceived AS [Date]"
        strSQL += ",PurchaseOrderDetail.ProjectID, PurchaseOrderReceived.UnitsReceived AS Units"
        strSQL += ",PurchaseOrderDetail.ItemID AS ItemID"
        strSQL += ",PORMemo AS [Memo], PurchaseOrder.POID AS ID "
        strSQL += " FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail"
        strSQL += " ON PurchaseOrder.POID = PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived "
        strSQL += " ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID"
        strSQL += " WHERE PurchaseOrder.PONumber ='" & sPONo & "'"
        strSQL += " UNION ALL "
        ' In billed rows, ID holds the VendorBillID rather than the POID, Units holds TEHours and
        ' ItemID holds ActivityID. The click script for this row type uses that ID.
        strSQL += " SELECT 'Item Billed' AS Type, POID, TimeExpense.CreatedOn AS CreatedOn"
        strSQL += ",VendorBill.BillDate AS [Date], TimeExpense.ProjectID, TimeExpense.TEHours AS Units"
        strSQL += ",TimeExpense.ActivityID AS ItemID"
        strSQL += ",TimeExpense.TEELMemo AS [Memo], VendorBill.VendorBillID AS ID"
        strSQL += " FROM (VendorBill INNER JOIN TimeExpense "
        strSQL += " ON VendorBill.VendorBillID = TimeExpense.VendorBillID) INNER JOIN "
        ' DISTINCT stops a bill from repeating its entries. If two receipts of the PO sit on bill
        ' B, POR still has one row for B, so each TimeExpense row of B appears once.
        strSQL += " (SELECT DISTINCT PurchaseOrder.POID, PurchaseOrder.PONumber, PurchaseOrderReceived.VendorBillID"
        strSQL += " FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail "
        strSQL += " ON PurchaseOrder.POID = PurchaseOrderDetail.POID) "
        strSQL += " INNER JOIN PurchaseOrderReceived "
        strSQL += " ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID) POR "
        strSQL += " ON VendorBill.VendorBillID = POR.VendorBillID"
        strSQL += " WHERE PONumber='" & sPONo & "'"
        ' The ORDER BY applies to the whole union, so rows are listed by CreatedOn across all
        ' three types.
        strSQL += " ORDER By CreatedOn;"

        Dim dt As DataTable = Nothing
        Try
            ' fp_fillPayments appends Payment rows to this same table, relying on sPONo set above.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, PageNumber, 10, 5000, True)
            ''Calling Payment Function.
            fp_fillPayments(dt)
        Catch ex As Exception
        End Try

        '-----------------------------------
        Dim dv As DataView = dt.DefaultView
        ' Starting from False, the first sort in the application is ascending and the next one is
        ' descending, because toggle is flipped after each sort.
        If sortfield <> "" Then
            If toggle = True Then
                dv.Sort = sortfield & " DESC "
            Else
                dv.Sort = sortfield & " ASC "
            End If
            toggle = Not toggle
        End If

        GridPOHistory.DataSource = dv
        GridPOHistory.DataBind()
        ' The table is taken from the sorted view so its row order matches the order in which the
        ' grid received its rows.
        dt = dv.ToTable
        '---------------------------

        Dim bgbUnApprovedReceipts As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, ""))
        ' When the setting allows receiving unapproved orders, the value is the count of active
        ' rows for this PO with ApprovalStatus 2. Otherwise it is "1" for an order not flagged
        ' inactive and "" for one that is. Only a value other than "0" or "" enables the receive
        ' link.
        Dim idPOIsApproved As String = ""
        If bgbUnApprovedReceipts Then

            Dim strSQLApproveChk = "select count(*) from PurchaseOrder where poNumber=  '" & Replace(TxtBxAjxListPON.Text.Trim, "'", "''") & "' and IsInActive <> -1 and ApprovalStatus=2"
            idPOIsApproved = gf_ExecuteQueryScalar(strSQLApproveChk, CType(Session("cnGlobal"), OleDbConnection))

        ElseIf Not ViewState("IsPOInActive") Then
            idPOIsApproved = "1"
        End If

        Dim TID As String
        ' Click scripts are attached by the Type column (column 0). Item Received rows get none.
        For idx As Integer = 0 To dt.Rows.Count - 1
            Select Case dt.Rows(idx).Item(0).ToString.ToUpper
                Case "ITEM ORDERED"

                    ' The PO number is URL-encoded for the query string and then
                    ' JavaScript-escaped because it sits inside a single-quoted script string.
                    TID = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(TxtBxAjxListPON.Text.Trim))

                    If idPOIsApproved <> "0" And idPOIsApproved <> "" Then
                        GridPOHistory.Items(idx).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=" & TID & "&RIcaldFrm=POHistry','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                        GridPOHistory.Items(idx).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                        GridPOHistory.Items(idx).Cells(0).ToolTip = "Item Received"
                    Else
                        GridPOHistory.Items(idx).Cells(0).ToolTip = "cannot open receive items screen ,purchase order either inactive or unapproved"
                    End If

                Case "ITEM BILLED"
                    ' For billed rows, the ID column carries the vendor bill to open.
                    GridPOHistory.Items(idx).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(dt.Rows(idx).Item("ID").ToString)) & "&VBcaldFrm=POHistry','VendorBills','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                    GridPOHistory.Items(idx).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                    GridPOHistory.Items(idx).Cells(0).ToolTip = "Item Invoiced"
                Case "PAYMENT"
                    ' Without the payment right, the cell shows an alert instead of opening the
                    ' payment window.
                    If Session("MainSecurity_PAYMENT") = False Then
                        GridPOHistory.Items(idx).Cells(0).Attributes.Add("onclick", "javascript:alert('You do not have security right to view payment.Please contact your system administrator.');")
                        GridPOHistory.Items(idx).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                        GridPOHistory.Items(idx).Cells(0).ToolTip = "Payment received for the item"
                    Else
                        ' Column 6 is ItemID, which for Payment rows holds the invoice number from
                        ' fp_fillPayments.
                        GridPOHistory.Items(idx).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=POHistory&pItemID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(dt.Rows(idx).Item(6).ToString)) & "','Payments','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                        GridPOHistory.Items(idx).Cells(0).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                        GridPOHistory.Items(idx).Cells(0).ToolTip = "Payment received for the item"
                    End If

            End Select
        Next

        ' The no-history message shows only when the grid ended up with no items.
        If GridPOHistory.Items.Count = 0 Then
            txtMsg.Visible = True
        Else
            txtMsg.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Compares grid cells 4 and 5, converted implicitly from their text to Double, and colors a
    ''' row with the billed color. A received or billed row needs exactly one matching row in
    ''' dtPOHistory with the same PODetailID (column 11) and the same type. A payment row only needs
    ''' the two values to be equal.
    ''' </summary>
    Private Sub fp_ApplyGridRowColorTheme(ByVal dtPOHistory As DataTable)
        'Below logic to change color of grid row when PO is recieved or billed
        Dim Units As Double
        Dim UnitsReceived As Double
        Dim RowUnit As DataRow()
        For idx As Integer = 0 To GridPOHistory.Items.Count - 1

            Units = GridPOHistory.Items(idx).Cells(4).Text.Trim
            UnitsReceived = GridPOHistory.Items(idx).Cells(5).Text.Trim

            If Units <= UnitsReceived AndAlso GridPOHistory.Items(idx).Cells(0).Text.ToString.ToUpper = "ITEM RECEIVED" Then
                RowUnit = dtPOHistory.Select("PODetailID = '" & dtPOHistory.Rows(idx).Item(11).ToString & "' and Type = 'Item Received'")
                If RowUnit.Length = 1 Then
                    GridPOHistory.Items(idx).ForeColor = gColor_BilledGridRowTextColor
                Else
                    GridPOHistory.Items(idx).ForeColor = gColor_DefaultGridRowTextColor
                End If
            ElseIf Units = UnitsReceived AndAlso GridPOHistory.Items(idx).Cells(0).Text.ToString.ToUpper = "ITEM BILLED" Then
                RowUnit = dtPOHistory.Select("PODetailID = '" & dtPOHistory.Rows(idx).Item(11).ToString & "' and Type = 'Item Billed'")
                If RowUnit.Length = 1 Then
                    GridPOHistory.Items(idx).ForeColor = gColor_BilledGridRowTextColor
                Else
                    GridPOHistory.Items(idx).ForeColor = gColor_DefaultGridRowTextColor
                End If
            ElseIf Units = UnitsReceived AndAlso GridPOHistory.Items(idx).Cells(0).Text.ToString.ToUpper = "PAYMENT" Then
                GridPOHistory.Items(idx).ForeColor = gColor_BilledGridRowTextColor
            End If
        Next
    End Sub

    ''' <summary>
    ''' Three queries fill one DataSet: the TransactionIDs that TimeEntry and ExpenseLog hold for
    ''' vendor bills on this PO's receipts (grouped, so each ID appears once), and all of
    ''' TransactionTable left-joined to Payment. Each TransactionID leads to its transactions, then
    ''' to every row with the same invoice number, and only rows without a bill amount become
    ''' Payment rows in dt.
    ''' </summary>
    Private Sub fp_fillPayments(ByVal dt As DataTable)

        Dim UnitAmount As Double
        Dim UnitAmountPayment As Double
        Dim dr() As DataRow
        Dim drPayment() As DataRow
        Dim ds As DataSet
        Dim da As OleDb.OleDbDataAdapter

        ds = New DataSet()
        da = New OleDb.OleDbDataAdapter

        strSQL = "SELECT TransactionID FROM TimeEntry WHERE VendorBillID IN"
        strSQL += " (SELECT PurchaseOrderReceived.VendorBillID FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID ="
        strSQL += " PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID ="
        strSQL += " PurchaseOrderReceived.PODetailID where PurchaseOrder.PONumber= '" & sPONo & "') and TimeEntry.TransactionID is not null"
        strSQL += " group by TransactionID"

        da = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        da.Fill(ds, "TimeEntry")

        strSQL = "SELECT TransactionID FROM ExpenseLog WHERE VendorBillID IN"
        strSQL += " (SELECT PurchaseOrderReceived.VendorBillID FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID ="
        strSQL += " PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID ="
        strSQL += " PurchaseOrderReceived.PODetailID where PurchaseOrder.PONumber= '" & sPONo & "') and ExpenseLog.TransactionID is not null"
        strSQL += " group by TransactionID"

        da = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        da.Fill(ds, "ExpenseLog")

        ' This query has no PO filter. The PO filtering comes from the TransactionIDs collected
        ' above.
        strSQL = "SELECT TransactionTable.TransactionID, TransactionTable.TransactionDate AS [Date], TransactionTable.ProjectID AS [Project ID], "
        strSQL += "TransactionTable.PayId, TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionInvNum, "
        strSQL += "TransactionTable.TransactionPayAmtApplied AS AmtPaid, Payment.PayMemo,Payment.PayID AS PID, Payment.LastUpdated AS CreatedOn FROM TransactionTable LEFT JOIN "
        strSQL += "Payment ON TransactionTable.PayID = Payment.PayID ORDER BY TransactionTable.TransactionInvBillAmt DESC"

        da = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        da.Fill(ds, "TransactionTable")

        UnitAmountPayment = 0
        UnitAmount = 0


        For Each rows As DataRow In ds.Tables("TimeEntry").Rows
            Dim drRow As DataRow = Nothing

            drPayment = ds.Tables("TransactionTable").Select("TransactionID='" & rows("TransactionID").ToString & "'")
            For Each Row As DataRow In drPayment
                dr = ds.Tables("TransactionTable").Select("TransactionInvNum='" & Row("TransactionInvNum").ToString & "'")
                For Each DataR As DataRow In dr
                    ' A non-null bill amount marks the invoice row itself, whose amount goes only
                    ' into a local variable. For invoice INV7 with one row billing 500 and another
                    ' with a null bill amount and AmtPaid 200, only the second row is added, as a
                    ' Payment row with Units 200.
                    If Not DataR("TransactionInvBillAmt") Is System.DBNull.Value Then
                        UnitAmountPayment = CDbl(DataR("TransactionInvBillAmt"))
                    Else
                        ' The column names set here must exist in the table built by fp_fillGrid's
                        ' query. This TimeEntry loop leaves Memo unset.
                        drRow = dt.NewRow
                        drRow("Type") = "Payment"
                        drRow("Date") = DataR("Date")
                        drRow("ProjectID") = DataR("Project ID")
                        drRow("ItemID") = DataR("TransactionInvNum")
                        drRow("Units") = DataR("AmtPaid")
                        drRow("CreatedOn") = DataR("CreatedOn")
                        drRow("ID") = DataR("PID")
                        dt.Rows.Add(drRow)
                    End If
                Next
            Next
        Next

        ' Same walk as the TimeEntry loop, but for expense-log transactions. These rows also copy
        ' the payment memo.
        For Each rows As DataRow In ds.Tables("ExpenseLog").Rows
            Dim drRow As DataRow = Nothing
            drPayment = ds.Tables("TransactionTable").Select("TransactionID='" & rows("TransactionID").ToString & "'")

            For Each Row As DataRow In drPayment
                dr = ds.Tables("TransactionTable").Select("TransactionInvNum='" & Row("TransactionInvNum").ToString & "'")
                For Each DataR As DataRow In dr
                    If Not DataR("TransactionInvBillAmt") Is System.DBNull.Value Then
                        UnitAmount = CDbl(DataR("TransactionInvBillAmt"))
                    Else
                        drRow = dt.NewRow
                        drRow("Type") = "Payment"
                        drRow("Date") = DataR("Date")
                        drRow("ProjectID") = DataR("Project ID")
                        drRow("ItemID") = DataR("TransactionInvNum")
                        drRow("Units") = DataR("AmtPaid")
                        drRow("Memo") = DataR("PayMemo")
                        drRow("CreatedOn") = DataR("CreatedOn")
                        drRow("ID") = DataR("PID")
                        dt.Rows.Add(drRow)
                    End If
                Next
            Next
        Next
    End Sub

    Sub fp_SetControlAttributes()

        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&pShowActiveOnly=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        If ChkShowActive.Checked = True Then
            ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&pShowActiveOnly=true','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        End If

        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
    End Sub


    ''' <summary>
    ''' Refresh reloads whatever PO number is currently in the textbox.
    ''' </summary>
    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click
        TxtBxAjxPON_TextChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Checking active-only while an inactive PO is loaded saves its number in LastPONumber and
    ''' clears the box, so the reload below shows nothing. Unchecking with an empty box restores the
    ''' saved number. The list and picker are then rebuilt for the new filter before reloading.
    ''' </summary>
    Protected Sub ChckShowAllPOS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkShowActive.CheckedChanged
        Try

            If ChkShowActive.Checked And ViewState("IsPOInActive") = True Then
                ViewState("LastPONumber") = TxtBxAjxListPON.Text
                TxtBxAjxListPON.Text = ""
            ElseIf Not ChkShowActive.Checked Then
                If TxtBxAjxListPON.Text = "" Then
                    TxtBxAjxListPON.Text = ViewState("LastPONumber")
                End If

            End If

            fp_FillPOAjaxList()
            fp_SetControlAttributes()

            TxtBxAjxPON_TextChanged(Nothing, Nothing)

        Catch ex As Exception


        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the image refresh button.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        TxtBxAjxPON_TextChanged(Nothing, Nothing)
    End Sub
End Class
