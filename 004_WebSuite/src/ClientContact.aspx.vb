' Lists, adds, edits, deletes and prints the contact records of one client, chosen from the query
' string, the first active client, or the client ID box. Page_Load stops the response when the
' session or module permission check fails. On the first request it reads per-user security into
' Session flags, builds the grid query, and either loads the first contact into the edit panel or
' opens a blank new-contact form. Most state shared between postbacks lives in Session:
' "MainClientID" picks the client, and "ClientConMode" ("New", "Edit" or empty) decides which
' buttons are enabled. "fs_ClieConSelect", "fs_ClieConWhere" and "fs_ClieConOrderBy" are joined
' into "fs_CliesConSQL", which paging, sorting and search run again. HideControls switches between
' the grid and the edit panel through CSS display, and Page_PreRender then adds the client-side
' script attributes and shows Save or Update according to which one is enabled.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Globalization
Imports System.Math
Imports System.Security.Principal
Imports System.Drawing
Imports System.Web.UI.HtmlControls

Partial Public Class Client_ClientContact
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the page of contact rows most recently bound to the grid. Populate, paging, sort and
    ''' find each reassign it before BindGrid. fp_FillClientIDS and fp_SaveRecord declare a local dt
    ''' that hides this field.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Set only on the first, non-postback request. ASP.NET builds a new page object for every
    ''' request, so on postbacks this stays 0 when fp_PopulateClientGrid passes it to
    ''' gf_GetDataTable.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Created again on every request in Page_Init and bound to the three custom text boxes.
    ''' fp_SaveRecord and fp_Update use it to validate those boxes, and Page_PreRender uses it to
    ''' render them.
    ''' </summary>
    Dim objCustomUIClientContact As clsCustomFields

#Region "Page Events"
    ''' <summary>
    ''' Runs before Page_Load, so the custom-field helper already exists when any load step, event
    ''' handler or PreRender touches it.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        ' Set to 3 to match the three text boxes handed to the helper on the next lines.
        gi_CustomCount = 3
        objCustomUIClientContact = New clsCustomFields()
        objCustomUIClientContact.CustomTextBoxes = New TextBox() {TxtOther1, TxtOther2, TxtOther3}
        objCustomUIClientContact.CustomModuleID = "Client Contact"
        ' Copies the postback flag into the helper, so that it can tell a first render from a
        ' postback.
        objCustomUIClientContact.IsPagePostBack = Page.IsPostBack

    End Sub

#End Region
    ''' <summary>
    ''' Order matters here: the session and permission gates come first, then the first-load setup,
    ''' then the panel loaders that run on every request. The closing New-mode check comes last so
    ''' that it overrides earlier button settings.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Continues only when the stored "ID" equals the current SessionID. For example, a fresh
        ' session with no "ID" fails this test. Response.End stops the rest of the page from
        ' running.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Blocks the whole page when the client module flag in Session is False, before any data
        ' is read.
        If Session("MainSecurity_CLIENT") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Defaults the page caption to "Client Contact" when no custom label is stored. Appending
        ' "" turns a stored object into a string.
        Session("ClientCon_CustomLabel") = IIf(IsNothing(Session("ClientCon_CustomLabel")), "Client Contact", Session("ClientCon_CustomLabel") & "")
        Page.Title = Session("ClientCon_CustomLabel")

        ' First request only. The rows dropdown is filled before any grid query, because
        ' fp_PopulateClientGrid reads its value as the page size. Security runs before its UI step
        ' because the UI step reads the Session flags that security sets.
        If Not (Page.IsPostBack) Then
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_CheckClientsExist()
            Session("ParentPage") = Nothing
            ' Fills the AllowToUse, AllowUpdate, AllowDelete and AllowAddNew Session flags and the
            ' employee-control skip flag. Nearly every button toggle below reads these flags.
            fp_GetClientSecurity(Session("gs_UserID").ToString()) '<-------- SECURITY FOR Clientt
            fp_ImplementClientSecurity()
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"))
            Session("fs_ClieConLastSortOrder") = "ASC"
            fp_GetClientCustomLabel()
            ' Stores the culture's short date pattern in lower case for client script. For
            ' example, "M/d/yyyy" becomes "m/d/yyyy" here and "m/d/yy" after the next line.
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            ' Builds the grid's ORDER BY from the user's saved "CLIENTC_GRID_SORTFLD" setting,
            ' with "CliConID" as the default. gridClient_SortCommand writes that setting back, so
            ' a saved "CliConLName DESC" gives "ORDER BY CliConLName DESC".
            Session.Contents("fs_ClieConOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "CLIENTC_GRID_SORTFLD", "CliConID", True, Session("gs_UserID").ToUpper())
            fp_HideShowControls()
            fp_getSelected_ClientContacts()
            ' Starts with the grid visible and the edit panel hidden, even though the step before
            ' may already have loaded a contact into the hidden panel.
            HideControls("Hide Edit Panel")
            ' Placeholder text. FindID searches whatever text is in this box, so a value submitted
            ' unchanged is matched literally.
            txtFind.Text = "Search Item.."

            ' Opens straight onto one contact: the ID is searched through the normal Find path
            ' against the current sort field (CliConID by default). The first result row is then
            ' selected and shown through the selection handler.
            If Not Request.QueryString("ClientContactID") Is Nothing Then
                If Request.QueryString("ClientContactID") <> "" Then
                    txtFind.Text = Request.QueryString("ClientContactID")
                    cmdFind_Click(Nothing, Nothing)
                    gridClientContact.SelectedIndex = 0
                    gridClient_SelectedIndexChanged(Nothing, Nothing)
                End If
            End If
        ElseIf Session("NewCCloneConID") <> "" Then
            chkCliMainContact.Checked = False
            fp_PopulateClientGrid(gridClientContact.CurrentPageIndex, False)
            Session("NewCCloneConID") = ""
        End If

        ' The rest of Page_Load runs on every request, postbacks included, after all the
        ' first-load work.
        Session("MainImageCover") = True
        fp_ClientGeneralLoad()
        fp_ClientDetailsLoad()

        ' fp_ClientDetailsLoad has just enabled Update from the permission flag. This turns it off
        ' again whenever a new contact is being entered.
        If Session("ClientConMode") & "" = "New" Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If

    End Sub
#Region "CheckClientsExist"
    ''' <summary>
    ''' Ends the response with the no-record message when the Client table is empty. Response.End
    ''' raises a ThreadAbortException; the empty Catch sees it, but the runtime raises it again at
    ''' the end of the Catch, so the page still stops. Any other failure of the count is ignored and
    ''' loading goes on.
    ''' </summary>
    Public Sub fp_CheckClientsExist()
        Try

            If CDbl(gf_ExecuteQueryScalar("SELECT Count(*) FROM Client;", Session("cnGlobal"))) <= 0 Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_NoRecordMessage)
                Response.End()
                Exit Sub
            End If
        Catch ex As Exception


        End Try


    End Sub
#End Region

#Region "Get Selected Client"
    ''' <summary>
    ''' Chooses the client. A "cliID" in the query string wins and also sets "ParentPage", which
    ''' makes the close buttons close the window. Otherwise the first active client is used. An ID
    ''' the user may not open is blanked. The grid and edit panel are then loaded for whatever ID
    ''' remains.
    ''' </summary>
    Public Sub fp_getSelected_ClientContacts()
        'Get MainClientID From Session
        If Not Request.QueryString("cliID") Is Nothing Then
            Session("MainClientID") = Request.QueryString("cliID")
            txtcClientID.Text = Session("MainClientID")
            Session("ParentPage") = "client.aspx"
        Else
            Session("MainClientID") = ff_GetFirstClientID()
        End If
        ' An empty or refused ID leaves "MainClientID" empty. fp_SetGridRecs then finds no
        ' contacts and fp_CheckMode opens a blank new form.
        If Not ff_IsClientAllowed(Session("MainClientID") & "") Then
            Session("MainClientID") = ""
            txtcClientID.Text = ""
        End If
        fp_SetGridRecs()
    End Sub
#End Region

#Region "Client Allowed"
    'A user under employee control may open only the clients of the projects they control.
    Private Function ff_IsClientAllowed(ByVal pClientID As String) As Boolean
        ' Returns True at once unless all three hold: employee control is not skipped, security is
        ' on, and the user is not SUPERVISOR. The same three-part test guards the joins in
        ' fp_FillClientIDS.
        If Not (Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR") Then Return True
        Try
            ' OleDb binds "?" markers by position, not by name. The parameters must be added in
            ' the order EmployeeID, then ClientID, whatever names they are given.
            Using cmdAllowed As New OleDb.OleDbCommand("SELECT COUNT(*) FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID WHERE EmployeeControl.ControlType = 1 AND EmployeeControl.EmployeeID = ? AND Project.ClientID = ?", Session("cnGlobal"))
                cmdAllowed.Parameters.AddWithValue("@EmployeeID", Session("gs_UserID") & "")
                cmdAllowed.Parameters.AddWithValue("@ClientID", pClientID)
                ' Allowed only when at least one project the employee controls (ControlType 1)
                ' belongs to this client. An empty client ID matches no project, and any error
                ' falls through to False below, which refuses access.
                Return cmdAllowed.ExecuteScalar() > 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region


#Region "Get FirstClient"
    ''' <summary>
    ''' Returns the ClientID from the first row of an unordered query over active clients, and also
    ''' writes it into the client ID box. It returns an empty string when there is no active client.
    ''' On an error it returns whatever lsName held at that point. No employee-control check is made
    ''' here; the caller does that.
    ''' </summary>
    Public Function ff_GetFirstClientID() As String
        Dim lsSQL As String = String.Empty
        Dim lsName As String = String.Empty

        Dim cmdGetFirstClientID As New OleDb.OleDbCommand

        Try
            cmdGetFirstClientID.Connection = Session("cnGlobal")
            lsSQL = "SELECT COUNT(*) FROM client WHERE Status <> 'Inactive';"
            cmdGetFirstClientID.CommandText = lsSQL
            ' VB's And evaluates both sides, so the count query runs twice on this line.
            If Not IsDBNull(cmdGetFirstClientID.ExecuteScalar) And cmdGetFirstClientID.ExecuteScalar() > 0 Then
                lsSQL = "SELECT ClientID FROM Client WHERE Status <> 'Inactive';"
                lsName = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                txtcClientID.Text = lsName
            Else
                lsName = ""
                Return lsName
            End If
        Catch ex As Exception
        Finally
            cmdGetFirstClientID.Dispose()
        End Try
        Return lsName
    End Function
#End Region

#Region "Set GRID RECORDS For Client Expense"
    ''' <summary>
    ''' Fills the grid first and then calls fp_CheckMode. That order matters, because
    ''' SetGridEditMode reads the grid's first row to choose the contact to load.
    ''' </summary>
    Public Sub fp_SetGridRecs()
        fp_PopulateClientGrid(gridClientContact.CurrentPageIndex)
        fp_CheckMode()
        If txtcClientID.Text <> "" Then
            txtCliConID.Focus()
        Else
            txtcClientID.Focus()
        End If
    End Sub
#End Region

#Region "Checking the Mode"
    ''' <summary>
    ''' Loads the first grid row into the edit panel when the client has any contacts, and otherwise
    ''' switches to a blank new-contact form. Single quotes in the ID are doubled, so O'Neil is sent
    ''' as O''Neil inside the literal.
    ''' </summary>
    Public Sub fp_CheckMode()
        Dim cmdCheck As New OleDb.OleDbCommand("SELECT Count(*) FROM Clientcontact WHERE ClientID='" & Replace(Session("MainClientID") & "", "'", "''") & "'", Session("cnGlobal"))

        Try
            If cmdCheck.ExecuteScalar > 0 Then
                Call SetGridEditMode()
            Else
                fp_ClickNew()
            End If

        Catch ex As Exception
        Finally
            cmdCheck.Dispose()
            cmdCheck = Nothing
        End Try
    End Sub
#End Region

#Region "Client General Load"

    ''' <summary>
    ''' Moves focus to the first field that can be edited in the current mode. It skips focus when
    ''' the hidden "HdnChkReportWinFocus" field is "1"; the Print buttons set that field in script
    ''' so the report window keeps focus. Labels and security are set on the first load only, while
    ''' button states and the client ID list are refreshed on every request.
    ''' </summary>
    Private Sub fp_ClientGeneralLoad()

        If Session("ClientConMode") & "" = "Edit" And txtCliConID.Text <> "" Then
            txtCliConID.Enabled = False
            If Request.Form("HdnChkReportWinFocus") <> "1" Then
                txtCliCo.Focus()
            End If
        Else
            If Session("ClientConMode") & "" = "New" Then
                txtCliConID.Enabled = True
                If Request.Form("HdnChkReportWinFocus") <> "1" Then
                    txtCliConID.Focus()
                End If
            End If
        End If
        If Not (Page.IsPostBack) Then
            fp_ImplementClientSecurityClientGeneral()
            fp_MacSettingsClientGeneral()
            fp_DisplayCustomLabelsClientGeneral()
        End If
        fp_HideShowControlsClientGeneral()
        fp_FillClientIDS()
    End Sub
#End Region

#Region "fill Account IDS"
    ''' <summary>
    ''' Builds the "ClientID |. Company" list of active clients, for example "C001 |. North Office",
    ''' and caches it in Session("cClientTableAjax"). The two branches differ only in the null
    ''' function: IIF(ISNULL()) when the provider is "JET", and ISNULL(x,'') otherwise.
    ''' </summary>
    Public Sub fp_FillClientIDS()
        Try

            Dim dt As DataTable
            Dim sql As String

            Try
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sql = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client "
                    ' Under employee control, the inner join keeps only clients that own at least
                    ' one project the user controls. DISTINCT stops a client with several such
                    ' projects from appearing more than once.
                    If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                        sql = sql & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        sql = sql & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        sql = sql + "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC2 "
                        sql = sql & "ON Project.ProjectID = EC2.ControlID) EC "
                        sql = sql & "ON Client.ClientID = EC.ClientID "
                    End If
                    sql = sql & " WHERE Status <> 'InActive' ORDER BY Client.ClientID;"
                Else
                    sql = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client "
                    If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                        sql = sql & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        sql = sql & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        sql = sql + "EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC2 "
                        sql = sql & "ON Project.ProjectID = EC2.ControlID) EC "
                        sql = sql & "ON Client.ClientID = EC.ClientID "
                    End If
                    sql = sql & " WHERE Status <> 'InActive' ORDER BY Client.ClientID;"
                End If

                ' A failed query is swallowed, so the Session list keeps whatever it held before.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sql, 1, 10, Session("MaximumRecords"))

                Session("cClientTableAjax") = dt
            Catch ex As Exception

            End Try

        Finally

        End Try
    End Sub
#End Region

#Region "Implement Security "
    ''' <summary>
    ''' Enables Update from the permission flag, but never while a new record is being entered,
    ''' since there is no stored row to update yet.
    ''' </summary>
    Private Sub fp_ImplementClientSecurityClientGeneral()
        cmdUpdate.Enabled = Session("AllowUpdate_ClientCon")
        lnkUpdate.Enabled = Session("AllowUpdate_ClientCon")
        If Session("ClientConMode") & "" = "New" Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
    End Sub
#End Region

#Region "MAC Settings"
    Private Sub fp_MacSettingsClientGeneral()

    End Sub
#End Region

#Region "Display Custom Labels -"
    ''' <summary>
    ''' Applies the State and Zip captions that fp_GetClientCustomLabel placed in Session earlier in
    ''' the same first load, adding a trailing colon. A blank caption leaves the label in the markup
    ''' unchanged.
    ''' </summary>
    Private Sub fp_DisplayCustomLabelsClientGeneral()
        Try

            If Trim(Session("ClientCon_CustomLabel_6") & "") <> "" Then
                lblClientState.Text = Session("ClientCon_CustomLabel_6") & ":"
            End If
            If Trim(Session("ClientCon_CustomLabel_7") & "") <> "" Then
                lblClientZip.Text = Session("ClientCon_CustomLabel_7") & ":"
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Hide Show Controls For Cleint General"
    ''' <summary>
    ''' Runs on every request. In Edit mode Save is off and Update follows its permission; in New
    ''' mode Save follows the add permission and Update is off. An empty mode leaves both as they
    ''' are.
    ''' </summary>
    Private Sub fp_HideShowControlsClientGeneral()
        Try
            If Session("ClientConMode") & "" = "Edit" Or Session("ClientConMode") & "" = "New" Then
                If Session("ClientConMode") & "" = "Edit" Then
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                    cmdUpdate.Enabled = Session("AllowUpdate_ClientCon")
                    lnkUpdate.Enabled = Session("AllowUpdate_ClientCon")
                Else
                    cmdSave.Enabled = Session("AllowAddNew_ClientCon")
                    lnkSave.Enabled = Session("AllowAddNew_ClientCon")
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If
            End If
        Catch ex As Exception


        End Try
    End Sub
#End Region

#Region " Control Attributes "

    ''' <summary>
    ''' Called from Page_PreRender on every request, so attributes match the final state after all
    ''' event handlers. Each gf_chkMask result is kept in Session under a "...Passd" key.
    ''' fp_ProcessSessionVariables reads those keys to format phone numbers, so it sees the values
    ''' stored by an earlier PreRender.
    ''' </summary>
    Private Sub fp_ControlAttributesClientGeneral()

        '******* Client General ***********
        txtMI.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtLastName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliDeptt.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliTitle.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtCliSt.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCity.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtCliState.Attributes.Add("onblur", "javascript:CleanString(this)")

        Session("CliCon_ZipPhPassd") = gf_chkMask("Client Contact", "Zip")

        ' When gf_SetMaskAttributes returns False, the box gets the checkPhoneFax keypress filter
        ' instead. The same pattern repeats for every phone and fax field below.
        If gf_SetMaskAttributes(txtCliZip, Session("CliCon_ZipPhPassd")) = False Then
            txtCliZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        Session("WorkPhPassd") = gf_chkMask("Client Contact", "Work Phone")
        If gf_SetMaskAttributes(TxtCliWork, Session("WorkPhPassd")) = False Then
            TxtCliWork.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        txtExt.Attributes.Add("onblur", "javascript:CleanString(this)")

        Session("HomePhPassd") = gf_chkMask("Client Contact", "Home Phone")
        If gf_SetMaskAttributes(txtCliHomePhone, Session("HomePhPassd")) = False Then
            txtCliHomePhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        Session("WorkFaxPassd") = gf_chkMask("Client Contact", "Work Fax")
        If gf_SetMaskAttributes(txtFax, Session("WorkFaxPassd")) = False Then
            txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        Session("MobilePhPassd") = gf_chkMask("Client Contact", "Mobile")
        If gf_SetMaskAttributes(txtCliMobile, Session("MobilePhPassd")) = False Then
            txtCliMobile.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("HomeFaxPassd") = gf_chkMask("Client Contact", "Home Fax")

        If gf_SetMaskAttributes(TxtCliHomeFax, Session("HomeFaxPassd")) = False Then
            TxtCliHomeFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        txtCliEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtCliEmail.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
        txtCliEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtCliEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")
        Session("CliCon_PagerPhPassd") = gf_chkMask("Client Contact", "Pager")

        If gf_SetMaskAttributes(TxtCliPager, Session("CliCon_PagerPhPassd")) = False Then
            TxtCliPager.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        txtCliConID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliConID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtCliMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        ' The delete confirmation is attached only while Delete is enabled. The else branch
        ' removes it from the link only, so cmdDelete keeps any onclick it already had.
        If lnkDelete.Enabled = True Then
            cmdDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected row?');")
            lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected row?');")
        Else
            lnkDelete.Attributes.Remove("onclick")
        End If


        ' Typing clears the box whenever it contains '[' before running the client lookup script.
        txtcClientID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")

        txtcClientID.Attributes.Add("autocomplete", "off")
        txtcClientID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientID')")
        ' Hidden2 is set to 1 by the list popup opened from imgListCli. When focus comes back to
        ' the box, a postback for txtcClientID is fired, so txtcClientID_TextChanged can load the
        ' client picked in the popup.
        txtcClientID.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtcClientID','');")

        ' Passes the Session employee-control skip flag as text, for example "True", so the
        ' popup's list can apply the same client restriction as this page.
        imgListCli.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtcClientID&flts=false&ShowActiveClientsOnly=yes&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

    End Sub


#End Region

#Region "MAC Settings"
    Private Sub fp_MacSettingsClientAccount()

    End Sub
#End Region

#Region "Copy Session Variables to View State"
    Private Sub fp_CopySessionVariables()
        Try

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Client Details Load"
    ''' <summary>
    ''' On the first load this re-enables Update from the permission flag, after the mode-specific
    ''' setup has already run. The New-mode check at the end of Page_Load turns it off again.
    ''' </summary>
    Private Sub fp_ClientDetailsLoad()
        Try
            If Not (Page.IsPostBack) Then
                cmdUpdate.Enabled = Session("AllowUpdate_ClientCon")
                lnkUpdate.Enabled = Session("AllowUpdate_ClientCon")
                fp_MacSettingsClientDetails()
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    Private Sub fp_MacSettingsClientDetails()

    End Sub

#Region "Get Security for Client Screen"
    ''' <summary>
    ''' Sets all permissions to allowed, then limits them only when security is on and the user is
    ''' not SUPERVISOR. The settings string is split into single-character flags in Template: slot 8
    ''' = use, 9 = update, 10 = delete, 11 = add new, 15 = employee-control skip. Any exception
    ''' turns every flag off, including the skip flag, so the client restriction then applies.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)
        'Gets Security Of Client
        Dim Template(16) As Byte 'Template Array
        Dim lsSecuritySettings As String
        Dim x, i As Short

        Try
            Session("AllowToUse_ClientCon") = True
            Session("AllowUpdate_ClientCon") = True
            Session("AllowDelete_ClientCon") = True
            Session("AllowAddNew_ClientCon") = True
            Session("giClient_SkipEmployeeControl") = True

            'Assigning Template(1)
            For i = 0 To 16
                Template(i) = 1
            Next i
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
                lsSecuritySettings = gf_GetSecuritySettings(6, UID, Session("cnGlobal"), True)
                ' An empty settings string is treated as a failure. The Catch then denies
                ' everything.
                If lsSecuritySettings = "" Then Throw New ApplicationException("The security settings could not be read.")
                ' Fills empty slots with "1". One Replace pass can leave "||" behind where empty
                ' slots sit next to each other: "|||" becomes "|1||" after the first pass and
                ' "|1|1|" after the second.
                lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' When the string starts with a pipe, Mid drops the first and the last character,
                ' which assumes a trailing pipe. For example, "|1|0|1|" becomes "1|0|1".
                If Left(lsSecuritySettings, 1) = "|" Then
                    lsSecuritySettings = Mid(lsSecuritySettings, 2, lsSecuritySettings.Length - 2)
                End If
                ' Reads every second character, so each flag must be one character wide. For
                ' "1|0|1", i = 0, 2, 4 gives Template(0) = 1, Template(1) = 0 and Template(2) = 1.
                For i = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                    Try
                        ' Template has 17 slots, 0 to 16. Past slot 16 both assignments throw and
                        ' are swallowed, so extra flags are ignored. A character that is not a
                        ' digit leaves the slot at 1.
                        Template(x) = 1
                    Catch ex As Exception
                    End Try
                    Try
                        Template(x) = CByte(lsSecuritySettings.Substring(i, 1))
                    Catch ex As Exception
                    End Try
                    x = x + 1
                Next

                'Checking for Access
                If Template(8) = 0 Then Session("AllowToUse_ClientCon") = False

                ' Response.End inside this Try raises a ThreadAbortException. The Catch below
                ' still runs and sets all flags False before the runtime raises the abort again.
                If Session("AllowToUse_ClientCon") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                'Checking Update Security
                If Template(9) = 0 Then Session("AllowUpdate_ClientCon") = False


                'Checking Delete Security
                If Template(10) = 0 Then Session("AllowDelete_ClientCon") = False

                'Checking Add New Security
                If Template(11) = 0 Then Session("AllowAddNew_ClientCon") = False

                ' With fewer than five paid users, employee control is always skipped whatever
                ' slot 15 says.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giClient_SkipEmployeeControl") = True
                Else
                    Session("giClient_SkipEmployeeControl") = Template(15) <> 0
                End If

            End If
        Catch ex As Exception
            Session("AllowToUse_ClientCon") = False
            Session("AllowUpdate_ClientCon") = False
            Session("AllowDelete_ClientCon") = False
            Session("AllowAddNew_ClientCon") = False
            Session("giClient_SkipEmployeeControl") = False
        End Try
    End Sub
#End Region

#Region "Implement Security"
    ''' <summary>
    ''' Sets the New, Save, Delete and Clone buttons from the permission flags. Later mode handlers
    ''' may change Save again.
    ''' </summary>
    Private Sub fp_ImplementClientSecurity()
        Try
            cmdNew.Enabled = Session("AllowAddNew_ClientCon")
            lnkNew.Enabled = Session("AllowAddNew_ClientCon")
            cmdSave.Enabled = Session("AllowAddNew_ClientCon")
            lnkSave.Enabled = Session("AllowAddNew_ClientCon")
            cmdDelete.Enabled = Session("AllowDelete_ClientCon")
            lnkDelete.Enabled = Session("AllowDelete_ClientCon")
            cmdClone.Enabled = Session("AllowAddNew_ClientCon")
            lnkClone.Enabled = Session("AllowAddNew_ClientCon")

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Get CustomLabels "

    ''' <summary>
    ''' Puts defaults into ViewState ("Custom1:" to "Custom3:", type "String") and into Session
    ''' ("State", "Zip"). It then replaces them with captions from the CustomLabel rows for 'Client
    ''' Contact'. Field names are matched in upper case, so "Zip Label" matches "ZIP LABEL".
    ''' </summary>
    Private Sub fp_GetClientCustomLabel()

        Dim sSQL As String
        Dim cmdCustomLabel As OleDb.OleDbCommand
        Dim drCustomLabel As OleDb.OleDbDataReader = Nothing
        cmdCustomLabel = Nothing
        sSQL = String.Empty

        Try

            ViewState("ClientCon_CustomLabel_Other1") = "Custom1:"
            ViewState("ClientCon_CustomLabel_Other2") = "Custom2:"
            ViewState("ClientCon_CustomLabel_Other3") = "Custom3:"
            ViewState("Other1TypeClientCon") = "String"
            ViewState("Other2TypeClientCon") = "String"
            ViewState("Other3TypeClientCon") = "String"


            If Session("Client_CustomLabel") & "" <> "" Then
                LbLClient.Text = Session("Client_CustomLabel") & " ID:"

            End If
            If Session("CompanyCustomLabel") & "" <> "" Then
                lblCompany.Text = Session("CompanyCustomLabel") & ":"
                ' Column 3 of the grid is the company column; its header takes the same custom
                ' company caption.
                gridClientContact.Columns(3).HeaderText = CType(Session("CompanyCustomLabel"), String)
            End If

            Session("ClientCon_CustomLabel_6") = "State"
            Session("ClientCon_CustomLabel_7") = "Zip"

            sSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType" & " FROM CustomLabel WHERE cTableName = 'Client Contact'"

            cmdCustomLabel = New OleDb.OleDbCommand(sSQL, Session("cnGlobal"))
            Try

                drCustomLabel = cmdCustomLabel.ExecuteReader()

                While drCustomLabel.Read


                    ' A null caption keeps the default, but the type is always overwritten. A null
                    ' type becomes "" because of the appended "".
                    Select Case (CType(drCustomLabel("cFieldName"), String)).ToUpper
                        Case "STATE LABEL"
                            If Not (IsDBNull(drCustomLabel("cFieldCaption"))) Then
                                Session("ClientCon_CustomLabel_6") = drCustomLabel("cFieldCaption")
                            End If
                        Case "ZIP LABEL"
                            If Not (IsDBNull(drCustomLabel("cFieldCaption"))) Then
                                Session("ClientCon_CustomLabel_7") = drCustomLabel("cFieldCaption")
                            End If
                        Case "OTHER1"
                            If Not (IsDBNull(drCustomLabel("cFieldCaption"))) Then
                                ViewState("ClientCon_CustomLabel_Other1") = drCustomLabel("cFieldCaption")
                            End If
                            ViewState("Other1TypeClientCon") = drCustomLabel("cFieldType") & ""
                        Case "OTHER2"
                            If Not (IsDBNull(drCustomLabel("cFieldCaption"))) Then
                                ViewState("ClientCon_CustomLabel_Other2") = drCustomLabel("cFieldCaption")
                            End If
                            ViewState("Other2TypeClientCon") = drCustomLabel("cFieldType") & ""
                        Case "OTHER3"
                            If Not (IsDBNull(drCustomLabel("cFieldCaption"))) Then
                                ViewState("ClientCon_CustomLabel_Other3") = drCustomLabel("cFieldCaption")
                            End If
                            ViewState("Other3TypeClientCon") = drCustomLabel("cFieldType") & ""
                    End Select
                End While
                ' Set only after every row has been read. An error while reading skips these lines
                ' and leaves the labels as they are in the markup.
                Lbl1Other1.Text = ViewState("ClientCon_CustomLabel_Other1")
                Lbl1Other2.Text = ViewState("ClientCon_CustomLabel_Other2")
                Lbl1Other3.Text = ViewState("ClientCon_CustomLabel_Other3")

            Catch ex As Exception

            Finally

                ' The reader is closed before its command is disposed. The reader is null when
                ' ExecuteReader itself failed.
                If drCustomLabel IsNot Nothing Then drCustomLabel.Close()
                drCustomLabel = Nothing
                cmdCustomLabel.Dispose()
                cmdCustomLabel = Nothing
                sSQL = Nothing

            End Try

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Hide Show Controls"
    ''' <summary>
    ''' Starts the first load with Save and Update both off. fp_CheckMode later turns one of them on
    ''' through SetGridEditMode or fp_ClickNew.
    ''' </summary>
    Private Sub fp_HideShowControls()

        Try

            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdClone.Enabled = Session("AllowAddNew_ClientCon")
            lnkClone.Enabled = Session("AllowAddNew_ClientCon")
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region " Control Attributes "

    ''' <summary>
    ''' Runs in PreRender after all event handlers. The clone popup script and the main-contact
    ''' check box are active only when the final mode is "Edit". A missing mode compares as an empty
    ''' string, so the else branches apply.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        '******* Client Contact ***********
        If Session("ClientConMode") = "Edit" Then
            lnkClone.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Client/ClientContactClone.aspx','ClientContactClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362'); Nwnd.focus();")
            cmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContactClone.aspx','ClientContactClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362'); Nwnd.focus();return false;")
        Else
            lnkClone.Attributes.Remove("href")
            cmdClone.Attributes.Remove("onclick")
        End If
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/client_contact_list.htm',false);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/client_contact_list.htm',false)")
        cmdEditHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Client_Contact_Details.htm',false);return false;")
        lnkEditHelp.Attributes.Add("href", "javascript:DisplayHelp('/Client_Contact_Details.htm',false)")
        txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtFind.ForeColor = Color.LightGray
        ' Marks the next postback as a print request, so fp_ClientGeneralLoad does not move focus
        ' away from the report window.
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('HdnChkReportWinFocus').value=1;")
        lnkPrint.Attributes.Add("onclick", "javascript: document.getElementById('HdnChkReportWinFocus').value=1;")

        If Session("ClientConMode") = "Edit" Then
            chkCliMainContact.Attributes.Add("onclick", "javascript:chkclientContactIsMain()")
            chkCliMainContact.Enabled = True
        Else
            chkCliMainContact.Attributes.Remove("onclick")
            chkCliMainContact.Enabled = False
        End If

        ' The time-stamp button inserts into the memo box using the Session date-time pattern,
        ' which is written into the script literal.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtCliMemo','" & Session("ShortDateTimePattern") & "');")
    End Sub

#End Region

#Region "Populate Client Grid"
    ''' <summary>
    ''' Counts the selected client's contacts, stores that count as the grid's VirtualItemCount,
    ''' then fetches one page. The base SELECT and full query are saved in Session for paging and
    ''' sorting. The Find WHERE is not part of the query built here, so any refresh through this
    ''' method drops an active search.
    ''' </summary>
    Public Sub fp_PopulateClientGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        Dim ds As New DataSet
        Dim sOrderBy As String
        Dim cmdGrid As OleDb.OleDbCommand
        Dim TotalRecords As Integer
        Dim lsSQL As String
        Try
            'Getting the Total Record
            If PageNumber = 0 Then
                gridClientContact.CurrentPageIndex = 0
            Else
                gridClientContact.CurrentPageIndex = PageNumber
            End If

            ' The page size comes from the rows dropdown, which must already be filled. On the
            ' first load, Page_Load fills it before any call that reaches here.
            gridClientContact.PageSize = ddRows.SelectedValue

            cmdGrid = New OleDb.OleDbCommand("SELECT COUNT(*) FROM ClientContact WHERE ClientID='" & Replace(Session("MainClientID") & "", "'", "''") & "';", Session("cnGlobal"))
            ' Runs the count twice. A null count is treated as 1 record.
            If Not IsDBNull(cmdGrid.ExecuteScalar) Then
                TotalRecords = cmdGrid.ExecuteScalar()
            Else
                TotalRecords = 1
            End If
            cmdGrid.Dispose()
            'Assigning Total to Grid Count
            gridClientContact.VirtualItemCount = TotalRecords
            ' With no contacts the grid stays visible but disabled, so its header still shows.
            If TotalRecords > 0 Then
                gridClientContact.Visible = True
                gridClientContact.Enabled = True
            Else
                gridClientContact.Enabled = False
                gridClientContact.Visible = True
            End If

            'Creating SELECT SQL
            lsSQL = "SELECT Clientcontact.CliConID,Clientcontact.CliConCompany,Clientcontact.CliconFName,Clientcontact.CliConLName,Clientcontact.CliConMain FROM Clientcontact Where ClientID = '" & Replace(Session("MainClientID") & "", "'", "''") & "'"

            Session("fs_ClieConSelect") = lsSQL

            'Creating Order by SQL
            If Session("fs_ClieConOrderBy") <> "" Then
                sOrderBy = Session("fs_ClieConOrderBy")
            Else
                sOrderBy = " ORDER BY LastUpdated DESC"
            End If

            ' Full query saved for gridClient_PageIndexChanged, gridClient_SortCommand and FindID,
            ' which run it again for other pages or orders.
            Session("fs_CliesConSQL") = lsSQL & sOrderBy & ";"

            'Fill the DataTable
            If NotAllRows Then
                ' NotAllRows only decides whether the extra False argument is passed to
                ' gf_GetDataTable. The update handlers pass True to take this branch.
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_CliesConSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            Else
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_CliesConSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords)
            End If


            'Binding the Grid
            BindGrid(gridClientContact, dt)

        Catch ex As Exception
        Finally
            lsSQL = Nothing
            sOrderBy = Nothing
            TotalRecords = Nothing
            ds.Dispose()
            ds = Nothing
        End Try
    End Sub
#End Region

#Region "Hide Show Controls"
    ''' <summary>
    ''' Switches between the two layouts through inline CSS display. "Hide Edit Panel" shows the
    ''' grid and action strip; "Hide Grid" shows the edit panel. The mode is compared trimmed and
    ''' upper-cased, so "hide grid" works, and any other string changes nothing. Page_PreRender and
    ''' ff_RequiredFieldsExists read the display values set here.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Dim sMode As String

        sMode = pMode.Trim.ToUpper

        If sMode = "Hide Edit Panel".Trim.ToUpper Then
            ClientGeneral.Style.Add("display", "none")
            pnlBottom.Style.Add("display", "none")
            pnlactionstrip.Style.Add("display", "block")
            gridClientContact.Style.Add("display", "block")
        ElseIf sMode = "Hide Grid".Trim.ToUpper Then
            'Show Edit Panel Hide Grid
            ClientGeneral.Style.Add("display", "block")
            ClientGeneral.Style.Add("top", "70px")
            pnlBottom.Style.Add("display", "block")
            pnlBottom.Style.Add("top", "0px")

            ' The link-file, next and previous buttons appear only for an existing contact.
            ' ViewState mode must therefore be set before this call, as each caller does.
            If ViewState("Clicontact_mode") = "Edit" Then
                cmdLinkFile.Visible = True
                lnkAttachFiles.Visible = True
                cmdNext.Visible = True
                lnkNext.Visible = True
                cmdPrevious.Visible = True
                lnkPrevious.Visible = True
            Else
                cmdLinkFile.Visible = False
                lnkAttachFiles.Visible = False
                cmdNext.Visible = False
                lnkNext.Visible = False
                cmdPrevious.Visible = False
                lnkPrevious.Visible = False
            End If

            pnlactionstrip.Style.Add("display", "none")
            gridClientContact.Style.Add("display", "none")

        End If

    End Sub
#End Region

#Region "Grid Handling"
    ''' <summary>
    ''' Sets tooltips on header cells 2 to 5. Cell 1 of each data row is the one the other handlers
    ''' read as the contact ID.
    ''' </summary>
    Private Sub gridClientContact_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClientContact.ItemCreated
        If e.Item.ItemType = ListItemType.Header Then
            e.Item.Cells(2).ToolTip = Session("ClientCon_CustomLabel") & " " & "ID"
            e.Item.Cells(3).ToolTip = "Company"
            e.Item.Cells(4).ToolTip = "Last Name"
            e.Item.Cells(5).ToolTip = "First Name"
        End If
    End Sub

    ''' <summary>
    ''' Enables each row's delete button only when the row has a contact ID and the user may delete.
    ''' DataGrid renders an empty cell as "&amp;nbsp;", so that is removed before testing for blank.
    ''' </summary>
    Protected Sub gridClient_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridClientContact.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.SelectedItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If e.Item.Cells(1).Text.Replace("&nbsp;", "").Trim <> "" Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this Contact?');")
            Else
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
            End If
            If Not Session("AllowDelete_ClientCon") Then
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If
    End Sub
#End Region

#Region "Grid Paging"
    ''' <summary>
    ''' Runs the stored query again for the new page, then loads that page's first row into the edit
    ''' panel through SetGridEditMode. This path reads MaximumRecords from Session, not the
    ''' fs_MaxRecords field.
    ''' </summary>
    Private Sub gridClient_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridClientContact.PageIndexChanged
        Try
            'Setting The Current Page and Populating the Page

            gridClientContact.CurrentPageIndex = e.NewPageIndex
            Session("clieCon_PageNumber") = e.NewPageIndex

            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_CliesConSQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)

            BindGrid(gridClientContact, dt)
            SetGridEditMode()
        Catch ex As Exception
        End Try
    End Sub
#End Region


#Region "Records Per Page"
    ''' <summary>
    ''' A new page size resets to page 0 and refills the grid, then SetGridEditMode selects row 0.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try

            gridClientContact.CurrentPageIndex = 0
            gridClientContact.PageSize = ddRows.SelectedValue

            fp_PopulateClientGrid(gridClientContact.CurrentPageIndex)
            gridClientContact.SelectedIndex = -1
            Call SetGridEditMode()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Grid Sorting"
    ''' <summary>
    ''' Clicking the same column again flips between ASC and DESC; a new column always starts ASC.
    ''' For example, two clicks on CliConLName give "CliConLName ASC" and then "CliConLName DESC".
    ''' The find box caption follows the sort field, because FindID searches that column.
    ''' </summary>
    Private Sub gridClient_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridClientContact.SortCommand
        Try
            Dim SortExpression As String

            If Session("fs_ClieConLastSortField") = e.SortExpression.ToString Then
                If Session("fs_ClieConLastSortOrder") = "ASC" Then
                    SortExpression = e.SortExpression.ToString & " DESC"
                    Session("fs_ClieConLastSortOrder") = "DESC"
                Else
                    SortExpression = e.SortExpression.ToString & " ASC"
                    Session("fs_ClieConLastSortOrder") = "ASC"
                End If
            Else
                SortExpression = e.SortExpression.ToString & " ASC"
                Session("fs_ClieConLastSortOrder") = "ASC"
            End If
            Session("ClieConSortField") = e.SortExpression.ToString
            'Setting the Search Textbox Text functionality
            Select Case Session("ClieConSortField")
                Case "CliConCompany"
                    txtFind.Text = "Search Company"
                Case "CliConLName"
                    txtFind.Text = "Search Last Name"
                Case "CliConFName"
                    txtFind.Text = "Search First Name"
                Case Else
                    'Setting the Search Textbox Text functionality
                    txtFind.Text = "Search ID"
            End Select
            'Creating the SQL
            Session("fs_ClieConOrderBy") = " ORDER BY " & SortExpression
            ' Keeps any active Find filter. When the filtered query returns no rows, it is run
            ' again without the filter.
            Session("fs_CliesConSQL") = Session("fs_ClieConSelect") & Session("fs_ClieConWhere") & Session("fs_ClieConOrderBy") & ";"
            'Filling the Datatable
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_CliesConSQL"), gridClientContact.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            If dt.Rows.Count = 0 Then
                Session("fs_CliesConSQL") = Session("fs_ClieConSelect") & Session("fs_ClieConOrderBy") & ";"
                dt = Nothing
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_CliesConSQL"), gridClientContact.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
            End If
            'Binding the Grid
            BindGrid(gridClientContact, dt)
            Session("fs_ClieConLastSortField") = e.SortExpression.ToString
            gridClientContact.SelectedIndex = -1
            ' Saves the sort as the user's default. Page_Load reads it back into the ORDER BY on
            ' the next first load.
            Call gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "CLIENTC_GRID_SORTFLD", SortExpression, True, Session("gs_UserID").ToUpper())
            SetGridEditMode()
        Catch ex As Exception
        End Try
        ' Outside the Try, so the mode is cleared even when sorting fails, after SetGridEditMode
        ' has loaded the first row.
        Session("ClientConMode") = ""
    End Sub
#End Region

    Protected Sub gridClientContact_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridClientContact.DeleteCommand
        ' Deletes the contact whose ID is in cell 1 of the clicked row, not the one loaded in the
        ' edit panel.
        fp_DeleteCP(e.Item.Cells(1).Text)
    End Sub

    ''' <summary>
    ''' Does nothing without a client ID. ViewState mode is set to Edit before HideControls runs, so
    ''' the link-file and navigation buttons show.
    ''' </summary>
    Private Sub gridClient_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridClientContact.SelectedIndexChanged
        If (ff_RequiredFieldsExists() = False) Then
            Exit Sub
        End If
        ViewState("Clicontact_mode") = "Edit"
        fp_UpdateMode(gridClientContact.SelectedItem.Cells(1).Text)
        HideControls("Hide Grid")
        ' Screen code 15 is also the Type that fp_AttachFiles passes to the attachment window. It
        ' must match for the link count tooltip to agree with that window.
        Dim screenCodeForLinkFile As Integer = 15
        Dim id As String = gridClientContact.SelectedItem.Cells(1).Text.Trim

        Dim linkCounts As Integer = 0
        Dim tips As String = gf_GetLinkFilesCount(screenCodeForLinkFile, id, linkCounts)

        cmdLinkFile.ToolTip = tips
        lnkAttachFiles.ToolTip = tips

    End Sub

    ''' <summary>
    ''' Enables the buttons for editing a stored contact, shows the edit panel and loads the contact
    ''' by ID. fp_ProcessSessionVariables switches the mode to Edit when the row is found.
    ''' </summary>
    Private Sub fp_UpdateMode(ByVal pClientID As String)

        Try
            '--------- Button
            cmdDelete.Enabled = Session("AllowDelete_ClientCon")
            lnkDelete.Enabled = Session("AllowDelete_ClientCon")
            cmdClone.Enabled = Session("AllowAddNew_ClientCon")
            lnkClone.Enabled = Session("AllowAddNew_ClientCon")
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdNew.Enabled = Session("AllowAddNew_ClientCon")
            lnkNew.Enabled = Session("AllowAddNew_ClientCon")
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = Session("AllowUpdate_ClientCon")
            lnkUpdate.Enabled = Session("AllowUpdate_ClientCon")
            HideControls("Hide Grid")
            Dim lsCliID As String
            lsCliID = pClientID
            ' The mode is cleared before loading, so fp_ProcessSessionVariables does not also run
            ' its New-mode copy of the client's address.
            Session("ClientConMode") = ""
            fp_ProcessSessionVariables(True, True, lsCliID)
            Try

            Catch ex As Exception
            End Try

            txtCliConID.Enabled = False
            txtCliCo.Focus()
        Catch ex As Exception
        End Try
    End Sub

#Region "Select SET GRID EDIT mode"
    ''' <summary>
    ''' Returns the row index whose cell 1 equals CliID, or 0 when no row matches. grdpagesize must
    ''' not be larger than the rows on the page, since Items(i) is read for each index up to
    ''' grdpagesize - 1.
    ''' </summary>
    Public Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal CliID As String) As Integer
        Dim i As Integer = 0
        For i = 0 To grdpagesize - 1
            If CliID = gridClientContact.Items(i).Cells(1).Text Then
                fp_setSelectedIndex = i
                Exit For
            End If
        Next
    End Function
#End Region

#Region "New Mode Insertion"

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ViewState("Clicontact_mode") = "New"
        fp_ClickNew()
        HideControls("Hide Grid")

    End Sub

    ''' <summary>
    ''' Switches to a blank new-contact form. The mode is set to "New" before
    ''' fp_ProcessSessionVariables so that it fills company and address from the client named in the
    ''' client ID box.
    ''' </summary>
    Private Sub fp_ClickNew()

        Try

            '--------- Button
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdSave.Enabled = Session("AllowAddNew_ClientCon")
            lnkSave.Enabled = Session("AllowAddNew_ClientCon")
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdClone.Enabled = False
            lnkClone.Enabled = False
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            Session("ClientConMode") = "New"

            ' With a blank client ID box no query text is built. The read then fails inside
            ' fp_ProcessSessionVariables, and only the control clearing takes effect.
            fp_ProcessSessionVariables(True)


            'Added to clear screen of any old data
            Session("mClientID") = ""

            txtCliConID.Enabled = True
            If txtcClientID.Text <> "" Then
                txtCliConID.Focus()
            Else
                txtcClientID.Focus()
            End If

            ' Clearing the grid selection means that next and previous start again from the first
            ' row.
            gridClientContact.SelectedIndex = -1
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Navigation"
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ViewState("Clicontact_mode") = "New"
        fp_ClickNew()

        HideControls("Hide Grid")
    End Sub

    ''' <summary>
    ''' Registers the LogoutNavigator script for the browser.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing
        Me.MaintainScrollPositionOnPostBack = False
        Me.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
#End Region

#Region "Kill Sub"
    Private Sub fp_KillSessionVariables()
    End Sub
#End Region

#Region "Deleting Row"
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        ' Uses the contact last loaded into the edit panel, kept in Session("CliConID") by
        ' fp_ProcessSessionVariables.
        Call fp_DeleteCP(Session("CliConID") & "")
    End Sub

    ''' <summary>
    ''' Deletes by CliConID through gf_DeleteRecord and treats a return of 0 as success. The Finally
    ''' always calls fp_CancelCP, so the grid is refilled and its first row loaded whether or not
    ''' the delete worked.
    ''' </summary>
    Private Sub fp_DeleteCP(Optional ByVal ClientConID As String = "")
        Dim cmdDelete As OleDb.OleDbCommand
        Dim i As Int16
        Dim rc As Int16 = 0
        cmdDelete = Nothing

        Try
            rc = gf_DeleteRecord(ClientConID, "CliConID", "ClientContact", CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Try
                ' The log entry is written whatever rc is. It names Session("CliConID"), the
                ' contact in the panel, rather than the ClientConID argument.
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Client Contact", "Delete", Session("MainClientID") & ":" & Session("CliConID"))
            Catch ex As Exception
            End Try

            'Cancel will handle the control Attributes
            If rc = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                fp_PopulateClientGrid()
                gridClientContact.SelectedIndex = -1

            End If

        Catch ex As Exception
        Finally
            cmdDelete = Nothing
            rc = 0
            i = 0
            fp_CancelCP()
        End Try
    End Sub
#End Region

#Region "Cancel Row"
    ''' <summary>
    ''' Resets the action buttons, refills the grid and loads its first row. On an empty grid
    ''' SetGridEditMode fails inside its own Try and leaves the panel unchanged.
    ''' </summary>
    Public Sub fp_CancelCP()
        Try
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdClone.Enabled = True
            lnkClone.Enabled = True
            cmdNew.Enabled = Session("AllowAddNew_ClientCon")
            lnkNew.Enabled = Session("AllowAddNew_ClientCon")
            cmdCancel.Enabled = False
            lnkCancel.Enabled = False
            fp_PopulateClientGrid()
            gridClientContact.SelectedIndex = -1
            SetGridEditMode()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refills the grid without the Find filter. It loads the first contact, or opens a new form
    ''' when the client has none. The stored filter is cleared at the end, so later paging and
    ''' sorting also run unfiltered.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        fp_PopulateClientGrid()
        If gridClientContact.Items.Count > 0 Then
            SetGridEditMode()
        Else
            fp_ClickNew()
        End If
        cmdNew.Enabled = Session("AllowAddNew_ClientCon")
        lnkNew.Enabled = Session("AllowAddNew_ClientCon")
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        Session("fs_ClieConWhere") = ""
    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_PopulateClientGrid()
        If gridClientContact.Items.Count > 0 Then
            SetGridEditMode()
        Else
            fp_ClickNew()
        End If
        cmdNew.Enabled = Session("AllowAddNew_ClientCon")
        lnkNew.Enabled = Session("AllowAddNew_ClientCon")
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        Session("fs_ClieConWhere") = ""
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Call fp_DeleteCP(Session("CliConID") & "")
    End Sub
#End Region
#Region "Getting Details of Client's Address"
    Private Sub fp_GetClientsAddressDetails()

    End Sub

#End Region

#Region "process Session variables function"
''' <summary>
''' Loads either the selected client's address (New mode with a client ID) or one contact by ID
''' (pDoFlood) into the panel. When both apply, the contact query wins because it is assigned last.
''' pDoReset first blanks every field. A contact row found with a non-empty pID sets the mode to
''' Edit and fills Session("mClientID") and Session("CliConID"), which fp_Update later uses.
''' </summary>
Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        Dim cmdClientDetail As OleDb.OleDbCommand
        Dim drClientDetailsReader As OleDb.OleDbDataReader = Nothing
        cmdClientDetail = Nothing
        Dim sSQL As String = String.Empty
        Dim sClientCompanyMemo As String
        Dim sClientConMemo As String = String.Empty
        Dim sClientConMemoText As String
        sClientCompanyMemo = String.Empty
        sClientConMemoText = String.Empty
        If (pDoReset = True) Then ClearAllPanelControls()
        Try

            If Session("ClientConMode") = "New" And txtcClientID.Text <> "" Then
                sSQL = "SELECT * FROM Client WHERE ClientID = '" & txtcClientID.Text.Replace("'", "''") & "';"
            End If
            If pDoFlood = True Then
                sSQL = "SELECT * FROM ClientContact WHERE CliConID = '" & Replace(pID, "'", "''") & "';"
            End If
            cmdClientDetail = New OleDb.OleDbCommand(sSQL, Session("cnGlobal"))
            drClientDetailsReader = cmdClientDetail.ExecuteReader()

            ' No matching row enables the contact ID box for typing a new ID.
            If drClientDetailsReader.HasRows = True Then
                While drClientDetailsReader.Read
                    If Session("ClientConMode") = "New" Then
                        txtCliCo.Text = drClientDetailsReader("ClientCompany") & ""
                        txtCliSt.Text = drClientDetailsReader("ClientStreet") & ""
                        txtStreet2.Text = drClientDetailsReader("Clientstreet2") & ""
                        txtCliCity.Text = drClientDetailsReader("ClientCity") & ""
                        txtCliState.Text = drClientDetailsReader("ClientState") & ""
                        txtCliZip.Text = drClientDetailsReader("ClientZip") & ""
                    End If
                    If pDoFlood Then
                        If pID <> "" Then
                            Session("ClientConMode") = "Edit"
                            Session("mClientID") = drClientDetailsReader("ClientID") & ""
                            Session("CliConID") = drClientDetailsReader("CliConID") & ""
                            txtCliConID.Text = drClientDetailsReader("CliConID") & ""
                            txtCliCo.Text = drClientDetailsReader("CliConCompany") & ""
                            txtCliSt.Text = drClientDetailsReader("CliConStreet") & ""
                            txtStreet2.Text = drClientDetailsReader("CliConStreet2") & ""
                            txtCliCity.Text = drClientDetailsReader("CliConCity") & ""
                            txtCliState.Text = drClientDetailsReader("CliConState") & ""
                            txtCliZip.Text = gf_FormatPhoneNumber2(drClientDetailsReader("CliConZip") & "", Session("CliCon_ZipPhPassd"), "Phone")
                            txtCliDeptt.Text = drClientDetailsReader("CliConDept") & ""
                            txtCliTitle.Text = drClientDetailsReader("CliConTitle") & ""
                            TxtCliWork.Text = gf_FormatPhoneNumber2(drClientDetailsReader("CliConWPhone") & "", Session("WorkPhPassd"), "Phone")
                            txtCliMobile.Text = gf_FormatPhoneNumber2(drClientDetailsReader("CliConMobile") & "", Session("MobilePhPassd"), "Phone")
                            TxtCliHomeFax.Text = gf_FormatPhoneNumber2(drClientDetailsReader("CliConHFax") & "", Session("HomeFaxPassd"), "Phone")
                            TxtCliPager.Text = gf_FormatPhoneNumber2(drClientDetailsReader("CliConPager") & "", Session("CliCon_PagerPhPassd"), "Phone")
                            txtFax.Text = gf_FormatPhoneNumber2(drClientDetailsReader("CliConWFax") & "", Session("WorkFaxPassd"), "Phone")
                            txtCliEmail.Text = drClientDetailsReader("CliConEmail") & ""
                            ' A null CliConMain becomes "0", which converts to False. A stored -1
                            ' converts to True.
                            chkCliMainContact.Checked = IIf(IsDBNull(drClientDetailsReader("CliConMain")), "0", drClientDetailsReader("CliConMain"))
                            ' Keeps the loaded main-contact state. fp_Update uses it to decide
                            ' whether to copy this contact's details to the client row.
                            Session("IsMainContact") = chkCliMainContact.Checked
                            sClientConMemo = drClientDetailsReader("CliConMemo") & ""
                            If sClientConMemo.Length > 0 Then
                                txtCliMemo.Text = CRTF2Text(sClientConMemo)
                            End If
                            ' A salutation not in the list is added first, because setting
                            ' SelectedValue to a value missing from the list raises an error. For
                            ' a blank value, the list needs an item with the value "".
                            If drClientDetailsReader("CliConSalt") & "" <> "" Then
                                gf_HandleMissingComboItem(ddClientSalute, gf_CleanString(drClientDetailsReader("CliConSalt").ToString()))
                            End If
                            ddClientSalute.SelectedValue = gf_CleanString(drClientDetailsReader("CliConSalt").ToString()) & ""
                            txtFName.Text = drClientDetailsReader("CliConFName") & ""
                            txtMI.Text = drClientDetailsReader("CliConMI") & ""
                            txtLastName.Text = drClientDetailsReader("CliConLName") & ""
                            txtCliHomePhone.Text = gf_FormatPhoneNumber2(drClientDetailsReader("CliConHPhone") & "", Session("HomePhPassd"), "Phone")
                            txtExt.Text = drClientDetailsReader("CliConExt") & ""
                            TxtOther1.Text = drClientDetailsReader("Other1") & ""
                            TxtOther2.Text = drClientDetailsReader("Other2") & ""
                            TxtOther3.Text = drClientDetailsReader("Other3") & ""
                        End If
                    End If
                End While
            Else
                txtCliConID.Enabled = True
                txtCliConID.Focus()
            End If
            ' Closed here on success and again in the Finally only if an error happened first.
            drClientDetailsReader.Close()
            drClientDetailsReader = Nothing

        Catch ex As Exception
        Finally
            If Not drClientDetailsReader Is Nothing Then
                drClientDetailsReader.Close()
                drClientDetailsReader = Nothing
            End If
            cmdClientDetail = Nothing
            sSQL = Nothing
            sClientCompanyMemo = Nothing
            sClientConMemo = Nothing
            sClientConMemoText = Nothing

        End Try
    End Sub
#End Region

#Region "Clears all panel controls"

    ''' <summary>
    ''' Blanks every edit field, including the three custom boxes and the main-contact flag. The
    ''' salutation list must contain an item with the value "".
    ''' </summary>
    Public Sub ClearAllPanelControls()
        txtCliConID.Text = ""
        txtCliCo.Text = ""
        txtCliSt.Text = ""
        txtStreet2.Text = ""
        txtCliCity.Text = ""
        txtCliState.Text = ""
        txtCliZip.Text = ""
        txtFax.Text = ""
        txtCliEmail.Text = ""
        txtCliMemo.Text = ""
        ddClientSalute.SelectedValue = ""
        txtFName.Text = ""
        txtMI.Text = ""
        txtLastName.Text = ""
        txtCliHomePhone.Text = ""
        txtFax.Text = ""
        txtExt.Text = ""
        txtCliDeptt.Text = ""
        txtCliTitle.Text = ""
        TxtCliWork.Text = ""
        txtCliMobile.Text = ""
        TxtCliHomeFax.Text = ""
        TxtCliPager.Text = ""
        chkCliMainContact.Checked = False
        TxtOther1.Text = ""
        TxtOther2.Text = ""
        TxtOther3.Text = ""
    End Sub
#End Region
#Region "Save ,New Record On Save"

    ''' <summary>
    ''' Inserts a new contact and returns True only when the insert succeeds. Any earlier Exit
    ''' Function returns the default False. Required fields, a unique contact ID and valid custom
    ''' fields are checked before anything is written.
    ''' </summary>
    Private Function fp_SaveRecord() As Boolean
        Dim cmd As OleDb.OleDbCommandBuilder
        Dim da As OleDb.OleDbDataAdapter
        Dim dt As DataTable
        Dim dr As DataRow
        Dim cn As Object
        Dim lsSelect As String = String.Empty
        Dim lsDefaultID As String = String.Empty
        Dim lsDupCustom As String = String.Empty
        Dim lsSQL As String = String.Empty

        Try

            'Check for Required Fields
            If ff_RequiredFieldsExists() = False Then Exit Function

            'Checking for the Duplicate Records
            If ff_IsDuplicateClientID(txtCliConID.Text) Then Exit Function


            ' When the custom fields fail their type checks, the save stops with nothing written.
            If Not objCustomUIClientContact.ValidateOtherFieldsForTypes(Page) Then Exit Function
            'Creating SELECT SQL
            lsSelect = "SELECT ClientContact.* FROM ClientContact WHERE 1 = 2 ;"
            da = New OleDb.OleDbDataAdapter(lsSelect, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            dt = New DataTable
            cmd = New OleDb.OleDbCommandBuilder(da)
            da.Fill(dt)
            dr = dt.NewRow
            Session("mClientID") = Session("MainClientID")
            ' The contact belongs to Session("MainClientID"), not to the text in the client ID
            ' box. The two match once txtcClientID_TextChanged or the load path has run.
            dr("ClientID") = Session("MainClientID")
            dr("CliConID") = txtCliConID.Text

            dr("CliConSalt") = ddClientSalute.SelectedValue
            dr("CliConFName") = txtFName.Text
            dr("CliConMI") = txtMI.Text
            dr("CliConLName") = txtLastName.Text
            dr("CliConCompany") = txtCliCo.Text
            dr("CliConDept") = txtCliDeptt.Text
            dr("CliConTitle") = txtCliTitle.Text
            dr("CliConStreet") = txtCliSt.Text
            dr("CliConStreet2") = txtStreet2.Text
            dr("CliConCity") = txtCliCity.Text
            dr("CliConState") = txtCliState.Text
            dr("CliConZip") = gf_CleanPhoneNumber(txtCliZip.Text)
            dr("CliConWPhone") = gf_CleanPhoneNumber(TxtCliWork.Text)
            dr("CliConExt") = txtExt.Text
            dr("CliConHPhone") = gf_CleanPhoneNumber(txtCliHomePhone.Text)
            dr("CliConWFax") = gf_CleanPhoneNumber(txtFax.Text)
            dr("CliConMobile") = gf_CleanPhoneNumber(txtCliMobile.Text)
            dr("CliConHFax") = gf_CleanPhoneNumber(TxtCliHomeFax.Text)
            dr("CliConEmail") = txtCliEmail.Text
            dr("CliConPager") = gf_CleanPhoneNumber(TxtCliPager.Text)
            dr("CliConMemo") = txtCliMemo.Text
            ' CInt(True) is -1 in VB, so a main contact is stored as -1, which is the value
            ' fp_Update looks for in CliConMain.
            dr("CliConMain") = CInt(chkCliMainContact.Checked)
            ' Apostrophes are removed from the custom fields before storing, as fp_Update also
            ' does.
            dr("Other1") = TxtOther1.Text.Replace("'", "")
            dr("Other2") = TxtOther2.Text.Replace("'", "")
            dr("Other3") = TxtOther3.Text.Replace("'", "")
            ' Stores local Now(), while fp_Update writes LastUpdated converted to UTC.
            dr("LastUpdated") = Now()

            dt.Rows.Add(dr)
            da.Update(dt)
            da.Dispose()
            da = Nothing
            dt.Dispose()
            dt = Nothing
            cmd.Dispose()
            cmd = Nothing

            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Client Contact", "New", Session("MainClientID") & ":" & txtCliConID.Text)
            Catch ex As Exception
            End Try
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message1", "<script language=Javascript>window.status='Data Saved Successfully.'; </script>")
            Return True
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")


        Finally
            lsDefaultID = Nothing
            lsDupCustom = Nothing
            lsSQL = Nothing
            lsSelect = Nothing
            cn = Nothing
        End Try

    End Function

    ''' <summary>
    ''' A contact ID counts as a duplicate when any contact of any client already has it, after
    ''' trimming. On a match the ID box is cleared and the alert names the owning ClientID, so the
    ''' query runs a second time. An error also returns True, which stops the save.
    ''' </summary>
    Private Function ff_IsDuplicateClientID(ByVal NewClientConID As String) As Boolean

        Dim cmdDupContactID As OleDb.OleDbCommand
        Dim lsSelect As String

        lsSelect = "SELECT ClientID FROM Clientcontact WHERE CliConID='" & Replace(Trim(NewClientConID), "'", "''") & "'"


        cmdDupContactID = New OleDb.OleDbCommand(lsSelect, Session("cnGlobal"))

        Try

            ' ExecuteScalar returns Nothing only when no row exists. A matching row with a null
            ' ClientID still counts as a duplicate.
            If Not (cmdDupContactID.ExecuteScalar Is Nothing) Then

                txtCliConID.Text = ""
                Page.ClientScript.RegisterStartupScript(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("ClientCon_CustomLabel") & " ID.\n" & Session("ClientCon_CustomLabel") & " ID must be a unique value.The same ContactID is\n already assigned to the Client[" & cmdDupContactID.ExecuteScalar() & "]'); </script>")
                Return (True)
            End If

            Return (False)

        Catch ex As System.Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
            Return (True)

        Finally
            cmdDupContactID.Dispose()
            cmdDupContactID = Nothing
        End Try

    End Function
#End Region

#Region "Client Update"
    ''' <summary>
    ''' Writes the panel back to the contact in Session("CliConID"). When this contact is ticked as
    ''' main and the "Hidden1" form field is 1, the main flag is first cleared on all contacts of
    ''' the client in Session("mClientID"). After a successful update, a main contact's name,
    ''' phones, fax and mobile are also copied into the Client row.
    ''' </summary>
    Private Sub fp_Update()
        Dim cmdUpdateClient As OleDb.OleDbCommand
        Dim lsDupID As String
        Dim lsSQL As String = String.Empty
        Dim lsFilter As String
        lsDupID = String.Empty
        lsFilter = String.Empty
        cmdUpdateClient = Nothing
        cmdUpdateClient = New OleDb.OleDbCommand()
        cmdUpdateClient.Connection = Session("cnGlobal")

        ' Stops before the Try when the client ID box is blank. The command created above is not
        ' disposed on this path.
        If txtcClientID.Text.Trim() = "" Then
            Page.ClientScript.RegisterStartupScript(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Client ID is a required field and cannot be left blank.'); </script>")
            Exit Sub
        End If

        Try
            If objCustomUIClientContact.ValidateOtherFieldsForTypes(Page) = False Then Exit Sub


            If chkCliMainContact.Checked = True And Request.Form("Hidden1") = 1 Then
                ' Clears the main flag (-1) on every contact of the client, so that the update
                ' below leaves only this one as main.
                lsDupID = "update ClientContact set CliConMain=0 where CliConMain=-1 AND ClientID = '" & Replace(Session("mClientID") & "", "'", "''") & "';"
                cmdUpdateClient.CommandText = lsDupID
                cmdUpdateClient.ExecuteNonQuery()
            End If
            lsSQL = "UPDATE ClientContact SET "
            lsSQL = lsSQL & "CliConSalt = '" & ddClientSalute.SelectedValue.Replace("'", "''") & "', "
            lsSQL = lsSQL & "CliConFName = '" & gf_CleanString(txtFName.Text) & "', "
            lsSQL = lsSQL & "CliConMI = '" & gf_CleanString(txtMI.Text) & "', "
            lsSQL = lsSQL & "CliConLName = '" & gf_CleanString(txtLastName.Text) & "', "
            lsSQL = lsSQL & "CliConCompany = '" & gf_CleanString(txtCliCo.Text) & "', "
            lsSQL = lsSQL & "CliConDept = '" & gf_CleanString(txtCliDeptt.Text) & "', "
            lsSQL = lsSQL & "CliConTitle = '" & gf_CleanString(txtCliTitle.Text) & "', "
            lsSQL = lsSQL & "CliConStreet = '" & gf_CleanString(txtCliSt.Text) & "', "
            lsSQL = lsSQL & "CliConStreet2 = '" & gf_CleanString(txtStreet2.Text) & "', "
            lsSQL = lsSQL & "CliConCity = '" & gf_CleanString(txtCliCity.Text) & "', "
            lsSQL = lsSQL & "CliConState = '" & gf_CleanString(txtCliState.Text) & "', "
            lsSQL = lsSQL & "CliConZip = '" & gf_CleanPhoneNumber(txtCliZip.Text) & "', "
            lsSQL = lsSQL & "CliConWPhone  = '" & gf_CleanPhoneNumber(TxtCliWork.Text) & "', "
            lsSQL = lsSQL & "CliConExt  = '" & gf_CleanString(txtExt.Text) & "', "
            lsSQL = lsSQL & "CliConHPhone = '" & gf_CleanPhoneNumber(txtCliHomePhone.Text) & "', "
            lsSQL = lsSQL & "CliConWFax = '" & gf_CleanPhoneNumber(txtFax.Text) & "', "
            lsSQL = lsSQL & "CliConMobile = '" & gf_CleanPhoneNumber(txtCliMobile.Text) & "', "
            lsSQL = lsSQL & "CliConHFax = '" & gf_CleanPhoneNumber(TxtCliHomeFax.Text) & "', "
            lsSQL = lsSQL & "CliConEmail = '" & gf_CleanString(txtCliEmail.Text) & "', "
            lsSQL = lsSQL & "CliConPager = '" & gf_CleanPhoneNumber(TxtCliPager.Text) & "', "
            ' Writes -1 or 0, the same values fp_SaveRecord stores.
            lsSQL = lsSQL & "CliConMain = " & CInt(chkCliMainContact.Checked) & ", "
            lsSQL = lsSQL & "CliConMemo = '" & txtCliMemo.Text.Replace("'", "''") & "', "
            lsSQL = lsSQL & "Other1 = '" & TxtOther1.Text.Replace("'", "") & "', "
            lsSQL = lsSQL & "Other2 = '" & TxtOther2.Text.Replace("'", "") & "', "
            lsSQL = lsSQL & "Other3 = '" & TxtOther3.Text.Replace("'", "") & "', "
            ' Dates are wrapped in # for the "JET" provider and in quotes otherwise. The value is
            ' the current time converted to UTC and formatted by MakeUSDATE.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                lsSQL = lsSQL & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
            Else
                lsSQL = lsSQL & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            lsSQL = lsSQL + " WHERE CliConID = '" & Replace(Session("CliConID") & "", "'", "''") & "';"
            cmdUpdateClient.CommandText = lsSQL

            ' The follow-up work runs only when a row was actually changed. An ID that matches
            ' nothing still shows the success status.
            If (cmdUpdateClient.ExecuteNonQuery > 0) Then

                Try
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Client Contact", "Modify", Session("MainClientID") & ":" & Session("CliConID"))
                Catch ex As Exception
                End Try
                ' The client row is updated when this contact is main and either was already main
                ' when loaded or has just been made main through Hidden1.
                If chkCliMainContact.Checked = True And (Session("IsMainContact") = True Or Request.Form("Hidden1") = 1) Then
                    lsSQL = "UPDATE Client SET "
                    lsSQL = lsSQL & "ClientMainSalt = '" & ddClientSalute.SelectedValue.Replace("'", "''") & "', "
                    lsSQL = lsSQL & "ClientFName = '" & gf_CleanString(txtFName.Text) & "', "
                    lsSQL = lsSQL & "ClientMI = '" & gf_CleanString(txtMI.Text) & "', "
                    lsSQL = lsSQL & "ClientLName = '" & gf_CleanString(txtLastName.Text) & "', "
                    lsSQL = lsSQL & "ClientMainPhone  = '" & gf_CleanPhoneNumber(TxtCliWork.Text) & "', "
                    lsSQL = lsSQL & "ClientMainExt  = '" & gf_CleanString(txtExt.Text) & "', "
                    lsSQL = lsSQL & "ClientMainFax = '" & gf_CleanPhoneNumber(txtFax.Text) & "', "
                    lsSQL = lsSQL & "MobileNumber = '" & gf_CleanPhoneNumber(txtCliMobile.Text) & "', "
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        lsSQL = lsSQL & "LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# "
                    Else
                        lsSQL = lsSQL & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    End If
                    lsSQL = lsSQL & " WHERE ClientID = '" & Replace(Session("mClientID") & "", "'", "''") & "';"
                    cmdUpdateClient.CommandText = lsSQL
                    cmdUpdateClient.ExecuteNonQuery()
                End If
            End If
            '----- set IsMainContact to False WHEN UPDATE COMPLETE
            Session("IsMainContact") = False

            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript>window.status='Data Updated Successfully';</script>")

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while Updating data.' ); </script>")

        Finally
            lsDupID = ""
            lsSQL = ""
            lsFilter = ""
            cmdUpdateClient.Dispose()
            cmdUpdateClient = Nothing
        End Try


    End Sub
#End Region

#Region "Required Fields"
    ''' <summary>
    ''' The client ID is always required. The contact ID is required only while the edit panel's
    ''' inline display is "block", as set by HideControls("Hide Grid"). So selecting from the grid
    ''' needs only the client. Only the first startup script registered under the key "Alert
    ''' Message" is emitted in a response.
    ''' </summary>
    Private Function ff_RequiredFieldsExists() As Boolean

        If txtcClientID.Text.Trim() = "" Then
            Page.ClientScript.RegisterStartupScript(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Client ID is a required field and cannot be left blank.');</script>")
            Return (False)
        ElseIf (Trim(txtCliConID.Text) = "") And (ClientGeneral.Style("display") = "block") Then
            Page.ClientScript.RegisterStartupScript(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Client ContactID is a required field and cannot be left blank.'); </script>")
            Return (False)
        End If
        Return (True)
    End Function
#End Region

    ''' <summary>
    ''' Filters the current client's contacts with a LIKE on the current sort field, defaulting to
    ''' CliConID. For example, sort field CliConLName and text "son" give " AND (CliConLName Like
    ''' '%son%') ". The filter is counted first. With no matches it alerts, shows the unfiltered
    ''' list and clears the search. Otherwise it shows page 0 of the filtered list.
    ''' </summary>
    Private Sub FindID()

        Dim cmdFind As OleDb.OleDbCommand
        Dim TotalRecords As Integer
        Dim lsSQL As String

        Try
            If Session("ClieConSortField") = "" Then Session("ClieConSortField") = "CliConID"

            If txtFind.Text <> "" Then
                'Setting the Where Clause
                Session("fs_ClieConWhere") = " AND (" & Session("ClieConSortField") & " Like '%" & Replace(txtFind.Text, "'", "''") & "%') "
            Else
                Session("fs_ClieConWhere") = ""
            End If
            'Creating the SQL
            lsSQL = "SELECT COUNT(*) FROM Clientcontact Where 1 = 1 " & Session("fs_ClieConWhere") & " AND " & "ClientID='" & Replace(Session("MainClientID") & "", "'", "''") & "'"

            cmdFind = New OleDb.OleDbCommand(lsSQL, Session("cnGlobal"))
            ' Runs the count twice. A null count is treated as one record, but the no-data alert
            ' is still shown.
            If Not IsDBNull(cmdFind.ExecuteScalar) Then
                TotalRecords = cmdFind.ExecuteScalar()
                If TotalRecords = 0 Then
                    cmdFind.Dispose()
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

                    ' Runs the query without the filter, yet leaves the filter in Session. A later
                    ' sort reapplies it, finds no rows and then falls back to the unfiltered
                    ' query.
                    Session("fs_CliesConSQL") = Session("fs_ClieConSelect") & Session("fs_ClieConOrderBy") & ";"
                    gridClientContact.CurrentPageIndex = 0
                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_CliesConSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
                    BindGrid(gridClientContact, dt)
                    gridClientContact.SelectedIndex = -1

                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False

                    txtFind.Text = ""
                    Exit Sub
                Else
                    gridClientContact.VirtualItemCount = TotalRecords
                    ' The filter stays in Session, so paging and sorting keep it until a cancel
                    ' clears it.
                    Session("fs_CliesConSQL") = Session("fs_ClieConSelect") & Session("fs_ClieConWhere") & Session("fs_ClieConOrderBy") & ";"
                    gridClientContact.CurrentPageIndex = 0
                    dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("fs_CliesConSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
                    BindGrid(gridClientContact, dt)
                    gridClientContact.SelectedIndex = -1

                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    cmdCancel.Enabled = True
                    lnkCancel.Enabled = True
                End If
            Else
                TotalRecords = 1
                gridClientContact.VirtualItemCount = TotalRecords
                gridClientContact.SelectedIndex = -1
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False

                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

            End If

            cmdFind.Dispose()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' After the search the box is cleared and the first result row is loaded. On an empty grid
    ''' SetGridEditMode fails inside its own Try and nothing is loaded.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Call FindID()
        txtFind.Text = ""
        Try
            SetGridEditMode()
        Catch ex As Exception
        End Try
    End Sub

#Region "Printing"
    ''' <summary>
    ''' Prints the contact list report for the current client only, through a selection formula on
    ''' Client.ClientID. The window name is the report file name with spaces and several punctuation
    ''' characters removed, so "Client Contact List" gives "ClientContactList". gp_PrintReportNET
    ''' returning "" opens the viewer, "False" shows nothing, and any other text is shown as an
    ''' alert after script encoding.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Dim strFormulas(0), values(0) As String
        Dim TotalFormulas As Short = 0
        Dim SelectionFormula As String
        Dim pErrorString As String = ""
        Dim ReportPath As String = ""

        Try
            SelectionFormula = "({Client.ClientID} = '" & Replace(Session("MainClientID") & "", "'", "''") & "')"
            ReportPath = Session("ReportsPath") & "\Client\Client Contact List.rpt"

            Dim stripext As String
            stripext = Path.GetFileNameWithoutExtension(ReportPath)
            Dim strfilesave As String

            strfilesave = stripext

            strfilesave = Replace(strfilesave, " ", "")
            strfilesave = Replace(strfilesave, "(", "")
            strfilesave = Replace(strfilesave, ")", "")
            strfilesave = Replace(strfilesave, "-", "")
            strfilesave = Replace(strfilesave, ",", "")
            strfilesave = Replace(strfilesave, "-", "")
            strfilesave = Replace(strfilesave, "&", "")
            strfilesave = Replace(strfilesave, "+", "")


            ' No formulas are passed: the count is 0 and both arrays hold a single empty slot.
            pErrorString = gp_PrintReportNET("PV", ReportPath, SelectionFormula, TotalFormulas, strFormulas, values)

            If pErrorString <> "" Then
                If pErrorString <> "False" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(pErrorString) & "' ); </script>")
                End If
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & strfilesave & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
            End If

        Catch ex As Exception

        Finally
        End Try
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        cmdPrint_Click(Nothing, Nothing)
    End Sub
#End Region
#Region "Help"
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session("ClientConMode") = ""
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ClientConMode") = ""
    End Sub

#End Region

#Region "Save Button"
    ''' <summary>
    ''' Refills the grid whether or not the save worked. After a save, the new contact is loaded
    ''' back through fp_UpdateMode, so the panel switches to Edit. A duplicate ID has already
    ''' blanked the ID box, so that step is skipped.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Dim lbSaved As Boolean = fp_SaveRecord()
        fp_PopulateClientGrid()
        If lbSaved AndAlso txtCliConID.Text.Trim() <> "" Then
            Call fp_UpdateMode(txtCliConID.Text.Trim())
        End If
    End Sub
#End Region
#Region "Update Button"
    Protected Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        Call fp_Update()
        ' The update handlers refill the grid on the current page through the NotAllRows branch.
        Call fp_PopulateClientGrid(gridClientContact.CurrentPageIndex, True)
    End Sub
#End Region

#Region "link to cmdsave"
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call cmdSave_Click(Nothing, Nothing)
    End Sub
#End Region


#Region "Select SET GRID EDIT mode"
    ''' <summary>
    ''' Loads the grid's first row into the edit panel and enables the editing buttons. The grid
    ''' must already be bound. On an empty grid, reading Items(0) fails before the load call, the
    ''' error is swallowed, and only the mode reset on the first line has taken effect.
    ''' </summary>
    Private Sub SetGridEditMode()
        Try
            Session("ClientConMode") = ""
            fp_ProcessSessionVariables(True, True, gridClientContact.Items(0).Cells(1).Text)
            gridClientContact.SelectedIndex = 0
            txtCliConID.Enabled = False
            txtCliCo.Focus()
            cmdDelete.Enabled = Session("AllowDelete_ClientCon")
            lnkDelete.Enabled = Session("AllowDelete_ClientCon")
            cmdClone.Enabled = Session("AllowAddNew_ClientCon")
            lnkClone.Enabled = Session("AllowAddNew_ClientCon")
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdNew.Enabled = Session("AllowAddNew_ClientCon")
            lnkNew.Enabled = Session("AllowAddNew_ClientCon")
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = Session("AllowUpdate_ClientCon")
            lnkUpdate.Enabled = Session("AllowUpdate_ClientCon")


        Catch ex As Exception
        End Try
    End Sub
#End Region

    Protected Sub txtFind_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged

    End Sub

    ''' <summary>
    ''' Runs after every event handler. Save and Update are shown only while enabled. When both are
    ''' disabled, Save is still shown in its disabled state so the strip keeps a button. The Save
    ''' link follows cmdSave, not its own enabled flag.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
        fp_ControlAttributesClientGeneral()

        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled
        If Not cmdSave.Enabled And Not cmdUpdate.Enabled Then
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If

        ' Custom fields are built only while the grid is hidden, which means the edit panel is
        ' showing.
        If gridClientContact.Style("Display") = "none" Then
            objCustomUIClientContact.CreateCustomList()
            objCustomUIClientContact.RenderCustomFields()
        End If

    End Sub

#Region "Link to cmdUpdate"
    Protected Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        Call fp_Update()
        Call fp_PopulateClientGrid(gridClientContact.CurrentPageIndex, True)

    End Sub
#End Region

#Region "Go Back"
    ''' <summary>
    ''' A page opened from the client page (ParentPage set) clears the client and closes its window.
    ''' A page opened from project edit redirects back with the URL-encoded project ID. Otherwise
    ''' the client is cleared and LogoutNavigator runs in the browser.
    ''' </summary>
    Protected Sub cmdCloseAction_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCloseAction.Click

        On Error Resume Next
        If Session("ParentPage") IsNot Nothing Then
            Session("MainClientID") = ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> window.close(); </script>")
        Else
            If (Request.Params("pIsCallingPage") IsNot Nothing) And Request.Params("pIsCallingPage") <> "" And (Request.Params("pIsCallingPage") = "ProjectEdit") Then
                Response.Redirect("../Project/ProjectEdit.aspx?ProjectID=" & Server.UrlEncode(Session("ProjectID")))
            End If
            Session("MainClientID") = ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript>LogoutNavigator(); </script>")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Runs when the client ID box posts back with new text, for example after the list popup and
    ''' the Hidden2 refocus. A client the user may not open is blanked, so the page shows an empty
    ''' grid and a new-contact form. Blank text changes nothing.
    ''' </summary>
    Protected Sub txtcClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcClientID.TextChanged
        If txtcClientID.Text.Trim() <> "" Then
            If Not ff_IsClientAllowed(txtcClientID.Text) Then txtcClientID.Text = ""
            Session("MainClientID") = txtcClientID.Text
            fp_SetGridRecs()
        Else
        End If
    End Sub


    Protected Sub lnkCloseAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCloseAction.Click
        On Error Resume Next

        If Session("ParentPage") IsNot Nothing Then
            Session("MainClientID") = ""
            Me.MaintainScrollPositionOnPostBack = False
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> window.close(); </script>")
        Else
            If (Request.Params("pIsCallingPage") IsNot Nothing) And Request.Params("pIsCallingPage") <> "" And (Request.Params("pIsCallingPage") = "ProjectEdit") Then
                Response.Redirect("../Project/ProjectEdit.aspx?ProjectID=" & Server.UrlEncode(Session("ProjectID")))
            End If
            Session("MainClientID") = ""
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If

    End Sub
#Region "Grid Scrolling functions"
    ''' <summary>
    ''' Opens a blank new-contact form, but only when a client ID is present and, while the edit
    ''' panel shows, a contact ID too.
    ''' </summary>
    Protected Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddNew.Click
        If (ff_RequiredFieldsExists() = False) Then
            Exit Sub
        End If

        ViewState("Clicontact_mode") = "New"
        fp_ClickNew()
        HideControls("Hide Grid")

    End Sub


    ''' <summary>
    ''' Refills the grid without the Find filter and switches back to the grid view. The panel's
    ''' contents are kept, only hidden.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_PopulateClientGrid()
        HideControls("Hide Edit Panel")
    End Sub
#End Region

#Region "Link to close "
    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_PopulateClientGrid()
        HideControls("Hide Edit Panel")
    End Sub
#End Region

#Region "link to new button"
    Protected Sub lnkAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAddNew.Click
        If (ff_RequiredFieldsExists() = False) Then
            Exit Sub
        End If

        ViewState("Clicontact_mode") = "New"
        fp_ClickNew()
        HideControls("Hide Grid")
    End Sub

#End Region

#Region "Link File"
    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        fp_AttachFiles()
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    ''' <summary>
    ''' Opens the attachment window for the contact in the ID box, using type 15, the same screen
    ''' code the selection handler uses for the link count. Nothing opens while the ID box is blank.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim nDocID As String
        Dim sTemp As String
        nDocID = txtCliConID.Text.Trim()
        sTemp = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & nDocID
        sTemp = sTemp & "&Type=" & 15 & "'"

        If nDocID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Client_ClientContact), "MyWin", sTemp & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

#End Region

    Protected Sub gridClientContact_PreRender(sender As Object, e As EventArgs) Handles gridClientContact.PreRender
        ' Runs only when the grid itself renders.
        gp_SpanDataGridFooter(gridClientContact)
    End Sub
    '---------------  Navigation Link  ---------------

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkNext.Click
        ' lnkNext and cmdNext share this method, as the Previous pair shares fp_MovePrevious.
        fp_MoveNext()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        fp_MovePrevious()
    End Sub

    ''' <summary>
    ''' Moves the selection down one row within the current page and loads that contact. Moving
    ''' never changes page. For example, with 3 rows and row 2 selected, 2 &lt; 2 fails, so Next is
    ''' disabled instead. With no selection (-1) it moves to row 0.
    ''' </summary>
    Private Sub fp_MoveNext()
        Dim lRec As Integer
        cmdPrevious.Enabled = True
        lnkPrevious.Enabled = True
        lRec = gridClientContact.Items.Count
        If lRec > 0 And gridClientContact.SelectedIndex < lRec - 1 Then
            gridClientContact.SelectedIndex = gridClientContact.SelectedIndex + 1
            fp_ProcessSessionVariables(True, True, gridClientContact.SelectedItem.Cells(1).Text)
        Else
            cmdNext.Enabled = False
            lnkNext.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Moves the selection up one row within the current page and loads that contact. At row 0, or
    ''' with no selection, Previous is disabled instead. Next is enabled again first in either case.
    ''' </summary>
    Private Sub fp_MovePrevious()
        Dim lRec As Integer
        cmdNext.Enabled = True
        lnkNext.Enabled = True
        lRec = gridClientContact.Items.Count
        If lRec > 0 And gridClientContact.SelectedIndex > 0 Then
            gridClientContact.SelectedIndex = gridClientContact.SelectedIndex - 1
            fp_ProcessSessionVariables(True, True, gridClientContact.SelectedItem.Cells(1).Text)
        Else
            cmdPrevious.Enabled = False
            lnkPrevious.Enabled = False
        End If
    End Sub
End Class
