' Sets up the purchase order page's client-side behaviour and fills the ship-to address from the
' database. One routine counts receipts recorded against the current PO. It then adds or removes a
' warning script on the active checkbox. Another routine builds a lookup query for the selected
' ship-to type (client, client contact or project), with syntax chosen by the session's data
' provider. It stores the result table in the session under the key that the textbox's onkeyup
' script passes to GetItems. When the ship-to text changes, the handler fills the address and the
' project list for PO details, then resets the details panel and focus. Session("cnGlobal") is the
' connection for every query, and lsTemp and dt are not local to these methods.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class PurchaseOrder_PurchaseOrder
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Does nothing while the session is in "new" mode. Otherwise the checkbox's onclick handler
    ''' depends on whether any receipt rows exist for this PO.
    ''' </summary>
    Sub fp_AttributesForInactivatingPO()
        'To disable uncheck of Inactivating PO if that PO is received against one or more line items (D0003110)

        If Not (Session("OprsnMode") = "new") Then
            Dim lsSql As String
            ' Both joins are inner, so only detail lines with at least one PurchaseOrderReceived
            ' row are counted. For example, a PO with two lines where one line was received twice
            ' gives 2, and a PO with nothing received gives 0.
            lsSql = "SELECT Count(PurchaseOrder.PONumber) FROM (PurchaseOrder  " & _
                    "INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID =  " & _
                    "PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived " & _
                    "ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID where " & _
                    "PurchaseOrder.PONumber=? ;"
            ' ExecuteScalar needs the session connection to be open already when it is called
            ' below.
            Dim lCmdCount As OleDbCommand = New OleDbCommand(lsSql, Session("cnGlobal"))
            ' The PO number comes from TxtBxAjxListPON when LnkBtnViewPO shows "Create New PO",
            ' and from TxtPONOAjx otherwise.
            lCmdCount.Parameters.AddWithValue("@PONumber", IIf(Me.LnkBtnViewPO.Text = "Create New PO", Me.TxtBxAjxListPON.Text, Me.TxtPONOAjx.Text))
            Dim lintTotalFound As Integer = 0
            ' Any error in the count is caught and the total is set to 1, so the page then
            ' behaves as for a PO with received items and keeps the warning handler.
            Try
                ' A COUNT query returns 0 rather than null when nothing matches, so the total
                ' normally comes from the CInt conversion.
                If Not IsDBNull(lCmdCount.ExecuteScalar()) Then
                    lintTotalFound = CInt(lCmdCount.ExecuteScalar())
                End If
            Catch ex As Exception
                lintTotalFound = 1
            Finally
                lCmdCount.Dispose()
            End Try
            ' Any count above zero, such as 2, attaches the warning call. A count of 0 leaves the
            ' checkbox with no onclick handler at all.
            If lintTotalFound > 0 Then
                ChkIsActive.Attributes.Remove("onclick")
                ' Removing the attribute first clears a handler left by an earlier call. The
                ' session's custom PO label is embedded inside single quotes as the script
                ' argument.
                ChkIsActive.Attributes.Add("onclick", "javascript:MsgInCaseChangedToInactivePO('" & Session("PurchaseOrder_CustomLabel") & "')")

            Else
                ChkIsActive.Attributes.Remove("onclick")
            End If

        End If
    End Sub


    ''' <summary>
    ''' Fills a session table whose rows are one ID column shaped like "ID |. name". It then points
    ''' the ship-to textbox's onkeyup at GetItems with that table's session key. Index 3 builds no
    ''' list, so only the onblur and autocomplete attributes at the end are applied.
    ''' </summary>
    Sub fp_SetAjaxAttributes()
        Dim lsSqlTmp As String
        Select Case cmbShipTo.SelectedIndex
            Case 0 ' Client
                ' Open connection.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' JET needs IIF(ISNULL(...)) where other providers use ISNULL(x,''). Either
                    ' way, a client C01 with no company gives "C01 |. " rather than a null row.
                    lsTemp = "SELECT Client.ClientID + ' |. ' + " & _
                "IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM " & _
                "Client "

                    ' The employee restriction applies only when the skip flag is False, security
                    ' is on and the user ID, compared in upper case, is not SUPERVISOR. Clients
                    ' are kept when at least one of their projects is a ControlType 1 entry for
                    ' the user. DISTINCT stops a client with several such projects from repeating.
                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And _
                        Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsTemp = lsTemp & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp = lsTemp & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                        lsTemp = lsTemp & "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp = lsTemp & "ON Client.ClientID = EC.ClientID "
                    End If
                    ' The WHERE clause comes after the optional join, so the filter below can
                    ' append with AND.
                    lsTemp = lsTemp & " WHERE Status <> 'InActive' "
                    'Check for Client Filter selection
                    lsSqlTmp = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If chkFilters.Checked = True AndAlso lsSqlTmp <> "" Then
                        lsTemp = lsTemp & "AND Client.ClientID IN(" & lsSqlTmp & ") "
                    End If
                    lsTemp = lsTemp & " ORDER BY Client.ClientID;"

                Else
                    lsTemp = "SELECT Client.ClientID + ' |. ' + " & _
                     "ISNULL(ClientCompany,'') AS ID FROM " & _
                     "Client "
                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And _
                        Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        lsTemp = lsTemp & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp = lsTemp & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                        lsTemp = lsTemp & "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp = lsTemp & "ON Client.ClientID = EC.ClientID "
                    End If
                    lsTemp = lsTemp & " WHERE Status <> 'InActive' "
                    'Check for Client Filter selection
                    lsSqlTmp = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
                    If chkFilters.Checked = True AndAlso lsSqlTmp <> "" Then
                        lsTemp = lsTemp & "AND Client.ClientID IN(" & lsSqlTmp & ") "
                    End If
                    lsTemp = lsTemp & " ORDER BY Client.ClientID;"
                End If
                ' The query text is built separately for JET and for other providers. Only these
                ' two branches feed this one load.
                dt = gf_GetDataTable(Session("cnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)

                ' The session key must match the name passed to GetItems in the onkeyup attribute,
                ' or the script reads a different table.
                Session("cClientTableAjax") = dt
                'Query for Client based on Selected Employee and Client Control.		


                ' Fill controls.

                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cClientTableAjax',true)")

            ' Client contacts get no status filter and no ORDER BY. The optional filter is
            ' therefore the only WHERE clause, which is why it starts with WHERE.
            Case 1 'ClientContact
                'JET Syntax added and tested (D0003113):
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsTemp = "SELECT " & _
                        " CliConID + ' |. ' + " & _
                        "IIF(ISNULL(CliConCompany),'',CliConCompany) AS ID"
                Else
                    lsTemp = "SELECT " & _
                        " CliConID + ' |. ' + " & _
                        "ISNULL(CliConCompany,'') as ID "
                End If
                lsTemp = lsTemp & " FROM ClientContact "



                ' Same employee restriction as for clients, but matched through
                ' ClientContact.ClientID.
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And _
                    Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsTemp = lsTemp & "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 and " & _
                                "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    lsTemp = lsTemp & "ON Project.ProjectID = EC2.ControlID) EC "
                    lsTemp = lsTemp & "ON ClientContact.ClientID = EC.ClientID "
                End If

                'Check for Client Filter selection
                lsSqlTmp = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))
                If chkFilters.Checked = True AndAlso lsSqlTmp <> "" Then
                    ' Without the filter, the statement has no WHERE and no closing semicolon.
                    lsTemp = lsTemp & " WHERE ClientContact.ClientID IN(" & lsSqlTmp & ");"
                End If

                'Open connection.
                dt = gf_GetDataTable(Session("cnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)
                ' The key must match the 'POcClientContactTableAjax' argument in the onkeyup
                ' script set just below.
                Session("POcClientContactTableAjax") = dt
                'Query for Client Contacts based on Selected Employee and Client Control.
                'Fill controls.

                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POcClientContactTableAjax',true)")


                'JET Syntax added and tested (D0003113):
            Case 2 'Project
                ' This case tests for "SQL" rather than "JET". Every provider other than SQL takes
                ' the & concatenation branch, which uses double-quoted text and has no null
                ' wrapper on ProjectName.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsTemp = "SELECT " & _
               "  ProjectID + ' |. ' + " & _
               "coalesce(ProjectName,'')  as ID "
                Else
                    lsTemp = "SELECT " & _
               " ProjectID & "" |. "" & " & _
               "ProjectName  as ID "
                End If
                lsTemp = lsTemp & " FROM Project "


                ' Projects are matched straight to the user's ControlType 1 entries, with no
                ' client step in between.
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And _
                    Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " & _
                                " ControlType = 1 AND EmployeeControl.EmployeeID = '" & _
                                Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    lsTemp = lsTemp & " ON Project.ProjectID = EC.ControlID "
                End If
                ' A project with a null status counts as active.
                lsTemp = lsTemp & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
                'Check for Project Filter selection
                lsSqlTmp = gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                ' A trailing comma in the setting is stripped, so "'P1','P2'," becomes "'P1','P2'"
                ' before it goes into IN( ).
                If lsSqlTmp.EndsWith(",") Then
                    lsSqlTmp = lsSqlTmp.Substring(0, lsSqlTmp.Length - 1)
                End If
                If chkFilters.Checked = True AndAlso lsSqlTmp <> "" Then
                    lsTemp = lsTemp & "AND ProjectID IN(" & lsSqlTmp & ") "
                End If
                lsTemp = lsTemp & " ORDER BY ProjectID;"

                ' Open connection.
                dt = gf_GetDataTable(Session("CnGlobal"), lsTemp, 1, 10, Session("MaximumRecords"), True)
                ' Query for Project based on Selected Employee and Client Control.


                ' Fill controls.
                Session("cProjectTableAjax") = dt
                ' Uses the same key as the table stored just above.
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjax',true)")

            ' No query runs and no onkeyup attribute is set for this type.
            Case 3 ' General Storage or Branch Stream
                'Nothing to be done.

        End Select
        'Add onblur Attribute to hide listbox when Text changed manually instead of selecting value from listbox in all cases (Other cases have been handled in the body of switch statement Case Statements)
        txtShipToAjx.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtShipToAjx')")
        ' Added for every ship-to type, including index 3, so the browser's own autocomplete is
        ' off on this field.
        txtShipToAjx.Attributes.Add("autocomplete", "off")

    End Sub

    ''' <summary>
    ''' For indexes 0 to 2 with non-blank text, reads one concatenated address string for the typed
    ''' ID into txtShipAddress. It then reloads the projects offered for PO detail lines. Single
    ''' quotes in the typed ID are doubled before it goes into the query.
    ''' </summary>
    Protected Sub txtShipToAjx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShipToAjx.TextChanged
        Dim lsSql As String = ""
        Dim lsClientId As String
        Try
            If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Each non-null part is followed by a space except the zip. For example, "12
                    ' Main St", a null Street2, "Springfield", "IL" and "62701" give "12 Main St
                    ' Springfield IL 62701".
                    lsSql = "Select IIF(ISNULL(Client.ClientStreet),'',Client.ClientStreet & ' ') & " & _
                    "IIF(ISNULL(Client.ClientStreet2),'',Client.ClientStreet2 & ' ') & " & _
                    "IIF(ISNULL(Client.ClientCity),'',Client.ClientCity & ' ')  &  " & _
                     "IIF(ISNULL(Client.ClientState),'',Client.ClientState & ' ') &  " & _
                     "IIF(ISNULL(Client.ClientZip),'',Client.ClientZip)"
                    lsSql = lsSql & " FROM Client WHERE Client.ClientID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                Else
                    ' The CASE form is used for other providers. Here the zip also gets a trailing
                    ' space, so the result ends in one space.
                    lsSql = "SELECT CASE WHEN Client.ClientStreet IS NULL " & _
                    "THEN '' ELSE Client.ClientStreet + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Client.ClientStreet2 IS NULL " & _
                    "THEN '' ELSE Client.ClientStreet2 + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Client.ClientCity IS NULL " & _
                    "THEN '' ELSE Client.ClientCity + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Client.ClientState IS NULL " & _
                    "THEN '' ELSE Client.ClientState + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Client.ClientZip IS NULL " & _
                    "THEN '' ELSE Client.ClientZip + ' ' END  "
                    lsSql = lsSql & " FROM Client WHERE Client.ClientID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                End If
                ' The address is overwritten only in this branch. For other indexes or blank text,
                ' the existing address text stays.
                txtShipAddress.Text = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            End If

            If cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' A contact's address starts with the contact's company name, unlike the
                    ' client and project addresses.
                    lsSql = "Select IIF(ISNULL(ClientContact.CliConCompany),'',ClientContact.CliConCompany & ' ') & " & _
                    "IIF(ISNULL(ClientContact.CliConStreet),'',ClientContact.CliConStreet & ' ') & " & _
                    "IIF(ISNULL(ClientContact.CliConStreet2),'',ClientContact.CliConStreet2 & ' ') & " & _
                    "IIF(ISNULL(ClientContact.CliConCity),'',ClientContact.CliConCity & ' ')  &  " & _
                     "IIF(ISNULL(ClientContact.CliConState),'',ClientContact.CliConState & ' ') &  " & _
                     "IIF(ISNULL(ClientContact.CliConZip),'',ClientContact.CliConZip)"
                    lsSql = lsSql & " FROM ClientContact WHERE ClientContact.CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                Else
                    lsSql = "SELECT CASE WHEN ClientContact.CliConCompany IS NULL " & _
                    "THEN '' ELSE ClientContact.CliConCompany + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN ClientContact.CliConStreet IS NULL " & _
                    "THEN '' ELSE ClientContact.CliConStreet + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN ClientContact.CliConStreet2 IS NULL " & _
                    "THEN '' ELSE ClientContact.CliConStreet2 + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN ClientContact.CliConCity IS NULL " & _
                    "THEN '' ELSE ClientContact.CliConCity + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN ClientContact.CliConState IS NULL " & _
                    "THEN '' ELSE ClientContact.CliConState + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN ClientContact.CliConZip IS NULL " & _
                    "THEN '' ELSE ClientContact.CliConZip + ' ' END  "
                    lsSql = lsSql & " FROM ClientContact WHERE ClientContact.CliConID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                End If
                txtShipAddress.Text = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            End If
            If cmbShipTo.SelectedIndex = 2 And txtShipToAjx.Text.Trim <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Project addresses follow the same pattern as clients, read from the Project
                    ' table.
                    lsSql = "Select IIF(ISNULL(Project.ProjectStreet),'',Project.ProjectStreet & ' ') & " & _
                   "IIF(ISNULL(Project.ProjectStreet2),'',Project.ProjectStreet2 & ' ') & " & _
                    "IIF(ISNULL(Project.ProjectCity),'',Project.ProjectCity & ' ')  &  " & _
                    "IIF(ISNULL(Project.ProjectState),'',Project.ProjectState & ' ') &  " & _
                    "IIF(ISNULL(Project.ProjectZip),'',Project.ProjectZip)"
                    lsSql = lsSql & " FROM Project WHERE Project.ProjectID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                Else
                    lsSql = "SELECT CASE WHEN Project.ProjectStreet IS NULL " & _
                    "THEN '' ELSE Project.ProjectStreet + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Project.ProjectStreet2 IS NULL " & _
                    "THEN '' ELSE Project.ProjectStreet2 + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Project.ProjectCity IS NULL " & _
                    "THEN '' ELSE Project.ProjectCity + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Project.ProjectState IS NULL " & _
                    "THEN '' ELSE Project.ProjectState + ' ' END  "
                    lsSql = lsSql & "+ CASE WHEN Project.ProjectZip IS NULL " & _
                    "THEN '' ELSE Project.ProjectZip + ' ' END  "
                    lsSql = lsSql & " FROM Project WHERE Project.ProjectID='" & Replace(txtShipToAjx.Text.Trim, "'", "''") & "';"
                End If
                ' Same treatment as the other two address branches, keyed on ProjectID.
                txtShipAddress.Text = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
            End If

            ' Index 0 passes the typed client ID straight through. The project field is cleared
            ' first so a project from the previous ship-to doesn't stay selected.
            If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim <> "" Then
                txtProjectIDajxForPoDet.Text = ""
                fp_FillProjectsForPoDetails(txtShipToAjx.Text.Trim)
            ElseIf cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "" Then
                txtProjectIDajxForPoDet.Text = ""
                ' A contact carries its client's ID, so the contact's clientid is looked up and
                ' the projects are filled for that client.
                lsClientId = gf_ExecuteQueryScalar("select clientid from ClientContact where CliConID='" & Replace(Trim(txtShipToAjx.Text.Trim), "'", "''") & "'", Session("cnGlobal"))
                fp_FillProjectsForPoDetails(lsClientId)
            Else
                ' Project and storage types, and blank text, all pass a single space rather than a
                ' client ID.
                fp_FillProjectsForPoDetails(" ")
            End If

        Catch ex As Exception
            ' Any failure while building or running these queries clears both fields. Execution
            ' then continues past the Try block.
            txtShipAddress.Text = ""
            txtProjectIDajxForPoDet.Text = ""
        End Try
        ' Runs whether or not the lookups succeeded, so the details panel and focus are reset on
        ' every text change.
        FP_SET_DETAILSPANEL()
        ' reset the focus after PO Add/Edit
        cmbPaymenterm.Focus()
    End Sub
End Class
