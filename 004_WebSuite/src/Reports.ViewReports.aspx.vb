' Builds the report picker page: each module routine fills lstreports with that module's report
' titles, and records the module and default report name in Session. It then enables the filter
' controls, or hands the page to the security routines when fp_CheckMainSecurity returns True.
' Paired image and link button handlers route each module choice to its routine. fp_ViewReports
' copies the chosen date and range filters from the controls into Session, enables or disables the
' matching controls, and opens the report through gp_OpenReport. fp_ResetColor and the close
' handlers deal with navigation state and closing the window.
Partial Public Class Reports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the list with project reports, labelled with the session's custom project label. When
    ''' that label is not "Project", the displayed titles differ from the report names, so each list
    ''' position is paired with a fixed "Project ..." name through StoreNames.
    ''' </summary>
    Private Sub project_ReportItems()
        ' Re-enables every module link first, then disables this module's own link, so the one
        ' disabled link marks the current module.
        fp_ResetColor()
        LinkButtonProject.Enabled = False
        ' Set before StoreNames and RetrieveNames run, because both receive
        ' Session("CurrentModule") as their module key.
        Session("CurrentModule") = "project_ReportItems"

        ' With a label of "Job", for example, this reads "Job Reports:" and the list below shows
        ' entries such as "Job Budgets".
        lblReports.Text = Session("gs_Project_CusLabels_0") & " Reports:"
        ' Cleared so that switching modules replaces the titles rather than appending to the
        ' previous module's list.
        lstreports.Items.Clear()

        ' Custom-label branch: it lists twenty titles (indices 0 to 19), while the plain branch
        ' lists seventeen and omits Time and Expense Summary, Overtime Details and Extra Hours.
        If Session("gs_Project_CusLabels_0") <> "Project" Then
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Billing Schedule")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Budget Comparison")
            lstreports.Items.Add("Over-Budget " & Session("gs_Project_CusLabels_0"))
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Budgets")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Management Report")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Master File (List)")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Master File (Details)")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Summary by " & Session("Activity_CustomLabel"))
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Time and " & Session("EC_CustomLabel"))
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Time Records")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & "" & Session("EC_CustomLabel") & " Records")
            lstreports.Items.Add("Account Transaction Details")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Time Details")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " " & Session("EC_CustomLabel") & " Details")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Time," & Session("EC_CustomLabel") & " and Account Details")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Time and " & Session("EC_CustomLabel") & "(With Memos)")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & " Account Summary")
            lstreports.Items.Add("Time and Expense Summary")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & "Overtime Details")
            lstreports.Items.Add(Session("gs_Project_CusLabels_0") & "Extra Hours")
            ' Index n here matches the nth Items.Add above. For example, index 3 pairs the
            ' displayed "Job Budgets" with "Project Budgets", so reordering either sequence breaks
            ' the pairing.
            StoreNames(Session("CurrentModule"), 0, "Project Billing Schedule")
            StoreNames(Session("CurrentModule"), 1, "Project Budget Comparison")
            StoreNames(Session("CurrentModule"), 2, "Over-BudgetProjects")
            StoreNames(Session("CurrentModule"), 3, "Project Budgets")
            StoreNames(Session("CurrentModule"), 4, "Project Management Report")
            StoreNames(Session("CurrentModule"), 5, "Project Master File (List)")
            StoreNames(Session("CurrentModule"), 6, "Project Master File (Details)")
            StoreNames(Session("CurrentModule"), 7, "Project Summary by Activity")
            StoreNames(Session("CurrentModule"), 8, "Project Time and Expenses")
            StoreNames(Session("CurrentModule"), 9, "Project Time Records")
            StoreNames(Session("CurrentModule"), 10, "Project Expense Records")
            StoreNames(Session("CurrentModule"), 11, "Account Transaction Details")
            StoreNames(Session("CurrentModule"), 12, "Project Time Details")
            StoreNames(Session("CurrentModule"), 13, "Project Expense Details")
            StoreNames(Session("CurrentModule"), 14, "Project Time,Expenses and Account Details")
            StoreNames(Session("CurrentModule"), 15, "Project Time and Expense(With Memos)")
            StoreNames(Session("CurrentModule"), 16, "Project Account Summary")
            StoreNames(Session("CurrentModule"), 17, "Time and Expense Summary")
            StoreNames(Session("CurrentModule"), 18, "Project Overtime Details")
            StoreNames(Session("CurrentModule"), 19, "Project Extra Hours")
            ' Marks that displayed text and report name differ. The later check skips overwriting
            ' Report_Name with the selected item's text, so the stored name from RetrieveNames is
            ' kept.
            Session("ModuleTainted") = True
            ' Default report is whatever name was stored at index 0 for this module, set even when
            ' the security branch runs later.
            Session("Report_Name") = Me.RetrieveNames(Session("CurrentModule"), 0)
        Else
            ' With the label "Project" the displayed titles are themselves the report names, so no
            ' name mapping is stored.
            lstreports.Items.Add("Project Billing Schedule")
            lstreports.Items.Add("Project Budget Comparison")
            lstreports.Items.Add("Over-BudgetProjects")
            lstreports.Items.Add("Project Budgets")
            lstreports.Items.Add("Project Management Report")
            lstreports.Items.Add("Project Master File (List)")
            lstreports.Items.Add("Project Master File (Details)")
            lstreports.Items.Add("Project Summary by Activity")
            lstreports.Items.Add("Project Time and Expenses")
            lstreports.Items.Add("Project Time Records")
            lstreports.Items.Add("Project Expense Records")
            lstreports.Items.Add("Account Transaction Details")
            lstreports.Items.Add("Project Time Details")
            lstreports.Items.Add("Project Expense Details")
            lstreports.Items.Add("Project Time,Expenses and Account Details")
            lstreports.Items.Add("Project Time and Expense(With Memos)")
            lstreports.Items.Add("Project Account Summary")
            ' False lets the security-free path below take Report_Name directly from the selected
            ' list text.
            Session("ModuleTainted") = False
        End If

        Session("FromNavigator") = False
        ' A False result from fp_CheckMainSecurity lets the normal setup run; True hands control
        ' to fp_ImplementMainSecurity instead.
        If Not fp_CheckMainSecurity("Project") Then
            ResetControls()
            EnableControls()

            ' Selecting index 0 guarantees SelectedItem is not Nothing for the text read just
            ' below; the list always has entries at this point.
            lstreports.SelectedIndex = 0
            If Session("ModuleTainted") = False Then
                Session("Report_Name") = (lstreports.SelectedItem.Text)
            End If

            Date1a.Enabled = True
            Date1b.Enabled = True
            optDate1a.Enabled = True
            optdate1b.Enabled = True
            ' Loads the ID choices this module's filters draw on: projects, clients and employees.
            flood_ProjectIds()
            flood_ClientIds()
            flood_EmployeeIds()

        Else
            fp_ImplementMainSecurity("Project")
        End If

    End Sub
    ''' <summary>
    ''' Payment reports use fixed titles with no custom labels or name mapping. Report_Name is the
    ''' selected text, and ModuleTainted is False.
    ''' </summary>
    Private Sub payment_ReportItems()
        fp_ResetColor()
        LinkButtonPayments.Enabled = False
        lblReports.Text = "Payment Reports:"
        lstreports.Items.Clear()

        lstreports.Items.Add("Cash Receipts Journal")
        lstreports.Items.Add("Cash Receipts Journal This Month")
        lstreports.Items.Add("Cash Receipts By Client")
        ' Selected before the security check, so SelectedItem is already set when Report_Name is
        ' read in the allowed path.
        lstreports.SelectedIndex = 0
        Session("CurrentModule") = "payment_ReportItems"
        Session("FromNavigator") = False
        Session("ModuleTainted") = False
        If Not fp_CheckMainSecurity("Payment") Then

            ResetControls()
            EnableControls()
            Session("Report_Name") = (lstreports.SelectedItem.Text)
            Date1a.Enabled = True
            Date1b.Enabled = True
            optDate1a.Enabled = True
            optdate1b.Enabled = True
            ' Only project and client ID lists are loaded for payments; employee IDs are not.
            flood_ProjectIds()
            flood_ClientIds()
        Else
            fp_ImplementMainSecurity("Payment")
        End If

    End Sub

    ''' <summary>
    ''' Image-button twin of the Aging link button; both call the same routine, so the module shows
    ''' the same list either way.
    ''' </summary>
    Private Sub ImageButtonAging_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        Aging_ReportItems()
    End Sub
    Private Sub LinkButtonAging_Click(sender As Object, e As System.EventArgs) Handles LinkButtonAging.Click
        Aging_ReportItems()
    End Sub

    Private Sub ImageButtonActivity_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        Activity_ReportItems()
    End Sub
    Private Sub LinkButtonActivity_Click(sender As Object, e As System.EventArgs) Handles LinkButtonActivity.Click
        Activity_ReportItems()
    End Sub

    Private Sub ImageButtonExpense_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        expense_ReportItems()
    End Sub
    Private Sub LinkButtonExpense_Click(sender As Object, e As System.EventArgs) Handles LinkButtonExpense.Click
        expense_ReportItems()
    End Sub

    Private Sub ImageButtonBilling_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        billing_ReportItems()
    End Sub
    Private Sub LinkButtonBilling_Click(sender As Object, e As System.EventArgs) Handles LinkButtonBilling.Click
        billing_ReportItems()
    End Sub

    Private Sub ImageButtonClient_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        client_ReportItems()
    End Sub
    Private Sub LinkButtonClient_Click(sender As Object, e As System.EventArgs) Handles LinkButtonClient.Click
        client_ReportItems()
    End Sub

    Private Sub ImageButtonCompany_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        company_ReportItems()
    End Sub
    Private Sub LinkButtonCompany_Click(sender As Object, e As System.EventArgs) Handles LinkButtonCompany.Click
        company_ReportItems()
    End Sub

    Private Sub ImageButtonEmp_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        employee_ReportItems()
    End Sub
    Private Sub LinkButtonEmp_Click(sender As Object, e As System.EventArgs) Handles LinkButtonEmp.Click
        employee_ReportItems()
    End Sub

    Private Sub ImageButtonProject_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        project_ReportItems()
    End Sub
    Private Sub LinkButtonProject_Click(sender As Object, e As System.EventArgs) Handles LinkButtonProject.Click
        project_ReportItems()
    End Sub

    Private Sub ImageButtonPayments_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs)
        payment_ReportItems()
    End Sub
    Private Sub LinkButtonPayments_Click(sender As Object, e As System.EventArgs) Handles LinkButtonPayments.Click
        payment_ReportItems()
    End Sub


    ''' <summary>
    ''' The view image button and the lnkFind link both go through fp_ViewReports.
    ''' </summary>
    Private Sub cmdViewReports_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdViewReports.Click
        fp_ViewReports()
    End Sub

    ''' <summary>
    ''' Copies each filter the user switched on into Session, clears those left off, then opens
    ''' Session("Report_Name"). The disabled state of the date and range controls mirrors whether
    ''' their filter is in use.
    ''' </summary>
    Private Sub fp_ViewReports()
        ' SelectedIndex is -1 when nothing is selected; the report is not opened and a warning is
        ' shown instead.
        If lstreports.SelectedIndex >= 0 Then

            Dim strSelectionFormula As String = String.Empty
            ' Captured before the filter steps, and passed to gp_OpenReport as the selection
            ' formula argument.
            strSelectionFormula = Session("Report_Name")
            ' True only when the first option is clear and the second is set. For example, a
            ' unchecked and b checked gives True, but both unchecked gives False, so the dates are
            ' cleared.
            If Not optDate1a.Checked And optdate1b.Checked Then
                Session("DateFilter1a") = Date1a.Text
                Session("DateFilter1b") = Date1b.Text

                ddFromMonth.Enabled = True
                ddFromDay.Enabled = True
                ddFromYear.Enabled = True
                ddToMonth.Enabled = True
                ddToDay.Enabled = True
                ddToYear.Enabled = True
                FromLabel1.Enabled = True
                lnkFromPrevDay.Enabled = True
                lnkFromToday.Enabled = True
                lnkFromNextDay.Enabled = True
                ToLabel1.Enabled = True
                lnkToPrevDay.Enabled = True
                lnkToToday.Enabled = True
                lnkToNextDay.Enabled = True
            Else
                ' Set to Nothing rather than left alone, so filter values from an earlier report
                ' do not carry into this one.
                Session("DateFilter1a") = Nothing
                Session("DateFilter1b") = Nothing
                ddFromMonth.Enabled = False
                ddFromDay.Enabled = False
                ddFromYear.Enabled = False
                ddToMonth.Enabled = False
                ddToDay.Enabled = False
                ddToYear.Enabled = False
                FromLabel1.Enabled = False
                lnkFromPrevDay.Enabled = False
                lnkFromToday.Enabled = False
                lnkFromNextDay.Enabled = False
                ToLabel1.Enabled = False
                lnkToPrevDay.Enabled = False
                lnkToToday.Enabled = False
                lnkToNextDay.Enabled = False
            End If

            ' Same rule as the first date pair, applied to Date2a and Date2b and their
            ' "1"-suffixed controls.
            If Not optDate2a.Checked And optdate2b.Checked Then
                Session("DateFilter2a") = Date2a.Text
                Session("DateFilter2b") = Date2b.Text

                ddFromMonth1.Enabled = True
                ddFromDay1.Enabled = True
                ddFromYear1.Enabled = True
                ddToMonth1.Enabled = True
                ddToDay1.Enabled = True
                ddToYear1.Enabled = True
                FromLabel2.Enabled = True
                lnkFromPrevDay1.Enabled = True
                lnkFromToday1.Enabled = True
                lnkFromNextDay1.Enabled = True
                ToLabel2.Enabled = True
                lnkToPrevDay1.Enabled = True
                lnkToToday1.Enabled = True
                lnkToNextDay1.Enabled = True
            Else
                Session("DateFilter2a") = Nothing
                Session("DateFilter2b") = Nothing
                ddFromMonth1.Enabled = False
                ddFromDay1.Enabled = False
                ddFromYear1.Enabled = False
                ddToMonth1.Enabled = False
                ddToDay1.Enabled = False
                ddToYear1.Enabled = False
                FromLabel2.Enabled = False
                lnkFromPrevDay1.Enabled = False
                lnkFromToday1.Enabled = False
                lnkFromNextDay1.Enabled = False
                ToLabel2.Enabled = False
                lnkToPrevDay1.Enabled = False
                lnkToToday1.Enabled = False
                lnkToNextDay1.Enabled = False
            End If

            ' For a range filter the combo boxes take precedence when visible. Otherwise the text
            ' boxes are used only if both are non-empty; one empty box clears the filter. In that
            ' empty case the controls' enabled state is left as it was.
            If Not optOther1a.Checked And optother1b.Checked Then
                If cboOther1a.Visible = True Then
                    ' SelectedValue is stored, not the displayed text, so the report receives the
                    ' list item's value.
                    Session("OtherFilter1a") = cboOther1a.SelectedValue
                    Session("OtherFilter1b") = cboOther1b.SelectedValue

                    cboOther1a.Enabled = True
                    cboOther1b.Enabled = True
                    LabelTo1.Enabled = True
                ElseIf txt1a.Text <> "" And txt1b.Text <> "" Then
                    Session("OtherFilter1a") = txt1a.Text
                    Session("OtherFilter1b") = txt1b.Text

                    txt1a.Enabled = True
                    txt1b.Enabled = True
                    LabelTo1.Enabled = True
                    lnkList1a.Enabled = True
                    lnkList1b.Enabled = True
                Else
                    Session("OtherFilter1a") = Nothing
                    Session("OtherFilter1b") = Nothing
                End If
            Else
                ' Filter switched off: both session values are cleared, and the combo pair and its
                ' "to" label are disabled.
                Session("OtherFilter1a") = Nothing
                Session("OtherFilter1b") = Nothing
                cboOther1a.Enabled = False
                cboOther1b.Enabled = False
                LabelTo1.Enabled = False
            End If

            ' Second range filter, with the same combo-then-text rule as the first.
            If Not optOther2a.Checked And optother2b.Checked Then
                If cboOther2a.Visible = True Then
                    Session("OtherFilter2a") = cboOther2a.SelectedValue
                    Session("OtherFilter2b") = cboOther2b.SelectedValue

                    cboOther2a.Enabled = True
                    cboOther2b.Enabled = True
                    LabelTo2.Enabled = True
                ElseIf txt2a.Text <> "" And txt2b.Text <> "" Then
                    Session("OtherFilter2a") = txt2a.Text
                    Session("OtherFilter2b") = txt2b.Text

                    txt2a.Enabled = True
                    txt2b.Enabled = True
                    LabelTo2.Enabled = True
                    lnkList2a.Enabled = True
                    lnkList2b.Enabled = True
                Else
                    Session("OtherFilter2a") = Nothing
                    Session("OtherFilter2b") = Nothing
                End If
            Else
                Session("OtherFilter2a") = Nothing
                Session("OtherFilter2b") = Nothing
                cboOther2a.Enabled = False
                cboOther2b.Enabled = False
                LabelTo2.Enabled = False
            End If

            ' Third range filter, with the same combo-then-text rule as the first.
            If Not optOther3a.Checked And optother3b.Checked Then
                If cboOther3a.Visible = True Then
                    Session("OtherFilter3a") = cboOther3a.SelectedValue
                    Session("OtherFilter3b") = cboOther3b.SelectedValue

                    cboOther3a.Enabled = True
                    cboOther3b.Enabled = True
                    LabelTo3.Enabled = True
                ElseIf txt3a.Text <> "" And txt3b.Text <> "" Then
                    Session("OtherFilter3a") = txt3a.Text
                    Session("OtherFilter3b") = txt3b.Text

                    txt3a.Enabled = True
                    txt3b.Enabled = True
                    LabelTo3.Enabled = True
                    lnkList3a.Enabled = True
                    lnkList3b.Enabled = True
                Else
                    Session("OtherFilter3a") = Nothing
                    Session("OtherFilter3b") = Nothing
                End If
            Else
                Session("OtherFilter3a") = Nothing
                Session("OtherFilter3b") = Nothing
                cboOther3a.Enabled = False
                cboOther3b.Enabled = False
                LabelTo3.Enabled = False
            End If

            ' Only this exact report name also copies the first date box into
            ' Session("AgingAsOf"), even when the first date filter was cleared above.
            If Session("Report_Name") = "Aging Report As of" Then
                Session("AgingAsOf") = Date1a.Text
            End If


            ' Turned off before opening the report so this postback does not restore the old
            ' scroll position.
            Me.MaintainScrollPositionOnPostBack = False
            ' Session and the page are passed whole, so the filter keys set above reach the report
            ' opener.
            gp_OpenReport(strSelectionFormula, Session, Me.Page, True, True)

        Else
            lblwarning.Text = "No Report Selected."
        End If

    End Sub

    Private Sub lnkFind_Click(sender As Object, e As System.EventArgs) Handles lnkFind.Click
        fp_ViewReports()
    End Sub
    ''' <summary>
    ''' Enables all ten module links. Each module routine calls this and then disables its own link.
    ''' </summary>
    Private Sub fp_ResetColor()
        LinkButtonActivity.Enabled = True
        LinkButtonExpense.Enabled = True
        LinkButtonAging.Enabled = True
        LinkButtonCompany.Enabled = True
        LinkButtonEmp.Enabled = True
        LinkButtonClient.Enabled = True
        LinkButtonProject.Enabled = True
        LinkButtonBilling.Enabled = True
        LinkButtonPayments.Enabled = True
        LinkButtonAnalysis.Enabled = True
    End Sub
    ''' <summary>
    ''' Registers a client script that closes the browser window when the page renders. Errors are
    ''' ignored, and a second registration in the same request under this type and key is skipped by
    ''' ClientScriptManager.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        Page.ClientScript.RegisterClientScriptBlock(GetType(Reports), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub
    ''' <summary>
    ''' Both close controls share fp_NavigateToHome, so changing how the page closes needs only that
    ''' one routine.
    ''' </summary>
    Private Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()

    End Sub

    Private Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub

End Class
