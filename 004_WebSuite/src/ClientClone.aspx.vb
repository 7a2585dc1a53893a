' Lets a user copy an existing client record under a new client ID from a popup window. On first
' load the page checks the session and gates the save controls on the user's add permission. It
' also caches a list of pickable clients in session under "cClientTableAjax" and prefills the
' source client box. Either save control runs fp_CreateClone, which validates the new ID and
' copies the source row with only its ID and timestamp changed. It then updates the group tables,
' logs the clone and closes the window. The cancel handlers drop the cached client list from
' session.
Imports System.Data.OleDb
Partial Class ClientClone
    Inherits System.Web.UI.Page
    
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub
    
#Region " Windows Form Designer generated code "

    'Placeholder declaration required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    '
    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    '
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' When the stored ID does not match the current session, the page writes the expiry
        ' message and Response.End stops the request, so nothing below runs for a stale session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        Page.Title = Session("Client_CustomLabel") & "&nbsp;Clone"
        If Not Page.IsPostBack Then
            'Enable allowaddnew control
            txtCloneID.Enabled = Session("AllowAddNew_Client")
            ' All three controls share one permission flag, so a user without add rights can
            ' neither type a clone ID nor submit.
            cmbSave.Enabled = Session("AllowAddNew_Client")
            lnkSave.Enabled = Session("AllowAddNew_Client")

            'Mac specific touch ups
            fp_MacSettings()

            'Add the Create Item
            fp_FillClientID()


            ' A missing or empty session value leaves the box blank, and any error while reading
            ' it is ignored so the page still loads.
            Try
                If Session("cClientID") <> "" Then
                    txtcClientID.Text = Session("cClientID")
                End If
            Catch ex As Exception

            End Try


        End If

        'Set the focus to the first item
        txtCloneID.Focus()

        'Add attributes etc
        fp_ControlAttributes()

      
    End Sub
    
    Private Sub fp_MacSettings()

        'Chrome 14 starts to use the MAC style of rendering which messes up the default sizes of controls
        'set the sizes here
        txtCloneID.Style.Add("width", "228")
        ' Both text boxes get the same fixed width.
        txtcClientID.Style.Add("width", "228")

    End Sub

    Private Sub fp_ControlAttributes()
        'All the attributes placed in FillData are
        'recreated on Postback - so keep this procedure lite!
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        ' The handler returns the result of chkEmptyTxt, so a false return cancels the postback in
        ' the browser.
        cmbSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientID')")
        lnkSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientID')")

        'Ajax txtbox
        txtcClientID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")
        ' Typing a '[' clears the whole box before GetItemsClient runs, and autocomplete is turned
        ' off so the browser's own suggestions do not cover the match list.
        txtcClientID.Attributes.Add("autocomplete", "off")

        ' Leaving the box hides the lstMatch list again.
        txtcClientID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientID')")

        'Show list form when list button is clicked
        imgListCli.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&CRul=True&reqtextbxName=txtcClientID&flts=False&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        'rollover for image button
        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ' The rollover swaps between the glowing and plain list images.
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

    End Sub

    ''' <summary>
    ''' Builds one display string per client and stores the table in session, where the cancel
    ''' handlers later remove it; any error is swallowed and leaves the session entry unchanged.
    ''' </summary>
    Private Sub fp_FillClientID()
        Dim sSQL As String
        Dim odt As DataTable
        Try

            ' SQL Server uses + with coalesce so that one null column does not null the whole
            ' string, e.g. ID C1 with no company gives "C1 |.  |. Smith |. Ann"; the other
            ' provider joins with &.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = "SELECT  Client.ClientID + ' |. ' + coalesce(ClientCompany,'') " & _
                        " + ' |. ' + coalesce(ClientLName,'') " & _
                        " + ' |. ' + coalesce(ClientFName,'') as ID "
            Else
                sSQL = "SELECT  Client.ClientID & ' |. ' & ClientCompany " & _
                        " & ' |. ' & ClientLName " & _
                        " & ' |. ' & ClientFName as ID "
            End If

            sSQL = sSQL & " FROM CLIENT "

            ' The filter applies only when employee control is not skipped, security is on, and
            ' the user is not SUPERVISOR (compared in upper case); otherwise every client is
            ' listed.
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The joins keep only clients that own at least one project listed for this user
                ' in EmployeeControl with ControlType 1; DISTINCT stops a client with several such
                ' projects from appearing twice.
                sSQL = sSQL & " INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                sSQL = sSQL & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ' The user ID is inlined as a literal, with single quotes doubled so that ab'c
                ' becomes ab''c.
                sSQL += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                sSQL = sSQL & "ON Project.ProjectID = EC2.ControlID) EC "
                sSQL = sSQL & "ON Client.ClientID = EC.ClientID "
            End If

            sSQL = sSQL & " ORDER BY Client.ClientID;"

            odt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSQL, 1, 10, Session("MaximumRecords"), True)


            Session("cClientTableAjax") = odt

        Catch ex As Exception

        Finally

        End Try
    End Sub

   
    
    ''' <summary>
    ''' Validates the target ID, reads the source client row, then inserts a copy carrying the new
    ''' ID.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim sSQL As String = String.Empty
        Dim oDaClone As OleDbDataAdapter
        Dim oDtClone As DataTable
        Dim odrClone As DataRow
        Dim oCmdbldr As OleDbCommandBuilder
        Try

            'Check for blank Employee ID
            If txtCloneID.Text.Trim + "" = "" Then
                Alert.Show("Clone to cannot be empty!", "alert")
                txtCloneID.Focus()
                Exit Sub
            End If

            'Check for duplicates and if it exists display a message box
            If ff_IsDuplicateClientID(txtCloneID.Text.Trim) Then
                txtCloneID.Focus()
                Exit Sub
            End If

            ' OleDb binds ? placeholders by position, so the "@ClientID" name given below is only
            ' a label.
            sSQL = "SELECT Client.* FROM Client" _
            & " WHERE ClientID=?;"

            oDaClone = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            oDaClone.SelectCommand.Parameters.AddWithValue("@ClientID", txtcClientID.Text)

            oDtClone = New DataTable
            ' The command builder derives the INSERT from this SELECT, which Update needs to write
            ' the added row.
            oCmdbldr = New OleDbCommandBuilder(oDaClone)
            'Fill the dataadapter using the dataset
            oDaClone.Fill(oDtClone)
            odrClone = oDtClone.NewRow

            'Copy contents to the new datarow except for the LinkID
            odrClone.ItemArray = oDtClone.Rows(0).ItemArray
            odrClone("ClientID") = txtCloneID.Text
            ' LastUpdated is stored as UTC.
            odrClone("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            oDtClone.Rows.Add(odrClone)
            ' The filled row stays Unchanged, so Update issues exactly one INSERT, for the added
            ' copy.
            oDaClone.Update(oDtClone)

            oDtClone = Nothing

            ' The script closes the popup and calls RefreshOpener on the opener, with a try/catch
            ' so a missing opener does not raise a script error.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

            'Register the status variable  in the session
            Session("NewCCloneID") = txtCloneID.Text.Trim
            'Update Group Tables
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text.Trim, "Client", Session("gs_DataProvider"), "")

            Try
                ' A logging failure is ignored so that a completed clone is not reported as
                ' failed.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "Clone", odrClone("ClientID"))
            Catch ex As Exception
            End Try

        Catch ex As IndexOutOfRangeException
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> alert('Status: Record used for Cloning is not available in the BillQuick Database. It may be deleted by another user.') </script>")
        Catch ex As Exception
            ' Backslashes are escaped first so the later quote escapes are not doubled. Line
            ' breaks become spaces because a JavaScript string literal cannot span lines, and '<'
            ' is removed so the text cannot close the script tag.
            Dim sMsg As String = ex.Message.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, " ").Replace(vbLf, " ").Replace("<", " ")
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> alert('Status: The clone could not be completed and may be incomplete. " & sMsg & "') </script>")
        Finally
            ' Finally also runs after the Exit Sub validation paths, so the clone ID box is
            ' cleared on every outcome.
            txtCloneID.Text = ""
        End Try
    End Sub
    
    ''' <summary>
    ''' Counts rows with the trimmed ID and registers the duplicate alert when any exist. Errors are
    ''' rethrown to the caller's Catch, and the command is disposed either way.
    ''' </summary>
    Private Function ff_IsDuplicateClientID(ByVal NewClientID As String) As Boolean
        Dim oCmd As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM Client WHERE ClientID=?", Session("cnGlobal"))
        oCmd.Parameters.AddWithValue("@ClientID", Trim(NewClientID))
        Try
            If oCmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("Client_CustomLabel") & " ID." & Session("Client_CustomLabel") & " ID must be a unique value.'); </script>")

                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw
        Finally
            oCmd.Dispose()
        End Try
    End Function
    
    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub
    
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Only the link button checks for a blank source ID on the server; the image button relies
        ' on the client-side check.
        If txtcClientID.Text.Trim <> "" Then
            fp_CreateClone()
        End If

    End Sub
    
    Protected Sub cmbCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbCancel.Click
        ' Drops the cached client list once the window is cancelled.
        Session.Remove("cClientTableAjax")
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCancel.Click
        Session.Remove("cClientTableAjax")
    End Sub

    Protected Sub RemoveAjaxTable()
        Session.Remove("cClientTableAjax")
        ' Unlike the cancel handlers, this also writes a script that closes the window.
        Response.Write("<script>window.close();</script>")
    End Sub
    
End Class
