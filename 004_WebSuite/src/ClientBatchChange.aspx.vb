' Lets a user apply one set of field values to many Client records at once. On the first load it
' checks the session and sets controls from the security session flags. It then fills the client
' grid, which is narrowed by EmployeeControl when security is on, and the term and currency
' dropdowns, and ticks any clients passed in the CIDs query string. On save, from either the
' button or the link, it loads the target Client rows into a DataTable and overwrites only the
' columns whose checkboxes are ticked. Those rows are either the ticked grid rows or the members
' of one client group. It logs each client and writes all rows back in one OleDbCommandBuilder
' update, using the shared OleDb connection kept in Session("cnGlobal").
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ClientBatchChange
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the ticked state of the grid row being examined in the selection loop of
    ''' fp_ApplyBatchChange; nothing else reads it.
    ''' </summary>
    Dim ls_Checked As Boolean

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'If the users session has expired go no further
        If Session("ID") <> Me.Session.SessionID Then

            'Do not allow the screen to Load if the Session Variables have Expired
            Me.MaintainScrollPositionOnPostBack = False
            ' Response.End stops the request here (it raises ThreadAbortException), so none of the
            ' setup below runs once the session ID no longer matches Session("ID").
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If

        'This code should always appear at the beginning of the page load event
        If Page.IsPostBack = False Then
            ' The order of this first-load setup matters: fp_GetBatchClientIDs can only tick rows
            ' after fp_FillClientsForDD has bound the grid. fp_SecurityCheckClient disables
            ' controls before optClients_CheckedChanged sets the default selection mode.
            fp_ApplyCustomLabels()
            'Add Global Client Variable
            gp_AddGlobalClientVar(Me.Page)

            ' Keeps the session's decimal-place setting in a hidden field for client-side script.
            txtDecPlaces.Value = CStr(Session("No_Decimals"))
            fp_SecurityCheckClient()
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, False)
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            fp_FillClientsForDD()
            fp_FillCombos()
            ' Called directly with no sender, so every first load starts in individual-client mode
            ' rather than client-group mode.
            optClients_CheckedChanged(Nothing, Nothing)
            fp_SetMaxLength()
            fp_GetBatchClientIDs()
        End If
    End Sub

    ''' <summary>
    ''' Sets which controls the user may use from the session permission flags. Supervisor, or
    ''' security switched off, gets all three flags set to 1, and later checks treat them as
    ''' granted. A user allowed to use clients loses only the group option and/or the save controls
    ''' for the flags that are False. Anyone else loses both the group controls and saving.
    ''' </summary>
    Private Sub fp_SecurityCheckClient()
        'Should security be on?
        If Session("gs_UserID").Trim.ToUpper = "SUPERVISOR" Or Session("gb_SecurityOn") = False Then
            Session("AllowToUse_Client") = 1
            Session("AllowUpdate_Client") = 1
            Session("AllowGroupUpdate_Client") = 1
        ElseIf Session("AllowToUse_Client") = True Then
            If Session("AllowGroupUpdate_Client") = False Then
                optClientGroup.Enabled = False
                txtClientGroup.Enabled = False
            End If
            If Session("AllowUpdate_Client") = False Then
                cmdSave.Enabled = False
                lnkSave.Enabled = False
            End If
        Else
            optClientGroup.Enabled = False
            txtClientGroup.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Runs on every PreRender, so these client-side handlers are attached to the rendered markup
    ''' on each request, postbacks included.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        ' Returning false from onclick keeps the help button from posting the page back.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/client_batch_change.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/client_batch_change.htm',false);return false;")

        ' Opens the shared list popup and passes the target textbox name (txtClientMgr) in the
        ' query string. The group picker below does the same for txtClientGroup.
        imgListMangr.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtClientMgr&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        ' Typing clears the box if it holds a '[' character, then runs the client-side match
        ' lookup; autocomplete is off so the browser list does not cover the lstMatch list.
        txtClientMgr.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event);")
        txtClientMgr.Attributes.Add("autocomplete", "off")
        txtClientMgr.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtClientMgr')")

        imgListGroups.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=10&ReqObj=0&reqtextbxName=txtClientGroup&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        txtClientGroup.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event);")
        txtClientGroup.Attributes.Add("autocomplete", "off")
        txtClientGroup.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtClientGroup')")

        ' All three date dropdowns call the same validator with the same three control names, so a
        ' change to any part rechecks the whole date.
        cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")

        txtClientCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtClientState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtClientCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' When gf_SetMaskAttributes returns False for the session's format, the field falls back
        ' to the checkPhoneFax keypress filter. Fax and ZIP below follow the same pattern.
        If Not gf_SetMaskAttributes(txtContactPhone, Session("ClientDetPhonFrmt")) Then
            txtContactPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        If Not gf_SetMaskAttributes(txtMainConFax, Session("ClientMainFaxFrmt")) Then
            txtMainConFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        If Not gf_SetMaskAttributes(txtClientZip, Session("ClientZipFrmt")) Then
            txtClientZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' Tax rates accept numeric keystrokes only; RatesEdited runs when the field loses focus.
        txtMainServiceTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMainServiceTax.Attributes.Add("onblur", "javascript:RatesEdited('txtMainServiceTax');")
        txtMainServiceTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMainExpenseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMainExpenseTax.Attributes.Add("onblur", "javascript:RatesEdited('txtMainExpenseTax');")
        txtMainExpenseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMainConExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtMainConExt.Attributes.Add("onblur", "javascript:RatesEdited('txtMainConExt')")

        txtFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtLastName.Attributes.Add("onblur", "javascript:CleanString(this)")
        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")

    End Sub

    ''' <summary>
    ''' Binds gridClient to Client rows ordered by ClientID and sets the selection summary text. It
    ''' runs only on the first load, so the grid items used by fp_ApplyBatchChange and
    ''' fp_GetBatchClientIDs come from this binding. Each row gets a constant SEL column of 0.
    ''' </summary>
    Private Sub fp_FillClientsForDD()
        Dim ls_SQL As String = ""
        Dim lo_Dataadapter As OleDb.OleDbDataAdapter = Nothing
        Dim lds_Clients As New DataSet
        ' Tracks whether the security join was appended, so the one positional parameter is added
        ' only when the SQL contains its '?'.
        Dim lb_UserParam As Boolean = False

        Try
            ls_SQL = "SELECT Client.ClientID, ClientLName, ClientFName, ClientCompany,0 AS SEL "
            ls_SQL = ls_SQL & "FROM Client "

            'if security is on, Check the Employee Control Table to locate records for Projects this employee is assigned to
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And _
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                'Inner Query SQL
                ls_SQL = ls_SQL & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                ' Restricts the list to clients with at least one project linked to this user's
                ' EmployeeID through an EmployeeControl row of ControlType 1. DISTINCT keeps a
                ' client with several such projects from appearing more than once.
                ls_SQL = ls_SQL & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ls_SQL = ls_SQL & "EmployeeControl.EmployeeID = ?) EC2 "
                ls_SQL = ls_SQL & "ON Project.ProjectID = EC2.ControlID) EC "
                ls_SQL = ls_SQL & "ON Client.ClientID = EC.ClientID "
                lb_UserParam = True
            End If

            ls_SQL = ls_SQL & "ORDER BY Client.ClientID;"
            lo_Dataadapter = New OleDb.OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If lb_UserParam Then
                ' OleDb binds '?' placeholders by position, not name, so the user ID fills the
                ' single placeholder in the join.
                lo_Dataadapter.SelectCommand.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
            End If
            If lds_Clients.Tables("ClientMgr") IsNot Nothing Then
                lds_Clients.Tables("ClientMgr").Rows.Clear()
            End If
            lo_Dataadapter.Fill(lds_Clients, "ClientMgr")
            ' When no rows come back, the grid is not rebound and keeps whatever it showed before.
            If lds_Clients.Tables("ClientMgr").Rows.Count > 0 Then
                gridClient.DataSource = lds_Clients.Tables("ClientMgr")
                gridClient.DataBind()
            End If
            ' "Not Set" is the exact text fp_ApplyBatchChange checks for in client mode before it
            ' looks at the grid.
            If lds_Clients.Tables("ClientMgr").Select("Sel <> False").Length = 0 Then
                txtClientSelections.Text = "Not Set"
            Else
                ' Example: with 3 matching rows and a custom label of "Clients", the box reads "3
                ' Clients Selelcted" and the hidden count field holds 3.
                txtClientSelections.Text = lds_Clients.Tables("ClientMgr").Select("Sel <> False").Length & " " & Session("gs_Employee_CusLabels_0") & " Selelcted"
                CountHiddenField.Value = lds_Clients.Tables("ClientMgr").Select("Sel <> False").Length
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            'Dispose objects
            lo_Dataadapter.Dispose()
            lds_Clients.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Fills the payment-term and currency dropdowns, each from a single query, and puts a blank
    ''' row first in each list. fp_ApplyBatchChange relies on that first row and skips any dropdown
    ''' whose SelectedIndex is 0.
    ''' </summary>
    Private Sub fp_FillCombos()
        Dim ls_SQL As String = String.Empty
        Dim lo_DataTable As DataTable = Nothing
        Dim lo_DatarowNew As DataRow = Nothing

        Try
            ls_SQL = "SELECT TermID,Name FROM TermsTable;"
            ddClientTerm.DataValueField = "TermID"
            ddClientTerm.DataTextField = "Name"
            lo_DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL, 1, 10, Session("MaximumRecords"), True)

            ' The new row's first column is set to Guid.Empty and its text column is left empty,
            ' so the first item shows blank and means "no change".
            lo_DatarowNew = lo_DataTable.NewRow()
            lo_DatarowNew(0) = Guid.Empty
            lo_DataTable.Rows.InsertAt(lo_DatarowNew, 0)

            ddClientTerm.DataSource = lo_DataTable
            ddClientTerm.DataBind()

            ls_SQL = "SELECT CurrencyID,Country FROM CurrencyMultiplier;"
            ddClientCurrency.DataValueField = "CurrencyID"
            ddClientCurrency.DataTextField = "Country"

            lo_DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL, 1, 10, Session("MaximumRecords"), True)
            lo_DatarowNew = lo_DataTable.NewRow()
            lo_DatarowNew(0) = Guid.Empty
            lo_DataTable.Rows.InsertAt(lo_DatarowNew, 0)

            ddClientCurrency.DataSource = lo_DataTable
            ddClientCurrency.DataBind()
            ' Only the currency table is disposed here; the term table is still referenced by
            ' ddClientTerm's DataSource.
            lo_DataTable.Dispose()
            lo_DataTable = Nothing
            lo_DatarowNew = Nothing

        Catch ex As Exception
            gp_ExceptionHandler(ex)
            If lo_DataTable IsNot Nothing Then
                lo_DataTable.Dispose()
            End If
            lo_DataTable = Nothing
            lo_DatarowNew = Nothing

        Finally
            ls_SQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Page title and radio caption use the customer-defined label for clients, for example
    ''' "Clients Batch Change" and "Clients(s):".
    ''' </summary>
    Private Sub fp_ApplyCustomLabels()
        Page.Title = Session("Client_CustomLabel") & " Batch Change"
        optClients.Text = Session("Client_CustomLabel") & "(s):"
    End Sub

    ''' <summary>
    ''' Applies the batch edit. It first checks permissions and that a target was chosen. It then
    ''' builds a SELECT of the target Client rows with positional parameters and lets
    ''' OleDbCommandBuilder derive the UPDATE. Only fields whose checkbox is ticked and whose input
    ''' is filled are changed, but Email_Invoice, Joint_Invoice and NoTax are written on every row
    ''' each time.
    ''' </summary>
    Private Sub fp_ApplyBatchChange()
        'An alternative would have been Multiselect Listbox.
        If Session("AllowToUse_Client") = False Or Session("AllowUpdate_Client") = False Or _
            (optClientGroup.Checked And Session("AllowGroupUpdate_Client") = False) Then
            ' Repeats the permission rules on the server using the session flags that
            ' fp_SecurityCheckClient set, so disabled controls are not the only guard.
            Alert.Show("You do not have permission to change " & Session("Client_CustomLabel") & "(s)", "alert")
            Exit Sub
        End If
        If optClients.Checked Then
            ' This text check relies on the summary set by fp_FillClientsForDD or
            ' fp_GetBatchClientIDs. The grid loop below still rejects an empty tick set.
            If txtClientSelections.Text.Trim = "Not Set" Then
                Alert.Show("Please select " & Session("Client_CustomLabel") & "(s) to be changed", "alert")
                Exit Sub
            End If
        Else
            If txtClientGroup.Text.Trim = "" Then
                Alert.Show("Please select " & Session("Client_CustomLabel") & " Group to be changed", "alert")
                Exit Sub
            End If
        End If

        Dim lstr_SQL As String = String.Empty
        Dim lo_DataAdapt As OleDb.OleDbDataAdapter = Nothing
        Dim lstr_Command As Text.StringBuilder = New Text.StringBuilder
        Dim ldt_Clients As New DataTable
        Dim li_Cntr As Int16 = 0
        Dim lb_CorrectDate As Boolean = True
        Dim lst_ClientSince As String = String.Empty
        Dim lo_Params As New List(Of String)

        Try
            ' Both modes share this outer query; in group mode the IN list is a subquery instead
            ' of a list of placeholders.
            lstr_Command.Append("SELECT Client.* FROM Client WHERE ClientID IN (")

            If optClients.Checked Then
                For li_Cntr = 0 To gridClient.Items.Count - 1
                    ' The grid template keeps the checkbox at Controls(1) of the first cell, and
                    ' the ClientID is the text of the second cell.
                    ls_Checked = CType(gridClient.Items(li_Cntr).Cells(0).Controls(1), CheckBox).Checked
                    If ls_Checked Then
                        lstr_Command.Append("?,")
                        lo_Params.Add(gridClient.Items(li_Cntr).Cells(1).Text.Trim)
                    End If
                Next
                If lo_Params.Count = 0 Then
                    Alert.Show("Please select " & Session("Client_CustomLabel") & "(s) to be changed", "alert")
                    Exit Sub
                End If
                ' Drops the trailing comma left by the loop. Example: two ticked rows give "...IN
                ' (?,?,", which becomes "...IN (?,?)".
                lstr_SQL = lstr_Command.ToString.Substring(0, lstr_Command.ToString.Length - 1) & ")"
            Else
                lstr_Command.Append("SELECT ClientGroupDetail.ClientID")
                lstr_Command.Append(" FROM ClientGroupDetail")

                'if security is on, Check the Employee Control Table to locate records for Projects this employee is assigned to
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And _
                    Session("gs_UserID").Trim.ToUpper <> "SUPERVISOR" Then
                    lstr_Command.Append(" INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN ")
                    lstr_Command.Append("(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND ")

                    lstr_Command.Append("EmployeeControl.EmployeeID = ?) EC2 ")
                    ' The user ID is added before the group ID because its '?' comes first in the
                    ' SQL text, and OleDb matches parameters by position.
                    lo_Params.Add(CStr(Session("gs_UserID")))
                    lstr_Command.Append("ON Project.ProjectID = EC2.ControlID) EC ")
                    lstr_Command.Append("ON ClientGroupDetail.ClientID = EC.ClientID ")
                End If


                ' The final ')' closes the outer "IN (" opened at the start of the query.
                lstr_Command.Append(" WHERE (ClientGroupDetail.CGID IN (?)))")
                lo_Params.Add(txtClientGroup.Text.Trim)
                lstr_SQL = lstr_Command.ToString
            End If

            lo_DataAdapt = New OleDb.OleDbDataAdapter(lstr_SQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            For Each ls_Param As String In lo_Params
                lo_DataAdapt.SelectCommand.Parameters.AddWithValue("?", ls_Param)
            Next
            ' The builder creates the UPDATE from the SELECT. OverwriteChanges makes its WHERE
            ' clause match on the primary key only, so values changed by others since the read are
            ' overwritten. The bracket quotes wrap column names in the generated SQL.
            Dim lo_Cmd As New OleDb.OleDbCommandBuilder(lo_DataAdapt)
            lo_Cmd.ConflictOption = ConflictOption.OverwriteChanges
            lo_DataAdapt.SelectCommand.CommandText = lstr_SQL
            lo_Cmd.QuotePrefix = "["
            lo_Cmd.QuoteSuffix = "]"
            lo_DataAdapt.Fill(ldt_Clients)

            For li_Cntr = 0 To ldt_Clients.Rows.Count - 1
                ' Status and salutation accept any selected item, including the first, because
                ' they test against -1 rather than 0.
                If chkStatus.Checked And ddCliStatus.SelectedIndex <> -1 Then
                    ldt_Clients.Rows(li_Cntr)("Status") = ddCliStatus.SelectedValue
                End If

                If chkManager.Checked And (txtClientMgr.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("EmployeeID") = txtClientMgr.Text.Trim
                End If

                ' If any of the three date dropdowns still shows its placeholder ("MM", "DD" or
                ' "YYYY"), today's date is used as the ClientSince value. It is written only if
                ' chkClientSince is ticked.
                If cmbMonth.SelectedItem.Text = "MM" Or _
                             cmbDay.SelectedItem.Text = "DD" Or _
                            cmbYear.SelectedItem.Text = "YYYY" Then
                    lst_ClientSince = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
                Else
                    lst_ClientSince = gf_ConvertDateToString(cmbDay.SelectedItem.Text, cmbMonth.SelectedItem.Text, cmbYear.SelectedItem.Text)
                End If
                If chkClientSince.Checked = True And (lst_ClientSince <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientSince") = lst_ClientSince
                End If

                If chkCity.Checked = True And (txtClientCity.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientCity") = txtClientCity.Text.Trim
                End If

                If chkClientCountry.Checked = True And (txtClientCountry.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientCountry") = txtClientCountry.Text.Trim
                End If

                If chkClientState.Checked = True And (txtClientState.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientState") = txtClientState.Text.Trim
                End If

                If chkClientZIP.Checked = True And (txtClientZip.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientZip") = txtClientZip.Text.Trim
                End If

                If chkSalutation.Checked = True And ddSalutation.SelectedIndex <> -1 Then
                    ldt_Clients.Rows(li_Cntr)("ClientMainSalt") = ddSalutation.SelectedItem.Text
                End If

                If chkFirstName.Checked = True And (txtFName.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientFName") = txtFName.Text.Trim
                End If

                If chkMI.Checked = True And (txtMI.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientMI") = txtMI.Text.Trim
                End If

                If chkLastName.Checked = True And (txtLastName.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientLName") = txtLastName.Text.Trim
                End If

                If chkPhone.Checked = True And (txtContactPhone.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientMainPhone") = txtContactPhone.Text.Trim
                End If

                If chkExt.Checked = True And (txtMainConExt.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientMainExt") = txtMainConExt.Text.Trim
                End If

                If chkFax.Checked = True And (txtMainConFax.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("ClientMainFax") = txtMainConFax.Text.Trim
                End If

                ' SelectedIndex > 0 skips the blank first row that fp_FillCombos inserts, so a
                ' blank choice leaves TermID unchanged; CurrencyID below works the same way.
                If chkPaymentTerm.Checked = True And ddClientTerm.SelectedIndex > 0 Then
                    ldt_Clients.Rows(li_Cntr)("TermID") = ddClientTerm.SelectedValue.ToString
                End If

                If chkCurrency.Checked = True And ddClientCurrency.SelectedIndex > 0 Then
                    ldt_Clients.Rows(li_Cntr)("CurrencyID") = ddClientCurrency.SelectedValue.ToString
                End If

                ' These checkboxes hold the value itself, not a "change this" flag. Every target
                ' client gets -1 (ticked, VB's True) or 0.
                If chkEmailInvoice.Checked = True Then
                    ldt_Clients.Rows(li_Cntr)("Email_Invoice") = -1
                Else
                    ldt_Clients.Rows(li_Cntr)("Email_Invoice") = 0
                End If

                If chkJointInvoice.Checked = True Then
                    ldt_Clients.Rows(li_Cntr)("Joint_Invoice") = -1
                Else
                    ldt_Clients.Rows(li_Cntr)("Joint_Invoice") = 0
                End If

                If chkMST.Checked = True And (txtMainServiceTax.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("MainServiceTax") = txtMainServiceTax.Text.Trim
                End If

                If chkMET.Checked = True And (txtMainExpenseTax.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("MainExpenseTax") = txtMainExpenseTax.Text.Trim
                End If

                If chkExemptTaxes.Checked = True Then
                    ldt_Clients.Rows(li_Cntr)("NoTax") = -1
                Else
                    ldt_Clients.Rows(li_Cntr)("NoTax") = 0
                End If

                'Memo
                If chkMemo.Checked = True And (txtClientMemo.Text.Trim <> "") Then
                    Dim ls_NewMemo As String = ""
                    ' "Append Bottom" puts the new text after the stored memo; "Overwrite"
                    ' replaces it. Any other choice puts the new text first. A null stored memo
                    ' counts as "". Example: stored "abc" and new "xyz" give "abcxyz" for append
                    ' and "xyzabc" for the last case. Only the merged results pass through
                    ' gf_CleanString.
                    If MemoTextOptions.SelectedItem.Text = "Append Bottom" Then
                        ls_NewMemo = fp_MergeMemos(IIf(ldt_Clients.Rows(li_Cntr)("ClientMemo") Is DBNull.Value, "", ldt_Clients.Rows(li_Cntr)("ClientMemo")), txtClientMemo.Text.Trim)
                        ldt_Clients.Rows(li_Cntr)("ClientMemo") = gf_CleanString(ls_NewMemo)
                    ElseIf MemoTextOptions.SelectedItem.Text = "Overwrite" Then
                        ldt_Clients.Rows(li_Cntr)("ClientMemo") = txtClientMemo.Text.Trim
                    Else
                        ls_NewMemo = fp_MergeMemos(txtClientMemo.Text.Trim, IIf(ldt_Clients.Rows(li_Cntr)("ClientMemo") Is DBNull.Value, "", ldt_Clients.Rows(li_Cntr)("ClientMemo")))
                        ldt_Clients.Rows(li_Cntr)("ClientMemo") = gf_CleanString(ls_NewMemo)
                    End If
                End If

                If chkMsgOnInvoices.Checked = True And (txtMsgOnInvoices.Text.Trim <> "") Then
                    ldt_Clients.Rows(li_Cntr)("MessageOnInvoice") = txtMsgOnInvoices.Text
                End If

                ' Every selected row gets a new UTC LastUpdated stamp, even when no other field
                ' changed.
                ldt_Clients.Rows(li_Cntr)("LastUpdated") = Date.UtcNow
                'Record this in the Event Log
                WriteToEventLogFile(CType(Session("gs_UserID").Trim.ToUpper & "~" & "Client" & "~" & "Modify" & "~" & ldt_Clients.Rows(li_Cntr)("ClientID"), String), "Client Batch Update", "Update", CType(ldt_Clients.Rows(li_Cntr)("ClientID"), String))
            Next li_Cntr
            ' GetUpdateCommand is called only after the rows are edited. Update then sends one
            ' UPDATE per modified row using the primary key.
            lo_DataAdapt.UpdateCommand = lo_Cmd.GetUpdateCommand
            lo_DataAdapt.Update(ldt_Clients)

            'Track Last Used Date
            TimeLockRegLic.ff_WriteSettings("GENERAL", "G_DTEMPLOYEE", Now().ToUniversalTime, HttpContext.Current.Session("gs_SettingPath"))
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientBatchChange), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Changes applied successfully','MID'); </script>")

            ' Hides the grid after a successful save; it is not rebound on postback, so a further
            ' client-mode save finds no grid rows to tick.
            If gridClient.Visible = True Then
                gridClient.Visible = False
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Alert.Show("An Unknown Error Occurred while applying the changes.Please Contact Technical Support for Assistance", "alert")
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Joins the two memos by plain concatenation with no separator, keeping the argument order.
    ''' The caller decides whether new text goes before or after the stored text.
    ''' </summary>
    Private Function fp_MergeMemos(ByVal pExistingString As String, ByVal pNewString As String) As String
        Dim ls_MergedString As String = pExistingString + pNewString
        Return ls_MergedString
    End Function

    ''' <summary>
    ''' These limits become maxlength attributes on the rendered inputs. For example, the middle
    ''' initial takes 1 character and the state takes 3.
    ''' </summary>
    Private Sub fp_SetMaxLength()
        txtClientCity.MaxLength = 45
        txtClientCountry.MaxLength = 35
        txtClientState.MaxLength = 3
        txtLastName.MaxLength = 45
        txtFName.MaxLength = 45
        txtMI.MaxLength = 1
        txtMainConExt.MaxLength = 5
        txtMsgOnInvoices.MaxLength = 255
        txtMainServiceTax.MaxLength = 8
        txtMainExpenseTax.MaxLength = 8
    End Sub

    ''' <summary>
    ''' Switches to individual-client mode: the group textbox is disabled and its picker hidden, and
    ''' both radio states are set here, so the two options stay mutually exclusive even when called
    ''' with no sender from Page_Load.
    ''' </summary>
    Protected Sub optClients_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optClients.CheckedChanged
        txtClientGroup.Enabled = False
        Image1.Enabled = True
        txtClientSelections.Enabled = True
        imgListGroups.Visible = False
        txtClientSelections.BackColor = Drawing.Color.White
        optClients.Checked = True
        optClientGroup.Checked = False
    End Sub
    ''' <summary>
    ''' Mirror of optClients_CheckedChanged for group mode: it disables the client selection box and
    ''' its image and enables the group textbox and picker.
    ''' </summary>
    Protected Sub optClientGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optClientGroup.CheckedChanged
        txtClientSelections.Enabled = False
        Image1.Enabled = False
        txtClientGroup.Enabled = True
        imgListGroups.Visible = True
        txtClientGroup.BackColor = Drawing.Color.White
        optClientGroup.Checked = True
        optClients.Checked = False
    End Sub
    ''' <summary>
    ''' The image button and the link both run the same fp_ApplyBatchChange, so the permission and
    ''' selection checks apply to either.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_ApplyBatchChange()
    End Sub
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ApplyBatchChange()
    End Sub
    ''' <summary>
    ''' Attaching the client script here instead of in the first-load block means it is rendered
    ''' again on every postback.
    ''' </summary>
    Private Sub ClientBatchChange_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
    End Sub

    ''' <summary>
    ''' Pre-ticks grid rows from the CIDs query string. The value's first character is dropped and
    ''' the rest is split on "_". Example: "_A12_B7" becomes ["A12","B7"], the count shows 2, and
    ''' rows whose ClientID cell equals A12 or B7 are ticked. An empty or missing CIDs leaves the
    ''' selection as fp_FillClientsForDD set it.
    ''' </summary>
    Private Sub fp_GetBatchClientIDs()
        Dim str As String = Request.QueryString("CIDs")
        Dim i, j As Integer
        If String.IsNullOrEmpty(str) Then Exit Sub
        str = str.Remove(0, 1)
        Dim ls() As String = str.Split(CChar("_"))
        ' The count is the number of IDs passed in, not the number that matched grid rows, so IDs
        ' missing from the grid still count toward "n Selected".
        Me.CountHiddenField.Value = CStr(ls.Length)
        Me.txtClientSelections.Text = Convert.ToString(ls.Length) & " Selected"

        For i = 0 To ls.Length - 1
            For j = 0 To Me.gridClient.Items.Count - 1
                If ls(i) = Me.gridClient.Items(j).Cells(1).Text Then
                    CType(Me.gridClient.Items(j).Cells(0).Controls(1), WebControls.CheckBox).Checked = True
                End If
            Next
        Next
    End Sub

End Class
