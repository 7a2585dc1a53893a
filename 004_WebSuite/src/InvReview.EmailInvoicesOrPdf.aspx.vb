' Walks the grid's ticked, non-void rows and finds each row's invoice in the session table "dtIR"
' through the hidden Row cell. It picks a report template, then either exports the invoice to a
' PDF file or looks up a recipient address and e-mails it through mdlReports.gp_PrintReportNET. An
' empty result string counts as a success; any other text is collected into one alert shown at the
' end. Session "dtIR", "cnGlobal" (an open OleDb connection) and "InvoicesPath" must be set before
' it runs.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Sends each ticked, not void invoice by e-mail (pMode "EMAIL") to the address pMailTo names
    ''' (Client, Client Manager, Project Manager; "No Preview" and "Other" go to the client), or
    ''' saves it as a file (pMode "PDF") in \BillQuickData\2012\ReportExports\ on the application's
    ''' drive, the folder Mark Printed's message names. With pMarkSent the invoices e-mailed get
    ''' today's LastEmailedOn.
    ''' </summary>
    Private Sub fp_EmailInvoices_OrCreatePDF(ByVal pMarkSent As Boolean, ByVal pMailTo As String, ByVal pMode As String)
        Dim dt As DataTable = Session("dtIR")
        Dim ls_Messages As String = ""
        Dim li_Sent As Integer = 0
        Dim ls_AddressSQL As String
        ' The query is chosen once, before the loop, and the comparison ignores case. Any value
        ' other than the two manager choices, including a misspelled one, falls back to the
        ' client's e-mail.
        Select Case pMailTo.ToUpper
            Case "CLIENT MANAGER"
                ls_AddressSQL = "SELECT Employee.EmpEmail FROM (Employee INNER JOIN Client ON Employee.EmployeeID = Client.EmployeeID) INNER JOIN Project ON Client.ClientID = Project.ClientID WHERE Project.ProjectID = ?"
            Case "PROJECT MANAGER"
                ls_AddressSQL = "SELECT Employee.EmpEmail FROM Employee INNER JOIN Project ON Employee.EmployeeID = Project.EmployeeID WHERE Project.ProjectID = ?"
            Case Else
                ls_AddressSQL = "SELECT Client.ClientEmail FROM Client INNER JOIN Project ON Client.ClientID = Project.ClientID WHERE Project.ProjectID = ?"
        End Select
        For Each lo_Item As DataGridItem In gridIR.Items
            If Not CType(lo_Item.FindControl("chkSelected"), CheckBox).Checked Then Continue For
            If CType(lo_Item.FindControl("chkIsVoid"), CheckBox).Checked Then Continue For
            ' Cell 27 holds the key that matches the table's Row column. Select(...)(0) throws if
            ' no row matches.
            Dim dr As DataRow = dt.Select("Row=" & lo_Item.Cells(27).Text)(0)
            Dim ls_InvNum As String = dr("Inv#") & ""
            Dim ls_Template As String = CType(lo_Item.FindControl("txtInvoiceTemplate"), TextBox).Text.Trim
            ' The template is taken from the row's textbox, then the stored InvFile, then
            ' "<ProjectConType> Invoice.rpc". For example, type "Fixed" gives "Fixed Invoice.rpc".
            If ls_Template = "" Then ls_Template = dr("InvFile") & ""
            If ls_Template = "" Then ls_Template = dr("ProjectConType") & " Invoice.rpc"
            ' Single quotes are doubled so that a number like O'N-1 stays inside the formula's
            ' quoted literal.
            Dim ls_Selection As String = "{TransactionTable.TransactionInvNum} = '" & ls_InvNum.Replace("'", "''") & "'"
            Dim ls_Result As String
            If pMode.ToUpper = "PDF" Then
                ' Only the drive prefix of the page's physical path is kept, up to and including
                ' the colon, so "D:\Web\App" gives "D:". A path with no colon gives an empty
                ' prefix.
                Dim ls_Folder As String = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2012\ReportExports"
                System.IO.Directory.CreateDirectory(ls_Folder)
                ls_Result = mdlReports.gp_PrintReportNET("PDF", Session("InvoicesPath") & "\" & ls_Template, ls_Selection, 0, Nothing, Nothing, "", False, "", False,
                                                         gf_GetInvoiceData(ls_Selection), "", False, False, ls_Folder & "\" & ls_InvNum & ".pdf", Nothing, "", "")
            Else
                Dim ls_Address As String
                Using cmd As New OleDbCommand(ls_AddressSQL, CType(Session("cnGlobal"), OleDbConnection))
                    cmd.Parameters.AddWithValue("?", dr("Project ID") & "")
                    ' Appending "" turns a Nothing or DBNull scalar into an empty string, so an
                    ' unknown project and a blank address both reach the check below.
                    ls_Address = cmd.ExecuteScalar() & ""
                End Using
                If ls_Address = "" Then
                    ls_Result = "No e-mail address for invoice " & ls_InvNum & "."
                Else
                    ' The address, two tabs and the subject "Invoice <number>" travel as one
                    ' argument.
                    ls_Result = mdlReports.gp_PrintReportNET("EMAIL", Session("InvoicesPath") & "\" & ls_Template, ls_Selection, 0, Nothing, Nothing,
                                                             ls_Address & vbTab & vbTab & "Invoice " & ls_InvNum, True, "", False, gf_GetInvoiceData(ls_Selection), "", True, False, "", Nothing, "", "")
                End If
                If ls_Result = "" AndAlso pMarkSent Then
                    Using cmd As New OleDbCommand("UPDATE TransactionTable SET LastEmailedOn = ? WHERE TransactionInvNum = ?", CType(Session("cnGlobal"), OleDbConnection))
                        ' The stored time is the server's current time converted to UTC.
                        cmd.Parameters.AddWithValue("?", TimeZone.CurrentTimeZone.ToUniversalTime(Now()))
                        cmd.Parameters.AddWithValue("?", ls_InvNum)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            End If
            ' "\n" is a literal backslash-n, not a newline, because VB strings have no escapes.
            If ls_Result = "" Then li_Sent += 1 Else ls_Messages &= ls_Result & "\n"
        Next
        ' Nothing sent and no errors means no row qualified: none were ticked, or every ticked row
        ' was void.
        If li_Sent = 0 AndAlso ls_Messages = "" Then ls_Messages = "Please select at least one invoice."
        ' Only e-mail mode reports a success count, so a PDF run with no failures shows no alert.
        If pMode.ToUpper = "EMAIL" AndAlso li_Sent > 0 Then ls_Messages = li_Sent & " invoice(s) e-mailed.\n" & ls_Messages
        If ls_Messages <> "" Then Alert.Show(ls_Messages, "alert")
    End Sub
End Class
