' Looks up one column of a row found by key and reduces it to a flag: "0" stays "0" and any other
' value becomes "-1".
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, _
    ByVal pID As String, ByVal value As String) As String

        Dim SQL As String


        Try
            Dim Value_Renamed As String
            SQL = ""

            ' Single quotes in the key are doubled so the key stays inside its string literal.
            SQL = "Select " & returnField & " from " & tbl & " where " & _
            pID & "='" & Replace(value, "'", "''") & "'"


            Value_Renamed = mdlGProc.gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))
            If Not Value_Renamed = "0" Then
                Value_Renamed = -1
            End If
            ' If anything above throws, the error is caught and Nothing is returned.
            fp_getBillableStatus = Value_Renamed

        Catch ex As Exception

        End Try

    End Function


End Class
