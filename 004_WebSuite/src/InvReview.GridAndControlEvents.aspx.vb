' Handles events for the invoice review grid and the page's toolbar controls. The grid events do
' three jobs: they label header cells, attach client-side script to each bound row, and rebind the
' grid for paging and sorting from the DataTable held in Session("dtIR"). Most button and link
' events hand their work to fp_ helper methods, and each image button shares its helper with a
' matching link. Session keys carry the selected invoice, sort state, draft mode and print
' settings across postbacks, and on to the filter pages and the report viewer.
#Region "IMPORTS"

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient
Imports System.IO

#End Region

Partial Public Class InvReview
  Inherits System.Web.UI.Page

#Region "gridIR Events"

  ''' <summary>
  ''' Header tooltips are assigned by cell position. Cells 1 to 31 must stay in the same order as
  ''' the grid's declared columns, because adding or moving a column shifts every label after it.
  ''' Only the header row is changed here.
  ''' </summary>
  Protected Sub gridIR_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridIR.ItemCreated

    If e.Item.ItemType = ListItemType.Header Then

      e.Item.Cells(1).ToolTip = "click to select all"
      e.Item.Cells(2).ToolTip = "Invoice Number"
      e.Item.Cells(3).ToolTip = "Invoice Date"
      e.Item.Cells(4).ToolTip = "Project ID"
      e.Item.Cells(5).ToolTip = "Project Name"
      e.Item.Cells(6).ToolTip = "Net Amount"
      e.Item.Cells(7).ToolTip = "Paid"
      e.Item.Cells(8).ToolTip = "Balance"
      e.Item.Cells(9).ToolTip = "Late Fee"
      e.Item.Cells(10).ToolTip = "Client ID"
      e.Item.Cells(11).ToolTip = "Amount"
      e.Item.Cells(12).ToolTip = "Main Service tax"
      e.Item.Cells(13).ToolTip = "Main Expense tax"
      e.Item.Cells(14).ToolTip = "Total Tax"
      e.Item.Cells(15).ToolTip = "Due Date"
      e.Item.Cells(16).ToolTip = "Over Due Date"
      e.Item.Cells(17).ToolTip = "Is Void Invoice"
      e.Item.Cells(18).ToolTip = "Project Journal"
      e.Item.Cells(19).ToolTip = "Project Manager"
      e.Item.Cells(20).ToolTip = "Retainage Paid"
      e.Item.Cells(21).ToolTip = "Retainage"
      e.Item.Cells(22).ToolTip = "Fixed Fee"
      e.Item.Cells(23).ToolTip = "Submitted By"
      e.Item.Cells(24).ToolTip = "Approved By"
      e.Item.Cells(25).ToolTip = "Approval Status"
      e.Item.Cells(26).ToolTip = "Invoice Template Attached"
      e.Item.Cells(27).ToolTip = "Row"
      e.Item.Cells(28).ToolTip = "Invoice Printed On"
      e.Item.Cells(29).ToolTip = "Invoice Emailed On"
      e.Item.Cells(30).ToolTip = "Reference Number"
      e.Item.Cells(31).ToolTip = "Referal Number"

    End If

  End Sub

  Private Sub gridIR_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridIR.PageIndexChanged

    ' A failing step stops the remaining steps and the error is reported.
    Try

    ' The page is rebound from the cached table in Session("dtIR") rather than queried again. The
    ' selection is cleared before binding so that no row on the new page shows as selected.
    gridIR.CurrentPageIndex = e.NewPageIndex
    gridIR.SelectedIndex = -1
    BindGrid(gridIR, Session("dtIR"))
    ' DataBind recreates every row, so the invoice number column and the colour coding must be
    ' reapplied after the bind.
    fp_FillInvNoGridColumn()
    ' The selection is cleared a second time after the column is filled, so the page always ends
    ' with no row selected.
    gridIR.SelectedIndex = -1
    fp_ApplyColorCode()
    Catch ex As Exception
      gp_ExceptionHandler(ex)
    End Try

  End Sub

  ''' <summary>
  ''' Runs once for each row as it binds. Data rows get their script handlers and formatting, and
  ''' the header gets the select-all handler.
  ''' </summary>
  Private Sub gridIR_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridIR.ItemDataBound
    Select Case e.Item.ItemType
      Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem

        If CType(e.Item.FindControl("txtInvoiceNo"), TextBox) IsNot Nothing Then
          ' The box's ClientID is passed to the client functions so that each row's validation and
          ' focus script acts on that row's own box.
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onchange", "javascript: txtIsValidInvNo('" & CType(e.Item.FindControl("txtInvoiceNo"), TextBox).ClientID & "');")
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onfocus", "javascript: txtBoxFocused('" & CType(e.Item.FindControl("txtInvoiceNo"), TextBox).ClientID & "');")
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Style.Add("width", "72px")
        End If

        If CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox) IsNot Nothing Then
          Dim strInvFolder As String = ""
          Dim strInvFile As String = ""

          If CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Text <> "" Then
            ' The stored template path is split into a folder and a file name for the browse
            ' popup. An empty template leaves both as empty strings.
            strInvFolder = System.IO.Path.GetDirectoryName(CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Text)
            strInvFile = System.IO.Path.GetFileName(CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Text)
          End If

          ' Returning false from onkeypress blocks typing, so the template can only be changed
          ' through the popup.
          CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Attributes.Add("onkeypress", "javascript:return false;")

          Dim strInvoiceKind As String = String.Empty
          ' Hidden cells 32 and 33 carry "-1" as a true flag. Cell 32 is checked first, so a joint
          ' invoice wins if both are set. For example, cell 32 "0" and cell 33 "-1" give "Manual
          ' Invoice".
          If e.Item.Cells(32).Text = "-1" Then
            strInvoiceKind = "Joint Invoice"
          ElseIf e.Item.Cells(33).Text = "-1" Then
            strInvoiceKind = "Manual Invoice"
          Else
            strInvoiceKind = "Standard Invoice"
          End If


          ' The focus handler only acts when the hidden field holds 'true'. It then passes the
          ' project id from cell 4 and the invoice kind to js_CheckTemplateChange and cancels the
          ' default action.
          CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Attributes.Add("onfocus", "javascript:if (document.getElementById('Hdn_CheckTemplateChange').value=='true'){js_CheckTemplateChange(this,'" + e.Item.Cells(4).Text + "','" + strInvoiceKind + "');return false;}")

          ' The popup writes the chosen template back using the textbox and hidden field ids
          ' passed here. The query keys must stay spelled exactly as the popup page reads them.
          ' The folder and the file name are URL-encoded.
          CType(e.Item.FindControl("cmdBrowseInvTemplate"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript:window.open('InvoiceTemplate.aspx?pInvoiceFolder=" & HttpUtility.UrlEncode(strInvFolder) & "&pInvoiceFile=" & HttpUtility.UrlEncode(strInvFile) & "&pTextBox=" & CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).ClientID & "&pHdn_ChkTemplateCahnge=" & Hdn_CheckTemplateChange.ClientID & "','InvoiceTempalte1','width=1000px,height=795px,status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');js_TrapTemplateChange('" & CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).ClientID & "');return false;")

          ' Empty cells render as "&nbsp;", so it is stripped before the test. Overdue values
          ' show with no decimals, e.g. "1234.6" becomes "1,235".
          If e.Item.Cells(16).Text.Replace("&nbsp;", "") <> "" Then e.Item.Cells(16).Text = FormatNumber(e.Item.Cells(16).Text, 0)

          ' The net amount is reformatted with the configured number of decimal places and the
          ' current culture's currency symbol. For example, with 2 places, "1500" becomes
          ' "$1,500.00" under a US culture.
          CType(e.Item.FindControl("txtEditNetAmnt"), System.Web.UI.WebControls.TextBox).Text = _
          FormatCurrency(CType(e.Item.FindControl("txtEditNetAmnt"), System.Web.UI.WebControls.TextBox).Text, gs_DecimalPlacesForAmounts)

          If e.Item.FindControl("txtEditNetAmnt") IsNot Nothing Then
            ' The amount is shown for reference only and cannot be edited in the row.
            CType(e.Item.FindControl("txtEditNetAmnt"), System.Web.UI.WebControls.TextBox).ReadOnly = True
          End If

        End If


      Case ListItemType.Header
        If e.Item.FindControl("chkSelectHeader") IsNot Nothing Then
          ' The header checkbox passes its own id, the row checkbox id "chkSelected" and the grid
          ' id to selectAllChk, so the script can find and toggle each row's checkbox.
          CType(e.Item.FindControl("chkSelectHeader"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), System.Web.UI.WebControls.CheckBox).ClientID & "','chkSelected','gridIR',3)")
        End If
    End Select

    ' DataItem is only set while a data row binds, so header, footer and pager rows skip the three
    ' blocks below.
    If Not e.Item.DataItem Is Nothing Then
      If CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox) IsNot Nothing Then
        CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Attributes.Add("onmouseover", "ShowToolTip('" & CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).ClientID & "', event);")
        CType(e.Item.FindControl("txtInvoiceTemplate"), System.Web.UI.WebControls.TextBox).Attributes.Add("onmouseout", "HideToolTip();")
      End If
    End If
    If Not e.Item.DataItem Is Nothing Then
      ' Rows whose project cell reads "JOINT INV" get a hover tooltip. It shows the ProjIDJoint
      ' value taken from the row's data.
      If e.Item.Cells(4).Text = "JOINT INV" Then
        e.Item.Cells(4).Attributes.Add("onmouseover", "ShowTooltipOnJOINTINV('" & DataBinder.Eval(e.Item.DataItem, "ProjIDJoint").ToString & "', event);")
        e.Item.Cells(4).Attributes.Add("onmouseout", "HideToolTip();")
      End If
    End If
    If Not e.Item.DataItem Is Nothing Then
      ' Draft rows (IsDraft "-1") block typing in the invoice number box.
      If DataBinder.Eval(e.Item.DataItem, "IsDraft").ToString = "-1" Then
        CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onkeypress", "javascript:return false;")
      End If
    End If

  End Sub


#End Region

#Region "Control Events"

  Private Sub cmdReverse_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReverse.Click
    ' The image button and the link both reverse the invoice through the same helper.
    fp_ReverseInvoice()
  End Sub

  Private Sub lnkReverse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkReverse.Click
    fp_ReverseInvoice()
  End Sub

  Private Sub cmdMarkPrinted_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMarkPrinted.Click
    fp_MarkPrinted()
  End Sub

  Private Sub gridIR_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridIR.SelectedIndexChanged

    ' This must run first, because the void, manual-invoice and transaction checks below read the
    ' Session keys it fills for the selected row.
    fp_FloodSessionVariables()

    'If selected invoice is void disable reverse button
    If Session("IsVoidInv") = True Then
      cmdReverse.Enabled = False
      lnkReverse.Enabled = False
    End If

    'If selected invoice is manual invoice enable memorize button
    If Session("IR_IsManualInv") = True Then

      ' Both the button and the link take their visibility from the same security setting.
      cmdMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
      lnkMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)

      Dim strScheduledCount As String
      ' A count above zero makes both controls ask for confirmation, naming how many times the
      ' invoice is already scheduled. Cancelling the dialog stops the postback.
      strScheduledCount = fp_CheckScheduledMemorizedInvoices(Session("IR_TransID"))

      If strScheduledCount > 0 Then
        cmdMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & strScheduledCount & " time(s). Do you want to schedule it again?');")
        lnkMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & strScheduledCount & " time(s). Do you want to schedule it again?');")
      Else
        ' The confirm handler is removed so that a prompt left from an earlier selection does not
        ' apply to this invoice.
        cmdMemorize.Attributes.Remove("onclick")
        lnkMemorize.Attributes.Remove("onclick")
      End If

    Else

      cmdMemorize.Visible = False 'Disable memorize button
      lnkMemorize.Visible = False 'Disable memorize link

    End If

    'If setting for changing invoice date is enable show calendar control in each edit row of datagrid
    If CBool(ViewState("AllowChangeInvoiceDate_IR")) Then
      ' Only the selected row's date box is opened up. Typing is blocked so a value comes from the
      ' calendar picker. ReadOnly is set to False because ASP.NET ignores posted changes to a
      ' read-only TextBox, so a picked date would otherwise be lost.
      Dim InvDate As TextBox = CType(gridIR.SelectedItem.FindControl("txtInvoiceDate"), System.Web.UI.WebControls.TextBox)
      InvDate.Attributes.Add("onkeypress", "javascript:return false;")
      InvDate.ToolTip = "click to pick the calendar"
      InvDate.ReadOnly = False
    End If
  End Sub

  Private Sub chkDraftInv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDraftInv.CheckedChanged
    ' Any failing statement below is skipped and the handler carries on with the next one.
    On Error Resume Next
    'If draft invoices then invoice number will be null
    txtInvNo.Text = ""
    chkInv.Checked = False


    ' The draft flag is kept in Session so that later retrieval and processing know which mode the
    ' page is in.
    Session("IsDraft") = chkDraftInv.Checked
    'If showing draft invoices all other invoices are excluded so disable post,post all,late fee,show late fee invoices checkboxes
    If chkDraftInv.Checked Then
      ' The printed, unprinted, ISC and ISO filters are cleared and locked while drafts are shown.
      chkPrinted.Checked = False
      chkPrinted.Enabled = False
      chkUnprinted.Checked = False
      chkUnprinted.Enabled = False
      chkISC.Checked = False
      chkISC.Enabled = False
      chkISO.Checked = False
      chkISO.Enabled = False

      ' In draft mode the mark-printed controls process drafts, so their labels change to match.
      cmdMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"
      lnkMarkPrinted.Text = "Process Inv"
      lnkMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"

      'while showing draft invoices late fee can not be calculated
      chkShowLateFeeInv.Checked = False
      chkShowLateFeeInv.Enabled = False

      chkLateFee.Enabled = False
      lnkCalLateFee.Enabled = False

      ' The combos are refilled for draft mode before invoices are retrieved.
      fp_FillInvoiceCombos(True)


      fp_RetrieveInvoices(False)
      ' signals that data may have changed

    Else

      ' Leaving draft mode re-enables the filters but leaves them unchecked.
      chkPrinted.Enabled = True
      chkUnprinted.Enabled = True
      chkISC.Enabled = True
      chkISO.Enabled = True
      chkShowLateFeeInv.Enabled = True
      fp_RetrieveInvoices(False)
      ' signals that data may have changed
      cmdMarkPrinted.ToolTip = "Post Selected Invoices"
      lnkMarkPrinted.Text = "Post"
      lnkMarkPrinted.ToolTip = "Post Selected Invoices"

      ' In this branch chkDraftInv is unchecked, so only chkLateFee can disable the link.
      ' Otherwise the session permission decides.
      If chkDraftInv.Checked = True Or chkLateFee.Checked = True Then
        lnkCalLateFee.Enabled = False
      Else
        lnkCalLateFee.Enabled = CBool(Session("AllowCreateLateFeeInvoices_IR"))
      End If
      fp_FillInvoiceCombos(False)
    End If

  End Sub

  Private Sub cmdUpdateInvNo_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdateInvNo.Click
    ' The image button and the link share the invoice number update.
    fp_UpdateInvNo()
  End Sub

  Private Sub lnkUpdateInvNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdateInvNo.Click
    fp_UpdateInvNo()
  End Sub

  Private Sub lnkMarkPrinted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMarkPrinted.Click
    fp_MarkPrinted()
  End Sub
  Private Sub gridIR_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridIR.SortCommand
    Dim strSortExpression As String = String.Empty
    Dim dvSort As DataView = Nothing
    Try

      ' Repeating the same field flips the direction, and a new field always starts ascending. For
      ' example, clicking "InvDate" twice gives "InvDate ASC" and then "InvDate DESC", and
      ' clicking "Amount" next gives "Amount ASC".
      If Session("IR_LastSortField") = e.SortExpression.ToString Then
        If Session("IR_LastSortOrder") = "ASC" Then
          strSortExpression = e.SortExpression.ToString & " " & "DESC"
          Session("IR_LastSortOrder") = "DESC"
        Else
          strSortExpression = e.SortExpression.ToString & " " & "ASC"
          Session("IR_LastSortOrder") = "ASC"
        End If
      Else
        strSortExpression = e.SortExpression.ToString & " " & "ASC"
        Session("IR_LastSortOrder") = "ASC"
      End If

      ' The view sorts the cached Session table for display only; the table itself is not
      ' reordered.
      dvSort = New DataView(Session("dtIR"))
      dvSort.Sort = strSortExpression

      gridIR.SelectedIndex = -1

      gridIR.DataSource = dvSort

      gridIR.DataBind()

      ' The field is recorded only after a successful bind, so a failed sort does not affect the
      ' next toggle.
      Session("IR_LastSortField") = e.SortExpression.ToString

      ' Sorting rebinds the rows, so the invoice number column and colours are reapplied as in
      ' paging.
      fp_FillInvNoGridColumn()
      fp_ApplyColorCode()

    Catch ex As Exception
      gp_ExceptionHandler(ex)
    Finally
      dvSort.Dispose()
    End Try
  End Sub

  Private Sub lnkProjFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjFilter.Click
    ' ReturnURL tells the filter page where to send the user back to. Display settings are saved
    ' before the redirect, because Response.Redirect ends processing of this request.
    Session("ReturnURL") = "Billing/InvReview.aspx"
    fp_SaveDisplaySettings()
    Response.Redirect("../Filters/FilterPageProjectBI.aspx")
  End Sub
  Private Sub lnkClientFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClientFilters.Click
    Session("ReturnURL") = "Billing/InvReview.aspx"
    fp_SaveDisplaySettings()
    Response.Redirect("../Filters/FilterPageClient.aspx")
  End Sub
  Private Sub lnkPMFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPMFilters.Click
    Session("ReturnURL") = "/Billing/InvReview.aspx"
    fp_SaveDisplaySettings()
    Response.Redirect("../Filters/FilterPageEmployee.aspx")
  End Sub
  Private Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
    ' The dropdown combos are refilled when the filter checkbox changes.
    fp_FloodDropDownCombos()
  End Sub
  Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click

    'Prints Project Invoices.
    Dim strInvoiceFileName As String = ""
    If gridIR IsNot Nothing Then
      ' Printing needs a selected row. Without one the user is alerted and nothing else runs.
      If gridIR.SelectedIndex = -1 Then
        Alert.Show("Please select atleast one Invoice prior Printing an Invoice", "alert")
        Exit Sub
      End If
    End If

    Session("CalledFrom") = "Billing/InvReview.aspx"
    Dim strCustomFile As String = ""
    'requirement need to implement the custom invoice logic.
    ' case: if the DB is saved improted from old clients we need to copy
    'CIOP - DBID folder with invoices and change the file path for the UFI.
    'here in code we need to change the invoice path for the UFI 
    'because UFI was created by the software with original invoice path in the DB.
    'cahnge the invoice template path and save the UFI.
    If gridIR.SelectedIndex <> -1 Then
      If gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate") IsNot Nothing Then
        If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim() <> "" Then
          If Session("Mode") = "HOST" Then
            ' In HOST mode the [[CIOP]] placeholder is replaced with the custom invoices root,
            ' "Custom Invoices" and the database id. For example, "[[CIOP]]\Inv.rpt" with root
            ' "C:\Inv" and DBID 7 becomes "C:\Inv\Custom Invoices\7\Inv.rpt".
            strCustomFile = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Replace("[[CIOP]]", Session("gs_CustomInvoicesPath") & "\" & "Custom Invoices\" & Session("DBID"))
            Session("IR_ProjectInvoiceFile") = strCustomFile
          Else
            Session("IR_ProjectInvoiceFile") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
          End If
        End If
      End If
    End If

    ' A void invoice among the selected ones stops printing before any report is built.
    If ff_IsVoidInvoice() Then

      Alert.Show("One or more invoices are Void. please deselect void invoices.", "alert")
      Exit Sub

    End If

    'Add filter for selected invoice,if printing one invoice
    fp_SetPrintedFlagsandRetreiveFormula()

    Session("IR_Selection_FormlaPrintMoreThanOne") = ViewState("IR_SelectionFormulaMultipeInv")
    ' Clauses are built with a trailing " or ", so everything from the last " or " onward is
    ' removed. For example, "A or B or " becomes "A or B". The formula must contain " or ", or
    ' LastIndexOf returns -1 and Remove raises an exception.
    Session("IR_Selection_FormlaPrintMoreThanOne") = Session("IR_Selection_FormlaPrintMoreThanOne").Remove(Session("IR_Selection_FormlaPrintMoreThanOne").LastIndexOf(" or "))

    'PROCESS INVOICE DATE ONLY FOR HOST MODE and CIOP is exist only.
    If Session("Mode") = "HOST" Then
      ' Only HOST-mode templates that contain the placeholder are printed directly here. All other
      ' cases go through gp_OpenReport.
      If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Contains("[[CIOP]]") Then
        Dim strInvNum As String = ""
        Dim strSelectionFormula As String = ""
        Dim strWhereClause As String = ""
        Dim iContractor As Int16 = 0
        Dim SubReportName() As String = Nothing
        Dim frm() As String = Nothing
        Dim strParam As String = ""
        Dim strSelectionFormula1 As String = "{?PARAM"
        Dim strReportName As String = ""
        If Session("IR_InvNum") <> "" Then
          ' The Crystal selection formula filters on the invoice number. It stays empty when no
          ' invoice number is stored.
          strInvNum = "{TransactionTable.TransactionInvNum} = '" & Session("IR_InvNum") & "'"
        End If
        Try
          strReportName = Session("InvoicesPath") & "\" & Session("IR_ProjectInvoiceFile").ToString()
          Dim strFileName As String = System.IO.Path.GetFileNameWithoutExtension(strCustomFile)
          Dim strReportFileName As String = ""
          strReportFileName = strFileName
          ' The report window name comes from the template file name with spaces and punctuation
          ' removed. For example, "Std Inv (A-1)" becomes "StdInvA1".
          strReportFileName = Replace(strReportFileName, " ", "")
          strReportFileName = Replace(strReportFileName, "(", "")
          strReportFileName = Replace(strReportFileName, ")", "")
          strReportFileName = Replace(strReportFileName, "-", "")
          strReportFileName = Replace(strReportFileName, ",", "")
          strReportFileName = Replace(strReportFileName, "-", "")
          strReportFileName = Replace(strReportFileName, "&", "")
          strReportFileName = Replace(strReportFileName, "+", "")

          strInvoiceFileName = "PV"
          strParam = mdlReports.gp_PrintReportNET(strInvoiceFileName, strCustomFile, strInvNum, iContractor, SubReportName, frm, "", False, "", False, Nothing, "", False, False, "", Nothing, "", "")
          ' An empty result opens the report viewer window. "False" shows nothing, and any other
          ' text is shown as an alert, JavaScript-encoded so that quotes in it cannot break the
          ' script.
          If strParam <> "" Then
            If strParam <> "False" Then
              Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.InvReview), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(strParam) & "' ); </script>")
            End If
          Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.InvReview), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" + strReportFileName + "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
          End If
        Catch ex As Exception
          gp_ExceptionHandler(ex)
        Finally
        End Try
      Else
        '  Find UFI object and set values for report generation
        'Add filter for selected invoice,if printing one invoice
        gp_OpenReport("IR", Session, Page, True, False)
      End If
    Else
      ' Find UFI object and set values for report generation
      'Add filter for selected invoice,if printing one invoice
      gp_OpenReport("IR", Session, Page, True, False)
    End If

    ' The multi-invoice formula is cleared so the next print builds a new one.
    ViewState("IR_SelectionFormulaMultipeInv") = ""
  End Sub

  Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
    ' The handler ignores both of its arguments, so it is safe to call it with Nothing from the
    ' link.
    cmdPrint_Click(Nothing, Nothing)
  End Sub
#End Region
End Class
