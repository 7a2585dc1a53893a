' Creates a new budget record from a popup form, optionally copying fields and child rows from an
' existing non-estimate budget. Page_Load checks the session and fills the source dropdown on the
' first request. Both OK controls call fp_SaveBudget, which rejects bad or duplicate IDs and
' inserts the Budget row or rows. It then copies BudgetActivity and BudgetExpense rows through
' fp_Add_Budget_Services_Expenses, closes the window and refreshes the opener. The page-level sSql
' and cmd fields are reused by several methods, and the SQL text changes with
' Session("gs_DataProvider").
Imports System.Data.oledb
Imports System.Web
Imports System
Imports System.Web.UI  
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.web
Imports CrystalDecisions.shared

Public Partial Class NewBudget
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Shared working fields: fp_fillbudgetCombo, fp_SaveBudget and ff_DuplicatebudgetID each
    ''' overwrite sSql, and ff_DuplicatebudgetID leaves cmd set to Nothing after it runs.
    ''' </summary>
    Dim sSql As String
    Dim cmd As OleDbCommand
    Dim dt As DataTable
    Dim dr As DataRow
    ''' <summary>
    ''' Holds a ready-made date literal for the INSERT text, built in fp_SaveBudget:
    ''' apostrophe-quoted for the SQL provider and hash-delimited for any other provider.
    ''' </summary>
    Dim strLastUpdated As String = ""

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub


    

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A mismatch means the session was lost or replaced; Response.End stops the request so no
        ' handler runs without a session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage) : Response.End()
        End If

        ' Postbacks skip this block, so the dropdown is only bound here on the first request and
        ' again after a save.
        If Not IsPostBack Then
            fp_fillbudgetCombo()

            ' Appending "" turns a missing session value into an empty string, so the comparison
            ' works when no custom label is set.
            If Session("Budget_CustomLabel") & "" <> "" Then
                chkBasedOn.Text = "Base " & Session("Budget_CustomLabel") & " on"
                lblTitle.Text = "Create New " & Session("Budget_CustomLabel")
            End If

            'TEXTBOX INPUT VALIDATION
            cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_budget.htm',false)")
            lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_budget.htm',false)")
            txtNewID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
            txtNewID.Attributes.Add("onblur", "javascript:CleanString(this)")
            cmdNewCancel.Attributes.Add("onclick", "javascript:window.close()")
            lnkNewCancel.Attributes.Add("onclick", "javascript:window.close()")
            txtNewID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtNewDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        End If
    End Sub


    Private Sub fp_MacSettings()
        txtNewID.Style.Add("width", "266")
        txtNewDesc.Style.Add("width", "266")
        ddBudgetBased.Style.Add("width", "266")

    End Sub
    ''' <summary>
    ''' Builds the dropdown text as "ID |. description" (for example "B1 |. Main"), using + for the
    ''' SQL provider and &amp; otherwise, and lists only budgets with IsEstimate = 0.
    ''' </summary>
    Private Sub fp_fillbudgetCombo()

        If UCase(Session("gs_DataProvider")) = "SQL"  Then 
            sSql = "Select BudgetID,  BudgetID + ' |. ' + BudgetGroupDesc as myText  "
        Else
            sSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
        End If
        sSql = sSql & " from Budget WHERE IsEstimate = 0"
        ddBudgetBased.DataValueField = "BudgetID"
        ddBudgetBased.DataTextField = "myText"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True) 
        ' A blank row is put at index 0 so the list opens with an empty choice; fp_SaveBudget
        ' treats an empty SelectedValue as "no source budget".
        dr = dt.NewRow
        dr(0) = ""
        dt.Rows.InsertAt(dr, 0)
        ddBudgetBased.DataSource = dt
        ddBudgetBased.DataBind()

    End Sub
    ''' <summary>
    ''' The image button and the link both run the same save.
    ''' </summary>
    Private Sub cmdNewOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewOk.Click
        fp_SaveBudget()
    End Sub
    Private Sub lnkNewOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_SaveBudget()
    End Sub
    Private Sub fp_SaveBudget()

        ' An ID containing a period, such as "A.1", is refused with an alert and nothing is saved.
        If InStr(txtNewID.Text, ".") > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language=Javascript> alert('Status: Please enter a valid " & Session("Budget_CustomLabel") & " ID.') </script>")
            Exit Sub
        End If

        ' ff_DuplicatebudgetID registers its own alert, so this only needs to stop.
        If ff_DuplicatebudgetID(txtNewID.Text) = True Then
            Exit Sub
        End If

        Dim cmdCmd As OleDbCommand
        Dim drBudgets As OleDbDataReader = Nothing
        cmdCmd = Nothing

        Dim strScript As String
        strScript = String.Empty


        If UCase(Session("gs_DataProvider")) = "SQL"  Then 
            strLastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
        Else
            strLastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
        End If

        cmdCmd = New OleDbCommand
        cmdCmd.Connection = Session("cnGlobal")

        ' Copy path: runs only when the box is checked and a real budget is chosen. Each Budget
        ' row of the source ID produces one new row with the new ID and description, status
        ' 'Active', and the source's EmployeeID, FSID and FSExpID. A source with no rows inserts
        ' nothing here.
        If chkBasedOn.Checked = True And ddBudgetBased.SelectedValue <> "" Then

            strScript = "SELECT EmployeeID,FSID,FSExpID FROM Budget WHERE BudgetID=? "
            cmdCmd.CommandText = strScript
            cmdCmd.Parameters.AddWithValue("?", ddBudgetBased.SelectedValue)

            Try
                drBudgets = cmdCmd.ExecuteReader
                Dim tSrc As New DataTable
                tSrc.Load(drBudgets)
                drBudgets.Close()
                If tSrc.Rows.Count > 0 Then
                    For Each rSrc As DataRow In tSrc.Rows
                        ' LastUpdated goes in as the literal from strLastUpdated, while the other
                        ' values are positional "?" parameters added in the same order as the
                        ' column list.
                        sSql = "insert into Budget(BudgetID,BudgetGroupDesc,Status,EmployeeID,FSID,FSExpID,LastUpdated) values(?,?,'Active',?,?,?," & strLastUpdated & ")"
                        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("?", txtNewID.Text)
                        cmd.Parameters.AddWithValue("?", txtNewDesc.Text)
                        ' Appending "" turns DBNull source values into empty strings before they
                        ' are passed as parameters.
                        cmd.Parameters.AddWithValue("?", rSrc.Item("EmployeeID") & "")
                        cmd.Parameters.AddWithValue("?", rSrc.Item("FSID") & "")
                        cmd.Parameters.AddWithValue("?", rSrc.Item("FSExpID") & "")
                        cmd.ExecuteNonQuery()

                    Next
                End If

            Catch ex As Exception
                ' On failure the user is alerted and the save stops before logging and child
                ' copying; the Finally block still closes the reader and disposes cmd.
                Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language=Javascript> alert('Status: The " & Session("Budget_CustomLabel") & " could not be saved.') </script>")
                cmdCmd.Dispose() : cmdCmd = Nothing
                Exit Sub
            Finally
                If drBudgets IsNot Nothing Then drBudgets.Close() : drBudgets = Nothing
                If cmd IsNot Nothing Then cmd.Dispose() : cmd = Nothing
            End Try

        Else
            ' Plain path: a single Budget row with only ID, description, status and timestamp.
            sSql = "insert into Budget(BudgetID,BudgetGroupDesc,Status,LastUpdated) values(?,?,'Active'," & strLastUpdated & ")"
            cmdCmd.CommandText = sSql
            cmdCmd.Parameters.AddWithValue("?", txtNewID.Text)
            cmdCmd.Parameters.AddWithValue("?", txtNewDesc.Text)
            cmdCmd.ExecuteNonQuery()

        End If

        Try
            ' The inner Try keeps a logging failure from blocking the activity and expense copy.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "New", txtNewID.Text.Trim & " ")
            Catch ex As Exception
            End Try

            'insert activities
            If chkBasedOn.Checked = True And ddBudgetBased.SelectedValue <> "" Then
                ' These queries are passed to fp_Add_Budget_Services_Expenses as full SQL text, so
                ' apostrophes are doubled; for example, O'K becomes 'O''K'.
                sSql = "Select * from BudgetActivity where BudgetID ='" & Replace(ddBudgetBased.SelectedValue, "'", "''") & "'"
                fp_Add_Budget_Services_Expenses(sSql)

                sSql = "Select * from BudgetExpense where BudgetID ='" & Replace(ddBudgetBased.SelectedValue, "'", "''") & "'"
                fp_Add_Budget_Services_Expenses(sSql)
            End If
            Session("BudgetMode") = "New Activity"
            fp_fillbudgetCombo()

            ' Closes the popup and asks the opener to refresh; if the opener has no RefreshOpener,
            ' the catch still closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewBudgetID") = txtNewID.Text.Trim
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language=Javascript> alert('Status: The " & Session("Budget_CustomLabel") & " activities and expenses could not be fully copied.') </script>")
        Finally
            cmdCmd.Dispose() : cmdCmd = Nothing
            ' Runs on success and failure alike, so the form is always reset after a save attempt
            ' that reaches this point.
            txtNewID.Text = "" : txtNewDesc.Text = "" : chkBasedOn.Checked = False : ddBudgetBased.SelectedValue = ""
        End Try

    End Sub
    ''' <summary>
    ''' Fills a table from the given SELECT, appends a copy of each row under the new BudgetID, and
    ''' lets the command builder generate the INSERTs on Update. nRowS is captured before the loop,
    ''' so only the original rows are copied. With 3 source rows, the table ends with 6 rows and
    ''' Update inserts the 3 added ones.
    ''' </summary>
    Public Sub fp_Add_Budget_Services_Expenses(ByVal sSql As String)
        Dim daServices As OleDbDataAdapter = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
        Dim tAct As DataTable = New DataTable
        Dim myBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(daServices)
        daServices.Fill(tAct)

        Dim drAAdded As DataRow
        Dim nCnt, nRowS As Integer


        nRowS = tAct.Rows.Count
        If nRowS > 0 Then
            For nCnt = 0 To nRowS - 1
                drAAdded = tAct.NewRow
                'assign values from budgetActivity to drAAdded
                drAAdded.ItemArray = tAct.Rows(nCnt).ItemArray
                ' Column 0 of the selected table gets a fresh Guid so the copy does not reuse the
                ' source row's key.
                drAAdded.Item(0) = System.Guid.NewGuid() 'assign a new guid
                drAAdded.Item("BudgetID") = txtNewID.Text
                ' LastUpdated is stored as the current time converted to UTC.
                drAAdded.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                'add the newly created row
                tAct.Rows.Add(drAAdded)
            Next
            daServices.Update(tAct)
        End If

        tAct = Nothing

    End Sub
    ''' <summary>
    ''' Counts rows that already use the ID; a count above zero alerts the user and returns True. If
    ''' the query throws, the empty Catch lets the function end and return False, so the save
    ''' continues.
    ''' </summary>
    Public Function ff_DuplicatebudgetID(ByVal lv_NewId As String) As Boolean
        sSql = "Select count(*) from Budget where BudgetID = ?"

        Try
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("?", lv_NewId)
            If cmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(NewBudget), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate  " & Session("Budget_CustomLabel") & " ID.  " & Session("Budget_CustomLabel") & " ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If

        Catch ex As Exception

        Finally
            cmd.Dispose() : cmd = Nothing
        End Try

    End Function

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Copies the session mode into view state just before rendering, so it reflects any change
        ' made during the save.
        Me.ViewState("BudgetMode") = Session("BudgetMode")
    End Sub
End Class
