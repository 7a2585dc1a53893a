' Lists the files linked to records of the current project, whose ID is held in
' Session("ProjectID_projcenter"), and lets the user filter them by record kind and date range,
' page and sort the grid, edit a file's description and delete a link. Page_Load checks the
' session and the file-attach right on every request. On first load it reads the per-user rights
' into ViewState, fills the date and kind dropdowns, and restores the user's last saved settings,
' which also binds the grid. Most event handlers finish by calling fp_BindGrid, which rebuilds its
' SQL from the dropdowns and session on each call instead of caching rows. ViewState carries the
' permission flags, the last sort field and order, and the parent record key a delete needs.
' Closing the page saves the dropdown choices so that fp_GetLastUserInfo can restore them next
' time.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ProjectCenter_frmprojcenterdocs_files
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request, postbacks included, so the session and permission checks guard every
    ''' handler below; Response.End stops the page before any handler or binding runs. The order of
    ''' the first-load block matters: the rights must be in ViewState before fp_ImplementSecurities
    ''' reads them, and the date dropdowns must be filled before fp_FillDatedd and
    ''' fp_GetLastUserInfo select values in them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Test for a valid session
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The page-level file-attach right is checked here, apart from the finer LinkedDocument
        ' rights that fp_getUserSecurity reads later.
        If Session("MainSecurity_FileAttach") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Page)
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ImplementSecurities()

            ' fp_FillDatedd and fp_GetLastUserInfo select day, month and year values in these six
            ' lists, so the lists are filled first.
            gp_FillDateDropdowns(Me.ddMonthFrom, Me.ddDayFrom, Me.ddYearFrom, True)
            gp_FillDateDropdowns(Me.ddMonthTo, Me.ddDayTo, Me.ddYearTo, True)
            Call fp_FillDatedd()
            fp_FillCombos()
            fp_GetLastUserInfo()
            ' The current project ID is copied into both range boxes. fp_BindGrid overwrites them
            ' from the same session value on every bind.
            If Not IsNothing(Session("ProjectID_projcenter")) OrElse Session("ProjectID_projcenter") <> "" Then
                txtFrom.Text = CStr(Session("ProjectID_projcenter"))
                txtTo.Text = CStr(Session("ProjectID_projcenter"))
            End If
            ' Every ViewBy index leaves the range panel hidden on first load. fp_FillDD shows it
            ' again when the kind selection changes.
            Select Case ddViewBy.SelectedIndex
                Case 0, 1, 2, 7, 10, 16, 17, 18
                    divFromTo.Visible = False
                Case Else
                    divFromTo.Visible = False
            End Select
        End If

    End Sub

    ''' <summary>
    ''' The from/to dropdowns are recomputed before the rebind because fp_BindGrid reads its date
    ''' range from those dropdowns, not from ddPeriod.
    ''' </summary>
    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged
        fp_FillDatedd()
        Call fp_BindGrid(gridLinkedDocuments.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Client attributes are added at PreRender, after any handler has run, so they are present on
    ''' first load and on every postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    ''' <summary>
    ''' Deletes one LinkedFiles row. When no link of the same kind remains for the parent record, it
    ''' also clears HasLinkedFiles on the parent row. The grid row's cells supply the keys: cell 0
    ''' is the LinkedFileID, cell 1 the LinkedRecordID and cell 2 the EntryType number.
    ''' </summary>
    Protected Sub gridLinkedDocuments_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridLinkedDocuments.DeleteCommand
        Dim strDeletedDoctID As String
        Dim lsSql, lsReturn As String

        strDeletedDoctID = e.Item.Cells(0).Text
        ' The parent key goes into ViewState rather than being passed as an argument because
        ' fp_UpdateHasLinkedFiles reads it from there. It must be set before that call.
        ViewState.Item("LinkedRecordID") = e.Item.Cells(1).Text
        ' An empty file-ID cell skips everything, including the event log entry and the rebind.
        If strDeletedDoctID <> "" Then
            lsSql = "DELETE FROM LinkedFiles "
            ' GUID literals differ by provider: the SQL provider takes a quoted '{...}' string,
            ' and any other provider gets the {guid {...}} escape form.
            If Session("gs_DataProvider") = "SQL" Then
                lsSql = lsSql & "WHERE LinkedFileID = '{" & strDeletedDoctID & "}';"
            Else
                lsSql = lsSql & "WHERE LinkedFileID = {guid {" & strDeletedDoctID & "}};"
            End If
            ' The text returned by the delete call is kept for the flag check below.
            lsReturn = CStr(gf_ExecuteQuery(CType(Session.Item("CnGlobal"), System.Data.OleDb.OleDbConnection), lsSql))
            ' if this the last linked file then set the hasLinked flag in the parent table to false
            Dim loCmd As New System.Data.OleDb.OleDbCommand("SELECT count(*) FROM LinkedFiles WHERE LinkedRecordID = ? AND EntryType = ?;", CType(Session.Item("CnGlobal"), System.Data.OleDb.OleDbConnection))
            ' The count query uses positional ? parameters, so these two AddWithValue calls must
            ' stay in this order: the record key first, then the EntryType.
            loCmd.Parameters.AddWithValue("?", ViewState.Item("LinkedRecordID").ToString)
            loCmd.Parameters.AddWithValue("?", CInt(e.Item.Cells(2).Text))
            ' The flag is cleared only when no links of this type remain for the record and the
            ' delete call returned "1". Example: a time entry with two attached files keeps its
            ' flag after the first delete, when the count is 1, and loses it after the second,
            ' when the count is 0.
            If CInt(loCmd.ExecuteScalar()) = 0 And lsReturn = "1" Then
                ' Maps the EntryType number to a parent table, its key column and whether that key
                ' is a GUID, which sets how fp_UpdateHasLinkedFiles quotes the key. Types 5 and 6
                ' both target Employee, and 13 and 14 both target Budget. The cell text is matched
                ' against integer cases through Visual Basic's implicit conversion.
                Select Case e.Item.Cells(2).Text
                    Case 1
                        fp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID")
                    Case 2
                        fp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID")
                    Case 3
                        fp_UpdateHasLinkedFiles("Project", "ProjectID", "String")
                    Case 4
                        fp_UpdateHasLinkedFiles("Client", "ClientID", "String")
                    Case 5
                        fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                    Case 6
                        fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                    Case 7
                        fp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "GUID")
                    Case 8
                        fp_UpdateHasLinkedFiles("PurchasePrder", "POID", "String")
                    Case 9
                        fp_UpdateHasLinkedFiles("TransactionTable", "TransactionID", "String")
                    Case 10
                        fp_UpdateHasLinkedFiles("Payment", "PayID", "GUID")
                    Case 11
                        fp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String")
                    Case 12
                        fp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String")
                    Case 13
                        fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                    Case 14
                        fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                    Case 15
                        fp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String")
                    Case 16
                        fp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID")
                    Case 17
                        fp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "GUID")
                    Case 18
                        fp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID")
                    Case 19
                        fp_UpdateHasLinkedFiles("Activity", "ActivityID", "String")
                    Case 20
                        fp_UpdateHasLinkedFiles("Expense", "ExpID", "String")

                End Select

            End If
            ' Logs the delete, using the description in the row's txtDescription text box as the
            ' detail.
            Call WriteToEventLogFile(Session("gs_UserID").ToString, "Link Files", "Delete", CType(e.Item.FindControl("txtDescription"), TextBox).Text)
            ' When the deleted row was the only one on its page, the pager goes back to the first
            ' page so that the rebind does not ask for a page with no rows left. Example: deleting
            ' the single row on the fourth page shows the first page.
            If gridLinkedDocuments.Items.Count = 1 Then gridLinkedDocuments.CurrentPageIndex = 0
            fp_BindGrid(gridLinkedDocuments.CurrentPageIndex)
        End If
    End Sub

    ''' <summary>
    ''' Adjusts each data row as it binds; the ItemType test skips header, footer and pager rows.
    ''' Cells 10 and 11 hold the update and delete controls and are enabled from the ViewState
    ''' rights set by fp_getUserSecurity, so a user without delete rights sees a disabled delete
    ''' cell.
    ''' </summary>
    Protected Sub gridLinkedDocuments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridLinkedDocuments.ItemDataBound
        Dim strTemp As String

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(10).Enabled = ViewState.Item("giLinkedDocuments_AllowUpdate")
            e.Item.Cells(11).Enabled = ViewState.Item("giLinkedDocuments_AllowDelete")
            ' Cell 2 carries the numeric EntryType, and cells 4 and 5 are relabelled from it. The
            ' ddViewBy item positions come from the fixed label order in fp_FillCombos, so
            ' reordering that array changes these labels. Example: EntryType 7 shows
            ' ddViewBy.Items(4), the vendor bill label. Type 15 and types with no case keep their
            ' bound text.
            If e.Item.Cells(2).Text <> "" Then
                Select Case CInt(e.Item.Cells(2).Text)
                    Case 1  ' Expense Log Entry
                        e.Item.Cells(4).Text = CStr(Session("ELCustomLabel"))
                    Case 2  ' Time Entry
                        e.Item.Cells(4).Text = "Time Entry"
                        e.Item.Cells(5).Text = ddViewBy.Items(2).Text
                    Case 3  ' Project
                        e.Item.Cells(5).Text = ddViewBy.Items(3).Text
                    Case 7  ' Vendor Bill
                        e.Item.Cells(5).Text = ddViewBy.Items(4).Text
                        e.Item.Cells(4).Text = CStr(Session("VNDRCustonLabel") & " Bill")
                    Case 8  ' Purchase Order
                        e.Item.Cells(5).Text = ddViewBy.Items(5).Text
                    Case 9  ' Invoices
                        e.Item.Cells(5).Text = ddViewBy.Items(6).Text
                    Case 10  ' Expense Bill Payment
                        e.Item.Cells(5).Text = ddViewBy.Items(7).Text
                    Case 11  ' Service Fee schedule 
                        e.Item.Cells(5).Text = ddViewBy.Items(8).Text
                    Case 12   ' Expense Fee Schedule
                        e.Item.Cells(5).Text = ddViewBy.Items(9).Text
                    Case 13  ' LABOR budget
                        e.Item.Cells(5).Text = ddViewBy.Items(10).Text
                    Case 14 ' Expense budget
                        e.Item.Cells(5).Text = ddViewBy.Items(11).Text
                    Case 15 ' Contacts
                    Case 16
                        e.Item.Cells(4).Text = "Messages"

                    Case 17
                        e.Item.Cells(4).Text = ddViewBy.Items(12).Text
                        e.Item.Cells(5).Text = ddViewBy.Items(12).Text
                End Select

            End If
            ' Cell 9 holds the stored file path, and only its file-name part is shown. Names over
            ' 30 characters are cut to their first 25 plus "...", so a 40-character name shows as
            ' 28 characters while a name of exactly 30 stays whole.
            strTemp = System.IO.Path.GetFileName(e.Item.Cells(9).Text)
            If strTemp.Length > 30 Then
                strTemp = strTemp.Substring(0, 25) & "..."
            End If
            CType(e.Item.FindControl("FileLink"), HyperLink).Text = strTemp
            If CType(e.Item.FindControl("FileLink"), HyperLink) IsNot Nothing Then
                ' The link opens FileAttach.aspx with the LinkedFileID from cell 0 rather than
                ' pointing at the stored path.
                CType(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = "~/FileAttach/FileAttach.aspx?FID=" & e.Item.Cells(0).Text
            End If
        End If

    End Sub

    ''' <summary>
    ''' Binds the requested page and selects its first row. Any exception is swallowed, so the page
    ''' still renders.
    ''' </summary>
    Protected Sub gridLinkedDocuments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridLinkedDocuments.PageIndexChanged
        Try
            gridLinkedDocuments.CurrentPageIndex = e.NewPageIndex
            Call fp_BindGrid(e.NewPageIndex)
            ' Setting SelectedIndex from code does not raise SelectedIndexChanged, so no
            ' description is saved here.
            gridLinkedDocuments.SelectedIndex = 0
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Selecting a row writes the text in its txtDescription box back to LinkedFiles, so selecting
    ''' a row also saves an edited description. An empty box stores NULL instead of an empty string,
    ''' and other text passes through gf_CleanString before it is quoted. Nothing runs when no row
    ''' is selected.
    ''' </summary>
    Protected Sub gridLinkedDocuments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridLinkedDocuments.SelectedIndexChanged
        Dim lsID, lsDescription, lsSql As String

        If gridLinkedDocuments.SelectedItem Is Nothing Then
        Else
            lsID = gridLinkedDocuments.SelectedItem.Cells(0).Text.Trim
            lsDescription = CType(gridLinkedDocuments.SelectedItem.FindControl("txtDescription"), TextBox).Text

            If lsID <> "" Then
                If lsDescription = "" Then
                    lsSql = "UPDATE LinkedFiles SET Description = NULL "
                Else
                    lsSql = "UPDATE LinkedFiles SET Description = '" & gf_CleanString(lsDescription) & "' "
                End If
                ' The GUID key is split by provider in the same way as in the delete handler.
                If Session("gs_DataProvider") = "SQL" Then
                    lsSql = lsSql & "WHERE LinkedFileID = '{" & lsID & "}';"
                Else
                    lsSql = lsSql & "WHERE LinkedFileID = {guid {" & lsID & "}};"
                End If
                ' The update is skipped when no connection is stored in session, but the grid is
                ' still rebound.
                If Session.Item("CnGlobal") IsNot Nothing Then
                    gf_ExecuteQuery(CType(Session.Item("CnGlobal"), System.Data.OleDb.OleDbConnection), lsSql)
                End If
            End If
            ' Rebinding at page 0 rather than the current page sends the user back to the first
            ' page after each save.
            fp_BindGrid(0)
        End If
    End Sub

    ''' <summary>
    ''' fp_FillDD must run first: it rebuilds the range lookup for the new kind and shows or hides
    ''' the range panel before the grid is rebound with that kind's query.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        Call fp_FillDD()
        Call fp_BindGrid(gridLinkedDocuments.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Rebinds the current page with the current filters. The SQL is rebuilt on each call, so rows
    ''' added elsewhere in the meantime appear.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Clicking the same column header again flips between ASC and DESC, while a different column
    ''' always starts at ASC. Example: clicking Description, then Description again, then
    ''' LastUpdated gives Description ASC, Description DESC, LastUpdated ASC. The field and order
    ''' are kept in ViewState across postbacks and are also read by fp_SaveDisplaySettings.
    ''' </summary>
    Protected Sub gridLinkedDocuments_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridLinkedDocuments.SortCommand
        Dim lsSortString As String

        If ViewState.Item("fs_LastSortField_LD") = e.SortExpression.ToString Then
            If ViewState.Item("fs_LastSortOrder_LD") = "ASC" Then
                lsSortString = e.SortExpression.ToString & " DESC"
                ViewState.Item("fs_LastSortOrder_LD") = "DESC"
            Else
                lsSortString = e.SortExpression.ToString & " ASC"
                ViewState.Item("fs_LastSortOrder_LD") = "ASC"
            End If
        Else
            lsSortString = e.SortExpression.ToString & " ASC"
            ViewState.Item("fs_LastSortOrder_LD") = "ASC"
        End If

        ViewState.Item("fs_LastSortField_LD") = e.SortExpression.ToString

        ' The finished clause is passed to fp_BindGrid as its third argument, pSortField; the page
        ' size is left at its default of 15.
        lsSortString = " ORDER BY " & lsSortString
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, , lsSortString)

    End Sub

    ''' <summary>
    ''' Saves the current dropdown and sort choices, then registers a script that calls the
    ''' client-side LogoutNavigator function when the response loads in the browser.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        fp_SaveDisplaySettings()

        ' The script is registered under the FileAttach_LinkedDocuments type and the key "Close",
        ' so registering it twice in one request emits it only once.
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_LinkedDocuments), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Reuses the image-button handler, which reads neither of its arguments, so Nothing is passed
    ''' for both.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Turns the ddPeriod choice into concrete from/to dates and writes them back into the six
    ''' day/month/year dropdowns, which fp_BindGrid reads. The custom-date panels and calendar
    ''' buttons are disabled first and enabled again only for CUSTOM, so the preset periods cannot
    ''' be edited by hand.
    ''' </summary>
    Private Sub fp_FillDatedd()
        Dim ldDate1, ldDate2 As Date
        Dim liSubtractDays As Integer

        pnlDateFrom.Enabled = False
        pnlDateTo.Enabled = False
        ImgCalendarFrom.Visible = False
        ImgCalendarTo.Visible = False
        Select Case ddPeriod.SelectedValue.ToString.ToUpper
            ' ALL runs from 1 January 1970 to 1 January of next year. It sets the dropdowns
            ' directly and is excluded from the write-back below.
            Case "ALL"
                ddDayFrom.SelectedValue = CStr(1)
                ddMonthFrom.SelectedValue = CStr(1)
                ddYearFrom.SelectedValue = CStr(1970)
                ddDayTo.SelectedValue = CStr(1)
                ddMonthTo.SelectedValue = CStr(1)
                ddYearTo.SelectedValue = CStr(Today.Year + 1)
            Case "THIS MONTH"
                ldDate1 = CDate(Now.ToString)
                ldDate2 = CDate(Now.ToString)
                ' Going back by the day of the month minus 1 lands on the first of the month;
                ' adding a month and taking away one day then gives the month's last day. Example:
                ' on 17 March, going back 16 days gives 1 March, plus one month gives 1 April, and
                ' minus one day gives 31 March.
                liSubtractDays = Val(DatePart(DateInterval.Day, ldDate1, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
                ldDate1 = DateAdd(DateInterval.Day, -1 * liSubtractDays, ldDate1)
                ldDate2 = DateAdd(DateInterval.Month, 1, ldDate1)
                ldDate2 = DateAdd(DateInterval.Day, -1, ldDate2)

            Case "LAST MONTH"
                ' Works as THIS MONTH does, but from a date one month earlier. DateAdd clamps to
                ' the shorter month, so on 31 March the start point is 28 or 29 February, and the
                ' range becomes 1 February to the last day of February.
                ldDate1 = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                ldDate2 = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                liSubtractDays = Val(DatePart(DateInterval.Day, ldDate1, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
                ldDate1 = DateAdd(DateInterval.Day, -1 * liSubtractDays, ldDate1)
                ldDate2 = DateAdd(DateInterval.Month, 1, ldDate1)
                ldDate2 = DateAdd(DateInterval.Day, -1, ldDate2)

            Case "AS OF LAST MONTH"
                ' Open-ended range from 1 January 1970 to the last day of the previous month,
                ' which is computed as in LAST MONTH.
                ldDate1 = CDate(gf_ConvertDateToString("1", "1", "1970"))
                ldDate2 = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                liSubtractDays = Val(DatePart(DateInterval.Day, ldDate2, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
                ldDate2 = DateAdd(DateInterval.Day, -1 * liSubtractDays, ldDate2)
                ldDate2 = DateAdd(DateInterval.Month, 1, ldDate2)
                ldDate2 = DateAdd(DateInterval.Day, -1, ldDate2)

            ' CUSTOM enables manual entry and reads the dates back from the user's dropdown
            ' choices, so the write-back below reselects the same day, month and year.
            Case "CUSTOM"
                pnlDateFrom.Enabled = True
                pnlDateTo.Enabled = True
                ImgCalendarFrom.Visible = True
                ImgCalendarTo.Visible = True
                ldDate1 = CDate(gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue))
                ldDate2 = CDate(gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue))


        End Select
        ' For every period except ALL, the computed dates are pushed into the dropdowns. Each
        ' value must exist in the lists that gp_FillDateDropdowns filled.
        If ddPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            ddDayFrom.SelectedValue = CStr(ldDate1.Day)
            ddMonthFrom.SelectedValue = CStr(ldDate1.Month)
            ddYearFrom.SelectedValue = CStr(ldDate1.Year)
            ddDayTo.SelectedValue = CStr(ldDate2.Day)
            ddMonthTo.SelectedValue = CStr(ldDate2.Month)
            ddYearTo.SelectedValue = CStr(ldDate2.Year)

        End If
    End Sub

    ''' <summary>
    ''' Binds the ViewBy dropdown from a fixed array of labels, several of them custom labels held
    ''' in session. The position of each label carries meaning: fp_BindGrid picks its query by
    ''' SelectedIndex, and gridLinkedDocuments_ItemDataBound reads labels back by item index, so
    ''' inserting or reordering a label shifts both.
    ''' </summary>
    Sub fp_FillCombos()
        Dim strData() As String
        ' An upper bound of 12 gives the array 13 entries, at indexes 0 to 12.
        Dim strLabels(12) As String

        strLabels(0) = "All "
        strLabels(1) = CStr(Session("ELCustomLabel"))
        strLabels(2) = "Time Entry"
        strLabels(3) = CStr(Session("gs_Project_CusLabels_0"))
        strLabels(4) = CStr(Session("VNDRCustonLabel") & " Bill")
        strLabels(5) = CStr(Session("PurchaseOrder_CustomLabel"))
        strLabels(6) = "Invoice"
        strLabels(7) = "Payment"
        strLabels(8) = "Service Fee Schedule"
        strLabels(9) = CStr(Session("EC_CustomLabel") & " Fee Schedule")
        strLabels(10) = CStr(Session("Budget_CustomLabel"))
        strLabels(11) = CStr(Session("Estimate_CustomLabel"))
        strLabels(12) = CStr(Session("gs_Project_CusLabels_0") & " Journal")

        strData = strLabels
        ddViewBy.DataSource = strData
        ddViewBy.DataBind()

    End Sub

    ''' <summary>
    ''' Builds and runs the query for the selected ViewBy index, limited to the session project,
    ''' then binds one page of rows. Each kind reaches the project through its own parent: time and
    ''' expense-log entries by their ProjectID, vendor bills through TimeExpense, fee schedules and
    ''' budgets through columns on the Project row, and project-level files by LinkedRecordID
    ''' itself. Exceptions are swallowed, so a failing query leaves the grid unbound without an
    ''' error page.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 15, Optional ByVal pSortField As String = "")
        Dim lsSql, lsSqlFilter, lsFromDate, lsToDate As String
        Dim ldt As DataTable
        Dim lsCount As Object

        ' The range boxes are reset to the project ID on every bind.
        txtFrom.Text = CStr(Session("ProjectID_projcenter"))
        txtTo.Text = CStr(Session("ProjectID_projcenter"))

        lsSqlFilter = ""
        ldt = New DataTable()

        ' The dates come from the day/month/year dropdowns, so any caller that changes the period
        ' must call fp_FillDatedd first.
        lsFromDate = gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue)
        lsToDate = gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue)

        Try
            Select Case ddViewBy.SelectedIndex
                ' Index 0 joins one SELECT per kind with UNION ALL. Every branch must return the
                ' same seven columns in the same order, including the aliases LRID and
                ' FileURLName, for the union to be valid.
                Case 0   ' all selected
                    lsSql = "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN ExpenseLog ON LinkedFiles.LinkedRecordID=ExpenseLog.ELID "
                    lsSql += "WHERE EntryType=1 AND ExpenseLog.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN TimeEntry ON LinkedFiles.LinkedRecordID=TimeEntry.TEID "
                    lsSql = lsSql & "WHERE EntryType=2 AND TimeEntry.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles WHERE EntryType=3 AND LinkedFiles.LinkedRecordID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql += "FROM LinkedFiles INNER JOIN TransactionTable ON LinkedFiles.LinkedRecordID=TransactionTable.TransactionInvNum "
                    lsSql += "WHERE EntryType=9 AND TransactionTable.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql += "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql += "FROM (LinkedFiles INNER JOIN VendorBill ON LinkedFiles.LinkedRecordID=VendorBill.VendorBillID) INNER JOIN TimeExpense ON TimeExpense.VendorBillID=VendorBill.VendorBillID "
                    lsSql += "WHERE EntryType=7 AND TimeExpense.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN PurchaseOrder ON LinkedFiles.LinkedRecordID=PurchaseOrder.PONumber "
                    lsSql = lsSql & "WHERE EntryType=8 AND PurchaseOrder.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    ' This second purchase-order branch reaches the project through
                    ' PurchaseOrderDetail lines instead of the order header.
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, LinkedFiles.Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM (LinkedFiles INNER JOIN PurchaseOrder ON LinkedFiles.LinkedRecordID=PurchaseOrder.PONumber) INNER JOIN PurchaseOrderDetail ON  PurchaseOrder.POID=PurchaseOrderDetail.POID "
                    lsSql = lsSql & "WHERE EntryType=8 AND PurchaseOrderDetail.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "


                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSID "
                    lsSql = lsSql & "WHERE EntryType=11 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSExpID "
                    lsSql = lsSql & "WHERE EntryType=12 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.BudgetID "
                    lsSql = lsSql & "WHERE EntryType=13 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.EstimateID "
                    lsSql = lsSql & "WHERE EntryType=14 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "
                    lsSql = lsSql & "UNION ALL "

                    lsSql = lsSql & " SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID FROM LinkedFiles "
                    lsSql = lsSql & " INNER JOIN ProjectJournal ON LinkedFiles.LinkedRecordID=ProjectJournal.JournalID "
                    lsSql = lsSql & " WHERE EntryType=17 AND ProjectJournal.ProjectID='" & Session("ProjectID_projcenter") & "' "


                ' Cases 1 to 12 each reuse the matching branch of the union. Their positions
                ' follow the fp_FillCombos labels, not the EntryType numbers: index 4 (vendor
                ' bill) filters on EntryType 7, and index 12 (journal) filters on EntryType 17.
                Case 1  ' Expense Log Entry
                    lsSql = "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN ExpenseLog ON LinkedFiles.LinkedRecordID=ExpenseLog.ELID "
                    lsSql = lsSql & "WHERE EntryType=1 AND ExpenseLog.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 2  ' Time Entry
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN TimeEntry ON LinkedFiles.LinkedRecordID=TimeEntry.TEID "
                    lsSql = lsSql & "WHERE EntryType=2 AND TimeEntry.ProjectID='" & Session("ProjectID_projcenter") & "' "


                Case 3   ' Project
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles WHERE EntryType=3 AND LinkedFiles.LinkedRecordID='" & Session("ProjectID_projcenter") & "' "

                Case 4   ' Vendor Bill
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM (LinkedFiles INNER JOIN VendorBill ON LinkedFiles.LinkedRecordID=VendorBill.VendorBillID) INNER JOIN TimeExpense ON TimeExpense.VendorBillID=VendorBill.VendorBillID "
                    lsSql = lsSql & "WHERE EntryType=7 AND TimeExpense.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 5   '  Purchase Order
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN PurchaseOrder ON LinkedFiles.LinkedRecordID=PurchaseOrder.PONumber "
                    lsSql = lsSql & "WHERE EntryType=8 AND PurchaseOrder.ProjectID='" & Session("ProjectID_projcenter") & "' "


                Case 6    ' Invoices
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN TransactionTable ON LinkedFiles.LinkedRecordID=TransactionTable.TransactionInvNum "
                    lsSql = lsSql & "WHERE EntryType=9 AND TransactionTable.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 7   ' Payments

                Case 8
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSID "
                    lsSql = lsSql & "WHERE EntryType=11 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "

                Case 9
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.FSExpID "
                    lsSql = lsSql & "WHERE EntryType=12 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "


                Case 10 ' LABOR budget
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.BudgetID "
                    lsSql = lsSql & "WHERE EntryType=13 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "


                Case 11   ' Expense Budget
                    lsSql = lsSql & "SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID "
                    lsSql = lsSql & "FROM LinkedFiles INNER JOIN Project ON LinkedFiles.LinkedRecordID=Project.EstimateID "
                    lsSql = lsSql & "WHERE EntryType=14 AND Project.ProjectID='" & Session("ProjectID_projcenter") & "' "


                Case 12  'project Journal entry
                    lsSql = lsSql & " SELECT LinkedFiles.LastUpdated, LinkedRecordID AS LRID, EntryType, Description, FileURL AS FileURLName, LinkedFileID, LinkedFiles.EmployeeID FROM LinkedFiles "
                    lsSql = lsSql & " INNER JOIN ProjectJournal ON LinkedFiles.LinkedRecordID=ProjectJournal.JournalID "
                    lsSql = lsSql & " WHERE EntryType=17 AND ProjectJournal.ProjectID='" & Session("ProjectID_projcenter") & "' "

            End Select
            ' Appends the LastUpdated range to the end of the statement. JET gets #...# date
            ' literals and other providers get quoted strings. Using 00:00:00 on the from date and
            ' 23:59:59 on the to date makes both days inclusive: a range from 1 March to 31 March
            ' covers 1 March 00:00:00 through 31 March 23:59:59.
            lsSql = lsSql & " AND LinkedFiles.LastUpdated BETWEEN " & If(Session("gs_DataProvider").ToString.ToUpper = "JET", "#" & MakeUSDATE(CDate(lsFromDate), False) & " 00:00:00# AND #" & MakeUSDATE(CDate(lsToDate), False) & " 23:59:59#  ", "'" & MakeUSDATE(CDate(lsFromDate), False) & " 00:00:00' AND '" & MakeUSDATE(CDate(lsToDate), False) & "  23:59:59' ")
            ' When the user may not read other users' files, a filter on LinkedFiles.EmployeeID
            ' narrows the rows to the current user's.
            If ViewState.Item("giLinkedDocuments_AllowReadOthers") = False Then
                ' Only show the current users records
                lsSqlFilter += " AND LinkedFiles.EmployeeID = '" & Session("gs_UserID") & "' ;"
            End If
            lsSql = lsSql & lsSqlFilter

            ' get total count for paging
            lsCount = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles " & lsSql & ";", CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection))
            ' The count feeds VirtualItemCount for the pager, and an empty result counts as 0.
            If lsCount <> "" Then
                gridLinkedDocuments.VirtualItemCount = CInt(lsCount)
            Else
                gridLinkedDocuments.VirtualItemCount = 0
            End If

            'bind the grid
            gridLinkedDocuments.CurrentPageIndex = pCurrentPage

            ' The page index and size are passed along with the SQL and the MaximumRecords limit
            ' held in session.
            ldt = gf_GetDataTable(CType(Session.Item("CnGlobal"), System.Data.OleDb.OleDbConnection), lsSql, pCurrentPage, pPageSize, CInt(Session("MaximumRecords")), False)


            ' this sets the label for the Item ID column to the name of the item you have selected
            If ddViewBy.SelectedIndex <> 0 Then
                ' Column 4's header follows the label of the chosen kind; the all-kinds view uses
                ' the generic "Item ID".
                gridLinkedDocuments.Columns(4).HeaderText = ddViewBy.SelectedItem.Text
            Else
                gridLinkedDocuments.Columns(4).HeaderText = "Item ID"
            End If

            gridLinkedDocuments.DataSource = ldt
            gridLinkedDocuments.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a single query on LinkedFiles alone. It filters on EntryType equal to the ViewBy
    ''' index, an optional LinkedRecordID range from ff_GetFromToFilter and the LastUpdated range,
    ''' and appends pSortField before binding. It joins no parent tables; its only record filter is
    ''' the LinkedRecordID range, whose bounds are reset to the session project ID at the top.
    ''' </summary>
    Private Sub fp_BindGridold(Optional ByVal pCurrentPage As Short = 0, Optional ByVal pPageSize As Short = 15, Optional ByVal pSortField As String = "")
        Dim lsSql, lsSqlFilter, lsFromDate, lsToDate As String
        Dim ldt As DataTable
        Dim lsCount As Object

        txtFrom.Text = CStr(Session("ProjectID_projcenter"))
        txtTo.Text = CStr(Session("ProjectID_projcenter"))

        lsSqlFilter = ""
        ldt = New DataTable()

        lsFromDate = gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue)
        lsToDate = gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue)

        Try
            lsSql = "(LinkedFiles.LastUpdated BETWEEN " & If(Session("gs_DataProvider").ToString.ToUpper = "JET", "#" & MakeUSDATE(CDate(lsFromDate), False) & " 00:00:00# AND #" & MakeUSDATE(CDate(lsToDate), False) & " 23:59:59#) ", "'" & MakeUSDATE(CDate(lsFromDate), False) & " 00:00:00' AND '" & MakeUSDATE(CDate(lsToDate), False) & "  23:59:59') ")

            ' ff_GetFromToFilter ends in WHERE or AND, so the date clause is placed directly after
            ' it. Example for index 4 with both boxes filled: WHERE (LinkedRecordID BETWEEN 'A'
            ' AND 'B') AND (LinkedFiles.LastUpdated BETWEEN ...) AND LinkedFiles.EntryType=4.
            If ddViewBy.SelectedIndex <> 0 Then
                lsSqlFilter = " AND LinkedFiles.EntryType=" & CStr(ddViewBy.SelectedIndex)
                lsSql = ff_GetFromToFilter() & lsSql
            Else
                lsSql = " WHERE " & lsSql
            End If


            If ViewState.Item("giLinkedDocuments_AllowReadOthers") = False Then
                ' Only show the current users records
                lsSqlFilter += " AND LinkedFiles.EmployeeID = '" & Session("gs_UserID") & "'"
            End If
            lsSql = lsSql & lsSqlFilter

            ' get total count for paging
            lsCount = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles " & lsSql & ";", CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection))
            If lsCount <> "" Then
                gridLinkedDocuments.VirtualItemCount = CInt(lsCount)
            Else
                gridLinkedDocuments.VirtualItemCount = 0
            End If

            'bind the grid
            gridLinkedDocuments.CurrentPageIndex = pCurrentPage
            ' The sort clause goes after all the filters and before the closing semicolon.
            lsSql = "SELECT * FROM LinkedFiles " & lsSql & pSortField & ";"

            ldt = gf_GetDataTable(CType(Session.Item("CnGlobal"), System.Data.OleDb.OleDbConnection), lsSql, pCurrentPage, pPageSize, CInt(Session("MaximumRecords")), False)


            ' this sets the label for the Item ID column to the name of the item you have selected
            If ddViewBy.SelectedIndex <> 0 Then
                gridLinkedDocuments.Columns(4).HeaderText = ddViewBy.SelectedItem.Text
            Else
                gridLinkedDocuments.Columns(4).HeaderText = "Item ID"
            End If

            gridLinkedDocuments.DataSource = ldt
            gridLinkedDocuments.DataBind()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Hooks each date dropdown's client onchange to validateDates2, passing the IDs of its own
    ''' day/month/year trio, so the From and To dates are checked separately. Attributes.Add with an
    ''' existing key replaces the value, so running this at every PreRender does not stack handlers.
    ''' </summary>
    Private Sub fp_AddControlAttributes()

        ddDayFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ddMonthFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ddYearFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")

        ddDayTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")
        ddMonthTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")
        ddYearTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")

    End Sub

    ''' <summary>
    ''' Clears HasLinkedFiles on one parent row of pTablename, keyed by pFiedname and the
    ''' LinkedRecordID that gridLinkedDocuments_DeleteCommand stored in ViewState. Calling it
    ''' without that entry throws at ToString. A pDataType of "GUID" in any letter case selects
    ''' brace-wrapped GUID syntax, with JET getting the {guid {...}} escape. Any other type is
    ''' quoted as plain text.
    ''' </summary>
    Private Sub fp_UpdateHasLinkedFiles(ByVal pTablename As String, ByVal pFiedname As String, ByVal pDataType As String)
        Dim lsSql As String = ""

        If pDataType.ToUpper = "GUID" Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSql = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = {guid {" & Me.ViewState.Item("LinkedRecordID").ToString & "}};"
            Else
                lsSql = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '{" & Me.ViewState.Item("LinkedRecordID").ToString & "}';"
            End If
        Else
            lsSql = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '" & Me.ViewState.Item("LinkedRecordID").ToString & "';"
        End If
        gf_ExecuteQuery(CType(Session.Item("CnGlobal"), System.Data.OleDb.OleDbConnection), lsSql)
    End Sub

    ''' <summary>
    ''' Reads the LinkedDocument rights into four ViewState flags. All of them start True and change
    ''' only when security is on and the user is not SUPERVISOR. The settings string is
    ''' pipe-delimited with one-character fields: field 0 is read, 1 update, 2 delete and 3
    ''' read-others.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim lsSecurity As String
        Dim liLoop As Short
        Dim liIndex As Short
        Dim larrTemp(4) As Byte

        Me.ViewState("giLinkedDocuments_AllowRead") = True
        Me.ViewState("giLinkedDocuments_AllowUpdate") = True
        Me.ViewState("giLinkedDocuments_AllowDelete") = True
        Me.ViewState("giLinkedDocuments_AllowReadOthers") = True

        For liLoop = 0 To 4
            ' Each slot defaults to 1 (allowed), so a field that is missing or fails to convert
            ' leaves its right granted.
            larrTemp(liLoop) = "1"
        Next

        lsSecurity = gf_GetSecuritySettings(SecurityGrantEnum.LinkedDocument, Session("gs_UserID"), CType(Session.Item("cnGlobal"), OleDbConnection), True, False)
        ' Replace does not rescan the text it has just produced, so runs of empty fields need
        ' several passes. Example: "1|||0" becomes "1|1||0" after the first pass and "1|1|1|0"
        ' after the second; the third pass handles longer runs.
        lsSecurity = lsSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") 'if there are empty fields then change the value to 1

        ' Stepping by 2 reads the single character before each separator, so every field must be
        ' exactly one character long. Example: "1|0|1|1" gives read 1, update 0, delete 1 and
        ' read-others 1. Writes past index 4, and characters CByte cannot convert, fail inside the
        ' Try and are ignored.
        For liLoop = 0 To Len(Trim(lsSecurity)) - 1 Step 2
            Try
                larrTemp(liIndex) = CByte(lsSecurity.Substring(liLoop, 1))
            Catch
            End Try
            liIndex = liIndex + 1
        Next

        ' A 0 in a field revokes that right; any other digit leaves it granted.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If larrTemp(0) = 0 Then Me.ViewState("giLinkedDocuments_AllowRead") = False
            If larrTemp(1) = 0 Then Me.ViewState("giLinkedDocuments_AllowUpdate") = False
            If larrTemp(2) = 0 Then Me.ViewState("giLinkedDocuments_AllowDelete") = False
            If larrTemp(3) = 0 Then Me.ViewState("giLinkedDocuments_AllowReadOthers") = False
        End If
    End Function

    ''' <summary>
    ''' Ends the response with the permission message when the read right is revoked. It must run
    ''' after fp_getUserSecurity has set that flag.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Me.ViewState("giLinkedDocuments_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()

        End If
    End Sub

    ''' <summary>
    ''' Saves nine comma-separated fields for the user under LinkedDocument_DisplaySettings: the
    ''' ViewBy, period and six date-dropdown indexes, followed by the sort clause or an empty field,
    ''' for example "3,1,2,16,5,2,16,5, ORDER BY Description DESC". The trailing comma in the
    ''' unsorted case keeps the field count at nine, which fp_GetLastUserInfo checks for. Indexes
    ''' rather than values are stored, so reordering any list's items changes what is restored.
    ''' Errors are ignored, and the close still goes ahead.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lsSettings, lsUser As String

        Try
            lsUser = Session("gs_UserID").ToUpper
            lsSettings = ddViewBy.SelectedIndex
            lsSettings = lsSettings & "," & ddPeriod.SelectedIndex
            lsSettings = lsSettings & "," & ddMonthFrom.SelectedIndex
            lsSettings = lsSettings & "," & ddDayFrom.SelectedIndex
            lsSettings = lsSettings & "," & ddYearFrom.SelectedIndex
            lsSettings = lsSettings & "," & ddMonthTo.SelectedIndex
            lsSettings = lsSettings & "," & ddDayTo.SelectedIndex
            lsSettings = lsSettings & "," & ddYearTo.SelectedIndex

            If Not ViewState.Item("fs_LastSortField_LD") Is Nothing AndAlso ViewState.Item("fs_LastSortField_LD") <> "" Then
                lsSettings = lsSettings & ", ORDER BY " & ViewState.Item("fs_LastSortField_LD") & " " & ViewState.Item("fs_LastSortOrder_LD")
            Else
                lsSettings = lsSettings & ","
            End If
            gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "LinkedDocument_DisplaySettings", lsSettings, True, lsUser)
        Catch ex As Exception
            'just ignore 
        End Try
    End Sub

    ''' <summary>
    ''' Restores the choices saved by fp_SaveDisplaySettings and binds the first page of 15 rows. On
    ''' Error Resume Next skips any line that fails, such as a field that will not convert with
    ''' CInt, and carries on with the next one.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim lsSettings As String
        Dim larrSettings() As String
        Dim lsGetUser As String

        lsGetUser = Session("gs_UserID").ToUpper
        ' The default "0" gives a single element after Split, so a user with no saved settings
        ' falls through to the plain bind below.
        lsSettings = gf_GetSettings(CType(Session.Item("CnGlobal"), OleDbConnection), "LinkedDocument_DisplaySettings", "0", True, lsGetUser)


        larrSettings = Split(lsSettings, ",")

        ' A UBound above 7 means at least nine elements, the count fp_SaveDisplaySettings writes.
        ' The dropdowns are set before binding because fp_BindGrid reads its date range from them.
        ' ddPeriod is restored by index without calling fp_FillDatedd, so the saved day/month/year
        ' choices stay as they were.
        If UBound(larrSettings) > 7 Then
            ddViewBy.SelectedIndex = CInt(larrSettings(0))
            ddPeriod.SelectedIndex = CInt(larrSettings(1))
            ddMonthFrom.SelectedIndex = CInt(larrSettings(2))
            ddDayFrom.SelectedIndex = CInt(larrSettings(3))
            ddYearFrom.SelectedIndex = CInt(larrSettings(4))
            ddMonthTo.SelectedIndex = CInt(larrSettings(5))
            ddDayTo.SelectedIndex = CInt(larrSettings(6))
            ddYearTo.SelectedIndex = CInt(larrSettings(7))
            ' Element 8 holds the saved ORDER BY clause and is passed as pSortField.
            If larrSettings(8) <> "" Then
                fp_BindGrid(0, 15, larrSettings(8))
            Else
                fp_BindGrid(0, 15)
            End If
        Else
            fp_BindGrid(0, 15)
        End If

    End Sub

    ''' <summary>
    ''' Prepares the From/To record-ID lookup for the chosen ViewBy index. It builds a query listing
    ''' the candidate IDs for that kind, points both list buttons at the TimeExpense/frmList.aspx
    ''' popup, and stores the resulting table in Session("LinkedDocumentsTableAjax"). An index
    ''' without a case hides the range panel again. Errors are swallowed.
    ''' </summary>
    Private Sub fp_FillDD()
        Dim strSql As String = ""
        Dim ldt As DataTable
        Dim txtBxID As Integer
        Dim ReqObj As Integer

        divFromTo.Visible = True

        Try


            Select Case Me.ddViewBy.SelectedIndex
                Case 3  'Project

                    ' Each case builds a display column in the form "ID |. name", so project P100
                    ' named North Site lists as "P100 |. North Site". The SQL provider joins the
                    ' parts with + and coalesce so that a NULL name does not blank the whole
                    ' column; the other branch uses & concatenation, which treats a NULL as empty.
                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        strSql = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End If
                    strSql = strSql & " FROM Project "
                    strSql = strSql & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "
                    ' When present, the user's PROJ_FILTERS setting is placed into IN(...) as
                    ' written, after one trailing comma is trimmed, so "A,B," becomes "A,B". An
                    ' empty setting adds no filter.
                    Dim tempSettings As String = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If tempSettings.EndsWith(",") Then
                        tempSettings = tempSettings.Substring(0, tempSettings.Length - 1)
                    End If

                    If tempSettings <> "" Then
                        strSql = strSql & " AND ProjectID IN(" & tempSettings & ") "
                    End If
                    strSql = strSql & " ORDER BY ProjectID;"
                    ' txtBxID and ReqObj are only forwarded in the popup URLs built below.
                    txtBxID = 1
                    ReqObj = 1

                Case 4  'Client

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  ClientID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                    Else
                        strSql = "SELECT ClientID, ClientID & "" |. "" & ClientFName  as ID "
                    End If
                    strSql = strSql & " FROM Client WHERE Status = 'Active';"
                    txtBxID = 5
                    ReqObj = 0

                Case 5  'Employees

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        strSql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    strSql = strSql & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"
                    txtBxID = 1
                    ReqObj = 2

                Case 6  'Subcontractors

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        strSql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    strSql = strSql & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                    txtBxID = 1
                    ReqObj = 0

                Case 7  'Vendor Bill
                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  BillNumber, BillNumber + ' |. ' + ''  as ID "
                    Else
                        strSql = "SELECT BillNumber, BillNumber & "" |. ""  as ID "
                    End If
                    strSql = strSql & " FROM VendorBill;"
                    txtBxID = 21
                    ReqObj = 0

                Case 8  'Purchase Order
                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  PONumber, PONumber + ' |. ' + ''  as ID "
                    Else
                        strSql = "SELECT PONumber, PONumber & "" |. ""  as ID "
                    End If
                    strSql = strSql & " FROM PurchaseOrder;"
                    txtBxID = 20
                    ReqObj = 0

                Case 9  ' Invoice

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  TransactionInvNum, TransactionInvNum + ' |. ' + ''  as ID "
                    Else
                        strSql = "SELECT TransactionInvNum, TransactionInvNum & "" |. ""  as ID "
                    End If
                    strSql = strSql & " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL;"
                    txtBxID = 11
                    ReqObj = 0

                Case 11  '  Service Fee Schedule

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  FSID, FSID + ' |. ' + coalesce(FSName,'')  AS ID "
                    Else
                        strSql = "SELECT FSID, FSID & "" |. "" & FSName  AS ID "
                    End If
                    strSql = strSql & " FROM FeeSchedule WHERE Status = 'Active';"
                    txtBxID = 13
                    ReqObj = 0

                Case 12 'Expense Fee Schedule

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  AS ID "
                    Else
                        strSql = "SELECT FSExpID, FSExpID & "" |. "" & FSName  AS ID "
                    End If
                    strSql = strSql & " FROM FeeScheduleExp WHERE Status = 'Active';"
                    txtBxID = 14
                    ReqObj = 1

                Case 13  '  LABOR budget

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        strSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    ' IsEstimate = 0 selects the labour budgets here, and case 14 selects -1,
                    ' which is True in Jet, for the expense budgets.
                    strSql = strSql & " FROM Budget WHERE IsEstimate = 0;"
                    txtBxID = 15
                    ReqObj = 0

                Case 14  ' Expense budget

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                    Else
                        strSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                    End If
                    strSql = strSql & " FROM Budget WHERE IsEstimate = -1;"
                    txtBxID = 16
                    ReqObj = 0


                Case 15  ' Project contacts

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  CliConID, CliConID + ' |. ' + coalesce(CliConCompany,'')  AS ID "
                    Else
                        strSql = "SELECT CliConID, CliConID & "" |. "" & CliConCompany  AS ID "
                    End If
                    strSql = strSql & " FROM ClientContact;"
                    txtBxID = 12
                    ReqObj = 0

                Case 19 'Activity

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  ActivityID, ActivityID + ' |. ' + coalesce(ActivityDescription,'')  AS ID "
                    Else
                        strSql = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription  AS ID "
                    End If
                    ' Activities and expenses with a NULL IsInActive count as active.
                    strSql = strSql & " FROM Activity WHERE (IsInActive = 0 Or IsInActive Is Null);"

                    txtBxID = 3
                    ReqObj = 0

                Case 20  ' Master expense

                    If UCase(Me.Session("gs_DataProvider")) = "SQL" Then
                        strSql = "SELECT  ExpID, ExpID + ' |. ' + coalesce(ExpDescription,'')  AS ID "
                    Else
                        strSql = "SELECT ExpID, ExpID & "" |. "" & ExpDescription  AS ID "
                    End If
                    strSql = strSql & " FROM Expense WHERE (IsInActive = 0 Or IsInActive Is Null);"


                    txtBxID = 4
                    ReqObj = 0

                Case Else
                    Me.divFromTo.Visible = False

            End Select
            ' Both buttons open the same named window, List_Form, so a second click reuses an open
            ' popup instead of opening another. Only reqtextbxName differs, telling the popup
            ' whether to fill txtFrom or txtTo.
            Me.lstFromID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" + CStr(txtBxID) + "&ReqObj=" + CStr(ReqObj) + "&reqtextbxName=txtFrom&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            Me.lstToID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" + CStr(txtBxID) + "&ReqObj=" + CStr(ReqObj) + "&reqtextbxName=txtTo&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ' The lookup table is read with page 1, size 10 and the MaximumRecords limit, then
            ' kept in session under its key so that it outlives this request.
            ldt = gf_GetDataTable(CType(Session.Item("CnGlobal"), OleDbConnection), strSql, 1, 10, Session("MaximumRecords"), True)
            Session("LinkedDocumentsTableAjax") = ldt

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the start of a WHERE clause that the caller must finish with another condition,
    ''' since the result always ends in WHERE or AND. With both range boxes filled, it adds an
    ''' inclusive LinkedRecordID BETWEEN test on the trimmed texts; if either box is blank, the
    ''' range is dropped. Every group of ViewBy indexes gives the same form. Example: From P100 and
    ''' To P200 give " WHERE (LinkedRecordID BETWEEN 'P100' AND 'P200') AND ", and because the
    ''' comparison is on text, 'P20' falls inside that range.
    ''' </summary>
    Private Function ff_GetFromToFilter() As String
        Dim lsTempFilter As String = ""
        Select Case Me.ddViewBy.SelectedIndex
            Case 0, 1, 2, 7, 10, 16, 17, 18
                If Me.txtFrom.Text.Trim = "" Or Me.txtTo.Text.Trim = "" Then
                    lsTempFilter = " WHERE "
                Else
                    lsTempFilter = " WHERE (LinkedRecordID BETWEEN '" & Me.txtFrom.Text.Trim & "' AND '" & Me.txtTo.Text.Trim & "') AND "
                End If
            Case 3, 5, 6, 8, 9, 11, 13, 14, 15
                If Me.txtFrom.Text.Trim = "" Or Me.txtTo.Text.Trim = "" Then
                    lsTempFilter = " WHERE "
                Else
                    lsTempFilter = " WHERE (LinkedRecordID BETWEEN '" & Me.txtFrom.Text.Trim & "' AND '" & Me.txtTo.Text.Trim & "') AND "
                End If
            Case Else
                If Me.txtFrom.Text.Trim = "" Or Me.txtTo.Text.Trim = "" Then
                    lsTempFilter = " WHERE "
                Else
                    lsTempFilter = " WHERE (LinkedRecordID BETWEEN '" & Me.txtFrom.Text.Trim & "' AND '" & Me.txtTo.Text.Trim & "') AND "
                End If
        End Select
        Return lsTempFilter

    End Function
End Class
