' Builds the project center list page and works out what the current user may see and do there.
' Page_Load first stops the response when the session has expired, when the product flavor is
' blocked, or when the user lacks project center rights. On a first request it then resets the
' page's session state and loads the project and project-center permissions into Session flags.
' Next it loads the saved grid settings and fills the grid, while postbacks only refresh the
' efficiency grid. The permission and label helpers always start from permissive or default values
' and then narrow or override them from the database.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports System.Web.Mail
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID does not match the current SessionID is treated as expired:
        ' the timeout message is written and Response.End stops all further processing of the
        ' page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            mdlGProc.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Time locked version
        If Session("Mode") = "" Then
            If gs_ProdFlavorFullName = "Basic" Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_ProdFlavorPermissionMessage)
                Response.End()
            End If
        End If

        If Session("MainSecurity_ProjectCenter") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Because Or does not short-circuit, all three flags are read, and any one of them being
        ' False swaps the reminder content for the no-permission text.
        If (Session("MainSecurity_Reminder") = False Or Session("giReminder_AllowRead") = False Or Session("AllowReminders_EmpVen") = False) Then
            lblReminderContent.Text = "<br><br><center><b>You do not have permission to view reminders</b></center>"
        End If
        ' The message label is shown only to carry the no-permission text, and it is hidden again
        ' whenever both read rights are present.
        If Session("MainSecurity_Message") = False Or Session("giMS_AllowRead") = False Then
            view_message.Visible = True
            view_message.Text = "<br><br><center><b>You do not have permission to view messages</b></center>"
        Else
            view_message.Visible = False
        End If

        gp_AddGlobalClientVar(Me.Page)

        If Not Page.IsPostBack Then
            ' The rows dropdown has to be filled before fp_GetProjectSettings sets its
            ' SelectedIndex and before ddRows.SelectedValue is used for paging further down.
            mdlGProc.gp_FillNumofGridRowsDropdown(ddRows)
            ' These lines reset the chart, comparison-table and flag state so that a fresh load
            ' does not reuse values left over from an earlier visit in the same session.
            Session("bindchart") = Nothing
            Session("comp_table") = "Profit"
            Session("comp_tablech") = "Profit"
            fdt_ProjectFlags = Nothing
            Session("lnk_assign") = True

            fp_getCountfor_message_todolist()
            ' Project permissions are loaded into Session before the grid is built and before
            ' fp_ImplementProjectSecurity reads its flags.
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            fp_GetprojectCenterSecurity(Session("gs_UserID").ToString)
            fp_ControlAttributes()

            fp_populateManagerfilter()
            fp_getDetailsInGrid()
            fp_BindGrid(0, 15, " ORDER BY MessageDate DESC;")
            fp_ImplementProjectSecurity()

            Session("projectcenterlist_LastSortOrder") = "ASC"

            ' Column headers are relabelled only when a custom project label is stored in Session.
            ' Column 2 gets that label plus " ID" and column 4 gets the client label.
            If (Session("gs_Project_CusLabels_0") & "") <> "" Then
                gridProject.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                gridProject.Columns(4).HeaderText = Session("Client_CustomLabel")
            End If

            fp_GetProjectSettings()

            ' A CurrentPageNo request parameter restores a page from the SQL kept in
            ' Session("pfs_sSQL"), using the row count chosen in ddRows. Without it, the grid is
            ' populated from its current page index.
            If Request.Params("CurrentPageNo") <> "" Then
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("pfs_sSQL"), Request.Params("CurrentPageNo"), ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_RefreshGrid(dt, False, Request.Params("CurrentPageNo"), False)
            Else
                fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
            End If
            gp_MessageAlert(5, Page, False)
            ' This overwrites the "Search ID" text set in fp_ControlAttributes, so the first load
            ' shows "Search Item..".
            txtFind.Text = "Search Item.."
        Else
            fp_EfficiencyGridProjects()
        End If

    End Sub

    ''' <summary>
    ''' Reads the per-user sort field, grid row count and active-only filter, plus the global
    ''' maximum record count, each with a fallback default. An exception is swallowed, so any
    ''' setting not yet read keeps its earlier value.
    ''' </summary>
    Private Sub fp_GetProjectSettings()
        Try
            ' The stored sort field is wrapped as a complete ORDER BY clause, with ProjectID as
            ' the default.
            Session("projcenter_OrderBy") = " ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_GRID_SORTFLD", "ProjectID", True, Session("gs_UserID").ToUpper)
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            chkShowActive.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_PROJECT", "0", True, Session("gs_UserID").ToUpper)
            ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PROJECT", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Grants every project permission first, then revokes individual ones from a 16-position
    ''' security string. Revocation happens only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim FieldBitsReadable(15) As Byte
        Dim a As Short
        Dim ls_SQL As String
        Dim i_NumOfBits As Short
        ' Assigning "1" to a Byte converts it to the number 1, so every position starts as
        ' allowed.
        For i_NumOfBits = 0 To FieldBitsReadable.Length - 1
            FieldBitsReadable(i_NumOfBits) = "1"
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
            If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                ls_SQL = gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True, False)
                ' Empty positions "||" are filled with 1. A single Replace skips overlapping
                ' matches, so "|||" becomes "|1||", and the repeated calls fill runs of adjacent
                ' empty slots.
                ls_SQL = ls_SQL.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' A leading pipe is taken as a wrapping pair, and Mid removes both the first and
                ' last characters. For example, "|0|1|1|" becomes "0|1|1".
                If Left(ls_SQL, 1) = "|" Then
                    ls_SQL = Mid(ls_SQL, 2, ls_SQL.Length - 2)
                End If
                ' Stepping by 2 reads only the digit positions, skipping separators. With "0|1|1",
                ' index 0 gives bit 0 = 0, index 2 gives bit 1 = 1 and index 4 gives bit 2 = 1.
                For i_NumOfBits = 0 To Len(Trim(ls_SQL)) - 1 Step 2
                    ' Each slot is preset to 1, so a character that cannot convert to a Byte
                    ' leaves the position allowed. Positions beyond index 15 raise an exception
                    ' that is silently ignored.
                    Try
                        FieldBitsReadable(a) = "1" ' Since bits starts from the next one after "|"
                    Catch
                    End Try
                    Try
                        FieldBitsReadable(a) = ls_SQL.Substring(i_NumOfBits, 1)
                    Catch
                    End Try
                    a = a + 1
                Next
                ' A 0 in a position revokes the matching Session permission. Positions 8 and 12
                ' are not read here.
                If FieldBitsReadable(0) = 0 Then
                    Session("AllowToUse_Proj") = False
                End If

                If Session("MainSecurity_ProjectCenter") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If FieldBitsReadable(1) = 0 Then
                    Session("AllowUpdate_Proj") = False
                End If
                If FieldBitsReadable(2) = 0 Then
                    Session("AllowDelete_Proj") = False
                End If
                If FieldBitsReadable(3) = 0 Then
                    Session("AllowAddNew_Proj") = False
                End If
                If FieldBitsReadable(4) = 0 Then
                    Session("AllowReadUpdateDeleteAll_Proj") = False
                End If
                If FieldBitsReadable(5) = 0 Then
                    Session("AllowGroupToUse_Proj") = False
                End If
                If FieldBitsReadable(6) = 0 Then
                    Session("AllowGroupUpdate_Proj") = False
                End If
                If FieldBitsReadable(7) = 0 Then
                    Session("AllowGroupDelete_Proj") = False
                End If
                If FieldBitsReadable(9) = 0 Then
                    Session("AccessToAccTab_Proj") = False
                End If
                If FieldBitsReadable(10) = 0 Then
                    Session("AllowSetBillingInfo_Proj") = False
                End If
                If FieldBitsReadable(11) = 0 Then
                    Session("AccessToDetailTab_Proj") = False
                End If
                If FieldBitsReadable(13) = 0 Then
                    Session("Show_Proj_History") = False
                End If
                ' With fewer than 5 paid users, employee control is always skipped. Otherwise bit
                ' 14 decides, where 0 gives False.
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = CBool(FieldBitsReadable(14))
                End If
                If FieldBitsReadable(15) = 0 Then
                    Session("Show_ContractAmount") = False
                End If
            End If
        Catch ex As Exception
            ' Any exception inside the security block leaves employee control on. Flags already
            ' revoked stay revoked, and the rest remain True.
            Session("giProject_SkipEmployeeControl") = False
        End Try
    End Sub
    ''' <summary>
    ''' Shows the employee filter box and its button only when Session("AllowUpdate_FilterManagers")
    ''' is true.
    ''' </summary>
    Private Sub fp_ImplementProjectSecurity()
        ' Filter Manager
        txtSelectEmp.Visible = Session("AllowUpdate_FilterManagers")
        imgbtn_filtermanagers.Visible = Session("AllowUpdate_FilterManagers")

    End Sub
    ''' <summary>
    ''' Sets default captions for project labels 1 to 14, then replaces them with captions stored in
    ''' the CustomLabel table for the Project table.
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()
        Dim cmd As OleDbCommand
        Dim dr As OleDbDataReader = Nothing
        cmd = Nothing
        Dim sSQL As String = String.Empty
        Dim sFieldName As String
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
        sSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel " & _
               "WHERE cTableName = 'Project'"
        cmd = New OleDbCommand(sSQL, Session("cnGlobal"))
        Try
            dr = cmd.ExecuteReader
            While dr.Read
                ' Field names are compared in upper case, so stored names match whatever their
                ' case is. Names not listed here are ignored.
                sFieldName = CType(dr("cFieldName"), String).ToUpper
                If sFieldName = "OTHER1" Then
                    ' A null caption keeps the default caption. Appending "" turns a null field
                    ' type into an empty string.
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_1") = dr("cFieldCaption")
                    Session("ProjOther1Type") = dr("cFieldType") & ""
                ElseIf sFieldName = "OTHER2" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_2") = dr("cFieldCaption")
                    Session("ProjOther2Type") = dr("cFieldType") & ""
                ElseIf sFieldName = "OTHER3" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_3") = dr("cFieldCaption")
                    Session("ProjOther3Type") = dr("cFieldType") & ""
                ElseIf sFieldName = "OTHER4" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_4") = dr("cFieldCaption")
                    Session("ProjOther4Type") = dr("cFieldType") & ""
                ElseIf sFieldName = "OTHER5" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_5") = dr("cFieldCaption")
                    Session("ProjOther5Type") = dr("cFieldType") & ""
                ElseIf sFieldName = "OTHER6" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_6") = dr("cFieldCaption")
                    Session("ProjOther6Type") = dr("cFieldType") & ""
                ElseIf sFieldName = "OTHER7" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_7") = dr("cFieldCaption")
                    Session("ProjOther7Type") = dr("cFieldType") & ""
                ElseIf sFieldName = "STATE LABEL" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_8") = dr("cFieldCaption")
                ElseIf sFieldName = "ZIP LABEL" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_9") = dr("cFieldCaption")
                ElseIf sFieldName = "MAIN SERVICE TAX (MST)" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_10") = dr("cFieldCaption")
                ElseIf sFieldName = "MAIN EXPENSE TAX (MET)" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_11") = dr("cFieldCaption")
                ElseIf sFieldName = "CODE" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_12") = dr("cFieldCaption")
                ElseIf sFieldName = "PHASE" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_13") = dr("cFieldCaption")
                ElseIf sFieldName = "DUE DATE" Then
                    If Not IsDBNull(dr("cFieldCaption")) Then Session("gs_Project_CusLabels_14") = dr("cFieldCaption")
                End If
            End While
        Catch ex As Exception

        Finally
            dr.Close()
            dr = Nothing
            cmd.Dispose()
            cmd = Nothing
            sSQL = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Wires client-side script handlers to the search box and gives it grey prompt text.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtFind.Text = "Search ID"
        txtFind.ForeColor = Drawing.Color.LightGray
    End Sub

End Class
