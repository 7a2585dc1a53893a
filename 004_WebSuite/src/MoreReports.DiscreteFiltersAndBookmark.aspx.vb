' Supports a report-selection page with code for discrete (pick-list) filters, memorized report
' groups and favorite bookmarks. Selected filter items are kept in per-filter tables named
' _SelectItemN inside the session DataSet ds_Filters. fp_SetDiscreteFilters loads such a table
' from the database, marks the previously chosen rows with Sel = -1 and stores it back in session.
' fp_MakeDiscreteFilterString later turns the marked rows back into a joined string. Selecting a
' memorized node finds its .rpt file on disk through GetCorrectPath and then reloads the filters,
' saved parameter values and similar reports. fp_BookmarkReport takes a report ID from whichever
' tree panel the hidden txtpnl field names and toggles its row in MyReports.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Collections.Generic
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing.Image

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    'Global Connection String is pulled-in from a session variable

    Protected WithEvents txtpnl As System.Web.UI.WebControls.HiddenField

    ''' <summary>
    ''' Memorize-report controls: fp_FillGroupCombo resets them, and the two CheckedChanged handlers
    ''' switch their visibility and enabled state.
    ''' </summary>
    Protected WithEvents txtMemorizeReportName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMemorizeReportGroupName As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkMemorizeReportGroup As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkNewGroup As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddReportGroupList As System.Web.UI.WebControls.DropDownList
#Region " Common Filter Code"

    ''' <summary>
    ''' Builds the value string for filter pFilterNum from the rows flagged in table "_SelectItem"
    ''' &amp; pFilterNum. If that table is absent or any step throws, no Return is reached and the
    ''' function yields Nothing.
    ''' </summary>
    Function fp_MakeDiscreteFilterString(ByVal pFilterNum As String) As String
        Dim RetStr As String
        Dim Rec As Integer
        Dim ItemSep As String
        Dim lowbound As Integer
        Dim SelItem As String
        Dim tbl As String
        Dim n_UseID As Boolean
        Dim RecArray(4) As String
        Dim newString As String = ""
        Dim tblData As New DataTable
        'Returns filter string for the selected items

        If Not Session("ds_Filters") Is Nothing Then
            ' Works on a deep copy of the session DataSet, so setting RowFilter below never
            ' changes the filter state stored in session.
            ds_Filters = CType(Session("ds_Filters"), DataSet).Copy
        End If


        tbl = "_SelectItem" & pFilterNum
        Try

            If Not ds_Filters.Tables(tbl) Is Nothing Then

                ' The last two columns of each filter table carry flags, and only row 0 is read.
                ' Second-to-last chooses the ID column over the description column; last is
                ' MustUseID. An empty table makes Rows(0) throw, and the Catch swallows it.
                n_UseID = CType(ds_Filters.Tables(tbl).Rows(0)(ds_Filters.Tables(tbl).Columns.Count - 2).ToString, Boolean)
                Dim MustUseID As Boolean = CType(ds_Filters.Tables(tbl).Rows(0)(ds_Filters.Tables(tbl).Columns.Count - 1).ToString, Boolean)

                Dim View As DataView = ds_Filters.Tables(tbl).DefaultView
                ' Rows marked by fp_SetDiscreteFilters hold Sel = -1, so "Sel <> 0" keeps exactly
                ' the selected items.
                View.RowFilter = "Sel <> 0"
                tblData = View.ToTable

                If n_UseID = False Then
                    'Uses the Description Column
                    Rec = 0
                Else
                    'Uses the ID Column
                    Rec = 1
                End If
                If MustUseID = False Then
                    'not adding ' around Description Column
                    ItemSep = "'"
                Else
                    'adding ' around ID Column
                    ItemSep = String.Empty
                End If

                ' The integer index converts to Boolean: 0 is False, so the first row starts the
                ' string and each later row is appended after character code 254. Example:
                ' selected rows A, B, C give A, sep, B, sep, C; no selected rows give "".
                For lowbound = 0 To tblData.Rows.Count - 1
                    If (lowbound) Then

                        newString += Chr(254) & tblData.Rows(lowbound)(Rec)
                    Else
                        newString = CType(tblData.Rows(lowbound)(Rec), String)
                    End If
                Next
                View.RowFilter = Nothing
                Return newString
            End If
        Catch
            'Optional filters might not have values, so ignore
        End Try

    End Function

#End Region


#Region "Fill Criteria Dropdown list"

    ''' <summary>
    ''' Fills the memorized-group dropdown with distinct non-empty MemorizedGroup values, then
    ''' resets the memorize controls to a disabled, empty state. Any exception is swallowed, leaving
    ''' the controls as they were.
    ''' </summary>
    Private Sub fp_FillGroupCombo()
        Dim ls_SQL As String
        Try

            'Combo 1
            ls_SQL = ""
            ls_SQL = "SELECT DISTINCT MemorizedGroup FROM Query WHERE MemorizedGroup IS NOT NULL AND MemorizedGroup <> '' ORDER BY MemorizedGroup;"

            With ddReportGroupList
                .DataValueField = "MemorizedGroup"
                .DataTextField = "MemorizedGroup"
                .DataSource = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)
                .DataBind()
                ' With no existing groups, the new-group checkbox is pre-checked so the text box
                ' replaces the empty dropdown.
                If .Items.Count > 0 Then
                    ddReportGroupList.SelectedIndex = 0
                    chkNewGroup.Checked = False
                Else
                    chkNewGroup.Checked = True
                End If

            End With


            chkMemorizeReportGroup.Checked = False
            ddReportGroupList.Visible = Not chkNewGroup.Checked
            txtMemorizeReportGroupName.Visible = chkNewGroup.Checked

            ' All group inputs stay disabled until chkMemorizeReportGroup is checked; its handler
            ' below enables them.
            ddReportGroupList.Enabled = False
            txtMemorizeReportGroupName.Enabled = False
            chkNewGroup.Enabled = False
            txtMemorizeReportGroupName.Text = ""
            txtMemorizeReportName.Text = ""
        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "Event Handlers"

    ''' <summary>
    ''' Swaps between picking an existing group (dropdown) and typing a new one (text box).
    ''' </summary>
    Protected Sub chkNewGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNewGroup.CheckedChanged
        chkMemorizeReportGroup.Enabled = chkMemorizeReportGroup.Checked
        ddReportGroupList.Visible = Not chkNewGroup.Checked
        txtMemorizeReportGroupName.Visible = chkNewGroup.Checked
    End Sub

    ''' <summary>
    ''' Enables or disables all three group inputs together with the memorize checkbox.
    ''' </summary>
    Protected Sub chkMemorizeReportGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMemorizeReportGroup.CheckedChanged
        ddReportGroupList.Enabled = chkMemorizeReportGroup.Checked
        txtMemorizeReportGroupName.Enabled = chkMemorizeReportGroup.Checked
        chkNewGroup.Enabled = chkMemorizeReportGroup.Checked
    End Sub
    ''' <summary>
    ''' Handles a click in the memorized tree. It sets delete confirmations for the node type,
    ''' resolves the .rpt path into the labels and reloads the filters and parameters tied to the
    ''' node's query ID.
    ''' </summary>
    Protected Sub tvMemorized_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvMemorized.SelectedNodeChanged
        Dim ls_Node As String
        Dim lar_Split() As String
        Dim Node_Selected As TreeNode
        Dim SelectedReportName As String
        Dim tmpSysRep As String

        txtFind.Style.Add("width", "160px")
        'reset search criteria as we are dealing with a different report 
        ViewState("FilterSettingReportName") = Nothing

        gs_ReportDir = Session("ReportsPath")
        'get the selected node
        'dont want to know about memorized reports parent/root node
        Node_Selected = tvMemorized.SelectedNode


        ls_Node = ""
        ls_Node = Node_Selected.Value

        ' The root node "Reports" gets no confirmation. Nodes containing ".rpt" ask before
        ' deleting one report, and other (group) nodes warn that the whole group will be deleted.
        If tvMemorized.SelectedNode.Value = "Reports" Then
            cmdDelete.Attributes.Remove("onclick")
            lnkDelete.Attributes.Remove("onclick")
        Else
            If ls_Node.Contains(".rpt") Then
                cmdDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this Memorized Report?');")
                lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this Memorized Report?');")
            Else
                cmdDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this Memorized Report Group? Clicking OK will delete all Memorized Reports in this group.');")
                lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this Memorized Report Group? Clicking OK will delete all Memorized Reports in this group.');")
            End If
        End If

        ' Node values are backslash-separated, with the query ID first; a value with no backslash
        ' is a group or root node.
        If ls_Node.IndexOf("\") < 0 Then
            'NO REPORT NAME IN THIS NODE
            lblReportName.Text = ""
        Else
            lar_Split = ls_Node.Split("\")

            ' Keeps only the file name with a leading backslash. Example: "Q1\Sales\Inv.rpt" gives
            ' "\Inv.rpt", and "Q1\Inv.rpt" also gives "\Inv.rpt".
            If lar_Split.Length > 2 Then
                ls_Node = "\" & lar_Split(lar_Split.Length - 1)
            Else
                ls_Node = "\" & lar_Split(1)
            End If

            ' Re-clicking the same node stops here, after the delete confirmation has been
            ' updated, so filters and parameters are not reloaded.
            If Session("LastSelectedReport") = Node_Selected.Value Then
                Exit Sub
            End If
            ' lar_Split(0) is the node's query ID; single quotes are doubled before it is put into
            ' the SQL literal.
            tmpSysRep = gf_ExecuteQueryScalar("SELECT  isSystemReport  FROM  ReportList INNER JOIN Query ON ReportList.ReportID = Query.ReportID WHERE  QUERY.QueryID='" & lar_Split(0).ToString.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
            ' In HOST mode, reports whose isSystemReport is "0" are searched under the custom
            ' reports folder; all others are searched under gs_ReportDir.
            If (Session("Mode") = "HOST" And tmpSysRep = "0") Then
                lblBQOnline_reportName.Text = GetCorrectPath(Session("gs_CustomReportsPath") & "\Custom Reports" & "\", ls_Node)
                SelectedReportName = lblBQOnline_reportName.Text
                ' Cuts the found path just after the backslash that precedes the last "\" & DBID,
                ' then appends the file name. Example: "C:\R\Custom Reports\42\Inv.rpt" with DBID
                ' 42 gives "C:\R\Custom Reports\Inv.rpt". An empty path gives LastIndexOf = -1, so
                ' only the file name is left.
                Dim tmpName As String = lblBQOnline_reportName.Text.Remove(lblBQOnline_reportName.Text.LastIndexOf("\" & Session("DBID") & "") + 1) & lar_Split(lar_Split.Length - 1)
                lblReportName.Visible = False
                lblBQOnline_reportName.Visible = True
                lblBQOnline_reportName.Text = tmpName.Replace(Session("gs_CustomReportsPath"), "")
                lblReportName.Text = SelectedReportName.Replace(Session("gs_CustomReportsPath"), "")
            Else
                lblReportName.Text = GetCorrectPath(gs_ReportDir & "\", ls_Node)
                lblReportName.Visible = True
                lblBQOnline_reportName.Visible = False
                lblBQOnline_reportName.Text = lblReportName.Text
                lblReportName.Text = lblReportName.Text.Replace(gs_ReportDir, "")
            End If

            ' Recorded only once the labels are set, so the early exit above fires only for a node
            ' that has already been fully loaded.
            Session("LastSelectedReport") = Node_Selected.Value
            fp_CheckForFavoriteReport("")

            'fill the session variable with similar reports from report tree
            fp_GetFilterListNET_v11(tvMemorized.ID)

            ' call read values from report parameter storage
            fp_SetAll(lar_Split(0).ToString)

            ' Clears the selection in the other two trees so only the memorized tree shows a
            ' selected node.
            If tv.SelectedNode IsNot Nothing Then
                tv.SelectedNode.Selected = False
            End If

            If tvFavorites.SelectedNode IsNot Nothing Then
                tvFavorites.SelectedNode.Selected = False
            End If

            fp_BuildSimilarReports("")

        End If

    End Sub

#End Region

    ' Returns the correct path where report file reside
    Private Function GetCorrectPath(ByVal RootDir As String, ByVal FileName As String) As String
        ' Searches only the immediate subdirectories of RootDir, not RootDir itself or deeper
        ' levels, and returns the first match in enumeration order. FileName must begin with a
        ' backslash. Example: subdir "D:\Rep\Sales" plus "\Inv.rpt" gives "D:\Rep\Sales\Inv.rpt".
        ' A missing root or no match returns String.Empty.
        Dim SubDir As String = ""
        Dim tmpFile As String = ""

        If Directory.Exists(RootDir) Then
            Dim FileExists As Boolean = False

            ' Browse each sub-directory and search for the report file
            For Each SubDir In Directory.GetDirectories(RootDir)

                tmpFile = SubDir & FileName

                FileExists = System.IO.File.Exists(tmpFile)

                If FileExists Then

                    Exit For
                End If
            Next SubDir

            If FileExists Then
                Return tmpFile
            Else
                Return String.Empty
            End If
        Else

            Return String.Empty
        End If

    End Function

#Region "Init Discreet Filters"

    ''' <summary>
    ''' Restores a saved pick-list filter for one slot. It loads the slot's option table, marks
    ''' saved items as selected, stores the table in session and shows the count in pTxtEditor.
    ''' pFilterString(1) holds the saved values.
    ''' </summary>
    Private Sub fp_SetDiscreteFilters(ByRef pFilterString As String(), ByRef pTxtEditor As System.Web.UI.WebControls.TextBox,
                                      Optional ByRef pDR As String = "", Optional ByVal pOpt As System.Web.UI.WebControls.RadioButton = Nothing,
                                      Optional ByRef pIsLegacy As Boolean = False)
        Dim lvs_SQLString As String = ""
        Dim lvs_SortSQLString As String = ""
        Dim lar_SQLArray(4) As String

        Dim lvs_FieldName As String = ""
        Dim lvs_FieldValue As String = ""
        Dim lvs_CurrentFieldValue As String = ""
        Dim f As Integer
        Dim lvs_CurrentFilter As String = ""

        Dim lb_Sel As Boolean
        Dim lb_UseID As Boolean
        Dim lvs_FilterNum As String
        Dim ctrlSuffix As String

        ' pOpt is dereferenced before the Try block, so callers must pass it even though it is
        ' declared Optional.
        pOpt.Checked = True

        ' The last character of the editor's ID picks slot 1 to 6. Each slot maps to field combo
        ' slot + 2, for example editor 1 uses cmbField3 and table "_SelectItem1". Any other
        ' character matches no Case, leaving lvs_FieldName empty so the method exits below.
        lvs_FilterNum = pTxtEditor.ID.Substring(pTxtEditor.ID.Length - 1, 1)
        pTxtEditor.Enabled = True


        Select Case lvs_FilterNum

            Case "1"
                lvs_FilterNum = "3"
                lvs_FieldName = cmbField3.SelectedItem.Text
                lvs_FieldValue = cmbField3.ID
                lvs_CurrentFilter = "_SelectItem1"
                ' Each case switches the slot from range mode to selection mode: the range inputs
                ' are disabled and the select-items button is enabled.
                OptRange1.Checked = False
                TxtFrom1.Enabled = False
                TxtTo1.Enabled = False
                ImgListFrom1.Enabled = False
                ImgListTo1.Enabled = False
                btnSelectItems1.Enabled = True
            Case "2"
                lvs_FilterNum = "4"
                lvs_FieldName = cmbField4.SelectedItem.Text
                lvs_FieldValue = cmbField4.ID
                lvs_CurrentFilter = "_SelectItem2"
                OptRange2.Checked = False

                TxtFrom2.Enabled = False
                TxtTo2.Enabled = False
                ImgListFrom2.Enabled = False
                ImgListTo2.Enabled = False
                btnSelectItems2.Enabled = True
            Case "3"
                lvs_FilterNum = "5"
                lvs_FieldName = cmbField5.SelectedItem.Text
                lvs_FieldValue = cmbField5.ID
                lvs_CurrentFilter = "_SelectItem3"
                OptRange3.Checked = False

                TxtFrom3.Enabled = False
                TxtTo3.Enabled = False
                ImgListFrom3.Enabled = False
                ImgListTo3.Enabled = False

                btnSelectItems3.Enabled = True
            Case "4"
                lvs_FilterNum = "6"
                lvs_FieldName = cmbField6.SelectedItem.Text
                lvs_FieldValue = cmbField6.ID
                lvs_CurrentFilter = "_SelectItem4"

                OptRange4.Checked = False
                TxtFrom4.Enabled = False
                TxtTo4.Enabled = False
                ImgListFrom4.Enabled = False
                ImgListTo4.Enabled = False
                btnSelectItems4.Enabled = True

            Case "5"
                lvs_FilterNum = "7"
                lvs_FieldName = cmbField7.SelectedItem.Text
                lvs_FieldValue = cmbField7.ID
                lvs_CurrentFilter = "_SelectItem5"
                OptRange5.Checked = False
                TxtFrom5.Enabled = False
                TxtTo5.Enabled = False
                ImgListFrom5.Enabled = False
                ImgListTo5.Enabled = False
                btnSelectItems5.Enabled = True
            Case "6"
                lvs_FilterNum = "8"
                lvs_FieldName = cmbField8.SelectedItem.Text
                lvs_FieldValue = cmbField8.ID
                lvs_CurrentFilter = "_SelectItem6"
                OptRange6.Checked = False
                TxtFrom6.Enabled = False
                TxtTo6.Enabled = False
                ImgListFrom6.Enabled = False
                ImgListTo6.Enabled = False
                btnSelectItems6.Enabled = True
        End Select


        Try

            If lvs_FieldName = "" Then
                'ignore empty fields

                Exit Sub
            End If

            ' fp_SetSQL returns the display SQL, sort SQL, UseID flag and selection flag, in that
            ' order.
            lar_SQLArray = fp_SetSQL(lvs_FieldName, lvs_FilterNum)
            'lvs_SQLString formats the information to be dispplayed on the crit form
            lvs_SQLString = lar_SQLArray(0)
            'lvs_SortSQLString is used to sort the data in the filter form
            lvs_SortSQLString = lar_SQLArray(1)
            'lb_UseID indicates if this filter needs to use the ID instead of description
            lb_UseID = lar_SQLArray(2)
            'lb_Sel indicates if this is a selection based filter vs a ranged based filter
            'We are concerned with selection based filters at this point
            lb_Sel = lar_SQLArray(3)

            If lvs_SQLString = "" Then
                Exit Sub
            End If
            Dim tblData As DataTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), lvs_SQLString)

            ' Names the table so that fp_MakeDiscreteFilterString finds it under the same
            ' "_SelectItem" name.
            tblData.TableName = lvs_CurrentFilter
            ds_Filters = Session("ds_Filters")
            If ds_Filters Is Nothing Then
                ds_Filters = New DataSet
            End If
            ' Tables.Add throws if ds_Filters already holds a table of this name; the Catch then
            ' skips the marking and session update.
            ds_Filters.Tables.Add(tblData.Copy)
            Dim SelectedData() As String
            ' Legacy values are comma-separated; current ones use character code 254, the
            ' separator fp_MakeDiscreteFilterString writes.
            If pIsLegacy = True Then
                'The pFilterString for pDR = "SelectItem" has the ID as the first element of the array
                'This should be equivalent to the Sel = 1 column in ds_Filters
                SelectedData = pFilterString(1).Split(",")
            Else
                SelectedData = pFilterString(1).Split(Chr(254))
            End If



            Dim TableCols As Integer
            ' Re-reads the UseID flag from the table's second-to-last column, overriding the value
            ' fp_SetSQL returned, so matching uses the same column as fp_MakeDiscreteFilterString.
            lb_UseID = CType(ds_Filters.Tables(lvs_CurrentFilter).Rows(0)(ds_Filters.Tables(lvs_CurrentFilter).Columns.Count - 2).ToString, Boolean)

            If lb_UseID = False Then
                TableCols = 0
            Else
                TableCols = 1
            End If
            ' For each row, compares the ID or description column against every saved value and
            ' sets Sel = -1 on the first match; unmatched rows keep their loaded Sel value.
            For f = 0 To ds_Filters.Tables(lvs_CurrentFilter).Rows.Count - 1
                For n As Integer = 0 To SelectedData.Length - 1
                    If ds_Filters.Tables(lvs_CurrentFilter).Rows(f).Item(TableCols) = SelectedData(n) Then
                        ds_Filters.Tables(lvs_CurrentFilter).Rows(f).Item("Sel") = -1
                        Exit For
                    End If
                Next
            Next

            Session("ds_Filters") = ds_Filters
            ' Counts the saved values, not the matched rows. Example: "A" & sep & "B" shows "2
            ' Items Selected", and an empty pFilterString(1) splits into one element and shows "1
            ' Items Selected".
            pTxtEditor.Text = SelectedData.Length & " Items Selected"
        Catch
            'Expected optional filters do not have values
        End Try

    End Sub

#End Region


#Region "Bookmark Report"

    ''' <summary>
    ''' Toggles the current report in the user's MyReports favorites. txtpnl selects the source: 1
    ''' is tv, 2 is tvMemorized and 3 is tvFavorites. A report ID of "0" or empty stops with an
    ''' alert.
    ''' </summary>
    Private Sub fp_BookmarkReport()
        Dim ReportId As String = ""
        Dim lvs_SQL As String = ""
        Dim objResult As Object
        Dim strFileName As String = ""

        Try


            If txtpnl.Value = 1 Then
                ' Continues when tv has a selected .rpt node or when ViewState holds a report
                ' name. Without a selected node, the ViewState name is looked up instead.
                If Not (tv.SelectedNode IsNot Nothing AndAlso tv.SelectedNode.Value.Contains(".rpt")) And
                    ViewState("lvs_ReportName") Is Nothing Then
                    Exit Sub
                End If
                If tv.SelectedNode Is Nothing Then

                    objResult = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & CStr(ViewState("lvs_ReportName")).Replace("'", "''") & "';", Session("cnGlobal"))

                    If Not objResult.ToString = "0" And Not objResult.ToString = "" Then 'if its a system report, its ID is 0
                        ReportId = objResult
                    End If
                Else
                    objResult = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & tv.SelectedNode.Value.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                    If Not objResult.ToString = "0" And Not objResult.ToString = "" Then 'if its a system report, its ID is 0
                        ReportId = objResult
                    End If
                End If
            ElseIf txtpnl.Value = 2 Then
                If tvMemorized.SelectedNode Is Nothing OrElse tvMemorized.SelectedNode.Value.Contains(".rpt") = False Then
                    Exit Sub
                End If
                strFileName = ""
                ' Takes everything after the first backslash as the file name. Example:
                ' "Q7\Inv.rpt" gives "Inv.rpt".
                strFileName = tvMemorized.SelectedNode.Value.Substring(tvMemorized.SelectedNode.Value.IndexOf("\") + 1, tvMemorized.SelectedNode.Value.Length - (tvMemorized.SelectedNode.Value.IndexOf("\") + 1))
                objResult = gf_ExecuteQueryScalar("SELECT ReportID FROM ReportList WHERE ReportFileName='" & strFileName.Replace("'", "''") & "';", Session("cnGlobal"))
                If Not objResult.ToString = "0" And Not objResult.ToString = "" Then 'if its a system report, its ID is 0
                    ReportId = objResult
                End If
            ElseIf txtpnl.Value = 3 Then
                If tvFavorites.SelectedNode Is Nothing OrElse tvFavorites.SelectedNode.Value.Contains(".rpt") = False Then
                    Exit Sub
                End If
                ' Favorite node values already start with the ReportID, so no lookup query is
                ' needed.
                Dim SourceID As Object = tvFavorites.SelectedNode.Value.Split("\")(0)
                If Not SourceID.ToString = "0" And Not SourceID.ToString = "" Then 'if its a system report, its ID is 0
                    ReportId = SourceID
                End If
            End If

            If ReportId = "" Then
                Alert.Show("Please select a Report before marking it as a favorite", "alert")
                Exit Sub
            End If
            ' The ViewState flag, set when the report was checked as a favorite, decides whether
            ' this click inserts or deletes.
            If ViewState.Item("IsSelectedFavorite") = False Then
                lvs_SQL = "INSERT INTO MyReports (ReportID,EmployeeID) VALUES ("
                ' JET needs a {guid {...}} literal for the ID; other providers receive it as a
                ' quoted string in braces.
                If Session("gs_DataProvider").ToUpper = "JET" Then
                    lvs_SQL = lvs_SQL & "{guid {" & ReportId.Replace("'", "''") & "}},'"
                Else
                    lvs_SQL = lvs_SQL & "'{" & ReportId.Replace("'", "''") & "}','"
                End If

                lvs_SQL += Session("gs_UserID") & "');"
                ' The icon, tooltip and flag change only when gf_ExecuteQuery does not return -1,
                ' so the button keeps its state after a failed write.
                If gf_ExecuteQuery(Session("cnGlobal"), lvs_SQL) <> -1 Then
                    cmdFavorite.ImageUrl = "~/imagescss/icons_Small/award_star_add.png"
                    ViewState("IsSelectedFavorite") = True
                    cmdFavorite.ToolTip = "Remove report from a Favorite list"
                    lnkFavorite.ToolTip = cmdFavorite.ToolTip
                End If
            Else
                lvs_SQL = "DELETE FROM MyReports WHERE ReportID='" & ReportId.Replace("'", "''") &
                          "' AND EmployeeID='" & Session("gs_UserID") & "';"
                If gf_ExecuteQuery(Session("cnGlobal"), lvs_SQL) <> -1 Then
                    cmdFavorite.ImageUrl = "~/imagescss/icons_Small/award_star_gold_3.png"
                    ViewState("IsSelectedFavorite") = False
                    cmdFavorite.ToolTip = "Add report to a Favorite list"
                    lnkFavorite.ToolTip = cmdFavorite.ToolTip
                End If
            End If
            'fill with new favorites
            fp_FillFavoriteReportTree()

        Catch ex As Exception
            Alert.Show("Please select a Report before marking it as a favorite", "alert")
        End Try


    End Sub

#End Region

End Class
