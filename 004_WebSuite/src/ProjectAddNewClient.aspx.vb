' Lets a user create a new client record from a popup window. On first load it checks that the
' session is current, builds the account-manager lookup list into session state, and enables the
' Add buttons according to the user's client permissions. The OK button or link rejects blank or
' duplicate client IDs, inserts the Client row and a ClientGroupDetail row linking it to group
' 'ALL', logs the event and rebuilds the lookup list. Every OK and Cancel handler registers script
' that closes the window and asks the opener to refresh. All database work runs on the OleDb
' connection held in Session("cnGlobal"), which the commands never open themselves.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Partial Public Class ProjectAddNewClient
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Save runs first. When validation fails, fp_SaveCliRecord has already registered its reopen
    ''' script under the key 'MyWin'. A second registration with the same type and key is ignored,
    ''' so that reopen script wins and this close script is dropped.
    ''' </summary>
    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
        fp_SaveCliRecord()
        Me.txtCliID.Focus()
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    ''' <summary>
    ''' fp_ControlAttributes also adds a client-side window.close() to this button, so the browser
    ''' can close the window before this postback script is ever rendered.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    ''' <summary>
    ''' Counts Client rows with the trimmed ID, the same trimmed value the insert uses. On a match
    ''' it also registers the duplicate alert. Exceptions are rethrown to fp_SaveCliRecord, whose
    ''' own Catch turns them into its generic save-error alert.
    ''' </summary>
    Private Function ff_IsDuplicateClientID(ByVal NewClientID As String) As Boolean

        Dim dbCmd As New OleDbCommand("SELECT Count(*) FROM Client WHERE ClientID=?", CType((Session("cnGlobal")), System.Data.OleDb.OleDbConnection))
        dbCmd.Parameters.AddWithValue("@ClientID", Trim(NewClientID))

        Try
            If dbCmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Client ID. Client ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw
        Finally
            dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Builds the manager lookup table and stores it in session for the client-side autocomplete on
    ''' txtMangr.
    ''' </summary>
    Public Sub fp_PopulateCombos()
        Dim SQLStr As String
        Dim SQLFilter As String
        Dim dTable As DataTable
        Dim dRow As DataRow

        'populate Account Manager combo
        If (UCase(Session("gs_DataProvider")) = "SQL") Then
            ' On SQL Server, coalesce turns a NULL name part into an empty string, so one missing
            ' field does not blank the whole label. Employees marked IsSub are excluded. Example:
            ' E1, Smith, John with no MI or title gives 'E1 |. Smith |. John |.  |. '.
            SQLStr = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID FROM Employee WHERE (IsSub = 0  OR IsSub Is NULL)  AND (Status = 'Active' OR Status Is NULL ) "
        Else
            ' On any provider other than SQL, the label is joined with & and IsSub is not
            ' filtered; only the Status condition applies.
            SQLStr = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. """ & " &  EmpTitle as ID FROM Employee WHERE (Status = 'Active' OR Status Is NULL ) "
        End If

        ' Unless the user has full project access or is SUPERVISOR, the list is cut down to the
        ' user's own employee row.
        If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            SQLStr = SQLStr + " AND EmployeeID='" & Session("gs_UserID") & "'"
        End If
        ' The EMP_FILTERS setting is placed verbatim inside IN(...), so it must already be a
        ' comma-separated list of quoted IDs.
        SQLFilter = gf_GetSettings(CType((Session("cnGlobal")), System.Data.OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
        If SQLFilter <> "" Then
            SQLStr = SQLStr & "AND EmployeeID IN(" & SQLFilter & ") "
        End If

        SQLStr = SQLStr & " ORDER BY EmployeeID;"

        dTable = gf_GetDataTable(CType((Session("cnGlobal")), System.Data.OleDb.OleDbConnection), SQLStr, 0, 10, CInt(Session("MaximumRecords")), True)


        ' Only column 0 is set on this row, which is inserted at the top so the list begins with
        ' an empty choice.
        dRow = dTable.NewRow()
        dRow.Item(0) = ""
        dTable.Rows.InsertAt(dRow, 0)
        ' This key must match the 'AddClientManagerData' argument that Page_PreRender passes to
        ' GetItems in the onkeyup handler.
        Session("AddClientManagerData") = dTable
        dTable.Dispose()
        dTable = Nothing

        dRow = Nothing
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the request here, so nothing below runs for a stale session.
        If Session("ID") <> Session.SessionID Then
            'уже не действующая сессия
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Setup runs on first load only; postbacks keep the control state and the session list
        ' already built.
        If (Not Page.IsPostBack) Then
            fp_PopulateCombos()

            Me.txtCliID.Focus()
            Me.txtCliID.Text = ""

            fp_ControlAttributes()
            fp_MacSettings()

            ' This call must come before the two Enabled assignments, because it sets
            ' AllowAddNew_Client. It can also end the response when the user lacks client access.
            fp_GetClientSecurity(Session("gs_UserID").ToString)
            cmdOk.Enabled = Session("AllowAddNew_Client")
            lnkOk.Enabled = Session("AllowAddNew_Client")
        End If
    End Sub

    Private Sub fp_SaveCliRecord()
        Try
            ' A lone apostrophe is rejected as well as blank input. The reopen script keeps a
            ' popup in front of the user after the alert.
            If Trim(txtCliID.Text) = "" Or txtCliID.Text = "'" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "Alert Message", "<script language=Javascript> alert('Client ID is required field.Please enter Client ID.'); </script>")
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>var Nwnd= window.open('../Project/ProjectAddNewClient.aspx','ProjectAddNewClient','status=0,top=300,left=200,toolbar=0,height=200,scrollbars=0,resizable=0, width=358');Nwnd.focus();</script>")
                Exit Sub
            Else
                ' On a duplicate both fields are cleared, and the same reopen script is registered
                ' under 'MyWin'.
                If (ff_IsDuplicateClientID(txtCliID.Text)) Then
                    txtCliID.Text = ""
                    txtCliCom.Text = ""
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>var Nwnd= window.open('../Project/ProjectAddNewClient.aspx','ProjectAddNewClient','status=0,top=300,left=200,toolbar=0,height=200,scrollbars=0,resizable=0, width=358');Nwnd.focus();</script>")
                    Exit Sub
                End If
            End If

            Dim SQLInsClient As String = String.Empty
            Dim SQLInsStr As String = String.Empty

            SQLInsClient = "INSERT INTO Client("

            ' Jet needs #-delimited date literals, while other providers take quoted strings.
            ' ClientSince is today's date; LastUpdated is the current UTC time with the time part
            ' included.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                SQLInsClient = SQLInsClient + "ClientSince,"
                SQLInsStr = SQLInsStr + "#" & MakeUSDATE(Date.Today, False) & "#,"
                SQLInsClient = SQLInsClient + "LastUpdated,"
                SQLInsStr = SQLInsStr + "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"
            Else
                SQLInsClient = SQLInsClient + "ClientSince,"
                SQLInsStr = SQLInsStr + "'" & MakeUSDATE(Date.Today, False) & "',"
                SQLInsClient = SQLInsClient + "LastUpdated,"
                SQLInsStr = SQLInsStr + "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
            End If

            SQLInsClient = SQLInsClient + "ClientID,"
            ' ClientID goes into the SQL as a quoted literal after gf_ValidateConstraints. Company
            ' and manager are sent as parameters instead.
            SQLInsStr += "'" & gf_ValidateConstraints(txtCliID.Text.Trim, "String") & "',"

            SQLInsClient = SQLInsClient + "ClientCompany,"
            ' A placeholder is emitted only when there is a value; an empty field writes a literal
            ' NULL.
            If txtCliCom.Text.Trim = "" Then
                SQLInsStr = SQLInsStr & " NULL, "
            Else
                SQLInsStr = SQLInsStr & "?,"
            End If

            SQLInsClient = SQLInsClient + "EmployeeID,"
            If txtMangr.Text.Trim = "" Then
                SQLInsStr = SQLInsStr & " NULL, "
            Else
                SQLInsStr = SQLInsStr & "?,"
            End If

            ' A new client starts with zero taxes, both invoice flags at 0, and Status 'Active'.
            SQLInsClient = SQLInsClient + "MainExpenseTax,"
            SQLInsStr = SQLInsStr & 0 & ","

            SQLInsClient = SQLInsClient + "MainServiceTax,"
            SQLInsStr = SQLInsStr & 0 & ","

            SQLInsClient = SQLInsClient + "Joint_Invoice,"
            SQLInsStr = SQLInsStr & "" & 0 & ","

            SQLInsClient = SQLInsClient + "Email_Invoice,"
            SQLInsStr = SQLInsStr & "" & 0 & ","

            SQLInsClient = SQLInsClient + "Status"

            SQLInsStr = SQLInsStr & "'Active'"

            SQLInsClient = SQLInsClient + ") VALUES(" + SQLInsStr + ");"

            Dim dbCmd As New OleDbCommand(SQLInsClient, CType((Session("cnGlobal")), System.Data.OleDb.OleDbConnection))
            ' OleDb binds parameters by position, so they must be added in placeholder order.
            ' Example: an empty company and manager E1 give one ? in the EmployeeID slot and a
            ' single EmployeeID parameter.
            If txtCliCom.Text.Trim <> "" Then
                dbCmd.Parameters.AddWithValue("@ClientCompany", txtCliCom.Text.Trim)
            End If
            If txtMangr.Text.Trim <> "" Then
                dbCmd.Parameters.AddWithValue("@EmployeeID", txtMangr.Text.Trim)
            End If

            Try
                dbCmd.ExecuteNonQuery()
            Finally
                dbCmd.Dispose()
            End Try

            Dim SQLStr As String = String.Empty
            Dim cgdguid As Guid

            ' A fresh GUID string keys the group-membership row. Its ClientID must equal the
            ' trimmed ID just inserted into Client.
            cgdguid = Guid.NewGuid

            SQLStr = "INSERT INTO ClientGroupDetail(CGDetailID, ClientID, CGID) VALUES(? , ?,'ALL');"

            Dim cmd1 As New OleDbCommand(SQLStr, CType((Session("cnGlobal")), System.Data.OleDb.OleDbConnection))
            cmd1.Parameters.AddWithValue("@CGDetailID", cgdguid.ToString)
            cmd1.Parameters.AddWithValue("@ClientID", txtCliID.Text.Trim.ToString)

            ' The two inserts are separate commands. If this one fails, the Client row stays in
            ' place and the Catch below shows the generic alert.
            Try
                cmd1.ExecuteNonQuery()
            Finally
                cmd1.Dispose()
            End Try
            ' The log entry is written only after both inserts succeed.
            WriteToEventLogFile(System.Web.HttpContext.Current.Session("gs_UserID").ToString, "Client", "New", Me.txtCliID.Text.Trim)

            txtCliID.Text = ""
            txtCliCom.Text = ""

            ' Rebuilds the session lookup list after a successful save.
            fp_PopulateCombos()

        Catch ex As Exception
            ' Any failure, including one raised by the duplicate check, ends up as this one alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as cmdOk_Click for the link version of the button.
    ''' </summary>
    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click
        fp_SaveCliRecord()
        Me.txtCliID.Focus()
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    ''' <summary>
    ''' Help opens the static help page; Cancel closes the window in the browser without waiting for
    ''' a postback.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuiteHelp/add_new_client.htm');Nwnd.focus();")
        lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuiteHelp/add_new_client.htm');Nwnd.focus();")
        cmdCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
    End Sub

    ''' <summary>
    ''' Runs on every request, so the labels always use the session's custom term for a client.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Me.Label27.Text = Session("Client_CustomLabel") & " ID:"
        Me.Label29.Text = Session("Client_CustomLabel") & " Mgr:"
        Me.Label22.Text = "Please enter the following information to create a new " & Session("Client_CustomLabel") & ", Other settings for the " & Session("Client_CustomLabel") & " can be modified later in the " & Session("Client_CustomLabel") & " screen."

        ' The list form is told to write the chosen value back into txtMangr.
        lnklistClient.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtMangr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ' Autocomplete reads the session table filled by fp_PopulateCombos; browser autocomplete
        ' is turned off so it does not cover the list.
        Me.txtMangr.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'AddClientManagerData',true)")
        Me.txtMangr.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtMangr')")
        Me.txtMangr.Attributes.Add("autocomplete", "off")
    End Sub

    Private Sub fp_MacSettings()

    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectAddNewClient), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub

    ''' <summary>
    ''' Starts with every right set to True, then narrows the rights from the stored security string
    ''' when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)
        Dim sSecurityStr As String
        Dim i As Int16, SecStr(16) As Byte, SecurityValue As Int16

        Try
            'set all permissions to true by default
            Session("AllowToUse_Client") = True
            Session("AllowUpdate_Client") = True
            Session("AllowDelete_Client") = True
            Session("AllowAddNew_Client") = True
            '
            Session("AllowGroupToUse_Client") = True
            Session("AllowGroupUpdate_Client") = True
            Session("AllowGroupDelete_Client") = True
            '
            Session("AllowAccessToAccTab_Client") = True
            Session("AllowAutoAddProject") = True
            Session("AllowClientHistory") = True
            '
            Session("giClient_SkipEmployeeControl") = True

            ' SecStr holds 17 flags, indices 0 to 16. Each "1" converts to the byte value 1.
            For i = 0 To 16
                SecStr(i) = "1"
            Next

            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then

                sSecurityStr = gf_GetSecuritySettings(6, UID, CType((Session("cnGlobal")), System.Data.OleDb.OleDbConnection), True, False)
                ' Empty fields are filled with 1. Example: "|0||1|" becomes "|0|1|1|", the Mid
                ' call strips the first and last characters to give "0|1|1", and the loop reads
                ' indices 0, 2 and 4 into SecStr(0)=0, SecStr(1)=1 and SecStr(2)=1.
                sSecurityStr = sSecurityStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(sSecurityStr, 1) = "|" Then
                    sSecurityStr = Mid(sSecurityStr, 2, sSecurityStr.Length - 2)
                End If

                ' Only one character per field is read. SecurityValue starts at 0. Fields past
                ' index 16 throw in the empty Catches and are skipped.
                For i = 0 To Len(Trim(sSecurityStr)) - 1 Step 2
                    Try
                        SecStr(SecurityValue) = "1"
                    Catch
                    End Try

                    Try
                        SecStr(SecurityValue) = sSecurityStr.Substring(i, 1)
                    Catch
                    End Try

                    SecurityValue = SecurityValue + 1
                Next

                ' With index 0 at zero, the user is refused and the response ends here.
                If SecStr(0) = 0 Then
                    Session("AllowToUse_Client") = False
                End If

                If Session("AllowToUse_Client") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                ' Indices 1 to 3 control update, delete and add; 4 to 6 control the group rights;
                ' 12 to 14 control the accounting tab, auto-add project and history.
                If SecStr(1) = 0 Then Session("AllowUpdate_Client") = False
                If SecStr(2) = 0 Then Session("AllowDelete_Client") = False
                If SecStr(3) = 0 Then Session("AllowAddNew_Client") = False
                '
                If SecStr(4) = 0 Then Session("AllowGroupToUse_Client") = False
                If SecStr(5) = 0 Then Session("AllowGroupUpdate_Client") = False
                If SecStr(6) = 0 Then Session("AllowGroupDelete_Client") = False
                '
                If SecStr(12) = 0 Then Session("AllowAccessToAccTab_Client") = False
                If SecStr(13) = 0 Then Session("AllowAutoAddProject") = False
                If SecStr(14) = 0 Then Session("AllowClientHistory") = False

                ' With fewer than 5 paid users, SkipEmployeeControl is forced on; otherwise it
                ' comes from index 15.
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giClient_SkipEmployeeControl") = True
                Else
                    Session("giClient_SkipEmployeeControl") = (SecStr(15) <> 0)
                End If
            End If

        Catch ex As Exception
            ' On any error every right except SkipEmployeeControl is set to False, so Page_Load
            ' then disables both OK controls.
            Session("AllowToUse_Client") = False
            Session("AllowUpdate_Client") = False
            Session("AllowDelete_Client") = False
            Session("AllowAddNew_Client") = False
            '
            Session("AllowGroupToUse_Client") = False
            Session("AllowGroupUpdate_Client") = False
            Session("AllowGroupDelete_Client") = False
            '
            Session("AllowAccessToAccTab_Client") = False
            Session("AllowAutoAddProject") = False
            Session("AllowClientHistory") = False
        End Try
    End Sub
End Class
