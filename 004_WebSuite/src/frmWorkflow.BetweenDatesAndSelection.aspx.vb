' Works out the from and to dates of a report period from the time-frame choice and the two date
' boxes, and records which workflow row was picked in either the parent grid or a child grid.
' fp_GetBetweenDates returns its range through ByRef arguments. Some time frames also write the
' aligned range back into dateFrom and dateTo. The two selection handlers fill the same ViewState
' keys (RowSelected, LinkedRecordID, EntryType, WorkFlowType, EmpID) and txtMemo. Their column
' indexes differ by one between grids, so a layout change must be mirrored in both handlers.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports DBUtils
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    Public Sub fp_GetBetweenDates(ByRef pd_FromDate As String, ByRef pd_ToDate As String)
        '====================================================================================
        ' Procedure:            fp_GetBetweenDates
        ' Description:          Return from and to dates based on cmbTimeFrame.
        ' Created:              3/21/2001
        ' Arguments:            pd_FromDate:    From date, ByRef
        '                       pd_ToDate:      To date, ByRef
        '====================================================================================
        '=== Dimension variables.
        Dim ls_FromDate As String = "1/1/1980"
        Dim ls_ToDate As String = "1/1/2099"
        Dim li_Interval As Short
        Dim li_AdjBackward As Short
        Dim lo_FromDate As Date
        Dim lo_ToDate As Date

        ' Empty boxes are set to today first, so every case that reads a box has a date to parse,
        ' and the user then sees today in it.
        If dateFrom.Text = "" Then
            dateFrom.Text = Now().ToShortDateString
        End If
        If dateTo.Text = "" Then
            dateTo.Text = Now().ToShortDateString
        End If
        Try
            Select Case UCase(Trim(cmbTimeFrame.Text))
                Case "DAY"
                    ls_FromDate = dateFrom.Text
                    ls_ToDate = ls_FromDate
                Case "WEEK"
                    ls_FromDate = dateFrom.Text
                    '=== Adjust backwards to first day of week.
                    If Weekday(CDate(ls_FromDate), FirstDayOfWeek.Sunday) <> CInt(fs_FirstDay) Then
                        li_AdjBackward = -1 * (Weekday(CDate(ls_FromDate), FirstDayOfWeek.Sunday) - CInt(fs_FirstDay))
                        ls_FromDate = DateAdd(DateInterval.Day, li_AdjBackward, CDate(ls_FromDate))
                        ' A positive adjustment means the date fell before the first day in the
                        ' Sunday-based count, so the shift moved forward. For example, a Sunday
                        ' (1) with first day 2 moves to the next Monday, and the extra -7 pulls it
                        ' back to the Monday before.
                        If li_AdjBackward > 0 Then
                            ls_FromDate = DateAdd(DateInterval.Day, -7, CDate(ls_FromDate))
                        End If
                    End If

                    ' Unlike BI-WEEKLY, the aligned week is not written back into the date boxes.
                    ls_ToDate = DateAdd("d", 6, CDate(ls_FromDate))
                Case "MONTH"
                    ls_FromDate = dateFrom.Text
                    ls_ToDate = dateTo.Text
                    ' li_Interval is the day of the month minus one, so subtracting it lands on
                    ' the 1st. For example, 3/17 gives 16, then 3/1, and the next two steps give
                    ' 4/1 and then 3/31.
                    li_Interval = Val(CStr(DatePart(DateInterval.Day, CDate(ls_FromDate), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1
                    ls_FromDate = DateAdd(DateInterval.Day, -1 * (li_Interval), CDate(ls_FromDate))
                    ls_ToDate = DateAdd(DateInterval.Month, 1, CDate(ls_FromDate))
                    ls_ToDate = DateAdd(DateInterval.Day, -1, CDate(ls_ToDate))

                Case "YEAR"
                    ls_FromDate = dateFrom.Text
                    ls_ToDate = dateTo.Text
                    ' The year is taken from dateFrom only; dateTo is ignored. The long-month text
                    ' for the end date is parsed back by CDate below.
                    ls_FromDate = "1/1/" + CStr(Year(CDate(ls_FromDate)))
                    ls_ToDate = "December 31 " & CStr(Year(CDate(ls_FromDate)))
                Case "ALL"
                    ' The data-provider session value must be present, since ToString on a missing
                    ' value throws. Both spellings pass through CDate and MakeUSDATE below all the
                    ' same.
                    If Session("gs_DataProvider").ToString.ToUpper() = "SQL" Then
                        ls_FromDate = "Jan 01 1900"
                        ls_ToDate = "Jan 01 2099"
                    Else
                        ls_FromDate = "1/1/1900"
                        ls_ToDate = "1/1/2099"
                    End If
                Case "CUSTOM"
                    ls_FromDate = dateFrom.Text
                    ls_ToDate = dateTo.Text
                ' This uses the same week alignment as WEEK but spans 14 days (from plus 13). The
                ' result is written back so the page shows the aligned period.
                Case "BI-WEEKLY"
                    ls_FromDate = dateFrom.Text
                    '=== Adjust backwards to first day of week.
                    If Weekday(CDate(ls_FromDate), FirstDayOfWeek.Sunday) <> CInt(fs_FirstDay) Then
                        li_AdjBackward = -1 * (Weekday(CDate(ls_FromDate), FirstDayOfWeek.Sunday) - CInt(fs_FirstDay))
                        ls_FromDate = DateAdd(DateInterval.Day, li_AdjBackward, CDate(ls_FromDate))
                        If li_AdjBackward > 0 Then
                            ls_FromDate = DateAdd(DateInterval.Day, -7, CDate(ls_FromDate))
                        End If
                    End If

                    ls_ToDate = DateAdd("d", 13, CDate(ls_FromDate))
                    dateFrom.Text = ls_FromDate
                    dateTo.Text = ls_ToDate
                Case "SEMI-MONTHLY"
                    lblTo.Visible = True
                    dateTo.Visible = True
                    lblFrom.Text = "Period From:"

                    lo_FromDate = DateTime.Parse(dateFrom.Text)

                    ' Days 1 to 15 form the first half and 16 to the end of the month the second.
                    If lo_FromDate.Day > 15 Then
                        '=== We are in the second half
                        '=== Adjust date to first day of second half
                        lo_FromDate = lo_FromDate.AddDays(16 - lo_FromDate.Day)
                        lo_ToDate = lo_FromDate
                        '=== Increase month by 1
                        lo_ToDate = lo_ToDate.AddMonths(1)
                        '=== Back 16 days (last day of the month)
                        lo_ToDate = lo_ToDate.AddDays(-16)
                    Else
                        '=== Adjust date to first day of first half
                        lo_FromDate = lo_FromDate.AddDays(1 - lo_FromDate.Day)
                        ' The first half always ends on the 15th (the 1st plus 14 days).
                        lo_ToDate = lo_FromDate.AddDays(14)
                    End If
                    ' The dates are converted to text by implicit conversion, then read back so
                    ' the shared formatting step below handles them like the other cases.
                    dateFrom.Text = lo_FromDate
                    dateTo.Text = lo_ToDate
                    ls_FromDate = dateFrom.Text
                    ls_ToDate = dateTo.Text
            End Select
            ' Every successful path reaches here, and both values are parsed again and passed to
            ' MakeUSDATE before being returned.
            ls_FromDate = MakeUSDATE(CDate(ls_FromDate), False)
            ls_ToDate = MakeUSDATE(CDate(ls_ToDate), False)
            ' Exit Sub inside Try still runs the Finally block, which is what copies the results
            ' to the ByRef arguments.
            Exit Sub
        Catch ex As Exception
            Throw
        Finally
            ' If a date fails to parse, the exception is passed on to the caller; these still receive
            ' whatever was set so far, possibly the 1980 and 2099 defaults, not formatted by MakeUSDATE.
            pd_FromDate = ls_FromDate
            pd_ToDate = ls_ToDate

        End Try

    End Sub
    Public Sub WrkFlowGridChild_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This handler acts only for the grid with ID WorkflowGridChild1; it does nothing for any
        ' other sender.
        If CType(sender, System.Web.UI.WebControls.DataGrid).ID = "WorkflowGridChild1" Then
            ViewState("RowSelected") = "ChildGrid"
            ' The child grid's columns sit one position to the left of the parent grid's (memo 9,
            ' link 7, type 2, workflow 6, employee 4).
            txtMemo.Text = CRTF2Text((CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(9).Text).Replace("&nbsp;", ""))
            ViewState("LinkedRecordID") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(7).Text
            ' EntryType starts as the raw cell text and is replaced by an enWorkFlowScreens value
            ' only when the text matches one of the labels below. Otherwise the raw text stays.
            ViewState("EntryType") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(2).Text
            ViewState("WorkFlowType") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(6).Text
            ViewState("EmpID") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(4).Text
            If CType(sender, DataGrid).SelectedItem.Cells(2).Text = Session("TECustomLabel").ToString Then
                ViewState("EntryType") = enWorkFlowScreens.TimeEntry
            ElseIf CType(sender, DataGrid).SelectedItem.Cells(2).Text = Session("ELCustomLabel").ToString Then
                ViewState("EntryType") = enWorkFlowScreens.ExpenseLog
            ElseIf CType(sender, DataGrid).SelectedItem.Cells(2).Text = Session("VNDRCustonLabel") & " Bills" Then
                ViewState("EntryType") = enWorkFlowScreens.VendorBill
            ElseIf CType(sender, DataGrid).SelectedItem.Cells(2).Text = Session("PurchaseOrder_CustomLabel").ToString Then
                ViewState("EntryType") = enWorkFlowScreens.Purchase_Order
            ElseIf CType(sender, DataGrid).SelectedItem.Cells(2).Text = "Invoice" Then
                ViewState("EntryType") = enWorkFlowScreens.Invoices
            ElseIf CType(sender, DataGrid).SelectedItem.Cells(2).Text = "PTO" Then
                ViewState("EntryType") = enWorkFlowScreens.PTO
            End If

        End If
    End Sub
    Private Sub gridWorkFlow_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridWorkFlow.PreRender
        ' This runs on every render of the parent grid, after any binding done earlier in the
        ' request.
        Call gp_SpanDataGridFooter(gridWorkFlow)
    End Sub

    Protected Sub gridWorkFlow_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridWorkFlow.SelectedIndexChanged
        ' This handler mirrors the child handler but uses the parent grid's column positions, and
        ' it marks the selection as ParentGrid so later code can tell which grid it came from.
        ViewState("RowSelected") = "ParentGrid"
        ViewState("LinkedRecordID") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(8).Text
        ViewState("EntryType") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(3).Text
        ViewState("WorkFlowType") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(7).Text
        ViewState("EmpID") = CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(5).Text
        ' DataGrid renders empty cells as &nbsp;, which is stripped before conversion.
        txtMemo.Text = CRTF2Text((CType(sender, System.Web.UI.WebControls.DataGrid).SelectedItem.Cells(10).Text).Replace("&nbsp;", ""))
        ' The same label matching as in the child handler, applied to column 3. Text that matches
        ' no label leaves the raw cell text in EntryType.
        If CType(sender, DataGrid).SelectedItem.Cells(3).Text = Session("TECustomLabel").ToString Then
            ViewState("EntryType") = enWorkFlowScreens.TimeEntry
        ElseIf CType(sender, DataGrid).SelectedItem.Cells(3).Text = Session("ELCustomLabel").ToString Then
            ViewState("EntryType") = enWorkFlowScreens.ExpenseLog
        ElseIf CType(sender, DataGrid).SelectedItem.Cells(3).Text = Session("VNDRCustonLabel") & " Bills" Then
            ViewState("EntryType") = enWorkFlowScreens.VendorBill
        ElseIf CType(sender, DataGrid).SelectedItem.Cells(3).Text = Session("PurchaseOrder_CustomLabel").ToString Then
            ViewState("EntryType") = enWorkFlowScreens.Purchase_Order
        ElseIf CType(sender, DataGrid).SelectedItem.Cells(3).Text = "Invoice" Then
            ViewState("EntryType") = enWorkFlowScreens.Invoices
        ElseIf CType(sender, DataGrid).SelectedItem.Cells(3).Text = "PTO" Then
            ViewState("EntryType") = enWorkFlowScreens.PTO
        End If

    End Sub
End Class
