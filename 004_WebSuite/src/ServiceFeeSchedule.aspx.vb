' Maintains service fee schedules: a FeeSchedule header (FSID, name, status) and its
' FeeScheduleDetail rows, each pairing an employee or employee group and an activity or activity
' group with rates, multipliers, minimum hours, memo, classification and priority. Page_Load
' checks the session and rights, wires client script, and fills the schedule dropdown and grid.
' HideControls swaps between the grid view and the add/edit panel, and the Save, Update and Delete
' handlers end in fp_UpdateGrid to rebind. Shared state lives in Session keys that Page_PreRender
' mirrors into ViewState for restore after session expiry. fp_CheckSecurity must run before any
' code reads the rights keys it writes.
Option Explicit On
Partial Public Class ServiceFeeSchedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Page_Load replaces this connection with the one held in Session("cnGlobal") before any
    ''' handler runs, so every query in the page goes through the session connection.
    ''' </summary>
    Private con As New OleDb.OleDbConnection

    'Declare variables for security rights
    Private b_AllowRead, b_AllowUpdate, b_AllowDeleteSFS As Boolean
    ''' <summary>
    ''' These are filled by fp_CheckSecurity. Each starts True and is cleared only when
    ''' Session("gb_SecurityOn") is True and the matching digit of the rights string is 0. They live
    ''' only for the current request; later requests read the Session and ViewState copies that
    ''' fp_CheckSecurity writes.
    ''' </summary>
    Private b_AllowDeleteSFS_Row, b_AllowAddNew As Boolean
    Private b_AllowPrint As Boolean
    Private b_AllowAssign As Boolean

    Protected UserResponse As String

    ''' <summary>
    ''' UpdateSFSTable sets this to a provider-specific date literal. UpdateSFSDetail appends it
    ''' verbatim to its UPDATE, so it depends on UpdateSFSTable having run earlier in the same
    ''' request, which is the order fp_UpdateRecord uses.
    ''' </summary>
    Private strLastUpdated As String = "" ' To Store Current server DateTime

    'The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' On a first load it sets rights, client handlers, the schedule dropdown, the grid and the
    ''' lookup lists. On a postback it restores session keys when needed, handles the attachment
    ''' prompt result, re-enables controls after an empty-data state, and reacts to a newly added
    ''' schedule or a report-list double-click. Every path that reaches the end clears FindMode.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        gp_HandleSessionTimeout(ViewState)



        ' The session is treated as valid only while Session("ID") matches the current session ID.
        ' Otherwise the timeout message is written and Response.End stops the request, so nothing
        ' below runs on a stale session.
        If Session.Item("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' From here on, every helper that queries through the con field uses the session-held
        ' connection.
        con = Session.Item("cnGlobal")

        ' This must run before FindMode is cleared at the end of Page_Load. A sort sets FindMode
        ' True after Page_Load, Page_PreRender saves it, and on the next request CheckFindMode
        ' keeps that sort's SortField for a Find. One request later, SortField falls back to
        ' EmployeeID.
        CheckFindMode()


        ' Insert code to add the client variable
        gp_AddGlobalClientVar(Page)

        ' The client attributes below are added only on the first load. They rely on ViewState to
        ' survive postbacks, and a rebuilt page only gets them again on a fresh GET.
        If Page.IsPostBack = False Then

            'Security rights
            fp_CheckSecurity(Session.Item("gs_UserID"))
            ' Assign rights are looked up separately from fp_CheckSecurity. Page_PreRender later
            ' enables the Assign buttons from ViewState("SFS_Assign").
            fp_GetSecurityForAssignModule(SecurityModule.SecurityModuleType.sft_imv_SFS, "SFS", ViewState.Item("SFS_Assign"))

            fp_AssignCustomLabels() 'assign custom labels to the headers in the grid

            'Build JS functions for AJAX and client validation
            fp_BuildAJAXDataTables()

            ' The server keeps the same exclusivity: when a row is saved or updated, an employee
            ' or a group is stored and the other column is set to NULL, and likewise for activity
            ' and activity group. These client hooks only disable the opposite inputs in the
            ' browser.
            cboNewEmpGID.Attributes.Add("OnChange", "JavaScript:Disable(2,'txtEmp','txtNewBillRate','txtNewCostRate')") 'Disabling the corresponding cntrls
            txtActivity.Attributes.Add("OnChange", "JavaScript:Disable(1,'cboNewActivityGID')") 'Disabling the corresponding cntrls
            txtActivity.Attributes.Add("Onfocus", "JavaScript:Change(this,'cboNewActivityGID')") 'Disabling the corresponding cntrls
            cboNewActivityGID.Attributes.Add("OnChange", "JavaScript:Disable(1,'txtActivity')") 'Disabling the corresponding cntrls
            ' Returning false from the button's onclick opens AddNewSFS.aspx in a popup without
            ' posting back. The link gets the same script only when fp_CheckSecurity has left the
            ' button enabled, so this check has to follow the security call.
            cmdAddNewSFS.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();return false;")
            If cmdAddNewSFS.Enabled = True Then
                lnkAddNewSFS.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();")
            End If

            ' The delete confirmation is attached only when fp_CheckSecurity stored True in
            ' ViewState("SFS_AllowDelete"). Without the right, the buttons post back with no
            ' prompt but stay disabled.
            If ViewState.Item("SFS_AllowDelete") = True Then
                cmdDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
                lnkDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
            End If

            ' Autocomplete for the employee box: every keystroke calls GetItemsFS with the kind
            ' 'Emp', and leaving the box hides the shared lstMatch list. Browser autocomplete is
            ' switched off so it does not overlay that list.
            txtEmp.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Emp',event)")
            txtEmp.Attributes.Add("autocomplete", "off")
            txtEmp.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtEmp')")

            txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Act',event)")
            txtActivity.Attributes.Add("autocomplete", "off")
            txtActivity.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtActivity')")


            ' Setting Hidden1 to 1 marks that the list picker was used. txtEmp's onfocus handler
            ' then posts back when focus returns, so txtEmp_TextChanged can fill in the rates for
            ' the chosen employee.
            imgListEmp.Attributes.Add("onclick", "javascript:SetList('txtEmp');document.getElementById('Hidden1').value=1;")
            ' The SkipEmployeeControl flag written by fp_CheckSecurity is passed into the client
            ' call, which is why this wiring follows the security check.
            ImgListActivity.Attributes.Add("onclick", "javascript:SetList('txtActivity','" & Session.Item("giSFS_SkipEmployeeControl") & "')")

            imgListEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            ImgListActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            'Event handlers for text boxes
            '----------------------------------------------
            txtEmp.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtEmp','');")
            txtNewBillRate.Attributes.Add("onfocus", "javascript:Focused(this)")
            ' Rate boxes pass gs_DecimalPlacesForRates and minimum hours passes
            ' gs_DecimalPlacesForUnits. The multiplier boxes pass a type tag ('BRMULT', 'PRMULT')
            ' or nothing instead of a precision.
            txtNewBillRate.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewBillRate','','" & gs_DecimalPlacesForRates & "')")  'validating for decimal and restricting to 2 decimals
            txtNewBRMult.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewBRMult.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewBRMult','BRMULT')")  'validating for decimal and restricting to 2 decimals
            txtNewCostRate.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewCostRate.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewCostRate','','" & gs_DecimalPlacesForRates & "')")  'validating for decimal and restricting to 2 decimals

            txtNewCostRateMult.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewCostRateMult.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewCostRateMult','PRMULT')")  'validating for decimal and restricting to 2 decimals
            txtNewOTMul.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewOTMul.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewOTMul')")  'validating for decimal and restricting to 2 decimals
            txtNewMinHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewMinHrs.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewMinHrs','','" & gs_DecimalPlacesForUnits & "')")  'validating for decimal and restricting to 2 decimals

            'Writable combo code
            '------------------------------------------------
            'binding the select index event at the runtime at server side
            cmboClassification.Attributes.Add("onchange", "javascript:setWritableComboAttributes('cmboClassification','txtAddComboItem','lnkShowCombo');")
            'binding the onclick event at the runtime at server side
            lnkShowCombo.Attributes.Add("onclick", "javascript:BindToWritableCombo('cmboClassification','txtAddComboItem','lnkShowCombo');return false;")
            ' The text box holds the classification that is actually saved. Save and update read
            ' txtAddComboItem, not the dropdown, so the key filter limits what can be stored.
            txtAddComboItem.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")


            'Help path
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/fee_schedule_list.htm','false')")
            ' This is the help topic for the list view. HideControls swaps both help hooks to the
            ' detail topic when the edit panel is shown and back again when the grid returns.
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/fee_schedule_list.htm','false');return false;")

            ' A False result means no schedule rows exist. ff_FillFeeScheduleCombo has already
            ' switched the page to its no-records state, so setup stops here and the FindMode
            ' reset at the end of Page_Load is skipped too.
            If ff_FillFeeScheduleCombo() Then
                'now initialize session variables for later retievals
                Session.Item("OrgDesc") = TxtSFSName.Text.Trim
                ' This snapshot of name and status is the baseline that CheckNameStatusChange
                ' compares against. Session("FSID") holds the dropdown item text, not its value.
                Session.Item("OrgStatus") = SFSStatus.SelectedItem.Text.Trim
                Session.Item("FSID") = FSID.SelectedItem.Text.Trim
                fp_CheckifSFSAssigned()
                fp_AddNewMode()
                ' The page always starts in the grid view with the add/edit panel hidden.
                HideControls("Hide Edit Panel")
                ' A double-click posts back with LstReports as the event target and the list's
                ' value as the argument. The postback branch below passes both to fp_PrintReport.
                LstReports.Attributes.Add("ondblclick", "__doPostBack('LstReports',this.value);")
                fp_PopulateCmbClassification()
                fp_PopulateCmboPriority()


                If Request.QueryString("FSID") IsNot Nothing Then

                    ' A FSID in the query string preselects that schedule only when it is
                    ' non-empty and present in the dropdown. An unknown ID is ignored and the
                    ' first schedule stays selected. The selection handler is then called directly
                    ' so the grid and fields match.
                    If Request.QueryString("FSID") <> "" AndAlso FSID.Items.FindByValue(Request.QueryString("FSID")) IsNot Nothing Then

                        FSID.SelectedValue = Request.QueryString("FSID")
                        FSID_SelectedIndexChanged(Nothing, Nothing)

                    End If
                End If

                'remove session variable to show the Grid
                Session.Item("FSEmp_Table") = Nothing
            Else
                Exit Sub
            End If

        Else
            'when session expired
            If Session("SessionExpired") = "True" Then
                'Security rights
                fp_CheckSecurity(Session.Item("gs_UserID"))
                ' After a session expiry, rights and autocomplete tables are rebuilt, and the
                ' page-state keys are copied back from the ViewState values Page_PreRender saved
                ' on the previous response.
                fp_GetSecurityForAssignModule(SecurityModule.SecurityModuleType.sft_imv_SFS, "SFS", ViewState.Item("SFS_Assign"))

                'Build JS functions for AJAX and client validation
                fp_BuildAJAXDataTables()

                'restore session vars
                Session.Item("NoRecords") = Me.ViewState("NoRecords")
                ' This list must stay in step with the one in Page_PreRender. A key added to only
                ' one side is lost after the next session expiry.
                Session.Item("ShowNewInfo") = Me.ViewState("ShowNewInfo")
                Session.Item("FindMode") = Me.ViewState("FindMode")
                Session.Item("AlternateCheck") = Me.ViewState("AlternateCheck")
                Session.Item("OrgDesc") = Me.ViewState("OrgDesc")
                Session.Item("OrgStatus") = Me.ViewState("OrgStatus")
                Session.Item("FSID") = Me.ViewState("FSID")
                Session.Item("RecallIndex") = Me.ViewState("RecallIndex")
                Session.Item("BRvalue") = Me.ViewState("BRvalue")
                Session.Item("CRvalue") = Me.ViewState("CRvalue")
                Session.Item("SFS_LastSortOrder") = Me.ViewState("SFS_LastSortOrder")
                Session.Item("SFS_OrderBySFS") = Me.ViewState("SFS_OrderBySFS")
                Session.Item("SortField") = Me.ViewState("SortField")
                Session.Item("CurrentFSID") = Me.ViewState("CurrentFSID")
                Session.Item("UpdateSFSDetail") = Me.ViewState("UpdateSFSDetail")
            End If

            ' JSPromptReturnFlag_f carries the answer to the linked-files prompt raised by
            ' fp_DeleteSFS. "1" removes the attachments of the schedule id kept in
            ' ViewState("sfsid") and ends the load early, leaving the rest of the postback work
            ' undone.
            If Request.Form("JSPromptReturnFlag_f") <> Nothing Then
                If Request.Form("JSPromptReturnFlag_f") = "1" Then
                    gp_DeleteAttachedFiles(Me.ViewState("sfsid"), "Service Fee Schedule", FileAttachmentEntryType.ServiceFeeSchedule)
                    Session.Item("FindMode") = False

                    Exit Sub
                End If
            End If

            ' When records exist again (NoRecords False) and AlternateCheck is set, the controls
            ' that fp_NoRecordsFound disabled are switched back on. fp_ReverseNoRecordsFound then
            ' clears both flags.
            If (Session.Item("NoRecords") = False And _
                Session.Item("AlternateCheck") = True) Then
                fp_ReverseNoRecordsFound()
            End If

            'check the Session to show the Grid
            If Session.Item("ShowNewInfo") = True Then

                ' When ShowNewInfo is set, the dropdown is refilled with Session("NewSFSID")
                ' selected. The flag is then cleared so this runs only once.
                If ff_FillFeeScheduleCombo(Session("NewSFSID")) Then

                End If
                Session.Item("ShowNewInfo") = False
                fp_CheckifSFSAssigned()

                ' If the grid is visible (no display style, or block), the view is left alone. If
                ' the edit panel is showing, its inputs are reset to add-new mode.
                If SFSGrid.Style.Item("display") = Nothing Or SFSGrid.Style.Item("display") = "block" Then
                Else
                    fp_AddNewMode()
                End If

            End If

            'event handlers for lists
            '----------------------------------------------
            If Request.Form(postEventSourceID).Equals("LstReports") Then
                ' The posted argument is the list's value, implicitly converted to
                ' fp_PrintReport's Integer parameter.
                fp_PrintReport(Request.Form(postEventArgumentID))
            End If

        End If

        ' FindMode is cleared on every request that gets this far. A sort handler, which runs
        ' after Page_Load, sets it True again, so only a sort done in this request carries into
        ' Page_PreRender.
        Session.Item("FindMode") = False
    End Sub
    ''' <summary>
    ''' Fills the schedule dropdown, name box, status list and detail grid, and returns True when a
    ''' schedule was loaded. With pNewID empty the first schedule is selected; otherwise the
    ''' schedule with that ID is. When no rows exist and no ID was given, the page switches to its
    ''' no-records state and the result is False.
    ''' </summary>
    Private Function ff_FillFeeScheduleCombo(Optional ByVal pNewID As String = "") As Boolean
        Dim objDataTable As DataTable
        Dim l_datacolumn(1) As DataColumn
        Dim findTheseVals(0) As Object
        Dim foundrows As DataRow
        Dim FSGrid As DataTable
        Dim CurFSID As String
        Dim Scheme As String

        ff_FillFeeScheduleCombo = False

        Dim sSQLString As String = "SELECT FSID,FSName,Status FROM FeeSchedule "

        ' When "active only" is checked, the dropdown is limited to schedules whose Status is
        ' exactly 'Active'.
        If chkActiveSfs.Checked = True Then
            sSQLString = sSQLString & "Where Status='Active'"
        End If
        objDataTable = gf_GetDataTable(con, sSQLString, 0, 10, 0, True)
        ' The table is cached in Session("FSTable"), which Refresh_SFSDT reuses instead of
        ' querying again.
        Session.Item("FSTable") = objDataTable

        If pNewID = "" And objDataTable.Rows.Count = 0 Then 'next if
            'show message for no info in pay schedule
            fp_NoRecordsFound()
            ' With add rights and no schedules at all, the add-new popup opens automatically on
            ' load.
            If Session.Item("SFS_AddNew") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Open Window", "<script language=Javascript>var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();</script>")

            End If

            'the combo to remain blank
            ff_FillFeeScheduleCombo = False
        Else

            'show values into the schedule combo after checking the contions

            l_datacolumn(0) = objDataTable.Columns("FSID")
            ' Making FSID the primary key lets Rows.Find below locate the selected schedule's row.
            objDataTable.PrimaryKey = l_datacolumn
            FSID.DataValueField = "FSID"
            FSID.DataSource = objDataTable
            FSID.DataBind()
            If pNewID = "" Then
                FSID.SelectedIndex = 0
            Else
                FSID.SelectedValue = pNewID
            End If

            findTheseVals(0) = FSID.SelectedItem
            foundrows = objDataTable.Rows.Find(findTheseVals)

            TxtSFSName.Text = foundrows.Item("FSName").ToString

            CurFSID = FSID.SelectedValue

            Scheme = foundrows.Item("Status").ToString
            ' Status maps to the list by position: 'Active' selects index 0, and any other value
            ' selects index 1.
            If Scheme = "Active" Then
                SFSStatus.SelectedIndex = 0
            Else
                SFSStatus.SelectedIndex = 1
            End If

            'now fill out the Schedule Grid
            Dim lstroFieldName As String
            Dim sSQL As String
            ' The user's saved sort, for example "PriorityNumber Asc", becomes "ORDER BY
            ' PriorityNumber Asc". EmployeeID is the default when no setting exists. The sort
            ' handler and a successful priority change both rewrite this setting.
            lstroFieldName = "ORDER BY " & gf_GetSettings(Session.Item("cnGlobal"), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session.Item("gs_UserID").ToUpper)

            ' Grid cells are read by fixed position elsewhere: 1 employee, 2 EGID, 3 activity, 4
            ' AGID, 5 bill rate, 6 bill markup, 7 cost rate, 8 cost multiplier, 9 overtime, 10
            ' minimum hours, 11 memo, 12 FSCounter, 14 classification and 15 priority. The grid's
            ' column layout must keep those positions.
            sSQL = "Select FScounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo,classification,PriorityNumber from FeeScheduledetail where FSID='" & ff_QuoteSqlText(CurFSID) & "' " & lstroFieldName
            FSGrid = gf_GetDataTable(con, sSQL, 0, 10, 0, True)
            SFSGrid.DataSource = FSGrid
            SFSGrid.DataBind()
            ' The full row count is stored so ff_UpdatePriorityNumber can tell when the grid shows
            ' fewer rows than the schedule has, for example after a Find.
            ViewState.Item("gridItemCount") = FSGrid.Rows.Count

            ff_FillFeeScheduleCombo = True
        End If

    End Function

    ''' <summary>
    ''' Reloads the schedule dropdown and selects the first schedule, filling the name and status.
    ''' It uses the Session("FSTable") cache when present and queries all schedules otherwise. The
    ''' detail grid is not rebound here.
    ''' </summary>
    Public Sub Refresh_SFSDT()
        Dim objDataTable As DataTable
        Dim l_datacolumn(1) As DataColumn
        Dim findTheseVals(0) As Object
        Dim foundrows As DataRow
        Dim CurFSID As String
        Dim Scheme As String

        Dim sSQL As String = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
        If Session.Item("FSTable") Is Nothing = False Then
            objDataTable = Session.Item("FSTable")
        Else
            objDataTable = gf_GetDataTable(con, sSQL, 0, 10, 0, True)
            Session.Item("FSTable") = objDataTable

        End If
        If objDataTable.Rows.Count = 0 Then
            'show message for no info in pay schedule
            fp_NoRecordsFound()

            If Session.Item("SFS_AddNew") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Open Window", "<script language=Javascript>var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();</script>")

            End If
        Else
            'show values into the schedule combo
            l_datacolumn(0) = objDataTable.Columns("FSID")
            objDataTable.PrimaryKey = l_datacolumn
            FSID.DataValueField = "FSID"
            FSID.DataSource = objDataTable
            FSID.DataBind()
            FSID.SelectedIndex = 0
            findTheseVals(0) = FSID.SelectedItem
            foundrows = objDataTable.Rows.Find(findTheseVals)
            TxtSFSName.Text = foundrows.Item("FSName").ToString
            CurFSID = FSID.SelectedValue
            Scheme = foundrows.Item("Status").ToString
            If Scheme = "Active" Then
                SFSStatus.SelectedIndex = 0
            Else
                SFSStatus.SelectedIndex = 1
            End If


        End If

    End Sub
    ''' <summary>
    ''' Runs when the user picks another schedule and is also called directly from Page_Load. Name
    ''' and status are read with two scalar queries, then the grid is rebound with the saved sort.
    ''' After that, Assignvals takes a new baseline, the deleted flag is cleared, and the edit
    ''' inputs and group lists are reset.
    ''' </summary>
    Private Sub FSID_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FSID.SelectedIndexChanged
        Dim objDataTable As DataTable = Nothing
        Dim l_datacolumn(1) As DataColumn
        Dim findTheseVals(0) As Object
        Dim foundrows As DataRow = Nothing
        Dim FSGrid As DataTable


        TxtSFSName.Text = gf_ExecuteQueryScalar("SELECT FSName FROM FeeSchedule where FSID='" & ff_QuoteSqlText(FSID.SelectedValue) & "'", Session.Item("cnGlobal"))
        Dim CurFSID As String
        CurFSID = FSID.SelectedValue
        ' SelectedValue must match one of the status list's item values. The stored Status string
        ' is assigned as-is.
        SFSStatus.SelectedValue = gf_ExecuteQueryScalar("SELECT Status from FeeSchedule where FSID='" & ff_QuoteSqlText(FSID.SelectedValue) & "'", Session.Item("cnGlobal"))

        'now fill out the Schedule Grid in there does not exist even one employee id
        Dim lstroFieldName As String
        Dim sSQL As String
        lstroFieldName = "ORDER BY " & gf_GetSettings(Session.Item("cnGlobal"), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session.Item("gs_UserID").ToUpper)

        sSQL = "Select FSCounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo,classification,PriorityNumber FROM FeeScheduledetail WHERE FSID='" & ff_QuoteSqlText(CurFSID) & "'" & lstroFieldName
        FSGrid = gf_GetDataTable(con, sSQL, 0, 10, 0, True)
        SFSGrid.DataSource = FSGrid
        SFSGrid.DataBind()
        ViewState.Item("gridItemCount") = FSGrid.Rows.Count

        ' Assignvals has to follow the name and status assignments above, so the OrgDesc/OrgStatus
        ' baseline reflects the newly selected schedule.
        Assignvals()
        fp_CheckifSFSAssigned()
        ' With SFSDeleted False, CheckNameStatusChange is allowed to write name and status changes
        ' for this schedule again.
        Session.Item("SFSDeleted") = False
        fp_Reset_Add_Edit_Record_Controls()

        fp_FillEmployeeActivityDropDDS()

    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewRecord()
        HideControls("Hide Grid")
    End Sub

    Protected Sub SFSGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles SFSGrid.DeleteCommand
        ' Cell 12 holds FSCounter, the GUID key of the detail row to delete.
        fp_DeleteRecord(e.Item.Cells(12).Text.Trim)
    End Sub

    ''' <summary>
    ''' Columns 5 and 7 are the bill rate and cost rate columns, both given the "Rate" decimal
    ''' format. This happens in the grid's Init, so the format is in place before any data binding.
    ''' </summary>
    Private Sub SFSGrid_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SFSGrid.Init
        'Adding the decimal formatting for Rate Columns in the Grid
        gf_ApplyDecimalFormatterToGridColumn(New Object() {SFSGrid.Columns(5), SFSGrid.Columns(7)}, New Object() {"Rate", "Rate"}, False)
    End Sub

    Protected Sub SFSGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles SFSGrid.ItemDataBound
        ' Only data rows are handled. Header, footer and pager rows have no imgDeleteButton.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The DataGrid renders an empty cell as "&nbsp;". A row with no FSCounter has nothing
            ' to delete, so its button is disabled instead of being given a confirm prompt.
            If e.Item.Cells(12).Text.Replace("&nbsp;", "").Trim <> "" Then
                DirectCast(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected record?');")
            Else
                DirectCast(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
            End If
            ' The row-delete right is checked after the counter test, so without the right the
            ' button ends up disabled whatever the row holds.
            If Not Session.Item("SFS_AllowSFSRowDelete") Then
                DirectCast(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                DirectCast(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected detail row for editing: switches to the edit panel and fills every input
    ''' from the row's cells. It sets UpdateSFSDetail True and FSCounter, so a later fp_UpdateRecord
    ''' rewrites this row. fp_MovePrevious and fp_MoveNext reuse it after changing SelectedIndex.
    ''' </summary>
    Private Sub SFSGrid_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SFSGrid.SelectedIndexChanged

        HideControls("Hide Grid")

        'Reset the Add / Edit panel
        pnlSchedule.Style.Add("display", "block")
        PanelAdEditSFSdetail.Style.Add("top", "140px")

        fp_Reset_Add_Edit_Record_Controls()

        fp_Hide_UnHideCombos(True)

        ' Save inserts a new row, so it is disabled while an existing row is being edited. Only
        ' Update applies here.
        lnkSave.Enabled = False
        cmdSave.Enabled = False
        Session.Item("UpdateSFSDetail") = True

        'first stick the value of the selected row into a module level string.
        Session.Item("FSCounter") = SFSGrid.SelectedItem.Cells(12).Text.Trim
        Dim objDataTable As DataTable
        '********** First populate the EmployeeID combo and Activity combo
        Dim CommandString As String = "Select EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor as CostRatewithOHF from Employee  ORDER By EmployeeID;"
        ' Lookup tables are cached in Session and only queried when absent. They persist until
        ' fp_ResetSessionVars clears them, and Page_Load also drops the employee table on each
        ' first load.
        If Session.Item("FSEmp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSEmp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSEmp_Table") = objDataTable
        End If


        ' now populate the individual employee items
        Dim tmpEmp As String = SFSGrid.SelectedItem.Cells(1).Text.Trim
        ' A "&nbsp;" cell means the row stores a group rather than an employee, so txtEmp stays
        ' empty.
        If tmpEmp <> "&nbsp;" Then
            txtEmp.Text = tmpEmp

        End If

        'Binding combo- Move to before
        CommandString = "Select EGID from EmployeeGroup where IsInActive <> -1;"
        If Session.Item("FSEmpGrp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSEmpGrp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSEmpGrp_Table") = objDataTable
        End If
        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = objDataTable
        cboNewEmpGID.DataBind()

        ' The blank item at index 0 means "no group". Save and update treat SelectedIndex 0 as
        ' "nothing chosen".
        cboNewEmpGID.Items.Insert(0, "")
        cboNewEmpGID.SelectedIndex = 0

        'populate for a no employee record
        Dim tmpEGID As String = SFSGrid.SelectedItem.Cells(2).Text.Trim
        If tmpEGID <> "&nbsp;" Then
            ' The list holds only groups whose IsInActive is not -1, while the row's stored EGID
            ' is handed to gf_HandleMissingComboItem together with the list.
            gf_HandleMissingComboItem(cboNewEmpGID, tmpEGID)

        End If

        '************  now populate the activity combo
        CommandString = "Select AGID from ActivityGroup where IsInActive <> -1;"
        If Session.Item("FSActivityGrp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSActivityGrp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSActivityGrp_Table") = objDataTable
        End If

        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = objDataTable
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")
        cboNewActivityGID.SelectedIndex = 0

        Dim tmpAGID As String = SFSGrid.SelectedItem.Cells(4).Text.Trim
        If tmpAGID <> "&nbsp;" Then
            gf_HandleMissingComboItem(cboNewActivityGID, tmpAGID)

        End If

        CommandString = "Select ActivityId from Activity WHERE IsInActive=0 ORDER By ActivityID;"
        If Session.Item("FSActivity_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSActivity_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSActivity_Table") = objDataTable
        End If

        Dim tmpActivityID As String = SFSGrid.SelectedItem.Cells(3).Text.Trim
        If tmpActivityID <> "&nbsp;" Then
            txtActivity.Text = tmpActivityID

        End If
        ' Rate cells pass through gf_ConvertNumToUSDecimal before being shown. The multiplier,
        ' hours and memo cells are copied as rendered.
        If SFSGrid.SelectedItem.Cells(5).Text <> "&nbsp;" Then
            txtNewBillRate.Text = gf_ConvertNumToUSDecimal(SFSGrid.SelectedItem.Cells(5).Text)
        End If
        If SFSGrid.SelectedItem.Cells(6).Text <> "&nbsp;" Then
            txtNewBRMult.Text = SFSGrid.SelectedItem.Cells(6).Text
        End If
        If SFSGrid.SelectedItem.Cells(7).Text <> "&nbsp;" Then
            txtNewCostRate.Text = gf_ConvertNumToUSDecimal(SFSGrid.SelectedItem.Cells(7).Text)
        End If
        If SFSGrid.SelectedItem.Cells(8).Text <> "&nbsp;" Then
            txtNewCostRateMult.Text = SFSGrid.SelectedItem.Cells(8).Text
        End If
        If SFSGrid.SelectedItem.Cells(9).Text <> "&nbsp;" Then
            txtNewOTMul.Text = SFSGrid.SelectedItem.Cells(9).Text
        End If
        If SFSGrid.SelectedItem.Cells(10).Text <> "&nbsp;" Then
            txtNewMinHrs.Text = SFSGrid.SelectedItem.Cells(10).Text
        End If
        If SFSGrid.SelectedItem.Cells(11).Text <> "&nbsp;" Then
            txtNewMemo.Text = SFSGrid.SelectedItem.Cells(11).Text
        End If

        ' The classification is copied to both the dropdown and txtAddComboItem, because save and
        ' update read the text box. An empty cell selects the blank first item.
        If SFSGrid.SelectedItem.Cells(14).Text <> "&nbsp;" Then
            cmboClassification.SelectedValue = SFSGrid.SelectedItem.Cells(14).Text
            txtAddComboItem.Text = SFSGrid.SelectedItem.Cells(14).Text
        Else
            cmboClassification.SelectedIndex = 0
            txtAddComboItem.Text = ""
        End If

        ' RecallIndex, BRvalue and CRvalue keep the row's employee and rates as loaded.
        ' Page_PreRender carries them into ViewState.
        Session.Item("RecallIndex") = txtEmp.Text
        Session.Item("BRvalue") = gf_ConvertNumToUSDecimal(txtNewBillRate.Text)
        Session.Item("CRvalue") = gf_ConvertNumToUSDecimal(txtNewCostRate.Text)

        If txtEmp.Text <> "" Then
            ' OrgBR and OrgCR are the employee's base bill and cost rates from the Employee table.
            ' UpdateSFSDetail multiplies them by the markups. Session keys are case-insensitive,
            ' so "orgCR" and "OrgCR" name the same item.
            Session.Item("OrgBR") = fp_GetRateforEmp(tmpEmp, "BR")
            Session.Item("orgCR") = fp_GetRateforEmp(tmpEmp, "CR")
        End If

        ' The priority list is rebuilt for the current schedule before the row's priority is
        ' selected in it.
        fp_PopulateCmboPriority()

        If SFSGrid.SelectedItem.Cells(15).Text <> "&nbsp;" Then
            ddPriorityNum.SelectedValue = SFSGrid.SelectedItem.Cells(15).Text
        Else
            ddPriorityNum.SelectedIndex = 0
        End If
        ' Priority is shown only when editing an existing row. fp_NewRecord hides it because new
        ' rows get max+1 from ff_AssignPriority.
        ddPriorityNum.Visible = True
        lblPriority.Visible = True
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateRecord()
    End Sub
    ''' <summary>
    ''' Empties the employee-group list entirely, not just its selection, and clears the employee
    ''' text.
    ''' </summary>
    Private Sub fp_ResetControls()

        cboNewEmpGID.Items.Clear()

        txtEmp.Text = ""
    End Sub


    ''' <summary>
    ''' Rebinds the grid for the selected schedule using the user's saved sort, and refreshes
    ''' gridItemCount. Save, update and delete all call it afterwards so the grid shows the stored
    ''' state.
    ''' </summary>
    Private Sub fp_UpdateGrid()
        Dim objDataTable As DataTable
        Dim CurFSID As String
        Dim lstroFieldName As String
        Dim sSQL As String

        CurFSID = FSID.SelectedValue

        lstroFieldName = "ORDER BY " & gf_GetSettings(Session.Item("cnGlobal"), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session.Item("gs_UserID").ToUpper)

        sSQL = "Select FSCounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo,Classification,PriorityNumber from FeeScheduledetail where FSID='" & ff_QuoteSqlText(CurFSID) & "'" & lstroFieldName
        objDataTable = gf_GetDataTable(con, sSQL, 0, 10, 0, True)

        SFSGrid.DataSource = objDataTable
        SFSGrid.DataBind()

        ViewState.Item("gridItemCount") = objDataTable.Rows.Count
    End Sub

    ''' <summary>
    ''' Rewrites the detail row identified by Session("FSCounter") from the edit inputs. Text values
    ''' go in as positional ? parameters, added to sqlParams in the same order their placeholders
    ''' are appended, because OleDb matches parameters by position. Numbers are inlined after
    ''' gf_ConvertNumToUSDecimal. When the priority changed, ff_UpdatePriorityNumber reorders the
    ''' rows.
    ''' </summary>
    Private Sub UpdateSFSDetail()


        Dim pItemID As String
        pItemID = Session.Item("FSCounter")

        Dim CommandString As String = "UPDATE FeeScheduledetail SET "
        Dim NewBillRate As Double
        Dim sqlParams As New List(Of Object)

        Try
            ' Example: employee "E1" with activity group "AG" yields
            ' "EmployeeId=?,EGID=NULL,AGID=?,ActivityID=NULL," with parameters E1 then AG. This
            ' way a row holds either an employee or a group, never both.
            If txtEmp.Text <> "" Then
                CommandString = CommandString & "EmployeeId=?,"
                sqlParams.Add(txtEmp.Text.Trim)
                CommandString = CommandString & "EGID=NULL,"
            End If

            If cboNewEmpGID.SelectedIndex <> 0 Then
                CommandString = CommandString & "EGID=?,"
                sqlParams.Add(cboNewEmpGID.SelectedValue.Trim)
                CommandString = CommandString & "EmployeeId=NULL,"
            End If

            If txtActivity.Text <> "" Then
                CommandString = CommandString & "ActivityID=?,"
                sqlParams.Add(txtActivity.Text.Trim)
                CommandString = CommandString & "AGID=NULL,"
            End If

            If cboNewActivityGID.SelectedIndex <> 0 Then
                CommandString = CommandString & "AGID=?,"
                sqlParams.Add(cboNewActivityGID.SelectedValue.Trim)
                CommandString = CommandString & "ActivityID=NULL,"
            End If

            ' For an employee row with no cost multiplier, a bill markup recomputes the rate from
            ' the employee's base rate: OrgBR 50 with markup 1.2 stores 60. With a cost
            ' multiplier, OrgCR 30 times 2 stores 60 instead. Group rows and plain entries store
            ' the typed bill rate, and an empty box stores NULL.
            If txtNewBillRate.Text.Trim <> "" Then
                If txtEmp.Text <> "" Then
                    If txtNewCostRateMult.Text.Trim = "" Then
                        If txtNewBRMult.Text.Trim <> "" Then
                            NewBillRate = (CDbl(Session.Item("OrgBR")) * CDbl(txtNewBRMult.Text.Trim))
                            CommandString = CommandString & "FSBillRate=" & gf_ConvertNumToUSDecimal(NewBillRate) & ","
                        Else
                            CommandString = CommandString & "FSBillRate=" & gf_ConvertNumToUSDecimal(txtNewBillRate.Text.Trim) & ","
                        End If
                    Else ' indirect costing 
                        NewBillRate = (CDbl(Session.Item("OrgCR")) * CDbl(txtNewCostRateMult.Text.Trim))
                        CommandString = CommandString & "FSBillRate=" & gf_ConvertNumToUSDecimal(NewBillRate) & ","
                    End If
                Else
                    CommandString = CommandString & "FSBillRate=" & gf_ConvertNumToUSDecimal(txtNewBillRate.Text.Trim) & ","
                End If
            Else
                CommandString = CommandString & "FSBillRate= NULL ,"
            End If
            ' The markup is kept only when no cost multiplier was entered. The two multipliers are
            ' exclusive, and the cost multiplier wins.
            If txtNewBRMult.Text.Trim <> "" And txtNewCostRateMult.Text.Trim = "" Then
                CommandString = CommandString & "FSBRMarkup=" & gf_ConvertNumToUSDecimal(txtNewBRMult.Text.Trim) & ","
            Else
                CommandString = CommandString & "FSBRMarkup= NULL ,"
            End If

            If txtNewCostRate.Text.Trim <> "" Then
                CommandString = CommandString & "FSCostRate=" & gf_ConvertNumToUSDecimal(txtNewCostRate.Text.Trim) & ","
            Else
                CommandString = CommandString & "FSCostRate= NULL ,"
            End If

            If txtNewCostRateMult.Text.Trim <> "" Then
                CommandString = CommandString & "FSDirectMulti=" & gf_ConvertNumToUSDecimal(txtNewCostRateMult.Text.Trim) & ","
            Else
                CommandString = CommandString & "FSDirectMulti= NULL ,"
            End If

            If txtNewOTMul.Text.Trim <> "" Then
                CommandString = CommandString & "FSOTMulti=" & gf_ConvertNumToUSDecimal(txtNewOTMul.Text.Trim) & ","
            Else
                CommandString = CommandString & "FSOTMulti= NULL ,"
            End If

            If txtNewMinHrs.Text.Trim <> "" Then
                CommandString = CommandString & "FSMinHours=" & gf_ConvertNumToUSDecimal(txtNewMinHrs.Text.Trim) & ","
            Else
                CommandString = CommandString & "FSMinHours= NULL ,"
            End If
            If txtNewMemo.Text.Trim <> "" Then
                CommandString = CommandString & "FSMemo=?,"
                sqlParams.Add(txtNewMemo.Text.Trim)
            Else
                CommandString = CommandString & "FSMemo= NULL ,"
            End If

            If txtAddComboItem.Text.Trim = "" Then
                CommandString += "Classification = NULL ,"
            Else
                CommandString += "Classification=?,"
                ' "Add New ..." is the placeholder item at the end of the classification list. If
                ' it is still the text, NULL is stored.
                sqlParams.Add(IIf(txtAddComboItem.Text.Trim = "Add New ...", DBNull.Value, txtAddComboItem.Text.Trim))
            End If

            ' LastUpdated is the last SET item, so it has no trailing comma. Its literal comes
            ' from strLastUpdated.
            CommandString = CommandString & "LastUpdated=" & strLastUpdated & ""

            ' The counter is matched as a braced GUID string inside quotes, e.g. '{...}'.
            CommandString += " WHERE FSCounter= '{" + ff_QuoteSqlText(pItemID) + "}';"

            Dim com As New OleDb.OleDbCommand(CommandString.ToString, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
            For Each sqlParam As Object In sqlParams
                com.Parameters.AddWithValue("?", sqlParam)
            Next
            ' The priority is reordered only when the UPDATE touched a row and the chosen priority
            ' differs from the grid cell. If the reorder succeeds, the user's sort becomes
            ' PriorityNumber ascending so the grid shows the new order.
            If com.ExecuteNonQuery() > 0 Then
                If SFSGrid.SelectedItem.Cells(15).Text.Trim <> ddPriorityNum.SelectedValue Then
                    If ff_UpdatePriorityNumber() Then
                        Dim x As String = "PriorityNumber Asc"
                        gf_WriteSettings(Session.Item("cnGlobal"), "GRIDSORTFIELD_SFS", x, True, Session.Item("gs_UserID").ToUpper)
                    End If
                End If
            End If
            'when grid is updated then apply the row formating too
            fp_UpdateGrid()
            ' Clearing UpdateSFSDetail means the next Update click will not rewrite a detail row
            ' until another row is selected.
            Session.Item("UpdateSFSDetail") = False

        Catch ex As Exception
            ' Any failure, including bad numeric input in CDbl, ends in one generic alert. In that
            ' case the grid is not rebound and UpdateSFSDetail stays True.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")

        End Try

    End Sub

    ''' <summary>
    ''' Moves the selected row to the priority chosen in ddPriorityNum and shifts the rows in
    ''' between by one. It assumes grid row i is row i of the schedule sorted by priority ascending,
    ''' and that priorities run 1..n, so dropdown index k means priority k+1. Returns True only
    ''' after the adapter update succeeds.
    ''' </summary>
    Private Function ff_UpdatePriorityNumber() As Boolean
        Dim da As OleDb.OleDbDataAdapter = Nothing
        Dim dt As New DataTable
        Dim cb As OleDb.OleDbCommandBuilder = Nothing
        Dim stFromPriorityNo, stToPriorityNo As String
        Dim temp As String
        Dim i As Integer

        ' A grid showing fewer rows than the schedule has, for example after a Find, cannot be
        ' mapped to row positions. The function then exits and returns False.
        If ViewState.Item("gridItemCount") > SFSGrid.Items.Count Then Exit Function

        ' Positions only line up when the grid is sorted by strictly ascending priority, so any
        ' other order is refused with a message.
        If ff_checkGridSortPriorityAsc() = False Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Message", "<script language=Javascript> alert('To change the Priority Number ,please sort the grid in Ascending Priority No.'); </script>")
            Exit Function
        End If

        Try

            da = New OleDb.OleDbDataAdapter("SELECT FSCounter,PriorityNumber from FeeScheduleDetail WHERE FSID=? ORDER BY PriorityNumber ASC", con)
            da.SelectCommand.Parameters.AddWithValue("?", FSID.SelectedValue)
            da.Fill(dt)

            cb = New OleDb.OleDbCommandBuilder(da)

            ' The grid's SelectedIndex is used as a row index into dt. A value of -1 means nothing
            ' is selected.
            stFromPriorityNo = SFSGrid.SelectedIndex

            If CDbl(stFromPriorityNo) = -1 Then Exit Function


            ' Moving down the list, from priority 2 to 4 among 1..5: the row at index 1 gets 4,
            ' and the loop over i=1..2 sets index 2 to 2 and index 3 to 3. The stored priorities
            ' become 1,4,2,3,5.
            If CDbl(SFSGrid.SelectedItem.Cells(15).Text) < CDbl(ddPriorityNum.SelectedValue) Then
                '*********** Moving the Priority one level up *************
                stToPriorityNo = SFSGrid.SelectedItem.Cells(15).Text.Trim

                dt.Rows(stFromPriorityNo)(1) = ddPriorityNum.SelectedValue
                For i = stFromPriorityNo To ddPriorityNum.SelectedIndex - 1
                    temp = dt.Rows(i + 1)(1)
                    dt.Rows(i + 1)(1) = stToPriorityNo
                    stToPriorityNo = temp
                Next
            Else
                '*********** Moving the Priority one level down *************
                stToPriorityNo = SFSGrid.SelectedItem.Cells(15).Text.Trim

                ' Moving up the list, from priority 4 to 2: the row at index 3 gets 2, and the
                ' loop from i=2 down to 1 sets index 2 to 4 and index 1 to 3. The stored
                ' priorities become 1,3,4,2,5.
                dt.Rows(stFromPriorityNo)(1) = ddPriorityNum.SelectedValue
                For i = stFromPriorityNo - 1 To ddPriorityNum.SelectedIndex Step -1
                    temp = dt.Rows(i)(1)
                    dt.Rows(i)(1) = stToPriorityNo
                    stToPriorityNo = temp
                Next
            End If
            ' The command builder created above supplies the UPDATE the adapter uses here. Only
            ' the PriorityNumber values changed in dt are written.
            da.Update(dt)
            ff_UpdatePriorityNumber = True
        Catch ex As Exception
            ff_UpdatePriorityNumber = False
        Finally
            da = Nothing
            dt = Nothing
            cb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the priority cells in the grid increase strictly from top to bottom. Each
    ''' cell is compared with the previous value, starting below -1. Example: 1,2,3 gives True,
    ''' while 1,2,2 or 2,1 gives False.
    ''' </summary>
    Private Function ff_checkGridSortPriorityAsc() As Boolean
        Dim intLastValue As Integer = -1
        Dim i As Integer
        For i = 0 To SFSGrid.Items.Count - 1
            If SFSGrid.Items(i).Cells(15).Text > intLastValue Then
                intLastValue = SFSGrid.Items(i).Cells(15).Text
            Else
                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Doubles every apostrophe so the value can sit inside a quoted SQL literal: "O'Hara" becomes
    ''' "O''Hara". Nothing becomes "".
    ''' </summary>
    Private Function ff_QuoteSqlText(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Accepts a field only if some grid column declares it as its SortExpression, compared
    ''' case-insensitively. The sort and Find handlers use this before putting a field name into
    ''' SQL, and Nothing returns False.
    ''' </summary>
    Private Function ff_IsGridSortField(ByVal field As String) As Boolean
        If field Is Nothing Then Return False
        For Each col As DataGridColumn In SFSGrid.Columns
            If col.SortExpression <> "" AndAlso String.Equals(col.SortExpression, field, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Toggles or sets the grid sort from the header clicked. Clicking the current field flips
    ''' ASC/DESC, and a new field starts ascending. The grid is rebound and the new order saved as
    ''' the user's setting. Unknown sort expressions are ignored.
    ''' </summary>
    Private Sub GridSFS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles SFSGrid.SortCommand
        Dim objDataTable As DataTable
        Dim objConnection As OleDb.OleDbConnection
        Dim strNextSortOrder As String
        Dim strPayID As String
        Dim lstroFieldName As String

        If Not ff_IsGridSortField(e.SortExpression) Then Exit Sub

        'gets the current sort settings
        lstroFieldName = gf_GetSettings(Session.Item("cnGlobal"), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session.Item("gs_UserID").ToUpper)

        ' The stored setting ends in its direction, for example "ActivityID DESC". Anything whose
        ' last four characters are not "DESC", such as "PriorityNumber Asc", counts as ascending.
        If Right(lstroFieldName, 4) = "DESC" Then
            Session.Item("SFS_LastSortOrder") = "DESC"
        Else
            Session.Item("SFS_LastSortOrder") = "ASC"
        End If

        ' Removing the last four characters' text recovers the field name: "PriorityNumber Asc"
        ' becomes "PriorityNumber".
        Session.Item("SFS_LastSortField") = Replace(lstroFieldName, Right(lstroFieldName, 4), "").Trim 'ex. ActivityID

        'the toggle the next sort order
        If Session.Item("SFS_LastSortField") = e.SortExpression.ToString Then
            If Session.Item("SFS_LastSortOrder") = "ASC" Then
                strNextSortOrder = e.SortExpression.ToString & " DESC"
            Else
                strNextSortOrder = e.SortExpression.ToString & " ASC"
            End If

        Else  'new field to sort
            strNextSortOrder = e.SortExpression.ToString & " ASC"
        End If

        strPayID = FSID.SelectedValue 'ex. 0001
        Session.Item("SFS_OrderBySFS") = "ORDER BY " & strNextSortOrder 'ex ORDER BY firstname DESC
        ' The query is kept in Session("SFS_sSQL") as well as used for the rebind.
        Session.Item("SFS_sSQL") = "SELECT * FROM FeeScheduleDetail where FSID='" & ff_QuoteSqlText(strPayID) & "' " & Session.Item("SFS_OrderBySFS") & ";"

        objConnection = Session.Item("cnGlobal")
        ' This path binds through BindGrid with the grid's current page index and
        ' Session("MaximumRecords_AC"), instead of fp_UpdateGrid.
        objDataTable = gf_GetDataTable(objConnection, Session.Item("SFS_sSQL"), SFSGrid.CurrentPageIndex, Session.Item("MaximumRecords_AC"), 0, False)
        BindGrid(SFSGrid, objDataTable)

        ' Saving the new order makes fp_UpdateGrid, the selection handler and later visits use it.
        gf_WriteSettings(Session.Item("cnGlobal"), "GRIDSORTFIELD_SFS", strNextSortOrder, True, Session.Item("gs_UserID").ToUpper)

        ' cmdFind_Click searches on this column as long as ff_IsGridSortField accepts it.
        Session.Item("SortField") = e.SortExpression 'save the expression in case it will be needed for subsequent searches

        'make sure find caption text is set to find ONLY when a new field has been selected for searching
        fp_ChangeFindCaption(e.SortExpression.ToString)

    End Sub

    ''' <summary>
    ''' Deletes the whole selected schedule, then returns to the grid view.
    ''' </summary>
    Private Sub lnkDeleteSFS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDeleteSFS.Click
        fp_DeleteSFS()
        HideControls("Hide Edit Panel")
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        ' The counter comes from the row last opened by SFSGrid_SelectedIndexChanged.
        fp_DeleteRecord(Session.Item("FSCounter"))
    End Sub
    ''' <summary>
    ''' Reloads the schedule list after a schedule was deleted and selects a neighbour. The same
    ''' index is kept unless the old selection was the last item, in which case the one before it is
    ''' used. Example: with three schedules, deleting the last (index 2) selects index 1, while
    ''' deleting index 0 selects the schedule that moves into index 0.
    ''' </summary>
    Private Sub UpdatePage()
        Dim intIndex As String
        Dim objDataTable As DataTable
        Dim l_datacolumn(1) As DataColumn
        Dim findTheseVals(0) As Object
        Dim foundrows As DataRow
        Dim CurFSID As String
        Dim Scheme As String
        Dim actValue As Integer

        ' The index is computed from the list before it is rebound, while it still contains the
        ' deleted schedule.
        If FSID.SelectedIndex + 1 <> FSID.Items.Count Then
            actValue = FSID.SelectedIndex
        Else
            actValue = FSID.SelectedIndex - 1
        End If

        intIndex = Session.Item("NewSFSID")
        Dim sSQL As String = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
        objDataTable = gf_GetDataTable(con, sSQL, 0, 10, 0, True)
        Session.Item("FSTable") = objDataTable
        If objDataTable.Rows.Count = 0 Then
            'show message for no info in pay schedule
            fp_NoRecordsFound()
        Else
            'show values into the schedule combo
            l_datacolumn(0) = objDataTable.Columns("FSID")
            objDataTable.PrimaryKey = l_datacolumn
            FSID.DataValueField = "FSID"
            FSID.DataSource = objDataTable
            FSID.DataBind()
            FSID.SelectedIndex = actValue
            findTheseVals(0) = FSID.SelectedItem
            foundrows = objDataTable.Rows.Find(findTheseVals)
            TxtSFSName.Text = foundrows.Item("FSName").ToString
            CurFSID = FSID.SelectedValue
            Scheme = foundrows.Item("Status").ToString
            If Scheme = "Active" Then
                SFSStatus.SelectedIndex = 0
            Else
                SFSStatus.SelectedIndex = 1
            End If
            fp_UpdateGrid()
            fp_CheckifSFSAssigned()

        End If

    End Sub

    ''' <summary>
    ''' Clears every add/edit input. SelectedIndex -1 removes the selection from both group lists.
    ''' </summary>
    Private Sub fp_Reset_Add_Edit_Record_Controls()
        cboNewEmpGID.SelectedIndex = -1
        cboNewActivityGID.SelectedIndex = -1
        txtEmp.Text = ""
        txtActivity.Text = ""
        txtNewBillRate.Text = ""
        txtNewBRMult.Text = ""
        txtNewCostRate.Text = ""
        txtNewCostRateMult.Text = ""
        txtNewOTMul.Text = ""
        txtNewMinHrs.Text = ""
        txtNewMemo.Text = ""
        txtAddComboItem.Text = ""
    End Sub
    ''' <summary>
    ''' Only True does anything. It shows the employee and activity inputs and enables Cancel, then
    ''' enables Delete from the row-delete right and Update and Save from the update right. False
    ''' leaves the controls as they are.
    ''' </summary>
    Private Sub fp_Hide_UnHideCombos(ByVal value As Boolean)
        If value = True Then
            cboNewEmpGID.Visible = True
            cboNewActivityGID.Visible = True
            lnkCancel.Enabled = True
            cmdCancel.Enabled = True

            txtEmp.Visible = True
            txtActivity.Visible = True

            If Session.Item("SFS_AllowSFSRowDelete") = True Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If

            If Session.Item("SFS_AllowSFSRowDelete") = True Then
                cmdDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
            End If

            If Session.Item("SFS_AllowUpdate") = True Then
                lnkUpdate.Enabled = True
            Else
                lnkUpdate.Enabled = False
            End If
            If Session.Item("SFS_AllowUpdate") = True Then
                lnkSave.Enabled = True
            Else
                lnkSave.Enabled = False
            End If
            If Session.Item("SFS_AllowUpdate") = True Then
                cmdUpdate.Enabled = True
            Else
                cmdUpdate.Enabled = False
            End If
            If Session.Item("SFS_AllowUpdate") = True Then
                cmdSave.Enabled = True
            Else
                cmdSave.Enabled = False
            End If
        End If

    End Sub
    ''' <summary>
    ''' Takes the name/status baseline for CheckNameStatusChange and enables New only with the
    ''' update right.
    ''' </summary>
    Private Sub Assignvals()
        ' initialize the pageload session variables for later retrieval 
        Session.Item("OrgDesc") = TxtSFSName.Text.Trim
        Session.Item("OrgStatus") = SFSStatus.SelectedItem.Text.Trim
        Session.Item("FSID") = FSID.SelectedItem.Text.Trim

        If Session.Item("SFS_AllowUpdate") = True Then
            lnkNew.Enabled = True
        Else
            lnkNew.Enabled = False
        End If

        If Session.Item("SFS_AllowUpdate") = True Then
            cmdNew.Enabled = True
        Else
            cmdNew.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Writes schedule header changes to FeeSchedule and stamps LastUpdated in UTC. With UpdateAll
    ''' and an empty FieldName, name and status are both written for the dropdown's selected value.
    ''' Otherwise only "Desc" or "Status" is written for the ID in Session("FSID"). Without the
    ''' update right it returns before doing anything, leaving strLastUpdated untouched.
    ''' </summary>
    Private Sub UpdateSFSTable(ByVal FieldName As String, Optional ByVal UpdateAll As Boolean = False)
        If Session.Item("SFS_AllowUpdate") = False Then
            Exit Sub
        End If
        Dim pItemID As String
        Dim CommandString As String
        Dim sqlParams As New List(Of Object)
        '---------------------------------------------
        Select Case UCase(Session.Item("gs_DataProvider"))
            Case "SQL"
                ' SQL providers get a quoted date string, and other providers get a #...# date
                ' literal. This string is also reused by UpdateSFSDetail.
                strLastUpdated = "'" & MakeUSDATE(Date.UtcNow, True) & "'"
            Case Else
                strLastUpdated = " #" & MakeUSDATE(Date.UtcNow, True) & "# "
        End Select
        pItemID = Session.Item("FSID")
        CommandString = "UPDATE FeeSchedule SET "
        Try
            If (UpdateAll And FieldName = "") Then

                CommandString = CommandString & "FSName=?,"
                sqlParams.Add(TxtSFSName.Text.Trim)
                CommandString = CommandString & "Status=?,"
                sqlParams.Add(SFSStatus.SelectedItem.Text.Trim)
                CommandString = CommandString & "LastUpdated=" & strLastUpdated & ""
                CommandString = CommandString & " WHERE FSID=  '" & ff_QuoteSqlText(FSID.SelectedValue) & " '; "
            Else
                If FieldName = "Desc" Then
                    CommandString = CommandString & "FSName=? "
                    sqlParams.Add(TxtSFSName.Text.Trim)
                ElseIf FieldName = "Status" Then
                    CommandString = CommandString & "Status=? "
                    sqlParams.Add(SFSStatus.SelectedItem.Text.Trim)
                End If

                CommandString = CommandString & ",LastUpdated=" & strLastUpdated & ""
                CommandString = CommandString & " WHERE FSID=  '" & ff_QuoteSqlText(pItemID) & " ';"
            End If
            Dim com As New OleDb.OleDbCommand(CommandString.ToString, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
            For Each sqlParam As Object In sqlParams
                com.Parameters.AddWithValue("?", sqlParam)
            Next

            com.ExecuteNonQuery()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the schedule list and keeps the selection at the same index, refreshing the name and
    ''' status. The grid is not rebound.
    ''' </summary>
    Private Sub UpdateSFSinfo()
        Dim intIndex As Integer
        Dim objDataTable As DataTable
        Dim l_datacolumn(1) As DataColumn
        Dim findTheseVals(0) As Object
        Dim foundrows As DataRow
        Dim CurFSID As String
        Dim Scheme As String


        intIndex = FSID.SelectedIndex
        Dim sSQL As String = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
        objDataTable = gf_GetDataTable(con, sSQL, 0, 10, 0, True)
        Session.Item("FSTable") = objDataTable
        'show values into the schedule combo
        l_datacolumn(0) = objDataTable.Columns("FSID")
        objDataTable.PrimaryKey = l_datacolumn
        FSID.DataValueField = "FSID"
        FSID.DataSource = objDataTable
        FSID.DataBind()
        FSID.SelectedIndex = intIndex
        findTheseVals(0) = FSID.SelectedItem
        foundrows = objDataTable.Rows.Find(findTheseVals)
        TxtSFSName.Text = foundrows.Item("FSName").ToString
        CurFSID = FSID.SelectedValue
        Scheme = foundrows.Item("Status").ToString
        If Scheme = "Active" Then
            SFSStatus.SelectedIndex = 0
        Else
            SFSStatus.SelectedIndex = 1
        End If

    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Service Fee Schedule Report", Session, Page, True, False)
    End Sub
    ''' <summary>
    ''' The report list works in two steps. The first call only shows it, and the next call opens
    ''' the report chosen by the list's SelectedIndex and hides it again. Index 0 is the plain
    ''' report and any other index is the version with cost.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As Integer = -1)

        If ls_report = -1 Then ls_report = LstReports.SelectedIndex

        If LstReports.Visible = True Then

            If LstReports.SelectedIndex = 0 Then
                gp_OpenReport("Service Fee Schedule Report", Session, Page, True, False)
            Else
                gp_OpenReport("Service Fee Schedule with cost", Session, Page, True, False)
            End If
        End If

        LstReports.Visible = Not LstReports.Visible

    End Sub
    ''' <summary>
    ''' While the edit panel is showing, the link reads "Return" and only goes back to the grid.
    ''' From the grid view it clears this page's session keys and runs LogoutNavigator in the
    ''' browser.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If SFSGrid.Visible Then
            If SFSGrid.Style.Item("display") <> Nothing Then
                If SFSGrid.Style.Item("display").ToLower = "none" Then
                    HideControls("Hide Edit Panel")
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    Exit Sub
                End If
            End If
        End If

        'clear all session variables being used from this module
        fp_ResetSessionVars()

        Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Cancel()
    End Sub
    ''' <summary>
    ''' Behaves like lnkClose_Click: from the edit panel it returns to the grid, and otherwise it
    ''' clears the page's session keys and runs LogoutNavigator.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        If SFSGrid.Visible Then
            If SFSGrid.Style.Item("display") <> Nothing Then
                If SFSGrid.Style.Item("display").ToLower = "none" Then
                    HideControls("Hide Edit Panel")
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    Exit Sub
                End If
            End If
        End If

        'clear all session variables being used from this module
        fp_ResetSessionVars()

        Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")
    End Sub
    ''' <summary>
    ''' Puts the page into the empty-data state: schedule inputs, new, delete, print and find are
    ''' disabled, the list is cleared and the grid hidden, and a warning is shown. NoRecords is set
    ''' True so Page_Load can tell when to reverse it.
    ''' </summary>
    Private Sub fp_NoRecordsFound()
        'disable these controls because there are no records for schedules in the data file
        lnkNew.Enabled = False
        cmdNew.Enabled = False
        lnkDeleteSFS.Enabled = False
        cmdDeleteSFS.Enabled = False

        FSID.Enabled = False
        TxtSFSName.Enabled = False
        SFSStatus.Enabled = False

        lblScheduleID.Enabled = False
        lblScheduleDesc.Enabled = False
        lblScheduleStatus.Enabled = False

        'disable the print button
        lnkPrint.Enabled = False
        cmdPrint.Enabled = False
        FSID.Items.Clear()
        TxtSFSName.Text = ""
        SFSGrid.Visible = False
        lblWarning.Visible = True
        lblWarning.Text = "There are no existing Service Fee Schedule records in your datafile"
        Session.Item("NoRecords") = True
        txtFind.Enabled = False
        cmdFind.Enabled = False
    End Sub
    ''' <summary>
    ''' Undoes fp_NoRecordsFound. New and schedule delete are re-enabled only as far as the add and
    ''' delete rights allow, and NoRecords and AlternateCheck are reset.
    ''' </summary>
    Private Sub fp_ReverseNoRecordsFound()


        If Session.Item("SFS_AddNew") = True Then
            lnkNew.Enabled = True
            cmdNew.Enabled = True
        Else
            lnkNew.Enabled = False
            cmdNew.Enabled = False
        End If

        If ViewState.Item("SFS_AllowDelete") = True Then
            lnkDeleteSFS.Enabled = True
            cmdDeleteSFS.Enabled = True
        Else
            lnkDeleteSFS.Enabled = False
            cmdDeleteSFS.Enabled = False
        End If

        FSID.Enabled = True
        TxtSFSName.Enabled = True
        SFSStatus.Enabled = True

        lblScheduleID.Enabled = True
        lblScheduleDesc.Enabled = True
        lblScheduleStatus.Enabled = True

        lnkPrint.Enabled = True
        cmdPrint.Enabled = True
        lblWarning.Visible = False
        lblWarning.Text = ""
        SFSGrid.Visible = True
        Session.Item("NoRecords") = False
        Session.Item("AlternateCheck") = False
        txtFind.Enabled = True
        cmdFind.Enabled = True

    End Sub

    ''' <summary>
    ''' The Select Case has no body, so every sort expression gets the same effect. FindMode is set
    ''' for the next request, Save is disabled and New is enabled.
    ''' </summary>
    Private Sub fp_ChangeFindCaption(ByVal setText As String)
        Select Case setText
            Case "EmployeeID", "EGID", "ActivityID", "AGID", _
                "AC_CostRate", "FSBillRate", "FSBRMarkup", _
                "FSCostRate", "FSDirectMulti", "FSOTMulti", "FSMinHours"

        End Select

        'Show find caption is ready to store a new value to seek
        Session.Item("FindMode") = True
        'Disable Update button: We cannot save data without clicking Update after changing find caption
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        'Disable AddNew Button
        cmdNew.Enabled = True
        lnkNew.Enabled = True
    End Sub

    ''' <summary>
    ''' Filters the detail grid with a LIKE on the sort column remembered in SortField, or on
    ''' EmployeeID when no valid field is remembered. An empty search shows all rows of the
    ''' schedule. Example: SortField "ActivityID" and text "ab" append " AND ActivityID like
    ''' '%ab%'". With no matches, an alert is shown and the grid is not rebound, so it keeps its
    ''' earlier rows.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Try
            Dim da As OleDb.OleDbDataAdapter
            Dim dt As New DataTable
            If txtFind.Text = "" Then
                Session.Item("WhereClause") = ""
            ElseIf Session.Item("SortField") <> "" AndAlso ff_IsGridSortField(Session.Item("SortField")) Then
                Session.Item("WhereClause") = " AND " & Session.Item("SortField") & " like '%" & txtFind.Text.Trim.Replace("'", "''") & "%'"
            Else
                Session.Item("WhereClause") = " AND EmployeeID like '%" & txtFind.Text.Trim.Replace("'", "''") & "%'"
            End If

            da = New OleDb.OleDbDataAdapter("Select * from FeeScheduleDetail where FSID='" & ff_QuoteSqlText(FSID.SelectedItem.Text.Trim) & "'" & Session.Item("WhereClause"), CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
            da.Fill(dt)
            SFSGrid.DataSource = dt
            If dt.Rows.Count = 0 Then
                'Send message to user: NO records found
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            Else
                SFSGrid.DataBind() 'Display data in grid
            End If

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Search Error' ); </script>")
        End Try
    End Sub
    ''' <summary>
    ''' When no find is pending, the search column falls back to EmployeeID.
    ''' </summary>
    Private Sub CheckFindMode()
        If Session.Item("FindMode") = True Then
            'enter whatever code is necessary in case a "find" was executed
        Else
            'Clear any find data from previous search from memory 
            Session.Item("SortField") = "EmployeeID"

        End If

    End Sub

    ''' <summary>
    ''' Ends the response for users without module access or without read rights. Otherwise it
    ''' parses the per-user rights string and enables or disables buttons, storing the results in
    ''' Session and ViewState for later requests. Without security switched on, every right stays
    ''' granted. Errors after the access check are swallowed, leaving the defaults already set.
    ''' </summary>
    Private Sub fp_CheckSecurity(ByVal UID As String)
        'check for adequate rights from GroupRightsInfo
        If Session.Item("MainSecurity_SFS") = False Then
            'redirect since there inadequate rights to access this module
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        Try
            Dim NumChars As Short
            Dim arrRights(7) As Byte
            Dim grightsLen, i As Short

            b_AllowRead = True
            b_AllowUpdate = True
            b_AllowDeleteSFS = True
            b_AllowDeleteSFS_Row = True
            ViewState.Item("SFS_AllowDelete") = True

            b_AllowAddNew = True
            b_AllowPrint = True
            'by default set EmployeeControl to provide filter to employee
            Session.Item("giSFS_SkipEmployeeControl") = True


            For i = 0 To 7
                ' All eight slots default to 1, so a short or unreadable rights string grants
                ' rather than removes rights.
                arrRights(i) = CByte("1") 'default to giving all rights
            Next

            'get the settings for that user
            Dim grights As String
            Dim R_Type As Integer = SecurityModule.SecurityModuleType.sft_imv_SFS
            grights = gf_GetSecuritySettings(R_Type, Session.Item("gs_UserID"), CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), True, False)

            'To protect against corrupt rights strings
            grights = grights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            grightsLen = Len(Trim(grights))

            ' Every second character is read as one digit, assuming single-digit fields separated
            ' by pipes: "1|0|1|1|0|1|1" gives 1,0,1,1,0,1,1. A non-digit keeps the default 1, and
            ' fields past the eighth fail the array index and are skipped by the inner Try blocks.
            For i = 0 To grightsLen - 1 Step 2
                Try
                    arrRights(NumChars) = CByte("1") 'set to first
                Catch
                End Try
                Try
                    arrRights(NumChars) = CByte(grights.Substring(i, 1))
                Catch
                End Try

                NumChars = CShort(NumChars + 1)
            Next

            'do not allow any access rights if Security Model is turned on and
            'user security is set to NO

            If Session.Item("gb_SecurityOn") = True Then
                ' Slot order: 0 read, 1 update, 2 delete schedule, 3 add new, 4 delete detail row,
                ' 5 print, 6 employee control.
                If arrRights(0) = 0 Then b_AllowRead = False
                If arrRights(1) = 0 Then b_AllowUpdate = False
                If arrRights(2) = 0 Then b_AllowDeleteSFS = False
                If arrRights(3) = 0 Then b_AllowAddNew = False
                If arrRights(4) = 0 Then b_AllowDeleteSFS_Row = False
                If arrRights(5) = 0 Then b_AllowPrint = False

                ' With fewer than five paid users, employee control is always skipped. Otherwise
                ' slot 6 decides, where 0 means activities are restricted to the user's
                ' EmployeeControl entries in fp_BuildAJAXDataTables.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then 'specific case to no check 'SkipEmployeeControl' for reserve and small 
                    Session.Item("giSFS_SkipEmployeeControl") = True
                Else
                    Session.Item("giSFS_SkipEmployeeControl") = (arrRights(6) <> 0)
                End If
            End If

            ' Without read rights the response ends here, after the permission message.
            If b_AllowRead = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If b_AllowAddNew Then
                lnkAddNewSFS.Enabled = True
                Session.Item("SFS_AddNew") = True
            Else
                lnkAddNewSFS.Enabled = False
                Session.Item("SFS_AddNew") = False
            End If
            If b_AllowAddNew Then

                cmdAddNewSFS.Enabled = True
            Else
                cmdAddNewSFS.Enabled = False
            End If

            If b_AllowUpdate Then
                lnkNew.Enabled = True
            Else
                lnkNew.Enabled = False
            End If
            If b_AllowUpdate Then

                cmdNew.Enabled = True
            Else
                cmdNew.Enabled = False
            End If

            If b_AllowUpdate Then
                Session.Item("SFS_AllowUpdate") = True
            Else
                Session.Item("SFS_AllowUpdate") = False
            End If

            If b_AllowDeleteSFS Then
                cmdDeleteSFS.Enabled = True
                lnkDeleteSFS.Enabled = True
                ViewState.Item("SFS_AllowDelete") = True
            Else
                cmdDeleteSFS.Enabled = False
                lnkDeleteSFS.Enabled = False
                ViewState.Item("SFS_AllowDelete") = False
            End If

            If b_AllowPrint Then
                lnkPrint.Enabled = True
            Else
                lnkPrint.Enabled = False
            End If

            If b_AllowPrint Then
                cmdPrint.Enabled = True
            Else
                cmdPrint.Enabled = False
            End If

            If b_AllowDeleteSFS_Row Then
                Session.Item("SFS_AllowSFSRowDelete") = True
            Else
                Session.Item("SFS_AllowSFSRowDelete") = False
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' When a session label differs from the default wording, it replaces the grid header and field
    ''' labels. For the group labels, only the word "Employee" or "Activity" inside the existing
    ''' text is replaced.
    ''' </summary>
    Private Sub fp_AssignCustomLabels()
        'To display custom labels
        If Session.Item("gs_Employee_CusLabels_0") <> "Employee" Then
            SFSGrid.Columns(1).HeaderText = CStr(Session.Item("gs_Employee_CusLabels_0"))
            LblEmp.Text = CStr(Session.Item("gs_Employee_CusLabels_0")) & ":"
            lblEGID.Text = lblEGID.Text.Replace("Employee", CStr(Session.Item("gs_Employee_CusLabels_0")))

        End If

        If Session.Item("Activity_CustomLabel") <> "Activity" Then
            SFSGrid.Columns(3).HeaderText = CStr(Session.Item("Activity_CustomLabel"))
            lblActivity.Text = CStr(Session.Item("Activity_CustomLabel")) & ":"
            lblAGID.Text = lblAGID.Text.Replace("Activity", CStr(Session.Item("Activity_CustomLabel")))

        End If
    End Sub
    Private Sub fp_HardCodeControlwidth()

    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        fp_NewRecord()
        HideControls("Hide Grid")
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateRecord()
    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeleteRecord(Session.Item("FSCounter"))
    End Sub

    Private Sub cmdDeleteSFS_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDeleteSFS.Click

        fp_DeleteSFS()
        HideControls("Hide Edit Panel")
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Service Fee Schedule Report", Session, Page, True, False)
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        fp_Cancel()
    End Sub

    ''' <summary>
    ''' Clears the schedule keys and cached lookup and autocomplete tables this page keeps in
    ''' Session, so the next visit reloads them from the database.
    ''' </summary>
    Private Sub fp_ResetSessionVars()
        'clear variables when exiting module
        Session.Item("FSTable") = Nothing
        Session.Item("OrgDesc") = Nothing
        Session.Item("OrgStatus") = Nothing
        Session.Item("FSID") = Nothing
        Session.Item("NoRecords") = Nothing
        Session.Item("AlternateCheck") = Nothing
        Session.Item("ShowNewInfo") = Nothing
        Session.Item("NewSFSID") = Nothing
        Session.Item("FSTable") = Nothing
        Session.Item("FindMode") = Nothing
        Session.Item("SFSDeleted") = Nothing
        Session.Item("UpdateSFSDetail") = Nothing
        Session.Item("CurrentFSID") = Nothing
        Session.Item("FSEmp_Table") = Nothing
        Session.Item("FSEmpGrp_Table") = Nothing
        Session.Item("FSActivityGrp_Table") = Nothing
        Session.Item("FSActivityGrp_Table") = Nothing
        Session.Item("FSActivity_Table") = Nothing
        Session.Item("FSCounter") = Nothing
        Session.Item("FSEmp_Table") = Nothing
        Session.Item("FSEmpGrp_Table") = Nothing
        Session.Item("SFS_LastSortField") = Nothing
        Session.Item("SFS_OrderBySFS") = Nothing
        Session.Item("SortField") = Nothing
        Session.Item("SFS_AllowSFSRowDelete") = Nothing
        Session.Item("SFS_AllowUpdate") = Nothing
        Session.Item("OrgBR") = Nothing
        Session.Item("OrgCR") = Nothing

        Session.Item("FeeSchSEmpTable") = Nothing
        Session.Item("FeeSch_EmployeeFilterList") = Nothing
        Session.Item("FeeSchActivityTable") = Nothing
        Session.Item("FeeSch_ACTFilterList") = Nothing
    End Sub

    ''' <summary>
    ''' Returns the display name of the first non-empty numeric box that Convert.ToDecimal rejects,
    ''' or an empty string when all parse. Boxes are checked in the order bill rate, bill markup,
    ''' cost multiplier, cost rate, minimum hours, overtime. Example: bill rate "12.5" and cost rate
    ''' "abc" return "Cost Rate".
    ''' </summary>
    Private Function fp_CheckNonNumericValues() As String
        Dim tmpVariable As String = String.Empty
        Dim tmpCoulmnName As String = String.Empty
        Try
            If txtNewBillRate.Text.Trim <> "" Then
                tmpCoulmnName = "Bill Rate"
                Convert.ToDecimal(txtNewBillRate.Text.Trim)
            End If
            If txtNewBRMult.Text.Trim <> "" Then
                tmpCoulmnName = "Bill Rate Multiplier"
                Convert.ToDecimal(txtNewBRMult.Text.Trim)
            End If
            If txtNewCostRateMult.Text.Trim <> "" Then
                tmpCoulmnName = "Cost Rate Multiplier"
                Convert.ToDecimal(txtNewCostRateMult.Text.Trim)
            End If
            If txtNewCostRate.Text.Trim <> "" Then
                tmpCoulmnName = "Cost Rate"
                Convert.ToDecimal(txtNewCostRate.Text.Trim)
            End If
            If txtNewMinHrs.Text.Trim <> "" Then
                tmpCoulmnName = "Minimum Hours"
                Convert.ToDecimal(txtNewMinHrs.Text.Trim)
            End If
            If txtNewOTMul.Text.Trim <> "" Then
                tmpCoulmnName = "Over Time Multiplier"
                Convert.ToDecimal(txtNewOTMul.Text.Trim)
            End If
        Catch ex As Exception
            Return tmpCoulmnName
        End Try

        Return tmpVariable
    End Function
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveRecord()
    End Sub

    Private Sub LnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveRecord()
    End Sub

    ''' <summary>
    ''' Looks up the employee's EmpBillRate ("BR") or EmpCostRate (any other RateType). If the row
    ''' is missing or a value will not convert, the exception is swallowed and the function returns
    ''' 0, the default for Double.
    ''' </summary>
    Private Function fp_GetRateforEmp(ByVal Emp As String, ByVal RateType As String) As Double
        Dim NewBR, NewCR As Double
        Dim tempEmp As String
        Dim CommandString As String
        Dim objDataTable As DataTable
        tempEmp = Emp.Trim
        CommandString = "Select EmpBillRate,EmpCostRate from Employee where EmployeeID='" & ff_QuoteSqlText(tempEmp) & "';"

        '********** Populate the EmployeeID combo and Activity combo

        Try
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            NewBR = CDbl(objDataTable.Rows(0).Item("EmpBillRate").ToString)
            NewCR = CDbl(objDataTable.Rows(0).Item("EmpCostRate").ToString)

            If RateType = "BR" Then
                fp_GetRateforEmp = NewBR
            Else
                fp_GetRateforEmp = NewCR
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Writes a changed schedule name and/or status to FeeSchedule, each through its own
    ''' UpdateSFSTable call, unless the schedule was just deleted. Afterwards the Session baseline
    ''' is reset to the current values, so the same change is not written twice.
    ''' </summary>
    Private Sub CheckNameStatusChange()
        Dim tmpName, tmpStatus As String
        Dim tmpOrgName, tmpOrgStatus As String
        tmpOrgName = Session.Item("OrgDesc")
        tmpOrgStatus = Session.Item("OrgStatus")

        tmpName = TxtSFSName.Text.Trim
        tmpStatus = SFSStatus.SelectedItem.Text.Trim

        If tmpName = tmpOrgName And tmpStatus = tmpOrgStatus Then ' no changes to name
            Exit Sub
        Else
            If Session.Item("SFSDeleted") = False Then
                If tmpName <> tmpOrgName Or tmpStatus <> tmpOrgStatus Then
                    If tmpName <> tmpOrgName Then
                        UpdateSFSTable("Desc")
                        If tmpStatus <> tmpOrgStatus Then
                            UpdateSFSTable("Status")
                        End If
                    Else
                        UpdateSFSTable("Status")

                    End If

                End If
            End If
            Session.Item("OrgDesc") = TxtSFSName.Text
            Session.Item("OrgStatus") = SFSStatus.Text
        End If
    End Sub

    'Function to build Java script function which are runs at client side. 
    'These function fill in data for AutoComplete TextBox on client side
    'This function also create "EmpTable" DataTable Table on the server. The "EmpTable" carry information to feed to function which is
    ' storing data in JavaScript array at client side in JS function "CreateEmployeeArray()"
    Private Sub fp_BuildAJAXDataTables()

        'Declaring the variables
        Dim strSQLQueryText As String = String.Empty
        Dim dt As DataTable


        'Query string to get EmployeeId and Activity for AutoComplete textbox on client side
        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            ' Each autocomplete entry has the form "ID |. first |. last". SQL Server concatenates
            ' with + and turns NULL names into '' with coalesce, while Jet uses the & operator.
            strSQLQueryText = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"
        Else
            strSQLQueryText = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"
        End If
        strSQLQueryText = strSQLQueryText & " from Employee WHERE Status='Active'"

        'Set filters for employee
        If chkFilters.Checked Then
            ' The saved EMP_FILTERS setting is inserted verbatim inside IN(...). An empty setting
            ' adds no filter.
            Session("FeeSch_EmployeeFilterList") = gf_GetSettings(con, "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If Session("FeeSch_EmployeeFilterList") <> "" Then
                strSQLQueryText += "AND (EmployeeID IN(" & Session("FeeSch_EmployeeFilterList") & ")) "
            End If
        End If

        dt = gf_GetDataTable(con, strSQLQueryText, 0, 10, 0, True)
        Session("FeeSchSEmpTable") = dt
        dt = Nothing

        strSQLQueryText = "SELECT ActivityID + ' |. ' + ActivityDescription as ID FROM Activity "

        'Skipping Employee control for reserve and small
        If Session.Item("giSFS_SkipEmployeeControl") = False And _
           Session.Item("gb_SecurityOn") = True And _
           Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' Unless the skip flag is set, security is off, or the user is SUPERVISOR, activities
            ' are limited to those listed for the user in EmployeeControl with ControlType 2.
            strSQLQueryText += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & ff_QuoteSqlText(Session.Item("gs_UserID")) & "') EC "
            strSQLQueryText += " ON Activity.ActivityID = EC.ControlID "
        End If

        strSQLQueryText += " WHERE IsInActive=0 "


        ' The activity filter list is always read and stored, but it narrows the query only while
        ' chkFilters is checked.
        Session("FeeSch_ACTFilterList") = gf_GetSettings(con, "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))
        If chkFilters.Checked AndAlso Session("FeeSch_ACTFilterList") <> "" Then
            strSQLQueryText += "AND (ActivityID IN(" & Session("FeeSch_ACTFilterList") & ")) "
        End If

        dt = gf_GetDataTable(con, strSQLQueryText, 0, 10, 0, True)
        Session("FeeSchActivityTable") = dt
        dt = Nothing

    End Sub

    ''' <summary>
    ''' Runs when the employee box changes. Update or Save is disabled depending on whether a row is
    ''' being edited or a new one entered. A blank entry clears the bill rate. An employee ID found
    ''' in the cached Employee table fills the rates, and an unknown ID clears the box and stops.
    ''' </summary>
    Protected Sub txtEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmp.TextChanged
        fp_Hide_UnHideCombos(True)
        lnkDelete.Enabled = False
        cmdDelete.Enabled = False

        If Session.Item("UpdateSFSDetail") = False Then
            lnkUpdate.Enabled = False
            cmdUpdate.Enabled = False
        Else
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

        If txtEmp.Text = "" Then
            txtNewBillRate.Text = ""
        Else
            'get the index value of the selected employeeID
            Dim CommandString As String
            Dim objDataTable As DataTable
            Dim l_datacolumn(1) As DataColumn
            Dim findTheseVals(0) As Object
            Dim foundrows As DataRow


            '********** First populate the EmployeeID combo and Activity combo
            CommandString = "Select EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor as CostRatewithOHF from Employee ORDER By EmployeeID;"
            If Session.Item("FSEmp_Table") IsNot Nothing Then
                objDataTable = Session.Item("FSEmp_Table")
            Else
                objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
                Session.Item("FSEmp_Table") = objDataTable
            End If

            l_datacolumn(0) = objDataTable.Columns("EmployeeID")
            ' The primary key is set on the cached table each time, so Rows.Find can do an exact
            ' match on EmployeeID.
            objDataTable.PrimaryKey = l_datacolumn
            findTheseVals(0) = txtEmp.Text
            foundrows = objDataTable.Rows.Find(findTheseVals)

            If foundrows Is Nothing Then
                txtEmp.Text = ""
                Exit Sub
            Else
                ' The cost box shows the overhead-adjusted rate, while OrgCR keeps the raw rate
                ' used by the cost-multiplier calculation. Example: EmpCostRate 20 with
                ' OverheadFactor 1.5 shows 30 and stores 20.
                txtNewBillRate.Text = foundrows.Item("EmpBillRate").ToString
                txtNewCostRate.Text = foundrows.Item("CostRatewithOHF").ToString
                Session.Item("OrgBR") = txtNewBillRate.Text
                Session.Item("OrgCR") = foundrows.Item("EmpCostRate").ToString
                txtNewBRMult.Text = ""
                txtNewCostRateMult.Text = ""

                ' Choosing an employee resets the group list to its blank first item. For a new
                ' record, the chosen employee and rates are also recorded in the Recall keys.
                If cboNewEmpGID.Items.Count > 0 Then
                    cboNewEmpGID.SelectedIndex = 0
                    If Session.Item("NewRecord") = True Then
                        Session.Item("RecallIndex") = txtEmp.Text
                        Session.Item("BRvalue") = txtNewBillRate.Text
                        Session.Item("CRvalue") = txtNewCostRate.Text
                    End If
                End If
            End If

            txtActivity.Focus()
        End If

    End Sub
    ''' <summary>
    ''' Inserts a new detail row for the current schedule after validating input. Numeric text must
    ''' parse, and an employee or group plus an activity or group must be given. The schedule header
    ''' is written first through UpdateSFSTable. The row is then added through an adapter whose
    ''' INSERT comes from the command builder. Save is disabled afterwards whether or not the insert
    ''' worked.
    ''' </summary>
    Private Sub fp_SaveRecord()
        Dim tmpTest As String = fp_CheckNonNumericValues()

        If tmpTest <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please enter a Numeric value for'+' " & tmpTest & "')</script>")

            fp_Hide_UnHideCombos(True)
            lnkUpdate.Enabled = False
            cmdUpdate.Enabled = False
            Exit Sub
        End If

        ' Both sides are required: an employee text or a non-blank group, and an activity text or
        ' a non-blank activity group. The message names the first missing side.
        If (txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0) Or _
           (txtActivity.Text = "" And cboNewActivityGID.SelectedIndex = 0) Then
            If txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", _
                "<script language=Javascript>alert ('Please choose an " & Session.Item("gs_Employee_CusLabels_0") & _
                " or " & Session.Item("gs_Employee_CusLabels_0") & " Group')</script>")
                fp_Hide_UnHideCombos(True)
                lnkUpdate.Enabled = False
                cmdUpdate.Enabled = False
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", _
                "<script language=Javascript>alert ('Please choose an  " & Session.Item("Activity_CustomLabel") & _
                " or " & Session.Item("Activity_CustomLabel") & " Group')</script>")
                fp_Hide_UnHideCombos(True)
                lnkUpdate.Enabled = False
                cmdUpdate.Enabled = False
            End If
            Exit Sub
        End If

        UpdateSFSTable("", True)

        Try
            Dim NewBillRate As Double
            ' "where 1=2" returns no rows but gives the adapter the table's schema, so NewRow has
            ' every column and the command builder can produce the INSERT.
            Dim CommandString As String = "Select * from FeeScheduledetail where 1=2 ;"

            Dim dat As New OleDb.OleDbDataAdapter(CommandString, CType(Session.Item("CnGlobal"), OleDb.OleDbConnection))
            Dim objtable As New DataTable
            Dim cb As New OleDb.OleDbCommandBuilder(dat)
            Dim datasetrow As DataRow
            Dim quoteid As Guid
            Dim tmpPNum As Integer

            dat.Fill(objtable)
            datasetrow = objtable.NewRow()

            If txtEmp.Text <> "" Then
                datasetrow.Item("EmployeeId") = txtEmp.Text.Trim
                datasetrow.Item("EGID") = DBNull.Value
            Else
                datasetrow.Item("EGID") = cboNewEmpGID.SelectedValue.Trim
                datasetrow.Item("EmployeeId") = DBNull.Value
            End If

            If txtActivity.Text <> "" Then
                datasetrow.Item("ActivityId") = txtActivity.Text.Trim
                datasetrow.Item("AGID") = DBNull.Value
            Else
                datasetrow.Item("AGID") = cboNewActivityGID.SelectedValue.Trim
                datasetrow.Item("ActivityId") = DBNull.Value
            End If

            ' In this path a bill markup multiplies the typed bill rate: 50 times 1.2 stores 60. A
            ' cost multiplier uses the employee's raw cost rate instead: orgCR 20 times 3 stores
            ' 60. Group rows store the typed rate.
            If txtNewBillRate.Text.Trim <> "" Then
                If txtEmp.Text <> "" Then
                    If txtNewCostRateMult.Text.Trim = "" Then
                        If txtNewBRMult.Text.Trim <> "" Then ' direct costing
                            NewBillRate = (CDbl(txtNewBillRate.Text.Trim) * CDbl(txtNewBRMult.Text.Trim))
                            datasetrow.Item("FSBillRate") = NewBillRate
                        Else
                            datasetrow.Item("FSBillRate") = CDbl(txtNewBillRate.Text.Trim)
                        End If
                    Else ' indirect costing
                        NewBillRate = (CDbl(Session.Item("orgCR")) * CDbl(txtNewCostRateMult.Text.Trim))
                        datasetrow.Item("FSBillRate") = NewBillRate
                    End If
                Else
                    datasetrow.Item("FSBillRate") = CDbl(txtNewBillRate.Text.Trim)
                End If
            Else
                datasetrow.Item("FSBillRate") = DBNull.Value
            End If

            If txtNewBRMult.Text.Trim <> "" And txtNewCostRateMult.Text.Trim = "" Then
                datasetrow.Item("FSBRMarkup") = CDbl(txtNewBRMult.Text.Trim)
            Else
                datasetrow.Item("FSBRMarkup") = DBNull.Value
            End If


            If txtNewCostRate.Text.Trim <> "" Then
                datasetrow.Item("FSCostRate") = CDbl(txtNewCostRate.Text.Trim)
            Else
                datasetrow.Item("FSCostRate") = DBNull.Value
            End If

            If txtNewOTMul.Text.Trim <> "" Then
                datasetrow.Item("FSOTMulti") = CDbl(txtNewOTMul.Text.Trim)
            Else
                datasetrow.Item("FSOTMulti") = DBNull.Value
            End If

            If txtNewMinHrs.Text.Trim <> "" Then
                datasetrow.Item("FSMinHours") = CDbl(txtNewMinHrs.Text.Trim)
            Else
                datasetrow.Item("FSMinHours") = DBNull.Value
            End If
            ' CurrentFSID is set by fp_NewRecord and fp_FillEmployeeActivityDropDDS from the
            ' dropdown's selected value, and it decides which schedule receives the row.
            datasetrow.Item("FSID") = Session.Item("CurrentFSID")
            datasetrow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            If txtNewMemo.Text.Trim <> "" Then
                datasetrow.Item("FSMemo") = txtNewMemo.Text.Trim
            Else
                datasetrow.Item("FSMemo") = DBNull.Value
            End If
            If txtNewCostRateMult.Text.Trim <> "" Then
                datasetrow.Item("FSDirectMulti") = CDbl(txtNewCostRateMult.Text.Trim)
            Else
                datasetrow.Item("FSDirectMulti") = DBNull.Value
            End If

            ' Each detail row gets a new GUID as its FSCounter key. Delete and update later find
            ' the row by this key.
            quoteid = System.Guid.NewGuid
            datasetrow.Item("FSCounter") = quoteid

            'Writable combo code
            '------------------------------------------------
            If txtAddComboItem.Text.Trim = "" Then
                datasetrow.Item("Classification") = DBNull.Value
            Else
                datasetrow.Item("Classification") = IIf(txtAddComboItem.Text.Trim = "Add New ...", DBNull.Value, txtAddComboItem.Text.Trim)
            End If

            ' The new row is appended after the schedule's current highest priority. When
            ' ff_AssignPriority fails and returns -1, the column is left unset.
            tmpPNum = ff_AssignPriority()
            If tmpPNum <> -1 Then datasetrow.Item("PriorityNumber") = tmpPNum

            objtable.Rows.Add(datasetrow)
            dat.Update(objtable)

            fp_UpdateGrid()
            WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Service Fee Schedule", "New", FSID.SelectedItem.Text.Trim)
            fp_AddNewMode()

            'populate the Classification dropdown
            fp_PopulateCmbClassification()

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")
        End Try
        ' These run after the Try, so even a failed insert leaves Save disabled and New enabled.
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        lnkNew.Enabled = True
        cmdNew.Enabled = True

    End Sub
    ''' <summary>
    ''' Returns one more than the highest PriorityNumber in the selected schedule, 1 when the query
    ''' returns an empty result, and -1 on any error. Example: a maximum of 4 gives 5.
    ''' </summary>
    Private Function ff_AssignPriority() As Integer
        Try
            Dim tmpPriorityNo As String
            Dim tmpPriority As Integer

            tmpPriorityNo = gf_ExecuteQueryScalar("select max(prioritynumber) from FeeScheduledetail where FSID='" & ff_QuoteSqlText(FSID.SelectedValue) & "'", Session.Item("CnGlobal"))
            If tmpPriorityNo = "" Then
                tmpPriority = 1
            Else
                tmpPriority = CInt(tmpPriorityNo) + 1
            End If
            ff_AssignPriority = tmpPriority
            Exit Function
        Catch ex As Exception
            ff_AssignPriority = -1
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Applies the edit panel after the same numeric and required-field checks as fp_SaveRecord,
    ''' though with fixed wording in the alerts. It always rewrites the schedule header. The detail
    ''' row is rewritten only when a grid row was opened for editing, which is when UpdateSFSDetail
    ''' is True.
    ''' </summary>
    Private Sub fp_UpdateRecord()
        Dim tmpTest As String = fp_CheckNonNumericValues()

        If tmpTest <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please enter a Numeric value for'+' " & tmpTest & "')</script>")
            fp_Hide_UnHideCombos(True)
            lnkSave.Enabled = False
            cmdSave.Enabled = False
            Exit Sub
        End If

        If (txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0) Or _
           (txtActivity.Text = "" And cboNewActivityGID.SelectedIndex = 0) Then
            If txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", _
                "<script language=Javascript>alert ('Please choose an Employee or Employee Group ' )</script>")
                fp_Hide_UnHideCombos(True)
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", _
                "<script language=Javascript>alert ('Please choose an Activity or Activity Group  ')</script>")
                fp_Hide_UnHideCombos(True)
            End If
            Exit Sub
        End If

        UpdateSFSTable("", True)

        If Session.Item("UpdateSFSDetail") = True Then
            UpdateSFSDetail()
        End If


        lnkNew.Enabled = True
        cmdNew.Enabled = True

        WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Service Fee Schedule", "Modify", FSID.SelectedItem.Text.Trim)

        'populate the Classification dropdown
        fp_PopulateCmbClassification()
    End Sub
    ''' <summary>
    ''' Prepares the edit panel for a new detail row. It clears the edit state, binds both group
    ''' lists with a blank first item, records the target schedule in CurrentFSID, enables Save, and
    ''' hides the priority field. NewRecord is set so txtEmp_TextChanged records the chosen employee
    ''' and rates.
    ''' </summary>
    Private Sub fp_NewRecord()
        'when a new record button is clicked empty the combos to be filled in
        Session.Item("UpdateSFSDetail") = False
        fp_Reset_Add_Edit_Record_Controls()

        fp_Hide_UnHideCombos(True)
        lnkDelete.Enabled = False
        cmdDelete.Enabled = False

        lnkUpdate.Enabled = False
        cmdUpdate.Enabled = False

        Session.Item("CurrentFSID") = FSID.SelectedValue.Trim
        '********** First populate the EmployeeID combo and Activity combo

        Dim CommandString As String = "Select EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor as CostRatewithOHF from Employee  ORDER By EmployeeID;"
        Dim objDataTable As DataTable
        If Session.Item("FSEmp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSEmp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSEmp_Table") = objDataTable
        End If

        '********** then populate the Employee Group ID combo
        CommandString = "Select EGID from EmployeeGroup where IsInActive <> -1;"
        If Session.Item("FSEmpGrp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSEmpGrp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSEmpGrp_Table") = objDataTable
        End If

        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = objDataTable
        cboNewEmpGID.DataBind()
        cboNewEmpGID.Items.Insert(0, "")


        '********** then populate Activity Group ID combo
        CommandString = "Select AGID from ActivityGroup where IsInActive <>-1;"
        If Session.Item("FSActivityGrp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSActivityGrp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSActivityGrp_Table") = objDataTable
        End If

        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = objDataTable
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")
        cmdSave.Enabled = True
        lnkSave.Enabled = True

        ' Reset runs again after binding, which clears the selection of the freshly filled group
        ' lists.
        fp_Reset_Add_Edit_Record_Controls()
        Session.Item("NewRecord") = True

        txtAddComboItem.Text = ""
        ddPriorityNum.Visible = False
        lblPriority.Visible = False

    End Sub

    ''' <summary>
    ''' Deletes one detail row by its FSCounter. It then renumbers the schedule's remaining
    ''' priorities to run 1..n without gaps, which ff_UpdatePriorityNumber and the priority dropdown
    ''' rely on. An empty ID matches FSCounter='' and removes nothing. Errors while renumbering are
    ''' swallowed, and the grid is rebound after each step.
    ''' </summary>
    Private Sub fp_DeleteRecord(Optional ByVal pItemID As String = "")
        Dim da As OleDb.OleDbDataAdapter = Nothing
        Dim dt As New DataTable
        Dim cb As OleDb.OleDbCommandBuilder = Nothing

        Dim strSQL As String
        Dim i As Integer
        strSQL = "DELETE FROM FeeScheduleDetail WHERE FSCounter='" & ff_QuoteSqlText(pItemID) & "';"

        Dim com As OleDb.OleDbCommand
        con = Session.Item("cnGlobal")
        com = New OleDb.OleDbCommand(strSQL, con)
        com.ExecuteNonQuery()
        fp_UpdateGrid()


        '****************************  update priority number *****************************'
        Try
            da = New OleDb.OleDbDataAdapter("SELECT FSCounter,PriorityNumber FROM FeeScheduleDetail where FSID=? ORDER BY PriorityNumber ASC", con)
            da.SelectCommand.Parameters.AddWithValue("?", FSID.SelectedValue)
            da.Fill(dt)
            cb = New OleDb.OleDbCommandBuilder(da)

            With dt
                For i = 1 To .Rows.Count
                    ' Rows are read in ascending priority, and any value that differs from its
                    ' position is rewritten. Example: priorities 1,2,4 left after a deletion
                    ' become 1,2,3.
                    If i <> .Rows(i - 1)("PriorityNumber") Then
                        .Rows(i - 1)("PriorityNumber") = i
                        da.Update(dt)
                    End If
                Next
            End With
            fp_UpdateGrid()
        Catch ex As Exception
        Finally
            da = Nothing
            dt = Nothing
            cb = Nothing
        End Try

        'Return to a clean Add record screen    
        lnkNew.Enabled = True
        cmdNew.Enabled = True

        WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Service Fee Schedule", "Delete", FSID.SelectedItem.Text.Trim)

        fp_AddNewMode()

    End Sub
    ''' <summary>
    ''' Deletes the selected schedule's header and all its detail rows, and clears FSID on every
    ''' Project that used it. All three commands key on the dropdown item text and run one after
    ''' another. The schedule ID is then kept in ViewState("sfsid") for attachment cleanup, and the
    ''' list is reloaded by UpdatePage.
    ''' </summary>
    Private Sub fp_DeleteSFS()
        Dim strSQL, strPayID, strSQL1 As String
        strSQL = "DELETE FROM FeeSchedule WHERE FSID=?;"
        strSQL1 = "DELETE FROM FeeScheduleDetail WHERE FSID=?;"

        strPayID = "UPDATE Project "
        strPayID = strPayID & "SET FSID = '' "
        strPayID = strPayID & "WHERE FSID = ?;"

        Dim com As OleDb.OleDbCommand
        Dim com1 As OleDb.OleDbCommand
        Dim com2 As OleDb.OleDbCommand
        Dim lnkFileCount As Integer
        Try
            con = Session.Item("cnGlobal")
            com = New OleDb.OleDbCommand(strSQL, con)
            com1 = New OleDb.OleDbCommand(strSQL1, con)
            com2 = New OleDb.OleDbCommand(strPayID, con)
            com.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)
            com1.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)
            com2.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)

            com.ExecuteNonQuery()
            com1.ExecuteNonQuery()
            com2.ExecuteNonQuery()

            ViewState.Item("sfsid") = FSID.SelectedItem.Text.Trim

            ' When files are linked, JS.Confirm is called with the field name
            ' JSPromptReturnFlag_f. Page_Load checks that field for "1" on the next postback
            ' before removing the attachments.
            gf_GetLinkFilesCount(FileAttachmentEntryType.ServiceFeeSchedule, ViewState.Item("sfsid"), lnkFileCount)
            If lnkFileCount > 0 Then
                JS.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "JSPromptReturnFlag_f")
            End If

            UpdatePage()


            ' Setting SFSDeleted stops CheckNameStatusChange from writing name or status for the
            ' schedule that was just removed.
            Session.Item("SFSDeleted") = True
            'Return to a clean Add record screen    
            fp_AddNewMode()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")
        End Try

    End Sub
    ''' <summary>
    ''' Drops any pending row edit and returns the panel to a clean add-new state, with New enabled
    ''' only when the user has the update right.
    ''' </summary>
    Private Sub fp_Cancel()
        If Session.Item("SFS_AllowUpdate") = True Then
            lnkNew.Enabled = True
        Else
            lnkNew.Enabled = False
        End If

        If Session.Item("SFS_AllowUpdate") = True Then
            cmdNew.Enabled = True
        Else
            cmdNew.Enabled = False
        End If

        Session.Item("UpdateSFSDetail") = False
        'Return with a clean Add record screen
        fp_AddNewMode()


    End Sub

    ''' <summary>
    ''' Sets TxtFSAssigned to "True" when at least one Project uses the selected schedule and to
    ''' "False" otherwise. A query error leaves the previous text unchanged.
    ''' </summary>
    Private Sub fp_CheckifSFSAssigned()
        Dim strFSID, strSQL As String
        strFSID = FSID.SelectedItem.Text.Trim
        strSQL = "select count(*) from Project where FSID=?;"


        Try
            con = Session.Item("cnGlobal")
            Dim com As New OleDb.OleDbCommand(strSQL, con)
            com.Parameters.AddWithValue("?", strFSID)
            If com.ExecuteScalar > 0 Then
                TxtFSAssigned.Text = True
            Else
                TxtFSAssigned.Text = False
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Toggling the filter checkbox rebuilds both autocomplete tables with or without the saved
    ''' filters, then resets the edit panel.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_BuildAJAXDataTables()
        fp_Hide_UnHideCombos(True)
        fp_AddNewMode()
    End Sub

    ''' <summary>
    ''' Puts the edit panel into a clean add-new state. All inputs are cleared, Save follows the
    ''' update right, Delete and Update are disabled, and the group lists and CurrentFSID are
    ''' refreshed through fp_FillEmployeeActivityDropDDS.
    ''' </summary>
    Private Sub fp_AddNewMode()
        txtEmp.Visible = True
        txtActivity.Visible = True

        cboNewEmpGID.Visible = True
        cboNewActivityGID.Visible = True
        txtEmp.Text = ""
        txtActivity.Text = ""
        txtAddComboItem.Text = ""

        cboNewEmpGID.SelectedIndex = -1
        cboNewActivityGID.SelectedIndex = -1

        txtNewBillRate.Text = ""
        txtNewBRMult.Text = ""
        txtNewCostRate.Text = ""
        txtNewCostRateMult.Text = ""
        txtNewOTMul.Text = ""
        txtNewMinHrs.Text = ""
        txtNewMemo.Text = ""

        If Session.Item("SFS_AllowUpdate") = True Then
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If


        If Session.Item("SFS_AllowUpdate") = True Then
            cmdSave.Enabled = True
        Else
            cmdSave.Enabled = False
        End If


        cmdDelete.Enabled = False
        lnkDelete.Enabled = False

        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False


        fp_FillEmployeeActivityDropDDS()

    End Sub
    ''' <summary>
    ''' Binds both group lists from their Session caches, querying only when a cache is empty. Each
    ''' list gets a blank first item, which is selected. CurrentFSID is set to the selected
    ''' schedule, so the next insert targets it.
    ''' </summary>
    Private Sub fp_FillEmployeeActivityDropDDS()
        Dim CommandString As String = String.Empty
        Dim objDataTable As DataTable

        '********** then populate the Employee Group ID combo
        CommandString = "Select EGID from EmployeeGroup where IsInActive <> -1;"
        If Session.Item("FSEmpGrp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSEmpGrp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSEmpGrp_Table") = objDataTable
        End If

        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = objDataTable
        cboNewEmpGID.DataBind()
        cboNewEmpGID.Items.Insert(0, "")
        cboNewEmpGID.SelectedIndex = 0


        '********** then populate Activity Group ID combo
        CommandString = "Select AGID from ActivityGroup where IsInActive <> -1;"
        If Session.Item("FSActivityGrp_Table") IsNot Nothing Then
            objDataTable = Session.Item("FSActivityGrp_Table")
        Else
            objDataTable = gf_GetDataTable(con, CommandString, 0, 10, 0, True)
            Session.Item("FSActivityGrp_Table") = objDataTable
        End If

        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = objDataTable
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")
        cboNewActivityGID.SelectedIndex = 0

        Session.Item("CurrentFSID") = FSID.SelectedValue


    End Sub

    ''' <summary>
    ''' Final adjustments before rendering. The Assign buttons follow the assign right and the
    ''' schedule's active status. Delete confirmations are attached or removed depending on whether
    ''' schedules exist. Save and Update are shown only when enabled. The page-state Session keys
    ''' are copied into ViewState for the restore in Page_Load. All errors are swallowed.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            If FSID.SelectedIndex <> -1 Then
                ' Inactive schedules cannot be assigned. Their buttons lose the popup script and
                ' are disabled with an explanatory tooltip.
                If ff_CheckInActiveScheduleID() = False Then
                    cmdAssign.Enabled = ViewState.Item("SFS_Assign")
                    LnkAssign.Enabled = ViewState.Item("SFS_Assign")
                    ' The schedule ID is URL-encoded before it goes into the Assign.aspx query
                    ' string. Returning false keeps the click from posting back.
                    cmdAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=SFS&SchdlID=" & Server.UrlEncode(FSID.SelectedItem.Text) & "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
                    If cmdAssign.Enabled = True Then LnkAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=SFS&SchdlID=" & Server.UrlEncode(FSID.SelectedItem.Text) & "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
                    cmdAssign.ToolTip = "Assign Service Fee Schedule"
                Else
                    cmdAssign.Attributes.Remove("onclick")
                    LnkAssign.Attributes.Remove("onclick")
                    cmdAssign.ToolTip = "Cannot Assign InActive Service Fee Schedule"
                    cmdAssign.Enabled = False
                    LnkAssign.Enabled = False
                End If
            End If

            If FSID.Items.Count > 0 Then
                ' An unset ViewState("LnkFileCount") is Nothing, which compares equal to 0 in VB,
                ' so the confirmation is added unless a positive count is stored.
                If ViewState.Item("SFS_AllowDelete") = True And ViewState.Item("LnkFileCount") = 0 Then
                    cmdDeleteSFS.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Service Fee Schedule?');return false;")
                    lnkDeleteSFS.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Service Fee Schedule?');return false;")
                End If
            Else
                cmdDeleteSFS.Attributes.Remove("onclick")
                lnkDeleteSFS.Attributes.Remove("onclick")
            End If

            ' With the grid hidden, as in the no-records state, neither Save nor Update can be
            ' used.
            If SFSGrid.Visible = False Then
                cmdSave.Enabled = False
                cmdUpdate.Enabled = False
            End If

            'Visibility of Save and Update buttons are depending on their Enable/Disable status 
            cmdSave.Visible = cmdSave.Enabled
            ' Both links follow the enabled state of their image buttons, so each link and its
            ' button are shown or hidden together.
            lnkSave.Visible = cmdSave.Enabled
            cmdUpdate.Visible = cmdUpdate.Enabled
            lnkUpdate.Visible = cmdUpdate.Enabled

            ' These keys are the same ones Page_Load restores after a session expiry.
            ViewState.Item("NoRecords") = Session.Item("NoRecords")
            ViewState.Item("ShowNewInfo") = Session.Item("ShowNewInfo")
            ViewState.Item("FindMode") = Session.Item("FindMode")
            ViewState.Item("AlternateCheck") = Session.Item("AlternateCheck")
            ViewState.Item("OrgDesc") = Session.Item("OrgDesc")
            ViewState.Item("OrgStatus") = Session.Item("OrgStatus")
            ViewState.Item("FSID") = Session.Item("FSID")
            ViewState.Item("RecallIndex") = Session.Item("RecallIndex")
            ViewState.Item("BRvalue") = Session.Item("BRvalue")
            ViewState.Item("CRvalue") = Session.Item("CRvalue")
            ViewState.Item("SFS_LastSortOrder") = Session.Item("SFS_LastSortOrder")
            ViewState.Item("SFS_OrderBySFS") = Session.Item("SFS_OrderBySFS")
            ViewState.Item("SortField") = Session.Item("SortField")
            ViewState.Item("CurrentFSID") = Session.Item("CurrentFSID")
            ViewState.Item("UpdateSFSDetail") = Session.Item("UpdateSFSDetail")

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the selected schedule exists with a status other than 'Active'. On a query
    ''' error the False set at the start is returned, and the command is disposed in Finally.
    ''' </summary>
    Private Function ff_CheckInActiveScheduleID() As Boolean
        Dim cmd As OleDb.OleDbCommand = Nothing

        ff_CheckInActiveScheduleID = False

        Try
            cmd = New OleDb.OleDbCommand("SELECT Count(*) FROM FeeSchedule WHERE FSID=? AND status<>'Active'", CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
            cmd.Parameters.AddWithValue("?", FSID.SelectedItem.Text)
            If cmd.ExecuteScalar > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

        Finally
            cmd.Dispose()
            cmd = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Opens the file-attachment popup for the selected schedule, if one is selected and its ID is
    ''' non-empty. The ID is URL-encoded and then JavaScript-string-encoded so it fits inside the
    ''' generated script's quoted URL.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAttachFiles.Click

        If FSID.SelectedIndex <> -1 Then

            Dim ls_key As String = FSID.SelectedItem.Text
            Dim ls_Script As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(ls_key))
            ls_Script = ls_Script & "&Type=" & FileAttachmentEntryType.ServiceFeeSchedule & "'"
            If ls_key <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", ls_Script & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Switches between the two page views. "Hide Edit Panel" shows the grid, find box and
    ''' attachments with the list help topic. "Hide Grid" shows the add/edit panel with the detail
    ''' help topic, and Close becomes "Return". Modes are compared trimmed and upper-cased, and any
    ''' other value changes nothing.
    ''' </summary>
    Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper

            Case "Hide Edit Panel".Trim.ToUpper
                pnlSchedule.Style.Add("display", "block")
                FSID.Enabled = True
                SFSGrid.Style.Add("display", "block")
                SFSGrid.Style.Add("top", "100px")
                PanelAdEditSFSdetail.Style.Add("display", "none")
                txtFind.Style.Add("display", "block")
                cmdFind.Style.Add("display", "block")
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/fee_schedule_list.htm','false')")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/fee_schedule_list.htm','false');return false;")
                lnkClose.Text = "Close"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
                cmdNext.Visible = False
                cmdPrevious.Visible = False
                lnkNext.Visible = False
                lnkPrevious.Visible = False
                txtFind.Visible = True
                lnkAttachFiles.Visible = True
                cmdAttachFiles.Visible = True

            Case "Hide Grid".Trim.ToUpper

                FSID.Enabled = False
                pnlSchedule.Style.Add("display", "none")
                SFSGrid.Style.Add("display", "none")
                PanelAdEditSFSdetail.Style.Add("display", "block")
                PanelAdEditSFSdetail.Style.Add("top", "50px")
                txtFind.Style.Add("display", "none")
                cmdFind.Style.Add("display", "none")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Fee_Schedule_Details.htm','false')")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Fee_Schedule_Details.htm','false');return false;")
                lnkClose.Text = "Return"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"
                txtFind.Visible = False
                lnkAttachFiles.Visible = False
                cmdAttachFiles.Visible = False
        End Select
    End Sub

    Protected Sub lnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkEmpProjFilters.Click
        ' ReturnURL is cleared before the filter window is opened. The window is told which text
        ' box it relates to.
        Session.Item("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "txtEmp")
    End Sub

    Protected Sub lnkActivityFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkActivityFilters.Click
        Session.Item("ReturnURL") = ""
        gp_OpenFilterWindow("ACTIVITY", Page, "txtActivity")
    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNext.Click, cmdNext.Click
        fp_MoveNext()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrevious.Click, cmdPrevious.Click
        fp_MovePrevious()
    End Sub
    ''' <summary>
    ''' Steps to the previous grid row and reloads the edit panel through the selection handler.
    ''' Nothing happens on the first row or in an empty grid.
    ''' </summary>
    Private Sub fp_MovePrevious()
        Dim recCount As Integer

        recCount = SFSGrid.Items.Count
        If recCount > 0 And SFSGrid.SelectedIndex > 0 Then
            SFSGrid.SelectedIndex -= 1
            SFSGrid_SelectedIndexChanged(Nothing, Nothing)

        End If
    End Sub
    ''' <summary>
    ''' Steps to the next grid row and reloads the edit panel. Nothing happens on the last row: with
    ''' 5 rows, index 4 stays put.
    ''' </summary>
    Private Sub fp_MoveNext()
        Dim recCount As Integer

        recCount = SFSGrid.Items.Count
        If recCount > 0 And SFSGrid.SelectedIndex < recCount - 1 Then
            SFSGrid.SelectedIndex += 1
            SFSGrid_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
        ' After an activity is entered, focus moves on to the classification box.
        txtAddComboItem.Focus()
    End Sub

    Protected Sub chkActiveSfs_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkActiveSfs.CheckedChanged
        ' Refills the dropdown with or without inactive schedules according to the checkbox. The
        ' first schedule is selected and the grid rebound.
        ff_FillFeeScheduleCombo()
    End Sub

    ''' <summary>
    ''' Lists the distinct priorities of the selected schedule in ascending order. Since
    ''' fp_DeleteRecord keeps them contiguous from 1, item index k corresponds to priority k+1,
    ''' which ff_UpdatePriorityNumber relies on.
    ''' </summary>
    Public Sub fp_PopulateCmboPriority(Optional ByVal pSelectedItem As String = "")
        Dim strSQL As String

        strSQL = "SELECT DISTINCT(PriorityNumber) FROM "
        strSQL = strSQL & "FeeScheduleDetail WHERE FSID = '" & ff_QuoteSqlText(FSID.SelectedValue) & "' ORDER by PriorityNumber ASC"

        ddPriorityNum.DataSource = gf_GetDataTable2(Session.Item("cnGlobal"), strSQL)
        ddPriorityNum.DataTextField = "PriorityNumber"
        ddPriorityNum.DataValueField = "PriorityNumber"
        ddPriorityNum.DataBind()

    End Sub

    ''' <summary>
    ''' Offers every distinct employee title and every classification already used in fee schedule
    ''' details. Jet excludes empty strings and other providers exclude NULLs, with the derived
    ''' table aliased as the syntax requires. A blank item comes first and "Add New ..." last; save
    ''' and update store that placeholder as NULL.
    ''' </summary>
    Public Sub fp_PopulateCmbClassification(Optional ByVal pSelectedItem As String = "")
        Dim strSQL As String

        If UCase(Session.Item("gs_DataProvider")) = "JET" Then
            'Populate the Classification Combo
            strSQL = "SELECT DISTINCT Classification FROM"
            strSQL = strSQL & " ("
            strSQL = strSQL & " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            strSQL = strSQL & " UNION "
            strSQL = strSQL & " SELECT DISTINCT Classification FROM FeeScheduleDetail"
            strSQL = strSQL & " )"
            strSQL = strSQL & " WHERE Classification <> ''"
        Else
            'Populate the Classification Combo
            strSQL = "SELECT DISTINCT tblTemp.Classification FROM"
            strSQL = strSQL & " ("
            strSQL = strSQL & " SELECT DISTINCT EmpTitle as Classification FROM Employee"
            strSQL = strSQL & " UNION "
            strSQL = strSQL & " SELECT DISTINCT Classification FROM FeeScheduleDetail"
            strSQL = strSQL & " ) as tblTemp"
            strSQL = strSQL & " WHERE Classification is not null"
        End If


        cmboClassification.DataSource = gf_GetDataTable2(Session.Item("cnGlobal"), strSQL)
        cmboClassification.DataTextField = "Classification"
        cmboClassification.DataValueField = "Classification"
        cmboClassification.DataBind()

        'Add a blank line at the top of the combo
        cmboClassification.Items.Insert(0, "")

        'Add text "Add New ..." at the end of the Combo
        cmboClassification.Items.Insert(cmboClassification.Items.Count, "Add New ...")

    End Sub

    Protected Sub cmdAttachFiles_Click(sender As Object, e As ImageClickEventArgs) Handles cmdAttachFiles.Click
        ' The image button reuses the link's handler, so both open the same attachment popup.
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub
End Class
