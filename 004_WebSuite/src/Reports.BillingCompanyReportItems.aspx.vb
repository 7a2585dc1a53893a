' Fills the report list on the Reports page for the Billing and Company modules. Each routine
' first resets colours, disables its own module link, records itself in Session("CurrentModule")
' and clears lstreports before adding captions. If any of the custom labels it checks differs from
' its default, the captions use those labels and StoreNames keeps each report's default name under
' its list index. In that case Report_Name comes from RetrieveNames at index 0 and ModuleTainted
' is True; otherwise plain default captions are listed and Report_Name is later taken from the
' selected caption. fp_CheckMainSecurity then decides between normal control setup and
' fp_ImplementMainSecurity.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Security.Cryptography
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class Reports
    Inherits System.Web.UI.Page

#Region "Company Module"

    ''' <summary>
    ''' Each StoreNames index equals the item's position in lstreports (0 to 19), so adding or
    ''' reordering a report means editing both branches in the same order and renumbering the
    ''' indices.
    ''' </summary>
    Private Sub billing_ReportItems()
        fp_ResetColor()
        LinkButtonBilling.Enabled = False
        lblReports.Text = "Billing Reports:"
        ' CurrentModule is the key passed to every StoreNames and RetrieveNames call below, so it
        ' must be set before the first StoreNames.
        Session("CurrentModule") = "billing_ReportItems"
        lstreports.Items.Clear()
        ' Or evaluates all four comparisons, and one differing label is enough to take the
        ' labelled branch; for example, with only the project label set to "Job", the employee,
        ' client and expense captions still show their default words.
        If (Session("gs_Project_CusLabels_0") <> "Project") Or (Session("Client_CustomLabel") <> "Client") Or (Session("gs_Employee_CusLabels_0") <> "Employee") Or (Session("EC_CustomLabel") <> "Expense") Then
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Manager Billing Analysis")
            ' The stored name is always the fixed default text, never the caption; with project
            ' label "Job" the list shows "Job Manager Billing Analysis" while index 0 holds
            ' "Project Manager Billing Analysis".
            StoreNames(Session("CurrentModule"), 0, "Project Manager Billing Analysis")

            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Default Bill Rates")
            StoreNames(Session("CurrentModule"), 1, "Employee Default Bill Rates")

            lstreports.Items.Add("Write-Up,Write-Down Report by " & Session("gs_Project_CusLabels_0") & "(Summary)")
            StoreNames(Session("CurrentModule"), 2, "Write-Up,Write-Down Report by Project(Summary)")

            lstreports.Items.Add("Write-Up,Write-Down Report by " & Session("gs_Project_CusLabels_0") & "(Details)")
            StoreNames(Session("CurrentModule"), 3, "Write-Up,Write-Down Report by Project(Details)")

            lstreports.Items.Add("Write-Up,Write-Down Report by " & Session("gs_Employee_CusLabels_0") & "(Summary)")
            StoreNames(Session("CurrentModule"), 4, "Write-Up,Write-Down Report by Employee(Summary)")

            lstreports.Items.Add("Write-Up,Write-Down Report by " & Session("gs_Employee_CusLabels_0") & "(Details)")
            StoreNames(Session("CurrentModule"), 5, "Write-Up,Write-Down Report by Employee(Details)")

            lstreports.Items.Add("Invoice Registry")
            StoreNames(Session("CurrentModule"), 6, "Invoice Registry")

            lstreports.Items.Add("Unbilled Time")
            StoreNames(Session("CurrentModule"), 7, "Unbilled Time")

            lstreports.Items.Add("UnBilled Expense")
            StoreNames(Session("CurrentModule"), 8, "UnBilled Expense")

            lstreports.Items.Add("Work In Progress Report (Summary)")
            StoreNames(Session("CurrentModule"), 9, "Work In Progress Report (Summary)")

            lstreports.Items.Add("Work In Progress Report (Details)")
            StoreNames(Session("CurrentModule"), 10, "Work In Progress Report (Details)")

            lstreports.Items.Add("Billing Statement by " & Session("Client_CustomLabel"))
            StoreNames(Session("CurrentModule"), 11, "Billing Statement by Client")

            lstreports.Items.Add("Billing Statement by " & Session("gs_Project_CusLabels_0"))
            StoreNames(Session("CurrentModule"), 12, "Billing Statement by Project")

            lstreports.Items.Add("Billing Schedule")
            StoreNames(Session("CurrentModule"), 13, "Billing Schedule")

            lstreports.Items.Add("Percentage Billed")
            StoreNames(Session("CurrentModule"), 14, "Percentage Billed")

            lstreports.Items.Add("Tax Registry")
            StoreNames(Session("CurrentModule"), 15, "Tax Registry")

            lstreports.Items.Add("Approved Time and " & Session("EC_CustomLabel") & " with Memos")
            StoreNames(Session("CurrentModule"), 16, "Approved Time and Expense with Memos")

            lstreports.Items.Add("Billed Time and " & Session("EC_CustomLabel"))
            StoreNames(Session("CurrentModule"), 17, "Billed Time and Expense")

            ' The plural is formed by appending "s" to the label, so "Job" becomes "Billing
            ' Analysis for Phased Jobs".
            lstreports.Items.Add("Billing Analysis for Phased " & Session("gs_Project_CusLabels_0") & "s")
            StoreNames(Session("CurrentModule"), 18, "Billing Analysis for Phased Projects")

            lstreports.Items.Add("Billing Statement for Phased " & Session("gs_Project_CusLabels_0") & "s")
            StoreNames(Session("CurrentModule"), 19, "Billing Statement for Phased Projects")
            ' Report_Name is set here from the stored default name of index 0, because the caption
            ' at that position may not be a real report name.
            Session("Report_Name") = RetrieveNames(Session("CurrentModule"), 0)
            ' True makes the later check skip overwriting Report_Name with the selected caption's
            ' text.
            Session("ModuleTainted") = True
        Else
            ' These captions are identical to the names stored in the labelled branch, which is
            ' why the selected item's text can serve directly as the report name.
            lstreports.Items.Add("Project Manager Billing Analysis")
            lstreports.Items.Add("Employee Default Bill Rates")
            lstreports.Items.Add("Write-Up,Write-Down Report by Project(Summary)")
            lstreports.Items.Add("Write-Up,Write-Down Report by Project(Details)")
            lstreports.Items.Add("Write-Up,Write-Down Report by Employee(Summary)")
            lstreports.Items.Add("Write-Up,Write-Down Report by Employee(Details)")
            lstreports.Items.Add("Invoice Registry")
            lstreports.Items.Add("Unbilled Time")
            lstreports.Items.Add("UnBilled Expense")
            lstreports.Items.Add("Work In Progress Report (Summary)")
            lstreports.Items.Add("Work In Progress Report (Details)")
            lstreports.Items.Add("Billing Statement by Client")
            lstreports.Items.Add("Billing Statement by Project")
            lstreports.Items.Add("Billing Schedule")
            lstreports.Items.Add("Percentage Billed")
            lstreports.Items.Add("Tax Registry")
            lstreports.Items.Add("Approved Time and Expense with Memos")
            lstreports.Items.Add("Billed Time and Expense")
            lstreports.Items.Add("Billing Analysis for Phased Projects")
            lstreports.Items.Add("Billing Statement for Phased Projects")
            Session("ModuleTainted") = False
        End If
        ' This is cleared on every module load, whichever branch ran.
        Session("FromNavigator") = False
        ' When this returns False, the normal control setup below runs; otherwise
        ' fp_ImplementMainSecurity("Billing") is called and none of the setup below runs.
        If Not fp_CheckMainSecurity("Billing") Then
            ResetControls()
            EnableControls()
            ' Selecting index 0 before reading SelectedItem keeps SelectedItem from being Nothing;
            ' either branch leaves 20 items in the list.
            lstreports.SelectedIndex = 0
            ' Only the default branch leaves captions equal to report names; in the labelled
            ' branch Report_Name was already set from RetrieveNames.
            If Session("ModuleTainted") = False Then
                Session("Report_Name") = lstreports.SelectedItem.Text
            End If
            ' These Billing-specific settings come after ResetControls and EnableControls, so they
            ' are the last values applied to the date controls and their captions.
            Date1a.Enabled = True
            Date1b.Enabled = True
            optDate1a.Enabled = True
            optdate1b.Enabled = True
            optDate1a.Text = "All Invoice Dates"
            flood_EmployeeIds()
            optOther3a.Text = "All Managers"
        Else
            fp_ImplementMainSecurity("Billing")
        End If
    End Sub

    ''' <summary>
    ''' The Company list follows the same pattern with 12 reports at indices 0 to 11, keyed by
    ''' "company_ReportItems".
    ''' </summary>
    Private Sub company_ReportItems()
        fp_ResetColor()
        LinkButtonCompany.Enabled = False
        lblReports.Text = "Company Reports:"
        Session("CurrentModule") = "company_ReportItems"
        lstreports.Items.Clear()

        ' This check uses the Activity label instead of the Client label, so a customised client
        ' label alone leaves the Company list in its default form.
        If (Session("EC_CustomLabel") <> "Expense") Or (Session("gs_Employee_CusLabels_0") <> "Employee") Or (Session("Activity_CustomLabel") <> "Activity") Or (Session("gs_Project_CusLabels_0") <> "Project") Then
            lstreports.Items.Add("Service Fee Schedule")
            StoreNames(Session("CurrentModule"), 0, "Service Fee Schedule")

            lstreports.Items.Add(Session("EC_CustomLabel") & " Fee Schedule")
            StoreNames(Session("CurrentModule"), 1, "Expense Fee Schedule")

            ' The labelled captions carry two spaces before "Billable"/"Non-Billable", whereas the
            ' stored names have one; only the stored name is used for Report_Name.
            lstreports.Items.Add("Graph-" & Session("gs_Employee_CusLabels_0") & "  Billable Time")
            StoreNames(Session("CurrentModule"), 2, "Graph-Employee Billable Time")

            lstreports.Items.Add("Graph-" & Session("gs_Employee_CusLabels_0") & "  Non-Billable Time")
            StoreNames(Session("CurrentModule"), 3, "Graph-Employee Non-Billable Time")

            ' The caption drops the word "Codes": with project label "Job" and activity label
            ' "Activity", the list shows "Grouped Activity Master File" while index 4 stores
            ' "Grouped Activity Codes Master File".
            lstreports.Items.Add("Grouped " & Session("Activity_CustomLabel") & " Master File")
            StoreNames(Session("CurrentModule"), 4, "Grouped Activity Codes Master File")

            lstreports.Items.Add("Staff Performance")
            StoreNames(Session("CurrentModule"), 5, "Staff Performance")

            lstreports.Items.Add("Payroll Report")
            StoreNames(Session("CurrentModule"), 6, "Payroll Report")

            lstreports.Items.Add("Work In Hand Report")
            StoreNames(Session("CurrentModule"), 7, "Work In Hand Report")

            lstreports.Items.Add("Staff Performance by " & Session("gs_Project_CusLabels_0"))
            StoreNames(Session("CurrentModule"), 8, "Staff Performance by Project")

            lstreports.Items.Add("Payroll Summary By Department")
            StoreNames(Session("CurrentModule"), 9, "Payroll Summary By Department")

            lstreports.Items.Add("Collection Letters")
            StoreNames(Session("CurrentModule"), 10, "Collection Letters")

            lstreports.Items.Add("Retainer Summary")
            StoreNames(Session("CurrentModule"), 11, "Retainer Summary")

            ' As in the Billing list, Report_Name takes the default name stored at index 0 rather
            ' than the first caption.
            Session("Report_Name") = RetrieveNames(Session("CurrentModule"), 0)
            Session("ModuleTainted") = True
        Else
            lstreports.Items.Add("Service Fee Schedule")
            lstreports.Items.Add("Expense Fee Schedule")
            lstreports.Items.Add("Graph-Employee Billable Time")
            lstreports.Items.Add("Graph-Employee Non-Billable Time")
            lstreports.Items.Add("Grouped Activity Codes Master File")
            lstreports.Items.Add("Staff Performance")
            lstreports.Items.Add("Payroll Report")
            lstreports.Items.Add("Work In Hand Report")
            lstreports.Items.Add("Staff Performance by Project")
            lstreports.Items.Add("Payroll Summary By Department")
            lstreports.Items.Add("Collection Letters")
            lstreports.Items.Add("Retainer Summary")
            Session("ModuleTainted") = False
        End If
        Session("FromNavigator") = False
        ' Same gate as Billing; when it returns True, fp_ImplementMainSecurity("Company") runs
        ' instead and the list selection below is skipped.
        If Not fp_CheckMainSecurity("Company") Then
            ResetControls()
            EnableControls()
            ' Index 0 is selected first so SelectedItem is available when ModuleTainted is False.
            lstreports.SelectedIndex = 0
            If Session("ModuleTainted") = False Then
                Session("Report_Name") = lstreports.SelectedItem.Text
            End If
            ' Unlike the Billing list, the Company list calls flood_SFScheduleIds after selection
            ' and sets no date controls or captions here.
            flood_SFScheduleIds()
        Else
            fp_ImplementMainSecurity("Company")
        End If
    End Sub

#End Region

End Class
