' Builds and binds the manual invoice line-item grid. fp_PopulateManualInvoiceGrid reads the
' invoice table from Session("MInvmyTable"), pads it with blank rows and matching entries in the
' per-line lists, applies the page size and optional sort, and binds the DataGrid. The page-change
' handler resets paging and calls it again. During binding, grdManualInv_ItemDataBound sets header
' tooltips from session custom labels, fills each row's account drop-downs from
' ViewState("AccountIDs") and wires client-side scripts. It also records in
' Session("gs_MIFocusID") which text box should get focus, drawing on hdnContrilIdToFocus, which
' the row scripts set before posting back.
Imports System
Imports System.Collections
Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Math

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    Protected Sub grdManualInv_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdManualInv.ItemDataBound
        ' The UniqueID uses $ separators, and the underscore form in uniqueid is what the row
        ' scripts receive as their prefix, while hideListbox gets the raw form.
        Dim sItemUniqueID As String = e.Item.UniqueID
        Dim uniqueid As String = String.Empty
        uniqueid = sItemUniqueID
        uniqueid = uniqueid.Replace("$", "_")

        ' The header tooltips splice in the session-held custom labels, and cells 0 to 10 are
        ' addressed by position, so they must match the grid's column order.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = "An " & Session("EC_CustomLabel") & " or " & Session("Activity_CustomLabel") & " item to be invoiced"
            e.Item.Cells(1).ToolTip = "Description of the " & Session("Activity_CustomLabel") & " or " & Session("EC_CustomLabel") & " being billed to the " & Session("Client_CustomLabel")
            e.Item.Cells(2).ToolTip = "The number of units of the item that is being invoiced"
            e.Item.Cells(3).ToolTip = "The per unit rate charged for the item"
            e.Item.Cells(4).ToolTip = "Amount as per the selected " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
            e.Item.Cells(5).ToolTip = "The percentage of " & Session("Estimate_CustomLabel") & " or " & Session("Budget_CustomLabel") & " used up for the " & Session("Activity_CustomLabel") & " or " & Session("EC_CustomLabel") & " item"
            e.Item.Cells(6).ToolTip = "Tax Rate"
            e.Item.Cells(7).ToolTip = "The total amount for the selected item that will be charged to the " & Session("Client_CustomLabel")
            e.Item.Cells(8).ToolTip = "Income Account ID"
            e.Item.Cells(9).ToolTip = "Expense Account ID"
            e.Item.Cells(10).ToolTip = "Whether the line item is an " & Session("EC_CustomLabel")
        End If

        ' Only data rows get controls wired, so header, footer and pager items are skipped here.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            'to alert a client-side(javascript) confirmation window
            CType(e.Item.Cells(0).FindControl("btnDel"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")

            ' Each row rebinds both account lists from the same ViewState list, and the empty
            ' entry inserted at index 0 after DataBind stands for no account.
            CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataTextField = "ActName"
            CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataValueField = "ID"
            CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataSource = ViewState("AccountIDs")
            CType(e.Item.FindControl("DDIncAccntID"), DropDownList).DataBind()
            CType(e.Item.FindControl("DDIncAccntID"), DropDownList).Items.Insert(0, "")
            ' The row is the one bound to this grid item, whatever the page or sort. A DBNull account
            ' selects the blank entry.
            If Not IsDBNull(CType(e.Item.DataItem, DataRowView).Row.Item("IncomeAccountID")) Then
                CType(e.Item.FindControl("DDIncAccntID"), DropDownList).SelectedValue = CType(e.Item.DataItem, DataRowView).Row.Item("IncomeAccountID")
            Else
                CType(e.Item.FindControl("DDIncAccntID"), DropDownList).SelectedIndex = 0
            End If


            ' The expense list repeats the income list's steps, keyed on ExpenseAccountID.
            CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataTextField = "ActName"
            CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataValueField = "ID"
            CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataSource = ViewState("AccountIDs")
            CType(e.Item.FindControl("ddExpAccntID"), DropDownList).DataBind()
            CType(e.Item.FindControl("ddExpAccntID"), DropDownList).Items.Insert(0, "")

            If Not IsDBNull(CType(e.Item.DataItem, DataRowView).Row.Item("ExpenseAccountID")) Then
                CType(e.Item.FindControl("ddExpAccntID"), DropDownList).SelectedValue = CType(e.Item.DataItem, DataRowView).Row.Item("ExpenseAccountID")
            Else
                CType(e.Item.FindControl("ddExpAccntID"), DropDownList).SelectedIndex = 0
            End If

            ' The item box runs an autocomplete lookup on each key release with browser
            ' autocomplete switched off, and leaving the box hides lstMatch for this row.
            CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onkeyup", ("javascript:GetItems(this,event,'MIItemsTableAJAX',false)"))
            CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onblur", ("javascript:hideListbox('lstMatch','" & sItemUniqueID & "')"))
            ' Focus goes to the first data row whose item box is empty, and lFocusSet stops later
            ' rows in the same binding from taking it.
            If CType(e.Item.FindControl("txtNewItemID"), TextBox).Text = "" And ViewState("lFocusSet") = False Then
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Focus()
                ViewState("lFocusSet") = True
                ' Session("gs_MIFocusID") holds a client ID. The value txtProjectID is replaced by
                ' this row's item box (ClientID plus _txtNewItemID), and any other non-null value
                ' is replaced by the ID the row scripts last stored in hdnContrilIdToFocus.
                If Not Session("gs_MIFocusID") Is Nothing And Session("gs_MIFocusID") = "txtProjectID" Then
                    Session("gs_MIFocusID") = e.Item.ClientID & "_txtNewItemID"
                ElseIf Session("gs_MIFocusID") IsNot Nothing Then
                    Session("gs_MIFocusID") = hdnContrilIdToFocus.Value
                End If

                ' In edit mode with a description present, the loop scans the whole underlying
                ' table rather than just the current page, so focus goes to the item box of the
                ' last row whose first column holds a value.
                If ViewState("EditModeMI") = True Then
                    If CType(e.Item.FindControl("txtNewDescription"), TextBox).Text <> "" Then
                        For intCounter As Integer = 0 To CType(Me.grdManualInv.DataSource, DataView).Table.Rows.Count - 1
                            If CType(Me.grdManualInv.DataSource, DataView).Table.Rows(intCounter).Item(0).ToString <> "" Then
                                If CType(Me.grdManualInv.DataSource, DataView).Table.Rows.Count < 10 Then
                                    ' With fewer than 10 rows the ID is padded to two digits, so
                                    ' row 4 gives grdManualInv_ctl06_txtNewItemID (the grid's pager
                                    ' and header take ctl00 and ctl01). The loop keeps the ID of
                                    ' the last row whose first column is not empty.
                                    Session("gs_MIFocusID") = "grdManualInv_ctl0" & CType(intCounter + 2, String) & "_txtNewItemID"
                                Else
                                    ' From 10 rows up the index is used unpadded, e.g. intCounter
                                    ' 10 gives grdManualInv_ctl12_txtNewItemID.
                                    Session("gs_MIFocusID") = "grdManualInv_ctl" & CType(intCounter + 2, String) & "_txtNewItemID"
                                End If
                            End If
                        Next

                    Else
                        ' Without a description, a target saved by the row scripts wins, and
                        ' otherwise focus falls back to this row's item box.
                        If hdnContrilIdToFocus.Value <> "" Then
                            Session("gs_MIFocusID") = hdnContrilIdToFocus.Value
                        Else
                            Session("gs_MIFocusID") = e.Item.ClientID & "_txtNewItemID"
                        End If
                    End If
                End If
            End If

            ' Changing the rate or the units calls chkAmountOnChange with this row's client prefix
            ' and the name of a sibling box, txtNewAmount for rate and txtNewRate for units.
            CType(e.Item.FindControl("txtNewRate"), TextBox).Attributes.Add("OnChange", ("javascript:chkAmountOnChange('" & uniqueid & "','new','txtNewAmount')"))

            CType(e.Item.FindControl("txtNewUnits"), TextBox).Attributes.Add("OnChange", ("javascript:chkAmountOnChange('" & uniqueid & "','new','txtNewRate')"))

            ' NumericOnly filters key presses in the numeric boxes, and its return value decides
            ' whether the key is accepted.
            CType(e.Item.FindControl("txtNewUnits"), TextBox).Attributes.Add("onkeypress", ("javascript:return NumericOnly(event)"))
            CType(e.Item.FindControl("txtNewRate"), TextBox).Attributes.Add("onkeypress", ("javascript:return NumericOnly(event)"))
            CType(e.Item.FindControl("txtNewAmount"), TextBox).Attributes.Add("onkeypress", ("javascript:return NumericOnly(event)"))
            CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Attributes.Add("onkeypress", ("javascript:return NumericOnly(event)"))

            ' A change to percent complete or tax rate stores the next box to focus (tax rate,
            ' then total) in hdnContrilIdToFocus and posts back as cmdAddItem with argument
            ' DontAddRow. The focus logic above reads that stored ID on the next binding.
            CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Attributes.Add("OnChange", ("javascript:document.getElementById('hdnContrilIdToFocus').value ='" & uniqueid & "'+ '_txtNewTaxPerc';return __doPostBack('cmdAddItem', 'DontAddRow');"))

            CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Attributes.Add("OnChange", ("javascript:document.getElementById('hdnContrilIdToFocus').value = '" & uniqueid & "'+ '_txtNewTotalAmt';return __doPostBack('cmdAddItem', 'DontAddRow');"))

            CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Attributes.Add("onkeypress", ("javascript:return NumericOnly(event)"))
            CType(e.Item.FindControl("txtNewTotalAmt"), TextBox).Attributes.Add("onkeypress", ("javascript:return NumericOnly(event)"))
        End If
    End Sub

    Private Sub grdManaulInv_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles grdManualInv.PageIndexChanged
        Try
            ' Edit mode is cleared before rebinding so no row stays in edit on the new page.
            grdManualInv.CurrentPageIndex = e.NewPageIndex
            grdManualInv.EditItemIndex = -1
            ' Any failure during the rebind is caught here with no message shown.
            fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex)
        Catch
        End Try
    End Sub

    Public Sub fp_PopulateManualInvoiceGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        Try
            ' Both branches end with CurrentPageIndex equal to PageNumber.
            If PageNumber = 0 Then
                grdManualInv.CurrentPageIndex = 0
            Else
                grdManualInv.CurrentPageIndex = PageNumber
            End If
            f_dtManInv = Session("MInvmyTable")
            ' Tables under 9 rows are padded to 10 by adding rows for indices RowCount to 9. For
            ' example, 3 existing rows gain indices 3 to 9, giving 10, while a table of exactly 9
            ' rows is left as it is.
            If f_dtManInv.Rows.Count < 9 Then
                Dim RowCount As Integer = f_dtManInv.Rows.Count
                For NumRows As Integer = RowCount To 9
                    Dim drNewRow As DataRow
                    drNewRow = f_dtManInv.NewRow()
                    drNewRow("ExpFlag") = False

                    ' ArrayNum ties the row to its position in the session lists.
                    drNewRow("ArrayNum") = NumRows
                    f_dtManInv.Rows.Add(drNewRow)
                    'add an entry to the arraylists also
                    fp_AddListEntry()
                    fs_MIDescription(NumRows) = ""
                    fs_MIAmt(NumRows) = ""
                    fs_PercentComplete(NumRows) = ""
                    fd_MITax(NumRows) = 0
                    fd_MITaxAmt(NumRows) = 0
                    fd_MITot(NumRows) = 0
                    fd_MIPercentCompleteToTal(NumRows) = 0
                    fb_ExpFlag(NumRows) = False
                    fs_ItemID(NumRows) = ""
                    fs_ItemType(NumRows) = ""
                    f_AL_IncomeAccountID(NumRows) = DBNull.Value
                    f_AL_ExpenseAccountID(NumRows) = DBNull.Value
                Next
            End If
            ' The page size comes from the rows selector and is set before binding.
            grdManualInv.PageSize = CInt(ddRows.SelectedValue)
            Dim dv As Data.DataView
            dv = f_dtManInv.DefaultView
            ' When a sort field is set, each call flips bToggle after applying it, so successive
            ' calls alternate between ASC and DESC, including calls made by paging.
            If sortField <> "" Then
                If ViewState("bToggle") = True Then
                    dv.Sort = sortField + " DESC "
                Else
                    dv.Sort = sortField + " ASC "
                End If
                ViewState("bToggle") = Not ViewState("bToggle") = True
            End If
            ' Binding the DefaultView raises ItemDataBound for each item, and that handler reads
            ' this same DataSource in edit mode.
            grdManualInv.DataSource = dv
            grdManualInv.DataBind()


        Catch ex As Exception

        End Try
    End Sub
End Class
