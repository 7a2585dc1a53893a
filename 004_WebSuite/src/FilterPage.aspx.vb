Imports System.Data.OleDb
Imports System.Web.UI.WebControls
''' <summary>
''' The client, employee, activity and expense filters (Filters/FilterPageClient.aspx, FilterPageEmployee.aspx,
''' FilterPageActivity.aspx, FilterPageExpense.aspx: one view each, the kind taken from the view's name), as
''' FilterPaeProjectBI is the project filter: the records of the kind's pick list, ticked where the user's
''' filter list (CLIENT_FILTERS, EMP_FILTERS, ACTIVITY_FILTERS, EXPENSE_FILTERS: 'ID1','ID2') holds them.
''' Save stores the ticked ones there, where the screens and pick lists read it; Return goes back to
''' Session("ReturnURL"), or closes the pop-up and refreshes its opener with Control_ID, as the project filter does.
''' </summary>
Public Class FilterPage
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Label1 As Label
    Protected WithEvents Label2 As Label
    Protected WithEvents chkFilterList As CheckBoxList
    Protected WithEvents lnkSaveFilters As LinkButton
    Protected WithEvents LinkReturn As LinkButton

    ' The kind's pick list (ff_Build_ddTables), its filter setting and its caption.
    Private Function fp_Kind() As String()
        Select Case IO.Path.GetFileNameWithoutExtension(Request.Path).ToUpper
            Case "FILTERPAGECLIENT" : Return {"CLIENT", "CLIENT_FILTERS", "Client"}
            Case "FILTERPAGEACTIVITY" : Return {"ACTIVITY", "ACTIVITY_FILTERS", "Activity"}
            Case "FILTERPAGEEXPENSE" : Return {"EXPENSE", "EXPENSE_FILTERS", "Expense"}
            Case Else : Return {"EMPVEN", "EMP_FILTERS", Session("gs_Employee_CusLabels_0") & ""}
        End Select
    End Function

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Session.Item("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        Dim kind As String() = fp_Kind()
        Label1.Text = kind(2) & " Filters"
        If Page.IsPostBack Then Exit Sub

        Dim cn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
        Dim ls_Filters As String = gf_GetSettings(cn, kind(1), "", True, UCase(Session("gs_UserID")))
        Dim dt As DataTable = ff_Build_ddTables(kind(0), False, UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), Session("gs_DataProvider") & "", cn, "", "")
        If dt Is Nothing Then Exit Sub
        dt.DefaultView.Sort = "ID"
        For Each row As DataRowView In dt.DefaultView
            ' "code |. description": the code is what the filter list holds, quoted.
            Dim item As New ListItem(row("ID").ToString, Split(row("ID").ToString, " |. ")(0))
            item.Selected = ls_Filters.IndexOf("'" & item.Value.Replace("'", "''") & "'") >= 0
            chkFilterList.Items.Add(item)
        Next
    End Sub

    Private Sub lnkSaveFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSaveFilters.Click
        Dim ls_Filters As New List(Of String)
        For Each item As ListItem In chkFilterList.Items
            If item.Selected Then ls_Filters.Add("'" & item.Value.Replace("'", "''") & "'")
        Next
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), fp_Kind()(1), String.Join(",", ls_Filters), True, UCase(Session("gs_UserID")))
        Label2.Text = " Changes Applied Successfully"
    End Sub

    Private Sub LinkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        If Session.Item("ReturnURL") <> "" Then
            Response.Redirect("../" & Session.Item("ReturnURL"), False)
        Else
            Session.Item("FromFilterPage") = "True"
            Session.Item("Control_ID") = Request.QueryString("Control_ID") & ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(FilterPage), "Close", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")
        End If
    End Sub
End Class
