' Saves an employee's security settings as one SecurityTable row per module, taken either from
' built-in defaults or from a named template in EmpSecurityTemplate. gp_SaveEmployeeSecurity reads
' the chosen template and the employee ID from session state. It passes each template row to
' ff_setSecuritySettings, which inserts or updates the row for that module. Every query runs on
' the session connection cnGlobal, so it must be open before these methods are called. Module 0 is
' handled differently: its first pipe-separated field is kept from the employee's existing row
' rather than taken from the template.
Imports Microsoft.VisualBasic
Imports System.Web.Mail
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Partial Public Class Vendor_VendorEdit
    Inherits System.Web.UI.Page

    Sub gp_SaveEmployeeSecurity()
        'Check if default security then assign default security
        If Session("ddEmpSecurity") = "Default" Then
            fp_AssignSecurityDefaults(Session("txtEmpID").ToString)
            Exit Sub
        End If

        Dim lnRow As Integer
        Dim lsSQL As String = String.Empty
        Dim lsErrorString As String = String.Empty
        Dim lcmdTemp As OleDbCommand = Nothing
        Dim lstrResult As String = String.Empty
        Dim ldt As New DataTable
        Dim loDataAdapter As OleDbDataAdapter = Nothing

        Dim lstrArr() As String
        Dim lstrAccessRights As String = String.Empty
        Dim lstrModuleSettings As String
        Try
            'Get Earlier Report Access settings
            lsSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
            lcmdTemp = New OleDbCommand(lsSQL, Session("cnGlobal"))
            lcmdTemp.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID").ToString)
            ' Appending an empty string turns a missing row into an empty string, so the Trim
            ' check below works without a null test.
            lstrAccessRights = lcmdTemp.ExecuteScalar() & ""
            ' Only the first field is kept: an existing value "ABC|1|0" leaves "ABC|". With no
            ' existing row, the encrypted employee ID becomes the first field.
            If lstrAccessRights.Trim = "" Then
                lstrAccessRights = DoEncrypt(Session("txtEmpID").ToString) & "|"
            Else
                lstrArr = Split(lstrAccessRights, "|")
                lstrAccessRights = lstrArr(0) & "|"
            End If

            lsSQL = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName=?;"
            loDataAdapter = New OleDbDataAdapter(lsSQL, CType(Session("cnGlobal"), OleDbConnection))
            loDataAdapter.SelectCommand.Parameters.AddWithValue("@SettingName", Session("ddEmpSecurity") & "")
            loDataAdapter.Fill(ldt)
            For lnRow = 0 To ldt.Rows.Count - 1
                If CShort(ldt.Rows(lnRow).Item(0)) = 0 Then
                    lstrModuleSettings = ldt.Rows(lnRow).Item(1) & ""
                    ' Drops the template's own first field, so template "T|1|0" gives "1|0" and
                    ' the stored result is "ABC|1|0". Without a pipe, IndexOf returns -1 and the
                    ' whole value is kept.
                    lstrModuleSettings = lstrModuleSettings.Substring(lstrModuleSettings.IndexOf("|") + 1)
                    lstrResult = lstrAccessRights & lstrModuleSettings & ""
                Else
                    lstrResult = ldt.Rows(lnRow).Item(1) & ""
                End If
                ' A failed write stops the loop, so modules already written keep their new
                ' settings and the later modules keep their old ones.
                If ff_setSecuritySettings(ldt.Rows(lnRow).Item(0), Session("txtEmpID").ToString, lstrResult, lsErrorString) <> 0 Then
                    Throw New Exception(lsErrorString)
                End If
            Next
        Catch loEx As Exception
            Throw
        Finally
            If loDataAdapter IsNot Nothing Then loDataAdapter.Dispose()
            loDataAdapter = Nothing

            ldt.Dispose()
            ldt = Nothing

            If lcmdTemp IsNot Nothing Then lcmdTemp.Dispose()
            lcmdTemp = Nothing

            ' This runs even when an exception is rethrown, so LastEmpSecurity records the
            ' attempted template whether or not the save succeeded.
            Session("LastEmpSecurity") = Session("ddEmpSecurity")
        End Try
    End Sub

    Public Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        Dim lnCount As Integer
        Dim lstrSecuritySettings As String
        Dim lstrStatus As String
        lstrStatus = String.Empty
        lstrSecuritySettings = String.Empty
        ' Writes modules 0 through 73, which is 74 rows. The status from each write is discarded,
        ' so failures here are not reported.
        For lnCount = 0 To 73
            lstrSecuritySettings = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", lnCount)
            ff_setSecuritySettings(lnCount, ls_EmpID, lstrSecuritySettings, lstrStatus)
        Next
    End Sub

    ''' <summary>
    ''' Inserts or updates one SecurityTable row. It returns 0 on success, or 1 with strErrMsg set
    ''' to the exception message and stack trace.
    ''' </summary>
    Public Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        Dim cmdUpdateTemp As OleDbCommand = Nothing
        Dim lrdrTemp As OleDbDataReader = Nothing
        Dim strSQL As String = String.Empty
        Dim strInsert As String = String.Empty
        Dim strUpdate As String = String.Empty
        ' Settings are always stored with a trailing pipe, so "1|0" is saved as "1|0|".
        If strSettings.EndsWith("|") = False Then strSettings &= "|"

        strSQL = "Select * from SecurityTable where ModuleID="
        ' moduleID is an Integer, so it is concatenated into the SQL text; only the employee ID
        ' and the settings are passed as parameters.
        strSQL &= moduleID
        strSQL &= " and EmployeeId=?"

        strInsert = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values("
        strInsert &= moduleID & ","
        strInsert &= "?,"
        strInsert &= "?)"

        strUpdate = "Update SecurityTable set Settings="
        strUpdate &= "? where EmployeeId="
        strUpdate &= "? and ModuleID="
        strUpdate &= moduleID & ""

        Try
            cmdUpdateTemp = New OleDbCommand(strSQL, Session("cnGlobal"))
            cmdUpdateTemp.Parameters.AddWithValue("@EmployeeId", EmpId)
            lrdrTemp = cmdUpdateTemp.ExecuteReader
            If lrdrTemp.Read = True Then
                ' The reader must be closed before the same command and connection can run the
                ' update.
                lrdrTemp.Close()
                cmdUpdateTemp.CommandText = strUpdate
                cmdUpdateTemp.Parameters.Clear()
                ' OleDb binds ? markers by position, not by name, so parameters must follow the
                ' marker order: settings then employee here, and employee then settings for the
                ' insert.
                cmdUpdateTemp.Parameters.AddWithValue("@Settings", strSettings)
                cmdUpdateTemp.Parameters.AddWithValue("@EmployeeId", EmpId)
                Try
                    cmdUpdateTemp.ExecuteNonQuery()
                    ff_setSecuritySettings = 0
                Catch e As Exception
                    ff_setSecuritySettings = 1
                    strErrMsg = e.Message & vbNewLine & "(" & e.StackTrace & ")" & vbNewLine
                End Try
            Else
                lrdrTemp.Close()
                cmdUpdateTemp.CommandText = strInsert
                cmdUpdateTemp.Parameters.Clear()
                cmdUpdateTemp.Parameters.AddWithValue("@EmployeeID", EmpId)
                cmdUpdateTemp.Parameters.AddWithValue("@Settings", strSettings)
                Try
                    cmdUpdateTemp.ExecuteNonQuery()
                    ff_setSecuritySettings = 0
                Catch e As Exception
                    ff_setSecuritySettings = 1
                    strErrMsg = e.Message & vbNewLine & "(" & e.StackTrace & ")" & vbNewLine
                End Try
            End If
            cmdUpdateTemp.Dispose()
            cmdUpdateTemp = Nothing
        Catch e As Exception
            strErrMsg = e.Message & vbNewLine & "(" & e.StackTrace & ")" & vbNewLine
            Return 1
        Finally
            If lrdrTemp Is Nothing = False Then lrdrTemp.Close()
            If cmdUpdateTemp Is Nothing = False Then cmdUpdateTemp.Dispose()
        End Try
    End Function
End Class
