' Builds the lookup lists for the billing review selection screen and saves and restores the
' user's last display choices. The view-by selector decides which list ff_Build_DataTables builds,
' and the resulting table is kept in session for the from and to lookups. Each list is a
' one-column table named ID whose values join a key and a name with " |. ". The queries depend on
' session state: the data provider, security and employee control flags, per-user filter lists and
' per-list sort fields, which get defaults on first use. Display choices are stored per user as
' one " .| "-separated string and read back into the controls only when employee control is
' skipped and billing for other managers is allowed.
Partial Public Class br
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns an empty table for any name not matched below. Each query yields one ID column; for
    ''' example, employee E01 appears as "E01 |. " followed by first and last name.
    ''' </summary>
    Private Function ff_Build_DataTables(ByVal pTableName As String) As DataTable
        Dim lsSQL As String = String.Empty
        Dim ldt_Temp As New DataTable
        ' The filter checkbox decides whether the per-user filter lists are added to the queries.
        Dim lb_Filtered As Boolean = chkFilters.Checked
        Dim lsFilterList As String
        Dim lnMaximumRecords As Integer
        Dim lcn As System.Data.OleDb.OleDbConnection
        Dim lsCurrentUser As String
        Dim lsProvider As String

        'Get Datatable
        lsCurrentUser = UCase(Session("gs_UserID"))
        lnMaximumRecords = Session("MaximumRecords")
        lcn = Session("cnGlobal")
        lsProvider = UCase(Session("gs_DataProvider"))

        Select Case pTableName
            Case Is = "ProjectManager"
                lsSQL = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                lsSQL &= "WHERE IsSub=0 "
                ' gs_EmpFilter is appended as raw SQL text after "WHERE IsSub=0 ", so it must
                ' start with a connective such as AND for the query to stay valid.
                If Session("gs_EmpFilter") <> "" Then
                    lsSQL += Session("gs_EmpFilter")
                End If

                If lb_Filtered Then
                    Session("fs_EmployeeFilterList") = gf_GetSettings(lcn, "EMP_FILTERS", "", True, lsCurrentUser)
                    If Session("fs_EmployeeFilterList") <> "" Then
                        lsSQL += "AND (EmployeeID IN(" & Session("fs_EmployeeFilterList") & ")) "
                    End If
                End If
                ' Without permission to bill for other managers, the list holds only the current
                ' user.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    lsSQL &= " AND EmployeeID = '" & Replace(Session("gs_UserID").ToString, "'", "''") & "' "
                End If
                ' A sort field gets its default on first use and is stored back in session, so
                ' later calls reuse it.
                If Session("BR_EmployeeListSortField") = "" Then
                    Session("BR_EmployeeListSortField") = "EmployeeID"
                End If
                lsSQL += "ORDER BY " & Session("BR_EmployeeListSortField") & ";"

                ldt_Temp = gf_GetDataTable(lcn, lsSQL, 0, 10, lnMaximumRecords, True)

            Case Is = "Project"
                lsSQL = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project "
                ' The restriction applies unless employee control is skipped, security is off or
                ' the user is SUPERVISOR. When it applies, only projects listed in EmployeeControl
                ' with ControlType 1 for this user are returned.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    lsSQL &= " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    lsSQL &= " ON Project.ProjectID = EC.ControlID "
                End If
                lsSQL &= " WHERE (ProjectStatus = 'Active') "


                If lb_Filtered Then
                    Session("fs_ProjectFilterList") = gf_GetSettings(lcn, "PROJ_FILTERS", "", True, lsCurrentUser)
                    lsFilterList = Session("fs_ProjectFilterList")
                    ' The stored list may end with a comma, e.g. "'P1','P2',", which would leave
                    ' an empty item in the IN list. It is trimmed and written back to session.
                    If lsFilterList.EndsWith(",") Then
                        lsFilterList = lsFilterList.Substring(0, lsFilterList.Length - 1)
                    End If
                    Session("fs_ProjectFilterList") = lsFilterList

                    If Session("fs_ProjectFilterList") <> "" Then
                        lsSQL += "AND (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                    End If
                End If
                If Session("BR_ProjectListSortField") = "" Then
                    Session("BR_ProjectListSortField") = "ProjectID"
                End If
                lsSQL += "ORDER BY " & Session("BR_ProjectListSortField") & ";"

                ldt_Temp = gf_GetDataTable(lcn, lsSQL, 0, 10, lnMaximumRecords, True)

            Case Is = "Client"
                ' JET uses IIF(ISNULL()) where other providers use ISNULL with a default, so a
                ' client with no company name still gets an ID instead of null.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    lsSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If
                ' Clients are limited to those owning at least one project the user controls,
                ' using the same EmployeeControl rule as the project list.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    lsSQL &= "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    lsSQL &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    lsSQL &= "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    lsSQL &= "ON Project.ProjectID = EC2.ControlID) EC "
                    lsSQL &= "ON Client.ClientID = EC.ClientID "
                End If

                If lb_Filtered Then
                    Session("fs_ClientFilterList") = gf_GetSettings(lcn, "CLIENT_FILTERS", "", True, lsCurrentUser)
                    If Session("fs_ClientFilterList") <> "" Then
                        lsSQL += " WHERE (Client.ClientID IN(" & Session("fs_ClientFilterList") & ")) "
                    End If
                End If
                ' With employee control skipped and other managers not allowed, the query is
                ' rebuilt from scratch. It lists only clients of projects managed by the user,
                ' excluding Main status, and reapplies the client filter with AND because the
                ' earlier WHERE is discarded. Only the branch that allows other managers adds a
                ' sort; with employee control active, no ORDER BY is added.
                If Session("giBR_SkipEmployeeControl") = True Then
                    If Session("AllowBillOtherMgrs_BR") = False Then
                        If lsProvider = "JET" Then
                            lsSQL = "SELECT DISTINCT(Client.ClientID & ' |. ' & Client.ClientCompany)  as ID "
                        Else
                            lsSQL = "SELECT DISTINCT(Client.ClientID + ' |. ' + ISNULL(Client.ClientCompany,''))  as ID "
                        End If
                        lsSQL &= " FROM Client INNER JOIN Project ON Client.ClientID = Project.ClientID  "
                        lsSQL &= " WHERE Project.EmployeeID ='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' AND Project.ProjectStatus <> 'Main' "
                        If lb_Filtered AndAlso Session("fs_ClientFilterList") <> "" Then
                            lsSQL &= " AND (Client.ClientID IN(" & Session("fs_ClientFilterList") & ")) "
                        End If
                    Else
                        If Session("BR_ClientListSortField") = "" Then
                            Session("BR_ClientListSortField") = "ClientID"
                        End If
                        lsSQL += "ORDER BY Client." & Session("BR_ClientListSortField") & ";"
                    End If
                End If

                ldt_Temp = gf_GetDataTable(lcn, lsSQL, 0, 10, lnMaximumRecords, True)

            Case Is = "ClientGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    lsSQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If
                If Session("fs_CGListSortField") = "" Then
                    Session("fs_CGListSortField") = "CGID"
                End If
                lsSQL += "ORDER BY " & Session("fs_CGListSortField") & ";"

                ldt_Temp = gf_GetDataTable(lcn, lsSQL, 0, 10, lnMaximumRecords, True)

            Case "ProjectGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    lsSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If
                If Session("fs_PGListSortField") = "" Then
                    Session("fs_PGListSortField") = "PGID"
                End If
                lsSQL += "ORDER BY " & Session("fs_PGListSortField") & ";"

                ldt_Temp = gf_GetDataTable(lcn, lsSQL, 0, 10, lnMaximumRecords, True)

            Case Is = "ProjectManagerGroup"
                ' JET concatenates with & and other providers with +.
                If lsProvider = "JET" Then
                    lsSQL = "SELECT EGID & ' |. ' & EGName  as ID FROM EmployeeGroup "
                Else
                    lsSQL = "SELECT EGID + ' |. ' + EGName  as ID FROM EmployeeGroup "
                End If

                If Session("fs_PMGListSortField") = "" Then
                    Session("fs_PMGListSortField") = "EGID"
                End If
                lsSQL += "ORDER BY " & Session("fs_PMGListSortField") & ";"

                ldt_Temp = gf_GetDataTable(lcn, lsSQL, 0, 10, lnMaximumRecords, True)

        End Select

        Return ldt_Temp


    End Function

    Private Sub fp_FillFromToAjaxText()
        Dim ldt_Temp As DataTable = Nothing

        ' The selected view is kept in session for later requests.
        Session("ViewBy") = cmbViewBy.SelectedIndex

        lnkFilter.Visible = False

        ' Index 6 shares the project manager list with index 2. Only views 0, 1, 2 and 6 show the
        ' filter link, and an index outside 0 to 7 leaves the table Nothing.
        Select Case cmbViewBy.SelectedIndex
            Case Is = 0  'Client
                ldt_Temp = ff_Build_DataTables("Client")
                lnkFilter.Visible = True
            Case Is = 1 ' Project
                lnkFilter.Visible = True
                ldt_Temp = ff_Build_DataTables("Project")
            Case 2, 6 'Project Manager
                ldt_Temp = ff_Build_DataTables("ProjectManager")
                lnkFilter.Visible = True
            Case Is = 3 ' Client Group
                ldt_Temp = ff_Build_DataTables("ClientGroup")
            Case Is = 4 ' Project Group
                ldt_Temp = ff_Build_DataTables("ProjectGroup")
            Case Is = 5 'Project Manager Group
                ldt_Temp = ff_Build_DataTables("ProjectManagerGroup")
            Case Is = 7 ' Billing type
                ' Billing type needs no query. The eleven contract type names fill a table with
                ' the same single ID column, so every list is read the same way; the loop bound of
                ' 10 matches the eleven entries.
                Dim lsBillType() As String = {"Fixed", "Hourly", "Hourly Not to Exceed", "Marketing", "Overhead", "Percentage", "Recurring", "Recurring With Cap", "Recurring + Expense", "Cost + Percentage", "Cost + Fixed Fee"}
                Dim drNewRow As DataRow
                Dim i As Short

                ldt_Temp = New DataTable
                Dim cID As DataColumn = New DataColumn
                ldt_Temp.Columns.AddRange(New DataColumn() {cID})
                ldt_Temp.TableName = "WS"

                cID.Caption = "ID"
                cID.ColumnName = "ID"

                For i = 0 To 10 'Nb item
                    drNewRow = ldt_Temp.NewRow()
                    drNewRow("ID") = lsBillType(i)
                    ldt_Temp.Rows.Add(drNewRow)
                Next
                ldt_Temp.AcceptChanges()

                cID = Nothing
        End Select

        ' The lookup links are only made visible here, never hidden, so they stay as they were
        ' when billing type is chosen.
        Session("BRTableAjax") = ldt_Temp
        If cmbViewBy.SelectedIndex = 7 Then ' Billing type
            ' No Lookup
        Else
            lnkListIDFrom.Visible = True
            lnkListIDTo.Visible = True
        End If
    End Sub

    Private Sub fp_SaveDisplaySettings()
        Dim lsEntry As String
        Dim lsLogin As String
        Try
            lsLogin = Session("gs_UserID").ToUpper()
            ' Six values are joined with " .| " in a fixed order that fp_GetLastUserInfo reads
            ' back by position, e.g. "1 .| 3 .| P100 .| P200 .|  .| ". Any failure while building
            ' or writing the entry is ignored.
            lsEntry = CStr(cmbViewBy.SelectedIndex)
            lsEntry &= " .| " & CStr(cmbPeriod.SelectedIndex)
            lsEntry &= " .| " & txtIDFrom.Text
            lsEntry &= " .| " & txtIDTo.Text
            lsEntry &= " .| " & txtDateFrom.Text
            lsEntry &= " .| " & txtDateTo.Text
            Dim lcn As System.Data.OleDb.OleDbConnection = Session("cnGlobal")
            Call gf_WriteSettings(lcn, "BR_DisplaySettings", lsEntry, True, lsLogin)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_GetLastUserInfo()
        Dim lsPreviousSetting As String
        Dim lsLogin As String
        Dim llsSettings() As String

        ' A failing step, such as a non-numeric index or a missing part, is skipped and the
        ' remaining assignments still run.
        On Error Resume Next
        lsLogin = UCase(Session("gs_UserID"))

        If Session("giBR_SkipEmployeeControl") = True And Session("AllowBillOtherMgrs_BR") = True Then
            ' The default "0" splits into one part, so nothing is restored for a user with no
            ' saved entry.
            lsPreviousSetting = gf_GetSettings(Session("cnGlobal"), "BR_DisplaySettings", "0", True, lsLogin)
            llsSettings = Split(lsPreviousSetting, " .| ")

            ' At least four parts are needed before restoring; parts 4 and 5 hold the date range.
            If UBound(llsSettings) > 2 Then
                cmbViewBy.SelectedIndex = CInt(llsSettings(0))
                cmbPeriod.SelectedIndex = CInt(llsSettings(1))
                txtIDFrom.Text = llsSettings(2)
                txtIDTo.Text = llsSettings(3)
                txtDateFrom.Text = llsSettings(4)
                txtDateTo.Text = llsSettings(5)
            End If
        End If
    End Sub

End Class
