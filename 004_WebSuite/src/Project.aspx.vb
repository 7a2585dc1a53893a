' Runs the project list screen. On every request it checks the session and the screen permission.
' On the first request it loads per-user permissions, custom captions, saved grid settings and
' lookup lists into session, then fills the paged project grid. The base SELECT, its ORDER BY
' clause and the combined statement are kept in session (pfs_Select, pfs_OrderBy, pfs_sSQL), so
' paging, sorting, finding and deleting can re-run the same query without rebuilding it. Rows
' flagged as phases are left out of the top grid and shown in nested child grids, filled
' recursively by parent ID when a row is expanded. Permission flags decoded from packed settings
' strings decide which buttons work and whether an EmployeeControl join limits the visible
' projects.
Imports WebSuite.clsGlobal
Imports TimeLockRegLic
Imports System.Data
Imports System.Data.OleDb
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.Web.UI.DataVisualization.Charting
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Configuration
Imports System.Web.Configuration
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Globalization

Partial Public Class Project
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Data for the grid's current page. It is assigned by the load, paging, sorting, find and
    ''' delete routines and also by fp_fillChildGrid, so whichever of these ran last in a request
    ''' decides what it holds.
    ''' </summary>
    Dim dt As New DataTable

    ''' <summary>
    ''' Page fields start fresh on each request, and only fp_GetProjectSettings assigns this one.
    ''' That routine runs on the first request only, so on postbacks this value is 0 when
    ''' fp_PopulateProjectGrid or fp_fillChildGrid pass it to gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer

    ''' <summary>
    ''' Rows for the single project named in Session("ProjectID"), filled by
    ''' fp_PopulateProjectDataTable only when empty or when a refill is requested.
    ''' </summary>
    Dim f_dtProject As New DataTable
    ''' <summary>
    ''' Adapter created by fp_PopulateProjectDataTable from the connection string in session,
    ''' separate from the shared session connection.
    ''' </summary>
    Dim dAdapterDest As OleDbDataAdapter

    Dim ls_HierarcyData As String = String.Empty

    ''' <summary>
    ''' Emptied each time fp_ProcessControlData resets the selection.
    ''' </summary>
    Dim FSChildNodes As New ArrayList 'List of of Selected Client with all Child Nodes

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs at Init, before Page_Load reads any control, so designer setup is finished by the time
    ''' the load logic starts.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Order matters here. The session and permission checks end the response before any data work.
    ''' The security flags must be in session before fp_ImplementProjectSecurity and the grid
    ''' queries read them. fp_GetProjectSettings must run before the grid is filled because it
    ''' supplies the ORDER BY clause, the record limit, the active-only checkbox and the page size.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session whose stored ID differs from the current session ID is treated as expired,
        ' including one where ID was never stored. Response.End stops the page, so nothing below
        ' runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Check for Security
        If Session("MainSecurity_PROJECT") = False Then
            ' The screen-level flag denies the whole list screen; the response is ended before any
            ' grid or lookup data is built.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Call gp_AddGlobalClientVar(Me.Page)

        If Not Page.IsPostBack Then
            Call gp_FillNumofGridRowsDropdown(Me.ddRows)

            ' Project permissions are decoded before client permissions. The project routine
            ' itself ends the response when slot 0 of the user's settings denies use of the
            ' screen.
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_GetClientSecurity(Session("gs_UserID").ToString)
            fp_ImplementProjectSecurity()
            fp_ControlAttributes()

            ' Seeds the toggle used by gridProject_SortCommand, so the first click on a new column
            ' sorts ascending.
            Session("pfs_LastSortOrder") = "ASC"

            fp_PopulateAjaxTable()

            fp_GetProjectCustomLabel()

            ' When a caption for label 0 is in session, the ID column header and the batch-change
            ' link take that caption in place of the markup text.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                Me.gridProject.Columns(2).HeaderText = CStr(Session("gs_Project_CusLabels_0")) & " ID"
                Me.lnkChange.Text = CStr(Session("gs_Project_CusLabels_0")) & " Change"
            End If

            fp_GetProjectSettings()
            ' A CurrentPageNo parameter means the user came back from another screen. The page is
            ' rebuilt from the statement already stored in pfs_sSQL instead of building a new
            ' query, and fp_RefreshGrid is told not to skip row indexing, so the row the user left
            ' can be selected again.
            If Request.Params("CurrentPageNo") <> "" Then
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), CType(Request.Params("CurrentPageNo"), Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
                fp_RefreshGrid(dt, , CType(Request.Params("CurrentPageNo"), Integer), False)
            Else
                fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
            End If

            gp_MessageAlert(5, Me.Page, False)

            ' Overrides the "Search ID" placeholder set earlier in fp_ControlAttributes.
            txtFind.Text = "Search Item.."
        Else
            ''reload the gridview again if newly created record on the project screen, then redirect back to this screen from other screen
            If Session("NewPCloneID") <> "" Then
                ' When NewPCloneID holds a value, the grid is rebuilt so a record created
                ' elsewhere shows up. Clearing the key afterwards stops a rebuild on every later
                ' postback.
                fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
                Session("NewPCloneID") = ""
            End If
        End If

        ' Runs on every request with the full refresh, so ClientData, ManagerData and
        ' ProjPhaseData in session are rebuilt each time the page is processed.
        fp_PopulateAjaxTable(False)

        gp_SetColumnChooserSettings(gridProject, Session, "Project")
    End Sub
    ''' <summary>
    ''' Each setting is read per user (ID upper-cased) with a fallback default. With no saved sort,
    ''' the default gives " ORDER BY ProjectID". A saved "ProjectName DESC" written by
    ''' gridProject_SortCommand gives " ORDER BY ProjectName DESC". One Try covers all four reads,
    ''' so if one conversion throws, for example a non-numeric MAX_RECORDS value, the settings after
    ''' it keep their current values.
    ''' </summary>
    Private Sub fp_GetProjectSettings()
        Try
            'Enter the saved Project Grid Sort field from the Settings Table
            Session("pfs_OrderBy") = " ORDER BY " + CStr(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_GRID_SORTFLD", "ProjectID", True, Session("gs_UserID").ToUpper))
            fs_MaxRecords = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, ""))

            ' Stored as "1" or "0" by chkShowActive_CheckedChanged; CBool turns "1" into True and
            ' "0" into False.
            chkShowActive.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_PROJECT", "0", True, Session("gs_UserID").ToUpper))
            ' The saved value is a list position, not a row count, which matches what
            ' ddRows_SelectedIndexChanged writes.
            ddRows.SelectedIndex = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PROJECT", CStr(ddRows.SelectedIndex), True, Session("gs_UserID").ToUpper))
        Catch FSExcept As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every flag starts True and every slot of the 16-slot array starts at 1. Without security, or
    ''' for SUPERVISOR, all project actions therefore stay allowed, and only slots that decode to 0
    ''' take a right away.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim FieldPointer As Short
        Dim stmp As String
        Dim ScreenName As Byte() = New Byte(15) {}
        'sets all elements to number 1

        For FieldPointer = 0 To ScreenName.Length - 1
            ScreenName(FieldPointer) = CByte("1")
        Next
        Session("AllowToUse_Proj") = True
        Session("AllowUpdate_Proj") = True
        Session("AllowDelete_Proj") = True
        Session("AllowAddNew_Proj") = True
        Session("AllowReadUpdateDeleteAll_Proj") = True
        Session("AllowGroupToUse_Proj") = True
        Session("AllowGroupUpdate_Proj") = True
        Session("AllowGroupDelete_Proj") = True
        Session("AccessToAccTab_Proj") = True
        Session("AllowSetBillingInfo_Proj") = True
        Session("AccessToDetailTab_Proj") = True
        Session("Show_Proj_History") = True
        Session("giProject_SkipEmployeeControl") = True
        Session("Show_ContractAmount") = True


        Try

            'use the EmployeeControl Table for Security
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' The user's packed settings arrive as a pipe-delimited string of single-character
                ' values.
                stmp = gf_GetSecuritySettings(16, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
                ' Replace does not rescan its own output, so one pass turns "|||" into "|1||".
                ' Repeating the pass fills runs of empty slots with 1, so an empty value counts as
                ' allowed. Example: "|1|0||1|" becomes "|1|0|1|1|".
                stmp = stmp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Drops the first and last characters, which leaves the values at even positions.
                ' Example: "|1|0|1|1|" (9 characters) becomes Mid(stmp, 2, 7) = "1|0|1|1".
                If Left(stmp, 1) = "|" Then stmp = Mid(stmp, 2, stmp.Length - 2)

                ' Each even position p fills slot p/2, so "1|0|1|1" sets slots 0 to 3 to 1, 0, 1,
                ' 1. The first Try restores a 1, so a non-digit character leaves its slot allowed.
                ' A position past slot 15 throws and is ignored. Slots beyond the end of the
                ' string keep their initial 1.
                For FieldPointer = 0 To Len(Trim(stmp)) - 1 Step 2
                    Try
                        ScreenName(CShort(FieldPointer / 2)) = CByte("1")
                    Catch
                    End Try
                    Try
                        ScreenName(CShort(FieldPointer / 2)) = CByte(stmp.Substring(FieldPointer, 1))
                    Catch
                    End Try
                Next

                ' A 0 in slot 0 denies the whole screen and ends the response at once, before the
                ' other flags are read.
                If CInt(ScreenName(0)) = 0 Then Session("AllowToUse_Proj") = False
                If Session("AllowToUse_Proj") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                ' Slots 1 to 7, 9 to 11, 13 and 15 each map to one session flag; any slot not read
                ' here has no effect on this screen.
                If CInt(ScreenName(1)) = 0 Then Session("AllowUpdate_Proj") = False
                If CInt(ScreenName(2)) = 0 Then Session("AllowDelete_Proj") = False
                If CInt(ScreenName(3)) = 0 Then Session("AllowAddNew_Proj") = False
                If CInt(ScreenName(4)) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False
                If CInt(ScreenName(5)) = 0 Then Session("AllowGroupToUse_Proj") = False
                If CInt(ScreenName(6)) = 0 Then Session("AllowGroupUpdate_Proj") = False
                If CInt(ScreenName(7)) = 0 Then Session("AllowGroupDelete_Proj") = False
                If CInt(ScreenName(9)) = 0 Then Session("AccessToAccTab_Proj") = False
                If CInt(ScreenName(10)) = 0 Then Session("AllowSetBillingInfo_Proj") = False

                If CInt(ScreenName(11)) = 0 Then Session("AccessToDetailTab_Proj") = False
                If CInt(ScreenName(13)) = 0 Then Session("Show_Proj_History") = False

                ' With fewer than 5 paid users the employee-control filter is always skipped.
                ' Otherwise slot 14 decides: a 0 byte gives False, and the grid, child-grid and
                ' lookup queries then add the EmployeeControl join.
                If CInt(gvi_NumOfPaidUsers) < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = CBool(ScreenName(14))
                End If

                If CInt(ScreenName(15)) = 0 Then Session("Show_ContractAmount") = False

            End If 'end of -If gb_SecurityOn = TRUE Then

        Catch myException As Exception
            ' A failure while reading or decoding keeps whatever flags were already set, but turns
            ' the employee-control filter on by setting the skip flag to False.
            Session("giProject_SkipEmployeeControl") = False
        End Try
    End Sub

    ''' <summary>
    ''' Both New controls follow the add-new right; gridProject_SelectedIndexChanged and fp_CancelCP
    ''' apply the same rule again after their own changes.
    ''' </summary>
    Private Sub fp_ImplementProjectSecurity()

        cmdNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
        lnkNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)

    End Sub


    ''' <summary>
    ''' Defaults are written first, so every caption and field-type key exists even when the
    ''' CustomLabel table has no rows or the query fails. Each matching row can then replace a
    ''' default.
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()

        Dim cmdCusLabelProject As OleDbCommand
        Dim dtrCLD_Proj As OleDbDataReader = Nothing
        cmdCusLabelProject = Nothing

        Dim strSQL As String = String.Empty
        Session("gs_Project_CusLabels_1") = "Custom 1"
        Session("gs_Project_CusLabels_2") = "Custom 2"
        Session("gs_Project_CusLabels_3") = "Custom 3"
        Session("gs_Project_CusLabels_4") = "Custom 4"
        Session("gs_Project_CusLabels_5") = "Custom 5"
        Session("gs_Project_CusLabels_6") = "Custom 6"
        Session("gs_Project_CusLabels_7") = "Custom 7"
        Session("gs_Project_CusLabels_8") = "State"
        Session("gs_Project_CusLabels_9") = "Zip"
        Session("gs_Project_CusLabels_10") = "Main Service Tax"
        Session("gs_Project_CusLabels_11") = "Main Expense Tax"
        Session("gs_Project_CusLabels_12") = "Code"
        Session("gs_Project_CusLabels_13") = "Phase"
        Session("gs_Project_CusLabels_14") = "Due Date"

        Session("ProjOther1Type") = ""
        Session("ProjOther2Type") = ""
        Session("ProjOther3Type") = ""
        Session("ProjOther4Type") = ""
        Session("ProjOther5Type") = ""
        Session("ProjOther6Type") = ""
        Session("ProjOther7Type") = ""

        strSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Project'"
        cmdCusLabelProject = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        Try

            dtrCLD_Proj = cmdCusLabelProject.ExecuteReader()
            While dtrCLD_Proj.Read() = True
                ' Matching uses the upper-cased field name, so "Other1" and "OTHER1" both match.
                ' Unknown names are ignored, and a later row with the same name overwrites an
                ' earlier one.
                Select Case CStr(dtrCLD_Proj.Item("cFieldName")).ToUpper
                    Case "OTHER1"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            ' A NULL caption keeps the default. The field type is stored either
                            ' way, and a NULL type becomes "" through the concatenation, which
                            ' fp_ValidateProjectOther treats as no check.
                            Session("gs_Project_CusLabels_1") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                        Session("ProjOther1Type") = dtrCLD_Proj.Item("cFieldType") & ""

                    Case "OTHER2"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_2") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                        Session("ProjOther2Type") = dtrCLD_Proj.Item("cFieldType") & ""

                    Case "OTHER3"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_3") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                        Session("ProjOther3Type") = dtrCLD_Proj.Item("cFieldType") & ""

                    Case "OTHER4"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_4") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                        Session("ProjOther4Type") = dtrCLD_Proj.Item("cFieldType") & ""

                    Case "OTHER5"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_5") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                        Session("ProjOther5Type") = dtrCLD_Proj.Item("cFieldType") & ""

                    Case "OTHER6"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_6") = dtrCLD_Proj.Item("cFieldCaption")
                        End If

                        Session("ProjOther6Type") = dtrCLD_Proj.Item("cFieldType") & ""

                    Case "OTHER7"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_7") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                        Session("ProjOther7Type") = dtrCLD_Proj.Item("cFieldType") & ""

                    ' The label rows from here on change only captions; no field type is kept for
                    ' them.
                    Case "STATE LABEL"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_8") = dtrCLD_Proj.Item("cFieldCaption")
                        End If

                    Case "ZIP LABEL"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_9") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                    Case "MAIN SERVICE TAX (MST)"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_10") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                    Case "MAIN EXPENSE TAX (MET)"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_11") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                    Case "CODE"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_12") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                    Case "PHASE"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_13") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                    Case "DUE DATE"
                        If IsDBNull(dtrCLD_Proj.Item("cFieldCaption")) = False Then
                            Session("gs_Project_CusLabels_14") = dtrCLD_Proj.Item("cFieldCaption")
                        End If
                End Select
            End While

        Catch FSErrException As Exception
        Finally

            ' A failed ExecuteReader leaves the reader Nothing, which is why it is tested before
            ' Close. The reader is closed before its command is disposed.
            If dtrCLD_Proj IsNot Nothing Then dtrCLD_Proj.Close()
            dtrCLD_Proj = Nothing

            cmdCusLabelProject.Dispose()
            cmdCusLabelProject = Nothing

            strSQL = Nothing

        End Try
    End Sub

    Private Sub fp_ControlAttributes()
        ' The selected IDs are read at click time from the hidden field hidSelectedRow and escaped
        ' for the query string. Returning false stops the button from posting back.
        Me.cmdChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Project/frmProjectChange.aspx?PIDs=' + escape(document.getElementById('hidSelectedRow').value),'ProjectBatchChange',940,800,1); return false;")
        Me.lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Project/frmProjectChange.aspx?PIDs=' + escape(document.getElementById('hidSelectedRow').value),'ProjectBatchChange',940,800,1); return false;")

        ' The help page opens on the client. Because the script returns false, cmdHelp_Click does
        ' not run for this button.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_list.htm',false);return false;")
        ' Client handlers on the search box change its colour on click, clean the text on blur and
        ' filter keystrokes.
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtFind.Text = "Search ID"
        txtFind.ForeColor = Color.LightGray

    End Sub

    ''' <summary>
    ''' Builds a count query and a data query with the same security join, sets the grid's virtual
    ''' size from the count, then stores the data statement in session for later paging, sorting and
    ''' searching.
    ''' </summary>
    Private Sub fp_PopulateProjectGrid(Optional ByVal PageNumber As Integer = 0)
        'Set The Current Page Property
        If PageNumber = 0 Then
            gridProject.CurrentPageIndex = 0
        Else
            gridProject.CurrentPageIndex = PageNumber
        End If
        'Set the number of data rows per page on the grid
        gridProject.PageSize = CType(ddRows.SelectedValue, Integer)

        'Get The Number of Records Returned By Our Query
        Dim SQl As String
        Dim lintRecCount As Integer
        'Get The Number of Records in the Database for the Project Form
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then
            ' Users with the read/update/delete-all right see every project except phases,
            ' optionally only Active or Main ones. Other users are limited to rows whose
            ' EmployeeID is their own user ID.
            SQl = "SELECT COUNT(*) FROM Project "
            ' The EmployeeControl join limits rows to projects listed for this user. It is added
            ' only when the skip flag is False, security is on and the user is not SUPERVISOR.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                SQl += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                SQl = SQl & " ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then
                SQl = SQl & " WHERE (ProjectStatus = 'Active' or ProjectStatus = 'Main') AND ProjectIsPhase <> -1;"
            Else
                SQl = SQl & " WHERE ProjectIsPhase <> -1;"
            End If
        Else
            SQl = "SELECT COUNT(*) FROM Project "
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                SQl += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                SQl = SQl & " ON Project.ProjectID = EC.ControlID "
            End If
            SQl += " WHERE EmployeeID= '" & Session("gs_UserID") & "';"
        End If
        ' A NULL count is treated as 1. If the query throws, the count stays 0 and this routine
        ' does not make the grid visible.
        Try
            Dim cmdProjectRecordCount As OleDbCommand = New OleDbCommand(SQl, CType(Session("cnGlobal"), OleDbConnection))
            ''Update lintCount with the record count returned from our query
            If IsDBNull(cmdProjectRecordCount.ExecuteScalar()) = False Then
                lintRecCount = CType(cmdProjectRecordCount.ExecuteScalar(), Integer)
            Else
                lintRecCount = 1
            End If
            'Now Destroy the command object
            cmdProjectRecordCount.Dispose() : cmdProjectRecordCount = Nothing
        Catch ex As Exception
        End Try

        'Set the number of total data rows on the grid
        gridProject.VirtualItemCount = lintRecCount
        ' Saved so that fp_RefreshGrid can restore the virtual count on requests that bind without
        ' counting again.
        Session("ProjectVirtualCount") = lintRecCount
        If lintRecCount > 0 Then
            gridProject.Visible = True
        End If
        'Get the data to put into the grid from our Project Table
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then
            ' The data query lists the same columns in both branches, so the grid's bound columns
            ' work whichever right the user has.
            SQl = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType FROM Project "
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                SQl += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                SQl = SQl & " ON Project.ProjectID = EC.ControlID "
            End If

            If chkShowActive.Checked = True Then
                SQl = SQl & " WHERE (ProjectStatus = 'Active' or ProjectStatus = 'Main') AND ProjectIsPhase <> -1"
            Else
                SQl = SQl & " WHERE ProjectIsPhase <> -1"
            End If
        Else
            SQl = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType  FROM Project "
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                SQl += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                SQl = SQl & " ON Project.ProjectID = EC.ControlID "
            End If
            SQl += " WHERE EmployeeID= '" & Session("gs_UserID") & "' AND ProjectIsPhase <> -1"
        End If


        ' The statement without ORDER BY is stored so that sorting and searching can append their
        ' own clauses to it.
        Session("pfs_Select") = SQl

        Dim OrderClause As String
        'Set the Sort Order
        If Session("pfs_OrderBy") <> "" Then
            ' Uses the order from saved settings or from the last sort. The fallback shows the
            ' most recently updated projects first.
            OrderClause = CStr(Session("pfs_OrderBy"))
        Else
            OrderClause = " ORDER BY Project.LastUpdated DESC"
        End If
        Session("pfs_sSQL") = SQl & OrderClause & ";"

        ' The page number and the dropdown's page size are passed to gf_GetDataTable. With custom
        ' paging, the pager takes its page count from VirtualItemCount: 45 projects at 10 rows per
        ' page give 5 pages.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), CType(PageNumber, Short), CType(ddRows.SelectedValue, Short), fs_MaxRecords, True)
        ''Set The Sort Order and Bind Data Grid
        BindGrid(gridProject, dt)
        ' Keeps session's list of visible project IDs in step with the rows just bound.
        fp_CopyProjectIDToTempTable(dt)
    End Sub

    ''' <summary>
    ''' pGetAll rebuilds everything through fp_PopulateProjectGrid. Otherwise the given table is
    ''' bound as it is, and a page index of -1 leaves the grid untouched.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True)
        If pGetAll Then
            fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        Else
            If pCurrentPageIndex <> -1 Then
                'Set the correct virtual item count
                gridProject.VirtualItemCount = CInt(Session("ProjectVirtualCount"))

                'PageNumber won't be 0 when we got here from accessing a child resource
                If pCurrentPageIndex = 0 AndAlso Request.Params("CurrentPageNo") <> "" Then
                    ' A page index of 0 together with a CurrentPageNo parameter means a return
                    ' from the edit screen, so the page number in the request wins.
                    gridProject.CurrentPageIndex = CInt(Request.Params("CurrentPageNo"))
                Else
                    gridProject.CurrentPageIndex = pCurrentPageIndex
                End If

                gridProject.PageSize = CType(ddRows.SelectedValue, Integer)
                BindGrid(gridProject, pDataTable)
                ' Copies from the dt field, not from pDataTable. Both callers in this class assign
                ' dt and then pass it, so the two are the same table.
                fp_CopyProjectIDToTempTable(dt)

                'Check to see if we got here from accessing a child resource
                If Not pSkipRowIndexing AndAlso Request.Params("rowIndex") <> "" Then
                    ' Kept in ViewState so the requested row survives into the later checks of
                    ' this request.
                    Me.ViewState("rowIndex") = Request.Params("rowIndex")

                    'RowIndex is for the page view.  We are now doing all records.
                    'The value from Request.Params("rowIndex") is for the page view you are coming from.  We are using this value to set all records view   

                    If Request.Params("Status") <> "Active" And chkShowActive.Checked Then
                        ' A project that is not Active is hidden while the active-only filter is
                        ' on, so no row is selected.
                        gridProject.SelectedIndex = -1

                    ElseIf CInt(Me.ViewState("rowIndex")) >= gridProject.PageSize Then
                        ' A row index at or past one page's size is taken as counted across all
                        ' pages and shifted into the current page. With rowIndex 23, 10 rows per
                        ' page and page index 2, the selection becomes 23 - 20 = 3.
                        gridProject.SelectedIndex = CInt(Me.ViewState("rowIndex")) - (gridProject.CurrentPageIndex * gridProject.PageSize)
                    Else
                        gridProject.SelectedIndex = CInt(Me.ViewState("rowIndex"))
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Rows whose ProjectID is NULL or empty are skipped, because DBNull &amp; "" gives "". The
    ''' list in session therefore holds only real IDs, in grid order, and is removed when the screen
    ''' is closed.
    ''' </summary>
    Private Sub fp_CopyProjectIDToTempTable(ByVal pdt As DataTable)
        Dim lintIndex As Integer
        Dim tblProject As New DataTable
        tblProject.Columns.Add("ProjectID", System.Type.GetType("System.String"))
        For lintIndex = 0 To pdt.Rows.Count - 1
            If pdt.Rows(lintIndex)("ProjectID") & "" <> "" Then

                tblProject.Rows.Add(New Object() {pdt.Rows(lintIndex)("ProjectID")})

            End If
        Next lintIndex
        Session("TempTableProjectID") = tblProject
        tblProject = Nothing
    End Sub
    ''' <summary>
    ''' The permission check applies only when the source grid is gridProject. The ID comes from
    ''' column 2 and is passed in Session("ProjectID") because fp_DeleteCP reads it from there.
    ''' </summary>
    Protected Sub gridProject_DeleteCommand(ByVal [source] As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.DeleteCommand
        If CStr(CType(source, DataGrid).ID) = "gridProject" Then
            If Not Session("AllowDelete_Proj") Then
                Exit Sub
            End If
        End If
        Session("ProjectID") = e.Item.Cells(2).Text
        fp_DeleteCP()
    End Sub

    Protected Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound
        Dim FSProjectChildCount As Object
        ' Header tooltips use caption 0 for the ID, name, manager, client, status and
        ' contract-type columns.
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = CStr(Session("gs_Project_CusLabels_0")) & " ID"
            e.Item.Cells(3).ToolTip = "Name of the " & CStr(Session("gs_Project_CusLabels_0"))
            e.Item.Cells(4).ToolTip = "Manager of a " & CStr(Session("gs_Project_CusLabels_0"))
            e.Item.Cells(5).ToolTip = "Client of a " & CStr(Session("gs_Project_CusLabels_0"))
            e.Item.Cells(6).ToolTip = "Status of the " & CStr(Session("gs_Project_CusLabels_0"))
            e.Item.Cells(9).ToolTip = "Contract Type of the " & CStr(Session("gs_Project_CusLabels_0"))
        End If

        ' Data rows of every kind get the selection and navigation handlers.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Empty cells render as "&nbsp;", so padding rows with no ID get no handlers and have
            ' any old ones removed.
            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim <> "" Then

                ' JavaScriptStringEncode keeps quotes in an ID from breaking the single-quoted
                ' script argument. The last argument tells SaveSelectedIds whether the call came
                ' from hovering or from a click.
                e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.Image).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(2).Text) & "',event,false);")
                e.Item.Attributes.Add("onmouseover", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.Image).ClientID & "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(2).Text) & "',event,true);")
                e.Item.Style("cursor") = "hand"
                e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"
                ' RowIndexForSelection is the 1-based position across all pages: with 10 rows per
                ' page, page index 2 and item 3 it is 10*2+3+1 = 24. CurrentPageNo and pRowindex
                ' let the edit screen send the user back to the same page and row.
                e.Item.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='ProjectEdit.aspx?RowIndexForSelection=" & CType(Me.gridProject.PageSize * gridProject.CurrentPageIndex + e.Item.ItemIndex + 1, String) & "&ProjectID=" + System.Web.HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString()) & "&CurrentPageNo=" & gridProject.CurrentPageIndex & "&pRowindex=" & e.Item.ItemIndex & "&ProjectLevel=1';")
                e.Item.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(2).ToolTip = "Edit " + CStr(Session("gs_Project_CusLabels_0"))
            Else
                e.Item.Cells(2).Attributes.Remove("onclick")
                e.Item.Cells(2).Attributes.Remove("onMouseOver")
                e.Item.Cells(2).ToolTip = ""
            End If

        End If

        ' A row whose cell 5 reads Inactive gets an InActive tooltip and a grey foreground.
        If e.Item.Cells(5).Text = "Inactive" Then
            e.Item.ToolTip = "InActive"
            e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
        End If

        ' Delete buttons get a confirm prompt. Without the delete right they are disabled and
        ' given a tooltip explaining why. Selected rows are not in this condition.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
            If Not Session("AllowDelete_Proj") Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If

            'check if project Phase is available for current code then display plus(+) sign button
            FSProjectChildCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" + Trim(e.Item.Cells(2).Text).Replace("'", "''") + "' AND ProjectIsPhase = -1;", CType(Session("cnGlobal"), OleDbConnection))
            ' One count query runs per row. Any child flagged as a phase under this ID turns the
            ' expander into a plus sign. Quotes in the ID are doubled for the SQL literal.
            If CInt(FSProjectChildCount) > 0 Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
            End If

            'Some machines do not identify the " " (white space) in a Cell, so &nbsp; is checked in code.
            If e.Item.Cells(2).Text = "&nbsp;" Then
                ' A blank row's expander loses its click handler.
                CType(e.Item.FindControl("ImageP"), ImageButton).Attributes.Remove("onclick")
            End If

            ' Only expanders showing plus or minus are enabled; others keep whatever the markup
            ' sets.
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Or CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-runs the stored statement for the new page, using the session MaximumRecords value.
    ''' Clearing the selection and resetting the session keys stops a choice made on the old page
    ''' from carrying over.
    ''' </summary>
    Private Sub gridProject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged
        'Set the Current Page Property
        gridProject.CurrentPageIndex = e.NewPageIndex
        Session("pPageNumber") = e.NewPageIndex

        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), CType(gridProject.CurrentPageIndex, Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)

        BindGrid(gridProject, dt)
        fp_CopyProjectIDToTempTable(dt)

        'Clear any selected item
        gridProject.SelectedIndex = -1
        'Let the grids selected event clear out the rest
        fp_ProcessControlData(True, False, "")

    End Sub


    ''' <summary>
    ''' Clicking the same column again flips the direction; a different column starts ascending.
    ''' Example: ProjectName once gives "ProjectName ASC", and a second click gives "ProjectName
    ''' DESC".
    ''' </summary>
    Private Sub gridProject_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        Dim strSortOrder As String
        'Sub in the new sort field
        If Session("pfs_LastSortField") = e.SortExpression.ToString() Then
            'flip the sort order
            If Session("pfs_LastSortOrder") = "ASC" Then
                strSortOrder = e.SortExpression.ToString() & " DESC"
                Session("pfs_LastSortOrder") = "DESC"
            Else
                strSortOrder = e.SortExpression.ToString() & " ASC"
                Session("pfs_LastSortOrder") = "ASC"
            End If
        Else
            strSortOrder = e.SortExpression.ToString() & " ASC"
            Session("pfs_LastSortOrder") = "ASC"
        End If

        ' Also used by cmdFind_Click as the column that is searched with Like.
        Session("ProjectSortField") = e.SortExpression.ToString()

        'updated the sort order text box
        Select Case CStr(Session("ProjectSortField"))
            ' The search box prompt names the column that a Find will now search.
            Case "ProjectID"
                txtFind.Text = "Search Project ID"
            Case "ProjectName"
                txtFind.Text = "Search Project Name"
            Case "ClientID"
                txtFind.Text = "Search Client ID"
            Case "EmployeeID"
                txtFind.Text = "Search Manager"
            Case Else
                txtFind.Text = "Search ID"
        End Select

        'make the select statement the new sort order
        Session("pfs_OrderBy") = " ORDER BY " & strSortOrder
        ' Rebuilt from pfs_Select, so the active-only and security filters of the last grid fill
        ' remain, while any Find filter is dropped.
        Session("pfs_sSQL") = Session("pfs_Select") & Session("pfs_OrderBy") & ";"

        ' The current page index is kept and the virtual count is not recalculated; only the row
        ' order changes.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), CType(gridProject.CurrentPageIndex, Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
        BindGrid(gridProject, dt)

        'Remember the new sort order for next time
        Session("pfs_LastSortField") = e.SortExpression.ToString()

        ' No selection survives a re-sort, because row positions change.
        gridProject.SelectedIndex = -1

        ' Saved per user, so fp_GetProjectSettings restores this order on the next visit.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_GRID_SORTFLD", strSortOrder, True, Session("gs_UserID").ToUpper)
    End Sub

    ''' <summary>
    ''' ProjectLevel tells the edit screen the nesting depth. Rows in the first child grid send 2,
    ''' and the next two handlers send 3 and 4. Only the row's position within its own grid is
    ''' passed.
    ''' </summary>
    Protected Sub HprojGridChild_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            e.Item.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='ProjectEdit.aspx?pRowindex=" & e.Item.ItemIndex & "&ProjectID=" + System.Web.HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString()) & "&ProjectLevel=2';")
            e.Item.Cells(2).Style("cursor") = "hand"

        End If
    End Sub
    ''' <summary>
    ''' Same navigation as the first child grid, for the second nesting level.
    ''' </summary>
    Protected Sub HprojGridChild2_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            e.Item.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='ProjectEdit.aspx?pRowindex=" & e.Item.ItemIndex & "&ProjectID=" + System.Web.HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString()) & "&ProjectLevel=3';")
            e.Item.Cells(2).Style("cursor") = "hand"

        End If
    End Sub

    ''' <summary>
    ''' Same navigation again, for the third nesting level.
    ''' </summary>
    Protected Sub HprojGridChild3_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            e.Item.Cells(2).Attributes.Add("onclick", "javascript:window.location.href='ProjectEdit.aspx?pRowindex=" & e.Item.ItemIndex & "&ProjectID=" + System.Web.HttpUtility.UrlEncode(e.Item.Cells(2).Text.ToString()) & "&ProjectLevel=4';")
            e.Item.Cells(2).Style("cursor") = "hand"

        End If
    End Sub
    ''' <summary>
    ''' Tells the two child grids apart by their IDs. For projGridChild1, the nested projGridChild2
    ''' was already filled by fp_fillChildGrid's recursion, so only the icon and visibility flip.
    ''' For projGridChild2, the nested projGridChild3 is filled on expand and then shown.
    ''' </summary>
    Public Sub HprojGridChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If CType(sender, DataGrid).ID = "projGridChild1" Then
            If Not CType(sender, DataGrid) Is Nothing Then
                If CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif"
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild2"), DataGrid).Visible = True
                ElseIf CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Then
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
                    CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild2"), DataGrid).Visible = False
                End If
            End If
        End If

        If CType(sender, DataGrid).ID = "projGridChild2" Then
            If Not CType(sender, DataGrid) Is Nothing Then
                If Not CType(sender, DataGrid) Is Nothing Then
                    If CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                        fp_fillChildGrid(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).Cells(2).Text, CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid))
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif"
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid).Visible = True
                    ElseIf CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Then
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
                        CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("projGridChild3"), DataGrid).Visible = False
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Printing is enabled once a row is chosen. The chosen project's details are loaded into
    ''' session through fp_ProcessControlData, after its reset.
    ''' </summary>
    Private Sub gridProject_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridProject.SelectedIndexChanged
        cmdPrint.Enabled = True

        cmdNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
        lnkNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)

        ' Get Clicked Selection  
        Dim FSSelectedProjectID As String = gridProject.SelectedItem.Cells(2).Text
        Call fp_ProcessControlData(True, True, FSSelectedProjectID)
    End Sub
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        Response.Redirect("ProjectEdit.aspx")
    End Sub
    ''' <summary>
    ''' Clears the selected-project keys and the ID list before leaving, so another screen does not
    ''' pick up a stale selection.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = ""
        Session.Remove("TempTableProjectID")
        fp_NavigateToHome()
    End Sub
    ''' <summary>
    ''' Same cleanup as the Close button, for the link version.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = ""
        Session.Remove("TempTableProjectID")
        fp_NavigateToHome()
    End Sub
    ''' <summary>
    ''' Navigation happens in the browser: the LogoutNavigator script is registered to run on the
    ''' next render. On Error Resume Next lets the registration go ahead past any error from the
    ''' lines before it.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing

        Me.MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Returns to the first page with no selection and an empty ProjectMode.
    ''' chkShowActive_CheckedChanged uses this path to re-query with the new filter.
    ''' </summary>
    Public Sub fp_CancelCP()
        cmdNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
        lnkNew.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
        gridProject.Enabled = True
        Call fp_PopulateProjectGrid(0)
        gridProject.SelectedIndex = -1
        Call fp_ProcessControlData(True, False, "")
        Session("ProjectMode") = ""
    End Sub
    ''' <summary>
    ''' Four guard queries run in order: time entries, expense log, transactions, then child phases.
    ''' The first one that finds data shows an alert, clears ProjectMode and leaves without deleting
    ''' anything.
    ''' </summary>
    Private Sub fp_DeleteCP()
        Dim lsSQLCriteria As String
        Dim cmdProjectRecCheck As OleDbCommand
        Dim FSResult As Short = 0
        Dim ls_ProjectDataFile As String
        'Set up our SQL command object to check the record count in the table
        lsSQLCriteria = "SELECT TimeEntry.ProjectID"
        lsSQLCriteria = lsSQLCriteria & " FROM TimeEntry"
        lsSQLCriteria = lsSQLCriteria & " WHERE TimeEntry.ProjectID = '" & Trim(CStr(Session("ProjectID"))) & "';"
        cmdProjectRecCheck = New OleDbCommand(lsSQLCriteria, CType(Session("cnGlobal"), OleDbConnection))

        Try

            ' ExecuteScalar yields the first ProjectID found, or Nothing when there are no rows.
            ' Nothing compares equal to an empty string, so a project with no time entries passes
            ' this check.
            If cmdProjectRecCheck.ExecuteScalar() <> "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because possible time entries, expense entries or Invoices are associated with this project. It is recommended to delete the associated data first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            cmdProjectRecCheck.Dispose()

            lsSQLCriteria = "SELECT ExpenseLog.ProjectID"
            lsSQLCriteria = lsSQLCriteria & " FROM ExpenseLog"
            lsSQLCriteria = lsSQLCriteria & " WHERE ExpenseLog.ProjectID = '" & Trim(CStr(Session("ProjectID"))) & "';"
            cmdProjectRecCheck = New OleDbCommand(lsSQLCriteria, CType(Session("cnGlobal"), OleDbConnection))

            If cmdProjectRecCheck.ExecuteScalar() > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because possible Expense entries or entries or Invoices are associated with this" & Session("gs_Project_CusLabels_0") & ". It is recommended to use the Archive module or delete the associated data first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            cmdProjectRecCheck.Dispose()

            lsSQLCriteria = "SELECT TransactionTable.ProjectID"
            lsSQLCriteria = lsSQLCriteria & " FROM TransactionTable"
            lsSQLCriteria = lsSQLCriteria & " WHERE TransactionTable.ProjectID = '" & Trim(CStr(Session("ProjectID"))) & "';"
            cmdProjectRecCheck = New OleDbCommand(lsSQLCriteria, CType(Session("cnGlobal"), OleDbConnection))

            If cmdProjectRecCheck.ExecuteScalar() <> "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because possible Expense entries or entries or Invoices are associated with this " & Session("gs_Project_CusLabels_0") & ".It is recommended to use the Archive module or delete the associated Transactions first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            cmdProjectRecCheck.Dispose()

            ' Phases are child rows flagged as phases under this project's ID; any count above 0
            ' blocks the delete.
            lsSQLCriteria = "SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Trim(CStr(Session("ProjectID"))) & "' AND ProjectIsPhase = -1;"
            cmdProjectRecCheck = New OleDbCommand(lsSQLCriteria, CType(Session("cnGlobal"), OleDbConnection))

            If cmdProjectRecCheck.ExecuteScalar() > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because It is recommended to first delete the phases for this " & Session("gs_Project_CusLabels_0") & ".'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If

            cmdProjectRecCheck.Dispose()

            ' FSResult keeps only the result of the ProjectGroupDetail call. When it is 0, the
            ' detail rows are also removed by a direct DELETE, an ID-history entry is added, and
            ' the current page is reloaded from the stored statement.
            FSResult = gf_DeleteRecord(CStr(Session("ProjectID")), "ProjectID", "Project", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
            FSResult = gf_DeleteRecord(CStr(Session("ProjectID")), "ProjectID", "ProjectGroupDetail", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))

            If FSResult = 0 Then
                lsSQLCriteria = "DELETE FROM ProjectGroupDetail WHERE ProjectID = '" & Trim(CStr(Session("ProjectID"))) & "'"
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQLCriteria)

                gp_ChangeIDHistoryAddRecord(1, "Project", CStr(Session("ProjectID")), CStr(Session("ProjectID")), Session("gs_UserID").ToString)

                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), CType(gridProject.CurrentPageIndex, Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
                fp_RefreshGrid(dt, , gridProject.CurrentPageIndex, True)
                gridProject.SelectedIndex = -1
            End If
            Try
                ' Logged whether or not the deletes returned 0. It has its own Try, so a logging
                ' failure does not reach the outer handler.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Delete", Session("ProjectID").ToString.Trim & " ")
            Catch ex As Exception
            End Try
        Catch FSexcept As Exception
        Finally
            ' The command reference and the locals are released on every path, including the early
            ' exits taken by the guard checks.
            cmdProjectRecCheck = Nothing
            FSResult = 0
            lsSQLCriteria = Nothing : ls_ProjectDataFile = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Saves the list position, which fp_GetProjectSettings restores into SelectedIndex. The page
    ''' is reset to 0 because page boundaries move when the page size changes.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridProject.CurrentPageIndex = 0
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PROJECT", CStr(ddRows.SelectedIndex), True, UCase(Session("gs_UserID")))


        Call fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        fp_ProcessControlData(True, False, "")
        Session("ProjectMode") = ""
        gridProject.SelectedIndex = -1

    End Sub
    ''' <summary>
    ''' Needs at least one Employee and one Client whose Status is NULL or Active. When either count
    ''' is NULL or below 1, it writes a message page with a link back to the main screen and ends
    ''' the response.
    ''' </summary>
    Private Sub ff_Emp_Cli_Exists()
        Dim cmdEmp_Cli As New OleDbCommand("SELECT COUNT(EmployeeID) FROM Employee WHERE Status Is NULL OR Status='Active';", CType(Session("cnGlobal"), OleDbConnection))
        If IsDBNull(cmdEmp_Cli.ExecuteScalar()) Or cmdEmp_Cli.ExecuteScalar() < 1 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Employees " & ("in your " + Session("gs_MyProductName") + " data file.</B></FONT><br><P><P>If Employee(s) exist then make sure at least one Employee ") & "is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            cmdEmp_Cli.Dispose()
            Response.End()
        End If
        cmdEmp_Cli.CommandText = "SELECT COUNT(ClientID) FROM Client WHERE Status IS Null OR Status='Active';"
        If IsDBNull(cmdEmp_Cli.ExecuteScalar()) Or cmdEmp_Cli.ExecuteScalar() < 1 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Clients " & ("in your " + Session("gs_MyProductName") + " data file.</B></FONT><br><P><P>If Client(s) exist then make sure at least one Client ") & "is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            cmdEmp_Cli.Dispose()
            Response.End()
        End If
        cmdEmp_Cli.Dispose()
    End Sub
    ''' <summary>
    ''' Opens the edit screen with no ProjectID, the same as the New button.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Response.Redirect("ProjectEdit.aspx")
    End Sub
    ''' <summary>
    ''' Counts matches first and then rebuilds the grid with the search appended to the stored base
    ''' query. A search that finds nothing, or that names an Inactive or Archived project, falls
    ''' back to the unfiltered list with a message.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        'Find all the appropriate records and pass them into our project collection.
        'This will then determine the current record to view.
        Dim cmdProjectRecCount As OleDbCommand
        Dim lintItemCount As Integer

        ' With no sort chosen yet, the search runs on ProjectID.
        If Session("ProjectSortField") = "" Then
            Session("ProjectSortField") = "ProjectID"
        End If

        Session("ProjectMode") = ""

        If Not txtFind.Text = "" Then
            ' The last sorted column decides what is searched. Single quotes are doubled for the
            ' SQL literal.
            Session("fs_ProjectWhere") = " WHERE (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
        Else
            Session("fs_ProjectWhere") = ""
        End If

        ' The count runs over the whole Project table with only the search filter, without the
        ' security join or phase filter that the grid uses.
        Dim SQl As String = "SELECT COUNT(*) FROM Project " & Session("fs_ProjectWhere")
        cmdProjectRecCount = New OleDbCommand(SQl, CType(Session("cnGlobal"), OleDbConnection))

        Try
            If IsDBNull(cmdProjectRecCount.ExecuteScalar()) = False Then
                lintItemCount = CType(cmdProjectRecCount.ExecuteScalar(), Integer)

                If lintItemCount = 0 Then

                    cmdProjectRecCount.Dispose()
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please search again for an item in Code:Sub format. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

                    ' Falls back to the unfiltered statement on page 0 and clears the search box,
                    ' so the user sees the full list again.
                    Session("pfs_sSQL") = Session("pfs_Select") & Session("pfs_OrderBy") & ";"
                    gridProject.CurrentPageIndex = 0
                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), 0, CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)

                    BindGrid(gridProject, dt)
                    gridProject.SelectedIndex = -1
                    txtFind.Text = ""
                    Session("fs_ProjectWhere") = ""
                    Exit Sub
                Else
                    ' The pager is sized from the search count before the filtered page is
                    ' fetched.
                    gridProject.VirtualItemCount = lintItemCount


                    If txtFind.Text <> "" And Not chkShowActive.Checked Then
                        ' Rewritten to start with AND, because pfs_Select already ends in a WHERE
                        ' clause. With sort field ProjectName and text Road, the statement becomes
                        ' "... WHERE ProjectIsPhase <> -1 AND (ProjectName Like '%Road%')  ORDER
                        ' BY ...;".
                        Session("fs_ProjectWhere") = " AND (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "


                    ElseIf chkShowActive.Checked Then
                        ' With the active filter on, the AND form is used even for empty text;
                        ' Like '%%' then matches every non-NULL value.
                        Session("fs_ProjectWhere") = " AND (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
                    Else
                        ' With empty text and no active filter, the grid is refilled unfiltered
                        ' and the filter string is cleared.
                        Call fp_PopulateProjectGrid(0)
                        Session("fs_ProjectWhere") = ""
                    End If

                    Session("pfs_sSQL") = Session("pfs_Select") & Session("fs_ProjectWhere") & Session("pfs_OrderBy") & ";"
                    gridProject.CurrentPageIndex = 0
                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), 0, CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)

                    Dim Status As String
                    ' Looks the text up as an exact ProjectID. Text without a colon gets one
                    ' appended, so "ABC" is looked up as "ABC:", which matches the Code:Sub format
                    ' named in the no-data alert. An Inactive or Archived match shows a notice and
                    ' reverts to the unfiltered list.
                    Status = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project where ProjectID='" & IIf(txtFind.Text.Trim.Contains(":"), txtFind.Text.Trim.Replace("'", "''") & "'", txtFind.Text.Trim.Replace("'", "''") & ":'"), CType(Session("cnGlobal"), OleDbConnection))
                    If Status.ToString = "Inactive" Or Status.ToString = "Archived" Then
                        Call Alert.Show("The record you are looking for is either archived, inactive or does not exist.If you have set any filters, you may need to turn them off and try again.", "alert")
                        Session("pfs_sSQL") = Session("pfs_Select") & Session("pfs_OrderBy") & ";"
                        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), 0, CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
                    End If

                    BindGrid(gridProject, dt)
                    gridProject.SelectedIndex = -1

                End If
            Else
                ' A NULL count gives a one-row pager and a message, and the grid keeps its current
                ' rows.
                lintItemCount = 1
                gridProject.VirtualItemCount = lintItemCount
                gridProject.SelectedIndex = -1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

            ' Disposed on the normal path; the early exit for a zero count disposes it before
            ' leaving.
            cmdProjectRecCount.Dispose()
            cmdProjectRecCount = Nothing
        Catch FSexcept As Exception

        End Try
    End Sub

    ''' <summary>
    ''' pDoReset clears the selected-project keys. pDoFlood then loads the project whose ID is
    ''' given. The two are independent, so a caller can reset without loading.
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        Dim sSQL As String
        Dim cmdProject As OleDbCommand = Nothing
        Dim dtrProject As OleDbDataReader = Nothing
        Dim ldtProject As DateTime
        Dim FSclientID As String

        If pDoReset = True Then
            Try
                FSChildNodes.Clear()
                Session("ProjectMode") = ""
                Session("ProjectID") = ""
                Session("pClientID") = ""
            Catch FSexcept As Exception
            End Try
        End If

        If pDoFlood = True Then
            sSQL = String.Empty
            FSclientID = String.Empty

            If pID <> "" Then

                ' The ID is matched exactly. If no row matches, the loop never runs and the
                ' session keys stay as the reset left them.
                sSQL = "SELECT * FROM Project WHERE ProjectID = '" & pID & "';"

                Try
                    cmdProject = New OleDbCommand(sSQL, CType(Session("CnGlobal"), OleDbConnection))
                    dtrProject = cmdProject.ExecuteReader()

                    While dtrProject.Read() = True

                        ' Edit mode and the project's name, ID and client are put into session for
                        ' the screens that follow. CheckSameAsClient is reset to "0" for each
                        ' project loaded.
                        Session("ProjectMode") = "Edit"
                        Session("ProjectName") = dtrProject.Item("ProjectName")
                        Session("ProjectID") = dtrProject.Item("ProjectID") & ""
                        Session("pClientID") = dtrProject.Item("ClientID")

                        Session("CheckSameAsClient") = "0"  'default setting for each project

                    End While

                    'Destroy our records set and command objects
                    dtrProject.Close()
                    dtrProject = Nothing

                Catch FSexcept As Exception

                Finally

                    ' The command is disposed even when the reader fails; the reader itself is
                    ' closed only on the success path.
                    cmdProject.Dispose() : cmdProject = Nothing
                    sSQL = Nothing : ldtProject = Nothing
                    FSclientID = Nothing
                End Try

            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the grid and selection first, so that ProjectMode New is the last value written.
    ''' </summary>
    Private Sub fp_ClickNew()
        Call fp_CancelCP()
        Call fp_ProcessControlData(True)
        Session("ProjectMode") = "New"
    End Sub


    ''' <summary>
    ''' Clears ProjectMode and opens the detailed project report through gp_OpenReport.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Session("ProjectMode") = ""
        Call gp_OpenReport("Project Master File (Details)", Session, Me.Page, True, False)
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Session("ProjectMode") = ""
        Call gp_OpenReport("Project Master File (Details)", Session, Me.Page, True, False)
    End Sub

    ''' <summary>
    ''' Only clears ProjectMode; the help page is handled by the client-side script set in
    ''' fp_ControlAttributes.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session("ProjectMode") = ""
    End Sub
    ''' <summary>
    ''' Clears ProjectMode only.
    ''' </summary>
    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ProjectMode") = ""
    End Sub

    ''' <summary>
    ''' Matches the trimmed ID exactly and alerts when a row exists. If the query throws, the
    ''' function reaches its end and returns the default False.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        Dim cmdProjectDup As OleDbCommand
        cmdProjectDup = New OleDbCommand("SELECT Count(*) FROM Project WHERE ProjectID='" & Trim(ProjID) & "'", CType(Session("cnGlobal"), OleDbConnection))
        Try
            If cmdProjectDup.ExecuteScalar() > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("gs_Project_CusLabels_0") & " ID. Code and phase combination must be unique.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch FSexcept As Exception
        Finally
            cmdProjectDup.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fills only when the table is empty or a refill is requested. The adapter uses the
    ''' gs_ConnectString session value, not the shared connection, so Fill opens and closes its own
    ''' connection.
    ''' </summary>
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        Dim lsPSQL As String

        If f_dtProject.Rows.Count < 1 Or FillTable Then
            lsPSQL = "SELECT Project.* FROM Project " & _
            "WHERE ProjectID='" & CStr(Session("ProjectID")) & "'"
            dAdapterDest = New OleDbDataAdapter(lsPSQL, CStr(Session("gs_ConnectString")))
            dAdapterDest.Fill(f_dtProject)
        End If
    End Sub
    Private Sub fp_MarkTEasBillable(ByVal blnBillable As Boolean)
        'This procedure marks all time entries as billable/ not billable depending on passed parameter
        Dim cmdUpdateTE As OleDbCommand
        Dim sSQL As String = String.Empty

        If blnBillable Then
            ' Entries move from TEBill 0 to -1 only when their activity has ActivityBillable -1;
            ' entries on other activities are left unchanged.
            sSQL = "UPDATE TimeEntry SET TEBill = -1 WHERE ((ProjectID = '" & Session("ProjectID")
            sSQL = sSQL & "') AND (TEBill = 0) " & " AND (ActivityID IN (SELECT ActivityID FROM "
            sSQL = sSQL & "Activity WHERE ActivityBillable = -1)));"

        ElseIf Not blnBillable Then
            ' Clearing works the other way: every entry at -1 for the project goes back to 0,
            ' whatever its activity.
            sSQL = "UPDATE TimeEntry SET TEBill = 0 WHERE ((ProjectID = '" & Session("ProjectID")
            sSQL = sSQL & "') AND (TEBill = -1));"
        End If

        ' Errors are swallowed, so a failed update leaves the time entries unchanged and gives the
        ' caller no signal.
        Try
            cmdUpdateTE = New OleDbCommand(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            cmdUpdateTE.ExecuteNonQuery()
            cmdUpdateTE.Dispose()

        Catch FSexcept As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds three lookup tables in session: clients, managers and projects. Each has its own Try,
    ''' so a failure in one does not stop the next. FloodClientOnly stops after the client list.
    ''' </summary>
    Private Sub fp_PopulateAjaxTable(Optional ByVal FloodClientOnly As Boolean = False)
        'This procedure populates Project table with Project details.
        'Create the Project table against the required columns
        Dim newrow As DataRow

        ' This local table shadows the dt field, so building the lookups does not disturb the
        ' grid's page data.
        Dim dt As DataTable
        Dim ClientFilterstr As String
        Dim ls_ClientFilter As String
        Dim EMPFilterstr As String
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' On SQL the parts are joined with + and coalesce, so a NULL part becomes empty.
                ' An ID reads like "C01 |. Lname |. Fname |. Company |. E07".
                ClientFilterstr = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                ' For other providers the doubled quotes put a double-quoted " |. " literal into
                ' the SQL text, and the parts are joined with & inside the query.
                ClientFilterstr = "SELECT Client.ClientID, Client.ClientID & """ & " |. " & """  & ClientLName & """ & " |. " & """   & ClientFName & """ & " |. " & """  & ClientCompany & """ & " |. " & """  & EmployeeID  as ID  FROM Client "
            End If

            ' Limits clients to those owning at least one project listed for the user in
            ' EmployeeControl. DISTINCT stops a client with several such projects from appearing
            ' more than once.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ClientFilterstr = ClientFilterstr + "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                ClientFilterstr = ClientFilterstr + "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ClientFilterstr += "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                ClientFilterstr = ClientFilterstr + "ON Project.ProjectID = EC2.ControlID) EC "
                ClientFilterstr = ClientFilterstr + "ON Client.ClientID = EC.ClientID "
            End If

            ClientFilterstr = ClientFilterstr + " WHERE (Status = 'Active'  OR Status Is Null) "
            ls_ClientFilter = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))

            ClientFilterstr = ClientFilterstr + " ORDER BY Client.ClientID;"

            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ClientFilterstr, 0, 10, Session("MaximumRecords"), True)   '10 as default row number to load all clients along with filtered clients

            ' A blank first row gives the list an empty choice. newrow(0) fills the ClientID
            ' column, while the ID column stays NULL.
            newrow = dt.NewRow
            newrow(0) = ""
            dt.Rows.InsertAt(newrow, 0)

            Session("ClientData") = dt

        Catch FSexcept As Exception

        End Try

        ' Callers that need only the client list stop here.
        If FloodClientOnly Then Exit Sub

        Try

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ClientFilterstr = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ClientFilterstr = "SELECT EmployeeID & """ & " |. " & """ & EmpLName & """ & " |. " & """  & EmpFName & """ & " |. " & """ & EmpMI & """ & " |. " & """ &  EmpTitle as ID"
            End If

            ' Only employees whose Status is NULL or Active can be chosen as managers.
            ClientFilterstr = ClientFilterstr + " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "
            EMPFilterstr = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' A trailing comma is removed from the saved employee filter string.
            If EMPFilterstr.EndsWith(",") Then EMPFilterstr = EMPFilterstr.Substring(0, EMPFilterstr.Length - 1)

            ClientFilterstr = ClientFilterstr + " ORDER BY EmployeeID;"

            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ClientFilterstr, 1, 100, Session("MaximumRecords"), True)
            ' Stored as the manager lookup list.
            Session("ManagerData") = dt
            dt.Dispose()
        Catch FSexcept As Exception

        End Try

        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ClientFilterstr = "SELECT ProjectID  AS ID FROM Project "
            Else
                ClientFilterstr = "SELECT ProjectID  AS ID   FROM Project "
            End If

            ' Here the EmployeeControl join depends only on the skip flag, not on security being
            ' on or on the SUPERVISOR check used elsewhere.
            If Session("giProject_SkipEmployeeControl") = False Then
                ClientFilterstr += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                ClientFilterstr = ClientFilterstr + " ON Project.ProjectID = EC.ControlID "
            End If

            ' Every status except Inactive is listed, and phases are included.
            ClientFilterstr = ClientFilterstr + " WHERE ( ProjectStatus <> 'Inactive')"
            ' Without the all-records right, the list is limited to projects whose EmployeeID is
            ' the user's own ID, unless the user is SUPERVISOR.
            If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                ClientFilterstr += " AND EmployeeID='" & Session("gs_UserID") & "'"
            End If
            ClientFilterstr = ClientFilterstr + "  ORDER BY ProjectID;"

            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), ClientFilterstr, 1, 100, Session("MaximumRecords"), True)

            Session("ProjPhaseData") = dt
            dt.Dispose()
        Catch FSexcept As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Decodes the settings the same way as fp_GetProjectSecurity, but over a 17-slot array, and
    ''' reads only slot 3, which decides AllowAddNew_ClientProjScreen. Any failure is ignored and
    ''' leaves that flag True.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)
        Dim FieldPointer As Short
        Dim stmp As String
        Dim ScreenName As Byte() = New Byte(16) {}

        Try
            Session("AllowAddNew_ClientProjScreen") = True

            For FieldPointer = 0 To ScreenName.Length - 1
                ScreenName(FieldPointer) = CByte("1")
            Next

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                stmp = gf_GetSecuritySettings(6, UID, CType(Session("cnGlobal"), OleDbConnection), True, False) ' 6 = Client
                stmp = stmp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(stmp, 1) = "|" Then stmp = Mid(stmp, 2, stmp.Length - 2)

                For FieldPointer = 0 To Len(Trim(stmp)) - 1 Step 2
                    Try
                        ScreenName(CInt(FieldPointer / 2)) = CByte("1")
                    Catch
                    End Try
                    Try
                        ScreenName(CInt(FieldPointer / 2)) = CByte(stmp.Substring(FieldPointer, 1))
                    Catch
                    End Try
                Next

                If CInt(ScreenName(3)) = 0 Then Session("AllowAddNew_ClientProjScreen") = False

            End If

        Catch FSexcept As Exception

        End Try

    End Sub

    ''' <summary>
    ''' fp_CancelCP runs first and already sees the new Checked value, so the grid re-queries with
    ''' the changed filter. The choice is then saved as "1" or "0" for fp_GetProjectSettings.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged

        fp_CancelCP()
        If chkShowActive.Checked = True Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_PROJECT", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_PROJECT", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub
    ''' <summary>
    ''' Returns False when any TimeEntry for the project has TEBillStatus 'L' or NULL, or when any
    ''' ExpenseLog row has ELBilled 'L' or NULL. Returns True when neither query finds a row. An
    ''' exception reaches the end of the function, which returns the default False.
    ''' </summary>
    Private Function cmdChageStatus(ByVal sProjectID As String) As Boolean
        Try
            Dim cmdTimeEntries As OleDbCommand

            Dim ls_PSQL As String
            ls_PSQL = "SELECT TimeEntry.ProjectID"
            ls_PSQL = ls_PSQL & " FROM TimeEntry"
            ls_PSQL = ls_PSQL + " WHERE TimeEntry.ProjectID = '" + sProjectID + "' AND (TimeEntry.TEBillStatus='L' OR TimeEntry.TEBillStatus is NULL);"

            cmdTimeEntries = New OleDbCommand
            ' The same command object is reused for the second query by changing only its
            ' CommandText.
            cmdTimeEntries = New OleDbCommand(ls_PSQL, CType(Session("cnGlobal"), OleDbConnection))

            If cmdTimeEntries.ExecuteScalar() <> "" Then
                Return False
            End If
            ls_PSQL = "SELECT ExpenseLog.ProjectID"
            ls_PSQL = ls_PSQL & " FROM ExpenseLog"
            ls_PSQL = ls_PSQL + " WHERE ExpenseLog.ProjectID = '" + sProjectID + "' AND (ExpenseLog.ELBilled='L' OR ExpenseLog.ELBilled is NULL);"
            cmdTimeEntries.CommandText = ls_PSQL
            If cmdTimeEntries.ExecuteScalar() <> "" Then
                Return False
            End If

            Return True

        Catch FSexcept As Exception
        End Try

    End Function

    ''' <summary>
    ''' Walks the ParentProjectID links breadth-first and returns every descendant as a quoted,
    ''' comma-separated list, without the starting ID. If P has children A and B and A has child A1,
    ''' the result is "'A','B','A1'". A project with no children gives "".
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim ls_PSQL As String = String.Empty
        Dim dtrReader As OleDbDataReader = Nothing
        Dim cmdAccount As New OleDbCommand
        Dim ls_AccountID As String = pSelectedAccID.Trim
        Dim sbArrayList As New StringBuilder()
        Dim lintIndex As Int32 = 1

        Dim arrOrgNodes As New ArrayList()
        arrOrgNodes.Add(ls_AccountID)
        Try
            ' The list grows while it is being walked. lintIndex is 1-based, so the loop ends once
            ' every collected ID has been queried for its own children.
            While arrOrgNodes.Count >= lintIndex
                ls_PSQL = "SELECT ProjectID from Project WHERE ParentProjectID = '" & arrOrgNodes.Item(lintIndex - 1) & "';"
                cmdAccount.CommandText = ls_PSQL
                ' A fresh command is created on each pass, replacing the CommandText set on the
                ' line before.
                cmdAccount = New OleDbCommand(ls_PSQL, CType(Session("cnGlobal"), OleDbConnection))
                dtrReader = cmdAccount.ExecuteReader()
                While dtrReader.Read()
                    arrOrgNodes.Add(dtrReader.Item("ProjectID"))
                    sbArrayList.Append("'" & dtrReader.Item("ProjectID") & "',")
                End While
                lintIndex = lintIndex + 1

                ' The reader is closed before the next pass, because another reader cannot run on
                ' the same connection while this one is open.
                dtrReader.Close()
            End While

            If sbArrayList.Length <> 0 Then
                ' Removes the trailing comma left by the last Append.
                sbArrayList = sbArrayList.Remove(sbArrayList.Length - 1, 1)
            End If

            Return sbArrayList.ToString
        Catch FSexcept As Exception
        Finally
            If Not dtrReader Is Nothing Then
                If Not dtrReader.IsClosed Then
                    dtrReader.Close()
                End If
            End If
            cmdAccount = Nothing
        End Try
    End Function
    ''' <summary>
    ''' txtOther and othertype are parallel arrays. Blank boxes and unknown types pass. The first
    ''' failed box shows an alert, is cleared and makes the function return False, so later boxes
    ''' are not checked. Exceptions are rethrown to the caller.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim i As Short
        Try
            For i = 0 To txtOther.Length - 1
                If txtOther(i).Text <> "" Then
                    Select Case othertype(i).ToUpper
                        Case "NUMERIC"
                            'Numeric Data Type
                            If Not IsNumeric(txtOther(i).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(i).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Parsed with the current culture's currency rules, so a currency
                                ' symbol and group separators are accepted. The number is then
                                ' written back and reformatted with VB's Currency named format.
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, NumberStyles.Currency))
                                txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")
                            Catch FSinnerException As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next
            Return True
        Catch FSexcept As Exception
            Throw FSexcept
        End Try
    End Function

    ''' <summary>
    ''' Fills grdObj with the phases under pID, then for each row that has its own phases, calls
    ''' itself again on that row's nested projGridChild2. The deeper levels are therefore bound up
    ''' front and only shown or hidden later.
    ''' </summary>
    Private Sub fp_fillChildGrid(ByVal pID As String, ByVal grdObj As DataGrid)
        Dim FSChildSQl As String
        Dim FSChildCount As Object
        Dim OrderClause As String
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then

            FSChildSQl = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType FROM Project"
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                FSChildSQl += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                FSChildSQl += "ON Project.ProjectID = EC.ControlID "
            End If


            ' With the active-only filter, phases are limited to Active or Main status, as in the
            ' top grid.
            If chkShowActive.Checked = True Then
                FSChildSQl = FSChildSQl & " WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 AND (ProjectStatus = 'Active' or ProjectStatus = 'Main')"

            Else
                FSChildSQl = FSChildSQl + " WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 "
            End If

        Else

            FSChildSQl = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType FROM Project "

            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                FSChildSQl += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                FSChildSQl += "ON Project.ProjectID = EC.ControlID "
            End If


            If chkShowActive.Checked = True Then
                ' Without the all-records right, phases are further limited to those whose
                ' EmployeeID is the user's own ID.
                FSChildSQl += "  WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Session("gs_UserID") & "' AND (ProjectStatus = 'Active' or ProjectStatus = 'Main')"
            Else
                FSChildSQl += "  WHERE ParentProjectID = '" & pID & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Session("gs_UserID") & "'"
            End If

        End If
        'Set the Sort Order
        If Session("pfs_OrderBy") <> "" Then
            ' Child grids use the same order as the top grid, so a sort choice applies at every
            ' level.
            OrderClause = CStr(Session("pfs_OrderBy"))
        Else
            OrderClause = " ORDER BY Project.LastUpdated DESC"
        End If
        FSChildSQl = FSChildSQl & OrderClause & ";"


        ' Writes to the page-level dt field, so after an expansion dt holds these child rows
        ' rather than the top grid's page.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), FSChildSQl, 1, 0, fs_MaxRecords, True)

        ' With no phases found, the grid keeps whatever it was bound to before.
        If dt.Rows.Count > 0 Then
            Dim projCount As Integer
            projCount = 0
            ' The data source is cleared and the ID, client and status headers are relabelled
            ' before binding.
            grdObj.DataSource() = Nothing
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                grdObj.Columns(2).HeaderText = CStr(Session("gs_Project_CusLabels_0")) & " ID"
                grdObj.Columns(5).HeaderText = CStr(Session("Client_CustomLabel"))
                grdObj.Columns(6).HeaderText = CStr(Session("gs_Project_CusLabels_0")) & " Status"
            End If
            grdObj.DataSource() = dt
            grdObj.DataBind()

            ' For each bound row, one count query decides whether the row gets a plus expander and
            ' its own nested grid filled.
            For projCount = 0 To grdObj.Items.Count - 1
                If grdObj.Items.Count > 0 Then
                    FSChildCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" + Trim(grdObj.Items(projCount).Cells(2).Text).Replace("'", "''") + "' AND ProjectIsPhase = -1;", CType(Session("cnGlobal"), OleDbConnection))
                    If CInt(FSChildCount) > 0 Then
                        CType(grdObj.Items(projCount).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
                        ' These guards keep projCount within gridProject's items and that row's
                        ' first child grid before the nested grid at the same row index is hidden
                        ' there.
                        If projCount < gridProject.Items.Count AndAlso projCount < CType(gridProject.Items(projCount).FindControl("projGridChild1"), DataGrid).Items.Count Then
                            CType(CType(gridProject.Items(projCount).FindControl("projGridChild1"), DataGrid).Items(projCount).FindControl("projGridChild2"), DataGrid).Visible = False
                        End If

                        If CType(grdObj.Items(projCount).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Or CType(grdObj.Items(projCount).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                            CType(grdObj.Items(projCount).FindControl("ImageP"), ImageButton).Enabled = True
                        End If

                        If CType(grdObj.Items(projCount).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                            If projCount < gridProject.Items.Count AndAlso projCount < CType(gridProject.Items(projCount).FindControl("projGridChild1"), DataGrid).Items.Count Then
                                CType(CType(gridProject.Items(projCount).FindControl("projGridChild1"), DataGrid).Items(projCount).FindControl("projGridChild2"), DataGrid).Visible = False
                            End If
                        End If

                        ' The recursive call fills this row's nested grid. The nested grid stays
                        ' hidden while the icon shows plus, so it appears only after the user
                        ' expands it.
                        If CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid) IsNot Nothing Then
                            fp_fillChildGrid(CType(grdObj.Items(projCount).Cells(2).Text, String).Trim, CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid))

                            If CType(grdObj.Items(projCount).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                                If grdObj.Items.Count > 0 Then CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid).Visible = False
                            End If

                        End If

                        ' A second count, on the matching row of the nested grid, hides its
                        ' third-level grid while that row is still collapsed.
                        If CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid) IsNot Nothing Then
                            If projCount < CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid).Items.Count Then
                                FSChildCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" + Trim(CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid).Items(projCount).Cells(2).Text).Replace("'", "''") + "' AND ProjectIsPhase = -1;", CType(Session("cnGlobal"), OleDbConnection))
                                If CInt(FSChildCount) > 0 Then
                                    If CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid).Items(projCount).FindControl("projGridChild3") IsNot Nothing Then
                                        If CType(CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid).Items(projCount).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                                            CType(CType(grdObj.Items(projCount).FindControl("projGridChild2"), DataGrid).Items(projCount).FindControl("projGridChild3"), DataGrid).Visible = False
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Runs for any command raised from a row. It toggles projGridChild1 through its CSS display
    ''' style and refills it from the row's ID every time, so an expanded row always shows current
    ''' phases.
    ''' </summary>
    Protected Sub gridProject_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.ItemCommand
        If (CType(e.Item.FindControl("ImageP"), ImageButton)) IsNot Nothing Then
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif"
                CType(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "block"
            ElseIf CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
                CType(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "none"
            End If

            If CType(e.Item.FindControl("projGridChild1"), DataGrid) IsNot Nothing Then
                fp_fillChildGrid(e.Item.Cells(2).Text.Trim, CType(e.Item.FindControl("projGridChild1"), DataGrid))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Columns 7 and 8 are offered as extra choices, and columns 2 to 5 are listed as already
    ''' shown. Both lists are pipe-delimited header texts, each ending in "|", and are passed to
    ''' gp_OpenColumnChooser with 300.
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()
        Dim lsChoosenCols As String = ""
        Dim lsSelectedCols As String

        lsChoosenCols = gridProject.Columns(7).HeaderText & "|"
        lsChoosenCols = lsChoosenCols & gridProject.Columns(8).HeaderText & "|"

        lsSelectedCols = ""
        lsSelectedCols = gridProject.Columns(2).HeaderText & "|"
        lsSelectedCols = lsSelectedCols & gridProject.Columns(3).HeaderText & "|"
        lsSelectedCols = lsSelectedCols & gridProject.Columns(4).HeaderText & "|"
        lsSelectedCols = lsSelectedCols & gridProject.Columns(5).HeaderText & "|"

        gp_OpenColumnChooser(gridProject, Session, Me.Page, "Project", lsSelectedCols, lsChoosenCols, 300)
    End Sub

End Class
