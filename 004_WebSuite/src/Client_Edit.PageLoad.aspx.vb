' Loads the client edit page: it stops the response early for an expired session or a user without
' client rights, and on the first request it loads settings, dropdowns and lookup tables. On that
' first request it then either opens the client named in the query string or starts a new entry.
' Later steps read Session keys such as ClientMode, cnGlobal, gs_DataProvider and gs_UserID, which
' earlier calls or other pages set. The general and details sections reload on every request,
' postbacks included. Buttons are then toggled from ClientMode, which overrides any security
' setting made earlier in the same request.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web

Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'We exit the script if session has been ended by closing the web browser.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            mdlGProc.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            ' Response.End stops the request here, so none of the loading below runs once the
            ' session ID no longer matches.
            Response.End()
        End If

        'Exit if the cliCareSubMenu has been disabled
        If Session("MainSecurity_CLIENT") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Replace the tab title with the custom label of the business.
        Page.Title = Session("Client_CustomLabel")

        'Capture decimalPlaces
        txtDecPlaces.Value = Session("No_Decimals")

        'Capture global clientVar to JS
        gp_AddGlobalClientVar(Page)

        ' Everything in this block runs only on the first request. Postbacks keep these values
        ' through view state, or through the Session keys written here.
        If Not Page.IsPostBack Then

            'Apply client security. Find opens the editor with no client list seen this session, so
            'the permissions it checks are loaded here when they are not yet.
            If Session("AllowToUse_Client") Is Nothing Then gf_GetClientSecurity(Session("gs_UserID").ToString(), Me.Page)
            ' Each permission set is loaded only while its Session key is still Nothing, so it is
            ' read at most once per session.
            If Session("AllowAddNew_ProjthroClient") Is Nothing Then Client.fp_GetProjectSecurity(Session("gs_UserID").ToString(), Session)
            fp_ImplementClientSecurity()

            ' MAX_RECORDS is read without a user key and falls back to Session("MaximumRecords").
            ' The next two settings pass the upper-cased user ID.
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            chk_Status.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_CLIENT", "0", True, Session("gs_UserID").ToUpper)

            ' The grid sort direction is reset to ascending each time the page is opened fresh.
            Session("fs_ClieLastSortOrder") = "ASC"

            If Session("Client_CustomLabel") & "" <> "" Then
            End If

            If Session("CompanyCustomLabel") & "" <> "" Then
            End If

            ' The stored value is a full clause that other code can append directly, for example
            ' "ORDER BY Client.ClientID" when the setting is absent.
            Session("fs_ClieOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_GRID_SORTFLD", "Client.ClientID", True, Session("gs_UserID").ToUpper)

            'Get Current Date
            currentDateString.Value = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern().ToLower()
            ' ToLower runs first, so a pattern like "M/d/yyyy" becomes "m/d/yyyy" and then
            ' "m/d/yy" here.
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            'Populate Month Combo
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, False)

            fp_PopulateCombos()
            fp_GetClientGroups()

            ' A ClientID in the query string means an existing client is opened. Without one, the
            ' page starts a new entry.
            If Not Request.QueryString("ClientID") = Nothing Then
                If Not Request.Params("pRowindex") = Nothing Then
                    ' Integer.Parse throws on a missing or non-numeric value. RowIndexForSelection
                    ' is parsed whenever pRowindex is present.
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                    ViewState("RowIndexForSelection") = Integer.Parse(Request.Params("RowIndexForSelection"))
                    ViewState("CurrentPageNo") = Request.Params("CurrentPageNo")
                End If
                gridClient_EitIndexChanged("")
                hdnClientViewFocus.Value = 3
            Else
                'No incoming Client, this should be a new Entry
                fp_ClickNew()
                ' The current client ID in Session is cleared after fp_ClickNew, so no earlier
                ' client carries over into the new entry.
                Session("cClientID") = ""

                'We need to disable the new button and link, in order to avoid user being able to click on them and have allows here
                cmdNew.Enabled = False
                lnkNew.Enabled = False
            End If

            fp_HideShowControls()
            fp_ClientAccountsLoad()

            fp_EnableDisableControls()

            'Locate the months drop downs left and days drop down right on postback page load. It should be done after previous code not before it
            Call gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)

            ' These tooltips use the ID box as it stands at this point. For an Edit-mode request
            ' they are computed again after the general and details sections load.
            Dim lspath_cliCareSubMenuCLIENTNEW As String = gf_GetLinkFilesCount(4, txtCliID.Text.Trim(), 0)
            cmdLinkFile.ToolTip = lspath_cliCareSubMenuCLIENTNEW
            lnkAttachFiles.ToolTip = lspath_cliCareSubMenuCLIENTNEW
            Dim lspath_cliCareSubMenuTODONEW As String = gf_GetTodoListsCount(2, txtCliID.Text.Trim(), 0)
            cmdViewTasks.ToolTip = lspath_cliCareSubMenuTODONEW
            lnkViewTasks.ToolTip = lspath_cliCareSubMenuTODONEW
        Else
            If Session("NewCCloneID") <> "" Then
            End If
        End If

        'This is the cover session used for the main Clientd Screen client_
        Session("MainImageCover") = True
        ' These two loads run on every request, so the mode-based toggles below always come after
        ' the security settings they make.
        fp_ClientGeneralLoad()
        fp_ClientDetailsLoad()

        ' New mode turns off Update and Contact even when the user's permissions would allow them.
        If Session("ClientMode") & "" = "New" Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False

            cmdContact.Enabled = False
            LnkContact.Enabled = False
        End If

        ' In Edit mode the task and file counts are refreshed on every request, postbacks
        ' included.
        If Session("ClientMode") & "" = "Edit" Then
            Dim lspath_cliCareSubMenuTODO As String = gf_GetTodoListsCount(2, txtCliID.Text.Trim(), 0)
            cmdViewTasks.ToolTip = lspath_cliCareSubMenuTODO
            lnkViewTasks.ToolTip = lspath_cliCareSubMenuTODO
            Dim lspath_cliCareSubMenuCLIENT As String = gf_GetLinkFilesCount(4, txtCliID.Text.Trim(), 0)
            cmdLinkFile.ToolTip = lspath_cliCareSubMenuCLIENT
            lnkAttachFiles.ToolTip = lspath_cliCareSubMenuCLIENT
        End If
    End Sub

    ''' <summary>
    ''' The task buttons follow the lock state of the client ID box: enabled when it is locked and
    ''' disabled while it is editable. That state comes from whichever earlier call in this request
    ''' last set it.
    ''' </summary>
    Private Sub fp_EnableDisableControls()
        If txtCliID.Enabled = False Then
            cmdTasks.Enabled = True
            lnkTasks.Enabled = True

            cmdViewTasks.Enabled = True
            lnkViewTasks.Enabled = True
        Else
            cmdTasks.Enabled = False
            lnkTasks.Enabled = False

            cmdViewTasks.Enabled = False
            lnkViewTasks.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Each row's ID packs three fields with " |. " between them, such as "G1 |. Retail |. 0". The
    ''' SQL branch uses coalesce and a CASE, so a NULL name or flag cannot blank the whole value,
    ''' and the flag becomes either -1 or 0.
    ''' </summary>
    Private Sub fp_GetClientGroups()
        Dim lsSQL As String = String.Empty
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            lsSQL = "SELECT  CGID + ' |. ' +coalesce(CGName,'') + ' |. ' + (CASE WHEN ClientGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, CGName AS NAME from ClientGroup;"
        Else
            lsSQL = "SELECT  CGID & "" |. ""  & CGName& "" |. ""  & IsInActive AS ID, CGName AS NAME from ClientGroup;"
        End If
        Try
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 100, Session("MaximumRecords"), False)
            ' If the query throws, the error is swallowed and the Session keeps whatever group
            ' table it already held.
            Session("ClientGroupDataTable") = dt
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Fills the two fee schedule dropdowns with active or unset-status rows. Each list sits in its
    ''' own Try, so a failure in one still lets the other bind.
    ''' </summary>
    Private Sub fp_PopulateCombos()
        Dim lsSQL As String = ""
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT FSID, FSID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                lsSQL = "SELECT FSID, FSID & "" |. ""  & FSName   as myText "
            End If
            lsSQL = lsSQL & " FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"

            Dim fsDT As DataTable
            fsDT = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            Dim fsDR As DataRow = fsDT.NewRow
            ' A blank first row is inserted at index 0 so each dropdown can show no selection.
            ' Only the ID column is set, and its text column stays DBNull.
            fsDR(0) = ""
            fsDT.Rows.InsertAt(fsDR, 0)
            cmbsFS.DataSource = fsDT
            cmbsFS.DataBind()

        Catch ex As Exception
        End Try

        Try
            lsSQL = String.Empty
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT FSExpID, FSExpID + ' |. ' + coalesce(FSName,'')  as myText "
            Else
                lsSQL = "SELECT FSExpID, FSExpID & "" |. ""  & FSName   as myText "
            End If
            lsSQL = lsSQL & " FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
            dt = Nothing
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, Session("MaximumRecords"), True)
            Dim fsExpDR As DataRow = dt.NewRow
            fsExpDR(0) = ""
            dt.Rows.InsertAt(fsExpDR, 0)

            cmbFSExp.DataSource = dt
            cmbFSExp.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The client ID is locked in Edit mode and editable in New mode. Any other mode leaves the box
    ''' as it was.
    ''' </summary>
    Private Sub fp_ClientGeneralLoad()

        Try
            If Session("ClientMode") & "" = "Edit" Then
                txtCliID.Enabled = False
            ElseIf Session("ClientMode") & "" = "New" Then
                txtCliID.Enabled = True
            End If
        Catch ex As Exception

        End Try

        ' Security and labels are applied once. The project and manager lists below are rebuilt on
        ' every request, so a postback that changes chkFilters gets re-filtered lists.
        If Not Page.IsPostBack Then
            fp_ImplementClientSecurityClientGeneral()
            fp_MacSettingsClientGeneral()

            fp_DisplayCustomLabelsClientGeneral()

        End If

        fp_FillProjectID()
        fp_FillClientManager()

        ' Hide show controls like rows
        fp_HideShowControlsClientGeneral()

    End Sub

    'Apply securty to controls.
    Private Sub fp_ImplementClientSecurityClientGeneral()
        'Apple General Security
        cmdUpdate.Enabled = Session("AllowUpdate_Client")
        lnkUpdate.Enabled = Session("AllowUpdate_Client")

        'Disable flag and project id: "Auto Add Project" check box
        chkAutoAdd.Enabled = Session("AllowAutoAddProject")
        ' One permission controls the auto-add checkbox and all three project fields together.
        txtcProjectID.Enabled = Session("AllowAutoAddProject")
        txtProjCode.Enabled = Session("AllowAutoAddProject")
        txtProjPhase.Enabled = Session("AllowAutoAddProject")

        ' New mode overrides the update permission set just above.
        If Session("ClientMode") & "" = "New" Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the active project list, limited by employee control and the user's project filter,
    ''' and stores it in Session("cProjectTableAjax"). All exceptions are swallowed, so on failure
    ''' the Session keeps its previous table.
    ''' </summary>
    Private Sub fp_FillProjectID()
        Try
            Dim fsCT As DataTable
            Dim lsSQL As String

            Try
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsSQL = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    lsSQL = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
                End If
                lsSQL = lsSQL & " FROM Project "

                ' The employee-control join applies only when skipping is off, security is on and
                ' the user is not SUPERVISOR. Single quotes in the user ID are doubled before it
                ' goes into the SQL.
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    lsSQL += " ON Project.ProjectID = EC.ControlID "
                End If

                lsSQL += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                Dim lsFilteredProject As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                ' A trailing comma is trimmed, so "'P1','P2'," becomes "'P1','P2'" before it goes
                ' into IN(...).
                If lsFilteredProject.EndsWith(",") Then
                    lsFilteredProject = lsFilteredProject.Substring(0, lsFilteredProject.Length - 1)
                End If

                ' The filter applies only when the checkbox is on and the setting passes
                ' fp_IsQuotedList. A setting that fails the check is dropped, and the list is left
                ' unfiltered.
                If chkFilters.Checked AndAlso lsFilteredProject <> "" AndAlso fp_IsQuotedList(lsFilteredProject) Then
                    lsSQL += "AND ProjectID IN(" + lsFilteredProject + ") "
                End If
                lsSQL += " ORDER BY ProjectID;"

                fsCT = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQL, 1, 10, Session("MaximumRecords"), True)
                Session("cProjectTableAjax") = fsCT
            Catch ex As Exception
            Finally
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Does the same for active employees, using the EMP_FILTERS setting, and stores the result in
    ''' Session("cEmployeeTableAjax"). There is no employee-control join here.
    ''' </summary>
    Private Sub fp_FillClientManager()
        Try
            Dim fsCT As DataTable
            Dim lsSQL As String

            Try
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
                Else
                    lsSQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"

                End If
                lsSQL = lsSQL & " FROM Employee WHERE ((Status IS NULL OR Status='Active')) "
                Dim lsFilteredEmp As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

                ' The trailing comma is trimmed the same way as the project filter.
                If lsFilteredEmp.EndsWith(",") Then
                    lsFilteredEmp = lsFilteredEmp.Substring(0, lsFilteredEmp.Length - 1)
                End If

                If chkFilters.Checked AndAlso lsFilteredEmp <> "" AndAlso fp_IsQuotedList(lsFilteredEmp) Then
                    lsSQL += "AND EmployeeID IN(" + lsFilteredEmp + ") "
                End If
                lsSQL += " ORDER BY EmployeeID;"

                fsCT = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsSQL, 1, 10, Session("MaximumRecords"), True)
                Session("cEmployeeTableAjax") = fsCT
            Catch ex As Exception
            Finally
            End Try
        Finally
        End Try
    End Sub

    Private Sub fp_MacSettingsClientGeneral()

    End Sub

    'A filter list is a comma separated list of single quoted SQL string literals.
    Private Shared Function fp_IsQuotedList(ByVal lsList As String) As Boolean
        ' Matches "'A'" and "'A', 'B''s'", since a doubled quote counts as a quote inside a
        ' literal. It rejects "'A',B", an empty string and a trailing comma.
        Return Regex.IsMatch(lsList, "^\s*'(?:[^']|'')*'(?:\s*,\s*'(?:[^']|'')*')*\s*$")
    End Function

End Class
