Imports System.Data.OleDb
Imports System.Web.UI.WebControls

''' <summary>
''' The time details (Billing/TEDetails.aspx) and expense details (Billing/ExpDetails.aspx) that the manual invoice
''' opens for its project: the entries it holds for the invoice (status 'L' under its session GUID in BRID), each
''' ticked while it stays on the invoice. Save leaves an unticked entry held as 'N', which the manual invoice releases
''' with the others and, as it then reprocesses nothing, does not load; it then sends the manual invoice back to its
''' ReturnURL, where it takes up the invoice it left.
''' </summary>
Public Class Billing_TEELDetails
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents gridDetails As DataGrid
    Protected WithEvents lnkSave As LinkButton

    Private fb_Expense As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        fb_Expense = Request.FilePath.EndsWith("ExpDetails.aspx", StringComparison.OrdinalIgnoreCase)

        If Not IsPostBack Then
            ' As the manual invoice loads them: non-billable entries only when it shows them.
            Dim ls_SQL As String
            If fb_Expense Then
                ls_SQL = "SELECT ELID AS ID, ELDate AS EntryDate, EmployeeID, ExpID AS ItemID, ELUnits AS Units, ELDescription AS Description, ELBilled AS Status " &
                         "FROM ExpenseLog WHERE BRID = ? AND ProjectID = ? AND ELBilled IN ('L', 'N')"
                If Not CBool(Session("chkNonBilllableItems")) Then ls_SQL &= " AND ELBillable <> 0"
                ls_SQL &= " ORDER BY ELDate"
            Else
                ls_SQL = "SELECT TEID AS ID, TEDate AS EntryDate, EmployeeID, ActivityID AS ItemID, TEHours AS Units, TEDescription AS Description, TEBillStatus AS Status " &
                         "FROM TimeEntry WHERE BRID = ? AND ProjectID = ? AND TEBillStatus IN ('L', 'N')"
                If Not CBool(Session("chkNonBilllableItems")) Then ls_SQL &= " AND TEBill <> 0"
                ls_SQL &= " ORDER BY TEDate"
            End If
            Dim lcmd As New OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            lcmd.Parameters.AddWithValue("@BRID", ff_SessionGUID())
            lcmd.Parameters.AddWithValue("@ProjectID", Session("BR_TEDProjectID").ToString)
            Dim ldt As New DataTable
            Dim lda As New OleDbDataAdapter(lcmd)
            lda.Fill(ldt)
            lda.Dispose()
            lcmd.Dispose()
            gridDetails.DataSource = ldt
            gridDetails.DataBind()
        End If
    End Sub

    Private Function ff_SessionGUID() As Object
        Return If(fb_Expense, Session("ExpDetails_SessionGUID"), Session("TEDetails_SessionGUID"))
    End Function

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Dim lcmd As New OleDbCommand(If(fb_Expense, "UPDATE ExpenseLog SET ELBilled = ? WHERE ELID = ? AND BRID = ?", "UPDATE TimeEntry SET TEBillStatus = ? WHERE TEID = ? AND BRID = ?"),
                                     CType(Session("cnGlobal"), OleDbConnection))
        For Each lItem As DataGridItem In gridDetails.Items
            lcmd.Parameters.Clear()
            lcmd.Parameters.AddWithValue("@Status", If(CType(lItem.FindControl("chkInclude"), CheckBox).Checked, "L", "N"))
            lcmd.Parameters.AddWithValue("@ID", gridDetails.DataKeys(lItem.ItemIndex))
            lcmd.Parameters.AddWithValue("@BRID", ff_SessionGUID())
            lcmd.ExecuteNonQuery()
        Next
        lcmd.Dispose()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_TEELDetails), "MyWin", "<script language=Javascript>try{window.opener.location.href='" &
            HttpUtility.JavaScriptStringEncode(Session("ReturnURL") & "") & "'}catch(e){}; window.close();</script>")
    End Sub
End Class
