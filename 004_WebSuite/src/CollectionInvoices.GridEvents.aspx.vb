' Code-behind event handlers for the collection invoices page, built around the gridIR data grid.
' Column formatting is set when the grid initializes. While each row binds, it is wired to
' client-side payment and journal popups, blank amounts are zeroed, and a due date and days-late
' figure are computed from terms grace days looked up through the session connection. The footer
' then sums amount columns 6 to 8 over the bound rows. Paging and the rows-per-page dropdown
' rebind from the table cached in Session("Collection_dtIR"), and the filter checkboxes enable or
' disable each other so some combinations cannot be chosen.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System

Partial Public Class CollectionInvoices
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

    Private Sub CollectionInvoices_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Wires both range text boxes to the client-side GetItems lookup against
        ' CollectionListTable, and hides the lstMatch list box when the box loses focus; browser
        ' autocomplete is turned off so its own suggestions do not compete with that list.
        txtTo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CollectionListTable',false);")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo');")

        txtFrom.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CollectionListTable',false);")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom');")
    End Sub


    Protected Sub chkShowLateFeeInv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowLateFeeInv.CheckedChanged
        ' Unchecks draft invoices whether the late-fee box is being checked or unchecked, then
        ' disables or re-enables the other filters to match the late-fee state.
        If chkDraftInv.Checked = True Then chkDraftInv.Checked = False
        chkDraftInv.Enabled = Not chkShowLateFeeInv.Checked
        chkISC.Enabled = Not chkShowLateFeeInv.Checked
        chkISO.Enabled = Not chkShowLateFeeInv.Checked
        chkPrinted.Enabled = Not chkShowLateFeeInv.Checked
        chkUnprinted.Enabled = Not chkShowLateFeeInv.Checked
    End Sub

    Protected Sub chkDraftInv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDraftInv.CheckedChanged
        ' Clears chkLateFee, not chkShowLateFeeInv, on every change, then ties the other filters'
        ' enabled state to the draft checkbox.
        If chkLateFee.Checked = True Then chkLateFee.Checked = False
        chkISC.Enabled = Not chkDraftInv.Checked
        chkISO.Enabled = Not chkDraftInv.Checked
        chkLateFee.Enabled = Not chkDraftInv.Checked

        chkPrinted.Enabled = Not chkDraftInv.Checked
        chkUnprinted.Enabled = Not chkDraftInv.Checked
    End Sub

    Private Sub gridIR_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridIR.Init

        ' Both arrays are paired by position, so each of the twelve columns gets the "Amount"
        ' format at the same index; adding a column means adding an entry to both arrays.
        mdlGProc.gf_ApplyDecimalFormatterToGridColumn(New Object() {gridIR.Columns(6), gridIR.Columns(7), gridIR.Columns(8), _
                                    gridIR.Columns(9), gridIR.Columns(11), _
                                    gridIR.Columns(20), gridIR.Columns(21), gridIR.Columns(22), _
                                    gridIR.Columns(42), gridIR.Columns(43), gridIR.Columns(44), gridIR.Columns(45)}, _
                                    New Object() {"Amount", "Amount", "Amount", "Amount", "Amount", _
                                                  "Amount", "Amount", "Amount", "Amount", "Amount", "Amount", "Amount"}, False)

    End Sub

    Private Sub gridIR_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridIR.ItemDataBound

        Dim CtlInvIDValue As String
        Dim Link As String
        Dim ProjNo As String

        Dim janitor As Double
        Dim i As Integer

        Dim sFile As String
        Dim sDirectory As String
        Dim sSQLCmd As String
        Dim oCmd As OleDbCommand
        Dim oRs As OleDbDataReader
        Dim VPayID As Text.StringBuilder

        ' Header, footer and other item types skip this block; only data rows get links, dates and
        ' aging.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            '--- Link for each Project Summary 
            CtlInvIDValue = CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Text
            Link = e.Item.Cells(4).Text

            Try
                ' Joint invoices open the payment page by the client ID in cell 10; other rows
                ' pass cell 4 as the project ID. Both paths need the hidden permission field and
                ' the session payment right, otherwise the click is blocked and tooltips explain
                ' why.
                If e.Item.Cells(4).Text.ToUpper = "JOINT INV" Then
                    e.Item.Cells(35).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                    If Hdn_AllowReadPayment.Value AndAlso Session("MainSecurity_PAYMENT") = True Then

                        e.Item.Cells(35).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerHistory&pClientID=" & e.Item.Cells(10).Text & "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                    Else
                        e.Item.Cells(35).Attributes.Add("onclick", "javascript:reurn false;")
                        e.Item.Cells(35).ToolTip = "feature disbaled due to your security settings."
                        grdPaymentHistory.ToolTip = "payment details disabled due to your security settings."
                    End If
                Else
                    e.Item.Cells(35).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                    If Hdn_AllowReadPayment.Value AndAlso Session("MainSecurity_PAYMENT") = True Then
                        e.Item.Cells(35).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerHistory&pProjectID=" & Link & "','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                    Else
                        e.Item.Cells(35).Attributes.Add("onclick", "javascript:reurn false;")
                        e.Item.Cells(35).ToolTip = "feature disabled due to your security settings"
                        grdPaymentHistory.ToolTip = "payment details disabled due to your security settings."
                    End If
                End If


                ' The journal overlay receives cell 4 as the project and the invoice number as the
                ' link ID, and is only wired when the session allows updating.
                If Session("Collection_AllowUpdate_IR") = True Then
                    ProjNo = CtlInvIDValue
                    CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Add("onclick", "javascript:return parent.parent.showHideoverlay('Project/ProjectJournal.aspx?jProjectID=" & Link & "&jLinkID=" & ProjNo & "&JType=2&calledfrom=CS','true')")
                End If

                ' Rows whose cell 37 holds "B" lose a working journal link unless the session
                ' allows editing them; any exception in this block is caught here, so the rest of
                ' the row still binds.
                If CType(e.Item.Cells(37).Text.Trim(), String) = "B" Then
                    If Session("Collection_AllowEditingOfPostedInvoice") = False Then
                        CType(e.Item.FindControl("lstProjJournal"), LinkButton).Enabled = False
                        CType(e.Item.FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")
                    End If
                End If
            Catch ex As Exception
            End Try

            Try
                If CType(e.Item.Cells(37).Text.Trim(), String) = "B" Then
                    e.Item.ForeColor = Color.Blue
                End If

                ' Blank amount cells render as "&nbsp;". Here they are replaced with a zero amount
                ' so later numeric comparisons and footer totals see a value.
                If IsNothing(e.Item.Cells(7).Text.Replace("&nbsp;", "")) = True OrElse e.Item.Cells(7).Text.Replace("&nbsp;", "") = "" Then e.Item.Cells(7).Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
                ' Cell 6 gets the same zero substitution as cell 7.
                If IsNothing(e.Item.Cells(6).Text.Replace("&nbsp;", "")) = True OrElse e.Item.Cells(6).Text.Replace("&nbsp;", "") = "" Then e.Item.Cells(6).Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)

                Try
                    ' When cell 32 is "-1", cell 36 lists the ProjectIDs of transactions with no
                    ' PayID for this invoice number, joined by " | ", so rows P1 and P2 give "P1 |
                    ' P2". If none are found, cell 36 keeps its bound text. Other rows copy cell
                    ' 4.
                    If e.Item.Cells(32).Text() = "-1" Then
                        VPayID = New Text.StringBuilder
                        sSQLCmd = "SELECT ProjectID FROM TransactionTable WHERE PayID IS NULL AND TransactionInvNum = ?;"
                        oCmd = New OleDbCommand(sSQLCmd, Session("cnGlobal"))
                        oCmd.Parameters.AddWithValue("?", CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Text)
                        oRs = oCmd.ExecuteReader(CommandBehavior.SequentialAccess)
                        Do While oRs.Read
                            If VPayID.Length = 0 Then
                                VPayID.Append(oRs.Item(0).ToString)
                            Else
                                VPayID.Append(" | " & oRs.Item(0).ToString)
                            End If
                        Loop
                        oRs.Close()
                        oCmd = Nothing
                        If VPayID.Length > 0 Then
                            e.Item.Cells(36).Text = VPayID.ToString
                            e.Item.Cells(36).ToolTip = VPayID.ToString
                        End If
                    Else
                        e.Item.Cells(36).Text = e.Item.Cells(4).Text
                        e.Item.Cells(36).ToolTip = e.Item.Cells(4).Text
                    End If

                    sFile = String.Empty
                    sDirectory = String.Empty

                    ' A blank template box is filled from ff_GetInvoiceTemplate using the project
                    ' in cell 4 and the invoice number, and the path is repeated as its tooltip.
                    If IsNothing(CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text) = True Or CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text.Replace("&nbsp;", "") = "" Then
                        CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text = ff_GetInvoiceTemplate(e.Item.Cells(4).Text, CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Text)
                        CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).ToolTip = CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text
                    End If

                    ' The stored path is split into folder and file name, each URL-encoded, and
                    ' the browse button opens the template page with them plus the text box's
                    ' client ID.
                    If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text <> "" Then
                        sDirectory = System.IO.Path.GetDirectoryName(CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text)
                        sFile = System.IO.Path.GetFileName(CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text)


                        CType(e.Item.FindControl("cmdBrowseInvTemplate"), ImageButton).Attributes.Add("onclick", "javascript:window.open('../Billing/InvoiceTemplate.aspx?pInvoiceFolder=" & HttpUtility.UrlEncode(sDirectory) & "&pInvoiceFile=" & HttpUtility.UrlEncode(sFile) & "&pTextBox=" & CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).ClientID & "','InvoiceTempalte1','width=920px,status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');return false;")

                    End If

                    ' Tooltip handlers are only attached while the row has a data item.
                    If e.Item.DataItem Is Nothing Then
                    Else


                        If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox) Is Nothing Then
                            'do nothing
                        Else
                            CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onmouseover", "ShowToolTip('" & CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).ClientID.ToString() & "', event);")
                            CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onmouseout", "HideToolTip();")
                        End If

                    End If

                    Dim oDP
                    'extract payment terms from client table
                    Dim sSQL As String


                    ' Grace days come from one of two lookups. If cell 32 converts to False, the
                    ' term ID in cell 38 is used directly. If it converts to True, as "-1" does,
                    ' the term ID is first read from the client in cell 10. A blank term ID in
                    ' either path gives 30.
                    If Not CBool(e.Item.Cells(32).Text) Then

                        If Not IsNothing(e.Item.Cells(38).Text.Trim.Replace("&nbsp;", "")) AndAlso Not e.Item.Cells(38).Text.Trim.Replace("&nbsp;", "") = "" Then


                            oDP = UCase(Session("gs_DataProvider"))

                            ' The JET provider needs the {guid {...}} literal, so the ID is first
                            ' checked by fp_TermIDText; other providers compare against the braced
                            ' ID as quoted text.
                            If oDP = "JET" Then
                                sSQL = mdlGProc.gf_ExecuteQueryScalar("SELECT GraceDays FROM TermsTable WHERE TermID = {guid {" & fp_TermIDText(e.Item.Cells(38).Text.ToString()) & "}};", Session("cnGlobal"))

                            Else
                                sSQL = mdlGProc.gf_ExecuteQueryScalar("SELECT GraceDays FROM TermsTable WHERE TermID = '{" & e.Item.Cells(38).Text.ToString().Replace("'", "''") & "}';", Session("cnGlobal"))

                            End If


                        Else
                            sSQL = "30"
                        End If
                    Else

                        sSQL = mdlGProc.gf_ExecuteQueryScalar("SELECT TermID FROM Client WHERE ClientID = '" & e.Item.Cells(10).Text.Replace("'", "''") & "';", Session("cnGlobal"))

                        If sSQL <> "" Then
                            oDP = UCase(Session("gs_DataProvider"))

                            If oDP = "JET" Then
                                sSQL = mdlGProc.gf_ExecuteQueryScalar("SELECT GraceDays FROM TermsTable WHERE TermID = {guid {" & fp_TermIDText(sSQL) & "}};", Session("cnGlobal"))

                            Else
                                ' An invalid client term ID makes fp_TermIDText throw, which ends
                                ' this inner Try and leaves cells 15 and 16 as bound.
                                sSQL = mdlGProc.gf_ExecuteQueryScalar("SELECT GraceDays FROM TermsTable WHERE TermID = '{" & fp_TermIDText(sSQL) & "}';", Session("cnGlobal"))

                            End If

                        Else
                            sSQL = "30"
                        End If

                    End If

                    ' An empty result from the terms query also falls back to 30 days.
                    If sSQL = "" Then sSQL = "30"
                    ' Due date is invoice date (cell 3) plus grace days. With 30 grace days and
                    ' today 10 days past that due date, cell 16 becomes 10. If the due date is
                    ' still 5 days ahead, the -5 becomes 0.
                    e.Item.Cells(15).Text = DateAdd(DateInterval.Day, Double.Parse(sSQL), CDate(e.Item.Cells(3).Text))

                    e.Item.Cells(16).Text = DateDiff(DateInterval.Day, CDate(e.Item.Cells(15).Text), Now()).ToString

                    If e.Item.Cells(16).Text < 0 Then e.Item.Cells(16).Text = 0
                    ' A row whose cell 8 amount is zero or negative always shows 0 days.
                    If e.Item.Cells(8).Text <= 0 Then e.Item.Cells(16).Text = 0

                Catch ex As Exception
                Finally
                End Try

            Catch ex As Exception


            End Try

        End If

        ' The footer sums cells 6 to 8 over the grid's bound rows, skipping any text IsNumeric
        ' rejects, so 100, 250.5 and a non-numeric cell total 350.5.
        If e.Item.ItemType = ListItemType.Footer Then
            e.Item.Cells(1).Text = "Totals"
            e.Item.Cells(1).Style.Add("font-weight", "bold")


            For i = 6 To 8
                janitor = 0
                For Each item As DataGridItem In gridIR.Items
                    If IsNumeric(item.Cells(i).Text) Then
                        janitor += item.Cells(i).Text
                    End If
                Next item
                e.Item.Cells(i).Text = FormatCurrency(janitor, gs_DecimalPlacesForAmounts)
                e.Item.Cells(i).Style.Add("font-weight", "bold")

            Next
        End If

    End Sub

    ''' <summary>
    ''' Accepts only a GUID in the hyphenated "D" layout without braces, throwing FormatException
    ''' otherwise, and returns the trimmed text so callers can wrap it in the provider's own braces.
    ''' </summary>
    Private Shared Function fp_TermIDText(ByVal value As String) As String
        Dim gTerm As Guid
        If value Is Nothing OrElse Not Guid.TryParseExact(value.Trim(), "D", gTerm) Then
            Throw New FormatException("Invalid term identifier.")
        End If
        Return value.Trim()
    End Function

    Private Sub gridIR_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridIR.PageIndexChanged

        ' Errors during paging are ignored, so a failed rebind leaves the grid as it was.
        On Error Resume Next

        gridIR.CurrentPageIndex = e.NewPageIndex
        gridIR.SelectedIndex = -1

        ' Rebinds from the table cached in session instead of querying again; the selection is
        ' cleared before and after binding.
        BindGrid(gridIR, Session("Collection_dtIR"))

        gridIR.SelectedIndex = -1

    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

        ' Returns to the first page before changing the page size, since the old page index may
        ' not exist with the new size.
        gridIR.CurrentPageIndex = 0
        gridIR.PageSize = ddRows.SelectedValue

        ' Saves the dropdown's index, not its value, as the user's NUMBER_OF_ROWS_IR setting.
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_IR", CType(ddRows.SelectedIndex, String), True, UCase(Session("gs_UserID")))

        gridIR.SelectedIndex = -1

        BindGrid(gridIR, Session("Collection_dtIR"))

    End Sub

    Protected Sub ddPTOPeriod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
        ' Refills the date text box for the chosen period, then returns focus to the dropdown
        ' after the postback.
        fp_FillDateTextBox()
        ddPTOPeriod.Focus()
    End Sub

End Class
