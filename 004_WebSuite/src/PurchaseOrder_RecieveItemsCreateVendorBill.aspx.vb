' Records units received against the lines of a chosen purchase order and, when asked, raises a
' vendor bill for them in the same save. A PO number typed, picked from the popup list or passed
' in the query string goes through TxtBxAjxPON_TextChanged to fp_FillPurchaseOrder, which loads
' the header and calls fp_BindGrid to list the lines still open. Saving, from fp_Save or the
' grid's UpdateCommand, builds PurchaseOrderReceived rows. When the vendor-bill box is ticked,
' fp_GenerateBills must run first: it prepares dsVendorBill, its three adapters and VendorGuid,
' which fp_AddNew2TE and fp_AddNew2EL then use to queue TimeEntry or ExpenseLog rows. State passes
' between requests through Session keys (selected POID, sort field, show-all state, PO list table)
' and through ViewState values that the submit redirect reads.
Option Explicit On
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for the receive-items page; every handler reloads the current PO's lines by looking
''' up the POID from the PO number in TxtBxAjxListPON.
''' </summary>
Public Class PurchaseOrder_RecieveItemsCreateVendorBill
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the PO detail rows loaded by fp_BindGrid; it gets a computed Amount column and is
    ''' cleared once the grid and Session("dv") have been bound.
    ''' </summary>
    Dim dtPoDet As DataTable
    Dim lsTemp As String
    Dim dt As DataTable
    ''' <summary>
    ''' Untyped counter used only by ff_getPONum; it holds either the stored setting text or an
    ''' integer while the next free PO number is searched for.
    ''' </summary>
    Dim OldPNum
    Dim msg As String = ""
    Dim sortfield As String = ""
    ''' <summary>
    ''' Sort direction flag flipped by GridPODetail_SortCommand; True sorts ascending and False
    ''' descending in fp_BindGrid.
    ''' </summary>
    Shared toggle As Boolean
    ''' <summary>
    ''' Container for the VendorBill, EL and TE tables. Their empty schemas are loaded by
    ''' fp_GenerateBills, fp_GetEL and fp_GetTE, new rows are queued into them, and the adapters
    ''' below write them.
    ''' </summary>
    Private dsVendorBill As New DataSet
    ''' <summary>
    ''' Adapters for ExpenseLog, TimeEntry and VendorBill; each is created with an
    ''' OleDbCommandBuilder so that Update can insert the queued rows of its table in dsVendorBill.
    ''' </summary>
    Private daExpenseLog As OleDb.OleDbDataAdapter
    Private daTimeEntry As OleDb.OleDbDataAdapter
    Private daVendorBill As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Id of the vendor bill being built during a save; stamped on the VendorBill row, on each TE
    ''' or EL row and on each receipt row, then reset to Nothing when the save, update or edit
    ''' cancel finishes.
    ''' </summary>
    Shared VendorGuid As Guid
    Dim OldVBNum
    ''' <summary>
    ''' A mismatch between Session("ID") and the current SessionID ends the response with the expiry
    ''' message, so nothing below runs for a stale session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Me.Page)
        ' First-load sequence: the security checks come first because fp_CheckSecurityRI can end
        ' the response; the PO named in the query string or session is then loaded before the
        ' combos, attributes, PO list and date dropdowns are set up.
        If Not IsPostBack Then
            fp_CheckSecurityRI(Session("gs_UserID").ToString)
            fp_getUserSecurity_VBill(Session("gs_UserID").ToString)
            fp_showFirstRecordOnlOad()
            GridPODetail.EditItemIndex = -1

            fp_fillCombos()
            fp_attribs()
            fp_FillPOAjaxDD()
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, False)
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            ' Default sort column and operation mode for this page; fp_BindGrid reads the sort key
            ' on every bind.
            Session("sortfield_PODetailRecieveItems") = "ProjectID"
            Session("OprsnModePORecieveItems") = "new"

            ' Selects today's date in the three combos; the values must match the items that
            ' gp_FillDateDropdowns placed in them.
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            cmbYear.SelectedValue = Today.Year
            'Here calling setcontrolAttributes has to go after the attributes
            fp_SetControlAttributes()
            ' When a custom vendor label is configured, the vendor ID caption and the create-bill
            ' checkbox text and tooltip use it in place of the default wording.
            If Session("VNDRCustonLabel") & "" <> "" Then
                lblVendorID.Text = Session("VNDRCustonLabel") & " ID:"
                ChkBxCreateVndrBill.Text = "Create " & Session("VNDRCustonLabel") & " Bill On Save"
                ChkBxCreateVndrBill.ToolTip =  "Create " & Session("VNDRCustonLabel") & " Bill On Save"

            End If
            If Session("Client_CustomLabel") & "" <> "" Then
                lblShipTo.Text = Session("Client_CustomLabel") & " ID:"
            End If
        End If


    End Sub
    ''' <summary>
    ''' Wires client-side script. The list image opens the PO picker popup and sets the hidden
    ''' HiddnDoPostBkPONO flag to 1; when focus returns to TxtBxAjxListPON with that flag set, a
    ''' postback on that textbox fires TxtBxAjxPON_TextChanged, which loads the chosen PO.
    ''' </summary>
    Sub fp_SetControlAttributes()
        Dim lblnAllowApprovedPOSonly As Boolean
        ' The FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO setting (default "0") is converted to
        ' Boolean and passed to the popup, together with the preserved show-all state, so the
        ' popup lists the same POs as fp_FillPOAjaxDD.
        lblnAllowApprovedPOSonly = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False)
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&ReceivePOS=true&ReceivePOSAll=" & Session("Preserved_ChkAllState_RI") & "&pblnAllowApprovedPOSonly=" & lblnAllowApprovedPOSonly & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/recieve_items.htm',false);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/recieve_items.htm',false);")

        ' Any change to day, month or year runs the client validator across all three combos, so
        ' an impossible date such as 31 February is caught before postback.
        cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
        cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
        cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
    End Sub
    ''' <summary>
    ''' Applies the permission flags from security setting 44 to this page. The checks run only when
    ''' security is on and the user is not SUPERVISOR; otherwise the page stays fully enabled.
    ''' </summary>
    Sub fp_CheckSecurityRI(ByVal UID As String)
        Dim i As Short
        Dim bytPermission(7) As Byte
        If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
            Dim strControlList As String
            strControlList = gf_GetSecuritySettings(44, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            'Replacing the blanks with 1
            strControlList = strControlList.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' When the list starts with a pipe, both the first and the last character are dropped:
            ' "|1|0|1|" becomes "1|0|1". A trailing pipe is assumed.
            If Microsoft.VisualBasic.Left(strControlList, 1) = "|" Then
                strControlList = Mid(strControlList, 2, strControlList.Length - 2)
            End If
            Dim x As Short
            ' Reads one character at every second position, so each flag must be a single digit.
            ' For "1|0|1" the positions 0, 2 and 4 give flags 1, 0 and 1 for indexes 0, 1 and 2.
            For x = 0 To Len(Trim(strControlList)) - 1 Step 2
                Try
                    ' Each slot is first set to 1, so a character that CByte cannot parse leaves
                    ' that permission granted; an index past 7 raises inside the Try blocks and
                    ' that flag is dropped.
                    bytPermission(i) = CByte("1")
                Catch
                End Try
                Try
                    bytPermission(i) = CByte((strControlList.Substring(x, 1)))
                Catch
                End Try
                i += 1
            Next

            ' Flag 5 of zero denies the whole page: the permission message is written and the
            ' response ends.
            If bytPermission(5) = 0 Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' Flag 4 of zero disables both print controls.
            If bytPermission(4) = 0 Then
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Reads security setting 46 for vendor bills. Flag 2 enables or disables the create-bill
    ''' checkbox, and flag 5 sets Session("giVBRI_SkipEmployeeControl"), which fp_getBillableStatus2
    ''' checks before applying per-user billable overrides. The skip flag starts True, so when
    ''' security is off it stays True.
    ''' </summary>
    Private Function fp_getUserSecurity_VBill(ByVal UID As String) As Boolean
        Session("giVBRI_SkipEmployeeControl") = True
        Try
            Dim i, x As Short
            Dim bytPermission(6) As Byte
            ' All seven flags start granted, so flags absent from the stored list count as
            ' allowed.
            For x = 0 To 6
                bytPermission(x) = CByte("1")
            Next

            If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                Dim strControlList As String
                strControlList = gf_GetSecuritySettings(46, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                'Replacing the blanks with 1
                strControlList = strControlList.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Microsoft.VisualBasic.Left(strControlList, 1) = "|" Then
                    strControlList = Mid(strControlList, 2, strControlList.Length - 2)
                End If

                For x = 0 To Len(Trim(strControlList)) - 1 Step 2
                    Try
                        bytPermission(i) = CByte("1")
                    Catch
                    End Try
                    Try
                        bytPermission(i) = CByte((strControlList.Substring(x, 1)))
                    Catch
                    End Try
                    i += 1
                Next

                If bytPermission(2) = 0 Then
                    ChkBxCreateVndrBill.Enabled = False
                End If
                ' With fewer than 5 paid users the employee-control lookup is always skipped;
                ' otherwise flag 5 decides, with 0 meaning the per-user override is applied.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giVBRI_SkipEmployeeControl") = True
                Else
                    Session("giVBRI_SkipEmployeeControl") = CBool(bytPermission(5))
                End If
            End If
        Catch ex As Exception
            ' Any failure while reading the permissions, when security is on, falls back to the
            ' restrictive state: no vendor bill creation and employee control enforced.
            If Session("gb_SecurityOn") = True Then
                ChkBxCreateVndrBill.Enabled = False
                Session("giVBRI_SkipEmployeeControl") = False
            End If
        End Try
    End Function
    ''' <summary>
    ''' Selects the PO to show on first load. A PO number in the query string wins; otherwise the PO
    ''' number that cmdSubmit_Click left in the session before redirecting is reloaded once and then
    ''' removed.
    ''' </summary>
    Sub fp_showFirstRecordOnlOad()

        ' The incoming show-all state is kept in the session because fp_SetControlAttributes and
        ' fp_FillPOAjaxDD read it on later requests.
        If Not IsNothing(Request.QueryString("ParamchkShowAll")) Then
            Session("Preserved_ChkAllState_RI") = Request.QueryString("ParamchkShowAll").ToString()
        End If

        If IsNothing(Request.QueryString("ParamPONumber")) Then
            If Session("FrmSubmitShowtheSubmitedOneRI") <> Nothing Then

                TxtBxAjxListPON.Text = CType(Session("FrmSubmitShowtheSubmitedOneRI"), String)
                ' The change handler is called directly with Nothing arguments to run the same
                ' load path as a user edit of the PO box.
                TxtBxAjxPON_TextChanged(Nothing, Nothing)
                Session("FrmSubmitShowtheSubmitedOneRI") = Nothing

            End If
            Exit Sub
        End If
        TxtBxAjxListPON.Text = Request.QueryString("ParamPONumber").ToString()
        TxtBxAjxPON_TextChanged(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Binds one page of the PO's detail lines to GridPODetail. The total row count from
    ''' ff_GetRICountQury is set as VirtualItemCount for the pager, the page of rows comes from
    ''' gf_GetDataTable with size 10, an Amount column is computed, and the view is sorted and
    ''' bound. Callers pass the POID and the grid's current page index.
    ''' </summary>
    Sub fp_BindGrid(ByVal PPOID As Object, Optional ByVal PageNumber As Integer = 0)
        Dim lsSql As String
        Dim cmCmd As OleDb.OleDbCommand
        Dim dvDataView As DataView
        Dim liItemCount As Integer
        lsSql = ""

        If PageNumber = 0 Then GridPODetail.CurrentPageIndex = 0 Else GridPODetail.CurrentPageIndex = PageNumber

        GridPODetail.PageSize = 10

        cmCmd = New OleDb.OleDbCommand(ff_GetRICountQury(PPOID), CType(Session("cnGlobal"), OleDb.OleDbConnection))

        ' A DBNull count falls back to 1 so the pager still has one item. The scalar query is
        ' executed again to read the value.
        If Not IsDBNull(cmCmd.ExecuteScalar) Then
            liItemCount = cmCmd.ExecuteScalar
        Else
            liItemCount = 1
        End If

        cmCmd.Dispose()
        GridPODetail.VirtualItemCount = liItemCount


        ' The Jet provider needs the POID wrapped in braces inside the quotes; other providers get
        ' the bare value.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            lsSql = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits FROM PurchaseOrderDetail " + _
            "LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) " + _
            "AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID " + _
            "where PurchaseOrderDetail.POID='{" & PPOID.ToString & "}'  "
            ' Unless Show All is ticked, only lines with units left to receive are kept. Units 10
            ' with 4 received gives 6 and is kept; 10 received gives 0 and is dropped; a line with
            ' no receipts has a null ReceivedUnits from the LEFT JOIN, so the difference is null
            ' and the line is kept.
            If chkShowAll.Checked = False Then
                lsSql += " and ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0  or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
        Else
            lsSql = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits FROM PurchaseOrderDetail " + _
            "LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) " + _
            "AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID " + _
            "where PurchaseOrderDetail.POID='" & PPOID.ToString & "'  "
            If chkShowAll.Checked = False Then
                lsSql += " AND ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0  or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
        End If

        Try
            dtPoDet = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSql, PageNumber, 10, 0, False)
            Dim strAmountFormula As String = "Units*Rate"
            ' Expression column computed by the DataTable as Units times Rate. A line of 3 units
            ' at rate 12.5 shows Amount 37.5. A failure while adding it is ignored so binding can
            ' continue.
            Dim colAmount As New DataColumn("Amount", Type.GetType("System.Double"), strAmountFormula)
            Try
                dtPoDet.Columns.Add(colAmount)
            Catch ex As Exception

            End Try
            ' Sums Amount over the rows held in dtPoDet into Session("TotAmtPORI"). Rows with
            ' Amount 30 and 37.5 give 67.5, shown as a currency string after "Total: ".
            Session("TotAmtPORI") = 0
            Dim rcnt As Integer
            For rcnt = 0 To Me.dtPoDet.Rows.Count - 1
                Session("TotAmtPORI") += dtPoDet.Rows(rcnt)("Amount")
            Next

            lblAmount.Text = "Total: " + Format(Session("TotAmtPORI"), "C")

            dvDataView = dtPoDet.DefaultView
            ' Sort direction comes from the shared toggle, which GridPODetail_SortCommand flips on
            ' each header click.
            If Session("sortfield_PODetailRecieveItems") <> "" Then
                If toggle = True Then
                    dvDataView.Sort = Session("sortfield_PODetailRecieveItems") & " ASC"
                Else
                    dvDataView.Sort = Session("sortfield_PODetailRecieveItems") & " DESC"
                End If
            End If

            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                ' Column 4 heading takes the custom project label when one is set.
                GridPODetail.Columns(4).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            End If

            GridPODetail.DataSource = dvDataView
            GridPODetail.DataBind()

            ' The bound view is stored in the session after binding. dtPoDet is cleared next; any
            ' failure in this block is swallowed and leaves the grid as it was.
            Session("dv") = dvDataView
            fp_SetAmountTemplateCellValueFormat()
            dtPoDet.Clear()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds the COUNT query for fp_BindGrid using the same join, POID quoting and Show All filter
    ''' as the row query, so VirtualItemCount matches the rows that can be paged. Any exception
    ''' returns the string "0".
    ''' </summary>
    Function ff_GetRICountQury(ByVal POID As String) As String
        Dim tstrsql As String = ""
        Try
            tstrsql = "SELECT COUNT(*)"
            tstrsql = tstrsql + " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived "
            tstrsql = tstrsql + " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                tstrsql = tstrsql + " WHERE PurchaseOrderDetail.POID='{" + POID + "}' "
            Else
                tstrsql = tstrsql + " WHERE PurchaseOrderDetail.POID='" + POID + "' "
            End If

            If Me.chkShowAll.Checked = False Then
                tstrsql = tstrsql + " AND ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0 OR (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
            Return tstrsql
        Catch ex As Exception
            Return "0"
        End Try
    End Function
    ''' <summary>
    ''' Reformats each row's Amount label as currency with Session("No_Decimals") decimal places;
    ''' "37.5" with 2 decimals becomes a currency string ending in "37.50". The first label that
    ''' will not convert stops the loop and leaves the remaining rows unformatted.
    ''' </summary>
    Sub fp_SetAmountTemplateCellValueFormat()
        Dim ctr As Integer

        Try
            For ctr = 0 To GridPODetail.Items.Count - 1
                CType(GridPODetail.Items(ctr).FindControl("Amount"), Label).Text = FormatCurrency(CDbl(CType(GridPODetail.Items(ctr).FindControl("Amount"), Label).Text.Trim), CType(Session("No_Decimals"), Integer), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)


            Next

        Catch my_Error As Exception
            Exit Sub
        End Try


    End Sub
    ''' <summary>
    ''' Discards unsaved work: both option boxes are cleared and, when a PO number is present, the
    ''' header and the lines are reloaded from the database on the current page.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        ChkBxCreateVndrBill.Checked = False
        chkShowAll.Checked = False
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then Exit Sub
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            cmbShipTo.Enabled = False
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Main load path for a PO. It does nothing on an empty box; otherwise it loads the header
    ''' through fp_FillPurchaseOrder (which also binds the grid), locks the ship-to combo and binds
    ''' again. Errors are swallowed.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then Exit Sub
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)

            ' On postbacks the focus goes to whichever date combo comes first in tab order, so the
            ' user can set the receive date next.
            If Me.IsPostBack Then
                If cmbMonth.TabIndex < cmbDay.TabIndex Then
                    cmbMonth.Focus()

                Else
                    cmbDay.Focus()
                End If
            End If


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Leaves row edit mode, rebinds the grid and drops any vendor bill id prepared for this row.
    ''' </summary>
    Protected Sub GridPODetail_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.CancelCommand
        GridPODetail.EditItemIndex = -1
        ' Single quotes in the PO number are doubled before it is embedded in the lookup query.
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf((TxtBxAjxListPON.Text <> ""), TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
        VendorGuid = Nothing
    End Sub

    ''' <summary>
    ''' Puts the clicked row into edit mode and selects it, then rebinds so the edit template and
    ''' its TxtBxunitsRcvd box are rendered.
    ''' </summary>
    Protected Sub GridPODetail_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.EditCommand
        GridPODetail.EditItemIndex = e.Item.ItemIndex
        GridPODetail.SelectedIndex = e.Item.ItemIndex
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf((TxtBxAjxListPON.Text <> ""), TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
    End Sub
    ''' <summary>
    ''' Public entry to reset the form to new mode.
    ''' </summary>
    Public Sub fp_NewMode()
        fp_isAddNewMode("E")
    End Sub
    ''' <summary>
    ''' "E" clears the vendor, ship-to fields, grid and total, sets today's date and unlocks the
    ''' vendor box; "D" only locks the ship-to combo; any other code does nothing.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)
        Select Case sAction
            Case "E" 'New Mode
                lblAmount.Text = "Total Amount:0.0"
                TxtAjxVendor.Focus()
                TxtAjxVendor.ReadOnly = False
                TxtAjxVendor.Text = ""
                txtShipToAjx.Text = ""
                txtShipAddress.Text = ""
                cmbShipTo.SelectedIndex = 0
                cmbDay.SelectedValue = Today.Day
                cmbMonth.SelectedValue = Today.Month
                cmbYear.SelectedValue = Today.Year
                GridPODetail.DataSource = ""
                GridPODetail.DataBind()
            Case "D" 'Default Mode
                cmbShipTo.Enabled = False
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Fills the ship-to combo with values 0 to 3, matching the ShipToType codes that
    ''' fp_FillPurchaseOrder uses as the selected index: client, client contact and project
    ''' addresses named by their custom labels, then Custom Address.
    ''' </summary>
    Private Sub fp_fillCombos()
        Dim strArr(3) As String
        Dim dt As New DataTable
        Dim dr As DataRow
        dt.Columns.Add("ShipTo", Type.GetType("System.String"))
        dt.Columns.Add("Val", Type.GetType("System.Int16"))

        dr = dt.NewRow()
        dr("Val") = 0
        dr("ShipTo") = Session("Client_CustomLabel") & " Address"
        dt.Rows.Add(dr)

        dr = dt.NewRow()
        dr("Val") = 1
        dr("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dt.Rows.Add(dr)

        dr = dt.NewRow()
        dr("Val") = 2
        dr("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dt.Rows.Add(dr)
        dr = dt.NewRow()
        dr("Val") = 3
        dr("ShipTo") = "Custom Address"
        dt.Rows.Add(dr)


        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = dt
        cmbShipTo.DataBind()

    End Sub

    Sub fp_attribs()

    End Sub

    ''' <summary>
    ''' Builds the autocomplete list of active POs as "PONumber |. VendorID" and stores it in
    ''' Session("POIDRecieveItemsTableAjax"), the key the client GetItems call in Page_PreRender
    ''' names. The first query keeps POs with at least one line not fully received, using the same
    ''' null rule as fp_BindGrid.
    ''' </summary>
    Public Sub fp_FillPOAjaxDD()
        Dim tstrSql As String
        Dim tdt As Data.DataTable
        Dim lblnAllowApprovedPOSonly As Boolean = False
        Try
            lblnAllowApprovedPOSonly = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False)
            tstrSql = "SELECT PONumber + ' |. ' + VendorID as ID" + _
                " FROM PurchaseOrder" + _
                " WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID IN " + _
                " (SELECT PurchaseOrderDetail.POID " + _
                " FROM PurchaseOrderDetail LEFT JOIN " + _
                " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID" + _
                " FROM PurchaseOrderReceived" + _
                " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " + _
                " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " + _
                " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
            ' The approval filter is appended after the closing parenthesis of the IN subquery, so
            ' it restricts the outer PurchaseOrder rows to ApprovalStatus 2.
            If lblnAllowApprovedPOSonly = True Then
                tstrSql = tstrSql & " AND PurchaseOrder.ApprovalStatus=2"
            End If
            ' With the preserved show-all state "True", a UNION adds the active POs that have no
            ' open line, so fully received POs can be picked as well; the same approval filter is
            ' applied to that half.
            If Session("Preserved_ChkAllState_RI") = "True" Then
                tstrSql = tstrSql & " Union "
                tstrSql = tstrSql & "SELECT PONumber + ' |. ' + VendorID as ID" + _
               " FROM PurchaseOrder" + _
               " WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID NOT IN " + _
               " (SELECT PurchaseOrderDetail.POID " + _
               " FROM PurchaseOrderDetail LEFT JOIN " + _
               " (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID" + _
               " FROM PurchaseOrderReceived" + _
               " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON " + _
               " PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " + _
               " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
                If lblnAllowApprovedPOSonly = True Then
                    tstrSql = tstrSql & " AND PurchaseOrder.ApprovalStatus=2"
                End If

            End If

            ' The table is requested as page 1 of 50 rows, capped by Session("MaximumRecords").
            ' Errors are swallowed and leave the previous session list in place.
            tdt = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), tstrSql, 1, 50, CType(Session("MaximumRecords"), Integer), True)
            Session("POIDRecieveItemsTableAjax") = tdt

        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Blanks the vendor and ship-to fields before a PO is loaded, so no values from the previous
    ''' PO remain if the read fails.
    ''' </summary>
    Public Sub fp_ClearPurchaseOrder()
        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""
    End Sub

    ''' <summary>
    ''' Loads the header of the PO named in TxtBxAjxListPON. It resolves the POID from the PO number
    ''' and keeps it in the session, reads the PurchaseOrder row into the vendor, ship-to and
    ''' approval fields, keeps the submit values in ViewState, sets the PO and detail modes, and
    ''' binds the grid. Any failure empties the grid instead.
    ''' </summary>
    Public Sub fp_FillPurchaseOrder()
        fp_ClearPurchaseOrder()
        Dim mySqlCmd As OleDb.OleDbCommand, myDataReader As OleDb.OleDbDataReader = Nothing
        mySqlCmd = Nothing
        Dim strQry As String = String.Empty
        Dim strShipToID As String = String.Empty
        Dim strProjectID As String = String.Empty
        Dim strClientID As String = String.Empty
        Dim strShipToAddress As String = String.Empty

        Try
            Session("POIDFromAjxListPORecieveItems") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & TxtBxAjxListPON.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString
            ' The Jet provider takes a {guid {...}} literal; the SQL provider is given the id as a
            ' quoted string in braces.
            strQry = "SELECT * FROM PurchaseOrder " & _
                     "WHERE POID = {guid {" & Session("POIDFromAjxListPORecieveItems") & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strQry = "SELECT * FROM PurchaseOrder " & _
                         "WHERE POID = '{" & Session("POIDFromAjxListPORecieveItems") & "}';"
            End If
            mySqlCmd = New OleDb.OleDbCommand(strQry, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            myDataReader = mySqlCmd.ExecuteReader


            While myDataReader.Read

                TxtAjxVendor.Text = CType(myDataReader("VendorID"), String)
                ' Vendor and ship-to type come from the PO and are locked, since receiving does
                ' not change them.
                TxtAjxVendor.ReadOnly = True

                cmbShipTo.SelectedIndex = myDataReader("ShipToType")
                cmbShipTo.Enabled = False

                txtShipAddress.Text = CType(myDataReader("ShipToAddress"), String)
                ' ShipToType selects which id fills the ship-to box and which custom label is
                ' shown: 0 client, 1 client contact, 2 project.
                If myDataReader("ShipToType") = 0 Then
                    txtShipToAjx.Text = myDataReader("ClientID") & ""
                    lblShipTo.Text = Session("Client_CustomLabel") & " ID:"

                ElseIf myDataReader("ShipToType") = 1 Then
                    txtShipToAjx.Text = myDataReader("CliConID") & ""
                    lblShipTo.Text = Session("ClientCon_CustomLabel") & ":"
                ElseIf myDataReader("ShipToType") = 2 Then
                    txtShipToAjx.Text = myDataReader("ProjectID") & ""
                    lblShipTo.Text = Session("gs_Project_CusLabels_0") & " ID:"
                Else
                    If cmbShipTo.SelectedIndex = 4 Then
                        txtShipToAjx.Text = ""
                        lblShipTo.Text = ""
                    End If
                End If
                ' The approver is shown only when ApprovalStatus is "2"; any other status clears
                ' the box.
                If CType(myDataReader("ApprovalStatus") & "", String) = "2" Then
                    txtApprovedBy.Text = CType(myDataReader("ApprovedBy") & "", String)
                Else
                    txtApprovedBy.Text = ""
                End If
                Session("ls_PODateRI") = myDataReader("PODATE")
                ' These ViewState values survive the postback and are read by cmdSubmit_Click to
                ' build the submit form's query string.
                ViewState("POID_RI") = Session("POIDFromAjxListPORecieveItems")
                ViewState("ApprovalStatus_RI") = CType(myDataReader("ApprovalStatus") & "", String)
                ViewState("ApprovedBy_RI") = myDataReader("ApprovedBy")
                ViewState("ShipToAdres_ProjCliOrCliCon_RI") = txtShipToAjx.Text
                fp_BindSubmitImages(ViewState("ApprovalStatus_RI"))
            End While
            ' PO mode is set to edit and detail mode to new after the header is read, even when
            ' the reader returned no row.
            Session("POMODERI") = "EDIT"
            Session("PODETAILMODERCVITEMS") = "NEW"
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)
            myDataReader.Close()
            myDataReader = Nothing
        Catch ex As Exception
            GridPODetail.DataSource = ""
            GridPODetail.DataBind()
            Exit Sub
        Finally
            If Not myDataReader Is Nothing Then
                myDataReader.Close()
                myDataReader = Nothing
            End If
            mySqlCmd = Nothing
            strQry = Nothing
            strShipToID = Nothing
            strProjectID = Nothing
            strClientID = Nothing
            strShipToAddress = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Shows the status image named after the approval status for statuses 1 to 4 (status 2 uses
    ''' ~/images/Buttons/2.png); any other value, blank included, hides it.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByVal pApprovalStatus As String)
        Select Case CType(pApprovalStatus & "", String)
            Case "1", "2", "3", "4"
                imgSubmit.ImageUrl = "~/images/Buttons/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True

            Case Else
                imgSubmit.Visible = False

        End Select
    End Sub
    ''' <summary>
    ''' Re-adds the autocomplete script on every request: typing queries the session PO list,
    ''' leaving the box hides the match list, and browser autocomplete is turned off.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDRecieveItemsTableAjax',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxListPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
    End Sub
    ''' <summary>
    ''' Prepares the units box of each bound row. The edit row gets focus and the client blur
    ''' handler. When CheckBox1 is unchecked, other rows show 0 units. When it is ticked, every row
    ''' becomes editable in place: the first row gets focus, and typing in a units box ticks that
    ''' row's ChckApply, which fp_Save requires before it records the row.
    ''' </summary>
    Protected Sub GridPODetail_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemDataBound

        If e.Item.ItemType = ListItemType.EditItem Then
            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()
            End If
            With CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
                .Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
            End With
        ElseIf CheckBox1.Checked = False And Not e.Item.ItemType = ListItemType.EditItem Then
            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = 0
            End If
        ElseIf CheckBox1.Checked = True And Not e.Item.ItemType = ListItemType.EditItem Then
            Dim tcheckboxID As String
            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                If e.Item.ItemIndex = 0 Then
                    CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()
                End If

                With CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
                    .Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
                    tcheckboxID = CType(e.Item.FindControl("ChckApply"), CheckBox).ClientID
                    .Attributes.Add("onkeyup", "javascript:document.getElementById('" & tcheckboxID & "').checked=true;")
                End With
                CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this)")

            End If
        End If

        ' For all rows but the edit row, non-empty units, on-hand and rate values are formatted
        ' with the configured decimals for units and for rates.
        If Not e.Item.ItemType = ListItemType.EditItem Then
            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                If Not CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = "" Then
                    CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = FormatNumber(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text, gs_DecimalPlacesForUnits, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                End If
                If Not CType(e.Item.FindControl("OnHand"), Label).Text = "" Then
                    CType(e.Item.FindControl("OnHand"), Label).Text = FormatCurrency(CType(e.Item.FindControl("OnHand"), Label).Text, gs_DecimalPlacesForUnits, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                End If
                If Not CType(e.Item.FindControl("Rate"), Label).Text = "" Then
                    CType(e.Item.FindControl("Rate"), Label).Text = FormatCurrency(CType(e.Item.FindControl("Rate"), Label).Text, gs_DecimalPlacesForRates, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Returns the receive date as a string that callers convert with CDate. If any combo still
    ''' shows its placeholder (MM, DD, YYYY) or is empty, today's date is used; the chosen parts are
    ''' also left in the session.
    ''' </summary>
    Function ff_ReceiveDate() As String
        If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
            Session("PORIDateDay") = Today.Day
            Session("PORIDateMonth") = Today.Month
            Session("PORIDateYear") = Today.Year
        Else
            Session("PORIDateDay") = cmbDay.SelectedValue
            Session("PORIDateMonth") = cmbMonth.SelectedValue
            Session("PORIDateYear") = cmbYear.SelectedValue
        End If

        Dim lsDate As String = gf_ConvertDateToString(Session("PORIDateDay"), Session("PORIDateMonth"), Session("PORIDateYear"))
        Return lsDate
    End Function

    ''' <summary>
    ''' Saves the single row being edited. A blank units box does nothing. With the create-bill box
    ''' ticked, the bill is prepared first and one TE or EL row is queued for the item; the bill
    ''' tables are written before the receipt row is inserted. The grid and the PO list are then
    ''' refreshed, and VendorGuid is always cleared at the end.
    ''' </summary>
    Protected Sub GridPODetail_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.UpdateCommand
        Dim dt As New DataTable
        Try
            If Trim(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text) = "" Then Exit Sub

            If ChkBxCreateVndrBill.Checked Then
                fp_GenerateBills()

            End If
            ' The always-false WHERE returns no rows, only the table schema, which is enough for
            ' NewRow and for the command builder to generate the INSERT.
            Dim strQuery As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            Dim myOleDbDataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim cmdBldr As New OleDb.OleDbCommandBuilder(myOleDbDataAdapter)
            myOleDbDataAdapter.Fill(dt)
            Dim dr As DataRow
            dr = dt.NewRow()
            Dim gID As Guid = Guid.NewGuid
            dr("POReceiveID") = gID
            dr("PODetailID") = CType(e.Item.FindControl("PODetailID"), Label).Text
            dr("UnitsReceived") = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text
            dr("DateReceived") = CType(ff_ReceiveDate(), Date)
            dr("LastUpdated") = Date.UtcNow
            If ChkBxCreateVndrBill.Checked Then
                dr("VendorBillID") = VendorGuid
                ' The row's ChckBxSrvcExp box picks the target: ticked makes a TimeEntry, unticked
                ' an ExpenseLog entry.
                If CType(e.Item.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                    fp_AddNew2TE(e.Item)
                Else
                    fp_AddNew2EL(e.Item)
                End If
            End If


            ' The VendorBill row goes first, then ExpenseLog, then TimeEntry, so the bill exists
            ' before the rows and the receipt that carry its VendorBillID.
            If ChkBxCreateVndrBill.Checked Then
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))

            End If

            dt.Rows.Add(dr)
            myOleDbDataAdapter.Update(dt)
            GridPODetail.EditItemIndex = -1
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf((TxtBxAjxListPON.Text <> ""), TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
            fp_FillPOAjaxDD()

            ' When no open lines remain after the save, the PO box and the header fields are
            ' cleared.
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If
        Catch ex As Exception
        Finally
            VendorGuid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a vendor bill for the current save: it loads the empty VendorBill schema with an
    ''' insert builder, creates a new VendorGuid, loads the EL and TE schemas, and queues the bill
    ''' row. It must run before fp_AddNew2TE or fp_AddNew2EL, which use those tables and that id.
    ''' Failures are swallowed.
    ''' </summary>
    Private Sub fp_GenerateBills()
        'Expense Log and Time Entry entry to common common vendor bill table
        Dim strQuery As String
        strQuery = "SELECT VendorBill.* FROM VendorBill where 1=2"
        Try
            daVendorBill = New OleDb.OleDbDataAdapter(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daVendorBill.Fill(dsVendorBill, "VendorBill")
            Dim cbVB As New OleDb.OleDbCommandBuilder(daVendorBill)
            VendorGuid = Guid.NewGuid
            fp_GetEL()
            fp_GetTE()
            fp_AddinVendorBillTable()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_GetEL()
        Try
            Dim strQuery As String

            ' Only the columns that fp_AddNew2EL fills are selected, so the command builder's
            ' INSERT covers exactly those ExpenseLog fields.
            strQuery = "SELECT ELID, ProjectID, EmployeeID, ExpID, "
            strQuery += " ELDescription, ELCost, ELBillable, ELChgAmt, ELDate, "
            strQuery += " ELUnits, isSub, ApprovalStatus, ApprovedBy, VendorBillID, " & _
                        " Reimbursable,"
            strQuery += " ELMarkup, "
            strQuery += " Other1, Other2, Other3,"
            strQuery += " ELXtra ,"
            strQuery += " ExpType, ELPosted,ELMemo,ELMemoFlag, ELBilled, LastUpdated,CreatedOn,ELTax1, ELTax2, ELTax3,ShowMemoOnInvoice,ShowMemoOnJournal,"
            strQuery += "PurchaseTaxRate,Classification,IncomeAccountID,ExpenseAccountID"
            strQuery += ",CurrencyMultiplier,CurrencyID,ELCostForeign "
            strQuery += " FROM ExpenseLog WHERE 1=2;"
            daExpenseLog = New OleDb.OleDbDataAdapter(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            daExpenseLog.Fill(dsVendorBill, "EL")
            Dim cbEL As New OleDb.OleDbCommandBuilder(daExpenseLog)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_GetTE()
        Try
            Dim strQuery As String

            ' Column list matches what fp_AddNew2TE sets on TimeEntry rows; the always-false
            ' filter returns only the schema.
            strQuery = "SELECT TimeEntry.TEID, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ProjectName, "
            strQuery += " TimeEntry.ActivityID,TimeEntry.TETax1,TimeEntry.TETax2,TimeEntry.TETax3, TimeEntry.TEHours, TimeEntry.TEDescription, TimeEntry.TEDate, "
            strQuery += " TimeEntry.TEBill, TimeEntry.TEBillRate, TimeEntry.TECostRate, TimeEntry.aHours, "
            strQuery += " TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3,"
            strQuery += " TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus, TimeEntry.VendorBillID, TimeEntry.isSub, " & _
                        " TimeEntry.TEPosted,TimeEntry.TEMemo, TimeEntry.TEMemoExists, TimeEntry.TEBillStatus, " & _
                        " TimeEntry.LastUpdated,TimeEntry.TEXtraWork,CreatedOn,TimeEntry.TETaxFlag, ShowMemoOnInvoice, ShowMemoOnJournal,Classification,IncomeAccountID,ExpenseAccountID FROM TimeEntry WHERE 1=2;"
            daTimeEntry = New OleDb.OleDbDataAdapter(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daTimeEntry.Fill(dsVendorBill, "TE")
            Dim cbTE As New OleDb.OleDbCommandBuilder(daTimeEntry)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Queues one VendorBill row under VendorGuid for the vendor shown, numbered by ff_getVBNum.
    ''' The bill date and the due date both equal the receive date, and the memo is set only when
    ''' one was typed.
    ''' </summary>
    Private Sub fp_AddinVendorBillTable()
        Dim drNewVbill As DataRow

        Try
            drNewVbill = dsVendorBill.Tables("VendorBill").NewRow()
            drNewVbill("VendorBillID") = VendorGuid
            drNewVbill("BillNumber") = ff_getVBNum()
            drNewVbill("BillDate") = CDate(ff_ReceiveDate())
            drNewVbill("VendorID") = TxtAjxVendor.Text
            If txtMemo.Text <> "" Then drNewVbill("BillMemo") = txtMemo.Text
            drNewVbill("BillDueDate") = CDate(ff_ReceiveDate())
            drNewVbill("LastUpdated") = Date.UtcNow

            dsVendorBill.Tables("VendorBill").Rows.Add(drNewVbill)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Finds the next free PO number. The stored LASTPONUM setting is incremented by one; an empty
    ''' setting is seeded as 1000 and 1001 is returned. Numbers already used by a PurchaseOrder are
    ''' skipped.
    ''' </summary>
    Private Function ff_getPONum() As String

        OldPNum = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", " ", False)
        If OldPNum Is String.Empty Then
            OldPNum = 1000
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", OldPNum, False)
            OldPNum = OldPNum + 1
        Else
            OldPNum = CInt(OldPNum) + 1
        End If

        Dim lsSql As String
        Dim strEmpId As Object
        ' Probes upward until no PO has the number: if 1001 and 1002 exist, 1003 is returned.
        While True
            lsSql = "Select Count(*) from PurchaseOrder where PONumber='" & OldPNum.ToString & "'"
            strEmpId = gf_ExecuteQueryScalar(lsSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If strEmpId.ToString <> "" And strEmpId.ToString <> "0" Then
                OldPNum = CInt(OldPNum) + 1
            Else
                Exit While
            End If
        End While
        ff_getPONum = OldPNum
    End Function
    ''' <summary>
    ''' Builds the next vendor bill number from the VB_LASTVBNUM template, whose counter sits
    ''' between braces. For "VB{0099}" the counter becomes 100, is padded to the old width as 0100,
    ''' the template becomes "VB{0100}" and "VB0100" is returned. The braced template is kept in the
    ''' ByRef argument and in ViewState, where fp_Save persists it after a successful save.
    ''' </summary>
    Function ff_getVBNum(Optional ByRef ls_VBInvNumFull As String = "", Optional ByVal ReducebyOne As Boolean = False) As String
        Dim l1 As Integer = -1
        Dim l2 As Integer = -1
        Dim liTemp As Integer = 0
        Dim OldVBNum As String
        Dim NewVBNum As Integer
        Dim SmallVBNum As String
        Dim ls_vbLast As String
        Dim PrePartOfTheVbNum, PostpartofTheVBnum As String
        Dim ls_VBCount As String

        OldVBNum = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "VB_LASTVBNUM", "{1000}", False)
        ' A template with no closing brace after position 0 is first normalised by
        ' ff_AddCurlyBrackets.
        If OldVBNum.IndexOf("}") > 0 Then
            'Do nothing
        Else
            OldVBNum = ff_AddCurlyBrackets(OldVBNum, False)
        End If

        While True
            l1 = -1
            l2 = -1
            liTemp = 0
            l1 = OldVBNum.IndexOf("{")
            If l1 >= 0 Then
                l2 = OldVBNum.IndexOf("}", l1)
                If l2 > 0 And l2 > l1 Then  '--indicates a non-zero, non-negative length
                    PrePartOfTheVbNum = OldVBNum.Substring(0, l1) ' Part of the number,  before{ 
                    SmallVBNum = OldVBNum.Substring(l1 + 1, l2 - l1 - 1) ' Part of the number,  inside {...}
                    PostpartofTheVBnum = OldVBNum.Substring(l2 + 1)

                    liTemp = SmallVBNum.Length
                    ' ReducebyOne steps the counter down instead of up.
                    If ReducebyOne Then
                        NewVBNum = CInt(SmallVBNum) - 1
                    Else
                        NewVBNum = CInt(SmallVBNum) + 1
                    End If

                    ls_VBCount = NewVBNum.ToString
                    ' Zero padding keeps the original counter width ("0099" then "0100"); a
                    ' counter that outgrows it simply gets longer, so "9999" becomes "10000".
                    If ls_VBCount.Length < liTemp Then
                        ls_VBCount = Space(liTemp - ls_VBCount.Length) + ls_VBCount
                        ls_VBCount = ls_VBCount.Replace(" ", "0")

                    End If
                    OldVBNum = PrePartOfTheVbNum + "{" + ls_VBCount + "}" + PostpartofTheVBnum

                    ls_vbLast = PrePartOfTheVbNum + ls_VBCount + PostpartofTheVBnum

                    Dim strEmpId As String = String.Empty
                    strEmpId = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM VendorBill WHERE BillNumber='" & ls_vbLast.ToString & "';", CType(Session("CnGlobal"), OleDb.OleDbConnection))

                    ' If a VendorBill already uses the number, the loop goes round again with the
                    ' already incremented template, so consecutive used numbers are skipped.
                    If strEmpId <> "" AndAlso strEmpId <> "0" Then Continue While
                End If
            End If
            Exit While
        End While

        ls_VBInvNumFull = OldVBNum
        ViewState("LastVenBillNoCreatedThroRI") = OldVBNum
        ff_getVBNum = ls_vbLast
    End Function

    ''' <summary>
    ''' Turns a plain last-number value into a template with the counter in braces. Blank gives
    ''' "{1000}". With no letter or punctuation present the value itself is the counter, so "1000"
    ''' gives "{1000}"; Val drops leading zeros, so "0042" gives "{42}". Text followed by digits
    ''' braces the first digit run: "INV-0042" gives "INV-{42}" and "INV42X" gives "INV{42}X".
    ''' </summary>
    Friend Function ff_AddCurlyBrackets(ByVal pLastInvNum As String, Optional ByVal lbUpdate As Boolean = True)
        Dim tstrSql As String
        Dim drLastInvNum As DataRow
        Dim lsLast As String
        Dim lsFirst As String
        Dim liStart As Short
        Dim liPosition As Short
        Dim liCRLF As Short
        Dim liDigitPos As Short

        Try
            If Trim(pLastInvNum) = "" Then
                ff_AddCurlyBrackets = "{1000}"
                Exit Function
            End If
            'Return the required value

            'Fix the problem if an Template had CRLF
            lsLast = Trim(pLastInvNum)
            '--- HERE IN THIS ROUTINE ANY CONTROL CHARACTER BETWEEN SPACE AND DEL CHARACTERS WILL BE TREATED AS CRLF
            liDigitPos = 9999
            ' Finds the 1-based position of the earliest digit; InStr returns 0 when a digit is
            ' absent, and 9999 remains if there are none.
            For liStart = 0 To 9
                liPosition = InStr(1, lsLast, CStr(liStart), vbBinaryCompare)
                If liPosition < liDigitPos And liPosition <> 0 Then
                    liDigitPos = liPosition
                End If
            Next
            liCRLF = 9999
            ' The next three scans find the earliest punctuation (ASCII 33 to 47), uppercase
            ' letter or lowercase letter and other symbol (97 to 126), marking where non-counter
            ' text begins.
            For liStart = 33 To 47
                liPosition = InStr(1, lsLast, Chr(liStart), vbBinaryCompare)
                If liPosition < liCRLF And liPosition <> 0 Then
                    liCRLF = liPosition
                End If
            Next
            For liStart = 65 To 90
                liPosition = InStr(1, lsLast, Chr(liStart), vbBinaryCompare)
                If liPosition < liCRLF And liPosition <> 0 Then
                    liCRLF = liPosition
                End If
            Next
            For liStart = 97 To 126
                liPosition = InStr(1, lsLast, Chr(liStart), vbBinaryCompare)
                If liPosition < liCRLF And liPosition <> 0 Then
                    liCRLF = liPosition
                End If
            Next
            If liCRLF = 9999 Then
                pLastInvNum = "{" & CStr(Val(pLastInvNum)) & "}"
            Else

                Select Case liDigitPos
                    ' A leading digit means the counter comes first: "123AB" gives "{123}AB".
                    Case 1
                        lsFirst = Microsoft.VisualBasic.Right(lsLast, Len(Trim(pLastInvNum)) - liCRLF + 1)
                        lsLast = Microsoft.VisualBasic.Left(lsLast, liCRLF - 1)
                        lsLast = CStr(Val(lsLast))
                        pLastInvNum = "{" & lsLast & "}" & lsFirst
                    ' With no digit at all a 0 is appended to serve as the counter: "ABC" becomes
                    ' "ABC{0}".
                    Case 9999
                        lsLast = lsLast & "0"
                        pLastInvNum = lsLast
                        liDigitPos = Len(lsLast)
                        lsFirst = Microsoft.VisualBasic.Left(lsLast, liDigitPos - 1)
                        lsLast = Microsoft.VisualBasic.Right(lsLast, Len(Trim(pLastInvNum)) - liDigitPos + 1)
                        lsLast = CStr(Val(lsLast))
                        pLastInvNum = lsFirst & "{" & lsLast & "}"
                    Case Else
                        lsFirst = Microsoft.VisualBasic.Left(lsLast, liDigitPos - 1)
                        lsLast = Microsoft.VisualBasic.Right(lsLast, Len(Trim(pLastInvNum)) - liDigitPos + 1)
                        liPosition = 1
                        ' Walks the digits from the first one; only that contiguous run becomes
                        ' the counter and the rest is kept as a suffix.
                        Do While liPosition <= Len(lsLast) AndAlso Mid(lsLast, liPosition, 1) Like "[0-9]"
                            liPosition += 1
                        Loop
                        pLastInvNum = lsFirst & "{" & CStr(Val(Microsoft.VisualBasic.Left(lsLast, liPosition - 1))) & "}" & Mid(lsLast, liPosition)
                End Select
            End If
            pLastInvNum = Trim(pLastInvNum)

            ff_AddCurlyBrackets = pLastInvNum
            tstrSql = String.Empty

            Exit Function
        Catch ex As Exception

        Finally
            drLastInvNum = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns one column from one row of the given table, matched on the given key column, as a
    ''' string; errors return Nothing.
    ''' </summary>
    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim strQuery As String = ""
        Dim tmpRecSet As String
        Try
            strQuery = "Select " + returnField & " from " & tbl & " where " & pID & "='" & value & "'"
            tmpRecSet = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            Return tmpRecSet

        Catch ex As Exception
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Queues a TimeEntry row for a received service line, with the vendor entered as the employee
    ''' and isSub set to -1. The hours are the units received and the cost rate is the grid rate.
    ''' The bill rate comes from fp_getRatesfromSFS, taxes from the activity unless the project is
    ''' tax exempt, the billable flag from fp_getBillableStatus2, and approval from the vendor's and
    ''' the project's auto-approve settings.
    ''' </summary>
    Private Sub fp_AddNew2TE(ByVal gRow As DataGridItem, Optional ByVal sID As String = "")
        Dim blnTE2FS As Boolean
        Dim dtTE As DataRow

        'Billrate
        Dim pbillrate As Double
        'CostRate
        Dim pCostRate As Double

        Dim strActId As String
        Dim pApproved As Boolean
        Dim tstr_ApproveTime As String
        Dim tInt_ApproveTE As Integer
        Try

            dtTE = dsVendorBill.Tables("TE").NewRow()

            dtTE("TEID") = Guid.NewGuid
            dtTE("EmployeeID") = TxtAjxVendor.Text ''set to global variable
            dtTE("ActivityID") = CType(gRow.FindControl("ItemID"), Label).Text
            dtTE("TEDescription") = CType(gRow.FindControl("Description"), Label).Text
            blnTE2FS = False
            Dim strClasification As String = String.Empty
            ' Whether or not a fee schedule row matched, pbillrate holds the rate it resolved, so
            ' both branches below store it; the classification is returned only from a matching
            ' schedule row.
            blnTE2FS = fp_getRatesfromSFS(CType(gRow.FindControl("ProjectID"), Label).Text, dtTE("EmployeeID"), dtTE("ActivityID"), pbillrate, pCostRate, strClasification)
            If blnTE2FS = True Then
                dtTE("TEBillRate") = pbillrate
            Else
                dtTE("TEBillRate") = pbillrate
            End If
            If ff_IsProjectTaxExempted(CType(gRow.FindControl("ProjectID"), Label).Text) Then
                dtTE("TETax1") = 0
                dtTE("TETax2") = 0
                dtTE("TETax3") = 0
            Else
                dtTE("TETax1") = fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", dtTE("ActivityID"))
                dtTE("TETax2") = fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", dtTE("ActivityID"))
                dtTE("TETax3") = fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", dtTE("ActivityID"))
            End If

            ' The grid rate text is normalised to a US decimal and back to the global format
            ' before it is stored as the cost.
            dtTE("TECostRate") = gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(CType(gRow.FindControl("Rate"), Label).Text.Trim))
            dtTE("TEBill") = fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Activity", CType(gRow.FindControl("ProjectID"), Label).Text)
            dtTE("CreatedOn") = Now
            dtTE("Other1") = fp_getELMarkup("Other1", "Activity", "ActivityID", dtTE("ActivityID"))
            dtTE("Other2") = fp_getELMarkup("Other2", "Activity", "ActivityID", dtTE("ActivityID"))
            dtTE("Other3") = fp_getELMarkup("Other3", "Activity", "ActivityID", dtTE("ActivityID"))
            dtTE("TEDate") = CDate(ff_ReceiveDate())
            dtTE("aHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            dtTE("TEHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text

            dtTE("isSub") = -1
            dtTE("VendorBillID") = VendorGuid
            dtTE("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text
            dtTE("ProjectName") = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            dtTE("LastUpdated") = Date.UtcNow
            dtTE("TEXtraWork") = 0

            tstr_ApproveTime = gf_ExecuteQueryScalar("select AutoApproveTime from employee WHERE employeeID='" & TxtAjxVendor.Text.Replace("'", "''") & "' and Employee.IsSub=-1 AND Employee.Status='Active';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            tInt_ApproveTE = gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))

            pApproved = False
            dtTE("TEBillStatus") = "N"
            ' Either the vendor's AutoApproveTime or the project's AutoApproveTE being non-zero
            ' approves the entry (status 2, approved by the current user, posted -1); otherwise
            ' the project's EmployeeID is stored as approver and the entry stays unposted.
            If tstr_ApproveTime <> "0" Then
                pApproved = True
            Else
                If tInt_ApproveTE <> "0" Then
                    pApproved = True
                Else
                    pApproved = False
                End If
            End If

            If pApproved = True Then
                dtTE("ApprovalStatus") = 2
                dtTE("ApprovedBy") = Session("gs_UserID")
                dtTE("TEPosted") = -1
            Else
                dtTE("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                dtTE("TEPosted") = 0
            End If

            ' The memo-on-invoice setting defaults to -1 and the memo-on-journal setting to 0;
            ' each is copied onto the entry as -1 or 0.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False) = True Then
                dtTE("ShowMemoOnInvoice") = -1
            Else
                dtTE("ShowMemoOnInvoice") = 0
            End If
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False) = True Then
                dtTE("ShowMemoOnJournal") = -1
            Else
                dtTE("ShowMemoOnJournal") = 0
            End If
            If CType(gRow.FindControl("TextMemo"), TextBox).Text <> "" Then
                dtTE("TEMemo") = CType(gRow.FindControl("TextMemo"), TextBox).Text.Trim
                dtTE("TEMemoExists") = -1
            Else
                dtTE("TEMemoExists") = 0
            End If

            ' With no classification from the fee schedule, gf_GetClassification is asked using
            ' the project and the vendor id.
            If strClasification = "" Then
                dtTE("Classification") = gf_GetClassification("", dtTE("ProjectID") & "", dtTE("EmployeeID"))
            Else
                dtTE("Classification") = strClasification
            End If

            Dim IncomeAccountID As String = ""
            Dim ExpenseAccountID As String = ""
            ' fp_getELMarkup returns "0" for a blank value, so the account ids are set only when
            ' the activity actually has them.
            IncomeAccountID = fp_getELMarkup("IncomeAccountID", "Activity", "ActivityID", dtTE("ActivityID"))
            If IncomeAccountID <> "0" Then
                dtTE("IncomeAccountID") = IncomeAccountID
            End If
            ExpenseAccountID = fp_getELMarkup("ExpenseAccountID", "Activity", "ActivityID", dtTE("ActivityID"))
            If ExpenseAccountID <> "0" Then
                dtTE("ExpenseAccountID") = ExpenseAccountID
            End If

            dsVendorBill.Tables("TE").Rows.Add(dtTE)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Queues an ExpenseLog row for a received expense line, with the vendor as a sub employee.
    ''' Cost is the grid rate and units the amount received. Markup, reimbursable flag and taxes
    ''' come from the expense fee schedule or from the Expense record, and approval follows the
    ''' auto-approve settings; it then computes the charge amount and the foreign-currency cost.
    ''' </summary>
    Private Sub fp_AddNew2EL(ByVal gRow As DataGridItem, Optional ByVal sID As String = "")
        Dim blnTE2FS As Boolean
        Dim dtEL As DataRow
        Dim dMarkup, dCost, dUnits, dTaxMulti, dTotalTax, dPTaxR, dPTaxMulti As Double
        Dim dblTax1, dblTax2, dblTax3 As Double
        Dim intReimbur As Integer
        Dim pApproved As Boolean
        Dim tstr_Approve As String
        Dim tInt_ApproveEL As Integer
        Dim dblQty As Double
        Dim strCurrencyID As String = ""
        Dim strCurrMult As String = ""
        Dim strCurrMultSql As String = ""
        Try
            dtEL = dsVendorBill.Tables("EL").NewRow()
            dtEL("ELID") = Guid.NewGuid
            dtEL("EmployeeID") = TxtAjxVendor.Text
            dtEL("ExpID") = CType(gRow.FindControl("ItemID"), Label).Text

            dtEL("ELDescription") = CType(gRow.FindControl("Description"), Label).Text
            dtEL("ELCost") = gf_ConvertUSNumToGlobalDecimal(gf_ConvertNumToUSDecimal(CType(gRow.FindControl("Rate"), Label).Text))
            dtEL("ELBillable") = fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Expense", CType(gRow.FindControl("ProjectID"), Label).Text)
            dtEL("ELDate") = CDate(ff_ReceiveDate())
            dtEL("ELUnits") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            dtEL("isSub") = -1
            dtEL("VendorBillID") = VendorGuid
            dtEL("ExpType") = fp_getExpenseType(dtEL("ExpID"))
            dtEL("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text
            dtEL("LastUpdated") = Date.UtcNow

            'Setting the Currency Multiplier and ELCcstForeign
            strCurrencyID = gf_ExecuteQueryScalar("SELECT CurrencyID From Employee Where EmployeeID='" & TxtAjxVendor.Text.Replace("'", "''") & "'", CType(Session("CnGlobal"), OleDb.OleDbConnection)) & ""
            If strCurrencyID = "" Then
                dtEL("CurrencyMultiplier") = 1
            Else
                dtEL("CurrencyID") = strCurrencyID
                strCurrMultSql = "SELECT CurrentMultiplier From CurrencyMultiplier Where "
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    strCurrMultSql = strCurrMultSql & "CurrencyID={guid {" & strCurrencyID & "}}"
                Else
                    strCurrMultSql = strCurrMultSql & "CurrencyID='{" & strCurrencyID & "}'"
                End If
                strCurrMult = gf_ExecuteQueryScalar(strCurrMultSql, CType(Session("CnGlobal"), OleDb.OleDbConnection)) & ""

                If strCurrMult.Trim = "" Then strCurrMult = 1
                dtEL("CurrencyMultiplier") = CDbl(strCurrMult)
            End If
            ' Foreign cost is the multiplier times the cost: 1.25 times 100 gives 125.
            dtEL("ELCostForeign") = dtEL("CurrencyMultiplier") * dtEL("ELCost")


            tstr_Approve = gf_ExecuteQueryScalar("select AutoApproveExpense from employee WHERE employeeID='" & TxtAjxVendor.Text.Replace("'", "''") & "' and Employee.IsSub=-1 AND Employee.Status='Active';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            tInt_ApproveEL = gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))

            pApproved = False
            dtEL("ELBilled") = "N"
            ' The vendor's AutoApproveExpense or the project's AutoApproveEL, when either is
            ' non-zero, approves and posts the expense; otherwise it waits for the project's
            ' EmployeeID.
            If tstr_Approve <> "0" Then
                pApproved = True
            Else
                If tInt_ApproveEL <> "0" Then
                    pApproved = True
                Else
                    pApproved = False
                End If
            End If

            If pApproved = True Then
                dtEL("ApprovalStatus") = 2
                dtEL("ApprovedBy") = Session("gs_UserID")
                dtEL("ELPosted") = -1
            Else
                dtEL("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                dtEL("ELPosted") = 0
            End If

            dtEL("CreatedOn") = Now
            dtEL("Other1") = fp_getELMarkup("Other1", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            dtEL("Other2") = fp_getELMarkup("Other2", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            dtEL("Other3") = fp_getELMarkup("Other3", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)


            blnTE2FS = False
            Dim strClassification As String = String.Empty
            ' A matching fee schedule row supplies markup, reimbursable flag, taxes and
            ' classification; otherwise these come from the Expense record through fp_getELMarkup
            ' and fp_getReimbStatus.
            blnTE2FS = fp_getRatesfromEFS(CType(gRow.FindControl("ProjectID"), Label).Text, dtEL("EmployeeID"), dtEL("ExpID"), dCost, dUnits, dMarkup, dblTax1, dblTax2, dblTax3, intReimbur, strClassification)
            If blnTE2FS = True Then
                dtEL("ELMarkup") = dMarkup
                dtEL("Reimbursable") = intReimbur
                dtEL("ELTax1") = dblTax1
                dtEL("ELTax2") = dblTax2
                dtEL("ELTax3") = dblTax3
            Else
                dtEL("ELMarkup") = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                dtEL("Reimbursable") = fp_getReimbStatus("Reimbursable", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                dtEL("ELTax1") = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                dtEL("ELTax2") = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                dtEL("ELTax3") = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)

            End If
            ' The charge amount uses ELCost (the grid rate), the units, the markup, the sum of the
            ' three tax rates and the expense's purchase tax rate as percentages.
            dTaxMulti = dtEL("ELMarkup")
            dTaxMulti = 1 + (dTaxMulti / 100)
            dCost = dtEL("ELCost")
            dblQty = dtEL("ELUnits")
            dTotalTax = dtEL("ELTax1") + dtEL("ELTax2") + dtEL("ELTax3")
            dTotalTax = 1 + (dTotalTax / 100)
            dPTaxR = CDbl(fp_getELMarkup("PurchaseTaxRate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text))
            dPTaxMulti = 0
            dPTaxMulti = 1 + (dPTaxR / 100)
            ' Cost 100, 2 units, purchase tax 6, markup 10 and taxes 5+3+0: 200 / 1.06 * (1.1 *
            ' 1.08) gives about 224.15. For a tax-exempt project the taxes are zeroed and the
            ' result is 200 / 1.06 * 1.1, about 207.55.
            If ff_IsProjectTaxExempted(CType(gRow.FindControl("ProjectID"), Label).Text) Then
                dtEL("ELTax1") = 0
                dtEL("ELTax2") = 0
                dtEL("ELTax3") = 0
                dtEL("ELChgAmt") = dCost * dblQty / dPTaxMulti * dTaxMulti
            Else
                dtEL("ELChgAmt") = dCost * dblQty / dPTaxMulti * (dTaxMulti * dTotalTax)
            End If
            dtEL("PurchaseTaxRate") = dPTaxR

            Try
                Dim strSql As String = ""
                strSql = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "'"
                Dim strExpPartOfContractOrNot As String = gf_ExecuteQueryScalar(strSql, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                ' When the project's ExpPartofContract is "-1", ELXtra is 0; otherwise it takes
                ' the expense's billable status. A failure here is ignored and the field is left
                ' unset.
                If strExpPartOfContractOrNot = "-1" Then
                    dtEL("ELXtra") = 0
                Else
                    dtEL("ELXtra") = fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Expense", CType(gRow.FindControl("ProjectID"), Label).Text)

                End If
            Catch ex As Exception
            End Try


            ' Only a memo that is not blank after trimming is stored, and the memo flag is set to
            ' match.
            If CType(gRow.FindControl("TextMemo"), TextBox).Text.Trim <> "" Then
                dtEL("ELMemo") = CType(gRow.FindControl("TextMemo"), TextBox).Text.Trim
                dtEL("ELMemoFlag") = -1
            Else
                dtEL("ELMemoFlag") = 0
            End If

            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False) = True Then
                dtEL("ShowMemoOnInvoice") = -1
            Else
                dtEL("ShowMemoOnInvoice") = 0
            End If
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False) = True Then
                dtEL("ShowMemoOnJournal") = -1
            Else
                dtEL("ShowMemoOnJournal") = 0
            End If

            If strClassification = "" Then
                dtEL("Classification") = gf_GetClassification("", dtEL("ProjectID") & "", dtEL("EmployeeID"))
            Else
                dtEL("Classification") = strClassification
            End If

            Dim IncomeAccountID As String = ""
            Dim ExpenseAccountID As String = ""
            IncomeAccountID = fp_getELMarkup("IncomeAccountID", "Expense", "ExpID", dtEL("ExpID"))
            If IncomeAccountID <> "0" Then
                dtEL("IncomeAccountID") = IncomeAccountID
            End If
            ExpenseAccountID = fp_getELMarkup("ExpenseAccountID", "Expense", "ExpID", dtEL("ExpID"))
            If ExpenseAccountID <> "0" Then
                dtEL("ExpenseAccountID") = ExpenseAccountID
            End If

            dsVendorBill.Tables("EL").Rows.Add(dtEL)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reads the project's NoTax value: 0 returns False and any other number returns True. A lookup
    ''' or conversion failure leaves the default False.
    ''' </summary>
    Public Function ff_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean
        Dim strsql As String
        Try
            strsql = gf_ExecuteQueryScalar("SELECT NoTax FROM Project WHERE ProjectID='" & strProjectID.Trim & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If CDbl(strsql) = 0 Then
                ff_IsProjectTaxExempted = False
            Else
                ff_IsProjectTaxExempted = True
            End If
            Exit Function
        Catch ex As Exception
            Exit Function
        End Try       
    End Function

    ''' <summary>
    ''' Reads the reimbursable field and normalises it: "0" stays "0" and every other result, blank
    ''' included, becomes -1.
    ''' </summary>
    Private Function fp_getReimbStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim strQuery As String = ""
        Dim tmpRecSet As String
        Try

            strQuery = "Select " + returnField & " from " & tbl & " where " & pID & "='" & value & "'"
            tmpRecSet = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            If tmpRecSet <> "0" Then tmpRecSet = -1

            fp_getReimbStatus = tmpRecSet
            Exit Function
        Catch ex As Exception
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Generic single-value lookup used for markups, tax rates, Other fields and account ids. Other
    ''' fields are returned as read; for the rest, Nothing or blank becomes "0", so a missing
    ''' Tax1_Rate yields "0".
    ''' </summary>
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim strQuery As String = ""
        Dim tmpRecSet As String
        Try

            strQuery = "Select " + returnField & " from " & tbl & " where " & pID & "='" & value & "'"
            tmpRecSet = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            If returnField.Contains("Other") Then
                Return tmpRecSet
            End If

            If tmpRecSet Is Nothing Then
                tmpRecSet = 0
            End If

            If tmpRecSet.Trim = "" Then
                tmpRecSet = 0
            End If

            Return tmpRecSet
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Returns the expense's type, or 0 when the lookup comes back empty.
    ''' </summary>
    Private Function fp_getExpenseType(ByVal expID As String) As String


        Dim strQuery As String = "select expType from expense where ExpID='" & expID & "';"
        Dim tmpRecSet As Object = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        If tmpRecSet = String.Empty Then
            Return 0
        End If
        Return tmpRecSet
    End Function
    ''' <summary>
    ''' Decides whether an activity or expense item is billable on a project. Project control rows
    ''' (type 2 for activities, 3 for expenses) override the item's own flag when the project has
    ''' any and one matches the item; otherwise the item's default is used. The result is "0" or -1.
    ''' </summary>
    Private Function fp_getBillableStatus2(ByVal pID As String, ByVal tbl As String, ByVal sProjectID As String) As String

        Dim strQuery As String
        Dim tmpRecSet As String
        Dim blnEmployeeControl_rec As Boolean = False
        Dim blnProjectControl_rec As Boolean = False
        Try

            Dim strControlList As String = String.Empty
            Dim strControlList2 As String = String.Empty
            strQuery = ""

            Select Case tbl.ToUpper
                Case "ACTIVITY"
                    Dim tempRs As String
                    blnProjectControl_rec = True

                    strControlList = "SELECT Count(ProjectID) FROM ProjectControl "
                    strControlList = strControlList & "WHERE ProjectID = '" & sProjectID & "' AND "
                    strControlList = strControlList & "ControlType = 2;"
                    tempRs = gf_ExecuteQueryScalar(strControlList, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                    If tempRs <> "" And tempRs <> "0" Then
                        blnProjectControl_rec = True
                        strQuery = "SELECT ProjectControl.Billable FROM Activity INNER JOIN "
                        strQuery = strQuery & " ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        strQuery = strQuery & " WHERE (ProjectControl.ControlType=2 AND projectControl.ProjectID='" & sProjectID & "' AND Activity.ActivityID='" & pID & "');"
                    Else
                        strQuery = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    End If

                Case "EXPENSE"
                    Dim tempRs As String

                    strControlList = "SELECT Count(ProjectID) FROM ProjectControl "
                    strControlList = strControlList & "WHERE ProjectID = '" & sProjectID & "' AND "
                    strControlList = strControlList & "ControlType = 3;"
                    tempRs = gf_ExecuteQueryScalar(strControlList, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                    If tempRs <> "" And tempRs <> "0" Then
                        blnProjectControl_rec = True
                        strQuery = "SELECT ProjectControl.Billable FROM EXPENSE INNER JOIN "
                        strQuery = strQuery & " ProjectControl ON EXPENSE.ExpID = ProjectControl.ControlID "
                        strQuery = strQuery & " WHERE (ProjectControl.ControlType=3 AND ProjectControl.ProjectID='" & sProjectID & "' AND EXPENSE.ExpID ='" & pID & "');"
                    Else
                        strQuery = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If
            End Select

            ' When project control applies but no control row matches this item, the query falls
            ' back to the item's own billable column.
            If blnProjectControl_rec = True Then
                If gf_ExecuteQueryScalar(strQuery, CType(Session("CnGlobal"), OleDb.OleDbConnection)) = "" Then
                    Select Case tbl.ToUpper
                        Case "ACTIVITY"
                            strQuery = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                        Case "EXPENSE"
                            strQuery = "Select ExpBillable from expense where ExpID='" & pID & "'"

                    End Select
                End If
            End If
            tmpRecSet = gf_ExecuteQueryScalar(strQuery, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            If tmpRecSet <> "0" Then tmpRecSet = -1

            ' A per-user override is checked only with security on, the user not SUPERVISOR and
            ' employee control not skipped by fp_getUserSecurity_VBill.
            If Session("giVBRI_SkipEmployeeControl") = False And _
               Session("gb_SecurityOn") = True And _
               Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                Select Case tbl.ToUpper
                    Case "ACTIVITY"
                        Dim tempRs As String

                        strControlList2 = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        strControlList2 += "WHERE EmployeeID = '" & Session("gs_UserID") & "' AND "
                        strControlList2 += "ControlType = 2;"
                        tempRs = gf_ExecuteQueryScalar(strControlList2, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                        If tempRs <> "" And tempRs <> "0" Then
                            blnEmployeeControl_rec = True
                            strQuery = "SELECT EmployeeControl.Billable FROM Activity INNER JOIN "
                            strQuery += " EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                            strQuery += " WHERE (EmployeeControl.ControlType=2 AND EmployeeControl.EmployeeID='" & Session("gs_UserID") & "' AND Activity.ActivityID='" & pID & "');"
                        End If

                    Case "EXPENSE"
                        Dim tempRs As String

                        strControlList2 = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        strControlList2 += "WHERE EmployeeID = '" & Session("gs_UserID") & "' AND "
                        strControlList2 += "ControlType = 3;"
                        tempRs = gf_ExecuteQueryScalar(strControlList2, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                        If tempRs <> "" And tempRs <> "0" Then
                            blnEmployeeControl_rec = True
                            strQuery = "SELECT EmployeeControl.Billable FROM EXPENSE INNER JOIN "
                            strQuery += " EmployeeControl ON EXPENSE.ExpID = EmployeeControl.ControlID "
                            strQuery += " WHERE (EmployeeControl.ControlType=3 AND EmployeeControl.EmployeeID='" & Session("gs_UserID") & "' AND EXPENSE.ExpID ='" & pID & "');"
                        End If

                End Select

                ' A matching EmployeeControl row for the current user replaces the project or item
                ' result, normalised the same way.
                If blnEmployeeControl_rec = True Then
                    If gf_ExecuteQueryScalar(strQuery, CType(Session("CnGlobal"), OleDb.OleDbConnection)) <> "" Then
                        tmpRecSet = gf_ExecuteQueryScalar(strQuery, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                        If tmpRecSet <> "0" Then tmpRecSet = -1
                        Return tmpRecSet
                    End If
                End If

            End If

            Return tmpRecSet

        Catch ex As Exception
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Stores the clicked sort expression and flips the direction; the first click after a fresh
    ''' start turns the default False into True and sorts ascending.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPODetail.SortCommand
        Try
            sortfield = e.SortExpression
            Session("sortfield_PODetailRecieveItems") = sortfield
            toggle = Not toggle
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & TxtBxAjxListPON.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString(), GridPODetail.CurrentPageIndex)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Runs fp_Save and shows the success message only if the save left the status True.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim combinedstatus As Boolean = True

        fp_Save(combinedstatus)

        If combinedstatus Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully!'); </script>")
        End If

    End Sub

    ''' <summary>
    ''' Link version of Save; it runs the same handler.
    ''' </summary>
    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the vendor, ship-to and date fields once the PO has no open lines left.
    ''' </summary>
    Private Sub fp_ClearControls()
        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""
        cmbDay.SelectedValue = Today.Day
        cmbMonth.SelectedValue = Today.Month
        cmbYear.SelectedValue = Today.Year

    End Sub

    ''' <summary>
    ''' Switches between bulk receive and row editing. Ticked shows column 0 (the per-row apply
    ''' checkbox), hides column 1 and enables Save; unticked does the reverse. Edit mode is cleared
    ''' and the grid rebound so ItemDataBound applies the matching row setup.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            GridPODetail.Columns(1).Visible = False
            GridPODetail.Columns(0).Visible = True
            cmdSave.Enabled = True
            lnkSave.Enabled = True
        Else
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            GridPODetail.Columns(1).Visible = True
            GridPODetail.Columns(0).Visible = False
        End If
        GridPODetail.EditItemIndex = -1
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(Not TxtBxAjxListPON.Text = "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
    End Sub

    Protected Sub GridPODetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPODetail.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Rebinding reruns both the count and the row queries with the new Show All state.
    ''' </summary>
    Protected Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAll.CheckedChanged
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(Not TxtBxAjxListPON.Text = "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
    End Sub
    ''' <summary>
    ''' Moves to the requested page and rebinds it, clearing any row selection.
    ''' </summary>
    Protected Sub GridPODetail_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridPODetail.PageIndexChanged

        Try
            GridPODetail.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(Not TxtBxAjxListPON.Text = "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
            GridPODetail.SelectedIndex = -1
        Catch '-- DO NOTHING
        End Try

    End Sub

    ''' <summary>
    ''' Closes the page through client script. When it was opened from POHistry only the script is
    ''' registered; otherwise the session flag FROM_PO, set by cmdSubmit_Click, sends the user back
    ''' to the PurchaseOrder page and is cleared. Errors are ignored throughout.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        If Not Request.Params("RIcaldFrm") = Nothing Then 'Check the page with which it is called 
            If (Request.Params("RIcaldFrm") = "POHistry") Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
                Exit Sub
            End If
        End If
        Page.ClientScript.RegisterClientScriptBlock(Me.GetType(), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
        If Session("FROM_PO") = True Then
            Session("FROM_PO") = Nothing
            Response.Redirect("../PurchaseOrder/PurchaseOrder.aspx")
        End If
    End Sub

    Protected Sub LnlClose_Click(sender As Object, e As EventArgs) Handles LnlClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resolves the bill and cost rates for an activity. When the project has an active fee
    ''' schedule, detail rows matching the activity (directly or through its group) and the employee
    ''' (directly or through its group) are read in PriorityNumber order; the first row supplies the
    ''' rates and classification and True is returned. Otherwise the rates come from the activity or
    ''' the employee, and False is returned.
    ''' </summary>
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef billRate As Double, ByRef CostRate As Double, Optional ByRef pClassification As String = "") As Boolean
        Try
            Dim dr As OleDb.OleDbDataReader
            Dim cmd As OleDb.OleDbCommand
            Dim sqlStr As String
            Dim sFSID As Object
            sqlStr = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            sqlStr += " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            sqlStr = sqlStr & " and Project.ProjectID='" & sProjectID & "') "
            sFSID = gf_ExecuteQueryScalar(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))



            If sFSID <> "" Then


                sqlStr = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                sqlStr += "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,fsd.Classification,"
                sqlStr += "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                sqlStr += "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                sqlStr += "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                sqlStr += " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                sqlStr += "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                sqlStr += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sqlStr += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sqlStr += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                sqlStr = sqlStr & " WHERE ((FSID = '" & sFSID.ToString & "') "
                sqlStr = sqlStr & " AND ((fsd.ActivityID = '" & Trim(ActivityId) & "' OR "
                sqlStr = sqlStr & "ActivityGroupDetail.ActivityID = '" & Trim(ActivityId) & "') AND "
                sqlStr = sqlStr & "(fsd.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "' OR "
                sqlStr = sqlStr & "EmployeeGroupDetail.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "'))) ORDER BY PriorityNumber ASC;"

                cmd = New OleDb.OleDbCommand(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                dr = cmd.ExecuteReader
                Dim tstrAllowZeroRatesInSFS As String = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "GENERAL_ALLOW_ZERO_RATES_IN_SFS", "0", False)
                While dr.Read

                    ' A null schedule rate, or a zero rate when GENERAL_ALLOW_ZERO_RATES_IN_SFS is
                    ' "0", falls back to the activity or employee rate; a zero rate is kept only
                    ' when the setting is "-1".
                    If IsDBNull(dr("FSBillRate")) Then
                        fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, billRate, True)

                    ElseIf dr("FSBillRate") = 0 And tstrAllowZeroRatesInSFS = "0" Then
                        fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, billRate, True)

                    ElseIf dr("FSBillRate") = 0 And tstrAllowZeroRatesInSFS = "-1" Then
                        billRate = dr("FSBillRate")

                    Else
                        billRate = dr("FSBillRate")
                    End If


                    If IsDBNull(dr("FSCostRate")) Then
                        fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, CostRate, False)

                    ElseIf dr("FSCostRate") = 0 And tstrAllowZeroRatesInSFS = "0" Then
                        fp_GetCostRateBillRateFromActEmp(sProjectID, sEmployeeID, ActivityId, CostRate, False)

                    ElseIf dr("FSCostRate") = 0 And tstrAllowZeroRatesInSFS = "-1" Then
                        CostRate = dr("FSCostRate")

                    Else
                        CostRate = dr("FSCostRate")
                    End If
                    pClassification = dr("Classification") & ""
                    Return True
                End While

            End If

            sqlStr = "select ACRateSwitch from project where ProjectID='" & sProjectID & "'"

            sFSID = gf_ExecuteQueryScalar(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            ' The project's ACRateSwitch chooses the activity's AC rates over the sub employee's
            ' own rates.
            If sFSID <> "" And CType(sFSID, Boolean) = True Then
                sqlStr = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & Trim(ActivityId) & "'"
                cmd = New OleDb.OleDbCommand(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                dr = cmd.ExecuteReader
                While dr.Read
                    billRate = dr("AC_BillRate")
                    CostRate = dr("AC_CostRate")
                End While
            Else
                sqlStr = "Select EmpCostRate, EmpBillRate from Employee where IsSub=-1 and EmployeeID='" & sEmployeeID.Replace("'", "''") & "'"
                cmd = New OleDb.OleDbCommand(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                dr = cmd.ExecuteReader
                While dr.Read
                    billRate = dr("EmpBillRate")
                    CostRate = dr("EmpCostRate")
                End While
            End If

            Return False

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Sets pRate to one rate, bill or cost as pIsBillRate says, from the activity when the
    ''' project's ACRateSwitch is true, or else from the sub employee. With no matching row pRate
    ''' keeps its value.
    ''' </summary>
    Private Sub fp_GetCostRateBillRateFromActEmp(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef pRate As Double, ByVal pIsBillRate As Boolean)
        Dim cmd As OleDb.OleDbCommand
        Dim dr As OleDb.OleDbDataReader
        Dim strQuery As String
        Dim tmpRecSet As Object
        strQuery = "select ACRateSwitch from project where ProjectID='" & sProjectID.Trim & "'"

        tmpRecSet = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        If tmpRecSet <> "" And CType(tmpRecSet, Boolean) = True Then
            strQuery = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & ActivityId & "'"

            cmd = New OleDb.OleDbCommand(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            dr = cmd.ExecuteReader
            While dr.Read
                If pIsBillRate Then
                    pRate = dr("AC_BillRate")
                Else
                    pRate = dr("AC_CostRate")
                End If
            End While
        Else
            strQuery = "Select EmpCostRate, EmpBillRate from Employee where IsSub=-1 and EmployeeID='" & sEmployeeID.Trim.Replace("'", "''") & "'"
            cmd = New OleDb.OleDbCommand(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            dr = cmd.ExecuteReader
            While dr.Read
                If pIsBillRate Then
                    pRate = dr("EmpBillRate")
                Else
                    pRate = dr("EmpCostRate")
                End If
            End While
        End If

    End Sub
    ''' <summary>
    ''' Expense version of the fee schedule lookup. The first matching detail row of the project's
    ''' active expense schedule, by PriorityNumber, supplies amount, cost, markup, taxes,
    ''' reimbursable flag and classification, and True is returned. Otherwise cost, markup and taxes
    ''' come from the Expense record, billRate and Reimbur are left as passed in, and False is
    ''' returned.
    ''' </summary>
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ExpenseId As String,
                                        ByRef billRate As Double, ByRef CostRate As Double,
                                        ByRef MU As Double, ByRef TAx1 As Double, ByRef tax2 As Double,
                                        ByRef tax3 As Double, ByRef Reimbur As Integer,
                                        Optional ByRef pClassification As String = "") As Boolean

        Try

            Dim dr As OleDb.OleDbDataReader
            Dim cmd As OleDb.OleDbCommand
            Dim sqlStr As String
            Dim sEFSID As Object
            sqlStr = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            sqlStr += " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'inactive' "
            sqlStr = sqlStr & " and Project.ProjectID='" & sProjectID & "') "
            sEFSID = gf_ExecuteQueryScalar(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If sEFSID <> "" Then

                sqlStr = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                sqlStr += "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, fsd.Classification,"
                sqlStr += "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                sqlStr += " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                sqlStr += "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                sqlStr += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sqlStr += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sqlStr += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                sqlStr = sqlStr & " WHERE ((FSExpID = '" & sEFSID.ToString & "') "
                sqlStr = sqlStr & " AND ((fsd.ExpID = '" & Trim(ExpenseId) & "' OR "
                sqlStr = sqlStr & "ExpenseGroupDetail.ExpID = '" & Trim(ExpenseId) & "') AND "
                sqlStr = sqlStr & "(fsd.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "' OR "
                sqlStr = sqlStr & "EmployeeGroupDetail.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "'))) ORDER BY PriorityNumber ASC;"


                cmd = New OleDb.OleDbCommand(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                dr = cmd.ExecuteReader
                While dr.Read
                    billRate = dr("Amount")
                    CostRate = dr("ExpCost")
                    MU = dr("FSExpMarkup")
                    TAx1 = dr("Tax1_Rate")
                    tax2 = dr("Tax2_Rate")
                    tax3 = dr("Tax3_Rate")
                    Reimbur = dr("Reimbursable")
                    pClassification = dr("Classification") & ""
                    Return True
                End While
            End If
            sqlStr = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate from Expense where ExpID='" & ExpenseId & "'"
            cmd = New OleDb.OleDbCommand(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            dr = cmd.ExecuteReader
            While dr.Read
                CostRate = dr("ExpCost")
                MU = dr("ExpMarkup")
                TAx1 = dr("Tax1_Rate")
                tax2 = dr("Tax2_Rate")
                tax3 = dr("Tax3_Rate")
            End While
            Return False

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Passes the PO number through the session to the received-details report.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim
        gp_OpenReport("Purchase Orders Received Details", Session, Me.Page, True)

    End Sub

    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim
        gp_OpenReport("Purchase Orders Received Details", Session, Me.Page, True)
    End Sub

    ''' <summary>
    ''' Saves every applied row in bulk. The receive date must fall after the closing date and at
    ''' least one ticked row must have non-zero units. Each such row becomes a PurchaseOrderReceived
    ''' insert and, with the bill box ticked, a TE or EL row under one shared vendor bill. The bill
    ''' tables are written before the receipts, then the bill number template is persisted, the
    ''' event is logged and the page is refreshed. pSaveStatus is set False when nothing is saved.
    ''' </summary>
    Private Sub fp_Save(Optional ByRef pSaveStatus As Boolean = True)

        Dim dt As New DataTable
        Dim da As OleDb.OleDbDataAdapter = Nothing
        Dim combinedstatus As Boolean = False
        Dim UpdateMessage As String = ""

        Try


            ' A receive date on or before Session("gs_ClosingDate") stops the save with an alert,
            ' before anything is written.
            If (CDate(ff_ReceiveDate()) <= Session("gs_ClosingDate")) Then

                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> alert('Receive Item date cannot be older than the closing date.'); </script>")
                Exit Sub

            End If

            ' Pre-check: the first ticked row with non-zero units allows the save; with none, the
            ' user is alerted and the status set False.
            For Each GridItem As DataGridItem In GridPODetail.Items
                If CType(GridItem.FindControl("ChckApply"), CheckBox).Checked And Not CDbl(CType(GridItem.FindControl("TxtBxunitsRcvd"), TextBox).Text) = 0 Then
                    combinedstatus = True
                    Exit For
                End If
            Next
            If combinedstatus Then
                If ChkBxCreateVndrBill.Checked Then
                    fp_GenerateBills()
                End If
            Else
                Alert.Show("Please enter units to be received.", "alert")
                pSaveStatus = False
                Exit Sub
            End If
            Dim strQuery As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            da = New OleDb.OleDbDataAdapter(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim cmdBldr As New OleDb.OleDbCommandBuilder(da)
            da.Fill(dt)

            Dim grd As DataGridItem = Nothing

            For Each grd In GridPODetail.Items
                ' A row is recorded only when its units box is not blank, its value is not zero
                ' and ChckApply is ticked.
                If Not (CType(grd.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim = String.Empty Or CType(grd.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim Is DBNull.Value) Then


                    If CDbl(CType(grd.FindControl("TxtBxunitsRcvd"), TextBox).Text) <> 0 Then
                        If CType(grd.FindControl("ChckApply"), CheckBox).Checked Then

                            Dim dr As DataRow = dt.NewRow()
                            Dim gID As Guid = Guid.NewGuid
                            dr("POReceiveID") = gID
                            dr("PODetailID") = CType(grd.FindControl("PODetailID"), Label).Text
                            dr("UnitsReceived") = gf_ConvertNumToUSDecimal((CType(grd.FindControl("TxtBxunitsRcvd"), TextBox).Text))
                            dr("DateReceived") = CType(ff_ReceiveDate(), Date)
                            dr("LastUpdated") = Date.UtcNow
                            ' The typed memo goes only onto the receipt of the line whose
                            ' PODetailID is in TxtBxID_Hidden, with single quotes removed.
                            If TxtBxID_Hidden.Text.Trim = CType(grd.FindControl("PODetailID"), Label).Text.Trim Then
                                dr("PORMemo") = txtMemo.Text.Replace("'", "")
                            End If
                            If ChkBxCreateVndrBill.Checked Then
                                dr("VendorBillID") = VendorGuid
                                If CType(grd.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                                    fp_AddNew2TE(grd)
                                Else
                                    fp_AddNew2EL(grd)
                                End If
                            End If
                            dt.Rows.Add(dr)
                        End If
                    End If
                End If
            Next

            'The code placement shouldn't be changed
            If ChkBxCreateVndrBill.Checked Then
                ' The VendorBill, EL and TE tables are written here, ahead of the receipt rows
                ' that carry the same VendorBillID; each adapter is then disposed and cleared so
                ' the next save builds new ones.
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))
                daVendorBill.Dispose()
                daVendorBill = Nothing
                daExpenseLog.Dispose()
                daExpenseLog = Nothing
                daTimeEntry.Dispose()
                daTimeEntry = Nothing
            End If

            ' With no qualifying row, nothing is inserted and the status becomes False.
            If dt.Rows.Count <> 0 Then
                da.Update(dt)
            Else
                pSaveStatus = False
            End If

            ' grd still holds the last grid row after the loop; a grid with a single row whose
            ' units are 0 gets the zero-units message and a False status.
            If GridPODetail.Items.Count = 1 And CDbl(CType(grd.FindControl("TxtBxunitsRcvd"), TextBox).Text) = 0 Then
                UpdateMessage = "Items with zero Units/Hrs. cannot be recieved."
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> alert('" & UpdateMessage & "'); </script>")
                pSaveStatus = False
            End If

            Try
                ' The advanced bill number template from ff_getVBNum is stored back to
                ' VB_LASTVBNUM only after the inserts, so an aborted save does not consume a
                ' number; the change is then logged with the PO number and the vendor.
                If CType(ViewState("LastVenBillNoCreatedThroRI") & "", String) <> "" Then
                    gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "VB_LASTVBNUM", ViewState("LastVenBillNoCreatedThroRI"), False)
                End If
                Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Received Items", "Modify", Me.TxtBxAjxListPON.Text & " -- " & Me.TxtAjxVendor.Text)
            Catch ex As Exception
            End Try

            ' Resets the bill option and edit mode, rebinds, refreshes the PO list and clears the
            ' form when no open lines remain.
            ChkBxCreateVndrBill.Checked = False
            GridPODetail.EditItemIndex = -1
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf((TxtBxAjxListPON.Text <> ""), TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
            fp_FillPOAjaxDD()
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If

            da.Dispose()
            da = Nothing
            dt.Dispose()
            dt = Nothing
            VendorGuid = Nothing
        Catch ex As Exception
        Finally


        End Try


    End Sub

    ''' <summary>
    ''' Remembers the PO number so fp_showFirstRecordOnlOad reloads it on return, sets FROM_PO for
    ''' cmdClose_Click, and redirects to the submit form with the POID, approval fields and ship-to
    ''' id that fp_FillPurchaseOrder kept in ViewState.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        Session("FrmSubmitShowtheSubmitedOneRI") = TxtBxAjxListPON.Text
        Session("FROM_PO") = True
        Response.Redirect("../TimeExpense/SubmitForm.aspx?pPOID=" & ViewState("POID_RI") & "&pPO_ApprovalStatus=" & ViewState("ApprovalStatus_RI") & "&pPO_ApprovedBy=" & ViewState("ApprovedBy_RI") & "&pShipToAdres_ProjCliOrCliCon=" & ViewState("ShipToAdres_ProjCliOrCliCon_RI") & "&pCalledFrmRI=RI")

    End Sub

    Protected Sub lnkCancel_Click(sender As Object, e As EventArgs) Handles lnkCancel.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Header tooltips by cell position; they assume the grid's column order, with the apply
    ''' checkbox in cell 0 and the memo link in cell 14.
    ''' </summary>
    Private Sub GridPODetail_ItemCreated(sender As Object, e As DataGridItemEventArgs) Handles GridPODetail.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = "Click check box to apply amount"
            e.Item.Cells(4).ToolTip = "Project ID"
            e.Item.Cells(5).ToolTip = "Client ID"
            e.Item.Cells(6).ToolTip = "Item ID ( Service or Expense ) "
            e.Item.Cells(7).ToolTip = "Item Description"
            e.Item.Cells(8).ToolTip = "Units / Hours"
            e.Item.Cells(9).ToolTip = "Units / Hours in hand"
            e.Item.Cells(10).ToolTip = "Units / Hours to be recieved"
            e.Item.Cells(11).ToolTip = "Item rate"
            e.Item.Cells(12).ToolTip = "Total Amount"
            e.Item.Cells(13).ToolTip = "Is Item Service or Expense"
            e.Item.Cells(14).ToolTip = "Click the plus icon to leave your memo for each transaction"
        End If
    End Sub

    ''' <summary>
    ''' Column 8 is handed to the decimal formatter with the "Unit" format key during grid init,
    ''' before any data binding.
    ''' </summary>
    Private Sub GridPODetail_Init(sender As Object, e As EventArgs) Handles GridPODetail.Init
        gf_ApplyDecimalFormatterToGridColumn({GridPODetail.Columns(8)}, {"Unit"}, False)
    End Sub

   
End Class
