' Builds the reports page's permission flags and its report navigation trees.
' fp_MoreReportSecurity turns a pipe-delimited security string for screen 19 into four Session
' permission flags plus fb_SkipEmployeeControl, and ends the response when the user may not use
' the page. The other builders fill tv from report directories on disk or from report groups in
' the database, tvFavorites from the user's MyReports groups, and tvMemorized from the Query
' table. Each builder clears its tree first and hangs children under one "Reports" root whose
' Value is the last segment of Session("ReportsPath"), reloaded into the shared gs_ReportDir
' before use.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.CrystalReports.Engine

Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Drawing.Color

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Every flag starts as allowed, and the stored settings can only lower it, and only when
    ''' security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_MoreReportSecurity(ByVal UID As String)
        Try
            Dim li_RecID As Short         'Temp variable
            Dim Security(15) As Byte            'temp variable.  length 16 (0 - 15)
            Dim lst_SecuritySettings As String
            Dim li_SecurityCnt As Short

            Session("AllowToUse_MoreReport") = True
            Session("AllowUpdate_MoreReport") = True
            Session("AllowDelete_MoreReport") = True
            Session("AllowAddNew_MoreReport") = True

            ' SET THE DEFAULT SECURITY
            For li_SecurityCnt = 0 To Security.Length - 1
                ' The string "1" converts to the byte 1, so each of the 16 slots starts as allowed
                ' before any stored value is read.
                Security(li_SecurityCnt) = "1"
            Next

            ' ONLY SECURE THE DATA IF NECESSARY
            If (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                ' get security settings for this screen.
                lst_SecuritySettings = gf_GetSecuritySettings(19, UID, Session("cnGlobal"), True, False)
                ' An empty field between pipes means allowed. One Replace pass cannot fill
                ' adjacent empty fields because matches don't overlap, so it runs three times:
                ' "0|||1" becomes "0|1||1", then "0|1|1|1".
                lst_SecuritySettings = lst_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' remove possible leading | (pipe)
                If Left(lst_SecuritySettings, 1) = "|" Then
                    ' Mid starts at the second character and takes Length-2 characters, so the
                    ' last character goes too: "|1|0|1|" (length 7) becomes "1|0|1".
                    lst_SecuritySettings = Mid(lst_SecuritySettings, 2, lst_SecuritySettings.Length - 2)
                End If

                ' loop until all security settings have been made
                For li_SecurityCnt = 0 To Len(Trim(lst_SecuritySettings)) - 1 Step 2
                    ' The loop steps by 2 and reads only even positions, so it expects
                    ' one-character values separated by single pipes. li_RecID starts at 0 as a
                    ' Short default and numbers the settings: "1|0|1" gives Security(0)=1,
                    ' Security(1)=0, Security(2)=1.
                    Try
                        ' set default security setting if an error occurred
                        Security(li_RecID) = "1"
                    Catch
                    End Try
                    Try
                        ' A non-numeric character makes CByte throw and the slot keeps the 1 set
                        ' just above. A setting beyond slot 15 throws on the array in both Try
                        ' blocks and is ignored.
                        Security(li_RecID) = CByte(lst_SecuritySettings.Substring(li_SecurityCnt, 1))
                    Catch
                    End Try
                    li_RecID = li_RecID + 1
                Next

                ' plug in the settings
                If Security(0) = 0 Then Session("AllowToUse_MoreReport") = False
                ' Slot 0 gates the whole page. When it is 0, the permission message is written and
                ' the request ends, so the checks below never run.
                If Session("AllowToUse_MoreReport") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    ' Response.End ends the request by raising ThreadAbortException, so the outer
                    ' Catch still runs and sets fb_SkipEmployeeControl to False before the
                    ' exception propagates.
                    Response.End()
                End If
                ' Slots 1 to 3 map to update, delete and add-new. These checks run only when slot
                ' 0 allowed use.
                If Security(1) = 0 Then Session("AllowUpdate_MoreReport") = False
                If Security(2) = 0 Then Session("AllowDelete_MoreReport") = False
                If Security(3) = 0 Then Session("AllowAddNew_MoreReport") = False
            End If ' (gb_SecurityOn)
            ' This block runs whether or not security is on. With security off or for SUPERVISOR,
            ' slot 4 keeps its default 1, so fb_SkipEmployeeControl becomes True.
            Try
                'IF THIS IS THE EVALUATION VERSION 
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    ' When there are fewer than 5 paid users, slot 4 is not consulted at all.
                    Session("fb_SkipEmployeeControl") = True
                    Exit Sub
                End If
                If Security(4) = 1 Then
                    Session("fb_SkipEmployeeControl") = True
                Else
                    Session("fb_SkipEmployeeControl") = False
                End If
            Catch
                ' Any error while reading the licence count or slot 4 leaves the employee control
                ' skipped.
                Session("fb_SkipEmployeeControl") = True
            End Try

        Catch ex As Exception
            ' Any other failure during the permission work denies all four permissions.
            Session("AllowToUse_MoreReport") = False
            Session("AllowUpdate_MoreReport") = False
            Session("AllowDelete_MoreReport") = False
            Session("AllowAddNew_MoreReport") = False
            Session("fb_SkipEmployeeControl") = False
        End Try
    End Sub
    ''' <summary>
    ''' Lists the subdirectories of strReportDir as group nodes under the root. In HOST mode it also
    ''' adds each directory under gs_CustomReportsPath whose path ends with "Custom Reports". The
    ''' root is added before the Try, so a directory error still leaves it in place, with no
    ''' children.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)
        Dim tn As TreeNode, tnMyReports As System.Web.UI.WebControls.TreeNode
        Dim strDirs(), strDir As String
        gs_ReportDir = Session("ReportsPath")
        tv.Nodes.Clear()
        tnMyReports = New TreeNode

        tnMyReports.Text = "Reports"
        ' Takes the text after the last backslash: "C:\App\Reports" gives "Reports". If there is
        ' no backslash, LastIndexOf returns -1 and the whole path is used.
        tnMyReports.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
        tnMyReports.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
        tnMyReports.Expanded = True
        tv.Nodes.Add(tnMyReports)

        Try
            strDirs = Directory.GetDirectories(strReportDir)
            If Session("Mode") = "HOST" Then
                Dim strHostCustomDIr As String
                Dim strHostsDirs() As String
                strHostCustomDIr = Session("gs_CustomReportsPath")
                strHostsDirs = Directory.GetDirectories(strHostCustomDIr)
                For Each strDir In strHostsDirs
                    If strDir.EndsWith("Custom Reports") Then
                        ' strDirs.Count is the old length, which becomes the new upper bound. With
                        ' 3 entries, ReDim (3) gives 4 slots and the new directory goes in slot 3.
                        ReDim Preserve strDirs(strDirs.Count)
                        strDirs(strDirs.Count - 1) = strDir
                    End If
                Next
            End If

            For Each strDir In strDirs
                tn = New TreeNode()
                ' The upper-case comparison drops any directory whose name ends in "invoices",
                ' whatever its case.
                If Not (strDir.ToUpper.EndsWith("INVOICES")) Then
                    tn.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
                    tn.Text = strDir.Substring(strDir.LastIndexOf("\") + 1, strDir.Length - (strDir.LastIndexOf("\") + 1))
                    tn.Value = strDir.Substring(strDir.LastIndexOf("\") + 1, strDir.Length - (strDir.LastIndexOf("\") + 1))
                    tn.Expanded = False
                    ' With PopulateOnDemand, the TreeView raises TreeNodePopulate when the node is
                    ' first expanded, so a group's contents are fetched only then.
                    tn.PopulateOnDemand = True
                    tnMyReports.ChildNodes.Add(tn)
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills tvMemorized from one UNION query sorted by Name. Rows with ISGROUP=1 are memorized
    ''' groups and become expandable nodes. Rows with ISGROUP=0 are ungrouped queries, and each one
    ''' becomes a leaf only if a matching .rpt report exists.
    ''' </summary>
    Private Sub fp_FillMemorizedReportTree()
        Dim ls_sql As String = ""
        Dim dt As New DataTable
        Dim dtRpt As New DataTable
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ' In the SQL branch QueryID is converted to text before MAX picks one per group. Only
            ' this branch drops groups whose report the user is blocked from.
            ls_sql = "SELECT MAX(MemorizedGroup) AS Name,  MAX(CONVERT(VARCHAR(40),QueryID)) AS [QueryID], '' AS [QueryReport],1 AS ISGROUP FROM Query " & _
                            " Left JOIN "
            ' ReportControl rows list the reports a user is blocked from. The left join plus
            ' "CTRL.ReportID IS NULL" keeps only rows with no such block, and doubling single
            ' quotes keeps the user ID inside its literal.
            ls_sql += "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') CTRL  ON Query.ReportID= CTRL.ReportID "
            ls_sql += "WHERE MemorizedGroup IS NOT NULL AND CTRL.ReportID IS NULL AND MemorizedGroup <> '' GROUP BY MemorizedGroup "
        Else
            ls_sql = "SELECT MAX(MemorizedGroup) AS Name,  MAX(QueryID) AS [QueryID], '' AS [QueryReport],1 AS ISGROUP FROM Query" & _
                           " WHERE MemorizedGroup IS NOT NULL AND MemorizedGroup <> '' GROUP BY MemorizedGroup "
        End If

        ls_sql += "UNION "
        ' QueryReport gets a leading backslash here, while group rows carry an empty QueryReport.
        ls_sql += "SELECT DISTINCT QueryName AS Name,  QueryID AS [QueryID], '\' +  QueryReport AS [QueryReport] ,0 AS ISGROUP FROM Query "
        ls_sql += " WHERE (MemorizedGroup IS  NULL OR MemorizedGroup ='') AND (IsSystemFilter = 0 OR IsSystemFilter=-1)"
        ls_sql += " ORDER BY Name"
        tvMemorized.Nodes.Clear()
        dt = gf_GetDataTable2(Session("cnGlobal"), ls_sql)
        ' An empty result leaves tvMemorized with no root at all.
        If dt.Rows.Count = 0 Then
        Else
            gs_ReportDir = Session("ReportsPath")

            Dim tnRoot As New TreeNode
            Dim tnChild As TreeNode
            Dim li_index As Integer
            tnRoot.Text = "Reports"
            tnRoot.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
            tnRoot.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.Expand
            tnRoot.Expanded = True
            tvMemorized.Nodes.Add(tnRoot)
            For li_index = 0 To dt.Rows.Count - 1
                tnChild = New TreeNode
                If dt.Rows(li_index)("ISGROUP") = 1 Then
                    ' For a group, QueryReport is empty, so the Value is just the group's chosen
                    ' QueryID.
                    tnChild.Value = dt.Rows(li_index)(1).ToString & dt.Rows(li_index)(2).ToString
                    tnChild.Text = dt.Rows(li_index)(0).ToString
                    tnChild.Collapse()
                    tnChild.PopulateOnDemand = True
                    tnChild.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.Expand
                    tnRoot.ChildNodes.Add(tnChild)
                Else
                    ' Looks up the query's .rpt report by QueryName. When security applies, the
                    ' same ReportControl join drops reports the user is blocked from.
                    If (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                        ls_sql = "SELECT Query.QueryID AS [QueryID], QueryName,ReportName,ReportFileName,IsSystemReport,Description,ReportList.ReportID,ReportGroup FROM (ReportList INNER JOIN Query ON ReportList.ReportID=Query.ReportID) "
                        ls_sql += " LEFT JOIN "
                        ls_sql += " (SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') CTRL  ON ReportList.ReportID=CTRL.ReportID "
                        ls_sql += " WHERE CTRL.ReportID IS NULL AND QueryName='" & gf_CleanString(dt.Rows(li_index)("Name")) & "' AND RIGHT(ReportFileName,4)='.rpt' "
                    Else
                        ls_sql = "SELECT QueryName,ReportName,ReportFileName, IsSystemReport, Description, ReportList.ReportID, ReportGroup, Query.QueryID AS [QueryID] FROM ReportList"
                        ls_sql += " INNER JOIN"
                        ls_sql += " Query ON ReportList.ReportID=Query.ReportID WHERE QueryName='" & gf_CleanString(dt.Rows(li_index)("Name")) & "' AND RIGHT(ReportFileName,4)='.rpt' "
                    End If

                    ' Only queries that ff_IsMemorizedReport accepts become leaves. The first
                    ' matching report row is used, and when none matches the query is skipped.
                    If ff_IsMemorizedReport(dt.Rows(li_index)("QueryID").ToString) = True Then
                        dtRpt = gf_GetDataTable2(Session("cnGlobal"), ls_sql)
                        If dtRpt.Rows.Count = 0 Then
                            GoTo NextIteration
                        End If
                        ' The Value joins QueryID and file name with a backslash: QueryID 42 with
                        ' "Hours.rpt" gives "42\Hours.rpt".
                        tnChild.Value = dtRpt.Rows(0)("QueryID").ToString & "\" & dtRpt.Rows(0)("ReportFileName").ToString
                        tnChild.Text = dtRpt.Rows(0)("QueryName").ToString
                        tnChild.ToolTip = dtRpt.Rows(0)("ReportName").ToString & "\" & dtRpt.Rows(0)("ReportFileName").ToString
                        tnChild.PopulateOnDemand = False
                        tnRoot.ChildNodes.Add(tnChild)
                    End If
                End If

NextIteration:
            Next
        End If

    End Sub
    ''' <summary>
    ''' Fetches the QueryName for pQueryID and returns False when that name parses as a GUID in "D"
    ''' form (hyphenated 32 hex digits). Anything else, including Nothing, returns True.
    ''' </summary>
    Private Function ff_IsMemorizedReport(ByVal pQueryID As String) As Boolean
        Dim ls_sql As String
        ls_sql = " SELECT QueryName  FROM " & _
                     " Query  WHERE " & _
                     " QueryID =" & gf_AppendSQLInsertString(pQueryID, "GUID", Session("gs_DataProvider"))
        Dim ls_Retval As String = gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))
        Dim g_ID As Guid
        If Guid.TryParseExact(ls_Retval, "D", g_ID) = True Then ' TRUE = IS A GUID
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Fills tvFavorites with the distinct report groups of the user's MyReports entries. Groups
    ''' blocked through ReportControl are left out when security applies.
    ''' </summary>
    Private Sub fp_FillFavoriteReportTree()
        Dim ls_sql As String = ""
        Dim dt As New DataTable
        Dim dtRpt As New DataTable
        If (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToUpper = "SUPERVISOR") Then
            ls_sql = "SELECT DISTINCT ReportGroup FROM (ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID)  LEFT JOIN "
            ls_sql += "(SELECT ReportID FROM ReportControl WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') CTRL  ON ReportList.ReportID= CTRL.ReportID "
            ls_sql += " WHERE MyReports.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND CTRL.ReportID IS NULL;"
        Else
            ls_sql = "SELECT DISTINCT ReportGroup FROM (ReportList INNER JOIN MyReports ON ReportList.ReportID=MyReports.ReportID) "
            ls_sql += " WHERE MyReports.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
        End If
        tvFavorites.Nodes.Clear()
        dt = gf_GetDataTable2(Session("cnGlobal"), ls_sql)
        ' An empty result leaves tvFavorites with no root.
        If dt.Rows.Count = 0 Then
        Else
            gs_ReportDir = Session("ReportsPath")


            Dim tnRoot As New TreeNode
            Dim tnChild As TreeNode
            Dim li_index As Integer
            tnRoot.Text = "Reports"
            tnRoot.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
            tnRoot.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
            tnRoot.Expanded = True
            tvFavorites.Nodes.Add(tnRoot)
            For li_index = 0 To dt.Rows.Count - 1
                tnChild = New TreeNode
                ' The group name serves as both Value and Text, and its reports load on demand
                ' when the node expands.
                tnChild.Value = dt.Rows(li_index)(0).ToString
                tnChild.Text = dt.Rows(li_index)(0).ToString
                tnChild.Expanded = False
                tnChild.PopulateOnDemand = True
                tnRoot.ChildNodes.Add(tnChild)
                tnChild.Collapse()
                tnChild.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills tv with the distinct ReportList groups except 'Accounts Payable', leaving out groups
    ''' blocked through ReportControl when security applies.
    ''' </summary>
    Private Sub fp_FillReportTree_FromDB()
        Dim ls_sql As String = ""
        Dim dt As New DataTable
        Dim dtRpt As New DataTable

        If (Session("gb_SecurityOn") = True) And (Not Session("gs_UserID").ToUpper = "SUPERVISOR") Then
            ls_sql = "SELECT DISTINCT ReportGroup FROM ReportList "
            ls_sql += "LEFT JOIN (SELECT ReportControl.ReportID FROM ReportControl WHERE ReportControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
            ls_sql += "dReportControl  ON ReportList.ReportID = dReportControl.ReportID "
            ls_sql += "WHERE  dReportControl.ReportID IS NULL AND ReportList.ReportGroup <> 'Accounts Payable' ;"
        Else
            ls_sql = "SELECT DISTINCT ReportGroup FROM ReportList WHERE ReportGroup <> 'Accounts Payable'"
        End If

        tv.Nodes.Clear()
        dt = gf_GetDataTable2(Session("cnGlobal"), ls_sql)
        ' An empty result leaves tv with no root.
        If dt IsNot Nothing AndAlso dt.Rows.Count = 0 Then
        Else
            gs_ReportDir = Session("ReportsPath")


            Dim tnRoot As New TreeNode
            Dim tnChild As TreeNode
            Dim li_index As Integer
            tnRoot.Text = "Reports"
            tnRoot.Value = gs_ReportDir.Substring(gs_ReportDir.LastIndexOf("\") + 1, gs_ReportDir.Length - (gs_ReportDir.LastIndexOf("\") + 1))
            tnRoot.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.SelectExpand
            tnRoot.Expanded = True
            tv.Nodes.Add(tnRoot)
            For li_index = 0 To dt.Rows.Count - 1
                tnChild = New TreeNode
                ' Group nodes only expand on click. Their reports are loaded through
                ' PopulateOnDemand.
                tnChild.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.Expand
                tnChild.Value = dt.Rows(li_index)(0).ToString
                tnChild.Text = dt.Rows(li_index)(0).ToString
                tnChild.Expanded = False
                tnChild.PopulateOnDemand = True
                tnRoot.ChildNodes.Add(tnChild)
                tnChild.SelectAction = System.Web.UI.WebControls.TreeNodeSelectAction.Expand
            Next
        End If
    End Sub
End Class
