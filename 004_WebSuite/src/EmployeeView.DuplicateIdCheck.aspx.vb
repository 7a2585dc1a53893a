' Checks whether the employee ID in session key txtEmpID already exists in the Employee table,
' using the OleDb connection in session key cnGlobal. On a match it queues a browser alert, calls
' fp_ClickNew and returns True.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.DataVisualization
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.Image
Imports System.Web.HttpServerUtility



Partial Class Employee_EmployeeView
    Inherits System.Web.UI.Page

#Region " Functions "

    Private Function ff_IsDuplicateEmployeeID(ByVal NewEmpID As String) As Boolean
        Dim SQLstmt As String
        Dim cmdQuery As OleDbCommand

        ' OleDb binds ? markers by position, so the two parameters below fill them in order: first
        ' the upper-cased, trimmed ID, then the trimmed ID as typed. For example, "ab12" matches
        ' either AB12 or ab12.
        SQLstmt = "SELECT Count(*) FROM Employee WHERE EmployeeID=? OR EmployeeID=?"
        cmdQuery = New OleDbCommand(SQLstmt, Session("cnGlobal"))
        cmdQuery.Parameters.AddWithValue("?", Trim(Session("txtEmpID").ToUpper))
        cmdQuery.Parameters.AddWithValue("?", Trim(Session("txtEmpID")))

        Try
            ' Any count above zero is treated as a duplicate.
            If cmdQuery.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Employee ID. Employee ID must be a unique value.'); </script>")

                fp_ClickNew()
                Return True

            Else
                Return False
            End If

        Catch ex As Exception
            Throw

        Finally
            cmdQuery.Dispose()
            cmdQuery = Nothing
            SQLstmt = Nothing
        End Try

    End Function

#End Region


End Class
