' Turns an estimate, picked by the Estimateid query string, into a new budget with the ID and
' description the user types. On first load it wires client-side handlers and reads the user's
' budget entitlements into session flags that block the page or disable the save controls. Both
' save controls call fp_saveBudget, which checks the ID and then runs the copy steps in a fixed
' order inside one transaction held in mTrans: budget header, the 'ALL' employee group, activity
' rows, expense rows, then the GEN:MISC activity. Any exception in those steps rolls the whole set
' back.
Partial Class Estimate_ConvertEstimateToBudget
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Transaction shared by every add step, so their commands all join the same unit of work; it
    ''' is set in fp_saveBudget and reset to Nothing after commit or rollback.
    ''' </summary>
    Private mTrans As System.Data.Common.DbTransaction

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID no longer matches the current session is treated as expired,
        ' and Response.End stops the page before any setup runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not IsPostBack Then
            fp_MacSettings()
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/convert_estimate_to_budget.htm',false)")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/convert_estimate_to_budget.htm',false)")
            txtBudgetID.Attributes.Add("onblur", "javascript:CleanString(this)")
            txtBudgetID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
            cmdCancel.Attributes.Add("onclick", "javascript:window.close()")
            lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
            txtBudgetID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtBudgetDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            ' Runs only on first load; its session flags persist and its Enabled settings live in
            ' view state across postbacks.
            fp_BudgetSecurity(Session("gs_UserID").ToString)
            cmdNewOk.Attributes.Add("onclick", "javascript:ShowBudgetScreenOnSave()")
            lnkNewOk.Attributes.Add("onclick", "javascript:ShowBudgetScreenOnSave()")

        End If
    End Sub
    Private Sub fp_MacSettings()
        txtBudgetID.Style.Add("width", "240")
        txtBudgetDesc.Style.Add("width", "240")
    End Sub
    Protected Sub cmdNewOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewOk.Click
        fp_saveBudget()
    End Sub
    Private Sub fp_BudgetSecurity(ByVal UID As String)

        Dim iIndex As Short
        Dim i As Short
        Dim s As String
        Dim saEntitlement(9) As Byte
        ' Both flags start True, so when security is off the user gets full access and the save
        ' controls stay enabled.
        Session("AllowToUse_Budget") = True
        Session("AllowAddNew_Budget") = True


        ' Defaults every entitlement to 1 so positions the settings string does not reach count as
        ' granted.
        For i = 0 To 9
            saEntitlement(i) = "1"
        Next
        If Session("gb_SecurityOn") = True Then
            s = gf_GetSecuritySettings(5, UID, Session("cnGlobal"), True, False)
            ' Mid(s, 2, Length - 2) drops both the leading and the trailing character; for example
            ' "|1|0|1|" becomes "1|0|1".
            If Left(s, 1) = "|" Then s = Mid(s, 2, s.Length - 2)
            ' Reads every other character, so separators are skipped; "1|0|1" gives i = 0, 2, 4
            ' and fills entitlements 0, 1 and 2 with 1, 0 and 1.
            For i = 0 To Len(Trim(s)) - 1 Step 2
                Try
                    ' The re-set to 1 keeps the default when the next CByte fails on a non-digit;
                    ' once iIndex passes 9 both assignments throw and the Catch blocks ignore
                    ' them.
                    saEntitlement(iIndex) = "1"
                Catch
                End Try
                Try
                    saEntitlement(iIndex) = CByte(s.Substring(i, 1))
                Catch
                End Try
                iIndex += 1
            Next
            ' Entitlement 0 controls access to the page and entitlement 3 controls adding new
            ' budgets; both entitlement 0 and the MainSecurity_BUDGET session flag must allow
            ' access, or the page ends with the permission message.
            If saEntitlement(0) = 0 Then
                Session("AllowToUse_Budget") = False
            End If
            If Session("AllowToUse_Budget") = False Or Session("MainSecurity_BUDGET") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            If saEntitlement(3) = 0 Then
                Session("AllowAddNew_Budget") = False
            End If
        End If
        cmdNewOk.Enabled = Session("AllowAddNew_Budget")
        lnkNewOk.Enabled = Session("AllowAddNew_Budget")
    End Sub
    Private Sub fp_saveBudget()
        Try
            ' The ID check and the duplicate check run before the transaction opens, so a rejected
            ' ID writes nothing.
            If txtBudgetID.Text.Trim = "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language=Javascript> alert('" & Session("Budget_CustomLabel") & " ID is missing'); </script>")
                Exit Sub
            End If
            If ff_checkDupBudgetID() Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language=Javascript> alert('" & Session("Budget_CustomLabel") & " ID  already exists'); </script>")
                Exit Sub
            End If
            ' The header is added first, and the 'ALL' group is made sure of before the activity
            ' and expense copies that stamp EGID 'ALL' on each row.
            mTrans = CType(Session("cnGlobal"), OleDb.OleDbConnection).BeginTransaction()
            fp_addBudget()
            fp_checkforGroup_ALL()
            fp_addBudetServices()
            fp_addExpenses()
            fp_addMiscActExp()
            mTrans.Commit()
            mTrans = Nothing
            ' HiddenShowBudget is a posted form field; when it is 1 the new ID is stored in
            ' session and the opener is asked to refresh, otherwise a saved message is shown and
            ' the window closes.
            If Request.Form("HiddenShowBudget") = 1 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                Session("NewlyCreatdBudgetIDFrmEstimate") = txtBudgetID.Text.Trim
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language=Javascript> alert('Data saved succesfully');window.close() </script>")
            End If

        Catch ex As Exception
            ' Rollback errors are swallowed so the user still gets the error alert.
            If mTrans IsNot Nothing Then
                Try
                    mTrans.Rollback()
                Catch
                End Try
                mTrans = Nothing
            End If
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Estimate_ConvertEstimateToBudget), "Alert Message", "<script language=Javascript> alert('Error Saving Data!');window.close() </script>")
        End Try

    End Sub
    Private Sub fp_addMiscActExp()
        Dim Comm As OleDb.OleDbCommand
        Dim myCmdBuilder As OleDb.OleDbCommandBuilder
        Dim myDataAdapter As OleDb.OleDbDataAdapter
        Dim dt As New DataTable
        Dim Row As DataRow

        Try
            ' Adds the GEN:MISC activity only when it is missing, so repeated conversions do not
            ' insert it twice.
            Comm = New OleDb.OleDbCommand("Select count(*)from Activity where ActivityID='GEN:MISC'", Session("cnGlobal"))
            Comm.Transaction = mTrans
            If Comm.ExecuteScalar > 0 Then
                'Data Exists
            Else
                'Add "GEN:MISC" To Activity  Table
                myDataAdapter = New OleDb.OleDbDataAdapter("Select * from Activity where 1=2", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                myDataAdapter.SelectCommand.Transaction = mTrans
                myCmdBuilder = New OleDb.OleDbCommandBuilder(myDataAdapter)
                myDataAdapter.Fill(dt)

                Row = dt.NewRow
                Row.Item("ActivityID") = "GEN:MISC"
                Row.Item("ActivityCode") = "GEN"
                Row.Item("ActivitySub") = "MISC"
                Row.Item("ActivityDescription") = "MISCELLANEOUS"
                dt.Rows.Add(Row)
                myDataAdapter.Update(dt)
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
    Private Sub fp_checkforGroup_ALL()
        Dim Comm As OleDb.OleDbCommand
        Try
            Comm = New OleDb.OleDbCommand("Select Count(*) from EmployeeGroup where EGID='ALL'", Session("cnGlobal"))
            Comm.Transaction = mTrans
            ' Creates the 'ALL' group on first use only; the rows copied in later steps are given
            ' this EGID.
            If Comm.ExecuteScalar < 1 Then
                'Add Employee Group 
                Comm.CommandText = "Insert into EmployeeGroup (EGID,EGName,IsVendorGroup,IncludesAll) values ('ALL','All Employees',0,-1);"
                Comm.ExecuteNonQuery()
            End If
            Comm.Dispose()
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
    Private Sub fp_addBudetServices()
        Dim dt As New DataTable
        Dim Row As DataRow
        Dim myDataAdapter As OleDb.OleDbDataAdapter
        Dim myCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Try
            'Add Budget Services
            myDataAdapter = New OleDb.OleDbDataAdapter("Select * from BudgetActivity where BudgetID=?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            myDataAdapter.SelectCommand.Transaction = mTrans
            ' A missing Estimateid binds an empty string, so the select matches only rows whose
            ' BudgetID is empty.
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@BudgetID", If(Request.QueryString("Estimateid"), ""))
            myCmdBuilder = New OleDb.OleDbCommandBuilder(myDataAdapter)
            myDataAdapter.Fill(dt)
            ' The loop bound is read once, before any rows are added, so only the original
            ' estimate rows are copied; with 3 rows the table ends with 6 and Update sends 3
            ' INSERTs, because the loaded rows are unchanged.
            For i = 0 To dt.Rows.Count - 1
                'Add every row
                Row = dt.NewRow
                Row.ItemArray = dt.Rows(i).ItemArray
                ' A new GUID key keeps each copy distinct from its source row.
                Row.Item("BAID") = System.Guid.NewGuid
                Row.Item("BudgetID") = txtBudgetID.Text.Trim
                Row.Item("EGID") = "ALL"
                dt.Rows.Add(Row)
            Next
            myDataAdapter.Update(dt)
            myDataAdapter.Dispose()
            myCmdBuilder.Dispose()
            dt.Dispose()
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
    Private Sub fp_addExpenses()
        Dim dt As New DataTable
        Dim Row As DataRow
        Dim myDataAdapter As OleDb.OleDbDataAdapter
        Dim myCmdBuilder As OleDb.OleDbCommandBuilder
        Dim i As Integer
        Try
            'Add Budget Expenses
            myDataAdapter = New OleDb.OleDbDataAdapter("Select * from BudgetExpense where BudgetID=?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            myDataAdapter.SelectCommand.Transaction = mTrans
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@BudgetID", If(Request.QueryString("Estimateid"), ""))
            myCmdBuilder = New OleDb.OleDbCommandBuilder(myDataAdapter)
            myDataAdapter.Fill(dt)
            For i = 0 To dt.Rows.Count - 1
                'Add every row
                Row = dt.NewRow
                Row.ItemArray = dt.Rows(i).ItemArray
                Row.Item("BEID") = System.Guid.NewGuid
                Row.Item("BudgetID") = txtBudgetID.Text.Trim
                ' The expense copies, unlike the activity copies, also get a fresh LastUpdated
                ' stamp in UTC.
                Row.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                Row.Item("EGID") = "ALL"
                dt.Rows.Add(Row)
            Next
            myDataAdapter.Update(dt)
            myDataAdapter.Dispose()
            myCmdBuilder.Dispose()
            dt.Dispose()
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
    Private Sub fp_addBudget()
        'Add Budget
        Dim dt As New DataTable
        Dim Row As DataRow
        Dim myDataAdapter As OleDb.OleDbDataAdapter
        Dim myCmdBuilder As OleDb.OleDbCommandBuilder
        Try
            myDataAdapter = New OleDb.OleDbDataAdapter("Select * from Budget where BudgetID=?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            myDataAdapter.SelectCommand.Transaction = mTrans
            myDataAdapter.SelectCommand.Parameters.AddWithValue("@BudgetID", If(Request.QueryString("Estimateid"), ""))
            myCmdBuilder = New OleDb.OleDbCommandBuilder(myDataAdapter)
            myDataAdapter.Fill(dt)
            ' The new header copies BudgetMiscAmt and EmployeeID from the estimate's row 0; if the
            ' estimate has no Budget row, dt.Rows(0) throws and the whole save rolls back.
            Row = dt.NewRow
            Row.Item("BudgetID") = txtBudgetID.Text.Trim
            Row.Item("BudgetGroupDesc") = txtBudgetDesc.Text.Trim
            Row.Item("BudgetMiscAmt") = dt.Rows(0).Item("BudgetMiscAmt")
            Row.Item("Status") = "Active"
            Row.Item("IsLocked") = 0
            Row.Item("IsEstimate") = 0
            Row.Item("EmployeeID") = dt.Rows(0).Item("EmployeeID")
            dt.Rows.Add(Row)
            myDataAdapter.Update(dt)
            myDataAdapter.Dispose()
            dt.Dispose()
            myCmdBuilder.Dispose()
        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub
    Private Function ff_checkDupBudgetID() As Boolean
        ' Has no Transaction set because it runs before fp_saveBudget opens one; it returns True
        ' when the trimmed ID already exists.
        Dim Comm As New OleDb.OleDbCommand("Select count(*) from Budget where BudgetID=?", Session("cnGlobal"))
        Comm.Parameters.AddWithValue("@BudgetID", txtBudgetID.Text.Trim)
        Try
            If Comm.ExecuteScalar > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    Protected Sub lnkNewOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_saveBudget()
    End Sub
End Class
