' Creates, edits, deletes and lists retainer invoices for one of three targets chosen in
' ddRetainerInvoiceFor: index 0 is a project, 1 a project group and 2 a client, and txtProjectID
' holds whichever key that mode needs. The first request checks the session, loads the user's
' permissions into ViewState, fills the lookup table in Session, shows the address, proposes the
' next invoice number and binds the grid. ViewState("NewMode") decides whether Process inserts a
' new invoice or updates the selected grid row. fp_NewMode resets the form after every save,
' delete and key change. PostBackHiddenField is set to 1 by client script when a popup opens, so
' the next postback reloads the address.
Option Explicit On

Imports System.TimeZone
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web.UI.WebControls.DataGrid
Imports System.Web.UI
Imports System.Drawing.Color
Imports System.Web.UI.Page
Imports WebSuite.Alert
Imports System.Web.UI.WebControls
Imports jayrock.json


Partial Public Class Billing_RetainerInvoice
    Inherits System.Web.UI.Page

#Region "Variable and Constant Declarations"

#End Region
#Region "Page OnLoad, PreRender"

    ''' <summary>
    ''' Handles three cases: an expired session stops the response, the first request builds the
    ''' form, and a postback reloads the address only when a popup flagged it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim ls_ProjectId As String
        Dim ls_ClientId As String
        Dim ls_MemdAddress As String

        ' Session("ID") must equal the current SessionID; otherwise the timeout message is written
        ' and Response.End stops the request, so none of the setup below runs.
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)


        ' The three items are added in a fixed order, and every later check on SelectedIndex
        ' depends on it: 0 is the project, 1 the project group, 2 the client.
        If Not IsPostBack Then
            ddRetainerInvoiceFor.Items.Add(CType(Session("gs_Project_CusLabels_0"), String))
            ddRetainerInvoiceFor.Items.Add(CType(Session("gs_Project_CusLabels_0"), String) + " Group")
            ddRetainerInvoiceFor.Items.Add(CType(Session("Client_CustomLabel"), String))

            ' Appending "" turns a missing query parameter into an empty string before HtmlDecode
            ' and Trim, so the checks below compare plain strings.
            ls_ProjectId = Server.HtmlDecode(Request.QueryString("pProjectID") & "").Trim()
            ls_ClientId = Server.HtmlDecode(Request.QueryString("pClientID") & "").Trim()
            ls_MemdAddress = ""
            txtProjectID.Text = ls_ProjectId

            ' When only a client ID is passed, the page switches to client mode and puts the
            ' client ID into txtProjectID, because that box carries the key for every mode.
            If ls_ProjectId = "" And ls_ClientId <> "" Then
                ddRetainerInvoiceFor.SelectedIndex = 2
                txtProjectID.Text = ls_ClientId
            End If

            ' The client scripts set this flag to 1 when a popup is opened, and the postback
            ' branch below acts on that value.
            PostBackHiddenField.Value = CType(0, String)
            Me.ViewState("NewMode") = True


            ' fp_getUserSecurity must run first, because it writes the ViewState permission flags
            ' that the payment controls read on the next lines.
            fp_getUserSecurity()
            ''Enable disable payment buttons and menu items
            cmdPayment.Enabled = CType(Me.ViewState("giRetainerInvoice_Payment"), Boolean)
            lnkPayment.Enabled = CType(Me.ViewState("giRetainerInvoice_Payment"), Boolean)
            lnkChangeClientAddress.Enabled = gf_GetSingleSecuritySetting(6, 1, 16)
            ' The culture's short date pattern is lowercased and its four-digit year shortened,
            ' e.g. "M/d/yyyy" becomes "m/d/yy", for use by client script.
            currentDateString.Value = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

            txtDate.Text = CType(Date.Today, String)
            ' Builds the Session lookup table and the list popup before the address and grid are
            ' loaded.
            fp_FillProjectID()

            ' The contact ID passed is empty, so the first two queries in fp_GetClientAddress only
            ' match a contact whose CliConID is empty; otherwise the third query reads the address
            ' from the Client row itself.
            fp_GetClientAddress(ls_ClientId, ls_MemdAddress)
            ' Passing False proposes the next free number without writing it back to the
            ' RETAINER_INV_NUMBER setting.
            txtInvoiceNo.Text = fp_getRetainerInvNum(False)
            ' Group mode shows no grid, so it is not bound.
            If ddRetainerInvoiceFor.SelectedIndex <> 1 Then
                fp_BindGrid(ls_ClientId)
            End If
            fp_CustomLabel()
        Else
            ' A value of "1" means the address-change or list popup was opened since the last
            ' postback, so the address is reread for the client stored in HiddenFieldClientID.
            If PostBackHiddenField.Value = "1" Then

                fp_GetClientAddress(HiddenFieldClientID.Value, "")

            End If
            PostBackHiddenField.Value = CType(0, String)
        End If

    End Sub

    ''' <summary>
    ''' Attaches the client-side handlers for the lookup box, the amount and memo fields, and the
    ''' address link, whose URL must carry the current client ID.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' Any value containing '[' is cleared; GetItems then searches under the key
        ' 'RetainerInvoiceTableAjax', the same Session key that fp_FillProjectID fills.
        txtProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'RetainerInvoiceTableAjax',true)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        ' When a popup has set the flag to 1, focusing the box posts back, so the server sees the
        ' value the popup wrote and reloads the address.
        txtProjectID.Attributes.Add("onfocus", "javascript:if(document.getElementById('PostBackHiddenField').value==1) __doPostBack('txtProjectID','');")
        txtRetainerAmount.Attributes.Add("onkeyup", "javascript:document.getElementById('txtRetainerAmount').value = currencyValidate( this.value);") 'since this function removes formatting, re-add formatting later
        txtDescription.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtDescription.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        ' In project mode the client ID comes from HiddenFieldClientID, which fp_GetClientAddress
        ' sets; in the other modes txtProjectID already holds the client ID.
        If ddRetainerInvoiceFor.SelectedIndex = 0 Then
            lnkChangeClientAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Client/ChangeClientAddress.aspx?ClientID=" & fp_UrlParamForScript(HiddenFieldClientID.Value) & "','ChangeClientAddress','status=0,top=20,left=70,toolbar=0,width=660,height=450,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('PostBackHiddenField').value=1;return false;")
        Else
            lnkChangeClientAddress.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Client/ChangeClientAddress.aspx?ClientID=" & fp_UrlParamForScript(txtProjectID.Text) & "','ChangeClientAddress','status=0,top=20,left=70,toolbar=0,width=660,height=450,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('PostBackHiddenField').value=1;return false;")
        End If

        ' When the page is opened with pInvNumber, gridRI_ItemDataBound has already selected the
        ' matching row; this call copies that row into the form and switches to edit mode.
        If Request.QueryString("pInvNumber") IsNot Nothing Then
             If gridRI.Items.Count <> 0 And gridRI.SelectedIndex <> -1 Then
                gridRI_SelectedIndexChanged(Nothing, Nothing)
            End If
        End If

    End Sub
#End Region
#Region "Project ID Maintenance"
    ''' <summary>
    ''' Changing the key rebuilds the form, address and grid for the new value.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged

        fp_NewMode()

    End Sub
#End Region
#Region "Process Button"

    ''' <summary>
    ''' NewMode is True after fp_NewMode and False after a grid row is selected, so the same button
    ''' either inserts a new invoice or updates the selected one.
    ''' </summary>
    Protected Sub cmdProcess_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click

        If Me.ViewState("NewMode") = True Then
            fp_ProcessRetainerHistory()
        Else
            fp_UpdateRetainerHistory()
        End If

    End Sub
    ''' <summary>
    ''' Link version of the Process button with the same insert-or-update choice.
    ''' </summary>
    Protected Sub lnkProcess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProcess.Click

        If Me.ViewState("NewMode") = True Then
            fp_ProcessRetainerHistory()
        Else
            fp_UpdateRetainerHistory()
        End If

    End Sub
    ''' <summary>
    ''' Cell 0 holds the row's TransactionID without braces; the SQL provider takes it as a quoted
    ''' '{...}' string and any other provider as a {guid {...}} literal.
    ''' </summary>
    Protected Sub gridRI_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridRI.DeleteCommand
        Dim ls_sql As String = ""

        If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
            ls_sql = "DELETE FROM RetainerHistory "
            ls_sql &= " WHERE TransactionID = '{" & e.Item.Cells(0).Text.Trim & "}';"
        Else
            ls_sql = "DELETE FROM RetainerHistory "
            ls_sql &= " WHERE TransactionID = {guid {" & e.Item.Cells(0).Text.Trim & "}};"
        End If
        ' The success message is shown only when the RetainerHistory delete affected at least one
        ' row.
        If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql) > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Invoice Deleted Successfully!','MID') ; </script>")
        End If

        ' RecurringSchedules rows with the same TransactionID are removed as well, and the
        ' affected-row count of this delete is not checked.
        ls_sql = "DELETE FROM RecurringSchedules WHERE TransactionID="

        If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
            ls_sql = ls_sql & "'{" & e.Item.Cells(0).Text.Trim & "}'"
        Else
            ls_sql = ls_sql & "{guid {" & e.Item.Cells(0).Text.Trim & "}}"
        End If
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)

        ' The log entry uses cell 1 and cell 5, the amount column shown in the grid.
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Retainer History", "Delete", e.Item.Cells(1).Text.Trim & " Amount = " & e.Item.Cells(5).Text.Trim & " Deleted")

        ' fp_NewMode rebinds the grid, so the deleted row disappears and the form returns to
        ' insert mode.
        fp_NewMode()

    End Sub
    ''' <summary>
    ''' Cell 7 is the invoice number. Rows with "0" come from the TransactionTable query in
    ''' fp_BindGrid, which selects only TransactionInvNum '0', and both their edit and delete
    ''' buttons are locked. Other rows are RetainerHistory invoices, and their delete button follows
    ''' the AllowDelete permission.
    ''' </summary>
    Protected Sub gridRI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridRI.ItemDataBound

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Or e.Item.ItemType = ListItemType.SelectedItem Then
            If e.Item.Cells(7).Text.Trim = "0" Then
                CType(e.Item.FindControl("imgEdit"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgEdit"), ImageButton).ToolTip = ""
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).ToolTip = ""
            Else
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = CType(Me.ViewState("giRetainerInvoice_AllowDelete"), Boolean)
            End If

            ' Preselects the row whose invoice number equals the pInvNumber query value;
            ' Page_PreRender then loads it into the form.
            If Request.QueryString("pInvNumber") IsNot Nothing Then
                If e.Item.Cells(7).Text.Trim = Request.QueryString("pInvNumber") Then
                    gridRI.SelectedIndex = e.Item.ItemIndex
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the selected row into the form: cell 7 is the invoice number, locked against edits;
    ''' cell 3 is the memo; cell 4 the date; cell 5 the amount. The DataGrid renders empty cells as
    ''' "&amp;nbsp;", so that entity is stripped from the memo, and the currency symbol is removed
    ''' from the amount. NewMode is then set to False, so Process updates this row.
    ''' </summary>
    Protected Sub gridRI_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridRI.SelectedIndexChanged

        txtInvoiceNo.Text = Me.gridRI.SelectedItem.Cells(7).Text
        txtInvoiceNo.Enabled = False

        txtDescription.Text = CRTF2Text(Me.gridRI.SelectedItem.Cells(3).Text.Replace("&nbsp;", ""))

        txtDate.Text = Me.gridRI.SelectedItem.Cells(4).Text
        txtRetainerAmount.Text = Me.gridRI.SelectedItem.Cells(5).Text.Replace(CStr(Session("CurrencySymbol")), "")

        Me.ViewState("NewMode") = False

    End Sub

#End Region
#Region "New Button"
    ''' <summary>
    ''' Clears the form back to insert mode and reloads the address and grid for the current key.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        fp_NewMode()

    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click

        fp_NewMode()

    End Sub
#End Region
#Region "Private Procedures"
    ''' <summary>
    ''' Proposes the next unused invoice number. The last-used number is read from the
    ''' RETAINER_INV_NUMBER setting (1000 when empty), then 1 is added and RetainerHistory is probed
    ''' until prefix &amp; number &amp; suffix is free. For example, with stored "1005" and prefix
    ''' "R-", "R-1006" is tried, then "R-1007" if that exists. The numeric part is kept in
    ''' ViewState("ls_RetainerNumber") for fp_ProcessRetainerHistory.
    ''' </summary>
    Private Function fp_getRetainerInvNum(Optional ByVal ls_UpdateInvNum As Boolean = True) As String

        Dim lo_num As Object = Nothing
        Dim ls_num As String = ""
        Dim ls_Prefix As String = ""
        Dim ls_Sufix As String = ""
        Dim ls_fullnum As String = ""
        ls_num = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER", "", False, "")
        If ls_num.Trim = "" Then
            ls_num = CStr(1000)
        End If
        ls_Prefix = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_PREFIX", "", False, "")
        ls_Sufix = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "RETAINER_INV_NUMBER_SUFIX", "", False, "")
        ' The setting must hold an integer, since CType throws on any other text; the Integer sum
        ' is then converted back to String.
        ls_num = CType(ls_num, Integer) + 1
        Me.ViewState("ls_RetainerNumber") = ls_num
        ls_fullnum = ls_Prefix & ls_num & ls_Sufix
        Do
            Dim ls_sql As String
            ls_sql = "SELECT COUNT(TransactionInvNum) FROM RetainerHistory WHERE TransactionInvNum='" & ls_fullnum & "';"
            lo_num = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
            ' An empty or zero count means the number is free and ends the loop; any other count
            ' moves on to the next number.
            If lo_num.ToString() = "" Then
                Exit Do
            ElseIf lo_num.ToString() = "0" Then
                Exit Do
            End If
            ls_num = CType(ls_num, Integer) + 1
            Me.ViewState("ls_RetainerNumber") = ls_num
            ls_fullnum = ls_Prefix & ls_num & ls_Sufix
        Loop
        ' Only with True, the optional default, is the number written to the setting here; callers
        ' that merely display a proposal pass False.
        If ls_UpdateInvNum Then '' Update last used ls_num (invoice)                             

            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "RETAINER_INV_NUMBER", ls_num, False, "")

        End If
        Return ls_fullnum
    End Function

    ''' <summary>
    ''' Fills txtAddress through three fallback queries: first the main contact (CliConMain = -1)
    ''' matching both IDs, then the same contact without the main flag, then the Client row's own
    ''' name fields. Any exception is swallowed and txtAddress keeps its previous text.
    ''' HiddenFieldClientID is updated only when a row is read.
    ''' </summary>
    Private Sub fp_GetClientAddress(ByRef pClientID As String, ByRef pCliConID As String)
        Dim ls_DeliveryLine As String = ""
        Dim ls_CityState As String = ""
        Dim ls_AddrLine As String = ""
        Dim ls_sql As String = ""
        Dim ls_Salut As String = ""
        Dim cmd As New OleDbCommand
        Dim objReader As OleDbDataReader = Nothing

        Try
            'Fill delivery and address labels
            cmd.CommandType = CommandType.Text
            cmd.Connection = CType(Session("cnGlobal"), OleDbConnection)

            ls_sql = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
            ls_sql = ls_sql & "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
            ls_sql = ls_sql & "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
            ls_sql = ls_sql & "Client.ClientCity, Client.ClientState, Client.ClientCountry, Client.ClientZip "
            ls_sql = ls_sql & "FROM Client INNER JOIN ClientContact ON "
            ls_sql = ls_sql & "Client.ClientID = ClientContact.ClientID "
            ' Single quotes in the IDs are doubled so the values stay inside their SQL string
            ' literals.
            ls_sql = ls_sql & "WHERE (((Client.ClientID)='" & Replace(pClientID, "'", "''") & "') AND "
            ls_sql = ls_sql & "((ClientContact.CliConID)='" & Replace(pCliConID, "'", "''") & "')) AND CliConMain=-1 ;"
            cmd.CommandText = ls_sql
            objReader = cmd.ExecuteReader

            If Not objReader.HasRows Then

                ls_sql = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
                ls_sql = ls_sql & "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
                ls_sql = ls_sql & "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
                ls_sql = ls_sql & "Client.ClientCity, Client.ClientState, Client.ClientCountry, Client.ClientZip "
                ls_sql = ls_sql & "FROM Client INNER JOIN ClientContact ON "
                ls_sql = ls_sql & "Client.ClientID = ClientContact.ClientID "
                ls_sql = ls_sql & "WHERE (((Client.ClientID)='" & Replace(pClientID, "'", "''") & "') AND "
                ls_sql = ls_sql & "((ClientContact.CliConID)='" & Replace(pCliConID, "'", "''") & "')) ;"

                ' The open reader is closed before the same command runs its next query on the
                ' shared connection.
                objReader.Close()
                cmd.CommandText = ls_sql
                objReader = cmd.ExecuteReader

                If Not objReader.HasRows Then
                    ls_sql = "SELECT Client.ClientMainSalt as cSalt, Client.ClientFName as cFName, "
                    ls_sql = ls_sql & "Client.ClientMI as cMI, Client.ClientLName as cLName, "
                    ls_sql = ls_sql & "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
                    ls_sql = ls_sql & "Client.ClientCity, Client.ClientState, Client.ClientCountry, Client.ClientZip "
                    ls_sql = ls_sql & "FROM Client "
                    ls_sql = ls_sql & "WHERE ((Client.ClientID)='" & Replace(pClientID, "'", "''") & "');"

                    objReader.Close()
                    cmd.CommandText = ls_sql
                    objReader = cmd.ExecuteReader

                End If
            End If

            ' Each row read overwrites txtAddress, so with several matching rows the last one is
            ' shown.
            While objReader.Read()

                ' Builds the name line from salutation, first name, middle initial and last name,
                ' skipping blank parts; e.g. "Dr", "A", "B", "C" gives "Dr A B. C".
                ls_Salut = objReader("CSalt") & ""
                If ls_Salut.Trim <> "" Then
                    ls_CityState = ls_Salut & " "
                End If

                ls_Salut = objReader("cFName") & ""
                If ls_Salut.Trim <> "" Then
                    ls_CityState &= ls_Salut & " "
                End If

                ls_Salut = objReader("cMI") & ""
                If ls_Salut.Trim <> "" Then
                    ls_CityState &= ls_Salut & ". "
                End If

                ls_Salut = objReader("cLName") & ""
                If ls_Salut.Trim <> "" Then
                    ls_CityState &= ls_Salut
                End If

                ls_CityState &= ""


                ' The trailing space is trimmed, and the line feed is added only when some name
                ' part was present.
                If ls_CityState.Trim <> "" Then
                    ls_CityState = Trim(ls_CityState) & vbLf
                End If

                ' Company, street and second street each go on their own line; the address line
                ' then reads "City, State, Country Zip".
                ls_AddrLine = objReader("ClientCompany") & ""
                If ls_AddrLine.Trim <> "" Then
                    ls_DeliveryLine = ls_AddrLine & vbLf
                End If

                ls_AddrLine = objReader("ClientStreet") & ""
                If ls_AddrLine <> "" Then
                    ls_DeliveryLine &= CStr(objReader("ClientStreet") & "") & Chr(10)
                End If

                ls_AddrLine = objReader("ClientStreet2") & ""
                If ls_AddrLine.Trim <> "" Then
                    ls_DeliveryLine &= ls_AddrLine & vbLf
                End If

                ls_AddrLine = objReader("ClientCity") & ""
                If ls_AddrLine <> "" Then
                    ls_DeliveryLine &= CStr(objReader("ClientCity") & "") & ", "
                End If

                ls_AddrLine = objReader("ClientState") & ""
                If ls_AddrLine <> "" Then
                    ls_DeliveryLine &= CStr(objReader("ClientState") & "") & ", "
                End If

                ' Country and zip are appended even when blank; e.g. city "X", state "Y", country
                ' "Z", zip "1" gives "X, Y, Z 1".
                ls_DeliveryLine &= CStr(objReader("ClientCountry") & "") & " "
                ls_DeliveryLine &= (objReader("ClientZip") & "")

                ls_DeliveryLine = ls_CityState & ls_DeliveryLine

                txtAddress.Text = ls_DeliveryLine
                HiddenFieldClientID.Value = pClientID
            End While

        Catch ex As Exception
        Finally
            objReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the lookup list for the current mode and stores it in
    ''' Session("RetainerInvoiceTableAjax") for the GetItems autocomplete. The list has a key column
    ''' and an "ID" display column of key, " |. " and name; SQL uses + with coalesce, while other
    ''' providers use &amp;. Errors are swallowed, leaving the previous Session table in place.
    ''' </summary>
    Private Sub fp_FillProjectID()

        Dim cnProject As OleDbConnection
        Dim dtProject As DataTable
        Dim ls_ProjectSQL As String
        Dim ls_projectlistFlags As String
        Dim li_SelectedFieldVar As Integer
        Dim li_ReqObj As Integer
        Try
            If ddRetainerInvoiceFor.SelectedIndex = 0 Then
                If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
                    ls_ProjectSQL = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    ls_ProjectSQL = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                End If
                ls_ProjectSQL = ls_ProjectSQL & " FROM Project "

                ' Unless the session flag giRetainerInvoice_SkipEmployeeControl is set, security
                ' is off or the user is SUPERVISOR, only projects linked to the user through
                ' EmployeeControl rows with ControlType 1 are listed.
                If Session("giRetainerInvoice_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                    ls_ProjectSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")) & "') EC "
                    ls_ProjectSQL += " ON Project.ProjectID = EC.ControlID "
                End If
                ls_ProjectSQL = ls_ProjectSQL & " WHERE (ProjectStatus = 'Active') "
                ''For applying project filter 10059
                ls_projectlistFlags = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(CStr(Session("gs_UserID"))))
                If ls_projectlistFlags.EndsWith(",") Then
                    ls_projectlistFlags = ls_projectlistFlags.Substring(0, ls_projectlistFlags.Length - 1)
                End If
                If ls_projectlistFlags <> "" Then
                    ls_ProjectSQL = ls_ProjectSQL & " AND ProjectID IN(" & ls_projectlistFlags & ") "
                End If

                ls_ProjectSQL = ls_ProjectSQL & " ORDER BY ProjectID;"
                ' These two values are passed to the list popup as its txtBx and ReqObj
                ' parameters.
                li_SelectedFieldVar = 1
                li_ReqObj = 1
                lblProject.Text = CType(Session("gs_Project_CusLabels_0"), String) & ":"

            ElseIf ddRetainerInvoiceFor.SelectedIndex = 1 Then
                ' Fill Project Groups
                If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
                    ls_ProjectSQL = "SELECT  PGID AS ProjectID, PGID + ' |. ' + coalesce(PGName,'')  as ID "
                Else
                    ls_ProjectSQL = "SELECT PGID AS ProjectID, PGID & "" |. "" & PGName  as ID "
                End If
                ls_ProjectSQL = ls_ProjectSQL & " FROM ProjectGroup WHERE IsInActive = 0;"
                li_SelectedFieldVar = 9
                li_ReqObj = 0
                lblProject.Text = CType(Session("gs_Project_CusLabels_0"), String) & " Group:"

            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
                If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
                    ls_ProjectSQL = "SELECT  ClientID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                Else
                    ls_ProjectSQL = "SELECT ClientID, ClientID & "" |. "" & ClientFName  as ID "
                End If
                ls_ProjectSQL = ls_ProjectSQL & " FROM Client WHERE Status = 'Active';"
                li_SelectedFieldVar = 5
                li_ReqObj = 0
                lblProject.Text = CType(Session("Client_CustomLabel"), String) & ":"

            End If
            ' The list popup writes into txtProjectID and sets PostBackHiddenField to 1, so the
            ' next focus on the box posts back.
            lnkList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & li_SelectedFieldVar & "&ReqObj=" & li_ReqObj & "&reqtextbxName=txtProjectID" & "&flts=True&SkipEmployeeControl=" & Me.ViewState("giRetainerInvoice_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('PostBackHiddenField').value=1;")

            cnProject = CType(Session("CnGlobal"), Data.OleDb.OleDbConnection)
            dtProject = gf_GetDataTable(cnProject, ls_ProjectSQL, 1, 10, CType(Session("MaximumRecords"), Integer), True)
            Session("RetainerInvoiceTableAjax") = dtProject
        Catch ex As Exception
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Sets three ViewState permission flags, all True by default. They are lowered only when
    ''' security is on and the user is not SUPERVISOR: slot 0 of the permission string controls
    ''' delete, slot 1 controls skipping the employee filter, and payment also needs both the single
    ''' security setting and Session("MainSecurity_PAYMENT"). No value is returned explicitly.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean

        Dim ls_PermissionArr(2) As Byte
        Dim ls_UserPermission As String
        Dim x As Short
        Dim li_cntr As Short

        Me.ViewState("giRetainerInvoice_AllowDelete") = True

        Me.ViewState("giRetainerInvoice_SkipEmployeeControl") = True

        Me.ViewState("giRetainerInvoice_Payment") = True

        ''If Global_Security is On,Security for users should be checked 
        ''If User Id is SuperVisor all the permissions are Present ON that ASPX Page

        For x = 0 To 2
            ' The string "1" converts to the byte 1, so every slot the permission string does not
            ' supply stays allowed.
            ls_PermissionArr(x) = "1"
        Next x

        ls_UserPermission = gf_GetSecuritySettings(39, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True, False)

        'fix for existing older strings that only have one delimiter
        ls_UserPermission = ls_UserPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        li_cntr = 0
        ' Digits sit at every second position, so "1|0|1" yields 1, 0, 1. A non-digit character,
        ' or any slot past the third that overruns the array, throws inside the Try and is
        ' ignored.
        For x = 0 To Len(Trim(ls_UserPermission)) - 1 Step 2
            Try
                ls_PermissionArr(li_cntr) = CByte(ls_UserPermission.Substring(x, 1))
            Catch
            End Try

            li_cntr = CType(li_cntr + 1, Short)
        Next x

        ''assign security settings to the page
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then

            If ls_PermissionArr(0) = 0 Then
                Me.ViewState("giRetainerInvoice_AllowDelete") = False
            End If

            If ls_PermissionArr(1) = 0 Then
                Me.ViewState("giRetainerInvoice_SkipEmployeeControl") = False
            End If

            If gf_GetSingleSecuritySetting(14, 0, 11) = False Or CBool(Session("MainSecurity_PAYMENT")) = False Then
                Me.ViewState("giRetainerInvoice_Payment") = False
            End If

        End If


    End Function

    ''' <summary>
    ''' Merges two sources into one table, RetRec. The first is payments from TransactionTable with
    ''' a nonzero applied amount and invoice number '0'; the second is RetainerHistory invoices for
    ''' the same client. In project mode both are filtered by the project; otherwise payments must
    ''' carry ProjectID '{CLIENT RETAINER}' and invoices an empty ProjectID. With no project and no
    ''' client it returns without rebinding.
    ''' </summary>
    Private Sub fp_BindGrid(ByRef ClientID As String, Optional ByVal pSortField As String = "")
        '-------------------------------------------------------
        ' PURPOSE: Bind the Grid to a DataSet
        '-------------------------------------------------------
        Dim dsProject As DataSet
        Dim adpProject As OleDbDataAdapter
        Dim ls_sql As String
        Dim ls_ProjectID As String = ""
        Dim ls_ClientID As String = ""
        Dim dr As DataRow
        Dim cmd As OleDbCommand
        Dim objReader As OleDbDataReader

        Try

            If ddRetainerInvoiceFor.SelectedIndex = 0 Then
                ls_ProjectID = txtProjectID.Text.Trim
            End If
            ls_ClientID = ClientID.Trim

            ' Returns early only when both keys are empty; with a client alone the client-level
            ' rows are listed.
            If ls_ProjectID = "" And ls_ClientID = "" Then Return

            dsProject = New DataSet

            gp_cnGlobal(True)

            ls_sql = "SELECT Payment.PayDate, TransactionTable.TransactionPayAmtApplied, TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionID, TransactionTable.ProjectID, TransactionTable.ClientID,TransactionTable.TransactionMemo "
            ls_sql &= ", TransactionTable.TransactionInvNum FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "

            ls_sql &= "WHERE (((TransactionTable.TransactionPayAmtApplied)<>0) "


            ''modified for adding client in RetainerInvoice 
            ls_sql &= "AND ((TransactionTable.ClientID)='" & Replace(ls_ClientID, "'", "''") & "') AND "
            ls_sql &= "((TransactionTable.TransactionInvNum)='0'))"

            If ls_ProjectID <> "" Then
                ls_sql = ls_sql & " AND (TransactionTable.ProjectID = '" & Replace(ls_ProjectID, "'", "''") & "')"
            Else
                ls_sql = ls_sql & " AND (TransactionTable.ProjectID = '{CLIENT RETAINER}')"
            End If

            ls_sql = ls_sql & ";"

            adpProject = New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
            If Not dsProject.Tables("RetRec") Is Nothing Then
                dsProject.Tables("RetRec").Clear()
            End If
            adpProject.Fill(dsProject, "RetRec")

            ' The invoice query has its own Try, so if it fails the payment rows read above are
            ' still bound.
            Try
                ''Fill invoices created through retainer and repeating retainer invoices
                ls_sql = "SELECT TransactionID, ProjectID, ClientID, InvoiceDate, TransactionInvBillAmt, TransactionMemo,TransactionInvNum FROM RetainerHistory "
                ls_sql = ls_sql & "WHERE (ClientID = '" & Replace(ls_ClientID, "'", "''") & "') "

                If ls_ProjectID <> "" Then
                    ls_sql = ls_sql & "AND (ProjectID = '" & Replace(ls_ProjectID, "'", "''") & "')"
                Else
                    ls_sql = ls_sql & "AND (ProjectID IS NULL OR ProjectID = '')"
                End If

                ' pSortField is appended as raw SQL before the semicolon, so it must be a complete
                ' clause such as " ORDER BY InvoiceDate"; the calls here pass only the client ID,
                ' so it stays empty.
                ls_sql = ls_sql & pSortField & ";"

                cmd = New OleDbCommand(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

                objReader = cmd.ExecuteReader()
                While objReader.Read()
                    ' Invoice rows reuse the payment columns: InvoiceDate goes into PayDate and
                    ' TransactionPayAmtApplied is left empty, so both sources share one grid
                    ' layout.
                    dr = dsProject.Tables("RetRec").NewRow()

                    dr.Item("TransactionID") = objReader("TransactionID")
                    dr.Item("ProjectID") = objReader("ProjectID")
                    dr.Item("ClientID") = objReader("ClientID")
                    dr.Item("PayDate") = objReader("InvoiceDate")
                    dr.Item("TransactionInvBillAmt") = objReader("TransactionInvBillAmt")
                    dr.Item("TransactionMemo") = objReader("TransactionMemo")
                    dr.Item("TransactionInvNum") = objReader("TransactionInvNum")
                    dsProject.Tables("RetRec").Rows.Add(dr)

                End While
                objReader.Close()
                cmd.Dispose()

            Catch ex As Exception
            End Try

            gridRI.DataSource = dsProject.Tables("RetRec")
            gridRI.DataBind()

        Catch ex As Exception
        Finally
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Saves a new invoice after checking, in order, a positive amount, a selected key, a non-empty
    ''' invoice number and an unused number. Project and client modes insert one row. Group mode
    ''' inserts one row per project of the group, each with its own number.
    ''' </summary>
    Protected Sub fp_ProcessRetainerHistory()

        Dim ls_sql As String = ""
        Dim lo_num As Object = Nothing

        If txtRetainerAmount.Text.Trim = "" Then
            Alert.Show("Please enter a retainer amount prior to saving a new retainer invoice.", "alert")
            txtRetainerAmount.Text = ""
            Exit Sub
        ElseIf CType(txtRetainerAmount.Text, Double) <= 0 Then
            Alert.Show("Retainer amount can not be less or equal to zero.", "alert")
            Exit Sub
        End If

        If txtProjectID.Text.Trim = "" Then
            If ddRetainerInvoiceFor.SelectedIndex = 1 Then
                Alert.Show("Please select a " & CType(Session("gs_Project_CusLabels_0"), String) & " Group.", "alert")
                Exit Sub
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 0 Then
                Alert.Show("Please select a " & CType(Session("gs_Project_CusLabels_0"), String) & ".", "alert")
                Exit Sub
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
                Alert.Show("Please select a " & CType(Session("Client_CustomLabel"), String) & ".", "alert")
                Exit Sub
            End If
        End If

        ' Validate Invoice #
        If txtInvoiceNo.Text.Trim = "" Then
            Alert.Show(" Please enter Retainer Invoice number.", "alert")
            Exit Sub
        End If

        ' ff_checkDuplicateRInvNum shows its own alert, so the method just stops when it returns
        ' True.
        If ff_checkDuplicateRInvNum() Then Exit Sub

        Dim i As Integer

        Try
        If ddRetainerInvoiceFor.SelectedIndex = 0 Then
            ' Project mode stores the project with the client ID found by fp_GetClientAddress,
            ' then rebinds the grid for that client.
            fp_saveRetainerHistory(txtProjectID.Text.Trim, HiddenFieldClientID.Value)

            fp_BindGrid(HiddenFieldClientID.Value)
        ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
            ' Client mode stores an empty project ID, which is what fp_BindGrid matches for
            ' client-level invoices.
            fp_saveRetainerHistory("", txtProjectID.Text.Trim)

            fp_BindGrid(txtProjectID.Text.Trim)
        Else
            Dim ls_Projectnames() As String = {""} '' One dimensional Arraylist of Projects
            Dim ls_Clientnames() As String = {""} '' ONe Dimensional Arraylist of ClientsIDS

            ' The two arrays come back aligned, with the client at each index belonging to the
            ' project at the same index; an empty group gives empty arrays and no rows are saved.
            fp_GetProjectList(ls_Projectnames, ls_Clientnames)

            For i = 0 To ls_Projectnames.Length - 1
                fp_saveRetainerHistory(ls_Projectnames(i).Trim, ls_Clientnames(i).Trim)
                ' A new number is drawn, and written to the setting, only between projects, so the
                ' last project does not use up an extra number. With three projects and "R-1006"
                ' in the box, the rows get R-1006, then the next free numbers, e.g. R-1007 and
                ' R-1008.
                If i < (ls_Projectnames.Length - 1) Then
                    txtInvoiceNo.Text = fp_getRetainerInvNum()
                End If
            Next

        End If
        Catch ex As Exception
            ' fp_saveRetainerHistory throws when no row is inserted; the settings write and log
            ' are then skipped, though rows saved earlier for a group remain.
            Alert.Show("The retainer invoice could not be saved.", "alert")
            Exit Sub
        End Try

        ' Writes the numeric part last proposed by fp_getRetainerInvNum, which may differ from a
        ' number the user typed by hand.
        gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "RETAINER_INV_NUMBER", CStr(Me.ViewState("ls_RetainerNumber")), False, "")
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Retainer History", "New", txtProjectID.Text.Trim & " Amount = " & txtRetainerAmount.Text.Trim)

        fp_NewMode()

    End Sub

    ''' <summary>
    ''' Updates the selected RetainerHistory row, found by TransactionID in cell 0 of the selected
    ''' grid item, with the form's amount, memo and date. The date goes into both TransactionDate
    ''' and InvoiceDate, and LastUpdated is set to the current UTC time. The same amount and key
    ''' checks as for a new invoice run first; the invoice number is not changed.
    ''' </summary>
    Protected Sub fp_UpdateRetainerHistory()

        Dim ls_sql As String = ""

        If txtRetainerAmount.Text.Trim = "" Then
            Alert.Show("Please enter a retainer amount prior to saving retainer invoice.", "alert")
            Exit Sub
        ElseIf CType(txtRetainerAmount.Text, Double) <= 0 Then
            Alert.Show("Retainer amount can not be less or equal to zero.", "alert")
            Exit Sub
        End If

        If txtProjectID.Text.Trim = "" Then
            If ddRetainerInvoiceFor.SelectedIndex = 1 Then
                Alert.Show("Please select a " & CType(Session("gs_Project_CusLabels_0"), String) & " Group.", "alert")
                Exit Sub
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 0 Then
                Alert.Show("Please select a " & CType(Session("gs_Project_CusLabels_0"), String) & ".", "alert")
                Exit Sub
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
                Alert.Show("Please select a " & CType(Session("Client_CustomLabel"), String) & ".", "alert")
                Exit Sub
            End If
        End If

        ' Jet takes dates in #...# and the ID as a {guid {...}} literal; other providers take
        ' quoted strings.
        If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
            ls_sql = "UPDATE RetainerHistory SET TransactionInvBillAmt=" & gf_ConvertNumToUSDecimal(txtRetainerAmount.Text) & ", TransactionMemo ='" & gf_CleanString(txtDescription.Text) & "', TransactionDate=#" & MakeUSDATE(CDate(txtDate.Text), False) & "#, InvoiceDate=#" & MakeUSDATE(CDate(txtDate.Text), False) & "#, LastUpdated=#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "# WHERE TransactionID= {guid {" & gridRI.SelectedItem.Cells(0).Text & "}}; "
        Else
            ls_sql = "UPDATE RetainerHistory SET TransactionInvBillAmt=" & gf_ConvertNumToUSDecimal(txtRetainerAmount.Text) & ", TransactionMemo ='" & gf_CleanString(txtDescription.Text) & "', TransactionDate='" & MakeUSDATE(CDate(txtDate.Text), False) & "', InvoiceDate='" & MakeUSDATE(CDate(txtDate.Text), False) & "', LastUpdated='" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE TransactionID='{" & gridRI.SelectedItem.Cells(0).Text & "}';"
        End If


        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql)
        ' This message is registered without checking the affected-row count returned on the line
        ' above.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Invoice Modified Successfully!','MID') ; </script>")

        WriteToEventLogFile(CStr(Session("gs_UserID").ToString()), "Retainer History", "Modify", txtProjectID.Text.Trim & " Amount = " & txtRetainerAmount.Text.Trim & " Modified")
        fp_NewMode()
    End Sub

    ''' <summary>
    ''' Returns the form to insert mode and proposes a new invoice number without saving it. Group
    ''' mode hides the grid and address link and disables payment and print. The other modes look up
    ''' ClientID and CliConID for the key, then reload the address and grid.
    ''' </summary>
    Private Sub fp_NewMode()
        Me.ViewState("NewMode") = True
        txtInvoiceNo.Enabled = True
        txtDescription.Text = ""
        txtRetainerAmount.Text = ""
        txtAddress.Text = ""
        txtInvoiceNo.Text = fp_getRetainerInvNum(False)
        txtDate.Text = CType(Date.Today, String)
        If ddRetainerInvoiceFor.SelectedIndex = 1 Then
            If txtProjectID.Text.Trim <> "" Then
                ' A group spans several projects, so no single address is shown; the text appears
                ' only once a group is chosen.
                txtAddress.Text = "Multiple " + CType(Session("Client_CustomLabel"), String) + " Addresses."
            End If
            gridRI.Visible = False
            lnkChangeClientAddress.Visible = False
            cmdPayment.Enabled = False
            lnkPayment.Enabled = False
            lnkPrint.Enabled = False
            cmdPrint.Enabled = False


        Else
            Dim ls_sql As String = ""
            Dim ls_ProjectID As String = ""
            Dim ls_ClientID As String = ""
            Dim cmd As New OleDbCommand
            Dim objReader As OleDbDataReader = Nothing
            cmd.CommandType = CommandType.Text
            cmd.Connection = CType(Session("cnGlobal"), OleDbConnection)
            gridRI.Visible = True
            lnkChangeClientAddress.Visible = True
            cmdPayment.Enabled = CType(Me.ViewState("giRetainerInvoice_Payment"), Boolean)
            lnkPayment.Enabled = CType(Me.ViewState("giRetainerInvoice_Payment"), Boolean)
            cmdPrint.Enabled = True
            lnkPrint.Enabled = True

            If ddRetainerInvoiceFor.SelectedIndex = 0 Then
                ' In project mode the client and contact come from the Project row; in client mode
                ' the first ClientContact row read supplies the contact.
                ls_sql = "SELECT ClientID,CliConID FROM Project WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "';"
            ElseIf ddRetainerInvoiceFor.SelectedIndex = 2 Then
                ls_sql = "SELECT ClientID,CliConID FROM ClientContact WHERE ClientID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "';"
            End If

            cmd.CommandText = ls_sql
            objReader = cmd.ExecuteReader
            If objReader.HasRows Then
                objReader.Read()
                ' ls_ProjectID receives the ClientID column and ls_ClientID the CliConID column;
                ' the calls below use them in that order.
                ls_ProjectID = CStr(objReader("ClientID") & "")
                ls_ClientID = CStr(objReader("CliConID") & "")
            End If
            objReader.Close()

            ' In client mode the typed key is itself the client ID, so it is passed directly
            ' rather than the looked-up value.
            If ddRetainerInvoiceFor.SelectedIndex = 2 Then
                fp_GetClientAddress(txtProjectID.Text.Trim, ls_ClientID)
                fp_BindGrid(txtProjectID.Text.Trim)
            Else
                fp_GetClientAddress(ls_ProjectID, ls_ClientID)
                fp_BindGrid(ls_ProjectID)
            End If

            ' Clearing the selection keeps later actions, such as payment, from acting on a row of
            ' the previous grid.
            gridRI.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Returns the projects of the group in txtProjectID whose status is not Hold, Completed or
    ''' Inactive, with the same EmployeeControl filter as the lookup list. Rows are joined into
    ''' comma lists and split again, so both arrays have matching indexes; e.g. rows (P1,C1) and
    ''' (P2,C2) give {"P1","P2"} and {"C1","C2"}. On any error both arrays stay empty.
    ''' </summary>
    Private Sub fp_GetProjectList(ByRef pProjectArray() As String, ByRef pClientArray() As String)
        Dim dsList As DataSet
        Dim adpList As OleDbDataAdapter
        Dim ls_sql As String
        Dim ls_Projects As String
        Dim ls_Clients As String
        Dim x As Integer

        pProjectArray = New String() {}
        pClientArray = New String() {}

        Try
            dsList = New DataSet
            ls_sql = ""
            ls_sql = "SELECT ProjectID,ClientID "
            ls_sql = ls_sql & "FROM Project "


            If Session("giRetainerInvoice_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ls_sql &= "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & CStr(Session("gs_UserID")) & "') EC "
                ls_sql &= "ON Project.ProjectID = EC.ControlID "
            End If

            ls_sql = ls_sql & "WHERE ProjectID IN (SELECT ProjectID FROM ProjectGroupDetail WHERE PGID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "') AND  ProjectStatus <> 'Hold'  AND  ProjectStatus <> 'Completed'  AND  ProjectStatus <> 'Inactive';"
            adpList = New OleDbDataAdapter(ls_sql, CType(Session("cnGlobal"), OleDbConnection))

            If Not dsList.Tables("Groups") Is Nothing Then
                dsList.Tables("Groups").Rows.Clear()
            End If
            adpList.Fill(dsList, "Groups")

            ls_Projects = ""
            ls_Clients = ""
            For x = 0 To dsList.Tables("Groups").Rows.Count - 1
                ls_Projects += dsList.Tables("Groups").Rows(x).Item(0) & ","
                ls_Clients += dsList.Tables("Groups").Rows(x).Item(1) & ","
            Next
            If ls_Projects.Trim.Length > 0 Then
                ls_Projects = ls_Projects.Trim.Substring(0, ls_Projects.Trim.Length - 1)
            End If
            If ls_Clients.Trim.Length > 0 Then
                ls_Clients = ls_Clients.Trim.Substring(0, ls_Clients.Trim.Length - 1)
            End If

            If ls_Projects <> "" Then
                pProjectArray = Split(ls_Projects, ",")
                pClientArray = Split(ls_Clients, ",")
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns True, after showing an alert, when RetainerHistory already holds the typed invoice
    ''' number; an empty result counts as unused.
    ''' </summary>
    Private Function ff_checkDuplicateRInvNum() As Boolean
        Dim lo_num As Object = Nothing
        Dim ls_sql As String = "SELECT COUNT(TransactionInvNum) FROM RetainerHistory WHERE TransactionInvNum='" & Replace(txtInvoiceNo.Text.Trim(), "'", "''") & "';"
        lo_num = gf_ExecuteQueryScalar(ls_sql, CType(Session("cnGlobal"), OleDbConnection))
        If lo_num.ToString() <> "" And lo_num.ToString() <> "0" Then
            Alert.Show(" This Retainer Invoice No. has been already used. Please try another Retainer Invoice No. ", "alert")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Inserts one RetainerHistory row with a newly generated GUID as TransactionID, the form's
    ''' date as both TransactionDate and InvoiceDate, and the current UTC time as LastUpdated. When
    ''' no row is affected it throws, and the Catch rethrows, so fp_ProcessRetainerHistory shows its
    ''' failure alert.
    ''' </summary>
    Private Sub fp_saveRetainerHistory(ByVal pProjectID As String, ByVal pClientID As String)
        Dim ls_sql As String = ""
        Try
            ls_sql = "INSERT INTO RetainerHistory (ProjectID, ClientID, "
            ls_sql = ls_sql & "TransactionMemo, TransactionInvBillAmt, TransactionInvNum, "
            ls_sql = ls_sql & "TransactionID, TransactionDate, InvoiceDate, LastUpdated"
            ls_sql = ls_sql & " ) VALUES ("
            ls_sql = ls_sql & "'" & Replace(pProjectID, "'", "''") & "', "
            ls_sql = ls_sql & "'" & Replace(pClientID, "'", "''") & "', "
            ls_sql = ls_sql & "'" & gf_CleanString(txtDescription.Text) & "', "
            ls_sql = ls_sql & "" & gf_ConvertNumToUSDecimal(txtRetainerAmount.Text) & ", "
            ls_sql = ls_sql & "'" & Replace(txtInvoiceNo.Text, "'", "''") & "', "
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
                ls_sql = ls_sql & " {guid {" & System.Guid.NewGuid.ToString & "}}, "
                ls_sql = ls_sql & "#" & MakeUSDATE(CDate(txtDate.Text), False) & "#,"
                ls_sql = ls_sql & "#" & MakeUSDATE(CDate(txtDate.Text), False) & "#,"
                ls_sql = ls_sql & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
            Else
                ls_sql = ls_sql & " '{" & System.Guid.NewGuid.ToString & "}', "
                ls_sql = ls_sql & "'" & MakeUSDATE(CDate(txtDate.Text), False) & "',"
                ls_sql = ls_sql & "'" & MakeUSDATE(CDate(txtDate.Text), False) & "',"
                ls_sql = ls_sql & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
            End If

            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_sql) <= 0 Then
                Throw New ApplicationException("Retainer invoice could not be saved.")
            End If
        Catch ex As Exception
            Throw
        End Try
        
    End Sub

    ''' <summary>
    ''' Uses the client label from Session for the address label and the address-change link text.
    ''' </summary>
    Protected Sub fp_CustomLabel()
        lblAddress.Text = CType(Session("Client_CustomLabel"), String) & " Address:"
        lnkChangeClientAddress.Text = "Change " + CType(Session("Client_CustomLabel"), String) & " Address"

    End Sub


    Protected Sub lnkPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPayment.Click
        cmdPayment_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the payment page only when a key is entered. With a row selected, the form amount goes
    ''' along as pPayAmount. Project mode passes pProjectID and every other mode pClientID. All
    ''' blocks share the key "Alert Message", so only the first block registered under it in a
    ''' request is emitted.
    ''' </summary>
    Protected Sub cmdPayment_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPayment.Click
        If txtProjectID.Text.Trim <> "" Then
            If gridRI.SelectedIndex <> -1 Then
                If ddRetainerInvoiceFor.SelectedIndex = 0 Then

                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", _
                    "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pProjectID=" & fp_UrlParamForScript(txtProjectID.Text.Trim()) & "&pPayAmount=" & fp_UrlParamForScript(txtRetainerAmount.Text) & "','Payment','status=0,top=200,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", _
                    "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pClientID=" & fp_UrlParamForScript(txtProjectID.Text.Trim()) & "&pPayAmount=" & fp_UrlParamForScript(txtRetainerAmount.Text) & "','Payment','status=0,top=200,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")
                End If
            Else
                If ddRetainerInvoiceFor.SelectedIndex = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pProjectID=" & fp_UrlParamForScript(txtProjectID.Text.Trim()) & "','Payment','status=0,top=10,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=RetainerInvoice&pClientID=" & fp_UrlParamForScript(txtProjectID.Text.Trim()) & "','Payment','status=0,top=10,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' URL-encodes the value for the query string, then escapes it for a quoted JavaScript literal;
    ''' e.g. "A B&amp;C" becomes "A+B%26C".
    ''' </summary>
    Private Function fp_UrlParamForScript(ByVal pValue As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(pValue))
    End Function

    ''' <summary>
    ''' Leaves the page through the client-side LogoutNavigator(true) call.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_RetainerInvoice), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' All three report links call the same routine and differ only in the report name.
    ''' </summary>
    Protected Sub lnkRetainerInvoice1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRetainerInvoice1.Click
        gp_OpenReport("Retainer Invoice", Session, Page, True, False)
    End Sub
    Protected Sub lnkRetainerInvoice2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRetainerInvoice2.Click
        gp_OpenReport("Retainer Invoice with memo", Session, Page, True, False)
    End Sub
    Protected Sub lnkRetainerInvoice3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRetainerInvoice3.Click
        gp_OpenReport("Retainer Invoice (Template-2)", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' Switching the mode clears the old key, rebuilds the lookup list and label for the new mode,
    ''' and then resets the form; the lookup must be rebuilt first so that the form reset uses the
    ''' new mode.
    ''' </summary>
    Private Sub ddRetainerInvoiceFor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRetainerInvoiceFor.TextChanged
        txtProjectID.Text = ""
        fp_FillProjectID()
        fp_NewMode()
    End Sub
End Class
