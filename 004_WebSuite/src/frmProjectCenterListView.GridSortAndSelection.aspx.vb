' Handles the project list page's grid events: sorting the main project grid, choosing the
' comparison table, expanding nested child grids, flagging child rows, changing page size, and
' closing. Several handlers first pass the comparison choice saved in Session("comp_table") to
' fp_ComparisonDataTable before rebuilding a grid. State between postbacks lives in Session keys
' such as pfs_LastSortField, projectcenterlist_LastSortOrder, projcenter_OrderBy and pfs_sSQL.
' Sorting builds the SQL, stores it in session, fetches a page through gf_GetDataTable, binds it,
' saves the sort with gf_WriteSettings, and derives fs_GridWhereClause from the stored SQL.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Repeat clicks on a column toggle its direction. Clicking ProjectName three times gives
    ''' "ProjectName ASC", then "ProjectName DESC", then "ProjectName ASC". Clicking a different
    ''' column restarts at ASC.
    ''' </summary>
    Private Sub gridProject_SortCommand(ByVal source As Object,
                                        ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        ' Reuses the comparison choice saved by rbl_rbllHeaderText, so the re-sorted grid works
        ' from the same selection.
        fp_ComparisonDataTable(Session("comp_table"))
        Dim ls_SortOrder As String
        ' On the first sort no previous field is stored, so the comparison fails and the Else
        ' branch starts at ASC.
        If Session("pfs_LastSortField") = e.SortExpression.ToString() Then
            ' Any stored order other than "ASC", including a missing one, switches the column back
            ' to ASC.
            If Session("projectcenterlist_LastSortOrder") = "ASC" Then
                Session("projectcenterlist_LastSortOrder") = "DESC"
                ls_SortOrder = e.SortExpression.ToString() & " DESC"
            Else
                Session("projectcenterlist_LastSortOrder") = "ASC"
                ls_SortOrder = e.SortExpression.ToString() & " ASC"
            End If
        Else
            ls_SortOrder = e.SortExpression.ToString() & " ASC"
            Session("projectcenterlist_LastSortOrder") = "ASC"
        End If
        Session("ProjectSortField") = e.SortExpression.ToString()
        ' The find box prompt follows the sort column. Columns not listed get the generic prompt.
        Select Case CStr(Session("ProjectSortField"))
            Case "ProjectID"
                txtFind.Text = "Search Project ID"
            Case "ProjectName"
                txtFind.Text = "Search Project Name"
            Case "ClientID"
                txtFind.Text = "Search Client ID"
            Case "PercentComplete"
                txtFind.Text = "Search PercentComplete"
            Case Else
                txtFind.Text = "Search ID"
        End Select

        ' Stored in session so later rebuilds of the grid can reuse the same ORDER BY.
        Session("projcenter_OrderBy") = " ORDER BY " & ls_SortOrder

        Dim ls_SQL As String
        ' The WHERE clause is always present, so the user filter below can simply append "AND".
        ' Rows whose ProjectIsPhase is -1 are excluded.
        ls_SQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID," &
                            "Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase," &
                            "Project.ProjectConType,Project.PercentComplete,0.00 AS FLAG,UseBudgetComparison FROM Project " &
                           " WHERE ProjectIsPhase <> -1 "

        ' Every user except SUPERVISOR sees only projects where they are the employee. Single
        ' quotes in the ID are doubled to keep the SQL literal intact, so ab'c becomes 'ab''c'.
        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ls_SQL += "AND project.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'"
        End If

        ' Results in text such as "... WHERE ProjectIsPhase <> -1 AND project.EmployeeID ='X'
        ' ORDER BY ProjectID ASC ;".
        ls_SQL += " " & Session("projcenter_OrderBy") & " ;"

        Session("pfs_sSQL") = ls_SQL
        ' Fetches only the current page, using the row count chosen in ddRows and the
        ' MaximumRecords session limit.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection),
                                 Session("pfs_sSQL"),
                                 gridProject.CurrentPageIndex,
                                 ddRows.SelectedValue,
                                 Session("MaximumRecords"),
                                 False)

        BindGrid(gridProject, dt)
        Session("pfs_LastSortField") = e.SortExpression.ToString()
        ' Clears the selection because the highlighted row index no longer points to the same
        ' project after re-sorting.
        gridProject.SelectedIndex = -1
        ' Saves the full sort text under PROJ_GRID_SORTFLD for the upper-cased user.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_GRID_SORTFLD", ls_SortOrder, True, Session("gs_UserID").ToUpper)
        Session("pfs_LastSortField") = e.SortExpression.ToString()
        ' Keeps the text from the last "WHERE" onward and then cuts it at the last "ORDER BY". The
        ' example query above reduces to "WHERE ProjectIsPhase <> -1 AND project.EmployeeID ='X'
        ' ".
        fs_GridWhereClause = (Session("pfs_sSQL").Substring(Session("pfs_sSQL").LastIndexOf("WHERE")))
        If fs_GridWhereClause.Contains("ORDER BY") = True Then
            fs_GridWhereClause = fs_GridWhereClause.Remove(fs_GridWhereClause.LastIndexOf("ORDER BY"))
        End If
    End Sub
    ''' <summary>
    ''' Applies the newly picked comparison value and saves it in session, so sorting, paging and
    ''' expansion postbacks reuse it. Then it repopulates the current page.
    ''' </summary>
    Protected Sub rbl_rbllHeaderText(ByVal sender As Object, ByVal e As System.EventArgs)
        fp_ComparisonDataTable(CType(sender, RadioButtonList).SelectedItem.Value)
        Session("comp_table") = CType(sender, RadioButtonList).SelectedItem.Value
        CType(sender, RadioButtonList).SelectedItem.Selected = True
        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' For the UPDATE command, the project ID in cell 2 is stored in session before fp_updateCP
    ''' runs with the typed percentage.
    ''' </summary>
    Protected Sub HprojGridChild_ItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If e.CommandName = "UPDATE" Then
            Session("ProjectCenter_projID") = e.Item.Cells(2).Text
            ' Appending "" turns Nothing into an empty string, so a blank box skips the update
            ' entirely.
            If CStr(CType(e.Item.FindControl("txtPercentComplete"), TextBox).Text & "") <> "" Then
                Dim i As Boolean = fp_updateCP(CType(e.Item.FindControl("txtPercentComplete"), TextBox).Text)
                ' The "Data Updated successfully" script is registered when fp_updateCP returns
                ' False.
                If i = False Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Confirmation Message",
                             "<script language=Javascript> " & "gf_DisplayUpdateAddMessage('Data Updated successfully','MID'); " & "</script>")
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks up the row ID from cell 1 in fdt_ProjectFlags. The red flag stays visible only when a
    ''' match exists and its Profit is non-null and negative. For example, Profit -12.5 shows the
    ''' flag, while 0, null, or no match hides it.
    ''' </summary>
    Protected Sub HprojGridChild_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Header Then

        End If

        If e.Item.ItemType = ListItemType.Item Or _
       e.Item.ItemType = ListItemType.EditItem Or _
       e.Item.ItemType = ListItemType.AlternatingItem Then

            ' Quotes in the ID are doubled so the DataTable.Select filter expression stays valid.
            Dim tr As DataRow() = fdt_ProjectFlags.Select("ID='" & e.Item.Cells(1).Text.Replace("'", "''") & "'")
            If tr.Length > 0 Then
                If IsDBNull(tr(0).Item("Profit")) = False Then
                    If tr(0).Item("Profit") >= 0 Then
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False

                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/imagescss/red_flag_16.png"
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else

                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies the same Profit flag rule as HprojGridChild_ItemDataBound to rows of the
    ''' second-level grid.
    ''' </summary>
    Protected Sub HprojGridChild2_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim tr As DataRow() = fdt_ProjectFlags.Select("ID='" & e.Item.Cells(1).Text.Replace("'", "''") & "'")
            If tr.Length > 0 Then
                If IsDBNull(tr(0).Item("Profit")) = False Then
                    If tr(0).Item("Profit") >= 0 Then
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False

                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/imagescss/red_flag_16.png"
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else

                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the same Profit flag rule to rows of the third-level grid.
    ''' </summary>
    Protected Sub HprojGridChild3_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or _
               e.Item.ItemType = ListItemType.EditItem Or _
               e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim tr As DataRow() = fdt_ProjectFlags.Select("ID='" & e.Item.Cells(1).Text.Replace("'", "''") & "'")
            If tr.Length > 0 Then
                If IsDBNull(tr(0).Item("Profit")) = False Then
                    If tr(0).Item("Profit") >= 0 Then
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False

                    Else
                        CType(e.Item.FindControl("imgflagButton"), ImageButton).ImageUrl = "~/imagescss/red_flag_16.png"
                    End If
                Else
                    CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
                End If
            Else

                CType(e.Item.FindControl("imgflagButton"), ImageButton).Visible = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' The ImageP button's URL serves as the open/closed state. tplus means collapsed and tminus
    ''' means expanded. Any other URL leaves the row unchanged.
    ''' </summary>
    Public Sub HprojGridChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        fp_ComparisonDataTable(Session("comp_table"))
        If CType(sender, DataGrid).ID = "projGridChild1" Then
            If CType(sender, DataGrid) IsNot Nothing Then
                ' A first-level click swaps the icon and shows or hides the already bound
                ' projGridChild2 inside the selected row.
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
            If CType(sender, DataGrid) IsNot Nothing Then
                If CType(sender, DataGrid) IsNot Nothing Then
                    If CType(CType(sender, DataGrid).Items(CType(sender, DataGrid).SelectedIndex).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                        ' Only expanding a second-level row loads projGridChild3, passing it the
                        ' ID from cell 2. Collapsing just hides the grid without rebinding it.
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
    ''' Selecting a project enables printing and sets both "new" controls from the AllowAddNew_Proj
    ''' permission. It then hands the ID in cell 2 to fp_ProcessControlData.
    ''' </summary>
    Private Sub gridProject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridProject.SelectedIndexChanged
        cmdPrint.Enabled = True
        cmdNew.Enabled = Session("AllowAddNew_Proj")
        lnkNew.Enabled = Session("AllowAddNew_Proj")
        Dim ProjID As String
        ProjID = gridProject.SelectedItem.Cells(2).Text
        fp_ProcessControlData(True, True, ProjID)
    End Sub

    ' ''' <summary>
    ' ''' This would be called for Assigning new Projects.
    ' ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ' Leaves this page for the project edit form.
        Response.Redirect("../Project/ProjectEdit.aspx")
    End Sub
    ''' <summary>
    ''' Clears the current project keys from session before leaving. lnkClose_Click does the same.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = ""
        Session.Remove("TempTableProjectID")
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = ""
        Session.Remove("TempTableProjectID")
        fp_NavigateToHome()
    End Sub
    ''' <summary>
    ''' Navigation happens on the client: the page registers a script that calls LogoutNavigator
    ''' instead of redirecting on the server.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        ' Errors in the statements below are ignored, so closing continues even if a step fails.
        On Error Resume Next
        dt = Nothing

        ' Turned off so the page does not try to restore the list's scroll position when it
        ' navigates away.
        Me.MaintainScrollPositionOnPostBack = False
        'Redirect to homepage
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message",
                         "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub

    ''' <summary>
    ''' Resets to the first page because the old page index may exceed the page count under the new
    ''' row size.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        fp_ComparisonDataTable(Session("comp_table"))
        gridProject.CurrentPageIndex = 0

        ' Saves the dropdown's index, not its value, under NUMBER_OF_ROWS_PROJECT.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_PROJECT",
                       CStr(ddRows.SelectedIndex), True, UCase(Session("gs_UserID")))
        fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        fp_ProcessControlData(True, False, "")
        ' Clears the project mode and selection because the rows on screen have changed.
        Session("ProjectMode") = ""
        gridProject.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Stops the page with a message unless at least one employee and one client have a null or
    ''' Active status. Response.End ends the request right after the message is written.
    ''' </summary>
    Private Sub ff_Emp_Cli_Exists()

        Dim lo_ExistCMD As New Data.OleDb.OleDbCommand("SELECT COUNT(EmployeeID) FROM Employee " &
                                    "WHERE Status Is NULL OR Status='Active';", Session("cnGlobal"))

        ' Or evaluates both operands, so the count query runs twice for this check.
        If IsDBNull(lo_ExistCMD.ExecuteScalar()) = True _
        Or lo_ExistCMD.ExecuteScalar() < 1 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Employees " &
                           "in your " + Session("gs_MyProductName") + " data file.</B></FONT><br><P><P>If Employee(s) exist then make sure at least one Employee " &
                           "is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>" &
                           "Try Again</A></CENTER>")
            lo_ExistCMD.Dispose()
            Response.End()
        End If
        ' Reuses the same command and connection for the client count.
        lo_ExistCMD.CommandText = "SELECT COUNT(ClientID) FROM Client " &
                                "WHERE Status IS Null OR Status='Active';"

        If IsDBNull(lo_ExistCMD.ExecuteScalar()) = True _
        Or lo_ExistCMD.ExecuteScalar() < 1 Then

            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Clients " &
                           "in your " + Session("gs_MyProductName") + " data file.</B></FONT><br><P><P>If Client(s) exist then make sure at least one Client " &
                           "is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>" &
                           "Try Again</A></CENTER>")

            lo_ExistCMD.Dispose()
            Response.End()
        End If

        lo_ExistCMD.Dispose()
    End Sub
    ''' <summary>
    ''' Goes to the same edit form as cmdNew_Click.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        Response.Redirect("../Project/ProjectEdit.aspx")
    End Sub

End Class
