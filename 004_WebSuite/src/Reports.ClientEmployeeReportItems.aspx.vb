' Fills the shared report list box with the report choices for the client module or the employee
' module, and records the current module in session state. Each routine builds the list in one of
' two ways: with the site's custom labels, pairing every list position with a fixed canonical name
' through StoreNames, or with the default names directly. Session("ModuleTainted") records which
' way was used, and Session("Report_Name") holds the chosen report name. After the list is built,
' a security check decides whether the controls are reset, enabled and filled with ids, or whether
' control passes to fp_ImplementMainSecurity.
Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the client report list. The seventeen entries are in the same order in both branches,
    ''' so a list index stands for the same report whatever labels are shown.
    ''' </summary>
    Private Sub client_ReportItems()

        fp_ResetColor()
        lblReports.Text = Session("Client_CustomLabel") & " Reports:"

        'change items in listbox
        LinkButtonClient.Enabled = False
        ' The StoreNames and RetrieveNames calls below pass this value as their module key, so it
        ' must be set before the list is built.
        Session("CurrentModule") = "client_ReportItems"

        ' Clearing first puts the items added below at positions 0 through 16, which match the
        ' indexes given to StoreNames.
        lstreports.Items.Clear()

        'build listitems

        If Session("Client_CustomLabel") <> "Client" Then
            'add items into listbox
            lstreports.Items.Add(Session("Client_CustomLabel") & " Master File(List)")
            ' Each Add is paired with a StoreNames call whose index equals the position just
            ' added, tying the custom display text to a canonical name.
            StoreNames(CType(Session("CurrentModule"), String), 0, "Client Master File(List)")
            lstreports.Items.Add(Session("Client_CustomLabel") & " Master File(Details)")
            StoreNames(CType(Session("CurrentModule"), String), 1, "Client Master File(Details)")
            lstreports.Items.Add(Session("Client_CustomLabel") & " Account Summary")
            StoreNames(CType(Session("CurrentModule"), String), 2, "Client Account Summary")
            ' Worked example: with Client_CustomLabel "Matter" and EC_CustomLabel "Cost", position
            ' 3 shows "Costs By Matter (Summary)", while the name passed for index 3 stays
            ' "Expenses By Client (Summary)".
            lstreports.Items.Add(Session("EC_CustomLabel") & "s By " & Session("Client_CustomLabel") & " (Summary)")
            StoreNames(CType(Session("CurrentModule"), String), 3, "Expenses By Client (Summary)")
            lstreports.Items.Add(Session("EC_CustomLabel") & "s By " & Session("Client_CustomLabel") & " (Details)")
            StoreNames(CType(Session("CurrentModule"), String), 4, "Expenses By Client (Details)")
            lstreports.Items.Add(Session("Client_CustomLabel") & " Work in Progress")
            StoreNames(CType(Session("CurrentModule"), String), 5, "Client Work in Progress")
            lstreports.Items.Add(Session("Client_CustomLabel") & " Transactions")
            StoreNames(CType(Session("CurrentModule"), String), 6, "Client Transactions")
            lstreports.Items.Add(Session("Client_CustomLabel") & " Time and " & Session("EC_CustomLabel"))
            StoreNames(CType(Session("CurrentModule"), String), 7, "Client Time and Expense")
            lstreports.Items.Add("Work in Hand By " & Session("Client_CustomLabel"))
            StoreNames(CType(Session("CurrentModule"), String), 8, "Work in Hand By Client")
            lstreports.Items.Add("Invoice Register By " & Session("Client_CustomLabel"))
            StoreNames(CType(Session("CurrentModule"), String), 9, "Invoice Register By Client")
            lstreports.Items.Add("Monthly Billing Summary By " & Session("Client_CustomLabel"))
            StoreNames(CType(Session("CurrentModule"), String), 10, "Monthly Billing Summary By Client")
            lstreports.Items.Add(Session("Client_CustomLabel") & " Balances Summary")
            StoreNames(CType(Session("CurrentModule"), String), 11, "Client Balances Summary")
            lstreports.Items.Add("Expenses By Item")
            StoreNames(CType(Session("CurrentModule"), String), 12, "Expenses By Item")
            lstreports.Items.Add("Billing Analysis By " & Session("Client_CustomLabel"))
            StoreNames(CType(Session("CurrentModule"), String), 13, "Billing Analysis By Client")
            lstreports.Items.Add(Session("Client_CustomLabel") & " Time and Expense Summary")
            StoreNames(CType(Session("CurrentModule"), String), 14, "Client Time and Expense Summary")
            lstreports.Items.Add("Retainer History By " & Session("Client_CustomLabel"))
            StoreNames(CType(Session("CurrentModule"), String), 15, "Retainer History By Client")
            lstreports.Items.Add("Cash Receipts Journal By " & Session("Client_CustomLabel"))
            StoreNames(CType(Session("CurrentModule"), String), 16, "Cash Receipts Journal By Client")
            ' True records that the display text differs from the canonical names, so Report_Name
            ' comes from RetrieveNames with index 0 rather than from the list item's text.
            Session("ModuleTainted") = True

            'build array by passing current label
            Session("Report_Name") = RetrieveNames(CType(Session("CurrentModule"), String), 0)
        Else
            'add items into listbox
            lstreports.Items.Add("Client Master File(List)")
            ' With the default label the display text already is the canonical name, so no
            ' StoreNames calls are made in this branch.
            lstreports.Items.Add("Client Master File(Details)")
            lstreports.Items.Add("Client Account Summary")
            lstreports.Items.Add("Expenses By Client (Summary)")
            lstreports.Items.Add("Expenses By Client (Details)")
            lstreports.Items.Add("Client Work in Progress")
            lstreports.Items.Add("Client Transactions")
            lstreports.Items.Add("Client Time and Expense")
            lstreports.Items.Add("Work in Hand By Client")
            lstreports.Items.Add("Invoice Register By Client")
            lstreports.Items.Add("Monthly Billing Summary By Client")
            lstreports.Items.Add("Client Balances Summary")
            lstreports.Items.Add("Expenses By Item")
            lstreports.Items.Add("Billing Analysis By Client")
            lstreports.Items.Add("Client Time and Expense Summary")
            lstreports.Items.Add("Retainer History By Client")
            lstreports.Items.Add("Cash Receipts Journal By Client")
            ' False lets the security branch below copy the selected item's text straight into
            ' Report_Name.
            Session("ModuleTainted") = False
        End If

        Session("FromNavigator") = False

        ' Only a False result takes the path that resets and enables controls. Any other result
        ' goes to fp_ImplementMainSecurity, and Report_Name keeps whatever the branch above set,
        ' which is nothing in the default-label case.
        If fp_CheckMainSecurity("Client") = False Then 'value returned of false means block out
            ResetControls()
            EnableControls()
            ' Selecting index 0 gives SelectedItem a value for the next line. The list holds
            ' seventeen items at this point in either branch.
            lstreports.SelectedIndex = 0
            ' In the custom-label case Report_Name was already set from RetrieveNames, so it is
            ' left alone here.
            If Session("ModuleTainted") = False Then 'label is default value, so activate label name
                Session("Report_Name") = lstreports.SelectedItem.Text
            End If
            ' Client ids are filled only on this path, after the controls have been reset and
            ' enabled.
            flood_ClientIds()
        Else
            fp_ImplementMainSecurity("Client")
        End If

    End Sub

    ''' <summary>
    ''' This is the employee counterpart of client_ReportItems. It uses the employee custom label
    ''' throughout and the project custom label for one entry.
    ''' </summary>
    Private Sub employee_ReportItems()
        'change items in listbox
        fp_ResetColor()
        ' Disabling this module's own link marks it as the active module, just as the client
        ' routine disables LinkButtonClient.
        LinkButtonEmp.Enabled = False
        Session("CurrentModule") = "employee_ReportItems"
        lstreports.Items.Clear()
        lblReports.Text = Session("gs_Employee_CusLabels_0") & " Reports:"
        ' The test compares against the default text, so a custom label set to exactly "Employee"
        ' takes the default branch and stores no names.
        If Session("gs_Employee_CusLabels_0") <> "Employee" Then
            'add items into listbox
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Time Card Summary")
            StoreNames(CType(Session("CurrentModule"), String), 0, "Employee Time Card Summary")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Time Card Summary(Weekly)")
            StoreNames(CType(Session("CurrentModule"), String), 1, "Employee Time Card Summary(Weekly)")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Time Card Summary(Bi-Weekly)")
            StoreNames(CType(Session("CurrentModule"), String), 2, "Employee Time Card Summary(Bi-Weekly)")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Time Card Summary(Monthly)")
            StoreNames(CType(Session("CurrentModule"), String), 3, "Employee Time Card Summary(Monthly)")
            lstreports.Items.Add("Bi-Weekly Time Card")
            StoreNames(CType(Session("CurrentModule"), String), 4, "Bi-Weekly Time Card")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Expense Report")
            StoreNames(CType(Session("CurrentModule"), String), 5, "Employee Expense Report")
            lstreports.Items.Add("A-Hours B-Hours Comparison")
            StoreNames(CType(Session("CurrentModule"), String), 6, "A-Hours B-Hours Comparison")
            lstreports.Items.Add("Time Verification with Memos")
            StoreNames(CType(Session("CurrentModule"), String), 7, "Time Verification with Memos")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Vacation,Sick,and Holiday Comparison")
            StoreNames(CType(Session("CurrentModule"), String), 8, "Employee Vacation,Sick,and Holiday Comparison")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Weekly Time by Department")
            StoreNames(CType(Session("CurrentModule"), String), 9, "Employee Weekly Time by Department")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Master File(Details)")
            StoreNames(CType(Session("CurrentModule"), String), 10, "Employee Master File(Details)")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Compensation Time")
            StoreNames(CType(Session("CurrentModule"), String), 11, "Employee Compensation Time")
            ' This entry's display text uses the project label, but the branch is chosen by the
            ' employee label alone. Its canonical name at index 12 stays "Work in Hand By Project
            ' Manager" either way.
            lstreports.Items.Add("Work in Hand By " & Session("gs_Project_CusLabels_0") & " Manager")
            StoreNames(CType(Session("CurrentModule"), String), 12, "Work in Hand By Project Manager")
            lstreports.Items.Add("Bi-Weekly Compact Time Card")
            StoreNames(CType(Session("CurrentModule"), String), 13, "Bi-Weekly Compact Time Card")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Unapproved Time and Expense")
            StoreNames(CType(Session("CurrentModule"), String), 14, "Employee Unapproved Time and Expense")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Expenses By Item")
            StoreNames(CType(Session("CurrentModule"), String), 15, "Employee Expenses By Item")
            lstreports.Items.Add(Session("gs_Employee_CusLabels_0") & " Vac,Sick and Holiday Hours")
            StoreNames(CType(Session("CurrentModule"), String), 16, "Employee Vac,Sick and Holiday Hours")

            ' As in the client routine, True means Report_Name comes from RetrieveNames with index
            ' 0 rather than from the list item's text.
            Session("ModuleTainted") = True

            'build array by passing current label
            Session("Report_Name") = RetrieveNames(CType(Session("CurrentModule"), String), 0)
        Else
            ' These default names are in the same order and at the same positions 0 through 16 as
            ' the custom-label branch.
            lstreports.Items.Add("Employee Time Card Summary")
            lstreports.Items.Add("Employee Time Card Summary(Weekly)")
            lstreports.Items.Add("Employee Time Card Summary(Bi-Weekly)")
            lstreports.Items.Add("Employee Time Card Summary(Monthly)")
            lstreports.Items.Add("Bi-Weekly Time Card")
            lstreports.Items.Add("Employee Expense Report")
            lstreports.Items.Add("A-Hours B-Hours Comparison")
            lstreports.Items.Add("Time Verification with Memos")
            lstreports.Items.Add("Employee Vacation,Sick,and Holiday Comparison")
            lstreports.Items.Add("Employee Weekly Time by Department")
            lstreports.Items.Add("Employee Master File(Details)")
            lstreports.Items.Add("Employee Compensation Time")
            lstreports.Items.Add("Work in Hand By Project Manager")
            lstreports.Items.Add("Bi-Weekly Compact Time Card")
            lstreports.Items.Add("Employee Unapproved Time and Expense")
            lstreports.Items.Add("Employee Expenses By Item")
            lstreports.Items.Add("Employee Vac,Sick and Holiday Hours")
            Session("ModuleTainted") = False

        End If

        Session("FromNavigator") = False

        ' This is the same gate as in the client routine. Only a False result enables the date
        ' controls and fills the project and employee ids.
        If fp_CheckMainSecurity("Employee") = False Then 'value returned of false means block out
            ResetControls()
            EnableControls()
            lstreports.SelectedIndex = 0
            If Session("ModuleTainted") = False Then 'label is default value, so activate label name
                Session("Report_Name") = lstreports.SelectedItem.Text
            End If
            ' The four date controls are enabled explicitly here, after ResetControls and
            ' EnableControls have run. The client routine does not set them.
            Date1a.Enabled = True
            Date1b.Enabled = True
            optDate1a.Enabled = True
            optdate1b.Enabled = True
            ' Both id lists are filled on this path, project ids first and then employee ids.
            flood_ProjectIds()
            flood_EmployeeIds()
        Else
            fp_ImplementMainSecurity("Employee")
        End If
    End Sub

End Class
