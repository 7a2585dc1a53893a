' Narrows a project-list SQL query to certain project owners. If dsetEmpMgr has rows with nonzero
' SEL, it limits Project.EmployeeID to their IDs. Otherwise it limits the query to the session
' user, unless that user is SUPERVISOR. The condition goes right after " WHERE " or, if the query
' has none, is appended to the end.
#Region "IMPORTS"

Imports System.Data
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports WebSuite.CommonFunctions

#End Region

Partial Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page

#Region "Variables"

#End Region

#Region "Department Filter"

    ''' <summary>
    ''' Rewrites the caller's query in place. pstrSQL is assigned only as each branch's last step,
    ''' so any error leaves it unchanged and is thrown to the caller.
    ''' </summary>
    Private Sub fp_ManagerFilterString(ByRef pstrSQL As String)
        Dim strSQL As String
        Dim x As Integer
        Try
            '---- Only Display Records Assigned to Employees in Department ----
            If dsetEmpMgr.Tables.Count <> 0 AndAlso
                dsetEmpMgr.Tables(0).Select("SEL <> 0 ").Length > 0 Then

                strSQL = "("
                For x = 0 To dsetEmpMgr.Tables(0).Select("SEL <> 0 ").Length - 1
                    ' Single quotes in each ID are doubled so they stay inside the SQL string
                    ' literal.
                    strSQL = strSQL & "Project.EmployeeID='" & dsetEmpMgr.Tables(0).Select("SEL <> 0 ")(x)("ID").ToString.Replace("'", "''") & "' OR "
                Next
                ' With selected IDs A and B this gives "(Project.EmployeeID='A' OR
                ' Project.EmployeeID='B')" once the closing parenthesis is added.
                strSQL = strSQL.Remove(strSQL.LastIndexOf(" OR "))
                strSQL = strSQL & ")"

                If pstrSQL.ToUpper.Contains(" WHERE ") Then
                    ' The case-insensitive Replace puts the filter first and joins the existing
                    ' conditions to it with AND.
                    pstrSQL = Replace(pstrSQL, " WHERE ", " WHERE " & strSQL & " AND ", Compare:=CompareMethod.Text)
                Else
                    pstrSQL = pstrSQL & strSQL
                End If

            ElseIf Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                ' The check above uppercases the ID, so any casing of SUPERVISOR skips this
                ' filter.
                strSQL = " Project.EmployeeID='" & CStr(Session("gs_UserID")).Replace("'", "''") & "'"

                If pstrSQL.ToUpper.Contains(" WHERE ") Then
                    pstrSQL = Replace(pstrSQL, " WHERE ", " WHERE " & strSQL & " AND ", Compare:=CompareMethod.Text)
                Else
                    pstrSQL = pstrSQL & strSQL
                End If

            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

End Class
