' Runs a page for listing, searching, adding, editing and deleting rows of TermsTable through the
' gridTerm DataGrid. Each operation is gated by permission flags kept in session. On the first
' request, Page_Load checks the session and module access, loads the user's flags, applies them
' and binds the grid. Editing stores the row's TermID and Name in session, and the update and
' delete routines read them back from there. Every successful change resets edit mode and calls
' BindGrid, which reloads the whole table through the connection held in Session("cnGlobal").
Imports System.Text
Imports System.Data.OleDb
Imports WebSuite.mdlGProc

Public Class Terms
    Inherits System.Web.UI.Page

#Region "Page Load"
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When the stored value differs from the current SessionID, the page writes only the
        ' expiry message, and Response.End stops the request so no later step runs.
        If Session("ID") <> Session.SessionID Then 'Check for Multiple Logon
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' Access to the whole module is checked on every request, postbacks included, before any
        ' finer flag is read.
        If Session("MainSecurity_Terms") = False Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

        ' Permission loading and the first bind happen only on the first request; postbacks rely
        ' on the flags already in session.
        If Page.IsPostBack = False Then
            ' Must run before fp_ImplementSecurities, because that method and ItemDataBound read
            ' the giTR_ flags this call sets.
            fp_getUserSecurityTerms(Session("gs_UserID"))   'Get Security Permissions of the user
            fp_ImplementSecurities()    'Implement the Security Settings
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/terms.htm',1)")
            BindGrid()
            txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")
            txtFind.Attributes.Add("onkeypress", "javascript:return myAlphaNumericOnly(event)")
            ' cmdFind_Click treats only an empty box as "show all", so any text left in the box is
            ' used as a search pattern.
            txtFind.Text = "Search ID"
            txtFind.ForeColor = Drawing.Color.LightGray
        End If
    End Sub

#End Region

#Region "Datagrid events"

    Protected Sub gridTerm_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
    Handles gridTerm.CancelCommand

        ' An index of -1 takes the grid out of edit mode, so the rebind renders every row with its
        ' item template.
        gridTerm.EditItemIndex = -1

        '    Allow Add New if we are not editing an item
        gridTerm.ShowFooter = Session("giTR_AllowAddNew")

        BindGrid()
    End Sub
    ''' <summary>
    ''' fp_termDelete takes no arguments and reads the key from Session("TermID"), so the row's
    ''' label text is copied there first.
    ''' </summary>
    Protected Sub gridTerm_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
    Handles gridTerm.DeleteCommand
        Dim lb_Temp As Label
        lb_Temp = CType(e.Item.FindControl("lblTermID"), Label)
        Session("TermID") = lb_Temp.Text
        fp_termDelete()
    End Sub
    ''' <summary>
    ''' Turns a row into edit mode and records its key and original name in session, where
    ''' gridTerm_UpdateCommand and fp_termUpdate later read them.
    ''' </summary>
    Protected Sub gridTerm_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
   Handles gridTerm.EditCommand
        Dim lb_Temp As Label
        Dim lint As Integer
        '  Don't Show footer when we have an active editing item
        gridTerm.ShowFooter = False

        gridTerm.EditItemIndex = e.Item.ItemIndex

        lint = gridTerm.EditItemIndex + 2

        BindGrid()

        ' This lookup must follow BindGrid, because the edit template's controls exist only after
        ' the row is bound with the new EditItemIndex.
        lb_Temp = CType(gridTerm.Items(gridTerm.EditItemIndex).FindControl("lblTermID"), Label)

        Session("TermID") = lb_Temp.Text.Trim()
        Dim tb_temp As TextBox

        tb_temp = CType(gridTerm.Items(gridTerm.EditItemIndex).FindControl("txtEditName"), TextBox)

        Session("TermName") = tb_temp.Text.Trim()
    End Sub
    Protected Sub gridTerm_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
    Handles gridTerm.ItemCommand
        ' The footer's add button raises this command; ToUpper makes the match ignore case.
        If e.CommandName.ToUpper = "INSERT" Then
            fp_saveTerm(source, e)
        End If
    End Sub
    ''' <summary>
    ''' Runs once per bound row. Data rows get a delete confirmation and have their update and
    ''' delete cells enabled from the session flags. The footer's add cell follows the add-new flag.
    ''' </summary>
    Protected Sub gridTerm_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) _
    Handles gridTerm.ItemDataBound

        'Enable / Disable the 'Delete' and 'Update' buttons in the Datagrid according to the permissions

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or _
    e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim imgDeleteButton As ImageButton = CType(e.Item.FindControl("imgDeleteButton"), ImageButton)
            imgDeleteButton.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
            ' Cell 4 holds the delete control in data rows and the add control in the footer, so
            ' the same index is gated by different flags in each branch.
            e.Item.Cells(4).Enabled = Session("giTR_AllowDelete")

            e.Item.Cells(3).Enabled = Session("giTR_AllowUpdate")
        End If

        If e.Item.ItemType = ListItemType.Footer Then
            'Enable / Disable the 'Add New' link button in the Datagrid

            e.Item.Cells(4).Enabled = Session("giTR_AllowAddNew")

            ' Stores the client ID of the new-name box under the same key that the print handlers
            ' set to "DoNotFocus".
            ViewState("TermsSetFocus") = CType(e.Item.FindControl("txtNewName"), TextBox).ClientID
        End If
    End Sub

#End Region

#Region "Button Events"

    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' All of this page's message scripts share the type Terms and the key "Alert Message", and
        ' ClientScript keeps only the first block registered for a key in a request.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub
    Protected Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        If txtFind.Text = "" Then
            BindGrid()
        Else
            ' BindGrid appends this text in place of its default ORDER BY clause. Doubling quotes
            ' keeps input inside the literal: O'Neil becomes like '%O''Neil%'.
            BindGrid(" where [Name] like '%" & txtFind.Text.Replace("'", "''") & "%' order by Name")
        End If
        ' When the search finds nothing, the alert is shown and the full list is bound again so
        ' the grid is not left empty.
        If (gridTerm.Items.Count = 0) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Term seems not to be in the list' ;alert('Term seems not to be in the list'); </script>")
            BindGrid()
        End If
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Page_Load sets this link only on the first request; repeating it here applies it on
        ' postbacks too.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/terms.htm',1);")
    End Sub
    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Setting the focus key to "DoNotFocus" replaces the footer textbox ID stored during
        ' binding.
        gp_OpenReport("Terms", Session, Page, False, False)
        ViewState("TermsSetFocus") = "DoNotFocus"
    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Terms", Session, Page, False, False)
        ViewState("TermsSetFocus") = "DoNotFocus"
    End Sub

    ''' <summary>
    ''' The name is compared without regard to case against the name saved at edit time. A change
    ''' such as "Net 30" to "NET 30" skips the duplicate check, while any other change must pass
    ''' ff_IsDuplicateTermName, which shows its own alert.
    ''' </summary>
    Protected Sub gridTerm_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) _
    Handles gridTerm.UpdateCommand
        Dim tb_TermName As TextBox

        tb_TermName = CType(e.Item.FindControl("txtEditName"), TextBox)

        ' First, check to see if the Term Name being entered equals
        ' the original Term Name.  If it does, that is fine.

        If tb_TermName.Text.ToLower() = Session("TermName").ToString().ToLower() Then
            fp_termUpdate(source, e)
        Else

            ' The Term Name was edited so only update the current record
            ' if the Name does not already exist

            If Not ff_IsDuplicateTermName(tb_TermName.Text) Then
                fp_termUpdate(source, e)
            End If
        End If
    End Sub

#End Region

#Region "Privata Functions"

    ''' <summary>
    ''' Only the read and print flags act here. The update, delete and add-new flags take effect
    ''' through cell enabling in ItemDataBound and through ShowFooter.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giTR_AllowRead") = False Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        If Session("giTR_AllowUpdate") = False Then
        End If
        If Session("giTR_AllowDelete") = False Then
        End If
        If Session("giTR_AllowAddNew") = False Then
        End If
        If Session("giTR_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' The argument is appended after "SELECT * FROM TermsTable ", so callers pass a full WHERE or
    ''' ORDER BY clause. On any failure the grid is not rebound and an alert is registered.
    ''' </summary>
    Private Sub BindGrid(Optional ByVal sortfield As String = "ORDER BY Name;")
        Try
            Dim adapter As OleDbDataAdapter
            Dim table As New DataTable
            Dim lstr_Select As String = String.Empty

            lstr_Select = "SELECT * FROM TermsTable " & sortfield
            adapter = New OleDbDataAdapter(lstr_Select, CType(Session("cnGlobal"), OleDbConnection))
            adapter.Fill(table)
            gridTerm.DataSource = table
            gridTerm.DataBind()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Grid Error", "<script language=Javascript> alert('Unable to load the list.') ; </script>")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Builds the giTR_ session flags. Every flag starts as allowed, the settings string is parsed
    ''' into a six-slot byte array, and a flag is cleared only when its slot is 0.
    ''' </summary>
    Private Function fp_getUserSecurityTerms(ByVal UID As String) As Boolean
        Dim ll_Counter, ll_arrayelement As Short
        Dim lstr_SecurityString As String
        Dim ll_Length As Integer
        Dim larr_SecuritySetting(5) As Byte
        Session("giTR_AllowRead") = True
        Session("giTR_AllowUpdate") = True
        Session("giTR_AllowDelete") = True
        Session("giTR_AllowAddNew") = True
        Session("giTR_AllowPrint") = True

        For ll_Counter = 0 To 5 '6 values
            ' The string "1" converts to byte 1, so a slot the settings string does not fill stays
            ' enabled.
            larr_SecuritySetting(ll_Counter) = "1" '1 means enabled, ideally nothing will come in case the setting is off.
        Next

        lstr_SecurityString = gf_GetSecuritySettings(38, Session("gs_UserID"), Session("cnGlobal"), True, False)

        ' Replace does not reuse overlapping matches, so a single call turns "0|||1" into
        ' "0|1||1". The second call completes it as "0|1|1|1", filling every empty slot with 1.
        lstr_SecurityString = lstr_SecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ll_Length = CInt(Len(Trim(lstr_SecurityString)) - 1)

        ' Reads every second character, which assumes one-character values separated by
        ' one-character delimiters, so "0|1|1|0|1" fills slots 0 to 4. A character that CByte
        ' rejects leaves that slot unchanged, but the index still advances.
        For ll_Counter = 0 To ll_Length Step 2
            Try
                larr_SecuritySetting(ll_arrayelement) = CByte(lstr_SecurityString.Substring(ll_Counter, 1))
                'for receiving arrays the index values received should start from zero.
            Catch
            End Try
            ll_arrayelement = ll_arrayelement + 1
        Next

        ' The flags are lowered only when security is on and the user ID, compared in upper case,
        ' is not SUPERVISOR; otherwise every flag stays True.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            If larr_SecuritySetting(0) = 0 Then
                Session("giTR_AllowRead") = False
            End If
            If larr_SecuritySetting(1) = 0 Then
                Session("giTR_AllowUpdate") = False
            End If
            If larr_SecuritySetting(2) = 0 Then
                Session("giTR_AllowDelete") = False
            End If
            If larr_SecuritySetting(3) = 0 Then
                Session("giTR_AllowAddNew") = False
            End If
            If larr_SecuritySetting(4) = 0 Then
                Session("giTR_AllowPrint") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Called after a delete to empty the search box and reapply the read and print rules.
    ''' </summary>
    Public Sub fp_clearTextBoxes()
        txtFind.Text = ""
        fp_ImplementSecurities()
    End Sub
   
    ''' <summary>
    ''' Checks the footer inputs in order: both required, days numeric, days from 0 to 365, and a
    ''' new name. Only then does it insert a row with a new GUID as TermID and a UTC LastUpdated
    ''' value.
    ''' </summary>
    Private Sub fp_saveTerm(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        'Purpose :  Function to save changes to the record
        Dim numDays As Integer
        Dim tb_TermName, tb_Days As TextBox

        tb_Days = CType(e.Item.FindControl("txtNewDays"), TextBox)
        tb_TermName = CType(e.Item.FindControl("txtNewName"), TextBox)

        If tb_Days.Text.Trim() = "" Or tb_TermName.Text.Trim() = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter all the required fields.') ; </script>")
            CType(e.Item.FindControl("txtNewName"), TextBox).Focus()
            Exit Sub
        End If

        Try
            ' CInt rounds fractions, so "365.4" passes this step; the range check below uses CDbl
            ' on the original text and rejects it.
            numDays = CInt(tb_Days.Text)
        Catch ex As Exception
            CType(e.Item.FindControl("txtNewDays"), TextBox).Text = ""
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter valid number.') ; </script>")
            Exit Sub
        End Try

        ' Both ends are inclusive, so 0 and 365 are accepted.
        If CDbl(tb_Days.Text) > 365 Or CDbl(tb_Days.Text) < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Value should  be between 0 to 365') ; </script>")
            CType(e.Item.FindControl("txtNewDays"), TextBox).Text = ""
            CType(e.Item.FindControl("txtNewDays"), TextBox).Focus()
            Exit Sub
        End If

        If ff_IsDuplicateTermName(tb_TermName.Text) Then
            Exit Sub
        End If

        Try
            ' The false condition returns no rows but gives the adapter the table's schema for
            ' NewRow and the command builder.
            Dim lstr_Select As String = "SELECT * FROM TermsTable where 1=0;"
            Dim odataadp As OleDbDataAdapter = New OleDbDataAdapter(lstr_Select, CType(Session("cnGlobal"), OleDbConnection))
            Dim odt As DataTable = New DataTable
            ' The builder attaches to the adapter and produces the INSERT that Update uses for the
            ' added row.
            Dim ocb As New OleDbCommandBuilder(odataadp)

            odataadp.Fill(odt)

            Dim odr As DataRow = odt.NewRow
            Dim lstrTermID As String = String.Empty
            lstrTermID = System.Guid.NewGuid().ToString

            odr("TermID") = lstrTermID
            odr("Name") = tb_TermName.Text
            odr("GraceDays") = tb_Days.Text
            '''''''''''' For Timezindo conversion
            odr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            odt.Rows.Add(odr)
            odataadp.Update(odt)

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Unable to save the data.') ; </script>")
            Exit Sub
        End Try

        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Saved Successfully.' ; </script>")
        ' The event log entry is written only after the insert succeeds, because the catch block
        ' exits first.
        WriteToEventLogFile(Session("gs_UserID").ToString, “Terms”, "New", tb_TermName.Text)

        gridTerm.EditItemIndex = -1

        'Rebind the Grid
        BindGrid()
    End Sub
    ''' <summary>
    ''' Returns True when the exact name already exists, or when the check itself fails, so callers
    ''' stop saving in either case. The name in the alert is passed through JavaScriptStringEncode
    ''' so it cannot break the script string.
    ''' </summary>
    Private Function ff_IsDuplicateTermName(ByVal NewTermName As String) As Boolean
        Try
            ' The scalar result is compared as text with "0"; any other count counts as a
            ' duplicate.
            If gf_ExecuteQueryScalar("SELECT Count(*) FROM TermsTable WHERE Name='" & NewTermName.Replace("'", "''") & "'", Session("CnGlobal")) = "0" Then
                Return False
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(NewTermName) & "' +' already exists.' ); </script>")
                Return True
            End If
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Unable to check the term name.') ; </script>")
            Return True
        End Try

    End Function
    ''' <summary>
    ''' Validates the edit row's inputs, then builds one UPDATE statement whose literal syntax
    ''' depends on Session("gs_DataProvider"). After it runs, edit mode is reset, the grid is
    ''' rebound and the session key and name are cleared.
    ''' </summary>
    Private Sub fp_termUpdate(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        ' purpose :  Function to update an existing record

        Try
            Dim numDays As String
            Dim tb_TermName, tb_Days As TextBox
            Dim sb As New StringBuilder
            tb_Days = CType(e.Item.FindControl("txtEditDays"), TextBox)
            tb_TermName = CType(e.Item.FindControl("txtEditName"), TextBox)
            numDays = tb_Days.Text

            If tb_Days.Text.Trim() = "" Or tb_TermName.Text.Trim() = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter all the required fields.') ; </script>")
                Exit Sub
            End If
            If Not IsNumeric(numDays) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter valid number.') ; </script>")
                Exit Sub
            End If
            ' The range is checked before rounding, so "364.9" passes and is stored as 365.
            If CDbl(numDays) > 365 Or CDbl(numDays) < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Value should  be between 0 to 365') ; </script>")
                Exit Sub
            End If
            sb.Append("UPDATE TermsTable SET ")
            sb.Append("Name='" & tb_TermName.Text.Replace("'", "''") & "',")
            ' CInt rounds halves to even, so "30.5" is stored as 30 and "31.5" as 32. The
            ' invariant culture keeps the digits free of culture-specific formatting in the SQL
            ' text.
            sb.Append("GraceDays=" & CInt(numDays).ToString(Globalization.CultureInfo.InvariantCulture) & ",")
            ' The SQL form quotes the braced GUID and the date as strings. The other form uses #
            ' date delimiters and a {guid {...}} literal.
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                sb.Append("LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'")
                sb.Append(" WHERE (TermID = '{" & Session("TermID").Trim() & "}')")
            Else
                sb.Append("LastUpdated=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#")
                sb.Append(" WHERE (TermID = {guid {" & Session("TermID").Trim() & "}})")
            End If
            gf_ExecuteQuery(Session("cnGlobal"), sb.ToString)

            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Updated Successfully.' ; </script>")
            WriteToEventLogFile(Session("gs_UserID").ToString, “Terms”, "Modify", tb_TermName.Text)

            gridTerm.EditItemIndex = -1
            gridTerm.ShowFooter = Session("giTR_AllowAddNew")
            BindGrid()

            'Clear Session Variables
            Session("TermID") = ""
            Session("TermName") = ""
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Unable to update the data.') ; </script>")
        End Try

    End Sub
    'FUNCTION TO DELETE TERMS
    Private Sub fp_termDelete()
        ' Builds a provider-specific DELETE from Session("TermID"), reads the row's name for the
        ' event log, and deletes the row; the grid is rebound only when at least one row was
        ' removed.
        Dim lstrSQL As String = ""
        Dim lstrTermName As String = ""
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                'Formulate query to delete row from the table
                lstrSQL = "DELETE FROM TermsTable WHERE TermID ='{" & Session("TermID") & "}'"
            Else
                'In case of Access database need to delete row from the table
                lstrSQL = "DELETE FROM TermsTable WHERE TermID ={guid {" & Session("TermID") & "}}"
            End If
            ' The name lookup reuses the DELETE's own WHERE clause, cut at " WHERE ", so it
            ' targets the same row, and it runs first because the row is gone afterwards.
            lstrTermName = Convert.ToString(gf_ExecuteQueryScalar("SELECT [Name] FROM TermsTable" & lstrSQL.Substring(lstrSQL.IndexOf(" WHERE ")), Session("cnGlobal")))
            'Execute query
            If gf_ExecuteQuery(Session("cnGlobal"), lstrSQL) > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Deleted Successfully.' ; </script>")
                WriteToEventLogFile(Session("gs_UserID").ToString, “Terms”, "Delete", lstrTermName)
                gridTerm.EditItemIndex = -1
                gridTerm.ShowFooter = Session("giTR_AllowAddNew")
                BindGrid()
            End If
        Catch ex As Exception
        End Try
        'Clear Session Variables
        Session("TermID") = ""
        ' The session key is cleared whatever the outcome; an exception skips the rebind and shows
        ' no message.
        fp_clearTextBoxes()
    End Sub
#End Region

End Class
