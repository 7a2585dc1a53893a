' Loads the list of existing IDs a user can choose from, for the record type picked in
' SelectIDtoChange. The chosen index selects a branch that builds a SELECT, binds any '?'
' parameters, clears and fills a named table in the shared f_dsCommon DataSet, and publishes that
' table in Session("SelectedDataDatable"). For Client, Activity, Project and Expense the query can
' be limited to the rows the user controls through EmployeeControl, and most types also get their
' group rows. If the list is empty, an alert is shown, Session("SelectedID") is cleared and
' imgListOld loses its onclick. Otherwise txtNewID's MaxLength follows the ID column and
' fp_FillSelectedID is called. Merging stays enabled only for Activity and Expense, and Label3 is
' set from chkMerge at the end unless an early Exit Sub skipped that step.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Partial Public Class ChangeID
    Inherits System.Web.UI.Page

#Region "ComboBox Control Actions"

    ''' <summary>
    ''' Each case repeats the same sequence. It checks SelectedValue, picks a filter, builds the SQL
    ''' and binds positional parameters. Then it clears and fills the table, runs FillSchema, stores
    ''' the table in Session and checks the row count. After the Try it calls fp_FillSelectedID. An
    ''' Exit Sub inside a Try still runs that Try's Finally, which clears and focuses txtOldID. Any
    ''' Exit Sub skips the Label3 update at the bottom. An index outside 0 to 9 matches no case, so
    ''' only the label is set.
    ''' </summary>
    Protected Sub SelectIDtoChange_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectIDtoChange.SelectedIndexChanged

        'fill form with available records
        Select Case SelectIDtoChange.SelectedIndex
            ' Client turns merging off before the SelectedValue guard, so merging is off even when
            ' the guard fails. This guard sits outside the Try, so its Exit Sub leaves without
            ' running the Finally that clears txtOldID.
            Case 0 'Client
                Dim cmd_Client As OleDbDataAdapter = Nothing
                ' Holds the values for the '?' markers in fs_SQL. OleDb binds parameters by
                ' position, not by name, so values must be added in the same order their markers
                ' appear in the text.
                Dim lo_Params As New List(Of Object)
                chkMerge.Checked = False
                chkMerge.Enabled = False
                If SelectIDtoChange.SelectedValue = "Client" Then
                    Try
                        ' With fewer than 5 paid users the employee-control filter is always
                        ' skipped. For example, with 4 paid users every client is listed, whatever
                        ' the security setting says.
                        If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                            ViewState("giClient_SkipEmployeeControl") = True
                        Else
                            ' Reads the client security setting and stores it back as a plain
                            ' Boolean. A value that compares equal to True becomes True and
                            ' anything else becomes False, so the '= False' test below sees a
                            ' definite value.
                            ViewState("giClient_SkipEmployeeControl") = gf_GetSingleSecuritySetting(6, 15, 16)
                            If ViewState("giClient_SkipEmployeeControl") = True Then
                                ViewState("giClient_SkipEmployeeControl") = True
                            Else
                                ViewState("giClient_SkipEmployeeControl") = False
                            End If
                        End If

                        ' The restricted query applies only when three things hold: the filter is
                        ' not skipped, gb_SecurityOn is True, and the upper-cased user ID is not
                        ' SUPERVISOR. A user logged in as 'supervisor' in any letter case
                        ' therefore gets the full client list.
                        If ViewState("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            fs_SQL = "SELECT Client.ClientID, ClientCompany, "
                            fs_SQL = fs_SQL & "ClientLName, ClientFName, 0 as IsGroup "
                            fs_SQL = fs_SQL & "FROM Client "
                            ' Clients are reached through projects. The innermost query takes the
                            ' ControlIDs of the user's ControlType 1 rows and matches them to
                            ' Project.ProjectID. DISTINCT keeps each ClientID once, even when the
                            ' user controls several projects of the same client.
                            fs_SQL = fs_SQL & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                            fs_SQL = fs_SQL & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                            fs_SQL += "EmployeeControl.EmployeeID = ?) EC2 "
                            ' Concatenating an empty string makes the bound value a String even
                            ' when the session user entry is missing. This value fills the single
                            ' '?' in the inner query.
                            lo_Params.Add(Session("gs_UserID") & "")
                            fs_SQL = fs_SQL & "ON Project.ProjectID = EC2.ControlID) EC "
                            fs_SQL = fs_SQL & "ON Client.ClientID = EC.ClientID "
                        Else 'Fill grid with all available records
                            fs_SQL = "SELECT ClientID, ClientCompany, ClientLName, ClientFName,0 as IsGroup FROM Client "
                        End If


                        ' UNION appends client groups as extra rows shaped like clients. The group
                        ' name goes in ClientFName and IsGroup is -1 instead of 0, so callers can
                        ' tell group rows from client rows. The group 'ALL' is left out. UNION
                        ' also removes duplicate rows, and no ORDER BY is added for clients.
                        fs_SQL = fs_SQL & " UNION "
                        fs_SQL = fs_SQL & " SELECT CGID as ClientID, '' as ClientCompany, '' as ClientLName, CGName as ClientFName, -1 as IsGroup FROM ClientGroup WHERE CGID <> 'ALL'"

                        'fill datatable with available records
                        cmd_Client = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        ' The name passed to AddWithValue plays no part in positional binding.
                        ' Values take the '?' slots in list order, which here is at most one
                        ' value.
                        For Each lo_Param As Object In lo_Params
                            cmd_Client.SelectCommand.Parameters.AddWithValue("?", lo_Param)
                        Next

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("Client") IsNot Nothing Then
                            ' Emptying the table first means it holds only this query's rows.
                            ' Without it, Fill would add to or merge with rows left from an
                            ' earlier load of the same type.
                            f_dsCommon.Tables("Client").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_Client.Fill(f_dsCommon, "Client")
                        ' FillSchema runs after Fill to supply column metadata such as MaxLength.
                        ' The txtNewID limit below reads that value, and Fill with default
                        ' settings does not set it.
                        cmd_Client.FillSchema(f_dsCommon, SchemaType.Mapped, "Client")
                        ' The adapter is disposed here and again in the Finally. The Finally
                        ' covers paths where an exception skips this line.
                        cmd_Client.Dispose()


                        ' The table is published even when it is empty. Readers of
                        ' Session("SelectedDataDatable") then see the current type's table instead
                        ' of a table left by another type.
                        Session("SelectedDataDatable") = f_dsCommon.Tables("Client")

                        If f_dsCommon.Tables("Client") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("Client").Rows.Count <= 0 Then
                                ' An empty list ends the handler. The alert uses the session's
                                ' custom label for clients, the stored selection is dropped, and
                                ' imgListOld loses its onclick so clicking it runs no client
                                ' script. The Finally still clears txtOldID.
                                Alert.Show("There are no " & Session("Client_CustomLabel") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' Limits the new ID to the length the ClientID column allows, as
                                ' read from the schema loaded above. A typed ID therefore cannot
                                ' exceed the column width.
                                txtNewID.MaxLength = f_dsCommon.Tables("Client").Columns("ClientID").MaxLength
                            End If
                        End If
                        'clear merge ID box
                        CmbMergeID.Text = ""
                    Catch ex As Exception
                        ' After a caught exception execution continues past the Try. The row check
                        ' below can then still call fp_FillSelectedID if the Client table holds
                        ' rows.
                        gp_ExceptionHandler(ex)
                    Finally
                        If cmd_Client IsNot Nothing Then
                            cmd_Client.Dispose()
                            cmd_Client = Nothing
                        End If
                        ' Runs on every way out of the Try, including the empty-list Exit Sub. The
                        ' old ID box is therefore always blank after the list is reloaded.
                        txtOldID.Text = ""
                        txtOldID.Focus()

                    End Try
                Else
                    ' Reached when the index says Client but SelectedValue is not 'Client'. The
                    ' method leaves without loading anything and without setting Label3.
                    Exit Sub
                End If
                ' fp_FillSelectedID runs only when the table exists and has rows. This means the
                ' empty-list exit was not taken, or an exception left earlier rows in place.
                If f_dsCommon.Tables("Client") IsNot Nothing Then
                    If f_dsCommon.Tables("Client").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If
            ' Activity is one of only two types that enable merging. Checked keeps whatever state
            ' the user gave it, so Label3 can read 'Merge To:' after this case.
            Case 1 'Activity
                chkMerge.Enabled = True
                Dim cmd_Activity As OleDbDataAdapter = Nothing
                Dim lo_Params As New List(Of Object)
                Try
                    If SelectIDtoChange.SelectedValue = "Activity" Then
                        ' The same licence rule as Client applies: under 5 paid users there is no
                        ' per-employee filter. Otherwise the activity security setting decides,
                        ' normalised to a Boolean below.
                        If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                            ViewState("giActivity_SkipEmployeeControl") = True
                        Else
                            ViewState("giActivity_SkipEmployeeControl") = gf_GetSingleSecuritySetting(1, 11, 12)
                            If ViewState("giActivity_SkipEmployeeControl") = True Then
                                ViewState("giActivity_SkipEmployeeControl") = True
                            Else
                                ViewState("giActivity_SkipEmployeeControl") = False
                            End If
                        End If

                        ' The restricted list holds activities whose ID appears as a ControlType 2
                        ' ControlID for this user. The user ID is the single parameter.
                        If ViewState("giActivity_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            fs_SQL = "SELECT Activity.ActivityID, Activity.ActivityDescription, 0 as IsGroup "
                            fs_SQL = fs_SQL & " FROM Activity "
                            fs_SQL = fs_SQL & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 2 AND EmployeeID = ?) EC "
                            lo_Params.Add(Session("gs_UserID") & "")
                            fs_SQL = fs_SQL & " ON Activity.ActivityID = EC.ControlID "
                        Else 'Fill grid with all available records
                            fs_SQL = "SELECT ActivityID, ActivityDescription, 0 as IsGroup FROM Activity"
                        End If

                        fs_SQL = fs_SQL & " UNION "
                        ' Activity groups come from ActivityGroup with IsGroup -1, leaving out
                        ' 'ALL'. The ORDER BY on the next line sorts the combined result, so
                        ' groups and activities are interleaved by ID.
                        fs_SQL = fs_SQL & " SELECT AGID as ActivityID, AGDesc as ActivityDescription, -1 as IsGroup FROM ActivityGroup WHERE AGID <> 'ALL'"
                        fs_SQL = fs_SQL & "ORDER BY ActivityID;"
                        'fill datatable with available records
                        cmd_Activity = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        For Each lo_Param As Object In lo_Params
                            cmd_Activity.SelectCommand.Parameters.AddWithValue("?", lo_Param)
                        Next

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("Activity") IsNot Nothing Then
                            ' Clears the Activity table for the same reason as in the Client case.
                            ' The reload replaces the earlier list instead of adding to it.
                            f_dsCommon.Tables("Activity").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_Activity.Fill(f_dsCommon, "Activity")
                        ' Loads the Activity column metadata that the MaxLength step below depends
                        ' on.
                        cmd_Activity.FillSchema(f_dsCommon, SchemaType.Mapped, "Activity")
                        cmd_Activity.Dispose()


                        ' Stores the Activity table as the current list, even when it has no rows.
                        Session("SelectedDataDatable") = f_dsCommon.Tables("Activity")

                        If f_dsCommon.Tables("Activity") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("Activity").Rows.Count <= 0 Then
                                ' An empty activity list takes the same exit as Client: an alert,
                                ' no stored selection, and no onclick on imgListOld.
                                Alert.Show("There are no " & Session("Activity_CustomLabel") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' The new ID length is capped by the ActivityID column width from
                                ' the schema.
                                txtNewID.MaxLength = f_dsCommon.Tables("Activity").Columns("ActivityID").MaxLength
                            End If
                        End If
                        'clear merge ID box
                        CmbMergeID.Text = ""
                    Else
                        ' This guard sits inside the Try, so the Finally still clears txtOldID.
                        ' Label3 is not updated on this path.
                        Exit Sub
                    End If

                Catch ex As Exception
                    ' The exception is handled here and execution falls through to the row check
                    ' after the Try.
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_Activity IsNot Nothing Then
                        cmd_Activity.Dispose()
                        cmd_Activity = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only for a non-empty Activity table.
                If f_dsCommon.Tables("Activity") IsNot Nothing Then
                    If f_dsCommon.Tables("Activity").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If

            ' Employee does not check the paid-user count, gb_SecurityOn or the SUPERVISOR test.
            ' Only the two security settings below shape the filter. Rows whose IsSub is neither
            ' null nor 0 are excluded from the employee half.
            Case 2 'Employee
                Dim cmd_Emp As OleDbDataAdapter = Nothing
                Dim lo_Params As New List(Of Object)
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue = "Employee" Then
                        'fill datatable with available records
                        fs_SQL = "SELECT EmployeeID, EmpLName, EmpFName, IsSub, 0 as IsGroup FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"

                        ' The first setting decides whether the user is limited to their own
                        ' employee record. When it is False, ' AND EmployeeID = ?' is appended and
                        ' the user ID becomes the first parameter.
                        ViewState("giEmployee_SkipEmployeeControl") = gf_GetSingleSecuritySetting(9, 4, 13)
                        If ViewState("giEmployee_SkipEmployeeControl") = False Then
                            fs_SQL = fs_SQL + " AND EmployeeID = ?"    'Restrict to employees those employee has control
                            lo_Params.Add(Session("gs_UserID") & "")
                        End If

                        ' This reuses the key set just above, so after this line ViewState holds
                        ' only the manager setting. SQL AND binds tighter than OR, so this OR
                        ' clause repeats the IsSub test to keep its rows limited by it.
                        ViewState("giEmployee_SkipEmployeeControl") = gf_GetSingleSecuritySetting(9, 12, 13)
                        ' Worked case: first setting False and this one True gives '(IsSub...) AND
                        ' EmployeeID = ? OR (EmpManager = ? AND (IsSub...))' with the user ID
                        ' bound twice, listing the user plus the employees they manage. With both
                        ' settings True only the OR clause is added, and since the bare IsSub test
                        ' already matches every non-sub employee, all of them show.
                        If ViewState("giEmployee_SkipEmployeeControl") <> False Then
                            fs_SQL = fs_SQL + " OR (EmpManager = ? AND (IsSub IS NULL OR IsSub = 0))"
                            lo_Params.Add(Session("gs_UserID") & "")
                        End If

                        fs_SQL = fs_SQL & " UNION "
                        ' Only non-vendor employee groups (IsVendorGroup = 0) are added, leaving
                        ' out 'ALL'. IsVendorGroup fills the IsSub column so that both halves of
                        ' the UNION have matching columns.
                        fs_SQL = fs_SQL & " SELECT EGID as EmployeeID, '' as EmpLName, EGName as EmpFName, IsVendorGroup as IsSub, -1 as IsGroup FROM EmployeeGroup WHERE EGID <> 'ALL' AND IsVendorGroup = 0 "
                        fs_SQL = fs_SQL & " ORDER BY EmployeeID;"

                        'fill datatable with available records
                        cmd_Emp = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        ' Binds zero, one or two copies of the user ID, in the order the
                        ' conditions were appended above.
                        For Each lo_Param As Object In lo_Params
                            cmd_Emp.SelectCommand.Parameters.AddWithValue("?", lo_Param)
                        Next

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("Emp") IsNot Nothing Then
                            ' The 'Emp' table is shared with the Vendor case, so this Clear also
                            ' discards a vendor list loaded earlier.
                            f_dsCommon.Tables("Emp").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_Emp.Fill(f_dsCommon, "Emp")
                        ' Loads the schema of 'Emp', including the EmployeeID width used below.
                        cmd_Emp.FillSchema(f_dsCommon, SchemaType.Mapped, "Emp")
                        cmd_Emp.Dispose()


                        Session("SelectedDataDatable") = f_dsCommon.Tables("Emp")

                        If f_dsCommon.Tables("Emp") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("Emp").Rows.Count <= 0 Then
                                ' The alert text takes the employee custom label from Session.
                                Alert.Show("There are no " & Session("gs_Employee_CusLabels_0") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' The new ID length is capped by the EmployeeID column width.
                                txtNewID.MaxLength = f_dsCommon.Tables("Emp").Columns("EmployeeID").MaxLength
                            End If
                        End If
                        'clear merge ID box
                        CmbMergeID.Text = ""

                    Else
                        ' Leaves through the Finally when SelectedValue does not match 'Employee'.
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_Emp IsNot Nothing Then
                        cmd_Emp.Dispose()
                        cmd_Emp = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only when 'Emp' holds rows.
                If f_dsCommon.Tables("Emp") IsNot Nothing Then
                    If f_dsCommon.Tables("Emp").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If

            ' Service fee schedules use a plain list with no security filter, no group rows and no
            ' parameters. Unlike most other cases, this one does not clear the merge ID box.
            Case 3 'SFS
                Dim cmd_SFS As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue = "SFS" Then
                        fs_SQL = "SELECT FSID, FSName FROM FeeSchedule ORDER BY FSID;"
                        'fill datatable with available records
                        cmd_SFS = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("SFS") IsNot Nothing Then
                            ' Clears the SFS table before reloading it, as in the other cases.
                            f_dsCommon.Tables("SFS").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_SFS.Fill(f_dsCommon, "SFS")
                        cmd_SFS.FillSchema(f_dsCommon, SchemaType.Mapped, "SFS")
                        cmd_SFS.Dispose()


                        Session("SelectedDataDatable") = f_dsCommon.Tables("SFS")
                        If f_dsCommon.Tables("SFS") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("SFS").Rows.Count <= 0 Then
                                ' The message is fixed text rather than a custom label from
                                ' Session.
                                Alert.Show("There is no Service Fee Schedule on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' The new ID length is capped by the FSID column width.
                                txtNewID.MaxLength = f_dsCommon.Tables("SFS").Columns("FSID").MaxLength
                            End If
                        End If
                    Else
                        ' A mismatched SelectedValue leaves through the Finally without loading
                        ' anything.
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_SFS IsNot Nothing Then
                        cmd_SFS.Dispose()
                        cmd_SFS = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only for a non-empty SFS table.
                If f_dsCommon.Tables("SFS") IsNot Nothing Then
                    If f_dsCommon.Tables("SFS").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If
            ' Budgets are the Budget rows with IsEstimate = 0. The Estimate case reads the same
            ' table with IsEstimate = -1 into its own DataSet table, 'ESTIMATE', so the two lists
            ' never share rows.
            Case 4 'Budget
                Dim cmd_Budget As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue = "Budget" Then
                        fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget WHERE IsEstimate=0 ORDER BY BudgetID;"
                        'fill datatable with available records
                        cmd_Budget = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("BUDGET") IsNot Nothing Then
                            ' Clears 'BUDGET' so that it holds only the budgets from this load.
                            f_dsCommon.Tables("BUDGET").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_Budget.Fill(f_dsCommon, "BUDGET")
                        ' Loads the BUDGET column metadata for the BudgetID width check below.
                        cmd_Budget.FillSchema(f_dsCommon, SchemaType.Mapped, "BUDGET")
                        cmd_Budget.Dispose()


                        'Set the DataTable
                        Session("SelectedDataDatable") = f_dsCommon.Tables("BUDGET")
                        'Check if we have any rows to fill the Grid
                        If f_dsCommon.Tables("BUDGET") IsNot Nothing Then
                            If f_dsCommon.Tables("BUDGET").Rows.Count <= 0 Then
                                ' An empty budget list also blanks txtNewID. Estimate does the
                                ' same, while the other types leave the new ID text alone.
                                txtNewID.Text = ""
                                Alert.Show("There are no " & Session("Budget_CustomLabel") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' The new ID length is capped by the BudgetID column width.
                                txtNewID.MaxLength = f_dsCommon.Tables("BUDGET").Columns("BudgetID").MaxLength
                            End If
                        End If
                        txtNewID.Focus()
                    Else
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_Budget IsNot Nothing Then
                        cmd_Budget.Dispose()
                        cmd_Budget = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only when BUDGET has rows.
                If f_dsCommon.Tables("BUDGET") IsNot Nothing Then
                    If f_dsCommon.Tables("BUDGET").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If
                ' Runs only when the case is not left early, meaning after a filled list or after
                ' a caught exception. It does not run after the empty-list exit or the guard exit.
                lp_BudgetEstimateCommonData()
            ' The Project case follows the Client pattern, including the paid-user rule and the
            ' SUPERVISOR exemption, but it filters projects directly.
            Case 5 'Project
                'fill form with available records
                Dim cmd_Project As OleDbDataAdapter = Nothing
                Dim lo_Params As New List(Of Object)
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue = "Project" Then
                        If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                            ViewState("giProject_SkipEmployeeControl") = True
                        Else
                            ' Reads the project security setting and normalises it to a Boolean
                            ' below.
                            ViewState("giProject_SkipEmployeeControl") = gf_GetSingleSecuritySetting(16, 14, 16)
                            If ViewState("giProject_SkipEmployeeControl") = True Then
                                ViewState("giProject_SkipEmployeeControl") = True
                            Else
                                ViewState("giProject_SkipEmployeeControl") = False
                            End If
                        End If

                        ' The restricted list holds projects with a ControlType 1 EmployeeControl
                        ' row for the user. If the same project appears more than once for the
                        ' user, UNION's duplicate removal collapses it to one row.
                        If ViewState("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            fs_SQL = "SELECT ProjectID, ProjectName, 0 as IsGroup  FROM Project "
                            fs_SQL = fs_SQL & " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
                            fs_SQL = fs_SQL + " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID=? "
                            lo_Params.Add(Session("gs_UserID") & "")
                        Else 'Fill grid with all available records
                            fs_SQL = "SELECT ProjectID, ProjectName, 0 as IsGroup FROM Project"
                        End If
                        fs_SQL = fs_SQL & " UNION "
                        ' Project groups are added with IsGroup -1, leaving out 'ALL'. The whole
                        ' result is then sorted by ProjectID.
                        fs_SQL = fs_SQL & " SELECT PGID as ProjectID, PGName as ProjectName, -1 as IsGroup FROM ProjectGroup WHERE PGID <> 'ALL'"
                        fs_SQL = fs_SQL & " ORDER BY ProjectID;"

                        'fill datatable with available records
                        cmd_Project = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        For Each lo_Param As Object In lo_Params
                            cmd_Project.SelectCommand.Parameters.AddWithValue("?", lo_Param)
                        Next

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("Project") IsNot Nothing Then
                            ' Clears the Project table before refilling it.
                            f_dsCommon.Tables("Project").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_Project.Fill(f_dsCommon, "Project")
                        cmd_Project.FillSchema(f_dsCommon, SchemaType.Mapped, "Project")
                        cmd_Project.Dispose()


                        'Set the DataTable
                        Session("SelectedDataDatable") = f_dsCommon.Tables("Project")
                        'Check if we have any rows to fill the Grid
                        If f_dsCommon.Tables("Project") IsNot Nothing Then
                            If f_dsCommon.Tables("Project").Rows.Count <= 0 Then
                                ' The alert text takes the project custom label from Session.
                                Alert.Show("There are no " & Session("gs_Project_CusLabels_0") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else

                                ' The new ID length is capped by the ProjectID column width.
                                txtNewID.MaxLength = f_dsCommon.Tables("Project").Columns("ProjectID").MaxLength
                            End If
                        End If
                        'clear merge ID box
                        CmbMergeID.Text = ""
                    Else
                        ' Leaves through the Finally when SelectedValue is not 'Project'.
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_Project IsNot Nothing Then
                        cmd_Project.Dispose()
                        cmd_Project = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only for a non-empty Project table.
                If f_dsCommon.Tables("Project") IsNot Nothing Then
                    If f_dsCommon.Tables("Project").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If
            ' Expense is the second type that enables merging, and it leaves chkMerge.Checked as
            ' it was.
            Case 6 'Expense
                chkMerge.Enabled = True
                Dim cmd_EC As OleDbDataAdapter = Nothing
                Dim lo_Params As New List(Of Object)
                Try
                    If SelectIDtoChange.SelectedValue = "Expense" Then
                        If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                            ViewState("giExpense_SkipEmployeeControl") = True
                        Else
                            ' Reads the expense security setting, used only when there are 5 or
                            ' more paid users, and normalises it to a Boolean.
                            ViewState("giExpense_SkipEmployeeControl") = gf_GetSingleSecuritySetting(21, 11, 12)
                            If ViewState("giExpense_SkipEmployeeControl") = True Then
                                ViewState("giExpense_SkipEmployeeControl") = True
                            Else
                                ViewState("giExpense_SkipEmployeeControl") = False
                            End If
                        End If

                        ' The restricted list holds expenses matched by the user's ControlType 3
                        ' EmployeeControl rows.
                        If ViewState("giExpense_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            fs_SQL = "SELECT Expense.ExpID, Expense.ExpDescription, 0 as IsGroup "
                            fs_SQL = fs_SQL & " FROM Expense INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                            fs_SQL = fs_SQL & " WHERE (EmployeeControl.EmployeeID=?) AND (EmployeeControl.ControlType=3) "
                            lo_Params.Add(Session("gs_UserID") & "")
                        Else 'Fill grid with all available records
                            fs_SQL = "SELECT ExpID, ExpDescription, 0 as IsGroup FROM Expense"
                        End If
                        fs_SQL = fs_SQL & " UNION "
                        ' Expense groups are added with IsGroup -1, leaving out 'ALL'. The
                        ' combined list is sorted by ExpID.
                        fs_SQL = fs_SQL & " SELECT XGID as ExpID, XGName as ExpDescription, -1 as IsGroup FROM ExpenseGroup WHERE XGID <> 'ALL'"
                        fs_SQL = fs_SQL & " ORDER BY ExpID;"

                        'fill datatable with available records
                        cmd_EC = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        For Each lo_Param As Object In lo_Params
                            cmd_EC.SelectCommand.Parameters.AddWithValue("?", lo_Param)
                        Next

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("Expense") IsNot Nothing Then
                            ' Clears the Expense table so it holds only this query's rows.
                            f_dsCommon.Tables("Expense").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_EC.Fill(f_dsCommon, "Expense")
                        cmd_EC.FillSchema(f_dsCommon, SchemaType.Mapped, "Expense")
                        cmd_EC.Dispose()


                        Session("SelectedDataDatable") = f_dsCommon.Tables("Expense")

                        If f_dsCommon.Tables("Expense") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("Expense").Rows.Count <= 0 Then
                                ' The alert text takes the expense custom label from Session.
                                Alert.Show("There are no " & Session("EC_CustomLabel") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' The new ID length is capped by the ExpID column width.
                                txtNewID.MaxLength = f_dsCommon.Tables("Expense").Columns("ExpID").MaxLength
                            End If
                        End If
                        'clear merge ID box
                        CmbMergeID.Text = ""
                    Else
                        ' A mismatched SelectedValue leaves through the Finally and skips the
                        ' Label3 update.
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_EC IsNot Nothing Then
                        cmd_EC.Dispose()
                        cmd_EC = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only when the Expense table has rows.
                If f_dsCommon.Tables("Expense") IsNot Nothing Then
                    If f_dsCommon.Tables("Expense").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If

            ' Vendors are stored in the Employee table as rows with IsSub = -1, and they are
            ' loaded into the same 'Emp' table as employees. No security filter or parameters
            ' apply to them.
            Case 7 'Vendor
                Dim cmd_Vendor As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue = "Vendor" Then
                        'fill datatable with available records
                        fs_SQL = "SELECT EmployeeID, EmpLName, EmpFName, IsSub, 0 as IsGroup FROM Employee WHERE IsSub = -1"
                        fs_SQL = fs_SQL & " UNION "
                        ' Vendor groups are those with IsVendorGroup = -1, leaving out the group
                        ' named 'All Vendors'.
                        fs_SQL = fs_SQL & " SELECT EGID as EmployeeID, '' as EmpLName, EGName as EmpFName, IsVendorGroup as IsSub, -1 as IsGroup FROM EmployeeGroup WHERE EGID <> 'All Vendors' AND IsVendorGroup = -1 "
                        fs_SQL = fs_SQL & " ORDER BY EmployeeID;"

                        'fill datatable with available records
                        cmd_Vendor = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("Emp") IsNot Nothing Then
                            ' Clearing 'Emp' here discards any employee list loaded earlier by the
                            ' Employee case.
                            f_dsCommon.Tables("Emp").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_Vendor.Fill(f_dsCommon, "Emp")
                        cmd_Vendor.FillSchema(f_dsCommon, SchemaType.Mapped, "Emp")
                        cmd_Vendor.Dispose()


                        Session("SelectedDataDatable") = f_dsCommon.Tables("Emp")
                        If f_dsCommon.Tables("Emp") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("Emp").Rows.Count <= 0 Then
                                ' The alert text takes the vendor custom label from Session.
                                Alert.Show("There are no " & Session("VNDRCustonLabel") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' The new ID length is capped by the EmployeeID column width, the
                                ' same column the Employee case uses.
                                txtNewID.MaxLength = f_dsCommon.Tables("Emp").Columns("EmployeeID").MaxLength
                            End If
                        End If
                        CmbMergeID.Text = ""
                    Else
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_Vendor IsNot Nothing Then
                        cmd_Vendor.Dispose()
                        cmd_Vendor = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only when 'Emp' has vendor rows.
                If f_dsCommon.Tables("Emp") IsNot Nothing Then
                    If f_dsCommon.Tables("Emp").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If

            ' Expense fee schedules have the same shape as SFS, read from FeeScheduleExp into the
            ' 'EFS' table. There is no filter, no group rows and no merge box reset.
            Case 8 'EFS
                Dim cmd_EFS As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue = "EFS" Then
                        fs_SQL = "SELECT FSExpID, FSName FROM FeeScheduleExp ORDER BY  FSExpID;"
                        'fill datatable with available records
                        cmd_EFS = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("EFS") IsNot Nothing Then
                            f_dsCommon.Tables("EFS").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_EFS.Fill(f_dsCommon, "EFS")
                        cmd_EFS.FillSchema(f_dsCommon, SchemaType.Mapped, "EFS")
                        cmd_EFS.Dispose()


                        Session("SelectedDataDatable") = f_dsCommon.Tables("EFS")
                        If f_dsCommon.Tables("EFS") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("EFS").Rows.Count <= 0 Then
                                ' The message is fixed text, as in the SFS case.
                                Alert.Show("There is no Expense Fee Schedule on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' The new ID length is capped by the FSExpID column width.
                                txtNewID.MaxLength = f_dsCommon.Tables("EFS").Columns("FSExpID").MaxLength
                            End If
                        End If
                    Else
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If cmd_EFS IsNot Nothing Then
                        cmd_EFS.Dispose()
                        cmd_EFS = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only for a non-empty EFS table.
                If f_dsCommon.Tables("EFS") IsNot Nothing Then
                    If f_dsCommon.Tables("EFS").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If

            ' Estimates are Budget rows with IsEstimate = -1, loaded into the separate 'ESTIMATE'
            ' table.
            Case 9 'Estimate
                Dim cmd_Estimate As OleDbDataAdapter = Nothing
                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue = "Estimate" Then
                        fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget WHERE IsEstimate=-1 ORDER BY BudgetID;"
                        'fill datatable with available records
                        cmd_Estimate = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

                        'Clear out Table so that Optimistic Concurrency is not triggered
                        If f_dsCommon.Tables("ESTIMATE") IsNot Nothing Then
                            f_dsCommon.Tables("ESTIMATE").Clear()
                        End If


                        'Fill&Map Table without Primary Key restraint so that mismatched keys can be changed
                        cmd_Estimate.Fill(f_dsCommon, "ESTIMATE")
                        cmd_Estimate.FillSchema(f_dsCommon, SchemaType.Mapped, "ESTIMATE")
                        cmd_Estimate.Dispose()


                        Session("SelectedDataDatable") = f_dsCommon.Tables("ESTIMATE")
                        If f_dsCommon.Tables("ESTIMATE") IsNot Nothing Then
                            'Check if we have any rows to fill the Grid 
                            If f_dsCommon.Tables("ESTIMATE").Rows.Count <= 0 Then
                                ' An empty estimate list blanks txtNewID before the alert, as the
                                ' Budget case does.
                                txtNewID.Text = ""
                                Alert.Show("There are no " & Session("Estimate_CustomLabel") & " records on file", "alert")
                                Session("SelectedID") = Nothing
                                imgListOld.Attributes.Remove("onclick")
                                Exit Sub
                            Else
                                ' BudgetID is the key column here too, so the width limit matches
                                ' the Budget case.
                                txtNewID.MaxLength = f_dsCommon.Tables("ESTIMATE").Columns("BudgetID").MaxLength
                            End If
                        End If
                    Else
                        Exit Sub
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally

                    If cmd_Estimate IsNot Nothing Then
                        cmd_Estimate.Dispose()
                        cmd_Estimate = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()

                End Try
                ' fp_FillSelectedID runs only when ESTIMATE has rows.
                If f_dsCommon.Tables("ESTIMATE") IsNot Nothing Then
                    If f_dsCommon.Tables("ESTIMATE").Rows.Count > 0 Then
                        fp_FillSelectedID()
                    End If
                End If
                ' This call is shared with the Budget case and is skipped on the same early exits.
                lp_BudgetEstimateCommonData()

        End Select


        'set merge label
        If chkMerge.Enabled = True And chkMerge.Checked = True Then
            ' Only Activity and Expense can reach this point with chkMerge enabled. Every other
            ' case has just unchecked and disabled it, so those always get 'New ID:'.
            Label3.Text = "Merge To:"
        Else
            ' Also covers Activity and Expense when the user has not ticked the merge box.
            Label3.Text = "New ID:"
        End If

    End Sub

#End Region

End Class
