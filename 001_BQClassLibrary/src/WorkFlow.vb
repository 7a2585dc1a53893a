' Gathers one workflow step and records it over the connection passed to the constructor.
' SaveWorkflow first turns placeholder recipients into a real ID, then writes the step, and only
' after a successful write updates the linked entry. Results come back as status text rather than
' exceptions.
Imports System.Data.SqlClient

Public Class WorkFlow

    Public Property LinkedRecordID As String
    Public Property EntryType As Integer
    Public Property WorkFlowAction As String
        Get
            Return _workFlowAction
        End Get
        Set(value As String)
            _workFlowAction = value
        End Set
    End Property
    Public Property ActionBy As String = String.Empty
    Public Property SentTo As String
    Public Property Notes As String = String.Empty
    Public Property WorkFlowType As String

    Private _workFlowAction As Integer
    Private _Connection As SqlConnection = Nothing
    Public Property EmployeeID As String

    Public Sub New(ByVal Connection As SqlConnection)
        _Connection = Connection
    End Sub


    Public Function SaveWorkflow() As String

        Try
            ' An empty recipient defaults to the "[[My Manager]]" placeholder, so it is then
            ' resolved like the others.
            If String.IsNullOrEmpty(_sentTo) Then _sentTo = "[[My Manager]]"
            ' Only these three placeholders are resolved through gp_GetSubmitToID. Any other value
            ' is written as the recipient unchanged.
            If _sentTo.Equals("[[My Manager]]") Or _sentTo.Equals("[[Client Manager]]") Or _sentTo.Equals("[[Project Manager]]") Then
                _sentTo = gp_GetSubmitToID(_sentTo, _employeeID, _linkedRecordID, _entryType, _Connection)
            End If
            ' The linked entry is updated only when gf_WriteToWorkFlow returns True.
            If gf_WriteToWorkFlow(_linkedRecordID, _entryType, _workFlowAction, _employeeID, _sentTo, _notes, _workFlowType, Nothing, Nothing, "", -1, Nothing, _Connection) Then
                gf_UpdateTEELFromWorkFlow(_linkedRecordID, _entryType, _workFlowAction, _sentTo, _Connection)
                Return "Success"

            Else
                Return "Error in inserting data in WorkFlow"

            End If
        Catch ex As Exception
            ' Exceptions are returned as text, so callers must compare the result with "Success".
            Return "Error in inserting data in WorkFlow. Error: " & ex.Message
        End Try

    End Function

End Class
