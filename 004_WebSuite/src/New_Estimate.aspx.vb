' Creates a new estimate row in the Budget table and can copy the activity and expense rows of an
' existing estimate into it. Page_Load checks the session, fills the base-estimate dropdown on the
' first request and attaches the client-side scripts. Both OK buttons call fp_SaveEstimate, which
' checks the ID, calls ff_DuplicatebudgetID, inserts the row and then calls
' fp_Add_Estimate_Services_Expenses once for activities and once for expenses. These methods share
' the page-level sSql and cmd fields, so each one sets sSql before use and disposes cmd in its
' Finally. EstimateMode is written to ViewState in Page_PreRender and read back on a postback
' after the session has expired.
Option Explicit On
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports System.Web.UI.DataVisualization.Charting
Partial Class NewEstimate
    Inherits System.Web.UI.Page

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Shared working fields: each method assigns sSql before running it, and each use of cmd
    ''' creates a new command and disposes it.
    ''' </summary>
    Dim sSql As String
    Dim dt As DataTable
    Dim dr As DataRow
    Dim cmd As OleDb.OleDbCommand

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        gp_HandleSessionTimeout(ViewState)

        ' A stored ID that differs from the current session ID means the session was lost, so the
        ' expiry message is written and Response.End stops the rest of the page.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not IsPostBack Then
            fp_fillCombo()

            ' Appending "" turns a missing session value into an empty string, so this test also
            ' works when no custom label is set.
            If (Session("Estimate_CustomLabel") & "" <> "") Then
                chkBasedOn.Text = " Base " & Session("Estimate_CustomLabel") & " On"
                lblTitle.Text = "Create New " & Session("Estimate_CustomLabel")
            End If

            fp_MacSettings()
            cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_estimate.htm',false)")
            lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_estimate.htm',false)")

            txtID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
            txtID.Attributes.Add("onblur", "javascript:CleanString(this)")

            cmdNewCancel.Attributes.Add("onclick", "javascript:window.close()")
            lnkNewCancel.Attributes.Add("onclick", "javascript:window.close()")

            ' This Add replaces the onkeypress handler set above on txtID, so AlphaNumericOnly is
            ' the one that runs.
            txtID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        Else
            ' Restores the mode that Page_PreRender saved in ViewState on the previous request.
            If Session("SessionExpired") = "True" Then
                Session("EstimateMode") = ViewState("EstimateMode")
            End If
        End If
    End Sub
    Private Sub fp_MacSettings()
        txtID.Style.Add("width", "266")
        txtDesc.Style.Add("width", "266")
        ddBasedOn.Style.Add("width", "266")
    End Sub

    Private Sub fp_fillCombo()
        ' SQL Server joins strings with + and the other provider with &; both give display text
        ' such as "E01 |. Office fit-out".
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSql = "Select BudgetID,  BudgetID + ' |. ' + BudgetGroupDesc as myText  "
        Else
            sSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
        End If
        sSql &= " from Budget WHERE Status ='Active' and IsEstimate = -1"
        ddBasedOn.DataValueField = "BudgetID"
        ddBasedOn.DataTextField = "myText"

        dt = gf_GetDataTable(Session("cnGlobal"), sSql, 1, 10, CInt(Session("MaximumRecords")), True)

        ' The blank first row gives the dropdown an empty choice, which fp_SaveEstimate reads as
        ' "not based on any estimate".
        dr = dt.NewRow
        dr(0) = ""
        dt.Rows.InsertAt(dr, 0)
        ddBasedOn.DataSource = dt
        ddBasedOn.DataBind()

    End Sub
    Private Sub cmdNewOk_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewOk.Click
        fp_SaveEstimate()

    End Sub

    Private Sub lnkNewOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_SaveEstimate()
    End Sub

    Private Sub fp_SaveEstimate()

        ' Rejects a blank ID or any ID containing a period, for example "E1.2".
        If InStr(txtID.Text, ".") > 0 Or txtID.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language=Javascript> alert('Status: Please enter valid " & Session("Estimate_CustomLabel") & " ID.') </script>")
            Exit Sub
        End If
        If ff_DuplicatebudgetID(txtID.Text) Then
            Exit Sub
        End If
        ' EmployeeID is looked up from the Budget row of the selected base estimate, and single
        ' quotes in every value are doubled.
        sSql = "insert into Budget(BudgetID,BudgetGroupDesc,Status,IsEstimate,EmployeeID) values('" & Replace(txtID.Text.Trim, "'", "''") & "','" & Replace(txtDesc.Text, "'", "''") & "','Active',-1,'" & Replace(gf_ExecuteQueryScalar("select EmployeeID from Budget where BudgetID='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'", Session("cnGlobal")), "'", "''") & "')"
        Try
            cmd = New OleDb.OleDbCommand(sSql, Session("cnGlobal"))
            cmd.ExecuteNonQuery()

            ' Rows are copied only when the box is ticked and a real estimate is selected.
            If chkBasedOn.Checked And ddBasedOn.SelectedValue <> "" Then
                'copy the services
                sSql = "Select * from BudgetActivity where BudgetID ='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'"
                fp_Add_Estimate_Services_Expenses(sSql)

                'copy the expenses
                sSql = "Select * from BudgetExpense where BudgetID ='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'"
                fp_Add_Estimate_Services_Expenses(sSql)
            End If

            ' The list is refilled so that the new estimate shows up as a possible base.
            fp_fillCombo()
            Session("EstimateMode") = "New Activity"

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

            ' The new ID is saved to the session before the text box is cleared below.
            Session("NewEstimateID") = txtID.Text.Trim

            txtID.Text = ""
            txtDesc.Text = ""
            chkBasedOn.Checked = False
            ddBasedOn.SelectedValue = ""
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language=Javascript> alert('Status: Unable to save " & Session("Estimate_CustomLabel") & ". Please check the " & Session("Estimate_CustomLabel") & " and try again.') </script>")
        Finally
            cmd.Dispose()
            cmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills a table from the given query and appends one copy of each row, with a new Guid in the
    ''' first column and the new BudgetID. The fetched rows stay Unchanged and the copies are Added,
    ''' so Update sends inserts only for the copies. For example, 3 source rows make a 6-row table
    ''' and 3 inserts.
    ''' </summary>
    Public Sub fp_Add_Estimate_Services_Expenses(ByVal sSql As String)
        Dim myDataAdapter As New OleDb.OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Dim myCommand As OleDb.OleDbCommandBuilder
        Dim myTable As DataTable
        Dim myRow As DataRow
        Dim iRows As Integer
        Dim i As Integer

        myTable = New DataTable

        ' The command builder gives the adapter an INSERT command derived from the select query;
        ' without it, Update would have no insert command to run.
        myCommand = New OleDb.OleDbCommandBuilder(myDataAdapter)

        myDataAdapter.Fill(myTable)

        iRows = myTable.Rows.Count
        If iRows > 0 Then
            For i = 0 To iRows - 1
                myRow = myTable.NewRow
                myRow.ItemArray = myTable.Rows(i).ItemArray

                myRow.Item(0) = Guid.NewGuid
                myRow.Item("BudgetID") = txtID.Text.Trim

                myTable.Rows.Add(myRow)
            Next

            myDataAdapter.Update(myTable)

        End If
        myTable = Nothing
    End Sub

    ''' <summary>
    ''' Returns True and queues an alert when the ID already exists; if the query throws, Exit
    ''' Function returns the default False.
    ''' </summary>
    Function ff_DuplicatebudgetID(ByVal lv_NewId As String) As Boolean
        sSql = "Select count(*) from Budget where BudgetID ='" & Replace(lv_NewId, "'", "''") & "'"
        Try
            cmd = New OleDb.OleDbCommand(sSql, Session("cnGlobal"))
            ' ExecuteScalar returns an Object, which is compared with 0 through late binding.
            If cmd.ExecuteScalar > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("Estimate_CustomLabel") & " ID. " & Session("Estimate_CustomLabel") & "  ID must be a unique value.'); </script>")
                Return True
            End If
            Return False
        Catch ex As Exception
            Exit Function
        Finally
            cmd.Dispose()
            cmd = Nothing
        End Try
    End Function
    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        txtID.Attributes.Add("autocomplete", "off")
        ' This runs on every request and keeps the session's mode in ViewState, so Page_Load can
        ' restore it after an expiry.
        ViewState("EstimateMode") = Session("EstimateMode")
    End Sub
End Class
