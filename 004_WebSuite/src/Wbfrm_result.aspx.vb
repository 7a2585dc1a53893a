' Shows the results of a search whose SQL and criteria were put in session state by the Find page,
' in a pageable, sortable DataGrid. The first load runs the query, binds the grid and caches a
' DataView of the result in session. Paging rebinds from that cached view rather than querying
' again. Sorting queries again, sorts in memory and replaces the cached view, so later paging
' keeps the new order. Row binding turns each data row into a client-side link built from session
' URL parts, and New Search sends the user back to the Find page.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.DBNull
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI


Public Class Wbfrm_result
    Inherits System.Web.UI.Page

#Region "VariableDeclarations"


    ''' <summary>
    ''' Set only on the first load. The paging and sorting handlers use Session("dv_Find") instead,
    ''' because this field is not kept across postbacks.
    ''' </summary>
    Dim dv As DataView

#End Region

#Region "WebFormDesignerCode"
    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The query runs only on the first request. Later postbacks rely on the grid's own state
        ' and the cached session view.
        If Not Page.IsPostBack Then
            cmdPrint.Attributes.Add("onclick", "javascript:PrintMe()")
            Dim rsResults As New DataTable
            Dim sSQL As String = String.Empty
            'Fields to query

            sSQL = Session("sSQl")
            Dim ls_criteria As String = Session("ls_criteria")
            ' The stored SQL, a space, the criteria and a closing semicolon make up the full
            ' statement. The sort handler builds the same statement the same way.
            sSQL = sSQL & " " & ls_criteria & ";"
            rsResults = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 20, Session("MaximumRecords"), True)

            If Not rsResults Is Nothing Then
                ' Shrinks the page to fit a small result. With 7 rows, PageSize becomes 7. With 0
                ' rows, or 20 or more, the grid's configured page size stays.
                If rsResults.Rows.Count > 0 AndAlso rsResults.Rows.Count < 20 Then
                    gridResults.PageSize = rsResults.Rows.Count
                End If
                'for some reason the ID column is not being shown on the data grid, so add it in the first place
                If rsResults.Columns(0).DataType.FullName.ToString = "System.Guid" Then
                    Dim bcID As New BoundColumn
                    bcID.DataField = rsResults.Columns(0).ColumnName
                    bcID.HeaderText = rsResults.Columns(0).ColumnName
                    bcID.Visible = False
                    gridResults.Columns.Add(bcID)
                End If


                dv = New DataView(rsResults)
                gridResults.DataSource = dv
                gridResults.DataBind()

                ' Cached so that PageIndexChanged can rebind without going back to the database.
                Session("dv_Find") = dv
                If rsResults.Rows.Count = 0 Then
                    lblMessage.InnerText = "No matching records were found based on the keyword and selected criteria. Please click on 'New Search'  and type another keyword."
                    lblMessage.Visible = True
                    lblMessage.Style.Add("display", "block")
                    pnlGridResults.Visible = False
                    pnlGridResults.Style.Add("display", "none")
                Else
                    lblMessage.InnerText = ""
                    lblMessage.Visible = False
                    lblMessage.Style.Add("display", "none")
                    pnlGridResults.Visible = True
                    pnlGridResults.Style.Add("display", "block")
                End If
            Else
                ' The query returned no table at all. The grid is cleared and the cached view
                ' removed, so paging has nothing stale to rebind.
                gridResults.DataSource = Nothing
                gridResults.DataBind()
                Session("dv_Find") = Nothing
                lblMessage.InnerText = "No matching records were found based on the keyword and selected criterio. Please click on 'New Search'  and type another keyword."
                lblMessage.Visible = True
                lblMessage.Style.Add("display", "block")
                pnlGridResults.Visible = False
                pnlGridResults.Style.Add("display", "none")
            End If
        End If
    End Sub
    Private Sub lnkNewSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNewSearch.Click
        ' The New Search handler does not read its sender or event arguments, so passing Nothing
        ' for both is enough.
        cmdNewSearch_Click(Nothing, Nothing)
    End Sub
    Protected Sub gridResults_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) _
        Handles gridResults.ItemDataBound


        ' Header, footer and pager rows are skipped; only data rows get click behaviour.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            'if the Find Records were clicked from screens other than Dashboard then,the requestedBy would be empty.
            'and if Find Reocrds were clicked from Dashboard Then the Find_requestedBy Would be 'SV'
            'Where sv=Service Manager Dashboard
            'EL=Escalated Dashboard
            If Not (Session("Find_requestedBy") Is Nothing = False) OrElse _
                (Session("Find_requestedBy") = "SV" Or Session("Find_requestedBy") = "EL") = False Then

                If Not Session("FindURLPart1") Is Nothing Then

                    If Not Session("FindURLPart1") = "" Then
                        If Session("FindURLPart1") = "ClientContactFromFind" Then
                            ' The client-contact target needs two keys, taken from the first two
                            ' cells. Both are URL-encoded, and FindURLPart2 is appended after
                            ' them.
                            e.Item.Attributes.Add("onclick", "javascript: parent.pageLoad('Client/ClientContact.aspx?ClientContactID=" + Server.UrlEncode(e.Item.Cells(0).Text.ToString) + "&cliID=" + Server.UrlEncode(e.Item.Cells(1).Text.ToString) & Session("FindURLPart2"))
                        Else

                            ' Generic case: FindURLPart1, then the URL-encoded first cell, then
                            ' FindURLPart2, joined into the row's onclick script.
                            e.Item.Attributes.Add("onclick", Session("FindURLPart1") & Server.UrlEncode(e.Item.Cells(0).Text.ToString) & Session("FindURLPart2"))
                        End If
                        e.Item.Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub gridResults_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) _
        Handles gridResults.PageIndexChanged
        'Set the CurrentPageInde to the page the user clicked.
        gridResults.CurrentPageIndex = e.NewPageIndex

        'Re-bind the data.
        gridResults.DataSource = CType(Session("dv_Find"), DataView)
        ' Binds the cached view, which holds the last sorted order if a sort has happened.
        gridResults.DataBind()
    End Sub

    Protected Sub cmdNewSearch_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewSearch.Click
        ' Turned off so the Find page opens at the top rather than at this page's scroll position.
        MaintainScrollPositionOnPostBack = False
        If Not Session("Find_requestedBy") Is Nothing Then
            ' Stores the name of the key to keep, so it is carried to the Find page along with the
            ' redirect.
            Session("Find_DoNotKillSession") = "Find_requestedBy"
        End If

        Response.Redirect("Wbfrm_Find.aspx")
    End Sub
    Protected Sub gridResults_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridResults.PreRender
        gp_SpanDataGridFooter(gridResults)
    End Sub
    Protected Sub gridResults_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridResults.SortCommand
        Try
            Dim sortExpression As String
            Dim rsSort As New DataTable
            ' Sorting on the same field again flips the direction. Clicking "Name" twice gives
            ' "Name ASC" and then "Name DESC", and a different field starts again at ASC.
            ' ViewState keeps this per page instance.
            If Me.ViewState("LastSortField_Find") = e.SortExpression.ToString Then
                If Me.ViewState("LastSortOrder_Find") = "ASC" Then
                    sortExpression = e.SortExpression.ToString + " DESC"
                    Me.ViewState("LastSortOrder_Find") = "DESC"
                Else
                    sortExpression = e.SortExpression.ToString + " ASC"
                    Me.ViewState("LastSortOrder_Find") = "ASC"
                End If
            Else

                sortExpression = e.SortExpression.ToString + " ASC"
                Me.ViewState("LastSortOrder_Find") = "ASC"
            End If
            Me.ViewState("LastSortField_Find") = e.SortExpression.ToString
            Dim sSQL As String = Session("sSQl")
            sSQL += " " & Session("ls_criteria") & ";"
            ' Fetches fresh data with the same statement as the first load, using the second
            ' retrieval helper.
            rsSort = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), sSQL)
            rsSort.DefaultView.Sort = sortExpression

            ' ToTable copies the rows in sorted order, so the bound table and the cached view keep
            ' that order without needing a Sort expression.
            rsSort = rsSort.DefaultView.ToTable
            gridResults.DataSource = rsSort
            gridResults.DataBind()
            ' Replaces the first-load view, so later page changes show the sorted rows. The
            ' current page index is not reset here.
            Session("dv_Find") = New DataView(rsSort)

        Catch ex As Exception

        End Try
    End Sub

End Class
