' Lists the file attachments stored in the LinkedFiles table and lets the user filter, sort, page,
' re-describe and delete them. The ddViewBy list index is used directly as the
' LinkedFiles.EntryType code, so the order built in fp_FillCombos must match the codes used by the
' filter, the row labels and the delete mapping. On first load the page checks the session and
' permissions, fills the dropdowns and restores the user's saved display settings, and that
' restore performs the first grid bind. Permission flags, the current sort and the record ID of a
' deleted row are kept in ViewState. The connection, data provider, custom labels and the lookup
' table for the From/To ID boxes are kept in Session.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web.UI.HtmlControls
Imports System.IO

Partial Class FileAttach_LinkedDocuments
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the ID stored in Session does not match the current session ID, the timeout message
        ' is written and Response.End stops the request, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A False module flag in Session blocks the whole page the same way, before any data is
        ' read.
        If Session("MainSecurity_FileAttach") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' This runs on every request, postbacks included. Everything inside the If below runs only
        ' on the first load.
        gp_AddGlobalClientVar(Me.Page)
        ' The order matters. Security is loaded first because fp_ImplementSecurities may end the
        ' response. The date dropdowns must hold their items before fp_FillDatedd sets their
        ' values. fp_FillCombos must fill ddViewBy before fp_GetLastUserInfo restores its
        ' SelectedIndex, and that call also binds the grid.
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ImplementSecurities()

            gp_FillDateDropdowns(ddMonthFrom, ddDayFrom, ddYearFrom, True)
            gp_FillDateDropdowns(ddMonthTo, ddDayTo, ddYearTo, True)

            fp_FillDatedd()
            fp_FillCombos()
            fp_GetLastUserInfo()
            ' These indices have no From/To ID range. ff_GetFromToFilter uses the same list and
            ' fp_FillDD hides the range for its unhandled cases, so all three lists must change
            ' together. For the other indices, fp_FillDD clears the From/To boxes and builds the
            ' lookup table they use.
            Select Case (ddViewBy.SelectedIndex)

                Case 0, 1, 2, 7, 10, 16, 17, 18
                    divFromTo.Visible = False

                Case Else
                    divFromTo.Visible = True
                    fp_FillDD()

            End Select


        End If

    End Sub

    ''' <summary>
    ''' Recomputes the date range from the chosen period, then rebinds the page currently shown.
    ''' </summary>
    Protected Sub ddPeriod_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddPeriod.SelectedIndexChanged
        fp_FillDatedd()
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15)
    End Sub

    ''' <summary>
    ''' Client-side handlers are attached on every request, just before rendering.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    ''' <summary>
    ''' Cells 0, 1 and 2 hold LinkedFileID, LinkedRecordID and EntryType. The record ID goes into
    ''' ViewState because fp_UpdateHasLinkedFiles reads it from there instead of taking a parameter.
    ''' </summary>
    Protected Sub gridLinkedDocuments_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridLinkedDocuments.DeleteCommand

        Dim lsSQL As String
        Dim llCount As String

        Dim lsFileID As String = e.Item.Cells(0).Text
        Dim lgFileID As Guid
        ViewState("LinkedRecordID") = e.Item.Cells(1).Text

        ' The file ID is parsed as a GUID before it is placed into the SQL text. The SQL provider
        ' takes a quoted '{guid}' literal, and any other provider takes the {guid {...}} escape
        ' form.
        If lsFileID <> "" AndAlso Guid.TryParse(lsFileID, lgFileID) Then
            lsSQL = "DELETE FROM LinkedFiles "
            If Session("gs_DataProvider") = "SQL" Then
                lsSQL = lsSQL & "WHERE LinkedFileID = '{" & lsFileID & "}';"
            Else
                lsSQL = lsSQL & "WHERE LinkedFileID = {guid {" & lsFileID & "}};"
            End If

            llCount = gf_ExecuteQuery(Session("CnGlobal"), lsSQL)

            ' Counts the attachments still linked to the same record and entry type after the
            ' delete. These values are sent as OleDb positional parameters, so their order must
            ' match the two ? markers.
            Dim loCmd As New OleDbCommand("SELECT count(*) FROM LinkedFiles WHERE LinkedRecordID = ? AND EntryType = ?;", Session("CnGlobal"))
            loCmd.Parameters.AddWithValue("?", ViewState("LinkedRecordID").ToString)
            loCmd.Parameters.AddWithValue("?", CInt(e.Item.Cells(2).Text))
            ' The owner record's HasLinkedFiles flag is cleared only when no attachments remain
            ' and gf_ExecuteQuery returned "1". Because the operator is And rather than AndAlso,
            ' the count query runs in both cases.
            If CInt(loCmd.ExecuteScalar()) = 0 And llCount = "1" Then
                ' Maps each EntryType to its owner table, key column and key type. Codes 5 and 6
                ' both point to Employee, and codes 13 and 14 both point to Budget. For example, a
                ' row with "7" in cell 2 clears the flag in VendorBill, matching VendorBillID as a
                ' GUID.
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
                        fp_UpdateHasLinkedFiles("PurchaseOrder", "POID", "String")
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
            ' The deletion is logged with the row's description text, read from the row's
            ' txtDescription box.
            Call WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Attachments", "Delete", CType(e.Item.FindControl("txtDescription"), TextBox).Text)

            ' When the deleted row was the only one on the page, the grid returns to page 0 so it
            ' does not rebind to a page that now has no rows.
            If gridLinkedDocuments.Items.Count = 1 Then gridLinkedDocuments.CurrentPageIndex = 0
            fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15)
        End If


    End Sub

    ''' <summary>
    ''' Only data rows are adjusted here, so header, footer and pager rows are left unchanged. Cells
    ''' 10 and 11 are enabled according to the update and delete permissions loaded by
    ''' fp_getUserSecurity.
    ''' </summary>
    Protected Sub gridLinkedDocuments_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridLinkedDocuments.ItemDataBound
        Dim lsFileName As String

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(10).Enabled = ViewState("giLinkedDocuments_AllowUpdate")
            e.Item.Cells(11).Enabled = ViewState("giLinkedDocuments_AllowDelete")

            ' The type name is the ddViewBy item at the EntryType index, so EntryType must stay
            ' within 0–20, the range fp_FillCombos fills. For example, EntryType 4 shows the
            ' Client_CustomLabel text.
            If e.Item.Cells(2).Text <> "" Then
                Dim liNumber As Integer = CInt(e.Item.Cells(2).Text)
                e.Item.Cells(5).Text = ddViewBy.Items(liNumber).Text
            End If

            ' For these six types, cell 4 is replaced by a fixed type label. All other types keep
            ' the bound value in that cell.
            If e.Item.Cells(2).Text = "1" Then
                e.Item.Cells(4).Text = Session("ELCustomLabel")
            ElseIf e.Item.Cells(2).Text = "2" Then
                e.Item.Cells(4).Text = "Time Entry"
            ElseIf e.Item.Cells(2).Text = "7" Then
                e.Item.Cells(4).Text = Session("VNDRCustonLabel") & " Bill"
            ElseIf e.Item.Cells(2).Text = "16" Then
                e.Item.Cells(4).Text = "Messages"
            ElseIf e.Item.Cells(2).Text = "17" Then
                e.Item.Cells(4).Text = Session("gs_Project_CusLabels_0") & " Journal"
            ElseIf e.Item.Cells(2).Text = "18" Then
                e.Item.Cells(4).Text = "Personal Time Off"
            End If


            ' Only the file name part of the stored path is shown. A name longer than 30
            ' characters is cut to its first 25 characters plus "...", so a 40-character name is
            ' shown as 28 characters.
            lsFileName = Path.GetFileName(e.Item.Cells(9).Text)
            If lsFileName.Length > 30 Then lsFileName = lsFileName.Substring(0, 25) & "..."
            CType(e.Item.FindControl("FileLink"), HyperLink).Text = lsFileName
            ' The link opens FileAttach.aspx with the LinkedFileID as the FID query value.
            If (CType(e.Item.FindControl("FileLink"), HyperLink)) IsNot Nothing Then CType(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = "FileAttach.aspx?FID=" & e.Item.Cells(0).Text

        End If
    End Sub

    ''' <summary>
    ''' Paging rebinds with the default page size of 15 and no sort argument, so fp_BindGrid falls
    ''' back to the sort kept in ViewState. Any error is swallowed and the grid keeps its previous
    ''' state.
    ''' </summary>
    Protected Sub gridLinkedDocuments_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridLinkedDocuments.PageIndexChanged

        Try
            gridLinkedDocuments.CurrentPageIndex = e.NewPageIndex

            'Assign Data to Grid
            fp_BindGrid(e.NewPageIndex)

            gridLinkedDocuments.SelectedIndex = 0

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Selecting a row saves the text of its txtDescription box as that file's Description.
    ''' </summary>
    Protected Sub gridLinkedDocuments_SelectedIndexChanged(sender As Object, e As EventArgs) Handles gridLinkedDocuments.SelectedIndexChanged
        Dim lsFileID As String
        Dim lgFileID As Guid
        Dim lsSQL As String
        Dim lsDescription As String


        If gridLinkedDocuments.SelectedItem IsNot Nothing Then

            lsFileID = gridLinkedDocuments.SelectedItem.Cells(0).Text.Trim


            lsDescription = CType(gridLinkedDocuments.SelectedItem.FindControl("txtDescription"), TextBox).Text


            ' The same GUID check and provider-specific literal forms used by the delete handler
            ' apply here. An empty description is stored as NULL, and any other text passes
            ' through gf_CleanString first.
            If lsFileID <> "" AndAlso Guid.TryParse(lsFileID, lgFileID) Then

                If lsDescription = "" Then
                    lsSQL = "UPDATE LinkedFiles SET Description = NULL "
                Else
                    lsSQL = "UPDATE LinkedFiles SET Description = '" & gf_CleanString(lsDescription) & "' "
                End If


                If Session("gs_DataProvider") = "SQL" Then
                    lsSQL = lsSQL & "WHERE LinkedFileID = '{" & lsFileID & "}';"
                Else
                    lsSQL = lsSQL & "WHERE LinkedFileID = {guid {" & lsFileID & "}};"
                End If

                If Session("CnGlobal") IsNot Nothing Then

                    gf_ExecuteQuery(Session("CnGlobal"), lsSQL)

                End If

            End If

            ' Called with no arguments, so after the save the grid returns to the first page.
            fp_BindGrid()
        End If
    End Sub

    ''' <summary>
    ''' fp_FillDD clears the From/To boxes and rebuilds their lookup table before the bind, so the
    ''' new type is never filtered with an old ID range.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddViewBy.SelectedIndexChanged
        fp_FillDD()

        'Assign Data to Grid
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15)
    End Sub

    Protected Sub cmdRefresh_Click(sender As Object, e As ImageClickEventArgs) Handles cmdRefresh.Click
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15)
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15)
    End Sub

    ''' <summary>
    ''' Clicking the same column again flips the order between ASC and DESC, and a new column always
    ''' starts at ASC. For example, clicking Description three times gives ASC, then DESC, then ASC.
    ''' </summary>
    Protected Sub gridLinkedDocuments_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridLinkedDocuments.SortCommand
        Dim lsSortString As String

        If ViewState("fs_LastSortField_LD") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder_LD") = "ASC" Then
                lsSortString = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder_LD") = "DESC"
            Else
                lsSortString = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder_LD") = "ASC"
            End If
        Else

            lsSortString = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortOrder_LD") = "ASC"

        End If
        ' The field and order are kept in ViewState so that later binds without a sort argument
        ' reuse them, and so fp_SaveDisplaySettings can store them.
        ViewState("fs_LastSortField_LD") = e.SortExpression.ToString
        lsSortString = " ORDER BY " & lsSortString

        fp_BindGrid(gridLinkedDocuments.CurrentPageIndex, 15, lsSortString)
    End Sub


    ''' <summary>
    ''' The display settings are saved before the client script block is registered. That block
    ''' calls LogoutNavigator on the client.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_LinkedDocuments), "Close", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        ' The image-button handler does not read its arguments, so passing Nothing is enough.
        cmdClose_Click(Nothing, Nothing)
    End Sub

#Region "   Supporting Procedures"

    ''' <summary>
    ''' Sets the six From/To date dropdowns from the chosen period. The date panels and calendar
    ''' images are turned on only for "CUSTOM", and every other period locks them.
    ''' </summary>
    Private Sub fp_FillDatedd()

        Dim ldDateTo As Date
        Dim ldDateFrom As Date
        Dim liDay As Integer

        pnlDateFrom.Enabled = False
        pnlDateTo.Enabled = False

        ImgCalendarFrom.Visible = False
        ImgCalendarTo.Visible = False

        Select Case ddPeriod.SelectedValue.ToString.ToUpper
            ' "ALL" spans 1 January 1970 to 31 December, using the larger of the fixed year and
            ' the current year. That year must exist in the list filled by gp_FillDateDropdowns,
            ' or setting SelectedValue fails.
            Case "ALL"
                ddDayFrom.SelectedValue = 1
                ddMonthFrom.SelectedValue = 1
                ddYearFrom.SelectedValue = 1970
                ddDayTo.SelectedValue = 31
                ddMonthTo.SelectedValue = 12
                ddYearTo.SelectedValue = Math.Max(2020, Today.Year)
            Case "THIS MONTH"
                ldDateFrom = CDate(Now.ToString)
                ldDateTo = CDate(Now.ToString)
                ' liDay is the day of the month minus one. Subtracting it moves the date to the
                ' 1st, and the end date is the 1st plus one month minus one day. For example, on
                ' the 17th of a 30-day month, liDay is 16, the start is the 1st and the end is the
                ' 30th.
                liDay = Val(CStr(DatePart(DateInterval.Day, ldDateFrom, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1
                ldDateFrom = DateAdd(DateInterval.Day, -1 * liDay, ldDateFrom)
                ldDateTo = DateAdd(DateInterval.Month, 1, ldDateFrom)
                ldDateTo = DateAdd(DateInterval.Day, -1, ldDateTo)

            Case "LAST MONTH"
                ' The same steps are applied to the date one month back. DateAdd clamps the day,
                ' so on the 31st it lands on the last day of a shorter previous month and then
                ' moves to that month's 1st.
                ldDateFrom = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                ldDateTo = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                liDay = Val(CStr(DatePart(DateInterval.Day, ldDateFrom, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1
                ldDateFrom = DateAdd(DateInterval.Day, -1 * liDay, ldDateFrom)
                ldDateTo = DateAdd(DateInterval.Month, 1, ldDateFrom)
                ldDateTo = DateAdd(DateInterval.Day, -1, ldDateTo)

            ' The start is fixed at 1 January 1970, and the end is the last day of the previous
            ' month, worked out in the same way.
            Case "AS OF LAST MONTH"
                ldDateFrom = CDate(gf_ConvertDateToString("1", "1", "1970"))
                ldDateTo = CDate(DateAdd(DateInterval.Month, -1, Now).ToString)
                liDay = Val(CStr(DatePart(DateInterval.Day, ldDateTo, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))) - 1
                ldDateTo = DateAdd(DateInterval.Day, -1 * liDay, ldDateTo)
                ldDateTo = DateAdd(DateInterval.Month, 1, ldDateTo)
                ldDateTo = DateAdd(DateInterval.Day, -1, ldDateTo)

            Case "CUSTOM"
                pnlDateFrom.Enabled = True
                pnlDateTo.Enabled = True

                ImgCalendarFrom.Visible = True
                ImgCalendarTo.Visible = True

                ' A custom period keeps whatever the user picked. The write-back below sets the
                ' same values again after a round trip through CDate.
                ldDateFrom = CDate(gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue))
                ldDateTo = CDate(gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue))
        End Select

        If ddPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            ddDayFrom.SelectedValue = ldDateFrom.Day
            ddMonthFrom.SelectedValue = ldDateFrom.Month
            ddYearFrom.SelectedValue = ldDateFrom.Year
            ddDayTo.SelectedValue = ldDateTo.Day
            ddMonthTo.SelectedValue = ldDateTo.Month
            ddYearTo.SelectedValue = ldDateTo.Year
        End If
    End Sub

    ''' <summary>
    ''' The array index is the EntryType code used throughout this page, from 0 (all types) to 20.
    ''' Inserting or moving an entry changes how every stored EntryType is filtered, labelled and
    ''' deleted. Index 5 holds the vendor label and index 7 the vendor bill label.
    ''' </summary>
    Public Sub fp_FillCombos()
        Dim lsArray(20) As String

        lsArray(0) = "All "
        lsArray(1) = Session("ELCustomLabel")
        lsArray(2) = "Time Entry"
        lsArray(3) = Session("gs_Project_CusLabels_0")
        lsArray(4) = Session("Client_CustomLabel")
        lsArray(5) = Session("VNDRCustonLabel")
        lsArray(6) = Session("gs_Employee_CusLabels_0")
        lsArray(7) = Session("VNDRCustonLabel") & " Bill"
        lsArray(8) = Session("PurchaseOrder_CustomLabel")
        lsArray(9) = "Invoice"
        lsArray(10) = "Payment"
        lsArray(11) = "Service Fee Schedule"
        lsArray(12) = Session("EC_CustomLabel") & " Fee Schedule"
        lsArray(13) = Session("Budget_CustomLabel")
        lsArray(14) = Session("Estimate_CustomLabel")
        lsArray(15) = Session("ClientCon_CustomLabel")
        lsArray(16) = "Messages"
        lsArray(17) = Session("gs_Project_CusLabels_0") & " Journal"
        lsArray(18) = "Personal Time Off"
        lsArray(19) = Session("Activity_CustomLabel")
        lsArray(20) = Session("EC_CustomLabel")

        ddViewBy.DataSource = lsArray
        ddViewBy.DataBind()

    End Sub

    ''' <summary>
    ''' Builds one WHERE clause that both the count query and the page query use. Custom paging
    ''' relies on that: VirtualItemCount comes from the count, and gf_GetDataTable receives the page
    ''' index and page size. Any exception is swallowed, which leaves the grid bound as it was.
    ''' </summary>
    Private Sub fp_BindGrid(Optional pCurrentPage As Short = 0, Optional pPageSize As Short = 15, Optional pSortField As String = "")
        Dim lsSQL As String
        Dim lsFilterSQL As String
        Dim dtLinkedDocuments As New DataTable
        Dim ldDateFrom As String
        Dim ldDateTo As String
        Dim llCount As Object
        Dim lsOtherEmployee As String = ""

        ' The dropdown selections are turned into date strings. The range then runs from 00:00:00
        ' on the start day to 23:59:59 on the end day, so the whole end day is included.
        ldDateFrom = gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue)
        ldDateTo = gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue)

        Try

            lsFilterSQL = "(LinkedFiles.LastUpdated BETWEEN "

            ' JET needs #...# date literals, and other providers take quoted strings.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then  ''JET 
                lsFilterSQL = lsFilterSQL & "#" & MakeUSDATE(CDate(ldDateFrom), False) & " 00:00:00# AND #" & MakeUSDATE(CDate(ldDateTo), False) & " 23:59:59#) "
            Else
                lsFilterSQL = lsFilterSQL & "'" & MakeUSDATE(CDate(ldDateFrom), False) & " 00:00:00' AND '" & MakeUSDATE(CDate(ldDateTo), False) & "  23:59:59') "
            End If

            ' ff_GetFromToFilter returns a prefix ending in "WHERE " or "AND ", so the date
            ' condition can be appended straight after it. For type 3 with the range A to C, the
            ' result is " WHERE (LinkedRecordID BETWEEN 'A' AND 'C') AND (LinkedFiles.LastUpdated
            ' BETWEEN ...)" followed by " AND LinkedFiles.EntryType=3".
            If ddViewBy.SelectedIndex <> 0 Then
                lsOtherEmployee = " AND LinkedFiles.EntryType=" & ddViewBy.SelectedIndex
                lsFilterSQL = ff_GetFromToFilter() & lsFilterSQL
            Else
                lsFilterSQL = " WHERE " & lsFilterSQL
            End If

            ' Users without read-others permission see only rows whose EmployeeID is their own
            ' user ID.
            If ViewState("giLinkedDocuments_AllowReadOthers") = False Then
                lsOtherEmployee = lsOtherEmployee & " AND LinkedFiles.EmployeeID = '" & Session("gs_UserID") & "'"
            End If

            lsFilterSQL = lsFilterSQL & lsOtherEmployee

            'Get Row Count
            llCount = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles " & lsFilterSQL & ";", Session("cnGlobal"))
            ' An empty scalar result sets the virtual count to 0 instead of failing in CInt.
            If llCount <> "" Then
                gridLinkedDocuments.VirtualItemCount = CInt(llCount)
            Else
                gridLinkedDocuments.VirtualItemCount = 0
            End If

            gridLinkedDocuments.CurrentPageIndex = pCurrentPage

            'Get Data Table
            If pSortField = "" AndAlso Not ViewState("fs_LastSortField_LD") Is Nothing Then pSortField = " ORDER BY " & ViewState("fs_LastSortField_LD") & " " & ViewState("fs_LastSortOrder_LD")
            lsSQL = "SELECT * FROM LinkedFiles " & lsFilterSQL & pSortField & ";"
            dtLinkedDocuments = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQL, pCurrentPage, pPageSize, CInt(Session("MaximumRecords")), False)

            ' The header of column 4 follows the chosen type, because that column holds the linked
            ' item.
            If ddViewBy.SelectedIndex <> 0 Then
                gridLinkedDocuments.Columns(4).HeaderText = ddViewBy.SelectedItem.Text
            Else
                gridLinkedDocuments.Columns(4).HeaderText = "Item ID"
            End If

            gridLinkedDocuments.DataSource = dtLinkedDocuments
            gridLinkedDocuments.DataBind()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The date dropdowns check their day, month and year through validateDates2. The From/To boxes
    ''' clear any text containing '[' and call GetItems with the key "LinkedDocumentsTableAjax", the
    ''' same Session key where fp_FillDD stores the lookup table. Browser autocomplete is turned off
    ''' so only the page's match list appears, and losing focus hides that list.
    ''' </summary>
    Private Sub fp_AddControlAttributes()

        ddDayFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ddMonthFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ddYearFrom.Attributes.Add("onchange", "javascript:validateDates2('ddDayFrom','ddMonthFrom','ddYearFrom');")
        ddDayTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")
        ddMonthTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")
        ddYearTo.Attributes.Add("onchange", "javascript:validateDates2('ddDayTo','ddMonthTo','ddYearTo');")

        txtFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'LinkedDocumentsTableAjax',true)")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom')")

        txtTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'LinkedDocumentsTableAjax',true)")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo')")

    End Sub

    ''' <summary>
    ''' Clears HasLinkedFiles on the owner record whose ID the delete handler put in
    ''' ViewState("LinkedRecordID"), so it must only be called after that value is set.
    ''' </summary>
    Private Sub fp_UpdateHasLinkedFiles(pTablename As String, pFiedname As String, pDataType As String)

        Dim lsSQL As String = ""
        Dim lsRecordID As String = ViewState("LinkedRecordID").ToString
        Dim lgRecordID As Guid

        ' A GUID key that does not parse ends the method without running any update. Here JET gets
        ' the {guid {...}} escape form and every other provider gets a quoted '{guid}'.
        If pDataType.ToUpper = "GUID" Then
            If Not Guid.TryParse(lsRecordID, lgRecordID) Then Exit Sub
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = {guid {" & lsRecordID & "}};"
            Else
                lsSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '{" & lsRecordID & "}';"
            End If
        Else
            ' String keys have their single quotes doubled, so O'Neil becomes 'O''Neil'.
            lsSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '" & lsRecordID.Replace("'", "''") & "';"
        End If


        gf_ExecuteQuery(Session("CnGlobal"), lsSQL)

    End Sub

    ''' <summary>
    ''' Fills the four ViewState permission flags, which start as allowed. The settings string from
    ''' gf_GetSecuritySettings is read one character at a time, with single-character separators in
    ''' between.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim liLoop2 As Short
        Dim lsSecuritySettings As String
        Dim liLoop As Short
        Dim laSecurityArray(4) As Byte

        ' Initialize the Security array
        ViewState("giLinkedDocuments_AllowRead") = True
        ViewState("giLinkedDocuments_AllowUpdate") = True
        ViewState("giLinkedDocuments_AllowDelete") = True
        ViewState("giLinkedDocuments_AllowReadOthers") = True

        For liLoop = 0 To 4
            laSecurityArray(liLoop) = CByte("1")
        Next liLoop

        lsSecuritySettings = gf_GetSecuritySettings(51, Session("gs_UserID"), Session("cnGlobal"), True, False)

        ' Each Replace pass fills only non-overlapping empty fields, which is why it runs three
        ' times. For example, "|||" becomes "|1||" and then "|1|1|", so empty fields default to
        ' allowed.
        lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        liLoop = 0

        ' Retrieve the Security Settings

        For liLoop = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
            Try
                laSecurityArray(liLoop2) = CByte(lsSecuritySettings.Substring(liLoop, 1))
            Catch
            End Try
            liLoop2 = liLoop2 + 1
        Next liLoop

        ' Check to see if Security is turned on
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If laSecurityArray(0) = False Then
                ViewState("giLinkedDocuments_AllowRead") = False
            End If
            If laSecurityArray(1) = False Then
                ViewState("giLinkedDocuments_AllowUpdate") = False
            End If
            If laSecurityArray(2) = False Then
                ViewState("giLinkedDocuments_AllowDelete") = False
            End If

            If laSecurityArray(3) = False Then
                ViewState("giLinkedDocuments_AllowReadOthers") = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Must run after fp_getUserSecurity. Without read permission, the response ends before any
    ''' data is loaded.
    ''' </summary>
    Private Sub fp_ImplementSecurities()

        If ViewState("giLinkedDocuments_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Sub

    ''' <summary>
    ''' Saves nine comma-separated fields for this user: the selected indices of the eight
    ''' dropdowns, then the sort clause or an empty field. For example: "3,4,0,0,0,11,30,5, ORDER BY
    ''' Description ASC". The fields are in the order fp_GetLastUserInfo reads them back. Any error
    ''' is swallowed.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lsSettingsValue As String
        Dim lsSQL As String

        Try
            lsSQL = Session("gs_UserID").ToUpper

            lsSettingsValue = ddViewBy.SelectedIndex
            lsSettingsValue = lsSettingsValue & "," & ddPeriod.SelectedIndex
            lsSettingsValue = lsSettingsValue & "," & ddMonthFrom.SelectedIndex
            lsSettingsValue = lsSettingsValue & "," & ddDayFrom.SelectedIndex
            lsSettingsValue = lsSettingsValue & "," & ddYearFrom.SelectedIndex
            lsSettingsValue = lsSettingsValue & "," & ddMonthTo.SelectedIndex
            lsSettingsValue = lsSettingsValue & "," & ddDayTo.SelectedIndex
            lsSettingsValue = lsSettingsValue & "," & ddYearTo.SelectedIndex

            If Not ViewState("fs_LastSortField_LD") Is Nothing AndAlso ViewState("fs_LastSortField_LD") <> "" Then
                lsSettingsValue = lsSettingsValue & ", ORDER BY " & ViewState("fs_LastSortField_LD") & " " & ViewState("fs_LastSortOrder_LD")
            Else
                lsSettingsValue = lsSettingsValue & ","
            End If

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "LinkedDocument_DisplaySettings", lsSettingsValue, True, lsSQL)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next skips any single line that fails, for example when a saved index no
    ''' longer fits its list. The other settings are still restored and the grid is still bound.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()

        ' get the users last visual settings
        On Error Resume Next

        Dim laSettingsValue As String()
        Dim lsSettingsValue As String
        Dim lsUserID As String = Session("gs_UserID").ToUpper

        ' The default "0" splits into one element and fails the check below. A string saved by
        ' fp_SaveDisplaySettings always has nine fields because of its trailing comma, so UBound
        ' is 8.
        lsSettingsValue = gf_GetSettings(Session("cnGlobal"), "LinkedDocument_DisplaySettings", "0", True, lsUserID)
        laSettingsValue = Split(lsSettingsValue, ",")

        'See if any settings have been saved, n/a if not
        If (UBound(laSettingsValue) > 7) Then
            ddViewBy.SelectedIndex = laSettingsValue(0)
            ddPeriod.SelectedIndex = laSettingsValue(1)

            ddMonthFrom.SelectedIndex = laSettingsValue(2)
            ddDayFrom.SelectedIndex = laSettingsValue(3)
            ddYearFrom.SelectedIndex = laSettingsValue(4)

            ddMonthTo.SelectedIndex = laSettingsValue(5)
            ddDayTo.SelectedIndex = laSettingsValue(6)
            ddYearTo.SelectedIndex = laSettingsValue(7)

            ' The saved ORDER BY clause is passed straight to fp_BindGrid and is not copied into
            ' the ViewState sort keys.
            If laSettingsValue(8) <> "" Then
                fp_BindGrid(0, 15, laSettingsValue(8))
            Else
                fp_BindGrid(0, 15)
            End If
        Else
            fp_BindGrid(0, 15)
        End If

    End Sub

    ''' <summary>
    ''' For the chosen type, builds a lookup query returning the key and a "key |. name" display
    ''' column. SQL Server concatenates with + and coalesce, while other providers use &amp;. The
    ''' result is cached in Session("LinkedDocumentsTableAjax") for the client-side GetItems
    ''' matching. The From/To boxes are cleared first so they never hold IDs of a different type.
    ''' </summary>
    Private Sub fp_FillDD()
        Dim dtDDBind As DataTable
        Dim lsSQL As String = ""
        Dim liType As Integer
        Dim liReqObj As Integer
        Dim lsProjectFilter As String

        txtFrom.Text = ""
        txtTo.Text = ""

        divFromTo.Visible = True

        Try
            With Page.ClientScript
                Select Case ddViewBy.SelectedIndex

                    Case 3
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                        Else
                            lsSQL = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                        End If


                        lsSQL = lsSQL & " FROM Project "
                        lsSQL = lsSQL & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "
                        ' The user's PROJ_FILTERS setting is inserted into an IN list after any
                        ' trailing comma is removed. An empty setting adds no restriction.
                        lsProjectFilter = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                        If lsProjectFilter.EndsWith(",") Then lsProjectFilter = lsProjectFilter.Substring(0, lsProjectFilter.Length - 1)
                        If lsProjectFilter <> "" Then lsSQL = lsSQL & " AND ProjectID IN(" & lsProjectFilter & ") "
                        lsSQL = lsSQL & " ORDER BY ProjectID;"

                        liType = 1
                        liReqObj = 1   '''Project id

                    Case 4
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  ClientID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                        Else
                            lsSQL = "SELECT ClientID, ClientID & "" |. "" & ClientFName  as ID "
                        End If
                        lsSQL = lsSQL & " FROM Client WHERE Status = 'Active';"

                        liType = 5
                        liReqObj = 0   ''client id

                    ' Index 5, the vendor label, lists Employee rows with IsSub=-1. Index 6 lists
                    ' those with IsSub=0.
                    Case 5
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                        Else
                            lsSQL = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
                        End If
                        lsSQL = lsSQL & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"
                        liType = 1
                        liReqObj = 2    ''EmployeeID

                    Case 6
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                        Else
                            lsSQL = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
                        End If
                        lsSQL = lsSQL & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                        liType = 1
                        liReqObj = 0    ''EmployeeID

                    Case 8
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  PONumber, PONumber + ' |. ' + ''  as ID "
                        Else
                            lsSQL = "SELECT PONumber, PONumber & "" |. ""  as ID "
                        End If
                        lsSQL = lsSQL & " FROM PurchaseOrder;"
                        liType = 20
                        liReqObj = 0

                    Case 9
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  TransactionInvNum, TransactionInvNum + ' |. ' + ''  as ID "
                        Else
                            lsSQL = "SELECT TransactionInvNum, TransactionInvNum & "" |. ""  as ID "
                        End If
                        lsSQL = lsSQL & " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL;"
                        liType = 11
                        liReqObj = 0

                    Case 11
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  FSID, FSID + ' |. ' + coalesce(FSName,'')  AS ID "
                        Else
                            lsSQL = "SELECT FSID, FSID & "" |. "" & FSName  AS ID "
                        End If
                        lsSQL = lsSQL & " FROM FeeSchedule WHERE Status = 'Active';"
                        liType = 13
                        liReqObj = 0

                    Case 12
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  AS ID "
                        Else
                            lsSQL = "SELECT FSExpID, FSExpID & "" |. "" & FSName  AS ID "
                        End If

                        lsSQL = lsSQL & " FROM FeeScheduleExp WHERE Status = 'Active';"
                        liType = 14
                        liReqObj = 1

                    ' Indices 13 and 14 both read Budget, split by IsEstimate 0 and -1 to match
                    ' the budget and estimate labels.
                    Case 13
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                        Else
                            lsSQL = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                        End If
                        lsSQL = lsSQL & " FROM Budget WHERE IsEstimate = 0;"
                        liType = 15
                        liReqObj = 0

                    Case 14
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  BudgetID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  AS ID "
                        Else
                            lsSQL = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  AS ID "
                        End If
                        lsSQL = lsSQL & " FROM Budget WHERE IsEstimate = -1;"
                        liType = 16
                        liReqObj = 0

                    Case 15
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  CliConID, CliConID + ' |. ' + coalesce(CliConCompany,'')  AS ID "
                        Else
                            lsSQL = "SELECT CliConID, CliConID & "" |. "" & CliConCompany  AS ID "
                        End If

                        lsSQL = lsSQL & " FROM ClientContact;"
                        liType = 12
                        liReqObj = 0

                    Case 19
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  ActivityID, ActivityID + ' |. ' + coalesce(ActivityDescription,'')  AS ID "
                        Else
                            lsSQL = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription  AS ID "
                        End If
                        lsSQL = lsSQL & " FROM Activity WHERE (IsInActive = 0 Or IsInActive Is Null);"
                        liType = 3
                        liReqObj = 0


                    Case 20
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            lsSQL = "SELECT  ExpID, ExpID + ' |. ' + coalesce(ExpDescription,'')  AS ID "
                        Else
                            lsSQL = "SELECT ExpID, ExpID & "" |. "" & ExpDescription  AS ID "
                        End If
                        lsSQL = lsSQL & " FROM Expense WHERE (IsInActive = 0 Or IsInActive Is Null);"
                        liType = 4
                        liReqObj = 0

                    ' Types without a range hide the From/To area. lsSQL stays empty for them.
                    Case Else
                        divFromTo.Visible = False
                End Select


                ' Both picker buttons open frmList.aspx with the liType and liReqObj values set
                ' above. The name of the box to fill is passed as reqtextbxName.
                lstFromID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & liType & "&ReqObj=" & liReqObj & "&reqtextbxName=txtFrom&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
                lstToID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & liType & "&ReqObj=" & liReqObj & "&reqtextbxName=txtTo&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

                dtDDBind = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQL, 1, 10, CInt(Session("MaximumRecords")), True)

                Session("LinkedDocumentsTableAjax") = dtDDBind
            End With

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Returns the start of the grid's WHERE clause, ending in either "WHERE " or "AND ", for
    ''' fp_BindGrid to complete.
    ''' </summary>
    Private Function ff_GetFromToFilter() As String
        Dim lsFilter As String = ""

        Select Case ddViewBy.SelectedIndex

            Case 0, 1, 2, 7, 10, 16, 17, 18
                lsFilter = " WHERE "

            Case Else
                ' The range applies only when both boxes hold text. If either is blank, records
                ' are not limited by ID.
                If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                    lsFilter = " WHERE "
                Else
                    ' BETWEEN compares LinkedRecordID as text, so "10" falls between "1" and "2".
                    ' Single quotes in the boxes are doubled.
                    lsFilter = " WHERE (LinkedRecordID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "') AND "
                End If

        End Select

        Return lsFilter
    End Function

#End Region

End Class
