Imports System.Data.OleDb
Imports System.Web.UI.WebControls

''' <summary>
''' The memorized invoices due for the signed-in user, which Home opens at sign-in when it counts any and the memorized
''' invoices screen opens from Invoice. A schedule is due as Home counts it: it is the user's, active, of an active
''' project (through its invoice, its retainer or directly), its next date (the start plus the days processed) has
''' come, and it has not run out (never expires, the next date is not after the end date, or fewer days are processed
''' than it repeats for).
''' </summary>
Public Class Billing_MemorizedInvoicesList
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents gridDue As GridView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_MemorizedInvoice") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Dim lcmd As New OleDbCommand("SELECT RecurringName, Description, Frequency, StartDate, ProcessCounter, RecurOption, RecurValue " &
            "FROM RecurringSchedules WHERE IsInActive = 0 AND ProcessCounter >= 0 AND StartDate IS NOT NULL AND EmployeeID = ? AND (" &
            "TransactionID IN (SELECT TransactionTable.TransactionID FROM TransactionTable INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE Project.ProjectStatus = 'Active') OR " &
            "TransactionID IN (SELECT RetainerHistory.TransactionID FROM RetainerHistory INNER JOIN Project ON RetainerHistory.ProjectID = Project.ProjectID WHERE Project.ProjectStatus = 'Active') OR " &
            "ProjectID IN (SELECT ProjectID FROM Project WHERE ProjectStatus = 'Active')) ORDER BY StartDate", CType(Session("cnGlobal"), OleDbConnection))
        lcmd.Parameters.AddWithValue("@EmployeeID", Session("gs_UserID").ToString)
        Dim ldt As New DataTable
        Dim lda As New OleDbDataAdapter(lcmd)
        lda.Fill(ldt)
        lda.Dispose()
        lcmd.Dispose()

        ' The end date (option 2) is a day number; the repeat (option 3) a count of days from the start.
        ldt.Columns.Add("NextDate", GetType(Date))
        For Each ldr As DataRow In ldt.Select()
            Dim ldtNext As Date = CDate(ldr("StartDate")).AddDays(Val(ldr("ProcessCounter") & ""))
            Dim lnValue As Double = Val(ldr("RecurValue") & "")
            Dim lbLive As Boolean
            Select Case Val(ldr("RecurOption") & "")
                Case 1 : lbLive = True
                Case 2 : lbLive = ldtNext <= Date.FromOADate(lnValue)
                Case 3 : lbLive = Val(ldr("ProcessCounter") & "") < lnValue
            End Select
            If lbLive AndAlso ldtNext <= Today Then ldr("NextDate") = ldtNext Else ldr.Delete()
        Next

        gridDue.DataSource = ldt
        gridDue.DataBind()
    End Sub
End Class
