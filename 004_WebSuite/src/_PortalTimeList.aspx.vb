' Serves a paged list as JSON to the caller. The first request has no PageNumber: the list is
' built from the request, sorted by the user's saved grid sort setting and stored in session as
' ListTble. Later requests with a PageNumber reuse that stored table, so the row order stays the
' same across pages. Each response is a JSON array. Its first object holds CustomString and
' PageData, and each later object holds one row of the requested page.
Imports System.Data.OleDb
Imports System.Web
Imports Microsoft.VisualBasic
Partial Public Class ListHandler
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Compared with "Project" to decide whether a client-prefixed ID sort is kept as it is.
    ''' </summary>
    Dim strVal As String = String.Empty
    ''' <summary>
    ''' Rows per page, used both for the page count and for the row window.
    ''' </summary>
    Dim PageSize As Integer = 30
    Dim RUD_EmpMNGR As Boolean = True
    Dim TERUDNUrTEs As Boolean = True
    Dim curr_EmpID As String = String.Empty
    Dim status As Boolean = True
    Dim curr_ProjID As String = String.Empty
    Dim curr_SortOrder As String = String.Empty
    Dim curr_Filterlist As String = String.Empty
    Dim projectcontrol As Boolean = False
    Dim clientRule As Boolean = True
    Dim filtersON As Boolean = False
    Dim reqtextbxName As String = String.Empty
    Dim ClientProjects As Boolean = False
    Dim ClntID As String = String.Empty
    Dim Reqfrm As String = String.Empty
    Dim SkipEmployeeControl As Boolean = True
    Dim MIProjstatus As Boolean = False
    Dim ShowSupervisor As Boolean = False
    Dim PConEcSecurity As Boolean = False
    ''' <summary>
    ''' False means each request gets a new handler instance, so the fields above start fresh every
    ''' time.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

    Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim lstDT As DataTable
        Dim dataView As New DataView()
        Dim result As String
        Dim _pageNumber As Integer = 1
        If Not context.Request("PageNumber") = "" Then
            lstDT = ff_GetNextPage(context.Request("PageNumber"))
            _pageNumber = context.Request("PageNumber")
        Else
            ' Only this branch sorts the table and stores it in session; page requests depend on
            ' it having run first.
            lstDT = ff_ParseRequest(context)
            If Not (lstDT Is Nothing) Then
                If (lstDT.Rows.Count > 0) Then
                    Dim _sortOrder As String = ""
                    _sortOrder = mdlGProc.gf_GetSettings(CType(context.Session("cnGlobal"), OleDbConnection), "FrmList_GRID_SORTFLD", "ID ASC", True, context.Session("gs_UserID").ToUpper)
                    ' For lists other than Project, a sort on the client-labelled ID becomes a
                    ' plain ID sort. For example, label "Client" with "ClientID DESC" becomes "ID
                    ' DESC".
                    If (Not strVal = "Project" AndAlso (_sortOrder = context.Session("Client_CustomLabel") & "ID ASC" Or _sortOrder = context.Session("Client_CustomLabel") & "ID DESC")) Then
                        _sortOrder = If(_sortOrder.EndsWith("DESC"), "ID DESC", "ID ASC")
                    End If
                    context.Session("TLIST_LastSortOrder") = IIf(_sortOrder.Contains("ASC"), "ASC", "DESC")
                    dataView = lstDT.DefaultView
                    ' The column name is the sort text without ASC/DESC. If the table lacks that
                    ' column, the sort falls back to ID ascending.
                    If (Not lstDT.Columns.Contains(_sortOrder.Replace("ASC", "").Replace("DESC", "").Trim())) Then
                        dataView.Sort = "ID ASC"
                    Else
                        dataView.Sort = _sortOrder
                    End If
                    ' ToTable puts the rows in the view's sorted order, so the stored table keeps
                    ' that order for later pages.
                    lstDT = dataView.ToTable
                    context.Session("ListTble") = lstDT
                End If
            End If
        End If
        If Not (lstDT Is Nothing) Then
            If (lstDT.Rows.Count > 0) Then
                Dim writer = New Jayrock.Json.JsonTextWriter(context.Response.Output)
                result = "&quot;" & context.Session("TxtBox") + "&quot;,&quot;" + context.Session("ViewBy") & "&quot;,"
                writer.WriteStartArray()
                writer.WriteStartObject()
                writer.WriteMember("CustomString")
                writer.WriteValue(result)
                ' Ceiling division: 65 rows give 65 \ 30 = 2, and the remainder 5 adds one page,
                ' making 3.
                Dim _totalPageCount As Integer = (lstDT.Rows.Count \ PageSize)
                If (lstDT.Rows.Count Mod PageSize > 0) Then
                    _totalPageCount += 1
                End If
                writer.WriteMember("PageData")
                ' Reports the requested page number even when an out-of-range page was reset to
                ' the first rows below.
                writer.WriteValue(_totalPageCount & "," & _pageNumber)
                writer.WriteEndObject()
                ' Page 3 starts at row 60, and UCount 89 is clamped to 64 for 65 rows.
                Dim Lcount As Integer = PageSize * (_pageNumber - 1)
                If (Lcount >= lstDT.Rows.Count) Then
                    Lcount = 0
                End If
                Dim UCount As Integer = Lcount + PageSize - 1
                If (UCount >= lstDT.Rows.Count) Then
                    UCount = lstDT.Rows.Count - 1
                End If
                For rowITEM As Short = Lcount To UCount
                    writer.WriteStartObject()
                    For ColITEM As Short = 0 To lstDT.Columns.Count - 1
                        Dim ColumnName As String = lstDT.Columns(ColITEM).ColumnName
                        writer.WriteMember(ColumnName)
                        Dim value As String
                        ' DBNull cells are written as empty strings, so every row object carries
                        ' every column.
                        If (Not IsDBNull(lstDT.Rows(rowITEM)(ColumnName))) Then
                            value = lstDT.Rows(rowITEM)(ColumnName)
                        Else
                            value = String.Empty
                        End If
                        writer.WriteValue(value)
                    Next
                    writer.WriteEndObject()
                Next
                writer.WriteEndArray()
            End If
        End If
    End Sub

    Private Function ff_GetNextPage(ByVal pPageNumber) As DataTable
        Dim dt As DataTable = Nothing
        ' If the session lookup or cast throws, Nothing is returned and ProcessRequest writes no
        ' output.
        Try
            ' Page 1's sorted table: the later pages go on in its order, whatever list it holds.
            dt = CType(HttpContext.Current.Session("ListTble"), DataTable)
        Catch ex As Exception
        End Try
        Return dt
    End Function
End Class
