' Serves a form, shown in a window opened by another page, that creates a new group of clients,
' employees, vendors, projects, activities or expense items, the kind chosen by the VWBY
' query-string value. Each request checks the session, then fp_CheckPageTitle sets the title and
' the Session("GSQLQ") list query. On first load the user's permissions are read into Session
' flags, fp_BindLst picks the detail-table names and the dropdown of existing groups is filled.
' Clicking OK runs fp_ChkAndSaveRec, which picks the group table and calls fp_saveRecord to check
' for a duplicate ID, insert the row, append it to a Session list table and, when asked, copy
' another group's members through fp_CloneGroup. A successful save sets Session("New GrpCreated")
' to "True", which tells the click handler to close the window and refresh the opener.
Imports System
Imports System.Data
Imports System.Data.Oledb
Imports System.Math
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Information
Imports System.Web
Imports System.Web.UI

Partial Public Class Groups
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the list-query result that fp_PopulateDD binds to the dropdown; fp_saveRecord and
    ''' fp_CloneGroup declare their own local dt and leave this one alone.
    ''' </summary>
    Dim dt As New DataTable

    ''' <summary>
    ''' Name of the member detail table and of its group-ID, row-GUID and member-ID columns for the
    ''' current kind, set only by fp_BindLst; as instance fields they are empty on each postback
    ''' until fp_BindLst runs again, which is why fp_saveRecord calls it before fp_CloneGroup reads
    ''' them.
    ''' </summary>
    Dim fs_DetailTable, fs_GID, fs_guidID, fs_ID As String


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Me.Session.SessionID Then
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Runs on every request and before the first-load block, because fp_PopulateDD below reads
        ' the Session("GSQLQ") query that this call writes.
        Me.fp_CheckPageTitle()
        If Page.IsPostBack = False Then
            Session("FrmGroups") = Nothing
            Session("ParentPageGroups") = Nothing
            ' Permissions must be stored before fp_ImlementSecurities reads them; fp_NewGroups at
            ' the end also reads the AllowAddNew flag.
            Me.fp_getUserSecurity(Session("gs_UserID"))
            Me.fp_ImlementSecurities()
            Me.fp_BindLst()
            Me.fp_PopulateDD(Session("GSQLQ"))
            Session("Grps_LastSortOrder") = "ASC"
            Me.fp_NewGroups()
        End If
        ' Client-side handlers are added on every request, postbacks included.
        Me.fp_setControlAttributes()
    End Sub
#Region "Page Related Functions"
    ''' <summary>
    ''' Maps the VWBY value to the detail table and column names that fp_CloneGroup uses, and
    ''' records the parent page in Session. Vendor uses the same employee detail table and columns
    ''' as Employee. For any other value, including a missing one, no field is set and they stay
    ''' empty.
    ''' </summary>
    Sub fp_BindLst()
        Try
            Dim lsViewBy As String
            lsViewBy = Request.QueryString("VWBY")
            Select Case lsViewBy
                Case "Client"
                    Session("ParentPageGroups") = "Client/ClientGroup.aspx"
                    fs_DetailTable = "ClientGroupDetail"
                    fs_GID = "CGID"
                    fs_guidID = "CGDetailID"
                    fs_ID = "ClientID"
                Case "Employee"
                    Session("ParentPageGroups") = "Employee/EmployeeGroup.aspx"
                    fs_DetailTable = "EmployeeGroupDetail"
                    fs_GID = "EGID"
                    fs_guidID = "EGDetailID"
                    fs_ID = "EmployeeID"
                Case "Vendor"
                    Session("ParentPageGroups") = "Vendor/VendorGroup.aspx"
                    fs_DetailTable = "EmployeeGroupDetail"
                    fs_GID = "EGID"
                    fs_guidID = "EGDetailID"
                    fs_ID = "EmployeeID"
                Case "Project"
                    Session("ParentPageGroups") = "Project/ProjectGroup.aspx"
                    fs_DetailTable = "ProjectGroupDetail"
                    fs_GID = "PGID"
                    fs_guidID = "PGDetailID"
                    fs_ID = "ProjectID"
                Case "Activity"
                    Session("ParentPageGroups") = "Activity/ActivityGroup.aspx"
                    fs_DetailTable = "ActivityGroupDetail"
                    fs_GID = "AGID"
                    fs_guidID = "AGDetailID"
                    fs_ID = "ActivityID"
                Case "Expense"
                    Session("ParentPageGroups") = "ExpenseGroup.aspx"
                    fs_DetailTable = "ExpenseGroupDetail"
                    fs_GID = "XGID"
                    fs_guidID = "XGDetailID"
                    fs_ID = "ExpID"
            End Select

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs the list query through gf_GetDataTable on the shared session connection, keeps the
    ''' result in Session("GrpsDtable") and binds it to the dropdown. Any failure is swallowed,
    ''' leaving the dropdown unbound.
    ''' </summary>
    Private Sub fp_PopulateDD(ByVal SSQL As String, Optional ByVal sortfield As String = "ORDER BY CGID;")
        Try


            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SSQL, 0, 100, Session("MaximumRecords"), False)
            Dim newDR As DataRow
            newDR = dt.NewRow
            newDR(0) = ""
            ' A row with an empty first column is inserted at index 0 so the dropdown starts with
            ' a blank entry.
            dt.Rows.InsertAt(newDR, 0)
            Session("GrpsDtable") = dt
            Me.ddBasedOnPrevGrps.DataSource = dt
            Me.ddBasedOnPrevGrps.DataBind()
        Catch ex As Exception
        Finally

        End Try
    End Sub

    Private Sub fp_setControlAttributes()
        ' Help and Cancel run only in the browser; the onclick of cmdHelp returns false so the
        ' button does not post back.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_group.htm',false);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_group.htm',false);")
        cmdCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
    End Sub
    ''' <summary>
    ''' Resets the form for another entry: the ID box is enabled and focused, and both OK controls
    ''' follow the Groups_AllowAddNew flag.
    ''' </summary>
    Private Sub fp_NewGroups()
        txtGrpID.Enabled = True

        txtGrpID.Focus()

        cmdOk.Enabled = Session("Groups_AllowAddNew")
        lnkOk.Enabled = Session("Groups_AllowAddNew")
    End Sub
    ''' <summary>
    ''' Sets the name length limit, page title, heading and list query for the kind named by VWBY.
    ''' Each query shows the ID and name joined by ' |. ' as GNAME. Employee and Vendor groups share
    ''' EmployeeGroup and differ only by IsVendorGroup, 0 for employees and -1 for vendors, and
    ''' those two queries return no IsInActive column.
    ''' </summary>
    Public Sub fp_CheckPageTitle()
        Try
            ' Default limit of 35 characters; only the Activity kind raises it to 50.
            txtGrpName.MaxLength = 35
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    Page.Title = Session("Client_CustomLabel") & " Groups"
                    lblTitle.Text = Session("Client_CustomLabel") & " Groups"

                    ' The SQL provider joins text with + and any other provider with &. Example:
                    ' gs_DataProvider "sql" becomes "SQL" through UCase, so the + form is chosen,
                    ' and a group C1 named North lists as "C1 |. North".
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT CGID AS GID,CGID + ' |. ' + CGNAME AS GNAME,IsInActive from ClientGroup ;"
                        Case Else
                            Session("GSQLQ") = "SELECT CGID AS GID,CGID & "" |. ""  & CGNAME AS GNAME,IsInActive from ClientGroup ;"
                    End Select

                Case "Employee"
                    Page.Title = Session("gs_Employee_CusLabels_0") & " Groups"
                    lblTitle.Text = Session("gs_Employee_CusLabels_0") & " Group"

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID + ' |. ' + EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=0;"
                        Case Else
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID & "" |. ""  & EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=0;"
                    End Select
                Case "Vendor"
                    Page.Title = Session("VNDRCustonLabel") & " Groups"
                    lblTitle.Text = Session("VNDRCustonLabel") & " Groups"

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID + ' |. ' + EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=-1;"
                        Case Else
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID & "" |. ""  & EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=-1;"
                    End Select
                Case "Project"
                    Page.Title = Session("gs_Project_CusLabels_0") & " Groups"
                    lblTitle.Text = Session("gs_Project_CusLabels_0") & " Groups"

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT PGID AS GID, PGID + ' |. ' + PGNAME AS GNAME,IsInActive from ProjectGroup ;"
                        Case Else
                            Session("GSQLQ") = "SELECT PGID AS GID, PGID & "" |. ""  & PGNAME AS GNAME,IsInActive from ProjectGroup ;"
                    End Select

                Case "Activity"
                    txtGrpName.MaxLength = 50
                    Page.Title = Session("Activity_CustomLabel") & " Groups"
                    lblTitle.Text = Session("Activity_CustomLabel") & " Groups"

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT AGID AS GID, AGID + ' |. ' + AGDesc AS GNAME,IsInActive from ActivityGroup ;"
                        Case Else
                            Session("GSQLQ") = "SELECT AGID AS GID, AGID & "" |. ""  & AGDesc AS GNAME,IsInActive from ActivityGroup ;"
                    End Select

                Case "Expense"
                    Page.Title = Session("EC_CustomLabel") & " Groups"
                    lblTitle.Text = Session("EC_CustomLabel") & " Groups"

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT XGID AS GID,XGID + ' |. ' + XGNAME AS GNAME,IsInActive from ExpenseGroup ;"
                        Case Else
                            Session("GSQLQ") = "SELECT XGID AS GID,XGID & "" |. ""  & XGNAME AS GNAME,IsInActive from ExpenseGroup ;"
                    End Select

            End Select
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Without read permission the page writes the permission message and ends the response, so
    ''' nothing else is rendered. Without add permission both OK controls are disabled.
    ''' </summary>
    Private Sub fp_ImlementSecurities()
        If Session("Groups_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("Groups_AllowUpdate") = False Then
        End If
        If Session("Groups_AllowDelete") = False Then
        End If
        If Session("Groups_AllowAddNew") = False Then
            Me.cmdOk.Enabled = False
            Me.lnkOk.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Starts from full permission and lets fp_GetSecurity revoke rights for the kind's module.
    ''' Client reads positions 4 to 7 of the security string, every other kind positions 5 to 8. An
    ''' unknown VWBY keeps all five flags True.
    ''' </summary>
    Private Function fp_getUserSecurity(ByVal UID As String) As Boolean
        'Set Default Security
        Session("Groups_AllowRead") = True
        Session("Groups_AllowUpdate") = True
        Session("Groups_AllowDelete") = True
        Session("Groups_AllowAddNew") = True
        Session("Groups_AllowPrint") = True

        Select Case Request.QueryString("VWBY")
            Case "Client"
                fp_GetSecurity(6, 4, 5, 6, 7)
            Case "Employee"
                fp_GetSecurity(9, 5, 6, 7, 8)
            Case "Vendor"
                fp_GetSecurity(29, 5, 6, 7, 8)
            Case "Project"
                fp_GetSecurity(16, 5, 6, 7, 8)
            Case "Activity"
                fp_GetSecurity(1, 5, 6, 7, 8)
            Case "Expense"
                fp_GetSecurity(21, 5, 6, 7, 8)
        End Select
    End Function
    ''' <summary>
    ''' Turns the user's security string for the module into one digit per position. Every slot of
    ''' the 21-entry array starts at 1, so a position that is missing or not a digit counts as
    ''' allowed; only a 0 in the chosen position, and only when gb_SecurityOn is True, sets a flag
    ''' False.
    ''' </summary>
    Sub fp_GetSecurity(ByVal ModID As Integer, ByVal SecBit1 As Short, ByVal SecBit2 As Short, ByVal SecBit3 As Short, ByVal SecBit4 As Short)
        Dim lsSecurityValue As String
        Dim lbOptionSecuritySetup(20) As Byte
        Dim liInd, liStPos As Short
        For liInd = 0 To 20
            ' The string "1" converts to the byte 1.
            lbOptionSecuritySetup(liInd) = "1"
        Next

        lsSecurityValue = gf_GetSecuritySettings(ModID, Session("gs_UserID"), Session("cnGlobal"), True, False)
        'security array not populated correctly, include "|1|" where applicable
        lsSecurityValue = lsSecurityValue.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Replace runs three times because one pass replaces only non-overlapping matches: "0|||1"
        ' becomes "0|1||1" and then "0|1|1|1". The loop reads every second character, so each
        ' value must be one character followed by "|"; "1|0|1" gives positions 0, 1 and 2 the
        ' values 1, 0 and 1.
        For liInd = 0 To Len(Trim(lsSecurityValue)) - 1 Step 2
            Try
                lbOptionSecuritySetup(liStPos) = "1"
            Catch ex As Exception : End Try
            Try
                ' A non-digit character makes CByte throw, and a position past 20 throws on the
                ' array; both are caught, so the slot keeps 1 or the value is dropped.
                lbOptionSecuritySetup(liStPos) = CByte(lsSecurityValue.Substring(liInd, 1))
            Catch ex As Exception : End Try
            liStPos = liStPos + 1              'each security element is seperated by "|"
        Next liInd
        ' When security is off, the defaults set in fp_getUserSecurity all stay True.
        If Session("gb_SecurityOn") = True Then
            If lbOptionSecuritySetup(SecBit1) = 0 Then         'Read
                Session("Groups_AllowRead") = False
            End If
            If lbOptionSecuritySetup(SecBit2) = 0 Then         'Update
                Session("Groups_AllowUpdate") = False
            End If
            If lbOptionSecuritySetup(SecBit3) = 0 Then         'Delete
                Session("Groups_AllowDelete") = False
            End If

            If lbOptionSecuritySetup(SecBit4) = 0 Then         'Add New
                Session("Groups_AllowAddNew") = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' A blank ID is refused with an alert and nothing is saved. Otherwise the flag is reset to
    ''' "False" first, so only the success path in fp_saveRecord can set it to "True"; the script
    ''' then closes the window and asks the opener to refresh, closing anyway if that call fails.
    ''' </summary>
    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
        If txtGrpID.Text.Trim <> "" Then
            Session("New GrpCreated") = "False"
            Me.fp_ChkAndSaveRec()

            If Session("New GrpCreated") = "True" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            End If
        ElseIf txtGrpID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Blank " & _
             "GroupID can not be saved.' ); </script>")
        End If


    End Sub

    ''' <summary>
    ''' Picks the group table for the kind and stores in ViewState the name of the Session table
    ''' that fp_saveRecord appends to. The first query's condition is always false, so it returns no
    ''' rows but gives the columns for the insert; the second counts rows with the typed ID, single
    ''' quotes doubled so the ID stays inside the literal. For Employee and Vendor the count is
    ''' limited by IsVendorGroup, so an ID is a duplicate only among groups of the same kind.
    ''' </summary>
    Public Sub fp_ChkAndSaveRec()
        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    ViewState("GroupDataTableSessionName") = "ClientGroupDataTable"
                    Me.fp_saveRecord("SELECT * FROM ClientGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ClientGroup WHERE CGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")
                Case "Employee"
                    ViewState("GroupDataTableSessionName") = "EmployeeGroupDataTable"
                    Me.fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "' and IsVendorGroup=0;")
                Case "Vendor"
                    ViewState("GroupDataTableSessionName") = "VendorGroupDataTable"
                    Me.fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "' AND IsVendorGroup=-1;")
                Case "Project"
                    ViewState("GroupDataTableSessionName") = "ProjGroupData"
                    Me.fp_saveRecord("SELECT * FROM ProjectGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ProjectGroup WHERE PGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")
                Case "Activity"
                    ViewState("GroupDataTableSessionName") = "ActivityGroupDataTable"
                    Me.fp_saveRecord("SELECT * FROM ActivityGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ActivityGroup WHERE AGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")
                Case "Expense"
                    ViewState("GroupDataTableSessionName") = "ExpenseGroupDataTable"
                    Me.fp_saveRecord("SELECT * FROM ExpenseGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ExpenseGroup WHERE XGID='" & txtGrpID.Text.Trim.Replace("'", "''") & "';")
            End Select
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the new group and updates the page's state after it. The Session table named in
    ''' ViewState must exist: if it is missing, NewRow fails before the insert and the catch reports
    ''' that the group could not be saved. Any exception clears the flag and the Session CGID,
    ''' CGNAME and CGIsInActive values.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)
        Try
            ' The IDs ALL and ALL VENDORS, in any letter case, are refused without a message; the
            ' flag stays "False", so the window stays open.
            If txtGrpID.Text.Trim.ToUpper = "ALL" Or txtGrpID.Text.Trim.ToUpper = "ALL VENDORS" Then
                Exit Sub
            End If
            ' On a duplicate, ff_IsDuplicateID has already queued the alert; the ID box is cleared
            ' for another try.
            If ff_IsDuplicateID(SQLCount) Then
                txtGrpID.Text = ""
                txtGrpID.Focus()
                Exit Sub
            End If
            Dim da As OleDbDataAdapter
            Dim cb As OleDbCommandBuilder
            Dim dt As DataTable
            Dim DetailDataTable As DataTable
            Dim dr As DataRow
            Dim DetailDataRow As DataRow
            da = New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
            dt = New DataTable()
            ' The command builder generates the INSERT that da.Update runs, from the columns the
            ' empty query returned.
            cb = New OleDbCommandBuilder(da)
            da.Fill(dt)
            dr = dt.NewRow()
            DetailDataTable = Session.Item(ViewState("GroupDataTableSessionName"))
            DetailDataRow = DetailDataTable.NewRow
            Dim lsErrorDesc As String = String.Empty
            dr.Item(0) = txtGrpID.Text.Trim
            ' The list row's first column is built up as ID, name and inactive flag joined by ' |.
            ' ': ID G1 with name Sales ends as "G1 |. Sales |. 0", and its second column holds the
            ' name alone.
            DetailDataRow.Item(0) = dr.Item(0) & " |. "
            Session("CGID") = txtGrpID.Text.Trim
            dr.Item(1) = gf_ValidateConstraints(txtGrpName.Text.Trim, "String")
            DetailDataRow.Item(0) += dr.Item(1) & " |. "
            DetailDataRow.Item(1) = dr.Item(1)
            Session("CGNAME") = txtGrpName.Text.Trim
            dr.Item("IsInActive") = 0
            DetailDataRow.Item(0) += dr.Item("IsInActive").ToString
            Session("CGIsInActive") = "0"
            ' IsVendorGroup is set only for the two kinds stored in EmployeeGroup.
            If Request.QueryString("VWBY") = "Employee" Then
                dr.Item("IsVendorGroup") = 0
            ElseIf Request.QueryString("VWBY") = "Vendor" Then
                dr.Item("IsVendorGroup") = -1
            End If
            dr.Item("IncludesAll") = 0
            ' LastUpdated is stored in UTC.
            dr.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            dt.Rows.Add(dr)
            da.Update(dt)
            ' Fills the detail-table fields on this postback; fp_CloneGroup below depends on them.
            Me.fp_BindLst()
            ' The flag is set before cloning, so a failed member copy still counts as a saved
            ' group and only adds its own alert.
            Session("New GrpCreated") = "True"
            ' The new entry goes to the end of the Session list table, which is stored back under
            ' the same name.
            DetailDataTable.Rows.InsertAt(DetailDataRow, DetailDataTable.Rows.Count)
            Session.Item(ViewState("GroupDataTableSessionName")) = DetailDataTable
            If chkBasedOn.Checked Then
                Try
                    Me.fp_CloneGroup()
                Catch ex As Exception
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Clone Message", "<script language=Javascript> alert('Group was saved but its members could not be copied.' ); </script>")
                End Try
            End If
            ' The dropdown is reloaded so the new group appears among the groups to copy from.
            Me.fp_PopulateDD(Session("GSQLQ"))
            'Eventlog code 
            WriteToEventLogFile(Session("gs_UserID").ToString, Request.QueryString("VWBY") & " Group", "New", txtGrpID.Text.Trim)
            fp_NewGroups()

        Catch ex As Exception
            Session("New GrpCreated") = "False"
            Session("CGID") = ""
            Session("CGNAME") = ""
            Session("CGIsInActive") = ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Save Message", "<script language=Javascript> alert('Group could not be saved.' ); </script>")

        End Try
    End Sub

    ''' <summary>
    ''' Runs the count query on the shared session connection; any count above zero queues an alert
    ''' and returns True. The connection is not opened here, so it must already be open; errors are
    ''' rethrown to fp_saveRecord, which reports the save as failed.
    ''' </summary>
    Private Function ff_IsDuplicateID(ByVal SQLcount As String) As Boolean

        Dim sMsg As String = ""
        Dim CmdOLEDB As OleDbCommand
        Dim cnOLEDB As OleDbConnection = Session("cnGlobal")
        CmdOLEDB = New OleDbCommand(SQLcount, cnOLEDB)
        Try
            If CmdOLEDB.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Group already exists.' ); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        Finally
            CmdOLEDB.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Copies the members of the group selected in the dropdown into the new group: each source
    ''' detail row yields a new row with a fresh GUID, the new group ID and the same member ID. All
    ''' rows are inserted by one da.Update after the loop.
    ''' </summary>
    Public Sub fp_CloneGroup()
        Dim dt As DataTable
        Dim da As OleDbDataAdapter
        Dim cb As OleDbCommandBuilder
        Dim cmd As OleDbCommand
        Dim dr As DataRow
        Dim reader As OleDbDataReader
        'Get present groups
        dt = New DataTable
        ' The 1=3 condition returns no rows, only the detail table's columns for the command
        ' builder.
        da = New OleDbDataAdapter("SELECT * FROM " & fs_DetailTable & " WHERE 1=3;", CType(Session("CnGlobal"), OleDbConnection))
        cb = New OleDbCommandBuilder(da)
        da.Fill(dt)
        Dim sSQL As String = "SELECT * FROM " & fs_DetailTable & " WHERE " & fs_GID & " = ?;"

        cmd = New OleDbCommand(sSQL, CType(Session("CnGlobal"), OleDbConnection))
        ' The ? placeholder is filled by position, so the name @GID plays no part in matching.
        cmd.Parameters.AddWithValue("@GID", ddBasedOnPrevGrps.SelectedValue)
        reader = cmd.ExecuteReader
        While reader.Read
            dr = dt.NewRow
            dr.Item(fs_guidID) = System.Guid.NewGuid
            dr.Item(fs_GID) = CType(txtGrpID.Text.Trim, String)
            dr.Item(fs_ID) = reader.Item(fs_ID)
            dt.Rows.Add(dr)
        End While
        ' The reader is closed before da.Update because the same connection cannot run another
        ' command while a data reader on it is open.
        reader.Close()
        reader = Nothing
        cmd.Dispose()
        da.Update(dt)
        da.Dispose()
        dt.Dispose()
    End Sub

    ''' <summary>
    ''' Does the same as cmdOk_Click for the link form of the OK control.
    ''' </summary>
    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkOk.Click
        If txtGrpID.Text.Trim <> "" Then
            Session("New GrpCreated") = "False"
            Me.fp_ChkAndSaveRec()

            If Session("New GrpCreated") = "True" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            End If
        ElseIf txtGrpID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Blank " & _
             "GroupID can not be saved.' ); </script>")
        End If
    End Sub
#End Region

End Class
