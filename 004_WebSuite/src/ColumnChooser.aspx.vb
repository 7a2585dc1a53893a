Imports System.Data.OleDb
Imports System.Web.UI.WebControls
''' <summary>
''' The column chooser that gp_OpenColumnChooser opens over a grid: a box for each column of
''' Session("ColumnChooserColumns") ("True,False,|,Name,Date,": the columns' shown states, then their headers),
''' ticked where shown. OK stores the ticks as the user's setting "CC" &amp; Session("gridName") with the grid's
''' name between "$" after the "|" ("True,False,|$gridIRIR$,Name,Date,"), the form that
''' gp_SetColumnChooserSettings reads back, and refreshes the calling screen.
''' </summary>
Public Class ColumnChooser
    Inherits System.Web.UI.Page

    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents chkColumns As CheckBoxList
    Protected WithEvents cmdOK As Button

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Session.Item("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Page.IsPostBack Then Exit Sub

        Dim ls_Columns As String() = (Session("ColumnChooserColumns") & "|").Split("|"c)
        Dim ls_Shown As String() = ls_Columns(0).Split(","c)
        Dim ls_Names As String() = ls_Columns(1).Split(","c)
        For i As Integer = 1 To ls_Names.Length - 2
            chkColumns.Items.Add(New ListItem(ls_Names(i)) With {.Selected = ls_Shown(i - 1) = "True"})
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ls_Shown As New StringBuilder, ls_Names As New StringBuilder
        For Each item As ListItem In chkColumns.Items
            ls_Shown.Append(item.Selected.ToString & ",")
            ls_Names.Append(item.Text & ",")
        Next
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CC" & Session("gridName"),
                         ls_Shown.ToString & "|$" & Session("gridName") & "$," & ls_Names.ToString, True, UCase(Session("gs_UserID")))
        Page.ClientScript.RegisterClientScriptBlock(GetType(ColumnChooser), "Close", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){}</script>")
    End Sub
End Class
