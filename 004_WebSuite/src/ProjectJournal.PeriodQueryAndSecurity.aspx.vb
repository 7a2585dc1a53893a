' Supports the project-journal page in five ways: it saves the user's filter choices as one
' comma-separated settings string, positions the new-journal panel's controls, turns the chosen
' period into a from/to date pair, builds the SQL for the journal list, and loads one journal into
' the edit panel. It also reads the page's permissions into Session. fnGetQuery calls fp_SetDate,
' which leaves its dates in the class fields ls_tempdatefrom and ls_tempdateto, and then copies
' them. fp_fillControls lets fp_open_reader set fb_isNewUpdate. It then enables the save buttons
' from either the update or the add-new permission that fp_GetProjectJournalSecurity stores in
' Session.
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class ProjectJournal
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Stores eight comma-separated fields in this order: project ID text, journal type index,
    ''' period index, rows index, active flag, from date, to date and view-by index. Whatever reads
    ''' "ProjectJ_Settings" back must split them in this order.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings() ' this function to save user chosen display settings
        Try
            Dim UID As String = Session("gs_UserID").ToUpper()
            Dim SettingStr As String = txtProjectID.Text.Trim()
            SettingStr = SettingStr & "," & ddJournalType.SelectedIndex
            SettingStr = SettingStr & "," & ddPeriod.SelectedIndex
            SettingStr = SettingStr & "," & ddRows.SelectedIndex
            ' CInt of a Boolean in Visual Basic gives -1 when checked and 0 when unchecked, so the
            ' stored flag is "-1" or "0".
            SettingStr = SettingStr & "," & CInt(chkActiveJournals.Checked)
            ' The custom From/To drop-downs are saved whatever period is selected.
            Dim dtJournalFromDate As Date = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            Dim dtJournalToDate As Date = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            ' The dates are joined through Visual Basic's implicit Date-to-String conversion, so
            ' their text follows the current culture.
            SettingStr = SettingStr & "," & dtJournalFromDate
            SettingStr = SettingStr & "," & dtJournalToDate
            SettingStr = SettingStr & "," & ddViewBy.SelectedIndex
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ProjectJ_Settings", SettingStr, True, UID)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub fp_AllignControls()

        pnlNewProjJoornal.Width = Unit.Pixel(555)
        Panel1.Width = pnlNewProjJoornal.Width
        panel2.Width = Panel1.Width
        txtNewJournalNote.Width = panel2.Width

        cmdNewJournalHelp.Style.Item("left") = "424px"
        lnkNewJournalHelp.Style.Item("left") = cmdNewJournalHelp.Style.Item("left")

        ' Takes the number before "px" and adds 40. "424px".IndexOf("px") is 3, Mid gives "424",
        ' and the result is "464px"; the close button below gets "504px" the same way.
        cmdNewJournalSave.Style.Item("left") = CDbl(Mid(cmdNewJournalHelp.Style.Item("left"), 1, cmdNewJournalHelp.Style.Item("left").IndexOf("px"))) + 40 & "px"
        lnkNewJournalSave.Style.Item("left") = cmdNewJournalSave.Style.Item("left")

        cmdNewJournalClose.Style.Item("left") = CDbl(Mid(cmdNewJournalSave.Style.Item("left"), 1, cmdNewJournalSave.Style.Item("left").IndexOf("px"))) + 40 & "px"
        lnkNewJournalClose.Style.Item("left") = cmdNewJournalClose.Style.Item("left")

        chkNewJournalActive.Style.Item("left") = "490px"
    End Sub

    Private Sub fp_SetDate()
        Dim day_in_week As Short
        ' The from/to panel is hidden for every period except Custom, which shows it again.
        pnlFromTo.Visible = False
        ' Results go to the class fields ls_tempdatefrom and ls_tempdateto. A value matching no
        ' case leaves them as they were before the reformatting at the end.
        Select Case ddPeriod.SelectedValue.Trim
            Case "This Month"
                ls_tempdatefrom = Now.ToString

                ls_tempdateto = Now.ToString
                ' DateInterval.Day gives the day of the month, so this is the number of days since
                ' the first. For 17 March it is 16, so the from date becomes 1 March; one month
                ' later is 1 April, and one day back gives 31 March.
                day_in_week = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
                ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * day_in_week, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
            Case "Last Month"
                ' Steps back one month first. On 31 March, DateAdd gives the last day of February,
                ' and the same first-day and last-day steps then give 1 February to the end of
                ' February.
                ls_tempdatefrom = DateAdd(DateInterval.Month, -1, Now).ToString
                ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString
                day_in_week = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
                ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * day_in_week, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom))
                ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
            Case "As of Last Month"
                ' The open lower bound is written "Jan 01 1900" for SQL Server and "1/1/1900" for
                ' other providers.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_tempdatefrom = "Jan 01 1900"
                Else
                    ls_tempdatefrom = "1/1/1900"
                End If
                ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString
                ' The end bound is the last day of last month, as in the other screens' As of Last Month.
                day_in_week = Val(DatePart(DateInterval.Day, CDate(ls_tempdateto), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
                ls_tempdateto = DateAdd(DateInterval.Day, -1 * day_in_week, CDate(ls_tempdateto))
                ls_tempdateto = DateAdd(DateInterval.Month, 1, CDate(ls_tempdateto))
                ls_tempdateto = DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto))
            ' 1 January 1900 and 1 January 2099 are the widest bounds this method offers.
            Case "All"
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_tempdatefrom = "Jan 01 1900"
                    ls_tempdateto = "Jan 01 2099"
                Else
                    ls_tempdatefrom = "1/1/1900"
                    ls_tempdateto = "1/1/2099"
                End If
            Case "Custom"
                pnlFromTo.Visible = True
                ls_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
                ls_tempdateto = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
        End Select
        ' Both bounds pass through MakeUSDATE whichever case ran, including values left by an
        ' earlier call when no case matched.
        ls_tempdatefrom = MakeUSDATE(ls_tempdatefrom)
        ls_tempdateto = MakeUSDATE(ls_tempdateto)
    End Sub

    ''' <summary>
    ''' Setting SelectedValue to a value that is not in the list raises an exception, so each list
    ''' must already hold today's month, day and year.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)

        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    ''' <summary>
    ''' The query selects journals with their type description where ProjectID is in an inner
    ''' project subquery. That subquery is filtered by status, by the view-by criterion and, for
    ''' restricted users, by EmployeeControl. The outer query then adds the type join and the JDate
    ''' range, and each view-by case closes the inner subquery with its own ")".
    ''' </summary>
    Private Function fnGetQuery() As String
        Dim SQLstring As String
        ' These locals hide the class fields of the same names; fp_SetDate fills the fields, and
        ' their values are copied in after it runs.
        Dim ls_tempdatefrom As String
        Dim ls_tempdateto As String

        Dim StrTemp As String = "SELECT ProjectJournal.JournalID,jDate, EmployeeID,Notes"
        StrTemp += " ,LinkID,Status,ProjectJournal.LastUpdated,ProjectJournaltype.Description FROM ProjectJournal,ProjectJournaltype WHERE ProjectID "
        StrTemp += "IN(SELECT ProjectID FROM Project "
        ' The restriction applies only when employee control is not skipped, security is on and
        ' the user is not SUPERVISOR. It keeps projects whose ID appears in EmployeeControl as a
        ' ControlType 1 entry for this user.
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            StrTemp += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
            StrTemp += " ON Project.ProjectID = EC.ControlID "
        End If
        StrTemp += "WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "
        ' Indices 6 and 7 share the employee and employee-group filters of 2 and 3. User text has
        ' its single quotes doubled so that it stays inside the SQL string literal.
        Select Case ddViewBy.SelectedIndex
            Case 0  'Client ID
                StrTemp += "ClientID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
            Case 1  'GROUP ID
                StrTemp += "ClientID IN(SELECT ClientID FROM ClientGroup WHERE CGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            Case 2, 6   'EMPLOYEE
                StrTemp += "EmployeeID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
            Case 3, 7   'EMPLOYEE GROUP
                StrTemp += "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            Case 4      'Project ID
                StrTemp += "(ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
                If chkShowChildProjectNotes.Checked = True Then
                    ' Matches projects one, two and three levels below the given project; the last
                    ' ")" closes this IN, the next two close the ProjectID group and the outer project subquery.
                    StrTemp += " OR  ProjectID IN( "
                    StrTemp += "Select ProjectID  FROM Project  WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project  WHERE ParentProjectID IN (SELECT projectid "
                    StrTemp += "FROM Project   WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
                    StrTemp += " OR  ParentProjectID IN (SELECT ProjectID  FROM Project"
                    StrTemp += " WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                    StrTemp += " OR  ParentProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                    StrTemp += "))"
                Else
                    StrTemp += ")) "
                End If
            Case 5      'Project Group 
                StrTemp += "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail WHERE PGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
            Case 8      'Multi Projects
                Dim ls_projids As String = ""
                Dim inum As Integer = 0
                ' Collects, as a quoted list, the column-1 ID of each row whose chkSelect box is
                ' ticked.
                For i As Integer = 0 To gridProjectList.Items.Count - 1
                    Dim cb As CheckBox = CType(gridProjectList.Items(i).Cells(0).FindControl("chkSelect"), CheckBox)
                    If cb.Checked Then
                        ls_projids += "'" & gridProjectList.Items(i).Cells(1).Text.Trim.Replace("'", "''") & "', "
                        inum = inum + 1
                    End If
                Next
                ' Trims the trailing separator, so "'A', 'B', " becomes "'A', 'B'".
                If inum > 0 Then ls_projids = ls_projids.Substring(0, ls_projids.LastIndexOf(","))
                If inum = 0 Then
                    ' With nothing ticked the list is '', so IN('') finds only a project whose ID
                    ' is empty, and the count text is cleared.
                    ls_projids = "''"
                    txtMultiProjectIDS.Text = ""
                Else
                    txtMultiProjectIDS.Text = inum & " Item(s) Selected"
                    HiddenMultiProjectCountField.Value = inum
                End If

                StrTemp += "ProjectID IN(" & ls_projids & " )) "
        End Select
        ' This "(" is closed by the second ")" after the date range below, so the type join and
        ' the date test form one group.
        StrTemp += " AND (ProjectJournaltype.JType=ProjectJournal.jType"
        fp_SetDate()
        ls_tempdatefrom = Me.ls_tempdatefrom
        ls_tempdateto = Me.ls_tempdateto
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            SQLstring = StrTemp & " AND (ProjectJournal.JDate Between '" & ls_tempdatefrom & "' And '" & ls_tempdateto & "'))  "
        Else
            ' Non-SQL providers get #...# date literals, the Access/Jet form, while SQL Server
            ' gets quoted strings.
            SQLstring = StrTemp & " AND (ProjectJournal.JDate Between #" & ls_tempdatefrom & "# And #" & ls_tempdateto & "# )) "
        End If
        ' Added after all groups close, so it drops journals whose Status is 0 when only active
        ' journals are wanted.
        If chkActiveJournals.Checked = True Then SQLstring += " AND ProjectJournal.Status<> 0"
        fnGetQuery = SQLstring
    End Function

    ''' <summary>
    ''' Prepares the journal edit panel for a project, employee and LinkID. Jtype is converted to
    ''' Integer, so text that is not numeric raises an exception.
    ''' </summary>
    Private Sub fp_fillControls(ByVal ls_ProjectID As String, ByVal ls_EmployeeID As String, ByVal ls_linkID As String, ByVal Jtype As String)
        Dim li_Jtype As Integer = Jtype
        Dim SQLstring As String = String.Empty
        ls_linkID = Replace(ls_linkID, "'", "''")

        txtProjID.Text = ls_ProjectID
        txtProjID.Enabled = False
        lstNewProjID.Enabled = False
        txtEmployee.Text = ls_EmployeeID
        ' Cleared first so that the journal ID stays empty unless fp_open_reader finds a row.
        Session("ls_JournalID") = ""
        ' Types 1-3 and 5-9 load the journal with this LinkID and type, and fp_open_reader falls
        ' back to a new entry dated today when there is none. Type 4 always starts a new entry
        ' dated today without a query.
        Select Case li_Jtype
            Case 1
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=1"
                fp_open_reader(SQLstring)
            Case 2
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=2"
                fp_open_reader(SQLstring)
            Case 3
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=3"
                fp_open_reader(SQLstring)
            Case 4
                fb_isNewUpdate = False
                cmbDay.SelectedValue = Today.Day
                cmbMonth.SelectedValue = Today.Month
                gf_HandleMissingComboItem(cmbYear, Today.Year)
                cmbYear.SelectedValue = Today.Year
                fb_isNew = True
                fb_isNewUpdate = False
            Case 5
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=5"
                fp_open_reader(SQLstring)
            Case 6
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=6"
                fp_open_reader(SQLstring)
            Case 7
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=7"
                fp_open_reader(SQLstring)
            Case 8
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=8"
                fp_open_reader(SQLstring)
            Case 9
                SQLstring = "SELECT * FROM ProjectJournal Where LinkID='" & ls_linkID & "'"
                SQLstring = SQLstring & " AND jTYPE=9"
                fp_open_reader(SQLstring)
        End Select
        ' Assumes the journal-type list is ordered so that type n sits at index n-1; type 3
        ' selects index 2.
        ddJournalType.SelectedIndex = li_Jtype - 1
        ddJournalType.Enabled = False
        ' fb_isNewUpdate is True only after fp_open_reader found a row, and then save follows the
        ' update permission; otherwise it follows add-new. For a type matching no case, the flag
        ' keeps its earlier value.
        If fb_isNewUpdate = True Then
            cmdNewJournalSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowUpdate_ProjectJournal")
        Else
            cmdNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
        End If
    End Sub

    Private Sub fp_open_reader(ByVal strsql As String)
        Dim rstemp As OleDbDataReader
        Dim cmdtemp As OleDbCommand

        ' Runs on the connection kept in Session, which must already be open for ExecuteReader.
        cmdtemp = New OleDbCommand(strsql, Session("CnGlobal"))
        rstemp = cmdtemp.ExecuteReader

        Try
        ' Only the first matching row is used.
        If rstemp.HasRows Then
            rstemp.Read()
            ' Notes are turned into plain text with CRTF2Text, and Null or empty notes become "".
            txtNewJournalNote.Text = IIf((rstemp("Notes") & "") = "", "", CRTF2Text(rstemp("Notes") & ""))
            ' Any nonzero Status ticks the active box.
            chkNewJournalActive.Checked = Integer.Parse(rstemp("Status") & "") <> 0
            Dim dt As Date = rstemp("JDate") & ""
            cmbMonth.SelectedValue = dt.Month
            cmbDay.SelectedValue = dt.Day
            gf_HandleMissingComboItem(cmbYear, dt.Year)
            cmbYear.SelectedValue = dt.Year
            ' The ID is kept in both Session and ViewState. The link-file buttons are enabled only
            ' once a stored journal is loaded.
            Session("ls_JournalID") = rstemp("JournalID").ToString
            ViewState("fo_NewlyAddedUpdatedID") = rstemp("JournalID").ToString
            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True
            fb_isNewUpdate = True
            rstemp.Close()
        Else
            rstemp.Close()
            fb_isNewUpdate = False
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            gf_HandleMissingComboItem(cmbYear, Today.Year)
            cmbYear.SelectedValue = Today.Year
            fb_isNew = True
            fb_isNewUpdate = False
        End If
        Finally
            ' Closing again in Finally releases the reader even if filling a control throws.
            rstemp.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Fills five Session permission flags for this page from the settings string for security item
    ''' 42.
    ''' </summary>
    Private Sub fp_GetProjectJournalSecurity(ByVal UID As String)
        Dim icount As Short
        Dim AllowArray(5) As Byte
        Dim Secure As String
        Dim count As Short
        Try
            ' Every permission starts allowed, so with security off, or for SUPERVISOR, all five
            ' stay True.
            Session("AllowToUse_ProjectJournal") = True
            Session("AllowUpdate_ProjectJournal") = True
            Session("AllowDelete_ProjectJournal") = True
            Session("AllowAddNew_ProjectJournal") = True
            Session("AllowPrint_ProjectJournal") = True

            For count = 0 To UBound(AllowArray)
                ' The string "1" converts to Byte 1. Later comparisons with "0" are numeric, so a
                ' slot denies only when it equals 0.
                AllowArray(count) = "1"
            Next

            If Session("gb_SecurityOn") = True And Not UID.ToUpper = "SUPERVISOR" Then

                Secure = gf_GetSecuritySettings(42, UID, Session("cnGlobal"))
                ' Empty fields count as allowed. Replace skips overlapping matches, so runs of
                ' separators need several passes: "0|||1" becomes "0|1||1" and then "0|1|1|1".
                Secure = Secure.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(Secure, 1) = "|" Then
                    ' A leading "|" is taken to pair with a trailing one, and both are cut, so
                    ' "|1|0|1|" becomes "1|0|1".
                    Secure = Mid(Secure, 2, Secure.Length - 2)
                End If

                ' Reads every second character, so each flag must be one character with one
                ' separator between flags; flag n sits at position 2n.
                For count = 0 To Len(Trim(Secure)) - 1 Step 2
                    Try
                        ' The empty Catch blocks skip flags past index 5 without error. A
                        ' character that cannot convert to Byte leaves its slot at 1 (allowed).
                        AllowArray(icount) = "1"
                    Catch
                    End Try

                    Try
                        AllowArray(icount) = Secure.Substring(count, 1) 'since array starts with 0
                    Catch
                    End Try
                    icount = icount + 1
                Next

                ' Slot 0 is page access, and slots 1 (update), 2 (delete), 3 (print) and 4
                ' (add-new) follow below.
                If AllowArray(0) = "0" Then
                    Session("AllowToUse_ProjectJournal") = False
                End If

                If Session("AllowToUse_ProjectJournal") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    ' On the .NET Framework, Response.End raises ThreadAbortException, which the
                    ' Catch below also receives, so every flag is set False as the request ends.
                    Response.End()
                End If

                If AllowArray(1) = "0" Then
                    Session("AllowUpdate_ProjectJournal") = False
                End If

                If AllowArray(2) = "0" Then
                    Session("AllowDelete_ProjectJournal") = False
                End If

                If AllowArray(4) = "0" Then
                    Session("AllowAddNew_ProjectJournal") = False
                End If

                If AllowArray(3) = "0" Then
                    Session("AllowPrint_ProjectJournal") = False
                End If

            End If
        Catch ex As Exception
            ' Any failure, such as an error while reading the settings, denies all five
            ' permissions.
            Session("AllowToUse_ProjectJournal") = False
            Session("AllowUpdate_ProjectJournal") = False
            Session("AllowDelete_ProjectJournal") = False
            Session("AllowAddNew_ProjectJournal") = False
            Session("AllowPrint_ProjectJournal") = False
        End Try
    End Sub

End Class
