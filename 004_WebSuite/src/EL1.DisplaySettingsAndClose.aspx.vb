' Builds the employee filter for the expense-log grid and reloads the grid when the page size
' changes. It saves and restores each user's display settings as one delimited string, closes the
' page, and checks budget and fee-schedule rules for an employee and project pair.
' fp_SaveDisplaySettings joins control indexes and checkbox states with " .| " and writes them
' under "EL_DisplaySettings" for the upper-cased user ID. fp_GetLastUserInfo reads that key and
' splits on the same separator, so field positions must match in both methods. Most methods share
' state through Session, above all the OleDb connection in "cnGlobal" and the user ID in
' "gs_UserID".
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

#Region "Class/Module level variables"

#End Region

    ''' <summary>
    ''' Stores in Session("gs_EmpFilter") a fragment starting with " AND " that is meant to be
    ''' appended to a WHERE clause. It is empty when the user may read all employees' data. Managers
    ''' see their own rows, or the chosen employee's, plus rows of employees whose EmpManager is the
    ''' user. Everyone else sees only their own rows.
    ''' </summary>
    Private Sub fp_BuildEmpMgrFilterString()

        If Session("giELReadAllEmpData") = False Then
            If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                If Session("ShowSubmitted") = True AndAlso Session("ShowOnlyEmployee") <> "" Then
                    ViewState("DashBoard_ShowSubmittedTime") = "True"
                    ' When a submitted employee is chosen, that employee replaces the user in the
                    ' first condition, but the manager subquery still uses the logged-in user.
                    ' Single quotes are doubled so each value stays inside its quoted literal, and
                    ' appending "" turns a Nothing session value into an empty string.
                    Session("gs_EmpFilter") = " AND ((EmployeeID='" & Replace(Session("ShowOnlyEmployee") & "", "'", "''") & "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Replace(Session("gs_UserID") & "", "'", "''") & "')) )"
                Else
                    Session("gs_EmpFilter") = " AND ((EmployeeID='" & Replace(Session("gs_UserID") & "", "'", "''") & "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Replace(Session("gs_UserID") & "", "'", "''") & "')) )"
                End If
            Else
                Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(Session("gs_UserID") & "", "'", "''") & "') "
            End If
        Else
            Session("gs_EmpFilter") = ""
        End If
    End Sub

    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

        ' The old page index may lie past the last page once pages hold more rows, so paging
        ' restarts at the first page.
        gridEL.CurrentPageIndex = 0
        gridEL.PageSize = ddRows.SelectedValue

        ' Reruns the SQL cached in Session("EL_sSQL"), passing the newly selected row count and
        ' the Session("MaximumRecords") value.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("EL_sSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
        BindGrid(gridEL, dt)

        fp_Refresh(0)

    End Sub

    Private Sub fp_SaveDisplaySettings()

        Dim ls_Setting As String
        Dim ls_User_ID As String
        Try

            ' If no user ID is in Session, this line throws and the empty Catch skips saving
            ' entirely.
            ls_User_ID = Session("gs_UserID").ToUpper()

            ' The order here fixes the positions fp_GetLastUserInfo reads back: 0 view, 1
            ' employee/project text, 2 period, 3 to 5 month/day/year, 6 rows, 7 to 11 checkboxes.
            ' CInt(True) gives -1 and CInt(False) gives 0, and CBool turns them back, so a saved
            ' string looks like "1 .| P100 .| 3 .| ... .| -1 .| 0".
            ls_Setting = cmbViewBy.SelectedIndex
            ls_Setting = ls_Setting & " .| " & txtEmpProj.Text.Trim
            ls_Setting = ls_Setting & " .| " & cmbPeriod.SelectedIndex
            ls_Setting = ls_Setting & " .| " & ddMonth.SelectedIndex
            ls_Setting = ls_Setting & " .| " & ddDay.SelectedIndex
            ls_Setting = ls_Setting & " .| " & ddYear.SelectedIndex
            ls_Setting = ls_Setting & " .| " & ddRows.SelectedIndex
            ls_Setting = ls_Setting & " .| " & CInt(chkFilters.Checked)
            ls_Setting = ls_Setting & " .| " & CInt(chkMatchByName.Checked)
            ls_Setting = ls_Setting & " .| " & CInt(chkShowTotals.Checked)
            ls_Setting = ls_Setting & " .| " & CInt(chkShowControlUnits.Checked)
            ls_Setting = ls_Setting & " .| " & CInt(chkCostIncludesPurchaseTax.Checked)

            Call mdlGProc.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EL_DisplaySettings", ls_Setting, True, ls_User_ID)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_NavigateToHome()

        ' Any failing step is skipped, so the settings save and the logout script still run.
        On Error Resume Next

        dt = Nothing
        dt_Emp = Nothing
        dt_Proj = Nothing
        dt_Expense = Nothing

        ' Clears the page's permission and state flags so they do not stay in Session after
        ' leaving.
        Session.Remove("giELAllowUpdate")
        Session.Remove("giELAllowDelete")
        Session.Remove("giELReadAllEmpData")
        Session.Remove("giELAccesTopEval")
        Session.Remove("giELAllowPrint")
        Session.Remove("giELAccesBillCol")
        Session.Remove("giELAllowRemb")
        Session.Remove("giELAllowMarkPaid")
        Session.Remove("giELAllowPost")
        Session.Remove("giELAllowMemo")
        Session.Remove("gi_ELAllowBilledEdit")
        Session.Remove("gi_ELAllowPostedEdit")
        Session.Remove("giELAllowAddNew")
        Session.Remove("giELPostWhenEmpIsMgr")
        Session.Remove("gi_ELAllowDescriptionEdit")
        Session.Remove("HideTaxFieldforExpE")
        Session.Remove("gs_ELFocusID")

        ' Saves while the controls still hold the user's current choices.
        fp_SaveDisplaySettings()

        MaintainScrollPositionOnPostBack = False

        ' Logout navigation happens in the browser and needs a LogoutNavigator script function on
        ' the rendered page.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    Private Sub fp_GetLastUserInfo()
        Dim ls_Setting As String
        Dim ls_User_ID As String
        Dim ls_StatusTemp As String

        ' Upper-casing matches the key fp_SaveDisplaySettings writes with.
        ls_User_ID = UCase(Session("gs_UserID"))

        ls_Setting = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EL_DisplaySettings", "0", True, ls_User_ID)

        Dim ls_ArrUserVals() As String

        ls_ArrUserVals = Split(ls_Setting, " .| ")
        ' At least four fields are required. That guarantees index 1, which is used without a
        ' guard below. A result with fewer fields, such as a bare "0", falls to the Else branch
        ' and shows today's date. Indexes 2 to 11 are each wrapped in Try, so a shorter saved
        ' string leaves those controls unchanged or unchecked.
        If UBound(ls_ArrUserVals) > 2 Then
            Me.cmbViewBy.SelectedIndex = CInt(ls_ArrUserVals(0))
            ' Only users who may read all employee data get the saved text back here. Other users
            ' have it set by the rules below.
            If Session("giELReadAllEmpData") = False Then
            Else
                Try
                    txtEmpProj.Text = ls_ArrUserVals(1)
                Catch ex As Exception

                End Try
            End If
            ' An empty user ID or SUPERVISOR skips the locking rules and keeps whatever text was
            ' restored above.
            If Session("gs_UserID") <> "" AndAlso (Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                If Session("giELReadAllEmpData") = False Then
                    If Session("gi_ELAllow_RUD_EmpMNGR") = True Then 'Show Submitted is not given, bcz we should get All Entries made by Him also
                    Else
                        ' In views 0 and 2, the first box is locked to the user's own ID and the
                        ' second is editable. A vendor in view 0, or a non-vendor in view 2, gets
                        ' an empty box instead.
                        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                            txtEmpProj.Text = Session("gs_UserID")
                            If cmbViewBy.SelectedIndex = 0 And Session("gs_IsLoggedInUserVendor") = True Then
                                txtEmpProj.Text = ""
                            ElseIf cmbViewBy.SelectedIndex = 2 And Session("gs_IsLoggedInUserVendor") = False Then
                                txtEmpProj.Text = ""
                            End If

                            txtEmpProj.ReadOnly = True
                            txtEmpProj2.ReadOnly = False
                        Else
                            txtEmpProj.Text = ls_ArrUserVals(1)
                            txtEmpProj2.ReadOnly = True
                            txtEmpProj.ReadOnly = False
                        End If
                    End If
                Else
                    txtEmpProj.Text = ls_ArrUserVals(1)
                End If
            End If

            ' In project view (1), a saved project with no ProjectStatus, or with status MAIN, is
            ' cleared. Appending "" makes a Nothing result compare as empty.
            If Me.cmbViewBy.SelectedIndex = 1 And Not ls_ArrUserVals(1) = "" Then
                ls_StatusTemp = mdlGProc.gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID = '" & Replace(ls_ArrUserVals(1), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection)) & ""

                If ls_StatusTemp = "" Or ls_StatusTemp.ToUpper = "MAIN" Then
                    txtEmpProj.Text = ""
                End If
            End If
            Try
                cmbPeriod.SelectedIndex = CInt(ls_ArrUserVals(2))
            Catch ex As Exception
            End Try

            Try
                ddMonth.SelectedIndex = CInt(ls_ArrUserVals(3))
            Catch ex As Exception

            End Try

            Try
                ddDay.SelectedIndex = CInt(ls_ArrUserVals(4))
            Catch ex As Exception

            End Try

            Try
                ddYear.SelectedIndex = CInt(ls_ArrUserVals(5))
            Catch ex As Exception

            End Try

            Try
                ddRows.SelectedIndex = CInt(ls_ArrUserVals(6))
            Catch ex As Exception

            End Try

            Try
                chkFilters.Checked = CBool(ls_ArrUserVals(7))
            Catch exp As Exception
            End Try

            ' The last three checkboxes fall back to unchecked on a bad or missing field.
            ' chkFilters instead keeps its current state.
            Try
                chkShowTotals.Checked = CBool(ls_ArrUserVals(9))
            Catch exp As Exception
                chkShowTotals.Checked = 0
            End Try

            Try
                chkShowControlUnits.Checked = CBool(ls_ArrUserVals(10))
            Catch exp As Exception
                chkShowControlUnits.Checked = 0
            End Try

            Try
                chkCostIncludesPurchaseTax.Checked = CBool(ls_ArrUserVals(11))
            Catch exp As Exception
                chkCostIncludesPurchaseTax.Checked = 0
            End Try

        Else
            Try
                ' Index arithmetic assumes the lists run in calendar order, so March gives month
                ' index 2 and the 15th gives day index 14. The year is matched by value.
                ddMonth.SelectedIndex = System.DateTime.Now.Month - 1
                ddDay.SelectedIndex = System.DateTime.Now.Day - 1
                ddYear.SelectedValue = System.DateTime.Now.Year
            Catch exp As Exception
            End Try
        End If

    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' When opened from invoice details, the page closes its own window and asks the opener to
        ' refresh. If that call fails, it closes again. The flag is cleared so a later postback
        ' goes home instead.
        If Me.ViewState("CalledFromInvoiceDetails") = True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Me.ViewState("CalledFromInvoiceDetails") = Nothing
        Else
            fp_NavigateToHome()
        End If
    End Sub
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Same behaviour as cmdClose_Click, for the link control.
        If Me.ViewState("CalledFromInvoiceDetails") = True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Me.ViewState("CalledFromInvoiceDetails") = Nothing
        Else
            fp_NavigateToHome()
        End If
    End Sub
    ''' <summary>
    ''' Returns False only in view 0 or 2 when the project is flagged to use budget employees only,
    ''' has a budget, the employee has no direct budget row, and the employee is in none of the
    ''' budget's groups. Every
    ''' other case returns True.
    ''' </summary>
    Private Function ff_CheckBudgetedEmpsOnly(ByVal pProjectID As String, ByVal pEmployeeID As String) As Boolean

        Dim dr_BudgetID As DataRow
        Dim ls_BudgetID As String = String.Empty
        Dim ls_strParmDefnQuery As String
        Dim li_UseEmpfromBudgetOnly As Short

        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then

            ls_strParmDefnQuery = "SELECT BudgetID,Use_EmpfromBudgetOnly FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'"
            ' Takes the first row without a check, so an unknown project raises an exception to
            ' the caller.
            dr_BudgetID = mdlGProc.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_strParmDefnQuery, 1, 10, 10, True).Rows(0)

            ls_BudgetID = dr_BudgetID("BudgetID") & ""
            li_UseEmpfromBudgetOnly = dr_BudgetID("Use_EmpfromBudgetOnly") & ""

            dr_BudgetID = Nothing

            ' Only the value -1 together with a non-empty BudgetID turns the restriction on.
            If li_UseEmpfromBudgetOnly = -1 And Not ls_BudgetID = "" Then

                ls_strParmDefnQuery = "SELECT EmployeeID FROM BudgetExpense WHERE "
                ls_strParmDefnQuery += "BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "' AND "
                ls_strParmDefnQuery += "EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "';"

                ' Both lookups reuse one command on the shared connection. Each reader is closed
                ' before the next ExecuteReader, because an OleDb connection allows one open
                ' reader at a time.
                Dim l_cmdExpLookup As New OleDbCommand(ls_strParmDefnQuery, CType(Session("cnGlobal"), OleDbConnection))
                Dim l_readerExpLookup As OleDbDataReader

                l_readerExpLookup = l_cmdExpLookup.ExecuteReader

                If Not l_readerExpLookup.Read Then
                    l_readerExpLookup.Close()


                    ' This query checks whether the employee belongs to one of the budget's
                    ' groups.
                    ls_strParmDefnQuery = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                    ls_strParmDefnQuery += "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                    ls_strParmDefnQuery += "((BudgetExpense.BudgetID = '" & Replace(ls_BudgetID, "'", "''") & "') AND "
                    ls_strParmDefnQuery += "(EmployeeGroupDetail.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "'));"

                    l_cmdExpLookup.CommandText = ls_strParmDefnQuery
                    l_readerExpLookup = l_cmdExpLookup.ExecuteReader()

                    ' Neither a direct budget row nor group membership was found, so the employee
                    ' is rejected. The reader is closed first so the shared connection stays
                    ' usable.
                    If Not l_readerExpLookup.Read Then
                        If Not l_readerExpLookup.IsClosed Then l_readerExpLookup.Close()
                        l_readerExpLookup = Nothing
                        l_cmdExpLookup = Nothing

                        Return False
                    Else
                        l_readerExpLookup.Close()
                    End If
                End If
                ' Reached when either lookup found a row. This closes whichever reader is still
                ' open.
                If Not l_readerExpLookup.IsClosed Then l_readerExpLookup.Close()
                l_readerExpLookup = Nothing
                l_cmdExpLookup = Nothing

            End If

        End If

        Return True

    End Function
    ''' <summary>
    ''' Returns the Classification of the best-matching expense fee-schedule row for the project's
    ''' FSExpID, the expense in txtExpense, and the employee. It returns "" when the project has no
    ''' fee schedule.
    ''' </summary>
    Private Function ff_CheckEFSClassification() As String

        Dim ls_EmpID As String = ""
        Dim ls_FSID As String
        Dim ls_EFSClass As String = ""
        Dim ls_ProjID As String = ""
        Dim ls_strParmDefnQuery As String

        ' Which box holds the employee and which holds the project depends on the view. Any other
        ' view leaves both empty.
        If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
            ls_EmpID = Me.txtEmpProj.Text
            ls_ProjID = Me.txtEmpProj2.Text
        ElseIf Me.cmbViewBy.SelectedIndex = 1 Then 'Project
            ls_EmpID = Me.txtEmpProj2.Text
            ls_ProjID = Me.txtEmpProj.Text
        End If

        ls_FSID = mdlGProc.gf_ExecuteQueryScalar("SELECT FSExpID FROM Project WHERE ProjectID='" & Replace(ls_ProjID, "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        ls_strParmDefnQuery = ""
        ' A Nothing result compares equal to "" in Visual Basic, so a missing project or fee
        ' schedule returns "".
        If Not ls_FSID = "" Then
            ls_strParmDefnQuery = "SELECT fsd.Classification "
            ' A row matches when its expense matches directly or through an expense group, and its
            ' employee matches directly or through an employee group.
            ls_strParmDefnQuery += " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
            ls_strParmDefnQuery += "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
            ls_strParmDefnQuery += "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
            ls_strParmDefnQuery += "fsd.EmployeeID = Employee_1.EmployeeID) ON "
            ls_strParmDefnQuery += "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
            ls_strParmDefnQuery = ls_strParmDefnQuery & " WHERE ((FSExpID = '" & Replace(ls_FSID, "'", "''") & "') "
            ls_strParmDefnQuery = ls_strParmDefnQuery & " AND ((fsd.ExpID = '" & Replace(Trim(txtExpense.Text), "'", "''") & "' OR "
            ls_strParmDefnQuery = ls_strParmDefnQuery & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(txtExpense.Text), "'", "''") & "') AND "
            ls_strParmDefnQuery = ls_strParmDefnQuery & "(fsd.EmployeeID = '" & Replace(Trim(ls_EmpID), "'", "''") & "' OR "
            ' Ascending PriorityNumber plus a scalar read means the lowest number wins. With a
            ' direct row at priority 1 and a group row at priority 5, the priority-1
            ' classification is returned.
            ls_strParmDefnQuery = ls_strParmDefnQuery & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(ls_EmpID), "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
            ' The query variable is reused to hold the returned classification.
            ls_strParmDefnQuery = mdlGProc.gf_ExecuteQueryScalar(ls_strParmDefnQuery, CType(Session("cnGlobal"), OleDbConnection))
            ff_CheckEFSClassification = ls_strParmDefnQuery
        Else
            ff_CheckEFSClassification = ""
        End If

    End Function

End Class
