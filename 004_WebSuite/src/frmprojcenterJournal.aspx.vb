' Lists project journal notes filtered by client, client group, employee, employee group, project,
' project group, vendor, vendor group or several ticked projects, and lets the user add, edit,
' delete, print and link files to those notes. Page_Load checks the session and permission flags,
' fills the dropdowns and stores the security flags in session. It then either opens the new-note
' panel for a linked record (when a JType query value is present) or builds and binds the paged
' grid. Both grid queries call fp_SetDate, which leaves the date range in shared page fields, so
' it must run before those fields are read. Whether a save inserts or updates depends on the
' view-state flags fb_isNew and fb_isNewUpdate, together with Session("ls_JournalID") and
' ViewState("fo_NewlyAddedUpdatedID"). The SQL text is built by hand and varies with
' Session("gs_DataProvider"): quoted dates and + concatenation for "SQL", and # dates, &
' concatenation and {guid {...}} literals for the other providers.
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.IO

Partial Class ProjectCenter_frmprojcenterJournal
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Holds only the page of rows fetched by fp_PopulateProjectJournalGrid in the current request;
    ''' a new page instance is built for each request, so nothing carries over between postbacks.
    ''' </summary>
    Dim dt As DataTable = New DataTable
    ''' <summary>
    ''' Set only during the first load in Page_Load. As a plain field it is not kept across
    ''' requests, so on a postback it still holds the Integer default of 0 when
    ''' fp_PopulateProjectJournalGrid passes it to gf_GetDataTable.
    ''' </summary>
    Private fs_MaxRecords As Integer
    ''' <summary>
    ''' Set by grdProjectJournal_SortCommand just before it repopulates the grid. On every other
    ''' request it is empty, so the default "LastUpdated DESC" order applies.
    ''' </summary>
    Dim sortField As String = String.Empty
    ' True while the page is on a new note (New); fb_isNewUpdate once that note is saved, so that its next save updates it.
    ' Kept in the page's view state, as each user's page has its own.
    Private Property fb_isNew As Boolean
        Get
            ' A missing view-state entry reads as False, so a first request starts with neither
            ' flag set.
            Return ViewState("fb_isNew") IsNot Nothing AndAlso CBool(ViewState("fb_isNew"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_isNew") = value
        End Set
    End Property
    Private Property fb_isNewUpdate As Boolean
        Get
            ' Same default rule as fb_isNew: no entry means False.
            Return ViewState("fb_isNewUpdate") IsNot Nothing AndAlso CBool(ViewState("fb_isNewUpdate"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_isNewUpdate") = value
        End Set
    End Property
    ''' <summary>
    ''' Written only by fp_SetDate and read right after it by fnGetQuery and
    ''' fp_PopulateProjectJournalGrid. They are plain fields, so each query builder must call
    ''' fp_SetDate itself rather than rely on an earlier request.
    ''' </summary>
    Dim ls_tempdatefrom, ls_tempdateto As String

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Runs before any control event. It ends the response early on an expired session or a missing
    ''' journal permission, so no handler runs in those cases.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A session whose stored ID no longer matches the live session ID is treated as expired.
        ' Response.End stops the page here.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The main-menu permission flag is checked before any data is loaded.
        If Session("MainSecurity_PROJECTJOURNAL") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)
        Page.Title = Session("gs_Project_CusLabels_0") & " Journal"


        ' The initial setup below runs only on the first GET. Postbacks rely on view state for the
        ' dropdown contents and on session for the security flags.
        If Not Page.IsPostBack Then
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_FillDDJournal()
            gp_FillDateDropdowns(ddFromMonth, ddFromDay, ddFromYear, True)
            gp_FillDateDropdowns(ddToMonth, ddToDay, ddToYear, True)
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, True)
            ' Order matters here. The two security readers fill the session flags that
            ' fp_ImplementProjectJournalSecurity reads next, and they set
            ' giProject_SkipEmployeeControl, which fp_FillProjectID and fnGetQuery later use to
            ' decide whether to join EmployeeControl.
            fp_GetProjectJournalSecurity(Session("gs_UserID").ToString)
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectJournalSecurity()
            fp_SetCustomLabels()
            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)

            ' A project handed over from the project center preselects that project. Index 4 is
            ' the project entry in the list order built by fp_SetCustomLabels. The same session
            ' value later stops fp_GetLastUserInfo from overwriting this choice.
            If Session("ProjectID_projcenter") IsNot Nothing Then
                txtProjectID.Text = Server.HtmlDecode(Session("ProjectID_projcenter"))
                ddViewBy.SelectedIndex = 4
            End If

            ' Opened for a record linked to another screen: the list panel is swapped for the
            ' new-note panel at the same position. fp_fillControls then loads or prepares the note
            ' for ProjID, jLinkID and JType.
            If Request.QueryString("JType") IsNot Nothing Then
                pnlProjJournal1.Visible = False
                pnlNewProjJoornal.Visible = True
                pnlNewProjJoornal.Style("left") = pnlProjJournal1.Style("left")
                pnlNewProjJoornal.Style("top") = pnlProjJournal1.Style("top")
                fp_fillControls(Server.HtmlDecode(Request.QueryString("ProjID") & ""), Session("gs_UserID").ToString & "", Request.QueryString("jLinkID") & "", Request.QueryString("JType") & "")

            ElseIf Request.QueryString("ViewBy") IsNot Nothing Then
                ' Opened from another screen with a ViewBy index. The range starts at today, and
                ' the index is applied as a number, so a value that is not numeric or is out of
                ' range throws.
                fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
                fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)
                ddViewBy.SelectedIndex = CInt(Request.QueryString("ViewBy"))
                fp_FillProjectID()
                fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex, False)

                ' Only the multi-project view (index 8) keeps the tick-list panel as it is; every
                ' other view shows the single ID box and lookup button.
                If ddViewBy.SelectedIndex <> 8 Then
                    PanList.Visible = False
                    txtProjectID.Visible = True
                    lstProjID.Visible = True
                End If
                ' Remembered so that fp_NavigateToHome calls LogoutNavigator(true) when this page
                ' is closed.
                Session("PJOpenedFrom") = "Project"

            Else

                ' Default entry: the range starts at today, and then the user's saved filters, if
                ' there are any, replace these values.
                fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
                fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)   'PJ customize 1/9/2010
                If Session("ProjectID_projcenter") Is Nothing Then
                    fp_GetLastUserInfo()
                End If
                fp_FillProjectID()
                fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex, False)
            End If
            ' A double-click on the report list posts back with lstReporttypes as the source and
            ' the chosen value as the argument. The postback branch below catches this.
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
            ' Delete stays off until a grid row is selected;
            ' grdProjectJournal_SelectedIndexChanged turns it on.
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False

        Else
            ' A postback raised by the report-list double-click prints the report named by the
            ' event argument rather than the list's current selection.
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                fp_PrintReport(Request.Form(postEventArgumentID))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Binds the journal-type dropdown to the active ProjectJournaltype rows ordered by JType. The
    ''' value is JType and the text is Description. fp_fillControls sets SelectedIndex to JType - 1,
    ''' which lines up only while the active types are numbered 1, 2, 3 and so on without gaps.
    ''' </summary>
    Private Sub fp_FillDDJournal()
        Dim l_Dt_ChrgTypes As DataTable = Nothing
        Dim l_Dr_Temp As DataRow = Nothing
        ddJournalType.DataValueField = "JType"
        ddJournalType.DataTextField = "Description"
        l_Dt_ChrgTypes = gf_GetDataTable(Session("CnGlobal"), "Select Description, JType from ProjectJournaltype where isInActive=0 order by JType", 1, 10, Session("MaximumRecords"), True)


        ' Rows 6 to 9 (the seventh to tenth types by JType order) take their text from session
        ' custom labels, so the query must return at least ten rows or this line throws.
        ' grdProjectJournal_ItemDataBound relabels the same four types in the grid by matching
        ' their stored descriptions.
        l_Dt_ChrgTypes.Rows(6)("Description") = Session("TECustomLabel")
        l_Dt_ChrgTypes.Rows(7)("Description") = Session("ELCustomLabel")
        l_Dt_ChrgTypes.Rows(8)("Description") = Session("VNDRCustonLabel") & " Bill"
        l_Dt_ChrgTypes.Rows(9)("Description") = Session("PurchaseOrder_CustomLabel")
        ddJournalType.DataSource = l_Dt_ChrgTypes
        ddJournalType.DataBind()

    End Sub
    ''' <summary>
    ''' Builds the lookup list for the current ViewBy choice. Every case returns a ProjectID column,
    ''' aliased where needed, and an ID column shaped "code |. name". li_WScope and li_OrderBy are
    ''' passed to frmList.aspx as txtBx and ReqObj. A second query fills the project list for the
    ''' new-note panel and the multi-project tick grid. Any exception is swallowed, leaving the
    ''' controls as they were.
    ''' </summary>
    Private Sub fp_FillProjectID()
        Dim ldt_ProjectIDnew As DataTable
        Dim li_WScope As Integer
        Dim li_OrderBy As Integer
        Dim ls_Select As String
        Dim ls_FilterNames As String

        Try
            Select Case ddViewBy.SelectedIndex
                Case 0
                    ' On the "SQL" provider, coalesce turns a null name into an empty string, so a
                    ' client with no first name still shows "ID |. ". Other providers use &
                    ' concatenation.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  ClientID AS ProjectID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                    Else
                        ls_Select = "SELECT ClientID AS ProjectID, ClientID & "" |. "" & ClientFName  as ID "
                    End If
                    ls_Select = ls_Select & " FROM Client WHERE Status = 'Active';"
                    li_WScope = 5  'Client control
                    li_OrderBy = 0
                Case 1
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  CGID AS ProjectID, CGID + ' |. ' + coalesce(CGName,'')  as ID "
                    Else
                        ls_Select = "SELECT CGID AS ProjectID, CGID & "" |. "" & CGName  as ID "
                    End If
                    ls_Select = ls_Select & " FROM ClientGroup WHERE IsInActive = 0;"
                    li_WScope = 10
                    li_OrderBy = 0
                Case 2
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        ls_Select = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    ls_Select = ls_Select & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                    li_WScope = 1
                    li_OrderBy = 0
                Case 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        ls_Select = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If

                    ls_Select = ls_Select & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"
                    li_WScope = 6
                    li_OrderBy = 0
                Case 4
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        ls_Select = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End If
                    ls_Select = ls_Select & " FROM Project "
                    ' With employee control in force (skip flag False, security on, user not
                    ' SUPERVISOR), the inner join limits the list to projects tied to this user in
                    ' EmployeeControl with ControlType 1.
                    If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        ls_Select += (" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC ")
                        ls_Select += (" ON Project.ProjectID = EC.ControlID ")
                    End If
                    ls_Select = ls_Select & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "
                    ' The per-user PROJ_FILTERS setting is pasted verbatim into IN(...), so its
                    ' items must already be SQL literals. A trailing comma is cut first:
                    ' "'P1','P2'," becomes "'P1','P2'". An empty setting adds no filter.
                    ls_FilterNames = gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If ls_FilterNames.EndsWith(",") Then
                        ls_FilterNames = ls_FilterNames.Substring(0, ls_FilterNames.Length - 1)
                    End If
                    If ls_FilterNames <> "" Then
                        ls_Select = ls_Select & " AND ProjectID IN(" & ls_FilterNames & ") "
                    End If
                    ls_Select = ls_Select & " ORDER BY ProjectID;"
                    li_WScope = 1
                    li_OrderBy = 1  'Project control
                ' Project groups are listed without any employee-control restriction.
                Case 5
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  PGID AS ProjectID, PGID + ' |. ' + coalesce(PGName,'')  as ID "
                    Else
                        ls_Select = "SELECT PGID AS ProjectID, PGID & "" |. "" & PGName  as ID "
                    End If

                    ls_Select = ls_Select & " FROM ProjectGroup WHERE IsInActive = 0;"
                    li_WScope = 9  'Project group control
                    li_OrderBy = 0
                ' Same Employee table as case 2, but with IsSub=-1 (the vendor rows) and a
                ' different ReqObj value for the pop-up list.
                Case 6
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        ls_Select = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    ls_Select = ls_Select & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"
                    li_WScope = 1
                    li_OrderBy = 2
                Case 7
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        ls_Select = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If
                    ls_Select = ls_Select & " From EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=-1;"
                    li_WScope = 26
                    li_OrderBy = 0
                ' The multi-project view builds the same restricted project query as case 4. The
                ' tick grid itself is bound further down from the second, unrestricted query.
                Case 8
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_Select = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        ls_Select = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End If
                    ls_Select = ls_Select & " FROM Project "
                    If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        ls_Select += (" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC ")
                        ls_Select += (" ON Project.ProjectID = EC.ControlID ")
                    End If
                    ls_Select = ls_Select & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "
                    ls_FilterNames = gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If ls_FilterNames.EndsWith(",") Then
                        ls_FilterNames = ls_FilterNames.Substring(0, ls_FilterNames.Length - 1)
                    End If
                    If ls_FilterNames <> "" Then
                        ls_Select = ls_Select & " AND ProjectID IN(" & ls_FilterNames & ") "
                    End If
                    ls_Select = ls_Select & " ORDER BY ProjectID;"
                    li_WScope = 1
                    li_OrderBy = 1
            End Select
            ' The lookup button opens frmList.aspx in a pop-up that writes back into txtProjectID.
            ' It also sets the Hidden2 field to 1 on the client.
            lstProjID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & li_WScope & "&ReqObj=" & li_OrderBy & "&reqtextbxName=txtProjectID&flts=True&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
            ldt_ProjectIDnew = gf_GetDataTable(Session("CnGlobal"), ls_Select, 1, 10, Session("MaximumRecords"), True)
            ' Kept in session for later lookups against this view's list.
            Session("ProjectJournalTableAjax") = ldt_ProjectIDnew
            ' ddViewBy items use their label as the value, so the caption follows the custom
            ' labels, for example "Client ID:".
            lblProjectID.Text = ddViewBy.SelectedValue & " ID:"
            ' The second query lists every project whose status is neither Main nor Inactive, with
            ' no employee control and no PROJ_FILTERS. It feeds both the new-note project lookup
            ' and the multi-project tick grid.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_Select = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                ls_Select = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
            End If
            ls_Select = ls_Select & " FROM Project "
            ls_Select = ls_Select & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "
            ls_Select = ls_Select & " ORDER BY ProjectID;"
            lstNewProjID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjID&flts=false&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
            ldt_ProjectIDnew = gf_GetDataTable(Session("CnGlobal"), ls_Select, 1, 10, Session("MaximumRecords"), True)
            ' This is the session table name that the txtProjID onkeyup script passes to GetItems
            ' in Page_PreRender.
            Session("NewProjectJournalTableAjax") = ldt_ProjectIDnew
            gridProjectList.DataSource = ldt_ProjectIDnew
            gridProjectList.DataBind()
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Restores the filters that fp_SaveDisplaySettings stored as one comma-separated string. The
    ''' fields are, in order: ID, journal type index, period index, rows index, active flag as CInt
    ''' (-1 or 0), from date, to date, and ViewBy index. The string is applied only when it holds at
    ''' least eight fields. The default "0" has a single field, so a user with no saved settings
    ''' keeps the page defaults.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        'When a user logs on, last used filters and journal type are retrieved from database. 
        'They will be saved againg when user logouts or refresh the journal page.
        Dim ar_filters() As String
        Dim ls_FiltersArray As String
        Dim ls_UserID As String
        Dim ldt_FromDate As Date
        Try
            ls_UserID = UCase(Session("gs_UserID"))

            Try
                ' A failed read falls back to the same "0" default, so nothing is restored.
                ls_FiltersArray = gf_GetSettings(Session("cnGlobal"), "ProjectJ_Settings", "0", True, ls_UserID)
            Catch ex As Exception
                ls_FiltersArray = "0"
            End Try

            ar_filters = Split(ls_FiltersArray, ",")
            ' UBound > 6 means eight or more items. A saved project ID that contains a comma
            ' shifts every later field by one.
            If UBound(ar_filters) > 6 Then
                txtProjectID.Text = ar_filters(0)
                ddJournalType.SelectedIndex = ar_filters(1)
                ddPeriod.SelectedIndex = ar_filters(2)
                ddRows.SelectedIndex = ar_filters(3)
                ' The saved active flag is "-1" or "0"; CInt gives -1 or 0, which convert to True
                ' and False.
                chkActiveJournals.Checked = CInt(ar_filters(4))

                ' The dates were written with CStr(Date) and are read back by implicit conversion,
                ' so both sides depend on the same culture format.
                ldt_FromDate = ar_filters(5)
                ddFromDay.SelectedValue = ldt_FromDate.Day
                ddFromMonth.SelectedValue = ldt_FromDate.Month
                ddFromYear.SelectedValue = ldt_FromDate.Year

                ldt_FromDate = ar_filters(6)
                ddToDay.SelectedValue = ldt_FromDate.Day
                ddToMonth.SelectedValue = ldt_FromDate.Month
                ddToYear.SelectedValue = ldt_FromDate.Year

                ddViewBy.SelectedIndex = ar_filters(7)
                lblProjectID.Text = ddViewBy.SelectedValue & " ID:"
            End If

            ' View index 8 swaps the single ID box for the multi-project tick panel. This runs
            ' even when no settings were restored.
            If ddViewBy.SelectedIndex = 8 Then
                PanList.Visible = True
                txtProjectID.Visible = False
                lstProjID.Visible = False
            Else
                PanList.Visible = False
                txtProjectID.Visible = True
                lstProjID.Visible = True
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes the current filters, in the field order fp_GetLastUserInfo expects, to the per-user
    ''' ProjectJ_Settings setting. Errors are rethrown, so a failure here stops the close handlers
    ''' before they navigate away.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        'The last used filters and journal type will be saved.
        Dim ls_UserID As String
        Dim ldt_todate As Date
        Dim ldt_fromdate As Date

        Dim ls_filters As String
        Try
            ls_UserID = Session("gs_UserID").ToUpper
            ls_filters = txtProjectID.Text.Trim
            ls_filters += "," & CStr(ddJournalType.SelectedIndex)
            ls_filters += "," & CStr(ddPeriod.SelectedIndex)
            ls_filters += "," & CStr(ddRows.SelectedIndex)
            ' CInt(True) is -1, so a checked box is stored as "-1".
            ls_filters += "," & CStr(CInt(chkActiveJournals.Checked))
            ldt_fromdate = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            ldt_todate = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            ls_filters += "," & CStr(ldt_fromdate)
            ls_filters += "," & CStr(ldt_todate)
            ls_filters += "," & CStr(ddViewBy.SelectedIndex)
            gf_WriteSettings(Session("cnGlobal"), "ProjectJ_Settings", ls_filters, True, ls_UserID)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the new-note panel at 555 px and steps each button 40 px to the right of the one
    ''' before. Mid(..., 1, IndexOf("px")) strips the unit: "424px" gives 424, plus 40 gives "464px"
    ''' for Save, and then "504px" for Close.
    ''' </summary>
    Private Sub fp_AllignControls()
        pnlNewProjJoornal.Width = Unit.Pixel(555)
        Panel1.Width = pnlNewProjJoornal.Width
        panel2.Width = Panel1.Width
        txtNewJournalNote.Width = panel2.Width
        cmdNewJournalHelp.Style("left") = "424px"
        lnkNewJournalHelp.Style("left") = cmdNewJournalHelp.Style("left")
        cmdNewJournalSave.Style("left") = CDbl(Mid(cmdNewJournalHelp.Style("left"), 1, cmdNewJournalHelp.Style("left").IndexOf("px"))) + 40 & "px"
        lnkNewJournalSave.Style("left") = cmdNewJournalSave.Style("left")
        cmdNewJournalClose.Style("left") = CDbl(Mid(cmdNewJournalSave.Style("left"), 1, cmdNewJournalSave.Style("left").IndexOf("px"))) + 40 & "px"
        lnkNewJournalClose.Style("left") = cmdNewJournalClose.Style("left")
        chkNewJournalActive.Style("left") = "490px"
    End Sub

    ''' <summary>
    ''' Turns the ddPeriod choice into the shared from/to strings and shows the custom date panel
    ''' only for "Custom". A period not listed here leaves both fields as they already were in this
    ''' request. The last two lines pass both values through MakeUSDATE before any query uses them.
    ''' </summary>
    Private Sub fp_SetDate()
        Dim lsPeriod As String
        Dim ld_Month As Date
        Dim ls_tempdate As String
        Dim i As Short
        pnlFromTo.Visible = False
        lsPeriod = ddPeriod.SelectedValue.Trim
        Select Case lsPeriod
            Case "This Month"
                ls_tempdatefrom = Now.ToString
                ls_tempdateto = Now.ToString
                ' Subtracting (day of month - 1) days reaches the 1st: on the 17th, i is 16.
                ' Adding one month and taking away one day then gives the last day of the month.
                ' The current time of day is kept on both values.
                i = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom))) - 1
                ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * i, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
            Case "Last Month"
                ' One month back from the 31st lands on the last day of the shorter month, and the
                ' same day-1 subtraction still reaches its 1st.
                ls_tempdatefrom = DateAdd(DateInterval.Month, -1, Now).ToString
                ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString
                i = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom))) - 1
                ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * i, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
            ' From a fixed early date through the last day of the previous month. The literal's
            ' format differs by provider.
            Case "As of Last Month"
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_tempdatefrom = "Jan 01 1900"
                Else
                    ls_tempdatefrom = "1/1/1900"
                End If
                ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString
                i = Val(DatePart(DateInterval.Day, CDate(ls_tempdateto))) - 1
                ls_tempdateto = DateAdd(DateInterval.Day, -1 * i, CDate(ls_tempdateto))
                ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdateto))
                ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
            ' Fixed wide bounds stand in for an open range, written in each provider's
            ' date-literal style.
            Case "All"
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_tempdatefrom = "Jan 01 1900"
                    ls_tempdateto = "Jan 01 2099"
                Else
                    ls_tempdatefrom = "1/1/1900"
                    ls_tempdateto = "1/1/2099"
                End If
            Case "Custom"
                pnlFromTo.Visible = True
                ls_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
                ls_tempdateto = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)

        End Select
        ls_tempdatefrom = MakeUSDATE(ls_tempdatefrom, False)
        ls_tempdateto = MakeUSDATE(ls_tempdateto, False)

    End Sub

    ''' <summary>
    ''' Selects by value, so the lists must hold unpadded numbers such as "7" rather than "07". A
    ''' value not in a list makes the DropDownList throw.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    ''' <summary>
    ''' Builds the row query for the grid. It takes notes whose project has status Main or Active
    ''' and that match the ViewBy filter, joins ProjectJournaltype for the description, and limits
    ''' them to the fp_SetDate range and, when asked, to active notes. fp_PopulateProjectJournalGrid
    ''' repeats the same filter in its COUNT query, so a change to one filter must be made in both
    ''' for the pager count to match.
    ''' </summary>
    Private Function fnGetQuery() As String
        Dim strSQL As String
        Dim Date1 As String
        Dim Date2 As String
        Dim Selected As Integer
        Dim i As Integer
        Dim ls_IDs As String

        strSQL = "SELECT ProjectJournal.JournalID,jDate, EmployeeID,Notes"
        strSQL &= " ,LinkID,Status,ProjectJournal.LastUpdated,ProjectJournaltype.Description FROM ProjectJournal,ProjectJournaltype WHERE ProjectID "
        strSQL = strSQL & "IN(SELECT ProjectID FROM Project "

        ' Same employee-control rule as in fp_FillProjectID, applied to the project subquery.
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            strSQL += (" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC ")
            strSQL += (" ON Project.ProjectID = EC.ControlID ")
        End If

        strSQL = strSQL & "WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "
        If ddViewBy.SelectedIndex = 0 Then
            ' Each filter value has its single quotes doubled so it stays inside the SQL string
            ' literal.
            strSQL = strSQL & "ClientID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
        ElseIf ddViewBy.SelectedIndex = 1 Then
            strSQL = strSQL & "ClientID IN(SELECT ClientID FROM ClientGroup WHERE CGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
        ElseIf ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 6 Then
            strSQL = strSQL & "EmployeeID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
        ElseIf ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 7 Then
            strSQL = strSQL & "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
        ElseIf ddViewBy.SelectedIndex = 4 Then
            ' With child notes ticked, the match covers the project plus projects up to three
            ' levels below it: those whose parent is the project, those whose parent is one of its
            ' children, and those whose parent is one of its grandchildren.
            strSQL = strSQL & "(ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
            If chkShowChildProjectNotes.Checked Then
                strSQL = strSQL & " OR  ProjectID IN( "
                strSQL = strSQL & "Select ProjectID  FROM Project  WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project  WHERE ParentProjectID IN (SELECT projectid "
                strSQL = strSQL & "FROM Project   WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
                strSQL = strSQL & " OR  ParentProjectID IN (SELECT ProjectID  FROM Project"
                strSQL = strSQL & " WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                strSQL = strSQL & " OR  ParentProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                strSQL = strSQL & "))"
            Else
                strSQL = strSQL & ")) "
            End If
        ElseIf ddViewBy.SelectedIndex = 5 Then
            strSQL = strSQL & "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail WHERE PGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
        ElseIf ddViewBy.SelectedIndex = 8 Then
            ls_IDs = ""
            Selected = 0
            ' Gathers the ticked rows of the tick grid, taking cell 1 as the project ID. Two ticks
            ' on A and B give "'A', 'B', ", which is then cut at the last comma to "'A', 'B'".
            For i = 0 To gridProjectList.Items.Count - 1
                If (CType(gridProjectList.Items.Item(i).Cells(0).FindControl("chkSelect"), CheckBox).Checked = True) Then
                    ls_IDs = ls_IDs & "'" & gridProjectList.Items(i).Cells(1).Text.Trim.Replace("'", "''") & "', "
                    Selected = Selected + 1
                End If
            Next
            If Selected > 0 Then
                ls_IDs = ls_IDs.Substring(0, ls_IDs.LastIndexOf(","))
            End If
            ' With nothing ticked, IN('') is used so only a blank ProjectID could match, and the
            ' count box is cleared.
            If Selected = 0 Then
                ls_IDs = "''"
                txtMultiProjectIDS.Text = ""
            Else
                txtMultiProjectIDS.Text = CStr(Selected) & " Item(s) Selected"
                HiddenMultiProjectCountField.Value = CStr(Selected)
            End If
            strSQL = strSQL & "ProjectID IN(" & ls_IDs & " )) "
        End If
        ' This opening parenthesis closes after the date test, keeping the type join and the date
        ' range together.
        strSQL += " AND (ProjectJournaltype.JType=ProjectJournal.jType"
        ' Must run before Date1 and Date2 are read, because it is what fills the shared fields.
        fp_SetDate()
        Date1 = ls_tempdatefrom
        Date2 = ls_tempdateto
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = strSQL & " AND (ProjectJournal.JDate Between '" & Date1 & "' And '" & Date2 & "'))  "
        Else
            strSQL = strSQL & " AND (ProjectJournal.JDate Between #" & Date1 & "# And #" & Date2 & "# )) "
        End If

        ' Status is stored as -1 or 0 (CInt of a checkbox), so "<> 0" keeps active notes only.
        If chkActiveJournals.Checked = True Then
            strSQL = strSQL & " AND ProjectJournal.Status<> 0"
        End If

        fnGetQuery = strSQL
    End Function

    ''' <summary>
    ''' Prepares the new-note panel for a note tied to another record: the project and employee are
    ''' fixed and the type dropdown is locked. For types 1-3 and 5-9, fp_open_reader loads the note
    ''' with the same LinkID and JType if there is one (edit mode) or starts a blank note dated
    ''' today (new mode). Type 4 always starts a new note. Save buttons follow the update or add
    ''' permission to match the mode chosen.
    ''' </summary>
    Private Sub fp_fillControls(ByVal ls_ProjectID As String, _
    ByVal ls_EmployeeID As String, ByVal ls_linkID As String, ByVal Jtype As String)
        ' CInt throws on a JType that is not numeric, before any control is changed after this
        ' point.
        Dim ls_journaltype As Integer = CInt(Jtype)
        Dim strsql As String = String.Empty
        txtProjID.Text = ls_ProjectID
        txtProjID.Enabled = False
        lstNewProjID.Enabled = False
        txtEmployee.Text = ls_EmployeeID
        ' Cleared so that only a note found by fp_open_reader, or one saved later, sets the
        ' journal ID that a later update targets.
        Session("ls_JournalID") = ""
        ls_linkID = ls_linkID.Replace("'", "''")
        Select Case ls_journaltype
            Case 1
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=1"
                fp_open_reader(strsql)
            Case 2
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=2"
                fp_open_reader(strsql)
            Case 3
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=3"
                fp_open_reader(strsql)
            Case 4
                fb_isNewUpdate = False
                Me.cmbDay.SelectedValue = Today.Day
                Me.cmbMonth.SelectedValue = Today.Month
                gf_HandleMissingComboItem(cmbYear, Today.Year)
                Me.cmbYear.SelectedValue = Today.Year
                fb_isNew = True
                fb_isNewUpdate = False
            Case 5
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=5"
                fp_open_reader(strsql)
            Case 6
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=6"
                fp_open_reader(strsql)

            Case 7
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=7"
                fp_open_reader(strsql)
            Case 8
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=8"
                fp_open_reader(strsql)
            Case 9
                strsql = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                strsql += " AND jTYPE=9"
                fp_open_reader(strsql)
        End Select
        ' Relies on the type list being ordered 1, 2, 3... by JType (see fp_FillDDJournal). Type 4
        ' selects index 3.
        ddJournalType.SelectedIndex = CInt(ls_journaltype) - 1
        ddJournalType.Enabled = False
        If fb_isNewUpdate Then
            cmdNewJournalSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowUpdate_ProjectJournal")
        Else
            cmdNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
        End If

    End Sub
    ''' <summary>
    ''' Runs the lookup on the shared session connection and reads only the first matching row. A
    ''' match fills the note text, active box and date, records its JournalID in both session and
    ''' view state, enables file linking and sets update mode. No match resets to today in new mode.
    ''' </summary>
    Private Sub fp_open_reader(ByVal strsql As String)
        Dim myCmd As OleDbCommand = New OleDbCommand(strsql, Session("CnGlobal"))

        ' Create DataReader and Execute Command 
        Dim dr As OleDbDataReader = myCmd.ExecuteReader()
        If dr.HasRows Then
            dr.Read()
            ' Stored notes pass through CRTF2Text before display; an empty value stays empty.
            Me.txtNewJournalNote.Text = IIf((dr("Notes") & "") = "", "", CRTF2Text(dr("Notes") & ""))
            ' Status is parsed as an integer, so -1 or 1 ticks the box and 0 clears it. An empty
            ' value makes Parse throw.
            Me.chkNewJournalActive.Checked = Integer.Parse(dr("Status") & "")
            Dim ldt_date As Date
            ldt_date = dr("JDate") & ""
            Me.cmbMonth.SelectedValue = ldt_date.Month
            Me.cmbDay.SelectedValue = ldt_date.Day
            gf_HandleMissingComboItem(cmbYear, ldt_date.Year)
            Me.cmbYear.SelectedValue = ldt_date.Year
            ' Session("ls_JournalID") is the key that fp_SaveRecord's new-note update uses when
            ' there is no link ID, and the view-state copy lets fp_AttachFileNew open file linking
            ' for this note.
            Session("ls_JournalID") = dr("JournalID").ToString

            'added 10/20/2006
            Me.ViewState("fo_NewlyAddedUpdatedID") = dr("JournalID").ToString
            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True
            fb_isNewUpdate = True
            dr.Close()
        Else
            dr.Close()
            fb_isNewUpdate = False
            Me.cmbDay.SelectedValue = Today.Day
            Me.cmbMonth.SelectedValue = Today.Month
            gf_HandleMissingComboItem(cmbYear, Today.Year)
            Me.cmbYear.SelectedValue = Today.Year
            fb_isNew = True
            fb_isNewUpdate = False
        End If

    End Sub
    ''' <summary>
    ''' Loads the five journal permissions into session. All start as allowed. When security is on
    ''' and the user is not SUPERVISOR, the screen's pipe-separated setting string is read, and each
    ''' digit in positions 0-4 can switch one permission off. A 0 in the first position ends the
    ''' response with the permission message.
    ''' </summary>
    Private Sub fp_GetProjectJournalSecurity(ByVal UID As String)
        Dim periods As Short
        Dim bytSecSettings(5) As Byte
        Dim ls_PermissionString As String
        Dim bytSecuritySetting As Short
        Try
            'by default all security is 'on' 
            Session("AllowToUse_ProjectJournal") = True
            Session("AllowUpdate_ProjectJournal") = True
            Session("AllowDelete_ProjectJournal") = True
            Session("AllowAddNew_ProjectJournal") = True
            Session("AllowPrint_ProjectJournal") = True

            ' Assigning the string "1" to a Byte element converts it to 1, so every slot defaults
            ' to allowed.
            For bytSecuritySetting = 0 To bytSecSettings.Length - 1
                bytSecSettings(bytSecuritySetting) = "1"
            Next bytSecuritySetting

            If Session("gb_SecurityOn") = True And Not UID.ToUpper = "SUPERVISOR" Then
                ls_PermissionString = gf_GetSecuritySettings(42, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)

                ' ELIM || FOR NON-SELECTED BOXES... ASSUME BOX IS 1(WHICH IS 'ON' OR SELECTED) IF NO VALUE IS FOUND
                ls_PermissionString = ls_PermissionString.Replace("||", "|1|")
                ls_PermissionString = ls_PermissionString.Replace("||", "|1|")
                ls_PermissionString = ls_PermissionString.Replace("||", "|1|")

                'MAKE SURE EACH SECURITY SETTING IS A '1' OR A '0'. IF NOT, THEN MAKE IT A '1'
                If Left(ls_PermissionString, 1) = "|" Then
                    ' Drops the first and last characters, the outer pipes: "|1|0|1|" becomes
                    ' "1|0|1".
                    ls_PermissionString = Mid(ls_PermissionString, 2, ls_PermissionString.Length - 2)
                End If

                ' MAKE UP AN ARRAY(SECTION) FOR THE SECURITY SETTINGS OF THIS SCREEN
                For bytSecuritySetting = 0 To Len(Trim(ls_PermissionString)) - 1 Step 2

                    Try
                        bytSecSettings(periods) = "1"
                    Catch
                    End Try

                    Try
                        bytSecSettings(periods) = CByte(ls_PermissionString.Substring(bytSecuritySetting, 1))
                    Catch
                    End Try
                    periods = periods + 1
                Next bytSecuritySetting

                ' Slot mapping: 0 use, 1 update, 2 delete, 3 print, 4 add new.
                If bytSecSettings(0) = "0" Then Session("AllowToUse_ProjectJournal") = False
                If Session("AllowToUse_ProjectJournal") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If bytSecSettings(1) = "0" Then Session("AllowUpdate_ProjectJournal") = False
                If bytSecSettings(2) = "0" Then Session("AllowDelete_ProjectJournal") = False
                If bytSecSettings(4) = "0" Then Session("AllowAddNew_ProjectJournal") = False
                If bytSecSettings(3) = "0" Then Session("AllowPrint_ProjectJournal") = False

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Copies the session permissions onto the toolbar. The main Save follows the update
    ''' permission, while the new-note Save follows the add permission; fp_fillControls later
    ''' switches the new-note Save to the update permission when it opens an existing note.
    ''' </summary>
    Private Sub fp_ImplementProjectJournalSecurity()
        Try
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
            cmdPrint.Enabled = Session("AllowPrint_ProjectJournal")
            lnkPrint.Enabled = Session("AllowPrint_ProjectJournal")
            cmdNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Applies session custom labels to captions and rebuilds ddViewBy. The nine items are added in
    ''' the order 0-8 that every Select Case and SelectedIndex test in this page depends on, so
    ''' adding or reordering an item shifts them all. Items are added as plain strings, so each
    ''' value equals its text.
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            ' Column 4 of the grid shows the employee; its header follows the custom employee
            ' label only when one is set.
            grdProjectJournal.Columns.Item(4).HeaderText = Session("gs_Employee_CusLabels_0") & " ID:"
            lblEmployee.Text = Session("gs_Employee_CusLabels_0") & " ID:"
        End If

        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        lblProjID.Text = Session("gs_Project_CusLabels_0") & " ID:"

        ddViewBy.Items.Clear()
        ddViewBy.Items.Add(Session("Client_CustomLabel"))
        ddViewBy.Items.Add(Session("Client_CustomLabel") & " Group")
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("VNDRCustonLabel"))
        ddViewBy.Items.Add(Session("VNDRCustonLabel") & " Group")
        ddViewBy.Items.Add("Multiple " & Session("gs_Project_CusLabels_0"))
    End Sub

    ''' <summary>
    ''' Refreshes the journal grid for one page. It sets the page index and size, removes rows whose
    ''' LinkID ends in "{}", counts the matching notes for the pager, resets the note editor and the
    ''' Delete/Save buttons, then fetches the page through fnGetQuery and binds it. Any exception is
    ''' swallowed, leaving the grid as it was.
    ''' </summary>
    Public Sub fp_PopulateProjectJournalGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)

        Dim varMax As String
        Dim ldv_proj As DataView
        Dim ls As String
        Dim cm As OleDbCommand
        Dim iRowCount As Integer
        Dim ls_Date1 As String
        Dim ls_Date2 As String
        Try
            If PageNumber = 0 Then
                grdProjectJournal.CurrentPageIndex = 0
            Else
                grdProjectJournal.CurrentPageIndex = PageNumber
            End If
            ' Rows per page follow ddRows, so that list's values must be numeric.
            grdProjectJournal.PageSize = CInt(ddRows.SelectedValue)
            Dim ls_IDs As String
            Dim i As Integer
            Dim Selected As Integer
            ' Runs on every grid load: any journal row whose LinkID ends with "{}" is deleted
            ' first.
            ls = "DELETE FROM ProjectJournal WHERE LinkID Like '%{}'"
            gf_ExecuteQuery(Session("cnGlobal"), ls)
            ' Repeats fnGetQuery's filter without the type join and without the employee-control
            ' join.
            ls = "SELECT COUNT(*) FROM ProjectJournal Where ProjectID "
            ls = ls & "IN(SELECT ProjectID FROM Project WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "
            If ddViewBy.SelectedIndex = 0 Then
                ls = ls & "ClientID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
            ElseIf ddViewBy.SelectedIndex = 1 Then
                ls = ls & "ClientID IN(SELECT ClientID FROM ClientGroup WHERE CGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            ElseIf ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 6 Then
                ls = ls & "EmployeeID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
            ElseIf ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 7 Then
                ls = ls & "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            ElseIf ddViewBy.SelectedIndex = 4 Then
                ls = ls & "(ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "' "
                If chkShowChildProjectNotes.Checked Then
                    ls = ls & " OR  ProjectID IN( "
                    ls = ls & "Select ProjectID  FROM Project  WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project  WHERE ParentProjectID IN (SELECT projectid "
                    ls = ls & "FROM Project   WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
                    ls = ls & " OR  ParentProjectID IN (SELECT ProjectID  FROM Project"
                    ls = ls & " WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                    ls = ls & " OR  ParentProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                    ls = ls & "))"
                Else
                    ls = ls & ")) "
                End If
            ElseIf ddViewBy.SelectedIndex = 5 Then
                ls = ls & "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail WHERE PGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            ElseIf ddViewBy.SelectedIndex = 8 Then
                ls_IDs = ""
                Selected = 0
                For i = 0 To gridProjectList.Items.Count - 1
                    If (CType(gridProjectList.Items.Item(i).Cells(0).FindControl("chkSelect"), CheckBox).Checked = True) Then
                        ls_IDs = ls_IDs & "'" & gridProjectList.Items(i).Cells(1).Text.Trim.Replace("'", "''") & "', "
                        Selected = Selected + 1
                    End If
                Next
                If Selected > 0 Then
                    ls_IDs = ls_IDs.Substring(0, ls_IDs.LastIndexOf(","))
                End If
                If Selected = 0 Then
                    ls_IDs = "''"
                End If
                ls = ls & "ProjectID IN(" & ls_IDs & " )) "
            End If
            fp_SetDate()
            ls_Date1 = ls_tempdatefrom
            ls_Date2 = ls_tempdateto
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls = ls & " AND (ProjectJournal.JDate Between '" & ls_Date1 & "' And '" & ls_Date2 & "') "
            Else
                ls = ls & " AND (ProjectJournal.JDate Between #" & ls_Date1 & "# And #" & ls_Date2 & "# ) "
            End If

            If chkActiveJournals.Checked = True Then
                ls = ls & " AND ProjectJournal.Status<>0"
            End If
            ls = ls & ";"
            cm = New OleDbCommand(ls, Session("cnGlobal"))
            ' A NULL count falls back to 1. The scalar query is run a second time to read the
            ' value.
            If IsDBNull(cm.ExecuteScalar()) = False Then
                iRowCount = cm.ExecuteScalar()
            Else
                iRowCount = 1
            End If
            cm.Dispose()
            'For VirtualItemCount
            grdProjectJournal.VirtualItemCount = iRowCount
            grdProjectJournal.Visible = True
            txtJournalNotes.Visible = True
            lblJournalNotes.Visible = True
            txtJournalNotes.Text = ""
            'added 10/11/2006
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            'added 10/02/2006
            cmdSave.Enabled = False
            lnkSave.Enabled = False

            ls = fnGetQuery()

            ' The last argument to gf_GetDataTable is True only on the first GET.
            If Not Page.IsPostBack Then
                dt = gf_GetDataTable(Session("cnGlobal"), ls, PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)
            Else
                dt = gf_GetDataTable(Session("cnGlobal"), ls, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            End If

            ldv_proj = dt.DefaultView
            ' Newest notes first, unless a column sort was requested in this request.
            ldv_proj.Sort = "LastUpdated DESC"

            If sortField <> "" Then
                ldv_proj.Sort = ""
                ' One view-state toggle is shared by all columns. The first sort (no entry) is
                ' ascending and stores True, and the next is descending and stores False, even if
                ' it is on another column. Sorting reorders only the rows fetched for this page.
                If ViewState("bToggle") = True Then
                    ldv_proj.Sort = sortField & " DESC "
                Else
                    ldv_proj.Sort = sortField & " ASC "
                End If
                ViewState("bToggle") = Not ViewState("bToggle") = True
            End If


            grdProjectJournal.DataSource = ldv_proj
            grdProjectJournal.DataBind()
        Catch ex As Exception
        Finally
            ls = Nothing
            varMax = Nothing
            iRowCount = Nothing
        End Try
    End Sub

    Protected Sub gridProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound


    End Sub
    ''' <summary>
    ''' Moves to the chosen page, reloads it and clears the selection so no stale row stays
    ''' highlighted.
    ''' </summary>
    Private Sub grdProjectJournal_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectJournal.PageIndexChanged
        Try

            grdProjectJournal.CurrentPageIndex = e.NewPageIndex
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            grdProjectJournal.SelectedIndex = -1
        Catch
        End Try
    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' Passing the control ID makes fp_refresh also save the display settings.
            fp_refresh(CType(sender, DropDownList).ID.ToString)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The sort expression is held in sortField only for this request;
    ''' fp_PopulateProjectJournalGrid applies it and flips the direction.
    ''' </summary>
    Private Sub grdProjectJournal_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectJournal.SortCommand
        Try
            sortField = e.SortExpression
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            grdProjectJournal.SelectedIndex = -1
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the value as a Boolean, with DBNull and anything CBool cannot convert giving False.
    ''' For example, -1 gives True and "abc" gives False.
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        Dim lb_Return As Boolean
        Try
            If IsDBNull(objParam) Then
                lb_Return = False
            Else
                lb_Return = CBool(objParam)
            End If
        Catch ex As Exception
            lb_Return = False
        End Try
        Return lb_Return
    End Function

    ''' <summary>
    ''' Loads the selected note into the edit box and enables Delete, Save and New according to
    ''' permissions. Clearing both new-note flags makes the next main Save update this row by its
    ''' JournalID.
    ''' </summary>
    Private Sub grdProjectJournal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdProjectJournal.SelectedIndexChanged

        Dim ls_back As String
        Dim li_level As Integer
        Dim ls_ChargeID As String

        Try
            cmdDelete.Enabled = Session("AllowDelete_ProjectJournal")
            lnkDelete.Enabled = Session("AllowDelete_ProjectJournal")
            cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            ' An empty grid cell renders as "&nbsp;", which is turned back into an empty note. Any
            ' other text passes through CRTF2Text.
            txtJournalNotes.Text = IIf(grdProjectJournal.SelectedItem.Cells(2).Text.Trim = "&nbsp;", "", CRTF2Text(grdProjectJournal.SelectedItem.Cells(2).Text.Trim))
            chkEditJournalActive.Checked = CType(Me.grdProjectJournal.SelectedItem.FindControl("chkActive"), CheckBox).Checked

            'checking if file/link exists and updating tooltip for cmdLinkFile button
            li_level = 17
            ' Cell 1 holds the JournalID. Its linked-file count, looked up with level 17, becomes
            ' the tooltip of both link-file buttons.
            ls_ChargeID = grdProjectJournal.SelectedItem.Cells(1).Text
            ls_back = gf_GetLinkFilesCount(li_level, ls_ChargeID, 0)
            cmdLinkFile.ToolTip = ls_back
            lnkLinkFile.ToolTip = ls_back
            txtJournalNotes.Focus()
            fb_isNew = False
            fb_isNewUpdate = False
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Scans the first grdpagesize grid rows for one whose cell 1 equals CliID and returns its
    ''' index. With no match the function returns its default of 0, the same as a match on the first
    ''' row. A size larger than the number of rows makes the scan throw once it passes the last row.
    ''' </summary>
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        For i = 0 To grdpagesize - 1 Step 1
            If CliID = grdProjectJournal.Items.Item(i).Cells(1).Text Then
                fp_setSelectedIndex = i
                Exit For
            End If
        Next
    End Function

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ' Index 3 is JType 4 under the 1..n ordering; fp_fillControls also treats type 4 as always
        ' new.
        ddJournalType.SelectedIndex = 3
        fp_ClickNew()
    End Sub

    ''' <summary>
    ''' Switches to the new-note panel in new mode: the grid is hidden, file linking is off until
    ''' the first save, the employee is the current user and the date is today. The project ID is
    ''' copied over only when the ViewBy text is "PROJECT" in upper case, which holds only when the
    ''' project custom label is "Project".
    ''' </summary>
    Private Sub fp_ClickNew()
        Try
            pnlNewProjJoornal.Visible = True
            grdProjectJournal.Visible = False
            'added 10/24/2006
            pnlProjJournal1.Visible = False
            pnlNewProjJoornal.Style("left") = "8px"
            pnlNewProjJoornal.Style("top") = "5px"
            cmdNewLinkFile.Enabled = False
            lnkNewLinkFile.Enabled = False

            cmdSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkSave.Enabled = Session("AllowAddNew_ProjectJournal")
            If ddViewBy.SelectedValue.ToUpper = "PROJECT" Then
                txtProjID.Text = txtProjectID.Text.Trim
            End If
            txtNewJournalNote.Text = ""
            txtProjID.Focus()
            txtEmployee.Text = Session("gs_UserID").ToString
            Me.cmbDay.SelectedValue = Today.Day
            Me.cmbMonth.SelectedValue = Today.Month
            gf_HandleMissingComboItem(cmbYear, Today.Year)
            Me.cmbYear.SelectedValue = Today.Year
            fb_isNew = True
            fb_isNewUpdate = False
            lstReporttypes.Visible = False

        Catch ex As Exception

        End Try
    End Sub
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ddJournalType.SelectedIndex = 3
        fp_ClickNew()
    End Sub

    ''' <summary>
    ''' Leaves the page through the client LogoutNavigator script. The flag set when the page was
    ''' opened with ViewBy is removed first and turns into the true argument.
    ''' </summary>
    Private Sub fp_NavigateToHome()

        If Session("PJOpenedFrom") IsNot Nothing Then
            Session.Remove("PJOpenedFrom")
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If


    End Sub

    ''' <summary>
    ''' Saves settings before leaving. If saving throws, the exception propagates and navigation
    ''' does not happen.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Saves Project Journal Display Settings
        fp_SaveDisplaySettings()
        ' end Saves Project Journal Display Settings      
        fp_NavigateToHome()

    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Saves Project Journal Display Settings
        fp_SaveDisplaySettings()
        ' end Saves Project Journal Display Settings      
        fp_NavigateToHome()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If grdProjectJournal.SelectedIndex <> -1 Then
            fp_DeleteCP()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected note by the JournalID in cell 1. A return of 0 is treated as success,
    ''' which reloads the grid and clears the selection. The event log entry is written whatever the
    ''' result, and it records the filter ID box, not the note's own project.
    ''' </summary>
    Private Sub fp_DeleteCP()
        Dim bytFailed As Short = 0
        Try
            bytFailed = gf_DeleteRecord(grdProjectJournal.SelectedItem.Cells(1).Text, _
            "JournalID", "ProjectJournal", Session("gs_DataProvider"), Session("cnGlobal"))
            If bytFailed = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                fp_PopulateProjectJournalGrid()
                grdProjectJournal.SelectedIndex = -1
            End If
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Delete", txtProjectID.Text)
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to delete  data';</script>")
        End Try
    End Sub
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If grdProjectJournal.SelectedIndex <> -1 Then
            fp_DeleteCP()
        End If
    End Sub
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport()
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Needs a filter ID unless the multi-project view is in use. The report list toggles: a click
    ''' while it is hidden only shows it, and a click or double-click while it is shown opens the
    ''' report and hides the list. The session values set here are read by the report side;
    ''' AppendFormula is True only for the single-project view.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        If txtProjectID.Text.Trim = "" And Not ddViewBy.SelectedIndex = 8 Then
            Exit Sub
        End If
        If ls_report = "" Then
            ls_report = lstReporttypes.SelectedValue.Trim
        End If
        Session("ProjJourProjectID") = txtProjectID.Text.Trim
        If ddViewBy.SelectedIndex = 4 Then
            Session("ProjJour_AppendFormula") = True
        Else
            Session("ProjJour_AppendFormula") = False
        End If
        If lstReporttypes.Visible = True Then
            gp_OpenReport(ls_report, Session, Me.Page, True, False)
        End If
        lstReporttypes.Visible = Not lstReporttypes.Visible
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
    End Sub
    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
    End Sub

    ''' <summary>
    ''' Main toolbar save, with three branches. When not in new mode, it updates the selected grid
    ''' row, and does nothing if no row is selected. In new mode after a first save, it updates that
    ''' note. Otherwise it inserts. The success status is shown whenever no exception was raised,
    ''' including the no-selection case.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Try
            If txtJournalNotes.Text.Trim = "" Then
                Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If
            If fb_isNew = False Then

                If grdProjectJournal.SelectedIndex <> -1 Then
                    fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid()
                End If
            ElseIf fb_isNewUpdate Then
                cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
                lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
                fp_SaveRecord(True)
            Else
                fp_SaveRecord()
            End If
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the grid and returns the page to list mode: the selection, note box, new-note flags
    ''' and report list are reset, and Delete and Save are turned off. The stored initial tops are
    ''' restored when the client recorded them. A non-empty target also saves the display settings;
    ''' the ID box, period and child-notes handlers call this without a target, so they do not save.
    ''' </summary>
    Private Sub fp_refresh(Optional ByVal target As String = "")
        Try
            fp_PopulateProjectJournalGrid()
            grdProjectJournal.SelectedIndex = -1
            pnlNewProjJoornal.Visible = False
            txtJournalNotes.Text = ""
            ' The restored top positions come from the pnlInitialTop and grdInitialTop attributes,
            ' which are applied only when set.
            If Not String.IsNullOrEmpty(Me.pnlBottom.Attributes("pnlInitialTop")) Then
                Me.pnlBottom.Style("top") = Me.pnlBottom.Attributes("pnlInitialTop")
            End If
            If Not String.IsNullOrEmpty(Me.grdProjectJournal.Attributes("grdInitialTop")) Then
                Me.grdProjectJournal.Style("top") = Me.grdProjectJournal.Attributes("grdInitialTop")
            End If
            lstReporttypes.Visible = False
            fb_isNew = False
            fb_isNewUpdate = False
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            If ddPeriod.SelectedValue.Trim = "Custom" Then
                pnlFromTo.Visible = True
            Else
                pnlFromTo.Visible = False
            End If
            If target <> "" Then
                fp_SaveDisplaySettings()
            End If
            cmdLinkFile.ToolTip = ""
            lnkLinkFile.ToolTip = ""
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred!';</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Link version of cmdSave_Click with the same three branches and messages.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click

        Try
            If txtJournalNotes.Text.Trim = "" Then
                Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If
            If fb_isNew = False Then
                If grdProjectJournal.SelectedIndex <> -1 Then
                    fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid()
                End If
            ElseIf fb_isNewUpdate Then
                cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
                lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
                fp_SaveRecord(True)
            Else
                fp_SaveRecord()
            End If
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after every handler, so the Enabled state left by any of them decides whether Save and
    ''' Delete are shown at all. It also wires up client scripts on every request: the delete
    ''' confirmation, date checks, note key filtering and help links.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        If Session("AllowDelete_ProjectJournal") Then
            ' The confirm is added only when delete is allowed. Otherwise the onclick is removed
            ' from the image button.
            lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
            cmdDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
        Else
            cmdDelete.Attributes.Remove("onclick")
        End If
        ' Typing '[' clears the box. Otherwise GetItems filters the session table that
        ' fp_FillProjectID stored under NewProjectJournalTableAjax.
        txtProjID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'NewProjectJournalTableAjax',true)")
        txtProjID.Attributes.Add("autocomplete", "off")
        txtProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjID')")
        cmdAddJournalCategory.Attributes.Add("onclick", "Javascript:window.location='frmprojcenterprojectJournalCategory.aspx';return false;")
        lnkAddJournalCategory.Attributes.Add("href", "Javascript:window.location='frmprojcenterprojectJournalCategory.aspx';")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_center_journal_tab.htm',false)")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_center_journal_tab.htm',false)")
        cmdNewJournalHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_project_journal.htm',false)")
        lnkNewJournalHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_project_journal.htm',false)")
        txtJournalNotes.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtJournalNotes.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtNewJournalNote.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtNewJournalNote.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        Me.ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        Me.ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        Me.ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        Me.ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        Me.ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        Me.ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        Me.cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
        Me.cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")
        Me.cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay','cmbMonth','cmbYear')")

        ' Hides Save and Delete whenever they are disabled rather than showing them greyed out.
        If Not cmdSave.Enabled Then
            cmdSave.Visible = False
            lnkSave.Visible = False
        Else
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If

        If Not cmdDelete.Enabled Then
            cmdDelete.Visible = False
            lnkDelete.Visible = False
        Else
            cmdDelete.Visible = True
            lnkDelete.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Inactive notes (active box unticked) are drawn in grey built from ARGB(0, 128, 128, 128), so
    ''' the alpha is 0. The four system type descriptions are swapped for the session custom labels,
    ''' matching the dropdown text set in fp_FillDDJournal.
    ''' </summary>
    Protected Sub grdProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound
        If CType(e.Item.FindControl("chkActive"), CheckBox) IsNot Nothing Then
            If CType(e.Item.FindControl("chkActive"), CheckBox).Checked = False Then
                e.Item.ForeColor = Color.FromArgb(CType(0, Byte), CType(128, Byte), CType(128, Byte), CType(128, Byte))
            End If
        End If
        ' Cell 5 holds the type description; the match is on its upper-cased stored text.
        Dim ls_type As String = e.Item.Cells(5).Text.ToUpper
        Select Case ls_type
            Case "TIME ENTRY"
                e.Item.Cells(5).Text = Session("TECustomLabel")
            Case "EXPENSE LOG"
                e.Item.Cells(5).Text = Session("ELCustomLabel")
            Case "VENDOR BILL"
                e.Item.Cells(5).Text = Session("VNDRCustonLabel") & " Bill"
            Case "PURCHASE ORDER"
                e.Item.Cells(5).Text = Session("PurchaseOrder_CustomLabel")
        End Select
    End Sub

    ''' <summary>
    ''' When the page was opened for a linked record (JType in the query), closing leaves the page.
    ''' Otherwise the list panel returns at its fixed position and the grid is reloaded with no
    ''' selection.
    ''' </summary>
    Protected Sub cmdNewJournalClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewJournalClose.Click
        If Request.QueryString("JType") IsNot Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            pnlNewProjJoornal.Visible = False
            grdProjectJournal.Visible = True
            'added  10/24/2006
            pnlProjJournal1.Visible = True
            pnlProjJournal1.Style("left") = "8px"
            pnlProjJournal1.Style("top") = "5px"
            grdProjectJournal.SelectedIndex = -1
            fp_PopulateProjectJournalGrid()
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
        End If
    End Sub

    ''' <summary>
    ''' Link version of the close; unlike the image button it does not clear the grid selection
    ''' before reloading.
    ''' </summary>
    Protected Sub lnkNewJournalClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewJournalClose.Click
        If Request.QueryString("JType") IsNot Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            pnlNewProjJoornal.Visible = False
            grdProjectJournal.Visible = True
            ' added 10/24/2006
            pnlProjJournal1.Visible = True
            pnlProjJournal1.Style("left") = "8px"
            pnlProjJournal1.Style("top") = "5px"
            fp_PopulateProjectJournalGrid()
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
        End If
    End Sub

    ''' <summary>
    ''' Writes a journal note. Update mode has two paths. If not after a new-note save, it updates
    ''' the selected grid row by the GUID in cell 1, using the edit box and edit active box.
    ''' Otherwise it updates the new-panel note by its stored journal ID or by LinkID plus type.
    ''' Insert mode creates one note, or one per open transaction line for "JOINT INV", then
    ''' switches to update mode. LastUpdated is always stamped with the current UTC time.
    ''' </summary>
    Private Sub fp_SaveRecord(Optional ByVal lb_update As Boolean = False)
        Dim ld_JDate As String
        Dim ls_SQL As String
        Dim ls_JournalID As String
        Dim ls_LinkID As String
        Dim ldt_temp As Date
        Dim ex As Exception
        Try
            ls_SQL = "" : ls_JournalID = String.Empty
            ' The link ID comes from the query string, so it is empty when the new panel was
            ' opened from the toolbar.
            ls_LinkID = (Request.QueryString("jLinkID") & "").Replace("'", "''")
            ' Any placeholder left in the date dropdowns falls back to today.
            If Me.cmbMonth.SelectedValue.Trim = "MM" Or Me.cmbDay.SelectedValue.Trim = "DD" Or Me.cmbYear.SelectedValue.Trim = "YYYY" Then
                Me.cmbMonth.SelectedValue = Today.Month
                Me.cmbDay.SelectedValue = Today.Day
                gf_HandleMissingComboItem(cmbYear, Today.Year)
                Me.cmbYear.SelectedValue = Today.Year
            End If
            ' If the date cannot be built from the dropdowns, today's short date is used instead.
            Try
                ld_JDate = gf_ConvertDateToString(Me.cmbDay.SelectedValue.Trim, Me.cmbMonth.SelectedValue.Trim, Me.cmbYear.SelectedValue.Trim)
            Catch ex
                ldt_temp = Now
                ld_JDate = ldt_temp.ToShortDateString
            End Try

            'these next lines of code will update the project journal
            If lb_update Then
                'figure out if this record is for a new record
                If fb_isNewUpdate = False Then
                    ' Guid.Parse throws on a cell that is not a GUID. The exception is rethrown,
                    ' and the caller shows the save error status.
                    ls_JournalID = System.Guid.Parse(Me.grdProjectJournal.SelectedItem.Cells(1).Text & "").ToString
                    ls_SQL = "UPDATE ProjectJournal SET "
                    ls_SQL &= "Notes='" & gf_CleanString(txtJournalNotes.Text) & "',"
                    ls_SQL &= "Status=" & CStr(CInt(Me.chkEditJournalActive.Checked))
                    ' This branch tests for "JET" rather than "SQL". JET needs the {guid {...}}
                    ' literal, and every other provider gets a quoted '{...}' string.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_SQL &= ", LastUpdated =#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                        ls_SQL &= " WHERE (JournalID = {guid {" & ls_JournalID & "}})"
                    Else
                        ls_SQL &= ", LastUpdated ='" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ls_SQL &= " WHERE (JournalID = '{" & ls_JournalID & "}')"
                    End If
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    ' Keeps the updated note's ID for fp_AttachFileNew.
                    Me.ViewState("fo_NewlyAddedUpdatedID") = ls_JournalID
                Else
                    ' Updates the note opened or saved in the new panel; project, type, status and
                    ' date are all taken from that panel.
                    ls_SQL = "UPDATE ProjectJournal Set Notes='" & gf_CleanString(txtNewJournalNote.Text) & "',"
                    ls_SQL &= " ProjectID='" & txtProjID.Text.Trim.Replace("'", "''") & "', "
                    ls_SQL &= " JType=" & CStr(CInt(ddJournalType.SelectedValue)) & ", "
                    ls_SQL &= "Status = " & CStr(CInt(Me.chkNewJournalActive.Checked))
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL &= ",JDate='" & MakeUSDATE(ld_JDate, False) & "'"
                        ls_SQL &= ", LastUpdated =" & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    Else
                        ls_SQL &= ",JDate=#" & MakeUSDATE(ld_JDate, False) & "#"
                        ls_SQL &= ", LastUpdated =#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                    End If
                    ' A new session (signed in again) has no journal ID: the note is the one this page saved or opened.
                    If Session("ls_JournalID") Is Nothing Then Session("ls_JournalID") = Me.ViewState("fo_NewlyAddedUpdatedID") & ""
                    ' Without a link ID the note is found by its stored journal ID. With one,
                    ' every note sharing that LinkID and type is updated.
                    If ls_LinkID.Trim = "" Then
                        If Session("ls_JournalID") IsNot Nothing Then
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_SQL &= " WHERE JournalID = {guid {" & Session("ls_JournalID").ToString & "}}"
                            Else
                                ls_SQL &= " WHERE JournalID = '{" & Session("ls_JournalID").ToString & "}'"
                            End If

                        End If
                    Else
                        ls_SQL &= " WHERE  LinkID='" & ls_LinkID & "' AND JType="
                        ls_SQL &= CStr(CInt(ddJournalType.SelectedValue))
                    End If
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    ' Keeps the new-panel note's ID in view state so file linking can find it.
                    Me.ViewState("fo_NewlyAddedUpdatedID") = Session("ls_JournalID").ToString
                End If
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Modify", txtProjectID.Text)
            Else
                'insert new project journal
                If txtProjID.Text.Trim = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "AlertMsg", "<script language=Javascript> alert('Please enter a " & Session("gs_Project_CusLabels_0") & " ID.')</script>")
                    Exit Sub
                End If
                'IF THIS RECORD IS FOR A NEW JOINT INV , THEN GET EACH PROJECTID FROM THE 
                'TRANSACTION TABLE AND CREATE A RECORD FOR EACH PROJ.  OTHERWISE...CREATE A NORMAL RECORD
                If txtProjID.Text.Trim.ToUpper = "JOINT INV" Then
                    ls_SQL = "SELECT ProjectID FROM TransactionTable WHERE TransactionInvNum='"
                    ls_SQL += ls_LinkID
                    ls_SQL += "' AND (PAYID IS NULL)"
                    Dim cm_Temp As OleDbCommand
                    cm_Temp = New OleDbCommand
                    cm_Temp = New OleDbCommand(ls_SQL, Session("CnGlobal"))
                    Dim dr_Temp As OleDbDataReader
                    dr_Temp = cm_Temp.ExecuteReader()
                    Try
                    While dr_Temp.Read()
                        'For new rec only : added 10/20/2006
                        Dim ls_temp As String
                        ls_temp = System.Guid.NewGuid.ToString
                        txtProjID.Text = dr_Temp("ProjectID") & ""

                        ' The values must follow this column order: ID, project, date, employee,
                        ' notes, status, type, link, last updated.
                        ls_SQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        ls_SQL &= "LinkID,LastUpdated) VALUES("

                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_SQL &= " {guid {" & ls_temp & "}},'"
                        Else
                            ls_SQL &= " '{" & ls_temp & "}','"
                        End If
                        ls_SQL = ls_SQL & txtProjID.Text.Trim.Replace("'", "''") & "',"
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQL &= "'" & MakeUSDATE(ld_JDate, False) & "','"
                        Else
                            ls_SQL &= "#" & MakeUSDATE(ld_JDate, False) & "#,'"
                        End If

                        ls_SQL = ls_SQL & txtEmployee.Text.Trim.Replace("'", "''") & "','"
                        ls_SQL = ls_SQL & gf_CleanString(txtNewJournalNote.Text) & "',"
                        ' CInt of the checkbox stores Status as -1 or 0.
                        ls_SQL = ls_SQL & CStr(CInt(chkNewJournalActive.Checked)) & ","
                        ls_SQL = ls_SQL & CStr(CInt(ddJournalType.SelectedValue)) & ",'"
                        ls_SQL = ls_SQL & ls_LinkID & "',"

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQL &= "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                        Else
                            ls_SQL &= "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                        End If

                        gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    End While
                    Finally
                        dr_Temp.Close()
                        cm_Temp.Dispose()
                    End Try
                    ' Cleared after a joint insert, so a later update from the panel uses the
                    ' LinkID and type path when a link ID is present.
                    Session("ls_JournalID") = ""
                Else
                    Dim ls_JournalIDNew As String
                    ls_JournalIDNew = System.Guid.NewGuid.ToString
                    ls_SQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    ls_SQL &= "LinkID,LastUpdated) VALUES("
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_SQL &= " {guid {" & ls_JournalIDNew & "}},'"
                    Else
                        ls_SQL &= " '{" & ls_JournalIDNew & "}','"
                    End If
                    ls_SQL = ls_SQL & txtProjID.Text.Trim.Replace("'", "''") & "',"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL &= "'" & MakeUSDATE(ld_JDate, False) & "','"
                    Else
                        ls_SQL &= "#" & MakeUSDATE(ld_JDate, False) & "#,'"
                    End If
                    ls_SQL = ls_SQL & txtEmployee.Text.Trim.Replace("'", "''") & "','"
                    ls_SQL = ls_SQL & gf_CleanString(txtNewJournalNote.Text) & "',"
                    ls_SQL = ls_SQL & CStr(CInt(chkNewJournalActive.Checked)) & ","
                    ls_SQL = ls_SQL & CStr(CInt(ddJournalType.SelectedValue)) & ",'"
                    ls_SQL = ls_SQL & ls_LinkID & "',"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQL &= "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                    Else
                        ls_SQL &= "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                    End If
                    gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "New", txtProjectID.Text)
                    'For new rec only / Added 10/20/2006
                    Me.ViewState("fo_NewlyAddedUpdatedID") = ls_JournalIDNew
                    Session("ls_JournalID") = ls_JournalIDNew
                End If

                ' The next save from the panel updates the note rather than inserting it again.
                fb_isNewUpdate = True
            End If
        Catch ex
            Throw ex
        End Try
    End Sub

    Protected Sub chkActiveJournals_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkActiveJournals.CheckedChanged
        fp_refresh(CType(sender, CheckBox).ID.ToString)
    End Sub


    ''' <summary>
    ''' Save in the new-note panel. Both the project ID and the note text are required. The save
    ''' updates once a note exists in this panel, otherwise it inserts, and file linking is enabled
    ''' after any save that did not throw.
    ''' </summary>
    Protected Sub cmdNewJournalSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewJournalSave.Click
        Try
            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.", "alert")
                Exit Sub
            End If
            If txtNewJournalNote.Text.Trim = "" Then
                Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If

            If fb_isNewUpdate Then
                fp_SaveRecord(True)

            Else
                fp_SaveRecord()

            End If
            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True

            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    ''' <summary>
    ''' Link version of the new-panel save, with identical checks and branches.
    ''' </summary>
    Protected Sub lnkNewJournalSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewJournalSave.Click
        Try
            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.", "alert")
                Exit Sub
            End If
            If txtNewJournalNote.Text.Trim = "" Then
                Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If
            If fb_isNewUpdate Then
                fp_SaveRecord(True)
            Else
                fp_SaveRecord()
            End If
            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    Protected Sub chkNewJournalActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNewJournalActive.CheckedChanged

    End Sub

    ''' <summary>
    ''' Reloads for the new ID without saving the display settings (no target), then puts focus back
    ''' in the box.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        fp_refresh()
        txtProjectID.Focus()
    End Sub

    Protected Sub ddJournalType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddJournalType.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' A new period reloads the grid; fp_refresh also shows or hides the custom date panel.
    ''' </summary>
    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged
        fp_refresh()
        ddPeriod.Focus()
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_refresh(CType(sender, ImageButton).ID.ToString)
    End Sub
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_refresh(CType(sender, LinkButton).ID.ToString)
    End Sub

    ''' <summary>
    ''' Sets whether the employee-control join is skipped. It is skipped by default, and also when
    ''' security is off or the user is SUPERVISOR. With fewer than five paid users it stays skipped.
    ''' Otherwise the stored security setting decides. If reading that setting fails, the flag is
    ''' set to False and the join is applied.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim bSkipEmployeeControl As Boolean
        'by default employee control is skipped
        Session("giProject_SkipEmployeeControl") = True
        Try
            'If the 'EmployeeAllControlled' security feature is turned on, then run security logic against all users besides the supervisor
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = gf_GetSingleSecuritySetting(16, 14, 15)
                End If
            End If

        Catch ex As Exception
            Session("giProject_SkipEmployeeControl") = False
        End Try
    End Sub
    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        fp_AttachFile()
    End Sub

    Protected Sub lnkLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        fp_AttachFile()
    End Sub
    ''' <summary>
    ''' Opens FileAttach.aspx for the selected note's JournalID (cell 1) in a pop-up. With no
    ''' selection it shows a message asking the user to select an entry first.
    ''' </summary>
    Private Sub fp_AttachFile()
        If grdProjectJournal.SelectedIndex <> -1 Then
            Dim str As String
            str = ""
            str = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & grdProjectJournal.SelectedItem.Cells(1).Text
            str += "&Type=" & 17 & "'"   'type 17 = project journal
            If grdProjectJournal.SelectedItem.Cells(1).Text <> "" Then
                Me.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "MyWin", str + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Clears the ID and switches between the single-ID box and the multi-project tick panel. It
    ''' then rebuilds the lookup lists for the new view. The grid itself is not reloaded here.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        txtProjectID.Text = ""
        If ddViewBy.SelectedIndex = 8 Then 'selected MULTI PROJECTS
            PanList.Visible = True
            txtProjectID.Visible = False
            lstProjID.Visible = False
            txtMultiProjectIDS.Text = ""
            txtMultiProjectIDS.Focus()
        Else
            PanList.Visible = False
            txtProjectID.Visible = True
            lstProjID.Visible = True
            txtProjectID.Focus()
        End If
        fp_FillProjectID()

    End Sub


    Protected Sub chkShowChildProjectNotes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowChildProjectNotes.CheckedChanged
        fp_refresh()

    End Sub

    ''' <summary>
    ''' Opens FileAttach.aspx for the note last saved or opened in the new panel, using the ID kept
    ''' in view state. With no ID it asks the user to save the note first.
    ''' </summary>
    Private Sub fp_AttachFileNew()
        If Me.ViewState("fo_NewlyAddedUpdatedID") <> Nothing Then
            Dim ls_temp As String
            ls_temp = ""
            ls_temp = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & Me.ViewState("fo_NewlyAddedUpdatedID").ToString
            ls_temp += "&Type=" & 17 & "'"   'type 17 = project journal
            If Me.ViewState("fo_NewlyAddedUpdatedID").ToString <> "" Then
                Me.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "MyWin", ls_temp + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        Else
            Alert.Show("Please save the note prior to linking files", "alert")
        End If
    End Sub

    Protected Sub lnkNewLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewLinkFile.Click
        fp_AttachFileNew()

    End Sub

    Protected Sub cmdNewLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewLinkFile.Click
        fp_AttachFileNew()
    End Sub


    ''' <summary>
    ''' Only puts focus back; the project ID is read when the note is saved.
    ''' </summary>
    Protected Sub txtProjID_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtProjID.TextChanged
        txtProjID.Focus()
    End Sub
End Class
