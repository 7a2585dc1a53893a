' Loads one client's name, address and contact details into editable fields and writes the edited
' values back to the Client table. On first load it checks write permission, ending the response
' if it is missing. It then stores input masks in ViewState, builds the client lookup list and
' fills the fields for the ClientID taken from the query string. The mask formats saved by
' fp_SetMasking are read later by fp_fillControls to format phone, fax, mobile and zip, so masking
' has to happen first. Editing the ClientID reloads the fields, saving builds and runs an UPDATE
' and logs it, and closing emits script that closes the window.
Partial Public Class Client_ChangeClientAddress
  Inherits System.Web.UI.Page

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    Dim b_EmployeeControl As Boolean

    ' Without write permission the page writes the permission message and ends the response, on
    ' postbacks too, so nothing below runs for that user.
    b_EmployeeControl = gf_GetSingleSecuritySetting(SecurityModule.Client, SecurityAction.Write, Security.ChangeClientAddressEnum.EditClients)
    If Not b_EmployeeControl Then
      MaintainScrollPositionOnPostBack = False
      Response.Write(gs_SecurityPermissionMessage)
      Response.End()
    End If

    If Not IsPostBack Then
      'First time calling page

      'Fill masked fields information from database only 1 time
      fp_SetMasking()
      ' Order matters here: the ID must be in txtClientID before fp_fillControls reads it, and the
      ' masks must already be in ViewState for it to format numbers.
      txtClientID.Text = Request.QueryString("ClientID")
      fp_FillClientID()
      fp_fillControls()

      ' Saving needs the separate Modify permission, so a user with only Write sees the data with
      ' both save controls disabled; the link mirrors the image button.
      cmdSave.Enabled = gf_GetSingleSecuritySetting(SecurityModule.Client, SecurityAction.Modify, Security.ChangeClientAddressEnum.EditClients)
      lnkSave.Enabled = cmdSave.Enabled
    End If
  End Sub

  ''' <summary>
  ''' Each field's mask format is looked up once and kept in ViewState, so later postbacks
  ''' (fp_fillControls via TextChanged) can format values without another lookup. When
  ''' gf_SetMaskAttributes returns False, the field instead gets the checkPhoneFax keypress filter,
  ''' and the zip field uses that same filter.
  ''' </summary>
  Protected Sub fp_SetMasking()

    'The Masking and the resize of the fields control how much
    'infromation can be entered.
    ViewState("ClientDetPhonFrmt") = gf_chkMask("Client", "Phone")
    If Not gf_SetMaskAttributes(txtCliPhone, CStr(ViewState("ClientDetPhonFrmt"))) Then
      txtCliPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
    End If

    ViewState("ClientDetMobileFrmt") = gf_chkMask("Client", "Mobile")
    If Not gf_SetMaskAttributes(txtCliMobile, CStr(ViewState("ClientDetMobileFrmt"))) Then
      txtCliMobile.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
    End If

    ViewState("ClientDetFaxFrmt") = gf_chkMask("Client", "Fax")
    If Not gf_SetMaskAttributes(txtFax, CStr(ViewState("ClientDetFaxFrmt"))) Then
      txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
    End If

    ViewState("ClientZipFrmt") = gf_chkMask("Client", "Zip")
    If Not gf_SetMaskAttributes(txtCliZip, CStr(ViewState("ClientZipFrmt"))) Then
      txtCliZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
    End If

  End Sub

  ''' <summary>
  ''' Reads the Client row matching txtClientID through a parameterised OleDb command on the session
  ''' connection. Only the first row is used, and if none matches the controls keep their previous
  ''' values. Null columns become empty strings through concatenation with "". Any error is turned
  ''' into a browser alert.
  ''' </summary>
  Protected Sub fp_fillControls()
    'This function will fill all the values on the form from the database.

    Dim cmdToExecute As OleDb.OleDbCommand
    Dim drToUse As OleDb.OleDbDataReader = Nothing
    Dim ClientSql As String = ""

    cmdToExecute = Nothing

    Try
      ClientSql = "SELECT * FROM Client " & _
                  "WHERE ClientID = ?;"

      cmdToExecute = New OleDb.OleDbCommand(ClientSql, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))
      cmdToExecute.Parameters.AddWithValue("@ClientID", txtClientID.Text.Trim)

      drToUse = cmdToExecute.ExecuteReader
      If drToUse.HasRows Then
        drToUse.Read()

        ' Setting a value that is not among the list's items raises an error, which goes to the
        ' Catch and leaves every field after this one unfilled.
        ddClientSalute.SelectedValue = drToUse.Item("ClientMainSalt").ToString
        txtFName.Text = drToUse.Item("ClientFName") & ""
        txtLastName.Text = drToUse.Item("ClientLName") & ""
        txtMI.Text = drToUse.Item("ClientMI") & ""
        txtCliSt1.Text = drToUse.Item("ClientStreet") & ""
        txtCliSt2.Text = drToUse.Item("ClientStreet2") & ""
        txtCliCity.Text = drToUse.Item("ClientCity") & ""
        txtCliState.Text = drToUse.Item("ClientState") & ""
        ' Zip is formatted with the same phone-number routine and the "Phone" type, but with the
        ' zip mask saved in ViewState.
        txtCliZip.Text = gf_FormatPhoneNumber2(drToUse.Item("ClientZip") & "", CStr(ViewState("ClientZipFrmt")), "Phone")
        txtCliPhone.Text = gf_FormatPhoneNumber2(drToUse.Item("ClientPhone") & "", CStr(ViewState("ClientDetPhonFrmt")), "Phone")
        txtCliEmail.Text = drToUse.Item("ClientEmail") & ""
        txtWeb.Text = drToUse.Item("ClientURL") & ""
        txtCliCountry.Text = drToUse.Item("ClientCountry") & ""
        txtFax.Text = gf_FormatPhoneNumber2(drToUse.Item("ClientFax") & "", CStr(ViewState("ClientDetFaxFrmt")), "Phone")
        txtCliMobile.Text = gf_FormatPhoneNumber2(drToUse.Item("MobileNumber") & "", CStr(ViewState("ClientDetMobileFrmt")), "Phone")

      End If
      drToUse.Close()

      drToUse = Nothing
      cmdToExecute.Dispose()
      cmdToExecute = Nothing

    Catch ex As Exception
      Me.Page.ClientScript.RegisterStartupScript(GetType(Client_ChangeClientAddress), "LoadClientError", "alert('The client data could not be loaded completely.');", True)
    Finally
      ' Closes the reader on the error path; after success it has already been set to Nothing, so
      ' this does nothing more.
      If drToUse IsNot Nothing Then drToUse.Close()
    End Try

  End Sub

  ''' <summary>
  ''' Builds one UPDATE statement as text, one column at a time through gf_AppendSQLUpdateString
  ''' with JET formatting. Text fields pass through gf_CleanString, while zip, phone, fax and mobile
  ''' go through gf_CleanPhoneNumber instead. Every column piece ends with ", " because LastUpdated
  ''' always follows.
  ''' </summary>
  Protected Sub fp_UpdateClientAddress()
    'This function will update information in the database.

    Dim ls_UpdateClient As String = ""

    ls_UpdateClient = "UPDATE Client SET "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientMainSalt", ddClientSalute.SelectedValue, "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientFName", gf_CleanString(txtFName.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientLName", gf_CleanString(txtLastName.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientMI", gf_CleanString(txtMI.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientStreet", gf_CleanString(txtCliSt1.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientStreet2", gf_CleanString(txtCliSt2.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientCity", gf_CleanString(txtCliCity.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientState", gf_CleanString(txtCliState.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientZip", gf_CleanPhoneNumber(txtCliZip.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientPhone", gf_CleanPhoneNumber(txtCliPhone.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientEmail", gf_CleanString(txtCliEmail.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientURL", gf_CleanString(txtWeb.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientCountry", gf_CleanString(txtCliCountry.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("ClientFax", gf_CleanPhoneNumber(txtFax.Text.Trim), "String", "JET") & ", "
    ls_UpdateClient &= gf_AppendSQLUpdateString("MobileNumber", gf_CleanPhoneNumber(txtCliMobile.Text.Trim), "String", "JET") & ", "
    ' LastUpdated is the current time converted to UTC. Jet wraps the date in #, while other
    ' providers get it as a quoted string. Single quotes in the ClientID are doubled for the
    ' literal.
    Select Case UCase(Session("gs_DataProvider"))
      Case "JET"
        ls_UpdateClient &= " LastUpdated=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE ClientID= '" & txtClientID.Text.Trim.Replace("'", "''") & "'; "
      Case Else
        ls_UpdateClient &= " LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE ClientID='" & txtClientID.Text.Trim.Replace("'", "''") & "';"
    End Select

    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_UpdateClient)

    ' After the statement runs, the modification is written to the event log under the current
    ' user's ID with the ClientID.
    WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "Modify", txtClientID.Text.Trim())

  End Sub

  ''' <summary>
  ''' Builds the list of active clients for the ClientID autocomplete and stores it in session under
  ''' the key that the GetItems call in Page_PreRender asks for. Each row carries the ClientID and a
  ''' display text of the ID, " |. " and the first name.
  ''' </summary>
  Private Sub fp_FillClientID()

    Dim ClientSql As String
    Dim ClientDr As DataTable
    Dim li_txtBx As Integer
    Dim li_reqObj As Integer

    Try
      Dim b_EmployeeControl As Boolean
      b_EmployeeControl = gf_GetSingleSecuritySetting(SecurityModule.Client, SecurityAction.Read, Security.ChangeClientAddressEnum.ReadClients)


      ' On SQL Server the text is joined with + and coalesce, so a null first name does not null
      ' the whole value; other providers use &, written with doubled quotes inside the VB string.
      Select Case UCase(Session("gs_DataProvider"))
        Case "SQL"
          ClientSql = "SELECT  Client.ClientID , Client.ClientID + ' |. ' + coalesce(Client.ClientFName,'')  as ID "
        Case Else
          ClientSql = "SELECT Client.ClientID , Client.ClientID & "" |. "" & Client.ClientFName  as ID "
      End Select
      ClientSql &= " FROM Client "
      ' When security is on, the user lacks read permission and is not SUPERVISOR, only clients
      ' with a project listed for that user in EmployeeControl rows with ControlType 1 are
      ' included.
      If Not b_EmployeeControl And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
        ClientSql &= "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
        ClientSql &= "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
        ClientSql += "EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")).Replace("'", "''") & "') EC2 "
        ClientSql &= "ON Project.ProjectID = EC2.ControlID) EC "
        ClientSql &= "ON Client.ClientID = EC.ClientID "
      End If
      ClientSql &= " WHERE Client.Status = 'Active';"

      ' These values go into the popup list's URL as txtBx and ReqObj. The chosen value returns to
      ' txtClientID, and the read permission is passed on as SkipEmployeeControl.
      li_txtBx = 5
      li_reqObj = 0
      'this is the target text box
      lstClientID.Attributes.Add("onclick", "javascript:var " & "Nwnd= window.open('../TimeExpense/frmList.aspx?" & "txtBx=" & li_txtBx & "&ReqObj=" & li_reqObj & "&reqtextbxName=txtClientID&flts=True&SkipEmployeeControl=" & b_EmployeeControl & "&ShowActiveClientsOnly=yes','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")


      ' The row limit comes from the session MaximumRecords value.
      ClientDr = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), ClientSql, 1, 10, CType(Session("MaximumRecords"), Integer), True)

      Session("ChangeClientAddressTableAjax") = ClientDr

    Catch ex As Exception
      ' On failure the session entry is cleared, so the autocomplete cannot offer a list left from
      ' an earlier load.
      Session("ChangeClientAddressTableAjax") = Nothing
      Me.Page.ClientScript.RegisterStartupScript(GetType(Client_ChangeClientAddress), "LoadClientListError", "alert('The client list could not be loaded.');", True)
    Finally

    End Try

  End Sub

  Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    ' Typing clears the box if it holds '[', otherwise it queries the session list by its key.
    ' Browser autocomplete is switched off so it does not cover the match list.
    txtClientID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ChangeClientAddressTableAjax',true)")
    txtClientID.Attributes.Add("autocomplete", "off")
    txtClientID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientID')")
    ' The web and email fields run validation on double-click (second argument true) and on blur
    ' (false), plus a keypress handler.
    txtWeb.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
    txtWeb.Attributes.Add("onblur", "javascript:ValidateUrl(this,false)")
    txtWeb.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")
    txtWeb.Attributes.Add("onmouseover", "this.style.cursor='hand'")
    txtWeb.Attributes.Add("onmouseout", "this.style.cursor='default'")

    txtCliEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
    txtCliEmail.Attributes.Add("onblur", "javascript:validateEmail(this,false)")
    txtCliEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
    txtCliEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
    txtCliEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")

  End Sub

  Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
    fp_UpdateClientAddress()
  End Sub

  Private Sub lnkSave_Click(sender As Object, e As System.EventArgs) Handles lnkSave.Click
    ' Nothing is passed for sender and arguments; cmdSave_Click uses neither, so the link behaves
    ' like the button.
    cmdSave_Click(Nothing, Nothing)
  End Sub

  Protected Sub txtClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClientID.TextChanged
    ' Reloads the fields for the new ID, formatting numbers with the masks stored in ViewState on
    ' first load.
    fp_fillControls()
  End Sub


  Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
    ' The script closes the window and calls RefreshOpener on the opener, closing the window
    ' anyway if that call fails.
    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_ChangeClientAddress), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};" & "<" & "/script>")
  End Sub

  Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
    ' Passes Nothing for both arguments, which cmdClose_Click does not use.
    cmdClose_Click(Nothing, Nothing)
  End Sub

End Class
