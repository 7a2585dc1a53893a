#Region " Page Documentation "
'*******************************************************************
'
' PAGE NAME:       Reviewer.aspx.vb
'
'*******************************************************************

#End Region

#Region " Imports "
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb

#End Region

Partial Class Reviewer
    Inherits System.Web.UI.Page

#Region "Variables"
#End Region


#Region " Page Events "


    ''' <summary>
    ''' Builds a lookup list for the reviewer page as a DataTable, choosing the query by pTableName;
    ''' any unmatched name returns Nothing. Each query builds an ID column by joining key and name
    ''' fields with ' |. ' separators. For example, vendor E01 named Smith, Ann becomes "E01 |.
    ''' Smith |. Ann |. VEN". The employee, vendor, project and assigned lists are also stored in
    ''' Session("RevEmpTable"), the same key the txtFrom/txtTo keyup script passes to GetItems; the
    ''' group lists are only returned.
    ''' </summary>
    Private Function ff_Build_ddTables(ByVal pTableName As String, ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleDbConnection) As DataTable
        Dim strProcessText As String = String.Empty
        Dim dt As New DataTable
        Select Case pTableName
            Case "AllEmpAndVen"
                ' The JET text uses IIF(ISNULL(x),'',x) because Access SQL's ISNULL takes one
                ' argument, while the other branch uses the two-argument ISNULL(x,'') form. Either
                ' way a null name part becomes an empty string, so the joined ID is not null.
                If pDataProvider = "JET" Then
                    strProcessText = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID, EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                Else
                    ' IsSub equal to -1 gives the VEN suffix and any other value gives EMP; this
                    ' branch compares against the string '-1', the JET branch against the number
                    ' -1.
                    strProcessText = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID , EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                End If

                'employee manager auto-filter
                If Me.ViewState("giAllowViewManagedOnlyRevwr") = True Then
                    ' With the managed-only ViewState flag set, rows are limited to employees
                    ' whose EmpManager is the current user, plus the user's own record; single
                    ' quotes in the user ID are doubled so it stays inside the SQL literal.
                    strProcessText += " AND (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR  EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If

                'filters
                Dim stRtn As String = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                ' Only one trailing comma is removed, so a setting of "'A','B'," becomes "'A','B'"
                ' and forms a valid IN list; an empty setting passes through unchanged and is
                ' skipped by the test below.
                If stRtn.EndsWith(",") Then
                    stRtn = stRtn.Substring(0, stRtn.Length - 1)
                End If
                If FiltersOn AndAlso stRtn <> "" Then
                    ' The setting text goes into IN(...) verbatim. This fragment has no leading
                    ' space and relies on the previous fragment ending in one.
                    strProcessText += "AND EmployeeID IN(" & stRtn & ") "
                End If
                strProcessText += "ORDER BY EmployeeID;"
                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                ' In the "Approved By" view a row is appended whose first column, ID, is
                ' "SUPERVISOR" and whose name columns stay empty; it lands after the sorted
                ' employees and is included in the session table.
                If cmbViewBy.Text = "Approved By" Then
                    Dim drRow As DataRow = Nothing
                    drRow = dt.NewRow()
                    drRow(0) = "SUPERVISOR"
                    dt.Rows.Add(drRow)
                End If

                Session("RevEmpTable") = dt
                Return dt
            ' Same shape as AllEmpAndVen but without the VEN/EMP suffix, limited to isSub = 0, and
            ' with no SUPERVISOR row.
            Case "EmpOnly"
                If pDataProvider = "JET" Then
                    strProcessText = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName)  as ID, EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                Else
                    strProcessText = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')  as ID , EmpLName,EmpFName,EmpMI FROM Employee Where Status = 'Active' "
                End If
                strProcessText += "AND((isSub = 0)) "

                'employee manager auto-filter
                If Me.ViewState("giAllowViewManagedOnlyRevwr") = True Then
                    strProcessText += " AND (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR  EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If

                'filters
                Dim stRtn As String = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                If stRtn.EndsWith(",") Then
                    stRtn = stRtn.Substring(0, stRtn.Length - 1)
                End If
                If FiltersOn AndAlso stRtn <> "" Then
                    strProcessText += "AND EmployeeID IN(" & stRtn & ") "
                End If

                strProcessText += "ORDER BY EmployeeID;"
                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            ' Mirror of EmpOnly that keeps only rows with isSub <> 0.
            Case "VenOnly"
                If pDataProvider = "JET" Then
                    strProcessText = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName)  as ID, EmpLName,EmpFName, EmpMI FROM Employee Where Status = 'Active' "
                Else
                    strProcessText = "SELECT EmployeeID + ' |. ' + ISNULL(EmpLName,'') + ' |. ' + ISNULL(EmpFName,'')  as ID , EmpLName,EmpFName,EmpMI FROM Employee Where Status = 'Active' "
                End If
                strProcessText += "AND((isSub <> 0)) "

                'employee manager auto-filter
                If Me.ViewState("giAllowViewManagedOnlyRevwr") = True Then
                    strProcessText += " AND (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR  EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If

                'filters
                Dim stRtn As String = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                If stRtn.EndsWith(",") Then
                    stRtn = stRtn.Substring(0, stRtn.Length - 1)
                End If
                If FiltersOn AndAlso stRtn <> "" Then
                    strProcessText += "AND EmployeeID IN(" & stRtn & ") "
                End If

                strProcessText += "ORDER BY EmployeeID;"
                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            Case "EmpGroup"
                ' The group cases read the provider from Session("gs_DataProvider") and upper-case
                ' it, so "jet" also matches. The other cases compare the pDataProvider argument
                ' with "JET" exactly.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Vendor groups and groups with isInactive = -1 are excluded; FiltersOn and
                    ' the manager flag play no part here.
                    strProcessText = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup WHERE IsVendorGroup=0 and isInactive<>-1 ORDER BY EGID;"
                Else
                    strProcessText = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup WHERE IsVendorGroup=0 and isInactive<>-1 ORDER BY EGID;"
                End If
                ' Group lists are not written to Session("RevEmpTable"), so that key keeps
                ' whichever list was stored before.
                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                Return dt

            Case "VenGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strProcessText = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup WHERE IsVendorGroup<>0 and isInactive<>-1 ORDER BY EGID;"
                Else
                    strProcessText = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup WHERE IsVendorGroup<>0 and isInactive<>-1 ORDER BY EGID;"
                End If
                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                Return dt

            Case "Projects"

                If pDataProvider = "JET" Then
                    strProcessText = "SELECT ProjectID + ' |. ' + IIF(ISNULL(ProjectName),'',ProjectName) + ' |. ' + IIF(ISNULL(ClientID),'',ClientID)  as ID, ProjectName,ClientID, EmployeeID FROM Project "
                Else
                    strProcessText = "SELECT ProjectID + ' |. ' + ISNULL(ProjectName,'') + ' |. ' + ISNULL(ClientID,'')  as ID , ProjectName,ClientID,EmployeeID FROM Project "
                End If
                strProcessText += "WHERE ((ProjectStatus = 'Active')) "

                ' With this ViewState flag set, only active projects whose EmployeeID is the
                ' current user are listed, with quotes doubled as above.
                If Me.ViewState("giViewTEndExpForProjsImanage") = True Then
                    strProcessText += " AND ((EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')) "
                End If

                strProcessText += "ORDER BY ProjectID;"
                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt

            Case "ProjectGroups"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strProcessText = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup WHERE isInactive<>-1 ORDER BY PGID;"
                Else
                    strProcessText = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup WHERE isInactive<>-1 ORDER BY PGID;"
                End If
                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                Return dt
            Case "AllAssignedEmpAndVen"
                ' One provider-neutral query. The ID is the bare EmployeeID with no name parts,
                ' and neither Status, FiltersOn nor the manager flag applies. UNION merges
                ' employees with BQUser = -1 and employees reached through the RIGHT JOIN on
                ' WebUsers, removing duplicates across both parts; a WebUsers row with no matching
                ' employee yields a row of nulls.
                strProcessText = " Select  Employee.EmployeeID AS ID, " & _
                                "Employee.EmpLName, " & _
                                " Employee.EmpFName, " & _
                                " Employee.EmpMI" & _
                                " FROM Employee  " & _
                                "where  Employee.BQUser=-1 " & _
                                " UNION (SELECT DISTINCT Employee.EmployeeID AS ID, " & _
                                " Employee.EmpLName," & _
                                " Employee.EmpFName," & _
                                " Employee.EmpMI  FROM Employee " & _
                                "RIGHT JOIN WebUsers ON Employee.EmployeeID " & _
                                " = WebUsers.EmployeeID)" & _
                                "ORDER BY EmployeeID;"

                dt = gf_GetDataTable(CN, strProcessText, , , MaxRecords, True)
                Session("RevEmpTable") = dt
                Return dt
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Sets today's date by assigning numbers converted to text. March 5 gives "3" and "5", so the
    ''' item values must match that form without leading zeros; a DropDownList throws when
    ''' SelectedValue matches no item.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    ''' <summary>
    ''' Rebuilds the from/to lists, list attributes and labels for the new view, then clears the
    ''' grid.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        'setup combos for from to and then from
        fp_FillFromToCombos()
        ' fp_setListAttributes runs again in PreRender, so attributes set here can be replaced
        ' before rendering.
        fp_setListAttributes()
        'Label the edit boxes
        fp_SetCustomLabelsViewBy()

        'clear the grid
        fp_PopulateTEReviewerGrid(0, True)
        ' Clears the textbox name that the txtFrom/txtTo keyup scripts record, so a stale focus
        ' target is not carried into the new view.
        HidenFocus.Value = ""
    End Sub

    ''' <summary>
    ''' PreRender runs after the postback event handlers, so the client attributes are applied on
    ''' every request, after any handler has changed the page.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        fp_SetControlAttributes()

    End Sub

    Private Sub fp_SetControlAttributes()
        ' Each keyup calls GetItems against the RevEmpTable list and records which box has focus
        ' in HidenFocus; autocomplete is off so browser suggestions do not cover the lstMatch
        ' list, which onblur hides.
        txtTo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'RevEmpTable',true);document.getElementById('HidenFocus').value='txtTo'")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo');")
        txtFrom.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'RevEmpTable',true);document.getElementById('HidenFocus').value='txtFrom';")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom');")

        ' A change to any part of the from-date calls validateDates2 with all three control IDs,
        ' so the whole date is rechecked together; the to-date lines below do the same.
        ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")

        ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/reviewer.htm',false)")

        fp_setListAttributes()

        ' Print is disabled only when both the TE and EL print session flags compare equal to
        ' False; if either one allows printing, both print controls stay as they are.
        If Session("giTEAllowPrint") = False And Session("giELAllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If

        ' The onclick returns the script's result, so a false return cancels the link's default
        ' postback.
        lnkShowFilters.Attributes.Add("onclick", "javascript:return CatchShowFiltersClick(this);")

        ' onblur tidies the memo text when focus leaves it, and onkeypress returns
        ' AlphaNumericMemoOnly's result so a false value blocks the typed key.
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this);")
        txtMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")

    End Sub


#End Region

End Class
