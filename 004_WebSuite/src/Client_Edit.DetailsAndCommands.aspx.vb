' Manages the state of the client edit page. It fills the term and currency lists, sets command
' buttons from session permission flags, attaches client-side script handlers to controls, and
' switches the page between New, Edit and reset states. The methods read Session values such as
' ClientMode, cClientID, the Allow* flags and the OleDbConnection stored under cnGlobal, so those
' must be set before these methods run. A mode change goes through fp_ClickNew,
' fp_EnableDisable_ControlsOnEdit or fp_CancelCP, and fp_HideShowControls then sets visibility
' from ClientMode. Deleting checks for dependent projects before removing the record, and closing
' redirects to the client list with the saved page, row and status. Most methods end in empty
' Catch blocks, so a failing step silently skips the rest of its Try.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports CrystalDecisions.Web.CrystalReportSource
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

#Region "General Procedures"

    ''' <summary>
    ''' Runs its setup only on the first request, because the dropdown contents and labels it sets
    ''' are kept by the page across postbacks.
    ''' </summary>
    Private Sub fp_ClientDetailsLoad()

        Try
            If Me.Page.IsPostBack = False Then
                ' The session flag is an Object and is converted to Boolean on assignment, so a
                ' missing flag (Nothing) becomes False and leaves Update disabled.
                cmdUpdate.Enabled = Session("AllowUpdate_Client")
                lnkUpdate.Enabled = Session("AllowUpdate_Client")
                fp_MacSettingsClientDetails()
                fp_TermCurrencyCombo()
                fp_DisplayCustomLabelsClientDetails()
                chkJointInvoice.Text = "Default to Joint Invoice"
            End If
        Catch ex As Exception
        End Try

    End Sub
    Private Sub fp_MacSettingsClientDetails()

    End Sub
    ''' <summary>
    ''' Binds ddClientTerm and ddClientCurrency from two queries and reuses one DataTable variable
    ''' for both lists.
    ''' </summary>
    Private Sub fp_TermCurrencyCombo()

        Dim drTerms As DataRow
        Dim dtTerms As DataTable
        Dim lsSQL As String = String.Empty

        dtTerms = Nothing
        drTerms = Nothing

        Try

            'Terms

            lsSQL = "SELECT Name FROM TermsTable;"
            ddClientTerm.DataValueField = "Name"
            ddClientTerm.DataTextField = "Name"

            ' The connection comes from the session-wide cnGlobal object, so it must already exist
            ' in the session when this runs.
            dtTerms = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 1, 10, Session("MaximumRecords"), True)

            ' A blank row is inserted at index 0 so each dropdown offers an empty first choice,
            ' which lets a client have no term or currency selected.
            drTerms = dtTerms.NewRow()
            drTerms.Item(0) = ""
            dtTerms.Rows.InsertAt(drTerms, 0)

            ddClientTerm.DataSource = dtTerms
            ddClientTerm.DataBind()


            '''currency 

            lsSQL = "SELECT Country FROM CurrencyMultiplier ORDER BY Country;"
            ' Text and value are both the Country column, so the posted value is the country name
            ' itself and not an ID.
            ddClientCurrency.DataValueField = "Country"
            ddClientCurrency.DataTextField = "Country"

            dtTerms = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 1, 10, Session("MaximumRecords"), True)

            drTerms = dtTerms.NewRow()
            drTerms.Item(0) = ""
            dtTerms.Rows.InsertAt(drTerms, 0)

            ddClientCurrency.DataSource = dtTerms
            ddClientCurrency.DataBind()


            dtTerms.Dispose()
            dtTerms = Nothing
            drTerms = Nothing

        Catch ex As Exception
            If dtTerms IsNot Nothing Then dtTerms.Dispose()
            dtTerms = Nothing
            drTerms = Nothing

        Finally
            lsSQL = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' For each phone-type textbox, the mask format is looked up, stored in the session and
    ''' applied. When gf_SetMaskAttributes returns False, the field falls back to the checkPhoneFax
    ''' key filter instead.
    ''' </summary>
    Private Sub fp_ControlAttributesClientDetails()

        Session("ClientMainPhoneFrmt") = gf_chkMask("Client", "Main Contact Phone")
        If gf_SetMaskAttributes(txtPhone, Session("ClientMainPhoneFrmt")) = False Then txtPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        Session("ClientDetMobileFrmt") = gf_chkMask("Client", "Mobile")
        If gf_SetMaskAttributes(txtMobile, Session("ClientDetMobileFrmt")) = False Then txtMobile.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        Session("ClientDetFaxFrmt") = gf_chkMask("Client", "Fax")
        If gf_SetMaskAttributes(txtFax, Session("ClientDetFaxFrmt")) = False Then txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")

        ' The tax fields restrict typing to numbers and, on blur, call RatesEdited with their own
        ' id so the browser can recalculate figures as the user edits.
        MainServiceTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainServiceTax.Attributes.Add("onblur", "javascript:RatesEdited('MainServiceTax');") 'calling the real time calculation
        MainServiceTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        MainExpenseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainExpenseTax.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax');") 'calling the real time calculation
        MainExpenseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExt.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax')")

        ' Name and custom text fields run CleanString when they lose focus, so the value is
        ' cleaned in the browser before it is posted.
        txtFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtLastName.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther5.Attributes.Add("onblur", "javascript:CleanString(this)")

    End Sub
    ''' <summary>
    ''' Replaces a default label only when its custom label in the session is non-blank.
    ''' Concatenating with an empty string turns a missing session value into an empty string, so
    ''' Trim never sees Nothing. For example, "Region" is shown as "Region:".
    ''' </summary>
    Private Sub fp_DisplayCustomLabelsClientDetails()

        Try
            If Trim(Session("Client_CustomLabel_3") & "") <> "" Then
                lblClientOther3.Text = Session("Client_CustomLabel_3") & ":"
            End If
            If Trim(Session("Client_CustomLabel_4") & "") <> "" Then
                lblClientOther4.Text = Session("Client_CustomLabel_4") & ":"
            End If
            If Trim(Session("Client_CustomLabel_5") & "") <> "" Then
                lblClientOther5.Text = Session("Client_CustomLabel_5") & ":"
            End If
            If Trim(Session("Client_CustomLabel_8") & "") <> "" Then
                lblClientMST.Text = Session("Client_CustomLabel_8") & ":"
            End If
            If Trim(Session("Client_CustomLabel_9") & "") <> "" Then
                lblClientMET.Text = Session("Client_CustomLabel_9") & ":"
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Sets the command buttons from the Allow* session flags and stops the page entirely if the
    ''' user may not use clients.
    ''' </summary>
    Private Sub fp_ImplementClientSecurity()
        'Security START
        Try
            cmdNew.Enabled = Session("AllowAddNew_Client")
            lnkNew.Enabled = Session("AllowAddNew_Client")
            cmdSave.Enabled = Session("AllowAddNew_Client")
            lnkSave.Enabled = Session("AllowAddNew_Client")
            cmdGroup.Enabled = Session("AllowGroupToUse_Client")
            lnkGroup.Enabled = Session("AllowGroupToUse_Client")
            cmdClone.Enabled = Session("AllowAddNew_Client")
            lnkClone.Enabled = Session("AllowAddNew_Client")
            cmdContact.Enabled = True
            LnkContact.Enabled = True

            ' Response.End ends the response after the permission message is written, so none of
            ' the client form is sent to a user without access.
            If Session("AllowToUse_Client") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' The group controls are changed only when the flag exists in the session. When it is
            ' False, the onclick is also removed so the picker image cannot open the list from the
            ' browser.
            If Session("AllowGroupUpdate_Client") IsNot Nothing Then
                If Session("AllowGroupUpdate_Client") = True Then
                    txtClientDefaultGroup.Enabled = True
                    imgLstDefaultGroup.Enabled = True
                Else
                    txtClientDefaultGroup.Enabled = False
                    imgLstDefaultGroup.Enabled = False
                    imgLstDefaultGroup.Attributes.Remove("onclick")
                End If
            End If


            ' This block runs only when the flag is false, so every assignment inside it hides a
            ' cost label. When the flag is true, the labels keep their markup visibility.
            If Not Session("showCostOnAccountTabclient") Then
                LabelCostth.Visible = Session("showCostOnAccountTabclient")
                lblNetLaborCost.Visible = Session("showCostOnAccountTabclient")
                lblExtraLaborCost.Visible = Session("showCostOnAccountTabclient")
                lblTotLbrCostAmt.Visible = Session("showCostOnAccountTabclient")
                lblExpCost.Visible = Session("showCostOnAccountTabclient")
                lblExtraExpCost.Visible = Session("showCostOnAccountTabclient")
                lblTotExpCostAmt.Visible = Session("showCostOnAccountTabclient")
                lblTotalCost.Visible = Session("showCostOnAccountTabclient")
            End If
        Catch ex As Exception
        End Try

        'Security END
    End Sub
    ''' <summary>
    ''' Must run after ClientMode is set. Edit mode shows file linking and record navigation, and
    ''' any other mode hides them and disables Update and Contact.
    ''' </summary>
    Private Sub fp_HideShowControls()
        Try
            If Session("ClientMode") = "Edit" Then
                cmdLinkFile.Visible = True
                lnkAttachFiles.Visible = True
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                cmdNext.Visible = True
                lnkNext.Visible = True
                cmdPrevious.Visible = True
                lnkPrevious.Visible = True
                cmdContact.Enabled = True
                LnkContact.Enabled = True
            Else
                cmdLinkFile.Visible = False 'Link Files
                lnkAttachFiles.Visible = False
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                cmdNext.Visible = False
                lnkNext.Visible = False
                cmdPrevious.Visible = False
                lnkPrevious.Visible = False
                cmdContact.Enabled = False
                LnkContact.Enabled = False
            End If

            cmdGroup.Enabled = Session("AllowGroupToUse_Client")
            lnkGroup.Enabled = Session("AllowGroupToUse_Client")
            cmdClone.Enabled = Session("AllowAddNew_Client")
            lnkClone.Enabled = Session("AllowAddNew_Client")

            ' Both panels start hidden with CSS, and the browser-side show*Panel functions reveal
            ' them when the tab buttons are clicked.
            ClientAccounts.Style.Item("display") = "none"
            ClientDetails.Style.Item("display") = "none"
        Catch ex As Exception
        End Try

    End Sub
    'check if transaction history exist for the selected client
    Private Function ff_CheckClientHistoryExist() As Boolean
        ' The function only returns explicitly in Edit mode. In any other mode, or after a caught
        ' error, it runs to its end and yields the Boolean default, False.
        Dim lcTotaledclient As OleDbCommand = Nothing
        Try
            If Session("ClientMode") & "" = "Edit" Then
                lcTotaledclient = New OleDbCommand("SELECT Count(ClientID) FROM TransactionTable WHERE ClientID=?", CType(Session("cnGlobal"), OleDbConnection))
                ' Concatenating with an empty string turns a missing cClientID into an empty
                ' string, so the count query still runs and returns 0.
                lcTotaledclient.Parameters.AddWithValue("@ClientID", CStr(Session("cClientID") & ""))
                If lcTotaledclient.ExecuteScalar() > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If


        Catch ex As Exception
        Finally
            If lcTotaledclient IsNot Nothing Then lcTotaledclient.Dispose()
            lcTotaledclient = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Attaches browser-side click handlers. Most of them end with return false, which stops the
    ''' click from posting back to the server.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        ' Client history opens only for an existing client (Edit mode) and only when the user is
        ' allowed to see history.
        If Session("AllowClientHistory") = True Then
            If Session("ClientMode") & "" = "Edit" Then
                lnkClientHistory.Enabled = True
                lnkClientHistory.Attributes.Add("onclick", "javascript:openClientHistory('ClientHistory.aspx');return false;")
            Else
                lnkClientHistory.Enabled = False
            End If
        Else
            lnkClientHistory.Enabled = False
        End If

        ' Each tab button shows its panel in the browser and records 1 to 4 in the PanelToShow
        ' element, so the chosen tab is known on the next post.
        btnGeneral.Attributes.Add("onclick", "javascript:showGeneralPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=1;return false;")

        btnBilling.Attributes.Add("onclick", "javascript:showBillingPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=2;return false;")

        btnOther.Attributes.Add("onclick", "javascript:showOtherPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=3;return false;")

        ' Without account-tab permission the onclick is removed, so the Account button does
        ' nothing in the browser.
        If Session("AllowAccessToAccTab_Client") = True Then
            btnAccount.Attributes.Add("onclick", "javascript:showAccountPanel('ClientGeneral','ClientAccounts','ClientDetails','ClientBilling');document.getElementById('PanelToShow').value=4;return false;")
        Else
            btnAccount.Attributes.Remove("onclick")
        End If
        If lnkGroup.Enabled = True Then
            cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Client','Client','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
            lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/GroupingMain.aspx?VWBY=Client','Client','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        End If

        ' The lnkClone handler has no return false, so the link's own postback follows after the
        ' window opens. cmdClone gets its handler whether or not it is enabled.
        If cmdClone.Enabled = True Then
            lnkClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientClone.aspx','ClientClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362'); Nwnd.focus();")
        Else
            lnkClone.Attributes.Remove("onclick")
        End If
        cmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientClone.aspx','ClientClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362'); Nwnd.focus();return false;")

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Client_Overview.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Client_Overview.htm',false);return false;")

        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=1;")
        lnkPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=1;")

        ' Tasks get their window script only when this security check returns True. The client ID
        ' is URL-encoded before it is placed in the query string.
        If gf_GetSingleSecuritySetting(55, 1, 5) = True Then
            lnkTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & 2 & _
                "&pLinkedrecordID=" & Server.UrlEncode(Session("cClientID")) & _
                "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();")
            cmdTasks.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../ToDo/TasksNew.aspx?EntryType=" & 2 & _
                "&pLinkedrecordID=" & Server.UrlEncode(Session("cClientID")) & _
                "','TasksNew','status=0,top=230,left=212,toolbar=0,height=600,scrollbars=0,resizable=0, width=795');Nwnd.focus();")
        End If

        FilterEmpVen.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=4;return false;")
        FilterProject.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=4;return false;")

        ' Passes the session's short date-time pattern to insertTimeStamp, so the stamp added to
        ' txtCliMemo follows the user's date format.
        memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtCliMemo','" & Session("ShortDateTimePattern") & "');")

    End Sub
    ''' <summary>
    ''' Puts the buttons in the state for editing an existing client: Save is off, and Update, Clone
    ''' and Group follow the user's permissions.
    ''' </summary>
    Private Sub fp_EnableDisable_ControlsOnEdit()
        Session("MainImageCover") = False
        cmdClone.Enabled = Session("AllowAddNew_Client")
        lnkClone.Enabled = Session("AllowAddNew_Client")
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        cmdGroup.Enabled = Session("AllowGroupToUse_Client")
        lnkGroup.Enabled = Session("AllowGroupToUse_Client")
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdUpdate.Enabled = Session("AllowUpdate_Client")
        lnkUpdate.Enabled = Session("AllowUpdate_Client")
        cmdContact.Enabled = True
        LnkContact.Enabled = True
    End Sub

    ''' <summary>
    ''' Loads the client given by pCliId or, when that is empty, by the ClientID query string value.
    ''' </summary>
    Private Sub gridClient_EitIndexChanged(Optional ByVal pCliId As String = "")

        Dim cID As String
        Try

            fp_EnableDisable_ControlsOnEdit()

            If pCliId = "" Then
                cID = Request.QueryString("ClientID")
            Else
                cID = pCliId
            End If
            fp_ProcessSessionVariables(True, True, cID)

            '---Added to show the financial for every selected client 
            Try
                ' Totals are calculated in their own Try, so a failure there does not skip the
                ' field resets that follow.
                fp_CalcClientTotals()
            Catch ex As Exception
            End Try
            ' The ID box is locked because an existing client's ID is not edited here, and the
            ' auto-add project fields are cleared.
            txtCliID.Enabled = False
            txtCliCo.Focus()
            chkAutoAdd.Checked = False
            txtcProjectID.Text = ""
            txtProjCode.Text = ""
            txtProjPhase.Text = ""
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The order matters: fp_ClickNew sets ClientMode to "New" before fp_HideShowControls reads it,
    ''' so navigation and file links are hidden.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_ClickNew()
        fp_HideShowControls()
        cmdNew.Enabled = False
        lnkNew.Enabled = False
    End Sub
    ''' <summary>
    ''' Clears the form for a new client, then sets ClientMode to "New" and empties cClientID, so
    ''' later methods treat the record as unsaved.
    ''' </summary>
    Private Sub fp_ClickNew()
        Try
            Session("MainImageCover") = False
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdSave.Enabled = Session("AllowAddNew_Client")
            lnkSave.Enabled = Session("AllowAddNew_Client")
            cmdContact.Enabled = False
            LnkContact.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdClone.Enabled = False
            lnkClone.Enabled = False
            ' This call runs before the mode and ID are reset in the session, so it works on the
            ' previous session values.
            fp_ProcessSessionVariables(True, False, "")
            '------- SET AS NEW----------------
            Session("ClientMode") = "New"
            Session("cClientID") = ""

            txtCliID.Enabled = True
            txtCliID.Focus()
            chkAutoAdd.Checked = False
            txtcProjectID.Text = ""
            txtProjCode.Text = ""
            txtProjPhase.Text = ""
            '---Added to show the financial for every selected client 
            fp_CalcClientTotals()
            ' Clears the selection in both lists so the new record does not carry over the
            ' previous client's choices.
            cmbsFS.SelectedItem.Selected = False
            cmbFSExp.SelectedItem.Selected = False
            fp_EnableDisableControls()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ' Passes Nothing for both arguments, which cmdNew_Click never reads.
        cmdNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets the redirect still run if clearing the session tables fails.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing
        Session.Remove("cProjectTableAjax")
        Session.Remove("cEmployeeTableAjax")
        ' The row index is sent one lower than the stored value. For example, a stored
        ' RowIndexForSelection of 5 gives rowIndex=4, along with the saved page number and the
        ' trimmed status text.
        Response.Redirect("Client.aspx?CurrentPageNo=" & Me.ViewState("CurrentPageNo") & "&rowIndex=" & (Me.ViewState("RowIndexForSelection") - 1) & "&Status=" & cmbClientStatus.SelectedItem.Text.Trim)
    End Sub
    Private Sub fp_KillSessionVariables()

    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub
    'wants to delete all the details of the client from the listing page only 
    Private Sub fp_DeleteCP()
        Dim lcProjCount As OleDbCommand
        Dim lnProject As Short
        Dim lnResult As Short = 0
        lcProjCount = Nothing
        Try
            lcProjCount = New OleDbCommand("SELECT Count(*) FROM Project WHERE ClientID = ?;", CType(Session("cnGlobal"), OleDbConnection))
            lcProjCount.Parameters.AddWithValue("@ClientID", Trim(Session("cClientID")))
            ' The count is stored in a Short, so more than 32767 projects overflows. The Catch
            ' then reports it and no delete is attempted.
            lnProject = lcProjCount.ExecuteScalar()


            ' A client with any project is never deleted, and the user is told to delete the
            ' projects first.
            If lnProject > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('You cannot delete this client. There are project(s) associated with this client. You must delete the associated Project(s) prior to deleting the Client information.'); </script>")
            Else
                ' The Client row is removed through gf_DeleteRecord using the session's data
                ' provider. The event log write below sits in its own Try so a logging failure
                ' does not block the result message.
                lnResult = gf_DeleteRecord(Session("cClientID"), "ClientID", "Client", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))
                Try
                    'Call the write to event log file function to update the security eventlog file
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "Delete", Session("cClientID"))

                Catch ex As Exception
                End Try

                ' Only a result of 0 produces the success alert. Any other value shows no message.
                If (lnResult = 0) Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript>alert('Data Deleted Successfully');</script>")

                End If
            End If
        Catch ex As Exception
            ' Every alert here is registered with the same type and key, and a second registration
            ' with the same type and key is ignored, so at most one of these messages reaches the
            ' page.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript>alert('The client could not be deleted.');</script>")
        Finally
            ' This Finally always runs fp_CancelCP, so the buttons are reset whether the client
            ' was deleted, the delete was blocked by projects, or an error was reported.
            lcProjCount.Dispose()
            lcProjCount = Nothing
            lnResult = 0
            lnProject = 0
            fp_CancelCP()

        End Try

    End Sub
    ''' <summary>
    ''' Returns the buttons to their default state after a delete or cancel. Clone is turned off and
    ''' its browser handler is removed, and New and Group follow the user's permissions.
    ''' </summary>
    Public Sub fp_CancelCP()
        Try
            cmdClone.Enabled = False
            lnkClone.Enabled = False
            lnkClone.Attributes.Remove("onclick")
            cmdNew.Enabled = Session("AllowAddNew_Client")
            lnkNew.Enabled = Session("AllowAddNew_Client")
            cmdCancel.Enabled = False
            lnkCancel.Enabled = False
            cmdGroup.Enabled = Session("AllowGroupToUse_Client")
            lnkGroup.Enabled = Session("AllowGroupToUse_Client")

            SetGridEditMode()

        Catch ex As Exception
        End Try
    End Sub
    'User wants to cancel the new enty 
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        ' Reuses fp_ClickNew to clear the form and session mode, then sets New back on and Contact
        ' and Cancel off, so the user starts from an empty form.
        fp_ClickNew()
        cmdNew.Enabled = Session("AllowAddNew_Client")
        lnkNew.Enabled = Session("AllowAddNew_Client")

        cmdContact.Enabled = False
        LnkContact.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        ' Clears the session's stored client filter string, so the next search starts without the
        ' previous condition.
        Session("fs_ClieWhere") = ""
    End Sub


#End Region


End Class
