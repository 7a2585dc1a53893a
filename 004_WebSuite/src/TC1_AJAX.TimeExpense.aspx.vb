Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class TC1_AJAX

    ''' <summary>
    ''' The TEDate range of the chosen period around pDate (weeks start on Session FirstDayOfWeek,
    ''' Sunday = 1). Returns the SQL condition, or with RptPrint the two ends in fromDate/toDate.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        Dim dFrom As Date = pDate, dTo As Date = pDate
        Dim iShift As Integer = CInt(Session("FirstDayOfWeek")) - Weekday(pDate, vbSunday)
        If iShift > 0 Then iShift -= 7
        Select Case pPeriod.Trim.ToUpper
            Case "DAY"
            Case "BI-WEEKLY"
                dFrom = pDate.AddDays(iShift) : dTo = dFrom.AddDays(13)
            Case "MONTH"
                dFrom = New Date(pDate.Year, pDate.Month, 1) : dTo = dFrom.AddMonths(1).AddDays(-1)
            Case "SEMI-MONTHLY"
                If pDate.Day < 16 Then
                    dFrom = New Date(pDate.Year, pDate.Month, 1) : dTo = New Date(pDate.Year, pDate.Month, 15)
                Else
                    dFrom = New Date(pDate.Year, pDate.Month, 16) : dTo = New Date(pDate.Year, pDate.Month, Date.DaysInMonth(pDate.Year, pDate.Month))
                End If
            Case "YEAR"
                dFrom = New Date(pDate.Year, 1, 1) : dTo = New Date(pDate.Year, 12, 31)
            Case "ALL"
                dFrom = #1/1/1900# : dTo = #1/1/2099#
            Case Else
                dFrom = pDate.AddDays(iShift) : dTo = dFrom.AddDays(6)
        End Select
        If RptPrint Then
            fromDate = dFrom
            toDate = dTo
            Return ""
        End If
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            Return "TimeEntry.TEDate BETWEEN '" & MakeUSDATE(dFrom, False) & "' AND '" & MakeUSDATE(dTo, False) & "'"
        End If
        Return "TimeEntry.TEDate BETWEEN #" & MakeUSDATE(dFrom, False) & "# AND #" & MakeUSDATE(dTo, False) & "#"
    End Function

    ''' <summary>Colours the rows: non-billable, unbilled (status N, L or blank) and billed.</summary>
    Private Sub fp_ColorCoding()
        Dim sBilledStatus As String
        For Each item As DataGridItem In gridTE.Items
            If Val(item.Cells(11).Text) = 0 Then
                item.ForeColor = gColor_NonBillableGridRowTextColor
            Else
                sBilledStatus = item.Cells(13).Text
                If sBilledStatus = "N" Or sBilledStatus = "L" Or sBilledStatus = "&nbsp;" Then
                    item.ForeColor = gColor_DefaultGridRowTextColor
                Else
                    item.ForeColor = gColor_BilledGridRowTextColor
                    item.ToolTip = "Billed Entry"
                End If
            End If
        Next
    End Sub

    ''' <summary>Leaves the edit panel without saving and shows the list again.</summary>
    Protected Sub cmdCancelAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancelAll.Click, lnkCancelAll.Click
        fp_HideEditPanel(True)
        gridTE.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' A new employee or project in the boxes: project control is read again for the project
    ''' (txtEmpProj in the project view, txtEmpProj2 otherwise); a typed change lists its entries.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged, txtEmpProj2.TextChanged
        Dim sProjectID As String = IIf(cmbViewBy.SelectedIndex = 1, txtEmpProj.Text, txtEmpProj2.Text).ToString.Trim
        If sProjectID <> "" Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(sProjectID, CType(Session("cnGlobal"), OleDbConnection))
        End If
        If e IsNot Nothing AndAlso sender Is txtEmpProj Then fp_Refresh()
    End Sub
End Class
