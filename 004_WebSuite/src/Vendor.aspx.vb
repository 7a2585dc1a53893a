' Lists vendor records, which are Employee rows with IsSub = -1, in a DataGrid that uses custom
' paging: a COUNT query sets the grid's virtual item count, and gf_GetDataTable fetches only the
' requested page. The query is kept in session in pieces: the base SELECT, an optional search
' WHERE and an ORDER BY. The find, sort, page-size, paging and delete handlers recombine these
' pieces into fs_EmpsSQL without repeating first-load work. Page_Load runs its session and
' permission checks before anything else, and first-load setup reads per-user settings that the
' handlers later write back. Deletion checks references in other tables first, and the security
' helpers write per-module rows into SecurityTable.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.data
Imports System.data.oledb
Imports System.Drawing
Imports System.Web.UI.WebControls
Partial Class Vendor_Vendor
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the page of rows most recently fetched. Every rebind path reassigns it, and since a
    ''' new page object serves each request it carries nothing between postbacks.
    ''' </summary>
    Dim dt As DataTable = New DataTable
    ''' <summary>
    ''' This is assigned during first-load setup in fp_GetEmployeeSettings, and again from the settings when a postback refreshes the grid.
    ''' </summary>
    Dim fs_MaxRecords As Integer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

    '****************************************************************
    '  Sub Name    : Page_Init
    '  Arguments  : Sender as System.Object, e as System.EventArgs
    '  Call From   : 
    '  Purpose     :
    '****************************************************************
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init

    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session whose stored ID does not match the current session ID is treated as expired.
        ' Response.End stops the request here, so nothing below runs and no grid is rendered.
        If (Session("ID") <> Session.SessionID) Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            'Alert Message
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Checked on every request, not only on first load, so a session that loses the vendor
        ' permission is stopped on its next postback. A missing session value compares equal to
        ' False under late binding, so the permission must be set explicitly.
        If Session("MainSecurity_Vendor") = False Then
            MaintainScrollPositionOnPostBack = False
            'Alert Message
            Response.Write(gs_SecurityPermissionMessage)
            Response.End() 'Ensures that the page is not displayed
        End If

        gp_AddGlobalClientVar(Page) ' This must come AFTER postback is verified !

        ' First-load setup runs in a set order. The search box gets its placeholder and handlers
        ' in fp_ControlAttributes, then may be overwritten by the custom-label text and finally by
        ' the user's saved search from fp_GetLastUserInfo. Settings must be loaded before the grid
        ' is filled because page size, the active-only filter and the sort order come from them.
        If (Not Page.IsPostBack) Then
            ' The dropdown must hold its items before fp_GetEmployeeSettings restores a saved
            ' SelectedIndex into it.
            gp_FillNumofGridRowsDropdown(ddRows)
            Session("EmpMode") = ""
            ' Loads the Allow* flags into session. If reading is denied, this call ends the
            ' response itself, so the later steps run only for users who may view vendors.
            fp_GetVendorSecurity(Session("gs_UserID").ToString())
            fp_ImplementVendorSecurity()
            fp_ControlAttributes()
            ' Seeds the sort direction that gridEmp_SortCommand toggles. The last sort field is
            ' left as stored, so a first click on any other column sorts ascending.
            Session("fs_EmpLastSortOrder") = "ASC"

            fp_GetVendorCustomLabel()
            ' Appending "" turns a missing session value into an empty string, so the header and
            ' search text change only when a custom label is present.
            If Session("VNDRCustonLabel") & "" <> "" Then
                gridEmp.Columns(1).HeaderText = Session("VNDRCustonLabel") & " ID:"
                txtFind.Text = "Search Item.."
            End If
            fp_GetEmployeeSettings()
            fp_HideShowControls()
            fp_GetLastUserInfo()

            ' A CurrentPageNo in the query string, as carried by the edit link built in
            ' gridEmp_ItemDataBound, means the user came back from another page. The statement
            ' already stored in fs_EmpsSQL is then reused for that page, and fp_RefreshGrid
            ' restores the selected row. Otherwise the whole query is rebuilt from the grid's
            ' current page index.
            If Request.Params("CurrentPageNo") <> "" Then
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), Request.Params("CurrentPageNo"), ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_RefreshGrid(dt, False, Request.Params("CurrentPageNo"), False)
            Else
                fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)
            End If

            gp_MessageAlert(5, Page, False)
        End If

        ' Runs on every request, so the New controls follow the session permission even on
        ' postbacks where first-load setup is skipped.
        cmdNew.Enabled = CBool(Session("AllowAddNew_Vendor"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Vendor"))

        ' The setting is read fresh on each request and converted to Short, rather than kept from
        ' first load.
        Dim li_Temp As Short = gf_GetSettings(Session("cnGlobal"), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        ' A stored value of 0 is kept. For example, a setting of "4" gives 4 decimal places, and "0"
        ' gives 0.
        If li_Temp >= 0 Then
            Session("Decimal_Places") = li_Temp
        Else
            ' A negative stored value, such as -1, falls back to 2 places.
            Session("Decimal_Places") = 2
        End If
        ' Rebuilds the manager list in session on every request, postbacks included.
        fp_FillList()
    End Sub

    '****************************************************************
    '  Function   : fp_SaveDisplaySettings
    '  Arguments  : none
    '  Call From  : fp_NavigateToHome, cmdNew_Click
    '  Purpose    : 
    '****************************************************************
    Private Sub fp_SaveDisplaySettings()
        ' Declared without a value. Appending the trimmed search text with += yields just that
        ' text, so only the search box contents are saved under Vendor_DisplaySettings.
        Dim ls_WriteDisplaySettings As String
        Try
            'Save user display settings
            Dim ls_UserId As String
            ls_UserId = Session("gs_UserID").ToUpper
            ls_WriteDisplaySettings += txtFind.Text.Trim
            ' Stored under the upper-cased user ID. Any failure, including a missing user ID, is
            ' swallowed so closing or adding a vendor never stops at this step.
            gf_WriteSettings(Session("cnGlobal"), "Vendor_DisplaySettings", ls_WriteDisplaySettings, True, ls_UserId)
        Catch ex As Exception

        End Try
    End Sub

    '****************************************************************
    '  Function   : fp_GetLastUserInfo
    '  Arguments  : none
    '  Call From  : Page_Load  
    '  Purpose    : 
    '****************************************************************
    Private Sub fp_GetLastUserInfo()
        ' On Error Resume Next lets a failed settings read leave the search box as it was.
        On Error Resume Next
        Dim ls_SortField As String
        Dim KeepState() As String
        ls_SortField = gf_GetSettings(Session("cnGlobal"), "Vendor_DisplaySettings", "Search Item...", True, UCase(Session("gs_UserID")))
        ' Split on " .| " returns the whole string as one element when the separator is absent, so
        ' UBound is 0 and the first element is the saved search text. For example, a saved "acme"
        ' restores "acme", and with no saved setting the default "Search Item..." is shown.
        KeepState = Split(ls_SortField, " .| ")
        If UBound(KeepState) >= 0 Then
            txtFind.Text = KeepState(0)
        End If

    End Sub

    ''' <summary>
    ''' All five session flags start True and every array slot starts at 1. With security off, or
    ''' with a flag missing from the stored string, access is therefore granted. When security is
    ''' on, the stored string is normalised to alternating flag digits and pipes and read by
    ''' position: slot 0 read, 1 update, 2 delete, 3 add new, and 4 the edit-page flag.
    ''' </summary>
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        Dim li_Temp As Short
        Dim ls_SecuritySettings As String

        ' Six slots, indexes 0 to 5, although only 0 to 4 are consulted. A stored string with more
        ' flags than slots runs j past 5, and the inner Try blocks swallow those index errors, so
        ' the extra flags are ignored.
        Dim ab_securitySettings(5) As Byte
        '0=read
        '1=write
        '2=delete
        '3=addnew

        Session("AllowRead_Vendor") = True
        Session("AllowUpdate_Vendor") = True
        Session("AllowDelete_Vendor") = True
        Session("AllowAddNew_Vendor") = True
        Session("AllowReadUpdateDel_For_Emp") = True 'Security for Emp Edit Page, this field is set dynamically 

        'set default security
        For li_Temp = 0 To ab_securitySettings.Length - 1
            ab_securitySettings(li_Temp) = CByte("1")
        Next

        If Session("gb_SecurityOn") = True Then
            ls_SecuritySettings = gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True, False)

            ' Empty fields between pipes become 1, which grants that permission. One Replace pass
            ' fills only non-overlapping pairs, so adjacent empty fields need further passes:
            ' "|||" becomes "|1||" after the first pass and "|1|1|" after the second.
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|")
            ' A leading pipe means the string is wrapped in pipes. Mid from position 2 with length
            ' minus 2 drops the first and last characters, e.g. "|1|0|1|" becomes "1|0|1", which
            ' leaves the flags at even offsets.
            If Left(ls_SecuritySettings, 1) = "|" Then
                ls_SecuritySettings = Mid(ls_SecuritySettings, 2, ls_SecuritySettings.Length - 2)
            End If

            'set security settings
            Try
                Dim j As Short = 0
                ' Steps by 2 over the trimmed length so each iteration lands on a flag character:
                ' "1|0|1" gives 1, 0, 1 in slots 0 to 2. Each slot is first reset to 1, so a
                ' character that CByte cannot convert leaves that permission granted.
                For li_Temp = 0 To Len(Trim(ls_SecuritySettings)) - 1 Step 2
                    Try
                        ab_securitySettings(j) = CByte("1")
                    Catch
                    End Try

                    Try
                        ab_securitySettings(j) = CByte(ls_SecuritySettings.Substring(li_Temp, 1))
                    Catch
                    End Try
                    j = j + 1
                Next
            Catch ex As Exception
            End Try

            ' A denied read ends the response immediately, so the remaining flags are never copied
            ' to session for that user.
            If ab_securitySettings(0) = 0 Then Session("AllowRead_Vendor") = False
            If Session("AllowRead_Vendor") = False Then
                MaintainScrollPositionOnPostBack = False
                'Alert Message
                Response.Write(gs_SecurityPermissionMessage)
                Response.End() 'Ensures that the page is not displayed
            End If
            If ab_securitySettings(1) = 0 Then Session("AllowUpdate_Vendor") = False
            If ab_securitySettings(2) = 0 Then Session("AllowDelete_Vendor") = False
            If ab_securitySettings(3) = 0 Then Session("AllowAddNew_Vendor") = False
            If ab_securitySettings(4) = 0 Then Session("AllowReadUpdateDel_For_Emp") = False
        End If
    End Sub

    ''' <summary>
    ''' Applies only the add-new flag to the toolbar. Delete is handled per row in
    ''' gridEmp_ItemDataBound and again in gridEmp_DeleteCommand.
    ''' </summary>
    Private Sub fp_ImplementVendorSecurity()
        'Customer Grid Security 
        cmdNew.Enabled = CBool(Session("AllowAddNew_Vendor"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Vendor"))

    End Sub

    Private Sub fp_GetEmployeeSettings()
        ' The stored value is only the column and direction, as written by gridEmp_SortCommand
        ' (e.g. "EmpLName DESC"), so the ORDER BY keyword is prefixed here. The default sorts by
        ' EmployeeID.
        Session("fs_EmpOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper)
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        ' The stored "0" or "1", written by chk_Status_CheckedChanged, converts to False or True
        ' when assigned to Checked.
        chk_Status.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_VENDOR", "0", True, Session("gs_UserID").ToUpper)
        ' Restores the saved dropdown position, which is an index and not a row count, as written
        ' by ddRows_SelectedIndexChanged. The current index is the default.
        ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_VENDOR", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub

    ''' <summary>
    ''' Seeds every label with its default before querying, so a failed query or a field absent from
    ''' CustomLabel still leaves a usable caption. Rows for the 'Vendor' table then override labels
    ''' by field name, compared upper-cased. Only the five OTHER fields also record a field type in
    ''' session.
    ''' </summary>
    Private Sub fp_GetVendorCustomLabel()
        Dim ls_SQL As String
        Dim dr_row As OleDbDataReader = Nothing
        Dim dbCommand As OleDbCommand

        'Set to initial value so that only we would not move to next line if exception occurs
        Session("gs_Vendor_CusLabels_1") = "Custom 1"
        Session("gs_Vendor_CusLabels_2") = "Custom 2"
        Session("gs_Vendor_CusLabels_3") = "Custom 3"
        Session("gs_Vendor_CusLabels_4") = "Custom 4"
        Session("gs_Vendor_CusLabels_5") = "Custom 5"

        Session("gs_Vendor_CusLabels_6") = "Ded Amt 1"
        Session("gs_Vendor_CusLabels_7") = "Ded Amt 2"

        Session("gs_Vendor_CusLabels_8") = "Other Hours 1"
        Session("gs_Vendor_CusLabels_9") = "Other Hours 2"

        Session("gs_Vendor_CusLabels_10") = "State"
        Session("gs_Vendor_CusLabels_11") = "Zip"

        Session("gs_Vendor_CusLabels_12") = "Pension"

        Session("VenOther1Type") = ""
        Session("VenOther2Type") = ""
        Session("VenOther3Type") = ""
        Session("VenOther4Type") = ""
        Session("VenOther5Type") = ""

        ls_SQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType " & _
                 "FROM CustomLabel WHERE cTableName = 'Vendor'"
        ' Runs on the shared connection held in session as cnGlobal. That connection must already
        ' be open, since ExecuteReader does not open it.
        dbCommand = New OleDb.OleDbCommand(ls_SQL, Session("cnGlobal"))

        Try
            dr_row = dbCommand.ExecuteReader()
            Do While dr_row.Read()
                Select Case CStr(dr_row("cFieldName")).ToUpper
                    Case "OTHER1"
                        ' A null caption keeps the default. The type is concatenated with "", so a
                        ' null type is stored as an empty string.
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_1") = dr_row("cFieldCaption")
                        End If
                        Session("VenOther1Type") = dr_row("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_2") = dr_row("cFieldCaption")
                        End If
                        Session("VenOther2Type") = dr_row("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_3") = dr_row("cFieldCaption")
                        End If
                        Session("VenOther3Type") = dr_row("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_4") = dr_row("cFieldCaption")
                        End If
                        Session("VenOther4Type") = dr_row("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_5") = dr_row("cFieldCaption")
                        End If
                        Session("VenOther5Type") = dr_row("cFieldType") & ""
                    Case "DEDUCT1AMT"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_6") = dr_row("cFieldCaption")
                        End If
                    Case "DEDUCT2AMT"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_7") = dr_row("cFieldCaption")
                        End If
                    Case "OTHERHRS1"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_8") = dr_row("cFieldCaption")
                        End If
                    Case "OTHERHRS2"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_9") = dr_row("cFieldCaption")
                        End If

                    Case "STATE LABEL"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_10") = dr_row("cFieldCaption")
                        End If

                    Case "ZIP LABEL"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_11") = dr_row("cFieldCaption")
                        End If
                    Case "PENSIONPERC"
                        If Not IsDBNull(dr_row("cFieldCaption")) Then
                            Session("gs_Vendor_CusLabels_12") = dr_row("cFieldCaption")
                        End If
                End Select
            Loop
        Catch ex As Exception

        Finally
            ' The reader is closed in Finally whether or not the loop completed. Query errors are
            ' swallowed, so the page still loads with the default labels.
            If dr_row IsNot Nothing Then dr_row.Close()
            dr_row = Nothing
            dbCommand.Dispose()
            dbCommand = Nothing
            ls_SQL = Nothing
        End Try
    End Sub

    Private Sub fp_HideShowControls()
    End Sub

    Private Sub fp_ControlAttributes()
        ' Both help controls open the same help page on the client and return false, which cancels
        ' the click's postback.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/vendor_list.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/vendor_list.htm',false);return false;")

        ' Wires client-side handlers to the search box for click, blur and keypress. The keypress
        ' handler's return value decides whether the key is accepted.
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' Placeholder text in light grey. Page_Load may later replace it with the custom-label
        ' text or the user's saved search.
        txtFind.Text = "Search ID"
        txtFind.ForeColor = Color.LightGray
        ' Sets the hidden field hdnVendorFocus to 1 on the client before the print postback.
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnVendorFocus').value=1;")

    End Sub

    '****************************************************************
    '  Sub Name    : fp_PopulateVendorGrid
    '  Arguments  : none
    '  Call From   : 
    '  Purpose    : Set vendor data to datagrid
    '****************************************************************
    Private Sub fp_PopulateVendorGrid(Optional ByVal PageNumber As Integer = 0)
        ' Builds the full query state for the grid: a COUNT for the virtual item count, the base
        ' SELECT saved as fs_EmpSelect, and the ordered statement saved as fs_EmpsSQL. It then
        ' fetches only the requested page. Any error is swallowed, and the grid keeps whatever it
        ' last showed.
        Dim ls_strORDERBYCLAUSE As String
        Dim dbCommand As OleDb.OleDbCommand
        Dim ls_sql As String
        Dim li_Temp As Integer

        Dim ls_AccountID As String

        ' The requested page becomes the grid's current page. Callers pass either 0 or the grid's
        ' own current index.
        If PageNumber = 0 Then
            gridEmp.CurrentPageIndex = 0
        Else
            gridEmp.CurrentPageIndex = PageNumber
        End If

        gridEmp.PageSize = CInt(ddRows.SelectedValue)

        'Getting the total count that satisfies query
        If chk_Status.Checked = True Then
            ' The count uses the same active-only condition as the list SELECT, so the pager
            ' reflects the filtered rows.
            ls_AccountID = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub =-1 AND Status='Active';"
        Else
            ls_AccountID = "SELECT COUNT(EmployeeID) FROM Employee WHERE IsSub =-1;"
        End If
        dbCommand = New OleDb.OleDbCommand(ls_AccountID, Session("cnGlobal"))

        Try
            'Gets the Record Count
            If Not IsDBNull(dbCommand.ExecuteScalar()) Then
                li_Temp = dbCommand.ExecuteScalar
            Else
                li_Temp = 1
            End If

            dbCommand.Dispose()
            dbCommand = Nothing

            'To display the virtual item count
            gridEmp.VirtualItemCount = li_Temp
            Session("VendorVirtualCount") = li_Temp
            ' Visibility is only ever switched on here, so a zero count leaves it unchanged.
            If li_Temp > 0 Then
                gridEmp.Visible = True
            End If

            'Getting the select statement
            If Session("AllowReadUpdateDel_For_Emp") = False Then
                ls_sql = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status " & _
                         "FROM Employee WHERE Employee.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub = -1 "
            Else
                ls_sql = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status " & _
                         "FROM Employee WHERE IsSub =-1 "
                If chk_Status.Checked = True Then
                    ls_sql = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status " & _
                             "FROM Employee WHERE IsSub=-1 AND Status = 'Active' "
                End If
            End If

            ' Saved without WHERE or ORDER BY so cmdFind_Click and gridEmp_SortCommand can append
            ' their own clauses. Every variant ends in a condition followed by a space, so an
            ' appended " AND (...)" joins correctly.
            Session("fs_EmpSelect") = ls_sql

            'Get the sort order
            If Session("fs_EmpOrderBy") <> "" Then
                ls_strORDERBYCLAUSE = Session("fs_EmpOrderBy")
            Else
                ls_strORDERBYCLAUSE = " ORDER BY LastUpdated DESC"
            End If

            'Replacing the select by Virtual table select
            Session("fs_EmpsSQL") = ls_sql & ls_strORDERBYCLAUSE & ";"

            ' fs_MaxRecords is an instance field, and a new page object serves each request, so on
            ' postbacks it is 0 until reloaded here from MAX_RECORDS.
            If fs_MaxRecords = 0 Then fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
            ' fp_BindGrid also rebuilds the ID lookup table in session for the rows fetched here.
            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)

            fp_BindGrid(gridEmp, dt)
        Catch ex As Exception

        Finally
            ls_sql = Nothing
            ls_strORDERBYCLAUSE = Nothing
            li_Temp = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Rebinds a table the caller has already fetched. If pGetAll is True, that table is ignored
    ''' and everything is rebuilt through fp_PopulateVendorGrid. A page index of -1 does nothing.
    ''' Otherwise the stored virtual count and page size are reapplied before binding. This path
    ''' calls BindGrid directly, so unlike fp_BindGrid it leaves hashtableVenID as it was.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, _
                                Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True)
        If pGetAll Then
            fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)

        ElseIf pCurrentPageIndex <> -1 Then
            gridEmp.VirtualItemCount = Session("VendorVirtualCount")
            ' When the caller passes page 0, the CurrentPageNo query value takes its place if
            ' present.
            If pCurrentPageIndex = 0 AndAlso Request.Params("CurrentPageNo") <> "" Then
                gridEmp.CurrentPageIndex = Request.Params("CurrentPageNo")
            Else
                gridEmp.CurrentPageIndex = pCurrentPageIndex
            End If
            gridEmp.PageSize = ddRows.SelectedValue
            BindGrid(gridEmp, pDataTable)

            ' Row restoring runs only when the caller asks for it, as Page_Load does after
            ' returning from the edit page.
            If pSkipRowIndexing = False Then
                'Restores the current row index from query string
                If Request.Params("rowIndex") <> "" Then
                    ViewState("rowIndex") = Request.Params("rowIndex")
                    ' A row whose Status is not Active is hidden while the active-only filter is
                    ' on, so no row is selected.
                    If Request.Params("Status") <> "Active" And chk_Status.Checked = True Then
                        gridEmp.SelectedIndex = -1
                    Else
                        ' A rowIndex of at least one page size is treated as absolute and
                        ' converted to a position on the current page. For example, rowIndex 23 on
                        ' page index 2 with page size 10 gives 23 - 20 = 3. Smaller values are
                        ' used as they are.
                        If CInt(ViewState("rowIndex")) >= gridEmp.PageSize Then
                            gridEmp.SelectedIndex = CInt(ViewState("rowIndex")) - (gridEmp.CurrentPageIndex * gridEmp.PageSize)
                        Else
                            gridEmp.SelectedIndex = ViewState("rowIndex")
                        End If
                    End If

                End If
            End If
        End If
    End Sub

    '****************************************************************
    '  Sub Name    : fp_BindGrid
    '  Arguments  : gridEmp: Grid object, pDT: Data table
    '  Call From   : 
    '  Purpose    : Bind grid
    '****************************************************************
    Private Sub fp_BindGrid(ByVal gridEmp As DataGrid, ByVal pDT As DataTable)
        ' Every bind through this method also rewrites hashtableVenID for the rows just bound.
        BindGrid(gridEmp, pDT)

        fp_CopyVenIDToHashtable(pDT)
    End Sub

    '****************************************************************
    '  Sub Name    : fp_CopyVenIDToHashtable
    '  Arguments  : pDT : Datatable
    '  Call From  :
    '  Purpose    : Copy vendor ID to hashtable
    '****************************************************************
    Private Sub fp_CopyVenIDToHashtable(ByVal pdt As DataTable)
        ' Keys are "VenID" plus the row's position in the current page table, e.g. "VenID0" for
        ' the first row. Rows with a blank or null EmployeeID are skipped, so keys can have gaps.
        ' The new table replaces the one in session outright.
        Dim myhashtable As New Hashtable
        Dim li_temp As Integer

        With pdt
            For li_temp = 0 To .Rows.Count - 1
                If .Rows(li_temp)("EmployeeID") & "" <> "" Then
                    myhashtable.Add("VenID" & li_temp, .Rows(li_temp)("EmployeeID"))
                End If
            Next
        End With
        Session("hashtableVenID") = myhashtable
    End Sub

    '****************************************************************
    '  Sub Name   : gridEmp_DeleteCommand
    '  Arguments  : DataGridCommandEventArgs
    '  Call From  : 
    '  Purpose    : Delete record
    '****************************************************************
    Protected Sub gridEmp_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridEmp.DeleteCommand
        ' Permission is rechecked here, in addition to the button being disabled in
        ' gridEmp_ItemDataBound. The ID comes from the grid's second cell and reaches
        ' fp_DeleteVendor through session.
        If Not CBool(Session("AllowDelete_Vendor")) Then Exit Sub
        Session("txtEmpID") = e.Item.Cells(1).Text
        fp_DeleteVendor()
    End Sub

    '****************************************************************
    '  Sub Name   : gridEmp_ItemDataBound
    '  Arguments  : DataGridItemEventArgs
    '  Call From  : 
    '  Purpose    : Add confirmation message popup at delete
    '****************************************************************
    Protected Sub gridEmp_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridEmp.ItemDataBound
        ' Only data rows (item, alternating and edit) get the edit link. Header, footer and pager
        ' rows are left alone.
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then
            ' An empty cell renders as "&nbsp;", so it is stripped before testing. Rows without an
            ' ID get no click handler.
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' Clicking the ID cell navigates to VendorEdit.aspx with the URL-encoded ID, the
                ' current page and the row's position. RowIndexForSelection is the 1-based
                ' absolute row: page size 10, page index 2 and item 3 give 10 × 2 + 3 + 1 = 24.
                e.Item.Cells(1).Attributes.Add("onclick", "javascript:window.location.href='VendorEdit.aspx?EmployeeID=" & _
                                               IIf(IsDBNull(e.Item.Cells(1).Text), "", Server.UrlEncode(e.Item.Cells(1).Text)) & _
                                               " &CurrentPageNo=" & gridEmp.CurrentPageIndex & " &pRowindex=" & e.Item.ItemIndex & _
                                               "&RowIndexForSelection=" & (gridEmp.PageSize * gridEmp.CurrentPageIndex) + e.Item.ItemIndex + 1 & "' ")
                e.Item.Cells(1).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(1).ToolTip = "Edit Item"
            Else
                ' Strips the click handler, pointer cursor and tooltip so a row without an ID is
                ' not clickable.
                e.Item.Cells(1).Attributes.Remove("onclick")
                e.Item.Cells(1).Attributes.Remove("onMouseOver")
                e.Item.Cells(1).ToolTip = ""
            End If
        End If

        ' Runs for every item type, header included. A row whose fifth cell reads "Inactive" is
        ' greyed and gets a tooltip.
        If e.Item.Cells(4).Text = "Inactive" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
        End If

        'Prompts a pop up message on deleting an vendor
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then

            ' Returning false from the confirm dialog cancels the delete postback. Without delete
            ' permission, the button is also disabled.
            CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
            If Not Session("AllowDelete_Vendor") Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If

        End If
    End Sub

    '****************************************************************
    '  Sub Name    : gridEmp_SelectedIndexChanged
    '  Arguments  : sender as System.Object, e as System.EventArgs
    '  Call From   : 
    '  Purpose     : Event procedure on change of grid    selection
    '****************************************************************
    Private Sub gridEmp_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridEmp.SelectedIndexChanged

        ' Puts the selected ID into session and marks the mode Edit. fp_ProcessSessionVariables
        ' also reads the vendor's ID and first name from the Employee table into session.
        cmdNew.Enabled = CBool(Session("AllowAddNew_Vendor"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Vendor"))

        ' Get vendor id and populate to employee screen
        Session("txtEmpID") = gridEmp.SelectedItem.Cells(1).Text

        Dim pID As String
        pID = gridEmp.SelectedItem.Cells(1).Text
        fp_ProcessSessionVariables(True, True, pID)
        Session("EmpMode") = "Edit"
    End Sub

    ''' <summary>
    ''' Reset puts the screen into New mode and clears the chosen security template. Flood stores
    ''' pID as txtEmpID and, when it is not empty, reads that Employee row with a parameterised
    ''' query. Each row read switches the mode to Edit, so an ID with no matching row leaves the
    ''' mode as the reset set it. Query errors are swallowed.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        '----------------------------------------------------------------------------------------------------------------
        ' This function resets the session variables and optionally loads the vendor into session variables.
        '----------------------------------------------------------------------------------------------------------------
        If pDoReset = True Then
            Session("EmpMode") = "New"
            Session("ddEmpSecurity") = ""
        End If

        'Vendor_Edit.aspx page is flooded with the employee id
        '-----------------------------------------------------
        If pDoFlood = True Then
            Session("txtEmpID") = pID
            If pID <> "" Then
                Dim ls_SQL As String
                Dim lc_Command As OleDb.OleDbCommand
                Dim dr_row As OleDb.OleDbDataReader = Nothing
                Dim ls_DateString As String

                ls_SQL = "SELECT * FROM Employee WHERE EmployeeID = ?;"
                lc_Command = New OleDb.OleDbCommand(ls_SQL, Session("CnGlobal"))
                lc_Command.Parameters.AddWithValue("@EmployeeID", pID)

                Try
                    dr_row = lc_Command.ExecuteReader()
                    Do While dr_row.Read()
                        Session("EmpMode") = "Edit"
                        Session("txtVenID") = dr_row("EmployeeID") & ""
                        Session("txtVenFName") = dr_row("EmpFName") & ""
                    Loop
                    ' Set to Nothing after closing so the Finally block does not close it a second
                    ' time.
                    dr_row.Close()
                    dr_row = Nothing
                Catch ex As Exception
                Finally
                    If dr_row IsNot Nothing Then dr_row.Close()
                    lc_Command.Dispose()
                    ls_SQL = Nothing
                    ls_DateString = Nothing
                End Try
            End If
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub

    '****************************************************************
    '  Sub Name   : fp_NavigateToHome
    '  Arguments  : none
    '  Call From  : cmdClose_Click, lnkClose_Click
    '  Purpose    : Navigates back to Home page
    '****************************************************************
    Private Sub fp_NavigateToHome()
        ' Settings are saved before On Error Resume Next takes effect. fp_SaveDisplaySettings
        ' handles its own errors.
        fp_SaveDisplaySettings()
        ' From here on, a failing step moves on to the next, so the logout script is still
        ' registered even if clearing session fails.
        On Error Resume Next

        dt = Nothing

        ' Kill all the session variables.
        fp_KillSessionVariables()
        MaintainScrollPositionOnPostBack = False
        ' No server-side redirect happens. LogoutNavigator runs in the browser once the response
        ' arrives.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                                 "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    '****************************************************************
    '  Function   : fp_KillSessionVariables
    '  Arguments  : none
    '  Call From  : fp_NavigateToHome
    '  Purpose    : Kills all session variables
    '****************************************************************
    Private Sub fp_KillSessionVariables()
        ' This sub clears all the session variables for Vendor Screen.
        Session.Remove("txtEmpID")
        ' Removing a key that is not in session has no effect, so this list can name keys that
        ' were never set.
        Session.Remove("IsVendor")
        Session.Remove("txtEmpSS")
        Session.Remove("ddEmpName")
        Session.Remove("txtEmpFName")
        Session.Remove("txtEmpMI")
        Session.Remove("txtEmpLName")
        Session.Remove("ddEmpDep")
        Session.Remove("ddEmpTitle")
        Session.Remove("txtEmpStreet")
        Session.Remove("txtEmpstreet2")
        Session.Remove("txtEmpCity")
        Session.Remove("txtEmpState")
        Session.Remove("txtEmpZip")
        Session.Remove("txtEmpCountry")
        Session.Remove("txtEmpPhone")
        Session.Remove("txtMobNo")
        Session.Remove("txtEmpExt")
        Session.Remove("txtEmpFax")
        Session.Remove("txtEmpEmail")
        Session.Remove("txtEmpOther1")
        Session.Remove("txtEmpOther2")
        Session.Remove("ddEmpManager")
        Session.Remove("ddEmpStatus")
        Session.Remove("ddEmpSecurity")
        Session.Remove("chkEmpBQUser")
        Session.Remove("txtEmpMemo")
        Session.Remove("ddEmpRole")
        Session.Remove("ddSubmitTo")
        Session.Remove("txtEmpBR")
        Session.Remove("txtEmpBROT")
        Session.Remove("txtEmpCR")
        Session.Remove("txtEmpCROT")
        Session.Remove("txtOverHeadMult")
        Session.Remove("ddEmpPayPeriod")
        Session.Remove("txtEmpPayAmt")
        Session.Remove("chkEmpAutoDep")
        Session.Remove("txtEmpAccNo")
        Session.Remove("txtEmpBankRoute")

        Session.Remove("ddHireMonth")
        Session.Remove("ddHireDay")
        Session.Remove("ddHireYear")
        Session.Remove("ddRaiseMonth")
        Session.Remove("ddRaiseDay")
        Session.Remove("ddRaiseYear")
        Session.Remove("ddReleaseMonth")
        Session.Remove("ddReleaseDay")
        Session.Remove("ddReleaseYear")

        Session.Remove("txtEmpPensPerc")
        Session.Remove("txtEmpPensAmt")
        Session.Remove("txtEmpMedPens")
        Session.Remove("txtEmpMedAmt")
        Session.Remove("txtEmpDentalPens")
        Session.Remove("txtEmpDentalAmt")
        Session.Remove("txtEmpVisionPerc")
        Session.Remove("txtEmpVisionAmt")
        Session.Remove("txtEmpDeferPerc")
        Session.Remove("txtEmpDeferAmt")
        Session.Remove("txtEmpCafPerc")
        Session.Remove("txtEmpCafAmt")
        Session.Remove("txtEmpDedAmt1Perc")
        Session.Remove("txtEmpDedAmt1Amt")
        Session.Remove("txtEmpDedAmt2Perc")
        Session.Remove("txtEmpDedAmt2Amt")

        Session.Remove("txtEmpFedStatus")
        Session.Remove("txtEmpFedAllow")
        Session.Remove("txtEmpFedExtra")
        Session.Remove("chkEmpDeffered")
        Session.Remove("chkEmpFuta")
        Session.Remove("chkEmpIncTax")
        Session.Remove("chkEmpMEdicare")
        Session.Remove("chkEmpSocSec")
        Session.Remove("chkEmpPension")
        Session.Remove("txtEmpStateStatus")
        Session.Remove("txtEmpStateAllow")
        Session.Remove("txtEmpStateExtra")

        Session.Remove("txtEmpStateDI")
        Session.Remove("txtStateUnemp")
        Session.Remove("txtEmpStateW2")
        Session.Remove("txtStateWith")
        Session.Remove("txtEmpLocalStatus")
        Session.Remove("txtEmpLocalAllow")
        Session.Remove("txtEmpLocalW2")
        Session.Remove("txtEmpStateDis")
        Session.Remove("txtEmpStateUnemp")
        Session.Remove("txtEmpStateWith")
        Session.Remove("txtEmpStateMisc")

        Session.Remove("txtEmpDetFName")
        Session.Remove("txtempRelation")
        Session.Remove("txtEmpPh")
        Session.Remove("txtEmpVacc")
        Session.Remove("txtEmpHol")
        Session.Remove("txtEmpSick")
        Session.Remove("txtEmpOthHour1")
        Session.Remove("txtEmpOthHour2")
        Session.Remove("txtEmpPerDay")
        Session.Remove("txtEmpPerWeek")
        Session.Remove("chkEmpAutoOvertime")

        Session.Remove("chkEmpDate")
        Session.Remove("ddRemindMonth")
        Session.Remove("ddRemindDay")
        Session.Remove("ddRemindYear")
        Session.Remove("ddNxtRemindMonth")
        Session.Remove("ddNxtRemindDay")
        Session.Remove("ddNxtRemindYearh")
        Session.Remove("chkEmpRemind")
        Session.Remove("txtEmpRemindMess")
        Session.Remove("txtEmpOther3")
        Session.Remove("txtEmpOther4")
        Session.Remove("txtEmpOther5")

        ' The vendor labels stored under gs_Vendor_CusLabels_* are not removed here.
        ' fp_GetVendorCustomLabel resets them on each first load.
        Session.Remove("EmpMode")
        Session.Remove("txtCTHrs")
        Session.Remove("ddCTFreq")
        'Custom fields
        Session.Remove("gs_Employee_CusLabels_1")
        Session.Remove("gs_Employee_CusLabels_2")
        Session.Remove("gs_Employee_CusLabels_3")
        Session.Remove("gs_Employee_CusLabels_4")
        Session.Remove("gs_Employee_CusLabels_5")
        Session.Remove("gs_Employee_CusLabels_6")
        Session.Remove("gs_Employee_CusLabels_7")
        Session.Remove("gs_Employee_CusLabels_8")
        Session.Remove("gs_Employee_CusLabels_9")
        Session.Remove("gs_Employee_CusLabels_10")
        Session.Remove("gs_Employee_CusLabels_11")
        Session.Remove("gs_Employee_CusLabels_12")

        'Remove other sessions variables used in the module
        Session.Remove("AllowReadUpdateDeleteAll_Emp")
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from page 0 and resets the edit state, leaving New mode with an empty
    ''' vendor ID. fp_ClickNew and chk_Status_CheckedChanged call it before their own steps.
    ''' </summary>
    Public Sub fp_CancelCP()
        cmdNew.Enabled = CBool(Session("AllowAddNew_Vendor"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Vendor"))

        fp_PopulateVendorGrid()
        fp_ProcessSessionVariables(True, False)
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""
    End Sub


    '***************************************************************
    '  Sub Name   : cmdNew_Click
    '  Arguments  : sender as System.Object, e as System.EventArgs
    '  Call From  : 
    '  Purpose    : Click New button event
    '****************************************************************
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ' Display settings are saved before the redirect below ends this request.
        fp_SaveDisplaySettings()
        fp_ClickNew()

        cmdNew.Enabled = False
        lnkNew.Enabled = False


        ' Opens the edit page with session in New mode and an empty txtEmpID.
        Response.Redirect("VendorEdit.aspx")
    End Sub

    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' The click handler does not use its arguments, so passing Nothing for both is enough.
        cmdNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Leaves session in New mode with an empty vendor ID, as set both by fp_CancelCP and again
    ''' here.
    ''' </summary>
    Private Sub fp_ClickNew()
        fp_CancelCP()

        fp_ProcessSessionVariables(True)
        Session("EmpMode") = "New"
        Session("txtEmpID") = ""
    End Sub


    ''' <summary>
    ''' Deletes the vendor named in txtEmpID only when no VendorBill, PurchaseOrder, Client or
    ''' Project row refers to it. Each check that finds a reference registers an alert and stops.
    ''' After the Employee row is deleted, web-user, security and group rows for the same ID are
    ''' removed, and a history record and an event-log entry are written.
    ''' </summary>
    Private Sub fp_DeleteVendor()
        Dim li_resp As Short = 0
        Dim ls_statement As String = ""
        Dim lc_sqlCommand As OleDb.OleDbCommand = Nothing
        Dim ls_sql As String = String.Empty
        ls_sql = "SELECT VendorID FROM VendorBill WHERE VendorID = '" & Session("txtEmpID").ToString().Trim().Replace("'", "''") & "';"
        ' Any non-empty result from gf_ExecuteQueryScalar counts as a reference to the vendor.
        If gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal")) <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                  "<script language=Javascript> alert('The Vendor is currently associated with Vendor Bills.It is recommended that you make this vendor as Inactive instead of deleting the record.'); </script>")
            Exit Sub
        End If
        ls_sql = "SELECT VendorID FROM PurchaseOrder WHERE VendorID = '" & Session("txtEmpID").ToString().Trim().Replace("'", "''") & "';"
        If gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal")) <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                  "<script language=Javascript> alert('The Vendor is currently associated with purchase Order.It is recommended that you make this vendor as Inactive instead of deleting the record.'); </script>")
            Exit Sub
        End If
        Try

            ' lf_IsEmpManager registers its own alert when it returns False.
            If lf_IsEmpManager(Session("txtEmpID")) = False Then Exit Sub

            li_resp = gf_DeleteRecord(Session("txtEmpID").ToString(), "EmployeeID", "Employee", Session("gs_DataProvider"), Session("cnGlobal"))

            ' The grid is refreshed right after the Employee delete, using the stored statement
            ' for the current page, before the related rows are removed.
            If li_resp = 0 Then
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), gridEmp.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
                fp_RefreshGrid(dt, False, gridEmp.CurrentPageIndex, True)
                gridEmp.SelectedIndex = -1
            End If

            ' Web-user rows are deleted only for the product code held in session.
            ls_statement = "DELETE FROM WebUsers WHERE EmployeeID = ? AND ProductID=?"
            lc_sqlCommand = New OleDb.OleDbCommand(ls_statement, Session("cnGlobal"))
            lc_sqlCommand.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID").ToString().Trim())
            lc_sqlCommand.Parameters.AddWithValue("@ProductID", Session("ProdCode").Trim)

            lc_sqlCommand.ExecuteNonQuery()

            ' li_resp is overwritten by each call, so the history record below depends only on the
            ' EmployeeGroupDetail delete returning 0.
            li_resp = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "SecurityTable", Session("gs_DataProvider"), Session("cnGlobal"))
            li_resp = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "EmployeeGroupDetail", Session("gs_DataProvider"), Session("cnGlobal"))

            If li_resp = 0 Then
                gp_ChangeIDHistoryAddRecord(1, "Employee", Session("txtEmpID"), Session("txtEmpID"), Session("gs_UserID").ToString())
            End If

            ' A logging failure is swallowed so it cannot interrupt a delete that has already
            ' happened.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Delete", Session("txtEmpID").ToString().Trim() & " ")
            Catch ex As Exception

            End Try

        Catch ex As Exception

        Finally
            li_resp = Nothing
            ' Runs on every path through the Try, including the early exit when lf_IsEmpManager
            ' returns False. It does not run after the VendorBill or PurchaseOrder checks, which
            ' exit before the Try.
            Session("txtEmpID") = ""
        End Try
    End Sub


    ''' <summary>
    ''' Returns False, with an alert, when the ID appears in Client or Project, and True otherwise.
    ''' Both checks use the same message, and quotes in the ID are doubled for the SQL literal.
    ''' </summary>
    Private Function lf_IsEmpManager(ByVal strID As String) As Boolean
        'Check if client table where the employee is used as a Project Manager
        Dim ls_sql As String
        ls_sql = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal")) <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
           "<script language=Javascript> alert('The Vendor is assigned as a Project Manager.Before deleting the vendor,you should first assign a new project manager.'); </script>")
            Return False
        End If

        ls_sql = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal")) <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                   "<script language=Javascript> alert('The Vendor is assigned as a Project Manager.Before deleting the vendor,you should first assign a new project manager.'); </script>")
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' A new page size starts from page 0 because the old page index may not exist at the new size:
    ''' page 4 of 10-row pages over 45 rows would be past the end at 50 rows. The dropdown index is
    ''' saved per user and read back by fp_GetEmployeeSettings.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridEmp.CurrentPageIndex = 0
        gridEmp.PageSize = CInt(ddRows.SelectedValue)
        gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_VENDOR", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))
        fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1
        fp_ProcessSessionVariables(True)
    End Sub

    ''' <summary>
    ''' Filters the list on the last sorted column. The search text becomes a LIKE condition stored
    ''' as fs_EmpWhere, a COUNT over the filtered base select decides the outcome, and the grid goes
    ''' to page 0 with the filtered statement. A zero count clears the filter and shows the full
    ''' list again.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim ls_sql As String
        Dim dbCommand As OleDb.OleDbCommand
        Dim li_Temp As Integer
        Dim li_Temp1 As Short

        ' With no previous sort, searches match on EmployeeID.
        If Session("EmpSortField") = "" Then
            Session("EmpSortField") = "EmployeeID"
        End If
        Session("EmpMode") = ""

        ' A lone "[" or "'" is treated as no search text.
        If txtFind.Text.Trim() = "[" Or txtFind.Text.Trim = "'" Then
            txtFind.Text = ""
        End If

        If txtFind.Text <> "" Then
            ' Matches the text anywhere in the field, with quotes doubled for the SQL literal. For
            ' example, sort field EmpLName and text "smi" give " AND (EmpLName Like '%smi%') ".
            Session("fs_EmpWhere") = " AND (" & Session("EmpSortField") & " Like '%" & txtFind.Text.Trim.Replace("'", "''") & "%') "
        Else
            'reset sort field
            Session("fs_EmpWhere") = ""
        End If

        ' Wraps the base select and filter in a derived table, so the count applies exactly the
        ' conditions used by the page query.
        ls_sql = "SELECT COUNT(*) FROM (" & Session("fs_EmpSelect") & Session("fs_EmpWhere") & ") AS EmpCount"

        dbCommand = New OleDb.OleDbCommand(ls_sql, Session("cnGlobal"))

        Try
            'Gets the Record Count
            If Not IsDBNull(dbCommand.ExecuteScalar()) Then
                li_Temp = dbCommand.ExecuteScalar

                ' With no matches, the filter is dropped and the unfiltered, sorted list is shown
                ' from page 0 with an empty search box.
                If li_Temp = 0 Then
                    dbCommand.Dispose()

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                        "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

                    Session("fs_EmpWhere") = ""
                    Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpOrderBy") & ";"

                    gridEmp.CurrentPageIndex = 0
                    dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
                    fp_RefreshGrid(dt, False, gridEmp.CurrentPageIndex, True)
                    gridEmp.SelectedIndex = -1
                    txtFind.Text = ""
                    Exit Sub
                End If

                gridEmp.VirtualItemCount = li_Temp

                'Replacing the select by Virtual table select
                Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpWhere") & Session("fs_EmpOrderBy") & ";"

                gridEmp.CurrentPageIndex = 0
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)

                li_Temp1 = dt.Rows.Count

                ' An empty first page also raises the no-data alert, although the grid is still
                ' rebound below.
                If li_Temp1 = 0 Then
                    'Alert Message
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                        "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                End If

                fp_RefreshGrid(dt, False, gridEmp.CurrentPageIndex, True)
                gridEmp.SelectedIndex = -1

            Else
                ' A null count result shows the alert without rebinding. The previous rows stay in
                ' the grid with a virtual count of 1.
                li_Temp = 1
                gridEmp.VirtualItemCount = li_Temp
                gridEmp.SelectedIndex = -1
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                    "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

            dbCommand.Dispose()
            dbCommand = Nothing

        Catch ex As Exception

        End Try
    End Sub

    '****************************************************************
    '  Sub Name   : gridEmp_PageIndexChanged
    '  Arguments  : DataGridPageChangedEventArgs
    '  Call From  : 
    '  Purpose    : Navigate next page of grid
    '****************************************************************
    Private Sub gridEmp_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridEmp.PageIndexChanged
        ' The stored statement is reused, so the current search and sort carry over to the new
        ' page. The page number is also kept in session as emp_PageNumber.
        gridEmp.CurrentPageIndex = e.NewPageIndex

        Session("emp_PageNumber") = e.NewPageIndex
        dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)

        fp_BindGrid(gridEmp, dt)
        gridEmp.SelectedIndex = -1
        ' Resets the edit state so nothing stays selected after paging.
        fp_ProcessSessionVariables(True)
    End Sub

    '****************************************************************
    '  Sub Name   : gridEmp_SortCommand
    '  Arguments  : DataGridSortCommandEventArgs
    '  Call From  : 
    '  Purpose    : Sort grid data
    '****************************************************************
    Private Sub gridEmp_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridEmp.SortCommand
        Dim ls_Temp As String

        Dim ls_SortField As String
        ' Clicking the same column as last time flips its direction; any other column starts
        ' ascending. EmpLName clicked twice gives "EmpLName ASC" and then "EmpLName DESC".
        If Session("fs_EmpLastSortField") = e.SortExpression.ToString() Then
            If Session("fs_EmpLastSortOrder") = "ASC" Then
                ls_Temp = e.SortExpression.ToString() & " DESC"
                Session("fs_EmpLastSortOrder") = "DESC"
            Else
                ls_Temp = e.SortExpression.ToString() & " ASC"
                Session("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            ls_Temp = e.SortExpression.ToString() & " ASC"
            Session("fs_EmpLastSortOrder") = "ASC"
        End If
        Session("EmpSortField") = e.SortExpression.ToString()
        ls_SortField = Session("EmpSortField")
        ' The search box placeholder follows the sort column because cmdFind_Click searches in
        ' EmpSortField.
        Select Case ls_SortField
            Case "EmpCompany"
                txtFind.Text = "Search Company Name"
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
        ' The current page index is kept, so sorting reorders rows without returning to page 0.
        Session("fs_EmpOrderBy") = " ORDER BY " & ls_Temp

        Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpWhere") & Session("fs_EmpOrderBy") & ";"
        dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), gridEmp.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)


        fp_BindGrid(gridEmp, dt)
        Session("fs_EmpLastSortField") = e.SortExpression.ToString()
        gridEmp.SelectedIndex = -1

        ' Saved without the ORDER BY keyword, which fp_GetEmployeeSettings adds back on the next
        ' first load.
        gf_WriteSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", ls_Temp, True, Session("gs_UserID").ToUpper)

        fp_ProcessSessionVariables(True)
    End Sub

    '***************************************************************
    '  Sub Name   : cmdPrint_Click
    '  Arguments  : sender as System.Object, e as System.EventArgs
    '  Call From  : 
    '  Purpose    : Print event
    '****************************************************************
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Both print controls open the same report. The button's client handler also sets
        ' hdnVendorFocus first.
        gp_OpenReport("VendorReport", Session, Page, True, False)
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("VendorReport", Session, Page, True, False)
    End Sub

    '***************************************************************
    '  Sub Name   : cmdHelp_Click
    '  Arguments  : sender as System.Object, e as System.EventArgs
    '  Call From  : 
    '  Purpose    : Help menu event
    '****************************************************************
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        ' Only clears the edit mode; the help page itself opens on the client.
        Session("EmpMode") = ""
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("EmpMode") = ""
    End Sub

    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        ' fp_CancelCP already repopulates from page 0. The grid is populated again here with the
        ' new filter state, and the choice is saved as "1" or "0" for fp_GetEmployeeSettings to
        ' read.
        fp_CancelCP()
        gridEmp.CurrentPageIndex = 0
        fp_PopulateVendorGrid(gridEmp.CurrentPageIndex)
        gridEmp.SelectedIndex = -1
        If chk_Status.Checked = True Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_VENDOR", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_VENDOR", "0", True, UCase(Session("gs_UserID")))
        End If
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub

    ''' <summary>
    ''' Counts Employee rows whose ID equals the session's txtEmpID, either upper-cased or as
    ''' entered. Any match registers an alert and returns True. On an exception the function returns
    ''' False, the default for a Boolean result.
    ''' </summary>
    Private Function ff_IsDuplicateEmployeeID(ByVal NewEmpID As String) As Boolean
        Dim ls_sql As String
        Dim dbCommand As OleDb.OleDbCommand

        ls_sql = "SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID=? OR EmployeeID=?"

        dbCommand = New OleDb.OleDbCommand(ls_sql, Session("cnGlobal"))
        dbCommand.Parameters.AddWithValue("@EmpIDUpper", Trim((Session("txtEmpID").ToUpper)))
        dbCommand.Parameters.AddWithValue("@EmpID", Trim((Session("txtEmpID"))))

        Try
            ' Returns the record count. If duplicating, will be > 0.
            If dbCommand.ExecuteScalar > 0 Then
                ' Duplicate Record Found With Same ID, so returning desired value
                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                 "<script language=Javascript> alert('You have entered a duplicate Vendor ID. Vendor ID must be a unique value.'); </script>")

                ff_IsDuplicateEmployeeID = True
            Else
                ' No Record w/Same ID, returning New ID
                ff_IsDuplicateEmployeeID = False
            End If

        Catch ex As Exception

        Finally
            dbCommand.Dispose()
            dbCommand = Nothing
            ls_sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The "Default" template writes built-in defaults for every module through
    ''' fp_AssignSecurityDefaults. Any other template name copies that template's
    ''' EmpSecurityTemplate rows into SecurityTable for the employee in txtEmpID. Module 0 is the
    ''' exception: it keeps the employee's own leading segment, the part before the first pipe, and
    ''' takes the rest from the template. The chosen name is recorded as LastEmpSecurity even if
    ''' copying fails.
    ''' </summary>
    Sub gp_SaveEmployeeSecurity()

        ' If the Select template is default, get the template
        If Session("ddEmpSecurity") = "Default" Then
            fp_AssignSecurityDefaults(Session("txtEmpID").ToString())
        Else
            Dim ln_rowCount As Integer
            Dim existingSettings, ls_ExisiingPIN As String
            Dim ls_temp() As String
            Dim strSettings As String = String.Empty
            Dim ls_debug As String = String.Empty
            Dim lc_command As OleDb.OleDbCommand = Nothing
            Dim ls_sql As String = String.Empty
            Dim ls_encryptPIN As String = String.Empty
            Dim dtEmpSecurity As New DataTable
            Dim dataAdapter As OleDb.OleDbDataAdapter = Nothing
            Try
                ' Get all the modules and settings for the selected Template
                ls_sql = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
                lc_command = New OleDb.OleDbCommand(ls_sql, Session("cnGlobal"))
                lc_command.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID").ToString())

                ls_encryptPIN = lc_command.ExecuteScalar() & ""

                ' With no module-0 row yet, the leading segment is created from the encrypted ID.
                ' Otherwise only the text before the first pipe is kept, with the pipe restored.
                If ls_encryptPIN.Trim() = "" Then
                    ls_encryptPIN = DoEncrypt(Session("txtEmpID").ToString()) & "|"
                Else
                    ls_temp = Split(ls_encryptPIN, "|")
                    ls_encryptPIN = ls_temp(0) & "|"
                End If


                ls_sql = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName=?;"
                dataAdapter = New OleDb.OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                dataAdapter.SelectCommand.Parameters.AddWithValue("@SettingName", Session("ddEmpSecurity") & "")
                ' All template rows are loaded into a DataTable before the loop, so the writes in
                ' ff_setSecuritySettings do not run while a reader is open.
                dataAdapter.Fill(dtEmpSecurity)

                For ln_rowCount = 0 To dtEmpSecurity.Rows.Count - 1

                    ' If Access module is passed, get the value from securitytable, else get default value from template
                    If CShort(dtEmpSecurity.Rows(ln_rowCount).Item(0)) = 0 Then
                        ' Fetch the existing data from the existing PIN
                        ' Get only the settings from the existing PIN and update the new settings from the template
                        existingSettings = dtEmpSecurity.Rows(ln_rowCount).Item(1) & ""
                        ' Drops the template's own leading segment. With stored segment "P" and
                        ' template settings "T|1|0", the saved value is "P|" followed by "1|0",
                        ' giving "P|1|0". A template string with no pipe makes IndexOf return -1,
                        ' so the whole string is kept.
                        ls_ExisiingPIN = existingSettings.Substring(existingSettings.IndexOf("|") + 1)
                        strSettings = ls_encryptPIN & ls_ExisiingPIN & ""
                    Else
                        strSettings = dtEmpSecurity.Rows(ln_rowCount).Item(1) & ""
                    End If
                    ' Each row is upserted by ff_setSecuritySettings, and any error text collects
                    ' in ls_debug.
                    ff_setSecuritySettings(dtEmpSecurity.Rows(ln_rowCount).Item(0), Session("txtEmpID").ToString(), strSettings, ls_debug)
                Next

            Catch ex As Exception
            Finally
                If dataAdapter IsNot Nothing Then dataAdapter.Dispose()
                dataAdapter = Nothing
                dtEmpSecurity.Dispose()
                dtEmpSecurity = Nothing
                lc_command.Dispose()
                lc_command = Nothing
                Session("LastEmpSecurity") = Session("ddEmpSecurity")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writes 74 modules, IDs 0 to 73, each with the default settings gf_getDefaultSecuritySettings
    ''' builds from the encrypted employee ID. Individual failures go into strErrMsg and do not stop
    ''' the loop.
    ''' </summary>
    Public Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        Dim li_count As Integer
        Dim ls_DefaultSecuritySetting, strErrMsg As String

        ls_DefaultSecuritySetting = ""
        strErrMsg = ""
        For li_count = 0 To 73
            ls_DefaultSecuritySetting = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", li_count)
            ff_setSecuritySettings(li_count, ls_EmpID, ls_DefaultSecuritySetting, strErrMsg)
        Next
    End Sub

    ''' <summary>
    ''' Upserts one module's settings: it looks for a SecurityTable row by module and employee,
    ''' updates it if found, and otherwise inserts one. Returns 0 on success and 1 on failure, with
    ''' the exception message and stack trace placed in strErrMsg.
    ''' </summary>
    Public Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, _
            ByRef strErrMsg As String) As Integer

        Dim li_Result As Integer
        Dim dbConnect As OleDb.OleDbCommand = Nothing
        Dim DR_Result As OleDb.OleDbDataReader = Nothing
        Dim ls_sql, input, update As String

        input = ""
        update = ""

        ' Add a Pipe sign at the end of the string for readability
        If Not strSettings.EndsWith("|") Then
            strSettings = strSettings & "|"
        End If

        ls_sql = "Select * from SecurityTable where ModuleID="
        ls_sql = ls_sql & moduleID

        ' The employee ID and settings are embedded as SQL literals with single quotes doubled.
        ' moduleID is an Integer, so it is concatenated as a number.
        ls_sql = ls_sql & " and EmployeeId='" & Replace(EmpId, "'", "''") & "'"


        input = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values("
        input = input & moduleID & ",'"
        input = input & Replace(EmpId, "'", "''") & "','"
        input = input & Replace(strSettings, "'", "''") & "')"

        update = "Update SecurityTable set Settings='"
        update = update & Replace(strSettings, "'", "''") & "' where EmployeeId='"
        update = update & Replace(EmpId, "'", "''") & "' and ModuleID="
        update = update & moduleID & ""

        Try
            dbConnect = New OleDb.OleDbCommand(ls_sql, Session("cnGlobal"))
            DR_Result = dbConnect.ExecuteReader()

            If DR_Result.Read() Then
                ' This security settings are already defined, so update old record
                DR_Result.Close()
                dbConnect.CommandText = update
                Try
                    dbConnect.ExecuteNonQuery()
                    li_Result = 0
                Catch ex1 As Exception
                    li_Result = 1
                    strErrMsg = ex1.Message & vbCrLf & "(" & ex1.StackTrace & ")" & vbCrLf
                End Try
            Else
                ' these settings are not yet defined, so create a new record
                DR_Result.Close()
                dbConnect.CommandText = input
                Try
                    dbConnect.ExecuteNonQuery()
                    li_Result = 0
                Catch ex2 As Exception
                    li_Result = 1
                    strErrMsg = ex2.Message & vbCrLf & "(" & ex2.StackTrace & ")" & vbCrLf
                End Try
            End If
            dbConnect.Dispose()
            dbConnect = Nothing
        Catch ex As Exception
            strErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
            li_Result = 1
        Finally
            ' Runs on every path, so the reader and command are released even when the lookup
            ' itself throws.
            If DR_Result IsNot Nothing Then DR_Result.Close()
            If dbConnect IsNot Nothing Then dbConnect.Dispose()
        End Try
        Return li_Result
    End Function

    ''' <summary>
    ''' Returns True when no Project row references the session's txtEmpID, and False with an alert
    ''' when one does.
    ''' </summary>
    Private Function ff_IsEmpAssociatedWithProj() As Boolean
        Dim ls_sql As String
        Dim dbCommand As OleDb.OleDbCommand

        ls_sql = "SELECT EmployeeID FROM Project WHERE  EmployeeID = ?;"
        dbCommand = New OleDb.OleDbCommand(ls_sql, Session("cnGlobal"))
        dbCommand.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID") & "")

        ' ExecuteScalar returns Nothing when the query yields no rows.
        If dbCommand.ExecuteScalar = Nothing Then
            ff_IsEmpAssociatedWithProj = True
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
            "<script language=Javascript> alert('Employee ID Associated with Project. Cant be set to Inactive.'); </script>")
            ff_IsEmpAssociatedWithProj = False
        End If
    End Function

    ''' <summary>
    ''' Builds a list of employees whose status is Active or null, each row as one string of ID,
    ''' last name, first name, middle initial and title joined by " |. ". The resulting table is
    ''' stored in session as VenManagerData. Errors are swallowed, leaving the previous session
    ''' value in place.
    ''' </summary>
    Private Sub fp_FillList()
        Dim ls_sql As String
        Dim dt_Managers As DataTable
        Dim ls_Filter As String
        Try
            ' SQL Server concatenates with + and needs coalesce so one null name does not blank
            ' the whole string. The other branch uses the & operator of Access-style SQL, which
            ' already treats nulls as empty.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_sql = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ls_sql = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            ls_sql = ls_sql & " FROM Employee WHERE ( (Status IS NULL OR Status='Active')) "
            ls_Filter = gf_GetSettings(Session("cnGlobal"), _
                                              "EMP_FILTERS", _
                                              "", True, UCase(Session("gs_UserID")))
            If ls_Filter.EndsWith(",") Then
                ls_Filter = ls_Filter.Substring(0, ls_Filter.Length - 1)
            End If
            ls_sql = ls_sql & " ORDER BY EmployeeID;"

            dt_Managers = gf_GetDataTable(Session("cnGlobal"), ls_sql, 1, 10, Session("MaximumRecords"), True)

            Session("VenManagerData") = dt_Managers
        Catch ex As Exception
        Finally

        End Try


    End Sub

    ''' <summary>
    ''' Validates the custom text boxes against the parallel type array. NUMERIC needs IsNumeric,
    ''' DATE needs IsDate, and CURRENCY is parsed and reformatted in place. The first failure raises
    ''' an alert, clears that box and returns False. Empty boxes and other types pass, and othertype
    ''' needs at least as many entries as txtOther.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim li_temp As Short
        Try
            For li_temp = 0 To txtOther.Length - 1
                If txtOther(li_temp).Text <> "" Then
                    Select Case othertype(li_temp).ToUpper
                        Case "NUMERIC"
                            If IsNumeric(txtOther(li_temp).Text.Trim()) = False Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                                "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(li_temp).Text = ""
                                fp_ValidateProjectOther = False
                                Exit Function
                            End If
                        Case "DATE"
                            If IsDate(txtOther(li_temp).Text.Trim()) = False Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                                "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(li_temp).Text = ""
                                fp_ValidateProjectOther = False
                                Exit Function
                            End If
                        Case "CURRENCY"
                            Try
                                ' Parses with currency number styles, so "$1,234.5" becomes
                                ' 1234.5, then reformats with the Currency named format. Text that
                                ' cannot be parsed throws and is handled by the Catch below.
                                txtOther(li_temp).Text = Convert.ToString(Double.Parse(txtOther(li_temp).Text.Trim(), Globalization.NumberStyles.Currency))
                                txtOther(li_temp).Text = Format(txtOther(li_temp).Text.Trim(), "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", _
                                "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(li_temp).Text = ""
                                fp_ValidateProjectOther = False
                                Exit Function
                            End Try
                    End Select
                End If
            Next
            fp_ValidateProjectOther = True

        Catch ex As Exception
            ' Unexpected errors are rethrown to the caller.
            Throw ex
        End Try
    End Function


    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        cmdNew.Enabled = True
    End Sub

    ''' <summary>
    ''' Sets header tooltips for the first columns. The ID tooltip is prefixed with the vendor
    ''' custom label from session, which is empty when none is set.
    ''' </summary>
    Private Sub gridEmp_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmp.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(1).ToolTip = Session("VNDRCustonLabel") & " " & "ID"
            e.Item.Cells(2).ToolTip = "Company Name"
            e.Item.Cells(3).ToolTip = "Last Name"
            e.Item.Cells(4).ToolTip = "First Name"
        End If
    End Sub

End Class
