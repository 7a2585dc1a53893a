' Builds the lookup lists for the project journal page and restores a user's saved journal
' filters. fp_FillProjectID picks a query by the ViewBy dropdown index and wires a popup list to
' the ID box. It keeps that table in session, then builds a second, always project-based query,
' keeps it in session too and binds it to the project grid. fp_GetLastUserInfo reads one
' comma-separated settings string and restores the dropdowns, dates and ViewBy, then toggles which
' project input is shown. fp_FillProjectID reads ddViewBy.SelectedIndex, so a restored ViewBy only
' shapes its query if fp_GetLastUserInfo runs first.
Imports System.Data
Imports System.Data.OleDb
Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each case returns two columns: ProjectID, the key, and ID, a display text of key, " |. " and
    ''' name. A client "C01" named "Ann" shows as "C01 |. Ann". liReqTxtBxID and liReqObj only feed
    ''' the popup URL as txtBx and ReqObj.
    ''' </summary>
    Private Sub fp_FillProjectID()
        Try
            Dim lobjDataTable As DataTable
            Dim lsSQL As String
            Dim liReqObj As Integer
            Dim liReqTxtBxID As Integer
            Dim lsPID As String
            Dim lsEP As String
            ' Any index outside 0 to 8, such as -1 with nothing selected, matches no case, so
            ' lsSQL is still unassigned when it reaches gf_GetDataTable.
            Select Case ddViewBy.SelectedIndex
                Case 0
                    ' The SQL provider joins text with + and wraps the name in coalesce, so a null
                    ' name gives "C01 |. " instead of a null row text. The other provider joins
                    ' with & and double-quoted literals and has no null handling.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  ClientID AS ProjectID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                    Else
                        lsSQL = "SELECT ClientID AS ProjectID, ClientID & "" |. "" & ClientFName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM Client WHERE Status = 'Active';"

                    liReqTxtBxID = 5
                    liReqObj = 0
                Case 1
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  CGID AS ProjectID, CGID + ' |. ' + coalesce(CGName,'')  as ID "
                    Else
                        lsSQL = "SELECT CGID AS ProjectID, CGID & "" |. "" & CGName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM ClientGroup WHERE IsInActive = 0;"

                    liReqTxtBxID = 10
                    liReqObj = 0
                Case 2
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lsSQL = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    ' IsSub=0 keeps this list apart from case 6, which lists the same table with
                    ' IsSub=-1.
                    lsSQL = lsSQL & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"


                    liReqTxtBxID = 1
                    liReqObj = 0
                Case 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        lsSQL = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If
                    ' IsVendorGroup=0 separates these groups from the vendor groups listed by case
                    ' 7 with IsVendorGroup=-1.
                    lsSQL = lsSQL & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"

                    liReqTxtBxID = 6
                    liReqObj = 0
                Case 4
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        lsSQL = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM Project "

                    ' The join limits projects to rows in EmployeeControl with ControlType 1 for
                    ' the current user. It applies only when the skip flag is False, security is
                    ' on and the user is not SUPERVISOR, compared in upper case. Quotes in the
                    ' user ID are doubled, so O'Neil is sent as O''Neil.
                    If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                        lsSQL += " ON Project.ProjectID = EC.ControlID "
                    End If

                    ' Projects with status 'Main' or 'Inactive' never appear in this list.
                    lsSQL += " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

                    'insert security settings
                    lsPID = mdlGProc.gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    ' A trailing comma is cut so the IN list ends cleanly: "P1,P2," becomes
                    ' "P1,P2". An empty setting adds no filter. The rest of the setting goes into
                    ' the SQL verbatim.
                    If lsPID.EndsWith(",") = True Then lsPID = lsPID.Substring(0, lsPID.Length - 1)
                    If lsPID <> "" Then lsSQL = lsSQL & " AND ProjectID IN(" & lsPID & ") "


                    lsSQL = lsSQL & " ORDER BY ProjectID;"

                    liReqTxtBxID = 1
                    ' ReqObj 1 marks a project list for the popup, while most other views send 0.
                    liReqObj = 1
                Case 5
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  PGID AS ProjectID, PGID + ' |. ' + coalesce(PGName,'')  as ID "
                    Else
                        lsSQL = "SELECT PGID AS ProjectID, PGID & "" |. "" & PGName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM ProjectGroup WHERE IsInActive = 0;"

                    liReqTxtBxID = 9
                    liReqObj = 0
                Case 6
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lsSQL = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"

                    liReqTxtBxID = 1
                    liReqObj = 2
                Case 7
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        lsSQL = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If
                    lsSQL = lsSQL & " From EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=-1;"

                    liReqTxtBxID = 26
                    liReqObj = 0
                ' Case 8 builds the same project query as case 4. At index 8, fp_GetLastUserInfo
                ' shows PanList instead of the text box and popup.
                Case 8
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lsSQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                    Else
                        lsSQL = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End If
                    lsSQL = lsSQL & " FROM Project "

                    If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                        lsSQL += " ON Project.ProjectID = EC.ControlID "
                    End If

                    lsSQL += " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

                    'insert security settings
                    lsEP = mdlGProc.gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If lsEP.EndsWith(",") = True Then lsEP = lsEP.Substring(0, lsEP.Length - 1)
                    If lsEP <> "" Then lsSQL = lsSQL & " AND ProjectID IN(" & lsEP & ") "

                    lsSQL = lsSQL & " ORDER BY ProjectID;"

                    liReqTxtBxID = 1
                    liReqObj = 1
            End Select

            ' The click handler opens frmList in a fixed-size window named List_Form and tells it
            ' which box to fill, txtProjectID. It then sets Hidden2 to 1.
            lstProjID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('" & "../TimeExpense/frmList.aspx?txtBx=" & liReqTxtBxID & "&ReqObj=" & liReqObj & "&reqtextbxName=txtProjectID&flts=True&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes" & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")


            ' The table is kept in session under ProjectJournalTableAjax so it outlives this
            ' request.
            lobjDataTable = mdlGProc.gf_GetDataTable(Session("CnGlobal"), lsSQL, 1, 10, Session("MaximumRecords"), True)
            Session("ProjectJournalTableAjax") = lobjDataTable

            ' If the ViewBy value is "Client", the label reads "Client ID:".
            lblProjectID.Text = ddViewBy.SelectedValue & " ID:"


            'lstNewProjID new grid changes
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' This second query ignores ViewBy and always lists projects with the same access
                ' join, status and PROJ_FILTERS rules as case 4. It feeds both the grid and the
                ' lstNewProjID popup.
                lsSQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsSQL = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsSQL = lsSQL & " FROM Project "

            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                lsSQL += " ON Project.ProjectID = EC.ControlID "
            End If

            lsSQL += " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

            'insert security settings
            lsPID = mdlGProc.gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
            If lsPID.EndsWith(",") = True Then lsPID = lsPID.Substring(0, lsPID.Length - 1)
            If lsPID <> "" Then lsSQL = lsSQL & " AND ProjectID IN(" & lsPID & ") "


            lsSQL = lsSQL & " ORDER BY ProjectID;"



            ' This popup uses fixed txtBx=1 and ReqObj=1 and fills txtProjID instead of
            ' txtProjectID.
            lstNewProjID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('" & "../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjID&flts=True&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes" & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")


            ' lobjDataTable is reused here. The first table stays reachable only through its
            ' session key.
            lobjDataTable = mdlGProc.gf_GetDataTable(Session("CnGlobal"), lsSQL, 1, 10, Session("MaximumRecords"), True)

            Session("NewProjectJournalTableAjax") = lobjDataTable

            gridProjectList.DataSource = lobjDataTable
            gridProjectList.DataBind()

        Catch lExc As Exception
            ' A bare Throw rethrows with the original stack trace, and the empty Finally adds
            ' nothing.
            Throw
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Restores the journal filters saved for the current user from the ProjectJ_Settings setting.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim lsUserID As String
        Dim lsValue As String
        Dim larValues() As String
        Dim ldtValue As DateTime
        Try

            lsUserID = UCase(Session("gs_UserID"))
            Try
                ' If the read fails, "0" is used. It splits into one element, so the restore block
                ' below is skipped.
                lsValue = mdlGProc.gf_GetSettings(Session("cnGlobal"), "ProjectJ_Settings", "0", True, lsUserID)
            Catch lExc As Exception
                lsValue = "0"
            End Try

            larValues = Split(lsValue, ",")

            ' UBound above 6 means at least eight values. Their order is project ID, journal type,
            ' period, rows, active flag, from date, to date and ViewBy index.
            If UBound(larValues) > 6 Then
                txtProjectID.Text = larValues(0)
                ddJournalType.SelectedIndex = CInt(larValues(1))
                ddPeriod.SelectedIndex = CInt(larValues(2))
                ddRows.SelectedIndex = CInt(larValues(3))
                ' The stored number converts to Boolean, so "0" clears the box and any other
                ' integer checks it.
                chkActiveJournals.Checked = CInt(larValues(4))

                ' Each saved date is split into day, month and year dropdowns. A date on day 5 of
                ' month 3 selects "5" and "3", and the year list must hold the saved year.
                ldtValue = CDate(larValues(5))
                ddFromDay.SelectedValue = ldtValue.Day
                ddFromMonth.SelectedValue = ldtValue.Month
                ddFromYear.SelectedValue = ldtValue.Year

                ldtValue = CDate(larValues(6))
                ddToDay.SelectedValue = ldtValue.Day
                ddToMonth.SelectedValue = ldtValue.Month
                ddToYear.SelectedValue = ldtValue.Year

                ddViewBy.SelectedIndex = CInt(larValues(7))

                lblProjectID.Text = ddViewBy.SelectedValue & " ID:"
            End If
            'new changes for ptype dropdown
            If ddViewBy.SelectedIndex = 8 Then
                PanList.Visible = True
                txtProjectID.Visible = False
                lstProjID.Visible = False
            Else
                PanList.Visible = False
                txtProjectID.Visible = True
                lstProjID.Visible = True
            End If

        Catch lExc As Exception
        End Try
    End Sub

End Class
