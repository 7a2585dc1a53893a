' Drives the time card grid and its filter controls. It builds a session-held employee filter
' clause, attaches client-side script handlers to the entry controls, and handles the grid's sort,
' paging, delete and selection events. Grid queries are joined from the session pieces
' TCSV_Select, TCSV_Where, gs_EmpFilter and TCSV_OrderBy, so the employee filter only reaches a
' re-sorted query if fp_BuildEmpMgrFilterString has already set gs_EmpFilter. Changing the view
' mode clears the entry fields, reloads the grid from page 0 and caches fresh employee, vendor,
' project and activity lookup tables in session for the AJAX lists. The filter links save display
' settings, clear cached lookup tables and redirect to a filter page, leaving ReturnURL pointing
' back here.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports WebSuite.BQENUMS


Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' Chooses one of four values for gs_EmpFilter. When giTERUDNUrTEs is True the filter is empty.
    ''' With manager rights it matches one employee plus everyone whose EmpManager is the current
    ''' user. Otherwise it matches only the current user. Every non-empty value starts with " AND ",
    ''' so it must be appended after an existing WHERE clause.
    ''' </summary>
    Private Sub fp_BuildEmpMgrFilterString()
        If Session("giTERUDNUrTEs") = False Then
            If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                ' Only when submitted time is shown for a specific employee does the first
                ' alternative use ShowOnlyEmployee instead of the user ID. For example, manager M1
                ' viewing E7 gives " AND ((EmployeeID='E7') OR (EmployeeID IN ( SELECT EmployeeID
                ' FROM Employee WHERE Employee.EmpManager='M1')) )".
                If Session("ShowSubmitted") = True AndAlso Session("ShowOnlyEmployee") <> "" Then
                    ViewState("DashBoard_ShowSubmittedTime") = "True"
                    ' Replace doubles any single quote inside the value, so an ID such as O'N is
                    ' written as O''N and the quoted SQL literal is not cut short.
                    Session("gs_EmpFilter") = " AND ((EmployeeID='" & Replace(CStr(Session("ShowOnlyEmployee")), "'", "''") & "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')) )"
                Else
                    Session("gs_EmpFilter") = " AND ((EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')) )"
                End If
            Else
                ' Without manager rights the user sees only their own rows: user U3 gives " AND
                ' (EmployeeID='U3') ".
                Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
            End If
        Else
            ' An empty string, so concatenating it into the query adds no condition at all.
            Session("gs_EmpFilter") = ""
        End If
    End Sub


    ''' <summary>
    ''' Keeps the classification table in session and sets up the list click to open the full-list
    ''' popup, which writes its choice back into txtClassification with entry type EL.
    ''' </summary>
    Sub fp_PopulateClassification()
        fdt_classification = gf_GetClassificationTE_EL("EL")
        Session("Classification") = fdt_classification
        lstClassification.Attributes.Add("onclick", "javascript:GetFullList('txtBx=" & 31 & "&ReqObj=" & 1 & "&reqtextbxName=txtClassification&flts=True&ShowSupervisor=False&Entrytype=EL','divFullList','txtClassification');")
    End Sub
    ''' <summary>
    ''' Adds client-side script to the entry controls. Each string is emitted as-is into the
    ''' rendered attribute, so every function it names must exist in the page's JavaScript.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
        ' Turning off browser autocomplete stops the browser's own suggestion list from appearing
        ' alongside the lstMatch list that GetItemsTE fills.
        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtActivity');")

        txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        txtEmpProj2.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtEmpProj2.Attributes.Add("autocomplete", "off")
        txtEmpProj2.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj2')")

        txtClassification.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
        txtClassification.Attributes.Add("autocomplete", "off")
        txtClassification.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtClassification')")

        txtIncomeAccount.Attributes.Add("onkeyup", "javascript:GetDropdownItemsTEEL(this,event,'getincomeexpenseaccountid');")
        txtIncomeAccount.Attributes.Add("autocomplete", "off")
        txtIncomeAccount.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtIncomeAccount');")

        txtExpenseAccount.Attributes.Add("onkeyup", "javascript:GetDropdownItemsTEEL(this,event,'getincomeexpenseaccountid');")
        txtExpenseAccount.Attributes.Add("autocomplete", "off")
        txtExpenseAccount.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtExpenseAccount');")

        ' Returning the confirm result cancels the delete postback when the user answers No.
        cmdDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record(s)?');")
        lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record(s)?');")

        ddStartTime.Attributes.Add("onchange", "javascript:calculatetime()")
        ddStopTime.Attributes.Add("onchange", "javascript:calculatetime()")

        lnkFind.Attributes.Add("href", "javascript:FindScreen()")

        ' The onblur script is chosen from the checkbox state when this method runs, so a change
        ' to chkShowControlHours takes effect only the next time the method runs.
        If chkShowControlHours.Checked Then
            txtaHours.Attributes.Add("onblur", "javascript:ChangeAHrs();getControlHoursSummary(this);")
        Else
            txtaHours.Attributes.Add("onblur", "javascript:ChangeAHrs();")
        End If

        If gf_GetSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "") Then
            txtTEHours.Attributes.Add("onblur", "javascript:ChangeBHrs()")
        Else
            txtTEHours.Attributes.Add("onblur", "javascript:ChangeBHrs()")
        End If
        txtTECostRate.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate')")
        txtTEBillRate.Attributes.Add("onblur", "javascript:validateNumbers(this);EnforceNumberOfGlobalDecimals(this,'Rate')")

        txtTETax1.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this)")
        txtTETax1.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")

        txtTETax2.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this)")
        txtTETax2.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")

        txtTETax3.Attributes.Add("onfocus", "javascript:FocusedTEandEL(this)")
        txtTETax3.Attributes.Add("onblur", "javascript:validateNumbers(this);RestorePreviousTax(this);")

        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")

        ddDay2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        ddMonth2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
        ddYear2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")

        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")

        lnkToday2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','today')")
        lnkNextDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','next')")
        lnkPreviousDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','previous')")

        txtTEDescription.Attributes.Add("onblur", "javascript:checklength(this, '100');CleanString(this);")
        lnkPrintSV2.Attributes.Add("onclick", "javascript:return PrintTEReport('SheetView','TC1')")

        ' The session date-time pattern is embedded inside a quoted script literal, and the
        ' timestamp is inserted into txtTEMemo.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtTEMemo','" & Session("ShortDateTimePattern") & "');")
        ' Opens the paste-special page in a named window. The trailing return false keeps the link
        ' from also posting back.
        LnkPasteSpecial.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/Pastespecial.aspx','PastespecialDailogue','status=0,top=20,left=70,toolbar=0,width=630,height=400,scrollbars=1,resizable=0');Nwnd.focus();return false;")
        cmdPasteSpecial.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/Pastespecial.aspx','PastespecialDailogue','status=0,top=20,left=70,toolbar=0,width=630,height=400,scrollbars=1,resizable=0');Nwnd.focus();return false;")

    End Sub
    ''' <summary>
    ''' Deletes only when the command name is DELETE in any letter case and the row's chkSelected
    ''' box is ticked. After fp_DeleteTE it hides the edit panel and reloads the same grid page.
    ''' </summary>
    Protected Sub gridTE_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTE.DeleteCommand

        'confirms if it's a delete click before proceeding...
        If e.CommandName.ToUpper <> "DELETE" Then Exit Sub
        'exit if the current item is not check
        If Not CType(e.Item.FindControl("chkSelected"), CheckBox).Checked Then Exit Sub
        'select the item before deleting
        CType(e.Item.FindControl("chkSelected"), CheckBox).Checked = True
        fp_DeleteTE()

        fp_HideEditPanel(True)
        fp_Refresh(gridTE.CurrentPageIndex)
    End Sub


	''' <summary>
	''' Toggles the sort direction for repeated clicks on one column. Clicking Hours gives "Hours
	''' ASC", clicking it again gives "Hours DESC", and a third click gives ASC again. Clicking a
	''' different column always restarts at ASC.
	''' </summary>
	Private Sub gridTE_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridTE.SortCommand

        Dim sSortField As String
		If Session("TCSV_LastSortField") = e.SortExpression.ToString Then
            If Session("TCSV_LastSortOrder") = "ASC" Then
                sSortField = e.SortExpression.ToString & " DESC"
                Session("TCSV_LastSortOrder") = "DESC"
            Else
                sSortField = e.SortExpression.ToString & " ASC"
                Session("TCSV_LastSortOrder") = "ASC"
            End If
        Else
			sSortField = e.SortExpression.ToString & " ASC"
            Session("TCSV_LastSortOrder") = "ASC"
		End If

        Session("TCSV_OrderBy") = "ORDER BY " & sSortField
        ' The employee filter goes straight after TCSV_Where because it begins with AND, and ORDER
        ' BY goes last. The joined statement is stored so paging can reuse it unchanged.
        Session("TCSV_sSQL") = Session("TCSV_Select") & Session("TCSV_Where") & Session("gs_EmpFilter") & Session("TCSV_OrderBy") & ";"
        ' Reloads with the current page index and the ddRows page size rather than jumping back to
        ' the first page.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), Session("TCSV_sSQL"), gridTE.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridTE, dt)

        'code to turn grids off and on is handled here

        If Not txtaHours.Visible Then gridTE.Columns(7).Visible = False Else gridTE.Columns(7).Visible = True
        ' Columns 7 and 8 follow the visibility of the two hours text boxes. These are fixed
        ' positions, so reordering the grid columns in the markup means updating these indices.
        If Not txtTEHours.Visible Then gridTE.Columns(8).Visible = False Else gridTE.Columns(8).Visible = True
        fp_ColorCoding()
        fp_Bind_VendorBillImage()

        ' Stored only after the comparison above, so the next sort click is compared against this
        ' column.
        Session("TCSV_LastSortField") = e.SortExpression.ToString
        'save sort order here so it remains the same for next time
        gridTE.SelectedIndex = -1
		' Saves the sort under the upper-cased user ID so it is kept for the next visit.
		gf_WriteSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "TCSV_GRID_SORTFLD", sSortField, True, Session("gs_UserID").ToUpper)

        fp_SaveDisplaySettings()
    End Sub
	''' <summary>
	''' Paging reuses the stored TCSV_sSQL, so the current sort and employee filter stay in force on
	''' every page.
	''' </summary>
	Private Sub gridTE_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridTE.PageIndexChanged
            gridTE.CurrentPageIndex = e.NewPageIndex
        'must refresh to reload selected items list

        dt = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), Session("TCSV_sSQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridTE, dt)
        'code to turn grids off and on is handled here

        If Not txtaHours.Visible Then gridTE.Columns(7).Visible = False Else gridTE.Columns(7).Visible = True
        If Not txtTEHours.Visible Then gridTE.Columns(8).Visible = False Else gridTE.Columns(8).Visible = True
        fp_ColorCoding()
        fp_Bind_VendorBillImage()
        ' Clears the selection because the row indices now belong to a different page.
        gridTE.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Switches the view mode. Index 0 is by employee, 1 is by project and 2 is by vendor; labels
    ''' and session keys are swapped to match.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty
        txtEmpProj2.Text = String.Empty
        txtActivity.Text = String.Empty

        txtTEDescription.Text = String.Empty
        txtProjectName.Text = String.Empty
        txtaHours.Text = String.Empty
        txtTEHours.Text = String.Empty
        txtTECostRate.Text = String.Empty
        txtTEBillRate.Text = String.Empty

        ' Each branch clears the remembered current IDs that no longer fit the new mode, before
        ' the grid is refreshed.
        If cmbViewBy.SelectedIndex = 0 Then

            Session("TCSV_CurrentProjectID") = ""

            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"

            Session("ViewBy") = Session("gs_Employee_CusLabels_0")

        ElseIf cmbViewBy.SelectedIndex = 1 Then

            Session("TCSV_CurrentProjectID") = ""
            Session("TCSV_CurrentEmployeeID") = ""

            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"

            Session("ViewBy") = Session("gs_Project_CusLabels_0")
            ' Name matching is hidden in project mode, and no branch here shows it again.
            chkMatchByName.Visible = False

        ElseIf cmbViewBy.SelectedIndex = 2 Then
            Session("TCSV_CurrentProjectID") = ""
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("VNDRCustonLabel")

        End If
        ' The refill flag is set before the refresh and again afterwards, so it is True when this
        ' handler ends whatever fp_Refresh did with it.
        Session("TCSV_ReFillDDs") = True
        ' A new mode restarts paging at page 0.
        fp_Refresh(0)

        Session("TCSV_ReFillDDs") = True
        Session("TCSV_LastProjectID") = ""
        Session("TCSV_LastEmployeeID") = ""
        Session("TCSV_LastActivityID") = ""

        ' In employee and vendor modes the first box holds the employee and the second the
        ' project; project mode swaps them. The boxes were cleared above, so unless fp_Refresh
        ' refills them these IDs are empty.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then 'viewing by employee
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text

        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text

        End If
        obj_GetDataTable.CurrentUserLoggedIn = CType(Session("gs_UserID"), String)
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = Me.chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' Falls back to a cap of 1000 records when the session holds no MaximumRecords.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' Reads project control from whichever box holds the project in the current mode. An empty
        ' project defaults to True.
        If cmbViewBy.SelectedIndex = 1 Then 'viewing by project
            'get the project control setting for the project in session
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
            Else
                Session("UseProjectCtrl") = True
            End If

        Else 'viewing by employee

            'get the project control setting for the project in session
            If txtEmpProj2.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
            Else
                Session("UseProjectCtrl") = True
            End If

        End If
        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl") 'this setting will be obtained depending on the project selected
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giTE_ApplyPConEC")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        ' Caches five active-record lookup tables in session under TcSV*AJAX keys for the time
        ' card page's AJAX lists.
        Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.EmpVen, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Employees, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVVendorTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Vendors, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Projects, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(WebSuite.BQENUMS.BQWS_TableName.Activities, WebSuite.BQENUMS.BQWS_Status.Active, WebSuite.BQENUMS.BQWS_CallingPage.TimeCardPage, "")

        ' Clears the stored last-AJAX request values so they do not carry over from the previous
        ' view mode.
        Session("LastAjaxSenderID") = Nothing
        Session("LastAjaxEmployeeID") = Nothing
        Session("LastAjaxProjectID") = Nothing
        Session("LastAjaxFilterOn") = Nothing
        Session("LastAjaxActivityID") = Nothing

    End Sub

    Private Sub gridTE_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridTE.SelectedIndexChanged
        FillTimeEntryDetails()
    End Sub

    ''' <summary>
    ''' In employee or vendor mode this opens the employee filter page and drops the cached TcSV
    ''' employee, vendor and combined tables. In project mode it opens the project filter page
    ''' instead.
    ''' </summary>
    Private Sub LnkEmpProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Session("TcSVEmpVenTableAJAX") = Nothing
            Session("TcSVEmployeeTableAJAX") = Nothing
            Session("TcSVVendorTableAJAX") = Nothing
            ' Passing True ends the current response at the redirect, so nothing after it runs.
            Response.Redirect("../Filters/FilterPageEmployee.aspx", True)
        Else
            fp_SaveDisplaySettings()
            Session("ProjectTableAJAX") = Nothing
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the first filter link: in employee or vendor mode the second box holds the
    ''' project, so the project filter page opens. In project mode it clears EmpVenTableAJAX,
    ''' EmployeeTableAJAX and VendorTableAJAX and opens the employee filter page.
    ''' </summary>
    Private Sub lnkEmpProj2Filters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEmpProj2Filters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Session("ProjectTableAJAX") = Nothing
            Response.Redirect("../Filters/FilterPageProjectBI.aspx")
        Else
            fp_SaveDisplaySettings()
            Session("EmpVenTableAJAX") = Nothing
            Session("EmployeeTableAJAX") = Nothing
            Session("VendorTableAJAX") = Nothing
            Response.Redirect("../Filters/filterpageemployee.aspx")
        End If
    End Sub

    ''' <summary>
    ''' The activity filter is the same in every view mode, so there is no branch here.
    ''' </summary>
    Private Sub lnkActivityFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkActivityFilters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        fp_SaveDisplaySettings()
        Session("ActivityTableAJAX") = Nothing
        Response.Redirect("../Filters/FilterPageActivity.aspx")
    End Sub

    ''' <summary>
    ''' The image button and the link both route to fp_SubmitAll, so submitting behaves the same
    ''' from either control.
    ''' </summary>
    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

    Private Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

End Class
