' Runs entry-date and project checks for the time-entry page. The date check counts the days
' between an entry date and today and compares them with per-session limits, unless a session flag
' lifts those limits. When it refuses a date, it shows a browser alert. The project lookups each
' read one column through gf_ExecuteQueryScalar on the session's global connection and fall back
' to a default when the result is empty.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns True when the entry date is permitted; bl_LimitReached carries that answer.
    ''' </summary>
    Private Function fp_AllowBeyondSysTime(ByVal ls_TEDate As String) As Boolean
        Dim bl_LimitReached As Boolean
        Dim liCount, liOlderLimit, liFutureLimit As Integer
        Dim lsMessage As String

        ' Positive counts are past dates and negative counts are future ones, so an entry dated
        ' three days ahead gives -3.
        liCount = DateDiff(DateInterval.Day, CDate(ls_TEDate), CDate(Now.ToShortDateString)) 'To see the difference in number of days
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then

            liOlderLimit = Session("DATE_ENT_OLDER")   'Same as the SystemSetting
            liFutureLimit = Session("DATE_ENT_GREATER")   'Same as the SystemSetting

            Select Case liCount
                Case 0    'Entry date is same as current date
                    bl_LimitReached = True
                Case Is > 0    'Looking back days only
                    ' An entry 10 days old with DATE_ENT_OLDER at 7 gives 10 > 7 and is refused,
                    ' while one exactly 7 days old is still allowed.
                    If (liCount > liOlderLimit) Then
                        ' The \n stays literal in the VB string and becomes a line break inside
                        ' the JavaScript string.
                        lsMessage = "Your security settings restrict you from recording a time entry \n"
                        lsMessage = lsMessage & "that is more than " & liOlderLimit & " days old."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & lsMessage & "') </script>")
                        bl_LimitReached = False
                    Else
                        bl_LimitReached = True
                    End If
                Case Is < 0   'Future Date
                    ' Negating turns -3 into 3 days ahead, which is compared with
                    ' DATE_ENT_GREATER, so a limit of 2 refuses the entry.
                    If ((0 - liCount) > liFutureLimit) Then
                        lsMessage = "Your security settings restrict you from recording a time entry \n"
                        lsMessage = lsMessage & "that is more than " & liFutureLimit & " days in advance."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & lsMessage & "') </script>")
                        bl_LimitReached = False
                    Else
                        bl_LimitReached = True
                    End If
            End Select
        Else
            ' With the session flag set, no date limit applies.
            bl_LimitReached = True
        End If

        Return bl_LimitReached
    End Function

    Private Function PreventEntries(ByVal projID As String) As Boolean
        Dim preventInd As String
        ' Single quotes are doubled so the ID stays inside the SQL literal.
        preventInd = gf_ExecuteQueryScalar("Select PreventTEEL from project where ProjectID='" & projID.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
        ' An empty result counts as not prevented; any other text is converted with CBool.
        If preventInd <> "" Then
            Return CBool(preventInd)
        End If
        Return False
    End Function
    Private Function ProjContractType(ByVal projID As String) As String
        Dim prjContractType As String
        prjContractType = gf_ExecuteQueryScalar("Select ProjectConType from project where ProjectID='" & projID.Trim.Replace("'", "''") & "'", Session("CnGlobal"))
        If prjContractType <> "" Then
            Return prjContractType
        End If
        ' An empty result defaults to Hourly.
        Return "Hourly"
    End Function
    Private Function ff_ExceededToStopLimitPasteTE(ByVal obj As BQWS_TimeEntry.TimeEntry) As Boolean
        Dim blnexceeded As Boolean = False
        ' When LockAtContractAmount(0.0) is True, the object's ReturnMessage is shown and the
        ' function returns True.
        If obj.LockAtContractAmount(0.0) Then
            Alert.Show(obj.ReturnMessage, "alert")
            blnexceeded = True
        Else
            blnexceeded = False
        End If
        Return blnexceeded
    End Function
End Class
