' Serves the project list page: it handles searching the project grid, loads one project's details
' into session, checks for duplicate project IDs, updates billable flags on time entries, and
' builds client, manager and project lookup tables for the page's lists. Most of the shared state
' lives in session: the SQL pieces "pfs_Select", "fs_ProjectWhere" and "projcenter_OrderBy" are
' joined into "pfs_sSQL", and each grid refill passes that to gf_GetDataTable. Whenever the grid
' is rebuilt, the comparison choice saved in session is applied first. Context values such as
' ProjectID, ProjectMode and pClientID are cleared or filled in session for the project-edit flow.
Partial Public Class ProjectCenter_frmProjectCenterListView
    Inherits System.Web.UI.Page

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim cmd As OleDb.OleDbCommand
        Dim iTotalRecords As Integer
        Dim MatchedState As String

        ' The grid is rebuilt on this postback, so the comparison choice saved in session is
        ' applied before any data is bound.
        Call fp_ComparisonDataTable(Session.Item("comp_table"))
        ' With no sort column picked yet, the search runs against ProjectID.
        If Session("ProjectSortField") = "" Then
            Session("ProjectSortField") = "ProjectID"
        End If

        Session("ProjectMode") = ""
        If txtFind.Text <> "" Then
            ' The search text is wrapped in wildcards, so "ABC" becomes "WHERE (ProjectID Like
            ' '%ABC%')". Single quotes are doubled so the text stays one SQL literal.
            Session("fs_ProjectWhere") = " WHERE (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
        Else
            Session("fs_ProjectWhere") = ""
        End If

        ' This count decides the path below: nothing found resets the grid, a positive count sets
        ' the pager total, and a null result shows a message.
        cmd = New OleDb.OleDbCommand("SELECT COUNT(*) FROM Project " & Session("fs_ProjectWhere"), Session("cnGlobal"))
        'Re-Bind the datagrid

        Try
            If Not IsDBNull(cmd.ExecuteScalar()) Then
                iTotalRecords = cmd.ExecuteScalar()

                ' On zero matches the grid goes back to the unfiltered list on page 0, and the
                ' search box and stored filter are cleared so the next refresh is not filtered.
                If iTotalRecords = 0 Then
                    cmd.Dispose()
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please search again for an item in Code:Sub format. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

                    Session("pfs_sSQL") = Session("pfs_Select") & Session("projcenter_OrderBy") & ";"


                    gridProject.CurrentPageIndex = 0
                    dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)

                    Call mdlGProc.BindGrid(gridProject, dt)
                    gridProject.SelectedIndex = -1
                    txtFind.Text = ""
                    Session("fs_ProjectWhere") = ""
                    Return
                Else
                    ' The total is set on the grid so its pager can show all pages while
                    ' gf_GetDataTable returns only the rows of one page.
                    gridProject.VirtualItemCount = iTotalRecords
                End If

                ' The filter is rebuilt to start with AND instead of WHERE, because it is appended
                ' after pfs_Select rather than after "FROM Project".
                If txtFind.Text <> "" And Not chkShowActive.Checked Then
                    Session("fs_ProjectWhere") = " AND (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
                ElseIf Session("fs_ProjectWhere") = "PercentComplete" Then
                    Session("fs_ProjectWhere") = " AND (" & Session("ProjectSortField") & " Like " & txtFind.Text & ") "
                Else
                    ' Any other case refills the grid through fp_PopulateProjectGrid and clears
                    ' the filter, so the SQL built next has no search condition.
                    Call fp_PopulateProjectGrid(0)
                    Session("fs_ProjectWhere") = ""
                End If

                Session("pfs_sSQL") = Session("pfs_Select") & Session("fs_ProjectWhere") & Session("projcenter_OrderBy") & ";"

                gridProject.CurrentPageIndex = 0
                dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)


                ' Looks up the status of an exact project ID. Text with a colon is used as it
                ' stands, so "ABC:01" looks for ProjectID='ABC:01'. Text without one gets a colon
                ' added, so "ABC" looks for ProjectID='ABC:'.
                MatchedState = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project where ProjectID='" & IIf(txtFind.Text.Trim().Contains(":"), txtFind.Text.Trim().Replace("'", "''") & "'", txtFind.Text.Trim().Replace("'", "''") + ":'"), Session("cnGlobal"))
                ' When the exact match is inactive or archived, the user is told and the filtered
                ' table is replaced by the unfiltered list before binding.
                If MatchedState.ToString = "Inactive" Or MatchedState.ToString = "Archived" Then
                    Alert.Show("The record you are looking for is either archived, inactive or does not exist.If you have set any filters, you may need to turn them off and try again.", "alert")
                    Session("pfs_sSQL") = Session("pfs_Select") & Session("projcenter_OrderBy") & ";"
                    dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
                End If
                Call mdlGProc.BindGrid(gridProject, dt)
                gridProject.SelectedIndex = -1
            Else
                ' A null count still sets the pager total to 1 and clears the selection, but the
                ' grid is not rebound.
                iTotalRecords = 1
                gridProject.VirtualItemCount = iTotalRecords
                gridProject.SelectedIndex = -1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

            cmd.Dispose()
            cmd = Nothing

        Catch ex As Exception
            ' Any database error ends up here and shows one generic message. The Finally block
            ' still disposes the command.
            Alert.Show("Your search could not be completed. Please try again.", "alert")
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' pDoReset clears the current project context. pDoFlood with a non-empty pID then reloads that
    ''' context from the Project row, so a reset followed by a flood leaves only the new project's
    ''' values.
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        If pDoReset Then
            Try
                ' Errors during the reset are ignored, so a failure here does not stop the flood
                ' step below.
                FSChildNodes.Clear()

                Session("ProjectMode") = ""
                Session("ProjectID") = ""
                Session("pClientID") = ""
            Catch ex As Exception
            End Try
        End If

        If pDoFlood Then
            Dim dr As System.Data.OleDb.OleDbDataReader = Nothing
            Dim cmd As System.Data.OleDb.OleDbCommand = Nothing
            Dim dDate As DateTime
            Dim strTemp As String = String.Empty
            Dim strSql As String = String.Empty


            If pID <> "" Then
                ' The ID is passed as a parameter, not joined into the text, so quotes in it
                ' cannot change the SQL.
                strSql = "SELECT * FROM Project WHERE ProjectID = ?;"
                Try
                    cmd = New System.Data.OleDb.OleDbCommand(strSql, Session("CnGlobal"))
                    cmd.Parameters.AddWithValue("ProjectID", pID)

                    dr = cmd.ExecuteReader
                    ' Each row read overwrites the same session keys, so the last row wins. When
                    ' no row matches, the values cleared by a reset stay empty.
                    While dr.Read
                        Session("ProjectMode") = "Edit"
                        Session("ProjectName") = dr("ProjectName")
                        ' Appending "" turns a null ProjectID into an empty string before it is
                        ' stored.
                        Session("ProjectID") = dr("ProjectID") & ""
                        Session("pClientID") = dr("ClientID")
                        Session("CheckSameAsClient") = "0"
                    End While
                    dr.Close()
                    dr = Nothing
                Catch ex As Exception
                    ' A failed read leaves the sub at once, but the Finally block still runs and
                    ' disposes the command.
                    Exit Sub
                Finally

                    cmd.Dispose()
                    cmd = Nothing
                    strSql = Nothing
                    dDate = Nothing
                    strTemp = Nothing
                End Try
            End If
        End If

    End Sub


    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click

        Session("ProjectMode") = ""
        ' The image button and the link do the same thing: they clear the edit mode and open the
        ' same report.
        gp_OpenReport("Project Master File (Details)", Session, Me.Page, True, False)

    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click

        Session("ProjectMode") = ""
        gp_OpenReport("Project Master File (Details)", Session, Me.Page, True, False)

    End Sub


    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click

        ' The help image and help link do nothing except clear the edit mode.
        Session("ProjectMode") = ""

    End Sub

    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click

        Session("ProjectMode") = ""

    End Sub

    ''' <summary>
    ''' Returns True and registers an alert when a Project row already has the trimmed ID. If the
    ''' query throws, the error is swallowed and the Boolean result keeps its default of False.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        Dim cmd As System.Data.OleDb.OleDbCommand

        cmd = New System.Data.OleDb.OleDbCommand("SELECT Count(*) FROM Project WHERE ProjectID=?", Session("cnGlobal"))
        cmd.Parameters.AddWithValue("ProjectID", Trim(ProjID))

        Try
            If cmd.ExecuteScalar > 0 Then

                ' The alert text uses the custom label held in session, so it names the entity the
                ' way the user's setup does.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session.Item("gs_Project_CusLabels_0") & " ID. Code and phase combination must be unique.'); </script>")
                ff_IsDuplicateProjectID = True

            Else
                ff_IsDuplicateProjectID = False
            End If
        Catch ex As Exception

        Finally
            cmd.Dispose()
        End Try
    End Function

    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        Dim strMessage As String

        ' The table is only loaded when it is empty or a reload is forced, so repeated calls do
        ' not add the same row twice.
        If f_dtProject.Rows.Count < 1 Or FillTable Then
            strMessage = "SELECT Project.* FROM Project WHERE ProjectID=?"
            ' The adapter is given the connection string rather than the shared connection, so
            ' Fill opens and closes a connection of its own.
            dAdapterDest = New OleDb.OleDbDataAdapter(strMessage, CStr(Session("gs_ConnectString")))
            dAdapterDest.SelectCommand.Parameters.AddWithValue("ProjectID", Session("ProjectID") & "")
            dAdapterDest.Fill(f_dtProject)
        End If
    End Sub

    Private Sub fp_MarkTEasBillable(ByVal blnBillable As Boolean)
        Dim strSql As String = String.Empty
        Dim cmd As System.Data.OleDb.OleDbCommand

        If blnBillable Then
            ' Marking billable sets TEBill to -1 (true) only on this project's unbilled entries
            ' whose activity is itself billable.
            strSql = "UPDATE TimeEntry SET TEBill = -1 WHERE ((ProjectID = ?"
            strSql = strSql & ") AND (TEBill = 0)  AND (ActivityID IN (SELECT ActivityID FROM "
            strSql = strSql & "Activity WHERE ActivityBillable = -1)));"
        ElseIf Not blnBillable Then
            ' Clearing billable sets TEBill to 0 on every billable entry of the project, whatever
            ' the activity.
            strSql = "UPDATE TimeEntry SET TEBill = 0 WHERE ((ProjectID = ?"
            strSql = strSql & ") AND (TEBill = -1));"
        End If

        Try
            'Update record

            cmd = New System.Data.OleDb.OleDbCommand(strSql, Session("cnGlobal"))
            ' The project comes from session, so Session("ProjectID") must be set before this is
            ' called. Errors from the update are ignored.
            cmd.Parameters.AddWithValue("ProjectID", Session("ProjectID") & "")
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds three lookup tables in session: ClientData, ManagerData and ProjPhaseData.
    ''' FloodClientOnly stops after the client table. Each block has its own Try, so a failure in
    ''' one leaves the others unaffected.
    ''' </summary>
    Private Sub fp_PopulateAjaxTable(Optional ByVal FloodClientOnly As Boolean = False)
        Dim tempDataRow As DataRow = Nothing
        Dim dtempdt As DataTable = Nothing
        Dim tempSQLString As String
        Dim theSettings As String
        Dim strAux As String

        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Each ID row joins the fields with " |. ". The SQL branch wraps the fields in
                ' coalesce, because + yields null when any part is null.
                tempSQLString = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                tempSQLString = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. ""   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID  FROM Client "
            End If

            ' When security is on, a user other than SUPERVISOR who is not exempt only sees
            ' clients that own a project linked to that user in EmployeeControl with ControlType
            ' 1.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                tempSQLString = tempSQLString + "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                tempSQLString = tempSQLString + "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                tempSQLString = tempSQLString + "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC2 "
                tempSQLString = tempSQLString + "ON Project.ProjectID = EC2.ControlID) EC "
                tempSQLString = tempSQLString + "ON Client.ClientID = EC.ClientID "
            End If

            tempSQLString = tempSQLString + " WHERE (Status = 'Active'  OR Status Is Null) "
            theSettings = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
            tempSQLString = tempSQLString + " ORDER BY Client.ClientID;"

            dtempdt = gf_GetDataTable(Session("cnGlobal"), tempSQLString, 0, 10, Session("MaximumRecords"), True)
            ' A blank row is inserted at position 0 so the client list opens with an empty choice.
            tempDataRow = dtempdt.NewRow()
            tempDataRow(0) = ""
            dtempdt.Rows.InsertAt(tempDataRow, 0)
            Session("ClientData") = dtempdt
        Catch ex As Exception

        End Try

        If FloodClientOnly Then
            Exit Sub
        End If

        'Building Employee data table
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                tempSQLString = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                tempSQLString = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            tempSQLString = tempSQLString + " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "
            strAux = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If strAux.EndsWith(",") Then strAux = strAux.Substring(0, strAux.Length - 1)
            tempSQLString = tempSQLString + " ORDER BY EmployeeID;"

            dtempdt = gf_GetDataTable(Session("CnGlobal"), tempSQLString, 1, 100, Session("MaximumRecords"), True)
            Session("ManagerData") = dtempdt
            dtempdt.Dispose()

        Catch ex As Exception

        End Try

        'Code:sub
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                tempSQLString = "SELECT ProjectID  AS ID FROM Project "
            Else
                tempSQLString = "SELECT ProjectID  AS ID   FROM Project "
            End If

            ' Unless the employee-control check is skipped, only projects linked to the user in
            ' EmployeeControl are listed.
            If Session("giProject_SkipEmployeeControl") = False Then
                tempSQLString = tempSQLString + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
                tempSQLString = tempSQLString & " ON Project.ProjectID = EC.ControlID "
            End If

            tempSQLString = tempSQLString & " WHERE ( ProjectStatus <> 'Inactive')"

            ' A user without read/update/delete rights on all projects, other than SUPERVISOR, is
            ' also limited to projects whose EmployeeID is their own.
            If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                tempSQLString = tempSQLString + " AND EmployeeID='" & Replace(Session("gs_UserID") & "", "'", "''") & "'"
            End If

            tempSQLString = tempSQLString & "  ORDER BY ProjectID;"

            dtempdt = gf_GetDataTable(Session("CnGlobal"), tempSQLString, 1, 100, Session("MaximumRecords"), True)
            Session("ProjPhaseData") = dtempdt
            dtempdt.Dispose()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_GetClientSecurity(ByVal UID As String)

        ' Seventeen flags, indexes 0 to 16. Each starts as 1 (allowed), so a user who is not
        ' checked keeps full rights.
        Dim arrACSecurity(16) As Byte
        Dim SecurityString As String
        Dim SecurityIndex As Int16
        Dim I As Int16

        Try
            Session("AllowAddNew_ClientProjScreen") = True

            For I = 0 To arrACSecurity.Length - 1
                arrACSecurity(I) = "1"
            Next

            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                'put security check here - if user does not have security rights to view
                'this function - then put a msgbox with the rights error message and
                'Exit Sub. If there are security rights - then continue with the processing

                SecurityString = gf_GetSecuritySettings(6, UID, Session("cnGlobal"), True, False)
                ' Each empty slot between pipes is filled with 1. One pass turns "|||" into
                ' "|1||", and a second pass gives "|1|1|", so the repeats cover runs of empty
                ' slots.
                SecurityString = SecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' A leading pipe makes it drop the first and last characters, so "|1|0|1|" becomes
                ' "1|0|1".
                If Left(SecurityString, 1) = "|" Then SecurityString = Mid(SecurityString, 2, SecurityString.Length - 2)

                'Assign the security string to an array
                For I = 0 To Len(Trim(SecurityString)) - 1 Step 2
                    Try
                        ' Stepping by 2 reads the characters at 0, 2 and 4, so "1|0|1" gives flags
                        ' 1, 0, 1. Any index past 16 throws, and the empty Catch blocks ignore it.
                        arrACSecurity(SecurityIndex) = "1"
                    Catch
                    End Try
                    Try
                        arrACSecurity(SecurityIndex) = SecurityString.Substring(I, 1)
                    Catch
                    End Try

                    SecurityIndex += 1
                Next

                ' The fourth flag (index 3) set to 0 turns off adding new entries from this
                ' screen.
                If arrACSecurity(3) = 0 Then
                    Session("AllowAddNew_ClientProjScreen") = False
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
