' Shows a pop-up tree of server folders (and, in File mode, matching files) and passes the user's
' choice back through client script. Page_Load copies the request parameters into session state on
' every request, postbacks included, and resolves the root folder. On first load it builds the top
' level and tries to preselect a folder. Deeper levels load lazily through tv_TreeNodePopulate,
' which reads the same session values. Selecting a node emits script that calls updateWin with the
' chosen path and the target text box name, then closes the window.
Imports System.Web.UI.WebControls

Public Class FolderList
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Appending an empty string turns a missing parameter into "", so the later comparisons,
        ' ToString and Substring calls never meet Nothing.
        Session("srcForm") = Request("frm") & ""
        Session("srcTextBox") = Request("txtBox") & ""
        Session("pRootFolder") = Request("RootFolder") & ""
        Session("pFileType") = Request("FileType") & ""
        Session("pSelMode") = Request("SelMode") & ""
        Session("pSelFolder") = Request("SelFolder") & ""
        ' When the parameter is absent, pIsAbsolutePath keeps whatever value an earlier request
        ' left in the session. Text that CBool cannot parse falls into the Catch and yields False.
        If Request("IsAbsolutePath") <> "" Then
            Try
                Session("pIsAbsolutePath") = CBool(Request("IsAbsolutePath")) AndAlso Session("MainSecurity_SYS_SETTINGS") = True ' server folders only for those who may open the settings screen
            Catch ex As Exception
                Session("pIsAbsolutePath") = False
            End Try
        End If

        If Session("pIsAbsolutePath") = True Then
            Dim lsWebAppName As String
            lsWebAppName = Server.MapPath(".")
            lsWebAppName = lsWebAppName.Substring(0, lsWebAppName.IndexOfAny({"\"c, "/"c})) ' the drive, or nothing before a leading "/"
            ' For example, if MapPath returns "C:\inetpub\site", a relative root "Data" becomes
            ' "C:\Data". A rooted value is kept as it is.
            If Not IO.Path.IsPathRooted(Session("pRootFolder")) Then Session("pRootFolder") = lsWebAppName & "\" & Session("pRootFolder")
        Else
            ' The keywords REPORTS and INVOICES are matched case-insensitively and swapped for
            ' paths held in the session. Any other value is resolved under the current page's
            ' directory.
            If Session("pRootFolder").ToString.ToUpper = "REPORTS" Then
                Session("pRootFolder") = Session("ReportsPath")
            ElseIf Session("pRootFolder").ToString.ToUpper = "INVOICES" Then
                Session("pRootFolder") = Session("InvoicesPath")
            Else
                Session("pRootFolder") = Server.MapPath(".\" & Session("pRootFolder"))
            End If
        End If

        If Not Page.IsPostBack Then
            ' The tree is built only on the first request. On postbacks the TreeView restores its
            ' nodes from view state, so rebuilding here would drop lazily loaded children.
            fp_subFillReportGrps(Session("pRootFolder"))

            If Session("pSelFolder") <> "" Then
                Try
                    ' The target is the text before the first backslash of the root, then "\",
                    ' then SelFolder. With root "C:\Data", the root node's ValuePath is "C:\Data",
                    ' so SelFolder "Data/Sub" matches the child "Sub". If nothing matches, Select
                    ' is called on Nothing and the exception is swallowed.
                    GetNode(Session("pRootFolder").Substring(0, Session("pRootFolder").IndexOf("\")) & "\" & Session("pSelFolder"), tv.Nodes).Select()
                    Exit Sub
                Catch ex As Exception
                End Try
            End If

        End If
    End Sub

    ''' <summary>
    ''' Depth-first search comparing each node's ValuePath with the target. Every visited node is
    ''' expanded, and a branch without the match is collapsed again, so only the path to the found
    ''' node stays open. It returns Nothing when there is no match.
    ''' </summary>
    Private Function GetNode(ByVal text As String, ByVal parentCollection As TreeNodeCollection) As TreeNode
        Dim node As TreeNode
        For Each node In parentCollection
            node.Expand()
            If node.ValuePath = text Then
                GetNode = node
            ElseIf node.ChildNodes.Count > 0 Then
                GetNode = GetNode(text, node.ChildNodes)
            End If
            If GetNode IsNot Nothing Then
                Exit For
            Else
                node.CollapseAll()
            End If
        Next
    End Function

    ''' <summary>
    ''' The root node gets no Value, so its Value falls back to its Text, the full root path;
    ''' ValuePaths of its children therefore start with that path. An unreadable or missing folder
    ''' leaves just the root node.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)
        tv.Nodes.Clear()

        Dim tnReportTypes As New TreeNode
        tnReportTypes.Text = Session("pRootFolder")
        tnReportTypes.SelectAction = TreeNodeSelectAction.SelectExpand
        tv.Nodes.Add(tnReportTypes)

        Dim strName As String

        'Load sub folders of current folder
        Dim sDirs() As String
        Dim tnReportsTypesItem As TreeNode

        Try
            sDirs = System.IO.Directory.GetDirectories(strReportDir)
            For Each strName In sDirs
                tnReportsTypesItem = New TreeNode
                tnReportsTypesItem.SelectAction = TreeNodeSelectAction.SelectExpand
                ' This takes the text after the last separator, so "C:\Data\Sub" becomes "Sub".
                tnReportsTypesItem.Text = strName.Substring(strName.LastIndexOfAny({"\"c, "/"c}) + 1)
                tnReportsTypesItem.Value = tnReportsTypesItem.Text
                tnReportsTypesItem.Expanded = False
                tnReportsTypesItem.PopulateOnDemand = True

                tnReportTypes.ChildNodes.Add(tnReportsTypesItem)
            Next
        Catch ex As Exception

        End Try

        ' For Statements the session root is switched to ReportsPath. The same root node, with the
        ' children already attached, is re-added under the label "Reports". Its Value is the last
        ' segment of ReportsPath, for example "D:\App\Reports" gives "Reports".
        If Session("srcForm") = "Statements" Then
            Session("pRootFolder") = Session("ReportsPath")
            tv.Nodes.Clear()

            tnReportTypes.Text = "Reports"
            tnReportTypes.Value = Session("ReportsPath").Substring(Session("ReportsPath").LastIndexOf("\") + 1, Session("ReportsPath").Length - (Session("ReportsPath").LastIndexOf("\") + 1))
            tnReportTypes.SelectAction = TreeNodeSelectAction.SelectExpand
            tv.Nodes.Add(tnReportTypes)
        End If

    End Sub

    Protected Sub tv_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.PreRender
    End Sub

    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.SelectedNodeChanged
        Dim strValue As String
        Dim tnSelFile As TreeNode

        tnSelFile = tv.SelectedNode

        If Session("pIsAbsolutePath") = True Then
            strValue = tnSelFile.ValuePath
            strValue = strValue.Replace("/", IO.Path.DirectorySeparatorChar)
            ' Doubled backslashes appear when the root ends with a separator: "C:\" plus "/Sub"
            ' gives "C:\/Sub", which becomes "C:\\Sub" and then "C:\Sub".
            strValue = strValue.Replace("\\", "\")
            ' Encoding escapes backslashes and quotes, so the path survives inside the
            ' single-quoted JavaScript literal.
            strValue = System.Web.HttpUtility.JavaScriptStringEncode(strValue)
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & strValue & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "');window.close(); </script>")
        Else
            strValue = tnSelFile.ValuePath
            ' This drops the root's physical path and then the root segment. For example,
            ' "C:\site\Reports/2020/Jan.rpt" becomes "Reports/2020/Jan.rpt", then "2020/Jan.rpt",
            ' then "2020\Jan.rpt". Selecting the root itself leaves its last segment, because
            ' IndexOf returns -1.
            strValue = strValue.Substring(strValue.LastIndexOf("\") + 1)
            strValue = strValue.Substring(strValue.IndexOf("/") + 1)
            strValue = strValue.Replace("/", "\")
            strValue = System.Web.HttpUtility.JavaScriptStringEncode(strValue)
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & strValue & "','" & System.Web.HttpUtility.JavaScriptStringEncode(Session("srcTextBox") & "") & "');window.close(); </script>")
            ' A second key is used so that both blocks get registered. The opener's RefreshOpener
            ' is called if present, and any script error just closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
        End If
    End Sub

    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tv.TreeNodePopulate
        Dim ts As TreeNode
        Dim strDirs As String
        Dim strFull As String
        Dim cNode As TreeNode
        Dim cnfNode As TreeNode

        Try
            ts = New TreeNode
            ts = e.Node

            ' File mode lists files matching "*." plus FileType as select-only leaves, followed by
            ' subfolders that load lazily. Folder mode lists only subfolders. Any exception leaves
            ' the node without children.
            If Session("pSelMode") = "File" Then
                If Session("pIsAbsolutePath") = False Then
                    ' The path is rebuilt from the session root instead of the ValuePath, because
                    ' in the Statements case the root node's Value is only "Reports". For example,
                    ' root "C:\site\Reports" with ValuePath "C:\site\Reports/2020" gives
                    ' "C:\site\Reports\2020".
                    strFull = Session("pRootFolder") & "\" & e.Node.ValuePath.Substring(tv.Nodes(0).Value.Length + 1).Replace(tv.PathSeparator, "\")
                Else
                    strFull = e.Node.ValuePath
                    strFull = strFull.Replace("/", IO.Path.DirectorySeparatorChar)
                    strFull = strFull.Replace("\\", "\")
                End If
                If System.IO.Directory.Exists(strFull) Then
                    'Add files
                    For Each strDirs In System.IO.Directory.GetFiles(strFull & "\", "*." & Session("pFileType"))
                        cNode = New TreeNode
                        cNode.SelectAction = TreeNodeSelectAction.Select
                        cNode.Text = System.IO.Path.GetFileName(strDirs)
                        cNode.Value = System.IO.Path.GetFileName(strDirs)
                        ts.ChildNodes.Add(cNode)
                    Next
                    'Add folders
                    For Each strDirs In System.IO.Directory.GetDirectories(strFull)
                        cnfNode = New TreeNode
                        cnfNode.SelectAction = TreeNodeSelectAction.Select
                        cnfNode.Text = System.IO.Path.GetFileName(strDirs)
                        cnfNode.Value = System.IO.Path.GetFileName(strDirs)
                        cnfNode.PopulateOnDemand = True
                        ts.ChildNodes.Add(cnfNode)
                    Next
                End If
            ElseIf Session("pSelMode") = "Folder" Then

                ' This uses the ValuePath directly. That works because the root node's Value is
                ' the full root path, so "C:\site/Sub" becomes "C:\site\Sub".
                strFull = e.Node.ValuePath
                strFull = strFull.Replace("/", IO.Path.DirectorySeparatorChar)
                strFull = strFull.Replace("\\", "\")
                If System.IO.Directory.Exists(strFull) Then
                    For Each strDirs In System.IO.Directory.GetDirectories(strFull)
                        cnfNode = New TreeNode
                        cnfNode.SelectAction = TreeNodeSelectAction.SelectExpand
                        cnfNode.Text = System.IO.Path.GetFileName(strDirs)
                        cnfNode.Value = System.IO.Path.GetFileName(strDirs)
                        cnfNode.PopulateOnDemand = True
                        ts.ChildNodes.Add(cnfNode)
                    Next
                End If

            End If


        Catch ex As Exception

        End Try

    End Sub

End Class
