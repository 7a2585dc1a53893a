' Handles the vendor bill page's vendor-entry step. When a vendor ID is entered, the code checks
' for purchase-order receipts not yet billed and for posted, unbilled time and expense entries,
' and shows a prompt panel for each. Accepting the receipts prompt lists the vendor's purchase
' orders with unbilled receipts. Confirming that selection imports each received line into the
' bill as an expense or time line and stamps its receipts with the bill GUID held in ViewState.
' The hidden fields hdnCancel and hdnCancel2 record that a prompt was answered, so handlers can
' re-run txtVendorID_TextChanged to reach the next check without repeating a prompt.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on vendor ID change and is re-invoked with Nothing arguments by the panel handlers
    ''' after they set hdnCancel. The received-items prompt (Panel3) takes priority: the unbilled
    ''' time/expense prompt is considered only when Panel3 stays hidden, and the detail panel is
    ''' revealed only when neither prompt is showing.
    ''' </summary>
    Protected Sub txtVendorID_TextChanged(sender As Object, e As EventArgs) Handles txtVendorID.TextChanged
        ' Cleared so that cmdOk_Click's test for approval status "2" does not match until
        ' something sets the status again.
        Session("ApprovalStatusVB") = ""
        If Session("giVB_AllowAddNew") = False Then
            Exit Sub

        End If
        If fp_ItemReceivedWithoutBill(txtVendorID.Text) Then
            ' hdnCancel holds 1 once the received-items prompt has been answered; 0 means it has
            ' not been shown yet, so the panel is positioned and the rest of the form disabled
            ' behind it.
            If hdnCancel.Value = 0 Then
                Panel3.Style.Add("top", "170px")
                Panel3.Style.Add("left", "246px")
                Panel3.Visible = True
                Panel1.Enabled = False
                PanelAdEditSFSdetail.Enabled = False
                pnlBottom.Enabled = False
                PnlUnbilledTes.Visible = False
            Else
                ' Prompt already answered: the flag stays 1 and Panel3 stays hidden, letting the
                ' unbilled time/expense check below run.
                hdnCancel.Value = 1
            End If
        Else
            txtBillNo.Focus()
        End If

        If Panel3.Visible = False Then
            ' ff_unbilledTE also resets entries flagged 'L' back to 'N' before counting, so this
            ' check writes to the database on every pass that reaches it.
            If ff_unbilledTE(txtVendorID.Text) Then
                Dim strMessage As String = ""
                ' The wording uses session-held custom labels for time entries, expense entries
                ' and vendor.
                strMessage = "There are approved and unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel") & " Entries for this " & Session("VNDRCustonLabel") & ""

                strMessage += " Would you like to review and include them?"
                LblMsgUnbilledTendEl.Text = strMessage
                ' Same pattern as hdnCancel: once hdnCancel2 is 1, this prompt is suppressed on
                ' later passes.
                If hdnCancel2.Value = 0 Then
                    PnlUnbilledTes.Style.Add("top", "170px")
                    PnlUnbilledTes.Style.Add("left", "270px")
                    PnlUnbilledTes.Visible = True
                    Panel1.Enabled = False
                    ' When the bills grid is hidden, the detail panel is forced to display so the
                    ' disabled form stays visible behind the prompt.
                    If gridVendorBills.Style("display") = "none" Then
                        PanelAdEditSFSdetail.Style.Add("display", "block")
                    End If
                    PanelAdEditSFSdetail.Enabled = False
                    pnlBottom.Enabled = False
                    Panel3.Visible = False
                Else
                    hdnCancel2.Value = 1
                End If
            Else
                txtBillNo.Focus()
            End If
        End If
        ' The detail section, its label and its rule are revealed on a hidden-grid page only when
        ' no prompt is showing.
        If (Panel3.Visible = False) And (PnlUnbilledTes.Visible = False) Then
            If gridVendorBills.Style("display") = "none" Then
                PanelAdEditSFSdetail.Style.Add("display", "block")
                LblDetails.Visible = True
                hrDetails.Style.Add("visibility", "visible")

            End If
        End If
        ' Runs on every pass, prompt or not; txtProj is cleared so a project left from an import
        ' does not carry into the next entry.
        fp_FillList()
        txtProj.Text = ""
    End Sub

    ''' <summary>
    ''' Returns True when the vendor has at least one posted time or expense entry with no vendor
    ''' bill and a bill status of null, empty or 'N'. Any exception is swallowed and the function
    ''' returns its default, False.
    ''' </summary>
    Private Function ff_unbilledTE(ByVal _vendorID As String) As Boolean
        Try
            Dim cmdTEReset As OleDbCommand
            Dim intResult As Object

            ' Entries marked 'L' with no vendor bill are reset to 'N' first, so the count below
            ' includes them; both UPDATEs take the vendor from txtVendorID.Text rather than
            ' _vendorID, which is the value callers pass.
            Dim strSQL As String = "UPDATE TimeEntry SET TEBillStatus = 'N' WHERE "
            strSQL = strSQL & "TimeEntry.EmployeeID='" & Replace(txtVendorID.Text, "'", "''") & "'" & " AND (TimeEntry.TEBillStatus='L') "
            strSQL = strSQL & "AND TimeEntry.TEPosted<>0 AND TimeEntry.VendorBillID is null"

            gf_ExecuteQuery(Session("cnGlobal"), strSQL)
            strSQL = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE "
            strSQL = strSQL & "ExpenseLog.EmployeeID ='" & Replace(txtVendorID.Text, "'", "''") & "' "
            strSQL = strSQL & " AND (ExpenseLog.ELBilled='L')"
            strSQL = strSQL & " AND ExpenseLog.ELPosted<>0 "
            strSQL = strSQL & " AND ExpenseLog.VendorBillID is null ;"

            gf_ExecuteQuery(Session("cnGlobal"), strSQL)

            ' UNION ALL keeps every row, so the count is expense rows plus time rows; for example
            ' 2 expense and 3 time entries give 5.
            strSQL = "SELECT COUNT(*) FROM  "
            strSQL = strSQL & "(SELECT ExpenseLog.ELID as gID "
            strSQL = strSQL & "FROM ExpenseLog "
            strSQL = strSQL & "WHERE ExpenseLog.EmployeeID =? AND (ExpenseLog.ELBilled is null OR ExpenseLog.ELBilled='' OR ExpenseLog.ELBilled='N') AND ExpenseLog.ELPosted<>0 AND ExpenseLog.VendorBillID is null "
            strSQL = strSQL & "UNION ALL "
            strSQL = strSQL & "SELECT TimeEntry.TEID as gID FROM  "
            strSQL = strSQL & "TimeEntry "
            strSQL = strSQL & "WHERE TimeEntry.EmployeeID =? AND (TimeEntry.TEBillStatus is null OR TimeEntry.TEBillStatus='' OR TimeEntry.TEBillStatus='N') AND TimeEntry.TEPosted<>0  AND TimeEntry.VendorBillID is null" & ")  as temp"


            cmdTEReset = New OleDbCommand(strSQL, Session("cnGlobal"))
            ' OleDb binds ? placeholders by position, so the vendor ID is added twice, once per
            ' subquery; & "" turns Nothing into an empty string.
            cmdTEReset.Parameters.AddWithValue("?", _vendorID & "")
            cmdTEReset.Parameters.AddWithValue("?", _vendorID & "")
            intResult = cmdTEReset.ExecuteScalar

            ' ExecuteScalar returns the count as an Object, and the comparison with 0 is
            ' late-bound.
            If intResult = 0 Then
                ff_unbilledTE = False
            Else
                ff_unbilledTE = True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' True when a purchase order for the vendor has a detail line whose receipts without a vendor
    ''' bill sum to a nonzero quantity. Receipts are grouped by detail and bill ID, so billed and
    ''' unbilled receipts of one line are summed apart: 5 units billed plus 3 unbilled give a
    ''' null-bill group of 3, which counts. Exceptions yield False.
    ''' </summary>
    Private Function fp_ItemReceivedWithoutBill(ByVal _vendorID As String) As Boolean
        Try
            Dim cmdTEReset As OleDbCommand
            Dim intResult As Object
            Dim strSQL As String = ""
            strSQL = "SELECT Count(*) FROM PurchaseOrder " & _
                        "WHERE " & _
                        " PurchaseOrder.POID in (Select PurchaseOrderDetail.POID from PurchaseOrderDetail LEFT JOIN  " & _
                        " (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID,VendorBillID " & _
                        " FROM PurchaseOrderReceived" & _
                        " GROUP BY PODetailID,VendorBillID" & _
                        ") AS myPurchaseOrderReceivedTable" & _
                        " ON" & _
                        "   PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID" & _
                        "  WHERE ( " & _
                        "(myPurchaseOrderReceivedTable.RecievedUnits<>0) " & _
                        " AND " & _
                        "(myPurchaseOrderReceivedTable.VendorBillID  is null))) and PurchaseOrder.VendorID=?;"

            cmdTEReset = New OleDbCommand(strSQL, Session("cnGlobal"))
            cmdTEReset.Parameters.AddWithValue("?", _vendorID & "")
            intResult = cmdTEReset.ExecuteScalar

            If intResult = 0 Then
                fp_ItemReceivedWithoutBill = False
            Else
                fp_ItemReceivedWithoutBill = True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' POIDsSelected is a comma-separated list of already formatted GUID literals built by
    ''' cmdOk_Click and inserted verbatim into the IN clause. Each resulting row is pushed through
    ''' the entry controls and the add routines one line at a time.
    ''' </summary>
    Private Sub fp_fillItemReceivedWithoutBill(ByVal POIDsSelected As String)


        Try
            Dim strPODetailGuid As String = ""
            Dim dtItemsReceivedwoBills As DataTable
            Dim strSQL As String
            strSQL = ""
            ' Only receipts with a null VendorBillID are summed, and lines with no such receipts
            ' drop out through RecievedUnits <> 0; the constant columns give every row the same
            ' bill-line layout.
            strSQL = "SELECT [PurchaseOrderDetail].[PODetailID],'NULL' AS gID, [PurchaseOrderDetail].[ItemID] AS ItemID, [PurchaseOrderDetail].[ProjectID], [PurchaseOrderDetail].[Description], [PurchaseOrderDetail].[Rate] AS cost, '' AS dDate, myPurchaseOrderReceivedTable.RecievedUnits AS Units, '0' AS BillNumber, 'NULL' AS VendorBillID, '' AS bMemo ,'' as IsService,0 AS Xtra, ItemType as Type, 1 as ApprovalStatus,'' as BillStatus,'' as ApprovedBy, '' as approved,'' as EmployeeID FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID, VendorBillID FROM PurchaseOrderReceived where PurchaseOrderReceived.VendorBillID is NULL GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID where PurchaseOrderDetail.POID in (" & POIDsSelected & ") AND RecievedUnits <> 0 "
            dtItemsReceivedwoBills = gf_GetDataTable(Session("cnGlobal"), strSQL, 1, 10, Session("MaximumRecords"), True)
            Dim strCalcColumn As String = "Units*Cost"
            ' Expression column evaluated by the DataTable itself: Units 4 and cost 12.5 give an
            ' Amount of 50.
            Dim column As New DataColumn("Amount", Type.GetType("System.Double"), strCalcColumn)
            dtItemsReceivedwoBills.Columns.Add(column)
            ' The bill header is prepared and saved before any line is added, because each receipt
            ' is later stamped with the GUID kept in ViewState("VendorBillGuidID_AsString").
            fp_GetVendorBillIDJetSql("")
            Dim bCantInsert As Boolean = False
            fp_AddinVendorBillTable(bCantInsert)
            ' With blnIsClosed set, or the bill not saved (bCantInsert), nothing is imported and no
            ' receipt is linked.
            If blnIsClosed = True Or bCantInsert Then
                Exit Sub
            End If
            Dim inti As Integer
            For inti = 0 To dtItemsReceivedwoBills.Rows.Count - 1
                ' Type 0 lines go in as expense entries and Type 1 lines as time entries; any
                ' other type is not imported, and its receipts keep a null VendorBillID.
                Dim intType As Integer = dtItemsReceivedwoBills.Rows(inti).Item("Type")
                dtItemsReceivedwoBills.Rows(inti).Item("IsService") = intType
                If intType = 0 Then
                    txtActivity.Text = dtItemsReceivedwoBills.Rows(inti).Item("ItemID")
                    TxtDescription.Text = dtItemsReceivedwoBills.Rows(inti).Item("Description")
                    txtrate.Text = dtItemsReceivedwoBills.Rows(inti).Item("cost")
                    ' Expense lines take their markup from the expense item's ExpMarkup value.
                    txtMarkUp.Text = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", txtActivity.Text)
                    ' A null unit sum is written back as 0 before it is shown.
                    If (dtItemsReceivedwoBills.Rows(inti).Item("Units") Is System.DBNull.Value) Then
                        dtItemsReceivedwoBills.Rows(inti).Item("Units") = 0
                    End If
                    txtUnits.Text = dtItemsReceivedwoBills.Rows(inti).Item("Units")
                    txtProj.Text = dtItemsReceivedwoBills.Rows(inti).Item("ProjectID")
                    Dim SQLExp As String = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" + Replace(txtProj.Text, "'", "''") + "'"
                    ' A project whose ExpPartofContract is -1 never marks the expense as extra;
                    ' otherwise the extra flag follows the item's billable status for that
                    ' project.
                    If gf_ExecuteQueryScalar(SQLExp, Session("CnGlobal")) = "-1" Then
                        chkXtra.Checked = False
                    Else
                        If fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text) Then
                            chkXtra.Checked = True
                        Else
                            chkXtra.Checked = False
                        End If
                    End If
                    chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)
                    ' Loads the PO line's memo into txtNewMemo before the line is added.
                    fp_getPOLineItemMemo(dtItemsReceivedwoBills.Rows(inti).Item("PODetailID").ToString)
                    fp_AddNew2EL(False)
                    strSQL = ""
                    Try
                        ' Column 0 is PODetailID, so only this detail line's unbilled receipts get
                        ' the new bill's GUID, which also removes them from later unbilled-receipt
                        ' checks.
                        Dim SaveEID As String = dtItemsReceivedwoBills.Rows(inti).Item(0).ToString
                        ' Update PurchaseOrderReceived after recording the bill line
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            strPODetailGuid = " {guid {" & SaveEID & "}}"
                        Else
                            strPODetailGuid = " '{" & SaveEID & "}'"
                        End If
                        Dim strVendorGUID As String = ViewState("VendorBillGuidID_AsString")
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & strVendorGUID & "}'" & " Where PODetailID=" & strPODetailGuid & " AND VendorBillID is NULL"
                        Else
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & strVendorGUID & "}'" & " Where PODetailID=" & strPODetailGuid & " AND VendorBillID is NULL"
                        End If

                        ' A failure here is swallowed by the inner Try so the remaining lines
                        ' still import; the line just added stays on the bill.
                        gf_ExecuteQuery(Session("CnGlobal"), strSQL)

                    Catch ex As Exception
                    Finally
                    End Try
                ElseIf intType = 1 Then
                    txtActivity.Text = dtItemsReceivedwoBills.Rows(inti).Item("ItemID")
                    TxtDescription.Text = dtItemsReceivedwoBills.Rows(inti).Item("Description")
                    txtrate.Text = dtItemsReceivedwoBills.Rows(inti).Item("cost")
                    If (dtItemsReceivedwoBills.Rows(inti).Item("Units") Is System.DBNull.Value) Then
                        dtItemsReceivedwoBills.Rows(inti).Item("Units") = 0
                    End If
                    txtUnits.Text = dtItemsReceivedwoBills.Rows(inti).Item("Units")
                    txtProj.Text = dtItemsReceivedwoBills.Rows(inti).Item("ProjectID")
                    ' Time lines are never flagged extra, and their billable status is looked up
                    ' as an Activity.
                    chkXtra.Checked = False
                    chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Activity", txtProj.Text)
                    fp_getPOLineItemMemo(dtItemsReceivedwoBills.Rows(inti).Item("PODetailID").ToString)
                    fp_AddNew2TE(False)
                    strSQL = ""
                    Try
                        Dim SaveTEID As String = dtItemsReceivedwoBills.Rows(inti).Item(0).ToString
                        ' Update PurchaseOrderReceived after recording the bill line
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            strPODetailGuid = " {guid {" & SaveTEID & "}}"
                        Else
                            strPODetailGuid = " '{" & SaveTEID & "}'"
                        End If
                        Dim strVendorGUID As String = ViewState("VendorBillGuidID_AsString")
                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & strVendorGUID & "}'" & " Where PODetailID=" & strPODetailGuid & " AND VendorBillID is NULL"
                        Else
                            strSQL = "Update PurchaseOrderReceived set VendorBillID='{" & strVendorGUID & "}'" & " Where PODetailID=" & strPODetailGuid & " AND VendorBillID is  NULL"
                        End If

                        gf_ExecuteQuery(Session("CnGlobal"), strSQL)

                    Catch ex As Exception
                    Finally
                    End Try

                End If
            Next

            ' After an import the vendor is locked: the textbox is disabled and the vendor
            ' picker's client click returns false.
            txtVendorID.Enabled = False
            imgListVendorID.Attributes.Add("onclick", "javascript:return false;")

            Dim strVendorBillGUID As String = ViewState("VendorBillGuidID_AsString")
            fp_fillGrid(strVendorBillGUID, 0)
        Catch ex As Exception
            ' Lines added before the failure remain on the bill.
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Import Message", "<script language=Javascript> alert('The import could not be completed. Some lines may not have been added.'); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the PO detail memo, passed through CRTF2Text, into txtNewMemo. The box is cleared
    ''' first so that a line with no memo does not keep the previous line's memo.
    ''' </summary>
    Private Sub fp_getPOLineItemMemo(ByVal pPODetailId As String)
        Dim strLineItemIDWithFormat As String = String.Empty
        Dim strMemo As String = String.Empty
        Try
            ' Here the provider name is compared exactly as stored, without UCase.
            If Session("gs_DataProvider") = "JET" Then
                strLineItemIDWithFormat = " {guid {" & pPODetailId & "}}"
            Else
                strLineItemIDWithFormat = "'{" & pPODetailId & "}'"
            End If

            txtNewMemo.Text = ""
            strMemo = gf_ExecuteQueryScalar("select podmemo from purchaseorderdetail where PODetailID=" & strLineItemIDWithFormat & "", Session("CnGlobal"))
            If strMemo & "" <> "" Then
                txtNewMemo.Text = CRTF2Text(strMemo)
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Accepting the received-items prompt opens the PO selection list. Setting hdnCancel to 1 and
    ''' re-running the vendor handler skips Panel3 and moves on to the unbilled time/expense check.
    ''' </summary>
    Protected Sub cmdPnlOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPnlOk.Click
        pnlPODetails.Style.Add("top", "130px")
        pnlPODetails.Style.Add("left", "245px")
        Panel3.Visible = False
        pnlPODetails.Visible = True
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False

        fp_displayRecivedItems(txtVendorID.Text)
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The argument is matched against PurchaseOrder.VendorID, and the caller passes the vendor ID.
    ''' The query lists the vendor's purchase orders that meet the same rule as
    ''' fp_ItemReceivedWithoutBill.
    ''' </summary>
    Private Sub fp_displayRecivedItems(ByVal POIDsSelected As String)
        Dim strSQL As String = "SELECT [PurchaseOrder].[POID],[PurchaseOrder].[PODate], " & _
       " [PurchaseOrder].[PONumber] FROM PurchaseOrder WHERE " & _
       " PurchaseOrder.POID " & _
       "IN (SELECT PurchaseOrderDetail.POID " & _
                " FROM PurchaseOrderDetail LEFT JOIN " & _
                "(SELECT Sum(UnitsReceived)  AS RecievedUnits," & _
                "PODetailID,VendorBillID " & _
                " FROM PurchaseOrderReceived " & _
                " GROUP BY PODetailID,VendorBillID" & _
                ") AS myPurchaseOrderReceivedTable" & _
                "  ON  " & _
                " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID" & _
                "  WHERE ( " & _
                "(myPurchaseOrderReceivedTable.RecievedUnits<>0) " & _
                " AND " & _
                " (myPurchaseOrderReceivedTable.VendorBillID IS NULL)))" & _
                " AND " & _
                " PurchaseOrder.VendorID='" & Replace(POIDsSelected, "'", "''") & "';"

        Dim dt As DataTable

        dt = gf_GetDataTable(Session("cnGlobal"), strSQL, 1, 10, Session("MaximumRecords"), True)
        gridPORecv.DataSource = dt
        gridPORecv.DataBind()
        ' The first PO is preselected and checked, so confirming without changes imports at least
        ' that order.
        If gridPORecv.Items.Count > 0 Then
            gridPORecv.SelectedIndex = 0
            CType(gridPORecv.Items(0).FindControl("chkSel"), CheckBox).Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Declining the received-items prompt re-enables the form, marks the prompt answered and
    ''' re-runs the vendor check, so only the unbilled time/expense prompt can follow.
    ''' </summary>
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click

        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)
        txtVendorID.Focus()

    End Sub

    ''' <summary>
    ''' Closing the PO list restores the form and marks the prompt answered; lnkPORecvClose_Click
    ''' does the same for the link.
    ''' </summary>
    Protected Sub cmdPORecvClose_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdPORecvClose.Click
        PanelAdEditSFSdetail.Visible = True
        Panel1.Visible = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)

    End Sub

    Protected Sub lnkPORecvClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPORecvClose.Click
        PanelAdEditSFSdetail.Visible = True
        Panel1.Visible = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        hdnCancel.Value = 1
        txtVendorID_TextChanged(Nothing, Nothing)

    End Sub


    ''' <summary>
    ''' Confirms the PO selection and imports the unbilled received lines of the checked purchase
    ''' orders.
    ''' </summary>
    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdOk.Click

        ' Blocked when import is not allowed, or when the approval status is "2" and editing
        ' approved bills is not allowed.
        If (Session("giVB_AllowImport") = False) Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            Exit Sub
        End If
        Dim inti As Integer = 0
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        PanelAdEditSFSdetail.Visible = True
        Dim strPODetailGuids As String = ""
        Dim guidPOID As Guid
        If HiddenFieldUnReceivedPOs.Value = "True" Then

            For inti = 0 To gridPORecv.Items.Count - 1
                ' Cell 3 holds the POID text; rows that are unchecked or whose text does not parse
                ' as a GUID are skipped.
                If CType(gridPORecv.Items(inti).Cells(0).FindControl("chkSel"), CheckBox).Checked = True AndAlso Guid.TryParse(gridPORecv.Items(inti).Cells(3).Text.Trim(), guidPOID) Then
                    ' Builds the IN list for fp_fillItemReceivedWithoutBill: SQL gets quoted
                    ' literals and other providers get bare braces. For example, two checked rows
                    ' give '{a}','{b}' once the trailing comma is removed.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        strPODetailGuids &= "'{" & guidPOID.ToString() & "}',"
                    Else
                        strPODetailGuids &= "{" & guidPOID.ToString() & "},"
                    End If

                End If
            Next
            ' A non-empty string holds at least one GUID, so its final comma is dropped before the
            ' import.
            If strPODetailGuids.Trim <> "" Or strPODetailGuids.Length <> 0 Then
                strPODetailGuids = strPODetailGuids.Remove(strPODetailGuids.Length - 1, 1)
                fp_fillItemReceivedWithoutBill(strPODetailGuids)
            End If
        ElseIf HiddenFieldUnReceivedPOs.Value = "False" Then
            ' Treated as the prompt being answered with nothing imported.
            hdnCancel.Value = 1
        End If


        ' After an import the vendor check is re-run and btnAdd_Click is invoked.
        If strPODetailGuids.Trim <> "" Or strPODetailGuids.Length <> 0 Then
            txtVendorID_TextChanged(Nothing, Nothing)
            btnAdd_Click(Nothing, Nothing)
        End If
        ' When blnIsClosed is set, the unbilled-entries prompt is dismissed through its cancel
        ' handler.
        If blnIsClosed = True Then
            BtnCancelPnlMsgOnbilled_Click(Nothing, Nothing)
        End If
        HideControls("Hide Edit Panel")
    End Sub

End Class
