' Copies an existing purchase order, with its detail lines, into a new order that has a new
' number, vendor, date, ship-to target, terms and status. On the first request the page fills the
' combos. It also stores lookup tables in Session under fixed keys, which the client-side GetItems
' autocomplete reads, and it proposes the next free PO number. If PONumberToBeCloned is in the
' query string, it loads that order into the form. Changing the ship-to type rebuilds the label
' and lookup table, and choosing a ship-to ID fetches its address. Saving runs a chain of checks,
' then writes the header and its detail lines through OleDb adapters on the shared
' Session("cnGlobal") connection. Session("gs_DataProvider") picks the SQL dialect throughout.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Public Class PurchaseOrder_POClone
    Inherits System.Web.UI.Page
    Dim dtPoDet As DataTable
    ''' <summary>
    ''' Query text shared by fp_SetAjaxAttributes and fp_FillProjectsForPoDetails; each rebuilds it
    ''' from scratch before running it.
    ''' </summary>
    Dim lsTemp As String
    ''' <summary>
    ''' Page-level table assigned by the lookup builders; fp_CreateClone declares its own local dt
    ''' that shadows this field.
    ''' </summary>
    Dim dt As DataTable
    ''' <summary>
    ''' Left untyped so ff_getPONum can hold either the settings value or the incremented integer in
    ''' the same variable.
    ''' </summary>
    Dim OldPNum
    Dim msg As String = ""
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The page stops here for a request whose stored Session("ID") differs from the current
        ' SessionID: the expiry message is written and Response.End prevents any later handler
        ' from running.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Setup runs only on the first request; postbacks keep combo contents and text from view
        ' state.
        If Not IsPostBack Then
            Page.Title = Session("PurchaseOrder_CustomLabel") & " Clone"
            ' The ship-to combo must be bound first, because fp_SetAjaxAttributes and
            ' fp_SetCustomLabels read cmbShipTo.SelectedIndex, which is 0 (client address) right
            ' after binding.
            fp_fillCombos()
            funFillTerms()
            fp_FillPOAjaxDD()
            fp_SetAjaxAttributes()
            ' Proposes a PO number that is not used yet; the user may overwrite it, and the
            ' duplicate check at save time still applies.
            TxtPONO.Text = ff_getPONum()
            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear, False)
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            ' The date combos were filled just above, so today's day, month and year exist as
            ' values and can be selected.
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            cmbYear.SelectedValue = Today.Year
            fp_ControlAttributes()
            fp_SetCustomLabels()
            ' The source order is loaded only after every combo is filled, because
            ' fp_FillPurchaseOrder sets SelectedIndex and SelectedValue on them.
            If Not IsNothing(Request.QueryString("PONumberToBeCloned")) Then
                TxtBxAjxListPON.Text = Request.QueryString("PONumberToBeCloned")
                fp_FillPurchaseOrder()
            End If
        End If
    End Sub
    Sub fp_SetCustomLabels()
        ' An empty vendor custom label falls back to the fixed text "Vendor ID"; otherwise " ID"
        ' is appended to the custom label.
        Label4.Text = IIf(Session("VNDRCustonLabel") = "", "Vendor ID", Session("VNDRCustonLabel") & " ID")
        ToggleLabelText()
    End Sub
    ''' <summary>
    ''' Client-side wiring that stays the same on every request, so it is added once on first load
    ''' and kept by view state.
    ''' </summary>
    Sub fp_ControlAttributes()
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        TxtPONO.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ImgListPONOS.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListPONOS.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Besides opening the list window, this sets HiddnDoPostBkPONO to 1; the onfocus script
        ' added in Page_PreRender posts back when focus returns, so TxtBxAjxListPON_TextChanged
        ' loads the picked order.
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/purchase_order_clone.htm',false);")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/purchase_order_clone.htm',false);")
    End Sub
    '^*****************************************************************************************
    '  PROCEDURE:      funFillTerms()
    '  DESCRIPTION:    Fill the terms Combo
    '  PARAMETERS:     None     
    '  MODIFICATIONS:  
    '           22-March-2005   Created
    '*****************************************************************************************
    Function funFillTerms() As Boolean
        Dim odaTerm As OleDbDataAdapter
        ' The result stays True unless filling or binding throws, in which case the Catch sets it
        ' to False and the combo may be left unbound.
        funFillTerms = True
        Try
            Dim sqlStr As String = "SELECT TermID, Name, GraceDays FROM TermsTable;"
            ' The adapter is bound to the shared session connection; DataAdapter.Fill opens and
            ' closes the connection itself when it is closed.
            odaTerm = New OleDbDataAdapter(sqlStr, CType(Session("cnGlobal"), OleDbConnection))
            Dim dtTerm As New DataTable
            If Not dtTerm Is Nothing Then
                dtTerm.Rows.Clear()
            End If
            odaTerm.Fill(dtTerm)
            Dim drNew As DataRow = dtTerm.NewRow()
            drNew.Item("TermID") = Guid.NewGuid
            With cmbPaymenterm
                .DataTextField = "Name"
                .DataValueField = "TermID"
                .DataSource = Nothing
                .DataSource = dtTerm
                .DataBind()
                .Enabled = True
            End With
            ' A blank entry is inserted at index 0 so that no term is selected by default;
            ' fp_CreateClone keeps the source order's TermID when the selected value is blank.
            cmbPaymenterm.Items.Insert(0, "")
        Catch e1 As Exception
            funFillTerms = False
        Finally
            odaTerm.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' A new ship-to type invalidates the ID and address typed for the old type, so both are
    ''' cleared and the lookup is re-enabled before ToggleLabelText disables it again for types 0
    ''' and 3.
    ''' </summary>
    Protected Sub cmbShipTo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbShipTo.SelectedIndexChanged
        txtShipAddress.Text = ""
        txtShipToAjx.Text = ""
        txtShipToAjx.Enabled = True
        ImgListShipToAddress.Visible = True
        ToggleLabelText()
        ' Rebuilds the session lookup table and the onkeyup script for the newly selected type.
        fp_SetAjaxAttributes()
        ' Back on client address, the client ID of the loaded source order is restored from the
        ' view state value set by fp_FillPurchaseOrder.
        If cmbShipTo.SelectedIndex = 0 Then
            txtShipToAjx.Text = Me.ViewState("PreservedClient")
        End If
    End Sub
    ''' <summary>
    ''' Sets the ship-to label from the session custom label for each index, 0 to 3. It only ever
    ''' disables the text box and hides the list button, for index 0 and index 3. Re-enabling is
    ''' left to the caller, as cmbShipTo_SelectedIndexChanged does.
    ''' </summary>
    Sub ToggleLabelText()
        If cmbShipTo.SelectedIndex = 0 Then
            lblShipTo.Text = Session("Client_CustomLabel") & " :"
            txtShipToAjx.Enabled = False
            ImgListShipToAddress.Visible = False
        ElseIf cmbShipTo.SelectedIndex = 1 Then
            lblShipTo.Text = Session("ClientCon_CustomLabel") & " :"
        ElseIf cmbShipTo.SelectedIndex = 2 Then
            lblShipTo.Text = Session("gs_Project_CusLabels_0") & " :"
        ElseIf cmbShipTo.SelectedIndex = 3 Then
            lblShipTo.Text = "Custom Address :"
            txtShipToAjx.Enabled = False
            ImgListShipToAddress.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Fires on the postback raised by the onfocus script after the list window returns, and on a
    ''' normal text change; either way the address box is refreshed from the ID.
    ''' </summary>
    Protected Sub txtShipToAjx_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShipToAjx.TextChanged
        If cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "" Then
        End If
        fp_FillTxtShipToAddress()
        txtShipToAjx.Focus()
    End Sub
    ''' <summary>
    ''' Builds a scalar query that joins the address parts of the chosen client, contact or project
    ''' into one string, with NULL parts treated as empty. For example, street "1 Main", city "Town"
    ''' and the rest NULL give "1 Main Town ". Index 3 (custom address) matches no branch, so the
    ''' typed address is kept.
    ''' </summary>
    Sub fp_FillTxtShipToAddress()
        Dim storedSql As String = ""
        If cmbShipTo.SelectedIndex = 0 And txtShipToAjx.Text.Trim <> "" Then
            ' Jet needs IIF/ISNULL and & for concatenation, while the other branch uses CASE and
            ' +; in the Jet form the last part (zip) gets no trailing space, in the CASE form it
            ' does.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                storedSql = "Select IIF(ISNULL(Client.ClientStreet),'',Client.ClientStreet & ' ') & IIF(ISNULL(Client.ClientStreet2),'',Client.ClientStreet2 & ' ') & IIF(ISNULL(Client.ClientCity),'',Client.ClientCity & ' ')  &  IIF(ISNULL(Client.ClientState),'',Client.ClientState & ' ') &  IIF(ISNULL(Client.ClientZip),'',Client.ClientZip)"
                storedSql += " FROM Client WHERE Client.ClientID='" & ff_SqlText(txtShipToAjx.Text.Trim) & "';"
            Else
                storedSql = "SELECT CASE WHEN Client.ClientStreet IS NULL THEN '' ELSE Client.ClientStreet + ' ' END  "
                storedSql += "+ CASE WHEN Client.ClientStreet2 IS NULL THEN '' ELSE Client.ClientStreet2 + ' ' END  "
                storedSql += "+ CASE WHEN Client.ClientCity IS NULL THEN '' ELSE Client.ClientCity + ' ' END  "
                storedSql += "+ CASE WHEN Client.ClientState IS NULL THEN '' ELSE Client.ClientState + ' ' END  "
                storedSql += "+ CASE WHEN Client.ClientZip IS NULL THEN '' ELSE Client.ClientZip + ' ' END  "
                storedSql += " FROM Client WHERE Client.ClientID='" & ff_SqlText(txtShipToAjx.Text.Trim) & "';"
            End If
            txtShipAddress.Text = gf_ExecuteQueryScalar(storedSql, Session("cnGlobal"))
        End If
        ' Client contact addresses also start with the contact's company name before the street
        ' lines.
        If cmbShipTo.SelectedIndex = 1 And txtShipToAjx.Text.Trim <> "" Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                storedSql = "Select IIF(ISNULL(ClientContact.CliConCompany),'',ClientContact.CliConCompany & ' ') & IIF(ISNULL(ClientContact.CliConStreet),'',ClientContact.CliConStreet & ' ') & IIF(ISNULL(ClientContact.CliConStreet2),'',ClientContact.CliConStreet2 & ' ') & IIF(ISNULL(ClientContact.CliConCity),'',ClientContact.CliConCity & ' ')  &  IIF(ISNULL(ClientContact.CliConState),'',ClientContact.CliConState & ' ') &  IIF(ISNULL(ClientContact.CliConZip),'',ClientContact.CliConZip)"
                storedSql += " FROM ClientContact WHERE ClientContact.CliConID='" & ff_SqlText(txtShipToAjx.Text.Trim) & "';"
            Else
                storedSql = "SELECT CASE WHEN ClientContact.CliConCompany IS NULL THEN '' ELSE ClientContact.CliConCompany + ' ' END  "
                storedSql += "+ CASE WHEN ClientContact.CliConStreet IS NULL THEN '' ELSE ClientContact.CliConStreet + ' ' END  "
                storedSql += "+ CASE WHEN ClientContact.CliConStreet2 IS NULL THEN '' ELSE ClientContact.CliConStreet2 + ' ' END  "
                storedSql += "+ CASE WHEN ClientContact.CliConCity IS NULL THEN '' ELSE ClientContact.CliConCity + ' ' END  "
                storedSql += "+ CASE WHEN ClientContact.CliConState IS NULL THEN '' ELSE ClientContact.CliConState + ' ' END  "
                storedSql += "+ CASE WHEN ClientContact.CliConZip IS NULL THEN '' ELSE ClientContact.CliConZip + ' ' END  "
                storedSql += " FROM ClientContact WHERE ClientContact.CliConID='" & ff_SqlText(txtShipToAjx.Text.Trim) & "';"
            End If
            txtShipAddress.Text = gf_ExecuteQueryScalar(storedSql, Session("cnGlobal"))
        End If
        ' Project addresses use the Project table's street, city, state and zip columns and are
        ' looked up by ProjectID.
        If cmbShipTo.SelectedIndex = 2 And txtShipToAjx.Text.Trim <> "" Then
            If UCase(Session("gs_DataProvider")) = "JET" Then
                storedSql = "Select IIF(ISNULL(Project.ProjectStreet),'',Project.ProjectStreet & ' ') & IIF(ISNULL(Project.ProjectStreet2),'',Project.ProjectStreet2 & ' ') & IIF(ISNULL(Project.ProjectCity),'',Project.ProjectCity & ' ')  &  IIF(ISNULL(Project.ProjectState),'',Project.ProjectState & ' ') &  IIF(ISNULL(Project.ProjectZip),'',Project.ProjectZip)"
                storedSql += " FROM Project WHERE Project.ProjectID='" & ff_SqlText(txtShipToAjx.Text.Trim) & "';"
            Else
                storedSql = "SELECT CASE WHEN Project.ProjectStreet IS NULL THEN '' ELSE Project.ProjectStreet + ' ' END  "
                storedSql += "+ CASE WHEN Project.ProjectStreet2 IS NULL THEN '' ELSE Project.ProjectStreet2 + ' ' END  "
                storedSql += "+ CASE WHEN Project.ProjectCity IS NULL THEN '' ELSE Project.ProjectCity + ' ' END  "
                storedSql += "+ CASE WHEN Project.ProjectState IS NULL THEN '' ELSE Project.ProjectState + ' ' END  "
                storedSql += "+ CASE WHEN Project.ProjectZip IS NULL THEN '' ELSE Project.ProjectZip + ' ' END  "
                storedSql += " FROM Project WHERE Project.ProjectID='" & ff_SqlText(txtShipToAjx.Text.Trim) & "';"
            End If
            txtShipAddress.Text = gf_ExecuteQueryScalar(storedSql, Session("cnGlobal"))
        End If
    End Sub
    ''' <summary>
    ''' Stores two autocomplete tables in Session, the PO list and the vendor list. Each row is an
    ''' "ID |. text" string. The keys must match the names passed to GetItems in Page_PreRender.
    ''' Errors are swallowed so the page still renders without suggestions.
    ''' </summary>
    Sub fp_FillPOAjaxDD()
        Try
            ' This PO query uses + for concatenation whatever the provider.
            Dim msg1 As String = "SELECT PONumber  + ' |. ' + VendorID as ID FROM PurchaseOrder order by PONumber"
            Dim dt As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), msg1, 1, 100, 1000, True)
            Session("POIDTableAjaxPOClone") = dt
            ' The inner Try keeps a failure in the vendor query from affecting the PO list that is
            ' already stored.
            Try
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    msg1 = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' ' + coalesce(EmpLName,'') as ID FROM Employee "
                Else
                    ' Non-SQL providers get the Jet form, where the doubled quotes become a
                    ' double-quoted string literal in the query text.
                    msg1 = "SELECT EmployeeID & "" |. "" & EmpFName & ' ' & EmpLName as ID FROM Employee "
                End If
                ' Vendors here are Employee rows flagged IsSub=-1 with Status 'Active'.
                msg1 += "WHERE IsSub=-1 AND Status='Active'"
                msg1 += " ORDER BY EmployeeID;"

                Dim dtv As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), msg1, 1, 10, 1000, True)
                Session("VendorIDsTableAjaxPOClone") = dtv
            Catch ex1 As Exception
            Finally
            End Try
        Catch ex As Exception
        Finally
        End Try
    End Sub
    '**********************************************************************
    '  TITLE:      fp_fillCombos()
    '  PURPOSE:    Following procedure fills ShipTo combo
    '**********************************************************************
    Private Sub fp_fillCombos()
        Dim TempArray(3) As String
        Dim dtTemp As New DataTable
        ' Row order fixes what SelectedIndex means across the page: 0 client, 1 client contact, 2
        ' project, 3 custom address. fp_CreateClone stores that index as ShipToType, and
        ' fp_FillPurchaseOrder reads it back the same way.
        dtTemp.Columns.Add("ShipTo", Type.GetType("System.String"))
        dtTemp.Columns.Add("Val", Type.GetType("System.Int16"))
        Dim drw As DataRow
        drw = dtTemp.NewRow()
        drw.Item("Val") = 0
        drw.Item("ShipTo") = Session("Client_CustomLabel") & " Address"
        dtTemp.Rows.Add(drw)
        drw = dtTemp.NewRow()
        drw.Item("Val") = 1
        drw.Item("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dtTemp.Rows.Add(drw)
        drw = dtTemp.NewRow()
        drw.Item("Val") = 2
        drw.Item("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dtTemp.Rows.Add(drw)
        drw = dtTemp.NewRow()
        drw.Item("Val") = 3
        drw.Item("ShipTo") = "Custom Address"
        dtTemp.Rows.Add(drw)
        cmbShipTo.DataValueField = "Val"
        cmbShipTo.DataSource = dtTemp
        cmbShipTo.DataBind()
    End Sub
    '********************************************************************
    '
    '  PROCEDURE:      fp_SetAjaxAttributes()
    '  DESCRIPTION:    Fills the lookup list for the selected Ship To type
    '  PARAMETERS:     none                 
    '*********************************************************************
    Sub fp_SetAjaxAttributes()
        Select Case cmbShipTo.SelectedIndex
            Case 0
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsTemp = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client "
                    ' The employee control filter applies only when PO employee control is not
                    ' skipped, security is on and the user is not SUPERVISOR; the same three-part
                    ' test recurs across this page.
                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                        ' Restricts clients to those owning at least one project that the user
                        ' controls through an EmployeeControl row with ControlType 1.
                        lsTemp += "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & ff_SqlText(Session("gs_UserID")) & "') EC2 "
                        lsTemp += "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp += "ON Client.ClientID = EC.ClientID "
                    End If
                    ' Clients whose Status is 'InActive' are left out of the list.
                    lsTemp += " WHERE Status <> 'InActive' "
                    lsTemp += " ORDER BY Client.ClientID;"
                Else
                    lsTemp = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client "

                    If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                    And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                        lsTemp += "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                        lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        lsTemp += "EmployeeControl.EmployeeID = '" & ff_SqlText(Session("gs_UserID")) & "') EC2 "
                        lsTemp += "ON Project.ProjectID = EC2.ControlID) EC "
                        lsTemp += "ON Client.ClientID = EC.ClientID "
                    End If
                    lsTemp += " WHERE Status <> 'InActive' "
                    lsTemp += " ORDER BY Client.ClientID;"
                End If
                ' The number of rows loaded is capped by Session("MaximumRecords").
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("cClientTableAjaxPOClone") = dt
                ' The session key passed to GetItems must be the same string used to store the
                ' table on the line above.
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cClientTableAjaxPOClone',true,PrevTextCli,'cmbPaymenterm')")
            Case 1
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsTemp = "SELECT  CliConID + ' |. ' + IIF(ISNULL(CliConCompany),'',CliConCompany) AS ID"
                Else
                    lsTemp = "SELECT  CliConID + ' |. ' + ISNULL(CliConCompany,'') as ID "
                End If
                lsTemp += " FROM ClientContact "
                ' Contacts are filtered through their ClientID, so a contact is listed when its
                ' client has a project the user controls; this list has no status filter and no
                ' ORDER BY.
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    lsTemp += "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    lsTemp += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 and EmployeeControl.EmployeeID = '" & ff_SqlText(Session("gs_UserID")) & "') EC2 "
                    lsTemp += "ON Project.ProjectID = EC2.ControlID) EC "
                    lsTemp += "ON ClientContact.ClientID = EC.ClientID "
                End If
                dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("POcClientContactTableAjaxPOClone") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POcClientContactTableAjaxPOClone',true,PrevTextCli,'cmbPaymenterm')")
            Case 2
                ' This branch tests for "SQL" rather than "JET", so any provider other than SQL
                ' falls into the Jet syntax.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
                End If
                lsTemp += " FROM Project "
                If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    ' Projects are joined directly to the user's control entries, with no detour
                    ' through clients.
                    lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & ff_SqlText(Session("gs_UserID")) & _
                    "') EC "
                    lsTemp += " ON Project.ProjectID = EC.ControlID "
                End If
                ' A project whose status is NULL counts as active.
                lsTemp += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
                lsTemp += " ORDER BY ProjectID;"

                dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("cProjectTableAjaxPOClone") = dt
                txtShipToAjx.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'cProjectTableAjaxPOClone',true,PrevTextCli,'cmbPaymenterm')")
            Case 3
        End Select
        txtShipToAjx.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtShipToAjx')")
        txtShipToAjx.Attributes.Add("autocomplete", "off")
    End Sub
    ''' <summary>
    ''' Builds the list of active, permitted projects, across all clients when sClientID is blank or
    ''' whitespace and for that client only otherwise. The list goes under its own session key.
    ''' Errors are swallowed, and the Finally clears the page-level dt so the field does not keep
    ''' the table.
    ''' </summary>
    Private Sub fp_FillProjectsForPoDetails(ByVal sClientID As String)
        Dim sqlStr As String = String.Empty
        If sClientID.Trim = String.Empty Then 'full text if client id not provided
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp += " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & ff_SqlText(Session("gs_UserID")) & _
                "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If
            lsTemp += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
        Else 'fill projects for given client
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsTemp = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                lsTemp = "SELECT ProjectID & "" |. "" & ProjectName  as ID "
            End If
            lsTemp += " FROM Project "
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
                And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                lsTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & ff_SqlText(Session("gs_UserID")) & _
                "') EC "
                lsTemp += " ON Project.ProjectID = EC.ControlID "
            End If
            ' The client restriction is added on top of the active-status condition, with the
            ' client ID escaped through ff_SqlText.
            lsTemp = lsTemp & " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') and ClientID='" & ff_SqlText(sClientID) & "' "
        End If

        Try
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lsTemp, 1, 10, CInt(Session("MaximumRecords")), True)
            Session("cProjectTableAjaxForPoDetailsPOClone") = dt
        Catch ex As Exception
        Finally
            dt = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs on every request after the event handlers, so the attributes reflect the final ship-to
    ''' selection, including a change made during this postback.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        TxtAjxVendor.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorIDsTableAjaxPOClone',true,PrevTextVendor,'cmbShipTo')")
        TxtAjxVendor.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtAjxVendor')")
        TxtAjxVendor.Attributes.Add("autocomplete", "off")
        Select Case cmbShipTo.SelectedIndex
            Case 0
                ' Each list window gets the session SkipEmployeeControl flag in its query string
                ' and sets Hidden_DoPostBackTxtShipTo to 1; the onfocus script below uses that
                ' flag to post back when the picked ID lands in txtShipToAjx.
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 1
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=0&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            Case 2
                ImgListShipToAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtShipToAjx&flts=False&SkipEmployeeControl=" & Session("giPO_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden_DoPostBackTxtShipTo').value=1;")
            ' Custom address has no list window; ToggleLabelText has already hidden the button for
            ' this index.
            Case 3
        End Select
        imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=TxtAjxVendor&EmpMNGR=True&status=1&CRul=False&flts=false','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        ImgListShipToAddress.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListShipToAddress.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' The PO suggestions come from the table that fp_FillPOAjaxDD stored, and the next control
        ' named in the call is TxtPONO.
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDTableAjaxPOClone',true,PrevTextPO,'TxtPONO')")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
        ' Completes the list-window round trip: when the hidden flag is 1, focusing the box
        ' triggers a postback so that the TextChanged handler runs on the server.
        txtShipToAjx.Attributes.Add("onfocus", "if(document.getElementById('Hidden_DoPostBackTxtShipTo').value==1) __doPostBack('txtShipToAjx','');")
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
    End Sub
    '**********************************************************************
    '  TITLE:      ff_getPONum()
    '  PURPOSE:    Following returns the next unused purchase order number
    '  DATE:       April, 01 2009
    '  INPUTS:     None
    '  RETURNS:    String       
    '**********************************************************************
    Private Function ff_getPONum() As String
        Dim sDummy As Object
        Dim sqlstr As String
        OldPNum = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", " ", False, "")
        ' First run: the seed 1000 is saved, and 1001 becomes the first candidate.
        If OldPNum Is String.Empty Then
            OldPNum = 1000
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", CStr(OldPNum), False, "")
            OldPNum = OldPNum + 1
        Else
            OldPNum = CInt(OldPNum) + 1
        End If
        Do
            sqlstr = "Select Count(*) from PurchaseOrder where PONumber='" & (OldPNum.ToString) & "'"
            sDummy = gf_ExecuteQueryScalar(sqlstr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' A count of 0, or an empty scalar result, means the candidate number is free.
            If sDummy.ToString = "" Or sDummy.ToString = "0" Then
                Exit Do
            End If
            OldPNum = CInt(OldPNum) + 1
        Loop
        ff_getPONum = CStr(OldPNum)
    End Function
    ''' <summary>
    ''' Turns any value into text for a single-quoted SQL literal: Nothing and DBNull become ""
    ''' through the &amp; "" concatenation, and each quote is doubled, so O'Hara becomes O''Hara.
    ''' </summary>
    Private Function ff_SqlText(ByVal value As Object) As String
        Dim text As String = CStr(value & "")
        Return text.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Both the image button and the link call the same clone routine.
    ''' </summary>
    Protected Sub cmbSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub
    ''' <summary>
    ''' Validates the form, then builds the new header row as a copy of the source header. Source
    ''' detail lines that pass the employee control check are copied under a new POID. Nothing is
    ''' written unless at least one line survives. Any exception is swallowed, so a failure shows no
    ''' message and saves nothing.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim sqlStr As String = String.Empty
        Dim oDa As OleDbDataAdapter = Nothing
        Dim oDaPOD As OleDbDataAdapter = Nothing
        Dim dt As DataTable = Nothing
        Dim dtPOD As DataTable = Nothing
        Dim oCb As OleDbCommandBuilder = Nothing
        Dim dtReference As DataTable = Nothing
        Try
            ' A custom address needs no ship-to ID, so a non-blank placeholder stands in for the
            ' fourth required field.
            If cmbShipTo.SelectedIndex = 3 Then
                If Not ff_RequiredFieldsExists(TxtBxAjxListPON.Text, TxtPONO.Text, TxtAjxVendor.Text, "Skip It") Then
                    Exit Try
                End If
            Else
                If Not ff_RequiredFieldsExists(TxtBxAjxListPON.Text, TxtPONO.Text, TxtAjxVendor.Text, txtShipToAjx.Text) Then
                    Exit Try
                End If
            End If
            ' A number already in use is cleared and focused; ff_IsDuplicateTxtPONO has already
            ' queued the alert.
            If ff_IsDuplicateTxtPONO(Me.TxtPONO.Text.Trim) Then
                TxtPONO.Text = ""
                TxtPONO.Focus()
                Exit Try
            End If
            ' A placeholder or blank in any date part makes the whole date fall back to today; the
            ' chosen parts go through Session into gf_ConvertDateToString.
            If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" _
Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
                Session("POCloneDateDay") = Today.Day
                Session("POCloneDateMonth") = Today.Month
                Session("POCloneDateYear") = Today.Year
            Else
                Session("POCloneDateDay") = cmbDay.SelectedValue
                Session("POCloneDateMonth") = cmbMonth.SelectedValue
                Session("POCloneDateYear") = cmbYear.SelectedValue
            End If
            Dim dtmTemp As Date = gf_ConvertDateToString(Session("POCloneDateDay"), Session("POCloneDateMonth"), Session("POCloneDateYear"))
            ' A date on or before the closing date in Session("gs_ClosingDate") is rejected with
            ' an alert.
            If dtmTemp <= Session("gs_ClosingDate") Then
                Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_POClone), "Alert Message", _
                "<script language=Javascript> alert('" & Session("PurchaseOrder_CustomLabel") & " date cannot be older than the closing date.'); </script>")
                Exit Try
            End If
            Dim securFlag As Boolean = False
            If Session("giPO_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
    And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                securFlag = True
            End If
            ' Selects the source header by number; the command builder on this adapter generates
            ' the insert command that oDa.Update uses later.
            sqlStr = "SELECT PurchaseOrder.* FROM PurchaseOrder WHERE PONumber='" & ff_SqlText(TxtBxAjxListPON.Text) & "';"
            oDa = New OleDbDataAdapter(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            oCb = New OleDbCommandBuilder(oDa)
            dt = New DataTable
            oDa.Fill(dt)
            Dim drPO As DataRow
            drPO = dt.NewRow()
            ' Every column of the source header is copied, and the fields below then overwrite
            ' what must differ. If the number matches no row, Rows(0) throws, the empty Catch
            ' takes it, and nothing is saved.
            drPO.ItemArray = dt.Rows(0).ItemArray
            Dim newPID As Guid
            newPID = Guid.NewGuid
            ' A fresh GUID key; detail rows reference this value so they attach to the clone and
            ' not to the source.
            drPO.Item("POID") = newPID
            drPO.Item("PONumber") = TxtPONO.Text
            drPO.Item("VendorID") = TxtAjxVendor.Text
            drPO.Item("PODate") = dtmTemp
            ' For ship-to types 0 to 2, only the ID column matching the type is set and the other
            ' two are emptied; type 3 keeps the ID columns copied from the source.
            If cmbShipTo.SelectedIndex = 0 Then
                drPO.Item("ClientID") = txtShipToAjx.Text
                drPO.Item("ProjectID") = ""
                drPO.Item("CliConID") = ""
            End If
            If cmbShipTo.SelectedIndex = 1 Then
                drPO.Item("ClientID") = ""
                drPO.Item("ProjectID") = ""
                drPO.Item("CliConID") = txtShipToAjx.Text.Trim
            End If
            If cmbShipTo.SelectedIndex = 2 Then
                drPO.Item("ClientID") = ""
                drPO.Item("ProjectID") = txtShipToAjx.Text
                drPO.Item("CliConID") = ""
            End If
            If cmbShipTo.SelectedIndex = 3 Then
            End If
            drPO.Item("ShipToType") = cmbShipTo.SelectedIndex
            drPO.Item("ShipToAddress") = gf_CleanString(txtShipAddress.Text)
            ' With a blank term selection, the TermID copied from the source stays in place.
            If cmbPaymenterm.SelectedValue.ToString() <> "" Then
                drPO.Item("TermID") = cmbPaymenterm.SelectedValue.ToString
            End If
            ' The clone always starts with ApprovalStatus 0 and no approver, whatever the source
            ' had.
            drPO.Item("ApprovalStatus") = 0
            drPO.Item("ApprovedBy") = ""
            ' Checked gives IsInActive 0 and unchecked gives -1, the inverse of how
            ' fp_FillPurchaseOrder sets the box.
            drPO.Item("IsInActive") = IIf(ChkIsActive.Checked, 0, -1)
            drPO.Item("CreatedBy") = Session("gs_UserID")
            drPO.Item("CreatedOn") = Now
            ' CreatedOn holds local time, while LastUpdated is converted to UTC.
            drPO.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            ' Until the Update call the row is only in the Added state, so any exit before then
            ' leaves the database untouched.
            dt.Rows.Add(drPO) 'this updates the database too when we update the table
            'purchase Order Detail
            dtPOD = New DataTable
            dtReference = New DataTable
            'Filling Data Table with the details of the source order
            sqlStr = "SELECT PurchaseOrderDetail.* FROM PurchaseOrderDetail WHERE POID='" & _
                gf_ExecuteQueryScalar("select POID FROM PurchaseOrder where PONumber='" & ff_SqlText(Me.TxtBxAjxListPON.Text.Trim) & "'", Session("cnGlobal")) & "';"
            oDaPOD = New OleDbDataAdapter(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            oDaPOD.SelectCommand.CommandText = sqlStr
            ' The same adapter is used twice: first it fills the source lines into dtReference,
            ' then it is repointed to an empty schema query.
            oDaPOD.Fill(dtReference)
            'Filling Data Table which will be used for update
            sqlStr = "SELECT * FROM PurchaseOrderDetail WHERE 1=2;"
            oDaPOD.SelectCommand.CommandText = sqlStr
            oCb = New OleDbCommandBuilder(oDaPOD)
            oDaPOD.Fill(dtPOD)
            ' Forces the command builder to generate its commands now, while the select text is
            ' the schema query for PurchaseOrderDetail.
            oCb.GetInsertCommand()
            oCb.GetUpdateCommand()
            Dim strSqlSecur As String = Nothing
            Dim strSqlSecurBackUp As String = Nothing

            If securFlag = True Then
                ' Base count of the user's EmployeeControl rows; a per-line condition is appended
                ' to it and then removed again.
                strSqlSecur = "select count(*) from EmployeeControl where EmployeeID='" & ff_SqlText(Session("gs_UserID")) & "'"
            End If

            For i As Integer = 0 To dtReference.Rows.Count - 1
                If securFlag = True Then
                    strSqlSecurBackUp = strSqlSecur
                    ' A line is copied only if the user controls both its ItemID and its
                    ' ProjectID, that is, when the count is "2". With I1 and P1 both controlled
                    ' the count is 2 and the line is copied; with only P1 it is 1 and the line is
                    ' skipped. The backup string stops conditions from piling up across lines.
                    strSqlSecur += " AND ControlID in('" & ff_SqlText(dtReference.Rows(i).Item("ItemID")) & "','" & ff_SqlText(dtReference.Rows(i).Item("ProjectID")) & "')"
                    If gf_ExecuteQueryScalar(strSqlSecur, CType(Session("cnGlobal"), OleDb.OleDbConnection)) = "2" Then
                    Else
                        strSqlSecur = strSqlSecurBackUp
                        Continue For
                    End If
                    strSqlSecur = strSqlSecurBackUp
                End If
                Dim drVendorCategory As DataRow = dtPOD.NewRow()
                ' Each copied line gets the clone's POID and its own new PODetailID.
                drVendorCategory.Item("POID") = newPID
                drVendorCategory.Item("PODetailID") = Guid.NewGuid
                drVendorCategory.Item("ItemID") = dtReference.Rows(i).Item("ItemID")
                drVendorCategory.Item("ItemType") = dtReference.Rows(i).Item("ItemType")
                drVendorCategory.Item("Description") = dtReference.Rows(i).Item("Description")
                ' ProjectID takes precedence; the line's ClientID is copied only when ProjectID is
                ' NULL, and a line with neither keeps both unset.
                If Not IsDBNull(dtReference.Rows(i).Item("ProjectID")) Then
                    drVendorCategory.Item("ProjectID") = dtReference.Rows(i).Item("ProjectID")
                ElseIf Not IsDBNull(dtReference.Rows(i).Item("ClientID")) Then
                    drVendorCategory.Item("ClientID") = dtReference.Rows(i).Item("ClientID")
                End If
                drVendorCategory.Item("Units") = dtReference.Rows(i).Item("Units")
                drVendorCategory.Item("Rate") = dtReference.Rows(i).Item("Rate")
                drVendorCategory.Item("Rate") = dtReference.Rows(i).Item("Rate")
                ' The memo is copied only while "skip copy memo" is unchecked, and gf_CleanString
                ' processes it first.
                If Not Me.ChkSkipCopyMemo.Checked Then
                    drVendorCategory.Item("PODMemo") = gf_CleanString(dtReference.Rows(i).Item("PODMemo") & "")
                End If
                drVendorCategory.Item("CreatedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                drVendorCategory.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                dtPOD.Rows.Add(drVendorCategory)
            Next
            ' Header first, then details, so the parent row exists before its lines are inserted.
            ' If every line was filtered out, or the source had none, neither is written and the
            ' alert is shown.
            If dtPOD.Rows.Count > 0 Then
                oDa.Update(dt)
                oDaPOD.Update(dtPOD)
                ' Session("NewPOCloneID") holds the new number; the script closes this window and
                ' calls RefreshOpener on the opener, closing anyway if that call fails.
                Session("NewPOCloneID") = TxtPONO.Text.Trim
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "MyWin", "<script language=Javascript>alert('Cannot Clone Purchase Order!, check EmployeeControl settings');</script>")
            End If
            ' This cleanup runs only on the normal path; an early Exit Try or an exception skips
            ' it.
            oDa.Dispose()
            oDa = Nothing
            dtReference.Dispose()
            dtReference = Nothing
            dt.Dispose()
            dt = Nothing
            oCb.Dispose()
            oCb = Nothing
        Catch ex As Exception
        Finally
        End Try
    End Sub
    '*****************************************************************************************
    '  PROCEDURE:      ff_IsDuplicateTxtPONO()
    '  DESCRIPTION:    Checks if the entered PO already exists and shows an alert if so
    '  PARAMETERS:     String
    '  RETURNS:       Boolean
    '*****************************************************************************************
    Private Function ff_IsDuplicateTxtPONO(ByVal NewTxtPONO As String) As Boolean
        Dim oCmd As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM PurchaseOrder WHERE PONumber='" & ff_SqlText(Trim(NewTxtPONO)) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Try
            If oCmd.ExecuteScalar > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate PONumber,PONumber must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            oCmd.Dispose()
            oCmd = Nothing
        End Try
    End Function
    '***********************************************************************
    '
    '  PROCEDURE:      fp_FillPurchaseOrder()
    '  DESCRIPTION:    Fills the form from the purchase order to be cloned
    '  PARAMETERS:     none                 
    '*********************************************************************
    Sub fp_FillPurchaseOrder()
        Dim rdrGen As OleDbDataReader = Nothing
        Dim oCmd As OleDbCommand = Nothing
        Dim dtmTemp As Date
        Dim sqlStr As String = String.Empty
        Dim strClientName As String = String.Empty
        Dim strProjectName As String = String.Empty
        Dim strVendorName As String = String.Empty
        Try
            Session("POIDToCloneFromAjxList") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & ff_SqlText(Me.TxtBxAjxListPON.Text) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString
            ' The Jet form wraps the GUID in a {guid {...}} literal, and the SQL form compares it
            ' as a braced, quoted string.
            sqlStr = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & Session("POIDToCloneFromAjxList") & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sqlStr = "SELECT * FROM PurchaseOrder WHERE POID = '{" & Session("POIDToCloneFromAjxList") & "}';"
            End If
            oCmd = New OleDbCommand(sqlStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            rdrGen = oCmd.ExecuteReader
            Do While rdrGen.Read
                TxtAjxVendor.Text = rdrGen.Item("VendorID")

                ' The stored ShipToType is used directly as the combo index, which assumes the 0
                ' to 3 order built by fp_fillCombos.
                cmbShipTo.SelectedIndex = rdrGen.Item("ShipToType")
                txtShipAddress.Text = rdrGen.Item("ShipToAddress")
                ' A NULL TermID selects the blank entry; otherwise the term's GUID text must match
                ' a TermID value in the bound list.
                cmbPaymenterm.SelectedValue = IIf(IsDBNull(rdrGen.Item("TermID")), "", rdrGen.Item("TermID").ToString)

                ' Day and month are set directly, and the year goes through
                ' gf_HandleMissingComboItem. A NULL date selects the placeholders, which
                ' fp_CreateClone later replaces with today.
                If Not IsDBNull(rdrGen.Item("PODate")) Then

                    dtmTemp = CType(rdrGen.Item("PODate"), Date)
                    cmbDay.SelectedValue = dtmTemp.Day
                    cmbMonth.SelectedValue = dtmTemp.Month
                    gf_HandleMissingComboItem(cmbYear, dtmTemp.Year.ToString)

                Else
                    cmbDay.SelectedValue = "DD"
                    cmbMonth.SelectedValue = "MM"
                    cmbYear.SelectedValue = "YYYY"
                End If
                ' The ship-to ID comes from the column that matches the type; for client addresses
                ' it is also kept in view state so a later switch back to index 0 can restore it.
                If cmbShipTo.SelectedIndex = 0 Then
                    txtShipToAjx.Text = rdrGen.Item("ClientID")
                    Me.ViewState("PreservedClient") = txtShipToAjx.Text
                ElseIf cmbShipTo.SelectedIndex = 1 Then
                    txtShipToAjx.Text = rdrGen.Item("CliConID")
                ElseIf cmbShipTo.SelectedIndex = 2 Then
                    txtShipToAjx.Text = rdrGen.Item("ProjectID")
                ElseIf cmbShipTo.SelectedIndex = 4 Then

                End If
                ' IsInActive true leaves the box unchecked, the inverse of the mapping used when
                ' saving.
                ChkIsActive.Checked = IIf(rdrGen.Item("IsInActive"), False, True)
            Loop
            ' The reader is closed and cleared here, so the null check in Finally does not close
            ' it a second time.
            rdrGen.Close()
            rdrGen = Nothing
        Catch ex As Exception
        Finally
            If rdrGen IsNot Nothing Then
                rdrGen.Close()
                rdrGen = Nothing
            End If
            oCmd = Nothing
            sqlStr = Nothing
            strClientName = Nothing
            strProjectName = Nothing
            strVendorName = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Raised on the postback from the list window or by autocomplete, and reloads the form from
    ''' the newly chosen source order.
    ''' </summary>
    Protected Sub TxtBxAjxListPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        fp_FillPurchaseOrder()
        TxtBxAjxListPON.Focus()
    End Sub
    ''' <summary>
    ''' Returns 0 or 1, which become False or True for the Boolean result. If any field is blank, it
    ''' shows one alert and focuses the first blank box in the order: source PO, new PO, vendor,
    ''' ship-to ID. For example, a filled source with a blank new number focuses TxtPONO.
    ''' </summary>
    Private Function ff_RequiredFieldsExists(Optional ByVal Fld1 As String = "", Optional ByVal Fld2 As String = "", Optional ByVal Fld3 As String = "", Optional ByVal Fld4 As String = "") As Boolean
        If Trim(Fld1) = "" Or Trim(Fld2) = "" Or Trim(Fld3) = "" Or Trim(Fld4) = "" Then
            Me.Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_POClone), "Alert Message", _
                 "<script language=Javascript> alert('Clone For P.O No.,(New P.O No.),VendorID and Ship To Address are required fields and cannot be left blank.'); </script>")
            If Trim(Fld1) = "" Then
                TxtBxAjxListPON.Focus()
            ElseIf Trim(Fld2) = "" Then
                TxtPONO.Focus()
            ElseIf Trim(Fld3) = "" Then
                TxtAjxVendor.Focus()
            ElseIf Trim(Fld4) = "" Then
                txtShipToAjx.Focus()
            End If
            Return 0
        End If
        Return 1
    End Function
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub
    ''' <summary>
    ''' A vendor change only returns focus to the box; no lookup runs here.
    ''' </summary>
    Protected Sub TxtAjxVendor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtAjxVendor.TextChanged
        TxtAjxVendor.Focus()
    End Sub
End Class
