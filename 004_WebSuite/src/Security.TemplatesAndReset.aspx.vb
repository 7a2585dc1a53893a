' Handles the security page's profile templates and resets. fp_UpdateTemplate turns the two grids'
' checkboxes into pipe-separated 1/0 strings and writes them to EmpSecurityTemplate for the
' selected module and for ModuleID 0. When something changed, it puts a summary in
' Session("Security_UpdateValues"). fp_SaveTemplate, fp_SaveUpdateTemplate and btnYes_Click read
' that value to decide whether to register the client-side UpdateEmployeeSecurity call. fp_ReSet
' writes default settings for every module, fp_GetSecurity turns module 28 settings into session
' permission flags, and the list handler reloads fs_Settings and rebuilds the module grid.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class Security
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Passed with GS_SEC_MODULE_NAMES and fs_Settings to fp_CreateleftGrid whenever the list
    ''' selection changes.
    ''' </summary>
    Dim GS_SEC_MODULE_IDS As String '1|2|3| of Modules
    Dim GS_SEC_MODULE_NAMES As String 'Module1|Module2|Module3 of ModuleNames
    ''' <summary>
    ''' setSettings reads the "Security" table of this set, so each row must carry ModuleID,
    ''' EmployeeID and Settings columns.
    ''' </summary>
    Dim f_dsSecurity As DataSet

    Protected WithEvents btnReportSecurity As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkReportSecurity As System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' The save and reset buttons follow Session("AllowUpdate_Sec") as set in fp_GetSecurity and in
    ''' the list handler.
    ''' </summary>
    Protected WithEvents btnSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnReset As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkReset As System.Web.UI.WebControls.LinkButton
    Protected WithEvents mainDiv As System.Web.UI.WebControls.Panel
    Protected WithEvents lblEmployee As System.Web.UI.WebControls.Label
    Protected WithEvents ddShowList As System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmdChange As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkChange As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkSelect As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlTemplateName As System.Web.UI.WebControls.Panel
    Protected WithEvents txtTemplateName As System.Web.UI.WebControls.TextBox
    Protected WithEvents conformationPanel As System.Web.UI.WebControls.Panel
#Region "UPDATE TEMPLATE PROCESS"
    ''' <summary>
    ''' Saves the grids under the setting name pID in two passes: first the right grid for the
    ''' selected module, then the module on/off flags under ModuleID 0. Each write becomes a record
    ''' of module, settings and name joined by Chr(254), and records are joined by Chr(251). The
    ''' summary reaches the session only if either pass detects a change, and any exception clears
    ''' it and shows an alert.
    ''' </summary>
    Private Sub fp_UpdateTemplate(ByVal pID As String)
        Dim lb_hasTemplateChanged As Boolean = False
        Dim ls_UpdatesSettings As String = ""
        Dim ls_UpdatesSettingsAllTbl As String = ""
        Try
            Dim nRowCount As Short
            Dim ChkEmployee As CheckBox
            ' SelectedIndex -1 means no module row is selected, so only the ModuleID 0 row is
            ' written.
            If GrdModule.SelectedIndex <> -1 Then
                'AFTER CHECKING THAT SECURITY HAS BEEN CHANGED OR NOT, UPDATE ONLY SECURITY RIGHT GRID OF SELECTED MODULE
                For nRowCount = 0 To grdAccessName.Rows.Count - 1
                    ' Rows without CheckBox2 add nothing, so string positions count only rows that
                    ' have the box; checked, unchecked, checked gives "1|0|1|".
                    ChkEmployee = CType(grdAccessName.Rows(nRowCount).FindControl("CheckBox2"), CheckBox)
                    If ChkEmployee IsNot Nothing Then
                        If ChkEmployee.Checked = True Then

                            'TO HIDE OPEN LINKS FROM USER WHOSE USERID IS NOT SUPERVISOR
                            'CARE IS TAKEN TO KEEP THE OPEN LINKS SECURITY AS OFF WHICH IS STORED IN DATABASE
                            If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" And GrdModule.SelectedIndex = 27 And nRowCount = 3 Then
                                ' For a non-supervisor, the fourth row of the module at grid index
                                ' 27 is stored as 0 even when it is ticked.
                                ls_UpdatesSettings = ls_UpdatesSettings & "0" & "|"
                            Else
                                ls_UpdatesSettings = ls_UpdatesSettings & "1" & "|"
                            End If

                        Else
                            ls_UpdatesSettings = ls_UpdatesSettings & "0" & "|"
                        End If
                    End If
                Next
                ViewState("lsChangedSettingsrightgrd") = ls_UpdatesSettings
                'The template counts as changed only if both the current and the previous settings of the right grid are present and they differ
                If Not (Not (CBool(ViewState("lsChangedSettingsrightgrd") <> "" And ViewState("lsPrevSettingsRightGrid") <> "")) OrElse Not (CBool(ViewState("lsChangedSettingsrightgrd") <> ViewState("lsPrevSettingsRightGrid")))) Then
                    lb_hasTemplateChanged = True
                End If
                If Not (ls_UpdatesSettings = "") Then
                    f_sSQl = "UPDATE EmpSecurityTemplate SET Settings='" & ls_UpdatesSettings & "' "
                    ' SQL providers get a quoted ISO text date, and other providers get the
                    ' unquoted number from gf_GetDecimalDate; both are taken from the current time
                    ' converted to UTC.
                    If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If
                    ' The module ID comes from cell 1 of the selected row. Single quotes in pID
                    ' are doubled so the name stays inside its SQL literal.
                    f_sSQl = f_sSQl & " WHERE ModuleID =" & GrdModule.SelectedItem.Cells(1).Text & "  AND SettingName ='" & Replace(pID, "'", "''") & "';"
                    gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)
                End If
                ls_UpdatesSettingsAllTbl = GrdModule.SelectedItem.Cells(1).Text & Chr(254) & ls_UpdatesSettings & Chr(254) & pID
            End If
            ' This pass runs whenever the grid exists, whether or not a module is selected.
            If Not GrdModule Is Nothing Then
                Dim dtAccess As New DataTable()
                Dim NewRowAccess As DataRow
                Dim s_access As String = ""
                Dim i_Grdcount As Short
                Dim i_loop As Integer

                ' One row per module that has CheckBox1, holding ID (cell 1), name (cell 3) and
                ' its checked state; the strings "True" and "False" are converted by the Boolean
                ' column.
                dtAccess.Columns.Add("MODID", Type.GetType("System.String"))
                dtAccess.Columns.Add("MODNAME", Type.GetType("System.String"))
                dtAccess.Columns.Add("Rights", Type.GetType("System.Boolean"))
                Dim chkBoxMod As CheckBox
                dtAccess.Rows.Clear()

                For i_Grdcount = 0 To GrdModule.Items.Count - 1
                    chkBoxMod = CType(GrdModule.Items(i_Grdcount).FindControl("CheckBox1"), CheckBox)
                    If chkBoxMod IsNot Nothing Then
                        If chkBoxMod.Checked = True Then
                            NewRowAccess = dtAccess.NewRow()
                            NewRowAccess.Item(0) = GrdModule.Items(i_Grdcount).Cells(1).Text
                            NewRowAccess.Item(1) = GrdModule.Items(i_Grdcount).Cells(3).Text
                            NewRowAccess.Item(2) = "True"
                            dtAccess.Rows.Add(NewRowAccess)
                        Else
                            NewRowAccess = dtAccess.NewRow()
                            NewRowAccess.Item(0) = GrdModule.Items(i_Grdcount).Cells(1).Text
                            NewRowAccess.Item(1) = GrdModule.Items(i_Grdcount).Cells(3).Text
                            NewRowAccess.Item(2) = "False"
                            dtAccess.Rows.Add(NewRowAccess)
                        End If
                    End If
                Next

                ' Flags are emitted in ID order 1 to f_DV.Count, not grid order; an ID with no row
                ' adds no entry, so every later flag moves one position left.
                For i_loop = 1 To f_DV.Count
                    ' search for the rights for a perticular module (eg 1 = first module) in every iteration
                    Dim rowDV() As DataRow = dtAccess.Select("MODID= '" & i_loop & "'")
                    If rowDV.Length > 0 Then
                        ' The Boolean is read into a String ("True"/"False") and CBool turns it
                        ' back before choosing "1|" or "0|".
                        s_access = rowDV(0).Item("Rights")

                        If (CBool(s_access)) Then fs_DataViewString = fs_DataViewString & "1|" Else fs_DataViewString = fs_DataViewString & "0|"

                    End If
                Next i_loop

                fs_pSettings = fs_DataViewString

                ' Modules beyond the end of the grid are padded as on ("1|") until the new
                ' string is at least as long as the stored one. Each pass adds two characters.
                If fs_pSettings.Length < fs_Settings.Length Then  ' shd show, as the grid ends, all else on
                    ' Example: stored "1|0|1|1|" (8 characters) and new "0|1|" (4) become
                    ' "0|1|1|1|" after two passes.
                    While fs_pSettings.Length < fs_Settings.Length
                        fs_pSettings = fs_pSettings & "1|"
                    End While
                End If
                ' Both strings are trimmed, so only differences in flags or length count as a
                ' change to the module list.
                If Not (fs_Settings.Trim = fs_pSettings.Trim) Then
                    ' Security module has changed
                    lb_hasTemplateChanged = True
                End If
                ' Puts the password field and bit pattern back in front, so the ModuleID 0 row
                ' keeps the layout password|pattern|flags.
                fs_pSettings = fs_Pwd & "|" & fs_SecurityBitPattern & "|" & fs_pSettings

                f_sSQl = "UPDATE EmpSecurityTemplate SET Settings='" & fs_pSettings & "'"
                If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                Else
                    f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                End If
                ' ModuleID 0 is the row that holds the password, the bit pattern and the
                ' per-module on/off flags.
                f_sSQl = f_sSQl & " WHERE ModuleID=0  AND SettingName='" & Replace(pID, "'", "''") & "';"
                gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)
                ' With no module selected, the summary starts directly with the ModuleID 0 record
                ' and has no Chr(251) separator.
                If ls_UpdatesSettingsAllTbl <> "" Then
                    ls_UpdatesSettingsAllTbl = ls_UpdatesSettingsAllTbl & Chr(251) & "0" & Chr(254) & fs_pSettings & Chr(254) & pID
                Else
                    ls_UpdatesSettingsAllTbl = ls_UpdatesSettingsAllTbl & "0" & Chr(254) & fs_pSettings & Chr(254) & pID
                End If

            End If

            ' The session value is only set when something changed, and is cleared here only on an error.
            ' Callers test it for Nothing to decide whether to offer the employee update.
            If lb_hasTemplateChanged AndAlso ls_UpdatesSettingsAllTbl <> "" Then
                Session("Security_UpdateValues") = ls_UpdatesSettingsAllTbl
            End If

        Catch ex As Exception
            Session("Security_UpdateValues") = Nothing
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('ERROR.'); </script>")
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Creates a template named in txtTemplateName by copying each module's current settings for
    ''' the employee in txtEmployee, then applies the grid edits through fp_UpdateTemplate. The rows
    ''' are inserted first so that the UPDATE statements there find rows to change.
    ''' </summary>
    Private Sub fp_SaveTemplate()
        Dim odbcCmd As New OleDbCommand
        Dim dbTempRs As OleDbDataReader = Nothing
        Dim cnSecurity As New OleDbConnection
        Dim ls_SQL As String
        Dim ls_GetSettingString As String
        odbcCmd.Connection = Session("cnGlobal")
        Try
            ' The distinct module IDs drive the loop, so a template row is created only for
            ' modules present in SecurityTable.
            ls_SQL = "SELECT DISTINCT ModuleId FROM SecurityTable;"
            odbcCmd.CommandText = ls_SQL
            dbTempRs = odbcCmd.ExecuteReader()
            ls_SQL = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate"
            Dim adapter As OleDbDataAdapter
            adapter = New OleDbDataAdapter(ls_SQL, CType(Session("CnGlobal"), OleDbConnection))
            Dim CmdBuilder As OleDbCommandBuilder
            Dim dtTable As DataTable
            dtTable = New DataTable()
            ' The builder derives the INSERT command that adapter.Update uses for the rows added
            ' below.
            CmdBuilder = New OleDbCommandBuilder(adapter)
            adapter.Fill(dtTable)
            Dim RowSecurity As DataRow
            While dbTempRs.Read()
                ls_GetSettingString = gf_GetSecuritySettings(dbTempRs.Item("ModuleID"), txtEmployee.Text.Trim, Session("CnGlobal"), False, True)
                ' An empty settings string means nothing to copy for that module, so no row is
                ' added for it.
                If ls_GetSettingString = "" Then
                    Continue While
                End If
                RowSecurity = dtTable.NewRow()
                ' Columns are filled by position: module ID, template name, copied settings and
                ' the current UTC time.
                RowSecurity.Item(0) = dbTempRs.Item("ModuleID")
                RowSecurity.Item(1) = txtTemplateName.Text.Trim()
                RowSecurity.Item(2) = ls_GetSettingString
                RowSecurity.Item(3) = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dtTable.Rows.Add(RowSecurity)
            End While
            adapter.Update(dtTable)
        Catch objException As Exception
            ' The error is rethrown, and the Finally block still closes the reader;
            ' fp_UpdateTemplate is not reached when the copy fails.
            Throw
        Finally
            If dbTempRs IsNot Nothing Then dbTempRs.Close()
        End Try
        fp_UpdateTemplate(txtTemplateName.Text.Trim())
        If Not Session("Security_UpdateValues") Is Nothing Then
            ' The employee ID becomes a last Chr(254) field of the summary; JavaScriptStringEncode
            ' keeps quotes in the name inside the script literal.
            Session("Security_UpdateValues") += Chr(254) & txtEmployee.Text.Trim
            Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('SAVE_UPDATE','" & HttpUtility.JavaScriptStringEncode(txtEmployee.Text) & "'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' A blank name does nothing. A built-in profile name, compared upper-cased and trimmed, opens
    ''' the template-name panel and disables the main area so a new name can be entered. Any other
    ''' name updates the template of that name in place.
    ''' </summary>
    Protected Sub fp_SaveUpdateTemplate()
        Dim ls_UserID As String = txtEmployee.Text.ToUpper.Trim
        If ls_UserID = "" Then
            Return
        ElseIf ls_UserID = "BILLING ONLY" OrElse ls_UserID = "DEFAULT" OrElse ls_UserID = "FULL ACCESS" OrElse ls_UserID = "MANAGER LEVEL ACCESS" OrElse ls_UserID = "PRINCIPAL" OrElse ls_UserID = "TIME AND EXPENSE ONLY" OrElse ls_UserID = "TIME ENTRY ONLY" OrElse ls_UserID = "BILLING AND AP" Then
            pnlTemplateName.Visible = True
            pnlTemplateName.Style.Add("top", "250px")
            mainDiv.Enabled = False
        Else
            fp_UpdateTemplate(txtEmployee.Text.Trim)
            If Not Session("Security_UpdateValues") Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('UPDATE','" & HttpUtility.JavaScriptStringEncode(txtEmployee.Text) & "'); </script>")
            End If
        End If
    End Sub
#End Region

#Region " Reset "
    ''' <summary>
    ''' Writes each row of the "Security" table back through gf_setSecuritySettings. For ModuleID 0,
    ''' the first field is encrypted only when it matches txtPassword, ignoring case; otherwise it
    ''' is written unchanged. A Settings value with no "|" makes Substring throw.
    ''' </summary>
    Private Sub setSettings()

        Dim str_localform As String = String.Empty
        Dim str_Settings As String = String.Empty
        Dim i As Integer
        gp_cnGlobal(True)
        For i = 0 To f_dsSecurity.Tables("Security").Rows.Count - 1


            With f_dsSecurity.Tables("Security")
                str_Settings = (.Rows(i).Item("Settings"))

                If .Rows(i).Item("ModuleID") = 0 Then
                    Dim str_1 As String = str_Settings.Substring(0, str_Settings.IndexOf("|"))
                    If str_1.ToUpper = txtPassword.Text.ToUpper Then
                        str_1 = DoEncrypt(str_1)
                    End If
                    ' The second Substring keeps the pipe itself: "abc|1|0|" becomes the encrypted
                    ' "abc" followed by "|1|0|".
                    str_Settings = str_1 & str_Settings.Substring(str_Settings.IndexOf("|"))
                End If
                gf_setSecuritySettings(.Rows(i).Item("ModuleID"), .Rows(i).Item("EmployeeID"), str_Settings, str_localform)
            End With
        Next


    End Sub

    ''' <summary>
    ''' Writes default settings for the employee in txtEmployee, then resets the employee's EmpNSS
    ''' to 'Default' and clears the password boxes. The loop bound is inclusive, so a grid of 3
    ''' items writes modules 0 through 3.
    ''' </summary>
    Sub fp_ReSet()

        If txtEmployee.Text.ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If
        Dim s_settings As String = ""
        Dim i_iteration As Short
        For i_iteration = 0 To GrdModule.Items.Count
            ' In every iteration call gf_getDefaultSecuritySettings with different i_iteration ( 0, 1, 2, ...)
            If txtEmployee.Text.Trim = "SUPERVISOR" Then
                s_settings = gf_getDefaultSecuritySettings("", "S", i_iteration)
            Else
                ' Non-supervisors get the "H" defaults, and module 0 also gets the encrypted
                ' employee ID prepended as its password field.
                s_settings = gf_getDefaultSecuritySettings("", "H", i_iteration)
                If i_iteration = 0 Then
                    s_settings = DoEncrypt(txtEmployee.Text.Trim) & s_settings
                End If
            End If
            gf_setSecuritySettings((i_iteration), txtEmployee.Text, s_settings, "")
        Next


        'Customer not seeing his saved security settings.
        '---------------START ---------
        f_sSQl = "UPDATE Employee SET EmpNSS= 'Default' "
        ' The update also stamps LastUpdated, in the same provider-dependent format used for the
        ' templates.
        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            f_sSQl = f_sSQl & ",LastUpdated = '" & gf_ConvertDateToISOFormat(TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
        Else
            f_sSQl = f_sSQl & ",LastUpdated = " & gf_GetDecimalDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
        End If
        ' EmployeeID is matched upper-cased and trimmed, with quotes doubled.
        f_sSQl = f_sSQl & " WHERE EmployeeID='" & Replace(txtEmployee.Text.Trim.ToUpper, "'", "''") & "';"
        gf_ExecuteQuery(Session("cnGlobal"), f_sSQl)
        '---------------END ---------

        txtPassword.Text = ""
        txtReType.Text = ""
    End Sub

    ''' <summary>
    ''' Starts with all five session flags True and every byte 1, so security off or a SUPERVISOR
    ''' user keeps full rights. Otherwise module 28 settings for UID are read and each flag digit
    ''' can clear one right; example "1|0|1|1|0|" gives bytes 1,0,1,1,0, which denies update and
    ''' self-only.
    ''' </summary>
    Private Sub fp_GetSecurity(ByVal UID As String)
        Dim intIndex As Short
        Dim intCounter As Short
        Dim bytSettings(5) As Byte
        Dim strSec As String


        For intCounter = 0 To CShort(bytSettings.Length - 1)
            bytSettings(intCounter) = CType("1", Byte)
        Next intCounter

        Session("AllowRead_Sec") = True
        Session("AllowUpdate_Sec") = True
        Session("AllowChangePwd_Sec") = True
        Session("AllowTurnSecOnOff_Sec") = True
        Session("AllowForSelfOnly_Sec") = True

        Try
            If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then

                strSec = gf_GetSecuritySettings(28, UID, Session("cnGlobal"), True, False)

                '29.11.2007  Purpose REMOVE PROBLEM OF BLANK MODULE SECURITY IN CASE OF SELF ONLY CHECK
                strSec = strSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") 'For adding new entries between two "|"

                ' Mid from position 2 with length minus 2 drops both the leading and the trailing
                ' character: "|1|0|" becomes "1|0".
                If Left(strSec, 1) = "|" Then strSec = Mid(strSec, 2, strSec.Length - 2)

                ' Flag digits sit at every even index, so each pass of Step 2 fills the next byte.
                For intCounter = 0 To CShort(Len(Trim(strSec)) - 1) Step 2
                    Try
                        ' Pre-setting 1 means a non-digit character keeps the right enabled. An
                        ' index past 5 throws here and below, and both errors are swallowed, so
                        ' extra fields are ignored.
                        bytSettings(intIndex) = CType("1", Byte)
                    Catch

                    End Try
                    Try
                        bytSettings(intIndex) = CType(strSec.Substring(intCounter, 1), Byte)
                    Catch

                    End Try

                    intIndex += 1
                Next intCounter

                If bytSettings(0) = 0 Then Session("AllowRead_Sec") = False
                If Session("AllowRead_Sec") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    ' Response.End raises ThreadAbortException; the Catch below sets
                    ' AllowUpdate_Sec to False before the abort continues.
                    Response.End()
                End If

                If bytSettings(1) = 0 Then Session("AllowUpdate_Sec") = False
                If bytSettings(2) = 0 Then Session("AllowChangePwd_Sec") = False
                If bytSettings(3) = 0 Then Session("AllowTurnSecOnOff_Sec") = False
                If bytSettings(4) = 0 Then Session("AllowForSelfOnly_Sec") = False

            End If
        Catch ex As Exception
            ' Any failure while reading or parsing disables update, while flags already cleared
            ' stay as they were.
            Session("AllowUpdate_Sec") = False
        End Try

        lnkSave.Enabled = Session("AllowUpdate_Sec")
        btnSave.Enabled = Session("AllowUpdate_Sec")


        btnReset.Enabled = Session("AllowUpdate_Sec")
        lnkReset.Enabled = Session("AllowUpdate_Sec")

    End Sub
#End Region


    ''' <summary>
    ''' "Security Profiles" switches to profile mode on "Full Access" and disables the password,
    ''' reset and report controls. Any other choice shows the current user with permission-driven
    ''' controls. Both paths then reload the ModuleID 0 settings, split them into fs_Pwd, the flags
    ''' and, for SUPERVISOR, the bit pattern, and rebuild the module grid.
    ''' </summary>
    Private Sub ddShowList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddShowList.SelectedIndexChanged


        If ddShowList.SelectedValue = "Security Profiles" Then

            lblEmployee.Text = "Profiles:"
            txtEmployee.Text = "Full Access"

            txtPassword.Enabled = False
            txtReType.Enabled = False
            cmdChange.Enabled = False
            lnkChange.Enabled = False
            btnReset.Enabled = False
            lnkReset.Enabled = False

            btnReportSecurity.Enabled = False
            lnkReportSecurity.Enabled = False
            GrdModule.Enabled = True
            grdAccessName.Enabled = True
            chkSelect.Enabled = True

        Else

            lblEmployee.Text = ddShowList.SelectedItem.Text & ":"
            txtEmployee.Text = Session("gs_UserID")
            txtPassword.Enabled = True
            txtReType.Enabled = True


            cmdChange.Enabled = Session("AllowChangePwd_Sec")
            lnkChange.Enabled = Session("AllowChangePwd_Sec")

            btnReset.Enabled = Session("AllowUpdate_Sec")
            lnkReset.Enabled = Session("AllowUpdate_Sec")

            btnReportSecurity.Enabled = True
            lnkReportSecurity.Enabled = True

        End If


        If ddShowList.SelectedValue = "Security Profiles" Then
            fs_Settings = gf_GetSecuritySettings(0, txtEmployee.Text.Trim, Session("cnGlobal"), False, True)
        Else
            fs_Settings = gf_GetSecuritySettings(0, txtEmployee.Text.Trim, Session("cnGlobal"), False, False)
        End If

        ' Removing the space between two "||" s if there is any like this "| |" dated: 13.08.08
        fs_Settings = fs_Settings.Replace("||", "|1|").Replace("| |", "|1|").Replace("|  |", "|1|")
        ' With an empty string, fs_Pwd keeps its previous value.
        If fs_Settings <> "" Then
            fs_Pwd = fs_Settings.Substring(0, fs_Settings.IndexOf("|"))
        End If

        If Not (txtEmployee.Text.ToUpper = "SUPERVISOR") Then
            fs_Settings = fs_Settings.Remove(0, fs_Settings.IndexOf("|") + 1)
            If Val(HiddenField1.Value) <> 1 Then
                chkSecurity.Checked = Not (fs_Settings.IndexOf(0) = 0)
            End If
            fs_Settings = fs_Settings.Remove(0, fs_Settings.IndexOf("|") + 1)
            ' Example: "pw|1|0|1|" becomes "1|0|1|" after the first Remove, "0|1|" after the
            ' second, and "1|0|1|" after the Insert, so the first module flag is always 1.
            fs_Settings = fs_Settings.Insert(0, "1|")
        Else
            ' The pattern is the single character after the first pipe: "pw|1|0|1|" gives "pw|1",
            ' then "1", and removing five characters leaves "0|1|" with no "1|" prefix.
            fs_SecurityBitPattern = fs_Settings.Substring(0, fs_Settings.IndexOf("|") + 2)
            fs_SecurityBitPattern = fs_SecurityBitPattern.Substring(fs_SecurityBitPattern.IndexOf("|") + 1)
            fs_Settings = fs_Settings.Remove(0, fs_Settings.IndexOf("|") + 3)
        End If


        ' to put GS_SEC_* variables in the grid
        fp_CreateleftGrid(GS_SEC_MODULE_IDS, GS_SEC_MODULE_NAMES, fs_Settings)

        ' When f_DV is Nothing, the grid keeps its previous data and selection.
        If Not (f_DV Is Nothing) Then
            GrdModule.DataSource = f_DV
            GrdModule.DataBind()
            ' Selecting the first module gives fp_UpdateTemplate's right-grid pass a selection to
            ' work on.
            GrdModule.SelectedIndex = 0

        End If

        ' Reruns the employee text handler with null arguments so the rest of the page follows the
        ' new txtEmployee value.
        txtEmployee_TextChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Updates the profile named in hddChangeUserSecurity. If it changed, other employees with that
    ''' profile are counted, excluding the one shown, and the client is asked whether to update
    ''' them; an empty message is sent when there are none.
    ''' </summary>
    Protected Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click
        fp_UpdateTemplate(hddChangeUserSecurity.Value)
        If Not Session("Security_UpdateValues") Is Nothing Then
            Dim ln_EmployeeHasSimilarTemplate As Integer
            ln_EmployeeHasSimilarTemplate = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Employee WHERE EmployeeID <>'" & Replace(txtEmployee.Text.Trim, "'", "''") & "' AND EmpNSS='" & Replace(hddChangeUserSecurity.Value, "'", "''") & "';", Session("cnGlobal"), "")
            Session("Security_UpdateValues") += Chr(254) & txtEmployee.Text.Trim
            If ln_EmployeeHasSimilarTemplate > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE','System has detected that there are " & ln_EmployeeHasSimilarTemplate & " users who have the `" & HttpUtility.JavaScriptStringEncode(hddChangeUserSecurity.Value) & "` profile assigned. Would you like to update their security too?'); </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Security), "Call AJAX Function", "<script language=Javascript> UpdateEmployeeSecurity('UPDATE_EMPLOYEE_HAVING_SAME_TEMPLATE',''); </script>")
            End If
        End If
        ' Re-enables the main area through its style and hides the confirmation panel, whatever
        ' the outcome of the update.
        mainDiv.Style.Add("disabled", "false")
        conformationPanel.Style.Add("display", "none")
    End Sub

    Protected Sub btnNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNo.Click
        ' Declining saves through fp_Save(True) without touching the profile template.
        fp_Save(True)
        mainDiv.Style.Add("disabled", "false")
        conformationPanel.Style.Add("display", "none")
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel only hides the panel and leaves the main area's styles unchanged.
        conformationPanel.Style.Add("display", "none")
    End Sub


End Class
