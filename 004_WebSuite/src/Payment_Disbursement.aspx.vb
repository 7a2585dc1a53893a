' Runs a pop-up page that splits one payment or credit memo across the service and expense lines
' of a single invoice, opened from Payment.aspx or CreditMemo.aspx. On first load it reads the
' invoice and project from the query string and the available amount from the calling page, then
' binds a DataGrid to the caller's detail table filtered to that invoice. Grid binding sums the
' page's amounts into ViewState totals, so those totals must be reset before every bind. Saving
' copies the edited grid values back into the caller's table, writes the table as JSON into the
' opener's hidden field "hdnjson", and closes the window.
Imports System.Data.OleDb
Imports System.Web.Script.Serialization
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports Microsoft.Win32
Imports WebSuite.BQWS_Payments

Public Class PaymentDisbursement
    Inherits System.Web.UI.Page

    Dim fb_AmountChnaged As Boolean = False
    ''' <summary>
    ''' Holds the JSON that a startup script writes into the opener's "hdnjson" field.
    ''' </summary>
    Dim gs_JsonString As String = ""
    Dim objJS = New JavaScriptSerializer
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A request whose session is not tagged with the current session id gets only the time-out
        ' message, and Response.End stops all further processing.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)

        ' PreviousPage is only set when the calling page hands off to this one, so the setup below
        ' runs once and not on this page's own postbacks.
        If PreviousPage IsNot Nothing Then
            gp_FillNumofGridRowsDropdown(ddRows)

            fp_GetAmountAvailability()
            ' Restores this user's saved row-count choice, passing the current index as the
            ' fallback.
            ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PAYMENT_DISBURSEMENT", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
            fp_AddAttributes()
            ' Totals are zeroed before the first bind because ItemDataBound adds to them.
            fp_ResetViewstates()
            fp_EnableDisableControls()
            fp_BindGrid(ViewState("fs_ProjectID"), ViewState("fs_InvNo"))

        End If
    End Sub

    Private Sub fp_GetAmountAvailability()

        ' A missing query key compares equal to "" in Visual Basic, so an absent id becomes ""
        ' rather than failing on Trim.
        ViewState("fs_ProjectID") = If(Request.QueryString("pProjectId") = "", "", Request.QueryString("pProjectId").Trim())
        ViewState("fs_InvNo") = If(Request.QueryString("pInvNum") = "", "", Request.QueryString("pInvNum").Trim())

        lblIvoiceNoDisplay.Text = System.Web.HttpUtility.HtmlEncode(CStr(ViewState("fs_InvNo")))

        lblAmountAppliedDisplay.Text = (CType(PreviousPage.FindControl("hdnAmountAvailable"), HiddenField).Value)
        lblUnusedPaymentDisplay.Text = FormatCurrency(lblAmountAppliedDisplay.Text, 2)
        lblTotalUnPaidServicesDisplay.Text = FormatCurrency(CDec(Session("ServiceBalance")), 2)
        lblTotalUnPaidExpensesDisplay.Text = FormatCurrency(CDec(Session("ExpenseBalance")), 2)

        ' Stays 0 when the combined balance is 0 or less, so the whole amount then goes to
        ' services.
        Dim mtotUnPaidServiceRate As Double
        If CDec(Session("ServiceBalance")) + CDec(Session("ExpenseBalance")) > 0 Then
            mtotUnPaidServiceRate = CDec(Session("ExpenseBalance")) / (CDec(Session("ServiceBalance")) + CDec(Session("ExpenseBalance")))
        End If

        ' Expenses get a share in proportion to their balance; for example, a service balance of
        ' 300, an expense balance of 100 and an amount of 200 give a rate of 0.25, so 50 goes to
        ' expenses.
        txtApplyToExpenses.Text = FormatCurrency(CDec(lblAmountAppliedDisplay.Text) * (mtotUnPaidServiceRate), 2)
        ' Services take the rest after the expense share is rounded, so the two boxes always add
        ' up to the full amount (200 - 50 = 150 in the example).
        txtApplyToServices.Text = FormatCurrency(CDec(lblAmountAppliedDisplay.Text) - CDec(txtApplyToExpenses.Text), 2)


    End Sub

    Private Sub fp_EnableDisableControls()
        ' A referrer containing "Payment.aspx" selects the payment table and any other referrer
        ' selects the credit memo table; Save stays disabled unless that table has rows.
        If ((IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)) IsNot Nothing) AndAlso ((IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)).Rows.Count > 0) Then
            btnSave.Enabled = True
            lnkSave.Enabled = True
        Else
            btnSave.Enabled = False
            lnkSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' isPreviousPage is True only for the first bind, which records the caller; paging and
    ''' row-count changes pass False so the stored caller is kept.
    ''' </summary>
    Private Sub fp_BindGrid(Optional pProjectID As String = "", Optional pInvNo As String = "", Optional isPreviousPage As Boolean = True)

        '---called once
        If isPreviousPage = True Then
            ViewState("UrlReferrer") = Request.UrlReferrer.ToString
        End If

        '----to ensure when user comes from previous grid to row selection
        If Request.UrlReferrer.ToString.Contains("PaymentDisbursement.aspx") Then
            If (IIf(ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)) IsNot Nothing AndAlso (IIf(ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)).Rows.Count > 0 Then
                ' No new filter is set here; the invoice and project filter applied on the first
                ' bind is expected to still be on the table's DefaultView, which is what the grid
                ' shows.
                gridDetails.DataSource = IIf(ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)
            Else
                gridDetails.DataSource = CType(Session("PreviousPayment"), DataTable)
            End If
        Else
            If (IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)) IsNot Nothing AndAlso (IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)).Rows.Count > 0 Then
                ' Single quotes are doubled so that an invoice or project id containing a quote
                ' stays a valid RowFilter literal.
                IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).DefaultView.RowFilter = "[Inv #] = '" & pInvNo.Trim.Replace("'", "''") & "' AND [ProjectID] = '" & pProjectID.Trim.Replace("'", "''") & "'"
                gridDetails.DataSource = IIf(Request.UrlReferrer.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)
            Else
                ' With no detail rows, the grid shows the earlier payment held in session, and
                ' that data is also sent to the opener as JSON.
                gridDetails.DataSource = CType(Session("PreviousPayment"), DataTable)
                If CType(Session("PreviousPayment"), DataTable) IsNot Nothing Then
                    gs_JsonString = objJS.Serialize(JSONHelper.DataTableToJson(CType(Session("PreviousPayment"), DataTable)))

                End If
                ' JavaScriptStringEncode keeps quotes in the JSON from ending the script literal.
                Page.ClientScript.RegisterStartupScript(GetType(PaymentDisbursement), "WriteJSONString", "<script language=Javascript>opener.document.getElementById('hdnjson').value='" + System.Web.HttpUtility.JavaScriptStringEncode(gs_JsonString) & "';</script>")
            End If
        End If

        ' Page size follows the rows dropdown, so the dropdown must be filled before the grid is
        ' bound.
        gridDetails.PageSize = ddRows.SelectedItem.Value
        gridDetails.DataBind()
    End Sub

    Private Sub fp_AddAttributes()

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Payment_Disbursement.htm','false')")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Payment_Disbursement.htm','false')")

    End Sub

    Private Sub gridDetails_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridDetails.ItemDataBound
        Select Case e.Item.ItemType

            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                If e.Item.FindControl("imgType") IsNot Nothing Then
                    ' Cell 12 carries the line type; "1" marks a time (service) line and any other
                    ' value an expense line, which fp_SaveDetails later reads back from the icon.
                    If e.Item.Cells(12).Text = "1" Then
                        CType(e.Item.FindControl("imgType"), Image).ImageUrl = "~\Images\Time16x16.png"
                    Else
                        CType(e.Item.FindControl("imgType"), Image).ImageUrl = "~\Images\expenselog16x16.png"
                    End If

                End If

                CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                If (e.Item.FindControl("chkApply")) IsNot Nothing Then
                    ' The client script gets the row's control ids and its amount text, so it can
                    ' fill the applied amount from the balance when the box is ticked.
                    CType(e.Item.FindControl("chkApply"), CheckBox).Attributes.Add("onclick", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount');AutoApplyPaymentDisbursement('" & CType(e.Item.FindControl("AmountApplied"), TextBox).ClientID & "','" & CType(e.Item.FindControl("lblBalance"), Label).ClientID & "','" & CType(e.Item.FindControl("chkApply"), CheckBox).ClientID & "','" & CType(e.Item.FindControl("lblPaid"), Label).ClientID & "','" & CType(e.Item.FindControl("lblAmount"), Label).Text & "')")
                End If
                If (e.Item.FindControl("AmountApplied")) IsNot Nothing Then
                    CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")
                    CType(e.Item.FindControl("AmountApplied"), TextBox).Attributes.Add("onblur", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount');Validate(this,'" & CType(e.Item.FindControl("lblBalance"), Label).ClientID & "','" & CType(e.Item.FindControl("chkApply"), CheckBox).ClientID & "','" & CType(e.Item.FindControl("lblPaid"), Label).ClientID & "','" & CType(e.Item.FindControl("lblAmount"), Label).Text & "')")
                End If

                If CType(e.Item.FindControl("lblAmount"), Label) IsNot Nothing Then
                    CType(e.Item.FindControl("lblAmount"), Label).Text = FormatNumber(e.Item.DataItem("Amount"), gs_DecimalPlacesForAmounts)
                End If

                If CType(e.Item.FindControl("lblPaid"), Label) IsNot Nothing Then
                    CType(e.Item.FindControl("lblPaid"), Label).Text = FormatNumber(e.Item.DataItem("Paid"), gs_DecimalPlacesForAmounts)
                End If

                If CType(e.Item.FindControl("lblBalance"), Label) IsNot Nothing Then
                    CType(e.Item.FindControl("lblBalance"), Label).Text = FormatNumber(e.Item.DataItem("Balance"), gs_DecimalPlacesForAmounts)
                End If

                ' Rows with no usable PreviousApplied value are left in the default colour,
                ' because the exception is ignored.
                Try
                    If (e.Item.DataItem("PreviousApplied")) <> 0 Then
                        e.Item.ForeColor = Drawing.Color.Blue
                    End If
                Catch ex As Exception

                End Try

                ' The totals are built from the formatted label text, so they add rounded values,
                ' and they cover only the rows on the current page.
                ViewState("AmountSummary") += CDbl(CType(e.Item.FindControl("lblAmount"), Label).Text)
                ViewState("PaidSummary") += CDbl(CType(e.Item.FindControl("lblPaid"), Label).Text)
                ViewState("BalanceSummary") += CDbl(CType(e.Item.FindControl("lblBalance"), Label).Text)

                ViewState("AmountAppliedSummary") += CDbl(CType(e.Item.FindControl("AmountApplied"), TextBox).Text)

            Case ListItemType.Footer
                CType(e.Item.FindControl("lblAmountFooter"), Label).Text = FormatNumber(ViewState("AmountSummary").ToString, gs_DecimalPlacesForAmounts)
                CType(e.Item.FindControl("lblPaidFooter"), Label).Text = FormatNumber(ViewState("PaidSummary").ToString, gs_DecimalPlacesForAmounts)
                CType(e.Item.FindControl("lblBalanceFooter"), Label).Text = FormatNumber(ViewState("BalanceSummary").ToString, gs_DecimalPlacesForAmounts)
                CType(e.Item.FindControl("lblAmountAppliedFooter"), Label).Text = FormatNumber(ViewState("AmountAppliedSummary").ToString, gs_DecimalPlacesForAmounts)

                ' Unused payment is the amount available minus what this page applies; 200
                ' available with 150 applied shows 50.
                lblUnusedPaymentDisplay.Text = FormatCurrency(CDec(lblAmountAppliedDisplay.Text) - CDec(ViewState("AmountAppliedSummary")), 2)

            Case ListItemType.Header
                ' Header captions use the custom labels for projects and employees held in
                ' session.
                e.Item.Cells(1).Text = Session("gs_Project_CusLabels_0") & " ID" 'For Projects header
                e.Item.Cells(2).Text = Session("gs_Employee_CusLabels_0") & " ID" 'For Employees header
        End Select

    End Sub

    Private Sub fp_SaveDetails()
        Dim pCurrentPage As Integer
        Try
            ' Starts as the index of the first grid row on the current page, for example 10 for
            ' page 1 with 10 rows per page.
            pCurrentPage = gridDetails.PageSize * gridDetails.CurrentPageIndex

            ' Worked case: 10 rows per page, page 1, table rows 0 to 2 on other invoices. The
            ' offset becomes 13, matching rows 3 to 12 are skipped as page 0, and row 13 maps to
            ' grid item 0.
            For i = 0 To (IIf(ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)).Rows.Count - 1
                If (IIf(ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)).Rows(i)("Inv #") = ViewState("fs_InvNo").ToString Then
                    ' Only matching rows shown on the current page are written; rows on other
                    ' pages keep their table values.
                    If i > pCurrentPage - 1 AndAlso i - pCurrentPage < gridDetails.Items.Count Then
                        IIf(ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows(i).BeginEdit()

                        IIf(ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows(i)("AmountApplied") = CDbl(CType(gridDetails.Items(i - pCurrentPage).FindControl("AmountApplied"), TextBox).Text.Trim)

                        IIf(ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows(i)("Apply") = IIf(CType(gridDetails.Items(i - pCurrentPage).FindControl("chkApply"), CheckBox).Checked, 1, 0)

                        ' The type is read back from the icon set in ItemDataBound: 1 for the time
                        ' icon, otherwise 0.
                        IIf(ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows(i)("Type") = IIf(CType(gridDetails.Items(i - pCurrentPage).FindControl("imgType"), Image).ImageUrl = "~\Images\Time16x16.png", 1, 0)
                        IIf(ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).Rows(i).EndEdit()
                        ' AcceptChanges commits each row at once, so a later Cancel and its
                        ' RejectChanges cannot undo rows saved here.
                        IIf(ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).AcceptChanges()
                    End If
                Else
                    ' A row from another invoice moves the start to just after it plus the page
                    ' offset, so grid item 0 lines up with the first matching row on this page.
                    pCurrentPage = i + 1 + gridDetails.PageSize * gridDetails.CurrentPageIndex
                End If
            Next
            If (IIf(ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)) IsNot Nothing Then
                gs_JsonString = objJS.Serialize(JSONHelper.DataTableToJson(IIf(ViewState("UrlReferrer").ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails)))
            End If
            ' The whole table, not only this invoice, goes back to the opener before the window
            ' closes.
            Page.ClientScript.RegisterStartupScript(GetType(PaymentDisbursement), "WriteJSONString", "<script language=Javascript>opener.document.getElementById('hdnjson').value='" + System.Web.HttpUtility.JavaScriptStringEncode(gs_JsonString) & "';window.close();</script>")

        Catch ex As Exception
            ' On any error the window stays open and the table keeps the rows already committed.
            Alert.Show("Error occurred while saving data !", "Disbursement Error Alert")
        End Try
    End Sub

    Private Sub btnSave_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        fp_SaveDetails()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click

        If ViewState("UrlReferrer") IsNot Nothing Then

            ' Rejects uncommitted edits on the caller's table before closing; without a stored
            ' caller the window simply closes.
            IIf(ViewState("UrlReferrer").ToString.ToString.Contains("Payment.aspx"), Payment.fdt_PayDetails, CreditMemo.fdt_PayDetails).RejectChanges()
            Page.ClientScript.RegisterClientScriptBlock(GetType(PaymentDisbursement), "MyWin", "<script language=Javascript> try{window.close();}catch(e){window.close();};</script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(PaymentDisbursement), "MyWin", "<script language=Javascript> try{window.close();}catch(e){window.close();};</script>")
        End If
    End Sub

    Private Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_SaveDetails()
    End Sub

    Private Sub lnkCancel_Click(sender As Object, e As EventArgs) Handles lnkCancel.Click
        ' Reuses the image button's handler, which does not use its arguments.
        btnCancel_Click(Nothing, Nothing)
    End Sub

    Private Sub gridDetails_PageIndexChanged(source As Object, e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridDetails.PageIndexChanged
        gridDetails.CurrentPageIndex = e.NewPageIndex
        ' Totals are reset so the footer shows sums for the new page only.
        fp_ResetViewstates()
        fp_BindGrid("", "", False)
    End Sub

    Private Sub fp_ResetViewstates()
        ViewState("AmountSummary") = 0
        ViewState("PaidSummary") = 0
        ViewState("BalanceSummary") = 0
        ViewState("AmountAppliedSummary") = 0
    End Sub

    Private Sub ddRows_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddRows.SelectedIndexChanged
        fp_ResetViewstates()
        ' Stores the row-count choice per user under the same key that Page_Load reads.
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PAYMENT_DISBURSEMENT", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        ' Goes back to the first page, because the old page index may not exist with the new page
        ' size.
        gridDetails.CurrentPageIndex = 0
        fp_BindGrid("", "", False)
    End Sub

    Private Sub PaymentDisbursement_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' The client script auto-applies the amount, with 'True' for services and 'False' for
        ' expenses; return false stops the button from posting back.
        btnApplyServices.Attributes.Add("onclick", "JavaScript:AutoApplyServicesAndExpenses('True');return false;")
        btnApplyExpenses.Attributes.Add("onclick", "JavaScript:AutoApplyServicesAndExpenses('False');return false;")
    End Sub
End Class
