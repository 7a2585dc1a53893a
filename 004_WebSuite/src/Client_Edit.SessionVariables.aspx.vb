' Handles two jobs on the client edit page: cancelling an edit, and moving client data between the
' database, Session and the form controls. fp_ProcessSessionVariables can first reset every field
' to new-client defaults and then, if asked, fill the fields from the Client row for a given ID. A
' load sets edit mode and stores the client's ID, company and raw term and currency GUIDs in
' Session. It then turns those GUIDs into the names the dropdowns are keyed by. All queries use
' the OleDb connection kept in Session("cnGlobal"), and a failed load shows a browser alert
' instead of raising an exception.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls

Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Cancel puts the page back into a blank new-client state through fp_ClickNew. It then
    ''' re-enables the New controls only if the session permission flag allows adding clients, and
    ''' clears the client filter held in Session("fs_ClieWhere").
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_ClickNew()
        Me.cmdNew.Enabled = CBool(Session("AllowAddNew_Client"))
        Me.lnkNew.Enabled = CBool(Session("AllowAddNew_Client"))
        Session("fs_ClieWhere") = ""
        ' Once cancelled there is no edit left to cancel, so both Cancel controls are disabled
        ' until something enables them again.
        Me.cmdCancel.Enabled = False
        Me.lnkCancel.Enabled = False
    End Sub
    ''' <summary>
    ''' pDoReset and pDoFlood work independently. Passing both as True clears the form before
    ''' loading, so fields the loaded row leaves untouched (a null FedID, an empty memo, null FSID,
    ''' FSExpID or DefaultGroupID) show defaults rather than values left over from an earlier
    ''' client. Flooding with an empty pID changes nothing.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        If pDoReset Then
            txtCliID.Text = ""
            txtCliCo.Text = ""
            txtCliSt.Text = ""
            txtStreet2.Text = ""
            txtCliCity.Text = ""
            txtCliState.Text = ""
            txtCliZip.Text = ""
            txtCliCountry.Text = ""
            txtCliPhone.Text = ""
            txtCliFax.Text = ""
            txtCliEmail.Text = ""
            txtCliWeb.Text = ""
            txtCliFedId.Text = ""
            txtOther1.Text = ""
            txtOther2.Text = ""
            ' The date combos default to today as plain numbers, for example day 7 and month 3.
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            cmbYear.SelectedValue = Today.Year
            cmbClientStatus.SelectedValue = "Active"
            txtCliMemo.Text = ""
            txtcClientManager.Text = ""

            ddClientSalute.SelectedValue = ""
            txtFName.Text = ""
            txtMI.Text = ""
            txtLastName.Text = ""
            txtPhone.Text = ""
            txtMobile.Text = ""
            txtFax.Text = ""
            txtExt.Text = ""
            fpgetMET_MST()
            ' Default tax rates are read from Session after fpgetMET_MST runs. These reads are
            ' outside any Try, so a missing key raises an exception here.
            MainServiceTax.Text = Session("ClieMainServiceTax").ToString()
            MainExpenseTax.Text = Session("ClieMainExpenseTax").ToString()
            chkTaxExempted.Checked = False
            ' If either settings lookup fails, both exclusion boxes are left unchecked.
            Try
                Me.ChckMetToExcludeExpnstax.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", False, False, "")
                Me.ChckMstToExcludeSrvctax.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", False, False, "")
            Catch ex As Exception
                Me.ChckMetToExcludeExpnstax.Checked = False
                Me.ChckMstToExcludeSrvctax.Checked = False
            End Try
            txtOther3.Text = ""
            txtOther4.Text = ""
            txtOther5.Text = ""
            chkJointInvoice.Checked = False
            chkEmailInvoice.Checked = False
            ' The company-wide invoice message becomes the default for a new client. If the query
            ' fails, the field is left empty.
            Try
                txtMsgOnInvoice.Text = gf_ExecuteQueryScalar("Select MessageOnInvoice from Company", CType(Session("cnGlobal"), OleDbConnection))
            Catch ex As Exception
                txtMsgOnInvoice.Text = ""
            End Try

            ' The term and currency GUIDs are set to DBNull before fp_TermCurrencyCombo runs. The
            ' IsDBNull checks in the load step then skip the name lookups unless the loaded row
            ' supplies values.
            Session("Clie_TermID") = DBNull.Value
            Session("Clie_CurrencyID") = DBNull.Value
            fp_TermCurrencyCombo()
            ddClientTerm.SelectedValue = ""
            ddClientCurrency.SelectedValue = ""
            txtClientDefaultGroup.Text = "ALL"
        End If

        If pDoFlood Then
            Dim lds_CommError As OleDbDataReader = Nothing
            Dim lo_Command As OleDbCommand = Nothing
            Dim ls_SQL As String = String.Empty
            Dim ls_TermINVOICE As String = String.Empty
            Dim ls_CurrencyID As String = String.Empty
            Dim ls_ErrorMessage As String = String.Empty
            Try
                ' The ID is passed as an OleDb parameter, so its value is never spliced into the
                ' SQL text.
                If pID <> "" Then
                    ls_SQL = "SELECT * FROM Client WHERE ClientID = ?;"
                    lo_Command = New OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                    lo_Command.Parameters.AddWithValue("ClientID", pID)
                    lds_CommError = lo_Command.ExecuteReader
                    ' Each row read overwrites the fields, so if several rows match, the last one
                    ' wins. With no matching row, the fields stay as they were.
                    While lds_CommError.Read
                        Session("ClientMode") = "Edit"
                        ' Appending "" turns a DBNull column into an empty string, so a null
                        ' ClientCompany shows as "".
                        Session("cClientID") = lds_CommError("ClientID") & ""
                        Session("cClientCompany") = lds_CommError("ClientCompany") & ""
                        txtCliID.Text = lds_CommError("ClientID") & ""
                        txtCliCo.Text = lds_CommError("ClientCompany") & ""
                        txtCliSt.Text = lds_CommError("ClientStreet") & ""
                        txtStreet2.Text = lds_CommError("ClientStreet2") & ""
                        txtCliCity.Text = lds_CommError("ClientCity") & ""
                        txtCliState.Text = lds_CommError("ClientState") & ""
                        ' Zip and phone values are reformatted using per-field format strings kept
                        ' in Session. The last argument selects "Zip" or "Phone" handling.
                        txtCliZip.Text = gf_FormatPhoneNumber2((lds_CommError("ClientZip") & ""), CStr(Session("ClientZipFrmt")), "Zip")
                        txtCliCountry.Text = lds_CommError("ClientCountry") & ""
                        txtCliPhone.Text = gf_FormatPhoneNumber2(CStr((lds_CommError("ClientPhone") & "")), CStr(Session("ClientDetPhonFrmt")), "Phone")
                        txtCliFax.Text = gf_FormatPhoneNumber2(CStr((lds_CommError("ClientFax") & "")), CStr(Session("ClientMainFaxFrmt")), "Phone")
                        txtCliEmail.Text = lds_CommError("ClientEmail") & ""
                        txtCliWeb.Text = lds_CommError("ClientURL") & ""
                        ' A null FedID leaves the field with whatever it already held.
                        If IsDBNull(lds_CommError("ClientFedID")) = False Then
                            txtCliFedId.Text = gf_FormatPhoneNumber(CStr(lds_CommError("ClientFedID"))) & ""
                        End If
                        txtOther1.Text = lds_CommError("ClientOther1") & ""
                        txtOther2.Text = lds_CommError("ClientOther2") & ""
                        Dim ltmpDate As DateTime
                        If IsDBNull(lds_CommError("ClientSince")) = False Then
                            ltmpDate = CDate(lds_CommError("ClientSince"))
                            cmbDay.SelectedValue = ltmpDate.Day
                            cmbMonth.SelectedValue = ltmpDate.Month
                            ' The year is added to the combo if it is missing, so a client-since
                            ' year outside the prefilled range can still be selected.
                            gf_HandleMissingComboItem(cmbYear, CStr(ltmpDate.Year))
                            cmbYear.SelectedValue = ltmpDate.Year
                        Else
                            ' A null ClientSince selects the placeholder entries instead of a
                            ' date.
                            cmbDay.SelectedValue = "DD"
                            cmbMonth.SelectedValue = "MM"
                            cmbYear.SelectedValue = "YYYY"
                        End If
                        cmbClientStatus.SelectedValue = lds_CommError("Status") & ""
                        'memo
                        ls_ErrorMessage = lds_CommError("ClientMemo") & ""
                        If ls_ErrorMessage.Length > 0 Then
                            txtCliMemo.Text = CRTF2Text(ls_ErrorMessage)
                        End If
                        txtcClientManager.Text = lds_CommError("EmployeeID") & ""

                        ' A stored salutation that is not in the list (for example "Dr." when only
                        ' "Mr." and "Ms." exist) is added before being selected.
                        If (lds_CommError("ClientMainSalt") & "") <> "" Then gf_HandleMissingComboItem(ddClientSalute, gf_CleanString(lds_CommError("ClientMainSalt").ToString))
                        ddClientSalute.SelectedValue = gf_CleanString(lds_CommError("ClientMainSalt").ToString) & ""
                        txtFName.Text = lds_CommError("ClientFName") & ""
                        txtMI.Text = lds_CommError("ClientMI") & ""
                        txtLastName.Text = lds_CommError("ClientLName") & ""
                        txtPhone.Text = gf_FormatPhoneNumber2(CStr((lds_CommError("ClientMainPhone") & "")), CStr(Session("ClientMainPhoneFrmt")), "Phone")
                        txtMobile.Text = gf_FormatPhoneNumber2(CStr((lds_CommError("MobileNumber") & "")), CStr(Session("ClientDetMobileFrmt")), "Phone")
                        txtFax.Text = gf_FormatPhoneNumber2(CStr((lds_CommError("ClientMainFax") & "")), CStr(Session("ClientDetFaxFrmt")), "Phone")
                        txtExt.Text = lds_CommError("ClientMainExt") & ""
                        ' Null tax rates are shown as "0".
                        If IsDBNull(lds_CommError("MainServiceTax")) = False Then
                            MainServiceTax.Text = lds_CommError("MainServiceTax")
                        Else
                            MainServiceTax.Text = "0"
                        End If
                        If IsDBNull(lds_CommError("MainExpenseTax")) = False Then
                            MainExpenseTax.Text = lds_CommError("MainExpenseTax")
                        Else
                            MainExpenseTax.Text = "0"
                        End If
                        If IsDBNull(lds_CommError("NoTax")) = False Then
                            chkTaxExempted.Checked = lds_CommError("NoTax")
                        Else
                            ' The string "0" converts to False, so a null flag leaves the box
                            ' unchecked.
                            chkTaxExempted.Checked = "0"
                        End If
                        If IsDBNull(lds_CommError("MSTNoItemTax")) = False Then
                            ChckMstToExcludeSrvctax.Checked = lds_CommError("MSTNoItemTax")
                        Else
                            ChckMstToExcludeSrvctax.Checked = "0"
                        End If
                        If IsDBNull(lds_CommError("METNoItemTax")) = False Then
                            ChckMetToExcludeExpnstax.Checked = lds_CommError("METNoItemTax")
                        Else
                            ChckMetToExcludeExpnstax.Checked = "0"
                        End If
                        txtOther3.Text = lds_CommError("ClientOther3") & ""
                        txtOther4.Text = lds_CommError("ClientOther4") & ""
                        txtOther5.Text = lds_CommError("ClientOther5") & ""
                        ' These flags are converted without a null check. A value that cannot
                        ' become Boolean jumps to the Catch, and every later field stays unloaded.
                        chkJointInvoice.Checked = lds_CommError("Joint_Invoice")
                        chkEmailInvoice.Checked = lds_CommError("Email_Invoice")
                        ' The message is cleared first, so a client with no message shows an empty
                        ' field rather than the company default set during reset.
                        txtMsgOnInvoice.Text = ""
                        ls_ErrorMessage = lds_CommError("MessageOnInvoice") & ""
                        If ls_ErrorMessage.Length > 0 Then
                            txtMsgOnInvoice.Text = CRTF2Text(ls_ErrorMessage)
                        End If
                        ' The GUIDs are kept in Session so the lookups can run after the reader
                        ' closes. A null column leaves the earlier session value in place.
                        If IsDBNull(lds_CommError("TermID")) = False Then
                            Session("Clie_TermID") = lds_CommError("TermID")
                        End If
                        If IsDBNull(lds_CommError("CurrencyID")) = False Then
                            Session("Clie_CurrencyID") = lds_CommError("CurrencyID")
                        End If
                        If IsDBNull(lds_CommError("FSID")) = False Then
                            cmbsFS.SelectedValue = lds_CommError("FSID")
                        End If
                        If IsDBNull(lds_CommError("FSExpID")) = False Then
                            cmbFSExp.SelectedValue = lds_CommError("FSExpID")
                        End If
                        'Default group
                        If IsDBNull(lds_CommError("DefaultGroupID")) = False Then
                            txtClientDefaultGroup.Text = (lds_CommError("DefaultGroupID") & "")
                        End If
                    End While
                    ' The reader is closed before the lookups below run further commands on the
                    ' same shared connection.
                    lds_CommError.Close()
                    lds_CommError = Nothing
                    ' The GUID literal depends on the provider. For "SQL" it is a quoted '{...}'
                    ' string; for any other provider it uses the {guid {...}} form.
                    If IsDBNull(Session("Clie_TermID")) = False Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQL = "Select Name from TermsTable where TermID = '{" & Session("Clie_TermID").ToString() & "}'"
                        Else
                            ls_SQL = "Select Name from TermsTable where TermID = {guid {" & Session("Clie_TermID").ToString() & "}}"
                        End If
                        lo_Command = New OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        ' The term dropdown is keyed by term Name. If no TermsTable row matches,
                        ' ExecuteScalar returns Nothing and ToString throws, which ends in the
                        ' Catch.
                        ls_TermINVOICE = lo_Command.ExecuteScalar
                        ddClientTerm.SelectedValue = ls_TermINVOICE.ToString()
                    End If
                    If IsDBNull(Session("Clie_CurrencyID")) = False Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQL = "Select Country from CurrencyMultiplier where CurrencyID = '{" & Session("Clie_CurrencyID").ToString() & "}'"
                        Else
                            ls_SQL = "Select Country from CurrencyMultiplier where CurrencyID = {guid {" & Session("Clie_CurrencyID").ToString() & "}}"
                        End If
                        lo_Command = New OleDbCommand(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        ' The currency dropdown is keyed by the Country column, not by the GUID.
                        ls_CurrencyID = lo_Command.ExecuteScalar
                        ddClientCurrency.SelectedValue = ls_CurrencyID.ToString()
                    End If
                End If
            Catch Ex As Exception
                ' On any failure the user gets an alert, and fields filled before the failure stay
                ' on screen.
                ClientScript.RegisterStartupScript(Me.GetType(), "ClientLoadError", "alert('The client record could not be loaded completely. Please check the values shown before saving.');", True)
            Finally
                ' The reader is still open only when an exception interrupted the read loop, so it
                ' is closed here.
                If lds_CommError Is Nothing = False Then
                    lds_CommError.Close()
                    lds_CommError = Nothing
                End If
                lo_Command = Nothing
                ls_SQL = Nothing
                ls_TermINVOICE = Nothing
                ls_CurrencyID = Nothing
                ls_ErrorMessage = Nothing
            End Try
        End If
    End Sub

End Class
