Imports System.Data.OleDb

Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Save of a new client (New mode): the ID must be given and not taken; the row is created with
    ''' that ID and then filled by fp_Update, which writes every field of the form (and auto-adds the
    ''' project when asked). The screen then stays on the saved client in edit mode.
    ''' </summary>
    Private Sub fp_SaveRecord()
        Dim lcCmd As OleDbCommand = Nothing
        Try
            If ff_RequiredFieldsExists() = False Then Exit Sub
            If Not objCustomUIClient.ValidateOtherFieldsForTypes(Page) Then Exit Sub

            lcCmd = New OleDbCommand("SELECT COUNT(*) FROM Client WHERE ClientID = ?;", CType(Session("cnGlobal"), OleDbConnection))
            lcCmd.Parameters.AddWithValue("@ClientID", txtCliID.Text.Trim)
            If CInt(lcCmd.ExecuteScalar()) > 0 Then
                Page.ClientScript.RegisterStartupScript(Me.GetType, "Alert Message", "<script language=Javascript> alert('This Client ID already exists. Please enter a different ID.'); </script>")
                Exit Sub
            End If
            lcCmd.Dispose()

            lcCmd = New OleDbCommand("INSERT INTO Client (ClientID, Status) VALUES (?, ?);", CType(Session("cnGlobal"), OleDbConnection))
            lcCmd.Parameters.AddWithValue("@ClientID", txtCliID.Text.Trim)
            lcCmd.Parameters.AddWithValue("@Status", cmbClientStatus.SelectedValue)
            lcCmd.ExecuteNonQuery()
            Session("cClientID") = txtCliID.Text.Trim
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "New", Session("cClientID"))
            Catch ex As Exception
            End Try

            fp_Update()
            Session("ClientMode") = "Edit"
            SetGridEditMode()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        Finally
            If lcCmd IsNot Nothing Then lcCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Takes the auto-add project's code, phase and the project to copy from, and the client's ID,
    ''' company, address and manager, off the form into the fields fp_AutoAddNewProject reads. False
    ''' when the project code is blank (with a message when pShowMessage).
    ''' </summary>
    Private Function ChkNewProjValues(ByVal pShowMessage As Boolean) As Boolean
        f_strProjCode = txtProjCode.Text.Trim
        f_strProjPhase = txtProjPhase.Text.Trim
        f_strcmbProj = txtcProjectID.Text.Trim
        f_strCliID = txtCliID.Text.Trim
        f_strCliCo = txtCliCo.Text.Trim
        f_strCliSt = txtCliSt.Text.Trim
        f_strCliCity = txtCliCity.Text.Trim
        f_strCliState = txtCliState.Text.Trim
        f_strCliZip = txtCliZip.Text.Trim
        f_strCliMgr = txtcClientManager.Text.Trim
        f_strCliCountry = txtCliCountry.Text.Trim
        If f_strProjCode = "" Then
            If pShowMessage Then
                Page.ClientScript.RegisterStartupScript(Me.GetType, "Alert Message", "<script language=Javascript> alert('Project Code is a required field and cannot be left blank.'); </script>")
            End If
            Return False
        End If
        Return True
    End Function
End Class
