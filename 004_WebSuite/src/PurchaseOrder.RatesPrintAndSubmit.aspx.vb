' Code-behind for the purchase order page covering several jobs. It looks up bill and cost rates
' for a line item, preferring the project's active fee schedule over the item's own defaults. It
' shows or hides the detail editor, launches print, file-attach, submit and receive flows, closes
' the alert panel, switches between grid and edit views, and works out the next free PO number
' from a format setting. All database work goes through the connection held in
' Session("cnGlobal"). Page state such as ApprovalStatus, DeleteWholePO and PONumFull travels in
' ViewState. The text of LnkBtnViewPO decides whether the current PO number is read from
' TxtBxAjxListPON or TxtPONOAjx.
Imports System.Data.OleDb
Imports System.IO.Directory
Imports System.Drawing.Image
Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Declared WithEvents here so the page can reach them. CommandPanel and pnlSchedule are
    ''' re-enabled when the alert panel closes, and cmdHelp and lnkHelp get their help targets in
    ''' HideControls.
    ''' </summary>
    Protected WithEvents CommandPanel As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents LnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSchedule As System.Web.UI.WebControls.Panel

#Region " Get practice Rates From Schedule (FS or Time or Exp) "
    ''' <summary>
    ''' Returns True only when a matching row in the project's active time fee schedule supplied the
    ''' rates. Otherwise billRate and CostRate come from the Activity record and the result is
    ''' False. Both paths also fill TxtLineItemMemo.
    ''' </summary>
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String, ByVal sEmployeeID As String, _
                                         ByVal ActivityId As String, ByRef billRate As Double, ByRef CostRate As Double) As Boolean
         Dim sSqlString As String
         Dim sFSID As Object
         Dim objHasRows As OleDb.OleDbCommand
         Dim objRS As OleDb.OleDbDataReader
        Try
            ' check whether Project has feeschedule
            sSqlString = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            ' The status test sits in the join condition, so a project pointing at an InActive
            ' schedule yields no FSID and falls through to the activity defaults.
            sSqlString = sSqlString & " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
                sSqlString &= " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "
           
            sFSID = gf_ExecuteQueryScalar(sSqlString, Session("cnGlobal"))

            ' With no matching project or schedule, the scalar comes back empty or Nothing, and
            ' either compares equal to "" here, so the schedule query is skipped.
            If sFSID <> "" Then
                sSqlString = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                sSqlString &= "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,"
                sSqlString &= "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                sSqlString &= "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                sSqlString &= "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                sSqlString &= " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                sSqlString &= "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                sSqlString &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sSqlString &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sSqlString &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                sSqlString &= " WHERE ((FSID = '" & sFSID.ToString & "') "
                ' A detail row matches when it names the activity directly or through its activity
                ' group, and the employee directly or through the employee group. ORDER BY
                ' PriorityNumber makes the lowest priority number come first.
                sSqlString &= " AND ((fsd.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "' OR "
                sSqlString &= "ActivityGroupDetail.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "') AND "
                sSqlString &= "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                sSqlString &= "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                

                objHasRows = New OleDb.OleDbCommand(sSqlString, Session("cnGlobal"))
                objRS = objHasRows.ExecuteReader()
                ' Only the first, highest-priority row is used: the Return inside the loop stops
                ' after one read. FSBillRate and FSCostRate are read without a DBNull check,
                ' unlike the fallback below.
                Do While objRS.Read
                    billRate = objRS("FSBillRate")
                    CostRate = objRS("FSCostRate")
                    TxtLineItemMemo.Text = CRTF2Text(objRS("FSMemo") & "")
                    Return True
                Loop
            End If
            ' Fallback when no schedule row applies. A null AC_BillRate or AC_CostRate becomes 0.
            ' If several rows came back, the last one read would win.
            sSqlString = "Select AC_CostRate, AC_BillRate,AC_Memo from Activity where ActivityID='" & Replace(ActivityId, "'", "''") & "'"
            objHasRows = New OleDb.OleDbCommand(sSqlString, Session("cnGlobal"))
            objRS = objHasRows.ExecuteReader()
            Do While objRS.Read
                billRate = IIf(IsDBNull(objRS("AC_BillRate")), 0, objRS("AC_BillRate"))
                CostRate = IIf(IsDBNull(objRS("AC_CostRate")), 0, objRS("AC_CostRate"))
                TxtLineItemMemo.Text = CRTF2Text(objRS("AC_Memo")) & ""
            Loop

            ' An exception anywhere in the Try is caught, and the function then ends with the
            ' Boolean default False. ByRef rates keep whatever was assigned before the failure.
            Return False
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Expense counterpart of fp_getRatesfromSFS. It returns True only when the project's active
    ''' expense fee schedule has a row for this expense and employee, setting amount, cost, markup,
    ''' three tax rates and the reimbursable flag from it.
    ''' </summary>
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String, ByVal sEmployeeID As String, _
                                      ByVal ExpenseId As String, ByRef billRate As Double, ByRef CostRate As Double, _
                                      ByRef MU As Double, ByRef TAx1 As Double, ByRef tax2 As Double, ByRef tax3 As Double, ByRef Reimbur As Integer) As Boolean
        Dim sSqlString As String
        Dim sFSexpID As Object
        Dim objHasRows As OleDb.OleDbCommand
        Dim objRS As OleDb.OleDbDataReader
        Try
            ' check whether Project has feeschedule
            sSqlString = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            sSqlString &= " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'InActive' "
            sSqlString &= " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "

            ' As in the time lookup, an empty or Nothing result means no active expense schedule
            ' is attached to the project.
            sFSexpID = gf_ExecuteQueryScalar(sSqlString, Session("cnGlobal"))

            If sFSexpID <> "" Then
                sSqlString = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                sSqlString &= "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
                sSqlString &= "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                sSqlString &= " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                sSqlString &= "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                sSqlString &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                sSqlString &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                sSqlString &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                sSqlString &= " WHERE ((FSExpID = '" & sFSexpID.ToString & "') "
                sSqlString &= " AND ((fsd.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "' OR "
                sSqlString &= "ExpenseGroupDetail.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "') AND "
                sSqlString &= "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                sSqlString &= "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"

                objHasRows = New OleDb.OleDbCommand(sSqlString, Session("cnGlobal"))
                objRS = objHasRows.ExecuteReader()
                ' The first row in PriorityNumber order wins, and the function returns
                ' immediately. This path leaves TxtLineItemMemo unchanged.
                Do While objRS.Read
                    billRate = objRS("Amount")
                    CostRate = objRS("ExpCost")
                    MU = objRS("FSExpMarkup")
                    TAx1 = objRS("Tax1_Rate")
                    tax2 = objRS("Tax2_Rate")
                    tax3 = objRS("Tax3_Rate")
                    Reimbur = objRS("Reimbursable")
                    Return True
                Loop
            End If
            ' Fallback from the Expense record. Only ExpCost has a DBNull guard. billRate and
            ' Reimbur are not assigned on this path, so callers see the values they passed in.
            sSqlString = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate, Exp_Memo from Expense where ExpID='" & Replace(ExpenseId, "'", "''") & "'"
            objHasRows = New OleDb.OleDbCommand(sSqlString, Session("cnGlobal"))
            objRS = objHasRows.ExecuteReader()
            Do While objRS.Read
                CostRate = IIf(IsDBNull(objRS("ExpCost")), 0, objRS("ExpCost"))
                MU = objRS("ExpMarkup")
                TAx1 = objRS("Tax1_Rate")
                tax2 = objRS("Tax2_Rate")
                tax3 = objRS("Tax3_Rate")
                TxtLineItemMemo.Text = CRTF2Text(objRS("Exp_Memo")) & ""
            Loop
            Return False
        Catch ex As Exception

        End Try
    End Function
#End Region

    ''' <summary>
    ''' A vendor change re-evaluates whether detail editing is allowed, then moves focus to
    ''' whichever PO number box is currently visible.
    ''' </summary>
    Protected Sub TxtAjxVendor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtAjxVendor.TextChanged
        FP_SET_DETAILSPANEL()
        If TxtBxAjxListPON.Visible Then
            TxtBxAjxListPON.Focus()
        Else
            TxtPONOAjx.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Enables the PO detail editor and its project and item pickers only when a vendor is entered
    ''' and either a ship-to value is typed or cmbShipTo's selected value is 3.
    ''' </summary>
    Private Sub FP_SET_DETAILSPANEL()
        ' VB's And/Or evaluate every operand, so all three controls are read on every call.
        If TxtAjxVendor.Text.Trim <> "" And (txtShipToAjx.Text.Trim <> "" Or cmbShipTo.SelectedValue = 3) Then
            PanelEditPOdetail.Enabled = True
            ' Visible mirrors Enabled, so a disabled editor is also hidden rather than shown
            ' greyed out.
            PanelEditPOdetail.Visible = PanelEditPOdetail.Enabled
            ImgListprojectForPoDet.Visible = True
            ImgListItemForPoDet.Visible = True
        Else
            ImgListprojectForPoDet.Visible = False
            ImgListItemForPoDet.Visible = False
            PanelEditPOdetail.Enabled = False
            PanelEditPOdetail.Visible = PanelEditPOdetail.Enabled
        End If
    End Sub

    ''' <summary>
    ''' Builds a report selection formula limited to the PO number in TxtBxAjxListPON. When that box
    ''' is empty, an empty formula is passed and the report choice comes from lstReporttypes.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        'check what report to print from dropdowns and then print that report
        Dim sSelectionFormula As String

        If TxtBxAjxListPON.Text.Trim <> "" Then
            sSelectionFormula = "{PurchaseOrder.PONumber} = '" & TxtBxAjxListPON.Text.Trim & "'"
        Else
            sSelectionFormula = ""
        End If
        gp_HandlePrintDialogue("", sSelectionFormula, lstReporttypes, Page)

    End Sub

#Region " FP_PRINT REPORT "
    ''' <summary>
    ''' Public entry with the same logic as cmdPrint_Click, for callers outside the button event.
    ''' </summary>
    Public Sub fp_PrintReport()
        Dim sSelectionFormula As String

        If TxtBxAjxListPON.Text.Trim <> "" Then
            sSelectionFormula = "{PurchaseOrder.PONumber} = '" & TxtBxAjxListPON.Text.Trim & "'"
        Else
            sSelectionFormula = ""
        End If
        gp_HandlePrintDialogue("", sSelectionFormula, lstReporttypes, Page)
    End Sub
#End Region

    ''' <summary>
    ''' Each filter button clears the return URL, then opens the filter window for one entity type.
    ''' The last argument names the page textbox to fill, so the Project filter can target either
    ''' the detail project box or the ship-to box.
    ''' </summary>
    Protected Sub FilterAct_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles FilterAct.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Activity", Page, "txtItemIDajxForPoDet")
    End Sub
    Protected Sub FilterEmpVen_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles FilterEmpVen.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "TxtAjxVendor")
    End Sub
    Protected Sub FilterExp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FilterExp.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Expense", Page, "txtItemIDajxForPoDet")
    End Sub
    Protected Sub FilterProject_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles FilterProject.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Page, "txtProjectIDajxForPoDet")
    End Sub
    Protected Sub FilterClient_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles FilterClient.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Client", Page, "txtShipToAjx")
    End Sub
    Protected Sub FilterProjAddrs_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles FilterProjAddrs.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Page, "txtShipToAjx")
    End Sub
    'Link Files
    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles lnkAttachFiles.Click
        ' When the link reads "Create New PO", the number is taken from the list box; otherwise
        ' from TxtPONOAjx. The same rule is used by submit and receive.
        Dim lsPoNumber As String
        lsPoNumber = IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text.Trim, TxtPONOAjx.Text.Trim)

        Dim sSelectFile As String
        ' The PO number is URL-encoded first, then JavaScript-string-encoded, because it lands
        ' inside a quoted JavaScript literal in the injected script.
        sSelectFile = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(Server.UrlEncode(lsPoNumber))
        sSelectFile &= "&Type=" & 8 & "'"
        ' No popup script is registered when the PO number is empty.
        If lsPoNumber <> "" Then ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "MyWin", sSelectFile & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
    End Sub

    ''' <summary>
    ''' Link and image buttons share one handler by passing Nothing for sender and event args.
    ''' cmdPrint_Click does not use either.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click
        cmdPrint_Click(Nothing, Nothing)
    End Sub
    'Submit 
    Protected Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click

        Dim lsPonumber, lsCalledFrom As String
        ' Unlike the attach-files path, this number is not trimmed before use.
        lsPonumber = IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)
        lsCalledFrom = ""
        If TxtAjxVendor.Text.Trim <> "" Then
            ' The vendor's SubmitTo value is cached in Session for the submit form, even if the PO
            ' later turns out to be inactive.
            Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(TxtAjxVendor.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
        End If
        ' A String compared with Nothing in VB is equal to "", so an empty PO number skips both
        ' the redirect and the alert.
        If lsPonumber <> Nothing Then
            If Not gf_ExecuteQueryScalar("Select IsInActive from PurchaseOrder where PONumber='" & Replace(lsPonumber, "'", "''") & "'", Session("cnGlobal")) Then
                ' These Session values tell the submit form which PO to show and to return here
                ' afterward. Response.Redirect ends the current response, so nothing after it
                ' runs.
                Session("FrmSubmitShowtheSubmitedOne") = lsPonumber
                Session("FROM_PO") = True ' make it as true so that form will come back with in PO
                Response.Redirect("../TimeExpense/SubmitForm.aspx?pPOID=" & ViewState("POID") & "&pPO_ApprovalStatus=" & ViewState("ApprovalStatus") & _
                                  "&pPO_SubmittedBy=" & Server.UrlEncode(ViewState("SubmittedBy").ToString) & "&pPO_ApprovedBy=" & Server.UrlEncode(ViewState("ApprovedBy").ToString) & _
                                 "&pShipToAdres_ProjCliOrCliCon=" & ViewState("ShipToAdres_ProjCliOrCliCon") & "&pShipToAdressTO=" & ViewState("ShipToAdressTO") & _
                                  "&pPO_ClientMngr=" & Server.UrlEncode(ViewState("POClientManager").ToString) & " &pCalledFrmPO=PO&pVendorIDPO=" & Server.UrlEncode(TxtAjxVendor.Text.Trim) & "&pClientID=" & ViewState("pClientID") & "&pProjectID=" & ViewState("pProjectID") & "")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> alert('Cannot submit Inactive " & Session("PurchaseOrder_CustomLabel") & "!.'); </script>")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Receiving is refused for any ApprovalStatus other than "2" unless the
    ''' FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO setting is on. The setting defaults to "0", which
    ''' reads as False.
    ''' </summary>
    Protected Sub cmdRI_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRI.Click
        Dim lsPonumber As String
        'Before going to Receive, check the PO Approval Status. If the PO is not Approved, settings will say whether to allow them to Receive or Not
        lsPonumber = IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)
        Dim ObjCnSettings As OleDb.OleDbConnection = Session("cnGlobal")
        Dim lbReceiveUnappProject As Boolean = gf_GetSettings(ObjCnSettings, "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
        ' This check runs before the PO number is examined, so an unapproved PO is refused even
        ' when no number is entered.
        If Not lbReceiveUnappProject And ViewState("ApprovalStatus") <> "2" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> alert('Your settings do not allow you to \n receive items against unapproved " & Session("PurchaseOrder_CustomLabel") & "!.'); </script>")
            Exit Sub
        End If

        If lsPonumber <> Nothing Then
            If Not gf_ExecuteQueryScalar("Select IsInActive from PurchaseOrder where PONumber='" & Replace(lsPonumber, "'", "''") & "'", Session("cnGlobal")) Then
                Session("PrevPONO_AfterRecieveItems") = lsPonumber
                Session("FROM_PO") = True ' make it as true so that form will come back with in PO
                ' For an active PO, the receive page is opened with the PO number in the query
                ' string and the show-all flag set.
                Response.Redirect("../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=" & lsPonumber & " &ParamchkShowAll=True")
            Else
                ' An inactive PO is not redirected. Only the tooltips change, so the user gets no
                ' alert from this path.
                cmdRI.ToolTip = "Cannot receive items against inactive PurchaseOrders"
                LinkBtnRI.ToolTip = "Cannot receive items against inactive PurchaseOrders"
            End If
        End If

    End Sub
    Protected Sub LinkBtnRI_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LinkBtnRI.Click
        cmdRI_Click(Nothing, Nothing)
    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSubmit.Click
        cmdSubmit_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Sets the attach buttons' tooltips to the linked-file summary for this PO, using file type 8
    ''' as the attach popup does. If guidPOID is missing, ID.Trim fails inside the Try and the
    ''' tooltips keep their previous text.
    ''' </summary>
    Private Sub fp_GetLinkFilesCount()
        Dim sResult As String
        ' ID here is the page's own ID property, overwritten with the stored GUID.
        ID = Me.ViewState("guidPOID")
        Try
            sResult = gf_GetLinkFilesCount(8, ID.Trim, 0)
            cmdLinkFile.ToolTip = sResult
            lnkAttachFiles.ToolTip = sResult
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Confirming the alert re-enables every region that was disabled while it was shown, then runs
    ''' the pending delete.
    ''' </summary>
    Protected Sub cmdPnlOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdPnlOk.Click
        PanelAlert.Visible = False
        CommandPanel.Enabled = True
        PanelEditPOdetail.Enabled = True
        pnlSchedule.Enabled = True
        GridPODetail.Enabled = True
        FP_Delete() 'delete if DeleteWholePO variable is true
    End Sub
    ''' <summary>
    ''' Switches between the read-only grid view ("Hide Edit Panel") and the detail editor ("Hide
    ''' Grid", the default). Modes are matched case-insensitively after trimming, and any other
    ''' value changes nothing.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                PanelEditPOdetail.Style.Add("display", "none")
                GridPODetail.Style.Add("display", "block")
                GridPODetail.Style.Add("top", "264px")
                lblTotAmt.Style.Add("display", "block")
                ' The grid view locks out Update and Save and relabels the close button as Close.
                ' The editor view does not re-enable these buttons, so they keep whatever state
                ' they had before.
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                cmdSave.Enabled = False
                LnkSave.Enabled = False
                LnlClose.Text = "Close"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
                LnlClose.ToolTip = "Close"
                cmdClose.ToolTip = "Close"
                LblDetails.Visible = False
                hrDetails.Style.Add("visibility", "hidden")

                ' Old handlers are removed first so an earlier inactive state doesn't carry over,
                ' and repeated calls don't stack duplicate handlers.
                cmdRI.Attributes.Remove("onclick")
                LinkBtnRI.Attributes.Remove("onclick")

                ChkIsActive.Enabled = False
                If Not ChkIsActive.Checked Then
                    ' For an inactive PO, the receive buttons alert and return false, which
                    ' cancels the postback on the client before cmdRI_Click can run.
                    cmdRI.Attributes.Add("onclick", "javscript:alert('Cannot Receive items against inactive " & Session("PurchaseOrder_CustomLabel") & "!.');return false;")
                    LinkBtnRI.Attributes.Add("onclick", "javscript:alert('Cannot Receive items against inactive " & Session("PurchaseOrder_CustomLabel") & "!.');return false;")
                End If

                ' Help links point to the previous-orders topic in grid view and to the details
                ' topic in edit view.
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/purchase_orders_-_view_previous_orders.htm',false)")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/purchase_orders_-_view_previous_orders.htm',false)")

            Case "Hide Grid".Trim.ToUpper
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Purchase_Order_Details.htm',false)")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Purchase_Order_Details.htm',false)")
                ChkIsActive.Enabled = True
                PanelEditPOdetail.Style.Add("display", "block")
                lblTotAmt.Style.Add("display", "none")
                GridPODetail.Style.Add("display", "none")
                LnlClose.Text = "Return"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"
                LnlClose.ToolTip = "Back"
                cmdClose.ToolTip = "Back"
                LblDetails.Visible = True
                hrDetails.Style.Add("visibility", "visible")
        End Select

    End Sub

    ''' <summary>
    ''' Cancelling clears DeleteWholePO, so the deletion that FP_Delete would perform after
    ''' cmdPnlOk_Click does not happen later.
    ''' </summary>
    Protected Sub cmdAlertCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAlertCancel.Click
        PanelAlert.Visible = False
        CommandPanel.Enabled = True
        PanelEditPOdetail.Enabled = True
        pnlSchedule.Enabled = True
        GridPODetail.Enabled = True
        ViewState("DeleteWholePO") = False
    End Sub
    '#########################################################################################'
    Function ff_getLastPONum(Optional ByVal ReducebyOne As Boolean = False) As String
        Dim lvLastPONumFromDB As String
        Dim lvAutoNumStartPosition As Integer
        Dim lvAutoNumEndPosition As Integer
        Dim lvAutoNumLength As Integer
        Dim lvAutoNomStr As String
        Dim lvAutoNomAfterIncre As Integer
        Dim lvAfterIncreStr As String
        Dim lvBeforeBracket As String
        Dim lvAfterBracket As String
        Dim lvPONumbercheck As String
        Dim lvAutoNumFromat As String
        lvAutoNumFromat = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "PO_LASTPONUM", "{1000}", False, "")
        ' A "}" at position 0 or no "}" at all counts as unbracketed, and ff_AddCurlyBrackets is
        ' applied to the format.
        If lvAutoNumFromat.IndexOf("}") > 0 Then
        Else
            lvAutoNumFromat = ff_AddCurlyBrackets(lvAutoNumFromat, False)
        End If
        ' Each pass rebuilds the format with the stepped counter, so a collision makes the next
        ' pass step again from the new value.
        Do
            lvAutoNumStartPosition = -1
            lvAutoNumEndPosition = -1
            lvAutoNumLength = 0
            lvAutoNumStartPosition = lvAutoNumFromat.IndexOf("{")
            If lvAutoNumStartPosition >= 0 Then
                lvAutoNumEndPosition = lvAutoNumFromat.IndexOf("}", lvAutoNumStartPosition)
                If lvAutoNumEndPosition > 0 And lvAutoNumEndPosition > lvAutoNumStartPosition Then
                    lvBeforeBracket = lvAutoNumFromat.Substring(0, lvAutoNumStartPosition)
                    ' Only the first brace pair is used. The text between the braces must convert
                    ' with CInt; otherwise the exception leaves this function, since there is no
                    ' Try here.
                    lvAutoNomStr = lvAutoNumFromat.Substring(lvAutoNumStartPosition + 1, lvAutoNumEndPosition - lvAutoNumStartPosition - 1)
                    lvAfterBracket = lvAutoNumFromat.Substring(lvAutoNumEndPosition + 1)
                    lvAutoNumLength = lvAutoNomStr.Length
                    ' ReducebyOne steps down instead of up, and collisions then keep stepping
                    ' down.
                    If ReducebyOne = True Then
                        lvAutoNomAfterIncre = CInt(lvAutoNomStr) - 1
                    Else
                        lvAutoNomAfterIncre = CInt(lvAutoNomStr) + 1
                    End If

                    lvAfterIncreStr = CStr(lvAutoNomAfterIncre)

                    ' Leading zeros keep the original width. Example: "PO-{0099}" gives 99+1=100,
                    ' "100" is padded to "0100", the format becomes "PO-{0100}" and the candidate
                    ' is "PO-0100". A longer result such as 9999+1 is kept whole as "10000".
                    If lvAfterIncreStr.Length < lvAutoNumLength Then
                        lvAfterIncreStr = Space(lvAutoNumLength - lvAfterIncreStr.Length) & lvAfterIncreStr
                        lvAfterIncreStr = lvAfterIncreStr.Replace(" ", "0")
                    End If
                    lvAutoNumFromat = lvBeforeBracket & "{" & lvAfterIncreStr & "}" & lvAfterBracket
                    lvLastPONumFromDB = lvBeforeBracket & lvAfterIncreStr & lvAfterBracket
                    lvPONumbercheck = String.Empty
                    ' Counts existing purchase orders already using the candidate number.
                    lvPONumbercheck = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PurchaseOrder WHERE PONumber='" & lvLastPONumFromDB.ToString & "';", Session("CnGlobal"))
                    ' An empty count or "0" means the number is free and the loop exits. Any other
                    ' count goes round again with the updated format.
                    If lvPONumbercheck = "" Then
                    ElseIf lvPONumbercheck = "0" Then
                    Else
                        Continue Do
                    End If
                End If
            End If
            ' Also reached when the format has no usable brace pair. The returned number is then
            ' Nothing, while PONumFull still receives the format.
            Exit Do
        Loop
        ' Only ViewState is updated here. The setting is not written back by this function.
        ViewState("PONumFull") = lvAutoNumFromat
        Return lvLastPONumFromDB
    End Function

End Class
