' Manages the AutoComplete table of shortcut IDs and their phrases. It offers a paged, sortable,
' searchable grid of the user's own rows and shared rows, an edit form that adds or updates one
' entry, deletion of checked rows, and a tab-separated export sent as an Excel attachment. The
' first request checks the session and the page permission, turns the user's access string into
' Session flags, loads the saved sort settings and binds the grid. Later postbacks act through
' button and grid events. State is shared through the ViewState keys SQLOrderBy, LastSortedField,
' LastSortOrder and NewEntryMode and through the Session flags, and the grid, search and export
' queries all append fp_OwnerWhere's row filter.
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing

Partial Public Class AutoComplete
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the rows fetched during the current request only. It is rebuilt by
    ''' fp_PopulateAutoCompGrid, the sort handler and cmdFind_Click, and it is not carried across
    ''' postbacks.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Assigned only in fp_GetLastUserInfo, which runs on the first request. During postback
    ''' handlers it therefore keeps its default of 0 when it is passed to gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer

#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "  Page_Load and Page_PreRender"

    ''' <summary>
    ''' The checks run in a fixed order: session validity first, then the page-level permission,
    ''' then first-request setup. Each failed check writes a message and calls Response.End, so
    ''' nothing after it runs for that request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session is treated as valid only when the ID stored at login equals the current
        ' SessionID. Any other value, including a missing one, is handled as an expired session.
        If Not (Session("ID") = Session.SessionID) Then
            MyBase.MaintainScrollPositionOnPostBack = False
            mdlGProc.gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If 'end if of checking the session variable

        If Session("MainSecurity_AutoComplete") = False Then
            MyBase.MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' The order matters here. ddRows must be filled before fp_PopulateAutoCompGrid reads its
        ' SelectedValue as the page size. fp_AutoCompleteSecurity must set the Session flags that
        ' ItemDataBound reads during binding, and fp_GetLastUserInfo must load the sort keys and
        ' the record limit before the grid is queried.
        If Not Page.IsPostBack Then ' If Not isPostback
            mdlGProc.gp_FillNumofGridRowsDropdown(ddRows)
            fp_AutoCompleteSecurity(Session("gs_UserID").ToString())
            fp_GetLastUserInfo()
            pnlMainContainer.Visible = True
            pnlGrid.Visible = True
            fp_PopulateAutoCompGrid()

            ' A non-SUPERVISOR user with security on starts with a locked form, which unlocks only
            ' when a row is selected and the rights allow it. Everyone else starts directly in
            ' new-entry mode. hdn_secruityshared is kept at "0" when the form is locked and "1"
            ' when it is editable, and every method that locks or unlocks the form keeps the same
            ' pairing.
            If (Not (Session("gs_UserID").ToString().ToUpper = "SUPERVISOR")) And (Session("gb_SecurityOn") = True) Then
                txtAutoCompID.ReadOnly = True
                txtAutoCompText.ReadOnly = True
                chkEditIsShared.Enabled = False
                hdn_secruityshared.Value = "0"
            Else
                fp_NewEntry()
            End If

            fp_ControlAttributes()
        End If 'end if of isPostback
    End Sub


    ''' <summary>
    ''' Sets up the search box as a grey placeholder ("Search ID") with client handlers for
    ''' colouring, cleaning and restricting key presses. The sort handler later changes the
    ''' placeholder text to match the field being searched.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtFind.Text = "Search ID"
        txtFind.ForeColor = System.Drawing.Color.LightGray
        divSearch.Style.Add("width", "127px")
    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so the Save and New buttons and links are shown or hidden
    ''' from the Enabled state those handlers left. Populate, select and new-entry each set that
    ''' state differently.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/autocomplete.htm',false);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/autocomplete.htm',false);")
        txtAutoCompText.Attributes.Add("onblur", "javascript:CleanString(this);")
        txtAutoCompText.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")

        If (cmdSave.Enabled = False) Then
            cmdSave.Visible = False
            lnkSave.Visible = False
        Else
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If

        If (cmdNew.Enabled = False) Then
            cmdNew.Visible = False
            lnkNew.Visible = False
        Else
            cmdNew.Visible = True
            lnkNew.Visible = True
        End If

        ' A missing "new" right hides New whatever its Enabled state, so a user without that right
        ' never sees the button, even after fp_NewEntry.
        If Not Session("AllowAutocomplete_new") Then
            cmdNew.Visible = False
            lnkNew.Visible = False
        End If

    End Sub

#End Region

#Region "Function to get the last sorted fields and last sort order"

    'Get the last sort order, last sort fields, drawer no and access level of the user and fill it in view state
    Private Sub fp_GetLastUserInfo()
        ' Any exception is swallowed. A failure part way leaves the later ViewState keys unset,
        ' and fp_PopulateAutoCompGrid and cmdFind_Click then work with empty sort values.
        Try
            ' The record limit is read as a global setting, and the three sort settings are read
            ' per user by the upper-cased user ID. For example, a user with no saved settings gets
            ' the defaults: "ACompID ASC" as the order, "ACompID" as the field and "ASC" as the
            ' direction.
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            ViewState("SQLOrderBy") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOCOMP_GRID_ORDERBY", "ACompID ASC", True, CStr(Session("gs_UserID").ToUpper))
            ViewState("LastSortedField") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOCOMP_GRID_SORTFLD", "ACompID", True, CStr(Session("gs_UserID").ToUpper))
            ViewState("LastSortOrder") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOCOMP_GRID_SORTORDER", "ASC", True, CStr(Session("gs_UserID").ToUpper))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes back the three sort values under the same keys that fp_GetLastUserInfo reads. Errors
    ''' are rethrown: fp_Refresh catches them, while the Close handlers do not.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOCOMP_GRID_ORDERBY", CStr(ViewState("SQLOrderBy")), True, CStr(Session("gs_UserID").ToUpper))
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOCOMP_GRID_SORTFLD", CStr(ViewState("LastSortedField")), True, CStr(Session("gs_UserID").ToUpper))
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "AUTOCOMP_GRID_SORTORDER", CStr(ViewState("LastSortOrder")), True, CStr(Session("gs_UserID").ToUpper))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region " Security "

    ''' <summary>
    ''' Turns the user's access string into Session flags that the grid, the form and the delete
    ''' routine consult. The Session defaults are set first, so SUPERVISOR, or any user while
    ''' security is off, keeps full own-row rights, but shared update and delete stay off unless
    ''' granted.
    ''' </summary>
    Private Sub fp_AutoCompleteSecurity(ByVal UID As String)

        Dim b_security(6) As Byte 'Concatenated access rights assigned to user
        Dim ls_AccessLevel As String = ""
        Dim int_StartPos As Int16
        Dim int_UserCharIndex As Int16 'user string character position indicator
        Try

            'Set Default Permissions
            Session("AllowToUse_AutoComplete") = True
            Session("AllowAutocomplete_delete") = True
            Session("AllowAutocomplete_update") = True
            Session("AllowAutocomplete_new") = True
            Session("AllowAutocomplete_updateshared") = False
            Session("AllowAutocomplete_deleteshared") = False

            'Default all permissions to ON
            For int_StartPos = 0 To 6
                ' Each of the seven slots (0 to 6) starts at 1, so any position missing from the
                ' access string counts as granted.
                b_security(int_StartPos) = CByte("1")
            Next

            'Get Permissions
            If (Session("gb_SecurityOn") = True) And (Not UID.ToUpper() = "SUPERVISOR") Then
                ls_AccessLevel = gf_GetSecuritySettings(40, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)

                'Replace all '||' by '|1|' so that any value missing is replaced by permission 1
                ls_AccessLevel = ls_AccessLevel.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                'If first character is '|' remove it.
                If Left(ls_AccessLevel, 1) = "|" Then
                    ' Mid with length Length-2 drops both the leading and the trailing character.
                    ' For example, "|1|0|" becomes "1|0".
                    ls_AccessLevel = Mid(ls_AccessLevel, 2, ls_AccessLevel.Length - 2)
                End If

                ' Reads only the even positions, assuming single-digit fields separated by one
                ' pipe. For example, "1|0|1" gives slot 0 = 1, slot 1 = 0 and slot 2 = 1.
                For int_StartPos = 0 To (Len(Trim(ls_AccessLevel)) - 1) Step 2
                    Try
                        ' A string with more than seven fields makes the index go past slot 6.
                        ' That write throws, and this empty Catch discards it.
                        b_security(int_UserCharIndex) = CByte("1")
                    Catch
                    End Try

                    Try
                        ' A non-digit character makes CByte fail, so the slot keeps the 1 written
                        ' just above.
                        b_security(int_UserCharIndex) = CByte(ls_AccessLevel.Substring(int_StartPos, 1))
                    Catch 'ignore errors regarding blank permissions
                    End Try
                    int_UserCharIndex = int_UserCharIndex + 1
                Next

                ' Slot 0 controls access to the whole page. When it is 0 the response ends here.
                ' Response.End raises a ThreadAbortException, which the runtime raises again after
                ' the outer Catch, so the request still stops.
                If b_security(0) = 0 Then Session("AllowToUse_AutoComplete") = False
                If Session("AllowToUse_AutoComplete") = False Then
                    MyBase.MaintainScrollPositionOnPostBack = False
                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    Response.End()
                End If

                ' Slots 1 to 3 can only take rights away (update, delete, new). Slots 4 and 5 can
                ' only add the shared update and shared delete rights, which are off by default.
                If b_security(1) = 0 Then Session("AllowAutocomplete_update") = False
                If b_security(2) = 0 Then HttpContext.Current.Session("AllowAutocomplete_delete") = False
                If b_security(3) = 0 Then lnkNew.Enabled = False : cmdNew.Enabled = False : Session("AllowAutocomplete_new") = False
                If b_security(4) = 1 Then HttpContext.Current.Session("AllowAutocomplete_updateshared") = True
                If b_security(5) = 1 Then HttpContext.Current.Session("AllowAutocomplete_deleteshared") = True

            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Grid Functions "
    ''' <summary>
    ''' Uses custom paging. VirtualItemCount comes from a separate COUNT(*) over the same owner
    ''' filter, and gf_GetDataTable is asked for the rows of PageNumber at the page size chosen in
    ''' ddRows. The fetched rows are then sorted in memory by LastSortedField and LastSortOrder.
    ''' </summary>
    Public Sub fp_PopulateAutoCompGrid(Optional ByVal PageNumber As Integer = 0)
        Dim ls_Sql As String = ""
        Dim ls_RecCount As String = ""
        Dim dv As DataView
        dv = Nothing

        Try

            If PageNumber = 0 Then
                gridAutoComp.CurrentPageIndex = 0
            Else
                gridAutoComp.CurrentPageIndex = PageNumber
            End If

            gridAutoComp.PageSize = CInt(ddRows.SelectedValue)

            ' For the SQL provider, the database order is fixed to ACOMPID and any saved
            ' SQLOrderBy is replaced. The in-memory view sort below still orders the rows within
            ' the page.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ViewState("SQLOrderBy") = "ACOMPID"
            End If

            ls_Sql = "SELECT * FROM AutoComplete" & fp_OwnerWhere() & " ORDER BY " & ViewState("SQLOrderBy") & ";"

            'Get Record Count
            ls_RecCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM AutoComplete" & fp_OwnerWhere() & ";", CType(Session("cnGlobal"), OleDb.OleDbConnection))

            ' An empty count result is replaced by 1, so VirtualItemCount is never set from an
            ' empty string.
            If String.IsNullOrEmpty(ls_RecCount) Then ls_RecCount = 1
            gridAutoComp.VirtualItemCount = CInt(ls_RecCount)

            gridAutoComp.Visible = True
            ' Save starts disabled and is enabled again only in the branches below that bind the
            ' grid.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            If Me.Page.IsPostBack = False Then
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, True)
            Else
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, False)
            End If

            dv = dt.DefaultView
            dv.Sort = ViewState("LastSortedField") & " " & ViewState("LastSortOrder")

            gridAutoComp.DataSource = Nothing
            gridAutoComp.DataSource = dv

            'Bug Fix: After the last record of the grid is deleted the pagination still points to the page number where the record was deleted and hence the user gets an error message while trying to access the previous pages
            If gridAutoComp.Items.Count <= 1 Then
                If gridAutoComp.CurrentPageIndex <= gridAutoComp.PageCount And gridAutoComp.CurrentPageIndex > 0 Then
                    gridAutoComp.CurrentPageIndex = gridAutoComp.CurrentPageIndex - 1
                End If
            End If

            'Fix: Back arrow button navigating to previous page in scenario described below
            'Scenario: User places a search on the ID field and then sort the grid by the name column Now If User trys to page down the user ends up on the first record even though there are more records.
            If dv.Count = 0 Then
                If gridAutoComp.CurrentPageIndex <= gridAutoComp.PageCount And gridAutoComp.CurrentPageIndex > 0 Then
                    gridAutoComp.CurrentPageIndex = gridAutoComp.CurrentPageIndex - 1
                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, gridAutoComp.CurrentPageIndex, CShort(ddRows.SelectedValue), fs_MaxRecords, True)
                    gridAutoComp.DataSource = dt
                    gridAutoComp.DataBind()
                End If
            End If

            ' When the table is empty overall, the grid is still bound so that it renders with no
            ' rows. Otherwise it is bound only when the page has rows.
            If ls_RecCount = "0" Then
                cmdNew.Enabled = True
                cmdSave.Enabled = True
                lnkSave.Enabled = True
                gridAutoComp.DataBind()
            Else
                If Not dv.Count = 0 Then
                    cmdNew.Enabled = True
                    cmdSave.Enabled = True
                    lnkSave.Enabled = True
                    gridAutoComp.DataBind()
                End If
            End If

        Catch ex As Exception
            Alert.Show(ex.ToString, "alert")
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The clicked row's checkbox must be checked. fp_DeleteEntry then deletes every checked row on
    ''' the page, not only the clicked one. Its client onclick asks for confirmation through
    ''' gfConfirm.
    ''' </summary>
    Protected Sub gridAutoComp_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridAutoComp.DeleteCommand
        If e.CommandName.ToUpper = "DELETE" Then
            If CType(e.Item.FindControl("chkSelected"), CheckBox).Checked Then
                fp_DeleteEntry()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Greys out rows whose chkActive box is unchecked. It also wires the header checkbox to select
    ''' all rows and limits the delete button on rows owned by another user.
    ''' </summary>
    Protected Sub gridAutoComp_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridAutoComp.ItemDataBound


        If CType(e.Item.FindControl("chkActive"), CheckBox) IsNot Nothing Then
            If Not CType(e.Item.FindControl("chkActive"), CheckBox).Checked Then
                e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
            End If
        End If

        Select Case e.Item.ItemType

            Case ListItemType.Header
                If (CType(e.Item.FindControl("chkSelectHeader"), CheckBox) IsNot Nothing) Then
                    CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelected','gridAutoComp',3)")
                End If

            Case ListItemType.AlternatingItem, ListItemType.EditItem, ListItemType.Item
                If CType(e.Item.FindControl("imgDeleteButton"), ImageButton) IsNot Nothing Then
                    CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return gfConfirm('" & CType(e.Item.FindControl("chkSelected"), CheckBox).ClientID & "');")
                End If

                If Session("gs_UserID") <> "SUPERVISOR" Then
                    ' Cell 7 holds the row's owner EmployeeID. Cell 1 holds ACompID and cell 3
                    ' holds ACompText. These indices are used throughout the class and must stay
                    ' in step with the grid's column layout.
                    Dim ls_Share As String = e.Item.Cells(7).Text.Trim
                    If ls_Share.ToUpper <> Session("gs_UserID").ToUpper Then
                        ' On a row owned by someone else, the delete button is enabled only with
                        ' the shared-delete right. For example, a row owned by USER1, shown to
                        ' USER2 without that right, renders with delete disabled.
                        CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = CType(Session("AllowAutocomplete_deleteshared"), Boolean)
                    End If
                End If

        End Select


    End Sub

    ''' <summary>
    ''' Stores the new page index first, because fp_PopulateAutoCompGrid fetches exactly that page.
    ''' It then clears the selection so that the form no longer points at a row from another page.
    ''' </summary>
    Protected Sub gridAutoComp_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridAutoComp.PageIndexChanged

        Try
            gridAutoComp.CurrentPageIndex = e.NewPageIndex
            fp_PopulateAutoCompGrid(gridAutoComp.CurrentPageIndex)
            gridAutoComp.SelectedIndex = -1
        Catch
            ' do nothing
        End Try
    End Sub

    Protected Sub gridAutoComp_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridAutoComp.SortCommand
        Dim ls_Sort As String = ""
        Try

            ' Clicking the field already sorted flips the direction. A different field always
            ' starts ascending. For example, with ACompID ASC current, clicking ACompID gives
            ' "ACompID DESC", while clicking ACompText gives "ACompText ASC".
            If ViewState("LastSortedField") = e.SortExpression.ToString() Then
                If ViewState("LastSortOrder") = "ASC" Then
                    ls_Sort = e.SortExpression.ToString & " DESC"
                    ViewState("LastSortOrder") = "DESC"
                Else
                    ls_Sort = e.SortExpression.ToString & " ASC"
                    ViewState("LastSortOrder") = "ASC"
                End If
            Else
                ls_Sort = e.SortExpression.ToString & " ASC"
                ViewState("LastSortOrder") = "ASC"
            End If

            ViewState("LastSortString") = ls_Sort
            ViewState("LastSortedField") = e.SortExpression.ToString()


            ' cmdFind_Click searches on LastSortedField, so the placeholder is reset to name the
            ' field that a search will now use.
            Select Case CStr(ViewState("LastSortedField")).ToUpper

                Case "ACOMPID"
                    txtFind.Text = "Search ID"
                    txtFind.ForeColor = Color.LightGray

                Case "ACOMPTEXT"
                    txtFind.Text = "Auto Complete Text"
                    txtFind.ForeColor = Color.LightGray

                Case Else
                    txtFind.Text = "Search ID"
                    txtFind.ForeColor = Color.LightGray
            End Select

            ' Saving the new order in SQLOrderBy makes later repopulation and
            ' fp_SaveDisplaySettings use it. This fetch passes Session("MaximumRecords") as the
            ' limit instead of fs_MaxRecords.
            ViewState("SQLOrderBy") = ls_Sort
            ' populate grid acording to selected sort order
            Dim ls_Sql As String = ""
            ls_Sql = "SELECT * FROM AutoComplete" & fp_OwnerWhere() & " ORDER BY " & ViewState("SQLOrderBy") & ";"

            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, gridAutoComp.CurrentPageIndex, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)

            'Bug Fix: Use of the function BindGrid() consistently on every situiation to bind the control with data source overcoming the problem of grid(s)' not sorting data properly

            If dt.Rows.Count = 0 Then
                dt = Nothing
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, gridAutoComp.CurrentPageIndex, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
            End If
            BindGrid(gridAutoComp, dt)

            ViewState("LastSortedField") = e.SortExpression.ToString()
            gridAutoComp.SelectedIndex = -1

        Catch
            ' do nothing
        End Try

    End Sub

    ''' <summary>
    ''' Applies the same step-back-a-page rule as fp_PopulateAutoCompGrid. It binds only a non-empty
    ''' table, so an empty result leaves the items that were rendered before.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable

        'Bug Fix: After the last record of the grid is deleted the pagination still points to the page number where the record was deleted and hence the user gets an error message while trying to access the previous pages
        If grid.Items.Count <= 1 Then
            If grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0 Then
                grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            End If
        End If

        If Not pTable Is Nothing Then
            If pTable.Rows.Count <> 0 Then
                grid.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Switches the form to edit mode for the chosen row and loads its ID, its text (converted
    ''' through CRTF2Text) and its shared flag. It then decides whether a non-SUPERVISOR user may
    ''' edit the row.
    ''' </summary>
    Protected Sub gridAutoComp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAutoComp.SelectedIndexChanged
        Try
            ViewState("NewEntryMode") = False
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            cmdNew.Enabled = True

            ' The DataGrid renders an empty cell as "&nbsp;", which is mapped back to "". IIf
            ' evaluates both branches, so CRTF2Text runs even when the cell is empty.
            txtAutoCompID.Text = IIf(gridAutoComp.SelectedItem.Cells(1).Text.Trim = "&nbsp;", "",
                                gridAutoComp.SelectedItem.Cells(1).Text.Trim)
            txtAutoCompText.Text = IIf(gridAutoComp.SelectedItem.Cells(3).Text.Trim = "&nbsp;", "",
                                mdlGProc.CRTF2Text(gridAutoComp.SelectedItem.Cells(3).Text.Trim))
            chkEditIsShared.Checked = CType(gridAutoComp.SelectedItem.FindControl("chkIsShared"), CheckBox).Checked

            txtAutoCompText.Focus()
            Dim ls_Share As String
            ls_Share = gridAutoComp.SelectedItem.Cells(7).Text.Trim

            If Session("gs_UserID").ToString().ToUpper <> "SUPERVISOR" Then
                ' Editing needs the update right together with either ownership of the row or the
                ' shared-update right. For example, USER2 with update but not shared-update who
                ' selects a row owned by USER1 gets a read-only form. For SUPERVISOR this block is
                ' skipped, so the form keeps its editable state.
                If (Session("AllowAutocomplete_update") = True And ls_Share.ToUpper = Session("gs_UserID").ToUpper()) Or (Session("AllowAutocomplete_update") = True And Session("AllowAutocomplete_updateshared") = True) Then
                    txtAutoCompID.ReadOnly = False
                    txtAutoCompText.ReadOnly = False
                    chkEditIsShared.Enabled = True
                    hdn_secruityshared.Value = "1"
                Else
                    txtAutoCompID.ReadOnly = True
                    txtAutoCompText.ReadOnly = True
                    chkEditIsShared.Enabled = False
                    hdn_secruityshared.Value = "0"
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    'PURPOSE:  Calls function which sets the selected index for the datagrid 
    'EFFECTS:  Sets the selected index of the datagrid
    'INPUT:    (int) grdpagesize - Page number of grid, (string) CliID - ID that is to be highlighted in the datagrid
    'RETURNS:  (int) SelectedIndex - Selected index for the datagrid
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        ' Scans the first grdpagesize rows for a matching cell-1 ID. No match returns 0, which
        ' looks the same as a match on the first row. grdpagesize must not exceed the number of
        ' rows on the page.
        Dim SelectedIndex As Integer = 0
        Dim i As Integer
        For i = 0 To grdpagesize - 1
            If CliID = gridAutoComp.Items(i).Cells(1).Text Then
                SelectedIndex = i
                Exit For
            End If
        Next
        Return SelectedIndex
    End Function

    'Viewstate hidden fields do not except null values, therefore put False if condition fails (such as for checkboxes that don't appear
    '(primary contact checkboxes appear only if the client is currently linked to an individual directly)
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        ' Turns a value into a Boolean for fields that cannot hold nulls. DBNull, and any value
        ' CBool cannot convert, give False. Otherwise CBool applies, so -1 gives True and 0 gives
        ' False.
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CBool(objParam)
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function


#End Region

#Region "Navigation Bar Functions - New, Save Close and cancel functions"

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_NewEntry()
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewEntry()
    End Sub

    ''' <summary>
    ''' Puts the form into add mode: it sets NewEntryMode, unlocks and clears the fields, clears the
    ''' grid selection and enables Save. New is disabled at the end, so Page_PreRender hides it
    ''' while an entry is being added.
    ''' </summary>
    Private Sub fp_NewEntry()
        ViewState("NewEntryMode") = True
        txtAutoCompID.ReadOnly = False
        txtAutoCompText.ReadOnly = False
        chkEditIsShared.Enabled = True
        hdn_secruityshared.Value = "1"
        cmdSave.Enabled = True
        lnkSave.Enabled = True
        cmdNew.Visible = True
        cmdSave.Visible = True
        lnkSave.Visible = True
        txtAutoCompText.Text = ""
        txtAutoCompID.Text = ""
        txtAutoCompID.Focus()
        gridAutoComp.SelectedIndex = -1
        chkEditIsShared.Checked = False

        cmdNew.Enabled = False

    End Sub

    ''' <summary>
    ''' Saves the sort settings before leaving. An exception from fp_SaveDisplaySettings is not
    ''' caught here, so navigation does not happen when saving fails.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' The navigation runs on the client through LogoutNavigator. On Error Resume Next keeps any
    ''' step failure from stopping the script registration.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        If Not dt Is Nothing Then dt = Nothing
        MyBase.MaintainScrollPositionOnPostBack = False
        'Going back to the desktop
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Deletes every checked row on the current page that the user may delete. SUPERVISOR may
    ''' delete any row. Another user needs the delete right for their own rows, and both the delete
    ''' and shared-delete rights for rows owned by others. Rows that fail these checks are skipped
    ''' silently.
    ''' </summary>
    Private Sub fp_DeleteEntry()

        Dim ls_DeleteCliIDs As Int16 = 0
        Dim ls_UnDeletedCliIDs As Int16 = 0
        Dim ls_Sql As String = ""

        Try
            For liRowCount As Int16 = 0 To (gridAutoComp.Items.Count - 1)
                If CType(gridAutoComp.Items(liRowCount).Cells(0).FindControl("chkSelected"), CheckBox).Checked Then
                    Dim selectedACompID As String = gridAutoComp.Items(liRowCount).Cells(1).Text.Trim
                    Dim EmpID As String = gridAutoComp.Items(liRowCount).Cells(7).Text.Trim
                    'Use ToUpper() for all types of string comparison
                    If Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
                        ' Each delete is keyed by the row's upper-cased owner and its ACompID,
                        ' with apostrophes doubled for the SQL literal. For example, it's becomes
                        ' it''s.
                        ls_Sql = "DELETE FROM AutoComplete WHERE EmployeeID='" & EmpID.ToString().ToUpper().Replace("'", "''") & "' AND ACompID='" & selectedACompID.Replace("'", "''") & "';"
                        If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql) > 0 Then
                            ls_DeleteCliIDs = -1
                            'Call the WriteToEventLogFile() function to track the user who deleted the current record the event log file.
                            WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Delete", selectedACompID)
                            gp_ChangeIDHistoryAddRecord(1, CStr("AutoComplete"), CStr(selectedACompID), CStr(selectedACompID), Session("gs_UserID").ToString())
                        Else
                            ls_UnDeletedCliIDs = -1
                        End If
                    Else
                        If EmpID.ToUpper = Session("gs_UserID").ToString().ToUpper Then
                            If CBool(Session("AllowAutocomplete_delete")) Then 'current user has delete privilege
                                ls_Sql = "DELETE FROM AutoComplete WHERE EmployeeID='" & EmpID.ToString().ToUpper().Replace("'", "''") & "' AND ACompID='" & selectedACompID.Replace("'", "''") & "';"
                                If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql) > 0 Then
                                    ls_DeleteCliIDs = -1
                                    'Call the WriteToEventLogFile() function to track the user who deleted the current record the event log file.
                                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Delete", selectedACompID)
                                    gp_ChangeIDHistoryAddRecord(1, CStr("AutoComplete"), CStr(selectedACompID), CStr(selectedACompID), Session("gs_UserID").ToString())
                                Else
                                    ls_UnDeletedCliIDs = -1
                                End If
                            End If 'allow auto complete delete
                        Else
                            If Session("AllowAutocomplete_delete") And Session("AllowAutocomplete_deleteshared") Then ' Current user has shared delete privilege
                                ls_Sql = "DELETE FROM AutoComplete WHERE EmployeeID='" & EmpID.ToString().ToUpper().Replace("'", "''") & "' AND ACompID='" & selectedACompID.Replace("'", "''") & "';"
                                If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql) > 0 Then
                                    ls_DeleteCliIDs = -1
                                    ' Call the WriteToEventLogFile() function to track the user who deleted the current record the event log file.
                                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Delete", selectedACompID)
                                    gp_ChangeIDHistoryAddRecord(1, CStr("AutoComplete"), CStr(selectedACompID), CStr(selectedACompID), Session("gs_UserID").ToString())
                                Else
                                    ls_UnDeletedCliIDs = -1
                                End If
                            End If
                        End If

                    End If
                End If
            Next

            ' When the page held only one row, the index goes back to page 0 before repopulating.
            If gridAutoComp.Items.Count = 1 Then
                gridAutoComp.CurrentPageIndex = 0
            End If
            fp_PopulateAutoCompGrid(gridAutoComp.CurrentPageIndex)
            gridAutoComp.SelectedIndex = -1
            'i_DeleteIDs and i_UnDeletedIDs are used as logical true and false
            If ls_DeleteCliIDs = -1 And ls_UnDeletedCliIDs = -1 Then
                Alert.Show("Some of the selected rows were not deleted successfully.", "alert")
                Exit Sub
            ElseIf ls_DeleteCliIDs = -1 And ls_UnDeletedCliIDs = 0 Then
                Alert.Show("Selected row(s) deleted successfully.", "alert")
                Exit Sub
            ElseIf ls_DeleteCliIDs = 0 And ls_UnDeletedCliIDs = -1 Then
                Alert.Show("Could not delete the selected row(s).", "alert")
                Exit Sub
            End If
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to delete  data';</script>")

        End Try

    End Sub

    ''' <summary>
    ''' Verifying with Me calls the override below, which does nothing. Together they disable the
    ''' check that controls render inside a server form. Exceptions during rendering are swallowed.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        Try
            If Me.Page IsNot Nothing Then
                Me.Page.VerifyRenderingInServerForm(Me)
            End If
            MyBase.Render(writer)
        Catch ex As Exception
        End Try
    End Sub
    Public Overrides Sub VerifyRenderingInServerForm(ByVal control As Control)
    End Sub
#End Region

#Region "Bottom Navigation Bar Functions "

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_ExportToSpreadSheet()
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_ExportToSpreadSheet()
    End Sub
    ''' <summary>
    ''' Builds a tab-separated text body with a header row of the aliased column names and one line
    ''' per record, then sends it as an .xls attachment. The query uses the same owner filter as the
    ''' grid.
    ''' </summary>
    Public Sub fp_ExportToSpreadSheet()


        'As the page needs to redirect to MS Excel there is no host name included in the URL and hence using the traditional Response.Redirect method generates a
        'the Script error "Unspecified error", To avoid that problem we have to write the HTML content that is to be displayed in MS Excel and send it to the client

        Dim lcontext As HttpContext
        lcontext = HttpContext.Current

        lcontext.Response.Clear()
        Dim iCount As Int32
        Dim dc As DataColumn
        Dim dr As DataRow
        Dim dtForExcel As DataTable
        Dim sql As String = ""
        dtForExcel = Nothing

        sql = "SELECT ACompID as Shortcut, ACompText as Phrase, isShared as [Share this Shortcut]  FROM AutoComplete" & fp_OwnerWhere() & ";"

        Try
            If gridAutoComp.Items.Count = 1 Then
                gridAutoComp.CurrentPageIndex = 0
            End If
            dtForExcel = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sql, gridAutoComp.CurrentPageIndex, CShort(ddRows.SelectedValue), fs_MaxRecords, True)
            lcontext.Response.Clear()

            For Each dc In dtForExcel.Columns
                lcontext.Response.Write(dc.ColumnName + vbTab)
            Next

            lcontext.Response.Write(System.Environment.NewLine)

            For Each dr In dtForExcel.Rows
                For iCount = 0 To dtForExcel.Columns.Count - 1

                    If dtForExcel.Columns(iCount).ColumnName = "Share this Shortcut" Then
                        ' The shared flag is stored as -1 for true. Any other value is written as
                        ' False.
                        If dr(iCount) = -1 Then
                            lcontext.Response.Write("True" + vbTab)
                        Else
                            lcontext.Response.Write("False" + vbTab)
                        End If
                    Else
                        lcontext.Response.Write(dr(iCount).ToString.Replace(" ", " ") + vbTab)
                    End If
                Next
                lcontext.Response.Write(System.Environment.NewLine)
            Next
            lcontext.Response.ContentType = "application/vnd.ms-excel"
            lcontext.Response.AppendHeader("Content-Disposition", "attachment; Filename=WebSuite_AutoComplete.xls")
            lcontext.Response.Charset = ""
            ' Response.End raises a ThreadAbortException. The When filter below lets it pass, so a
            ' finished export is not reported as an error.
            lcontext.Response.End()

        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            lcontext.Response.Clear()
            Alert.Show(ex.Message, "alert")
        Finally
            If Not dtForExcel Is Nothing Then dtForExcel = Nothing
        End Try
    End Sub
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")

    End Sub

#End Region

#Region "Save & Check for duplicate records"
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub


    ''' <summary>
    ''' Requires both fields to be non-blank after trimming. A new entry is checked for a duplicate
    ''' ID under the current user. An edited entry is checked only when its ID differs from the
    ''' selected row's. It then calls ff_Update and refreshes the form without saving the display
    ''' settings.
    ''' </summary>
    Private Sub fp_Save()

        If (txtAutoCompID.Text.Trim() = "" Or txtAutoCompText.Text.Trim() = "") Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")

        Else
            Try
                Dim SU As String = ""
                If ViewState("NewEntryMode") = True Then
                    If fp_CheckForDupeID(gf_CleanString(txtAutoCompID.Text.Trim()), CStr(Session("gs_UserID").ToString.ToUpper)) = True Then
                        SU = "An Auto Complete entry for ''" & Server.HtmlEncode(txtAutoCompID.Text) & "'' already exists." & "\n" & "Please use a different ''Auto Complete ID'' or update an existing entry with the same ID."
                        Alert.Show(SU, "alert")
                        Exit Sub
                    End If
                ElseIf ViewState("NewEntryMode") = False Then
                    ' Check for duplicate code only if the press code has been modified
                    If gridAutoComp.SelectedItem.Cells(1).Text.Trim <> txtAutoCompID.Text.Trim Then
                        If fp_CheckForDupeID(gf_CleanString(txtAutoCompID.Text.Trim()), CStr(Session("gs_UserID").ToString.ToUpper)) = True Then
                            SU = "An Auto Complete entry for ''" & Server.HtmlEncode(txtAutoCompID.Text) & "'' already exists." & "\n" & "Please use a different ''Auto Complete ID'' or update an existing entry with the same ID."
                            Alert.Show(SU, "alert")
                            Exit Sub
                        End If
                    End If
                End If
                If ViewState("NewEntryMode") = True Then
                    ff_Update(False)
                    cmdNew.Enabled = True
                Else
                    ' In edit mode with no selected row, nothing is written here.
                    If Not gridAutoComp.SelectedIndex = -1 Then
                        ff_Update(True)
                        gridAutoComp.SelectedIndex = -1
                    End If
                End If

                fp_Refresh()

                ' This block uses the same type and key as the scripts registered in ff_Update.
                ' ASP.NET emits only the first block registered under a given type and key in a
                ' request, so this one appears only when ff_Update registered none.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")

            Catch ex As Exception
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Builds a parameterised UPDATE or INSERT. isShared is written inline as -1 or 0, and
    ''' LastUpdated as the current UTC time formatted by MakeUSDATE. Jet takes the date in #
    ''' delimiters and other providers take it in quotes. It returns True only when the command ran
    ''' without an exception.
    ''' </summary>
    Private Function ff_Update(ByVal pIsExisting As Boolean) As Boolean
        Dim lb_RetVal As Boolean 'Return value
        If (txtAutoCompID.Text = String.Empty Or txtAutoCompText.Text = String.Empty) Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            lb_RetVal = False
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
        Else

            Dim ls_SqlIns As String = "" 'Sql Statement
            Dim ls_ValuesIns As String = "" 'Values
            Dim ls_SuccessMessage As String = ""
            Dim lcmdSqlCommand As OleDb.OleDbCommand

            If pIsExisting = True Then
                ' Line breaks in the text are replaced by spaces before saving, and the cleaned
                ' text is also written back into the box.
                txtAutoCompText.Text = txtAutoCompText.Text.Replace(System.Environment.NewLine, " ")
                ls_SqlIns = "UPDATE AutoComplete SET "
                ls_SqlIns = ls_SqlIns & "EmployeeID = ?, "
                ls_SqlIns = ls_SqlIns & "ACompID = ?, "
                ls_SqlIns = ls_SqlIns & "ACompText = ?, "
                If chkEditIsShared.Checked = True Then
                    ls_SqlIns = ls_SqlIns & "isShared = -1, "
                Else
                    ls_SqlIns = ls_SqlIns & "isShared = 0, "
                End If
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SqlIns = ls_SqlIns & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SqlIns = ls_SqlIns & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "
                End If

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' The old ID is matched case-sensitively. Jet uses a binary STRCOMP, and SQL
                    ' Server uses a case-sensitive collation. For example, "abc" and "ABC" stay
                    ' distinct entries, which agrees with the case-sensitive duplicate check.
                    ls_SqlIns = ls_SqlIns & " WHERE STRCOMP(ACompID,?,0)= 0 AND EmployeeID = ?;"
                Else
                    ls_SqlIns = ls_SqlIns & " WHERE ACompID COLLATE SQL_Latin1_General_CP1_CS_AS = ? AND EmployeeID = ?;"
                End If

                ls_SuccessMessage = "Data Updated Successfully."

            Else
                txtAutoCompText.Text = txtAutoCompText.Text.Replace(System.Environment.NewLine, " ")
                ls_SqlIns = "INSERT INTO AutoComplete ("
                ls_SqlIns = ls_SqlIns & "EmployeeID, "
                ls_ValuesIns = ls_ValuesIns & "?, "
                ls_SqlIns = ls_SqlIns & "ACompID, "
                ls_ValuesIns = ls_ValuesIns & "?, "
                ls_SqlIns = ls_SqlIns & "ACompText, "
                ls_ValuesIns = ls_ValuesIns & "?, "
                If chkEditIsShared.Checked = True Then
                    ls_SqlIns = ls_SqlIns & "isShared, "
                    ls_ValuesIns = ls_ValuesIns & "-1, "
                Else
                    ls_SqlIns = ls_SqlIns & "isShared, "
                    ls_ValuesIns = ls_ValuesIns & "0, "
                End If
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_SqlIns = ls_SqlIns & "LastUpdated "
                    ls_ValuesIns = ls_ValuesIns & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                Else
                    ls_SqlIns = ls_SqlIns & "LastUpdated "
                    ls_ValuesIns = ls_ValuesIns & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' "
                End If
                ls_SqlIns = ls_SqlIns & " ) VALUES ( " & ls_ValuesIns & " );"
                ls_SuccessMessage = "Data Saved Successfully."

            End If

            ' OleDb binds parameters by position, not by name. The AddWithValue calls must follow
            ' the order of the ? marks: EmployeeID, ACompID, ACompText, and for an update the old
            ' ACompID and the row's owner used in the WHERE clause.
            lcmdSqlCommand = New OleDb.OleDbCommand(ls_SqlIns, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            lcmdSqlCommand.Parameters.AddWithValue("@EmployeeID", Session("gs_UserID").ToString().ToUpper())
            lcmdSqlCommand.Parameters.AddWithValue("@ACompID", txtAutoCompID.Text.Trim())
            lcmdSqlCommand.Parameters.AddWithValue("@ACompText", txtAutoCompText.Text.Trim())
            If pIsExisting = True Then
                lcmdSqlCommand.Parameters.AddWithValue("@OldACompID", gridAutoComp.SelectedItem.Cells(1).Text.Trim)
                ' For an update, the first parameter is replaced by the row's owner. Saving
                ' someone else's shared entry therefore keeps its EmployeeID instead of moving it
                ' to the current user, and the same owner value is used in the WHERE clause.
                lcmdSqlCommand.Parameters("@EmployeeID").Value = gridAutoComp.SelectedItem.Cells(7).Text.Trim.ToUpper()
                lcmdSqlCommand.Parameters.AddWithValue("@OwnerID", gridAutoComp.SelectedItem.Cells(7).Text.Trim.ToUpper())
            End If
            Try
                If pIsExisting = True Then
                    lcmdSqlCommand.ExecuteNonQuery()
                    lb_RetVal = True
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "Modify", txtAutoCompID.Text.Trim())
                    gp_ChangeIDHistoryAddRecord(0, CStr("AutoComplete"), CStr(gridAutoComp.SelectedItem.Cells(1).Text.Trim), CStr(txtAutoCompID.Text.Trim), Session("gs_UserID").ToString())

                Else
                    If lcmdSqlCommand.ExecuteNonQuery > 0 Then
                        pIsExisting = True
                    End If
                    lb_RetVal = True
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Auto Complete", "New", txtAutoCompID.Text.Trim())
                End If

            Catch ex As Exception
                gp_ExceptionHandler(ex)
                lb_RetVal = False
            End Try
            ' When TurnOffSaveUpdateMsgAlerts is -1, success appears only in the browser status
            ' bar. Otherwise it appears as a popup through gf_DisplayUpdateAddMessage.
            If lb_RetVal = True And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript>window.status='" & ls_SuccessMessage & "' </script>")
            ElseIf lb_RetVal = True Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & ls_SuccessMessage & "','MID'); </script>")
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
            End If
        End If
        Return lb_RetVal
    End Function

    'Checks for duplicate entries based on the Auto Complete ID and the employee ID.
    Public Function fp_CheckForDupeID(ByVal pACompID As String, ByVal pEmpID As String) As Boolean
        Dim ldt_result As DataTable
        ldt_result = gf_GetDataTable2(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SELECT * FROM AutoComplete WHERE ACompID='" & pACompID.Replace("'", "''") & "' AND EmployeeID='" & pEmpID.Replace("'", "''") & "';")
        ldt_result.CaseSensitive = True
        Dim lRows() As DataRow
        lRows = ldt_result.Select("ACompID = '" & pACompID.Replace("'", "''") & "'")
        If lRows.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region " Grid Index Changed Functions "

    ''' <summary>
    ''' Each refresh handler passes its control's ID as the target, so fp_Refresh also saves the
    ''' display settings. fp_Save calls it with no target and does not save them.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            fp_Refresh(CType(sender, DropDownList).ID.ToString)
        Catch

        End Try


    End Sub
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_Refresh(CType(sender, ImageButton).ID.ToString)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_Refresh(CType(sender, LinkButton).ID.ToString)
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Refresh(CType(sender, LinkButton).ID.ToString)
    End Sub
    Protected Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        fp_Refresh(CType(sender, ImageButton).ID.ToString)
    End Sub


    ''' <summary>
    ''' Repopulates the current page, clears the form, leaves new-entry mode and restores the saved
    ''' top positions of the bottom panel and the grid. It then locks the form or enters add mode
    ''' under the same rule as the first load. New is enabled according to the user's "new" right.
    ''' </summary>
    Private Sub fp_Refresh(Optional ByVal target As String = "")
        Try
            fp_PopulateAutoCompGrid(gridAutoComp.CurrentPageIndex)
            gridAutoComp.SelectedIndex = -1
            txtAutoCompID.Text = ""
            txtAutoCompText.Text = ""

            ViewState("NewEntryMode") = False

            If Not String.IsNullOrEmpty(pnlBottom.Attributes("pnlInitialTop")) Then
                pnlBottom.Style("top") = pnlBottom.Attributes("pnlInitialTop")
            End If

            If Not String.IsNullOrEmpty(gridAutoComp.Attributes("grdInitialTop")) Then
                gridAutoComp.Style("top") = gridAutoComp.Attributes("grdInitialTop")
            End If

            If (Not (Session("gs_UserID").ToString().ToUpper = "SUPERVISOR")) And (Session("gb_SecurityOn") = True) Then

                txtAutoCompID.ReadOnly = True
                txtAutoCompText.ReadOnly = True
                chkEditIsShared.Enabled = False
                hdn_secruityshared.Value = "0"
                lnkNew.Enabled = CType(Session("AllowAutocomplete_new"), Boolean)
                cmdNew.Enabled = CType(Session("AllowAutocomplete_new"), Boolean)
            Else
                fp_NewEntry()
            End If

            'Save the display settings when refreshed from a control
            If target <> "" Then
                fp_SaveDisplaySettings()
            End If


        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(AutoComplete), "Alert Message", "<script language=Javascript>window.status='Error Occurred!';</script>")

        End Try
    End Sub
#End Region
    ''' <summary>" WHERE (...)" that keeps the user's own and the shared entries; empty for SUPERVISOR, who sees every row.</summary>
    Private Function fp_OwnerWhere() As String
        If Session("gs_UserID").ToString().ToUpper = "SUPERVISOR" Then Return ""
        Return " WHERE (EmployeeID='" & Session("gs_UserID").ToString().ToUpper().Replace("'", "''") & "' OR IsShared<>0)"
    End Function

    ''' <summary>
    ''' Searches on LastSortedField with a LIKE '%text%' pattern, combined with the owner clause by
    ''' AND, and then applies the same pattern as a DataView filter on the fetched rows.
    ''' fp_PopulateAutoCompGrid builds its query without the search text, so paging or refreshing
    ''' after a search shows unfiltered rows.
    ''' </summary>
    Protected Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' Purpose: Find the business records based on user selected field and search text. 

        Dim lsSearchSQL As String = ""
        Dim lsFilterSQL As String = ""
        Dim lsOwnerSQL As String = fp_OwnerWhere()
        Dim dv As DataView

        If String.IsNullOrEmpty(ViewState("LastSortedField")) Then
            ViewState("LastSortedField") = "ACompID"
        End If

        If txtFind.Text.Trim() = "" Then
            lsSearchSQL = "SELECT * FROM AutoComplete" & lsOwnerSQL & ";"
            lsFilterSQL = ""
        Else
            ' For example, with ACompText sorted and the text "ab", a non-SUPERVISOR user gets
            ' "... WHERE (EmployeeID=... OR IsShared<>0) AND ACompText LIKE '%ab%';". The database
            ' query uses the untrimmed text, while the view filter below uses the trimmed text.
            lsSearchSQL = "SELECT * FROM AutoComplete " & IIf(lsOwnerSQL = "", " WHERE ", lsOwnerSQL & " AND ") & ViewState("LastSortedField") & " LIKE " & "'%" & txtFind.Text.Replace("'", "''") & "%';"
            lsFilterSQL = ViewState("LastSortedField") & " LIKE " & "'%" & txtFind.Text.Trim().Replace("'", "''") & "%'"
        End If

        If gridAutoComp.Items.Count = 1 Then
            gridAutoComp.CurrentPageIndex = 0
        End If

        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSearchSQL, gridAutoComp.CurrentPageIndex, CShort(ddRows.SelectedValue), fs_MaxRecords, True)

        dv = New DataView(dt)

        dv.RowFilter = lsFilterSQL
        gridAutoComp.DataSource = dv
        gridAutoComp.DataBind()

        If Not String.IsNullOrEmpty(pnlBottom.Attributes("pnlInitialTop")) Then
            pnlBottom.Style("top") = pnlBottom.Attributes("pnlInitialTop")
        End If

        If Not String.IsNullOrEmpty(gridAutoComp.Attributes("grdInitialTop")) Then
            gridAutoComp.Style("top") = gridAutoComp.Attributes("grdInitialTop")
        End If

        ' After a search on IsShared, the field is reset to ACompID, so the next search and the
        ' next sort comparison use the ID column.
        If ViewState("LastSortedField") = "IsShared" Then ViewState("LastSortedField") = "ACompID"

    End Sub

    ''' <summary>
    ''' Header tooltips are set on every item creation, including when the grid is rebuilt from view
    ''' state on postback, so they do not depend on a fresh DataBind.
    ''' </summary>
    Private Sub gridAutoComp_ItemCreated(sender As System.Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridAutoComp.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = "AutoComplete ID"
            e.Item.Cells(3).ToolTip = "Auto Complete Text"
            e.Item.Cells(4).ToolTip = "Is Shared"
        End If
    End Sub

End Class
