' Lets a user view and change which reports are linked to an employee ID through the ReportControl
' table, shown in a paged, sortable DataGrid. Every load first compares Session("ID") with the
' current session ID and ends the response if they differ. On a first visit with a VWBY query
' value, the employee box is filled and the grid is bound. fp_PopulateGrid and the sort handler
' build the same UNION query and store it in Session("fs_AssignFS_RepSecurity"), and the
' page-change handler reruns that stored query. Saving deletes the employee's ReportControl rows
' for the reports on the current page, inserts one row per unchecked ChkAsn box, then rebinds the
' grid.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDB
Imports System.Diagnostics

Partial Class ReportList_ReportSecurity
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the rows fetched by the page-change handler; the sort handler fills its own local
    ''' table instead.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Filled on first load by gf_GetSettings for the MAX_RECORDS key.
    ''' </summary>
    Dim fs_MaxRecords As Integer


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A stored ID that no longer matches the session ID is treated as an expired session, and
        ' Response.End stops the page here so no later step runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Call gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Page.IsPostBack = False Then
            '-- build query strings to use for the report parameters window
            Call gp_FillNumofGridRowsDropdown(ddRows)          '--Setup the control with Options.
            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

            Call fp_SetControlSizes()
            ' Only the order is seeded, not the last sort field, so the first column click
            ' compares against an unset field and sorts ascending.
            Session("fs_LastSortOrder_RepSecurity") = "ASC"

            ' Without VWBY the grid is left unbound and only the help links are wired; with it the
            ' trimmed query value becomes the employee ID and the first page is loaded.
            If Not Request.QueryString("VWBY") Is Nothing Then
                txtEmpID.Text = Request.QueryString("VWBY").Trim
                fp_PopulateGrid(gridReportSecurity.CurrentPageIndex, False)
            Else
                Call fp_SetControlAttributes()
                Exit Sub
            End If

            Call fp_SetControlAttributes()
        End If
    End Sub

    Private Sub fp_GetProjectSecurity(ByVal UID As String)

    End Sub
    Private Sub fp_ImplementSecurity()

    End Sub
    Sub fp_SetControlAttributes()
        ' The help image button and the help link both call the client DisplayHelp function with
        ' the same page.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/report_security.htm',false);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/report_security.htm',false);")
    End Sub


    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' Going back to page 0 keeps the index in range when the page size changes, and the
            ' refetch happens only if rows are already shown. fp_PopulateGrid rebuilds its query
            ' ordered by report name, so any column sort is dropped here.
            gridReportSecurity.CurrentPageIndex = 0
            gridReportSecurity.PageSize = CInt(ddRows.SelectedValue)
            If gridReportSecurity.Items.Count > 0 Then
                fp_PopulateGrid(gridReportSecurity.CurrentPageIndex, False)
                gridReportSecurity.SelectedIndex = -1
            End If
        Catch
        End Try
    End Sub

    Protected Sub gridReportSecurity_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridReportSecurity.ItemDataBound
        ' For the SUPERVISOR ID (an exact, case-sensitive match after trimming), the fifth cell of
        ' every item with more than four cells, header included, is disabled.
        If txtEmpID.Text.Trim = "SUPERVISOR" AndAlso e.Item.Cells.Count > 4 Then
            e.Item.Cells(4).Enabled = False
        End If
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkHeader") Is Nothing Then
                    ' The header box gets a client handler that passes its own ClientID, the
                    ' ChkAsn id, the grid id and 3 to selectAllChk.
                    CType(e.Item.FindControl("chkHeader"), CheckBox).Attributes.Add("onclick", "javascript: selectAllChk('" + CType(e.Item.FindControl("chkHeader"), CheckBox).ClientID + "','ChkAsn','gridReportSecurity',3);")

                End If
        End Select
    End Sub

    Protected Sub gridReportSecurity_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridReportSecurity.PageIndexChanged
        Try
            gridReportSecurity.CurrentPageIndex = e.NewPageIndex
            ' Reruns the query last stored by fp_PopulateGrid or the sort handler, so the new page
            ' keeps that order; it passes the new page index and the selected rows value.
            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_AssignFS_RepSecurity"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            fp_UpdateDtableFields(dt)
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Load Error", "<script language=Javascript> alert('Unable to load the report list.'); </script>")
        End Try
    End Sub

    Private Sub gridReportSecurity_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridReportSecurity.SortCommand
        Dim fs_Temp As String = String.Empty
        Dim dt As New DataTable
        Dim fs_SQL As String
        Try
            '1- Check if you are clicking on the same column
            If Session("fs_LastSortField_RepSecurity") = e.SortExpression.ToString Then
                '-- Column is the same so check the last order by
                If Session("fs_LastSortOrder_RepSecurity") = "ASC" Then
                    '-- last sort was ASC so now switch to DESC
                    fs_Temp = e.SortExpression.ToString & " DESC"
                    Session("fs_LastSortOrder_RepSecurity") = "DESC"
                Else
                    '-- last sort was DESC so now switch to ASC
                    fs_Temp = e.SortExpression.ToString & " ASC"
                    Session("fs_LastSortOrder_RepSecurity") = "ASC"
                End If
            Else
                '-- New column so default to ASC
                fs_Temp = e.SortExpression.ToString & " ASC"
                Session("fs_LastSortOrder_RepSecurity") = "ASC"
            End If
            '-- Store the last field sorted on
            Session("SortField_RepSecurity") = e.SortExpression.ToString

            ' Same UNION as in fp_PopulateGrid: reports with a ReportControl row for this employee
            ' get Allow 0 and all others get Allow -1. Quotes in the ID are doubled before it is
            ' spliced into the SQL.
            fs_SQL = "SELECT 0 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            fs_SQL = fs_SQL & " WHERE ReportID IN(Select ReportID FROM ReportControl WHERE EmployeeID='"
            fs_SQL = fs_SQL & txtEmpID.Text.Trim.Replace("'", "''") & "') "
            fs_SQL = fs_SQL & "UNION SELECT -1 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            fs_SQL = fs_SQL & " WHERE ReportID NOT IN(Select ReportID FROM ReportControl WHERE EmployeeID='"
            fs_SQL = fs_SQL & txtEmpID.Text.Trim.Replace("'", "''") & "') "

            ' The ORDER BY follows the whole UNION, so both halves are sorted together; for
            ' example, clicking ReportName twice in a row gives ORDER BY ReportName ASC, then
            ' ORDER BY ReportName DESC.
            Session("fs_OrderBy_RepSecurity") = "ORDER BY " & fs_Temp
            ' This stored query is what the page-change handler runs, so later pages follow this
            ' sort; the semicolon-terminated copy in fs_sSQL_RepSecurity is the one fetched here.
            Session("fs_AssignFS_RepSecurity") = fs_SQL & " " & Session("fs_OrderBy_RepSecurity")

            Session("fs_sSQL_RepSecurity") = fs_SQL
            Session("fs_sSQL_RepSecurity") = Session("fs_sSQL_RepSecurity") & " " & Session("fs_OrderBy_RepSecurity") & ";"

            ' Unlike the other fetches, this one passes Session("MaximumRecords_AC") and 0 where
            ' they pass the ddRows value and Session("MaximumRecords"). It also binds the grid
            ' directly instead of going through fp_UpdateDtableFields.
            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_sSQL_RepSecurity"), gridReportSecurity.CurrentPageIndex, CInt(Session("MaximumRecords_AC")), 0, False)
            gridReportSecurity.DataSource = dt
            gridReportSecurity.DataBind()
            ' The field is recorded only after a successful bind, so if the fetch throws, the
            ' stored field keeps its old value while the stored order has already been flipped.
            Session("fs_LastSortField_RepSecurity") = e.SortExpression.ToString
            gridReportSecurity.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Binds through the table's DefaultView, and any error raised while binding is swallowed, so
    ''' callers never see an exception from here.
    ''' </summary>
    Public Sub fp_UpdateDtableFields(ByRef dt As DataTable)
        Try
            Dim dv As DataView
            Try
                dv = dt.DefaultView
                BindReportGrid(gridReportSecurity, dv)
            Catch ex As Exception

            End Try
        Finally
        End Try
    End Sub


    Public Sub BindReportGrid(ByRef grid As DataGrid, ByRef dv As DataView)
        grid.DataSource = Nothing
        grid.DataSource = dv
        grid.DataBind()
    End Sub


    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The window is closed on the client by an emitted script block; the close link registers
        ' the same script under the same key.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ' An empty employee box skips both the save and the rebind; after a save the grid reloads
        ' at the current page, ordered by report name.
        If txtEmpID.Text <> "" Then
            Call fp_Save()
            fp_PopulateGrid(gridReportSecurity.CurrentPageIndex, False)
        End If
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If txtEmpID.Text <> "" Then
            Call fp_Save()
            fp_PopulateGrid(gridReportSecurity.CurrentPageIndex, False)
        End If
    End Sub
    Private Sub fp_ImpementCutombels()

    End Sub
    Sub fp_PopulateGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        Try
            If PageNumber = 0 Then
                gridReportSecurity.CurrentPageIndex = 0
            Else
                gridReportSecurity.CurrentPageIndex = PageNumber
            End If

            ' The dropdown's string value is converted to the integer page size by late binding
            ' under Option Strict Off.
            gridReportSecurity.PageSize = ddRows.SelectedValue

            Dim fs_NumOfRows As Integer
            Dim fs_SQL As String
            Dim DT As DataTable
            '-- Set the number of rows on the grid.
            Dim recordCount As OleDbCommand
            ' The count covers every ReportList row, the same set the UNION splits between its two
            ' branches. The scalar is executed a second time to read the value, and a DBNull
            ' result counts as 1.
            recordCount = New OleDbCommand("SELECT COUNT(*) FROM REPORTLIST", Session("cnGlobal"))
            If Not IsDBNull(recordCount.ExecuteScalar) Then
                fs_NumOfRows = recordCount.ExecuteScalar()
            Else
                fs_NumOfRows = 1
            End If
            recordCount.Dispose()
            ' VirtualItemCount is the total the DataGrid pager uses when custom paging is on.
            gridReportSecurity.VirtualItemCount = fs_NumOfRows

            ' With no reports, the grid stays visible but is disabled.
            If fs_NumOfRows > 0 Then
                gridReportSecurity.Visible = True
                gridReportSecurity.Enabled = True
            Else
                gridReportSecurity.Visible = True
                gridReportSecurity.Enabled = False
            End If
            fs_SQL = "SELECT 0 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            fs_SQL = fs_SQL & " WHERE ReportID IN(Select ReportID FROM ReportControl WHERE EmployeeID='"
            fs_SQL = fs_SQL & txtEmpID.Text.Trim.Replace("'", "''") & "') "
            fs_SQL = fs_SQL & "UNION SELECT -1 AS Allow ,ReportID, ReportName,ReportGroup,ReportFileName,isSystemReport,LastUpdated FROM ReportList "
            fs_SQL = fs_SQL & " WHERE ReportID NOT IN(Select ReportID FROM ReportControl WHERE EmployeeID='"
            fs_SQL = fs_SQL & txtEmpID.Text.Trim.Replace("'", "''") & "') ORDER BY REPORTNAME"
            ' Stored so that the page-change handler can fetch other pages with this same
            ' name-ordered query.
            Session("fs_AssignFS_RepSecurity") = fs_SQL

            DT = New DataTable
            Try
                DT = gf_GetDataTable(Session("cnGlobal"), Session("fs_AssignFS_RepSecurity"), PageNumber, ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_UpdateDtableFields(DT)
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Load Error", "<script language=Javascript> alert('Unable to load the report list.'); </script>")
            Finally
                fs_SQL = Nothing
                fs_NumOfRows = 0
            End Try
        Catch
            ' Catches failures that happen before the fetch, such as in the count query or the
            ' page size conversion.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Load Error", "<script language=Javascript> alert('Unable to load the report list.'); </script>")
        End Try
    End Sub

    Private Sub fp_Save()
        Dim i As Integer
        Dim fi_RowCount As Integer
        Dim fs_ReportList As String = String.Empty
        Dim fs_AssetList As String = String.Empty
        Dim chkAssigned As CheckBox
        Dim fs_SQLStmt As String
        Dim ReportsForEmp As String
        Try
            ' This check ignores case, unlike the trimmed exact match in the ItemDataBound
            ' handler, so no ReportControl rows are ever changed for the SUPERVISOR ID.
            If txtEmpID.Text.ToUpper = "SUPERVISOR" Then
                Exit Sub
            End If

            txtEmpID.Focus()
            fs_SQLStmt = "" 'SQL Stmt to insert new emp's in DB

            '-- Get the number of Rows.
            fi_RowCount = gridReportSecurity.Items.Count

            ReportsForEmp = String.Empty

            'build sql statements for bulk deletion;
            For i = 0 To fi_RowCount - 1
                chkAssigned = gridReportSecurity.Items(i).FindControl("ChkAsn")
                ' Every row on the current page is listed, checked or not, with its cell 0 ID in
                ' braces; for example, IDs A and B give "'{A}' ,'{B}' " after TrimEnd.
                fs_ReportList = fs_ReportList & "'{" & gridReportSecurity.Items(i).Cells(0).Text & "}' ,"
            Next i

            If fs_ReportList <> "" Then
                fs_ReportList = fs_ReportList.TrimEnd(",")
            End If
            If fs_AssetList <> "" Then
                fs_AssetList = fs_AssetList.TrimEnd(",")
            End If
            ' The length test builds the DELETE only when at least one row was listed. Rows on
            ' other grid pages are never deleted or inserted, so each save affects only the
            ' displayed page.
            If fs_ReportList.Length > 5 Then
                fs_SQLStmt = "DELETE FROM ReportControl WHERE EmployeeID='" & txtEmpID.Text.Trim.Replace("'", "''") & "'"
                fs_SQLStmt = fs_SQLStmt & " AND ReportID IN(" & fs_ReportList & ");"
            End If

            ' The delete runs before the inserts, so saving the same page again replaces its rows
            ' instead of adding duplicate ReportControl rows.
            Call gf_ExecuteQuery(Session("cnGlobal"), fs_SQLStmt)

            '-- Build INSERT Statement
            fi_RowCount = gridReportSecurity.Items.Count

            For i = 0 To fi_RowCount - 1
                chkAssigned = gridReportSecurity.Items(i).FindControl("ChkAsn")

                ' Only unchecked boxes produce a ReportControl row, and a ReportControl row is
                ' what makes the query return Allow 0 for that report.
                If Not chkAssigned Is Nothing AndAlso chkAssigned.Checked = False Then
                    fs_ReportList = fs_ReportList & "'" & gridReportSecurity.Items(i).Cells(0).Text & "',"

                    ' Each insert gets a fresh GUID key and the current local time converted to
                    ' UTC. JET takes the date between # delimiters, while other providers get it
                    ' as a quoted string.
                    If UCase(Session("gs_DataProvider")) <> "JET" Then
                        fs_SQLStmt = "INSERT INTO ReportControl(ReportControlID,ReportID,EmployeeID, LastUpdated) VALUES "
                        fs_SQLStmt = fs_SQLStmt & " ( '{" & System.Guid.NewGuid().ToString & "}','{" & gridReportSecurity.Items(i).Cells(0).Text.ToString & "}',"
                        fs_SQLStmt = fs_SQLStmt & "'" & txtEmpID.Text.Trim.Replace("'", "''") & "', '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                        Call gf_ExecuteQuery(Session("cnGlobal"), fs_SQLStmt)
                    Else
                        fs_SQLStmt = "INSERT INTO ReportControl (ReportControlID,ReportID,EmployeeID, LastUpdated) " & _
                                                    " VALUES  "
                        fs_SQLStmt = fs_SQLStmt & " ('{" & System.Guid.NewGuid().ToString & "}','{" & gridReportSecurity.Items(i).Cells(0).Text.ToString & "}',"
                        fs_SQLStmt = fs_SQLStmt & "'" & txtEmpID.Text.Trim.Replace("'", "''") & "', #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                        Call gf_ExecuteQuery(Session("cnGlobal"), fs_SQLStmt)
                    End If
                End If
            Next i
        Catch ex As Exception
            ' A failure stops the loop, so rows already inserted remain while the later ones are
            ' not written.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ReportList_ReportSecurity), "Save Error", "<script language=Javascript> alert('Unable to save the report security settings.'); </script>")
        End Try
    End Sub

    Private Sub fp_SetControlSizes()

    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click

    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click

    End Sub

    Protected Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click

    End Sub

    Protected Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click

    End Sub
End Class
