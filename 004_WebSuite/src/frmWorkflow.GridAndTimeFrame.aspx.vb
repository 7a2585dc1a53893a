' Drives the workflow page's main grid and its time-frame filter. Columns 12 to 16 are rebound to
' different fields for each screen type, and row binding turns module codes into display labels,
' marks rows that have linked child records, and masks rate and amount under ViewState security
' flags. Row commands expand or collapse a nested child grid and fill the memo box, while delete
' commands check session permissions before removing a workflow record. Changing the time frame
' resolves the first day of the week, then normalises the date range, then reloads the grid
' through fp_getDetailsInGrid, which the refresh and delete paths also call.
Imports System.Data.OleDb
Imports System.Data.DataRow
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System.Web.HttpServerUtility
Imports System.Web
Imports System.Drawing.Color

Partial Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Rebinds the five shared columns at indexes 12 to 16 so that one grid can show time, expense,
    ''' purchase order, vendor bill, PTO or invoice rows. The column index, not the local name,
    ''' decides which field appears where, so an index must change if the grid's column order
    ''' changes.
    ''' </summary>
    Private Sub fp_CustomiseGridColumns(ByVal l_enTables As enWorkFlowScreens)
        Dim lo_ProjectID As BoundColumn
        Dim lo_ActIDOrExpID As BoundColumn
        Dim lo_UnitsOrHours As BoundColumn
        Dim lo_CostOrRate As BoundColumn
        Dim lo_Amount As BoundColumn

        lo_ProjectID = gridWorkFlow.Columns(12)
        lo_ActIDOrExpID = gridWorkFlow.Columns(13)
        lo_UnitsOrHours = gridWorkFlow.Columns(14)
        lo_CostOrRate = gridWorkFlow.Columns(15)
        lo_Amount = gridWorkFlow.Columns(16)

        ' Bindings and sort keys are cleared first so that a field from the previous screen type
        ' never stays on a column. Visibility is not reset here, so a value not handled below
        ' keeps each column's earlier visibility with an empty binding.
        lo_ProjectID.DataField = ""
        lo_ActIDOrExpID.DataField = ""
        lo_UnitsOrHours.DataField = ""
        lo_CostOrRate.DataField = ""
        lo_Amount.DataField = ""

        lo_ProjectID.SortExpression = ""
        lo_ActIDOrExpID.SortExpression = ""
        lo_UnitsOrHours.SortExpression = ""
        lo_CostOrRate.SortExpression = ""
        lo_Amount.SortExpression = ""

        Select Case l_enTables
            Case enWorkFlowScreens.TimeEntry, enWorkFlowScreens.ExpenseLog
                lo_ProjectID.DataField = "ProjectID"
                ' The project header comes from a session label, so it follows the site's custom
                ' naming, for example a label of Job gives "Job ID".
                lo_ProjectID.HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                lo_ProjectID.SortExpression = "ProjectID"
                lo_ProjectID.Visible = True

                If l_enTables = enWorkFlowScreens.ExpenseLog Then
                    lo_ActIDOrExpID.DataField = "ExpID"
                    lo_ActIDOrExpID.HeaderText = "Expense"

                    lo_UnitsOrHours.DataField = "Units"
                    lo_UnitsOrHours.HeaderText = "Units"
                    lo_CostOrRate.DataField = "Cost"
                    lo_CostOrRate.HeaderText = "Cost"
                Else
                    lo_ActIDOrExpID.DataField = "ActivityID"
                    lo_ActIDOrExpID.HeaderText = "Activity"

                    lo_UnitsOrHours.DataField = "Hours"
                    lo_UnitsOrHours.HeaderText = "Hours"
                    lo_CostOrRate.DataField = "Rate"
                    lo_CostOrRate.HeaderText = "Rate"
                End If
                ' Each sort key copies the data field chosen in the branch above, so expense rows
                ' sort by ExpID and time rows by ActivityID.
                lo_ActIDOrExpID.SortExpression = lo_ActIDOrExpID.DataField
                lo_ActIDOrExpID.Visible = True

                lo_UnitsOrHours.SortExpression = lo_UnitsOrHours.DataField
                lo_UnitsOrHours.Visible = True

                lo_CostOrRate.SortExpression = lo_CostOrRate.DataField
                lo_CostOrRate.Visible = True

                lo_Amount.DataField = "Amount"
                lo_Amount.HeaderText = "Amount"
                lo_Amount.SortExpression = "Amount"
                lo_Amount.Visible = True

            ' Purchase orders reuse the first column for the PO number and the second for the
            ' amount, and the last three columns are hidden.
            Case enWorkFlowScreens.Purchase_Order
                lo_ProjectID.DataField = "PONumber"
                lo_ProjectID.HeaderText = "PO Number"
                lo_ProjectID.SortExpression = "PONumber"
                lo_ProjectID.Visible = True

                lo_ActIDOrExpID.DataField = "Amount"
                lo_ActIDOrExpID.HeaderText = "Amount"
                lo_ActIDOrExpID.SortExpression = "Amount"
                lo_ActIDOrExpID.Visible = True

                lo_UnitsOrHours.Visible = False
                lo_CostOrRate.Visible = False
                lo_Amount.Visible = False
            Case enWorkFlowScreens.VendorBill
                lo_ProjectID.DataField = "BillNumber"
                lo_ProjectID.HeaderText = "Bill Number"
                lo_ProjectID.SortExpression = "BillNumber"
                lo_ProjectID.Visible = True

                lo_ActIDOrExpID.DataField = "Amount"
                lo_ActIDOrExpID.HeaderText = "Amount"
                lo_ActIDOrExpID.SortExpression = "Amount"
                lo_ActIDOrExpID.Visible = True

                lo_UnitsOrHours.Visible = False
                lo_CostOrRate.Visible = False
                lo_Amount.Visible = False
            ' PTO rows show only Hours, in the first column, and the other four columns are
            ' hidden.
            Case enWorkFlowScreens.PTO
                lo_ProjectID.DataField = "Hours"
                lo_ProjectID.HeaderText = "Hours"
                lo_ProjectID.SortExpression = "Hours"
                lo_ProjectID.Visible = True

                lo_ActIDOrExpID.Visible = False
                lo_UnitsOrHours.Visible = False
                lo_CostOrRate.Visible = False
                lo_Amount.Visible = False
            ' Invoices use four columns: invoice number, client, project and billed amount. The
            ' fifth column stays hidden.
            Case enWorkFlowScreens.Invoices
                lo_ProjectID.DataField = "TransactionInvNum"
                lo_ProjectID.HeaderText = "Inv#"
                lo_ProjectID.SortExpression = "TransactionInvNum"
                lo_ProjectID.Visible = True

                lo_ActIDOrExpID.DataField = "ClientID"
                lo_ActIDOrExpID.HeaderText = "Client ID"
                lo_ActIDOrExpID.SortExpression = "ClientID"
                lo_ActIDOrExpID.Visible = True

                lo_UnitsOrHours.DataField = "ProjectID"
                lo_UnitsOrHours.HeaderText = "Project ID"
                lo_UnitsOrHours.SortExpression = "ProjectID"
                lo_UnitsOrHours.Visible = True

                lo_CostOrRate.DataField = "TransactionInvBillAmt"
                lo_CostOrRate.HeaderText = "Amount"
                lo_CostOrRate.SortExpression = "TransactionInvBillAmt"
                lo_CostOrRate.Visible = True

                lo_Amount.Visible = False

            ' The combined view hides all five columns and leaves them with no binding, so their
            ' cells render empty.
            Case enWorkFlowScreens.All
                lo_ProjectID.DataField = ""
                lo_ProjectID.SortExpression = ""
                lo_ProjectID.Visible = False

                lo_ActIDOrExpID.DataField = ""
                lo_ActIDOrExpID.SortExpression = ""
                lo_ActIDOrExpID.Visible = False

                lo_UnitsOrHours.DataField = ""
                lo_UnitsOrHours.SortExpression = ""
                lo_UnitsOrHours.Visible = False

                lo_CostOrRate.DataField = ""
                lo_CostOrRate.SortExpression = ""
                lo_CostOrRate.Visible = False

                lo_Amount.DataField = ""
                lo_Amount.SortExpression = ""
                lo_Amount.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Reloads the main grid with no record ID and no target grid. In gridWorkFlow_ItemCommand, the
    ''' same call instead fills a nested child grid.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_getDetailsInGrid(False, "", False, Nothing)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_getDetailsInGrid(False, "", False, Nothing)
    End Sub

    ''' <summary>
    ''' Deletes only when the session grants delete rights. Without the rights to delete any record,
    ''' a user may delete only rows whose cell 4 matches their own user ID. A row owned by someone
    ''' else is left in place with no message.
    ''' </summary>
    Protected Sub gridWorkFlow_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridWorkFlow.DeleteCommand

        If Session("AllowDelete") = True Then
            If Session("AllowDeleteforAll") = False Then
                ' The comparison is trimmed and case-insensitive, so "jsmith " and "JSMITH" count
                ' as the same user.
                If e.Item.Cells(4).Text.ToUpper.Trim <> Session("gs_UserID").ToString.ToUpper.Trim Then
                    Exit Sub
                End If
            End If

            ' to delete the request for client 1 i.e. workflow grid visible properties to delete
            If source.id = "gridWorkFlow" Then
                ' The parent grid passes cells 11, 8 and 7 to gf_DeleteFromWorkFlow.
                gf_DeleteFromWorkFlow(e.Item.Cells(11).Text, False, e.Item.Cells(8).Text, e.Item.Cells(7).Text)
                'to delete the request for client 2 i.e. children grid visible properties to delete
            ElseIf source.id = "WorkflowGridChild1" Then
                ' The child grid reads the same three values one cell to the left of the parent
                ' grid's cells.
                gf_DeleteFromWorkFlow(e.Item.Cells(10).Text, False, e.Item.Cells(7).Text, e.Item.Cells(6).Text)
            End If

            ' After reloading, the stored selection and linked record ID are cleared and the grid
            ' selection is set to -1, so no selection refers to the deleted row.
            fp_getDetailsInGrid(False, "", False, Nothing)
            ViewState("RowSelected") = ""
            ViewState("LinkedRecordID") = ""
            gridWorkFlow.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Expands or collapses a row's nested grid by swapping the plus and minus images and setting
    ''' the child grid's CSS display. An image that is neither the plus nor the minus picture is
    ''' left unchanged and the grid is not toggled.
    ''' </summary>
    Protected Sub gridWorkFlow_ItemCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridWorkFlow.ItemCommand

        If Not CType(e.Item.FindControl("ImageP"), ImageButton) Is Nothing Then

            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif"
                CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Style("display") = "block"

            ElseIf CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
                CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Style("display") = "none"

            End If

            If Not CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid) Is Nothing Then

                ' DataGrid renders empty cells as &nbsp;, which is stripped so an empty memo shows
                ' as blank.
                txtMemo.Text = CRTF2Text(e.Item.Cells(10).Text.Trim).ToString.Replace("&nbsp;", "")
                ' Cell 8 holds the key that child workflow rows point at through LinkedRecordID,
                ' as the count query in gridWorkFlow_ItemDataBound shows. This call loads those
                ' rows into this row's child grid, and it runs on collapse as well as on expand.
                fp_getDetailsInGrid(False, e.Item.Cells(8).Text.Trim, True, CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid))
                ' Child rows are bound without gridWorkFlow_ItemDataBound, so their module codes
                ' in cell 2 are translated here with the same mapping the parent grid uses for
                ' cell 3.
                For i As Integer = 0 To CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items.Count - 1
                    If CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items.Count > 0 Then
                        If CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "8" Then
                            CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = Session("TECustomLabel").ToString
                        ElseIf CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "7" Then
                            CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = Session("ELCustomLabel").ToString
                        ElseIf CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "11" Then
                            CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = Session("VNDRCustonLabel") & " Bills"
                        ElseIf CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "15" Then
                            CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = Session("PurchaseOrder_CustomLabel").ToString
                        ElseIf CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "9" Then
                            CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "Invoice"
                        ElseIf CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "16" Then
                            CType(e.Item.FindControl("WorkflowGridChild1"), DataGrid).Items(i).Cells(2).Text = "PTO"
                        End If
                    End If
                Next


            End If
        End If

    End Sub

    Private Sub fp_fillChildGrid(ByVal pID As String, ByVal grdObj As DataGrid)

    End Sub

    ''' <summary>
    ''' Replaces the numeric module code in cell 3 with a display label: 8 is time entry, 7 is
    ''' expense log, 11 is vendor bills, 15 is purchase order, 9 is Invoice and 16 is PTO. The first
    ''' four labels come from session values. Any other code is shown as it stands.
    ''' </summary>
    Protected Sub gridWorkFlow_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridWorkFlow.ItemDataBound

        'Add the behaviour for module name
        If e.Item.Cells(3).Text = "8" Then
            e.Item.Cells(3).Text = Session("TECustomLabel").ToString
        ElseIf e.Item.Cells(3).Text = "7" Then
            e.Item.Cells(3).Text = Session("ELCustomLabel").ToString
        ElseIf e.Item.Cells(3).Text = "11" Then
            e.Item.Cells(3).Text = Session("VNDRCustonLabel") & " Bills"
        ElseIf e.Item.Cells(3).Text = "15" Then
            e.Item.Cells(3).Text = Session("PurchaseOrder_CustomLabel").ToString
        ElseIf e.Item.Cells(3).Text = "9" Then
            e.Item.Cells(3).Text = "Invoice"
        ElseIf e.Item.Cells(3).Text = "16" Then
            e.Item.Cells(3).Text = "PTO"
        End If

        ' The link lookup and the masking run only for data rows, so header and footer rows are
        ' skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then

            Dim child As Object
            ' Counts the workflow records linked to this row. Single quotes in the key are
            ' doubled, so a key such as O'Brien is matched as literal text inside the SQL string.
            child = gf_ExecuteQueryScalar("SELECT Count(LinkedRecordID) FROM Workflow WHERE LinkedRecordID = '" & Trim(e.Item.Cells(8).Text).Replace("'", "''") & "' ;", Session("cnGlobal"))


            ' A row with at least one linked record gets the plus image, which
            ' gridWorkFlow_ItemCommand later toggles to minus.
            If CInt(child) > 0 Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
            End If

            ' An empty module cell renders as "&nbsp;", and for such a row the image's client-side
            ' onclick handler is removed.
            If e.Item.Cells(3).Text = "&nbsp;" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Attributes.Remove("onclick")
            End If

            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Or CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Enabled = True
            End If

            ' Cells 15 and 16 are the Rate and Amount columns set up by fp_CustomiseGridColumns
            ' for time entries. When module 8 is filtered and the hide flag is True, each cell
            ' shows "-" with a tooltip explaining why.
            If cmbModuleId.SelectedValue = "8" Then
                If Me.ViewState("TEHideShowRate") = True Then
                    e.Item.Cells(15).Text = "-"
                    e.Item.Cells(16).Text = "-"
                    e.Item.Cells(15).ToolTip = "Cannot show Rate due to security."
                    e.Item.Cells(16).ToolTip = "Cannot show Amount due to security."
                End If
            End If

            If cmbModuleId.SelectedValue = "7" Then
                ' The expense flag works the other way round from the time-entry flag: values are
                ' masked when ELShowRate is False, whereas time-entry values are masked when
                ' TEHideShowRate is True.
                If Me.ViewState("ELShowRate") = False Then
                    e.Item.Cells(15).Text = "-"
                    e.Item.Cells(16).Text = "-"
                    e.Item.Cells(15).ToolTip = "Cannot show Rate due to security."
                    e.Item.Cells(16).ToolTip = "Cannot show Amount due to security."
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sets fs_FirstDay, the VB Weekday number of the first day of the week, used by the bi-weekly
    ''' calculation in fp_SetDate. Because ls_temp is "MONDAY", the result is "2".
    ''' </summary>
    Private Sub fp_GetDefaults()
        Dim ls_temp As String

        fs_FirstDay = "2" '(Monday)
        ls_temp = "MONDAY"
        If Trim(ls_temp) = "" Then
            fs_FirstDayStr = "SUNDAY"
        Else
            fs_FirstDayStr = ls_temp
        End If

        ' Weekday numbering starts at 1 for Sunday, so MONDAY is 2 and SATURDAY is 7. Any name not
        ' listed, including SUNDAY, gives 1.
        Select Case fs_FirstDayStr
            Case "MONDAY"
                fs_FirstDay = "2"
            Case "TUESDAY"
                fs_FirstDay = "3"
            Case "WEDNESDAY"
                fs_FirstDay = "4"
            Case "THURSDAY"
                fs_FirstDay = "5"
            Case "FRIDAY"
                fs_FirstDay = "6"
            Case "SATURDAY"
                fs_FirstDay = "7"
            Case Else
                fs_FirstDay = "1"
        End Select

    End Sub
    ''' <summary>
    ''' Shows or hides the end date for the selected time frame. Only BI-WEEKLY and SEMI-MONTHLY
    ''' rewrite the dates, snapping them to a whole pay period. fs_FirstDay must already be set,
    ''' which is why the handler below calls fp_GetDefaults first.
    ''' </summary>
    Private Sub fp_SetDate()
        Dim li_days As Short
        Dim ls_strdate As String
        Dim ldt_start As DateTime
        Dim ldt_end As DateTime

        Select Case cmbTimeFrame.Text.Trim.ToUpper
            Case "DAY"
                Me.lblTo.Visible = False
                Me.dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "WEEK"
                Me.lblTo.Visible = False
                Me.dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "MONTH"
                Me.lblTo.Visible = False
                Me.dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "ALL"
                Me.lblTo.Visible = False
                Me.dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "YEAR"
                Me.lblTo.Visible = False
                Me.dateTo.Visible = False
                lblFrom.Text = "Period Incl:"
            Case "CUSTOM"
                Me.lblTo.Visible = True
                Me.dateTo.Visible = True
                lblFrom.Text = "Period From:"
            ' A bi-weekly period runs 14 days, starting on the most recent first-day-of-week on or
            ' before the From date.
            Case "BI-WEEKLY"
                ls_strdate = ""
                Me.lblTo.Visible = True
                Me.dateTo.Visible = True
                lblFrom.Text = "Period From:"
                If (dateFrom.Text & "") <> "" Then
                    ls_strdate = dateFrom.Text.Trim
                End If
                ' With no From date, the date is local midnight shifted to UTC. Where the UTC
                ' offset is positive, its short date can be the previous calendar day.
                If ls_strdate = "" Then ls_strdate = TimeZone.CurrentTimeZone.ToUniversalTime(Today).ToShortDateString

                ' li_days is the signed step to the week's first day. With Monday as 2, a
                ' Wednesday (4) gives -2 and moves back two days. A Sunday (1) gives +1, which
                ' lands on the next day, so 7 more days are subtracted to reach the previous
                ' Monday.
                If Weekday(ls_strdate) <> fs_FirstDay Then
                    li_days = -1 * (Weekday(ls_strdate) - fs_FirstDay)
                    ls_strdate = DateAdd(DateInterval.Day, li_days, CDate(ls_strdate))
                    If li_days > 0 Then
                        ls_strdate = DateAdd(DateInterval.Day, -7, CDate(ls_strdate))
                    End If
                End If
                dateFrom.Text = ls_strdate
                ' Adding 13 days makes the end date inclusive, so a period from Monday the 1st
                ' ends on Sunday the 14th.
                dateTo.Text = DateAdd("d", 13, CDate(ls_strdate))

            ' A semi-monthly period runs either from the 1st to the 15th or from the 16th to the
            ' last day of the month.
            Case "SEMI-MONTHLY"
                Me.lblTo.Visible = True
                Me.dateTo.Visible = True
                lblFrom.Text = "Period From:"

                If dateFrom.Text.Trim = "" Then
                    dateFrom.Text = TimeZone.CurrentTimeZone.ToUniversalTime(Today).ToShortDateString
                End If
                ' DateTime.Parse uses the server culture and raises an exception when the From
                ' text is not a date.
                ldt_start = DateTime.Parse(dateFrom.Text.Trim)
                ' For the second half of a month, the start moves to the 16th. The end adds one
                ' month and subtracts 16 days, which lands on the last day of the month: a start
                ' of 16 January gives 16 February, then 31 January. A start of 16 April gives 30
                ' April.
                If ldt_start.Day > 15 Then
                    ldt_start = ldt_start.AddDays(16 - ldt_start.Day)
                    ldt_end = ldt_start
                    ldt_end = ldt_end.AddMonths(1).AddDays(-16)

                Else
                    ' For the first half of a month, the start moves back to the 1st and the end
                    ' is 14 days later, which is the 15th.
                    ldt_start = ldt_start.AddDays(1 - ldt_start.Day)
                    ldt_end = ldt_start.AddDays(14)
                End If
                dateFrom.Text = ldt_start
                dateTo.Text = ldt_end
        End Select
    End Sub

    ''' <summary>
    ''' The call order matters: fs_FirstDay must be resolved before fp_SetDate uses it, and the
    ''' dates must be set before the grid reloads with them.
    ''' </summary>
    Protected Sub cmbTimeFrame_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTimeFrame.SelectedIndexChanged
        fp_GetDefaults()
        fp_SetDate()

        fp_getDetailsInGrid(False, "", False, Nothing)

    End Sub
End Class
