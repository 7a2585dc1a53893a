' Drives the purchase-order edit page: selecting a detail row loads that line into the line-item
' editor and prepares a delete prompt, and the update handlers write the order header and, in
' detail edit mode, the selected line back to the database. Header rows are found by looking up
' POID from the PO number, and detail rows by the GUID in the second cell of the selected grid
' row. Each command shown runs on the connection held in Session("cnGlobal"). The selection
' handler sets Session("PODETAILMODE") to "EDIT", which fp_Update checks before touching
' PurchaseOrderDetail. SQL text varies with Session("gs_DataProvider"): JET gets #date# and {guid
' {...}} literals, other providers get quoted strings.
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web.UI
Partial Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs when a detail row is clicked: it reloads the row into the editor, switches to detail
    ''' edit mode, and fills lblTextDesc with the confirmation text that the delete alert panel
    ''' shows.
    ''' </summary>
    Protected Sub GridPODetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPODetail.SelectedIndexChanged
        Dim i As OleDbCommand
        Dim Icount As Integer
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        ChkIsActive.Enabled = True
        fp_ProcessSessionVariables()
        Session("PODETAILMODE") = "EDIT"
        FP_SET_DETAILSPANEL()
        ' Edits are restricted only when editing approved orders is disallowed and the stored
        ' approval status is "2"; any other combination allows them.
        If Session("giPurchaseOrder_AllowEditApprovedPO") = False And ViewState("ApprovalStatus") = "2" Then
            fp_AllowApprovedEdit(False)
        Else
            fp_AllowApprovedEdit(True)
        End If

        Try
            If GridPODetail.Items.Count > 0 And GridPODetail.Visible = True Then
                ' A row with received items gets a stronger warning, and the method then returns
                ' early, so fp_GetLinkFilesCount is skipped and the Delete lockdown is done by
                ' fp_AttachMsgOnDelete instead.
                If GridPODetail.SelectedIndex <> -1 AndAlso fp_chkIfItemsReceived(GridPODetail.SelectedItem.Cells(1).Text) > 0 Then

                    If Session("PurchaseOrder_CustomLabel") & "" <> "" Then
                        msg = "The " & Session("PurchaseOrder_CustomLabel") & " you are trying to delete "
                    Else
                        msg = "The Purchase Order you are trying to delete "
                    End If

                    msg &= "has items received against it. Are you sure "
                    msg += "you want to delete this " & Session("PurchaseOrder_CustomLabel") & " and "
                    msg &= "the history of items received against it?"
                    fp_AttachMsgOnDelete()
                    If ViewState("action") = "Select" Then
                        HideControls("Hide Grid")
                        LnlClose.Text = "Return"
                        cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"
                    End If
                    Exit Sub
                ElseIf GridPODetail.SelectedIndex <> -1 Then
                    ' The PO number comes from the list box when the link reads "Create New PO"
                    ' and from the typed box otherwise; single quotes are doubled for the SQL
                    ' literal.
                    Dim SqlPOID As String = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text), "'", "''") & "'", Session("cnGlobal"))
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        i = New OleDbCommand("Select COUNT(*) FROM PurchaseorderDetail where POID={guid {" & SqlPOID & "}};", Session("cnGlobal"))
                    Else
                        i = New OleDbCommand("Select COUNT(*) FROM PurchaseorderDetail where POID='{" & SqlPOID & "}';", Session("cnGlobal"))
                    End If

                    ' If counting fails the handler returns at once, leaving lblTextDesc unchanged
                    ' and skipping the Delete and Select handling below.
                    Try
                        If Not IsDBNull(i.ExecuteScalar) Then Icount = i.ExecuteScalar
                    Catch
                        Exit Sub
                    Finally
                        i.Dispose()
                    End Try
                    ' With one detail line the prompt names the order itself; a count of 3, for
                    ' example, gives the per-item prompt.
                    If Icount = 1 Then
                        lblTextDesc.Text = "Are you sure to delete this " & Session("PurchaseOrder_CustomLabel") & "?"
                    Else
                        lblTextDesc.Text = "Are you sure you want to delete this Item?"
                    End If

                End If
            End If

        Catch ex As Exception
        End Try
        ' Errors in the checks above are swallowed, so this still runs; in Delete mode every
        ' editing control is disabled, leaving only the alert panel to answer.
        If ViewState("action") = "Delete" Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            PanelAlert.Visible = True
            PanelEditPOdetail.Enabled = False
            pnlSchedule.Enabled = False
            GridPODetail.Enabled = False
            CommandPanel.Enabled = False
        End If
        ' In Select mode the grid is hidden and Close becomes a Return button with an undo icon.
        If ViewState("action") = "Select" Then
            HideControls("Hide Grid")
            LnlClose.Text = "Return"
            cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"
        End If
        fp_GetLinkFilesCount()

    End Sub

    ''' <summary>
    ''' Copies the page-level msg into the alert label; the lockdown runs in Delete mode or when the
    ''' caller passes True, so a caller can force it regardless of ViewState("action").
    ''' </summary>
    Private Sub fp_AttachMsgOnDelete(Optional ByVal pDletePO As Boolean = False)
        lblTextDesc.Text = msg
        If ViewState("action") = "Delete" Or pDletePO = True Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            PanelAlert.Visible = True
            PanelEditPOdetail.Enabled = False
            pnlSchedule.Enabled = False
            GridPODetail.Enabled = False
            CommandPanel.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Resets the line-item editor and applies the update and delete permissions from session, then
    ''' reads the PurchaseOrderDetail row keyed by the selected grid row and copies its fields into
    ''' the editor.
    ''' </summary>
    Public Sub fp_ProcessSessionVariables()
        txtItemIDajxForPoDet.Text = ""
        chkdServiceOrExp.Checked = False
        TxtDescription.Text = ""
        txtItemIDajxForPoDet.Text = ""
        txtUnits.Text = ""
        txtrate.Text = ""
        TxtLineItemMemo.Text = ""
        cmdSave.Enabled = False
        LnkSave.Enabled = False
        cmdUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
        lnkUpdate.Enabled = Session("giPurchaseOrder_AllowUpdate")
        cmdDelete.Enabled = Session("giPurchaseOrder_AllowDelete")
        lnkDelete.Enabled = Session("giPurchaseOrder_AllowDelete")
        TxtPONOAjx.Enabled = False

        Dim cmdPODetail As OleDbCommand = Nothing
        Dim drPODetail As OleDbDataReader = Nothing
        Dim sSQL As String = String.Empty
        Dim data1 As String = String.Empty
        Dim mesg1 As String = String.Empty
        Dim data As String = String.Empty

        Try
            ' ff_GuidText throws unless the cell text parses as a GUID, and a missing selection
            ' throws too; either lands in the Catch, which returns with the editor left cleared.
            sSQL = "SELECT * FROM PurchaseOrderDetail WHERE PODetailID = '" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text.Trim()) & "';"
            cmdPODetail = New OleDbCommand(sSQL, Session("cnGlobal"))

            drPODetail = cmdPODetail.ExecuteReader()

            ' If no row matches, the fields stay blank and ClientMode22 is not set; if several
            ' match, the last one read wins.
            While drPODetail.Read()
                Session("ClientMode22") = "Edit"
                txtItemIDajxForPoDet.Text = drPODetail("ItemID")
                chkdServiceOrExp.Checked = drPODetail("ItemType")
                TxtDescription.Text = drPODetail("Description")
                txtProjectIDajxForPoDet.Text = drPODetail("ProjectID")
                txtUnits.Text = FormatNumber(drPODetail("Units"), gs_DecimalPlacesForUnits)
                txtrate.Text = FormatCurrency(drPODetail("Rate"), gs_DecimalPlacesForRates)
                ' Amount is recomputed from units and rate rather than read from the row, e.g. 4
                ' units at a rate of 2.5 give 10, and is formatted as currency two lines below.
                txtAmount.Text = CDbl(txtUnits.Text) * CDbl(txtrate.Text)
                ' Appending "" keeps the memo text non-null when the conversion returns Nothing.
                TxtLineItemMemo.Text = CRTF2Text(drPODetail("PODMemo")) & ""
                txtAmount.Text = FormatCurrency(txtAmount.Text, gs_DecimalPlacesForAmounts)
            End While
            drPODetail.Close()
            drPODetail = Nothing

        Catch ex As Exception
            Exit Sub
        Finally
            ' Closes the reader when an exception skipped the close above.
            If Not (drPODetail Is Nothing) Then
                drPODetail.Close()
                drPODetail = Nothing
            End If
            cmdPODetail = Nothing
            sSQL = Nothing
            data1 = Nothing
            mesg1 = Nothing
            data = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Switches the page to new-order entry: the typed PO number box replaces the list box, cloning
    ''' is disabled, and Session("OprsnMode") records the new mode.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        CmdClone.Enabled = False
        LnkClone.Enabled = False
        TxtPONOAjx.Enabled = True
        TxtPONOAjx.Visible = True
        TxtBxAjxListPON.Visible = False
        fp_NewMode()
        ' Cancel is disabled after fp_NewMode, so this setting is the one that stands.
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        Session("OprsnMode") = "new"
    End Sub
    Protected Sub LnkNewRecord_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkNewRecord.Click
        ' cmdNew_Click does not use its event arguments, so Nothing is passed for both.
        cmdNew_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_Update()
    End Sub
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_Update()
    End Sub

    ''' <summary>
    ''' Validates the form, then writes the PurchaseOrder header and, when a detail line is in edit
    ''' mode, the selected PurchaseOrderDetail row, logs the change and rebinds the grid. The outer
    ''' Catch swallows any exception, so a failed save shows no message and skips the rebind.
    ''' </summary>
    Private Sub fp_Update()
        Dim strSql As String = String.Empty
        Dim splitmsg As String = String.Empty
        Dim pCmd As OleDbCommand = Nothing

        Try
            ' A PO date on or before the closing date is refused with a browser alert before
            ' anything is written.
            If Session("ls_PODate") <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                Exit Sub
            End If

            If Trim(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text)) = "" Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript> alert('PONumber cannot be left blank.'); </script>")
                If TxtBxAjxListPON.Visible = True Then
                    TxtBxAjxListPON.Focus()
                Else
                    TxtPONOAjx.Focus()
                End If
                Exit Sub
            ElseIf cmbShipTo.SelectedIndex = 3 Then  'Custom
                If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, "Skip It", txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) Then Exit Sub
            Else
                If Not ff_RequiredFieldsExists(TxtAjxVendor.Text, txtShipToAjx.Text, txtProjectIDajxForPoDet.Text, txtItemIDajxForPoDet.Text) Then Exit Sub
            End If

            ' OleDb binds ? placeholders by position, so each AddWithValue below must follow the
            ' order its ? appears in strSql.
            pCmd = New OleDbCommand()
            pCmd.Connection = Session("cnGlobal")
            strSql = "UPDATE PurchaseOrder SET "

            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSql &= "PODate = #" & MakeUSDATE(ff_PODate()) & "#, "
                ' LastUpdated is stored as UTC.
                strSql &= "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
            Else
                strSql &= "PODate = '" & MakeUSDATE(ff_PODate()) & "',"
                strSql &= "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            End If

            ' The ship-to index picks the column: 0 ClientID, 1 CliConID, 2 ProjectID; Custom
            ' leaves all three untouched and relies on ShipToAddress.
            If cmbShipTo.SelectedIndex = 0 Then
                strSql &= "ClientID = ?, "
                pCmd.Parameters.AddWithValue("?", txtShipToAjx.Text)
            ElseIf cmbShipTo.SelectedIndex = 1 Then
                strSql &= "CliConID = ?, "
                pCmd.Parameters.AddWithValue("?", txtShipToAjx.Text.Trim)
            ElseIf cmbShipTo.SelectedIndex = 2 Then
                strSql &= "ProjectID = ?, "
                pCmd.Parameters.AddWithValue("?", txtShipToAjx.Text)
            ElseIf cmbShipTo.SelectedIndex = 3 Then
                'don't update ShipTo field
            End If
            ' The index itself is saved as ShipToType, matching the mapping in
            ' fp_GetShipToAdressTOField.
            strSql &= "ShipToType = '" & cmbShipTo.SelectedIndex & "', "
            strSql &= "ShipToAddress = ?, "
            pCmd.Parameters.AddWithValue("?", txtShipAddress.Text)

            strSql &= "POMemo = ?, "
            pCmd.Parameters.AddWithValue("?", TxtMemmo.Text)
            ' IsInActive is 0 when the box is checked and -1 when not; with the posted hidden
            ' value 0 it is always written, with 1 only the unchecked case is written.
            If CDbl(Request.Form("HiddenInActivePO")) = 1 And ChkIsActive.Checked = False Then
                strSql += "IsInActive = '" & IIf(ChkIsActive.Checked = True, 0, -1) & "' "
            ElseIf CDbl(Request.Form("HiddenInActivePO")) = 0 Then
                strSql += "IsInActive = '" & IIf(ChkIsActive.Checked = True, 0, -1) & "' "
            End If

            ' TermID is added only when a term is chosen; SQL providers get a quoted braced GUID,
            ' others a bare braced one.
            If UCase(Session("gs_DataProvider")) = "SQL" And cmbPaymenterm.SelectedValue.ToString <> "" Then
                strSql &= ", TermID = '{" & ff_GuidText(cmbPaymenterm.SelectedValue.ToString) & "}'"
            ElseIf cmbPaymenterm.SelectedValue.ToString <> "" Then
                strSql &= ", TermID = {" & ff_GuidText(cmbPaymenterm.SelectedValue.ToString) & "}"
            End If

            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSql += " WHERE POID={guid {" & gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text), "'", "''") & "'", Session("cnGlobal")) & "}};"
            Else
                strSql += " WHERE POID='{" & gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & Replace(IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text), "'", "''") & "'", Session("cnGlobal")) & "}';"
            End If

            pCmd.CommandText = strSql
            pCmd.ExecuteNonQuery()

            ' The session copy of the PO date is refreshed so the next closing-date check uses the
            ' saved value.
            Session("ls_PODate") = ff_PODate()

            ' Set by the row-selection handler; without it only the header is updated.
            If Session("PODETAILMODE") = "EDIT" Then
                pCmd = New OleDbCommand()
                pCmd.Connection = Session("cnGlobal")
                strSql = "UPDATE PurchaseOrderDetail SET "
                strSql &= "ProjectID = ?, "
                pCmd.Parameters.AddWithValue("?", txtProjectIDajxForPoDet.Text)
                strSql &= "ItemID = ?, "
                pCmd.Parameters.AddWithValue("?", txtItemIDajxForPoDet.Text)
                strSql += "ItemType = '" & IIf(chkdServiceOrExp.Checked = True, 1, 0) & "', "
                strSql &= "Description = ?, "
                pCmd.Parameters.AddWithValue("?", TxtDescription.Text)
                strSql &= "ClientID = ?, "
                ' ClientID is taken from the chosen project's row; appending "" turns a missing
                ' result into an empty string.
                pCmd.Parameters.AddWithValue("?", gf_ExecuteQueryScalar("select clientid from Project where projectid='" & Replace(txtProjectIDajxForPoDet.Text, "'", "''") & "'", Session("cnGlobal")) & "")
                ' Units and Rate go in as literals, not parameters, so they do not shift the
                ' positional ? order; ff_SqlNumber keeps them culture-invariant.
                strSql &= "Units = " & ff_SqlNumber(gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text))) & ", "
                strSql &= "Rate = " & ff_SqlNumber(gf_ConvertNumToUSDecimal(gf_CleanString(txtrate.Text))) & ", "
                strSql &= "PODMemo = ? "
                pCmd.Parameters.AddWithValue("?", TxtLineItemMemo.Text)
                ' The rate box is rewritten as a plain decimal after the statement text is built.
                txtrate.Text = CDec(txtrate.Text)

                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    strSql &= ",LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
                Else
                    strSql &= ",LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' "
                End If

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSql += " WHERE PODetailID={guid {" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}};"
                Else
                    strSql += " WHERE PODetailID='{" & ff_GuidText(GridPODetail.SelectedItem.Cells(1).Text) & "}';"
                End If
                pCmd.CommandText = strSql
                pCmd.ExecuteNonQuery()
                ' Records the ship-to keyword for the saved index.
                fp_GetShipToAdressTOField()
            End If

            ' Logging failures are ignored so they cannot stop the grid refresh below.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Purchase Order", "Modify", IIf(LnkBtnViewPO.Text = "Create New PO", TxtBxAjxListPON.Text, TxtPONOAjx.Text))
            Catch ex As Exception
            End Try

            fp_BindGrid(0)
            Session("POIDGD") = ""

            ' Success is shown in the browser status bar, not as an alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_PurchaseOrder), "Alert Message", "<script language=Javascript>window.status='Data Updated Successfully';</script>")

        Catch ex As Exception
        Finally
            strSql = Nothing
            splitmsg = Nothing
            pCmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Gate for GUID text spliced into SQL: throws ArgumentException unless Guid.TryParse accepts
    ''' the value, and otherwise returns the input string unchanged rather than a reformatted GUID.
    ''' </summary>
    Private Shared Function ff_GuidText(ByVal value As String) As String
        Dim parsed As Guid
        If Not Guid.TryParse(value, parsed) Then Throw New ArgumentException("Invalid identifier.")
        Return value
    End Function

    ''' <summary>
    ''' Renders a number with the invariant culture so the SQL uses a period as decimal separator,
    ''' e.g. 1234.5 becomes "1234.5" even where the server culture would write "1234,5"; non-numeric
    ''' text throws.
    ''' </summary>
    Private Shared Function ff_SqlNumber(ByVal value As Object) As String
        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Maps the ship-to index to a keyword kept in ViewState; indexes outside 0 to 3, such as -1
    ''' with nothing selected, give an empty string.
    ''' </summary>
    Private Sub fp_GetShipToAdressTOField()
        Select Case cmbShipTo.SelectedIndex
            Case 0
                ViewState("ShipToAdressTO") = "CLIENT"
            Case 1
                ViewState("ShipToAdressTO") = "CLICONTACT"
            Case 2
                ViewState("ShipToAdressTO") = "PROJECT"
            Case 3
                ViewState("ShipToAdressTO") = "CUSTOM"
            Case Else
                ViewState("ShipToAdressTO") = ""
        End Select
    End Sub
    ''' <summary>
    ''' Selects and loads the first grid row; the index must be set before
    ''' fp_ProcessSessionVariables reads SelectedItem, and the mode is then set to EDIT as the
    ''' selection handler does.
    ''' </summary>
    Public Sub fp_GetFirstRowOfGridPOdetail()
        GridPODetail.SelectedIndex = 0
        fp_ProcessSessionVariables()
        Session("PODETAILMODE") = "EDIT"
    End Sub

End Class
