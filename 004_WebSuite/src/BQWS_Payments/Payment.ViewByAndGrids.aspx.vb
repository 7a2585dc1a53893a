' Drives the payment page's "view by" switching and the behaviour of its two grids: the invoices
' to apply a payment to (grdApplyPayments) and the earlier payments (gridPreviousPayments).
' Changing the view-by list or an active-only box refreshes a lookup list into Session
' ("PayClients", "PayProjects", "PayInvoices", "PayReferenceNumbers") through Obj_BL_Payment,
' after first setting its employee filter fields. The grid handlers set currency formats at Init
' and add client-side script per row at ItemDataBound. They also reload data on paging. Selecting
' a previous payment copies its row into the entry form and locks the form, and then
' fp_SetClearSelection ticks the invoice row that payment belongs to.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.BQENUMS
Imports WebSuite.BQWS_Payments
Imports System.Web.UI
Imports System.Web.UI.WebControls.WebControl
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Namespace BQWS_Payments
Partial Public Class Payment
    Inherits System.Web.UI.Page

    Private Sub ddViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles ddViewBy.SelectedIndexChanged
        'change columns displayed
        ViewState("ProjectID") = txtProjectID.Text.Trim
        ' The project ID typed before the switch is saved to ViewState under "ProjectID" just
        ' above, and then both ID boxes are emptied so the new mode starts blank.
        txtProjectID.Text = String.Empty
        txtInv_ClientID.Text = String.Empty
        ' The dropdown index picks the mode, matching the BQWS_ViewBY value each branch loads
        ' with: 0 is Client, 1 is Project, 2 is Invoice and 3 is ReferenceNum.
        If ddViewBy.SelectedIndex = 0 Then
            chkShowActiveClientOnly.Enabled = True
            txtInv_ClientID.Enabled = True
            lstclient.Enabled = True
            txtProjectID.Enabled = True
            If chkShowActiveClientOnly.Checked Then
                Obj_BL_Payment.ShowActiveOnly = True
            Else
                Obj_BL_Payment.ShowActiveOnly = False
            End If

            'A1726-7-add parameters for employee level setting
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            ' Every branch sets EmployeeID (the session user ID, upper-cased) and
            ' SkipEmployeeControl on Obj_BL_Payment before its Get call, so the fetched list
            ' follows the employee-level setting.
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

            ' The client list is kept in Session("PayClients"), where the client lookup reads it
            ' on later requests.
            Session("PayClients") = Obj_BL_Payment.GetClients

            lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"

            If txtInv_ClientID.Text.Trim <> "" Then
                GridPLoad(BQWS_ViewBY.Client)
                GridPreviousPaymentsLoad(BQWS_ViewBY.Client)
            End If
            ' Focus goes to the client box, which this mode enables.
            txtInv_ClientID.Focus()
        ElseIf ddViewBy.SelectedIndex = 1 Then
            ' Project mode disables the client entry and removes the client list's onclick script,
            ' so only the project controls stay active.
            chkShowActiveClientOnly.Enabled = False
            chkShowActiveProjectIDonly.Enabled = True
            txtInv_ClientID.Enabled = False
            lstclient.Enabled = False
            lstclient.Attributes.Remove("onclick")
            If chkShowActiveProjectIDonly.Checked Then
                Obj_BL_Payment.ShowActiveOnly = True
            Else
                Obj_BL_Payment.ShowActiveOnly = False
            End If
            'A1726-7-add parameters for employee level setting
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

            ' PaymentSecurity is a flag string read by position and must hold at least five
            ' characters, or Substring throws. For a value such as "11110", Substring(4, 1) is
            ' "0", so the project list is narrowed to the employee's own projects.
            If DirectCast(Session("PaymentSecurity"), String).Substring(4, 1) = "0" Then  'If has no security to view all projects then gather only those projects the employee works for.
                Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True
                Session("PayProjects") = Obj_BL_Payment.GetProjects
            Else
                Session("PayProjects") = Obj_BL_Payment.GetProjects
            End If

            If txtProjectID.Text.Trim <> "" Then
                GridPLoad(BQWS_ViewBY.Project)
                GridPreviousPaymentsLoad(BQWS_ViewBY.Project)
            End If
            txtProjectID.Enabled = True
            lstproject.Enabled = True
            txtProjectID.Focus()
        ElseIf ddViewBy.SelectedIndex = 2 Then
            ' Invoice mode reuses txtInv_ClientID as the invoice-number box; the project entry is
            ' disabled and the project list loses its onclick script.
            chkShowActiveClientOnly.Enabled = False
            chkShowActiveProjectIDonly.Enabled = False
            txtInv_ClientID.Enabled = True
            lstclient.Enabled = True
            txtProjectID.Enabled = False
            lstproject.Enabled = False
            lstproject.Attributes.Remove("onclick")

            'A1726-7-add parameters for employee level setting
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

            Session("PayInvoices") = Obj_BL_Payment.GetInvoiceNumbers

            ' The shared label is relabelled, because the same text box now takes an invoice
            ' number instead of a client ID.
            lblClient_Inv_ID.Text = "Invoice No.:"
            If txtInv_ClientID.Text.Trim <> "" Then
                GridPLoad(BQWS_ViewBY.Invoice) 'Invoices
            End If
            txtInv_ClientID.Focus()
        ElseIf ddViewBy.SelectedIndex = 3 Then
            ' Reference mode uses the same control layout as invoice mode, but first works out
            ' which reference column the lookup must read.
            chkShowActiveClientOnly.Enabled = False
            chkShowActiveProjectIDonly.Enabled = False
            txtInv_ClientID.Enabled = True
            lstclient.Enabled = True
            txtProjectID.Enabled = False
            lstproject.Enabled = False
            lstproject.Attributes.Remove("onclick")

            'A1726-7-add parameters for employee level setting
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

            'A1721-15-get the reference number field being used and assign to the storage field
            Dim dtReferenceNumbers As DataTable
            Dim lsReferenceField As String
            Dim lcnGlobal As OleDbConnection

            lcnGlobal = Session("cnGlobal")
            ' The setting falls back to "137 Method" when absent. Blank or "137 Method" in any
            ' case maps to "ReferenceNum", and exactly "RF Creditor Reference" (case-sensitive
            ' after trimming) maps to "RFNumber". Any other value is passed through unchanged as
            ' the column name.
            lsReferenceField = gf_GetSettings(lcnGlobal, "GENERAL_ELECTRONIC_INVOICE_CALC_METHOD", "137 Method")
            If lsReferenceField.Trim = "" Or lsReferenceField.Trim.ToUpper = "137 METHOD" Then
                'default is BRAZIL 137
                lsReferenceField = "ReferenceNum"
            ElseIf lsReferenceField.Trim = "RF Creditor Reference" Then
                lsReferenceField = "RFNumber"
            End If

            ' The chosen field is kept in ViewState and read back below to pick the label text.
            ViewState("lsReferenceField") = lsReferenceField

            'A1726_7-storage of the reference field
            Obj_BL_Payment.ReferenceMethod = lsReferenceField

            ' ReferenceMethod is set first, so GetReferenceNumbers is called with the column
            ' chosen above.
            dtReferenceNumbers = Obj_BL_Payment.GetReferenceNumbers  'A1726-7

            Session("PayReferenceNumbers") = dtReferenceNumbers

            lblClient_Inv_ID.Text = "Reference No.:"
            If ViewState("lsReferenceField") & "" <> "" Then
                ' Only "RFNumber" (compared upper-cased) gives "Referral No:"; every other field
                ' keeps "Reference No.:".
                lblClient_Inv_ID.Text = IIf(ViewState("lsReferenceField").ToString.ToUpper = "RFNUMBER", "Referral No:", "Reference No.:")  'A1739-2-change display to Referral No for the RF reference number
            End If

            If txtInv_ClientID.Text.Trim <> "" Then
                GridPLoad(BQWS_ViewBY.ReferenceNum)  ''A1726-7-reference numbers 
            End If
            txtInv_ClientID.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds Session("PayClients") when the active-clients box is toggled, using the same
    ''' ShowActiveOnly and employee settings as the client branch of the view-by handler.
    ''' </summary>
    Private Sub chkShowActiveClientOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowActiveClientOnly.CheckedChanged
        'refresh list of clients
        If chkShowActiveClientOnly.Checked Then
            Obj_BL_Payment.ShowActiveOnly = True
        Else
            Obj_BL_Payment.ShowActiveOnly = False
        End If
        'A1726-7-add parameters for employee level setting
        Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
        Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

        Session("PayClients") = Obj_BL_Payment.GetClients
        lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"
    End Sub

    ''' <summary>
    ''' Rebuilds Session("PayProjects") when the active-projects box is toggled. It applies the same
    ''' fifth-character security check as the view-by handler, then re-runs the client text-change
    ''' handler when client mode already has an ID entered, so the grids follow the new list.
    ''' </summary>
    Private Sub chkShowActiveProjectIDonly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowActiveProjectIDonly.CheckedChanged
        'refresh list of projects
        If chkShowActiveProjectIDonly.Checked Then
            Obj_BL_Payment.ShowActiveOnly = True
        Else
            Obj_BL_Payment.ShowActiveOnly = False
        End If
        'A1726-7-add parameters for employee level setting
        Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
        Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")

        If DirectCast(Session("PaymentSecurity"), String).Substring(4, 1) = "0" Then  'If has no security to view all projects then gather only those projects the employee works for.
            Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True
            Session("PayProjects") = Obj_BL_Payment.GetProjects
        Else
            Session("PayProjects") = Obj_BL_Payment.GetProjects
        End If

        If ddViewBy.SelectedIndex = 0 Then
            If txtInv_ClientID.Text.Trim <> "" Then
                ' Nothing is passed for sender and e, so txtInv_ClientID_TextChanged must not
                ' depend on either argument.
                txtInv_ClientID_TextChanged(Nothing, Nothing)
            End If
        End If
    End Sub

#Region "'APPLY PAYMENTS' Grid FormatColumn"
    ''' <summary>
    ''' Sets currency formats on the amount columns, located by header text; a header that is not
    ''' found is skipped. With Session("DecimalPlacesForAmounts") = 2 the format is "{0:C2}", so
    ''' 1234.5 shows as a currency amount with two decimals in the current culture.
    ''' </summary>
    Private Sub grdApplyPayments_Init(ByVal sender As Object, ByVal e As EventArgs) Handles grdApplyPayments.Init
        Dim dcolFC As BoundColumn
        dcolFC = mdlGProc.GetColumnByHeaderText(grdApplyPayments, "Net Bill")
        If Not dcolFC Is Nothing Then
            dcolFC.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
        End If
        dcolFC = mdlGProc.GetColumnByHeaderText(grdApplyPayments, "Paid")
        If Not dcolFC Is Nothing Then
            dcolFC.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
        End If
        dcolFC = mdlGProc.GetColumnByHeaderText(grdApplyPayments, "Balance")
        If Not dcolFC Is Nothing Then
            dcolFC.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
        End If

        dcolFC = mdlGProc.GetColumnByHeaderText(grdApplyPayments, "Foreign")
        If Not dcolFC Is Nothing Then
            dcolFC.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Only the "View_Details" command is handled; every other command from the grid is ignored.
    ''' </summary>
    Private Sub grdApplyPayments_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles grdApplyPayments.ItemCommand

        If e.CommandName = "View_Details" Then
            fp_GetDetails(e)

        End If

    End Sub

    ''' <summary>
    ''' The grid must be reloaded through RefreshGridP after setting the new page index, because a
    ''' DataGrid only shows the new page once it is bound again.
    ''' </summary>
    Private Sub grdApplyPayments_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles grdApplyPayments.PageIndexChanged
        grdApplyPayments.CurrentPageIndex = e.NewPageIndex
        RefreshGridP()
        'clear the selection
        grdApplyPayments.SelectedIndex = -1
    End Sub

    Private Sub grdApplyPayments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdApplyPayments.ItemDataBound
        ' With On Error Resume Next, a failing statement in a row (a missing control, or a
        ' non-numeric Cells(8) in CDbl) is skipped and the rest of the row is still set up.
        On Error Resume Next
        Dim DetailsType As String
        Select Case e.Item.ItemType
            Case ListItemType.AlternatingItem, ListItemType.Item, ListItemType.EditItem
                'WELLEZA -8851  - if amount is checked uncheck will display confirm message.
                If Not e.Item.FindControl("chkSelInv") Is Nothing Then
                    ' Unticking first asks for confirmation via ShowConfirmation with the row's
                    ' Cells(4) value. Ticking or unticking then always calls CheckApplyPayment
                    ' with the checkbox, the row amount from Cells(8), the page's "txtrem" value,
                    ' the amount box and the details icon IDs, and ShowDetailsIcon runs
                    ' afterwards.
                    CType(e.Item.FindControl("chkSelInv"), CheckBox).Attributes.Add("onclick", "javascript: if(this.checked==false)ShowConfirmation('" & CType(e.Item.FindControl("txtAmntApp"), System.Web.UI.WebControls.TextBox).ClientID & "','" & e.Item.Cells(4).Text & "');CheckApplyPayment('" & CType(e.Item.FindControl("chkSelInv"), CheckBox).ClientID & "','" & CDbl(e.Item.Cells(8).Text) & "', document.getElementById('txtrem').value,'" & CType(e.Item.FindControl("txtAmntApp"), System.Web.UI.WebControls.TextBox).ClientID & "','" & CType(e.Item.FindControl("imgDetails"), System.Web.UI.WebControls.ImageButton).ClientID & "');ShowDetailsIcon();")
                End If

                If Not e.Item.FindControl("imgDetails") Is Nothing Then
                    ' The details icon starts hidden on every row; fp_SetClearSelection shows it
                    ' only for the row of a selected previous payment.
                    CType(e.Item.FindControl("imgDetails"), System.Web.UI.WebControls.ImageButton).Style.Add("visibility", "hidden")
                End If

                If Not e.Item.FindControl("txtAmntApp") Is Nothing Then
                    ' The amount box reports focus, confirms changes against the row's Cells(4)
                    ' value, and recalculates totals on each key release.
                    CType(e.Item.FindControl("txtAmntApp"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")  'A1745-5
                    CType(e.Item.FindControl("txtAmntApp"), System.Web.UI.WebControls.TextBox).Attributes.Add("onchange", "javascript:ShowConfirmation(this,'" & e.Item.Cells(4).Text & "')")
                    CType(e.Item.FindControl("txtAmntApp"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeyup", "javascript:calculate()")
                End If

                ' The second character of PaymentSecurity must be "1" for the journal link to be
                ' wired.
                If DirectCast(Session("PaymentSecurity"), String).Substring(1, 1) = "1" Then  'If viewing journal entries is permitted 

                    'A1706-2-change link used depending on control
                    DetailsType = e.Item.Cells(4).Text & "{}"
                    If Left(DetailsType, 1) = "6" Then  'check that this is a valid link
                        'A1706-2
                        CType(e.Item.FindControl("lstProjJournal"), System.Web.UI.WebControls.LinkButton).Attributes.Remove("href")
                        CType(e.Item.FindControl("lstProjJournal"), System.Web.UI.WebControls.LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & e.Item.Cells(3).Text & "&jLinkID=" & DetailsType & "&JType=3','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();")
                    End If

                End If   'end of if for permission on viewing the journal entry
        End Select
    End Sub
    ''' <summary>
    ''' The invoice layout is applied on every render; on the first, non-postback request
    ''' cmdRefresh_Click also runs once to fill the page.
    ''' </summary>
    Private Sub grdApplyPayments_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles grdApplyPayments.PreRender
        InitializeLayoutGridInvoices()
        If Not Page.IsPostBack Then
            cmdRefresh_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same session-driven currency format to the previous-payments "Amount" and
    ''' "Applied" columns, skipping any header that is not found.
    ''' </summary>
    Private Sub gridPreviousPayments_Init(ByVal sender As Object, ByVal e As EventArgs) Handles gridPreviousPayments.Init
        Dim dcolFC As BoundColumn
        dcolFC = mdlGProc.GetColumnByHeaderText(gridPreviousPayments, "Amount")
        If Not dcolFC Is Nothing Then
            dcolFC.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
        End If
        dcolFC = mdlGProc.GetColumnByHeaderText(gridPreviousPayments, "Applied")
        If Not dcolFC Is Nothing Then
            dcolFC.DataFormatString = "{0:C" & Session("DecimalPlacesForAmounts") & "}"
        End If
    End Sub

    ''' <summary>
    ''' Cells(12) holding "1" marks a commented transaction, and that row is drawn in gray.
    ''' </summary>
    Protected Sub gridPreviousPayments_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridPreviousPayments.ItemDataBound
        ' Change cell color if transaction is commented.
        If e.Item.Cells(12).Text = "1" Then e.Item.ForeColor = Drawing.Color.Gray
    End Sub

    ''' <summary>
    ''' The payment grid's layout is set on each DataBinding, before rows are created.
    ''' </summary>
    Private Sub gridPreviousPayments_DataBinding(ByVal sender As Object, ByVal e As EventArgs) Handles gridPreviousPayments.DataBinding
        InitializeLayoutGridPayment()
    End Sub

    Private Sub gridPreviousPayments_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridPreviousPayments.PageIndexChanged

        gridPreviousPayments.CurrentPageIndex = e.NewPageIndex
        ' Picks the load mode for the new page. Client mode with a project ID, project mode, and
        ' invoice or reference mode with a project ID all load by Project. Otherwise client mode
        ' loads by Client, invoice mode by Invoice and reference mode by ReferenceNum.
        If Me.ddViewBy.SelectedIndex = 0 And txtProjectID.Text.Trim = "" Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Client)
        ElseIf Me.ddViewBy.SelectedIndex = 0 And txtProjectID.Text.Trim <> "" Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Project)
        ElseIf Me.ddViewBy.SelectedIndex = 1 Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Project)
        ElseIf Me.ddViewBy.SelectedIndex = 2 And txtProjectID.Text <> "" Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Project)
        ElseIf Me.ddViewBy.SelectedIndex = 2 And txtProjectID.Text = "" Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Invoice)
        ElseIf Me.ddViewBy.SelectedIndex = 3 And txtProjectID.Text <> "" Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.Project)
        ElseIf Me.ddViewBy.SelectedIndex = 3 And txtProjectID.Text = "" Then
            GridPreviousPaymentsLoad(BQWS_ViewBY.ReferenceNum)
        End If
        'clear the selection
        gridPreviousPayments.SelectedIndex = -1

        ' The previous-payments panel is shown again after paging, since selecting a payment hides
        ' it.
        DivPrevPaymnt.Style("visibility") = "visible"
        DivPrevPaymnt.Style("display") = "block"

    End Sub

    ''' <summary>
    ''' Loads the chosen earlier payment into the entry form as read-only. Cells 7, 2, 4, 8, 10, 6
    ''' and 9 hold ID, display text, date, reference, memo, amount and method; Cells(1) drives the
    ''' retainer box and the invoice match.
    ''' </summary>
    Private Sub gridPreviousPayments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridPreviousPayments.SelectedIndexChanged
        Dim dblRet As Double
        Dim PaymentMethod As Object

        If txtInv_ClientID.Text.Trim = "" Then
            ' Without an ID the selection is refused: an alert naming the current view-by value is
            ' shown, focus moves to whichever ID box is enabled, and the selection is cleared.
            Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> alert('Please! mention " & ddViewBy.SelectedValue & " ID first \nbefore selecting any previous payment.'); </script>")
            If txtInv_ClientID.Enabled Then
                txtInv_ClientID.Focus()
            Else
                txtProjectID.Focus()
            End If
            gridPreviousPayments.SelectedIndex = -1
            Exit Sub
        End If
        obj_PreviousPayment = True
        ' The payment ID is stored both on Obj_DL_Payment and in Session("PrevPayID"), so later
        ' requests can still find which payment was picked.
        Obj_DL_Payment.PreviousPayId = gridPreviousPayments.SelectedItem.Cells(7).Text
        Session("PrevPayID") = gridPreviousPayments.SelectedItem.Cells(7).Text
        txtPreviousPayment.Text = gridPreviousPayments.SelectedItem.Cells(2).Text 'Date
        Payment_DateControl.PDate = CDate(gridPreviousPayments.SelectedItem.Cells(4).Text) 'Date
        ' An empty bound cell renders as "&nbsp;". Skipping it keeps that entity out of the box,
        ' and the box is emptied instead.
        If gridPreviousPayments.SelectedItem.Cells(8).Text <> "&nbsp;" Then
            txtReference.Text = gridPreviousPayments.SelectedItem.Cells(8).Text 'REference
        Else
            txtReference.Text = String.Empty
        End If
        If gridPreviousPayments.SelectedItem.Cells(10).Text <> "&nbsp;" Then
            txtMemo.Text = gridPreviousPayments.SelectedItem.Cells(10).Text 'Memo
        Else
            txtMemo.Text = String.Empty
        End If
        If gridPreviousPayments.SelectedItem.Cells(6).Text <> "&nbsp;" Then
            txtAmount.Text = gridPreviousPayments.SelectedItem.Cells(6).Text 'Amount
        Else
            txtAmount.Text = String.Empty
        End If
        PaymentMethod = gridPreviousPayments.SelectedItem.Cells(9).Text 'Payment Method - Previous Payment
        ' Method "A" selects index 9. Any other value must be numeric and maps to its value minus
        ' one, so "3" selects index 2.
        If PaymentMethod = "A" Then
            ddPayMethod.SelectedIndex = 9 'PaymentMethod
        Else
            ddPayMethod.SelectedIndex = CInt(PaymentMethod) - 1 'PaymentMethod
        End If
        ' The retainer lookup always runs with ViewBy set to Client; ClientID and ProjectID are
        ' assigned only when their boxes are not empty.
        Obj_DL_Payment.ViewBy = BQWS_ViewBY.Client
        If txtInv_ClientID.Text <> String.Empty Then
            Obj_DL_Payment.ClientID = txtInv_ClientID.Text.Trim
        End If
        If txtProjectID.Text <> String.Empty Then
            Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim
        End If

        dblRet = Obj_DL_Payment.GetRetainerPaymentApplied()

        ' The retainer amount already applied is put into lblJsRtn's text.
        lblJsRtn.Text = dblRet

        ' The third character of PaymentSecurity being "0" disables every delete and
        ' delete-and-reenter control; any other value enables them.
        If DirectCast(Session("PaymentSecurity"), String).Substring(2, 1) = "0" Then  'If no Edit / Add Security 
            lnkDelete.Enabled = False
            btnDelete.Enabled = False
            lnkDeleteAndReenter.Enabled = False
            cmdDeleteAndReenter.Enabled = False
        Else
            lnkDelete.Enabled = True
            btnDelete.Enabled = True
            lnkDeleteAndReenter.Enabled = True
            cmdDeleteAndReenter.Enabled = True
        End If

        ' A payment dated on or before Session("gs_ClosingDate") gets onclick scripts that show an
        ' alert and return false, which stops the postback. The wording follows whether lnkDelete
        ' reads "Void". Later payments call DeletePayment with false for void and true for delete.
        If CDate(gridPreviousPayments.SelectedItem.Cells(4).Text) <= Session("gs_ClosingDate") Then

            btnDelete.Attributes.Remove("onclick")
            lnkDelete.Attributes.Remove("onclick")
            If lnkDelete.Text = "Void" Then
                btnDelete.Attributes.Add("onclick", "javascript:alert('Payments with date prior to the closing date cannot be made Void.');return false;")
                lnkDelete.Attributes.Add("onclick", "javascript:alert('Payments with date prior to the closing date cannot be made Void.');return false;")
            Else
                btnDelete.Attributes.Add("onclick", "javascript:alert('Payments with date prior to the closing date cannot be deleted.');return false;")
                lnkDelete.Attributes.Add("onclick", "javascript:alert('Payments with date prior to the closing date cannot be deleted.');return false;")
            End If

        Else
            If lnkDelete.Text = "Void" Then
                btnDelete.Attributes.Add("onclick", "javascript:return DeletePayment(false)")
                lnkDelete.Attributes.Add("onclick", "javascript:return DeletePayment(false)")
            Else
                btnDelete.Attributes.Add("onclick", "javascript:return DeletePayment(true)")
                lnkDelete.Attributes.Add("onclick", "javascript:return DeletePayment(true)")
            End If
        End If

        ' The retainer box is ticked only when the trimmed Cells(1) value is "0".
        chkApplyRet.Checked = IIf(gridPreviousPayments.SelectedItem.Cells(1).Text.Trim = "0", True, False)
        ' The form is locked while a previous payment is shown: entry fields, New, Save and
        ' auto-apply are disabled, and only Cancel stays enabled.
        chkApplyRet.Enabled = False
        txtMemo.Enabled = False
        lstbxmemo.Enabled = False
        txtAmount.Enabled = False
        ddPayMethod.Enabled = False
        txtReference.Enabled = False
        lstbxReference.Enabled = False
        btnNew.Enabled = False
        lnkNew.Enabled = False
        btnSave.Enabled = False
        lnkSave.Enabled = False
        btnCancel.Enabled = True
        lnkCancel.Enabled = True
        chkAutoApply.Checked = False
        chkAutoApply.Enabled = False
        DivPrevPaymnt.Style("visibility") = "hidden"
        DivPrevPaymnt.Style("display") = "none"
        'clear any previous report types generated
        lstReporttypes.Items.Clear()
        lstReporttypes.Visible = False
        ' False marks the invoice row that belongs to the selected payment instead of clearing all
        ' rows.
        fp_SetClearSelection(False)
    End Sub

    ''' <summary>
    ''' With pClear True, every invoice row is reset: icon hidden, box unticked and enabled. With
    ''' False, the rows whose Cells(4) equals the selected previous payment's Cells(1) are ticked
    ''' and show their icon, and all boxes are disabled. False needs a selected previous payment,
    ''' because SelectedItem is read on each row.
    ''' </summary>
    Private Sub fp_SetClearSelection(ByVal pClear As Boolean)
        Dim i As Integer
        If pClear = True Then
            For i = 0 To grdApplyPayments.Items.Count - 1
                CType(grdApplyPayments.Items(i).FindControl("imgDetails"), System.Web.UI.WebControls.ImageButton).Style.Add("visibility", "hidden")
                CType(grdApplyPayments.Items(i).FindControl("chkSelInv"), CheckBox).Checked = False
                CType(grdApplyPayments.Items(i).FindControl("chkSelInv"), CheckBox).Enabled = True
            Next
        Else
            For i = 0 To grdApplyPayments.Items.Count - 1
                If gridPreviousPayments.SelectedItem.Cells(1).Text = grdApplyPayments.Items(i).Cells(4).Text Then
                    CType(grdApplyPayments.Items(i).FindControl("imgDetails"), System.Web.UI.WebControls.ImageButton).Style.Add("visibility", "visible")
                    CType(grdApplyPayments.Items(i).FindControl("chkSelInv"), CheckBox).Checked = True
                Else
                    CType(grdApplyPayments.Items(i).FindControl("imgDetails"), System.Web.UI.WebControls.ImageButton).Style.Add("visibility", "hidden")
                    CType(grdApplyPayments.Items(i).FindControl("chkSelInv"), CheckBox).Checked = False
                End If
                CType(grdApplyPayments.Items(i).FindControl("chkSelInv"), CheckBox).Enabled = False
            Next
        End If
    End Sub



End Class
End Namespace
