' Backs a popup for viewing and editing the two memo fields of one invoice transaction, whose ID
' is held in Session("IR_TransID"). On first load it checks the session and the edit permission,
' reads TransactionMemo and TransactionMemo2 through the shared OleDb connection in
' Session("cnGlobal"), and shows them after passing them through CRTF2Text. For a joint invoice it
' fills a drop-down with every transaction that shares the invoice number and reloads the memos
' whenever the selection changes. Saving writes both text boxes back, either to the selected
' drop-down transaction or to the session transaction.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Partial Class IRMemo
    Inherits System.Web.UI.Page 

 
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: This placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both close controls shut the popup on the client, so closing never causes a postback.
        LnkClose.Attributes.Add("href", "javascript:window.close()")
        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        ' CleanStringMemoNotes runs in the browser each time a memo box loses focus, so the text
        ' is processed before it is posted.
        txtMemo.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")
        txtMemo2.Attributes.Add("onblur", "javascript:CleanStringMemoNotes(this)")

        txtMemo.Style.Add("width", "416px")
        txtMemo2.Style.Add("width", "416px")
        txtMemo.Style.Add("height", "74px")
        txtMemo2.Style.Add("height", "56px")

        ' A stored ID that differs from the current SessionID is treated as an expired session;
        ' Response.End stops the page, so nothing below runs.
        If ((Session("ID") <> Session.SessionID)) Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        'Response permission check added on 20120714
        If (Session("AllowEditMemo_IR") = False) Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        ElseIf Not Page.IsPostBack Then
            If Session("IR_TransID") Is Nothing Then
                lblTop.Text = "No Invoice Selected for viewing Memo"
                lblTop.ForeColor = System.Drawing.Color.Red
            Else

                Dim dtMemo As New DataTable
                Dim sVal As String = ""
                Dim sSQL As String

                sSQL = "SELECT TransactionTable.TransactionMemo, TransactionTable.TransactionMemo2 From TransactionTable WHERE "
                ' A SQL provider gets the ID as a quoted string, and any other provider gets the
                ' {guid {...}} literal; the ID is concatenated straight from session.
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    sSQL = sSQL & "TransactionTable.TransactionID IN ('" & Session("IR_TransID").ToString & "');"
                Else
                    sSQL = sSQL & "TransactionTable.TransactionID IN ({guid {" & Session("IR_TransID").ToString & "}});"
                End If
                ' Voided invoices are read from TransactionArchive. Replace swaps every
                ' occurrence, including the column qualifiers, and saving is disabled because the
                ' update always targets TransactionTable.
                If Session("IsVoidInv") IsNot Nothing AndAlso Session("IsVoidInv") = True Then
                    'Change Query for Void Invoice
                    sSQL = sSQL.Replace("TransactionTable", "TransactionArchive")
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                End If

                ' Fill opens the shared connection itself if it is closed, and closes it again
                ' afterwards.
                Dim dmd As New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))

                Try
                    dmd.Fill(dtMemo)
                    If dtMemo.Rows.Count > 0 Then
                        ' Appending "" turns a DBNull column into an empty string, so a null memo
                        ' leaves the box blank instead of failing.
                        sVal = dtMemo.Rows(0)("TransactionMemo") & ""
                        If sVal.Length > 0 Then
                            txtMemo.Text = CRTF2Text(sVal)
                        End If

                        sVal = dtMemo.Rows(0)("TransactionMemo2") & ""
                        If sVal.Length > 0 Then
                            txtMemo2.Text = CRTF2Text(sVal)
                        End If
                    End If
                    ' This runs even when no row was found, and for a joint invoice it replaces
                    ' the boxes with the memos of the first listed transaction.
                    fp_HandleMemoForJointInvoices()
                Catch ex As Exception
                    ' The error is written into the response and the page still renders, with
                    ' empty memo boxes.
                    Response.Write("An Error Occurred while initializing page. <br>Error Details:<br>" & ex.Message)

                Finally
                    dmd.Dispose()
                    dtMemo.Dispose()
                End Try
            End If 'Session("IR_TransID") Is Nothing
        End If 'Not Page.IsPostBack
    End Sub

    ''' <summary>
    ''' CBool of a missing session value gives False, so the project selector stays hidden unless
    ''' the flag is set.
    ''' </summary>
    Public Sub fp_ShowHideControls()
        If CBool(Session("IR_IsJointInv")) = True Then
            cmbProjectID.Visible = True
            lblProjectID.Visible = True
        Else
            cmbProjectID.Visible = False
            lblProjectID.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Finds the invoice number of the session transaction, lists every transaction with that
    ''' number that has a matching Project row (text is ProjectID, value is TransactionID), selects
    ''' the first one and loads its memos.
    ''' </summary>
    Private Sub fp_HandleMemoForJointInvoices()
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        If ((Session("IR_IsJointInv") IsNot Nothing AndAlso CBool(Session("IR_IsJointInv")) = True)) Then
            Dim sInvNum As String
            Dim sSql As String = ""

            sSql = "SELECT MAX(TransactionTable.TransactionInvNum) From TransactionTable WHERE "
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSql = sSql & "  (TransactionTable.TransactionID IN ('{" & Session("IR_TransID").ToString & "}')); "
            Else
                sSql = sSql & "  (TransactionTable.TransactionID IN ({guid {" & Session("IR_TransID").ToString & "}})); "
            End If

            ' The scalar result is concatenated into the next query as a quoted string.
            sInvNum = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

            sSql = "SELECT DISTINCT TransactionTable.ProjectID AS ID,TransactionTable.TransactionID AS NAME"
            sSql = sSql & " FROM TransactionTable INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE "
            sSql = sSql & "TransactionTable.TransactionInvNum  ='" & sInvNum & "';"

            cmbProjectID.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 0, 100, True)
            cmbProjectID.DataTextField = "ID"
            cmbProjectID.DataValueField = "NAME"
            cmbProjectID.DataBind()

            ' Selecting the first item gives the change handler a SelectedValue to parse when it
            ' is called next.
            If cmbProjectID.Items.Count > 0 Then
                cmbProjectID.Items(0).Selected = True
            End If
            fp_ShowHideControls()
            ' The handler is called directly, with no sender or event args, because it uses
            ' neither.
            cmbProjectID_TextChanged(Nothing, Nothing)
        End If
    End Sub

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_UpdateMemo()
    End Sub
    ''' <summary>
    ''' Both save controls land here. The OleDb "?" placeholders are positional, so the parameters
    ''' must be added in the same order as the columns in the SET clause: TransactionMemo first,
    ''' then TransactionMemo2.
    ''' </summary>
    Private Sub fp_UpdateMemo()
        If Session("IR_TransID") Is Nothing Then
            lblTop.Text = "No Invoice Selected for viewing Memo"
            lblTop.ForeColor = System.Drawing.Color.Red
        Else

            Dim sVal As String
            Dim sSQL As String
            Dim cmd As OleDbCommand = Nothing
            Dim bOpened As Boolean = False

            sSQL = "UPDATE TransactionTable SET TransactionTable.TransactionMemo= ? "

            Try
                cmd = New OleDbCommand()
                cmd.Connection = CType(Session("cnGlobal"), OleDbConnection)

                sVal = txtMemo.Text.Trim
                ' Text that is empty after trimming is stored as NULL rather than as an empty
                ' string.
                If sVal = "" Then
                    cmd.Parameters.AddWithValue("?", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("?", sVal)
                End If


                sSQL = sSQL & " ,TransactionTable.TransactionMemo2= ? "
                sVal = txtMemo2.Text.Trim
                If sVal = "" Then
                    cmd.Parameters.AddWithValue("?", DBNull.Value)
                Else
                    cmd.Parameters.AddWithValue("?", sVal)
                End If

                ' For a joint invoice the update targets the transaction chosen in the drop-down,
                ' not the session transaction; an empty list leaves SelectedItem as Nothing, and
                ' the catch below reports that error.
                If CBool(Session("IR_IsJointInv")) = True Then
                    Dim sProjTransID As String = fp_FormatTransID(cmbProjectID.SelectedItem.Value)
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        sSQL = sSQL & " WHERE  (TransactionTable.TransactionID IN ('{" & sProjTransID & "}')); "
                    Else
                        sSQL = sSQL & " WHERE  (TransactionTable.TransactionID IN ({guid {" & sProjTransID & "}})); "
                    End If
                Else
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        sSQL = sSQL & " WHERE  (TransactionTable.TransactionID IN ('{" & Session("IR_TransID").ToString & "}')); "
                    Else
                        sSQL = sSQL & " WHERE  (TransactionTable.TransactionID IN ({guid {" & Session("IR_TransID").ToString & "}})); "
                    End If
                End If

                cmd.CommandText = sSQL
                ' The connection is closed only if it was opened here, so a shared session
                ' connection that was already open stays open for later requests.
                If cmd.Connection.State = ConnectionState.Closed Then
                    cmd.Connection.Open()
                    bOpened = True
                End If
                cmd.ExecuteNonQuery()

                ' The success message is shown by a client script registered under a fixed key, so
                ' it appears at most once per response.
                Page.ClientScript.RegisterClientScriptBlock(GetType(IRMemo), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Memo Saved Successfully','MID'); </script>")

            Catch ex As Exception
                lblTop.Text = "An Error Occurred while saving Memo. Error Details: " & ex.Message
                lblTop.ForeColor = System.Drawing.Color.Red

            Finally
                If cmd IsNot Nothing Then
                    If bOpened Then
                        cmd.Connection.Close()
                    End If
                    cmd.Dispose()
                End If
            End Try

        End If 'Session("IR_TransID") IsNot Nothing
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_UpdateMemo()
    End Sub

    ''' <summary>
    ''' The Guid constructor accepts the value with or without braces, and format "D" returns it as
    ''' lowercase hyphenated hex with no braces; text that is not a GUID throws FormatException.
    ''' </summary>
    Private Function fp_FormatTransID(ByVal sValue As String) As String
        Return New Guid(sValue).ToString("D")
    End Function

    ''' <summary>
    ''' Reloads both memo boxes for the selected transaction. Any error from parsing the GUID or
    ''' running the query is caught and ignored, which leaves the boxes unchanged.
    ''' </summary>
    Private Sub cmbProjectID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbProjectID.TextChanged
        Try
            Dim dt As DataTable
            Dim sVal As String = ""
            Dim sSql As String

            sSql = "SELECT TransactionTable.TransactionMemo, TransactionTable.TransactionMemo2 From TransactionTable "
            Dim sProjTransID As String = fp_FormatTransID(cmbProjectID.SelectedValue.ToString)
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                sSql = sSql & " WHERE (TransactionTable.TransactionID = '{" & sProjTransID & "}'); "
            Else
                sSql = sSql & " WHERE (TransactionTable.TransactionID = {guid {" & sProjTransID & "}}); "
            End If

            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 0, 100, True)
            If dt.Rows.Count > 0 Then
                Try
                    sVal = dt.Rows(0)("TransactionMemo") & ""
                    ' If CRTF2Text throws, the catch puts the raw column text in the box, so each
                    ' memo shows something even when conversion fails.
                    txtMemo.Text = CRTF2Text(sVal)

                Catch ex As Exception
                    txtMemo.Text = dt.Rows(0)("TransactionMemo") & ""
                End Try
                Try
                    sVal = dt.Rows(0)("TransactionMemo2") & ""
                    txtMemo2.Text = CRTF2Text(sVal)
                Catch ex As Exception
                    txtMemo2.Text = dt.Rows(0)("TransactionMemo2") & ""
                End Try
            End If
        Catch ex As Exception

        End Try
        ' This runs even after an error, so the project selector's visibility always follows the
        ' joint-invoice flag.
        fp_ShowHideControls()
    End Sub
End Class
