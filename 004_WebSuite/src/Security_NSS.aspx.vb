' Lets a user capture an employee's or profile's current security settings as a named template,
' apply a template back to that user, or delete a template. Templates are stored as rows in
' EmpSecurityTemplate, one per module. Page_Load checks the session and reads the target user from
' Session("SUser") into f_user, and the image-button and link handlers send save, load and delete
' to three worker routines. Saving collects settings per ModuleId through gf_GetSecuritySettings.
' Loading and deleting rewrite per-module settings but keep each user's module-0 prefix before the
' first "|". All database work goes through the OleDbConnection kept in session, and failures
' reach the browser as JavaScript alerts.
Option Explicit On

Imports System.Data.OleDb
Imports System.Web

Public Class NSS
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Dim dr As OleDbDataReader = Nothing
    ''' <summary>
    ''' Holds the employee or profile being edited. A new page instance is built for each request,
    ''' so Page_Load must set this again on postbacks as well as on the first load.
    ''' </summary>
    Dim f_user As String = String.Empty
    Dim fsTemp As String = String.Empty

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize page here
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The help links, the caption and the template list are set up only on the first load.
        ' Postbacks only refresh f_user.
        If Not Page.IsPostBack Then
            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/Security_Profiles.htm',false)")
            Me.btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Security_Profiles.htm',false)")
            f_user = CStr(Session("SUser"))
            Me.lbl_three.Text = Me.lbl_three.Text & "  " & f_user
            fp_PopulateNSSCombo()
        Else
            f_user = CStr(Session("SUser"))
        End If
        control_Attributes()
    End Sub

    ''' <summary>
    ''' Builds an "ID |. last |. first" display column for employees whose IsSub is not -1, and
    ''' stores the table in Session("EmpCloneData"). The SQL branch joins with + and coalesces null
    ''' names to empty text. Other providers join with &amp; and do not coalesce.
    ''' </summary>
    Private Sub fp_PopulateCloneCombo()
        Dim SearchQry As String = ""

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                SearchQry = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
            Case Else
                SearchQry = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End Select
        SearchQry = SearchQry & " FROM Employee" & _
                 " WHERE IsSub <>-1  "

        Session("EmpCloneData") = fp_GetDataTable(SearchQry)

    End Sub

    ''' <summary>
    ''' Returns the filled table, or Nothing if the query fails for any reason. Callers must check
    ''' for Nothing. In fp_PopulateNSSCombo a Nothing result makes ds.NewRow throw, and that
    ''' method's empty Catch then leaves the list unbound.
    ''' </summary>
    Private Function fp_GetDataTable(ByVal SQL As String) As DataTable
        Dim da As OleDbDataAdapter = New OleDbDataAdapter(SQL, CType(Session("CnGlobal"), OleDbConnection))
        Dim dt As DataTable = New DataTable
        Try
            da.Fill(dt)
            fp_GetDataTable = dt
        Catch ex As Exception
            fp_GetDataTable = Nothing
        Finally
            da.Dispose()
            dt.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Saves the user's current settings as the template named in txtTemplate, with one row for
    ''' each module that has settings. It then refreshes the list and selects the new name.
    ''' </summary>
    Private Sub fp_SaveTemp()
        Dim SQLCmd As String
        Dim sqlCmd2 As New OleDbCommand
        Dim dr As OleDbDataReader = Nothing

        Dim dt2 As DataTable
        Dim da3 As OleDbDataAdapter
        Dim dr3 As DataRow
        Dim cmdBuilder As OleDbCommandBuilder

        Dim AllValues As String
        Dim bFullAccess As Boolean
        sqlCmd2.Connection = CType(Session("cnGlobal"), OleDbConnection)

        Try
            ' The hidden field is "1" when the user chose to overwrite an existing template. The
            ' old rows with that name are deleted first, so the inserts below do not sit beside
            ' stale rows.
            If hddOverwriteTemplate.Value = "1" Then
                SQLCmd = "Delete From EmpSecurityTemplate WHERE SettingName='" & txtTemplate.Text.Trim.Replace("'", "''") & "';"
                gf_ExecuteQueryScalar(SQLCmd, CType(Session("cnGlobal"), OleDbConnection))
            End If
            SQLCmd = "SELECT DISTINCT ModuleId FROM SecurityTable;"
            sqlCmd2.CommandText = SQLCmd
            dr = sqlCmd2.ExecuteReader()

            SQLCmd = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate"
            da3 = New OleDbDataAdapter(SQLCmd, CType(Session("CnGlobal"), OleDbConnection))
            dt2 = New DataTable

            ' The command builder creates the INSERT that da3.Update needs from the SELECT * text.
            ' Filling dt2 gives NewRow the table's column layout.
            cmdBuilder = New OleDbCommandBuilder(da3)
            bFullAccess = False
            da3.Fill(dt2)
            ' Passes full-access mode to gf_GetSecuritySettings when the page was opened with
            ' ddShowList equal to "Security Profiles", in any letter case.
            If Not Request.QueryString("ddShowList") Is Nothing AndAlso Request.QueryString("ddShowList").ToUpper = "SECURITY PROFILES" Then
                bFullAccess = True
            End If

            While dr.Read
                AllValues = gf_GetSecuritySettings(CInt(dr("ModuleID")), f_user, CType(Session("CnGlobal"), OleDbConnection), False, bFullAccess)
                ' A module whose settings string is empty gets no template row.
                If AllValues = "" Then

                Else
                    ' Columns are set by position: module, template name, settings string, then
                    ' the current time converted to UTC. This relies on that column order in
                    ' EmpSecurityTemplate.
                    dr3 = dt2.NewRow
                    dr3.Item(0) = dr("ModuleID")
                    dr3.Item(1) = txtTemplate.Text.Trim
                    dr3.Item(2) = AllValues
                    dr3.Item(3) = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    dt2.Rows.Add(dr3)
                End If

            End While
            dr.Close()
            ' Only rows added in the loop are new, so Update sends only their INSERTs. Rows loaded
            ' by Fill stay unchanged.
            da3.Update(dt2)
            fp_PopulateNSSCombo()
            Me.cmdTemplate.SelectedValue = txtTemplate.Text.Trim
            If hddOverwriteTemplate.Value = "1" Then
                ' Stores the template name three times, joined by Chr(254), as two groups joined
                ' by Chr(251).
                Session("Security_UpdateValues") = txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim
                Session("Security_UpdateValues") += Chr(251) & txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim & Chr(254) & txtTemplate.Text.Trim
                ' After an overwrite, the opener window's UpdateEmployeeSecurity is told the saved
                ' name. The name is JavaScript-encoded so quotes in it cannot break the script.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> window.opener.UpdateEmployeeSecurity('SAVE_TEMPLATE','" & HttpUtility.JavaScriptStringEncode(txtTemplate.Text.Trim) & "'); </script>")
            End If
        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ex.Message) & "'); </script>")
        Finally
            ' Closes the reader if an exception was thrown before the normal Close above.
            If dr IsNot Nothing Then dr.Close()

        End Try
    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        fp_SaveTemp()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveTemp()
    End Sub

    ''' <summary>
    ''' Wires client-side close actions and input filters for the template name. This runs on every
    ''' request, including postbacks.
    ''' </summary>
    Sub control_Attributes()
        btnClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("href", "javascript:window.close()")
        txtTemplate.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtTemplate.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    ''' <summary>
    ''' Applies the template chosen in cmdTemplate to f_user, records the template name on the
    ''' employee, and closes the window.
    ''' </summary>
    Private Sub fp_LoadSelectedSecurityProfile()
        Dim ls_sql As String
        Dim tmpstring As String
        Dim ls_EmployeeSecurity As String

        ' SUPERVISOR, in any letter case, is refused. The alert is followed by a call to
        ' LogoutNavigator.
        If f_user.ToString.ToUpper = "SUPERVISOR" Then
            Me.MaintainScrollPositionOnPostBack = False
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> alert('Cannot Change Security for SUPERVISOR.'); </script>")
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Logout Navigator", "<script language=Javascript> LogoutNavigator(); </script>")
        Else
            Dim cm As New OleDbCommand
            Dim dt As New DataTable
            Dim da As OleDbDataAdapter = Nothing
            Dim i As Integer
            Dim AllValues As String
            Dim message As String

            AllValues = String.Empty
            message = String.Empty
            ls_sql = ""
            ls_EmployeeSecurity = ""
            Dim s_SplitUser() As String = Nothing
            Try
                ls_sql = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?;"
                cm.CommandText = ls_sql
                cm.CommandType = CommandType.Text
                cm.Connection = CType(Session("CnGlobal"), OleDbConnection)
                cm.Parameters.AddWithValue("@EmployeeID", f_user)
                ' Appending "" turns a missing module-0 row into an empty string.
                ls_EmployeeSecurity = cm.ExecuteScalar & ""

                ' Keeps the user's own prefix up to and including the first "|". For example,
                ' "ABC|xyz" gives "ABC|". A user with no module-0 row gets DoEncrypt(f_user)
                ' followed by "|".
                If ls_EmployeeSecurity.Trim = "" Then
                    ls_EmployeeSecurity = DoEncrypt(f_user) & "|"
                Else
                    s_SplitUser = Split(ls_EmployeeSecurity, "|")
                    ls_EmployeeSecurity = s_SplitUser(0) & "|"
                End If

                ls_sql = "SELECT ModuleID, Settings FROM EmpSecurityTemplate WHERE SettingName=?;"
                da = New OleDbDataAdapter(ls_sql, CType(Session("CnGlobal"), OleDbConnection))
                da.SelectCommand.Parameters.AddWithValue("@SettingName", cmdTemplate.Text)
                da.Fill(dt)
                For i = 0 To dt.Rows.Count - 1
                    ' For module 0, the template's own prefix is swapped for the user's. Template
                    ' "T1|rest" with prefix "ABC|" gives "ABC|rest". With no "|" in the template,
                    ' IndexOf returns -1, the Substring starts at 0, and the whole string is kept
                    ' after the prefix.
                    If CShort(dt.Rows(i).Item(0)) = 0 Then
                        tmpstring = dt.Rows(i).Item(1) & ""
                        tmpstring = tmpstring.Substring(tmpstring.IndexOf("|") + 1)
                        AllValues = ls_EmployeeSecurity & tmpstring & ""
                    Else
                        AllValues = dt.Rows(i).Item(1) & ""
                    End If
                    gf_setSecuritySettings(CInt(dt.Rows(i).Item(0)), f_user, AllValues, message)
                Next
                ls_sql = String.Empty
                ' OleDb binds "?" markers by position, so EmpNSS must be added before EmployeeID.
                ' LastUpdated is written as an ISO text literal for the SQL provider and as a
                ' decimal date for the others.
                ls_sql = "UPDATE Employee SET EmpNSS=?"
                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ls_sql = ls_sql & ", LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "'"
                Else
                    ls_sql = ls_sql & ", LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now()))
                End If
                ls_sql = ls_sql & " WHERE EmployeeID=?;"
                cm.CommandText = ls_sql
                ' Removes the EmployeeID parameter left from the first query so only the two new
                ' markers are bound.
                cm.Parameters.Clear()
                cm.Parameters.AddWithValue("@EmpNSS", cmdTemplate.Text.Trim)
                cm.Parameters.AddWithValue("@EmployeeID", f_user)
                cm.ExecuteNonQuery()
            Catch ex As Exception
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ex.Message) & "'); </script>")
                ' On failure the window stays open, and the refresh flag and opener refresh below
                ' are skipped.
                Exit Sub
            Finally
                If da IsNot Nothing Then da.Dispose()
                da = Nothing
                dt.Dispose()
                dt = Nothing
                cm.Dispose()
                cm = Nothing
            End Try

            Me.MaintainScrollPositionOnPostBack = False

            ' Sets a session flag marking that the settings changed here, then closes the popup
            ' and asks the opener to refresh. If the opener call fails, the catch closes the
            ' window anyway.
            Session("SecurityRefreshedByNSS") = True
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected template and moves every employee who used it onto the "Default"
    ''' template, rewriting their per-module settings to match.
    ''' </summary>
    Public Sub fp_deleteSecTempl()
        Dim selectValue As String = cmdTemplate.Text.Trim.ToUpper
        Select Case selectValue

            ' The built-in templates are compared in upper case, so they cannot be deleted in any
            ' letter case. An empty selection is also rejected.
            Case "BILLING ONLY", "DEFAULT", "FULL ACCESS", "MANAGER LEVEL ACCESS", "PRINCIPAL", "TIME AND EXPENSE ONLY", "TIME ENTRY ONLY"
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> alert('Cannot delete the standard Security Template .'); </script>")
                Exit Sub
            Case String.Empty
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> alert('Please select a Security Template you want to delete.'); </script>")
                Exit Sub
        End Select
        Dim cm As New OleDbCommand
        Dim dt As New DataTable
        Dim da As OleDbDataAdapter = Nothing
        Dim dtSecurity As DataTable
        Dim SQLCmd As String
        Dim i As Integer

        Dim DefNSS As String

        DefNSS = "Default"

        Try
            Dim s_SplitUser() As String
            cm.Connection = CType(Session("cnGlobal"), OleDbConnection)
            SQLCmd = "DELETE FROM EmpSecurityTemplate WHERE SettingName=?;"
            cm.CommandText = SQLCmd
            cm.Parameters.AddWithValue("@SettingName", cmdTemplate.Text.Trim)
            cm.ExecuteNonQuery()
            Dim AllValues As String = String.Empty
            Dim message As String = String.Empty
            Dim ls_EmployeeSecurity As String = ""
            Dim tmpstring As String

            '*************************
            '
            '   Update Default Template
            '
            '*************************

            SQLCmd = "SELECT ModuleID, Settings From EmpSecurityTemplate " & _
                     "Where SettingName='" & DefNSS & "';"
            da = New OleDbDataAdapter(SQLCmd, CType(Session("cnGlobal"), OleDbConnection))
            da.Fill(dt)

            dtSecurity = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT EmployeeID FROM Employee " & _
                                            "WHERE EmpNSS = '" & cmdTemplate.Text.Trim.Replace("'", "''") & "';")
            ' Each employee who used the deleted template gets the Default rows. The module-0 row
            ' keeps that employee's own prefix, built the same way as in
            ' fp_LoadSelectedSecurityProfile.
            For Each dr As DataRow In dtSecurity.Rows

                SQLCmd = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
                cm.CommandText = SQLCmd
                cm.Parameters.Clear()
                cm.Parameters.AddWithValue("@EmployeeID", dr(0))

                ls_EmployeeSecurity = cm.ExecuteScalar & ""

                If ls_EmployeeSecurity.Trim = "" Then
                    ls_EmployeeSecurity = DoEncrypt(dr(0).ToString) & "|"
                Else
                    s_SplitUser = Split(ls_EmployeeSecurity, "|")
                    ls_EmployeeSecurity = s_SplitUser(0) & "|"
                End If

                For i = 0 To dt.Rows.Count - 1
                    If dt.Rows(i).Item(0) = "0" Then
                        tmpstring = dt.Rows(i).Item(1) & ""
                        tmpstring = tmpstring.Substring(tmpstring.IndexOf("|") + 1)
                        AllValues = ls_EmployeeSecurity & tmpstring & ""
                    Else
                        AllValues = dt.Rows(i).Item(1) & ""
                    End If
                    SQLCmd = String.Empty
                    ' This UPDATE changes only existing SecurityTable rows, so a module with no
                    ' row for the employee is not added.
                    SQLCmd = "UPDATE SecurityTable SET Settings='" & AllValues.Replace("'", "''") & _
                                "' WHERE ModuleID=" & dt.Rows(i).Item(0) & _
                                "  AND EmployeeID='" & dr(0).ToString.Replace("'", "''") & "';"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), SQLCmd)
                Next
            Next
            '*******************************
            '
            '  END Update Default Template
            '
            '*******************************


            '**********************
            '   Update the Employee table
            '**********************
            SQLCmd = String.Empty
            ' This runs after dtSecurity has been read. Done first, the EmpNSS lookup would find
            ' no employees still on the deleted template.
            SQLCmd = "UPDATE Employee SET EmpNSS='" & DefNSS & "'" & _
                                " WHERE  EmpNSS=?;"
            cm.CommandText = SQLCmd
            cm.Parameters.Clear()
            cm.Parameters.AddWithValue("@EmpNSS", cmdTemplate.Text)
            cm.ExecuteNonQuery()

            fp_PopulateNSSCombo()

        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(NSS), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ex.Message) & "'); </script>")
        Finally
            da = Nothing
            dt.Dispose()
            dt = Nothing
            cm.Dispose()
            cm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills the template list with distinct names, except "Billing and AP", and puts "Custom"
    ''' first. It then selects the entry that applies to f_user.
    ''' </summary>
    Public Sub fp_PopulateNSSCombo()
        Dim SearchQry As String = ""
        Dim ds As DataTable

        Try
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    SearchQry = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP';"
                Case Else
                    SearchQry = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate WHERE SettingName <>'Billing and AP';"
            End Select

            ds = fp_GetDataTable(SearchQry)
            Dim dr As DataRow = ds.NewRow
            dr.Item(0) = "Custom"
            ds.Rows.InsertAt(dr, 0)

            ' Text and value come from the same column, so the selected value is the template name
            ' itself.
            cmdTemplate.DataSource = ds
            cmdTemplate.DataTextField = "myText"
            cmdTemplate.DataValueField = "myText"
            cmdTemplate.DataBind()

        Catch ex As Exception

        End Try
        Try
            ' SUPERVISOR shows "Full Access". In profile mode the list selects the item named like
            ' f_user. Otherwise it selects the template recorded in the employee's EmpNSS.
            If f_user.ToUpper.Trim = "SUPERVISOR" Then
                cmdTemplate.SelectedValue = "Full Access"
            ElseIf Not Request.QueryString("ddShowList") Is Nothing AndAlso Request.QueryString("ddShowList").ToUpper = "SECURITY PROFILES" Then
                cmdTemplate.SelectedValue = f_user.Trim
                Me.lbl_three.Text = "Selected Profile: " & f_user
            Else

                SearchQry = "SELECT EmpNSS FROM Employee WHERE EmployeeID=?"
                Dim cmd As New OleDbCommand(SearchQry, CType(Session("cnGlobal"), OleDbConnection))
                cmd.Parameters.AddWithValue("@EmployeeID", f_user.Trim)
                Dim NSSName As String = String.Empty
                ' When the value is not in the list, setting SelectedValue throws. The empty Catch
                ' below swallows that error and leaves the earlier selection in place.
                If Not IsDBNull(cmd.ExecuteScalar()) Then
                    NSSName = CStr(cmd.ExecuteScalar())
                    cmdTemplate.SelectedValue = NSSName
                End If
                cmd.Dispose()
                cmd = Nothing
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The delete link and image button both go to fp_deleteSecTempl, just as both save controls go
    ''' to fp_SaveTemp.
    ''' </summary>
    Protected Sub lnkDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDel.Click
        fp_deleteSecTempl()
    End Sub

    Protected Sub btnDel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDel.Click
        fp_deleteSecTempl()
    End Sub

    ''' <summary>
    ''' The load image button and link both apply the selected template through
    ''' fp_LoadSelectedSecurityProfile.
    ''' </summary>
    Protected Sub cmbLoad_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbLoad.Click
        fp_LoadSelectedSecurityProfile()
    End Sub

    Protected Sub lnkLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLoad.Click
        fp_LoadSelectedSecurityProfile()
    End Sub
End Class
