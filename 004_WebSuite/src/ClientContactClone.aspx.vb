' Copies an existing client contact record into a new record under a new ID. On first load the
' page checks the session, sets its title from a custom label, enables editing only when the
' session allows adding contacts, and caches a list of contact ID strings in session. It also
' pre-fills the source ID. Either save control calls fp_CreateClone, which validates both IDs and
' calls ff_IsDuplicateClientConID. If those checks pass, it copies the source row under the new ID
' and registers script that closes the window and refreshes its opener. Cancel drops the cached
' table, and client script closes the window.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ClientContactClone
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region " Procedures "
    ''' <summary>
    ''' Fixed inline widths for the two ID boxes; Page_Load calls this only on the first request,
    ''' not on postbacks.
    ''' </summary>
    Private Sub fp_MacSettings()
        txtCloneID.Style.Add("width", "228")
        txtcClientConID.Style.Add("width", "228")
    End Sub

    ''' <summary>
    ''' Called on every load, so the client handlers are attached on postbacks as well. Save only
    ''' posts back if chkEmptyTxt returns true for the source box. Typing '[' in the source box
    ''' clears it before GetItemsClient runs. The list image opens a picker window that is pointed
    ''' at txtcClientConID through reqtextbxName.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        cmbSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientConID')")
        lnkSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientConID')")
        txtcClientConID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")
        txtcClientConID.Attributes.Add("autocomplete", "off")
        txtcClientConID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientConID')")
        imgListCli.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=&CRul=True&reqtextbxName=txtcClientConID&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
    End Sub

    ''' <summary>
    ''' Builds one display string per contact in the form "ID |. Company |. LName |. FName", ordered
    ''' by ID, and stores the table in session. For example, C01, Acme, Doe and a null first name
    ''' give "C01 |. Acme |. Doe |. " on the SQL path. Any error is swallowed, and the session entry
    ''' is then left as it was.
    ''' </summary>
    Private Sub fp_FillClientConID()
        Dim dtClientCon As DataTable
        Dim strSQL As String

        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The SQL path uses + with coalesce, because a single null column would otherwise
                ' make the whole concatenated string null.
                strSQL = "SELECT  CliConID + ' |. ' + coalesce(CliConCompany,'')  + ' |. ' + coalesce(CliConLName,'')  + ' |. ' + coalesce(CliConFName,'') as ID "
            Else
                ' The other provider's query concatenates with & and has no null handling.
                strSQL = "SELECT  CliConID & ' |. ' & CliConCompany  & ' |. ' & CliConLName  & ' |. ' & CliConFName as ID "
            End If
            strSQL = strSQL & " FROM ClientContact ORDER BY CliConID;"
            dtClientCon = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSQL, 1, 10, CInt(Session("MaximumRecords")), True)
            Session("cClientConTableAjax") = dtClientCon
        Catch ex As Exception
        Finally
        End Try

    End Sub

#End Region


#Region " Class Level CPO Code"
    ''' <summary>
    ''' Both IDs must be valid and the new ID must be unused before the source row is read and
    ''' duplicated.
    ''' </summary>
    Private Sub fp_CreateClone()

        Dim strSelect As String = String.Empty

        Try
            ' Concatenating with "" makes the comparison a plain string test on the trimmed text.
            If "" & txtcClientConID.Text.Trim() & "" = "" Then
                Alert.Show("Invalid " & Session("ClientCon_CustomLabel") & " ID.", "alert")
                txtcClientConID.Focus()
                Exit Sub
            End If
            If "" & txtCloneID.Text.Trim() & "" = "" Then
                Alert.Show("Clone to cannot be empty!", "alert")
                txtCloneID.Focus()
                Exit Sub
            End If
            ' A new ID containing an apostrophe or a period is rejected without any message.
            If (InStr(Me.txtCloneID.Text, "'") > 0 Or InStr(Me.txtCloneID.Text, ".") > 0 Or Me.txtCloneID.Text.Trim() = "") Then
                Me.txtCloneID.Focus()
                Exit Sub
            End If

            ' The duplicate check shows its own alert, so this branch only moves focus.
            If (ff_IsDuplicateClientConID(Me.txtCloneID.Text.Trim())) Then
                Me.txtCloneID.Focus()
                Exit Sub
            End If

            ' OleDb binds ? placeholders by position, so the parameter name added below does not
            ' matter.
            strSelect = "SELECT ClientContact.* " & _
                               "FROM ClientContact " & _
                               "WHERE CliConID=?;"

            'Initialise Dataset
            With Me
                Dim da As New OleDb.OleDbDataAdapter(strSelect, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                da.SelectCommand.Parameters.AddWithValue("@CliConID", Me.txtcClientConID.Text)
                Dim dtmNewRow As DataRow
                Dim dt As New DataTable
                ' The command builder generates the INSERT from this SELECT, and da.Update needs
                ' that command to save the added row.
                Dim cb As OleDbCommandBuilder = New OleDbCommandBuilder(da)
                da.Fill(dt)

                dtmNewRow = dt.NewRow()
                ' Copies every column from the first matching row. If the source ID matches
                ' nothing, Rows(0) throws and the failure alert in the Catch is shown.
                dtmNewRow.ItemArray = dt.Rows(0).ItemArray
                dtmNewRow("CliConID") = Me.txtCloneID.Text
                ' CliConMain is reset to 0 instead of being copied from the source.
                dtmNewRow("CliConMain") = 0
                ' LastUpdated is stored as UTC.
                dtmNewRow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                dt.Rows.Add(dtmNewRow)
                da.Update(dt)
                dt = Nothing
                ' Closes this popup and calls RefreshOpener on the opening window if that function
                ' exists.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClientContactClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};" & _
                                               "</script>")

                ' Set only after Update has succeeded.
                Session("NewCCloneConID") = Me.txtCloneID.Text.Trim
            End With

        Catch ex As Exception

            ' Any failure, including one rethrown by the duplicate check, ends here.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ClientContactClone), "Alert Message", "<script language=Javascript> alert('Status: Clone not successfull!. ') </script>")

        Finally

            ' Runs even after the early Exit Sub returns, so the clone box is always emptied.
            Me.txtCloneID.Text = ""

        End Try

    End Sub

    ''' <summary>
    ''' Counts rows with the trimmed ID. When the count is positive, it registers an alert that uses
    ''' the custom label and returns True. Errors are rethrown to fp_CreateClone, and the command is
    ''' disposed in every case.
    ''' </summary>
    Private Function ff_IsDuplicateClientConID(ByVal NewCliConID As String) As Boolean

        Dim dbcmdCount As New OleDbCommand("SELECT Count(*) FROM ClientContact WHERE CliConID=?",
                                                   CType(Session("cnGlobal"), OleDb.OleDbConnection))
        dbcmdCount.Parameters.AddWithValue("@CliConID", Trim(NewCliConID))
        Try

            If dbcmdCount.ExecuteScalar > 0 Then
                Me.Page.ClientScript.RegisterStartupScript(GetType(ClientContactClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " &
                                                 Session("ClientCon_CustomLabel") & " ID." & _
                                                 Session("ClientCon_CustomLabel") & " ID must be a unique value.'); </script>")
                ff_IsDuplicateClientConID = True
            Else
                ff_IsDuplicateClientConID = False
            End If

        Catch ex As Exception
            Throw
        Finally

            dbcmdCount.Dispose()

        End Try

    End Function

#End Region

#Region "Class Level Page Code"
    ''' <summary>
    ''' The image button and the link share the same clone routine.
    ''' </summary>
    Private Sub cmbSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub

    ''' <summary>
    ''' Only clears the cached table; the window itself is closed by the onclick script set in
    ''' fp_ControlAttributes.
    ''' </summary>
    Protected Sub cmbCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbCancel.Click
        Session.Remove("cClientConTableAjax")

    End Sub
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Session.Remove("cClientConTableAjax")

    End Sub
    ''' <summary>
    ''' Clears the cached table and writes a script that closes the window.
    ''' </summary>
    Protected Sub RemoveAjaxTable()
        Session.Remove("cClientConTableAjax")
        Response.Write("<script>window.close();</script>")
    End Sub


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' If the stored ID does not match the current session, a timeout message is written and
        ' Response.End stops the rest of the page.
        If Session.Item("ID") <> Session.SessionID Then

            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If

        ' Defaults the label to "Client Contact". The label is used in the title and in alert
        ' messages.
        Session("ClientCon_CustomLabel") = IIf(IsNothing(Session("ClientCon_CustomLabel")), "Client Contact", Session("ClientCon_CustomLabel") & "")
        Me.Page.Title = CType(Session("ClientCon_CustomLabel"), String)

        'Put user code to initialize the page here
        If Not Me.Page.IsPostBack Then
            ' The add-permission flag controls whether the new ID can be entered and saved.
            txtCloneID.Enabled = Session("AllowAddNew_ClientCon")
            cmbSave.Enabled = Session("AllowAddNew_ClientCon")
            lnkSave.Enabled = Session("AllowAddNew_ClientCon")
            fp_MacSettings()
            fp_FillClientConID()

            Try
                ' Pre-fills the source ID from session; errors here, such as a failed comparison,
                ' are ignored.
                If Session("CliConID") <> "" Then
                    Me.txtcClientConID.Text = Session("CliConID")
                End If
            Catch ex As Exception
            End Try
        End If

        ' Focus goes to the clone box on every load.
        txtCloneID.Focus()
        fp_ControlAttributes()

    End Sub
#End Region
End Class
