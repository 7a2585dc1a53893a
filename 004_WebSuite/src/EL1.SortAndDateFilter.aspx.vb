' Code-behind for a grid page that lists records with an ELDate column, plus a journal entry for
' each record. DisableControls locks the form when it should only be viewed. fp_AddJournal writes
' an optional memo row into ProjectJournal. The sort and paging handlers share the query through
' Session keys: the sort handler rebuilds Session("EL_sSQL") from EL_Select, EL_Where,
' gs_EmpFilter and EL_OrderByEL, and paging reruns whatever query is stored there. GetDateFilter
' turns the chosen period into an ELDate range, either as a WHERE fragment or as two ByRef strings
' for report printing.
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Data.OleDb
Imports System.Web.UI.WebControls.WebControl

Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

	Protected Sub DisableControls(ByVal pObjControl As Control)

        ' recursively disable all supplied WebControls types within the locator 
        ' control container
        Dim lObjChildCtrl As Control

        ' The walk goes depth-first through every level, so controls nested inside panels or grid
        ' templates are reached as well.
        For Each lObjChildCtrl In pObjControl.Controls
            If (TypeOf lObjChildCtrl Is TextBox) Or
            (TypeOf lObjChildCtrl Is CheckBox) Or
            (TypeOf lObjChildCtrl Is ImageButton) Or
            (TypeOf lObjChildCtrl Is Image) Or
            (TypeOf lObjChildCtrl Is LinkButton) Or
            (TypeOf lObjChildCtrl Is DropDownList) Then
                Dim lCtrl As WebControl

                lCtrl = lObjChildCtrl
                ' This is an exact type match, so a class derived from TextBox goes to the Enabled
                ' branches instead. Text boxes are made read-only rather than disabled.
                If lObjChildCtrl.GetType Is GetType(TextBox) Then
                    CType(lObjChildCtrl, TextBox).ReadOnly = True
                ElseIf lCtrl.ID = "chkApproved" Then
                    lCtrl.Enabled = True
                Else
                    lCtrl.Enabled = False
                End If

            End If
            If lObjChildCtrl.HasControls Then
                DisableControls(lObjChildCtrl)
            End If
        Next

        ' These three are switched off through a Disabled property rather than Enabled, so the
        ' WebControl type test above does not cover them. They are set on every recursive call.
        Img1.Disabled = True
        imgDatePaid.Disabled = True
        memoTimeStamp.Disabled = True
    End Sub
    Private Sub fp_AddJournal(ByVal pELID As String, ByVal pNoELMemo As Boolean, Optional pIsExisting As Boolean = False)

        Dim lsDate As String
        Dim sSQL As String
        Dim lsProjID As String
        Dim lsEmpID As String
        Dim lsMemoGUID As String

        lsDate = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)

        ' Removing rows that share this LinkID before inserting means saving the same record again
        ' replaces its journal memo instead of adding a second one.
        If pIsExisting AndAlso pELID <> "" Then
            sSQL = "DELETE FROM ProjectJournal WHERE LinkID = '" & Replace(pELID, "'", "''") & "';"
            gf_ExecuteQuery(Session("cnGlobal"), sSQL)
        End If

        If chkShowELMemoOnJournal.Checked And Not pNoELMemo Then
            lsProjID = ""
            lsEmpID = ""
            ' Which text box holds the project and which holds the employee depends on the view.
            ' Indexes 0 and 2 take the project from txtEmpProj2 and the employee from txtEmpProj,
            ' and index 1 swaps them. Any other index leaves both empty.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then lsProjID = txtEmpProj2.Text.Trim
            If cmbViewBy.SelectedIndex = 1 Then lsProjID = txtEmpProj.Text.Trim
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then lsEmpID = txtEmpProj.Text
            If cmbViewBy.SelectedIndex = 1 Then lsEmpID = txtEmpProj2.Text
            lsMemoGUID = Guid.NewGuid.ToString
            sSQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType," & _
            "LinkID,LastUpdated) VALUES("
            ' add the data values
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                sSQL &= " {guid {" & lsMemoGUID & "}},'"
            Else
                sSQL &= " '{" & lsMemoGUID & "}','"
            End If

            sSQL &= Replace(lsProjID, "'", "''") & "',"
            ' SQL gets a quoted date string, and other providers get an Access-style #date#
            ' literal.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL &= "'" & MakeUSDATE(lsDate, False) & "','"
            Else
                sSQL &= "#" & MakeUSDATE(lsDate, False) & "#,'"
            End If
            sSQL &= Replace(lsEmpID, "'", "''") & "','"
            ' The memo is written with Status -1 and JType 8, and the record ID goes into LinkID
            ' so the delete above can find it later.
            sSQL &= gf_CleanString(txtELMemo.Text.Trim) & "',-1,8,'"
            sSQL &= Replace(pELID, "'", "''") & "',"
            ' LastUpdated is an ISO date string for SQL and a decimal date value for other
            ' providers.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSQL &= "'" & gf_ConvertDateToISOFormat(Now) & "')"
            Else
                sSQL &= gf_GetDecimalDate(Now) & ")"
            End If
            gf_ExecuteQuery(Session("cnGlobal"), sSQL)
        End If

    End Sub

    Private Sub gridEL_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEL.SortCommand

        Dim lsOrderBy As String

        ' Clicking the same column again flips its direction, and a new column always starts
        ' ascending. For example, clicking ELDate twice gives "ELDate ASC" and then "ELDate DESC".
        If Session("EL_LastSortField") = e.SortExpression.ToString Then
            If Session("EL_LastSortOrder") = "ASC" Then
                lsOrderBy = e.SortExpression.ToString & " DESC"
                Session("EL_LastSortOrder") = "DESC"
            Else
                lsOrderBy = e.SortExpression.ToString & " ASC"
                Session("EL_LastSortOrder") = "ASC"
            End If
        Else
            lsOrderBy = e.SortExpression.ToString & " ASC"
            Session("EL_LastSortOrder") = "ASC"
        End If
        Session("EL_OrderByEL") = "ORDER BY " & lsOrderBy

        ' The order of the pieces matters: the employee filter must follow the WHERE clause and
        ' come before ORDER BY. The result is stored so that paging reuses the same sorted query.
        Session("EL_sSQL") = Session("EL_Select") & Session("EL_Where") & Session("gs_EmpFilter") & Session("EL_OrderByEL") & ";"

        ' Only the current page is fetched, using the row count from ddRows and the
        ' Session("MaximumRecords") cap.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("EL_sSQL"), gridEL.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridEL, dt)
        fp_Bind_VendorBillImage()
        ' The last sort field is saved after the query runs, so the comparison above always sees
        ' the previous click.
        Session("EL_LastSortField") = e.SortExpression.ToString
        gridEL.SelectedIndex = -1

        ' The sort is saved per user in upper case, under the ELGRID_SORTFLD key.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ELGRID_SORTFLD", lsOrderBy, True, Session("gs_UserID").ToUpper)
    End Sub

	Private Sub gridEL_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEL.PageIndexChanged
        ' The grid's page index is set before rebinding so the pager shows the page that was just
        ' loaded.
        gridEL.CurrentPageIndex = e.NewPageIndex

        ' This reruns the query stored by the sort handler or elsewhere, so the current sort order
        ' survives paging.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("EL_sSQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridEL, dt)
        fp_Bind_VendorBillImage()

        gridEL.SelectedIndex = -1

    End Sub
    ''' <summary>
    ''' The period is read from cmbPeriod's selected text, not from pPeriod.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String

        Dim lsGetDateFilter As String
        Dim liInx As Short
        Dim lsDate1 As String
        Dim lsDate2 As String
        Dim liIncr1 As Short
        Dim lsShrtPattern1 As String
        Dim lsShrtPattern2 As String
        Dim lsShrtPattern3 As String
        Dim LDateFormat As String

        ' default dates to widest possible value
        lsDate1 = "01/01/1900"
        lsDate2 = "01/01/2099"

        Select Case cmbPeriod.SelectedItem.Text.Trim.ToUpper
            Case "DAY"
                lsDate1 = pDate
                lsDate2 = lsDate1
            Case "WEEK"
                lsDate1 = pDate
                ' FirstDayOfWeek is compared on the Sunday=1 scale. With FirstDayOfWeek 2 (Monday)
                ' and a Wednesday (4), the offset is -2, giving Monday to Sunday. For a Sunday
                ' (1), the offset is +1, which points to the next Monday, so 7 days are taken off
                ' to return to the previous Monday.
                If Weekday(CDate(lsDate1), vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
                    liIncr1 = -1 * (Weekday(CDate(lsDate1), vbSunday) - CInt(Session("FirstDayOfWeek")))
                    lsDate1 = DateAdd(DateInterval.Day, liIncr1, CDate(lsDate1))
                    If liIncr1 > 0 Then
                        lsDate1 = DateAdd(DateInterval.Day, -7, CDate(lsDate1))
                    End If
                End If
                lsDate2 = DateAdd("d", 6, CDate(lsDate1))
            Case "BI-WEEKLY"
                lsDate1 = pDate
                If Weekday(CDate(lsDate1), vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
                    liIncr1 = -1 * (Weekday(CDate(lsDate1), vbSunday) - CInt(Session("FirstDayOfWeek")))
                    lsDate1 = DateAdd(DateInterval.Day, liIncr1, CDate(lsDate1))
                    If liIncr1 > 0 Then
                        lsDate1 = DateAdd(DateInterval.Day, -7, CDate(lsDate1))
                    End If
                End If
                ' This uses the same week start as WEEK but spans 14 days, from the start day
                ' through +13.
                lsDate2 = DateAdd("d", 13, CDate(lsDate1))
            Case "MONTH"
                lsDate1 = pDate
                lsDate2 = pDate
                ' DatePart returns the day of the month. For 17 Feb 2024 that gives 16, so the
                ' start moves back to 1 Feb. Adding one month and subtracting one day then gives
                ' 29 Feb.
                liInx = Val(CStr(DatePart(DateInterval.Day, CDate(lsDate1), vbSunday, FirstWeekOfYear.Jan1))) - 1
                lsDate1 = DateAdd(DateInterval.Day, -1 * liInx, CDate(lsDate1))
                lsDate2 = DateAdd(DateInterval.Month, 1, CDate(lsDate1))
                lsDate2 = DateAdd(DateInterval.Day, -1, CDate(lsDate2))
            Case "BI-MONTHLY"
                lsDate1 = pDate
                If Weekday(CDate(lsDate1), vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
                    liIncr1 = -1 * (Weekday(CDate(lsDate1), vbSunday) - CInt(Session("FirstDayOfWeek")))
                    lsDate1 = DateAdd(DateInterval.Day, liIncr1, CDate(lsDate1))
                    If liIncr1 > 0 Then
                        lsDate1 = DateAdd(DateInterval.Day, -7, CDate(lsDate1))
                    End If
                End If
                ' This starts on the week start and runs 60 days, from the start day through +59.
                lsDate2 = DateAdd("d", 59, CDate(lsDate1))
            Case "SEMI-MONTHLY" 'semi-monethly starting on 1st
                lsDate1 = pDate
                lsDate2 = pDate
                lsShrtPattern1 = DateTimeFormatInfo.CurrentInfo.DateSeparator
                lsShrtPattern2 = "d" & lsShrtPattern1 & "MM" & lsShrtPattern1 & "yyyy"
                lsShrtPattern3 = "dd" & lsShrtPattern1 & "MM" & lsShrtPattern1 & "yyyy"
                lsShrtPattern1 = "d" & lsShrtPattern1 & "M" & lsShrtPattern1 & "yyyy"
                ' The branch checks whether the culture's short date pattern puts the day first,
                ' so that the built string parses correctly in CDate below. For example, 20 April
                ' in a day-first culture gives 16/4/yyyy to 30/4/yyyy.
                If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = lsShrtPattern2 Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = lsShrtPattern3 Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = lsShrtPattern1 Then
                    If pDate.Day < 16 Then
                        lsDate1 = "1" & DateTimeFormatInfo.CurrentInfo.DateSeparator & pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                        lsDate2 = "15" & DateTimeFormatInfo.CurrentInfo.DateSeparator & pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                    Else
                        lsDate1 = "16" & DateTimeFormatInfo.CurrentInfo.DateSeparator & pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                        ' DaysInMonth ends the second half on the real last day: 28, 29, 30 or 31.
                        lsDate2 = DateTime.DaysInMonth(pDate.Year, pDate.Month) & DateTimeFormatInfo.CurrentInfo.DateSeparator & pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                    End If
                Else
                    If pDate.Day < 16 Then
                        lsDate1 = pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & "1" & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                        lsDate2 = pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & "15" & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                    Else
                        lsDate1 = pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & "16" & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                        lsDate2 = pDate.Month & DateTimeFormatInfo.CurrentInfo.DateSeparator & DateTime.DaysInMonth(pDate.Year, pDate.Month) & DateTimeFormatInfo.CurrentInfo.DateSeparator & Year(CDate(lsDate1))
                    End If
                End If
            Case "YEAR"
                lsDate1 = pDate
                lsDate2 = pDate
                lsDate1 = "Jan 01 " & Year(CDate(lsDate1))
                lsDate2 = "December 31 " & Year(CDate(lsDate1))
            Case "ALL"
                LDateFormat = CStr(Session("gs_DataProvider")).ToUpper
                Select Case LDateFormat
                    Case "SQL"
                        lsDate1 = "Jan 01 1900"
                        lsDate2 = "Jan 01 2099"
                    Case Else
                        lsDate1 = "1/1/1900"
                        lsDate2 = "1/1/2099"
                End Select
        End Select

        ' Parsing the strings and assigning them back to String variables turns every branch's
        ' text into the current culture's date format before MakeUSDATE sees it.
        lsDate1 = CDate(lsDate1)
        lsDate2 = CDate(lsDate2)

        lsDate1 = CDate(lsDate1)
        lsDate2 = CDate(lsDate2)

        ' In report mode, nothing is returned, and the range goes back through fromDate and toDate
        ' instead.
        If RptPrint = False Then
            Select Case UCase(Session("gs_DataProvider"))
                Case Is = "SQL"
                    ' Both ends of BETWEEN are inclusive, so records on the end date are included.
                    lsGetDateFilter = "ELDate BETWEEN '" & MakeUSDATE(lsDate1, False) & "' AND '" & MakeUSDATE(lsDate2, False) & "'"
                Case Else
                    lsGetDateFilter = "ELDate BETWEEN #" & MakeUSDATE(lsDate1, False) & "# AND #" & MakeUSDATE(lsDate2, False) & "#"
            End Select
        Else
            If RptPrint Then
                fromDate = lsDate1
                toDate = lsDate2
                lsGetDateFilter = ""
            Else
                lsGetDateFilter = String.Empty
            End If
        End If

        Return lsGetDateFilter

    End Function
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        ' The image button and the link run the same refresh call.
        fp_Refresh(0)
    End Sub
	Private Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
		fp_Refresh(0)
	End Sub
End Class
