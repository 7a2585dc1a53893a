' Shows the user's active projects in a paged DataGrid with a checkbox per row and saves the
' ticked project IDs as the user's PROJ_FILTERS setting. On first load it sets the project
' security flags, counts and binds the projects the user may see, then ticks rows whose IDs are in
' the stored setting. Changing page keeps the old page's ticks and row IDs in ProjFilter_n and
' ProjPageIDs_n session keys and records n in FilterPageList. Saving merges every visited page's
' ticks with stored IDs from unvisited pages and writes the result back. Closing either runs
' LogoutNavigator, redirects to ReturnURL, or closes the window.
Imports System.Drawing
Imports System.Web.UI.WebControls

Public Class FilterPaeProjectBI
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page_Load and gridProject_PageIndexChanged both replace this table with the result of
    ''' gf_GetDataTable; the sort handler uses its own local table instead.
    ''' </summary>
    Dim dt As New DataTable

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sSQL As String
        Dim comm As OleDb.OleDbCommand
        Dim iCount As Integer

        ' A request whose Session "ID" does not match the current session ID gets the timeout
        ' message, and Response.End stops all later processing.
        If Not Session.Item("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The queries and binding run only on the first request; on postbacks the grid is restored
        ' from view state and the event handlers act on it.
        If Page.IsPostBack Then
        Else
            Page.Title = (Session("gs_Project_CusLabels_0") & " Filters")
            Label1.Text = (Session("gs_Project_CusLabels_0") & " Filters")
            ' This must run before the queries, because it sets giProject_SkipEmployeeControl,
            ' which decides whether the EmployeeControl join is added.
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            sSQL = "SELECT COUNT(*) FROM Project "

            ' The join limits projects to those listed in EmployeeControl with ControlType 1 for
            ' this user. It is left out for SUPERVISOR, when security is off, or when employee
            ' control is skipped. Single quotes in the user ID are doubled so the value stays
            ' inside its SQL string literal.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                sSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                sSQL += "ON Project.ProjectID = EC.ControlID "
            End If
            sSQL += "WHERE ProjectStatus = 'Active';"
            comm = New OleDb.OleDbCommand(sSQL, Session("cnGlobal"))
            ' A DBNull count falls back to 1; otherwise the query is executed a second time to
            ' take the value.
            If Not IsDBNull(comm.ExecuteScalar()) Then
                iCount = comm.ExecuteScalar()
            Else
                iCount = 1
            End If
            comm.Dispose()
            ' With custom paging the pager takes the total from VirtualItemCount rather than from
            ' the rows bound, so the count must use the same filters as the data query.
            gridProject.VirtualItemCount = iCount
            sSQL = "SELECT ProjectID, ProjectName FROM Project "

            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                sSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                sSQL += "ON Project.ProjectID = EC.ControlID "
            End If
            sSQL += "WHERE ProjectStatus = 'Active' ORDER BY ProjectID;"
            dt.BeginLoadData()
            ' In the paging handler e.NewPageIndex goes in the argument position that holds 0
            ' here, so this call loads the first page.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSQL, 0, 100, CInt(Session.Item("MaximumRecords")), True)
            dt.EndLoadData()
            gridProject.DataSource = dt

            gridProject.DataBind()
            ' An empty page list makes fp_LoadFilters take its ticks from the stored setting, not
            ' from session snapshots of an earlier visit.
            Session.Item("FilterPageList") = ""
            fp_LoadFilters()
        End If
        ' Runs on postbacks too, so the heading is set on every request.
        Label1.Text = Session("gs_Project_CusLabels_0").ToString & " Filters"

    End Sub

    Private Sub LinkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        fp_CloseFilterWindow()
    End Sub

    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        fp_CloseFilterWindow()
    End Sub

    Private Sub fp_CloseFilterWindow()
        Try
            MaintainScrollPositionOnPostBack = False
            ' When the filter was opened from Home, the flag is cleared so the next opening is not
            ' treated the same way.
            If Session.Item("FilterCalledFrom") = "Home" Then
                Session.Item("FilterCalledFrom") = ""
                Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "1", "<script language=Javascript>  LogoutNavigator(false); </script>")
            Else
                ' In VB a Nothing session value equals "", so a missing ReturnURL goes to the
                ' window-closing branch. The False argument redirects without aborting the thread.
                If Session.Item("ReturnURL") <> "" Then
                    Response.Redirect("../" & Session.Item("ReturnURL"), False)
                Else
                    If Session.Item("ReturnURL") = "" Then
                        Session.Item("FromFilterPage") = "True"
                        ' Control_ID from the query string is passed on through the session for
                        ' the opener; a missing value is stored as "".
                        If Request.QueryString("Control_ID") <> Nothing And Request.QueryString("Control_ID") <> "" Then
                            Session.Item("Control_ID") = Request.QueryString("Control_ID")
                        Else
                            Session.Item("Control_ID") = ""
                        End If
                        Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure while choosing the exit path falls back to closing the browser window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "2", "<script language=Javascript>window.close();</script>")
        End Try

    End Sub

    Private Sub fp_LoadFilters(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")
        Dim row As Integer
        Dim blnIsPageChanged As Boolean = True
        Dim SessionValue As String
        Dim rowsInGrid As Integer
        Dim objCtrlChk As System.Web.UI.WebControls.CheckBox
        Dim iStr As String
        Dim ControlName As String = String.Empty

        ' Ticks come from the session snapshot only when this is a page change and the page is
        ' already in FilterPageList. Wrapping both sides in semicolons stops partial matches: for
        ' list "1;12" and page "2", ";1;12;" does not contain ";2;", so the stored setting is
        ' read.
        If IsSession Then
            If Not Session.Item("FilterPageList") = "" Then
                If (";" & Session("FilterPageList") & ";").IndexOf(";" & PageNumber & ";") >= 0 Then
                    blnIsPageChanged = False
                Else
                    blnIsPageChanged = True
                End If
            Else
                blnIsPageChanged = True
            End If
        Else
            blnIsPageChanged = True
        End If

        rowsInGrid = gridProject.Items.Count
        If blnIsPageChanged = True Then
            SessionValue = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
        Else
            SessionValue = Session.Item("ProjFilter_" & PageNumber)
        End If

        ' An empty setting or snapshot leaves every checkbox as bound.
        If Not SessionValue = "" Then
            For row = 0 To rowsInGrid - 1
                iStr = gridProject.Items(row).Cells(1).Text & ""
                If Not iStr = "" Then
                    ' Each ID is searched with its quotes, so ID 12 does not match the stored text
                    ' '123'.
                    If Not SessionValue.IndexOf("'" & iStr & "'") < 0 Then
                        ' Row checkboxes are found by generated names that start at ctl02 for the
                        ' first data row. For rows 0 to 7, 0 & (row + 2) builds a two-digit
                        ' string: row 0 gives "ctl02", row 7 gives "ctl09", and row 8 gives
                        ' "ctl10" through the other branch.
                        If row < 8 Then
                            ControlName = 0 & (row + 2)
                            objCtrlChk = Me.FindControl("gridProject$ctl" & ControlName & "$chkProj")
                        Else
                            objCtrlChk = Me.FindControl("gridProject$ctl" & row + 2 & "$chkProj")
                        End If
                        If Not objCtrlChk Is Nothing Then
                            objCtrlChk.Checked = True
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    Private Sub lnkSaveProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSaveProjFilters.Click
        fp_SaveFilters()
    End Sub

    Private Sub cmdSaveProjFilters_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSaveProjFilters.Click
        fp_SaveFilters()
    End Sub
    ''' <summary>
    ''' Builds two quoted, comma-separated lists for the current page: all row IDs, and the ticked
    ''' row IDs. It stores both under the page number. With IsSession False it also merges all pages
    ''' and writes the setting to the database.
    ''' </summary>
    Private Sub fp_SaveFilters(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")
        Dim row As Integer
        Dim cbox As CheckBox
        Dim SelectedSessionValue As String
        Dim rowsInGrid As Integer
        Dim ControlName As String
        Dim PageIDs As String = String.Empty

        Try
            SelectedSessionValue = String.Empty
            ControlName = String.Empty
            rowsInGrid = gridProject.Items.Count
            For row = 0 To rowsInGrid - 1
                ' PageIDs keeps its trailing comma because it is only searched with IndexOf, never
                ' parsed.
                PageIDs += "'" & gridProject.Items(row).Cells(1).Text & "',"
                If row < 8 Then
                    ControlName = 0 & (row + 2)
                    cbox = Me.FindControl("gridProject$ctl" & ControlName & "$chkProj")
                Else
                    cbox = Me.FindControl("gridProject$ctl" & row + 2 & "$chkProj")
                End If
                If Not cbox Is Nothing Then
                    If cbox.Checked = True Then
                        SelectedSessionValue += "'" & gridProject.Items(row).Cells(1).Text & "',"
                    End If
                End If
            Next

            If SelectedSessionValue <> "" Then
                ' For example "'A','B'," becomes "'A','B'".
                SelectedSessionValue = SelectedSessionValue.TrimEnd(",")
            End If

            If PageNumber = "" Then
                ' Without a page number the grid's current page index is used, converted to a
                ' string.
                PageNumber = gridProject.CurrentPageIndex
            End If
            Session.Item("ProjFilter_" & PageNumber) = SelectedSessionValue
            Session.Item("ProjPageIDs_" & PageNumber) = PageIDs

            ' The list grows as "0", then "0;3", and so on; a page already present is not added
            ' twice.
            If Not Session.Item("FilterPageList") = "" Then
                If (";" & Session("FilterPageList") & ";").IndexOf(";" & PageNumber & ";") >= 0 Then
                Else
                    Session.Item("FilterPageList") += ";" & PageNumber
                End If
            Else
                Session.Item("FilterPageList") += PageNumber
            End If

            If IsSession Then
            Else
                Dim SessionValue As String = String.Empty
                Dim specificFilterPageArr() As String
                Dim indx As Int16
                ' Each visited page's non-empty tick list is appended with a trailing comma.
                specificFilterPageArr = Split(Session.Item("FilterPageList"), ";")
                For indx = 0 To UBound(specificFilterPageArr)
                    If Not SessionValue Is Nothing Then
                        If Session.Item("ProjFilter_" & specificFilterPageArr(indx)) & "" <> "" Then
                            SessionValue += (Session.Item("ProjFilter_" & specificFilterPageArr(indx)) & ",")
                        End If
                    Else
                        If Not Session.Item("ProjFilter_" & specificFilterPageArr(indx)) Is Nothing Then
                            SessionValue += Session.Item("ProjFilter_" & specificFilterPageArr(indx))
                        End If
                    End If
                Next
                Dim VisitedIDs As String = String.Empty
                For indx = 0 To UBound(specificFilterPageArr)
                    VisitedIDs += Session.Item("ProjPageIDs_" & specificFilterPageArr(indx)) & ""
                Next
                ' A stored ID is kept only when it does not appear in any visited page's ID list,
                ' so unticking a row on a visited page removes it while pages never opened keep
                ' their old choices. Example: stored "'P1','P9'", visited page IDs "'P1','P2',",
                ' with only P2 ticked, gives "'P2','P9'".
                For Each StoredID As String In Split(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID"))), ",")
                    If StoredID <> "" AndAlso VisitedIDs.IndexOf(StoredID) < 0 Then
                        SessionValue += StoredID & ","
                    End If
                Next
                SessionValue = SessionValue.TrimEnd(",")

                gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "PROJ_FILTERS", SessionValue, True, Session("gs_UserID").ToUpper)
            End If

            Label2.Visible = True
            ' The blue component is 255 minus a multiple of 10 from 0 to 90, picked by a Random
            ' seeded from the page's hash code.
            Label2.ForeColor = Color.FromArgb(0, 0, 0, 255 - (New Random(GetHashCode).Next Mod 10) * 10)
            Label2.Text = " Changes Applied Successfully"
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "Alert Message", "<script language=Javascript> window.status= 'Changes Applied Successfully.'; </script>")
        Catch ex As Exception
            Label2.Visible = True
            Label2.Text = " Error Saving Data!"
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPaeProjectBI), "Alert Message", "<script language=Javascript> window.status= 'Error Saving Data!'; </script>")
        End Try

        '--Display the status message in the login screen at the start of application
        Session("showStatus") = "Project Filters:- " & Label2.Text

    End Sub

    Private Sub gridProject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged
        Dim sSQL As String
        ' The current page must be saved before CurrentPageIndex changes, because the checkboxes
        ' and page number still belong to the old page. IsSession True keeps the ticks in the
        ' session only, with no database write.
        fp_SaveFilters(True, gridProject.CurrentPageIndex)
        gridProject.CurrentPageIndex = e.NewPageIndex
        sSQL = "SELECT ProjectID, ProjectName FROM Project "

        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
            And Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            sSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
            sSQL += "ON Project.ProjectID = EC.ControlID "
        End If
        ' A sort chosen earlier in gridProject_SortCommand is kept in ViewState so that paging
        ' keeps that order.
        If ViewState("ProjSortExpression") Is Nothing Then
            sSQL += "WHERE ProjectStatus = 'Active' ORDER BY ProjectID;"
        Else
            sSQL += "WHERE ProjectStatus = 'Active' ORDER BY " & ViewState("ProjSortExpression") & ";"
        End If
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSQL, e.NewPageIndex, 100, CInt(Session.Item("MaximumRecords")), False)
        BindGrid(gridProject, dt)
        gridProject.SelectedIndex = -1

        ' The new page takes its ticks from its session snapshot if it was visited, otherwise from
        ' the stored setting.
        fp_LoadFilters(True, gridProject.CurrentPageIndex)
    End Sub

    Private Sub gridProject_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        Dim dt As DataTable
        Dim strSortExpression As String

        ' Clicking the same column again toggles the direction; a new column starts ascending. For
        ' example, clicking ProjectName twice gives "ProjectName ASC" and then "ProjectName DESC".
        If Session.Item("fs_LastSortField") = e.SortExpression.ToString Then
            If Session.Item("fs_LastSortOrder") = "ASC" Then
                strSortExpression = e.SortExpression.ToString & " DESC"
                Session.Item("fs_LastSortOrder") = "DESC"
            Else
                strSortExpression = e.SortExpression.ToString & " ASC"
                Session.Item("fs_LastSortOrder") = "ASC"
            End If
        Else
            strSortExpression = e.SortExpression.ToString & " ASC"
            Session.Item("fs_LastSortOrder") = "ASC"
        End If
        ' The expression goes into ViewState for later paging requests; the last field and
        ' direction go into the session for the next click.
        ViewState("ProjSortExpression") = strSortExpression

        Session.Item("fs_LastSortField") = e.SortExpression.ToString
        dt = New DataTable
        Dim sSQL As String
        sSQL = "SELECT ProjectID, ProjectName FROM Project "
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
            And Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            sSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
            sSQL += "ON Project.ProjectID = EC.ControlID "
        End If
        sSQL += "WHERE ProjectStatus = 'Active' ORDER BY " & strSortExpression & ";"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSQL, 0, 10, CInt(Session("MaximumRecords")), True)
        gridProject.DataSource = dt
        gridProject.DataBind()

        ' Ticks come from the stored setting, and the page list is then cleared, so session
        ' snapshots from before the sort are left out of the next merge.
        fp_LoadFilters()
        Session("FilterPageList") = ""
    End Sub

    Private Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound

        ' Only the header row is handled. Its checkbox gets an onclick that calls selectAllChk
        ' with its client ID, the row checkbox ID "chkProj" and the grid ID.
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkHeader") Is Nothing Then
                    DirectCast(e.Item.FindControl("chkHeader"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" & DirectCast(e.Item.FindControl("chkHeader"), CheckBox).ClientID & "','chkProj','gridProject',2);")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Every flag starts True, and giProject_SkipEmployeeControl starts True too. Only when
    ''' security is on and the user is not SUPERVISOR are the flags narrowed, from a pipe-separated
    ''' rights string in which a 0 at a position turns the matching flag off.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim strControlRights As String
        Dim intControlNumber As Short
        Dim intCounter As Short
        ' The array has 16 elements, indexes 0 to 15, each set to 1.
        Dim strAccessRights(15) As Byte

        For intCounter = 0 To strAccessRights.Length - 1
            strAccessRights(intCounter) = CByte("1")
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

        Try
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                strControlRights = gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True, False)
                ' Empty fields become 1. Replace does not rescan its own output, so "|||" becomes
                ' "|1||" after one pass and "|1|1|" after two, which is why it is applied more
                ' than once.
                strControlRights = strControlRights.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' The first and last characters are removed, so "|1|0|1|" becomes "1|0|1".
                If Microsoft.VisualBasic.Left(strControlRights, 1) = "|" Then strControlRights = Mid(strControlRights, 2, strControlRights.Length - 2)

                ' Step 2 reads the characters at even offsets, which are the single-character
                ' fields: "1|0|1" gives 1, 0, 1.
                For intCounter = 0 To CInt(Len(Trim(strControlRights))) - 1 Step 2
                    Try
                        ' The position is first reset to 1. If the next conversion fails, or the
                        ' index runs past 15, the error is swallowed and the permissive default
                        ' stays.
                        strAccessRights(intControlNumber) = CByte("1")
                    Catch
                    End Try

                    Try
                        strAccessRights(intControlNumber) = CByte(strControlRights.Substring(intCounter, 1))
                    Catch
                    End Try
                    intControlNumber = CInt(intControlNumber + 1)
                Next

                ' Positions 8, 12 and 15 are read by none of these checks.
                If strAccessRights(0) = 0 Then Session("AllowToUse_Proj") = False
                If strAccessRights(1) = 0 Then Session("AllowUpdate_Proj") = False
                If strAccessRights(2) = 0 Then Session("AllowDelete_Proj") = False
                If strAccessRights(3) = 0 Then Session("AllowAddNew_Proj") = False
                If strAccessRights(4) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False

                If strAccessRights(5) = 0 Then Session("AllowGroupToUse_Proj") = False
                If strAccessRights(6) = 0 Then Session("AllowGroupUpdate_Proj") = False
                If strAccessRights(7) = 0 Then Session("AllowGroupDelete_Proj") = False

                If strAccessRights(9) = 0 Then Session("AccessToAccTab_Proj") = False
                If strAccessRights(10) = 0 Then Session("AllowSetBillingInfo_Proj") = False
                If strAccessRights(11) = 0 Then Session("AccessToDetailTab_Proj") = False
                If strAccessRights(13) = 0 Then Session("Show_Proj_History") = False

                ' Below 5 paid users employee control is always skipped; otherwise position 14
                ' decides, and any non-zero digit skips it.
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = strAccessRights(14) <> 0
                End If

            End If
        Catch ex As Exception
            ' Any error turns employee control on, which adds the EmployeeControl join to the
            ' project queries whenever security is on and the user is not SUPERVISOR.
            Session("giProject_SkipEmployeeControl") = False
        End Try
    End Sub
End Class
