' Shows currency multiplier rows in a paged DataGrid and lets the user add, edit and delete them
' in place, search them, open an exchange-rate site and print a report. Page_Load turns away
' expired sessions and users without the module right, then opens the global connection. On the
' first request it reads the five per-action rights into session flags, applies them to grid
' columns, footer and print controls, and binds the first page. Grid commands pass through one
' dispatcher to the insert, update, delete, edit and cancel handlers, and each handler rebinds the
' grid. Session holds the connection, the rights flags and the provider name that decides how
' GUIDs and dates are written into SQL, while ViewState keeps the last search result so edit and
' cancel can rebind the filtered rows.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.mdlGProc

Public Class CurrencyMultiplier
    Inherits System.Web.UI.Page

    Dim dsCurrencyType As DataSet = New DataSet()

    Dim fbAllowAddNew As Boolean = True
    Dim fbAllowUpdate As Boolean = True
    Dim fbAllowDelete As Boolean = True
    Dim fbAllowPrint As Boolean = True
    Public fbAllowRead As Boolean = True
    ''' <summary>
    ''' Filled by the unfiltered branch of Bindgrid and also copied to Session("CurrencyMdt"); it is
    ''' rebuilt on every such bind, since page fields do not survive a postback.
    ''' </summary>
    Dim f_dt As New DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '---Check Session Expire or not---'
        If Session.Item("ID") <> Session.SessionID Then
            ' A session whose stored ID no longer matches the current SessionID is treated as
            ' timed out; Response.End stops the request here, so no handler below runs.
            Me.MaintainScrollPositionOnPostBack = False
            Call mdlGProc.gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        '---Check UserRight or not---'
        If Session("MainSecurity_CurrencyMultiplier") = False Then
            ' This check runs on every request, postbacks included, so losing the module right
            ' mid-session blocks the next click as well.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Runs on every request, ahead of the postback event handlers, which all query through the
        ' connection held in Session("cnGlobal").
        Call mdlGProc.gp_cnGlobal(True)

        ' Rights and the first bind happen only on the initial request; later requests rely on
        ' grid ViewState and on each handler rebinding. The order matters:
        ' fp_ImplementCMSecurities may end the response when read is denied, and Bindgrid then
        ' never queries.
        If (Not Page.IsPostBack) Then
            Call fp_GetCMSecurity()
            Call fp_ImplementCMSecurities()
            Call fp_ControlAttributes()
            Call Bindgrid()
        End If
    End Sub

    ''' <summary>
    ''' Sets the grey "Search ID" placeholder and wires the help and close controls to client-side
    ''' script functions defined outside this class.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        'Sets the default text for 'txtFind' control
        Me.txtFind.Text = "Search ID"
        Me.txtFind.ForeColor = Drawing.Color.LightGray
        Me.txtFind.Attributes.Add("onclick", "javascript:changeColor(this);")

        Me.cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/currency_manager.htm',1);")
        Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/currency_manager.htm',1);")

        ' The "return false" keeps the close button from posting back after the client logout
        ' script runs.
        Me.cmdClose.Attributes.Add("onclick", "javascript:LogoutNavigator();return false;")
        Me.lnkClose.Attributes.Add("href", "javascript:LogoutNavigator();")
    End Sub

    ''' <summary>
    ''' Works in two modes. With no table it counts all rows, sets the page index, fetches the
    ''' requested page and saves both the SQL and the table in session. With a table (a search
    ''' result) it binds that table as given. Either way VirtualItemCount gives the DataGrid the
    ''' total row count, so its pager can offer pages beyond the rows bound now.
    ''' </summary>
    Private Sub Bindgrid(Optional ByVal pPageNumber As Integer = 0, Optional ByVal s_dt As DataTable = Nothing)

        If s_dt Is Nothing Then
            Dim lvObject As Object = gf_ExecuteQueryScalar("SELECT COUNT(CurrencyID) FROM CurrencyMultiplier;", CType(Session("cnGlobal"), OleDbConnection))
            ' A scalar that compares equal to "" (no result) leaves the virtual count at 0 instead
            ' of failing in CInt.
            If lvObject <> "" Then
                gridCM.VirtualItemCount = CInt(lvObject)
            Else
                gridCM.VirtualItemCount = 0
            End If

            gridCM.CurrentPageIndex = pPageNumber
            Dim strSQL As String = ""

            strSQL = "SELECT CurrencyID,Country,CurrentMultiplier, CurrencySymbol, DecimalChar, SeparatorChar, LastUpdated, CountryCode  " & _
                     "FROM CurrencyMultiplier ORDER BY Country;"
            ' The SQL is stored in session and then read back from there as the query argument, so
            ' the two must stay in step.
            Session("fs_CurrMulSQL") = strSQL
            f_dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_CurrMulSQL"), CShort(pPageNumber), 15, CInt(Session("MaximumRecords")), False)
            Session("CurrencyMdt") = f_dt

            gridCM.DataSource = f_dt
        Else
            ' In the search mode the total is COUNT(CountryCode), which skips rows whose
            ' CountryCode is NULL, so it can be smaller than the count used in the other branch.
            Dim lvObject As Object = gf_ExecuteQueryScalar("SELECT COUNT(CountryCode) FROM CurrencyMultiplier;", CType(Session("cnGlobal"), OleDbConnection))
            If lvObject <> "" Then
                gridCM.VirtualItemCount = CInt(lvObject)
            Else
                gridCM.VirtualItemCount = 0
            End If
            gridCM.CurrentPageIndex = pPageNumber
            gridCM.DataSource = s_dt
        End If
        gridCM.DataBind()

    End Sub

    ''' <summary>
    ''' Starts all five rights as allowed, then parses the pipe-separated rights string into a byte
    ''' array. A right is revoked only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_GetCMSecurity()
        '0 - Currency Manager Module
        Dim lsSecurityString As String
        Dim liCounter As Short
        Dim liIndex As Short
        Dim liSecurityArray(4) As Byte   '0=Read, 1=Update, 2=Delete, 3=Add, 4=Print

        Session("giCM_AllowRead") = True
        Session("giCM_AllowUpdate") = True
        Session("giCM_AllowDelete") = True
        Session("giCM_AllowAdd") = True
        Session("giCM_AllowPrint") = True

        ' Each slot defaults to 1 (the string converts to a byte), so any position missing from
        ' the rights string keeps its right.
        For liCounter = 0 To 4
            liSecurityArray(liCounter) = "1"
        Next liCounter

        ' Get the rights
        lsSecurityString = gf_GetSecuritySettings(36, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True, False)
        ' String.Replace does not rescan text it has just written, so runs of pipes need more than
        ' one pass. Example: "1|||0" becomes "1|1||0" after one pass and "1|1|1|0" after the
        ' second, so every empty field reads as 1.
        lsSecurityString = lsSecurityString.Replace("||", "|1|")
        lsSecurityString = lsSecurityString.Replace("||", "|1|")
        lsSecurityString = lsSecurityString.Replace("||", "|1|")

        ' Reads one character every two positions, which assumes single-digit values between
        ' single pipes. Example: "1|0|1|1|0" gives slots 1,0,1,1,0, which denies update. A
        ' non-digit character, or a sixth field beyond the array, throws inside the Try and is
        ' skipped, so that slot keeps its default.
        For liCounter = 0 To Len(Trim(lsSecurityString)) - 1 Step 2
            Try
                liSecurityArray(liIndex) = CByte(lsSecurityString.Substring(liCounter, 1))
            Catch

            End Try
            liIndex = liIndex + 1
        Next liCounter
        ' With security off, or for SUPERVISOR, nothing is revoked and all five session flags stay
        ' True.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If liSecurityArray(0) = 0 Then
                Session("giCM_AllowRead") = False
            End If
            If liSecurityArray(1) = 0 Then
                Session("giCM_AllowUpdate") = False
            End If
            If liSecurityArray(2) = 0 Then
                Session("giCM_AllowDelete") = False
            End If
            If liSecurityArray(3) = 0 Then
                Session("giCM_AllowAdd") = False
            End If
            If liSecurityArray(4) = 0 Then
                Session("giCM_AllowPrint") = False
            End If
        Else
            'Do nothing. Session("giCM_Allow" variables were set to TRUE
            'at the begining of this procedure.
        End If

    End Sub

    ''' <summary>
    ''' Applies the session flags to the page. Columns 6 and 7 are positions in the grid markup (the
    ''' edit and delete columns), so inserting a column before them shifts these indexes. The footer
    ''' is the add-new row, so hiding it removes adding.
    ''' </summary>
    Private Sub fp_ImplementCMSecurities()
        ' A user without read right gets the permission message and the request ends before any
        ' binding.
        If Session("giCM_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giCM_AllowUpdate") = False Then
            gridCM.Columns(6).Visible = False
        End If

        If Session("giCM_AllowDelete") = False Then
            gridCM.Columns(7).Visible = False
        End If

        If Session("giCM_AllowAdd") = False Then
            gridCM.ShowFooter = False
        End If

        If Session("giCM_AllowPrint") = False Then
            Me.cmdPrint.Enabled = False
            Me.lnkPrint.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs for every bound grid item. The delete confirmation goes on data and edit rows, and the
    ''' footer's new-country textbox ID is saved for focusing.
    ''' </summary>
    Protected Sub gridCM_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridCM.ItemDataBound
        'Add the javascript confirmation to the delete button
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Every item, alternating and edit row template must contain an ImageButton named
            ' imgDeleteButton; returning false from confirm cancels the delete postback.
            DirectCast(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
        End If

        ' Setting Focus on the first column of ShowFooter record
        Dim dataGridItem As DataGridItem = e.Item
        Select Case dataGridItem.ItemType
            Case ListItemType.Footer
                Dim TextBox As TextBox = CType(dataGridItem.FindControl("txtNewCountry"), TextBox)
                ' Saved under ViewState key CMSetFocus, keyed by ClientID because the DataGrid
                ' renames child controls in the rendered page.
                Me.ViewState("CMSetFocus") = TextBox.ClientID
        End Select

    End Sub

    ''' <summary>
    ''' Paging always rebinds the unfiltered list and drops any search, so the grid pages over all
    ''' rows.
    ''' </summary>
    Protected Sub gridCM_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridCM.PageIndexChanged
        '****      Handles the Page Index change event of DataGrid            ****'
        '****                                                                    ****'
        '****     INPUT   : Current Page Index                                   ****'
        '****     RETURNS : Corresponding records in the Grid.                   ****'
        '************************************************************************'
        Try
            gridCM.CurrentPageIndex = e.NewPageIndex
            Call Bindgrid(CType(e.NewPageIndex, Int32?))
            gridCM.SelectedIndex = -1
            ' Clearing the stored search table and the find box makes later edit and cancel rebind
            ' the full list, not the old search result.
            Me.ViewState("Search_Datatable") = Nothing
            txtFind.Text = ""

        Catch ex As Exception
            'Error will happen when user change page after add action. No action requires here.         
        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs after all event handlers have rebound the grid, so the footer change applies
    ''' to the final state that is rendered.
    ''' </summary>
    Protected Sub gridCM_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridCM.PreRender
        Call mdlGProc.gp_SpanDataGridFooter(gridCM)
    End Sub

    Protected Sub gridCM_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridCM.ItemCommand
        Call fp_CRUD_Oerations(source, e)
    End Sub

    ''' <summary>
    ''' Command names are compared in upper case, so "Delete" and "DELETE" both match; other
    ''' commands, such as paging, fall through with no action.
    ''' </summary>
    Private Sub fp_CRUD_Oerations(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        '***************    CRUD Implementation and Validations      ************'
        '****                                                                    ****'
        '****     INPUT   : Sender,eventargs                                     ****'
        '****     RETURNS : Implements Create, Update, Delete based             ****'
        '****               on the user click.                                   ****'
        '************************************************************************'
        Select Case e.CommandName.ToString().ToUpper()
            Case "EDIT"
                Call fp_EditGridRow(sender, e)
            Case "INSERT"
                Call fp_InsertNewRecord(sender, e)
            Case "UPDATE"
                Call fp_UpdateRecord(sender, e)
            Case "DELETE"
                Call fp_DeleteSelectedRow(sender, e)
            Case "CANCEL"
                Call fp_CancelRow(sender, e)
        End Select
    End Sub

    ''' <summary>
    ''' Hiding the footer keeps add and edit from being open at once; EditItemIndex is set before
    ''' rebinding so the chosen row renders with its edit template.
    ''' </summary>
    Private Sub fp_EditGridRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        '****      Sets the gridview in Edit mode.                             ****'
        '****                                                                    ****'
        '****     INPUT   : Sender,eventargs                                     ****'
        '****     RETURNS : Sets the gridheader in Edit mode for the selected   ****'
        '****               record if add mode is on will cancel that operation. ****'
        '************************************************************************'
        gridCM.ShowFooter = False
        gridCM.EditItemIndex = e.Item.ItemIndex
        ' Rebinds unfiltered only when no search table is stored and the find box is empty. After
        ' the first load the box holds "Search ID", so the else branch runs with a Nothing table,
        ' and Bindgrid still takes its unfiltered path.
        If (Me.ViewState("Search_Datatable") Is Nothing And txtFind.Text = "") Then
            Bindgrid(CType(gridCM.CurrentPageIndex, Int32?))
        Else
            Bindgrid(CType(gridCM.CurrentPageIndex, Int32?), Me.ViewState("Search_Datatable"))
        End If
    End Sub

    ''' <summary>
    ''' Reads the footer textboxes, rejects a blank or duplicate country, then inserts a row with a
    ''' new GUID and the current UTC time. On success it leaves add/edit mode and rebinds the
    ''' unfiltered first page view.
    ''' </summary>
    Private Sub fp_InsertNewRecord(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        '****      Adds the record into the table.                             ****'
        '****                                                                    ****'
        '****     INPUT   : Sender,eventargs                                     ****'
        '****     RETURNS : Inserts the record into the table.                  ****'
        '************************************************************************'
        Dim sSql As String = ""
        ' The new CurrencyID is made here, not by the database; it is formatted below to suit the
        ' provider.
        Dim sID As String = System.Guid.NewGuid.ToString()
        Dim txtNewCountry As TextBox = DirectCast(e.Item.FindControl("txtNewCountry"), TextBox)
        Dim txtNewCurrentMultiplier As TextBox = DirectCast(e.Item.FindControl("txtNewCurrentMultiplier"), TextBox)
        Dim txtNewCurrencySymbol As TextBox = DirectCast(e.Item.FindControl("txtNewCurrencySymbol"), TextBox)
        Dim txtNewDecimalCharacter As TextBox = DirectCast(e.Item.FindControl("txtNewDecimalCharacter"), TextBox)
        Dim txtNewSeparatorCharacter As TextBox = DirectCast(e.Item.FindControl("txtNewSeparatorCharacter"), TextBox)

        Try
            If txtNewCountry.Text.Trim = "" Then
                Dim message As String = "Country name cannot be blank. Please provide country name."
                Alert.Show(message, "alert")
                Return
            End If

            Dim strSQLCountryName As String
            ' Exact-match duplicate check on the trimmed name; single quotes are doubled so a name
            ' like O'Land still forms valid SQL.
            strSQLCountryName = "SELECT COUNT(*) FROM CurrencyMultiplier WHERE Country ='" & txtNewCountry.Text.Trim.Replace("'", "''") & "';"
            ' A non-numeric scalar makes Integer.Parse throw, which the Catch below reports as an
            ' alert.
            If Integer.Parse(gf_ExecuteQueryScalar(strSQLCountryName, System.Web.HttpContext.Current.Session("cnGlobal"))) > 0 Then
                Dim message As String = "This country name already exists.Please provide different country name."
                Alert.Show(message, "alert")
            Else
                sSql = "INSERT INTO CurrencyMultiplier( CurrencyID, Country, CurrentMultiplier, CurrencySymbol, DecimalChar, SeparatorChar, LastUpdated, CountryCode)"
                sSql = sSql + " VALUES ("
                '---2.Insert GUID---'
                If UCase(CType(Session("gs_DataProvider"), String)) = "JET" Then
                    ' JET takes a {guid {...}} literal, while other providers get the braced GUID
                    ' as a quoted string.
                    sSql = sSql + " {guid {" & sID & "}}, "
                Else
                    sSql = sSql + " '{" & sID & "}', "
                End If
                sSql = sSql + "'" & gf_CleanString(CStr(txtNewCountry.Text)) & "',"
                ' The multiplier is converted to US decimal form and written as a quoted string.
                sSql = sSql + "'" & gf_ConvertNumToUSDecimal(txtNewCurrentMultiplier.Text) & "',"
                sSql = sSql + "'" & gf_CleanString(CStr(txtNewCurrencySymbol.Text)) & "',"
                sSql = sSql + "'" & gf_CleanString(CStr(txtNewDecimalCharacter.Text)) & "',"
                sSql = sSql + "'" & gf_CleanString(CStr(txtNewSeparatorCharacter.Text)) & "',"
                '---10.9.2. Last Updated---'
                If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                    ' The timestamp is UTC; the SQL provider takes it as a quoted string, others
                    ' as a #...# date literal.
                    sSql = sSql + "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
                Else
                    sSql = sSql + "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"
                End If
                ' CountryCode is not editable here and is always inserted as NULL.
                sSql = sSql + "NULL);"
                Call mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSql)
                gridCM.EditItemIndex = -1
                gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))
                ' Items.Count still holds the rows shown before this change; when that page showed
                ' a single row, the index goes back to 0 so the rebind does not land on a page
                ' that may now be empty.
                If CInt(gridCM.Items.Count) = 1 Then
                    gridCM.CurrentPageIndex = 0
                End If
                Call Bindgrid(CType(gridCM.CurrentPageIndex, Int32?))

                ' The script key "Alert Message" is also used by the update handler; only one
                ' block per type and key is emitted per request.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")
            End If
        Catch ex As Exception
            Dim message As String = ex.Message.ToString
            Alert.Show(message, "alert")
        End Try
    End Sub

    ''' <summary>
    ''' Validates the row ID and name, refuses a name used by another row, then rewrites every
    ''' editable column of the row, stamps LastUpdated in UTC and turns an empty CountryCode into
    ''' NULL.
    ''' </summary>
    Private Sub fp_UpdateRecord(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        '****      Updates the record data into the table.                     ****'
        '****                                                                    ****'
        '****     INPUT   : Sender,eventargs                                     ****'
        '****     RETURNS : updates the record into the table.                  ****'
        '************************************************************************'
        Dim strSQL As String = ""

        ' The ID comes from the hidden CurrencyID label in the edit row; the template must keep
        ' that ID.
        Dim CurrencyID As String = DirectCast(e.Item.FindControl("CurrencyID"), Label).Text
        Dim strID As String

        Dim txtEditCountry As TextBox = DirectCast(e.Item.FindControl("txtEditCountry"), TextBox)
        Dim txtEditCurrentMultiplier As TextBox = DirectCast(e.Item.FindControl("txtEditCurrentMultiplier"), TextBox)
        Dim txtEditCurrencySymbol As TextBox = DirectCast(e.Item.FindControl("txtEditCurrencySymbol"), TextBox)
        Dim txtEditDecimalCharacter As TextBox = DirectCast(e.Item.FindControl("txtEditDecimalCharacter"), TextBox)
        Dim txtEditSeparatorCharacter As TextBox = DirectCast(e.Item.FindControl("txtEditSeparatorCharacter"), TextBox)

        ' Only the validity of the ID matters here; the parsed value is discarded, and only a
        ' well-formed GUID goes on into the SQL below.
        If Not Guid.TryParse(CurrencyID, Guid.Empty) Then
            Dim message As String = "Country name cannot be blank. Please provide country name."
            Alert.Show(message, "alert")
            Return
        ElseIf txtEditCountry.Text.Trim = "" Then
            Dim message As String = "Country name cannot be blank. Please provide country name."
            Alert.Show(message, "alert")
            Return
        End If
        '---1.SQL GUID Fix Code---'
        strID = ""
        ' strID is built once and reused in the duplicate check, the SET list and the WHERE
        ' clause, so all three use the same provider format.
        If UCase(CType(Session("gs_DataProvider"), String)) = "JET" Then
            strID = " {guid {" & CurrencyID & "}} "
        Else
            strID = " '{" & CurrencyID & "}' "
        End If

        Dim strSQLCountryName As String
        ' The row's own ID is excluded, so saving a row with its name unchanged passes the check.
        strSQLCountryName = "SELECT COUNT(CurrencyID) FROM CurrencyMultiplier WHERE Country ='" & txtEditCountry.Text.Trim.Replace("'", "''") & "' AND CurrencyID <> " & strID & ";"
        If Integer.Parse(gf_ExecuteQueryScalar(strSQLCountryName, System.Web.HttpContext.Current.Session("cnGlobal"))) > 0 Then
            Dim message As String = "This country name already exists.Please provide different country name."
            Alert.Show(message, "alert")
        Else
            Try
                strSQL = strSQL + "UPDATE CurrencyMultiplier SET "
                strSQL = strSQL + " CurrencyID=" & strID & ","
                strSQL = strSQL + " Country='" & gf_CleanString(CStr(txtEditCountry.Text)) & "',"
                ' The multiplier is written unquoted here, unlike the quoted value on insert.
                strSQL = strSQL + " CurrentMultiplier=" & gf_ConvertNumToUSDecimal(CStr(txtEditCurrentMultiplier.Text.Trim)) & ","
                strSQL = strSQL + " CurrencySymbol='" & gf_CleanString(CStr(txtEditCurrencySymbol.Text)) & "',"
                strSQL = strSQL + " DecimalChar='" & gf_CleanString(CStr(txtEditDecimalCharacter.Text)) & "',"
                strSQL = strSQL + " SeparatorChar='" & gf_CleanString(CStr(txtEditSeparatorCharacter.Text)) & "',"

                strSQL = strSQL + "LastUpdated="
                '---10.9.2. Last Updated---'
                If UCase(CType(Session("gs_DataProvider"), String)) = "SQL" Then
                    ' CASE on SQL and IIF on JET give the same result: a non-empty CountryCode is
                    ' kept, while an empty string becomes NULL. NULL stays NULL because NULL <> ''
                    ' is not true.
                    strSQL = strSQL + "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
                    '---10.9.3. Country Code---'
                    strSQL = strSQL + " CountryCode = CASE " & _
                             " WHEN (CountryCode <> '')" & _
                             " THEN CountryCode" & _
                             " ELSE NULL " & _
                             " END "
                Else
                    strSQL = strSQL + "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#,"
                    '---10.9.3. Country Code---'
                    strSQL = strSQL + " CountryCode= IIF (CountryCode <> '' , CountryCode, NULL ) "
                End If
                strSQL = strSQL + "  WHERE CurrencyID = "
                strSQL = strSQL & "" & strID & ";"

                Call mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)
                gridCM.EditItemIndex = -1
                gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))
                If CInt(gridCM.Items.Count) = 1 Then
                    gridCM.CurrentPageIndex = 0
                End If
                Call Bindgrid(CType(gridCM.CurrentPageIndex, Int32?))
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry updated successfully.','MID'); </script>")

            Catch ex As Exception
                Dim message As String
                message = ex.Message.ToString
                Alert.Show(message, "alert")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Deletes one currency after checking that no client or project refers to it, then records ID
    ''' history, logs the country name and rebinds. An invalid ID returns early without rebinding.
    ''' </summary>
    Private Sub fp_DeleteSelectedRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        '****      Deletes the record from the table.                          ****'
        '****                                                                    ****'
        '****     INPUT   : Sender,eventargs                                     ****'
        '****     RETURNS : DELETES the record from the table.                  ****'
        '************************************************************************'
        Try
            Dim strCurrencyID As String = ""

            strCurrencyID = DirectCast(e.Item.FindControl("CurrencyID"), Label).Text
            ' The country label is read before the row is deleted and is used only for the event
            ' log entry.
            Dim lblCountry As Label = e.Item.FindControl("lblCountry")

            ' An empty ID skips the delete but still falls through to the rebind below.
            If strCurrencyID.ToString <> "" Then
                If Not Guid.TryParse(strCurrencyID, Guid.Empty) Then
                    Return
                End If
                Dim blnValid As Boolean = ff_CanBeDeleted(strCurrencyID.ToString.Trim)
                If blnValid Then
                    ' The ID is placed in an IN list with a single value; history, log and
                    ' confirmation follow only when the call returns a positive value.
                    If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM CurrencyMultiplier WHERE CurrencyID IN (" & _
                                If(UCase(CType(Session("gs_DataProvider"), String)) = "JET", "{guid {" & strCurrencyID & "}}", "'" & strCurrencyID & "'") & ");") > 0 Then
                        If strCurrencyID <> "" Then
                            Call gp_ChangeIDHistoryAddRecord(1, "CurrencyMultiplier", strCurrencyID, strCurrencyID, System.Web.HttpContext.Current.Session("gs_UserID").ToString())

                        End If
                        mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString(), "Currency", "Deleted", lblCountry.Text)
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry deleted successfully.'); </script>")
                    End If
                Else
                    ' Returning here leaves the grid as it was, without a rebind.
                    Dim message As String = "You cannot delete this currency type, because it is being used in some transaction."
                    Alert.Show(message, "alert")
                    Return
                End If
            End If

            gridCM.EditItemIndex = -1
            gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))
            If CInt(gridCM.Items.Count) = 1 Then
                gridCM.CurrentPageIndex = 0
            End If
            Call Bindgrid(CType(gridCM.CurrentPageIndex, Int32?))

        Catch ex As Exception
            Alert.Show(ex.Message.ToString, "alert")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when COUNT(*) is zero for the ID in both Client and Project. Any invalid
    ''' ID or exception returns False, because lb_ReturnValue is still at its Boolean default of
    ''' False when the Catch exits.
    ''' </summary>
    Private Function ff_CanBeDeleted(ByVal strCurID As String) As Boolean
        '****       Searchs for the use of the currency.                        ****'
        '****                                                                    ****'
        '****     INPUT   : Currency ID                                          ****'
        '****     RETURNS : True - If the Currency is not used by Client       ****'
        '****               or Project.                                          ****'
        '************************************************************************'
        ' -----------------------------------------------------------------------------
        ' Procedure:    ff_CanBeDeleted
        ' Description:  Searchs for the use of the currency
        ' Input:        Currency ID
        ' Output:       True - If the Currency is not used by Client or Project.
        ' Return:       True or False
        ' -----------------------------------------------------------------------------
        Dim lvCommand As New OleDbCommand
        Dim lvRowsAffected As Object
        Dim lb_ReturnValue As Boolean
        Dim lsSQLQuery As String

        ' The connection is prepared again because this function opens its own commands on
        ' Session("cnGlobal").
        Call mdlGProc.gp_cnGlobal(True)

        If Not Guid.TryParse(strCurID, Guid.Empty) Then
            Return False
        End If

        Try
            lvCommand.CommandType = CommandType.Text
            lvCommand.CommandTimeout = 90
            ' 1. Check the client which is using the strCurID    
            If Session("gs_DataProvider").ToUpper = "JET" Then
                lsSQLQuery = "SELECT COUNT(*) FROM Client WHERE CurrencyID={guid {" & strCurID & "}}"
            Else
                lsSQLQuery = "SELECT COUNT(*) FROM Client WHERE CurrencyID='{" & strCurID & "}'"
            End If
            lvCommand = New OleDbCommand(lsSQLQuery, CType(Session("cnGlobal"), OleDbConnection))
            ' Concatenating "" before Val turns a null or missing scalar into 0, so an empty
            ' result counts as no use.
            lvRowsAffected = Val(lvCommand.ExecuteScalar & "")
            If (lvRowsAffected > 0) Then
                lb_ReturnValue = False
                Return lb_ReturnValue
            End If

            ' 2. Check the Project which is using the strCurID 
            If Session("gs_DataProvider").ToUpper = "JET" Then
                lsSQLQuery = "SELECT COUNT(*) FROM Project WHERE CurrencyID={guid {" & strCurID & "}}"
            Else
                lsSQLQuery = "SELECT COUNT(*) FROM Project WHERE CurrencyID='{" & strCurID & "}'"
            End If
            lvCommand = New OleDbCommand(lsSQLQuery, CType(Session("cnGlobal"), OleDbConnection))
            lvRowsAffected = Val(lvCommand.ExecuteScalar & "")
            If (lvRowsAffected > 0) Then
                lb_ReturnValue = False
                Return lb_ReturnValue
            End If

            lb_ReturnValue = True
            Return lb_ReturnValue


        Catch ex As Exception
            Dim message As String = ex.Message.ToString
            Alert.Show(message, "alert")
        End Try
        Return lb_ReturnValue
    End Function
    ''' <summary>
    ''' Leaves edit mode and restores the add footer from the add right, then rebinds the stored
    ''' search result if one exists, otherwise the full list.
    ''' </summary>
    Private Sub fp_CancelRow(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        '****      Cancels the current Edit/Add mode.                          ****'
        '****                                                                    ****'
        '****     INPUT   : Sender,eventargs                                     ****'
        '****     RETURNS : Cancels the current Edit/Add mode.                  ****'
        '************************************************************************'
        gridCM.EditItemIndex = -1
        gridCM.ShowFooter = CBool(Session("giCM_AllowAdd"))
        If (Me.ViewState("Search_Datatable") Is Nothing And txtFind.Text = "") Then
            Bindgrid(CType(gridCM.CurrentPageIndex, Int32?))
        Else
            Bindgrid(CType(gridCM.CurrentPageIndex, Int32?), Me.ViewState("Search_Datatable"))
        End If
    End Sub

    ''' <summary>
    ''' Opens the configured exchange-rate address in a popup, or a fixed default address when the
    ''' setting is empty. Any error is swallowed, so a failure simply opens nothing.
    ''' </summary>
    Protected Sub lnkExchangeRate_Click(sender As Object, e As EventArgs) Handles lnkExchangeRate.Click
        Try
            Dim vstrUrl As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "CURRENCY_EXCHANGE_RATES_URL", "", False, "")
            If vstrUrl <> "" Then
                If vstrUrl.Contains("http://") Or vstrUrl.Contains("https://") Then
                    vstrUrl = vstrUrl
                Else
                    vstrUrl = "http://" & vstrUrl
                End If
                ' The window name is fixed, so repeated clicks reuse the same browser window
                ' instead of opening new ones.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "MyWin", "<script language=Javascript>var Nwnd= window.open('" & vstrUrl & "','CurrencyMultiplier','status=0,top=300,left=10,toolbar=0,height=1000,scrollbars=1,resizable=1, width=1500');Nwnd.focus(); </script>")
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "MyWin", "<script language=Javascript>var Nwnd= window.open('http://finance.yahoo.com/currency','CurrencyMultiplier','status=0,top=300,left=10,toolbar=0,height=1000,scrollbars=1,resizable=1, width=1500');Nwnd.focus(); </script>")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Counts rows whose search field (Session("SortField_CM"), Country by default) contains the
    ''' find text. On zero matches it alerts and rebinds the full list. Otherwise it binds the
    ''' filtered rows and keeps them in ViewState for later edit and cancel rebinds.
    ''' </summary>
    Protected Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        ' This will make the search for Country in the Database
        'in effect and return no. recs matching this criteria
        Dim MyCommand As OleDbCommand = Nothing
        Try

            Dim myDataTable As New DataTable
            Dim iNo As Integer
            Dim ls_Searchfor As String
            Dim strSubSQL As String = String.Empty
            Dim strMainSQL As String = String.Empty
            Dim strSQL As String = String.Empty

            ' The field name is put into the SQL as is, so the session value must be a real column
            ' of CurrencyMultiplier.
            If Session("SortField_CM") = "" Then
                Session("SortField_CM") = "Country"
            End If

            'Checks the textbox that searchstring is entered
            If txtFind.Text <> "" Then
                'Actsearch has the code....the SQL statement required for the
                'search asked for.......
                strSubSQL = " WHERE (" & Session("SortField_CM") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
            Else
                ' An empty find box gives no WHERE clause, so all rows are counted and later
                ' stored as the "search" table.
                strSubSQL = ""
            End If

            strMainSQL = "SELECT COUNT(*) FROM CurrencyMultiplier"

            ' The same text serves both the count and the filter, so the count matches the rows
            ' fetched below.
            MyCommand = New OleDbCommand((strMainSQL & strSubSQL), CType(Session("cnGlobal"), OleDbConnection))          'Counts the records returned

            If Not IsDBNull(MyCommand.ExecuteScalar()) Then   'If Number of records positive then continue....
                ' ExecuteScalar runs twice; the first call only tests for DBNull and the second
                ' supplies the count.
                iNo = MyCommand.ExecuteScalar()
                If iNo = 0 Then       ' if no record.....
                    MyCommand.Dispose()
                    gridCM.VirtualItemCount = iNo
                    If ls_Searchfor <> "" Then
                        txtFind.Text = ls_Searchfor
                    End If
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion,\n leave the search box blank and click on Find.'); </script>")
                    strSQL = "SELECT CurrencyID,Country,CurrentMultiplier, CurrencySymbol, DecimalChar, SeparatorChar, LastUpdated, CountryCode  " & _
                               "FROM CurrencyMultiplier"
                    strSQL = strSQL & " ORDER BY Country;"

                    myDataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 20, CInt(Session("MaximumRecords")), False)
                    ' Passing a table makes Bindgrid skip its own query and bind these rows at
                    ' page 0; no search table is stored, so edit and cancel go back to the
                    ' unfiltered list.
                    Call Bindgrid(0, myDataTable)
                    gridCM.SelectedIndex = -1
                    txtFind.Text = ""
                    ' Exit Sub inside Try still runs the Finally block, so SelectedIndex ends at 0
                    ' even though it was just set to -1.
                    Exit Sub
                Else
                    gridCM.VirtualItemCount = iNo
                    ' .......if number of recs returned not zero load data
                    strSQL = "SELECT CurrencyID,Country,CurrentMultiplier, CurrencySymbol, DecimalChar, SeparatorChar, LastUpdated, CountryCode  " & _
                                "FROM CurrencyMultiplier"
                    strSQL = strSQL & strSubSQL & " ORDER BY Country;"
                    ' A new search always starts at the first page, whatever page was shown
                    ' before.
                    gridCM.CurrentPageIndex = 0
                    myDataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, CInt(Session("MaximumRecords")), True)

                    ' The filtered table is kept in ViewState so edit and cancel postbacks can
                    ' rebind the same rows without running the search again.
                    ViewState("Search_Datatable") = myDataTable
                    gridCM.DataSource = myDataTable
                    gridCM.DataBind()
                    If ls_Searchfor <> "" Then
                        txtFind.Text = ls_Searchfor
                    End If
                End If
            Else
                If ls_Searchfor <> "" Then
                    txtFind.Text = ls_Searchfor
                End If
                ' A null count still sets a virtual count of 1 and shows the no-data alert,
                ' without rebinding.
                iNo = 1
                gridCM.VirtualItemCount = iNo

                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CurrencyMultiplier), "Alert Message", "<script language=Javascript> alert('Your search did not return any data.Please enter correct search value. \n To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

            gridCM.SelectedIndex = 0
        Catch ex As Exception
            Alert.Show(ex.Message.ToString, "alert")
        Finally
            ' Overall housekeeping - Dispose of the command object
            MyCommand.Dispose()
            ' Finally runs on every path, the early exit and exceptions included, so the selected
            ' index is reset to 0 each time.
            MyCommand = Nothing
            gridCM.SelectedIndex = 0
        End Try

    End Sub

    ''' <summary>
    ''' Both print controls share one routine; they are disabled by fp_ImplementCMSecurities when
    ''' the print right is missing.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport()
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Opens the "Currency" report through the shared report helper; any exception is shown as an
    ''' alert instead of ending the request.
    ''' </summary>
    Private Sub fp_PrintReport()
        'Create satelite form for report and dataset
        Try

            Call mdlGProc.gp_OpenReport("Currency", Session, Page, False, False)
        Catch ex As Exception
            Dim message As String = ex.Message.ToString
            Alert.Show(message, "alert")
        End Try

    End Sub

End Class
