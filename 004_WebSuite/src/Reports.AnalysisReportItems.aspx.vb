' Builds the list of analysis reports on the Reports page and prepares the controls for it. When
' any of the project, employee or activity labels in session differs from its default, the list
' shows the custom wording. StoreNames records the default name at the same index, and Report_Name
' is read back from index 0. Otherwise the default names are listed directly and Report_Name is
' the selected text. A security check then decides whether the date controls are enabled and the
' project and employee lists filled, or whether fp_ImplementMainSecurity runs instead.
Imports System.Data.OleDb
Imports System.Web.UI
Imports Jayrock.Json.Conversion
Imports System.Web.UI.WebControls
Imports System.Web
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class Reports
    Inherits System.Web.UI.Page

    Protected WithEvents LinkButtonAnalysis As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lstreports As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents Date1b As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Date1a As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents optdate1b As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents optDate1a As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblReports As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' Called from the Analysis link. It marks the current module in session so StoreNames and
    ''' RetrieveNames key their entries under "Analysis_ReportItems". It disables its own link while
    ''' this module is showing.
    ''' </summary>
    Private Sub fp_AnalysisReportItems()
        fp_ResetColor()
        LinkButtonAnalysis.Enabled = False
        lblReports.Text = "Analysis Reports:"
        Session("CurrentModule") = "Analysis_ReportItems"
        lstreports.Items.Clear()
        'check if its common
        If ((Session("gs_Project_CusLabels_0") <> "Project") Or (Session("gs_Employee_CusLabels_0") <> "Employee") Or (Session("Activity_CustomLabel") <> "Activity")) Then
            'Custom Labels
            'Analysis
            lstreports.Items.Add("A- Hours B-Hours Comparison By " & Session("gs_Project_CusLabels_0"))
            ' Each StoreNames index must equal the position of the item just added. That way a
            ' selected index can be turned back into the default report name whatever label text
            ' is on screen.
            StoreNames(Session("CurrentModule"), 0, "A- Hours B-Hours Comparison By Project")
            lstreports.Items.Add("A- Hours B-Hours Comparison By " & Session("gs_Employee_CusLabels_0"))

            StoreNames(Session("CurrentModule"), 1, "A- Hours B-Hours Comparison By Employee")
            lstreports.Items.Add(Session("Activity_CustomLabel") & " Billing per " & Session("gs_Project_CusLabels_0"))

            StoreNames(Session("CurrentModule"), 2, "Activity Billing per Project")
            lstreports.Items.Add("Billing and Cost(Monthly)")
            StoreNames(Session("CurrentModule"), 3, "Billing and Cost(Monthly)")
            lstreports.Items.Add("Billing and Cost(Quartely)")
            StoreNames(Session("CurrentModule"), 4, "Billing and Cost(Quartely)")

            lstreports.Items.Add("Billing and Cost(Yearly)")
            StoreNames(Session("CurrentModule"), 5, "Billing and Cost(Yearly)")
            lstreports.Items.Add("Billing and Cost Summary(Monthly)")
            StoreNames(Session("CurrentModule"), 6, "Billing and Cost Summary(Monthly)")
            lstreports.Items.Add("Billing and Cost Summary(Quartely)")
            StoreNames(Session("CurrentModule"), 7, "Billing and Cost Summary(Quartely)")
            lstreports.Items.Add("Billing and Cost Summary(Yearly)")
            StoreNames(Session("CurrentModule"), 8, "Billing and Cost Summary(Yearly)")
            lstreports.Items.Add("Staff Billing")
            StoreNames(Session("CurrentModule"), 9, "Staff Billing")
            lstreports.Items.Add("Cash Receipts Year To Date Comparison")
            StoreNames(Session("CurrentModule"), 10, "Cash Receipts Year To Date Comparison")
            lstreports.Items.Add("Gross Margins")
            StoreNames(Session("CurrentModule"), 11, "Gross Margins")

            ' Index 0 is read back because the list is set to SelectedIndex 0 further down. The
            ' report name is then the default name, for example "A- Hours B-Hours Comparison By
            ' Project", even if the item reads "By Job".
            Session("Report_Name") = RetrieveNames(Session("CurrentModule"), 0)
            ' ModuleTainted set to True stops the later step from overwriting Report_Name with the
            ' displayed custom text.
            Session("ModuleTainted") = True
        Else
            ' These items come in the same order as the custom branch, so an index means the same
            ' report either way. Without custom labels the displayed text is already the report
            ' name, so nothing is stored.
            lstreports.Items.Add("A- Hours B-Hours Comparison By Project")
            lstreports.Items.Add("A- Hours B-Hours Comparison By Employee")
            lstreports.Items.Add("Activity Billing per Project")
            lstreports.Items.Add("Billing and Cost(Monthly)")
            lstreports.Items.Add("Billing and Cost(Quartely)")
            lstreports.Items.Add("Billing and Cost(Yearly)")
            lstreports.Items.Add("Billing and Cost Summary(Monthly)")
            lstreports.Items.Add("Billing and Cost Summary(Quartely)")
            lstreports.Items.Add("Billing and Cost Summary(Yearly)")
            lstreports.Items.Add("Staff Billing")
            lstreports.Items.Add("Cash Receipts Year To Date Comparison")
            lstreports.Items.Add("Gross Margins")
            Session("ModuleTainted") = False
        End If
        Session("FromNavigator") = False

        'Security
        If fp_CheckMainSecurity("Analysis") = False Then 'Always check if the security is intact before opening the article
            ResetControls()
            EnableControls()
            ' Both branches add twelve items, so index 0 always exists here and SelectedItem is
            ' never Nothing on the next lines.
            lstreports.SelectedIndex = 0
            ' Only in the default-label case does the visible text serve as the report name. In
            ' the custom case Report_Name was already set from the stored names.
            If Session("ModuleTainted") = False Then
                Session("Report_Name") = lstreports.SelectedItem.Text
            End If

            Date1a.Enabled = True
            Date1b.Enabled = True
            optDate1a.Enabled = True
            optdate1b.Enabled = True
            optDate1a.Text = "All Dates"
            flood_ProjectIds()
            flood_EmployeeIds()
        Else
            fp_ImplementMainSecurity("Analysis")
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the whole list on every click. Items are cleared first, so repeated clicks do not
    ''' duplicate entries.
    ''' </summary>
    Protected Sub LinkButtonAnalysis_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkButtonAnalysis.Click
        fp_AnalysisReportItems()


    End Sub

End Class
