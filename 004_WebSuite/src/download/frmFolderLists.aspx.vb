' Lists every file in the folder that holds this page and binds the resulting FileInfo objects to
' filegrid. Subfolders are not listed.
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO

Namespace download
Public Class frmFolderLists
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim min As ArrayList = New ArrayList()
        ' Server.MapPath(".") resolves to the physical folder of the current request. GetFiles
        ' returns only files at that top level.
        Dim filelist() As String = Directory.GetFiles(Server.MapPath("."), "*.*")
        For intIndex As Integer = 0 To filelist.Length - 1
            Dim finfo As FileInfo = New FileInfo(filelist(intIndex))
            min.Add(finfo)
        Next
        ' Binding FileInfo objects lets the grid's columns use properties such as Name, Length or
        ' LastWriteTime.
        filegrid.DataSource = min
        filegrid.DataBind()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()

    End Sub


End Class
End Namespace
