' Shows a paged list of employees, after checking that the session is valid and the user may use
' the employee feature. From it the user can search, sort, page, filter to active employees,
' delete rows, and open the detail, new-record, batch-change, print and help screens. Almost all
' state lives in Session: security flags, custom labels and the SQL pieces fs_EmpSelect,
' fs_EmpWhere and fs_EmpOrderBy, which are joined into fs_EmpsSQL. fp_PopulateEmpGrid builds and
' stores that query; the find, sort, page and delete handlers reuse it and fetch one page at a
' time through gf_GetDataTable. Per-user settings are read with gf_GetSettings and written back
' with gf_WriteSettings, so the list reopens with the same sort, row count, filter and search
' text.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Drawing
Imports Microsoft.VisualBasic

Partial Class Employee_Employee
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the page of rows fetched during the current request. Because it is an instance field
    ''' it starts empty on every request.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Filled by fp_GetEmployeeSettings from the MAX_RECORDS setting, which falls back to
    ''' Session("MaximumRecords"). Only fp_PopulateEmpGrid passes this field to gf_GetDataTable; the
    ''' other handlers pass the session value directly.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    Dim todayDate As Date
    Dim TempDate() As String
    Dim ls_empHireDate As String
    Dim ls_empRaiseDate As String
    Dim ls_empReleaseDate As String
    Dim ls_empDate As String
    Dim ls_empImpDate As String
    Dim fsLastNSS As String

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
    End Sub
    ''' <summary>
    ''' Runs two checks before anything else; either one can end the response. On the first request
    ''' it then loads security, labels and settings, in that order, before the grid is filled,
    ''' because the grid query depends on all three.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") is expected to match the current SessionID. A mismatch means the login
        ' session is gone. Response.End stops the request, so no code below it runs.
        If Not Session("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' This is the feature-level permission flag held in session. When it is False the
        ' permission message is written and the request ends before any data is read.
        If Session("MainSecurity_EMPLOYEE") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' The hidden field passes the decimal-place count to client-side scripts on every request,
        ' including postbacks.
        txtDecPlaces.Value = Session("No_Decimals")
        'Note: need to add this statement in all new screens
        gp_AddGlobalClientVar(Page)
        ' First-load setup only. On postbacks the grid keeps its state from view state, and the
        ' event handlers rebuild data from the SQL saved in session.
        If Not Page.IsPostBack Then
            ' Clears any "Edit" mode left in session by an earlier selection in
            ' gridEmp_SelectedIndexChanged.
            Session("EmpMode") = ""
            gp_FillNumofGridRowsDropdown(ddRows)
            ' Both security reads fill the session flags before fp_ImplementEmployeeSecurity and
            ' the grid query use them. fp_GetEmployeeSecurity can end the response itself when the
            ' use right is denied.
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementEmployeeSecurity()
            fp_ControlAttributes()
            ' Sets the starting point that gridEmp_SortCommand toggles between ASC and DESC.
            Session("fs_EmpLastSortOrder") = "ASC"
            fp_GetEmployeeCustomLabel()
            ' Label 0 is not among the labels that fp_GetEmployeeCustomLabel sets. When the
            ' session holds a value for it, that value renames the ID column header and the
            ' batch-change link.
            If Session("gs_Employee_CusLabels_0") & "" <> "" Then
                gridEmp.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0") & " ID:"
                txtFind.Text = "Search Item.."
                lnkChange.Text = Session("gs_Employee_CusLabels_0") & " " & "Change"
            End If
            ' Must come after gp_FillNumofGridRowsDropdown, because it selects a saved index in
            ' ddRows. fp_GetLastUserInfo runs after fp_ControlAttributes and the label block, so
            ' the saved search text is the last value written to txtFind.
            fp_GetEmployeeSettings()
            fp_GetLastUserInfo()
            ' A CurrentPageNo parameter is present when the user returns from EmployeeView through
            ' the link built in gridEmp_ItemDataBound. The stored fs_EmpsSQL is reused so the
            ' earlier search and sort are kept. Passing False for pSkipRowIndexing lets
            ' fp_RefreshGrid reselect the row named by rowIndex.
            If Not Request.Params.Item("CurrentPageNo") = "" Then
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_EmpsSQL"), String), CType(Request.Params.Item("CurrentPageNo"), Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
                fp_RefreshGrid(dt, False, Request.Params.Item("CurrentPageNo"), False)
            Else
                ' With no return page, the query is built from scratch from the security flags and
                ' the saved settings.
                fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
            End If
            gp_MessageAlert(5, Page, False)
        End If
        ' Re-applied on every request, postbacks included, so the add-new right always follows the
        ' session flag.
        cmdNew.Enabled = CBool(Session("AllowAddNew_Emp"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Emp"))
        Dim strDecimal As Short
        ' The setting comes back as text with "2" as the default and is converted to Short on
        ' assignment. A stored value of 0 falls back to 2; a stored "3" gives 3.
        strDecimal = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        If strDecimal <> 0 Then
            Session("Decimal_Places") = strDecimal
        Else
            Session("Decimal_Places") = 2
        End If
    End Sub
    ''' <summary>
    ''' Saves only the search box text as the user's Employee_DisplaySettings; fp_GetLastUserInfo
    ''' reads it back. Any error is swallowed, so the navigation that follows still happens.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim ls_Value As String
        Dim strUserID As String

        Try
            ' The user ID is upper-cased here and in fp_GetLastUserInfo, so a setting is written
            ' and read under the same key.
            strUserID = Session("gs_UserID").ToUpper
            ls_Value = ""
            ls_Value = ls_Value & txtFind.Text.Trim

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "Employee_DisplaySettings", ls_Value, True, strUserID)
        Catch excep As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Restores the search text saved by fp_SaveDisplaySettings, with "Search Item..." as the
    ''' default. With On Error Resume Next, any failure simply leaves txtFind as it was.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim ls_Results As String
        Dim arr() As String
        Dim UID As String
        UID = Session("gs_UserID").ToUpper
        ls_Results = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "Employee_DisplaySettings", "Search Item...", True, UID)
        ' Only the first segment before " .| " is used. fp_SaveDisplaySettings writes a single
        ' segment, so the whole saved text normally comes back.
        arr = Split(ls_Results, " .| ")
        If UBound(arr) >= 0 Then
            txtFind.Text = CType(arr(0), String)
        End If
    End Sub
    ''' <summary>
    ''' Reads the vendor feature (29) security string with the same parsing as
    ''' fp_GetEmployeeSecurity. Only position 3, the add-new right, is used, and it sets
    ''' Session("AllowAddNew_Vend").
    ''' </summary>
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        Dim iCnt, iArrPos As Short
        Dim ls_Results As String
        ' Fourteen flags, indexes 0 to 13, all start at 1. Any position the security string does
        ' not supply therefore keeps full access, and so does every position when security is off.
        Dim arrResults(13) As Byte
        Session("AllowAddNew_Vend") = True
        'Check to see if the security feature is turned on in settings

        For iCnt = 0 To 13
            arrResults(iCnt) = "1"
        Next iCnt
        'if security feature is turned off in settings, allow full access.
        'if security off, then ignore the records in the SecurityTemplate table and allow user full access 

        'if security is on ,then go to the database to get the security info for this user
        If Session("gb_SecurityOn") = True Then
            ' The string holds one flag per slot between pipes, for example "|1|0|1|". An empty
            ' slot is read as 1. Replace is run three times because one pass skips back-to-back
            ' empties: "|||" becomes "|1||" after the first pass and "|1|1|" after the second.
            ls_Results = gf_GetSecuritySettings(29, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            'deal with old security access string vesrios 4 issues. Convert to new security access string.
            ls_Results = ls_Results.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Mid drops both the first and the last character. "|1|0|1|" (length 7) becomes
            ' "1|0|1". The loop then reads every second character: index 0 gives '1', index 2
            ' gives '0', index 4 gives '1'. Each flag is assumed to be a single digit.
            If Left(ls_Results, 1) = "|" Then
                ls_Results = Mid(ls_Results, 2, ls_Results.Length - 2)
            End If
            'there is no record in the SecurityFeature and SecurityTemplate tables for settings for this feature.
            For iCnt = 0 To Len(Trim(ls_Results)) - 1 Step 2
                ' The first Try resets the slot to 1. The second overwrites it with the parsed
                ' digit, so a non-digit character leaves the slot at 1. Flags past index 13 raise
                ' an index error that is caught, so they are ignored.
                Try
                    arrResults(iArrPos) = "1" 'set this element to the td part of element
                Catch
                End Try
                Try

                    arrResults(iArrPos) = CByte(ls_Results.Substring(iCnt, 1)) 'set this element to the td part of element
                Catch
                End Try
                iArrPos = iArrPos + 1
            Next iCnt
            ' Position 3 is AllowAddNew in the template order listed in fp_GetEmployeeSecurity.
            If arrResults(3) = 0 Then Session("AllowAddNew_Vend") = False


        End If

    End Sub
    ''' <summary>
    ''' Sets every employee permission flag to True, then, when security is on, clears flags from
    ''' the feature 9 security string. The string is parsed as in fp_GetVendorSecurity. Positions 8,
    ''' 9 and 13 are read but not mapped to any flag here.
    ''' </summary>
    Private Sub fp_GetEmployeeSecurity(ByVal UID As String)
        Dim iCnt, iArrPos As Short
        Dim ls_Results As String
        'these are the Elements in the Security Template array.
        'Td, AllowUpdate,AllowDelete,AllowAddNew,AllowReadUpdateDeleteAll,AllowGroupToUse,AllowGroupUpdate
        'AllowGroupDelete,AllowView,AllowPrint,AllowReminders,AllowReadRates,AllowReadUpdateLimitToBranch of Whom I Manage,n/a,n/a
        'AllowView - user can view the security secreen for this feature.This is used in all features where there is a security feature
        Dim arrResults(13) As Byte
        'set values be default
        Session("AllowToUse_Emp") = True
        ' These True defaults are what remain in effect when Session("gb_SecurityOn") is not True.
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True
        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True
        Session("AllowReadUpdate_Emp_whomIManage") = True

        'Check to see if the security feature is turned on in settings

        For iCnt = 0 To 13
            arrResults(iCnt) = "1"
        Next iCnt
        'if security feature is turned off in settings, allow full access.
        'if security off, then ignore the records in the SecurityTemplate table and allow user full access 

        'if security is on ,then go to the database to get the security info for this user
        If Session("gb_SecurityOn") = True Then
            ' Feature 9 is the employee feature. The returned pipe string is normalised and parsed
            ' below exactly as the vendor string is.
            ls_Results = gf_GetSecuritySettings(9, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            'deal with old security access string vesrios 4 issues. Convert to new security access string.
            ls_Results = ls_Results.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(ls_Results, 1) = "|" Then
                ls_Results = Mid(ls_Results, 2, ls_Results.Length - 2)
            End If
            'there is no record in the SecurityFeature and SecurityTemplate tables for settings for this feature.
            For iCnt = 0 To Len(Trim(ls_Results)) - 1 Step 2
                Try
                    arrResults(iArrPos) = "1" 'set this element to the td part of element
                Catch
                End Try
                Try

                    arrResults(iArrPos) = CByte(ls_Results.Substring(iCnt, 1)) 'set this element to the td part of element
                Catch
                End Try
                iArrPos = iArrPos + 1
            Next iCnt

            ' Position 0 is the use right. When it is 0 the permission message is written and
            ' Response.End stops the request, so the flags below are never set.
            If arrResults(0) = 0 Then Session("AllowToUse_Emp") = False
            If Session("AllowToUse_Emp") = False Then
                'Note: need to add this statement in all new screens
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            ElseIf CBool(Session("AllowToUse_Emp") = False) And CBool(Session("AllowReadUpdate_Emp_whomIManage") = True) Then
            End If
            ' Each position maps to its flag by the template order above; a 0 at that position
            ' removes the right.
            If arrResults(1) = 0 Then Session("AllowUpdate_Emp") = False
            If arrResults(2) = 0 Then Session("AllowDelete_Emp") = False
            If arrResults(3) = 0 Then Session("AllowAddNew_Emp") = False
            If arrResults(4) = 0 Then Session("AllowReadUpdateDeleteAll_Emp") = False
            If arrResults(5) = 0 Then Session("AllowGroupToUse_Emp") = False
            If arrResults(6) = 0 Then Session("AllowGroupUpdate_Emp") = False
            If arrResults(7) = 0 Then Session("AllowGroupDelete_Emp") = False
            If arrResults(10) = 0 Then Session("AllowReminders_Emp") = False
            If arrResults(11) = 0 Then Session("AllowReadRate_Emp") = False
            If arrResults(12) = 0 Then Session("AllowReadUpdate_Emp_whomIManage") = False
        End If

       
    End Sub
    ''' <summary>
    ''' Enables or disables both New controls from the add-new flag; this needs
    ''' fp_GetEmployeeSecurity to have run first.
    ''' </summary>
    Private Sub fp_ImplementEmployeeSecurity()
        cmdNew.Enabled = CBool(Session("AllowAddNew_Emp"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Emp"))
    End Sub
    Private Sub fp_GetEmployeeSettings()
        ' The saved value has the form "Field DIR", as written by gridEmp_SortCommand, for example
        ' "EmpLName DESC", which becomes "ORDER BY EmpLName DESC". With no saved value the order
        ' is by EmployeeID.
        Session("fs_EmpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        fs_MaxRecords = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CType(Session("MaximumRecords"), String), False, ""), Integer)
        ' The setting holds "1" or "0", as written by chk_Status_CheckedChanged, and CBool turns
        ' it into the checkbox state.
        chk_Status.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_EMPLOYEE", "0", True, Session("gs_UserID").ToUpper))
        ' The dropdown's index is stored, not its value, matching what ddRows_SelectedIndexChanged
        ' writes. The current index is the default.
        ddRows.SelectedIndex = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_EMPLOYEE", ddRows.SelectedIndex & "", True, Session("gs_UserID").ToUpper), Integer)
    End Sub
    ''' <summary>
    ''' Sets default captions for labels 1 to 13. It then replaces any caption defined in the
    ''' CustomLabel rows for the Employee table; a NULL caption keeps the default. For OTHER1 to
    ''' OTHER5 it also stores the field type. Any database error is swallowed, leaving the defaults
    ''' and any captions already read.
    ''' </summary>
    Private Sub fp_GetEmployeeCustomLabel()

        Dim pCustomcode As OleDbCommand
        Dim reader As OleDbDataReader = Nothing
        Session("gs_Employee_CusLabels_1") = "Custom 1"
        Session("gs_Employee_CusLabels_2") = "Custom 2"
        Session("gs_Employee_CusLabels_3") = "Custom 3"
        Session("gs_Employee_CusLabels_4") = "Custom 4"
        Session("gs_Employee_CusLabels_5") = "Custom 5"
        Session("gs_Employee_CusLabels_6") = "Ded Amt 1"
        Session("gs_Employee_CusLabels_7") = "Ded Amt 2"
        Session("gs_Employee_CusLabels_8") = "Custom Hours 1"
        Session("gs_Employee_CusLabels_9") = "Custom Hours 2"
        Session("gs_Employee_CusLabels_10") = "State"
        Session("gs_Employee_CusLabels_11") = "Zip"
        Session("gs_Employee_CusLabels_12") = "Pension"
        Session("gs_Employee_CusLabels_13") = "SSN"


        'Get all settings here
        'get custom label for purchase other fields from table Custom Label
        Session("ProOther1Type") = ""
        Session("ProOther2Type") = ""
        Session("ProOther3Type") = ""
        Session("ProOther4Type") = ""
        Session("ProOther5Type") = ""
        Dim ls_sql As String = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Employee'"
        pCustomcode = New OleDbCommand(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
        Try
            reader = pCustomcode.ExecuteReader()
            While reader.Read()
                ' Field names are compared in upper case, so a stored "Other1" still matches
                ' "OTHER1".
                Dim ls_FieldName As String = CType(reader.Item("cFieldName"), String).ToUpper
                If ls_FieldName = "OTHER1" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_1") = reader.Item("cFieldCaption")
                    ' Concatenating with "" turns a DBNull field type into an empty string before
                    ' it is stored.
                    Session("ProOther1Type") = reader.Item("cFieldType") & ""
                    'can only use CFieldMask (Formatting) for numerical
                ElseIf ls_FieldName = "OTHER2" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_2") = reader.Item("cFieldCaption")
                    Session("ProOther2Type") = reader.Item("cFieldType") & ""
                ElseIf ls_FieldName = "OTHER3" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_3") = reader.Item("cFieldCaption")
                    Session("ProOther3Type") = reader.Item("cFieldType") & ""
                ElseIf ls_FieldName = "OTHER4" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_4") = reader.Item("cFieldCaption")
                    Session("ProOther4Type") = reader.Item("cFieldType") & ""
                ElseIf ls_FieldName = "OTHER5" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_5") = reader.Item("cFieldCaption")
                    Session("ProOther5Type") = reader.Item("cFieldType") & ""
                ElseIf ls_FieldName = "DEDUCT1AMT" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_6") = reader.Item("cFieldCaption")
                ElseIf ls_FieldName = "DEDUCT2AMT" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_7") = reader.Item("cFieldCaption")
                ElseIf ls_FieldName = "OTHERHRS1" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_8") = reader.Item("cFieldCaption")
                ElseIf ls_FieldName = "OTHERHRS2" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_9") = reader.Item("cFieldCaption")
                ElseIf ls_FieldName = "STATE LABEL" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_10") = reader.Item("cFieldCaption")
                ElseIf ls_FieldName = "ZIP LABEL" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_11") = reader.Item("cFieldCaption")
                ElseIf ls_FieldName = "PENSIONPERC" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_12") = reader.Item("cFieldCaption")
                ElseIf ls_FieldName = "SSN LABEL" Then
                    If Not IsDBNull(reader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_13") = reader.Item("cFieldCaption")
                End If
            End While
        Catch excep As Exception
        Finally
            ' Runs on success and on failure. The reader is closed only if ExecuteReader returned
            ' one.
            If reader IsNot Nothing Then reader.Close()
            reader = Nothing
            pCustomcode.Dispose()
            pCustomcode = Nothing
            ls_sql = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Wires the client-side help, search-box and batch-change scripts. It also sets the
    ''' placeholder search text, which later steps in Page_Load may overwrite.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_list.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/employee_list.htm',false);return false;")
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this)")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)") 'needs to be added to all find textboxes
        txtFind.Text = "Search ID"
        txtFind.ForeColor = Color.LightGray

        ' The batch screen receives the IDs gathered in the hidden field hidSelectedRow by the
        ' SaveSelectedIds handlers that gridEmp_ItemDataBound adds to each row. Returning false
        ' stops the button from posting back.
        cmdChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Employee/EmployeeBatchChange.aspx?EIDs=' + escape(document.getElementById('hidSelectedRow').value),'EmployeeBatchChange',940,600,1); return false;")
        lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Employee/EmployeeBatchChange.aspx?EIDs=' + escape(document.getElementById('hidSelectedRow').value),'EmployeeBatchChange',940,600,1); return false;")
    End Sub
    ''' <summary>
    ''' Counts the rows for custom paging. It then picks a SELECT that matches the user's rights and
    ''' the active filter, and stores it in session as fs_EmpSelect (filter only) and fs_EmpsSQL
    ''' (with ordering). Finally it fetches the requested page and binds it.
    ''' </summary>
    Private Sub fp_PopulateEmpGrid(Optional ByVal PageNumber As Integer = 0)
        Dim ls_order As String

        ' Both branches set the grid to the requested page; an argument of 0 selects the first
        ' page.
        If PageNumber = 0 Then
            gridEmp.CurrentPageIndex = 0
        Else
            gridEmp.CurrentPageIndex = PageNumber
        End If

        ' The page size follows the dropdown value, which must convert to Integer.
        gridEmp.PageSize = CType(ddRows.SelectedValue, Integer)
        Dim pCustomcode As OleDbCommand
        Dim vcount As Integer
        Dim ls_strSQL As String
        ' This count applies only the status filter, not the manager or own-record limits chosen
        ' further down.
        If chk_Status.Checked = True Then
            ls_strSQL = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub <> -1 AND Status='Active';"
        Else
            ls_strSQL = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub <> -1;"

        End If

        pCustomcode = New OleDbCommand(ls_strSQL, CType(Session("cnGlobal"), OleDbConnection))
        Try
            ' A DBNull count is replaced with 1.
            If Not IsDBNull(pCustomcode.ExecuteScalar()) Then
                vcount = CType(pCustomcode.ExecuteScalar(), Integer)
            Else
                vcount = 1
            End If
            pCustomcode.Dispose()
            pCustomcode = Nothing

            ' VirtualItemCount tells the DataGrid how many rows exist in total, so it can draw
            ' pager links while only one page is bound.
            gridEmp.VirtualItemCount = vcount
            Session("EmployeeVirtualCount") = vcount
            If vcount > 0 Then
                gridEmp.Visible = True
            End If

            ' The user ID SUPERVISOR, in any letter case, sees every non-sub employee; the
            ' active-only condition is dropped when the checkbox is clear.
            If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
                ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                        & " WHERE IsSub <> -1 AND Status = 'Active' "
                If chk_Status.Checked = False Then
                    ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                               & " WHERE IsSub <> -1  "
                End If

            Else
                ' Single quotes are doubled so the ID can sit inside SQL string literals; for
                ' example A'B becomes A''B.
                Dim ls_UserID As String = Replace(Session("gs_UserID") & "", "'", "''")
                If CBool(Session("AllowToUse_Emp") = True) And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                    ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                            & " WHERE IsSub <>  -1   "

                    If chk_Status.Checked = True Then
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                              & " WHERE IsSub <>  -1 AND Status = 'Active'   "
                    End If


                Else
                    If chk_Status.Checked = True Then
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                                & " WHERE IsSub <> -1 AND Status = 'Active' "
                    Else
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                               & " WHERE IsSub <> -1  "
                    End If
                End If

                'add technician security
                If CBool(Session("AllowReadUpdate_Emp_whomIManage") = True) And CBool(Session("AllowReadUpdateDeleteAll_Emp") = False) Then
                    If chk_Status.Checked = True Then
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                              & " WHERE IsSub <> -1 AND Status = 'Active' AND " _
                              & " ( EmpManager='" & ls_UserID & "'" _
                              & " OR Employee.EmployeeID ='" & ls_UserID & "' ) "
                    Else
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                               & " WHERE IsSub <> -1 AND" _
                               & " ( EmpManager='" & ls_UserID & "'" _
                               & " OR Employee.EmployeeID ='" & ls_UserID & "' ) "
                    End If
                End If
                ' Full read access replaces any narrower query chosen above.
                If CBool(Session("AllowReadUpdateDeleteAll_Emp") = True) Then
                    If chk_Status.Checked = True Then
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                            & " WHERE  IsSub <> -1 AND Status = 'Active' "
                    Else
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                           & " WHERE  IsSub <> -1  "
                    End If
                End If

                ' With neither broad right, the user sees only the row whose EmployeeID equals
                ' their own user ID.
                If CBool(Session("AllowReadUpdateDeleteAll_Emp") = False And CBool(Session("AllowReadUpdate_Emp_whomIManage") = False)) Then
                    If chk_Status.Checked = True Then
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                                    & " WHERE Employee.EmployeeID ='" & ls_UserID & "' AND IsSub <> -1  AND Status = 'Active' "
                    Else
                        ls_strSQL = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status FROM Employee" _
                                    & " WHERE Employee.EmployeeID ='" & ls_UserID & "' AND IsSub <> -1  "
                    End If
                End If
            End If
            ' Stored without ordering, so cmdFind_Click and gridEmp_SortCommand can add
            ' fs_EmpWhere between it and ORDER BY. Every SELECT here ends inside a WHERE clause,
            ' so a condition starting with " AND" can follow it.
            Session("fs_EmpSelect") = ls_strSQL

            ' Uses the sort from settings or from the last header click; with no sort stored, the
            ' most recently updated rows come first.
            If CType(Session("fs_EmpOrderBy"), String) <> "" Then
                ls_order = CType(Session("fs_EmpOrderBy"), String)
            Else
                ls_order = "  ORDER BY LastUpdated DESC "
            End If
            Session("fs_EmpsSQL") = ls_strSQL & ls_order & ";"

            ' The page index and row count go to gf_GetDataTable, so one page of the stored query
            ' is fetched for binding.
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_EmpsSQL"), String), CType(PageNumber, Short), CType(ddRows.SelectedValue, Short), fs_MaxRecords, True)
            fp_BindGrid(gridEmp, dt)

        Catch excep As Exception
            ' Any failure in the count, build or fetch steps is shown to the user as a client
            ' alert.
            Alert.Show(excep.Message, "alert")
        Finally
            ls_strSQL = Nothing
            ls_order = Nothing
            vcount = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Every bind that goes through here also refreshes the session table of the IDs shown. Paths
    ''' through fp_RefreshGrid call BindGrid directly and leave the previous table in session.
    ''' </summary>
    Private Sub fp_BindGrid(ByVal gridEmp As DataGrid, ByVal pDT As DataTable)
        BindGrid(gridEmp, pDT)
        fp_CopyEmpIDToHashtable(pDT)
    End Sub

    ''' <summary>
    ''' Builds a new Hashtable on each call, keyed "EmpID" plus the row position in the current
    ''' page, and replaces the session copy with it. Rows with a blank ID are skipped and leave
    ''' gaps: IDs in rows 0 and 2 only give keys EmpID0 and EmpID2.
    ''' </summary>
    Private Sub fp_CopyEmpIDToHashtable(ByVal pdt As DataTable)
        Dim localhashtable As New Hashtable
        Dim iCount As Integer

        For iCount = 0 To pdt.Rows.Count - 1
            If pdt.Rows(iCount).Item("EmployeeID") & "" <> "" Then
                localhashtable.Add("EmpID" & iCount, pdt.Rows(iCount).Item("EmployeeID"))
            End If
        Next iCount
        Session("hashtableEmpID") = localhashtable
    End Sub

    Protected Sub gridEmp_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridEmp.DeleteCommand
        ' Cell 1 holds the employee ID. fp_DeleteEmployee reads it from session, not from the
        ' grid.
        Session("txtEmpID") = e.Item.Cells(1).Text
        fp_DeleteEmployee()
    End Sub
    ''' <summary>
    ''' Adds client behaviour to each data row: the ID cell opens the detail page, a click or hover
    ''' on the row selects it for batch change, inactive or terminated rows are greyed out, and the
    ''' delete button asks for confirmation and follows the delete right.
    ''' </summary>
    Protected Sub gridEmp_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmp.ItemDataBound

        ' Header, footer and pager items are excluded; only data rows get the link.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = _
        ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            'Do not add onclick handle in edit mode
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim() <> "" Then

                ' RowIndexForSelection is the 1-based position of the row in the whole list. With
                ' a page size of 10, page index 2 and item 3, it is 10*2+3+1 = 24. CurrentPageNo
                ' is read back by Page_Load when the user returns from the detail page.
                e.Item.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='EmployeeView.aspx?EmployeeID=" & IIf(IsDBNull(e.Item.Cells(1).Text), "", Server.UrlEncode(e.Item.Cells(1).Text)) _
                & " &CurrentPageNo=" & gridEmp.CurrentPageIndex & " &pRowindex=" & e.Item.ItemIndex & "&RowIndexForSelection=" & ((gridEmp.PageSize * gridEmp.CurrentPageIndex) + e.Item.ItemIndex + 1) _
                & "' ")

                'Add mouse over effect
                e.Item.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(1).ToolTip = "Edit Item"
            Else
                ' A cell holding only &nbsp; has no ID, so any handlers and tooltip are removed
                ' rather than linking to an empty ID.
                e.Item.Cells(1).Attributes.Remove("onclick")
                e.Item.Cells(1).Attributes.Remove("onMouseOver")
                e.Item.Cells(1).ToolTip = ""

            End If
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = _
        ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            'Do not add onclick handle in edit mode               
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim() <> "" Then
                ' The ID is HTML-decoded from the cell and then escaped for a JavaScript string
                ' literal, so quotes in an ID cannot break the script. The last argument tells the
                ' script whether the call comes from a click (false) or a hover (true).
                e.Item.Attributes.Add("onclick", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), WebControls.Image).ClientID & "','" & HttpUtility.JavaScriptStringEncode(Server.HtmlDecode(e.Item.Cells(1).Text)) & "',event,false);")
                e.Item.Attributes.Add("onmouseover", "javascript:SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), WebControls.Image).ClientID & "','" & HttpUtility.JavaScriptStringEncode(Server.HtmlDecode(e.Item.Cells(1).Text)) & "',event,true);")
                e.Item.Style.Item("cursor") = "hand"
                e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"
            Else
                e.Item.Attributes.Remove("onclick")
                e.Item.Attributes.Remove("onMouseOver")
                e.Item.ToolTip = ""
            End If
        End If

        ' Cell 6 is the Status column. Its exact text, "Inactive" or "Terminated", becomes the row
        ' tooltip and gives the row grey text.
        If e.Item.Cells(6).Text = "Inactive" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
        If e.Item.Cells(6).Text = "Terminated" Then
            e.Item.ToolTip = "Terminated"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then

            ' confirm returns false on Cancel, and returning that from onclick stops the postback,
            ' so no delete command is raised.
            CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")

            ' The button is only disabled here; fp_DeleteEmployee also checks the flag before
            ' deleting anything.
            If Not Session("AllowDelete_Emp") Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If

        End If

    End Sub
    ''' <summary>
    ''' Stores the selected row's ID and switches the screen to "Edit" mode in session.
    ''' </summary>
    Private Sub gridEmp_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridEmp.SelectedIndexChanged
        Dim EmpID As String

        cmdNew.Enabled = CBool(Session("AllowAddNew_Emp"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Emp"))

        EmpID = gridEmp.SelectedItem.Cells(1).Text      'empId
        Session("txtEmpID") = EmpID
        Session("EmpMode") = "Edit"
    End Sub

    ''' <summary>
    ''' Saves the search text before the error handler is set, so an error while saving is caught
    ''' inside fp_SaveDisplaySettings. It then registers a client script that calls LogoutNavigator
    ''' when the page renders.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        fp_SaveDisplaySettings()
        On Error Resume Next
        dt = Nothing
        'Note: need to add this statement in all new screens
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: check the delete right, refuse when the employee manages a
    ''' client or project, delete the Employee row, and stop unless that returns 0. Then refresh the
    ''' grid, delete the related WebUsers, ProjectControl, SecurityTable and EmployeeGroupDetail
    ''' rows, record the change history and write the event log.
    ''' </summary>
    Private Sub fp_DeleteEmployee()
        Dim pCustomcode As OleDbCommand
        Dim pSqlTeam As String
        Dim intResult As Short = 0
        Try
            'make sure user has access to this function.
            If Not CBool(Session("AllowDelete_Emp")) Then
                Exit Sub
            End If
            If lf_IsEmpManager(CType(Session("txtEmpID"), String)) = False Then
                Exit Sub 'cancel deletion of employee if user is a client manager or a project manager.
            End If

            'this actually deletes the employee from the database.
            intResult = gf_DeleteRecord(CType(Session("txtEmpID"), String), "EmployeeID", "Employee", CType(Session("gs_DataProvider"), String), CType(Session("cnGlobal"), OleDbConnection))
            ' A result of 0 is taken as success. Any other value stops here, before the related
            ' rows are touched.
            If intResult = 0 Then
                ' Refetches the current page from the stored query so the deleted row drops out of
                ' view.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_EmpsSQL"), String), CType(gridEmp.CurrentPageIndex, Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
                fp_RefreshGrid(dt, False, gridEmp.CurrentPageIndex)
                gridEmp.SelectedIndex = -1
            Else
                Exit Sub
            End If
            'now delete from webusers table so that user is deleted from the webusers table.
            pSqlTeam = "DELETE FROM WebUsers WHERE EmployeeID = ? AND ProductID = ?"
            pCustomcode = New OleDbCommand(pSqlTeam, CType(Session("cnGlobal"), OleDbConnection))
            pCustomcode.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID").Trim)
            pCustomcode.Parameters.AddWithValue("@ProductID", Session("ProdCode").Trim)
            pCustomcode.ExecuteNonQuery()

            pSqlTeam = "DELETE FROM ProjectControl WHERE ControlType=1 AND ControlID = ?"
            pCustomcode = New OleDbCommand(pSqlTeam, CType(Session("cnGlobal"), OleDbConnection))
            pCustomcode.Parameters.AddWithValue("@ControlID", Session("txtEmpID").Trim)
            pCustomcode.ExecuteNonQuery()
            ' intResult is overwritten twice, so only the EmployeeGroupDetail delete decides
            ' whether the history record is written.
            intResult = gf_DeleteRecord(CType(Session("txtEmpID"), String), "EmployeeID", "SecurityTable", CType(Session("gs_DataProvider"), String), CType(Session("cnGlobal"), OleDbConnection))
            intResult = gf_DeleteRecord(CType(Session("txtEmpID"), String), "EmployeeID", "EmployeeGroupDetail", CType(Session("gs_DataProvider"), String), CType(Session("cnGlobal"), OleDbConnection))
            If intResult = 0 Then
                gp_ChangeIDHistoryAddRecord(1, "Employee", CType(Session("txtEmpID"), String), CType(Session("txtEmpID"), String), Session("gs_UserID").ToString)
            End If

            Try
                'Write record to log file 
                WriteToEventLogFile(Session("gs_UserID").ToString, "Employee", "Delete", Session("txtEmpID").ToString.Trim & " ")
            Catch ex As Exception
            End Try

        Catch excep As Exception
            Alert.Show(excep.Message, "alert")
        Finally
            intResult = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the ID appears as EmployeeID in neither Client nor Project, meaning the
    ''' deletion may go on. Otherwise it shows one message naming the client role, the project role
    ''' or both, and returns False. A scalar result other than an empty string counts as a match.
    ''' </summary>
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean
        Dim sMsg As String = Nothing
        Dim strSQL As String

        strSQL = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then
            sMsg = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("Client_CustomLabel") & " manager." _
                        & "Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("Client_CustomLabel") & " manager."
        End If
        strSQL = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection)) <> "" Then
            If sMsg IsNot Nothing Then
                sMsg = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager and " & Session("Client_CustomLabel") & " manager." _
                            & "Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager " & " and " & Session("Client_CustomLabel") & " manager."
            Else
                sMsg = "The " & Session("gs_Employee_CusLabels_0") & " is assigned as a " & Session("gs_Project_CusLabels_0") & " manager." _
                & "Before deleting the " & Session("gs_Employee_CusLabels_0") & ",you should first assign a different " & Session("gs_Project_CusLabels_0") & " manager."
            End If
        End If


        If sMsg IsNot Nothing Then
            Alert.Show(sMsg, "alert")
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns to the first page and saves the dropdown index under the key that
    ''' fp_GetEmployeeSettings reads. The query is rebuilt by fp_PopulateEmpGrid, which stores it
    ''' without the fs_EmpWhere search condition.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged

        gridEmp.CurrentPageIndex = 0
        gridEmp.PageSize = CType(ddRows.SelectedValue, Integer)
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_EMPLOYEE", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Filters the list on the current sort field. The search text is matched anywhere in the
    ''' field: with sort field EmpLName and text "smi", fs_EmpWhere is " AND (EmpLName Like '%smi%')
    ''' ". A search that matches nothing shows an alert and restores the unfiltered list.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim pCustomcode As OleDbCommand
        Dim vcount As Integer
        If Session("EmpSortField") = "" Then Session("EmpSortField") = "EmployeeID"
        If Session("EmpSortField") = "" Then Session("EmpSortField") = "EmployeeID"
        Session("EmpMode") = ""
        ' A lone "[" or "'" is treated as an empty search, so all rows are shown.
        If txtFind.Text.Trim = "[" Or txtFind.Text.Trim = "'" Then txtFind.Text = ""

        If Not txtFind.Text = "" Then
            Session("fs_EmpWhere") = " AND (" & CType(Session("EmpSortField"), String) & " Like '%" & Replace(txtFind.Text.Trim, "'", "''") & "%') "
        Else
            Session("fs_EmpWhere") = ""
        End If

        ' The filtered SELECT is wrapped in a subquery so the count uses the same security limits
        ' and filter as the rows that will be shown.
        Dim ls_sql As String = "SELECT COUNT(*) FROM (" & CType(Session("fs_EmpSelect"), String) _
                & CType(Session("fs_EmpWhere"), String) & ") AS EmpCount"
        pCustomcode = New OleDbCommand(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
        Try
            If Not IsDBNull(pCustomcode.ExecuteScalar()) Then
                vcount = CType(pCustomcode.ExecuteScalar(), Integer)
                If vcount = 0 Then
                    pCustomcode.Dispose()
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                    ' On zero matches the query is rebuilt without the filter but keeps the
                    ' current sort, and the virtual count is recomputed; the count defaults to "0"
                    ' when none comes back.
                    Session("fs_EmpsSQL") = CType(Session("fs_EmpSelect"), String) + CType(Session("fs_EmpOrderBy"), String) & ";"
                    gridEmp.CurrentPageIndex = 0
                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_EmpsSQL"), String), 0, CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
                    Session("EmployeeVirtualCount") = CInt(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM (" & CType(Session("fs_EmpSelect"), String) & ") AS EmpCount;", CType(Session("cnGlobal"), OleDbConnection), "0"))
                    fp_RefreshGrid(dt, False, 0)
                    gridEmp.SelectedIndex = -1
                    txtFind.Text = ""
                    Session("fs_EmpWhere") = ""
                    Exit Sub
                End If
                gridEmp.VirtualItemCount = vcount
                Session("EmployeeVirtualCount") = vcount
                Session("fs_EmpsSQL") = CType(Session("fs_EmpSelect"), String) + CType(Session("fs_EmpWhere"), String) + CType(Session("fs_EmpOrderBy"), String) & ";"
                gridEmp.CurrentPageIndex = 0
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_EmpsSQL"), String), 0, CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
                Dim rowCount As Short = CType(dt.Rows.Count, Short)
                If rowCount = 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                End If
                fp_RefreshGrid(dt, False, 0)
                gridEmp.SelectedIndex = -1
            Else
                ' A DBNull count leaves the grid's data as it was and only sets the virtual count
                ' to 1 before showing the alert.
                vcount = 1
                gridEmp.VirtualItemCount = vcount
                gridEmp.SelectedIndex = -1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If
            pCustomcode.Dispose()
            pCustomcode = Nothing
        Catch excep As Exception
            Alert.Show(excep.Message, "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Fetches only the new page from the stored fs_EmpsSQL, so the current search and sort carry
    ''' over between pages.
    ''' </summary>
    Private Sub gridEmp_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEmp.PageIndexChanged
        gridEmp.CurrentPageIndex = e.NewPageIndex
        Session("emp_PageNumber") = e.NewPageIndex
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_EmpsSQL"), String), CType(e.NewPageIndex, Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
        fp_BindGrid(gridEmp, dt)
        gridEmp.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Clicking the same header again flips the direction, and a new header starts at ASC. Two
    ''' clicks on EmpLName give "EmpLName ASC" and then "EmpLName DESC". The search box text changes
    ''' to show which field cmdFind_Click will search, because that handler filters on EmpSortField.
    ''' </summary>
    Private Sub gridEmp_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmp.SortCommand
        Dim ls_SortDir As String
        If CType(Session("fs_EmpLastSortField"), String) = e.SortExpression.ToString Then
            If CType(Session("fs_EmpLastSortOrder"), String) = "ASC" Then
                ls_SortDir = e.SortExpression.ToString + " DESC"
                Session("fs_EmpLastSortOrder") = "DESC"
            Else
                ls_SortDir = e.SortExpression.ToString + " ASC"
                Session("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            ls_SortDir = e.SortExpression.ToString + " ASC"
            Session("fs_EmpLastSortOrder") = "ASC"
        End If

        Session("EmpSortField") = e.SortExpression.ToString
        Select Case CType(Session("EmpSortField"), String)
            Case "EmpLName"
                txtFind.Text = "Search Last Name"
            Case "EmpFName"
                txtFind.Text = "Search First Name"
            Case "EmpDepartment"
                txtFind.Text = "Search Department"
            Case "EmpTitle"
                txtFind.Text = "Search Title"
            Case Else
                txtFind.Text = "Search ID"
        End Select

        ' The current fs_EmpWhere is kept, so sorting a search result stays filtered. The page
        ' index is not reset, so the same page number is shown in the new order.
        Session("fs_EmpOrderBy") = " ORDER BY " & ls_SortDir
        Session("fs_EmpsSQL") = CType(Session("fs_EmpSelect"), String) + CType(Session("fs_EmpWhere"), String) + CType(Session("fs_EmpOrderBy"), String) & ";"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CType(Session("fs_EmpsSQL"), String), CType(gridEmp.CurrentPageIndex, Short), CType(ddRows.SelectedValue, Short), CType(Session("MaximumRecords"), Integer), False)
        fp_BindGrid(gridEmp, dt)
        ' Recorded after binding; the next click compares against this value to decide whether to
        ' toggle.
        Session("fs_EmpLastSortField") = e.SortExpression.ToString

        gridEmp.SelectedIndex = -1
        'save display settings to persist database
        gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_GRID_SORTFLD", ls_SortDir, True, CType(Session("gs_UserID").ToUpper, String))
    End Sub
    ''' <summary>
    ''' With pGetAll set, the query is rebuilt from scratch. A page index of -1 does nothing.
    ''' Otherwise the given table is bound, using the virtual count stored in session. A
    ''' CurrentPageNo request parameter overrides a requested page of 0.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True)
        If pGetAll = True Then
            fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
        ElseIf Not pCurrentPageIndex = -1 Then
            gridEmp.VirtualItemCount = CType(Session("EmployeeVirtualCount"), Integer)
            If pCurrentPageIndex = 0 AndAlso Request.Params.Item("CurrentPageNo") <> "" Then
                gridEmp.CurrentPageIndex = CType(Request.Params.Item("CurrentPageNo"), Integer)
            Else
                gridEmp.CurrentPageIndex = pCurrentPageIndex
            End If
            gridEmp.PageSize = CType(ddRows.SelectedValue, Integer)
            BindGrid(gridEmp, pDataTable)
            ' The rowIndex parameter reselects the row the user came back from. When the checkbox
            ' shows only active rows and the returned Status is not "Active", no row is selected.
            ' An index at or above the page size is made page-relative: rowIndex 23 on page index
            ' 2 with size 10 gives 23-20 = 3.
            If Not pSkipRowIndexing AndAlso Request.Params.Item("rowIndex") <> "" Then
                ViewState.Item("rowIndex") = Request.Params.Item("rowIndex")
                If Request.Params.Item("Status") = "Active" = False And chk_Status.Checked = True Then
                    gridEmp.SelectedIndex = -1
                Else
                    If CType(ViewState.Item("rowIndex"), Integer) >= gridEmp.PageSize Then
                        gridEmp.SelectedIndex = CType(ViewState.Item("rowIndex"), Integer) - gridEmp.CurrentPageIndex * gridEmp.PageSize
                    Else
                        gridEmp.SelectedIndex = CType(ViewState.Item("rowIndex"), Integer)
                    End If
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns to the first page, rebuilds the query with the new status filter, and saves the
    ''' choice as "1" or "0" for fp_GetEmployeeSettings.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        gridEmp.CurrentPageIndex = 0
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1
        If chk_Status.Checked Then
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_EMPLOYEE", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_EMPLOYEE", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub
    ''' <summary>
    ''' Printing follows the use right, which is set again on each first load by
    ''' fp_GetEmployeeSecurity.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        cmdPrint.Enabled = CBool(Session("AllowToUse_Emp"))
        lnkPrint.Enabled = CBool(Session("AllowToUse_Emp"))
    End Sub
    ''' <summary>
    ''' Runs after the page has rendered, so the output already sent keeps the state set earlier;
    ''' Page_Load applies the add-new flag again on the next request.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        cmdNew.Enabled = True
        lnkNew.Enabled = True
    End Sub
    ''' <summary>
    ''' Saves the search text, then opens the detail page with no EmployeeID, which is how a new
    ''' record is started.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_SaveDisplaySettings()
        Response.Redirect("EmployeeView.aspx")
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' The arguments are passed as Nothing because cmdNew_Click does not use them.
        cmdNew_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Employee Master File(Details)", Session, Page, True, False)
    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Employee Master File(Details)", Session, Page, True, False)
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' The view-assignment value is cleared before the client is sent on through
        ' LogoutNavigator.
        Session("ViewBYAssign") = ""
        fp_NavigateToHome()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Session("ViewBYAssign") = ""
        fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Header tooltips follow the cell order of the grid columns: ID, Department, Last Name, First
    ''' Name, Title. The ID tooltip starts with label 0 when the session holds one.
    ''' </summary>
    Private Sub gridEmp_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmp.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            'EmployeeID,EmpDepartment,EmpLName,EmpFName,EmpTitle
            e.Item.Cells(1).ToolTip = Session("gs_Employee_CusLabels_0") & "" & "ID"
            e.Item.Cells(2).ToolTip = "Department"
            e.Item.Cells(3).ToolTip = "Last Name"
            e.Item.Cells(4).ToolTip = "First Name"
            e.Item.Cells(5).ToolTip = "Title"
        End If

    End Sub
End Class
