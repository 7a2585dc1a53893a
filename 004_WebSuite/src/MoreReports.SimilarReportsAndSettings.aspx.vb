' Fills the Memorized and Favorites report trees on expand, finds reports with similar names, and
' saves and restores each user's display settings. Every query goes through fp_GetDataTable on the
' session connection with positional parameters. The tree handlers pack keys into each child
' node's Value and ToolTip, and fp_BuildSimilarReports splits the ToolTip back apart. The
' similar-report results are bound to DataList1, whose item binding adds hover descriptions.
' fp_SaveDisplaySettings writes one comma-separated string and fp_GetLastUserInfo reads it back by
' position, so both must keep the same field order.
Imports System.Data
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs a query on the connection held in Session "cnGlobal" and returns the filled table.
    ''' OleDb parameters are positional, so pa_Values must be in the same order as the "?"
    ''' placeholders. A Nothing value is sent as an empty string.
    ''' </summary>
    Private Function fp_GetDataTable(ByVal ps_SQL As String, ByVal pa_Values As List(Of String)) As DataTable
        Dim fdt_result As New DataTable
        Using cmd As New OleDbCommand(ps_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
            For Each fs_value As String In pa_Values
                cmd.Parameters.AddWithValue("?", If(fs_value, ""))
            Next
            Using da As New OleDbDataAdapter(cmd)
                da.Fill(fdt_result)
            End Using
        End Using
        Return fdt_result
    End Function

    Protected Sub tvMemorized_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvMemorized.TreeNodePopulate
        Dim fs_SQLTopFolders As String = ""
        Dim fdt_dataTable As New DataTable
        Dim la_Params As New List(Of String)
        ' With security on, any user except SUPERVISOR (compared in upper case) gets an extra LEFT
        ' JOIN. Keeping only rows where CTRL.ReportID IS NULL hides every report listed in
        ' ReportControl for that employee.
        If Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
            fs_SQLTopFolders = "SELECT QueryName,ReportName,ReportFileName,QueryID,ReportList.ReportID,ReportGroup FROM " _
            & "(ReportList INNER JOIN Query ON ReportList.ReportID=Query.ReportID) " _
            & "LEFT JOIN "
            fs_SQLTopFolders += "(SELECT ReportID FROM ReportControl WHERE EmployeeID=?) CTRL  ON ReportList.ReportID= CTRL.ReportID "
            la_Params.Add(CStr(Session.Item("gs_UserID")))
            fs_SQLTopFolders += "WHERE CTRL.ReportID IS NULL AND MemorizedGroup=? AND RIGHT(ReportFileName,4)='.rpt' "
            ' The user ID is added before the group name because the subquery's placeholder comes
            ' first in the SQL.
            la_Params.Add(e.Node.Text)
        Else
            fs_SQLTopFolders = "SELECT QueryName,ReportName,ReportFileName,QueryID,ReportList.ReportID,ReportGroup FROM ReportList INNER JOIN Query ON ReportList.ReportID=Query.ReportID WHERE MemorizedGroup=? AND RIGHT(ReportFileName,4)='.rpt' "
            la_Params.Add(e.Node.Text)
        End If
        fdt_dataTable = fp_GetDataTable(fs_SQLTopFolders, la_Params)
        Dim li_index As Integer
        For li_index = 0 To fdt_dataTable.Rows.Count - 1
            Dim rnode As New TreeNode
            ' The packed keys use a backslash as separator. fp_BuildSimilarReports case 2 splits
            ' the ToolTip on it, taking the group from index 0 and the name from index 1.
            rnode.Value = fdt_dataTable.Rows(li_index).Item(3).ToString() & "\" & fdt_dataTable.Rows(li_index).Item(2).ToString() 'QueryID\ReportFileName
            rnode.Text = fdt_dataTable.Rows(li_index).Item(0).ToString()  'QueryName
            rnode.ToolTip = fdt_dataTable.Rows(li_index).Item(5).ToString() & "\" & fdt_dataTable.Rows(li_index).Item(1).ToString()  'ReportGroup\ReportName
            ' Report nodes are leaves, so they are never populated on demand.
            rnode.PopulateOnDemand = False
            e.Node.ChildNodes.Add(rnode)
        Next
        fdt_dataTable = Nothing
    End Sub
    Protected Sub tvFavorites_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tvFavorites.TreeNodePopulate
        Dim fs_SQLTopFolders As String = ""
        Dim fdt_dataTable As New DataTable
        Dim la_Params As New List(Of String)
        ' Same visibility rule as the Memorized tree. Here the group is matched against the
        ' expanded node's Value, not its Text.
        If Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
            fs_SQLTopFolders = "SELECT ReportName,ReportFileName,ReportList.ReportID FROM " _
            & "(ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID) " _
            & "LEFT JOIN "
            fs_SQLTopFolders += "(SELECT ReportID FROM ReportControl WHERE EmployeeID=?) CTRL  ON ReportList.ReportID= CTRL.ReportID "
            la_Params.Add(CStr(Session.Item("gs_UserID")))
            fs_SQLTopFolders += "WHERE  MyReports.EmployeeID=? AND CTRL.ReportID IS NULL AND (ReportGroup=? AND RIGHT(ReportFileName,4)='.rpt');"
            la_Params.Add(CStr(Session.Item("gs_UserID")))
            ' Parameter order is CTRL employee, MyReports employee, then group, which matches the
            ' placeholder order in the SQL.
            la_Params.Add(e.Node.Value)

        Else
            fs_SQLTopFolders = "SELECT ReportName,ReportFileName,ReportList.ReportID FROM ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID WHERE EmployeeID=? AND ReportGroup=? AND RIGHT(ReportFileName,4)='.rpt' "
            la_Params.Add(CStr(Session.Item("gs_UserID")))
            la_Params.Add(e.Node.Value)
        End If
        fdt_dataTable = fp_GetDataTable(fs_SQLTopFolders, la_Params)
        Dim li_index As Integer
        For li_index = 0 To fdt_dataTable.Rows.Count - 1
            Dim rnode As New TreeNode
            rnode.Value = fdt_dataTable.Rows(li_index).Item(2).ToString() & "\" & fdt_dataTable.Rows(li_index).Item(1).ToString() 'ReportID\ReportFileName
            rnode.Text = fdt_dataTable.Rows(li_index).Item(0).ToString() 'ReportName
            rnode.PopulateOnDemand = False
            e.Node.ChildNodes.Add(rnode)
        Next
    End Sub

    ''' <summary>
    ''' Lists up to 20 other .rpt reports that share words with the chosen report's name or sit in
    ''' its group, ranked by a word score. pReportName overrides the tree selection; in that case
    ''' the folder stays empty. For panel 4 both the name and the folder stay empty.
    ''' </summary>
    Private Sub fp_BuildSimilarReports(Optional ByVal pReportName As String = "")
        Try

            Dim fs_ComparisonFields As String

            Dim fs_Select As String = "", fs_But As String
            Dim fs_ReportName As String = ""
            Dim fs_ReportFolder As String = ""

            Dim fi_maxrows As Integer = 20
            If pReportName <> "" Then
                fs_ReportName = pReportName
            Else
                Select Case txtpnl.Value
                    Case 1 'records list
                        ' Any missing selection or parent node throws here, and the Catch below
                        ' handles it.
                        fs_ReportName = tv.SelectedNode.Text
                        fs_ReportFolder = tv.SelectedNode.Parent.Text
                    Case 2 'Memorized
                        fs_ReportName = tvMemorized.SelectedNode.ToolTip.Split("\")(1)
                        fs_ReportFolder = tvMemorized.SelectedNode.ToolTip.Split("\")(0)
                    Case 3 'Favorites
                        fs_ReportName = tvFavorites.SelectedNode.Text
                        fs_ReportFolder = tvFavorites.SelectedNode.Parent.Text
                    Case 4 'User Defined
                End Select
            End If
            'extract each word of the selected report name
            Dim fs_wordsList() As String = fs_ReportName.ToUpper.Split(" ")
            Dim li_index As Integer
            Dim fs_diff As String
            Dim fsDiffAcumulator As String
            Dim la_AccumulatorParams As New List(Of String)
            Dim la_ComparisonParams As New List(Of String)
            ' For each word at index i, a report whose name contains the word scores 225 - (i +
            ' |position in that name - position in the selected name|); otherwise it scores 0.
            ' Example: selected "SALES BY REGION", word "BY" (i=1, position 7); candidate "MONTHLY
            ' SALES BY REGION" has it at 15, so the score is 225 - (1+8) = 216.
            For li_index = 0 To fs_wordsList.Length - 1
                fs_diff = ""
                Dim fs_word As String = fs_wordsList(li_index)
                If Session.Item("gs_DataProvider").ToString().ToUpper = "JET" Then
                    fs_diff = "ABS(INSTR( UCASE (ReportName),?) -INSTR( UCASE (?),?))"
                    fsDiffAcumulator += "IIF ( INSTR ( UCASE (ReportName),?) > 0,225 - (" & CStr(li_index) & "+(" & fs_diff & " )),0 )"
                    ' The four parameters follow the placeholder order inside the IIF: the test
                    ' word, the word in ReportName, the selected name, and the word in the
                    ' selected name.
                    la_AccumulatorParams.Add(fs_word)
                    la_AccumulatorParams.Add(fs_word)
                    la_AccumulatorParams.Add(fs_ReportName)
                    la_AccumulatorParams.Add(fs_word)
                Else
                    fs_diff = "ABS(CHARINDEX(?, UPPER (ReportName)) -CHARINDEX(?, UPPER (?)))"
                    fsDiffAcumulator += "CASE "
                    fsDiffAcumulator += "WHEN CHARINDEX(?,UPPER (ReportName)) > 0 "
                    fsDiffAcumulator += "THEN 225 - (" & CStr(li_index) & "+(" & fs_diff & " )) "
                    fsDiffAcumulator += "ELSE 0 "
                    fsDiffAcumulator += "END"
                    ' The CASE form places its placeholders in a different order than Jet, so its
                    ' parameters are: test word, word in ReportName, word in the selected name,
                    ' then the selected name.
                    la_AccumulatorParams.Add(fs_word)
                    la_AccumulatorParams.Add(fs_word)
                    la_AccumulatorParams.Add(fs_word)
                    la_AccumulatorParams.Add(fs_ReportName)
                    fs_ComparisonFields += "CHARINDEX(?,UPPER (ReportName)) > 0 "
                    la_ComparisonParams.Add(fs_word)
                End If


                ' Per-word scores are joined with " , " so they can stand as separate select
                ' columns. Replacing " , " with " + " turns the same text into the summed
                ' TotalIndex.
                If li_index <> fs_wordsList.Length - 1 Then
                    fsDiffAcumulator += " , "
                    fs_ComparisonFields += " OR "
                Else
                    fs_But += "," & fsDiffAcumulator.Replace(" , ", " + ") & " AS [TotalIndex] "
                End If
            Next
            If Session.Item("gs_DataProvider").ToString().ToUpper = "JET" Then
                ' Names longer than 51 characters are cut to 50 plus " ...". FullReportName keeps
                ' the untruncated text.
                fs_Select = "SELECT TOP " & fi_maxrows & " iif(LEN([ReportName])>51,MID([ReportName],1,50) + ' ...',ReportName) AS [ReportName], ReportName AS FullReportName,ReportFileName, "
            Else
                fs_Select = "SELECT TOP " & fi_maxrows & " CASE WHEN LEN([ReportName])>51 THEN SUBSTRING([ReportName],1,50) + ' ...' ELSE ReportName END AS [ReportName], ReportName AS FullReportName,ReportFileName,"
            End If

            Dim la_Params As New List(Of String)
            fs_Select = fs_Select & fsDiffAcumulator & fs_But
            ' The accumulator text appears twice in the select list, as the separate per-word
            ' columns and again inside TotalIndex, so its parameters are added twice.
            la_Params.AddRange(la_AccumulatorParams)
            la_Params.AddRange(la_AccumulatorParams)

            fs_Select &= "FROM ReportList WHERE ("

            ' Jet filters on a nonzero total score. Other providers test the OR'ed CHARINDEX
            ' conditions, which need one parameter per word.
            If Session.Item("gs_DataProvider").ToString().ToUpper = "JET" Then
                fs_Select &= fsDiffAcumulator.Replace(" , ", " + ")
                la_Params.AddRange(la_AccumulatorParams)
            Else
                fs_Select &= fs_ComparisonFields
                la_Params.AddRange(la_ComparisonParams)
            End If

            ' A report in the same group qualifies even with no shared word. The report itself is
            ' excluded by name.
            fs_Select &= "OR ReportGroup =?) AND RIGHT(ReportFileName,4)='.rpt' AND ReportName <> ? "
            la_Params.Add(fs_ReportFolder)
            la_Params.Add(fs_ReportName)
            fs_Select &= "ORDER BY " & fsDiffAcumulator.Replace(" , ", " + ") & " DESC,ReportGroup,ReportName"
            ' The ORDER BY repeats the score expression, so its parameters are appended a final
            ' time.
            la_Params.AddRange(la_AccumulatorParams)

            Dim dt_similarReports As New DataTable
            dt_similarReports = fp_GetDataTable(fs_Select, la_Params)
            DataList1.DataSource = Nothing
            DataList1.DataSource = dt_similarReports
            DataList1.DataBind()

        Catch ex As Exception
            ' On any failure the list is emptied and the browser shows an alert instead of an
            ' error page.
            DataList1.DataSource = Nothing
            DataList1.DataBind()
            Me.Page.ClientScript.RegisterStartupScript(GetType(MoreReports), "SimilarReportsError", "alert('Similar reports could not be loaded.');", True)
        End Try

    End Sub

    Protected Sub lnkSimilar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Passes the clicked link's CommandArgument and ToolTip, tagged with the source
        ' "lnkSimilar".
        fp_selectReport(CType(sender, System.Web.UI.WebControls.LinkButton).CommandArgument, _
                        CType(sender, System.Web.UI.WebControls.LinkButton).ToolTip, _
                        "lnkSimilar")

    End Sub


    Protected Sub lnkMemorizeCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMemorizeCancel.Click

        ' Both arguments are Nothing, so the link gives the same result as the image button.
        Call cmdMemorizeCancel_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ' The empty argument is passed to fp_UpdateMemorizedReport on every save.
        Call fp_UpdateMemorizedReport("")
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Field order here is fixed: dateFilters, otherFilters, morefilters, groupfilters,
    ''' customquery, SimilarReports, legacy view. fp_GetLastUserInfo reads them back by index, and
    ''' it splits on commas, so no value may contain a comma. Any failure is swallowed, so a save
    ''' error is silent.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim fs_buffer As String
        Dim fs_User As String
        Try
            fs_User = Session.Item("gs_UserID").ToUpper
            fs_buffer = dateFilters.Value
            fs_buffer &= "," & otherFilters.Value
            fs_buffer &= "," & morefilters.Value
            fs_buffer &= "," & groupfilters.Value
            fs_buffer &= "," & customquery.Value
            fs_buffer &= "," & SimilarReports.Value
            ' A Boolean concatenates as "True" or "False", which CBool reads back.
            fs_buffer &= "," & chkLegacyView.Checked
            gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "MoreReports_DisplaySettings", fs_buffer, True, fs_User)
        Catch ex As Exception

        End Try

    End Sub
    Private Sub fp_GetLastUserInfo()
        ' Any failing statement is skipped and the next one runs. With only six fields, reading
        ' index 6 fails, the checkbox stays as it is, and postback is still set.
        On Error Resume Next
        Dim fs_User As String
        Dim fa_Vals() As String
        Dim fa_ShowValues As String

        fs_User = UCase(Session.Item("gs_UserID"))
        ' When no setting is stored, the default "0" splits into a single element with UBound 0,
        ' so the Else branch applies defaults.
        fa_ShowValues = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "MoreReports_DisplaySettings", "0", True, fs_User)
        fa_Vals = Split(fa_ShowValues, ",")

        ' UBound above 4 means at least six fields are present.
        If UBound(fa_Vals) > 4 Then
            dateFilters.Value = fa_Vals(0)
            otherFilters.Value = fa_Vals(1)
            morefilters.Value = fa_Vals(2)
            groupfilters.Value = fa_Vals(3)
            customquery.Value = fa_Vals(4)
            SimilarReports.Value = fa_Vals(5)
            chkLegacyView.Checked = CBool(fa_Vals(6))
            postback.Value = 1
        Else
            dateFilters.Value = 1
            otherFilters.Value = 1
            postback.Value = 1
        End If
    End Sub


    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Call fp_Close()
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Call fp_Close()
    End Sub
    Private Sub fp_Close()

        ' Filter sessions are disposed first. The settings are then saved, and LogoutNavigator
        ' runs in the browser after the page returns.
        fp_DisposeFilterSessions()
        fp_SaveDisplaySettings()
        ' The script string carries its own script tags because this overload does not add them.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub DataList1_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataListItemEventArgs) Handles DataList1.ItemDataBound
        ' Only data rows contain the "link" control; header, footer and separator items are
        ' skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("link"), LinkButton).Attributes.Add("onmouseover", "javascript:getDescription('" & Server.UrlEncode(CType(e.Item.FindControl("link"), LinkButton).CommandArgument) & "');")
            ' On mouse-out the description goes back to the text after the last backslash of
            ' lblReportName, or the whole text if it has none. For example, "Group\Name.rpt" gives
            ' "Name.rpt".
            CType(e.Item.FindControl("link"), LinkButton).Attributes.Add("onmouseout", "javascript:getDescription('" & Server.UrlEncode(lblReportName.Text.Substring(lblReportName.Text.LastIndexOf("\") + 1, lblReportName.Text.Length - (lblReportName.Text.LastIndexOf("\") + 1))) & "');")

        End If
    End Sub
End Class
