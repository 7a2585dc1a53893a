' Edits an existing client record and drives the client page's toolbar. fp_Update builds one
' UPDATE on the Client row from the form's date, contact, tax, term, currency and flag fields,
' then logs the change, may auto-create a project and updates inactive client projects. State is
' shared through Session: "cnGlobal" holds the connection, "gs_DataProvider" picks JET or SQL
' syntax, permission flags set button states, and scratch keys carry the date parts and the term
' and currency IDs. The button handlers run the record action first and then refresh the controls,
' and Page_PreRender runs last to set the pop-up scripts and which buttons show.
Imports System
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Caching
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.Common
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Globalization
Imports System.Web
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.Web.Configuration

Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

#Region "Update Mode"

    ''' <summary>
    ''' The function updates the Client Data in the backend
    '''     Clients Table            
    ''' </summary>
    Private Sub fp_Update()
        ' Never assigned, so it stays Guid.Empty; the term and currency lookups store it when
        ' their query returns no row.
        Dim emptyGuid As Guid
        Dim vInsertCString As String
        Dim vDateCString1 As String = String.Empty
        Dim strTerm As String = String.Empty
        Dim strCurrency As String = String.Empty
        Dim cmdTerm As OleDbCommand = Nothing
        Dim vCmdObj As OleDbCommand = Nothing

        ' If anything in this block throws, the error is ignored and vDateCString1 stays
        ' String.Empty, which then reaches the date conversion in the next block.
        Try
            If objCustomUIClient.ValidateOtherFieldsForTypes(Page) = False Then
                Exit Sub
            End If

            ' A placeholder or blank in any one of the three combos replaces all three parts with
            ' today's date, so a partly chosen date is never saved. Example: month 3, day "DD",
            ' year 2020 stores today's day, month and year.
            If (cmbMonth.SelectedItem.Text = "MM") Or (cmbDay.SelectedItem.Text = "DD") Or (cmbYear.SelectedItem.Text = "YYYY") Or (cmbMonth.SelectedItem.Text = "") Or (cmbDay.SelectedItem.Text = "") Or (cmbYear.SelectedItem.Text = "") Then
                Session("ClientDay") = Today.Day
                Session("ClientMonth") = Today.Month
                Session("ClientYear") = Today.Year
            Else
                Session("ClientDay") = cmbDay.SelectedValue
                Session("ClientMonth") = cmbMonth.SelectedValue
                Session("ClientYear") = cmbYear.SelectedValue
            End If

            ' This repeats the placeholder test against the stored selected values rather than the
            ' item texts, so a combo whose value (not text) is a placeholder still falls back to
            ' today.
            If Session("ClientMonth").ToString = "MM" Or Session("ClientDay").ToString = "DD" Or Session("ClientYear").ToString = "YYYY" Then
                vDateCString1 = mdlGProc.gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                vDateCString1 = mdlGProc.gf_ConvertDateToString(Session("ClientDay"), Session("ClientMonth"), Session("ClientYear"))
            End If
        Catch ex As Exception
        End Try

        Try
            vInsertCString = "UPDATE Client SET "
            vCmdObj = New OleDbCommand()
            ' The command borrows the session's connection, which must already be open for
            ' ExecuteNonQuery and ExecuteScalar to run.
            vCmdObj.Connection = Session("cnGlobal")
            ' Date literal syntax depends on the provider: JET gets #-delimited values and SQL
            ' gets quoted ones. Any other provider adds neither ClientSince nor LastUpdated.
            ' LastUpdated is the current time converted to UTC.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    vInsertCString = vInsertCString & "ClientSince = #" & mdlGProc.MakeUSDATE(CDate(vDateCString1), False) & "#, "
                    vInsertCString = vInsertCString & "LastUpdated = #" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
                Case "SQL"
                    vInsertCString = vInsertCString & "ClientSince = '" & mdlGProc.MakeUSDATE(vDateCString1) & "',"
                    vInsertCString = vInsertCString & "LastUpdated = '" & mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "',"
                Case Else
            End Select
            ' Each text field has its single quotes removed and is cleaned, then
            ' gf_AppendSQLUpdateString turns it into the literal fragment for that column. A comma
            ' is appended after every fragment.
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientCompany", mdlGProc.gf_CleanString(txtCliCo.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientStreet", mdlGProc.gf_CleanString(txtCliSt.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientStreet2", mdlGProc.gf_CleanString(txtStreet2.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientCity", mdlGProc.gf_CleanString(txtCliCity.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientState", mdlGProc.gf_CleanString(txtCliState.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientCountry", mdlGProc.gf_CleanString(txtCliCountry.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientEmail", mdlGProc.gf_CleanString(txtCliEmail.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientURL", mdlGProc.gf_CleanString(txtCliWeb.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientOther1", mdlGProc.gf_CleanString(txtOther1.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientOther2", mdlGProc.gf_CleanString(txtOther2.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            ' Zip and federal ID go through the phone-number cleaner, like the phone and fax
            ' fields.
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientZip", mdlGProc.gf_CleanPhoneNumber(txtCliZip.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientPhone", mdlGProc.gf_CleanPhoneNumber(txtCliPhone.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientFax", mdlGProc.gf_CleanPhoneNumber(txtCliFax.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientFedID", mdlGProc.gf_CleanPhoneNumber(txtCliFedId.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            ' OleDb binds "?" placeholders by position and ignores parameter names. Every
            ' AddWithValue must therefore run in the same order as its "?" appears in the text:
            ' ClientMemo, Status, EmployeeID, ClientMainSalt, FSID, FSExpID, DefaultGroupID,
            ' ClientID. The memo goes in as a parameter, so its quotes are kept.
            vInsertCString = vInsertCString & "ClientMemo = ?,"
            vCmdObj.Parameters.AddWithValue("@ClientMemo", txtCliMemo.Text)
            vInsertCString = vInsertCString & "Status = ?,"
            vCmdObj.Parameters.AddWithValue("@Status", mdlGProc.gf_CleanString(cmbClientStatus.SelectedValue))
            vInsertCString = vInsertCString & "EmployeeID = ?,"
            vCmdObj.Parameters.AddWithValue("@EmployeeID", mdlGProc.gf_CleanString(txtcClientManager.Text))
            vInsertCString = vInsertCString & "ClientMainSalt = ?,"
            vCmdObj.Parameters.AddWithValue("@ClientMainSalt", mdlGProc.gf_CleanString(ddClientSalute.SelectedValue))
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientFName", mdlGProc.gf_CleanString(txtFName.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientMI", mdlGProc.gf_CleanString(txtMI.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientLName", mdlGProc.gf_CleanString(txtLastName.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientMainExt", mdlGProc.gf_CleanString(txtExt.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientMainPhone", mdlGProc.gf_CleanPhoneNumber(txtPhone.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("MobileNumber", mdlGProc.gf_CleanPhoneNumber(txtMobile.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientMainFax", mdlGProc.gf_CleanPhoneNumber(txtFax.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","

            ' The chosen term name and currency country are stored in Session, then resolved to
            ' their IDs below.
            Session("Clie_TermName") = ddClientTerm.SelectedValue.ToString
            Session("Clie_CurrencyCountry") = ddClientCurrency.SelectedValue.ToString

            cmdTerm = Nothing
            ' A blank term choice skips the lookup and leaves Session("Clie_TermID") holding
            ' whatever it last held. When no row matches, ExecuteScalar returns Nothing and the
            ' empty Guid is stored. A failed lookup is ignored.
            If Session("Clie_TermName") <> "" Then
                Try
                    strTerm = "Select TermID from TermsTable where Name = ?"
                    cmdTerm = New OleDbCommand(strTerm, Session("cnGlobal"))
                    cmdTerm.Parameters.AddWithValue("@Name", Session("Clie_TermName").ToString)
                    Dim objT As Object = cmdTerm.ExecuteScalar
                    ' DirectCast succeeds only if the column comes back as a Guid. Any other value
                    ' throws and is caught just below, so the session key keeps its earlier value.
                    Dim result2 As Guid = If(objT Is Nothing, emptyGuid, DirectCast(objT, Guid))
                    Session("Clie_TermID") = result2.ToString
                Catch ex As Exception
                Finally
                    ' The command is disposed on every path so the variable can be reused for the
                    ' currency lookup.
                    cmdTerm.Dispose()
                    cmdTerm = Nothing
                End Try
            End If
            ' Same pattern as the term lookup: no row stores the empty Guid, and a blank choice or
            ' a failure leaves the previous session value.
            If Session("Clie_CurrencyCountry") <> "" Then
                Try
                    strCurrency = "Select CurrencyID from CurrencyMultiplier where Country = ?"
                    cmdTerm = New OleDbCommand(strCurrency, Session("cnGlobal"))
                    cmdTerm.Parameters.AddWithValue("@Country", Session("Clie_CurrencyCountry").ToString)
                    Dim objT As Object = cmdTerm.ExecuteScalar
                    Dim result2 As Guid = If(objT Is Nothing, emptyGuid, DirectCast(objT, Guid))
                    Session("Clie_CurrencyID") = result2.ToString
                Catch ex As Exception
                Finally
                    cmdTerm.Dispose()
                    cmdTerm = Nothing
                End Try
            End If

            ' TermID and CurrencyID are written only for the SQL provider, as braced GUID strings
            ' inside quotes. JET and other providers leave both columns unchanged.
            If Not IsDBNull(Session("Clie_TermID")) Then
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                    Case "SQL"
                        vInsertCString = vInsertCString & "TermID = '{" & Session("Clie_TermID").ToString & "}', "
                    Case Else
                End Select
            End If
            If Not IsDBNull(Session("Clie_CurrencyID")) Then
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                    Case "SQL"
                        vInsertCString = vInsertCString & "CurrencyID = '{" & Session("Clie_CurrencyID").ToString & "}', "
                    Case Else
                End Select
            End If

            vInsertCString = vInsertCString & "FSID = ?,"
            ' Fund source IDs come from the selected combo values. Their "?" order must match the
            ' parameter order above.
            vCmdObj.Parameters.AddWithValue("@FSID", cmbsFS.SelectedItem.Value)
            vInsertCString = vInsertCString & "FSExpID = ?,"
            vCmdObj.Parameters.AddWithValue("@FSExpID", cmbFSExp.SelectedItem.Value)

            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientOther3", mdlGProc.gf_CleanString(txtOther3.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientOther4", mdlGProc.gf_CleanString(txtOther4.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("ClientOther5", mdlGProc.gf_CleanString(txtOther5.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ","

            ' The tax rates are passed with type "number", unlike the "String" fields above.
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("MainServiceTax", MainServiceTax.Text, "number", Session("gs_DataProvider")) & ","
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("MainExpenseTax", MainExpenseTax.Text, "number", Session("gs_DataProvider")) & ","
            ' VB converts True to -1, so Checked * -1 yields 1 for checked and 0 for unchecked.
            ' Example: True * -1 = 1 and False * -1 = 0.
            vInsertCString = vInsertCString & "NoTax = " & chkTaxExempted.Checked * -1 & ", "

            vInsertCString = vInsertCString & "MSTNoItemTax = " & ChckMstToExcludeSrvctax.Checked * -1 & ", "
            vInsertCString = vInsertCString & "METNoItemTax = " & ChckMetToExcludeExpnstax.Checked * -1 & ", "

            vInsertCString = vInsertCString & "Joint_Invoice = " & chkJointInvoice.Checked * -1 & ", "
            vInsertCString = vInsertCString & "Email_Invoice = " & chkEmailInvoice.Checked * -1 & ", "

            vInsertCString = vInsertCString & "DefaultGroupID = ?,"
            vCmdObj.Parameters.AddWithValue("@DefaultGroupID", txtClientDefaultGroup.Text)

            ' Long messages are cut to 255 characters in the textbox itself, so the page also
            ' shows the shortened text. Example: a 300-character message keeps its first 255
            ' characters.
            If txtMsgOnInvoice.Text.Length > 255 Then txtMsgOnInvoice.Text = txtMsgOnInvoice.Text.Substring(0, 255)

            ' This is the last SET fragment and has no trailing comma because WHERE follows. A
            ' column added after it needs a comma before it.
            vInsertCString = vInsertCString & mdlGProc.gf_AppendSQLUpdateString("MessageOnInvoice", mdlGProc.gf_CleanString(txtMsgOnInvoice.Text.Replace("'", "")), "String", Session("gs_DataProvider")) & ""
            vInsertCString = vInsertCString + " WHERE ClientID = ?;"
            ' ClientID is added last because its "?" is the last placeholder in the statement.
            vCmdObj.Parameters.AddWithValue("@ClientID", Session("cClientID").ToString)

            vCmdObj.CommandText = vInsertCString
            ' The affected-row count is not checked, so a ClientID that matches no row still
            ' reaches the success message.
            vCmdObj.ExecuteNonQuery()
            Try
                ' A failure to write the event log is ignored, so the save is still reported as
                ' successful.
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Modify", Session("cClientID"))
            Catch EX As Exception

            End Try
            ' Auto-add with a blank project code shows a warning and returns before the success
            ' message. By then the client row has already been updated and the inactive projects
            ' are still processed.
            If (chkAutoAdd.Checked And txtProjCode.Text = "") Then
                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> alert('You have chosen to create a new Project for this client automatically. This operation can not be completed if the Project Code is blank.'); </script>")
                fp_UpdateInactiveClientProjects(Request.Form("Hidden1"))
                Exit Sub
            Else
                'added for changes in project tab
                If chkAutoAdd.Checked = True Then

                    ' The project is created only when ChkNewProjValues passes. The checkbox and
                    ' the code and phase boxes are then cleared so a later update does not create
                    ' the same project again.
                    If ChkNewProjValues(True) = True Then
                        fp_AutoAddNewProject()
                        chkAutoAdd.Checked = False
                        txtProjCode.Text = ""
                        txtProjPhase.Text = ""
                    End If
                End If
            End If
            ' The Hidden1 form field is passed straight through to the inactive-project update.
            fp_UpdateInactiveClientProjects(Request.Form("Hidden1"))
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data updated successfully','MID'); </script>")
        Catch Ex As Exception
            ' Any error while building or running the statement shows one generic alert. The
            ' UPDATE may or may not have run, depending on where the error occurred.
            Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> alert('Error! Ocurred while Updating data.' ); </script>")
        Finally

            vInsertCString = Nothing
            vDateCString1 = Nothing

            ' Only the command is disposed. The connection belongs to the session and stays open.
            If vCmdObj IsNot Nothing Then vCmdObj.Dispose()
            vCmdObj = Nothing

        End Try
    End Sub

#End Region

#Region " Function to get Global Variables BR"

    ''' <summary>
    ''' Both rates default to 0 first. A null company value (DBNull) is reset to 0. A query error is
    ''' rethrown to the caller after the command is disposed.
    ''' </summary>
    Private Sub fpgetMET_MST()
        Session("ClieMainServiceTax") = 0
        Session("ClieMainExpenseTax") = 0
        Dim objCmd As OleDbCommand = Nothing
        Dim strSQLString As String = String.Empty

        Try
            strSQLString = "SELECT MainServiceTax FROM company;"
            objCmd = New OleDbCommand(strSQLString, Session("cnGlobal"))
            Session("ClieMainServiceTax") = objCmd.ExecuteScalar
        Catch ex As Exception
            Throw ex
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        ' ExecuteScalar returns DBNull for a null column, which is why this check is needed before
        ' the value is used as a number.
        If IsDBNull(Session("ClieMainServiceTax")) Then
            Session("ClieMainServiceTax") = 0
        End If

        Try
            strSQLString = "SELECT MainExpenseTax FROM company;"
            objCmd = New OleDbCommand(strSQLString, Session("cnGlobal"))
            Session("ClieMainExpenseTax") = objCmd.ExecuteScalar
        Catch ex As Exception
            Throw ex
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try

        If IsDBNull(Session("ClieMainExpenseTax")) Then
            Session("ClieMainExpenseTax") = 0
        End If

    End Sub

#End Region

    ''' <summary>
    ''' A client ID that is blank or only spaces registers a startup alert and returns False.
    ''' Otherwise it returns True.
    ''' </summary>
    Private Function ff_RequiredFieldsExists() As Boolean
        If Trim(txtCliID.Text) = "" Then
            Page.ClientScript.RegisterStartupScript(Me.GetType, "Alert Message", "<script language=Javascript> alert('Client ID is a required field and cannot be left blank.'); </script>")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' txtOther and othertype are parallel arrays matched by index, so othertype needs at least as
    ''' many entries as txtOther. Blank boxes and unrecognised types pass without checks. The first
    ''' invalid box is cleared, triggers an alert and returns False at once.
    ''' </summary>
    Private Function fp_ValidateClientOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim i As Int16
        Try
            For i = 0 To txtOther.Length - 1 Step 1
                If txtOther(i).Text <> "" Then
                    Select Case othertype(i).ToUpper()
                        Case "NUMERIC"
                            If (Not (IsNumeric(txtOther(i).Text.Trim))) Then
                                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If (Not (IsDate(txtOther(i).Text.Trim()))) Then
                                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' The currency text is parsed with currency styles and then
                                ' reformatted. Example: under a US culture "$1,234.5" parses to
                                ' 1234.5 and is then written back as currency text.
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim(), System.Globalization.NumberStyles.Currency))
                                txtOther(i).Text = Format(txtOther(i).Text.Trim(), "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next
            Return True
        Catch Ex As Exception
            Throw Ex
        End Try
    End Function

#Region " Event Handlers "


#Region "Print Button Click handler"

    ''' <summary>
    ''' The image button and the link both open the same detail report with the same arguments.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        mdlGProc.gp_OpenReport("Client Master File(Details)", Session, Page, (True), (False))
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        mdlGProc.gp_OpenReport("Client Master File(Details)", Session, Page, (True), (False))
    End Sub

#End Region

#Region "Help Button Click handler"

    ''' <summary>
    ''' Both help controls only clear the client mode flag.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session("ClientMode") = ""
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ClientMode") = ""
    End Sub

#End Region


    ''' <summary>
    ''' After saving, the page's controls are refreshed and the buffer state is reset to "0". Clone
    ''' and New follow the add permission, so the next record can be started from here.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveRecord()
        fp_HideShowControls()
        txtBufferState.Value = "0"
        cmdClone.Enabled = Session("AllowAddNew_Client")
        lnkClone.Enabled = Session("AllowAddNew_Client")
        cmdNew.Enabled = Session("AllowAddNew_Client")
        lnkNew.Enabled = Session("AllowAddNew_Client")
    End Sub

    ''' <summary>
    ''' Update refreshes the controls and resets the buffer state, but unlike save it leaves the
    ''' Clone and New buttons as they are.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_Update()
        fp_HideShowControls()
        txtBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' The link reuses the image button handler, which does not read sender or e, so passing
    ''' Nothing is enough.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' Puts the page into edit mode for an existing client. The ID box is locked and Save is
    ''' disabled, while Update, Clone and Group follow the session permission flags. Any error while
    ''' setting them is ignored.
    ''' </summary>
    Private Sub SetGridEditMode()
        Try
            txtCliID.Enabled = False
            txtCliCo.Focus()
            Session("MainImageCover") = False
            cmdClone.Enabled = Session("AllowAddNew_Client")
            lnkClone.Enabled = Session("AllowAddNew_Client")
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdGroup.Enabled = Session("AllowGroupToUse_Client")
            lnkGroup.Enabled = Session("AllowGroupToUse_Client")
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdContact.Enabled = True
            LnkContact.Enabled = True
            cmdUpdate.Enabled = Session("AllowUpdate_Client")
            lnkUpdate.Enabled = Session("AllowUpdate_Client")
        Catch Ex As Exception

        End Try
    End Sub

    Protected Sub cmdClone_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClone.Click

    End Sub

    Protected Sub cmdGroup_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdGroup.Click


    End Sub

    ''' <summary>
    ''' PreRender runs after the click handlers, so the enabled states read here already include the
    ''' changes made by save or update.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
        fp_ControlAttributesClientGeneral()
        fp_ControlAttributesClientDetails()
        ' The contact pop-up is wired only when Update is enabled, which means a saved client is
        ' loaded. The client ID is URL-encoded for the query string and then JavaScript-encoded
        ' because it sits inside a quoted script literal.
        If cmdUpdate.Enabled = True Then
            'Code to open the Contact popup
            cmdContact.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContact.aspx?cliID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtCliID.Text)) & "','ClientContact','status=0,top=70,left=70,toolbar=0,height=560,scrollbars=1,resizable=0,width=960');Nwnd.focus();return false;")
            LnkContact.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContact.aspx?cliID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtCliID.Text)) & "','ClientContact','status=0,top=70,left=70,toolbar=0,height=560,scrollbars=1,resizable=0,width=960');Nwnd.focus();return false;")
        Else
            cmdContact.Attributes.Remove("onclick")
            LnkContact.Attributes.Remove("onclick")
        End If
        ' Save and Update show only when enabled. If both are disabled, Save is still shown
        ' (disabled) so the toolbar never loses both.
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled
        If cmdSave.Enabled = False And cmdUpdate.Enabled = False Then
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If
        ' The custom fields are rebuilt and rendered on every request, so they reflect the latest
        ' posted values.
        objCustomUIClient.CreateCustomList()
        objCustomUIClient.RenderCustomFields("")
        ' A disabled image button also has the onclick script removed from its matching link, so
        ' the link cannot run the action the button blocks.
        If cmdTasks.Enabled = False Then
            lnkTasks.Attributes.Remove("onclick")
        End If
        If cmdClone.Enabled = False Then
            lnkClone.Attributes.Remove("onclick")
        End If
    End Sub
End Class
