' Lets a user pick an invoice template file (.rpc) from a folder tree in a popup and sends the
' choice back to the window that opened it. On first load, Page_Load stores the requested folder
' and file in ViewState. fp_subFillReportGrps then builds a root node with one child per subfolder
' of the session's invoices path, and in HOST mode it appends a "Custom Invoices" folder taken
' from a separate session path. Folder nodes are filled when first expanded by
' tv_TreeNodePopulate. The preselected folder is the exception: fp_CustomTreeNodePopulate fills it
' at once and selects the matching file. OK writes "folder\file" into the opener's text box, and
' custom invoices are written with the "[[CIOP]]" token, which Page_Load maps back to the folder
' name.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
#End Region

Partial Class Billing_InvoiceTemplate
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds no state between requests; each method that uses it reloads it from
    ''' Session("InvoicesPath") first.
    ''' </summary>
    Dim fs_InvoiceDir As String = ""
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If (Not IsPostBack) Then

            ' In HOST mode the "[[CIOP]]" token written by cmdOk_Click becomes the folder name
            ' "Custom Invoices", so a custom invoice chosen earlier reselects that folder; other
            ' modes use the query value unchanged.
            If Session("Mode") = "HOST" Then
                cmdAddInvoice.Visible = True
                lnkAddInvoice.Visible = True
                If Not Request.QueryString("pInvoiceFolder") Is Nothing AndAlso Request.QueryString("pInvoiceFolder") <> "" Then
                    ' Only set for a non-empty parameter; otherwise no folder node matches and
                    ' nothing is preselected.
                    ViewState("FolderName") = Request.QueryString("pInvoiceFolder").ToString.Replace("[[CIOP]]", "Custom Invoices")
                End If
            Else
                ViewState("FolderName") = Request.QueryString("pInvoiceFolder")
                cmdAddInvoice.Visible = False
                lnkAddInvoice.Visible = False
            End If

            fp_AddAttributes()
            ' Decoded here and later compared case-insensitively against file names in
            ' fp_CustomTreeNodePopulate.
            ViewState("FileName") = HttpUtility.UrlDecode(Request.QueryString("pInvoiceFile"))

            ' Must run after the ViewState values above are set, since the tree build reads both
            ' of them.
            fp_subFillReportGrps()
        End If

        ' Runs on every request, postbacks included; CType("true", Boolean) yields True.
        Me.Page.MaintainScrollPositionOnPostBack = CType("true", Boolean)

    End Sub

    Private Sub fp_subFillReportGrps()

        fs_InvoiceDir = Session("InvoicesPath")

        tv.Nodes.Clear()

        Dim tn As New TreeNode
        tn.Text = "Invoices"
        ' Root value is the last segment of the invoices path, e.g. "D:\Data\Invoices" gives
        ' "Invoices"; with no backslash LastIndexOf returns -1 and the whole string is used. This
        ' value starts every node's ValuePath.
        tn.Value = fs_InvoiceDir.Substring(fs_InvoiceDir.LastIndexOf("\") + 1, fs_InvoiceDir.Length - (fs_InvoiceDir.LastIndexOf("\") + 1))
        tn.SelectAction = TreeNodeSelectAction.SelectExpand
        tv.Nodes.Add(tn)

        Try

            Dim DirectoryName As String = ""
            ' Returns full paths of the immediate subfolders only.
            Dim arrDir() As String = Directory.GetDirectories(fs_InvoiceDir)
            If Session("Mode") = "HOST" Then
                Dim gs_CustomInvoicesPath As String = Session("gs_CustomInvoicesPath")
                Dim arrDir1() As String = Directory.GetDirectories(gs_CustomInvoicesPath)

                For Each Dir As String In arrDir1
                    If Dir.EndsWith("Custom Invoices") Then
                        ' Grows the array by one slot and appends, so a matching custom folder is
                        ' listed after the regular folders.
                        ReDim Preserve arrDir(arrDir.Count)
                        arrDir(arrDir.Count - 1) = Dir
                    End If
                Next

            End If

            For Each DirectoryName In arrDir
                Dim tnChild As New TreeNode
                tnChild.SelectAction = TreeNodeSelectAction.SelectExpand
                tnChild.Text = Path.GetFileName(DirectoryName)
                tnChild.Value = Path.GetFileName(DirectoryName)
                tnChild.Expanded = False
                ' Makes the TreeView raise TreeNodePopulate the first time the node is expanded.
                tnChild.PopulateOnDemand = True
                tn.ChildNodes.Add(tnChild)


                If ViewState("FolderName") = Path.GetFileName(DirectoryName) Then
                    tnChild.Selected = True
                    ' The node is selected first because fp_CustomTreeNodePopulate reads
                    ' tv.SelectedNode; PopulateOnDemand is then cleared so expanding it does not
                    ' add the files a second time.
                    fp_CustomTreeNodePopulate()
                    tnChild.Expanded = True
                    tnChild.PopulateOnDemand = False
                End If

            Next


        Catch ex As Exception

        End Try


    End Sub

    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.SelectedNodeChanged

        ' Only file nodes carry ".rpc" in their ValuePath, so clicks on folder nodes change
        ' nothing.
        If tv.SelectedNode.ValuePath.Contains(".rpc") = False Then
            Exit Sub
        End If

        Dim PathStr As String
        PathStr = tv.SelectedNode.ValuePath
        ' ValuePath joins node values with "/", e.g. "Invoices/Standard/A.rpc" becomes
        ' "Invoices/Standard/A.jpg".
        PathStr = PathStr.Replace(".rpc", ".jpg")


        If Session("Mode") = "HOST" Then
            If tv.SelectedNode.Parent.Value = "Custom Invoices" Then
                divInfo.Style.Add("display", "block")
            Else
                divInfo.Style.Add("display", "none")
            End If
        Else
            divInfo.Style.Add("display", "none")
        End If
        ' Decoding turns the "%25" put into file node values by tv_TreeNodePopulate back into "%".
        hdnSelectedInvoiceImage.Value = HttpUtility.UrlDecode(PathStr)

        txtFind.Text = PathStr

    End Sub

    ''' <summary>
    ''' In HOST mode the "Custom Invoices" node is read from gs_CustomInvoicesPath\Custom
    ''' Invoices\&lt;DBID&gt;, not from the invoices path, and the info panel is shown.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.TreeNodeEventArgs) Handles tv.TreeNodePopulate

        fs_InvoiceDir = Session("InvoicesPath")
        Try

            Dim trParent As New TreeNode
            trParent = (e.Node)
            Dim FileName As String
            Dim DirectoryName As String = fs_InvoiceDir + "\" + e.Node.Text
            If Session("Mode") = "HOST" Then
                If DirectoryName.EndsWith("\Custom Invoices") Then
                    DirectoryName = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                    divInfo.Style.Add("display", "block")
                Else
                    divInfo.Style.Add("display", "none")
                End If
            End If

            If Directory.Exists(DirectoryName) Then
                For Each FileName In Directory.GetFiles(DirectoryName & "\", "*.rpc")
                    Dim tn As New TreeNode
                    tn.SelectAction = TreeNodeSelectAction.Select
                    tn.Text = Path.GetFileName(FileName)
                    ' "%" is escaped as "%25" in the value only, and the text keeps the real name;
                    ' tv_SelectedNodeChanged decodes it.
                    tn.Value = Path.GetFileName(FileName.Replace("%", "%25"))
                    tn.PopulateOnDemand = False
                    trParent.ChildNodes.Add(tn)
                Next
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub fp_AddAttributes()

        Dim lsVal As String
        ' Opens the upload page in a fixed-size popup; "return false" stops the button from
        ' posting back.
        lsVal = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?Source=GlobalSettings&Type=" & 22 & "'"
        lsVal = lsVal & ",'FileUpload',"
        lsVal = lsVal & "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=465, "
        lsVal = lsVal & "Height = 225 '); Nwnd.focus();return false;"
        cmdAddInvoice.Attributes.Add("onclick", lsVal)
        lnkAddInvoice.Attributes.Add("onclick", lsVal)

    End Sub

    ''' <summary>
    ''' Mirrors tv_TreeNodePopulate for the folder selected on first load, and also selects the file
    ''' named in ViewState("FileName") and sets the preview path for it.
    ''' </summary>
    Protected Sub fp_CustomTreeNodePopulate()

        fs_InvoiceDir = Session("InvoicesPath")
        Try

            Dim trParent As New TreeNode
            trParent = (tv.SelectedNode)
            Dim FileName As String
            Dim DirectoryName As String = fs_InvoiceDir + "\" + tv.SelectedNode.Text
            If Session("Mode") = "HOST" Then
                If DirectoryName.EndsWith("\Custom Invoices") Then
                    DirectoryName = Session("gs_CustomInvoicesPath") & "\Custom Invoices\" & Session("DBID")
                End If
            End If

            If Directory.Exists(DirectoryName) Then
                For Each FileName In Directory.GetFiles(DirectoryName & "\", "*.rpc")
                    Dim tn As New TreeNode
                    tn.SelectAction = TreeNodeSelectAction.Select
                    tn.Text = Path.GetFileName(FileName)
                    tn.Value = Path.GetFileName(FileName)
                    tn.PopulateOnDemand = False
                    trParent.ChildNodes.Add(tn)

                    ' Empty FileName skips matching; comparison ignores case, so "a.RPC" matches
                    ' "A.rpc".
                    If ViewState("FileName") <> "" AndAlso ViewState("FileName").ToString.ToLower = Path.GetFileName(FileName).ToString.ToLower Then
                        tn.Selected = True

                        If DirectoryName.Contains("\Custom Invoices") Then
                            divInfo.Style.Add("display", "block")
                            Dim PathString As String = tn.ValuePath
                            ' Custom files sit in a per-DBID subfolder, so the DBID is inserted,
                            ' e.g. "Invoices/Custom Invoices/A.rpc" with DBID 42 becomes
                            ' "Invoices/Custom Invoices/42/A.rpc".
                            hdnSelectedInvoiceImage.Value = PathString.Replace("Custom Invoices", "Custom Invoices/" & Session("DBID"))
                        Else
                            divInfo.Style.Add("display", "none")
                            ' Regular templates are previewed through a relative path to the .jpg
                            ' beside the .rpc.
                            hdnSelectedInvoiceImage.Value = "../" & tn.ValuePath.Replace(".rpc", ".jpg")
                        End If

                    End If

                Next
            End If

        Catch ex As Exception

        End Try


    End Sub

    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click

        If tv.SelectedNode Is Nothing Then Exit Sub
        If tv.SelectedNode.ValuePath.Contains(".rpc") = False Then Exit Sub

        ' Names the opener's target field; encoded so it fits inside the single-quoted script
        ' literal.
        Dim lsTextBox As String = HttpUtility.JavaScriptStringEncode(Request.QueryString("pTextBox"))

        ' For regular folders the script writes "Folder\\File.rpc", which is one backslash in
        ' JavaScript; custom invoices use the "[[CIOP]]" token in place of the folder name.
        If tv.SelectedNode.Parent.Value <> "Custom Invoices" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{window.opener.document.getElementById('" & lsTextBox & "').value = '" & tv.SelectedNode.Parent.Value & "\\" & tv.SelectedNode.Value & "';window.opener.document.getElementById('" & lsTextBox & "').focus();window.close();}catch(e){window.close();};</script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{window.opener.document.getElementById('" & lsTextBox & "').value = '[[CIOP]]\\" & tv.SelectedNode.Value & "';window.opener.document.getElementById('" & lsTextBox & "').focus();window.close();}catch(e){window.close();};</script>")
        End If

    End Sub

    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        ' Passing Nothing is fine because cmdOk_Click ignores its arguments.
        cmdOk_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click

        ' Sets the opener's field named by pHdn_ChkTemplateCahnge to 'false' and closes; the catch
        ' still closes the popup if the opener or field is missing.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript> try{window.opener.document.getElementById('" & HttpUtility.JavaScriptStringEncode(Request.QueryString("pHdn_ChkTemplateCahnge")) & "').value='false';window.close();}catch(e){window.close();};</script>")

    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        cmdCancel_Click(Nothing, Nothing)
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

End Class
