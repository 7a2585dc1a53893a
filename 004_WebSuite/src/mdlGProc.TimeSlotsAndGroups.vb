' Holds three helpers for the web pages. The first maps a clock-time string to an integer slot
' value. The second links a record to every group of its kind whose IncludesAll flag is set. The
' third gives a DataGrid a fixed set of CSS class names. The routines share no state and can be
' called in any order; the group routine works through the caller's connection, reading group IDs
' with gf_GetDataTable and writing one insert per group with gf_ExecuteQuery.
#Region "Imports"

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb
Imports System.Math


#End Region

Partial Public Module mdlGProc

#Region " TIME SLOT PROCEDURES "

    ''' <summary>
    ''' Walks the day from 12 AM to 11 PM and visits minutes 0, 25 and 50 of each hour. A counter
    ''' rises by 25 at each step, so each hour adds 75 and the AM half ends at 900. It returns the
    ''' counter of the step whose span holds the time, or the next step's value when the time is
    ''' nearer that step's end.
    ''' </summary>
    Public Function gf_TimeSlotValue(ByVal TTime As String, _
        ByVal mintimeincr As String) As Integer

        ' Errors resume at the next statement, so a string with no third field leaves intAMPM at 1
        ' and the time is treated as PM.
        On Error Resume Next

        Dim i As Integer
        Dim j As Integer
        Dim intVal As Integer
        Dim strMin As String
        Dim intHr As Integer
        Dim intMin As Integer
        Dim areTime As Array
        Dim strIncr As String
        Dim intAMPM As Integer

        intAMPM = 1

        ' The input is split on colons. The third field must carry the AM/PM marker, and any text
        ' in it without "AM" counts as PM.
        areTime = TTime.Split(CChar(":"))
        If areTime(2).ToString.Contains("AM") Then intAMPM = 0
        ' The fields are converted to Integer implicitly; text that is not numeric raises an
        ' error, which is then skipped, so the value stays 0.
        intHr = areTime(0)
        intMin = areTime(1)
        intVal = 0
        ' i is both the minute step and the amount added per step. Step 25 over 0 to 59 visits 0,
        ' 25 and 50 only.
        i = 25
        strMin = "15"
        strIncr = mintimeincr

        ' j = 0 is the AM half and j = 1 the PM half; it is matched against intAMPM.
        For j = 0 To 1

            ' Hour 12 comes first in each half, so 12 AM starts at 0 and 12 PM starts at 900 (36
            ' steps of 25).
            For intHour As Integer = 12 To 12

                For intMinute As Integer = 0 To 59 Step i

                    Select Case j

                        Case 0 'AM

                            ' A step matches when the hour and half-day agree and the minute lies
                            ' in [intMinute, intMinute + 25]. Minutes 51 to 59 therefore fall in
                            ' the step that starts at 50.
                            If intHour = intHr AndAlso intAMPM = j AndAlso intMinute <= intMin AndAlso (intMinute + i) >= intMin Then

                                ' "/" is floating division, so the midpoint is intMinute + 12.5.
                                ' Example: 12:10 AM returns 0 and 12:20 AM returns 25. For 1:30
                                ' AM, hour 12 adds 75 and step 0 of hour 1 adds 25, giving 100; 30
                                ' < 37.5, so it returns 100.
                                If intMin < (intMinute + (intMinute + i)) / 2 Then
                                    Return intVal
                                Else
                                    Return intVal + i
                                End If

                            End If
                            ' The counter advances on every step that does not match, so the
                            ' returned value encodes the step's position in the day.
                            intVal += i

                        Case 1 'PM

                            If intHour = intHr AndAlso intAMPM = j AndAlso intMinute <= intMin AndAlso (intMinute + i) >= intMin Then

                                If intMin < (intMinute + (intMinute + i)) / 2 Then
                                    Return intVal
                                Else
                                    Return intVal + i
                                End If

                            End If
                            intVal += i

                    End Select

                Next intMinute
            Next intHour

            ' If no step matches (for example hour 0 or an hour above 12), the loops end and the
            ' function returns Integer's default of 0.
            For intHour As Integer = 1 To 11

                For intMinute As Integer = 0 To 59 Step i

                    Select Case j

                        Case 0 'AM

                            If intHour = intHr AndAlso intAMPM = j AndAlso intMinute <= intMin AndAlso (intMinute + i) >= intMin Then

                                If intMin < (intMinute + (intMinute + i)) / 2 Then
                                    Return intVal
                                Else
                                    Return intVal + i
                                End If

                            End If
                            intVal += i

                        Case 1 'PM

                            If intHour = intHr AndAlso intAMPM = j AndAlso intMinute <= intMin AndAlso (intMinute + i) >= intMin Then

                                If intMin < (intMinute + (intMinute + i)) / 2 Then
                                    Return intVal
                                Else
                                    Return intVal + i
                                End If

                            End If
                            intVal += i

                    End Select

                Next intMinute
            Next intHour

        Next j

    End Function

#End Region

    ''' <summary>
    ''' Links the record pID to every group of the kind named by pGroupTable whose IncludesAll flag
    ''' is -1. It inserts one detail row per group, stamped with the current UTC time.
    ''' </summary>
    Public Sub gp_UpdateGroupTables(ByRef pcnGlobal As OleDbConnection, _
                                ByVal pID As String, _
                                ByVal pGroupTable As String, _
                                ByVal pDataProvider As String, _
                                Optional ByVal pType As String = "")

        ' A blank ID or a blank table name makes the call do nothing.
        If pID.Trim = "" Then Exit Sub
        If pGroupTable.Trim = "" Then Exit Sub

        Try
            Select Case pType

                ' "DELETE" performs no work. Every other pType, including the default empty
                ' string, runs the inserts.
                Case "DELETE"

                Case Else

                    ' A table name not listed below matches no case, so nothing is inserted.
                    Select Case pGroupTable

                        Case "Activity"
                            Dim strSQL As String
                            Dim rsGroup As DataTable
                            Dim i As Integer
                            ' The query selects only groups whose IncludesAll column equals -1.
                            strSQL = "SELECT AGID FROM ActivityGroup WHERE IncludesAll =-1;"
                            rsGroup = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            ' A Nothing result or an empty table skips the inserts.
                            If Not rsGroup Is Nothing AndAlso rsGroup.Rows.Count > 0 Then
                                For i = 0 To rsGroup.Rows.Count - 1
                                    ' Each group gets its own detail row, keyed by a new GUID
                                    ' wrapped in braces.
                                    strSQL = "INSERT INTO ActivityGroupDetail(AGDetailID, ActivityID,AGID,LastUpdated)"

                                    ' The provider name is compared in upper case. For "SQL" the
                                    ' UTC timestamp is quoted as a string; for other providers it
                                    ' is wrapped in # as a Jet/Access date literal. Single quotes
                                    ' in pID are doubled, while the group ID is inserted as read.
                                    If pDataProvider.ToUpper = "SQL" Then
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("AGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                    Else
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("AGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                    End If
                                    ' Each insert runs as its own statement, one per group row.
                                    gf_ExecuteQuery(pcnGlobal, strSQL)
                                Next i
                            End If

                        ' Follows the Activity pattern, using ExpenseGroup, XGID and ExpID.
                        Case "Expense"
                            Dim strSQL As String
                            Dim rsGroup As DataTable
                            Dim i As Integer
                            strSQL = "SELECT XGID FROM ExpenseGroup WHERE IncludesAll =-1;"
                            rsGroup = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not rsGroup Is Nothing AndAlso rsGroup.Rows.Count > 0 Then
                                For i = 0 To rsGroup.Rows.Count - 1
                                    strSQL = "INSERT INTO ExpenseGroupDetail(XGDetailID, ExpID, XGID, LastUpdated)"

                                    If pDataProvider.ToUpper = "SQL" Then
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("XGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                    Else
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("XGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                    End If
                                    gf_ExecuteQuery(pcnGlobal, strSQL)
                                Next i
                            End If

                        ' Employees and vendors share the EmployeeGroup tables and are told apart
                        ' by IsVendorGroup. The employee query takes any value other than -1, and
                        ' the vendor query takes only -1.
                        Case "Employee", "Vendor"
                            Dim strSQL As String
                            Dim rsGroup As DataTable
                            Dim i As Integer
                            If pGroupTable = "Employee" Then
                                strSQL = "SELECT EGID FROM EmployeeGroup WHERE IncludesAll =-1 AND IsVendorGroup <> -1;"
                            Else
                                strSQL = "SELECT EGID FROM EmployeeGroup WHERE IncludesAll =-1 AND IsVendorGroup = -1;"
                            End If

                            rsGroup = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not rsGroup Is Nothing AndAlso rsGroup.Rows.Count > 0 Then
                                For i = 0 To rsGroup.Rows.Count - 1
                                    strSQL = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID, LastUpdated)"

                                    If pDataProvider.ToUpper = "SQL" Then
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("EGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                    Else
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("EGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                    End If
                                    gf_ExecuteQuery(pcnGlobal, strSQL)
                                Next i
                            End If

                        ' Follows the same pattern for ClientGroup and CGID.
                        Case "Client"
                            Dim strSQL As String
                            Dim rsGroup As DataTable
                            Dim i As Integer
                            strSQL = "SELECT CGID FROM ClientGroup WHERE IncludesAll =-1;"
                            rsGroup = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not rsGroup Is Nothing AndAlso rsGroup.Rows.Count > 0 Then
                                For i = 0 To rsGroup.Rows.Count - 1
                                    strSQL = "INSERT INTO ClientGroupDetail(CGDetailID, ClientID, CGID, LastUpdated)"

                                    If pDataProvider.ToUpper = "SQL" Then
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("CGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                    Else
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("CGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                    End If
                                    gf_ExecuteQuery(pcnGlobal, strSQL)
                                Next i
                            End If

                        ' Follows the same pattern for ProjectGroup and PGID.
                        Case "Project"
                            Dim strSQL As String
                            Dim rsGroup As DataTable
                            Dim i As Integer
                            strSQL = "SELECT PGID FROM ProjectGroup WHERE IncludesAll =-1;"
                            rsGroup = gf_GetDataTable(pcnGlobal, strSQL, 0, 0, 0, True)
                            If Not rsGroup Is Nothing AndAlso rsGroup.Rows.Count > 0 Then
                                For i = 0 To rsGroup.Rows.Count - 1
                                    strSQL = "INSERT INTO ProjectGroupDetail(PGDetailID, ProjectID, PGID, LastUpdated)"

                                    If pDataProvider.ToUpper = "SQL" Then
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("PGID") & "','" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                                    Else
                                        strSQL &= " VALUES ('{" & Guid.NewGuid.ToString & "}','" & pID.Replace("'", "''") & "','" & rsGroup.Rows(i)("PGID") & "',#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                                    End If
                                    gf_ExecuteQuery(pcnGlobal, strSQL)
                                Next i
                            End If
                    End Select

            End Select
        Catch ex As Exception
            ' A bare Throw passes the original exception, with its stack trace, on to the caller.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Sets the CSS class of the grid and of each of its row and pager styles, so their look comes
    ''' from the stylesheet's BQDataGrid classes.
    ''' </summary>
    Public Sub gp_SetCSSGrid(ByRef objGrid As DataGrid)
        objGrid.CssClass = "BQDataGrid"
        objGrid.HeaderStyle.CssClass = "BQDataGridHeader"
        objGrid.FooterStyle.CssClass = "BQDataGridFooter"
        objGrid.ItemStyle.CssClass = "BQDataGridItem"
        objGrid.AlternatingItemStyle.CssClass = "BQDataGridAlternateItem"
        objGrid.SelectedItemStyle.CssClass = "BQDataGridSelectedItem"
        objGrid.PagerStyle.CssClass = "BQDataGridPager"
    End Sub

End Module
