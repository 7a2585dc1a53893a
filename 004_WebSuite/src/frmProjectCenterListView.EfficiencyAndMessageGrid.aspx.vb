' Builds the earned-value chart, applies per-user security for the project center, and handles
' paging and sorting for the to-do and message grids. The chart covers the twelve months before
' the current one and is cached in Session("bindchart"); fp_GetManagers_filters clears that entry,
' so the next chart call rebuilds it. Security settings are read into session flags that start as
' allowed and drop only on explicit zeros. Each grid handler here first calls
' fp_GetManagers_filters so the project grid keeps its state. The sort handlers toggle ASC and
' DESC per column and keep the last field and order in session, and message paging reads them back
' to keep the chosen order.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Partial Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Plots three rows of monthly totals (actual cost, billable earned value, invoiced earned
    ''' value) on cht_EVGridProjects. Errors anywhere are swallowed by the empty Catch, and the
    ''' chart is then left unbound.
    ''' </summary>
    Private Sub fp_EfficiencyGridProjects()
        Try
            cht_EVGridProjects.ChartAreas("MainChartArea").AxisX.MajorGrid.Enabled = False
            cht_EVGridProjects.ChartAreas("MainChartArea").AxisY.MajorGrid.LineColor = System.Drawing.Color.AntiqueWhite

            Dim lsSQLControl As String

            Dim ArColumn As ArrayList
            Dim ArColumnText As ArrayList
            Dim ArColumnYear As ArrayList
            Dim I As Int32
            Dim mNoofMonth As Integer

            ' The cached table is reused while Session("bindchart") holds it.
            If Session("bindchart") Is Nothing Then
                ArColumn = New ArrayList()
                ArColumnText = New ArrayList()
                ArColumnYear = New ArrayList()

                '----------Build Date Array, When the fp_GridBuildArrayForGraph sub-main has problem, then do the follow---------
                mNoofMonth = 12
                For I = CInt(0) To CInt(Math.Abs(DateDiff(DateInterval.Month, DateAdd(DateInterval.Month, mNoofMonth, Today()), Today(), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)) - CInt(1))
                    ArColumn.Add(DateAdd(DateInterval.Month, I, DateAdd(DateInterval.Month, -mNoofMonth, Today())).Month)
                    ArColumnText.Add(DateAdd(DateInterval.Month, I, DateAdd(DateInterval.Month, -mNoofMonth, Today())).ToString("MMM"))
                    ArColumnYear.Add(DateAdd(DateInterval.Month, I, DateAdd(DateInterval.Month, -mNoofMonth, Today())).Year)
                Next I

                '----------Fire the Query--------------
                lsSQLControl = "SELECT 'Actual Cost',"
                For I = CInt(0) To ArColumn.Count - CInt(1)
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        ' Actual cost uses aHours for TE rows and TEHours for other rows, both at
                        ' the cost rate. For example, 5 aHours at 40 adds 200 to that month.
                        lsSQLControl += "SUM(IIF(MONTH((TEDate))=" & ArColumn(I) & " AND YEAR((TEDate))=" & ArColumnYear(I) & ",IIF(DataTbl='TE',(aHours*TECostRate),(TEHours*TeCostRate)),0)) AS '" & ArColumnText(I) & "', "
                    Else
                        lsSQLControl += "SUM(CASE WHEN MONTH(TEDate)=" & ArColumn(I) & " AND YEAR(TEDate)=" & ArColumnYear(I) & " THEN CASE WHEN DataTbl='TE' THEN (aHours*TECostRate) ELSE (TEHours*TeCostRate) END ELSE 0 END) AS '" & ArColumnText(I) & "', "
                    End If
                Next I
                ' Remove cuts from the last comma to the end, which drops the trailing ", " left
                ' by the loop.
                lsSQLControl = lsSQLControl.Remove(lsSQLControl.LastIndexOf(","))
                lsSQLControl += "FROM Project INNER JOIN TimeExpense ON TimeExpense.ProjectId=Project.ProjectID " & fs_GridWhereClause.Replace("[ProjectID]", If(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "
                lsSQLControl += "UNION ALL "
                lsSQLControl += "SELECT 'Earned Value Actual',"
                For I = CInt(0) To ArColumn.Count - CInt(1)
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        ' Earned value actual counts only billable rows (TEBill nonzero). TE rows
                        ' add hours times bill rate; other rows add Amount.
                        lsSQLControl += "SUM(IIF(MONTH((TEDate))=" & ArColumn(I) & " AND YEAR((TEDate))=" & ArColumnYear(I) & " AND TEBill <> 0,IIF(DataTbl='TE',(TEHours*TEBillRate),(Amount)),0)) AS '" & ArColumnText(I) & "', "
                    Else
                        lsSQLControl += "SUM(CASE WHEN MONTH(TEDate)=" & ArColumn(I) & " AND YEAR(TEDate)=" & ArColumnYear(I) & " AND TEBill <> 0 THEN CASE WHEN DataTbl='TE' THEN (TEHours*TEBillRate) ELSE (Amount) END ELSE 0 END) AS '" & ArColumnText(I) & "', "
                    End If
                Next I
                lsSQLControl = lsSQLControl.Remove(lsSQLControl.LastIndexOf(","))
                lsSQLControl += "FROM Project INNER JOIN TimeExpense ON TimeExpense.ProjectId=Project.ProjectID " & fs_GridWhereClause.Replace("[ProjectID]", If(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " "
                lsSQLControl += "UNION ALL "
                lsSQLControl += "SELECT 'Earned Value',"
                For I = CInt(0) To ArColumn.Count - CInt(1)
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        ' Earned value sums TransactionInvBillAmt by InvoiceDate from
                        ' TransactionTable rather than from time entries.
                        lsSQLControl += "SUM(IIF(MONTH((InvoiceDate))=" & ArColumn(I) & " AND YEAR((InvoiceDate))=" & ArColumnYear(I) & ",(TransactionInvBillAmt),0)) AS '" & ArColumnText(I) & "', "
                    Else
                        lsSQLControl += "SUM(CASE WHEN MONTH(InvoiceDate)=" & ArColumn(I) & " AND YEAR(InvoiceDate)=" & ArColumnYear(I) & " THEN (TransactionInvBillAmt) ELSE 0 END) AS '" & ArColumnText(I) & "', "
                    End If
                Next I
                lsSQLControl = lsSQLControl.Remove(lsSQLControl.LastIndexOf(","))
                ' The extra conditions start with AND, so the grid clause placed before them
                ' supplies the WHERE. Rows must have a null PayID and an invoice number other than
                ' '0'.
                lsSQLControl += "FROM Project INNER JOIN TransactionTable ON TransactionTable.ProjectId=Project.ProjectID " & fs_GridWhereClause.Replace("[ProjectID]", If(Session("gs_DataProvider").ToUpper = "JET", "[Project.ProjectID]", "Project.ProjectID")) & " AND PayID IS NULL AND TransactionInvNum <> '0'  "


                dt.Clear()
                dt = gf_GetDataTable(Session("cnGlobal"), lsSQLControl, CShort(1), CShort(10), fs_MaxRecords, True)

                ' Dropping the label column leaves columns 0 to 11 as exactly the twelve months
                ' read by the plotting loop below.
                dt.Columns.Remove(dt.Columns(0))

                Session("bindchart") = dt
            Else
                dt = Session("bindchart")
            End If

            cht_EVGridProjects.DataSource = dt

            Dim Tempdouble As Double
            Tempdouble = 0

            If dt.Rows.Count > 0 Then
                ' Each result row fills the chart series at the same index, so the chart's series
                ' line up with the union order: actual cost, earned value actual, earned value.
                For iRow As Integer = 0 To dt.Rows.Count - 1
                    For iCol As Integer = 0 To 11
                        ' Appending an empty string turns DBNull into empty text, so a month with
                        ' no data is plotted as 0 with a currency tooltip for 0.
                        If (dt.Rows(iRow)(iCol) & "") <> "" Then
                            cht_EVGridProjects.Series.Item(iRow).Points(iCol).YValues = New Double() {dt.Rows(iRow)(iCol)}
                            cht_EVGridProjects.Series.Item(iRow).Points(iCol).SetValueXY(dt.Columns(iCol).ToString, New Object() {CType(dt.Rows(iRow)(iCol), Double)})
                            cht_EVGridProjects.Series.Item(iRow).Points(iCol).ToolTip = Format(CType(dt.Rows(iRow)(iCol), Double), "Currency")
                        Else
                            cht_EVGridProjects.Series.Item(iRow).Points(iCol).YValues = New Double() {Tempdouble}
                            cht_EVGridProjects.Series.Item(iRow).Points(iCol).SetValueXY(dt.Columns(iCol).ToString, New Object() {CType(Tempdouble, Double)})
                            cht_EVGridProjects.Series.Item(iRow).Points(iCol).ToolTip = Format(CType(Tempdouble, Double), "Currency")
                        End If
                    Next
                Next
            End If
            cht_EVGridProjects.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_GetprojectCenterSecurity(ByVal UID As String)

        '-------------------------------------Get Security Permission ---------------------------------------
        Dim laUserPermission(3) As Byte
        Dim lsUserAllowPermissionSecurity As String
        Dim intCount As Short
        Dim iCounter As Short

        ' All four permission slots start at 1, so any slot the settings string leaves out stays
        ' allowed.
        For iCounter = CShort(0) To laUserPermission.Length - CInt(1)
            laUserPermission(iCounter) = "1"
        Next iCounter

        Session("AllowToUse_ProjCenter") = True
        Session("AllowUpdate_ProjCenter") = True

        Session("AllowUpdate_FilterManagers") = True

        Try
            'To get security settings for this particular form
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' Settings are fetched for form 71 using UID, while the supervisor bypass above is
                ' decided by the session user id.
                lsUserAllowPermissionSecurity = gf_GetSecuritySettings(71, UID, Session("cnGlobal"), True, False)

                ' Each pass replaces non-overlapping "||" pairs, so a run of empty slots needs
                ' more than one pass: "|0|||" becomes "|0|1||" and then "|0|1|1|".
                lsUserAllowPermissionSecurity = lsUserAllowPermissionSecurity.Replace("||", "|1|")
                lsUserAllowPermissionSecurity = lsUserAllowPermissionSecurity.Replace("||", "|1|")
                lsUserAllowPermissionSecurity = lsUserAllowPermissionSecurity.Replace("||", "|1|")

                ' A leading pipe means the string is wrapped in pipes, and Mid drops the first and
                ' last character. For example, "|0|1|1|" becomes "0|1|1".
                If Left(lsUserAllowPermissionSecurity, 1) = "|" Then
                    lsUserAllowPermissionSecurity = Mid(lsUserAllowPermissionSecurity, 2, lsUserAllowPermissionSecurity.Length - 2)
                End If

                ' Stepping by 2 reads the single character at each even index and skips the
                ' separators, so "0|1|1" puts 0, 1 and 1 into slots 0, 1 and 2. The empty Catches
                ' ignore entries past slot 3.
                For iCounter = 0 To Len(Trim(lsUserAllowPermissionSecurity)) - 1 Step CInt(2)
                    Try
                        laUserPermission(intCount) = "1"
                    Catch
                    End Try
                    Try
                        laUserPermission(intCount) = lsUserAllowPermissionSecurity.Substring(iCounter, 1)
                    Catch
                    End Try
                    intCount += 1
                Next iCounter


                ' Slot 0 grants use of the page, slot 1 project-center updates, and slot 2 the
                ' manager filter.
                If laUserPermission(0) = 0 Then
                    Session("AllowToUse_ProjCenter") = False
                End If

                If Session("AllowToUse_ProjCenter") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    ' Response.End stops the page by aborting the thread, which is why the Catch
                    ' below excludes ThreadAbortException.
                    Response.End()
                End If


                If laUserPermission(1) = 0 Then
                    Session("AllowUpdate_ProjCenter") = False
                End If

                If laUserPermission(2) = 0 Then
                    Session("AllowUpdate_FilterManagers") = False
                End If

            End If
        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            ' Any other failure while reading settings denies all three rights and ends the
            ' response with the permission message.
            Session("AllowToUse_ProjCenter") = False
            Session("AllowUpdate_ProjCenter") = False
            Session("AllowUpdate_FilterManagers") = False
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End Try
    End Sub


    Private Sub gridToDoLists_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridToDoLists.SortCommand
        fp_GetManagers_filters()

        Dim dt1 As New DataTable()

        Try
            Dim mSortOrder As String
            ' Clicking the same column again flips the order, and a new column starts ascending.
            If Session("fs_LastSortField_TODO") = e.SortExpression.ToString Then
                If Session("fs_LastSortOrder_TODO") = "ASC" Then
                    mSortOrder = e.SortExpression.ToString & " DESC"
                    Session("fs_LastSortOrder_TODO") = "DESC"
                Else
                    mSortOrder = e.SortExpression.ToString & " ASC"
                    Session("fs_LastSortOrder_TODO") = "ASC"
                End If
            Else
                mSortOrder = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder_TODO") = "ASC"
            End If

            Session("fs_LastSortField_TODO") = e.SortExpression.ToString
            Session("fs_OrderBy_TODO") = "ORDER BY " & mSortOrder
            Dim lsWhere As String = ""
            ' The query is rebuilt with the same ownership rule as BindGrids, with apostrophes in
            ' the user id doubled.
            Session("fs_sSQL_TODO") = "SELECT * FROM ToDoTable WHERE 1=1 "
            If Session("giToDo_AllowRUDForAllEmpData") = False Then
                Session("fs_sSQL_TODO") += " AND (OwnerID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "'" & " OR AssignedTo = '" & Session("gs_UserID").ToString.Replace("'", "''") & "')"
            End If
            Session("fs_sSQL_TODO") += Session("fs_OrderBy_TODO") & ";"
            ' The current page index is kept, and the page size is 20, as in BindGrids.
            dt1 = gf_GetDataTable(Session("cnGlobal"), Session("fs_sSQL_TODO"), CShort(gridToDoLists.CurrentPageIndex), CShort(20), Session("MaximumRecords"), False)
            gridToDoLists.DataSource = dt1
            gridToDoLists.DataBind()
            ' The chosen order is saved for the user under GRIDSORTFIELD_TODOTASKS.
            gf_WriteSettings(Session("cnGlobal"), "GRIDSORTFIELD_TODOTASKS", mSortOrder, True, Session("gs_UserID").ToUpper)

            Me.hdn_todolist.Value = 1

            Me.postback.Value = 1

        Catch
            ClientScript.RegisterStartupScript(Me.GetType(), "ToDoSortError", "alert('Unable to load the to-do list.');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Binds one page of messages for the current user. By default it shows 15 per page, newest
    ''' first.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Short = 0,
                                                    Optional ByVal pPageSize As Short = 15,
                                                    Optional ByVal pSortField As String = " ORDER BY MessageDate DESC;")
        Dim TempDt As New DataTable
        Dim MsgCount As Integer
        Dim lsSQL As String = ""
        Dim lsWhere As String = ""
        Try
            ' Without read permission nothing is bound and view_message keeps its current
            ' visibility.
            If Session("giMS_AllowRead") = True Then
                view_message.Visible = True
                gridMessage.CurrentPageIndex = pCurrentPage
                gridMessage.PageSize = pPageSize

                ' Any List value in the query string switches to sent messages, which hide
                ' DeleteStatus 1. The default inbox hides DeleteStatus 2.
                If Request.Item("List") <> Nothing Then
                    lsWhere = "WHERE MessageFrom='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND DeleteStatus <> 1 "
                Else
                    lsWhere = "WHERE MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND DeleteStatus <> 2 "
                End If

                ' pSortField is appended right after the WHERE clause, so callers pass a complete
                ' ORDER BY text.
                lsSQL = "SELECT MessageID, MessageDate, MessageFrom, MessageTo, MessageReaded, HasLinkedFiles, DeleteStatus, "
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    lsSQL += " Message " & " FROM MessageTable " & lsWhere & pSortField
                Else
                    lsSQL += " Message" & " FROM MessageTable " & lsWhere & pSortField
                End If

                ' The count uses the same WHERE, so VirtualItemCount matches the filtered rows.
                ' This lets the grid draw pager links while gf_GetDataTable returns only the
                ' requested page.
                Dim MsgCountSQL As String = "SELECT count(*) FROM MessageTable " & lsWhere & ";"

                ' Get Record count....
                Dim lsTest As Object = gf_ExecuteQueryScalar(MsgCountSQL, Session("cnGlobal"))
                If lsTest <> "" Then
                    MsgCount = lsTest
                Else
                    MsgCount = 0
                End If

                gridMessage.VirtualItemCount = MsgCount

                TempDt = gf_GetDataTable(Session("CnGlobal"), lsSQL, CShort(pCurrentPage), CShort(pPageSize), Session("MaximumRecords"), False)
                gridMessage.DataSource = TempDt
                gridMessage.DataBind()

            End If
        Catch ex As Exception
            ClientScript.RegisterStartupScript(Me.GetType(), "MessageGridError", "alert('Unable to load messages.');", True)
        Finally
            TempDt.Dispose()
        End Try
    End Sub

    Private Sub fp_getCountfor_message_todolist()
        Dim Count_ As Integer = 0

        Dim lblCount_ As String = ""

        If Session("giMS_AllowRead") = True Then
            Dim lsWHERE As String = ""
            ' Counts received messages whose DeleteStatus is 0, 1 or Null, leaving out status 2
            ' rows as the inbox grid does.
            lblCount_ = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM MessageTable  WHERE ((DeleteStatus = 0 OR DeleteStatus IS NULL) OR DeleteStatus = 1) AND MessageTable.MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
            If lblCount_ <> "" Then
                Count_ = CInt(lblCount_)
            Else
                Count_ = 0
            End If

            If Count_ > 0 Then
                lblmsgCount.Text = " [ " & Count_ & " ]"
            Else
                lblmsgCount.Text = " [ " & Count_ & " ]"
            End If
        End If

        ' The to-do count runs even without message read permission. It counts every row the user
        ' owns or is assigned, whatever its Status.
        lblCount_ = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ToDoTable WHERE  OwnerID = '" & Session("gs_UserID").ToString.Replace("'", "''") & "'" & " OR AssignedTo = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'", Session("cnGlobal"))
        If lblCount_ <> "" Then
            Count_ = CInt(lblCount_)
        Else
            Count_ = 0
        End If
        If Count_ > 0 Then
            lbldolistCount.Text = " [ " & Count_ & " ]"
        Else
            lbldolistCount.Text = " [ " & Count_ & " ]"
        End If

    End Sub


    Private Sub gridMessage_PageIndexChanged(ByVal source As Object, _
    ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridMessage.PageIndexChanged

        fp_GetManagers_filters()

        'This event handles when the user clicks on the page numbers at the bottom of the grid.
        'The DataGrid needs an integer index instead of page number.
        Try
            gridMessage.CurrentPageIndex = e.NewPageIndex

            ' Paging reuses the field and order stored by gridMessage_SortCommand. With none
            ' stored, messages come newest first.
            fp_BindGrid(e.NewPageIndex, 15, If(Session("LastSortField_Msg") Is Nothing, " ORDER BY MessageDate DESC;", " ORDER BY " & Session("LastSortField_Msg") & " " & Session("LastSortOrder_Msg")))

            ' The selection is cleared because the new page holds different rows.
            gridMessage.SelectedIndex = -1


        Catch ex As Exception
        End Try

        Me.hdn_messages.Value = 1

        Me.postback.Value = 1

    End Sub

    Private Sub gridMessage_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridMessage.SortCommand
        fp_GetManagers_filters()
        Dim SortExpr As String

        ' The same column clicked again flips ASC and DESC, and a new column starts ascending. The
        ' stored field and order are what the page handler reads back.
        If Session("LastSortField_Msg") = e.SortExpression.ToString Then
            If Session("LastSortOrder_Msg") = "ASC" Then
                SortExpr = " ORDER BY " & e.SortExpression.ToString & " DESC"
                Session("LastSortOrder_Msg") = "DESC"
            Else
                SortExpr = " ORDER BY " & e.SortExpression.ToString & " ASC"
                Session("LastSortOrder_Msg") = "ASC"
            End If
        Else
            SortExpr = " ORDER BY " & e.SortExpression.ToString & " ASC"
            Session("LastSortOrder_Msg") = "ASC"
        End If
        Session("LastSortField_Msg") = e.SortExpression.ToString

        ' The current page index is kept, so sorting reorders the data shown at that same page.
        fp_BindGrid(gridMessage.CurrentPageIndex, 15, SortExpr)

        Me.hdn_messages.Value = 1

        Me.postback.Value = 1

    End Sub


End Class
