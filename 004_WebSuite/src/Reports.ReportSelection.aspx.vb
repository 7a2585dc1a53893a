' Code-behind for the Reports page that reacts when a report is picked from lstreports. It first
' settles the report's name and stores it in Session("Report_Name"). It then uses that name to
' prepare the filter area: it enables date boxes and their option buttons, relabels the "all"
' options, and calls the flood_ methods that fill the id lists a report can filter on. Every Case
' calls ResetControls before its own changes, so each report's settings are applied on top of
' whatever that call sets. The handler reads Session keys holding the custom labels, ModuleTainted
' and CurrentModule, and writes Report_Name and, for one report, AgingAsOf.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData

Imports System.Collections.Generic
Imports System.Data.OleDb
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing
Imports System.Web

Partial Public Class Reports
    Inherits System.Web.UI.Page


#Region "Handles"

    ''' <summary>
    ''' Runs on each change of lstreports and maps the chosen report to one filter layout. The
    ''' Select Case has no Case Else, so a name that matches no label skips ResetControls and leaves
    ''' every control as it was after the previous selection.
    ''' </summary>
    Private Sub lstreports_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstreports.SelectedIndexChanged
        ' Starts empty so that, if nothing below assigns it, the Select Case matches no label and
        ' the handler changes nothing on the page.
        Dim rptName As String = String.Empty
        ' Compares five stored labels with their default words. The Case labels further down spell
        ' report names with those default words. Because Or rather than OrElse is used, all five
        ' Session lookups are always evaluated, even after one has already differed.
        If Session("gs_Project_CusLabels_0") <> "Project" Or Session("gs_Employee_CusLabels_0") <> "Employee" Or Session("EC_CustomLabel") <> "Expense" Or Session("Client_CustomLabel") <> "Client" Or Session("Activity_CustomLabel") <> "Activity" Then
            ' The visible list text can be trusted only when no label is customised. When some
            ' label differs and ModuleTainted is True, the name is taken by position instead.
            If Session("ModuleTainted") = True Then
                ' RetrieveNames gets the current module and the selected position, not the
                ' displayed text, so the Case matching below depends on what it returns for that
                ' pair.
                Session("Report_Name") = RetrieveNames(Session("CurrentModule"), lstreports.SelectedIndex)
                rptName = Session("Report_Name")
            Else
                ' Relies on an item being selected; SelectedItem is Nothing when SelectedIndex is
                ' -1, and reading Text from it would then throw.
                Session("Report_Name") = lstreports.SelectedItem.Text
                rptName = Session("Report_Name")
            End If
        Else
            ' With every label at its default, the displayed text is used directly, and it has to
            ' match a Case label word for word to have any effect.
            Session("Report_Name") = lstreports.SelectedItem.Text
            rptName = Session("Report_Name")
        End If

        ' Only the first Case whose label list contains rptName runs. A name that appears in two
        ' Case lists is handled by the earlier one alone.
        Select Case rptName


            ' The aging reports are the only ones here that open both date pairs together with
            ' client and project lists. They also rename the first and second date options to
            ' invoice and transaction dates.
            Case "Aging Report", "Aging Credit Balance", "Aging Report(120 Days)", "Aging With OverPayments", "Aging Summary", "Aging With Client Address"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                Date2a.Enabled = True
                Date2b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Invoice Dates"
                optDate2a.Enabled = True
                optdate2b.Enabled = True
                optDate2a.Text = "All Transaction Dates"
                ' The three "other" option labels are set only in this group, including the plain
                ' "All" for optOther3a, which other cases set to "All Managers" when they use it.
                optOther1a.Text = "All Clients"
                optOther2a.Text = "All Projects"
                optOther3a.Text = "All"
                flood_ProjectIds()
                flood_ClientIds()

            ' This is a single-date report: only Date1a and optDate1a are enabled, and the second
            ' date box of the pair stays as ResetControls left it.
            Case "Aging Report As of"
                ResetControls()
                Date1a.Enabled = True
                optDate1a.Enabled = True
                optDate1a.Text = "As Of"
                Date1a.Text = Today.Date
                ' The month, day and year drop-downs are selected by today's numbers converted to
                ' strings. For example, month 3 and day 5 select items whose values are "3" and
                ' "5", so their item values must be unpadded numbers for the assignment to
                ' succeed.
                ddFromMonth.SelectedValue = Today.Month
                ddFromDay.SelectedValue = Today.Day
                ddFromYear.SelectedValue = Today.Year
                ddFromMonth.Enabled = True
                ddFromDay.Enabled = True
                ddFromYear.Enabled = True
                FromLabel1.Enabled = True
                ' Enabling the previous-day, today and next-day links together with the drop-downs
                ' lets the single as-of date be stepped from the page.
                lnkFromPrevDay.Enabled = True
                lnkFromToday.Enabled = True
                lnkFromNextDay.Enabled = True
                flood_ClientIds()
                flood_ProjectIds()
                ' Stored after Date1a.Text is filled, so Session("AgingAsOf") holds today's date
                ' text at the moment the report is chosen, not any later edit of the box.
                Session("AgingAsOf") = Date1a.Text

            ' The master-file listings take no dates. After the reset they only fill the list of
            ' ids they filter on.
            Case "Activity Codes Master File(Billable)", "Activity Codes Master File(NonBillable)", "Activity Code Groups", "Activity Codes Master File"
                ResetControls()
                flood_ActivityIds()

            Case "Expense Code Master File(Billable)", "Expense Code Master File(NonBillable)", "Expense Codes"
                ResetControls()
                flood_ExpenseIds()


            ' Uses one date pair relabelled as invoice dates, and the employee list, whose "all"
            ' option reads "All Managers" for this report.
            Case "Project Manager Billing Analysis"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Invoice Dates"
                flood_EmployeeIds()
                ' Set after flood_EmployeeIds, so the label change comes after the list is filled
                ' for this report.
                optOther3a.Text = "All Managers"

            Case "Employee Default Bill Rates"
                ResetControls()
                flood_EmployeeIds()


            Case "Staff Performance", "Payroll Report"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_EmployeeIds()


            ' These journals and registers share one layout: the first date pair plus project and
            ' client lists, with the option labels left as ResetControls leaves them.
            Case "Write-Up,Write-Down Report by Project(Summary)", "Write-Up,Write-Down Report by Project(Details)", "Invoice Registry", "Tax Registry", "Cash Receipts Journal", "Cash Receipts Journal This Month", "Account Transaction Details"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()

            ' The employee variants of the write-up and write-down reports swap the project and
            ' client lists for the employee list. They call the flood method before enabling
            ' dates; the two steps are independent of each other.
            Case "Write-Up,Write-Down Report by Employee(Summary)", "Write-Up,Write-Down Report by Employee(Details)"
                ResetControls()
                flood_EmployeeIds()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True

            ' No date controls are enabled, so this report is filtered only by project.
            Case "Activity By Project(Detail)"
                ResetControls()

                flood_ProjectIds()
            Case "Unbilled Time", "UnBilled Expense"
                ResetControls()
                flood_ProjectIds()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True

            Case "Work In Progress Report (Summary)", "Work In Progress Report (Details)"
                ResetControls()
                flood_ProjectIds()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True

            ' Billing statements and schedules fill all three lists, and they present the employee
            ' list as managers through optOther3a.
            Case "Billing Statement by Client", "Billing Statement by Project", "Billing Schedule", "Percentage Billed"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()
                flood_EmployeeIds()
                optOther3a.Text = "All Managers"

            Case "Client Master File(List)", "Client Master File(Details)", "Client Account Summary"
                ResetControls()
                flood_ClientIds()

            ' Each fee schedule report fills its own schedule id list instead of the project,
            ' client or employee lists.
            Case "Service Fee Schedule"
                ResetControls()
                flood_SFScheduleIds()

            Case "Expense Fee Schedule"
                ResetControls()
                flood_EFScheduleIds()

            Case "Graph-Employee Billable Time", "Staff Performance by Project"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()

            Case "Graph-Employee Non-Billable Time"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_EmployeeIds()

            Case "Work In Hand Report"
                ResetControls()
                flood_ProjectIds()

            ' The only layout that fills both the activity list and the activity group list.
            Case "Grouped Activity Codes Master File"
                ResetControls()
                flood_ActivityIds()
                flood_ActivityGroupIds()

            ' All the time card and employee time reports share the first date pair with project
            ' and employee lists. "Bi-Weekly Compact Time Card" is listed here, so this Case
            ' handles that name before any later Case could.
            Case "Employee Time Card Summary", "Employee Time Card Summary(Weekly)", "Employee Time Card Summary(Bi-Weekly)", "Employee Time Card Summary(Monthly)", "Bi-Weekly Compact Time Card", "Bi-Weekly Time Card", "Employee Expense Report", "A-Hours B-Hours Comparison", "Time Verification with Memos", "Employee Vacation,Sick,and Holiday Comparison", "Employee Weekly Time by Department", "Employee Compensation Time"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()

            Case "Employee Master File(Details)"
                ResetControls()
                flood_EmployeeIds()

            Case "Project Time Details", "Project Time and Expense(With Memos)"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()

            ' Project management and master file reports use dates plus all three lists. The
            ' manager label below is set for most of the names in this group.
            Case "Project Billing Schedule", "Over-BudgetProjects", "Project Management Report", "Project Master File (List)", "Project Master File (Details)", "Project Time,Expenses and Account Details", "Project Account Summary", "Approved Time and Expense with Memos"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()
                flood_EmployeeIds()
                ' The two named reports here keep optOther3a's label as ResetControls left it.
                ' Every other report in this Case gets "All Managers".
                If rptName <> "Project Time,Expenses and Account Details" And rptName <> "Approved Time and Expense with Memos" Then
                    optOther3a.Text = "All Managers"
                End If

            ' Expense records use both date pairs: the first is relabelled for start dates and the
            ' second for expense dates.
            Case "Project Expense Records", "Project Expense Details"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                Date2a.Enabled = True
                Date2b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Start Dates"
                optDate2a.Enabled = True
                optdate2b.Enabled = True
                optDate2a.Text = "All Expense Dates"
                flood_ProjectIds()
                flood_ClientIds()
                flood_EmployeeIds()
            ' Budget comparison takes no dates and only the project filter.
            Case "Project Budget Comparison"
                ResetControls()
                flood_ProjectIds()

            Case "Project Summary by Activity", "Project Time and Expenses", "Project Time Records"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()

            ' Budgets have no dates but still use the employee list as a manager filter, so its
            ' label is changed to match.
            Case "Project Budgets"
                ResetControls()
                flood_ProjectIds()
                flood_EmployeeIds()
                optOther3a.Text = "All Managers"

            Case "Billed Time and Expense"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
            ' Expenses by client need only the first date pair and the client list.
            Case "Expenses By Client (Summary)", "Expenses By Client (Details)"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ClientIds()

            Case "Client Work in Progress"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()
                flood_EmployeeIds()
                optOther3a.Text = "All Managers"

            Case "Client Transactions"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()

            Case "Client Time and Expense"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()
                flood_EmployeeIds()
                optOther3a.Text = "All Managers"

            Case "Work in Hand By Client"
                ResetControls()
                flood_ClientIds()

            ' Client invoice, billing and balance summaries share dates plus the client list only.
            Case "Invoice Register By Client", "Monthly Billing Summary By Client", "Client Balances Summary"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ClientIds()

            ' No dates are enabled; the employee list serves as a manager filter, as its
            ' relabelled option shows.
            Case "Work in Hand By Project Manager"
                ResetControls()
                flood_EmployeeIds()
                optOther3a.Text = "All Managers"

            Case "A- Hours B-Hours Comparison By Project", "A- Hours B-Hours Comparison By Employee"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()

            ' Billing and cost reports all take one date pair and all three lists. Gross Margins
            ' alone also opens the second pair, as the check below handles.
            Case "Activity Billing per Project", "Billing and Cost(Monthly)", "Billing and Cost(Quartely)", "Billing and Cost(Yearly)", "Billing and Cost Summary(Monthly)", "Billing and Cost Summary(Quartely)", "Billing and Cost Summary(Yearly)", "Staff Billing", "Gross Margins"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                ' Only Gross Margins gets two labelled date ranges, one for invoices and one for
                ' time and expense dates. The other reports in this Case keep a single unlabelled
                ' range.
                If rptName = "Gross Margins" Then
                    optDate1a.Text = "All Invoice Dates"
                    ' Enabling the second pair here adds to the first pair enabled above; it does
                    ' not replace it.
                    optDate2a.Enabled = True
                    optdate2b.Enabled = True
                    optDate2a.Text = "All Time and Expense Dates"
                End If
                flood_ProjectIds()
                flood_EmployeeIds()
                flood_ClientIds()

            Case "Cash Receipts Year To Date Comparison"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()

            Case "Billing Analysis for Phased Projects", "Billing Statement for Phased Projects"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()

            Case "Expenses By Item"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
            Case "Billing Analysis By Client"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Invoice Dates"
                flood_ProjectIds()
                flood_ClientIds()
            Case "Client Time and Expense Summary"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_ClientIds()
                flood_EmployeeIds()

            ' Retainer and cash receipt reports by client relabel the first date option as pay
            ' dates and filter by project and client.
            Case "Retainer History By Client"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Pay Dates"
                flood_ProjectIds()
                flood_ClientIds()

            Case "Cash Receipts Journal By Client"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Pay Dates"
                flood_ProjectIds()
                flood_ClientIds()

            Case "Payroll Summary By Department"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_EmployeeIds()

            ' Collection letters take no dates and only the client filter.
            Case "Collection Letters"
                ResetControls()
                flood_ClientIds()

            ' Retainer Summary uses pay dates like the retainer history but fills only the client
            ' list.
            Case "Retainer Summary"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Pay Dates"
                flood_ClientIds()
            Case "Bi-Weekly Compact Time Card"
                ResetControls()
                flood_ProjectIds()
                flood_EmployeeIds()
            ' Unapproved time and expense opens the first date pair and all three id lists. It
            ' calls the flood methods in project, employee, client order, but each fills a
            ' separate list.
            Case "Employee Unapproved Time and Expense"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
                flood_ClientIds()
            Case "Employee Expenses By Item"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
            Case "Employee Vac,Sick and Holiday Hours"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
            ' The summary, overtime and extra hours reports share this same layout: one date pair
            ' and all three lists.
            Case "Time and Expense Summary"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
                flood_ClientIds()
            Case "Project Overtime Details"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
                flood_ClientIds()
            Case "Project Extra Hours"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
                flood_ClientIds()
            ' Same pay-date relabel as the other cash receipt reports, limited to project and
            ' client lists.
            Case "Cash Receipts By Client"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                optDate1a.Text = "All Pay Dates"
                flood_ProjectIds()
                flood_ClientIds()
            ' The detail and summary activity analyses below use the same layout: dates plus
            ' project and employee lists.
            Case "Activity Analysis By Project"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()

            Case "Activity Analysis Summary By Project"
                ResetControls()
                Date1a.Enabled = True
                Date1b.Enabled = True
                optDate1a.Enabled = True
                optdate1b.Enabled = True
                flood_ProjectIds()
                flood_EmployeeIds()
            Case "Grouped Activity Codes Master File"
                ResetControls()
                flood_ActivityIds()
                flood_ActivityGroupIds()
        End Select

    End Sub

#End Region

End Class
