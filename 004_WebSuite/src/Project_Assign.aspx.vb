' Lets a user pick a service fee schedule, expense fee schedule, budget or estimate, then tick
' which projects in a paged grid should point to it and save those links into the Project table.
' On first load the page checks the session and permissions, fills the view-by list and the
' autocomplete sources in Session, and leaves the grid empty. Choosing a schedule, by typing, from
' the popup list or through the VWBY query string, runs fp_PopulateGrid. That method counts rows
' for custom paging, builds the project SELECT and stores it in Session, and binds through
' fp_UpdateDtableFields. Later sort, page, find and save handlers rebuild or rerun the SQL and
' filter pieces kept in Session.
Option Explicit On

Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Data
Partial Public Class Project_Assign
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Scratch table shared by the page-change, sort and find handlers; each fills it from the SQL
    ''' held in Session("fs_AssignFS_SQL") and hands it straight to fp_UpdateDtableFields, so it
    ''' holds nothing across requests.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Read from the MAX_RECORDS setting on first load, with the session's MaximumRecords as the
    ''' fallback; the queries below pass Session("MaximumRecords") directly.
    ''' </summary>
    Private fs_MaxRecords As Integer

    ''' <summary>
    ''' Every request first checks that the session is still valid and that the user may use Assign;
    ''' either failure writes a message and ends the response, so nothing below runs. Setup happens
    ''' only on the first, non-postback request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here

        If Session.Item("ID") <> Session.SessionID Then ' check for session expiration
            Me.MaintainScrollPositionOnPostBack = False

            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session.Item("MainSecurity_Assign") = False Then '  check for Read permission
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If 'Check for read permission and terminating if permission denied

        ' Order matters here: the view-by list must be filled before fp_FillAjax reads
        ' cmbViewBy.SelectedIndex, and the per-user permission flags must be in ViewState before
        ' any save can check them.
        If Not Page.IsPostBack Then
            '====serverside ID and MaximumRecords implementation===========
            Session.Item("prevpage") = Nothing
            fp_GetAssignsOwnSecurity()


            ' ScheduleID and the search WHERE start empty so the string building in the save, sort
            ' and find code never meets a missing value.
            Session.Item("ScheduleID") = "" ' Assigning these session variables to avoid the exceptions.
            Session.Item("fs_AssignFSWhere") = ""
            fs_MaxRecords = CInt(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "MAX_RECORDS", (CType(Session.Item("MaximumRecords"), String)), False, ""))
            ' The stored sort setting is a column with an optional direction, such as "ProjectName
            ' ASC", because the sort handler writes it that way; with no setting the order becomes
            ' "ORDER BY projectID".
            Session.Item("fs_AssignFSOrderBy") = "ORDER BY " + gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "AssgnFS_GRID_SORTFLD", "projectID", True, CStr(Session.Item("gs_UserID").ToUpper))
            fp_FillViewByCombo()

            fp_FillAjax()
            fp_SetControlSizes()
            fp_ImpementCutombels()
            ' The grid starts empty and disabled until a schedule is chosen; a disabled grid also
            ' makes fp_SaveFS do nothing.
            gridAssignFS.DataSource = ""
            gridAssignFS.DataBind()
            gridAssignFS.Enabled = False
            Try
                ' A VWBY parameter means a fee schedule, budget or estimate page opened this one
                ' for a given SchdlID, so the grid is filled at once.
                If Not Request.QueryString("VWBY") Is Nothing Then  'If  the request from another page, populate the data grid automatically in instead of asking for the user click
                    fp_HandleParentPageClick()
                End If

                If Not Page.PreviousPage Is Nothing Then

                End If
            Catch ex As Exception
            End Try

            'Setting Control Attributes for Javascript use in client side
            fp_SetControlAttributes()
        End If


    End Sub
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim intCtr As Short
        Dim pstrSecurityVector As String
        Dim intCount As Short
        Dim iarrSecurityVector(15) As Byte
        Session.Item("AllowToUse_ProjThruAssign") = True
        Session.Item("AllowUpdate_ProjThruAssign") = True
        Session.Item("AccessToDetailTab_ProjThruAssign") = True
        For intCtr = 0 To 15
            iarrSecurityVector(intCtr) = CByte("1")
        Next
        'Code for retrieving security settings
        If Session("gb_SecurityOn") = True Then
            pstrSecurityVector = gf_GetSecuritySettings(16, UID, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), True, False)
            pstrSecurityVector = pstrSecurityVector.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(pstrSecurityVector, 1) = "|" Then pstrSecurityVector = Mid(pstrSecurityVector, 2, pstrSecurityVector.Length - 2)
            For intCtr = 0 To Len(Trim(pstrSecurityVector)) - 1 Step 2
                Try
                    iarrSecurityVector(intCount) = CByte("1")
                Catch
                End Try
                Try
                    iarrSecurityVector(intCount) = CByte(pstrSecurityVector.Substring(intCtr, 1))
                Catch
                End Try
                intCount += 1
            Next

            If iarrSecurityVector(0) = 0 Then Session.Item("AllowToUse_ProjThruAssign") = False 'Allow To Use Tyhe Client
            If Session.Item("AllowToUse_ProjThruAssign") = False Then '  check for Read permission
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If


            If iarrSecurityVector(1) = 0 Then Session.Item("AllowUpdate_ProjThruAssign") = False 'Allow To Update
            If iarrSecurityVector(11) = 0 Then Session.Item("AccessToDetailTab_ProjThruAssign") = False 'Accessing detail tabs



        End If

    End Sub
    Private Sub fp_ImplementSecurity()
    End Sub

    ''' <summary>
    ''' Maps VWBY to a view-by index (SFS 0, EFS 1, Budget 2, Estimate 3), selects the SchdlID
    ''' schedule and loads its grid, then records the calling page in prevpage. An unknown VWBY
    ''' value changes nothing.
    ''' </summary>
    Public Sub fp_HandleParentPageClick()
        Try
            Dim strValue As String
            strValue = Request.QueryString("VWBY")
            If strValue = 
               "SFS" Then
                Set_ComboSelectedItems(Request.QueryString(
               "SchdlID"), 0)
                fp_Handle_List()
                Session.Item("prevpage") = "../FeeSchedule/servicefeeschedule.aspx"
            ElseIf strValue = "EFS" Then
                Set_ComboSelectedItems(Request.QueryString(
               "SchdlID"), 1)
                fp_Handle_List()
                Session.Item("prevpage") = "../FeeSchedule/expensefeeschedule.aspx"
            ElseIf strValue = "Budget" Then
                Set_ComboSelectedItems(Request.QueryString(
               "SchdlID"), 2)
                fp_Handle_List()
                Session.Item("prevpage") = "../Budget/Budget.aspx"
            ElseIf strValue = "Estimate" Then
                Set_ComboSelectedItems(Request.QueryString(
               "SchdlID"), 3)
                fp_Handle_List()
                Session.Item("prevpage") = "../Estimate/Estimate.aspx"
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the autocomplete sources for the current view-by kind and updates the schedule
    ''' label; it is called after the kind changes.
    ''' </summary>
    Public Sub fp_Handle_List()
        Try
            fp_FillAjax()

            fp_ToggleLabels()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selects the view-by kind by index and loads the given schedule. For budgets and estimates
    ''' only the first space-separated token is kept, so "B100 Active" becomes "B100".
    ''' </summary>
    Public Sub Set_ComboSelectedItems(ByVal SCHDLID As String, ByVal Index As Short)
        Try

            cmbViewBy.SelectedIndex = Index
            Select Case Index
                Case 0
                    txtAssignFS.Text = SCHDLID
                Case 1
                    txtAssignFS.Text = SCHDLID
                Case 2
                    txtAssignFS.Text = SCHDLID.Trim().Split(New Char() {" "})(0).Trim()
                Case 3
                    txtAssignFS.Text = SCHDLID.Trim().Split(New Char() {" "})(0).Trim()
            End Select
            ' "Assign DESC" sorts the DataView on the Assign column that fp_UpdateDtableFields
            ' adds, which puts the projects already linked to this schedule first.
            Session.Item("dvSortFld") = "Assign DESC"
            ' fp_SaveSettings reads the schedule from Session("ScheduleID"), not from the text
            ' box, so it has to be stored before any save.
            Session.Item("ScheduleID") = txtAssignFS.Text
            fp_PopulateGrid(gridAssignFS.CurrentPageIndex)

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Wires the client-side behaviour. Typing '[' clears a box, keystrokes drive
    ''' GetItemsProjAssign suggestions, and blur hides the match list. Opening a popup list sets
    ''' hdnListPostback to 1, so the next focus on a box posts back and the server sees the value
    ''' picked in the popup.
    ''' </summary>
    Public Sub fp_SetControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/assign.htm',false)")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/assign.htm',false)")
        'Client Group search
        'Project Group search
        txtPG.Attributes.Add("onkeyup", "if(this.value.indexOf('[')>=0)this.value='';GetItemsProjAssign(this,event)")
        txtPG.Attributes.Add("autocomplete", "off")
        txtPG.Attributes.Add("onblur", "javascript:hideListboxAssign('lstMatch','txtPG')")
        imgLstPG.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=9&ReqObj=0&reqtextbxName=txtPG&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnListPostback').value=1;")
        txtPG.Attributes.Add("onfocus", "if( document.getElementById('hdnListPostback').value==1) __doPostBack('txtAssignFS','');")
        txtCG.Attributes.Add("onkeyup", "if(this.value.indexOf('[')>=0)this.value='';GetItemsProjAssign(this,event)")
        txtCG.Attributes.Add("autocomplete", "off")
        txtCG.Attributes.Add("onblur", "javascript:hideListboxAssign('lstMatch','txtCG')")
        imgLstCG.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=10&ReqObj=0&reqtextbxName=txtCG&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('hdnListPostback').value=1;")
        txtCG.Attributes.Add("onfocus", "if( document.getElementById('hdnListPostback').value==1) __doPostBack('txtCG','');")
        txtAssignFS.Attributes.Add("onkeyup", "if(this.value.indexOf('[')>=0)this.value='';GetItemsProjAssign(this,event)")
        txtAssignFS.Attributes.Add("autocomplete", "off")
        txtAssignFS.Attributes.Add("onblur", "javascript:hideListboxAssign('lstMatch','txtAssignFS')")
        ' Clicking the schedule box empties it, so a new value always counts as a change and
        ' raises TextChanged on the next postback.
        txtAssignFS.Attributes.Add("onclick", "javascript:document.getElementById('txtAssignFS').value=''")
        txtAssignFS.Attributes.Add("onfocus", "if( document.getElementById('hdnListPostback').value==1) __doPostBack('txtAssignFS','');")
        imgListSchdlID.Attributes.Add("onclick", "javascript:SetList('txtAssignFS','cmbViewBy');document.getElementById('hdnListPostback').value=1;")
        imgListSchdlID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListSchdlID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
    End Sub
    ''' <summary>
    ''' Loads the lookup data that the client autocomplete draws on. fp_Build_ddTables stores the
    ''' schedules of the current kind in Session("AssignTableAjax"). Then the client-group and
    ''' project-group lists go into Session("CGs") and Session("PGs"). Each ID is built as "id |.
    ''' name |. inactive flag".
    ''' </summary>
    Public Sub fp_FillAjax()
        Try
            Session.Item("ViewBy") = cmbViewBy.SelectedItem
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    fp_Build_ddTables("FeeSchedule", True, CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
                Case 1
                    fp_Build_ddTables("FeeScheduleExp", True, CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
                Case 2
                    fp_Build_ddTables("Budget", False, CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
                Case 3
                    fp_Build_ddTables("BudgetEst", False, CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))

            End Select
        Catch ex As Exception
        End Try
        '============================================================================================================
        Dim pstrSQL As String = ""
        ' SQL Server joins strings with + and needs coalesce, because a NULL name would make the
        ' whole ID NULL. The other provider uses Access-style & with doubled quotes inside the VB
        ' string.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            pstrSQL = "SELECT  CGID + ' |. ' + coalesce(CGNAME,'') + ' |. ' + (CASE WHEN ClientGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, CGNAME AS NAME from ClientGroup;"
        Else
            pstrSQL = "SELECT  CGID & "" |. ""  & CGNAME & "" |. ""  & IsInActive AS ID, CGNAME AS NAME from ClientGroup;"
        End If
        Session("CGs") = (gf_GetDataTable2(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), pstrSQL))
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            pstrSQL = "SELECT  PGID + ' |. ' + coalesce(PGNAME,'') + ' |. ' + (CASE WHEN ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, PGNAME AS NAME from ProjectGroup ;"

        Else
            pstrSQL = "SELECT  PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive AS ID, PGNAME AS NAME from ProjectGroup ;"
        End If
        Session("PGs") = (gf_GetDataTable2(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), pstrSQL))
    End Sub
    ''' <summary>
    ''' Runs when the view-by kind changes. It drops the chosen schedule and the grid contents, with
    ''' VirtualItemCount reset to 0, because a schedule id of one kind means nothing for another,
    ''' then reloads the lookups for the new kind.
    ''' </summary>
    Public Sub fp_Set_Grid()
        fp_ImplementSecurity()
        txtAssignFS.Text = ""
        gridAssignFS.VirtualItemCount = 0
        gridAssignFS.DataSource = Nothing
        gridAssignFS.DataBind()
        fp_Handle_List()
    End Sub
    ''' <summary>
    ''' A new page size sends the grid back to page 0, since the old page index may no longer exist.
    ''' The grid is refilled only when it already shows rows, so an empty grid stays empty.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            gridAssignFS.CurrentPageIndex = 0
            gridAssignFS.PageSize = CInt(ddRows.SelectedValue)

            If gridAssignFS.Items.Count > 0 Then
                fp_PopulateGrid(gridAssignFS.CurrentPageIndex)
                gridAssignFS.SelectedIndex = -1


            Else
                Exit Sub
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Header tooltips are built from the session's custom labels for projects and clients, so they
    ''' follow renamed terms.
    ''' </summary>
    Private Sub gridAssignFS_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridAssignFS.ItemDataBound
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(0).ToolTip = Session.Item("gs_Project_CusLabels_0") & " ID"
            e.Item.Cells(1).ToolTip = Session.Item("gs_Project_CusLabels_0") & " Name"
            e.Item.Cells(2).ToolTip = Session.Item("Client_CustomLabel") & " Name"
            e.Item.Cells(3).ToolTip = "Contract type of the " & Session.Item("gs_Project_CusLabels_0")
            e.Item.Cells(4).ToolTip = "Whether a " & Session.Item("gs_Project_CusLabels_0") & " is Assigned/Unassigned"
        End If
    End Sub

    ''' <summary>
    ''' Custom paging: only the new page is fetched, by rerunning the last SQL kept in Session with
    ''' the new page index and the rows-per-page value.
    ''' </summary>
    Protected Sub gridAssignFS_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridAssignFS.PageIndexChanged
        Try
            gridAssignFS.CurrentPageIndex = e.NewPageIndex
            dt = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), CStr(Session.Item("fs_AssignFS_SQL")), CShort(e.NewPageIndex), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)
            fp_UpdateDtableFields(dt)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Toggles the direction when the same column is clicked again and starts at ASC for a new
    ''' column. For example, ProjectName gives "ProjectName ASC", a second click gives "ProjectName
    ''' DESC", and ClientID then gives "ClientID ASC".
    ''' </summary>
    Private Sub gridAssignFS_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridAssignFS.SortCommand
        Try

            Dim pstrSortOrder As String

            If Session.Item("fs_AssignFSLastSortField") = e.SortExpression.ToString Then
                If Session.Item("fs_AssignFSLastSortOrder") = "ASC" Then
                    pstrSortOrder = e.SortExpression.ToString + " DESC"
                    Session.Item("fs_AssignFSLastSortOrder") = "DESC"
                Else
                    pstrSortOrder = e.SortExpression.ToString + " ASC"
                    Session.Item("fs_AssignFSLastSortOrder") = "ASC"
                End If
            Else
                pstrSortOrder = e.SortExpression.ToString + " ASC"
                Session.Item("fs_AssignFSLastSortOrder") = "ASC"
            End If
            ' ProjSortField also picks the column that FindID searches, so the search follows the
            ' last sorted column.
            Session.Item("AssignFSSortField") = e.SortExpression.ToString

            Session.Item("ProjSortField") = e.SortExpression.ToString
            Select Case CStr(Session.Item("ProjSortField"))
                Case "ProjectID"

                Case "ProjectName"

                Case "ClientID"

                Case "ProjectConType"

                Case Else
            End Select
            ' fs_projOrderBy feeds the SQL rebuilt here and in FindID, and dvSortFld applies the
            ' same order to the in-memory DataView after binding.
            Session.Item("fs_projOrderBy") = " ORDER BY " + pstrSortOrder
            Session.Item("dvSortFld") = pstrSortOrder

            ' The SQL is rebuilt from the stored SELECT and search WHERE plus the new ORDER BY,
            ' then run for the current page.
            Session.Item("fs_AssignFS_SQL") = Session.Item("fs_AssignFSSelect") & Session.Item("fs_AssignFSWhere") & Session.Item("fs_projOrderBy") & ";"


            dt = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), CStr(Session.Item("fs_AssignFS_SQL")), CShort(gridAssignFS.CurrentPageIndex), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)

            Session.Item("fs_AssignFSLastSortField") = e.SortExpression.ToString

            gridAssignFS.SelectedIndex = -1
            ' Saving the order as a per-user setting makes it the default ORDER BY the next time
            ' the page is opened.
            gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "AssgnFS_GRID_SORTFLD", pstrSortOrder, True, CStr(Session.Item("gs_UserID").ToUpper))

            fp_UpdateDtableFields(dt)

        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Adds an integer Assign column and sets it to 1 for rows whose schedule column for the
    ''' current kind (FSID, FSExpID, BudgetID or EstimateID) equals the trimmed text box value, and
    ''' to 0 otherwise. It then sorts, binds and disables rows linked elsewhere. The Contains check
    ''' keeps the column from being added twice.
    ''' </summary>
    Public Sub fp_UpdateDtableFields(ByRef dt As DataTable)
        Try
            Try
                Dim a As Integer
                If Not dt.Columns.Contains("Assign") Then dt.Columns.Add("Assign", Type.GetType("System.Int32"))
                For a = 0 To dt.Rows.Count - 1
                    Select Case cmbViewBy.SelectedIndex
                        Case 0
                            If dt.Rows(a)("FSID").ToString.Trim = txtAssignFS.Text.Trim Then
                                dt.Rows(a)("Assign") = 1
                            Else
                                dt.Rows(a)("Assign") = 0
                            End If
                        Case 1
                            If dt.Rows(a)("FSExpID").ToString.Trim = txtAssignFS.Text.Trim Then
                                dt.Rows(a)("Assign") = 1
                            Else
                                dt.Rows(a)("Assign") = 0
                            End If
                        Case 2
                            If dt.Rows(a)("BudgetID").ToString.Trim = txtAssignFS.Text.Trim Then
                                dt.Rows(a)("Assign") = 1
                            Else
                                dt.Rows(a)("Assign") = 0
                            End If
                        Case 3
                            If dt.Rows(a)("EstimateID").ToString.Trim = txtAssignFS.Text.Trim Then
                                dt.Rows(a)("Assign") = 1
                            Else
                                dt.Rows(a)("Assign") = 0
                            End If

                    End Select
                Next
                Dim dv As DataView = dt.DefaultView
                ' With no sort in Session, the user's saved grid setting, or "projectID", is used.
                Session.Item("dvSortFld") = IIf(IsNothing(Session.Item("dvSortFld")), gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "AssgnFS_GRID_SORTFLD", "projectID", True, CStr(Session.Item("gs_UserID").ToUpper)), Session.Item("dvSortFld"))
                ' A sort string with no direction gets " DESC", so "projectID" becomes "projectID
                ' DESC". The direction is then copied to fs_AssignFSLastSortOrder so that the next
                ' header click on that column toggles correctly.
                If Session.Item("dvSortFld").ToString.Split(" ").Length > 1 Then
                    Session.Item("fs_AssignFSLastSortOrder") = Session.Item("dvSortFld").ToString.Split(" ")(1)
                ElseIf Session.Item("dvSortFld").ToString.Split(" ").Length <= 1 Then
                    Session.Item("dvSortFld") &= " DESC"
                    Session.Item("fs_AssignFSLastSortOrder") = Session.Item("dvSortFld").ToString.Split(" ")(1)
                End If
                dv.Sort = CType(Session.Item("dvSortFld"), String)
                BindGrid_FS(gridAssignFS, dv)
                ' The bound view is kept in Session because fp_HideAlreadyAllocatedProjects reads
                ' its rows by the same index as the grid items.
                Session.Item("AssignedDetDV") = dv
                fp_HideAlreadyAllocatedProjects()
            Catch ex As Exception

            End Try
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' For each grid item i it reads row i of the stored DataView, which matches because the grid
    ''' was just bound to that view. The row stays enabled when its schedule column is NULL or
    ''' empty, or equals the chosen schedule. Otherwise it is disabled with a tooltip, so a project
    ''' linked to another schedule of the same kind cannot be ticked.
    ''' </summary>
    Private Sub fp_HideAlreadyAllocatedProjects()
        Try
            Dim intCtr As Integer
            For intCtr = 0 To gridAssignFS.Items.Count - 1
                Select Case cmbViewBy.SelectedIndex
                    Case 0
                        If IsDBNull(CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("FSID")) Or (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("FSID").ToString = "") Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        ElseIf (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("FSID")) = (txtAssignFS.Text) Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        Else
                            gridAssignFS.Items(intCtr).Enabled = False
                            gridAssignFS.Items(intCtr).ToolTip = "Project already allocated to some other Service Fee Schedule "
                        End If
                    Case 1
                        If IsDBNull(CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("FSExpID")) Or (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("FSExpID").ToString = "") Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        ElseIf (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("FSExpID")) = (txtAssignFS.Text) Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        Else
                            gridAssignFS.Items(intCtr).Enabled = False
                            gridAssignFS.Items(intCtr).ToolTip = "Project already allocated to some other Expense Fee Schedule "
                        End If
                    Case 2
                        If IsDBNull(CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("BudgetID")) Or (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("BudgetID").ToString = "") Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        ElseIf (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("BudgetID")) = (txtAssignFS.Text) Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        Else
                            gridAssignFS.Items(intCtr).Enabled = False
                            gridAssignFS.Items(intCtr).ToolTip = "Project already allocated to some other Budget "
                        End If
                    Case 3
                        If IsDBNull(CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("EstimateID")) Or (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("EstimateID").ToString = "") Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        ElseIf (CType(Session.Item("AssignedDetDV"), DataView).Item(intCtr).Item("EstimateID")) = (txtAssignFS.Text) Then
                            gridAssignFS.Items(intCtr).Enabled = True
                        Else
                            gridAssignFS.Items(intCtr).Enabled = False
                            gridAssignFS.Items(intCtr).ToolTip = "Project already allocated to some other Estimate "
                        End If

                End Select
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Clearing DataSource before setting the new view makes DataBind always rebuild the items from
    ''' dv.
    ''' </summary>
    Public Sub BindGrid_FS(ByRef grid As DataGrid, ByRef dv As DataView)
        grid.DataSource = Nothing
        grid.DataSource = dv
        grid.DataBind()
    End Sub
    ''' <summary>
    ''' Opened from another page through VWBY: the browser window is closed. Otherwise the page goes
    ''' home through LogoutNavigator.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdClose.Click
        If Session.Item("prevpage") IsNot Nothing Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> window.close(); </script>")

        Else
            fp_NavigateToHome()
        End If
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        If Session.Item("prevpage") IsNot Nothing Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> window.close(); </script>")

        Else
            fp_NavigateToHome()
        End If
    End Sub
    ''' <summary>
    ''' Saving needs a chosen schedule; with an empty box the click does nothing.
    ''' </summary>
    Protected Sub cmdSaveFS_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSaveFS.Click
        If Not txtAssignFS.Text = 
               "" Then
            fp_SaveFS()
        End If
    End Sub
    Protected Sub lnkSaveFS_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSaveFS.Click
        If Not txtAssignFS.Text = 
               "" Then
            fp_SaveFS()
        End If
    End Sub
    ''' <summary>
    ''' Any change of kind goes through fp_Set_Grid, which empties the schedule box and the grid.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbViewBy.SelectedIndexChanged

        fp_Set_Grid()

    End Sub
    ''' <summary>
    ''' Blank input is ignored, so clearing the box leaves the last grid and ScheduleID in place. A
    ''' new value always starts at page 0.
    ''' </summary>
    Protected Sub txtAssignFS_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAssignFS.TextChanged
        Try
            fp_ImplementSecurity()
            If Not txtAssignFS.Text.Trim = 
               "" Then
                Session.Item("ScheduleID") = txtAssignFS.Text
                gridAssignFS.CurrentPageIndex = 0
                fp_PopulateGrid(gridAssignFS.CurrentPageIndex)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets the client script be registered even if clearing the session value
    ''' fails.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        Session.Item("ScheduleID") = Nothing
        Session.Remove("ScheduleID")
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Index 2 and 3 labels come from the session's custom budget and estimate names, matching the
    ''' text used in the view-by list.
    ''' </summary>
    Private Sub fp_ToggleLabels()
        Try

            Select Case cmbViewBy.SelectedIndex
                Case 0
                    lblSFS.Text = "Service Fee Schedule:"
                Case 1
                    lblSFS.Text = "Expense Fee Schedule:"
                Case 2
                    lblSFS.Text = Session.Item("Budget_CustomLabel") & ":"

                Case 3
                    lblSFS.Text = Session.Item("Estimate_CustomLabel") & ":"

            End Select
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Renames the group checkboxes and the first three grid headers with the session's custom
    ''' project and client labels. Column indexes 0 to 2 must match the grid's column layout.
    ''' </summary>
    Private Sub fp_ImpementCutombels()

        chkProjectGrp.Text = Session.Item("gs_Project_CusLabels_0").ToString + " Groups:"
        chkClientGrp.Text = Session.Item("Client_CustomLabel").ToString + " Groups:"

        ' === Add custom label for project setup table details tab using grid ===
        gridAssignFS.Columns(0).HeaderText = Session.Item("gs_Project_CusLabels_0").ToString
        gridAssignFS.Columns(1).HeaderText = Session.Item("gs_Project_CusLabels_0").ToString + " Name"
        gridAssignFS.Columns(2).HeaderText = Session.Item("Client_CustomLabel").ToString + " Name"

        gridAssignFS.DataBind()
    End Sub
    ''' <summary>
    ''' Fills the grid for one page in three steps. It counts the matching rows for
    ''' VirtualItemCount, builds the SELECT from the assigned, active and group filters, and stores
    ''' the SELECT and the full SQL in Session for paging, sorting and finding. Then it fetches one
    ''' page and binds it. A load failure shows an alert instead of throwing.
    ''' </summary>
    Public Sub fp_PopulateGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)

        Try
            If PageNumber = 0 Then
                gridAssignFS.CurrentPageIndex = 0
            Else
                gridAssignFS.CurrentPageIndex = PageNumber
            End If
            gridAssignFS.PageSize = CInt(ddRows.SelectedValue)
            Dim pstrSelect As String
            Dim CNT As Integer
            Dim pstrOrderBy As String
            ' The count query follows the filters. A group filter is used only when not showing
            ' assigned projects. Otherwise the active-only filter counts all active projects.
            ' Otherwise fp_ScheduleID_Count gives either the rows linked to this schedule or all
            ' projects. IIf evaluates every argument, so both helper functions run each time.
            Dim cmd_Count As New OleDbCommand(CStr(IIf(Not chkShowAssigned.Checked AndAlso fp_GroupCountSQL() <> "", fp_GroupCountSQL(), IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM project where ProjectStatus = 'Active'", fp_ScheduleID_Count(True, False)))), CType(Session.Item("cnGlobal"), OleDbConnection))
            If Not IsDBNull(cmd_Count.ExecuteScalar) Then
                CNT = CInt(cmd_Count.ExecuteScalar)
            Else
                ' A NULL count is treated as 1, which keeps the grid enabled.
                CNT = 1
            End If

            cmd_Count.Dispose()

            ' VirtualItemCount tells the DataGrid how many rows exist in total, so it can draw
            ' pager links while holding only one page.
            gridAssignFS.VirtualItemCount = CNT
            Session.Item("liTotalRows") = CNT


            ' This condition is mainly used for the purpose of redirecting page
            If CNT > 0 Then
                gridAssignFS.Visible = True
                gridAssignFS.Enabled = True
            Else
                gridAssignFS.Visible = True
                gridAssignFS.Enabled = False
            End If

            ' Showing assigned projects limits the SELECT to rows whose schedule column equals the
            ' chosen schedule; the group filters are not applied then.
            If chkShowAssigned.Checked = True Then
                pstrSelect = fp_ScheduleID_Count(False, True)
            Else

                If ChckActiveProject.Checked Then
                    pstrSelect = "SELECT Project.ProjectID, Project.ProjectName, Project.ClientID,Project.ProjectConType,Project.FSID ,Project.FSExpID,Project.BudgetID,Project.EstimateID FROM Project "

                Else
                    pstrSelect = "SELECT Project.ProjectID, Project.ProjectName, Project.ClientID,Project.ProjectConType,Project.FSID ,Project.FSExpID,Project.BudgetID,Project.EstimateID FROM Project "

                End If

                'Client Group search
                'Project Group search
                If chkProjectGrp.Checked = True AndAlso txtPG.Text.Trim <> "" Then
                    pstrSelect = pstrSelect & " INNER JOIN ProjectGroupDetail ON Project.ProjectID = ProjectGroupDetail.ProjectID  WHERE ProjectGroupDetail.PGID = '" & txtPG.Text.Trim.Replace("'", "''") & "'"
                ElseIf chkClientGrp.Checked = True AndAlso txtCG.Text.Trim <> "" Then
                    pstrSelect = pstrSelect & " INNER JOIN  ClientGroupDetail ON  ClientGroupDetail.ClientID = Project.ClientID   WHERE ClientGroupDetail.CGID = '" & txtCG.Text.Trim.Replace("'", "''") & "'"

                End If
                ' The active filter starts a WHERE only when no group join added one, and is ANDed
                ' on otherwise. For example, PG1 plus active gives "... WHERE
                ' ProjectGroupDetail.PGID = 'PG1' AND Project.ProjectStatus = 'Active'".
                If ChckActiveProject.Checked And Not ((chkProjectGrp.Checked AndAlso txtPG.Text.Trim <> "") Or (chkClientGrp.Checked AndAlso txtCG.Text.Trim <> "")) Then
                    pstrSelect = pstrSelect & " WHERE Project.ProjectStatus = 'Active'"
                ElseIf ChckActiveProject.Checked Then

                    pstrSelect = pstrSelect & " AND Project.ProjectStatus = 'Active'"
                End If

            End If
            Dim dtProjects As New DataTable
            Try
                Session.Item("fs_AssignFSSelect") = pstrSelect

                'Project GRoup Search
                If Session.Item("fs_AssignFSOrderBy") <> "" And chkProjectGrp.Checked = False And chkClientGrp.Checked = False Then
                    pstrOrderBy = CType(Session.Item("fs_AssignFSOrderBy"), String)
                Else
                    pstrOrderBy = "  ORDER BY Project.projectID ASC"
                End If
                Session.Item("fs_AssignFS_SQL") = pstrSelect + " " + pstrOrderBy + ";"

                dtProjects = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), CStr(Session.Item("fs_AssignFS_SQL")), CShort(PageNumber), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)

                fp_UpdateDtableFields(dtProjects)
            Catch
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> alert('The data could not be loaded. Please try again.'); </script>")
            Finally
                pstrOrderBy = Nothing
                pstrSelect = Nothing
                CNT = Nothing
            End Try
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Builds SQL for the current view-by kind, with quotes in the schedule id doubled. count=True
    ''' returns a COUNT query: rows linked to the schedule when showing assigned, otherwise active
    ''' projects, otherwise all projects through "where 1=1". Query=True returns the SELECT of
    ''' projects linked to the schedule, with an optional active filter. If neither flag applies, or
    ''' the index is not 0 to 3, it returns 1, converted to the string "1".
    ''' </summary>
    Private Function fp_ScheduleID_Count(ByVal count As Boolean, ByVal Query As Boolean) As String
        Dim pstrSelect As String = ""
        Select Case cmbViewBy.SelectedIndex
            Case 0 ' view by ServiceFeeSchedule
                If count = True Then
                    Return (IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where FSID='" & txtAssignFS.Text.Replace("'", "''") & "' ", (IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))))
                End If
                If Query = True Then
                    pstrSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where FSID='" & txtAssignFS.Text.Replace("'", "''") & "' "
                    If ChckActiveProject.Checked Then
                        pstrSelect = pstrSelect & " AND projectStatus = 'Active' "
                    End If
                    Return pstrSelect
                End If
            Case 1 ' View by expenseFeeSchedule
                If count = True Then
                    Return (IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where FSExpID='" & txtAssignFS.Text.Replace("'", "''") & "' ", (IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))))
                End If
                If Query = True Then
                    pstrSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where FSExpID='" & txtAssignFS.Text.Replace("'", "''") & "'"
                    If ChckActiveProject.Checked Then
                        pstrSelect = pstrSelect & " AND  projectStatus = 'Active' "
                    End If
                    Return pstrSelect
                End If

            Case 2 ' view by Budget
                If count = True Then
                    Return (IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where BudgetID='" & txtAssignFS.Text.Replace("'", "''") & "' ", (IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))))
                End If
                If Query = True Then
                    pstrSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where BudgetID='" & txtAssignFS.Text.Replace("'", "''") & "'"
                    If ChckActiveProject.Checked Then
                        pstrSelect = pstrSelect & " AND  projectStatus = 'Active' "
                    End If
                    Return pstrSelect
                End If

            Case 3 ' view by Estimate
                If count = True Then
                    Return (IIf(chkShowAssigned.Checked, "Select COUNT(*) FROM Project where EstimateID='" & txtAssignFS.Text.Replace("'", "''") & "'  ", (IIf(ChckActiveProject.Checked, "Select COUNT(*) FROM Project WHERE projectStatus ='Active'", "Select COUNT(*) FROM Project where 1=1"))))
                End If
                If Query = True Then
                    pstrSelect = "SELECT ProjectID, ProjectName, ClientID,ProjectConType,FSID ,FSExpID,BudgetID,EstimateID FROM Project where EstimateID='" & txtAssignFS.Text.Replace("'", "''") & "'"
                    If ChckActiveProject.Checked Then
                        pstrSelect = pstrSelect & " AND  projectStatus = 'Active' "
                    End If
                    Return pstrSelect
                End If
        End Select
        Return 1
    End Function
    ''' <summary>
    ''' Collects the project ids on the current page only, from column 0 of each grid item, split by
    ''' its ChkAsn checkbox into quoted comma lists. For example, P1 ticked, P2 not and O'Neil
    ''' ticked give "'P1','O''Neil'" and "'P2'". It then saves and reloads the page of the grid.
    ''' </summary>
    Private Sub fp_SaveFS()
        Try
            Dim cntr, cms As Integer
            Dim pstrSelectedPIDS As String = String.Empty
            Dim pstrUnSelectedPIDS As String = String.Empty
            ' A disabled grid means no schedule has loaded rows, or the count was zero, so there
            ' is nothing to save.
            If Not gridAssignFS.Enabled Then
                Exit Sub
            End If
            cms = gridAssignFS.Items.Count
            Dim pstrCode As String = String.Empty

            Dim chk As CheckBox
            For cntr = 0 To cms - 1

                chk = CType(gridAssignFS.Items(cntr).FindControl("ChkAsn"), CheckBox)
                If Not chk Is Nothing Then
                    If chk.Checked Then
                        pstrSelectedPIDS = pstrSelectedPIDS & ("'" + gridAssignFS.Items(cntr).Cells(0).Text.Replace("'", "''") + "',")
                    Else
                        pstrUnSelectedPIDS = pstrUnSelectedPIDS & ("'" + gridAssignFS.Items(cntr).Cells(0).Text.Replace("'", "''") + "',")
                    End If
                End If
            Next
            If pstrSelectedPIDS = "" Then
            Else
                ' Only the trailing comma is removed, leaving a list ready for an SQL IN (...).
                pstrSelectedPIDS = pstrSelectedPIDS.TrimEnd(New Char() {CChar(",")})
            End If
            If pstrUnSelectedPIDS = "" Then
            Else
                pstrUnSelectedPIDS = pstrUnSelectedPIDS.TrimEnd(New Char() {CChar(",")})

            End If

            fp_SaveSettings(pstrSelectedPIDS, pstrUnSelectedPIDS)
            fp_PopulateGrid(gridAssignFS.CurrentPageIndex)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Unassigning and assigning run in separate Try blocks, so a failure or a denied permission in
    ''' one does not stop the other. A denied part only sets NotAllowed, and one permission alert is
    ''' shown at the end.
    ''' </summary>
    Private Sub fp_SaveSettings(ByVal selectedPIDS As String, ByVal unSelectedPIDS As String)
        Dim NotAllowed As Boolean = False
        Dim cmd As New OleDbCommand
        cmd.Connection = CType(Session.Item("cnGlobal"), OleDbConnection)
        Dim pstrSQL As String = ""
        Try
            ' Unticked rows are cleared only where they still point to this schedule, so a project
            ' linked to a different schedule keeps its link. This step needs the AllowUnAssign
            ' flag.
            If unSelectedPIDS.Length > 0 Then
                pstrSQL = "update Project"
                Select Case cmbViewBy.SelectedIndex
                    Case "0"
                        pstrSQL = pstrSQL + " " + "SET FSID=NULL WHERE FSID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ")"
                    Case "1"
                        pstrSQL = pstrSQL + " " + "set FSExpID=NULL WHERE FSExpID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ")"

                    Case "2"
                        pstrSQL = pstrSQL + " " + "set BudgetID=NULL WHERE BudgetID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ")"
                    Case "3"
                        pstrSQL = pstrSQL + " " + " set EstimateID=NULL WHERE EstimateID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "' and ProjectID IN(" & unSelectedPIDS & ") "

                End Select
                If CBool(ViewState("AllowUnAssign")) Then
                    cmd.CommandText = pstrSQL
                    cmd.ExecuteNonQuery()
                Else
                    NotAllowed = True
                End If
            End If
        Catch
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Save Message", "<script language=Javascript> alert('The changes could not be saved. Please try again.'); </script>")
        End Try
        Try
            ' Ticked rows are set to this schedule whatever they held before, but only when
            ' ff_IsAssignAllowable allows it for the current kind.
            If selectedPIDS.Length > 0 Then
                pstrSQL = "update Project"
                Select Case cmbViewBy.SelectedIndex
                    Case "0"
                        pstrSQL = pstrSQL + " " + "set FSID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "'"
                    Case "1"
                        pstrSQL = pstrSQL + " " + "set FSExpID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "'"

                    Case "2"
                        pstrSQL = pstrSQL + " " + "set BudgetID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "'"
                    Case "3"
                        pstrSQL = pstrSQL + " " + " set EstimateID='" & Replace(CStr(Session.Item("ScheduleID")), "'", "''") & "'"

                End Select
                pstrSQL = pstrSQL + " " + "WHERE ProjectID IN(" & selectedPIDS & ")"
                If ff_IsAssignAllowable() Then
                    cmd.CommandText = pstrSQL
                    cmd.ExecuteNonQuery()
                Else
                    NotAllowed = True
                End If
                If NotAllowed Then
                End If

            End If
        Catch
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Save Message", "<script language=Javascript> alert('The changes could not be saved. Please try again.'); </script>")
        Finally
            If NotAllowed Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Permission Message", "<script language=Javascript> alert('You do not have permission to make some of these changes.'); </script>")
            End If
            cmd = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' The order of these four items fixes the index meaning used everywhere on the page: 0 service
    ''' fee schedule, 1 expense fee schedule, 2 budget, 3 estimate.
    ''' </summary>
    Private Sub fp_FillViewByCombo()
        cmbViewBy.Items.Clear()

        cmbViewBy.Items.Add("Service Fee Schedule")
        cmbViewBy.Items.Add("Expense Fee Schedule")
        cmbViewBy.Items.Add(Session.Item("Budget_CustomLabel"))
        cmbViewBy.Items.Add(Session.Item("Estimate_CustomLabel"))
        If Not Session.Item("index") Is Nothing Then

        End If
    End Sub
    Private Sub fp_FillAjaxList()
    End Sub
    ''' <summary>
    ''' Stores in Session("AssignTableAjax") the schedules of one kind whose status is not
    ''' 'InActive', each as one ID string such as "id |. name |. status". Budgets and estimates
    ''' share the Budget table, told apart by IsEstimate 0 or -1, and have no name part. Jet needs
    ''' IIF(ISNULL(x),'',x) where other providers use ISNULL(x,'') to keep NULLs from voiding the
    ''' string. An unknown table name leaves the Session value unchanged.
    ''' </summary>
    Private Sub fp_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDbConnection)
        Dim pstrSQL As String = String.Empty
        Dim dtSFS As New DataTable
        Try


            Select Case pTableName.ToUpper
                Case "FEESCHEDULE"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        pstrSQL = "SELECT FSID + ' |. ' + IIF(ISNULL(FSNAME),'',FSNAME) + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM FeeSchedule where status <> 'InActive' "
                    Else
                        pstrSQL = "SELECT FSID + ' |. ' + ISNULL(FSNAME,'') + ' |. ' + ISNULL(Status,'') as ID FROM FeeSchedule where status <> 'InActive' "

                    End If
                    dtSFS = gf_GetDataTable(CN, pstrSQL, 0, 10, MaxRecords, True)
                    Session.Item("AssignTableAjax") = dtSFS

                Case "FEESCHEDULEEXP"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        pstrSQL = "SELECT FSExpID + ' |. ' + IIF(ISNULL(FSNAME),'',FSNAME)  + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM FeeScheduleExp where status <> 'InActive' "
                    Else
                        pstrSQL = "SELECT FSExpID + ' |. ' + ISNULL(FSNAME,'')  + ' |. ' + ISNULL(Status,'') as ID FROM FeeScheduleExp where status <> 'InActive' "
                    End If
                    dtSFS = gf_GetDataTable(CN, pstrSQL, 0, 10, MaxRecords, True)
                    Session.Item("AssignTableAjax") = dtSFS


                Case "BUDGET"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        pstrSQL = "SELECT  BudgetID + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM Budget where status <> 'InActive' "
                        pstrSQL = pstrSQL + " and IsEstimate=0 "

                    Else
                        pstrSQL = "SELECT BudgetID + ' |. ' + ISNULL(Status,'') as ID FROM Budget where status <> 'InActive' "
                        pstrSQL = pstrSQL + " and IsEstimate=0 "
                    End If
                    dtSFS = gf_GetDataTable(CN, pstrSQL, 0, 10, MaxRecords, True)
                    Session.Item("AssignTableAjax") = dtSFS

                Case "BUDGETEST"
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        pstrSQL = "SELECT  BudgetID + ' |. ' + IIF(ISNULL(Status),'',Status) as ID FROM Budget where status <> 'InActive' "
                        pstrSQL = pstrSQL + " and IsEstimate=-1"

                    Else
                        pstrSQL = "SELECT BudgetID + ' |. ' + ISNULL(Status,'') as ID FROM Budget where status <> 'InActive' "

                        pstrSQL = pstrSQL + " and IsEstimate=-1"
                    End If
                    dtSFS = gf_GetDataTable(CN, pstrSQL, 0, 10, MaxRecords, True)
                    Session.Item("AssignTableAjax") = dtSFS
            End Select

        Catch
        End Try
    End Sub
    Private Sub fp_SetControlSizes()

    End Sub

    ''' <summary>
    ''' Returns a COUNT over the chosen project or client group, with project groups first and an
    ''' optional active filter. It returns an empty string when no group filter applies, which
    ''' fp_PopulateGrid takes as "no group count".
    ''' </summary>
    Private Function fp_GroupCountSQL() As String
        Dim pstrCount As String = ""
        If chkProjectGrp.Checked = True AndAlso txtPG.Text.Trim <> "" Then
            pstrCount = "SELECT COUNT(*) FROM Project INNER JOIN ProjectGroupDetail ON Project.ProjectID = ProjectGroupDetail.ProjectID  WHERE ProjectGroupDetail.PGID = '" & txtPG.Text.Trim.Replace("'", "''") & "'"
        ElseIf chkClientGrp.Checked = True AndAlso txtCG.Text.Trim <> "" Then
            pstrCount = "SELECT COUNT(*) FROM Project INNER JOIN  ClientGroupDetail ON  ClientGroupDetail.ClientID = Project.ClientID   WHERE ClientGroupDetail.CGID = '" & txtCG.Text.Trim.Replace("'", "''") & "'"
        End If
        If pstrCount <> "" AndAlso ChckActiveProject.Checked Then pstrCount &= " AND Project.ProjectStatus = 'Active'"
        Return pstrCount
    End Function

    ''' <summary>
    ''' Returns the stored search WHERE. When AfterWhere is set and the query already has a WHERE,
    ''' the leading " WHERE " is turned into " AND ". For example, " WHERE (projectID Like '%7%') "
    ''' becomes " AND (projectID Like '%7%') ".
    ''' </summary>
    Private Function fp_SearchWhere(ByVal AfterWhere As Boolean) As String
        Dim pstrWhere As String = CStr(Session.Item("fs_AssignFSWhere"))
        If AfterWhere AndAlso pstrWhere.StartsWith(" WHERE ") Then Return " AND " & pstrWhere.Substring(7)
        Return pstrWhere
    End Function


    ''' <summary>
    ''' Showing assigned projects and showing active projects exclude each other, so ticking this
    ''' box unticks the other. The grid is refilled only when a schedule is chosen.
    ''' </summary>
    Protected Sub chkShowAssigned_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowAssigned.CheckedChanged
        If chkShowAssigned.Checked Then
            ChckActiveProject.Checked = False
        End If

        If Not txtAssignFS.Text = "" Then
            fp_PopulateGrid()
        End If

    End Sub
    ''' <summary>
    ''' Gives the WHERE part of FindID's count query. When showing assigned projects it is the
    ''' schedule match plus any search ANDed on; otherwise it is the stored search WHERE alone.
    ''' </summary>
    Private Function fp_GetPartOfSearchString() As String
        Select Case cmbViewBy.SelectedIndex
            Case 0
                Return (IIf(chkShowAssigned.Checked, " WHERE FSID='" & txtAssignFS.Text.Replace("'", "''") & "'" & fp_SearchWhere(True), Session.Item("fs_AssignFSWhere")))

            Case 1
                Return (IIf(chkShowAssigned.Checked, " WHERE FSExpID='" & txtAssignFS.Text.Replace("'", "''") & "'" & fp_SearchWhere(True), Session.Item("fs_AssignFSWhere")))

            Case 2
                Return (IIf(chkShowAssigned.Checked, " WHERE BudgetID='" & txtAssignFS.Text.Replace("'", "''") & "'" & fp_SearchWhere(True), Session.Item("fs_AssignFSWhere")))
            Case 3
                Return (IIf(chkShowAssigned.Checked, " WHERE EstimateID='" & txtAssignFS.Text.Replace("'", "''") & "'" & fp_SearchWhere(True), Session.Item("fs_AssignFSWhere")))
            Case Else
                Return 0
        End Select


    End Function
    ''' <summary>
    ''' The search box is cleared whether or not a search ran.
    ''' </summary>
    Protected Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        If Not txtAssignFS.Text = "" Then
            FindID()
            txtFind.Text = ""
        End If
        txtFind.Text = ""
    End Sub
    ''' <summary>
    ''' Filters the current list with a Like '%text%' match on the last sorted column, projectID by
    ''' default. For example, "12" on ProjectName gives " WHERE (ProjectName Like '%12%') ". An
    ''' empty search box clears the filter. A zero count shows an alert and leaves the grid as it
    ''' was. Otherwise the stored SELECT is combined with the search and the last sort order, and
    ''' page 0 is loaded.
    ''' </summary>
    Private Sub FindID()
        Try
            Dim CMD As OleDbCommand
            Dim RowCNT As Integer
            If Session.Item("ProjSortField") = "" Then
                Session.Item("ProjSortField") = "projectID"
            End If
            If Not txtFind.Text = "" Then
                ' A new filter is applied only while the grid is enabled, so searching does
                ' nothing before a schedule has loaded rows.
                If gridAssignFS.Enabled Then

                    Session.Item("fs_AssignFSWhere") = " WHERE (" & Session.Item("ProjSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
                    If ChckActiveProject.Checked Then
                        Session.Item("fs_AssignFSWhere") += " AND ProjectSTatus = 'Active' "
                    End If
                Else
                    Exit Sub
                End If
            Else
                Session.Item("fs_AssignFSWhere") = ""
            End If


            CMD = New OleDbCommand(CStr(IIf(ChckActiveProject.Checked, "SELECT COUNT(*) FROM project  " & fp_GetPartOfSearchString(), "SELECT COUNT(*) FROM project  " & fp_GetPartOfSearchString())), CType(Session.Item("cnGlobal"), OleDbConnection))
            If Not IsDBNull(CMD.ExecuteScalar) Then

                RowCNT = CInt(CMD.ExecuteScalar)
                If RowCNT = 0 Then
                    CMD.Dispose()
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

                    Exit Sub
                End If
                gridAssignFS.VirtualItemCount = RowCNT
                ' The stored SELECT's own active WHERE is removed before the search is appended,
                ' and the search joins as AND only if a WHERE still remains, such as from a group
                ' join.
                If Session.Item("fs_AssignFSSelect").ToString.Contains("ProjectSTatus = 'Active'") Or Session.Item("fs_AssignFSSelect").ToString.Contains("Project.ProjectStatus = 'Active'") Then
                    Session.Item("fs_AssignFS_SQL") = Session.Item("fs_AssignFSSelect").ToString.Replace(" WHERE Project.ProjectStatus = 'Active'", " ") & fp_SearchWhere(Session.Item("fs_AssignFSSelect").ToString.Replace(" WHERE Project.ProjectStatus = 'Active'", " ").ToUpper.Contains(" WHERE ")) & Session.Item("fs_projOrderBy") & ";"

                Else
                    Session.Item("fs_AssignFS_SQL") = Session.Item("fs_AssignFSSelect") & fp_SearchWhere(Session.Item("fs_AssignFSSelect").ToString.ToUpper.Contains(" WHERE ")) & Session.Item("fs_projOrderBy") & ";"
                End If

                gridAssignFS.CurrentPageIndex = 0
                dt = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), CStr(Session.Item("fs_AssignFS_SQL")), 0, CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)

                fp_UpdateDtableFields(dt)
            Else
                RowCNT = 1
                gridAssignFS.VirtualItemCount = RowCNT
                gridAssignFS.SelectedIndex = -1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project_Assign), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

            End If
            CMD.Dispose()
        Catch
        End Try


    End Sub
    ''' <summary>
    ''' Mirrors the assigned checkbox: ticking active-only clears show-assigned, then the grid is
    ''' refilled if a schedule is chosen.
    ''' </summary>
    Protected Sub ChckActiveProject_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChckActiveProject.CheckedChanged
        If ChckActiveProject.Checked Then
            chkShowAssigned.Checked = False

        End If


        If Not txtAssignFS.Text = "" Then
            fp_PopulateGrid()
        End If

    End Sub
    ''' <summary>
    ''' Setting Checked in code does not raise CheckedChanged, so the handler is called directly to
    ''' refill the grid.
    ''' </summary>
    Protected Sub cmdAssigned_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdAssigned.Click
        chkShowAssigned.Checked = True
        chkShowAssigned_CheckedChanged(Nothing, Nothing)

    End Sub
    Protected Sub lnkAssigned_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAssigned.Click
        chkShowAssigned.Checked = True
        chkShowAssigned_CheckedChanged(Nothing, Nothing)
    End Sub
    Protected Sub cmdUnAssigned_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdUnAssigned.Click
        chkShowAssigned.Checked = False
        chkShowAssigned_CheckedChanged(Nothing, Nothing)
    End Sub
    Protected Sub lnkUnAssigned_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkUnAssigned.Click
        chkShowAssigned.Checked = False
        chkShowAssigned_CheckedChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Returns True only when the flag for the current kind (Sfs, Efs, Budget or Estimate) is True
    ''' and the general AllowAssign flag is True. For any other index the kind flag stays False and
    ''' assignment is refused.
    ''' </summary>
    Private Function ff_IsAssignAllowable() As Boolean
        Dim NotAllowed As Boolean
        Select Case cmbViewBy.SelectedIndex
            Case "0"
                NotAllowed = CBool(ViewState("AllowAssignSfs"))
            Case "1"
                NotAllowed = CBool(ViewState("AllowAssignEfs"))
            Case "2"
                NotAllowed = CBool(ViewState("AllowAssignBudget"))
            Case "3"
                NotAllowed = CBool(ViewState("AllowAssignEstimate"))
        End Select
        If ViewState("AllowAssign") = False Then NotAllowed = False
        Return NotAllowed
    End Function
    ''' <summary>
    ''' Reads this user's Assign permissions, security function 52, into ViewState flags that all
    ''' default to True. Because it runs only on the first load, the flags reach later postbacks
    ''' through ViewState. A user without read rights has the response ended here.
    ''' </summary>
    Private Sub fp_GetAssignsOwnSecurity()
        Dim intCtr As Short
        Dim pstrSecurityVector As String
        Dim intCount As Short
        Dim iarrSecurityVector(7) As Byte
        ViewState("AllowRead") = True
        ViewState("AllowAssign") = True
        ViewState("AllowUnAssign") = True
        ViewState("AllowAssignSfs") = True
        ViewState("AllowAssignEfs") = True
        ViewState("AllowAssignBudget") = True
        ViewState("AllowAssignEstimate") = True
        For intCtr = 0 To 7
            iarrSecurityVector(intCtr) = CByte("1")
        Next
        'Code for retrieving security settings
        If Session("gb_SecurityOn") = True Then
            pstrSecurityVector = gf_GetSecuritySettings(52, Session("gs_UserID").ToString, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), True, False)
            ' Empty slots between pipes count as granted. Repeated passes are needed because one
            ' Replace pass leaves every second slot of a run unfilled: "|||" becomes "|1||", then
            ' "|1|1|".
            pstrSecurityVector = pstrSecurityVector.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Drops the leading and trailing pipe, so "|1|0|1|" becomes "1|0|1". Every second
            ' character is then one flag digit.
            If Left(pstrSecurityVector, 1) = "|" Then pstrSecurityVector = Mid(pstrSecurityVector, 2, pstrSecurityVector.Length - 2)
            ' Each digit fills the next array slot. A digit that fails to parse leaves the slot at
            ' 1, and slots past index 7 throw and are ignored by the empty Catch blocks.
            For intCtr = 0 To Len(Trim(pstrSecurityVector)) - 1 Step 2
                Try
                    iarrSecurityVector(intCount) = CByte("1")


                Catch
                End Try
                Try
                    iarrSecurityVector(intCount) = CByte(pstrSecurityVector.Substring(intCtr, 1))


                Catch
                End Try
                intCount += 1
            Next
            If iarrSecurityVector(0) = 0 Then ViewState("AllowRead") = False 'Allow To Read Tyhe Service Fee Schedule
            If ViewState("AllowRead") = False Then '  check for Read permission
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            If iarrSecurityVector(1) = 0 Then ViewState("AllowAssign") = False 'Allow To Assign
            If iarrSecurityVector(2) = 0 Then ViewState("AllowUnAssign") = False 'Allow To UnAssign
            If iarrSecurityVector(3) = 0 Then ViewState("AllowAssignSfs") = False 'Allow To Assign Projects to Sfs only
            If iarrSecurityVector(4) = 0 Then ViewState("AllowAssignEfs") = False 'Allow To Assign Projects to efs only
            If iarrSecurityVector(5) = 0 Then ViewState("AllowAssignBudget") = False 'Allow To Assign Projects to Budget only
            If iarrSecurityVector(6) = 0 Then ViewState("AllowAssignEstimate") = False 'Allow To Assign Projects to Estimate only
        End If
    End Sub
    ''' <summary>
    ''' A new client or project group value reloads the grid from page 0 with that group filter
    ''' applied.
    ''' </summary>
    Private Sub txtCG_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCG.TextChanged
        fp_PopulateGrid()
    End Sub

    Private Sub txtPG_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPG.TextChanged
        fp_PopulateGrid()
    End Sub
End Class
