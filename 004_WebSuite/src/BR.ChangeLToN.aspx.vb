' Reverts a billing run tied to the current session. Time entries and expense log rows whose
' status is 'L' go back to 'N', and then every row's link to the run is cleared. All four
' statements reuse one command on the session's shared connection, and the run is identified by
' the GUID stored in Session("BR_SessionGUID").
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Imports System
Imports System.Data
Imports System.Web.UI.WebControls.WebControl
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class br
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs four UPDATEs in a fixed order: the status resets for TimeEntry and ExpenseLog first,
    ''' then the BRID clears for each table.
    ''' </summary>
    Private Sub fp_ChangeLtoN()
        Dim l_cmCommand As System.Data.OleDb.OleDbCommand = New System.Data.OleDb.OleDbCommand()
        Dim ls_SQL As String
        Dim ll_recs As Long
        Dim ll_recsEL As Long

        Try

            With l_cmCommand
                .CommandType = CommandType.Text
                ' The connection belongs to the session, so only the command is disposed here and
                ' the connection stays open.
                .Connection = Session("cnGlobal")
                ls_SQL = "UPDATE TimeEntry SET TEBillStatus = 'N' "
                ls_SQL = ls_SQL & "WHERE (TEBillStatus = 'L')"
                ' Jet needs a {guid {...}} literal, while other providers compare BRID to the text
                ' '{...}' with the braces kept inside the quotes.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ls_SQL = ls_SQL & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        ls_SQL = ls_SQL & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select
                .CommandText = ls_SQL
                ll_recs = .ExecuteNonQuery()

                ls_SQL = "UPDATE ExpenseLog SET ELBilled = 'N' "
                ls_SQL = ls_SQL & "WHERE (ELBilled = 'L')"
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ls_SQL = ls_SQL & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        ls_SQL = ls_SQL & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select
                .CommandText = ls_SQL
                ll_recsEL = .ExecuteNonQuery()

                ' This must run after the status reset, because that reset finds its rows by BRID
                ' and would match nothing once BRID is NULL.
                ls_SQL = "UPDATE TimeEntry SET BRID = NULL "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ls_SQL = ls_SQL & " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        ls_SQL = ls_SQL & " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select
                .CommandText = ls_SQL
                ll_recsEL = .ExecuteNonQuery()

                ls_SQL = "UPDATE ExpenseLog SET BRID = NULL "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ls_SQL = ls_SQL & " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        ls_SQL = ls_SQL & " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select
                .CommandText = ls_SQL
                ll_recsEL = .ExecuteNonQuery()
            End With
        Catch ex As Exception
            Throw
        Finally
            ' Disposing the command does not undo any UPDATE that already ran, since no
            ' transaction wraps the four statements.
            l_cmCommand.Dispose()
        End Try

    End Sub

End Class
