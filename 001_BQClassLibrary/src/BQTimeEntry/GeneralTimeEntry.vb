Imports System.Data.SqlClient

Namespace BQTimeEntry
    ''' <summary>
    ''' Time helpers shared by TimeEntry: hours put on the minimum time increment, and start/stop
    ''' times kept as slot values (hours x 100, e.g. 9:15 AM = 925, 1:30 PM = 1350).
    ''' </summary>
    Public Class GeneralTimeEntry
        Private _Connection As SqlConnection = Nothing

        Public Sub New(ByVal Connection As SqlConnection)
            _Connection = Connection
        End Sub

        ''' <summary>Rounds hours up to the next multiple of the minimum time increment (hours).</summary>
        Public Shared Function RedoHours(ByVal pHours As Double, ByVal pMinTimeIncr As Decimal) As Double
            If pMinTimeIncr <= 0 Then Return pHours
            Dim lSteps As Double = Math.Round(pHours / CDbl(pMinTimeIncr), 6)
            Return Math.Round(Math.Ceiling(lSteps) * CDbl(pMinTimeIncr), 4)
        End Function

        ''' <summary>
        ''' Slot value of a time of day, put on the nearest start/stop increment (minutes; the
        ''' minimum time increment in hours when that is empty).
        ''' </summary>
        Public Shared Function GetTimeSlotValue(ByVal pTime As String, ByVal pMinTimeIncr As String, ByVal pSSTimeIncr As String) As Integer
            Dim lTime As Date = CDate(pTime)
            Dim lIncrMinutes As Double = Val(pSSTimeIncr)
            If lIncrMinutes <= 0 Then lIncrMinutes = Val(pMinTimeIncr) * 60
            Dim lMinutes As Double = lTime.Hour * 60 + lTime.Minute
            If lIncrMinutes > 0 Then lMinutes = Math.Round(lMinutes / lIncrMinutes, MidpointRounding.AwayFromZero) * lIncrMinutes
            Return CInt(Math.Round(lMinutes / 60 * 100))
        End Function

        ''' <summary>Time of day ("h:mm tt") of a slot value.</summary>
        Public Function ConvertToTimeFormat(ByVal pSlotValue As Double) As String
            Dim lMinutes As Integer = CInt(Math.Round(pSlotValue / 100 * 60)) Mod (24 * 60)
            Return Date.MinValue.AddMinutes(lMinutes).ToString("h:mm tt", Globalization.DateTimeFormatInfo.InvariantInfo)
        End Function
    End Class
End Namespace
