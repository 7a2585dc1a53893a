' Saves project journal notes and handles the page's other control events. The first save of a new
' note inserts a row under a new GUID and sets a view-state flag, so the note is updated rather
' than inserted again on the next save. Refresh, filter and checkbox events call fp_refresh, and
' the view-by dropdown rebuilds its pickers through fp_FillProjectID. The file-link handlers open
' an attach popup, either for the grid's selected row or for the note this page last saved.
' fp_GetProjectSecurity sets the session flag that the project list queries read to decide whether
' to join on EmployeeControl.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page

    ' True once a new note is saved, so that its next save updates it. Kept in the page's view state, as each
    ' user's page has its own.
    Private Property fb_isNewUpdate As Boolean
        Get
            ' A missing key reads as False, so a page that has not yet saved a note starts in
            ' insert mode.
            Return ViewState("fb_isNewUpdate") IsNot Nothing AndAlso CBool(ViewState("fb_isNewUpdate"))
        End Get
        Set(ByVal value As Boolean)
            ViewState("fb_isNewUpdate") = value
        End Set
    End Property

    ''' <summary>
    ''' lb_update False inserts a new note. When lb_update is True, the view-state flag picks
    ''' between editing the grid's selected row and re-saving the note this page inserted. Any
    ''' exception goes back to the caller.
    ''' </summary>
    Private Sub fp_SaveRecord(Optional ByVal lb_update As Boolean = False)
        Dim ls_SQLString As String
        Dim ls_SelectedID As String
        Dim ls_OriginalID As String
        Dim ls_Date As String
        Try
            ls_SQLString = ""
            ls_SelectedID = String.Empty

            ' String.Concat with "" turns a missing jLinkID into an empty string, and single
            ' quotes are doubled so it can sit inside SQL literals.
            ls_OriginalID = Replace(String.Concat(Request.QueryString("jLinkID"), ""), "'", "''") & ""

            ' If any of the three parts still shows its placeholder, all three are reset to
            ' today's date, not just the part left unset.
            If cmbMonth.SelectedValue.Trim = "MM" Or cmbDay.SelectedValue.Trim = "DD" Or cmbYear.SelectedValue.Trim = "YYYY" Then
                cmbMonth.SelectedValue = Today.Month
                cmbDay.SelectedValue = Today.Day
                ' The year helper runs before the year's SelectedValue is set, while month and day
                ' are assigned directly.
                mdlGProc.gf_HandleMissingComboItem(cmbYear, Today.Year)
                cmbYear.SelectedValue = Today.Year
            End If

            Try
                ' If the parts cannot be converted, today's short date string is used, which CDate
                ' parses further down.
                ls_Date = mdlGProc.gf_ConvertDateToString(cmbDay.SelectedValue.Trim, cmbMonth.SelectedValue.Trim, cmbYear.SelectedValue.Trim)
            Catch ex As Exception
                ls_Date = Now.ToShortDateString
            End Try

            ' True means an update and False means a new row. In both cases the date in ls_Date is
            ' only written by the re-save and insert paths.
            If lb_update = True Then
                'Update operation
                If Not (fb_isNewUpdate) Then
                    'an existing record is being edited.
                    ls_SelectedID = String.Concat(grdProjectJournal.SelectedItem.Cells(1).Text, "")
                    ' This branch edits only the notes, the active flag and LastUpdated, taken
                    ' from the edit-panel controls.
                    ls_SQLString = String.Concat("UPDATE ProjectJournal SET Notes='", mdlGProc.gf_CleanString(txtJournalNotes.Text), "',")
                    ' CInt of a Boolean gives -1 for True and 0 for False, so a checked box stores
                    ' -1.
                    ls_SQLString = String.Concat(ls_SQLString, "Status=", CInt(chkEditJournalActive.Checked))

                    ' JET takes # date delimiters and a {guid {...}} literal. Other providers get
                    ' quoted strings, with the GUID wrapped in braces.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' LastUpdated is the server's local time converted to UTC before
                        ' formatting.
                        ls_SQLString = String.Concat(ls_SQLString, ", LastUpdated =#", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#")
                        ls_SQLString = String.Concat(ls_SQLString, " WHERE (JournalID = {guid {", ls_SelectedID, "}})")
                    Else
                        ls_SQLString = String.Concat(ls_SQLString, ", LastUpdated ='", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "'")
                        ls_SQLString = String.Concat(ls_SQLString, " WHERE (JournalID = '{", ls_SelectedID, "}')")
                    End If

                    mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLString)

                    'To navigate back to the newly added/updated record on clicking back button
                    ViewState("fo_NewlyAddedUpdatedID") = ls_SelectedID
                Else
                    'an existing record is being modified again.
                    ls_SQLString = String.Concat("UPDATE ProjectJournal Set Notes='", mdlGProc.gf_CleanString(txtNewJournalNote.Text), "',")
                    ' The re-save can change the project, journal type, date and status as well as
                    ' the notes, all read from the new-note panel.
                    ls_SQLString = String.Concat(ls_SQLString, " ProjectID='", Replace(txtProjID.Text.Trim, "'", "''"), "', ")
                    ' The journal type value is written unquoted, so it must be numeric.
                    ls_SQLString = String.Concat(ls_SQLString, " JType=", ddJournalType.SelectedValue, ", ")
                    ls_SQLString = String.Concat(ls_SQLString, "Status = ", CInt(chkNewJournalActive.Checked))

                    ' Here the provider test is for "SQL", so any provider other than SQL gets the
                    ' # date form in this branch.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQLString = String.Concat(ls_SQLString, ",JDate='", mdlGProc.MakeUSDATE(CDate(ls_Date), False), "'")
                        ls_SQLString = String.Concat(ls_SQLString, ", LastUpdated ='", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "'")
                    Else
                        ls_SQLString = String.Concat(ls_SQLString, ",JDate=#", mdlGProc.MakeUSDATE(CDate(ls_Date), False), "#")
                        ls_SQLString = String.Concat(ls_SQLString, ", LastUpdated =#", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#")
                    End If

                    ' A new session (signed in again) has no journal ID: the note is the one this page saved or opened.
                    If Session("ls_JournalID") Is Nothing Then Session("ls_JournalID") = ViewState("fo_NewlyAddedUpdatedID") & ""
                    ' With no LinkID, the row is matched by the journal ID kept in session. With a
                    ' LinkID, every note sharing that LinkID and journal type is updated, such as
                    ' the one-per-project rows that the joint branch inserts.
                    If ls_OriginalID.Trim = "" Then
                        If Not (Session("ls_JournalID") Is Nothing) Then
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ls_SQLString = String.Concat(ls_SQLString, " WHERE JournalID = {guid {", Session("ls_JournalID").ToString, "}}")
                            Else
                                ls_SQLString = String.Concat(ls_SQLString, " WHERE JournalID = '{", Session("ls_JournalID").ToString, "}'")
                            End If
                        End If
                    Else
                        ' ls_OriginalID has had its quotes doubled already, above.
                        ls_SQLString = String.Concat(ls_SQLString, " WHERE  LinkID='", ls_OriginalID, "' AND JType=")
                        ls_SQLString &= ddJournalType.SelectedValue
                    End If

                    mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQLString)

                    'To navigate back to the newly added/updated record on clicking back button
                    ViewState("fo_NewlyAddedUpdatedID") = Session("ls_JournalID").ToString
                End If
                mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Modify", txtProjectID.Text)
            Else
                'New insertion
                If txtProjID.Text.Trim = "" Then
                    ' The insert stops here and fb_isNewUpdate stays False, so the next save tries
                    ' the insert again.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "AlertMsg", "<script language=Javascript> alert('Please enter a " & Session("gs_Project_CusLabels_0") & " ID.')</script>")
                    Exit Sub
                End If

                ' The match ignores case after trimming. Each TransactionTable row whose
                ' TransactionInvNum equals the LinkID and whose PAYID is NULL gets its own note.
                If txtProjID.Text.Trim.ToUpper = "JOINT INV" Then
                    'Insert a new journal record for each of the Joint investor corresponding to a Joint Investment linked to its respective Joint Investor entry.
                    Dim LnkCmd As OleDbCommand

                    Dim LnkRs As OleDbDataReader

                    '-- Get then Load journals for each Joint Investment corresponding to the Joint Investor entry.
                    ls_SQLString = "SELECT ProjectID FROM TransactionTable WHERE TransactionInvNum='"
                    ' The LinkID from the query string serves as the transaction invoice number.
                    ls_SQLString &= ls_OriginalID
                    ls_SQLString &= "' AND (PAYID IS NULL)"

                    LnkCmd = New OleDbCommand
                    ' This second construction replaces the empty command built just above, and
                    ' only this one is executed.
                    LnkCmd = New OleDbCommand(ls_SQLString, CType(Session("CnGlobal"), OleDbConnection))
                    LnkRs = LnkCmd.ExecuteReader
                    ' Finally closes the reader and disposes the command even if one of the
                    ' inserts throws.
                    Try
                    While LnkRs.Read
                        ' Each project gets a new GUID, so the notes share only their LinkID.
                        ls_SelectedID = System.Guid.NewGuid().ToString()
                        ' txtProjID is overwritten with each row's ProjectID, so after the loop it
                        ' shows the last project read. A NULL ProjectID becomes "".
                        txtProjID.Text = LnkRs("ProjectID") & ""

                        ' The column order here must match the order in which the values are
                        ' appended below.
                        ls_SQLString = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        ls_SQLString &= "LinkID,LastUpdated) VALUES("

                        If UCase(Session("gs_DataProvider")) = "JET" Then
                            ls_SQLString = String.Concat(ls_SQLString, " {guid {", ls_SelectedID, "}},'")
                        Else
                            ls_SQLString = String.Concat(ls_SQLString, " '{", ls_SelectedID, "}','")
                        End If

                        ls_SQLString = String.Concat(ls_SQLString, Replace(txtProjID.Text.Trim, "'", "''"), "',")

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQLString = String.Concat(ls_SQLString, "'", mdlGProc.MakeUSDATE(CDate(ls_Date), False), "',")
                        Else
                            ls_SQLString = String.Concat(ls_SQLString, "#", mdlGProc.MakeUSDATE(CDate(ls_Date), False), "#,")
                        End If

                        ' The ? is the single OleDb positional parameter for EmployeeID. OleDb
                        ' binds by position, so the name given to AddWithValue is not used for
                        ' matching.
                        ls_SQLString = String.Concat(ls_SQLString, "?,'")
                        ' The note text passes through gf_CleanString before it is placed between
                        ' quotes.
                        ls_SQLString = String.Concat(ls_SQLString, mdlGProc.gf_CleanString(txtNewJournalNote.Text), "',")
                        ls_SQLString = String.Concat(ls_SQLString, CInt(chkNewJournalActive.Checked), ",")
                        ls_SQLString = String.Concat(ls_SQLString, ddJournalType.SelectedValue, ",'")
                        ls_SQLString = String.Concat(ls_SQLString, ls_OriginalID, "',")

                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ls_SQLString = String.Concat(ls_SQLString, "'", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "')")
                        Else
                            ls_SQLString = String.Concat(ls_SQLString, "#", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#)")
                        End If
                        Using lcmd_Insert As New OleDbCommand(ls_SQLString, CType(Session("cnGlobal"), OleDbConnection))
                            ' The employee ID comes from txtEmployee and fills the ? placeholder.
                            lcmd_Insert.Parameters.AddWithValue("@EmployeeID", txtEmployee.Text.Trim)
                            lcmd_Insert.ExecuteNonQuery()
                        End Using
                    End While
                    Finally
                        LnkRs.Close()
                        LnkCmd.Dispose()
                    End Try

                    Session("ls_JournalID") = "" 'empty jounalID as Fp_rfresh function is called after journal entry is made
                Else
                    ' The GUID is made here rather than by the database, so it can be kept in view
                    ' state and session for later re-saves and file links.
                    Dim ls_NewlyInsertedID As String = System.Guid.NewGuid().ToString()
                    ls_SQLString = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    ls_SQLString &= "LinkID,LastUpdated) VALUES("

                    ' This uses the same literal formats as the joint branch: a braced GUID for
                    ' JET and quoted values otherwise.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_SQLString = String.Concat(ls_SQLString, " {guid {", ls_NewlyInsertedID, "}},'")
                    Else
                        ls_SQLString = String.Concat(ls_SQLString, " '{", ls_NewlyInsertedID, "}','")
                    End If

                    ls_SQLString = String.Concat(ls_SQLString, Replace(txtProjID.Text.Trim, "'", "''"), "',")

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQLString = String.Concat(ls_SQLString, "'", mdlGProc.MakeUSDATE(CDate(ls_Date), False), "',")
                    Else
                        ls_SQLString = String.Concat(ls_SQLString, "#", mdlGProc.MakeUSDATE(CDate(ls_Date), False), "#,")
                    End If

                    ls_SQLString = String.Concat(ls_SQLString, "?,'")
                    ls_SQLString = String.Concat(ls_SQLString, mdlGProc.gf_CleanString(txtNewJournalNote.Text), "',")
                    ls_SQLString = String.Concat(ls_SQLString, CInt(chkNewJournalActive.Checked), ",")
                    ls_SQLString = String.Concat(ls_SQLString, ddJournalType.SelectedValue, ",'")
                    ls_SQLString = String.Concat(ls_SQLString, ls_OriginalID, "',")

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ls_SQLString = String.Concat(ls_SQLString, "'", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "')")
                    Else
                        ls_SQLString = String.Concat(ls_SQLString, "#", mdlGProc.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True), "#)")
                    End If
                    Using lcmd_Insert As New OleDbCommand(ls_SQLString, CType(Session("cnGlobal"), OleDbConnection))
                        lcmd_Insert.Parameters.AddWithValue("@EmployeeID", txtEmployee.Text.Trim)
                        lcmd_Insert.ExecuteNonQuery()
                    End Using

                    mdlGProc.WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "New", txtProjectID.Text)
                    ' Both stores hold the new ID. View state drives the attach popup, and session
                    ' drives the next re-save's WHERE clause.
                    ViewState("fo_NewlyAddedUpdatedID") = ls_NewlyInsertedID
                    Session("ls_JournalID") = ls_NewlyInsertedID
                End If
                ' This is set after both insert branches, including a joint insert that found no
                ' rows, so the next save always takes the update path.
                fb_isNewUpdate = True
            End If
        Catch ex As Exception
            ' The caller catches this and reports the failure through the window status bar.
            Throw ex
        End Try
    End Sub

    Protected Sub chkActiveJournals_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkActiveJournals.CheckedChanged
        fp_refresh(CType(sender, System.Web.UI.WebControls.CheckBox).ID.ToString)
    End Sub


    ''' <summary>
    ''' Both the project ID and the note text are required. The view-state flag then chooses between
    ''' an insert (first save) and an update (later saves).
    ''' </summary>
    Protected Sub cmdNewJournalSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewJournalSave.Click
        Try
            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.", "alert")
                Exit Sub
            End If

            If txtNewJournalNote.Text.Trim = "" Then
                Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If


            'Update journal
            If fb_isNewUpdate Then
                fp_SaveRecord(True)
            Else
                fp_SaveRecord(False)
            End If

            ' Linking files becomes possible only after a save has produced an ID for
            ' fp_AttachFileNew.
            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True

            ' Success and failure are both reported only through window.status, not with an alert.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch exp As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub


    ''' <summary>
    ''' This does the same as the image button's handler and is wired to the link-button version of
    ''' the save control.
    ''' </summary>
    Protected Sub lnkNewJournalSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNewJournalSave.Click
        Try
            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.", "alert")
                Exit Sub
            End If

            If txtNewJournalNote.Text.Trim = "" Then
                Alert.Show("Journal Note is required field", "alert")
                Exit Sub
            End If


            'Update journal
            If fb_isNewUpdate Then
                fp_SaveRecord(True)
            Else
                fp_SaveRecord(False)
            End If

            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True

            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch exp As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error Occurred while trying to save data';</script>")
        End Try
    End Sub

    Protected Sub chkNewJournalActive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkNewJournalActive.CheckedChanged
    End Sub

    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        ' An empty source string is passed, unlike the refresh buttons, which pass their own
        ' control ID.
        fp_refresh("")
        txtProjectID.Focus()
    End Sub


    Protected Sub ddJournalType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddJournalType.SelectedIndexChanged
    End Sub

    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged
        fp_refresh("")
        ddPeriod.Focus()
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_refresh(CType(sender, System.Web.UI.WebControls.ImageButton).ID.ToString)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_refresh(CType(sender, System.Web.UI.WebControls.LinkButton).ID.ToString)
    End Sub

    ''' <summary>
    ''' The flag starts as True. Only when security is on and the user is not SUPERVISOR can it
    ''' become anything else: for example, with 4 paid users it stays True, and with 5 or more it
    ''' comes from the security setting.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Session("giProject_SkipEmployeeControl") = True
        Try
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = mdlGProc.gf_GetSingleSecuritySetting(16, 14, 15)
                End If
            End If
        Catch ex As Exception
            ' If an error occurs, the flag is set to False, which makes the list queries add the
            ' EmployeeControl join.
            Session("giProject_SkipEmployeeControl") = False
        End Try
    End Sub

    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        fp_AttachFile()
    End Sub

    Protected Sub lnkLinkFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        fp_AttachFile()
    End Sub

    Private Sub fp_AttachFile()
        ' A SelectedIndex of -1 means no grid row is chosen, so a message is shown instead.
        If grdProjectJournal.SelectedIndex <> -1 Then
            Dim ls_FileAttach As String = ""

            'Following code moded for 3276
            ls_FileAttach = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & grdProjectJournal.SelectedItem.Cells(1).Text
            ls_FileAttach = ls_FileAttach & "&Type=" & 17 & "'"
            ' No popup script is registered when the cell is empty.
            If grdProjectJournal.SelectedItem.Cells(1).Text <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "MyWin", ls_FileAttach & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
        End If
    End Sub

    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        ' The ID box is cleared, because an ID chosen for one view-by type does not apply to
        ' another.
        txtProjectID.Text = ""

        ' Index 8 swaps the single-ID box and picker for the multi-ID panel. This matches the
        ' toggle that fp_GetLastUserInfo applies when restoring settings.
        If ddViewBy.SelectedIndex = 8 Then
            PanList.Visible = True
            txtProjectID.Visible = False
            lstProjID.Visible = False
            txtMultiProjectIDS.Text = ""
            txtMultiProjectIDS.Focus()
        Else
            PanList.Visible = False
            txtProjectID.Visible = True
            lstProjID.Visible = True
            txtProjectID.Focus()
        End If
        ' This rebuilds the picker URLs and session tables for the newly chosen view-by type.
        fp_FillProjectID()

    End Sub

    Protected Sub chkShowChildProjectNotes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowChildProjectNotes.CheckedChanged
        fp_refresh("")
    End Sub

    Private Sub fp_AttachFileNew()
        ' This uses the ID saved by fp_SaveRecord rather than the grid selection, so it links
        ' files to the note just saved from the new-note panel.
        If ViewState("fo_NewlyAddedUpdatedID") <> Nothing Then
            Dim ls_FileAttach As String = ""

            ls_FileAttach = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & ViewState("fo_NewlyAddedUpdatedID").ToString
            ls_FileAttach = ls_FileAttach & "&Type=" & 17 & "'"
            ' An empty stored ID, as left after a joint insert, opens no popup.
            If ViewState("fo_NewlyAddedUpdatedID").ToString <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "MyWin", ls_FileAttach & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        Else
            Alert.Show("Please save the note prior to linking files", "alert")
        End If
    End Sub

    Protected Sub lnkNewLinkFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNewLinkFile.Click
        fp_AttachFileNew()
    End Sub

    Protected Sub cmdNewLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewLinkFile.Click
        fp_AttachFileNew()
    End Sub

    Protected Sub txtProjID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProjID.TextChanged
        ' Only focus is restored here. The value is read when the note is saved.
        txtProjID.Focus()
    End Sub

End Class
