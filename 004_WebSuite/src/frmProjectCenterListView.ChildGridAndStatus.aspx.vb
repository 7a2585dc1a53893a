' Code-behind for a project list page. It saves the active-only filter, fills nested sub-project
' grids that expand and collapse as a tree, lists descendant project IDs, checks for unbilled time
' and expense rows, validates typed custom fields, saves percent complete, and opens the column
' chooser. The main path starts at gridProject_ItemCommand, which flips a row's plus/minus image
' and its child grid's CSS display, then calls fp_fillChildGrid. That method queries one level of
' phases and calls itself for deeper levels. Most state is shared through Session: the connection
' in cnGlobal, the user in gs_UserID, the sort in projcenter_OrderBy, and the saved query in
' pfs_Select.
Imports WebSuite.webconst
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System
Imports System.Web.UI
Imports System.Web
Imports vb = Microsoft.VisualBasic
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.Collections
Imports System.Globalization
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page

#Region " Help "

    ''' <summary>
    ''' The grid is refilled before the choice is saved. The checkbox state is stored as "1" or "0"
    ''' under SHOW_ACTIVE_PROJECT for the upper-cased user ID.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowActive.CheckedChanged
        Session("bindchart") = Nothing
        Call fp_PopulateProjectGrid(0)
        If chkShowActive.Checked = True Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub

#End Region

#Region " Help "

    ''' <summary>
    ''' Returns True only if the project has no TimeEntry row with TEBillStatus 'L' or NULL and no
    ''' ExpenseLog row with ELBilled 'L' or NULL. Any exception is swallowed, so a failed query
    ''' leaves the function at its default of False.
    ''' </summary>
    Private Function cmdChageStatus(sProjectID As String) As Boolean
        Dim sSQL As String
        Dim cmdValidate As OleDbCommand
        Try
            sSQL = "SELECT TimeEntry.ProjectID"
            sSQL = sSQL & " FROM TimeEntry"
            sSQL = sSQL & " WHERE TimeEntry.ProjectID = ? AND (TimeEntry.TEBillStatus='L' OR TimeEntry.TEBillStatus is NULL);"

            cmdValidate = New OleDbCommand
            ' The same command object runs both queries. Changing only CommandText keeps the one
            ' ProjectID parameter bound to the "?" in the second statement.
            cmdValidate = New OleDbCommand(sSQL, Session("cnGlobal"))
            ' Appending "" turns a Nothing argument into an empty string. OleDb binds parameters
            ' by position, so the name "@ProjectID" does not matter.
            cmdValidate.Parameters.AddWithValue("@ProjectID", sProjectID & "")
            ' With no matching row, ExecuteScalar gives Nothing, and VB treats Nothing as equal to
            ' "". So only a found ProjectID makes this test true and returns False.
            If cmdValidate.ExecuteScalar <> "" Then
                cmdChageStatus = False
                Exit Function
            Else
                sSQL = "SELECT ExpenseLog.ProjectID"
                sSQL = sSQL & " FROM ExpenseLog"
                sSQL = sSQL & " WHERE ExpenseLog.ProjectID = ? AND (ExpenseLog.ELBilled='L' OR ExpenseLog.ELBilled is NULL);"

                cmdValidate.CommandText = sSQL
                If cmdValidate.ExecuteScalar <> "" Then
                    cmdChageStatus = False
                    Exit Function
                End If
            End If

            cmdChageStatus = True

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Walks the Project parent/child links breadth first and returns every descendant ID as a
    ''' quoted, comma-separated list, without the starting ID. arrChildNodes works as a queue, and
    ''' rowCount is the 1-based position of the next node to expand. Example: A has children B and
    ''' C, and B has child D. The queue grows [A] → [A,B,C] → [A,B,C,D], and the loop stops when
    ''' rowCount reaches 5, returning 'B','C','D'. A project with no children returns "". After an
    ''' exception the function returns Nothing.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim sSQL As String = String.Empty
        Dim dtrChildNodesRS As OleDbDataReader = Nothing
        Dim cmdSelect As New OleDbCommand
        Dim strList As String = pSelectedAccID.Trim()
        Dim sb As New StringBuilder()
        Dim rowCount As Integer = 1
        Dim arrChildNodes As New ArrayList()
        arrChildNodes.Add(strList)
        Try
            While arrChildNodes.Count >= rowCount
                sSQL = "SELECT ProjectID from Project WHERE ParentProjectID = ?;"
                cmdSelect.CommandText = sSQL

                ' A fresh command is made on each pass, so its Parameters collection holds only
                ' the current parent's ID and never collects extra values.
                cmdSelect = New OleDbCommand(sSQL, Session("cnGlobal"))
                cmdSelect.Parameters.AddWithValue("@ParentProjectID", arrChildNodes((rowCount - 1)))
                dtrChildNodesRS = cmdSelect.ExecuteReader

                While dtrChildNodesRS.Read()
                    arrChildNodes.Add(dtrChildNodesRS("ProjectID"))
                    sb.Append("'" & dtrChildNodesRS("ProjectID") & "',")
                End While
                rowCount += 1
                ' The reader is closed before the next pass opens another one on the same
                ' connection.
                dtrChildNodesRS.Close()
            End While

            If sb.Length <> 0 Then
                ' Removes the trailing comma left by the last Append.
                sb = sb.Remove(sb.Length - 1, 1)
            End If

            Return sb.ToString()

        Catch ex As Exception
        Finally
            ' Closes the reader if an exception skipped the Close inside the loop.
            If Not (dtrChildNodesRS Is Nothing) Then
                If Not dtrChildNodesRS.IsClosed Then
                    dtrChildNodesRS.Close()
                End If
            End If

            cmdSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' txtOther and othertype are parallel arrays, so othertype needs an entry for every textbox
    ''' index. Empty boxes and unknown type names pass unchecked. Checking stops at the first bad
    ''' value: that box is cleared, an alert is registered and False is returned. All alerts use the
    ''' same type and key "Alert Message", so only the first registration in a request is emitted.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther As TextBox(), ByVal othertype As String()) As Boolean
        Dim intCtr As Short
        Try
            'Validation for OtherLabels
            For intCtr = 0 To txtOther.Length - 1
                If txtOther(intCtr).Text <> "" Then
                    Select Case othertype(intCtr).ToUpper
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(intCtr).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(intCtr).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(intCtr).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(intCtr).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Valid currency text is rewritten in a standard form. It is
                                ' parsed with NumberStyles.Currency in the current culture, then
                                ' formatted back as currency. Under en-US, "$1,234.5" becomes
                                ' 1234.5, then "$1,234.50".
                                txtOther(intCtr).Text = Convert.ToString(Double.Parse(txtOther(intCtr).Text.Trim, NumberStyles.Currency))
                                txtOther(intCtr).Text = Format(txtOther(intCtr).Text.Trim, "Currency")
                            Catch ex As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(intCtr).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next

            Return True
        Catch Excep As Exception
            Throw Excep
        End Try
    End Function

    ''' <summary>
    ''' Binds grdObj to the phase children (ProjectIsPhase = -1) of project pID. It then recurses
    ''' into each row's projGridChild2 grid for rows that have children of their own. Recursion
    ''' stops at rows with no children or rows whose template lacks that control.
    ''' </summary>
    Private Sub fp_fillChildGrid(pID As String, grdObj As DataGrid)
        Dim sSrtChild As String
        Dim sOrderBy As String
        ' Each recursive call overwrites this entry, so after the outer call returns it holds the
        ' last grid that was entered.
        Session("gridobj") = grdObj
        ' Users with AllowReadUpdateDeleteAll_Proj see every child phase. In the Else branch,
        ' results are also limited to rows whose EmployeeID is the current user.
        If Session("AllowReadUpdateDeleteAll_Proj") = True Then
            sSrtChild = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType,percentcomplete,0.00 AS FLAG,UseBudgetComparison " &
                " FROM Project"

            ' The EmployeeControl join (ControlType 1) limits rows to projects granted to the
            ' user. It applies only when security is on, the skip flag is off and the user is not
            ' SUPERVISOR.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ' Single quotes are doubled so the user ID cannot end the SQL string literal
                ' early.
                sSrtChild += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                sSrtChild += "ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then

                ' With the active filter on, only projects with status Active or Main are kept.
                sSrtChild = sSrtChild & " WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 AND (ProjectStatus = 'Active' or ProjectStatus = 'Main')"
            Else
                sSrtChild = sSrtChild & " WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 "
            End If
        Else
            sSrtChild = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase,Project.ProjectConType,percentcomplete,0.00 AS FLAG,UseBudgetComparison FROM Project "

            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                sSrtChild += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                sSrtChild += "ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then
                sSrtChild += "  WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Replace(Session("gs_UserID"), "'", "''") & "' AND (ProjectStatus = 'Active' or ProjectStatus = 'Main')"
            Else
                sSrtChild += "  WHERE ParentProjectID = '" & Replace(pID, "'", "''") & "' AND ProjectIsPhase = -1 AND EmployeeID= '" & Replace(Session("gs_UserID"), "'", "''") & "'"
            End If
        End If

        ' Saved before ORDER BY is appended, so this session value holds the unsorted base query.
        Session("pfs_Select") = sSrtChild

        ' A stored sort is appended as-is, so it must carry its own leading " ORDER BY". When the
        ' entry is Nothing, it compares equal to "" and the LastUpdated DESC default is used.
        If Session("projcenter_OrderBy") <> "" Then
            sOrderBy = Session("projcenter_OrderBy")
        Else
            sOrderBy = " ORDER BY Project.LastUpdated DESC"
        End If

        sSrtChild = sSrtChild + sOrderBy & ";"

        '****Comparison
        Call fp_ComparisonDataTable(Session("comp_table"))

        ' dt is not a local variable, so each recursive call replaces it. When this returns, it
        ' holds the last level that was queried.
        dt = gf_GetDataTable(Session("cnGlobal"), sSrtChild, 1, 0, fs_MaxRecords, True)
        ' When there are no rows, the grid is not rebound and keeps whatever it displayed before.
        If dt.Rows.Count > 0 Then
            Dim index As Integer = 0
            Dim childCount As Object
            grdObj.DataSource = Nothing

            ' Cell 2 carries the project ID. Its header, and the client header in column 4, are
            ' renamed only when a custom project label is set.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                grdObj.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                grdObj.Columns(4).HeaderText = Session("Client_CustomLabel")
            End If

            grdObj.DataSource = dt
            grdObj.DataBind()
            For index = 0 To grdObj.Items.Count - 1
                If grdObj.Items.Count > 0 Then
                    ' Counts each row's own phase children, using the ID text in cell 2 with
                    ' quotes doubled.
                    childCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Replace(Trim(grdObj.Items(index).Cells(2).Text), "'", "''") & "' AND ProjectIsPhase = -1;", Session("cnGlobal"))
                    If CInt(childCount) > 0 Then
                        ' Only rows that have children get the plus image. Other rows keep the
                        ' image from their template.
                        DirectCast(grdObj.Items(index).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
                        If index < gridProject.Items.Count AndAlso index < (DirectCast(gridProject.Items(index).FindControl("projGridChild1"), DataGrid)).Items.Count Then
                            DirectCast(DirectCast(DirectCast(gridProject.Items(index).FindControl("projGridChild1"), DataGrid).Items(index).FindControl("projGridChild2"), DataGrid), DataGrid).Visible = False
                        End If
                        If DirectCast(grdObj.Items(index).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Or DirectCast(grdObj.Items(index).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                            DirectCast(grdObj.Items(index).FindControl("ImageP"), ImageButton).Enabled = True
                        End If
                        If DirectCast(grdObj.Items(index).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                            If index < gridProject.Items.Count AndAlso index < (DirectCast(gridProject.Items(index).FindControl("projGridChild1"), DataGrid)).Items.Count Then
                                DirectCast(DirectCast(DirectCast(gridProject.Items(index).FindControl("projGridChild1"), DataGrid).Items(index).FindControl("projGridChild2"), DataGrid), DataGrid).Visible = False
                            End If
                        End If
                        If DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid) IsNot Nothing Then
                            ' Recursion fills the next level down, using this row's ID and its
                            ' nested grid.
                            fp_fillChildGrid(grdObj.Items(index).Cells(2).Text.Trim, DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid))
                            If DirectCast(grdObj.Items(index).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                                If grdObj.Items.Count > 0 Then
                                    ' While collapsed, the nested grid is hidden with Visible =
                                    ' False, so it is not rendered at all. This differs from the
                                    ' CSS display toggle used in gridProject_ItemCommand.
                                    DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid).Visible = False
                                End If
                            End If
                        End If
                        If DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid) IsNot Nothing Then
                            If index < DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid).Items.Count Then
                                childCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = '" & Replace(Trim(DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid).Items(index).Cells(2).Text), "'", "''") & "' AND ProjectIsPhase = -1;", Session("cnGlobal"))
                                If CInt(childCount) > 0 Then
                                    If DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid).Items(index).FindControl("projGridChild3") IsNot Nothing Then
                                        If DirectCast((DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid)).Items(index).FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                                            DirectCast(DirectCast(grdObj.Items(index).FindControl("projGridChild2"), DataGrid).Items(index).FindControl("projGridChild3"), DataGrid).Visible = False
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
    ''' The expand/collapse step runs for every command from a row that has an ImageP button. It
    ''' flips plus/minus, sets the child grid's CSS display, and refills that grid from the row's ID
    ''' in cell 2 in either direction.
    ''' </summary>
    Protected Sub gridProject_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridProject.ItemCommand
        If DirectCast(e.Item.FindControl("ImageP"), ImageButton) IsNot Nothing Then
            If DirectCast(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                DirectCast(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif"
                ' Changing the CSS display, rather than Visible, keeps the child grid in the page
                ' markup and only hides it in the browser.
                DirectCast(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "block"
            ElseIf DirectCast(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" Then
                DirectCast(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
                DirectCast(e.Item.FindControl("projGridChild1"), DataGrid).Style("display") = "none"
            End If
            If DirectCast(e.Item.FindControl("projGridChild1"), DataGrid) IsNot Nothing Then
                fp_fillChildGrid(e.Item.Cells(2).Text.Trim, DirectCast(e.Item.FindControl("projGridChild1"), DataGrid))
            End If
        End If
        ' Only commands raised by the top-level grid go on to the update logic. Any other source
        ' stops after the expand/collapse step.
        If DirectCast(source, DataGrid).ID <> "gridProject" Then
            Exit Sub
        End If
        If e.CommandName = "UPDATE" Then
            Session("ProjectCenter_projID") = e.Item.Cells(2).Text
            ' An empty percent-complete box skips the save. The grid is still refilled through
            ' fp_GetManagers_filters.
            If DirectCast(e.Item.FindControl("txtPercentComplete"), TextBox).Text + "" <> "" Then
                Dim result As Boolean = fp_updateCP(DirectCast(e.Item.FindControl("txtPercentComplete"), TextBox).Text)
                ' The message is registered only when fp_updateCP returns False.
                If result = False Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully','MID');  </script>")
                End If
            End If
            ' The grid is filled again after the update, so that it shows the new value.
            Call fp_GetManagers_filters()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Opens the column chooser for the "Project" grid with two pipe-terminated lists of header
    ''' texts. Columns 7 and 8 are hidden by default, and columns 2 through 5 are shown by default.
    ''' The headers are read when the method runs. For headers H2 to H5, the visible list is
    ''' "H2|H3|H4|H5|".
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()

        Dim ToBeInvisibleList As String = ""
        '>>9,8th columns to be disabled by default
        ToBeInvisibleList = gridProject.Columns(7).HeaderText & "|"
        ToBeInvisibleList = ToBeInvisibleList & gridProject.Columns(8).HeaderText & "|"

        Dim ToBeVisible As String = ""

        ToBeVisible = ""
        ToBeVisible = gridProject.Columns(2).HeaderText & "|"
        ToBeVisible = ToBeVisible & gridProject.Columns(3).HeaderText & "|"
        ToBeVisible = ToBeVisible & gridProject.Columns(4).HeaderText & "|"
        ToBeVisible = ToBeVisible & gridProject.Columns(5).HeaderText & "|"

        gp_OpenColumnChooser(gridProject, Session, Page, "Project", ToBeVisible, ToBeInvisibleList, 300)

    End Sub

End Class
