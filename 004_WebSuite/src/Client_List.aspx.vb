' Lists clients in a custom-paged DataGrid, with sorting, a one-column text search, an active-only
' filter, expandable per-client project sub-grids, and delete, batch-change, print and new-client
' actions. Session state carries the query between postbacks: fp_PopulateClientGrid saves the base
' SELECT in "fs_ClieSelect", FindID saves the search filter in "fs_ClieWhere", sorting saves
' "fs_ClieOrderBy", and their concatenation in "fs_CliesSQL" is reused by paging, sorting, find
' and delete. Each rebind goes through gf_GetDataTable for one page of rows and then BindGrid. Row
' count, page size, sort field and active filter come from per-user settings and are written back
' when the user changes them.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Code-behind for the client list page. Its handlers share the page field dt and many Session keys
''' rather than passing data between each other.
''' </summary>
Public Class Client

    Inherits System.Web.UI.Page
    Protected WithEvents Head1 As System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents title1 As System.Web.UI.HtmlControls.HtmlTitle
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents txtFind As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdFind As System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
    Protected WithEvents chk_Status As System.Web.UI.WebControls.CheckBox
    Protected WithEvents gridClient As System.Web.UI.WebControls.DataGrid
    Protected WithEvents hdnScrollPos As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hidSelectedRow As System.Web.UI.WebControls.HiddenField
    Protected WithEvents cmdChange As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkChange As System.Web.UI.WebControls.LinkButton

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Holds the most recently fetched table. Grid loads, paging, sorting, find and child-grid
    ''' fills all overwrite it.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Record limit passed to gf_GetDataTable by fp_PopulateClientGrid and fp_fillChildGrid. It is
    ''' loaded from the MAX_RECORDS setting in fp_GetClientSettings, so it stays 0 until that runs.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    Dim f_strcmbProj As String
    Dim f_strProjCode As String
    Dim f_strProjPhase As String
    Dim f_strProjectManger As String
    Dim f_strCliID As String
    Dim f_strCliCo As String
    Dim f_strCliSt As String
    Dim f_strCliCity As String
    Dim f_strCliState As String
    Dim f_strCliZip As String
    Dim f_strCliMgr As String
    Dim f_strCliCountry As String

    ''' <summary>
    ''' Wires designer-generated initialization before Page_Load runs.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Checks the session and permissions first, then builds the page on the first request only.
    ''' Postbacks rely on view state and on the Session SQL keys.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            ' A session ID that differs from the one stored at login means the session expired;
            ' Response.End stops the rest of the page from running.
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Users without client-module permission get only the permission message.
        If Session("MainSecurity_CLIENT") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Page.Title = Session("Client_CustomLabel")

        ' Runs on every request, including postbacks, before the first-load block.
        gp_AddGlobalClientVar(Page)

        ' The order below matters: fp_ControlAttributes sets the search box text, the
        ' company-label check can replace it, and fp_GetLastUserInfo finally restores the user's
        ' saved search text. fp_GetClientSettings must run before the grid is filled because it
        ' sets the sort, record limit, active filter and page size that fp_PopulateClientGrid
        ' reads.
        If Not IsPostBack Then

            'Fill the number of rows in gridview dropdown
            gp_FillNumofGridRowsDropdown(ddRows)

            'Implement Security Permissions
            gf_GetClientSecurity(Session("gs_UserID").ToString(), Me.Page)
            ' Computes "AllowAddNew_ProjthroClient" from the project security string for this
            ' user.
            fp_GetProjectSecurity(Session("gs_UserID").ToString(), Session)
            fp_ImplementClientSecurity()

            'Control attributes
            fp_ControlAttributes()

            ' Starts the sort toggle at ascending, so a second click on the last sorted field
            ' switches it to descending.
            Session("fs_ClieLastSortOrder") = "ASC"

            ' Loads the custom captions into Session before the header text below reads the client
            ' label.
            fp_GetClientCustomLabel()

            ' Appending "" turns a Nothing session value into an empty string, so a missing label
            ' leaves the default headers unchanged.
            If Session("Client_CustomLabel") & "" <> "" Then
                gridClient.Columns(2).HeaderText = Session("Client_CustomLabel") & " ID:"
                lnkChange.Text = Session("Client_CustomLabel") & " Change"
            End If

            If Session("CompanyCustomLabel") & "" <> "" Then
                gridClient.Columns(3).HeaderText = Session("CompanyCustomLabel")
                txtFind.Text = "Search Item.."
            End If

            ' Sort field, record limit, active filter and page size are restored here from the
            ' user's saved settings.
            fp_GetClientSettings()
            fp_GetLastUserInfo()

            ' When the request carries CurrentPageNo, the page of rows is rebuilt from the SQL
            ' already saved in "fs_CliesSQL", and fp_RefreshGrid also selects the row named by the
            ' rowIndex parameter. Without CurrentPageNo, the query is built from scratch.
            If Not Request.Params("CurrentPageNo") = "" Then
                ' This path uses Session("MaximumRecords") as the limit, not fs_MaxRecords.
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), Request.Params("CurrentPageNo"), ddRows.SelectedValue, Session("MaximumRecords"))
                fp_RefreshGrid(dt, False, gridClient.CurrentPageIndex, False)
            Else
                'populate the grid
                fp_PopulateClientGrid(gridClient.CurrentPageIndex, True)
            End If

            ' Clears any client chosen earlier, so no selection carries over into the freshly
            ' loaded list.
            Session("cClientID") = ""

            'Message displayed after the page is loaded
            'Only if the DisplayMessage Defined in Globals.aspx.vb is true
            'This user define function is used to display message after page has been loaded
            gp_MessageAlert(5, Page)
        End If
    End Sub
    ''' <summary>
    ''' Turns a database null into an empty string and passes any other value through unchanged. Any
    ''' exception also yields an empty string.
    ''' </summary>
    Function ff_IsNull(ByVal objParam As Object) As Object
        Try
            If IsDBNull(objParam) Then
                Return String.Empty
            Else
                Return objParam
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Reads the four per-user grid settings, each with a fallback default. The sort setting is
    ''' stored as text such as "Client.ClientCompany DESC" by gridClient_SortCommand; this method
    ''' prefixes it with "ORDER BY ", and the default sorts by Client.ClientID.
    ''' </summary>
    Private Sub fp_GetClientSettings()
        'User-defined Procedure; displays the grid sort settings
        Session("fs_ClieOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "CLIENT_GRID_SORTFLD", "Client.ClientID", True, Session("gs_UserID").ToUpper)
        ' MAX_RECORDS is read without the per-user key, with the session value as its default.
        fs_MaxRecords = CInt(gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False))
        ' gridClient.ChkStatus stores "1" or "0" (see chk_Status_CheckedChanged); CBool turns
        ' these back into the checked state, and the default "0" means unchecked.
        chk_Status.Checked = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_CLIENT", "0", True, Session("gs_UserID").ToUpper))
        ' The dropdown's index, not its value, is stored; ddRows_SelectedIndexChanged writes the
        ' same index back.
        ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_CLIENT", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub
    ''' <summary>
    ''' Saves the trimmed search text under the user's upper-cased ID. fp_GetLastUserInfo reads the
    ''' same key on the next first load. Failures are ignored, so leaving the page never fails on
    ''' this write.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim strUniqueKey As String
            Dim strValue As String

            strUniqueKey = Session("gs_UserID").ToUpper
            strValue = ""
            strValue += Me.txtFind.Text.Trim
            gf_WriteSettings(Session("cnGlobal"), "Client_DisplaySettings", strValue, True, strUniqueKey)
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Restores the last search text saved by fp_SaveDisplaySettings. On Error Resume Next lets a
    ''' failed settings read leave the text box as it was.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim arrSearchItem() As String
        Dim strSearchItem As String
        Dim strUID As String

        strUID = UCase(Session("gs_UserID"))
        ' "Search Item..." is used when the user has no saved value.
        strSearchItem = gf_GetSettings(Session("cnGlobal"), "Client_DisplaySettings", "Search Item...", True, strUID)

        ' Only the part before the first " .| " separator is used. A value without the separator
        ' comes back whole as element 0.
        arrSearchItem = Split(strSearchItem, " .| ")

        ' Guards against an empty array, so element 0 is read only when it exists.
        If UBound(arrSearchItem) >= 0 Then
            Me.txtFind.Text = arrSearchItem(0)

        End If

    End Sub

    Private Sub fp_DisplayCustomLabelsClientGeneral()

    End Sub
    ''' <summary>
    ''' Enables the New buttons from the session permission flag. The empty Catch covers a missing
    ''' or non-Boolean flag, which leaves the buttons as they were.
    ''' </summary>
    Private Sub fp_ImplementClientSecurity()
        Try
            cmdNew.Enabled = Session("AllowAddNew_Client")
            lnkNew.Enabled = Session("AllowAddNew_Client")
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Sets "AllowAddNew_ProjthroClient" from a pipe-separated string of one-character flags. It
    ''' starts with every flag set to 1 and the permission allowed. Only when security is on and the
    ''' user is not SUPERVISOR does it read security group 16. Flag 3 (the fourth value) being 0
    ''' denies adding projects from the client screen.
    ''' </summary>
    Friend Shared Sub fp_GetProjectSecurity(ByVal UID As String, ByVal Session As System.Web.SessionState.HttpSessionState)
        'Declaration --S
        Dim intLen As Short
        Dim pstrSec As String
        Dim intASCI() As Byte = New Byte(16) {}
        Dim pintLen As Short

        'Declaration --F

        Try

            ' Default is to allow; only an explicit 0 at position 3 below turns it off.
            Session("AllowAddNew_ProjthroClient") = True

            ' The 17-slot array gets 1 in every slot; the string "1" converts to the byte value 1.
            For intLen = 0 To intASCI.Length - 1
                intASCI(intLen) = "1"
            Next

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                ' The Replace calls that follow fill empty fields with 1. String.Replace does not
                ' rescan what it just inserted, so "|||" becomes "|1||" after one pass and "|1|1|"
                ' after two, which is why the call is repeated.
                pstrSec = gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True)

                'Qualification to convert into '1' to '0' --S
                pstrSec = pstrSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                'Qualification to convert into '1' to '0' --F

                If Left(pstrSec, 1) = "|" Then
                    ' Strips the first and last characters, taking the string as wrapped in pipes
                    ' on both ends; for example "|1|0|1|0|" becomes "1|0|1|0".
                    pstrSec = Mid(pstrSec, 2, pstrSec.Length - 2)
                End If

                ' Reads every second character, assuming single-character values between pipes.
                ' For "1|0|1|0" (length 7), positions 0, 2, 4 and 6 give 1, 0, 1 and 0 into slots
                ' 0 to 3, so slot 3 is 0 and the permission is denied.
                For intLen = 0 To Len(Trim(pstrSec)) - 1 Step 2
                    Try
                        ' Slot indexes past 16 throw here and in the next assignment. Both are
                        ' swallowed while pintLen keeps counting, so extra values are ignored.
                        intASCI(pintLen) = "1"  'if already the value has 1 from the guisecurity, then to handle error -S
                    Catch
                    End Try
                    Try
                        ' A non-digit character fails the Byte conversion, and that slot keeps its
                        ' 1.
                        intASCI(pintLen) = CType(pstrSec.Substring(intLen, 1), Byte)
                    Catch
                    End Try
                    pintLen = pintLen + 1
                Next
                ' This comparison can only be reached after the loop has run.
                If intASCI(3) = 0 Then
                    Session("AllowAddNew_ProjthroClient") = False
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Puts ten client captions and five field types into Session, first as defaults and then
    ''' overridden by rows of the CustomLabel table for the Client table. Other pages presumably
    ''' read these keys; here only the query runs, and any database error leaves the defaults in
    ''' place.
    ''' </summary>
    Private Sub fp_GetClientCustomLabel()
        Dim cmd As OleDbCommand
        Dim rdrDataReader As OleDb.OleDbDataReader = Nothing
        cmd = Nothing
        Dim strSql As String = String.Empty
        ' Defaults used when CustomLabel has no row, or a null caption, for a field.
        Session("Client_CustomLabel_1") = "Custom1"
        Session("Client_CustomLabel_2") = "Custom2"
        Session("Client_CustomLabel_3") = "Custom3"
        Session("Client_CustomLabel_4") = "Custom4"
        Session("Client_CustomLabel_5") = "Custom5"
        Session("Client_CustomLabel_6") = "State"
        Session("Client_CustomLabel_7") = "Zip"
        ' The tax labels default to captions already held in Session; ToString throws if those
        ' keys are missing, which happens before the Try.
        Session("Client_CustomLabel_8") = Session("CMainServiceTax").ToString
        Session("Client_CustomLabel_9") = Session("CMainExpenseTax").ToString
        Session("Client_CustomLabel_10") = "Fed ID"

        'Other code-S
        Session("Other1Type") = ""
        Session("Other2Type") = ""
        Session("Other3Type") = ""
        Session("Other4Type") = ""
        Session("Other5Type") = ""
        'Other code-F

        '---To overwrite customize label from the table CustomLabel

        strSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Client'"
        ' Runs on the shared connection kept in Session, which must already be open.
        cmd = New OleDbCommand(strSql, Session("cnGlobal"))

        Try
            rdrDataReader = cmd.ExecuteReader
            ' Each matching row may override one caption. If the same field name appears more than
            ' once, the last row read wins.
            While rdrDataReader.Read = True   'More than 1 row
                ' Field names are compared in upper case, so the stored case does not matter.
                Select Case CStr(rdrDataReader("cFieldName")).ToUpper
                    Case "OTHER1"
                        ' A null caption keeps the default. The field type for OTHER1 to OTHER5 is
                        ' stored even then, with & "" turning a null type into an empty string.
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_1") = rdrDataReader("cFieldCaption")
                        End If
                        'Other code-S
                        Session("Other1Type") = rdrDataReader("cFieldType") & ""
                        'Other code-F
                    Case "OTHER2"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_2") = rdrDataReader("cFieldCaption")
                        End If
                        'Other code-S
                        Session("Other2Type") = rdrDataReader("cFieldType") & ""
                        'Other code-F
                    Case "OTHER3"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_3") = rdrDataReader("cFieldCaption")
                        End If
                        'Other code-S
                        Session("Other3Type") = rdrDataReader("cFieldType") & ""
                        'Other code-F
                    Case "OTHER4"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_4") = rdrDataReader("cFieldCaption")
                        End If
                        'Other code-S
                        Session("Other4Type") = rdrDataReader("cFieldType") & ""
                        'Other code-F
                    Case "OTHER5"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_5") = rdrDataReader("cFieldCaption")
                        End If
                        'Other code-S
                        Session("Other5Type") = rdrDataReader("cFieldType") & ""
                        'Other code-F
                    Case "STATE LABEL"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_6") = rdrDataReader("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_7") = rdrDataReader("cFieldCaption")
                        End If
                    Case "MAIN SERVICE TAX (MST)"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_8") = rdrDataReader("cFieldCaption")
                        End If
                    Case "MAIN EXPENSE TAX (MET)"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_9") = rdrDataReader("cFieldCaption")
                        End If
                    Case "FEDID LABEL"
                        If Not IsDBNull(rdrDataReader("cFieldCaption")) Then
                            Session("Client_CustomLabel_10") = rdrDataReader("cFieldCaption")
                        End If
                End Select
            End While
        Catch ex As Exception
        Finally
            ' The reader is closed before the command is disposed, and Close runs only if
            ' ExecuteReader succeeded.
            If rdrDataReader IsNot Nothing Then rdrDataReader.Close()
            rdrDataReader = Nothing
            cmd.Dispose()
            cmd = Nothing
            strSql = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Adds the client-side handlers. The help controls open the client_list help topic. The search
    ''' box gets colour, clean-up and alphanumeric-key handlers. The batch-change buttons open the
    ''' batch screen with the selected IDs.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        Dim strClientPage As String
        strClientPage = "/client_list.htm"

        'cmdHelp
        cmdHelp.Attributes.Add("onclick", "javascript:" & "DisplayHelp('" & strClientPage & "',false);return false;")
        'lnkHelp
        lnkHelp.Attributes.Add("href", "javascript:" & "DisplayHelp('" & strClientPage & "',false)")

        ' The text set below is a grey placeholder. These scripts handle its colour and restrict
        ' typed keys on the client.
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        ' Placeholder text; Page_Load and fp_GetLastUserInfo may replace it later on first load.
        txtFind.Text = "Search ID"
        txtFind.ForeColor = System.Drawing.Color.LightGray

        ' Sets the hidden hdnClientFocus field before the Print postback.
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientFocus').value=1;")
        'handling of children
        cmdChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Client/ClientBatchChange.aspx?CIDs=' + escape(document.getElementById('hidSelectedRow').value),'ClientBatchChange',940,600,1); return false;")
        ' Passes the IDs gathered in hidSelectedRow by SaveSelectedIds (wired in
        ' gridClient_ItemDataBound). escape makes them safe inside the query string, and "return
        ' false" cancels the postback so only the popup opens.
        lnkChange.Attributes.Add("onclick", "javascript:OpenBatchScreen('../Client/ClientBatchChange.aspx?CIDs=' + escape(document.getElementById('hidSelectedRow').value),'ClientBatchChange',940,600,1); return false;")

    End Sub
    'Sub procedure - START
    'Purpose - Populating Client grid
    Public Sub fp_PopulateClientGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        ' Rebuilds the whole query and rebinds the grid. It counts the matching clients for custom
        ' paging, builds the SELECT with the active filter and employee-security join, appends the
        ' saved or default ORDER BY, and saves the parts in Session for later paging, sorting and
        ' find. Page 0 and any other page number are both applied as the grid's current page.
        Dim strClientTemp As String
        Dim strSQLCount As String
        Dim strOrderBy As String
        Dim ds As New DataSet
        Dim i As Integer
        Try
            If PageNumber = 0 Then
                gridClient.CurrentPageIndex = 0
            Else
                gridClient.CurrentPageIndex = PageNumber
            End If
            ' Page size comes from the rows dropdown, so the dropdown must already be filled.
            gridClient.PageSize = CInt(ddRows.SelectedValue)

            ' The count query has the same FROM, join and active filter as the data query built
            ' below, so the page count matches the rows returned.
            If chk_Status.Checked Then


                strSQLCount = "SELECT COUNT(*) FROM Client "
                ' With security on and the user not SUPERVISOR, the join keeps only clients that
                ' have at least one project listed for this employee in EmployeeControl with
                ' ControlType 1. DISTINCT stops a client with several projects from being counted
                ' more than once. Doubling quotes keeps a user ID containing an apostrophe inside
                ' the SQL string literal.
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strSQLCount &= "INNER JOIN (SELECT DISTINCT CLIENTID "
                    strSQLCount &= "FROM Project "
                    strSQLCount &= "INNER JOIN "
                    strSQLCount &= "(SELECT ControlID "
                    strSQLCount &= "FROM EmployeeControl WHERE ControlType =1 AND "
                    strSQLCount &= "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC2 "
                    strSQLCount &= "ON Project.ProjectID = EC2.ControlID) EC "
                    strSQLCount &= "ON Client.ClientID = EC.ClientID "
                End If

                ' The active filter always follows the optional join, so WHERE is the only filter
                ' clause in this query.
                strSQLCount &= " WHERE Status='Active';"

            Else
                strSQLCount = "SELECT COUNT(*) FROM Client "
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strSQLCount &= "INNER JOIN (SELECT DISTINCT CLIENTID "
                    strSQLCount &= "FROM Project "
                    strSQLCount &= "INNER JOIN "
                    strSQLCount &= "(SELECT ControlID "
                    strSQLCount &= "FROM EmployeeControl WHERE ControlType =1 AND "
                    strSQLCount &= "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC2 "
                    strSQLCount &= "ON Project.ProjectID = EC2.ControlID) EC "
                    strSQLCount &= "ON Client.ClientID = EC.ClientID "
                End If
            End If

            'get the record count
            Dim Cmd As OleDbCommand = New OleDbCommand(strSQLCount, Session("cnGlobal"))
            Dim intRecCount As Integer

            ' ExecuteScalar runs a second time to read the value. A null result is treated as a
            ' count of 1.
            If Not IsDBNull(Cmd.ExecuteScalar) Then
                intRecCount = Cmd.ExecuteScalar
            Else
                intRecCount = 1
            End If
            Cmd.Dispose()

            'set the VirtualItemCount property to the record count. 
            gridClient.VirtualItemCount = intRecCount
            ' Kept in Session so fp_RefreshGrid can restore VirtualItemCount without counting
            ' again.
            Session("ClientVirtualCount") = intRecCount
            If intRecCount > 0 Then
                gridClient.Visible = True
            End If

            If chk_Status.Checked Then

                ' When only active clients are shown, the base SELECT already has a WHERE clause.
                ' FindID relies on that and starts its filter with AND; otherwise it starts with
                ' WHERE.
                strClientTemp = "SELECT Client.ClientID,Client.ClientCompany,Client.ClientFName,Client.ClientLName, Client.Status FROM Client "
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strClientTemp &= "INNER JOIN (SELECT DISTINCT CLIENTID "
                    strClientTemp &= "FROM Project "
                    strClientTemp &= "INNER JOIN "
                    strClientTemp &= "(SELECT ControlID "
                    strClientTemp &= "FROM EmployeeControl WHERE ControlType =1 AND "
                    strClientTemp &= "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC2 "
                    strClientTemp &= "ON Project.ProjectID = EC2.ControlID) EC "
                    strClientTemp &= "ON Client.ClientID = EC.ClientID "
                End If
                strClientTemp &= " WHERE Status='Active' "
            Else
                strClientTemp = "SELECT Client.ClientID,Client.ClientCompany,Client.ClientFName,Client.ClientLName, Client.Status FROM Client "
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strClientTemp &= "INNER JOIN (SELECT DISTINCT CLIENTID "
                    strClientTemp &= "FROM Project "
                    strClientTemp &= "INNER JOIN "
                    strClientTemp &= "(SELECT ControlID "
                    strClientTemp &= "FROM EmployeeControl WHERE ControlType =1 AND "
                    strClientTemp &= "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC2 "
                    strClientTemp &= "ON Project.ProjectID = EC2.ControlID) EC "
                    strClientTemp &= "ON Client.ClientID = EC.ClientID "

                End If

            End If

            ' Base SELECT without search filter or ORDER BY; sorting and FindID add "fs_ClieWhere"
            ' and "fs_ClieOrderBy" to it.
            Session("fs_ClieSelect") = strClientTemp

            ' "fs_ClieOrderBy" is normally set by fp_GetClientSettings on first load, so the
            ' LastUpdated fallback applies only if it is empty.
            If Session("fs_ClieOrderBy") <> "" Then
                strOrderBy = Session("fs_ClieOrderBy")
            Else
                strOrderBy = " ORDER BY LastUpdated DESC"
            End If

            ' This saved statement is what paging, deletion and a return with CurrentPageNo reuse.
            Session("fs_CliesSQL") = strClientTemp & strOrderBy & ";"

            ' The two calls differ only by the trailing True passed to gf_GetDataTable. Page_Load
            ' passes NotAllRows True; the other callers take the default False and so pass True to
            ' gf_GetDataTable.
            If NotAllRows Then
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), PageNumber, CInt(ddRows.SelectedValue), fs_MaxRecords)
            Else
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), PageNumber, CInt(ddRows.SelectedValue), fs_MaxRecords, True)
            End If


            ' fp_BindGrid also records the page's client IDs in Session.
            fp_BindGrid(gridClient, dt)
        Catch ex As Exception
            ' Any failure, from the count query to binding, shows a single alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> alert('The client list could not be loaded.'); </script>")
        Finally
            strClientTemp = Nothing
            strOrderBy = Nothing
            strSQLCount = Nothing
            i = Nothing
            ds.Dispose()
            ds = Nothing
        End Try
    End Sub
    'Sub procedure - END

    Private Sub fp_RefreshGrid(ByVal pDataTable As DataTable, Optional ByVal pGetAll As Boolean = False, Optional ByVal pCurrentPageIndex As Integer = 0, Optional ByVal pSkipRowIndexing As Boolean = True)
        ' Rebinds with a table the caller already fetched, unless pGetAll asks for a full rebuild;
        ' a page index of -1 leaves the grid untouched. It calls BindGrid directly, so unlike
        ' fp_BindGrid it does not update "hashtblCliIDS".
        If pGetAll Then
            fp_PopulateClientGrid(gridClient.CurrentPageIndex)
        Else

            If Not pCurrentPageIndex = -1 Then

                ' The count is not re-run here, so the value saved by the last populate or find
                ' sets the pager.
                gridClient.VirtualItemCount = CInt(Session("ClientVirtualCount"))
                ' Page 0 is replaced by the CurrentPageNo parameter when the request has one, so
                ' returning to the list lands on the page the user left.
                If (pCurrentPageIndex = 0 AndAlso Not (Request.Params("CurrentPageNo") = "")) Then
                    gridClient.CurrentPageIndex = CInt(Request.Params("CurrentPageNo"))
                Else
                    gridClient.CurrentPageIndex = pCurrentPageIndex
                End If

                gridClient.PageSize = CInt(ddRows.SelectedValue)

                BindGrid(gridClient, pDataTable)

                ' Only the first-load path from Page_Load asks for row selection.
                If Not pSkipRowIndexing Then
                    If Not Request.Params("rowIndex") = "" Then
                        ViewState("rowIndex") = Request.Params("rowIndex")
                        ' If the grid shows only active clients and the Status parameter is not
                        ' "Active", nothing is selected.
                        If Not Request.Params("Status") = "Active" And chk_Status.Checked Then
                            gridClient.SelectedIndex = -1
                        ElseIf CInt(ViewState("rowIndex")) >= (gridClient.PageSize) Then
                            gridClient.SelectedIndex = CInt(ViewState("rowIndex")) - (gridClient.CurrentPageIndex * gridClient.PageSize)
                        Else
                            gridClient.SelectedIndex = CInt(ViewState("rowIndex"))
                        End If

                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binds the grid, then records the bound client IDs in Session.
    ''' </summary>
    Private Sub fp_BindGrid(ByVal pgridClient As DataGrid, ByVal pDT As DataTable)
        BindGrid(pgridClient, pDT)
        fp_CopyCliIDToHastable(pDT)
    End Sub
    ''' <summary>
    ''' Builds keys "CliID0", "CliID1" and so on from row positions, skipping rows whose ID is empty
    ''' or null. Each bind replaces the Session table, so it only ever describes the last bound
    ''' page.
    ''' </summary>
    Private Sub fp_CopyCliIDToHastable(ByVal pdt As DataTable)
        Dim hastblCID As New Hashtable
        Dim rowCnt As Integer
        For rowCnt = 0 To pdt.Rows.Count - 1

            ' Appending "" turns a DBNull ID into an empty string so it can be skipped.
            If (pdt.Rows(rowCnt).Item("ClientID") & "") <> "" Then
                hastblCID.Add("CliID" & rowCnt, pdt.Rows(rowCnt).Item("ClientID"))

            End If
        Next
        Session("hashtblCliIDS") = hastblCID
    End Sub
    ''' <summary>
    ''' Fills the table from the saved "fs_CliesSQL" and then adds five blank rows before binding.
    ''' Each blank row copies the item array of one of the first five rows, so the table needs at
    ''' least five rows. The displayed columns are blanked, so the ID cell renders as &amp;nbsp; and
    ''' gridClient_ItemDataBound attaches no handlers to those rows.
    ''' </summary>
    Private Sub fp_AppendEmptyRows(ByVal dt As DataTable)
        Dim da As New OleDbDataAdapter(CStr(Session("fs_CliesSQL")), CType(Session("cnGlobal"), OleDbConnection))
        Dim cb As New OleDbCommandBuilder(da)

        da.Fill(dt)
        Dim CliRow As DataRow

        Dim i As Integer
        For i = 0 To 4
            CliRow = dt.NewRow
            CliRow.ItemArray = dt.Rows(i).ItemArray

            CliRow.Item("ClientID") = ""
            CliRow.Item("ClientCompany") = ""
            CliRow.Item("ClientFName") = ""
            CliRow.Item("ClientLName") = ""
            CliRow.Item("Status") = ""

            ' Rows are added after the copying loop reads rows 0 to 4, so the copied rows never
            ' include the new blank ones.
            dt.Rows.Add(CliRow)
        Next
        fp_BindGrid(gridClient, dt)
    End Sub

    Protected Sub gridClient_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClient.DeleteCommand
        ' Cell 2 holds the client ID.
        fp_DeleteCP(e.Item.Cells(2).Text)
    End Sub
    ''' <summary>
    ''' Handles the project expand/collapse button in each client row. Built-in commands are passed
    ''' over because their own handlers deal with them.
    ''' </summary>
    Protected Sub gridClient_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridClient.ItemCommand
        If e.CommandName = "Sort" Or e.CommandName = "Page" Or e.CommandName = "Select" Then
            Exit Sub
        End If

        'Identify the ImageButton control by using Item's FindControl method.
        Dim imgButt As ImageButton = CType(e.Item.FindControl("ImageP"), ImageButton)


        ' The plus and minus images double as the expand state: plus shows the child grid and
        ' switches to minus, and minus hides it and switches back.
        If imgButt IsNot Nothing Then

            'Check the user selected image
            If imgButt.ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                'Change the ImageUrl by using the ImageButton control object.
                imgButt.ImageUrl = "~/images/treeLineImages/tminus.gif"
                CType(e.Item.FindControl("gridClientChild"), DataGrid).Style("display") = "block"
            ElseIf imgButt.ImageUrl = "~/images/treeLineImages/tminus.gif" Then
                'Change the ImageUrl by using the ImageButton control object.
                imgButt.ImageUrl = "~/images/treeLineImages/tplus.gif"
                CType(e.Item.FindControl("gridClientChild"), DataGrid).Style("display") = "none"
            End If

            ' The child grid is filled on both expand and collapse. It is not kept in view state
            ' between toggles.
            If (CType(e.Item.FindControl("gridClientChild"), DataGrid) IsNot Nothing) Then
                fp_fillChildGrid(e.Item.Cells(2).Text.Trim, CType(e.Item.FindControl("gridClientChild"), DataGrid))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loads the projects of one client into a row's child grid. With security on and the user not
    ''' SUPERVISOR, only projects listed for the user in EmployeeControl with ControlType 1 are
    ''' included. The table goes into the shared dt field.
    ''' </summary>
    Private Sub fp_fillChildGrid(ByVal pID As String, ByVal grdObj As DataGrid)
        Dim strProjectTemp As String

        Session("AllowReadUpdateDeleteAll_ProjRH") = True
        ' The flag is set just above, so the first branch is the one that runs here.
        If Session("AllowReadUpdateDeleteAll_ProjRH") = True Then
            strProjectTemp = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase FROM Project"
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                strProjectTemp &= " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
                strProjectTemp &= " ON Project.ProjectID = EC.ControlID "
            End If
            ' The client ID is quote-doubled to stay inside the SQL literal.
            strProjectTemp &= " WHERE ClientID = '" & Replace(pID, "'", "''") & "'"
        Else
            strProjectTemp = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus,Project.ParentProjectID,Project.ProjectIsPhase FROM Project "
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                strProjectTemp = strProjectTemp & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
                strProjectTemp = strProjectTemp & " ON Project.ProjectID = EC.ControlID "
            End If
            strProjectTemp = strProjectTemp & "  WHERE ClientID = '" & Replace(pID, "'", "''") & "' AND EmployeeID= '" & Replace(Session("gs_UserID") & "", "'", "''") & "'"
        End If

        strProjectTemp += ";"

        ' Page 1, size 0, with the record limit and trailing True, as passed to gf_GetDataTable
        ' for this sub-grid.
        dt = gf_GetDataTable(Session("cnGlobal"), strProjectTemp, 1, 0, fs_MaxRecords, True)
        'pass the resulting datatable to the grid and databind
        If dt.Rows.Count > 0 Then
            grdObj.DataSource = Nothing
            grdObj.DataSource = dt
            grdObj.DataBind()

        End If
    End Sub
    ''' <summary>
    ''' Makes the project ID cell of a child-grid row open the project edit screen in the parent
    ''' frame and switch to the Project tab. Rows whose ID cell is blank get no handler.
    ''' </summary>
    Protected Sub gridClientChild_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs)
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then

            ' The DataGrid renders an empty cell as &nbsp;, so rows with no ID get no edit
            ' handler.
            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' The project ID is URL-path-encoded into the query string together with the row's
                ' item index.
                e.Item.Cells(2).Attributes.Add("onclick", "javascript:" & _
                    "parent.pageLoad('Project/ProjectEdit.aspx?ProjectID=" & _
                    IIf(IsDBNull(e.Item.Cells(2).Text), _
                        "", System.Web.HttpUtility.UrlPathEncode(e.Item.Cells(2).Text)) & _
                                                             "  &pRowindex=" & e.Item.ItemIndex & " &ProjectLevel=1" & _
                    "','ts_list', 'Project', 'tab_project'); " & _
                    "parent.pageLoadfromTabs(null, 'ts_list', 'Project', 'tab_project');  " _
                    )

                e.Item.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(2).ToolTip = "Edit Item"
            Else
                e.Item.Cells(2).Attributes.Remove("onclick")
                e.Item.Cells(2).Attributes.Remove("onMouseOver")
                e.Item.Cells(2).ToolTip = ""
            End If
        End If

    End Sub
    ''' <summary>
    ''' Adds header tooltips for the ID, company, last-name and first-name columns (cells 2 to 5);
    ''' the ID tooltip uses the custom client label.
    ''' </summary>
    Private Sub gridClient_ItemCreated(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridClient.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = Session("Client_CustomLabel") & " " & "ID"
            e.Item.Cells(3).ToolTip = "Company"
            e.Item.Cells(4).ToolTip = "Last Name"
            e.Item.Cells(5).ToolTip = "First Name"
        End If
    End Sub
    ''' <summary>
    ''' Sets up each bound client row. It makes the ID cell open Client_Edit, makes the whole row
    ''' add itself to the multi-select list, greys inactive clients, applies the delete confirmation
    ''' and permission, and shows the project expand icon when the client has projects.
    ''' </summary>
    Protected Sub gridClient_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClient.ItemDataBound
        Dim strRowCount As String
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then

            ' A DataGrid renders an empty cell as &nbsp;, so rows with no ID, such as padding
            ' rows, get no edit handler.
            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' The link carries the page and row so the list can restore them.
                ' RowIndexForSelection is one-based across all pages: with page size 10 on page 2
                ' (zero-based), item 3 gives 10 * 2 + 3 + 1 = 24.
                e.Item.Cells(2).Attributes.Add("onclick", "javascript:" & _
                   "window.location.href='Client_Edit.aspx" & _
                   "?ClientID=" & Server.UrlEncode(ff_IsNull(e.Item.Cells(2).Text)) & " &CurrentPageNo=" & gridClient.CurrentPageIndex & " &pRowindex=" & e.Item.ItemIndex & "&RowIndexForSelection=" & gridClient.PageSize * gridClient.CurrentPageIndex + e.Item.ItemIndex + 1 & "' ")

                e.Item.Cells(2).Attributes.Add("onMouseOver", "this.style.cursor='pointer'")
                e.Item.Cells(2).ToolTip = "Edit Item"
            Else
                e.Item.Cells(2).Attributes.Remove("onclick")
                e.Item.Cells(2).Attributes.Remove("onMouseOver")
                e.Item.Cells(2).ToolTip = ""
            End If
        End If

        ' Unlike the block above, this one also covers the selected item.
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.SelectedItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then

            If e.Item.Cells(2).Text.Replace("&nbsp;", "").Trim <> "" Then
                ' A click and a hover both call SaveSelectedIds with the row's delete-button
                ' client ID and the JavaScript-encoded client ID; the last argument is false for a
                ' click and true for a hover.
                e.Item.Attributes.Add("onclick", "javascript:" & _
                                      "SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), Image).ClientID & _
                                      "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(2).Text) & "',event,false);")

                e.Item.Attributes.Add("onmouseover", "javascript:" & _
                                      "SaveSelectedIds('" & CType(e.Item.FindControl("imgDeleteButton"), Image).ClientID & _
                                      "','" & System.Web.HttpUtility.JavaScriptStringEncode(e.Item.Cells(2).Text) & "',event,true);")
                e.Item.Style("cursor") = "hand"
                e.Item.ToolTip = "Click to select multiple rows or use CTRL+hover to select rows in a sequence"
            Else
                e.Item.Attributes.Remove("onclick")
                e.Item.Attributes.Remove("onMouseOver")
                e.Item.ToolTip = ""

            End If
        End If
        ' Uses the bound Status value, so it applies only during data binding when DataItem
        ' exists.
        If e.Item.DataItem IsNot Nothing AndAlso DataBinder.Eval(e.Item.DataItem, "Status") & "" = "InActive" Then
            e.Item.ToolTip = "InActive"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
        End If

        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.EditItem Or _
            e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The browser's confirm dialog cancels the delete postback when the user answers no.
            CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this Client?');")
            ' Without delete permission, the button is disabled and its tooltip says why.
            If Not Session("AllowDelete_Client") Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
            ' to trim any extra space in client id
            strRowCount = gf_ExecuteQueryScalar("SELECT Count(ProjectID) FROM Project WHERE ClientID = '" & Replace(Trim(e.Item.Cells(2).Text), "'", "''") & "';", Session("cnGlobal"))
            ' One count query runs for each bound row. A client with one or more projects gets the
            ' plus icon that gridClient_ItemCommand toggles.
            If CInt(strRowCount) > 0 Then
                CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif"
            End If

            ' Rows with an empty ID lose the expand button's click handler.
            If e.Item.Cells(2).Text = "&nbsp;" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Attributes.Remove("onclick")
            End If

            ' Enables the expand button only when it shows the plus or minus image.
            If CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tminus.gif" _
                Or CType(e.Item.FindControl("ImageP"), ImageButton).ImageUrl = "~/images/treeLineImages/tplus.gif" Then
                CType(e.Item.FindControl("ImageP"), ImageButton).Enabled = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves to the clicked page and rebinds from the saved "fs_CliesSQL", so any active sort and
    ''' search carry over. The page number is also kept in Session. Errors are ignored and leave the
    ''' grid as it was.
    ''' </summary>
    Private Sub gridClient_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridClient.PageIndexChanged
        'Set current page index to the page user clicks and then refresh the grid
        Try

            gridClient.CurrentPageIndex = e.NewPageIndex

            Session("clie_PageNumber") = e.NewPageIndex

            ' Uses Session("MaximumRecords") as the limit.
            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"))
            fp_BindGrid(gridClient, dt)
            gridClient.SelectedIndex = -1
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Remembers the project ID (cell 2) of the row picked in a child grid; the client ID key is
    ''' only cleared.
    ''' </summary>
    Public Sub gridClientChild_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ViewState("ProjectIDfromGrid") = ""
        ViewState("ClientIDfromGrid") = ""

        ViewState("ProjectIDfromGrid") = CType(sender, DataGrid).SelectedItem.Cells(2).Text

    End Sub

    ''' <summary>
    ''' Resets to the first page, applies the new page size, saves the dropdown index for this user,
    ''' and repopulates.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            gridClient.CurrentPageIndex = 0
            gridClient.PageSize = ddRows.SelectedValue
            ' The index, not the value, is saved; fp_GetClientSettings assigns it back to
            ' SelectedIndex.
            gf_WriteSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_CLIENT", ddRows.SelectedIndex, True, UCase(Session("gs_UserID")))

            fp_PopulateClientGrid(gridClient.CurrentPageIndex)
            gridClient.SelectedIndex = -1
        Catch
        End Try

    End Sub
    ' ************************************************************************************************
    ' Procedure:        gridClient_SortCommand
    ' Description:      Allow user to sort on individual column
    ' ************************************************************************************************

    Private Sub gridClient_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridClient.SortCommand

        ' Sorts by the clicked column. Clicking the same field as last time flips between ASC and
        ' DESC, and a new field starts at ASC: clicking ClientCompany twice gives
        ' "Client.ClientCompany ASC" and then "Client.ClientCompany DESC". The sort is saved for
        ' this user, and the search box label follows the column, because FindID searches the sort
        ' field.
        Try
            ' If last column clicked was the same as this one then reverse ASC/DESC
            Dim strSort As String

            ' The last field is stored only after a successful bind, further down.
            If Session("fs_ClieLastSortField") = e.SortExpression.ToString Then
                If Session("fs_ClieLastSortOrder") = "ASC" Then
                    strSort = "Client." & e.SortExpression.ToString & " DESC"
                    Session("fs_ClieLastSortOrder") = "DESC"
                Else
                    strSort = "Client." & e.SortExpression.ToString & " ASC"
                    Session("fs_ClieLastSortOrder") = "ASC"
                End If
            Else
                strSort = "Client." & e.SortExpression.ToString & " ASC"
                Session("fs_ClieLastSortOrder") = "ASC"
            End If

            ' FindID searches the column named here, so the placeholder text tells the user which
            ' column a search will use.
            Session("ClieSortField") = "Client." & e.SortExpression.ToString
            Select Case CStr(Session("ClieSortField"))
                Case "Client.ClientCompany"
                    txtFind.Text = "Search Company"
                Case "Client.ClientLName"
                    txtFind.Text = "Search Last Name"
                Case "Client.ClientFName"
                    txtFind.Text = "Search First Name"
                Case Else
                    txtFind.Text = "Search ID"
            End Select
            Session("fs_ClieOrderBy") = " ORDER BY " & strSort
            ' The saved search filter is kept, so sorting does not drop the current search.
            Session("fs_CliesSQL") = Session("fs_ClieSelect") & Session("fs_ClieWhere") & Session("fs_ClieOrderBy") & ";"

            dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), gridClient.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"))

            ' If the filtered, sorted query returns nothing, the filter is dropped and the query
            ' re-run with the sort alone.
            If dt.Rows.Count = 0 Then
                'If there is no data,get back to the initial status remember the dt value until the reload
                Session("fs_CliesSQL") = Session("fs_ClieSelect") & Session("fs_ClieOrderBy") & ";"
                dt = Nothing
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), gridClient.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"))
            End If

            fp_BindGrid(gridClient, dt)
            ' Stored without the "Client." prefix, matching e.SortExpression on the next click.
            Session("fs_ClieLastSortField") = e.SortExpression.ToString
            gridClient.SelectedIndex = -1

            ' Saved as "Client.Field ASC|DESC"; fp_GetClientSettings adds "ORDER BY " when it
            ' reads it back.
            gf_WriteSettings(Session("cnGlobal"), "CLIENT_GRID_SORTFLD", strSort, True, Session("gs_UserID").ToUpper)
            SetGridEditMode()
            gridClient.SelectedIndex = -1
        Catch
        End Try

    End Sub


    ''' <summary>
    ''' Returns the position of the first row, within the first grdpagesize rows, whose cell 1 text
    ''' equals CliID. grdpagesize must not exceed the number of rows on the current page.
    ''' </summary>
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        Dim rowCnt As Integer
        For rowCnt = 0 To grdpagesize - 1
            If CliID = gridClient.Items(rowCnt).Cells(1).Text Then
                Return rowCnt
            End If
        Next
    End Function

    ''' <summary>
    ''' Puts the session into new-client mode with no client ID, so the edit page opens empty.
    ''' </summary>
    Private Sub fp_ClickNew()
        Try
            Session("ClientMode") = "New"
            Session("cClientID") = ""
            gridClient.SelectedIndex = -1
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Leaves the client tab. It saves the search text, drops cached project and employee tables
    ''' from Session, and registers the client-side LogoutNavigator script.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        'Instead of closing the one of the tab from application.
        'Remove the current (sec-tty) tab and set focus to the first/default tab module
        'Based on 'gs_DefaultMainTabModuleString' 
        'This 'gs_DefaultMainTabModuleString' value will set in 
        'Globals.aspx.vb-->gp_AddGlobalClientVar-->tsSelectedMainTab = gs_DefaultMainTabModuleString
        fp_SaveDisplaySettings()
        ' From here on, errors are skipped so the navigation script is always registered.
        On Error Resume Next
        dt = Nothing
        Session.Remove("cProjectTableAjax")
        Session.Remove("cEmployeeTableAjax")
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    ''' <summary>
    ''' Deletes the client, unless there are projects associated with it.
    ''' Deletion is a permanent, unrecoverable process.
    ''' </summary>
    ''' <param name="ClientID"></param>

    Private Sub fp_DeleteCP(Optional ByVal ClientID As String = "")
        ' Deletes one client by ID, but only when no Project rows reference it. On success it
        ' refreshes the current page and records the change in the ID history.
        Dim cmd As OleDbCommand
        Dim cnt As Short
        Dim intReturnData As Short
        intReturnData = 0
        cmd = Nothing
        ' The ID is kept in Session and reused by the count, delete and log calls below.
        Session("cClientID") = ClientID
        Try
            ' OleDb parameters are positional: the value fills the ? placeholder, and the
            ' "@ClientID" name does not affect binding.
            cmd = New OleDbCommand("SELECT Count(*) FROM Project WHERE ClientID = ?;", Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@ClientID", Trim(Session("cClientID")))
            cnt = cmd.ExecuteScalar
            ' Any referencing project blocks the delete and shows an alert.
            If cnt > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> alert('You cannot delete this client. There are project(s) associated with this client. You must delete the associated Project(s) prior to deleting the Client information.'); </script>")
            Else
                ' A return value of 0 is treated as success below.
                intReturnData = gf_DeleteRecord(Session("cClientID"), "ClientID", "Client", Session("gs_DataProvider"), Session("cnGlobal"))

                Try

                    ' The event log is written whatever gf_DeleteRecord returned; a logging
                    ' failure does not stop the delete path.
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Delete", Session("cClientID"))
                Catch ex As Exception

                End Try

                If intReturnData = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                    ' Reloads the current page from the saved SQL so the deleted row disappears
                    ' while sort and search stay in place.
                    dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), gridClient.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"))
                    fp_RefreshGrid(dt, False, gridClient.CurrentPageIndex)
                    gridClient.SelectedIndex = -1

                    'Beginning of Set ChangeID History - START 
                    gp_ChangeIDHistoryAddRecord(1, "Client", ClientID, ClientID, Session("gs_UserID").ToString())
                    'End of Set ChangeID History - END 
                End If
            End If
        Catch sqlEx As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> alert('The client could not be deleted.'); </script>")
        Finally
            ' cmd is assigned at the start of the Try, before any database work.
            cmd.Dispose()
            cmd = Nothing
            intReturnData = Nothing
            cnt = Nothing
            fp_CancelCP()
        End Try
    End Sub
    ''' <summary>
    ''' Reloads System Configuration from database in its initial state; changes are not saved to the database.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub fp_CancelCP()
        ' An empty body; no state is reloaded or reset here.
        Try
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Searches the current sort column for the typed text, using a LIKE '%text%' match. It counts
    ''' the matches first: with no matches it warns and reloads the full list; otherwise it saves
    ''' the filter in Session, rebuilds "fs_CliesSQL" and shows the first page of results.
    ''' </summary>
    Private Sub FindID()
        Dim commandCPCount As OleDbCommand
        Dim intCount As Integer
        Dim intRowCount As Short
        Dim strFind As String

        Try
            ' With no sort chosen yet, the search runs against the client ID.
            If Session("ClieSortField") = "" Then
                Session("ClieSortField") = "Client.ClientID"
            End If

            ' Doubling apostrophes keeps the search text inside the SQL literal.
            strFind = txtFind.Text.Trim.Replace("'", "''")

            ' The filter starts with AND when the active-only SELECT already has a WHERE clause,
            ' and with WHERE otherwise (see fp_PopulateClientGrid). An empty box clears the
            ' filter.
            If txtFind.Text <> "" Then
                If chk_Status.Checked Then
                    Session("fs_ClieWhere") = " AND (" & Session("ClieSortField") & " Like '%" & strFind & "%') "
                Else
                    Session("fs_ClieWhere") = " WHERE (" & Session("ClieSortField") & " Like '%" & strFind & "%') "
                End If
            Else
                Session("fs_ClieWhere") = ""
            End If

            ' The count has neither the active filter nor the security join, so it can be larger
            ' than the number of rows the list returns.
            commandCPCount = New OleDbCommand("SELECT COUNT(*) FROM Client  WHERE (" & Session("ClieSortField") & " Like '%" & strFind & "%') ", Session("cnGlobal"))
            If Not IsDBNull(commandCPCount.ExecuteScalar()) Then
                intCount = commandCPCount.ExecuteScalar()

                ' With no matches, fp_PopulateClientGrid rebuilds the list from the unfiltered
                ' SELECT.
                If intCount = 0 Then
                    commandCPCount.Dispose()
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                    fp_PopulateClientGrid(0)
                    gridClient.SelectedIndex = -1
                    Exit Sub
                Else
                    ' Sets the pager from the match count. fp_RefreshGrid restores it from
                    ' Session, so the Session value must be set too.
                    gridClient.VirtualItemCount = intCount
                    Session("ClientVirtualCount") = intCount
                End If
                ' The filter sits between the SELECT and the ORDER BY, so sorting and paging keep
                ' using it.
                Session("fs_CliesSQL") = Session("fs_ClieSelect") & Session("fs_ClieWhere") & Session("fs_ClieOrderBy") & ";"
                gridClient.CurrentPageIndex = 0
                dt = gf_GetDataTable(Session("cnGlobal"), Session("fs_CliesSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"))

                intRowCount = dt.Rows.Count
                If intRowCount = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                End If
                ' Binds through fp_RefreshGrid, which does not refresh "hashtblCliIDS".
                fp_RefreshGrid(dt, False, gridClient.CurrentPageIndex)
                gridClient.SelectedIndex = -1
            Else
                ' A null count makes the pager think there is one record and only shows the
                ' warning.
                intCount = 1
                gridClient.VirtualItemCount = intCount
                gridClient.SelectedIndex = -1
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

            commandCPCount.Dispose()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The Find button runs the search on the current sort column.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        FindID()
    End Sub
    ''' <summary>
    ''' The image and link print buttons open the same client details report.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Client Master File(Details)", Session, Page, True)
    End Sub
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Client Master File(Details)", Session, Page, True)
    End Sub
    ''' <summary>
    ''' Both help controls open help on the client through the script set in fp_ControlAttributes;
    ''' the postback only clears the client mode.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session("ClientMode") = ""
    End Sub
    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ClientMode") = ""
    End Sub
    ''' <summary>
    ''' Saves the search text, puts the session into new-client mode, and redirects to the edit
    ''' page.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, _
                        ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        fp_SaveDisplaySettings()
        fp_ClickNew()

        ' Response.Redirect ends the response here by default, so nothing after it runs.
        Response.Redirect("Client_Edit.aspx")
    End Sub
    ''' <summary>
    ''' The link reuses the image button's handler; the arguments are not read.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNew.Click
        cmdNew_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' The image and link Close controls both leave through fp_NavigateToHome.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Selects the first grid row; an empty grid or an error is ignored.
    ''' </summary>
    Private Sub SetGridEditMode()
        Try
            gridClient.SelectedIndex = 0

        Catch ex As Exception

        End Try
    End Sub

	''' <summary>
	''' Switching the active-only filter clears any search, returns to the first page, rebuilds the
	''' query, and saves the choice as "1" or "0" for this user.
	''' </summary>
	Protected Sub chk_Status_CheckedChanged(sender As Object, e As System.EventArgs) Handles chk_Status.CheckedChanged
		gridClient.CurrentPageIndex = 0
		' The filter has to be cleared because its leading AND or WHERE depends on the checkbox
		' state that was just changed.
		Session("fs_ClieWhere") = ""

		fp_PopulateClientGrid(gridClient.CurrentPageIndex)

		gridClient.SelectedIndex = -1


		' fp_GetClientSettings turns these stored "1"/"0" values back into the checked state with
		' CBool.
		If chk_Status.Checked = True Then
			gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_CLIENT", "1", True, UCase(Session("gs_UserID")))
		Else
			gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_CLIENT", "0", True, UCase(Session("gs_UserID")))
		End If

	End Sub


End Class
