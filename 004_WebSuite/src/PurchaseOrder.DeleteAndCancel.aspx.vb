' Handles deleting and cancelling on the purchase order page, along with related postbacks:
' loading an order by number, sorting and filtering the detail grid, locking fields, and closing.
' A delete click only validates and prepares the request. It selects the first grid row and sets
' the DeleteWholePO view-state flag. FP_Delete reads that flag to choose between removing the
' whole order and removing just the selected detail line. Database work runs on the OleDb
' connection in Session("cnGlobal"), and the SQL text and parameters branch on whether
' Session("gs_DataProvider") is JET. Link buttons reuse the image-button handlers by calling them
' with Nothing arguments.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Math
Imports System.Web.UI  'Addeed for Page.IsClienScriptBlockRegistered
Imports System.Web.UI.WebControls 'Added for Gridview
Imports System.Web.UI.HtmlControls 'Added for HtmlContrls like <TABLE>

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb


Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    Protected Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        ' The PO number comes from TxtBxAjxListPON while the view link reads "Create New PO",
        ' otherwise from TxtPONOAjx; the same choice is repeated wherever the page needs the
        ' current PO number.
        If IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text) = "" Then
            Exit Sub

        Else
            ' Both branches set the same selection and DeleteWholePO flag and differ only in the
            ' wording put into the shared msg field.
            If fp_ChkReceivedItemsForPOifany() = True Then
                msg = "The " & Session("PurchaseOrder_CustomLabel") & " you are trying to delete "
                msg &= "has items received against it. Are you sure "
                msg += "you want to delete this " & Session("PurchaseOrder_CustomLabel") & " and "
                msg += "the history of items received against it?"

                ' Selecting row 0 keeps FP_Delete's "Select a Record" guard from firing, because
                ' that guard requires both no selection and a false DeleteWholePO flag.
                GridPODetail.SelectedIndex = 0
                Me.ViewState.Item("DeleteWholePO") = True

                fp_AttachMsgOnDelete(True)
            Else
                msg = "Are you sure to delete this " & Session("PurchaseOrder_CustomLabel") & "?"
                GridPODetail.SelectedIndex = 0
                Me.ViewState.Item("DeleteWholePO") = True

                fp_AttachMsgOnDelete(True)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns True on the first grid line whose detail ID, taken from cell 1, has any
    ''' PurchaseOrderReceived rows. A lookup error comes back as -1, which is not above zero, so it
    ''' counts as no receipts; an exception here leaves the function with Boolean's default, False.
    ''' </summary>
    Private Function fp_ChkReceivedItemsForPOifany() As Boolean
        Try
            Dim l_GridItem As Object

            For Each l_GridItem In GridPODetail.Items
                If fp_chkIfItemsReceived(l_GridItem.Cells(1).Text.Trim) > 0 Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' cmdDelete_Click ignores its sender and event arguments, so passing Nothing is enough.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        cmdDelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Carries out the delete. With one grid line, or with DeleteWholePO set, it removes the whole
    ''' order after the closing-date and permission checks. Otherwise it removes only the selected
    ''' detail line, and only when the user may update. Example: one line in the grid, that line
    ''' selected, flag False: Count = 1 takes the whole-order branch, and on a non-JET provider
    ''' fp_DeletePoDetail removes that selected line before the header.
    ''' </summary>
    Private Sub FP_Delete()
        Dim l_DBCmd As OleDbCommand
        Dim l_SqlString, l_ClientID As String
        Dim l_sngAmount As Single
        Dim intRetVal As Integer

        l_SqlString = ""
        l_sngAmount = 0

        Dim l_rsTemp As String

        ' Nothing to delete without grid rows or a PO number.
        If GridPODetail.Items.Count = 0 Or IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text) = "" Then
            Exit Sub
        ElseIf GridPODetail.SelectedIndex = -1 And ViewState.Item("DeleteWholePO") <> True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('Select a Record to delete'); </script>")
            Exit Sub
        End If

        l_DBCmd = Nothing
        l_DBCmd = New OleDbCommand
        l_DBCmd.Connection = Session("cnGlobal")

        ' The POID is looked up by PO number, with single quotes doubled so the number stays one
        ' SQL string literal.
        l_rsTemp = mdlGProc.gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text), "'", "''") & "'", Session("cnGlobal"))

        If GridPODetail.Items.Count = 1 Or ViewState.Item("DeleteWholePO") = True Then
            ' This compares the session values for the order date and the closing date directly,
            ' so the result depends on whatever types those session entries hold.
            If Session("ls_PODate") <= Session("gs_ClosingDate") Then
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " with date prior to closing date cannot be deleted.'); </script>")
                Exit Sub
            End If
            If Session("giPurchaseOrder_AllowDelete") = False Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('unable to delete " & Session("PurchaseOrder_CustomLabel") & " due to security reasons'); </script>")
                Exit Sub
            End If

            l_SqlString = "Delete from PurchaseOrder "
            ' JET takes a GUID literal; other providers take the braced ID as a quoted string. On
            ' non-JET providers the detail and received rows are deleted through fp_DeletePoDetail
            ' before the header delete below runs.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_SqlString += "WHERE POID={guid {" & l_rsTemp & "}};"
            Else
                l_SqlString += "WHERE POID='{" & l_rsTemp & "}';"
                fp_DeletePoDetail(l_DBCmd, l_rsTemp, ViewState.Item("DeleteWholePO"))
            End If

            l_DBCmd.CommandText = l_SqlString
            l_DBCmd.ExecuteNonQuery()

            ' The deleted number is kept in view state so the linked-file count and the later
            ' confirm step can refer to it after the header row is gone.
            ViewState("PONumberDeletd") = IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)
            Call mdlGProc.gf_GetLinkFilesCount(FileAttachmentEntryType.Purchase_Order, ViewState("PONumberDeletd"), intRetVal)
            If intRetVal > 0 Then
                JS.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "hid_f")

            End If

            ' History, event-log and workflow cleanup run inside their own Try, so a failure there
            ' does not undo or stop the delete already executed.
            Try
                mdlGProc.gp_ChangeIDHistoryAddRecord(ChangeTables.History_PurchaseOrder, "PurchaseOrder", l_rsTemp, l_rsTemp, Session("gs_UserID").ToString)
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Purchase Order", "Delete", IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))

                mdlGProc.gf_DeleteFromWorkFlow(l_rsTemp, True, Nothing, 15)

            Catch ex As Exception

            End Try

            ' If ff_GetPreviousPONOs("") returns False, the page switches to new-PO entry mode;
            ' otherwise it only clears the grid selection.
            If ff_GetPreviousPONOs("") = False Then
                TxtPONOAjx.Enabled = True
                TxtPONOAjx.Visible = True
                TxtBxAjxListPON.Visible = False
                Session("OprsnMode") = "new"
                fp_NewMode()
                Exit Sub
            Else
                GridPODetail.SelectedIndex = -1
            End If
        Else
            ' Partial delete: the selected line is removed, the grid is rebound on its current
            ' page, and the detail entry fields are reset.
            If Session("giPurchaseOrder_AllowUpdate") = True Then
                fp_DeletePoDetail(l_DBCmd)
                fp_BindGrid(GridPODetail.CurrentPageIndex)
                fp_PODetailsNewMode()
                GridPODetail.SelectedIndex = -1
            End If
        End If
        ' The flag is reset so the next delete defaults to a single line unless cmdDelete_Click
        ' sets it again.
        ViewState.Item("DeleteWholePO") = False
        ' Exit Sub inside Try still runs Finally, so the command is disposed on this path.
        Try
            Exit Sub
        Catch ex As Exception
        Finally
            l_DBCmd.Dispose()
            l_DBCmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Deletes received rows before the detail row they are keyed to. The whole-order mode applies
    ''' only on the SQL provider with a non-empty POID: it loops over every PODetailID of that order
    ''' and returns without writing detail history. Any other combination deletes just the grid's
    ''' selected line and records it in history. It builds its own command on the session
    ''' connection.
    ''' </summary>
    Private Sub fp_DeletePoDetail(ByRef l_Cmd As OleDbCommand, Optional ByVal pPOID As String = "", Optional ByVal pDeleteWholePO As Boolean = False)
        Dim l_DBCmd As OleDbCommand
        Dim l_SqlString As String
        l_DBCmd = Nothing
        l_DBCmd = New OleDbCommand
        l_DBCmd.Connection = Session("cnGlobal")

        Try
            If pDeleteWholePO = True Then
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    If Not (pPOID & "") = "" Then
                        Dim l_dtTable As DataTable
                        Dim l_Row
                        Dim L_cnLocal As OleDbConnection = Session("cnGlobal")

                        ' The detail IDs are read into a DataTable first, so the loop can reuse
                        ' l_DBCmd for its deletes.
                        l_dtTable = mdlGProc.gf_GetDataTable2(L_cnLocal, "select PurchaseOrderDetail.PODetailID from PurchaseOrderDetail WHERE POID='{" & pPOID & "}';")
                        For Each l_Row In l_dtTable.Rows
                            l_DBCmd.CommandText = "Delete from PurchaseOrderReceived where PODetailID=?;"
                            fp_SetPODetailIDParameter(l_DBCmd, l_Row(0).ToString)
                            l_DBCmd.ExecuteNonQuery()
                            l_DBCmd.CommandText = "Delete from PurchaseOrderDetail where PODetailID=?;"
                            fp_SetPODetailIDParameter(l_DBCmd, l_Row(0).ToString)
                            l_DBCmd.ExecuteNonQuery()
                        Next
                        l_dtTable.Dispose()
                        l_dtTable = Nothing
                        Exit Sub
                    End If
                End If
            End If

            l_SqlString = "Delete from PurchaseOrderReceived  "
            l_SqlString += "WHERE PODetailID=?;"
            l_DBCmd.CommandText = l_SqlString
            fp_SetPODetailIDParameter(l_DBCmd, GridPODetail.SelectedItem.Cells(1).Text)
            l_DBCmd.ExecuteNonQuery()

            l_SqlString = "Delete from PurchaseOrderDetail "
            l_SqlString += "WHERE PODetailID=?;"
            l_DBCmd.CommandText = l_SqlString
            fp_SetPODetailIDParameter(l_DBCmd, GridPODetail.SelectedItem.Cells(1).Text)
            l_DBCmd.ExecuteNonQuery()

            Call mdlGProc.gp_ChangeIDHistoryAddRecord(ChangeTables.History_PurchaseOrder, "PurchaseOrderDetail", GridPODetail.SelectedItem.Cells(1).Text, GridPODetail.SelectedItem.Cells(1).Text, Session("gs_UserID").ToString)
        Catch ex As Exception
        Finally
            l_DBCmd.Dispose()
            l_DBCmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the parameters lets one command be reused for successive deletes. JET receives a
    ''' typed Guid, so pPODetailID must parse as a GUID or New Guid throws. Other providers receive
    ''' the text wrapped in braces, for example an ID X becomes "{X}".
    ''' </summary>
    Private Sub fp_SetPODetailIDParameter(ByVal l_Cmd As OleDbCommand, ByVal pPODetailID As String)
        l_Cmd.Parameters.Clear()
        If UCase(Session("gs_DataProvider")) = "JET" Then
            l_Cmd.Parameters.Add("@PODetailID", OleDbType.Guid).Value = New Guid(pPODetailID)
        Else
            l_Cmd.Parameters.Add("@PODetailID", OleDbType.VarWChar).Value = "{" & pPODetailID & "}"
        End If
    End Sub

    ''' <summary>
    ''' Leaves editing of a detail line. It clears the operation mode and stores the POID of the
    ''' number in TxtBxAjxListPON for later requests. Save follows the update permission, and Update
    ''' is turned off until another line is chosen.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click

        Session("OprsnMode") = ""
        Session("POIDFromAjxList") = (mdlGProc.gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(TxtBxAjxListPON.Text, "'", "''") & "'", Session("cnGlobal"))).ToString
        cmdSave.Enabled = Session("giPurchaseOrder_AllowUpdate")
        LnkSave.Enabled = Session("giPurchaseOrder_AllowUpdate")

        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

        fp_PODetailsNewMode()

        HideControls("Hide Grid")
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Loads an existing order when its number is typed. A blank number only shows an alert.
    ''' Otherwise it fills the header, switches to display mode, and fills the project list from the
    ''' ship-to entry. Index 0 uses the entered ID directly; index 1 first resolves its client ID
    ''' through ClientContact. The grid then starts again from page 0.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('PONumber cannot be left blank.'); </script>")
                Exit Sub
            End If
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            ChkIsActive.Enabled = False
            If cmbShipTo.SelectedIndex = 0 And Not txtShipToAjx.Text.Trim = "" Then ' Conntact selected
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
            ElseIf cmbShipTo.SelectedIndex = 1 And Not txtShipToAjx.Text.Trim = "" Then ' Project Address Selected
                fp_FillProjectsForPoDetails(mdlGProc.gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "'", Session("cnGlobal")))
            End If
            fp_BindGrid(0)
            HideControls("Hide Edit Panel")
            cmbShipTo.Focus()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' False locks every header and detail input and all action buttons. Forward is always True, so
    ''' the ElseIf branch is just Allow = True. That branch re-enables the inputs but leaves Save
    ''' and Update as they were, and turns Cancel back on only in "Create New PO" mode. Img1 is an
    ''' HTML control, which is why it uses Disabled instead of Enabled.
    ''' </summary>
    Private Sub fp_AllowApprovedEdit(ByVal Allow As Boolean)
        Dim Forward As Boolean
        Forward = True

        If Allow = False Then

            TxtAjxVendor.Enabled = False
            imgListVendorID.Visible = False
            cmbDay.Enabled = False
            cmbMonth.Enabled = False
            cmbYear.Enabled = False
            Img1.Disabled = True
            txtShipAddress.Enabled = False
            txtShipToAjx.Enabled = False
            cmbShipTo.Enabled = False
            TxtMemmo.Enabled = False
            cmbPaymenterm.Enabled = False
            ChkIsActive.Enabled = False
            Image1.Visible = False
            ImgListShipToAddress.Visible = False
            
            FilterEmpVen.Enabled = False
            FilterProjAddrs.Enabled = False
            FilterClient.Enabled = False

            txtProjectIDajxForPoDet.Enabled = False
            txtItemIDajxForPoDet.Enabled = False
            TxtDescription.Enabled = False
            txtUnits.Enabled = False
            txtrate.Enabled = False
            txtAmount.Enabled = False
            chkdServiceOrExp.Enabled = False
            lnkAttachFiles.Enabled = False
            cmdLinkFile.Enabled = False
            LnkBttnPOhistory.Visible = False
            ImgListprojectForPoDet.Visible = False
            ImgListItemForPoDet.Visible = False
            FilterProject.Visible = False
            FilterAct.Enabled = False
            FilterExp.Enabled = False

            cmdCancel.Enabled = False
            lnkCancel.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdSave.Enabled = False
            LnkSave.Enabled = False
        ElseIf Allow = Forward Then 'Show

            TxtAjxVendor.Enabled = True
            imgListVendorID.Visible = True
            cmbDay.Enabled = True
            cmbMonth.Enabled = True
            cmbYear.Enabled = True
            Img1.Disabled = False
            txtShipAddress.Enabled = True
            txtShipToAjx.Enabled = True
            cmbShipTo.Enabled = True
            TxtMemmo.Enabled = True
            cmbPaymenterm.Enabled = True
            ChkIsActive.Enabled = True
            Image1.Visible = True
            ImgListShipToAddress.Visible = True
         
            FilterEmpVen.Enabled = True
            FilterProjAddrs.Enabled = True
            FilterClient.Enabled = True
            txtProjectIDajxForPoDet.Enabled = True
            txtItemIDajxForPoDet.Enabled = True
            TxtDescription.Enabled = True
            txtUnits.Enabled = True
            txtrate.Enabled = True
            txtAmount.Enabled = True
            chkdServiceOrExp.Enabled = True
            lnkAttachFiles.Enabled = True
            cmdLinkFile.Enabled = True
            LnkBttnPOhistory.Visible = True
            ImgListprojectForPoDet.Visible = True
            ImgListItemForPoDet.Visible = True
            FilterProject.Visible = True
            FilterAct.Enabled = True
            FilterExp.Enabled = True

            If LnkBtnViewPO.Text = "Create New PO" Then
                cmdCancel.Enabled = True
                lnkCancel.Enabled = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Each sort click stores the field in the page field and in the session and flips toggle, so
    ''' clicking the same column twice returns toggle to its prior value. An empty grid is not
    ''' rebound.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPODetail.SortCommand
        Try
            sortfield = e.SortExpression
            Session("sortfield_PODetail") = sortfield
            toggle = Not toggle
            If GridPODetail.Items.Count > 0 Then
                fp_BindGrid(GridPODetail.CurrentPageIndex)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 when any PurchaseOrderReceived row matches the given PODetailID, 0 when none
    ''' match, and -1 on error. JET compares against the ID wrapped in braces; other providers use
    ''' it bare.
    ''' </summary>
    Private Function fp_chkIfItemsReceived(ByVal POID As String) As Integer
        Dim l_sngPurchaseOrderReceived_ReceivedQty As Integer
        Dim l_SqlString As String
        Dim ls_Temp As String

        Try
            If UCase(Session("gs_DataProvider")) = "JET" Then
                l_SqlString = "Select Count(*) from PurchaseOrderReceived where PODetailID='{" & Replace(POID, "'", "''") & "}'"
            Else
                l_SqlString = "Select Count(*) from PurchaseOrderReceived where PODetailID='" & Replace(POID, "'", "''") & "'"
            End If
            ls_Temp = ""
            l_sngPurchaseOrderReceived_ReceivedQty = mdlGProc.gf_ExecuteQueryScalar(l_SqlString, Session("cnGlobal"))

            If l_sngPurchaseOrderReceived_ReceivedQty > 0 Then Return 1

            Return 0
        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Refreshes the lookup lists after the filter checkbox changes. Without a ship-to value, a
    ''' single space is passed as the client for the project list.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        Session("SetShipToAddrs_AjxAttribs") = True
        fp_FillAjaxControls()
        fp_FillActExpItems()
        If cmbShipTo.SelectedIndex = 0 And Not txtShipToAjx.Text.Trim = "" Then ' Conntact selected
            fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
        ElseIf cmbShipTo.SelectedIndex = 1 And Not txtShipToAjx.Text.Trim = "" Then ' Project Address Selected
            fp_FillProjectsForPoDetails(mdlGProc.gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "'", Session("cnGlobal")))
        Else
            fp_FillProjectsForPoDetails(" ")
        End If
    End Sub

    ''' <summary>
    ''' When both project and item are filled, the SFS/EFS rates are recomputed. Focus ends on the
    ''' item box in every case, because the last line runs whatever the branch.
    ''' </summary>
    Protected Sub txtProjectIDajxForPoDet_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectIDajxForPoDet.TextChanged
        If Not txtItemIDajxForPoDet.Text.Trim = "" And Not txtProjectIDajxForPoDet.Text.Trim = "" Then
            fp_HandleSFS_EFSRates()
            txtItemIDajxForPoDet.Focus()
        ElseIf Not txtProjectIDajxForPoDet.Text.Trim = "" Then
            txtItemIDajxForPoDet.Focus()
        End If
        txtItemIDajxForPoDet.Focus()
    End Sub

    Protected Sub CmdClone_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CmdClone.Click
    End Sub

    ''' <summary>
    ''' "Return" marks the edit panel as open, so the first click only goes back to the grid and
    ''' restores the Close label and icon. Otherwise scroll restoring is turned off and the
    ''' client-side LogoutNavigator script is registered.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        'close without saving 
        On Error Resume Next

        If LnlClose.Text = "Return" Then
            HideControls("Hide Edit Panel")
            LnlClose.Text = "Close"
            cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
            Exit Sub
        End If
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' The link reuses the image-button handler, which does not read its arguments.
    ''' </summary>
    Protected Sub LnlClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub
End Class
