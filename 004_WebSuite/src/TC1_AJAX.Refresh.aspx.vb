' Rebuilds the time entry grid from the filter controls, and clears page state when the user
' leaves for home. fp_Refresh turns the chosen view, the entered ID, the period and the approval
' filters into SQL text in the Session keys TCSV_Select and TCSV_Where. It joins that text with
' gs_EmpFilter and TCSV_OrderBy into TCSV_sSQL, counts the matching rows for paging, then binds
' one page and computes hour totals from the same WHERE text. TCSV_OrderBy, DoNotShowTotalsSys,
' MaximumRecords and the visibility of the hours boxes are read from what fp_GetOtherSettings
' stores. fp_NavigateToHome drops the page's tables and removes shared Session keys only when no
' other timecard page is flagged as loaded.
Imports System.Data.OleDb

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region "Custom SUBs/FUNCs"
    ''' <summary>
    ''' PageNumber is both the grid's page index and the page requested from gf_GetDataTable, so 0
    ''' means the first page. Both branches below set the same value.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal PageNumber As Integer = 0)
        Dim MaximumRecords As Integer
        txtBufferState.Value = "0"
        If PageNumber = 0 Then
            gridTE.CurrentPageIndex = 0
        Else
            gridTE.CurrentPageIndex = PageNumber
        End If

        ' The rows dropdown sets the grid page size and also the page size passed to
        ' gf_GetDataTable, so the two stay in step.
        gridTE.PageSize = ddRows.SelectedValue

        ' When the user arrives from InvoiceDetails.aspx this check is skipped and the query runs
        ' even with an empty ID. Otherwise an empty ID shows the message in place of the grid,
        ' hides the totals panel and stops before any query runs.
        If Page.Request.UrlReferrer Is Nothing OrElse Not Page.Request.UrlReferrer.ToString.Contains("InvoiceDetails.aspx") Then
            If txtEmpProj.Text.Trim.Equals(String.Empty) Then
                gridTE.Visible = False
                txtMsg.Visible = True
                pnlTotal.Style.Item("visibility") = "hidden"
                pnlTotal.Style.Item("display") = "none"
                chkShowTotals.Checked = False
                Exit Sub
            End If
        End If


        Dim sFilter As String
        Dim sPeriod As String
        Dim id As String
        id = txtEmpProj.Text
        ' In views 0 and 2 everything from the first "|. " onward is dropped, so "E01|. Smith"
        ' gives "E01". Text without the separator is used as it stands, and view 1 always uses the
        ' whole text.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            If id.Length > 0 Then
                If id.IndexOf("|. ") > -1 Then
                    id = id.Substring(0, id.IndexOf("|. "))
                End If
            End If
        End If
        Session("ItemID") = id
        Dim sSQLDate As String
        sSQLDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' sPeriod is appended after AND in the non-details branches, so it must be a complete SQL
        ' condition.
        sPeriod = GetDateFilter(cmbPeriod.SelectedItem.Text, sSQLDate, False, "", "")
        ' The empty TransactionInvNum column gives this list the same shape as the joined query in
        ' the invoice details branch, so the grid gets the same columns either way.
        Session("TCSV_Select") = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, aHours, TEHours, TEDescription, ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,VendorBillID,CreatedOn,'' AS [TransactionInvNum]  FROM TimeEntry "
        If cmbViewBy.SelectedIndex = 0 Then
            ' Quotes in the ID are doubled before it goes inside the literal. This view filters by
            ' employee, so the employee column is hidden and the project column is shown.
            Session("TCSV_Where") = " WHERE TimeEntry.EmployeeID = '" & Replace(id, "'", "''") & "' AND " & sPeriod & " "

            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            GetColumnByHeaderText(gridTE, Session("gs_Employee_CusLabels_0")).Visible = False
            GetColumnByHeaderText(gridTE, Session("gs_Project_CusLabels_0")).Visible = True

            fp_GetCurrentIDs()

            ' Billable is reset from the activity text only when a refill is requested or the
            ' current and last project or employee IDs differ. Otherwise a manual change to the
            ' box survives ordinary refreshes. The same block repeats in the other views.
            If Session("TCSV_ReFillDDs") = True Or _
                                    Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or _
                                    Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then
                Dim lsActivityIDs() As String
                ' For "A1 |. Design |. NB" the third part is "NB", so Billable is cleared. Any
                ' other third part checks it, and with fewer than three parts the box is left
                ' alone.
                lsActivityIDs = Split(txtActivity.Text, " |. ")
                If Not lsActivityIDs Is Nothing Then
                    If lsActivityIDs.Length > 2 Then
                        If lsActivityIDs(2).Trim.EndsWith("NB") Then
                            chkBillable.Checked = False
                        Else
                            chkBillable.Checked = True
                        End If
                    End If
                End If

                Session("TCSV_ReFillDDs") = False
            End If

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            ' A ShowTimeEntryDetails query value turns on invoice details mode. The project, date
            ' range and invoice number all come from the query string, and the period dropdowns
            ' are ignored. TimeEntry is joined to TransactionTable so the real invoice number
            ' fills the column.
            If Request.QueryString("ShowTimeEntryDetails") <> "" Then
                Dim Proj_SDate, Proj_EDate As String
                Dim ProjectID, InvoiceNo As String
                Proj_SDate = ""
                Proj_EDate = ""
                InvoiceNo = ""
                ProjectID = ""
                ProjectID = Request.QueryString("ShowTimeEntryDetails")
                Proj_SDate = MakeUSDATE(Request.QueryString("DateFrom"), False)
                Proj_EDate = MakeUSDATE(Request.QueryString("DateTo"), False)
                InvoiceNo = Request.QueryString("InvoiceNo")
                ' After this, the box is not empty on later refreshes, so the empty-ID check above
                ' passes.
                txtEmpProj.Text = ProjectID
                Session("TCSV_Select") = "SELECT TimeEntry.TEID, TimeEntry.TEDate, TimeEntry.ProjectID,TimeEntry.EmployeeID,TimeEntry.ActivityID, TimeEntry.aHours, TimeEntry.TEHours, TimeEntry.TEDescription, TimeEntry.ProjectName, TimeEntry.TEBill, TimeEntry.TEPosted, TimeEntry.TEBillStatus, TimeEntry.TEMemoExists, TimeEntry.VendorBillID,TimeEntry.CreatedOn,TransactionTable.TransactionInvNum"
                Session("TCSV_Select") += " FROM TimeEntry"
                Session("TCSV_Select") += " INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID"
                Session("TCSV_Where") = " WHERE TimeEntry.ProjectID = '" & Replace(ProjectID, "'", "''") & "'"

                ' SQL providers get quoted date strings with any quotes doubled. Any other
                ' provider gets dates delimited by "#", with "#" stripped from the values first.
                Select Case Session("gs_DataProvider").ToUpper
                    Case "SQL"
                        Session("TCSV_Where") += " AND TimeEntry.TEDate BETWEEN '" & Replace(Proj_SDate, "'", "''") & "' AND "
                        Session("TCSV_Where") += "'" & Replace(Proj_EDate, "'", "''") & "'"
                    Case Else
                        Session("TCSV_Where") += " AND TimeEntry.TEDate BETWEEN #" & Replace(Proj_SDate, "#", "") & "# AND "
                        Session("TCSV_Where") += "#" & Replace(Proj_EDate, "#", "") & "#"
                End Select
                Session("TCSV_Where") += " AND TransactionTable.TransactionInvNum='" & Replace(InvoiceNo, "'", "''") & "'"

                ' Column 17 is shown only in invoice details mode, and the plain project view
                ' hides it.
                gridTE.Columns(17).Visible = True
            Else
                gridTE.Columns(17).Visible = False
                Session("TCSV_Where") = " WHERE ProjectID = '" & Replace(id, "'", "''") & "' AND " & sPeriod & " "
                Session("ViewBy") = Session("gs_Project_CusLabels_0")
                GetColumnByHeaderText(gridTE, Session("gs_Project_CusLabels_0")).Visible = False
                GetColumnByHeaderText(gridTE, Session("gs_Employee_CusLabels_0")).Visible = True

                fp_GetCurrentIDs()
                If Session("TCSV_ReFillDDs") = True Or _
                       Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or _
                       Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then
                    Dim lsActivityIDs() As String

                    lsActivityIDs = Split(txtActivity.Text, " |. ")
                    If Not lsActivityIDs Is Nothing Then
                        If lsActivityIDs.Length > 2 Then
                            If lsActivityIDs(2).Trim.EndsWith("NB") Then
                                chkBillable.Checked = False
                            Else
                                chkBillable.Checked = True
                            End If
                        End If
                    End If

                    Session("TCSV_ReFillDDs") = False
                End If
            End If

        ElseIf cmbViewBy.SelectedIndex = 2 Then
            ' This filters on EmployeeID like view 0, but the view label comes from
            ' VNDRCustonLabel.
            Session("TCSV_Where") = " WHERE EmployeeID = '" & Replace(id, "'", "''") & "' AND " & sPeriod & " "
            Session("ViewBy") = Session("VNDRCustonLabel")

            GetColumnByHeaderText(gridTE, Session("gs_Project_CusLabels_0")).Visible = True
            GetColumnByHeaderText(gridTE, Session("gs_Employee_CusLabels_0")).Visible = False

            fp_GetCurrentIDs()

            If Session("TCSV_ReFillDDs") = True Or _
                                    Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or _
                                    Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then
                Dim lsActivityIDs() As String

                lsActivityIDs = Split(txtActivity.Text, " |. ")
                If Not lsActivityIDs Is Nothing Then
                    If lsActivityIDs.Length > 2 Then
                        If lsActivityIDs(2).Trim.EndsWith("NB") Then
                            chkBillable.Checked = False
                        Else
                            chkBillable.Checked = True
                        End If
                    End If
                End If

                Session("TCSV_ReFillDDs") = False
            End If
        End If

        ' Approval filters are appended in every view, including details mode.
        Session("TCSV_Where") &= gf_ApplyApprovalFilters(ddApplyFilters)

        ' ShowSubmitted is a one-shot request. Its extra filters are applied once, then it and its
        ' companion keys are cleared, so the next refresh goes through fp_BuildEmpMgrFilterString.
        If Session("ShowSubmitted") = True Then
            'Added condition to check if user is not a Supervisor and to make sure the filter is not looking for Rejected time entries ('Excluded ones'), if that is the case, also filter by user, Supervisors can see everybody
            If Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") And Session("SelectSubmittedFilter") <> "Rejected" Then
                Session("TCSV_Where") += Session("ApprovedBy")
            End If
            If Session("ShowOnlyEmployee") <> "" Then
                Session("TCSV_Where") += " AND (EmployeeID = '" & Session("ShowOnlyEmployee") & "') "
            End If
            Session("ShowSubmitted") = False
            Session("ApprovedBy") = ""
            Session("ShowOnlyEmployee") = ""
            Session("SelectSubmittedFilter") = Nothing
        Else
            fp_BuildEmpMgrFilterString()
        End If

        ' The count and total queries below reuse the same WHERE and gs_EmpFilter text, so they
        ' cover exactly the rows the grid pages through.
        Session("TCSV_sSQL") = Session("TCSV_Select") & Session("TCSV_Where") & Session("gs_EmpFilter") & Session("TCSV_OrderBy") & ";"

        Dim sSQLCount As String
        ' The count must use the same FROM as the page query, so details mode counts over the
        ' join. When IsSQL2000 is set, COUNT(*) replaces the count of the ID column.
        If Request.QueryString("ShowTimeEntryDetails") <> "" Then
            sSQLCount = "SELECT COUNT(TimeEntry.TEID) FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            If Session("IsSQL2000") = True Then
                sSQLCount = "SELECT COUNT(*) FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            End If

        Else
            sSQLCount = "SELECT COUNT(TEID) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            If Session("IsSQL2000") = True Then
                sSQLCount = "SELECT COUNT(*) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";"
            End If
        End If


        sFilter = gf_ExecuteQueryScalar(sSQLCount, Session("cnGlobal"))
        ' An empty result sets the count to 1, which keeps the grid visible, while a real 0 hides
        ' the grid and the totals panel. VirtualItemCount tells the grid the full row count, so it
        ' can page even though only one page is bound.
        If sFilter <> "" Then
            MaximumRecords = CInt(sFilter)
        Else
            MaximumRecords = 1
        End If
        gridTE.VirtualItemCount = MaximumRecords
        If MaximumRecords > 0 Then
            gridTE.Visible = True
            txtMsg.Visible = False
        Else
            gridTE.Visible = False
            txtMsg.Visible = True
            pnlTotal.Style.Item("visibility") = "hidden"
            pnlTotal.Style.Item("display") = "none"
            chkShowTotals.Checked = False

        End If

        ' Only the requested page is fetched, with the grid's page number and size. The row limit
        ' passed is Session MaximumRecords, not the local count above.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("TCSV_sSQL")), CShort(PageNumber), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)
        BindGrid(gridTE, dt)
        fp_Bind_VendorBillImage()

        ' Hours columns 7 and 8 follow the hours text boxes, which fp_GetOtherSettings hides when
        ' ShowAHrs or ShowBHrs is False.
        If Not txtaHours.Visible Then
            gridTE.Columns(7).Visible = False
        Else
            gridTE.Columns(7).Visible = True
        End If
        If Not txtTEHours.Visible Then
            gridTE.Columns(8).Visible = False
        Else
            gridTE.Columns(8).Visible = True
        End If

        fp_ColorCoding()
        ' From here on, a runtime error moves on to the next statement. A failed totals query
        ' leaves the labels as far as they got, and the rest of the method still runs.
        On Error Resume Next

        'Check to see if user has rights to see totals
        Dim sSQLTotals As String
        Dim sTotals As String
        Dim sBillableY As String
        Dim sFrom As String = "TimeEntry "
        ' The totals must sum the same rows as the grid, so details mode uses the joined FROM.
        If Request.QueryString("ShowTimeEntryDetails") <> "" Then sFrom = "TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID "
        If Session("DoNotShowTotalsSys") = False Then
            sSQLTotals = gf_ExecuteQueryScalar("SELECT SUM(aHours) FROM " & sFrom & Session("TCSV_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
            If sSQLTotals = "" Then
                sSQLTotals = "0"
            End If

            lblTotHrs.Visible = True
            lblTotHrs.Text = "Total Hours = " & FormatNumber(sSQLTotals, CInt(Session("No_Decimals")))

            sBillableY = ""
            sBillableY = "SELECT SUM(aHours) FROM " & sFrom & Session("TCSV_Where") & Session("gs_EmpFilter") & " "
            ' Billable rows have TEBill = -1 and non-billable rows have TEBill = 0. A row with any
            ' other value counts only toward the total.
            sBillableY += "AND (TEBill = -1);"

            sTotals = gf_ExecuteQueryScalar(sBillableY, Session("cnGlobal"))
            If sTotals = "" Then
                sTotals = "0"
            End If

            lblBillablePercentage.Visible = True
            lblBillableHours.Visible = True
            lblNonBillableHours.Visible = True

            ' A total of "0" also covers an empty result, which avoids dividing by zero. For
            ' example, 40 total hours with 30 billable gives 100 * 30 / 40 = 75%, rounded to
            ' No_Decimals places.
            If sSQLTotals = "0" Then
                lblBillablePercentage.Text = "Billable Percentage = 0%"
                lblBillableHours.Text = "Billable Hours = 0 "
            Else
                lblBillablePercentage.Text = "Billable Percentage = " & FormatNumber(100 * CDbl(sTotals) / CDbl(sSQLTotals), CInt(Session("No_Decimals"))) & "%"
                lblBillableHours.Text = "Billable Hours = " & sTotals
            End If

            sBillableY = "SELECT SUM(aHours) FROM " & sFrom & Session("TCSV_Where") & Session("gs_EmpFilter") & " "
            sBillableY += "AND (TEBill = 0);"

            sTotals = gf_ExecuteQueryScalar(sBillableY, Session("cnGlobal"))
            ' An empty result and zero both show 0 non-billable hours.
            If sTotals = "0" Or sTotals = "" Then
                lblNonBillableHours.Text = "Non-Billable Hours = 0 "
            Else
                lblNonBillableHours.Text = "Non-Billable Hours = " & sTotals
            End If
        Else
            lblTotHrs.Visible = False
            lblBillablePercentage.Visible = False
            lblNonBillableHours.Visible = False
            lblBillableHours.Visible = False
            pnlTotal.Visible = False
        End If
        setSecurity()
        Call fp_HideEditPanel(True)
        ' Each refresh returns the page to copy mode: the link reads Copy again, the copy icon is
        ' restored and CopyEntriesClicked is cleared.
        LnkPaste.Text = "Copy"
        cmdPaste.ImageUrl = "~/imagescss/icons_Small/page_copy.png"
        Me.ViewState("CopyEntriesClicked") = "False"
    End Sub

    ' /****************************************************
    ' NAME: fp_NavigateToHome
    ' PURPOSE: Let us navigate to home page but also release
    '          current page so memory is release.
    '          Make sure to remove ALL variables that cannot be left in
    '          Memory otherwise having multiple pages to be references for too long can
    '          Slow down server.
    '****************************************************
    Private Sub fp_NavigateToHome()
        ' Releasing the page-level tables lets their rows be freed once the page is left.
        dt = Nothing
        dt_Emp = Nothing
        dt_Proj = Nothing
        dt_Activity = Nothing
        dt_Vendor = Nothing
        ' These keys are shared with other timecard pages, so they are removed only when
        ' IS_FRMTC2_LOADED, IS_FRMST_LOADED and IS_FRMTIMER_LOADED are all absent. DATE_ENT_OLDER,
        ' DATE_ENT_GREATER and SHOW_START_STOP are among the values fp_GetOtherSettings writes.
        If Session("IS_FRMTC2_LOADED") Is Nothing And _
                  Session("IS_FRMST_LOADED") Is Nothing And _
                  Session("IS_FRMTIMER_LOADED") Is Nothing Then
            Session.Remove("giTEAllowUpdate")
            Session.Remove("giTEAllowDelete")
            Session.Remove("giTERUDNUrTEs")
            Session.Remove("giTEAccesTopEval")
            Session.Remove("giAllowPostTEs")
            Session.Remove("giAllowBN_NB")
            Session.Remove("giTEAllowPrint")
            Session.Remove("giTEAllowMemo")
            Session.Remove("giTEAllowAddNew")
            Session.Remove("gi_TEAllowPostedEdit")
            Session.Remove("gi_TEAllowBilledEdit")
            Session.Remove("gi_TEShowBill_CostRates")
            Session.Remove("gi_TEAllowDescriptionEdit")
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("HideTaxFieldforTE")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENSICK")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("DATE_ENT_OLDER")
            Session.Remove("DATE_ENT_GREATER")
            Session.Remove("SHOW_START_STOP")
            Session.Remove("gi_allow_RUD_EmpMNGR")
            Session.Remove("gi_TEAllow_OT")
        End If
        ' The focus ID and this page's loaded flag are removed whatever the other pages' state.
        Session.Remove("gs_TC1FocusID")
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMTC1_LOADED")
        ' Navigation is left to the client, where the registered block calls the LogoutNavigator
        ' function.
        Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

#End Region
End Class
