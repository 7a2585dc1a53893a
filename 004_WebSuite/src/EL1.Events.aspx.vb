' Connects EL1's expense grid and toolbar links to shared helpers. Grid setup formats four numeric
' columns, and each render spans the footer. A row's delete button reuses the checkbox-driven
' delete path, then hides the edit panel. The attachment link opens a popup keyed by the current
' log ID. Each print link passes a report path to fp_PrintReport, which builds a selection formula
' from the view, key and period, then opens the viewer or alerts the returned error.
Imports WebSuite.mdlGProc
Imports System.IO
' Handlers for EL1's grid, attachment and print links, after the time card screen's (TC1_AJAX) handlers of the same names.
Partial Public Class EL1
    Inherits System.Web.UI.Page

    ' Units, cost, charge and foreign amount columns (the cells ItemDataBound reformats).
    Private Sub gridEL_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEL.Init
        gf_ApplyDecimalFormatterToGridColumn(New Object() {gridEL.Columns(7), gridEL.Columns(9), gridEL.Columns(10), gridEL.Columns(18)}, New Object() {"Unit", "Rate", "Amount", "Amount"}, False)
    End Sub

    Private Sub gridEL_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEL.PreRender
        gp_SpanDataGridFooter(gridEL)
    End Sub

    ' The row's delete button deletes that row (fp_DeleteEL deletes the ticked rows and refreshes the grid).
    Private Sub gridEL_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEL.DeleteCommand
        ' Any rows already ticked are deleted along with this one.
        CType(e.Item.FindControl("chkSelected"), CheckBox).Checked = True
        fp_DeleteEL()
        fp_HideEditPanel(True)
    End Sub

    Private Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click, cmdAttachFiles.Click
        ' Until the log has an ID, no attachment window opens.
        If txtELID.Text.Trim = "" Then Exit Sub
        ' The ID is URL-encoded and then JavaScript-string-encoded, so it stays inside both the
        ' query string and the script literal.
        ClientScript.RegisterClientScriptBlock(GetType(EL1), "MyWin", "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" &
            HttpUtility.JavaScriptStringEncode(Server.UrlEncode(txtELID.Text.Trim)) & "&Type=" & CInt(FileAttachmentEntryType.ExpenseLog) &
            "','FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1,width=630');Wnd.focus();</script>")
    End Sub

    Private Sub lnkPrintEL1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL1.Click
        fp_PrintReport("Employee\Employee Expenses.rpt")
    End Sub
    Private Sub lnkPrintEL3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL3.Click
        fp_PrintReport("Project\Project Expense.rpt")
    End Sub
    Private Sub lnkPrintEL4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL4.Click
        fp_PrintReport("Project\Project Expense(with memo).rpt")
    End Sub
    Private Sub lnkPrintEL5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintEL5.Click
        fp_PrintReport("Project\Project Expense by Expense Code.rpt")
    End Sub

    ' Prints the shown expense logs (the employee's or project's, over the chosen period) in the report viewer.
    Private Sub fp_PrintReport(ByVal ls_report As String)
        Dim lsFrom As String = "", lsTo As String = ""
        ' Doubling quotes keeps a key such as O'Hara inside the formula's single-quoted literal.
        Dim lsKey As String = Replace(txtEmpProj.Text.Trim, "'", "''")
        ' View 1 filters by project and every other view by employee. For example, key E1 in view
        ' 0 gives ({ExpenseLog.EmployeeID} = 'E1').
        Dim lsSelFormula As String = If(cmbViewBy.SelectedIndex = 1, "({ExpenseLog.ProjectID} = '", "({ExpenseLog.EmployeeID} = '") & lsKey & "')"
        If cmbPeriod.SelectedItem.Text <> "All" Then
            ' The period name and the date from the three drop-downs set lsFrom and lsTo.
            GetDateFilter(cmbPeriod.SelectedItem.Text, CDate(gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)), True, lsFrom, lsTo)
            ' Both bounds are inclusive and are written in the Date(yyyy, M, d) form.
            lsSelFormula &= " AND ({ExpenseLog.ELDate} >= Date(" & CDate(lsFrom).ToString("yyyy, M, d") & ") AND {ExpenseLog.ELDate} <= Date(" & CDate(lsTo).ToString("yyyy, M, d") & "))"
        End If
        Session("ls_SelFormula") = lsSelFormula
        Dim lsErr As String = gp_PrintReportNET("PV", Session("ReportsPath") & "\" & ls_report, lsSelFormula, 0, Nothing, Nothing, "", True)
        ' A non-empty return is treated as an error message to show.
        If lsErr <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(lsErr) & "'); </script>")
        Else
            ' The window name drops spaces and parentheses, so "Project Expense(with memo)"
            ' becomes "ProjectExpensewithmemo". Reprinting the same report reuses its window.
            ClientScript.RegisterClientScriptBlock(GetType(EL1), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & Path.GetFileNameWithoutExtension(ls_report).Replace(" ", "").Replace("(", "").Replace(")", "") & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
        End If
    End Sub

End Class
