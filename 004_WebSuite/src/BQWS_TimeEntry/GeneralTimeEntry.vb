Imports System.Data.OleDb

Namespace BQWS_TimeEntry
    ''' <summary>Hour and start/stop-time conversions of the time entry class.</summary>
    Public Class GeneralTimeEntry
        Private ReadOnly _Connection As OleDbConnection

        Public Sub New(ByVal Connection As OleDbConnection)
            _Connection = Connection
        End Sub

        ''' <summary>Hours put up onto the next multiple of the minimum time increment (e.g. 1.1 at 0.25 gives 1.25).</summary>
        Public Shared Function RedoHours(ByVal pHours As Double, ByVal pMinTimeIncr As Double) As Double
            If pMinTimeIncr <= 0 Then Return pHours
            Dim steps As Double = Math.Ceiling(Math.Round(Math.Abs(pHours) / pMinTimeIncr, 6))
            Return Math.Sign(pHours) * Math.Round(steps * pMinTimeIncr, 6)
        End Function

        ''' <summary>Slot value of a clock time ("h:mm:ss tt"), as the module's gf_TimeSlotValue stores start and stop times.</summary>
        Public Shared Function GetTimeSlotValue(ByVal pTime As String, ByVal pMinTimeIncr As String, ByVal pSSTimeIncr As String) As Integer
            Return gf_TimeSlotValue(pTime, pMinTimeIncr)
        End Function

        ''' <summary>Clock time of a stored slot value (the inverse of gf_TimeSlotValue: 75 per hour, 25 per 25 minutes), on today's date.</summary>
        Public Function ConvertToTimeFormat(ByVal pSlotValue As Object) As DateTime
            Dim value As Integer = CInt(Val(pSlotValue & ""))
            Return Today.AddHours(value \ 75).AddMinutes(((value Mod 75) \ 25) * 25)
        End Function
    End Class
End Namespace
