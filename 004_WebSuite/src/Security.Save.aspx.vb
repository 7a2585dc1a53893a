' Saves the security settings of the employee named in txtEmployee, and holds fields and controls
' shared by the page's other code. fp_Save first writes one string: either module 0 from the
' password boxes, or the selected module's rights from the right grid's CheckBox2 boxes. It then
' rebuilds module 0's per-module flags from the left grid's CheckBox1 boxes and pads them to the
' stored length. It marks the employee 'Custom' when the flags differ, and rewrites module 0 as
' password|bit pattern|flags. It relies on fs_Pwd, fs_SecurityBitPattern and fs_Settings having
' been filled by fp_LoadSettings earlier in the request, and ends by reloading them and rebinding
' the left grid.
#Region "Imports"
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Public Class Security
    Inherits System.Web.UI.Page
#Region " Web Form Designer Generated Code "

    Protected WithEvents txtEmployee As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkSecurity As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtReType As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPassword As System.Web.UI.WebControls.TextBox

#End Region
#Region "Variables"
    ''' <summary>
    ''' Text of the SQL statement being built; fp_Save and the template code reuse it for each
    ''' statement in turn.
    ''' </summary>
    Dim f_sSQl As String
    ''' <summary>
    ''' One row per module (MODID, MODNAME, Rights), rebuilt by fp_CreateleftGrid each time settings
    ''' are loaded.
    ''' </summary>
    Dim f_DtModule As DataTable
    ''' <summary>
    ''' The per-module flag string assembled for the save, later prefixed with the password and bit
    ''' pattern fields.
    ''' </summary>
    Dim fs_pSettings As String
    ''' <summary>
    ''' Password field of module 0, the text before the first bar as read by fp_LoadSettings;
    ''' fp_Save passes it through DoEncrypt before writing it back.
    ''' </summary>
    Dim fs_Pwd As String
    ''' <summary>
    ''' Second field of module 0. It is written back unchanged unless the target is SUPERVISOR,
    ''' whose bit comes from chkSecurity instead.
    ''' </summary>
    Dim fs_SecurityBitPattern As String
    ''' <summary>
    ''' Module 0 flags after the password and bit pattern; the save pads its new flags to this
    ''' length and compares them against it.
    ''' </summary>
    Dim fs_Settings As String
    Dim f_DV As DataView
    ''' <summary>
    ''' Flags are appended here per left-grid module with &amp;=; fp_Save and fp_UpdateTemplate add
    ''' to it and do not clear it first.
    ''' </summary>
    Dim fs_DataViewString As String
#End Region
    Public Sub BindGrid(ByRef obj As Object)
        grdAccessName.DataSource = obj
        grdAccessName.DataBind()
    End Sub
    Protected WithEvents GrdModule As System.Web.UI.WebControls.DataGrid
    Protected WithEvents grdAccessName As GridView
    ''' <summary>
    ''' After a save its value becomes the last field of Session("Security_UpdateValues"), and
    ''' btnYes_Click uses it as the profile name.
    ''' </summary>
    Protected WithEvents hddChangeUserSecurity As HiddenField
    ''' <summary>
    ''' Reset to 0 after each save; while it is 1, ddShowList_SelectedIndexChanged leaves
    ''' chkSecurity as it is.
    ''' </summary>
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Chooses the rebind after a save: 0 binds the left grid to f_DV, 1 leaves it as it is.
    ''' </summary>
    Protected WithEvents HiddenField4 As HiddenField
#Region "Security Insert, Modify & Print "
    ''' <summary>
    ''' btnNo_Click calls this with True and btnSave_Click with False. Any exception inside the
    ''' outer Try shows a generic alert, and the reload at the end still runs.
    ''' </summary>
    Sub fp_Save(ByVal isSup As Boolean)
        Try
            Dim aCmd As OleDbCommand = Nothing
            Dim lsPass As String = String.Empty, lsRePass As String = String.Empty
            Dim lsModifyCmd As String = String.Empty
            Dim lsErrorString As String = ""
            Dim lsReturnMessage As String = ""
            Dim lsPwdString As String
            Dim lbAuditTrail As Boolean
            Dim liEmpCount As Int16
            Dim lsEmpSettings As String
            Dim lsOldPassword As String = String.Empty
            Dim lsSettingString As String   'variable to store the security settings

            lsPass = txtPassword.Text.Trim()
            lsRePass = txtReType.Text.Trim()

            ' A logged-in SUPERVISOR who changed the password must type it the same way twice; the
            ' throw lands in the outer Catch before anything is written, so only the alert shows.
            If Session("PwdChanged") <> Nothing AndAlso Session("gs_UserID").ToString() = "SUPERVISOR" AndAlso lsPass <> lsRePass Then
                Throw New ApplicationException("Password and retype password do not match.")
            End If

            ' Cleared so that, when no module is selected, the change test below finds it empty
            ' and records no audit entry.
            ViewState("lsChangedSettingsrightgrd") = ""

            lsSettingString = String.Empty

            ' No selected module means the module 0 path: the string starts with the encrypted
            ' password, typed or stored. If a changed password and its retype differ, the string
            ' stays empty.
            If GrdModule.SelectedIndex = -1 Then

                If Session("PwdChanged") <> Nothing Then
                    If txtPassword.Text = txtReType.Text Then
                        If txtPassword.Text.Trim() <> "" Then
                            lsSettingString = DoEncrypt(txtPassword.Text.Trim())
                        Else
                            lsSettingString = DoEncrypt("")
                        End If
                    End If
                Else
                    ' Get the password that is in the database form the fs_Pwd variable
                    lsSettingString = DoEncrypt(fs_Pwd)
                    lsOldPassword = DoEncrypt(fs_Pwd)
                End If
            End If

            ' This compare ignores case, unlike the exact SUPERVISOR compares further down. For
            ' that target the string gets the chkSecurity bit and a run of on flags. The module
            ' selection is dropped so the module 0 path below is taken.
            If txtEmployee.Text.ToUpper() = "SUPERVISOR" Then
                If chkSecurity.Checked = True Then
                    lsSettingString += "|1|"
                Else
                    lsSettingString += "|0|"
                End If

                GrdModule.SelectedIndex = -1

                lsSettingString += "1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|1|"

            End If


            ' Each right-grid row that has CheckBox2 adds one flag in row order, so checked,
            ' unchecked, checked gives "1|0|1|". Rows without the box add nothing.
            If GrdModule.SelectedIndex <> -1 Then
                For liIndex1 As Int16 = 0 To (grdAccessName.Rows.Count - 1)

                    Dim chk As CheckBox = CType(grdAccessName.Rows(liIndex1).FindControl("CheckBox2"), CheckBox)

                    If chk IsNot Nothing Then                  'if check box is there put 1 if checked 0 if unchecked
                        If chk.Checked = True Then
                            ' With the left grid in module order, index 27 is module 28, named
                            ' "Security" in fp_SetModuleList and read by fp_GetSecurity. Its row
                            ' index 3 is stored off unless the logged-in user is SUPERVISOR.
                            If Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" And GrdModule.SelectedIndex = 27 And liIndex1 = 3 Then
                                lsSettingString += "0|"
                            Else
                                lsSettingString += "1|"
                            End If
                        Else
                            lsSettingString += "0|"             'if not checked keep it as 0
                        End If
                    End If

                Next
                ' Kept for the change test after the update, which compares it with
                ' ViewState("lsPrevSettingsRightGrid").
                ViewState("lsChangedSettingsrightgrd") = lsSettingString     'store the whole string in view state

            End If
            f_sSQl = String.Empty
            ' Module 0 path. An employee with no SecurityTable rows instead gets default settings
            ' written for each module, and f_sSQl stays empty, so the direct update below is
            ' skipped.
            If GrdModule.SelectedIndex = -1 Then
                aCmd = New OleDbCommand

                aCmd.Connection = Session("cnGlobal")

                Try
                    aCmd.CommandText = "SELECT COUNT(*) FROM SecurityTable WHERE EmployeeID =?;"
                    ' The count matches txtEmployee as typed, while the updates below pass it
                    ' upper-cased.
                    aCmd.Parameters.AddWithValue("@EmployeeID", txtEmployee.Text)
                    liEmpCount = aCmd.ExecuteScalar() & ""


                    If liEmpCount <= 0 Then
                        lsEmpSettings = ""

                        ' Runs from 0 through the grid count inclusive, so with 73 module rows it
                        ' writes modules 0 to 73. SUPERVISOR gets the "S" defaults and everyone
                        ' else the "H" defaults.
                        For lcount As Int16 = 0 To CType(GrdModule.Items.Count, Int16)
                            If txtEmployee.Text.Trim() = "SUPERVISOR" Then
                                lsEmpSettings = gf_getDefaultSecuritySettings("", "S", lcount)
                            Else
                                lsEmpSettings = gf_getDefaultSecuritySettings("", "H", lcount)
                            End If
                            gf_setSecuritySettings(lcount, txtEmployee.Text, lsEmpSettings, lsErrorString)
                        Next
                    Else


                        'Building the update command
                        f_sSQl = "UPDATE SecurityTable SET Settings=? "

                        'SET LastUpdated = 'SQL time stamp'
                        If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                            f_sSQl &= ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                        Else
                            f_sSQl &= ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                        End If


                        f_sSQl &= " WHERE ModuleID=0  AND EmployeeID=?;"                                                   'specific fields are updated with the values obtained

                        'Building the Event-Trapping details
                        lsReturnMessage = "0" & Chr(254) & lsSettingString & Chr(254) & "Custom"
                    End If
                Catch
                    Throw
                End Try
            Else
                'Building the update command
                f_sSQl = "UPDATE SecurityTable SET Settings=? "

                'SET LastUpdated = 'SQL time stamp'
                If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                    f_sSQl &= ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                Else
                    f_sSQl &= ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                End If


                ' The module ID is taken from cell 1 of the selected left-grid row and written
                ' into the SQL text, while the employee ID goes in as a parameter.
                f_sSQl &= " WHERE ModuleID=" & GrdModule.SelectedItem.Cells(1).Text & "  AND EmployeeID=?;"                                                   'specific fields are updated with the values obtained

                'Building the Event-Trapping details
                lsModifyCmd = GrdModule.SelectedItem.Cells(1).Text & Chr(254) & lsSettingString & Chr(254) & "Custom"
            End If


            '--- Execute the statement  2
            Try
                ' OleDb parameters bind by position, so Settings must be added before EmployeeID
                ' to match the order of the two ? marks.
                If f_sSQl <> "" Then

                    Dim ocmd As New OleDbCommand(f_sSQl, Session("cnGlobal"))
                    ocmd.Parameters.AddWithValue("@Settings", lsSettingString)
                    ocmd.Parameters.AddWithValue("@EmployeeID", txtEmployee.Text.ToUpper())

                    ' In the module 0 path, this row is written again further down with
                    ' fs_pSettings.
                    ocmd.ExecuteNonQuery()

                End If
            Catch ex As Exception
                Throw
            Finally

            End Try

            'Check if there are any changes made to the Security settings

            lbAuditTrail = False
            ' A right-grid change counts for the audit only when both the new and the previous
            ' right-grid strings are non-empty and they differ.
            If GrdModule.SelectedIndex <> -1 Then
                If (ViewState("lsChangedSettingsrightgrd") <> "" And ViewState("lsPrevSettingsRightGrid") <> "") Then 'store the modified settings in the grid
                    If (ViewState("lsChangedSettingsrightgrd") = ViewState("lsPrevSettingsRightGrid")) Then
                        lbAuditTrail = False
                    Else
                        lbAuditTrail = True
                    End If
                End If
            End If

            lsPwdString = String.Empty

            ' Only a logged-in SUPERVISOR can store a newly typed password; the other branch
            ' always writes the stored one back.
            If Session("gs_UserID").ToString() = "SUPERVISOR" Then

                ' A changed but blank password leaves the password field empty.
                If Session("PwdChanged") <> Nothing Then
                    If txtPassword.Text.Trim() <> "" Then
                        lsPwdString = DoEncrypt(txtPassword.Text.Trim())
                    End If
                Else
                    lsPwdString = DoEncrypt(fs_Pwd)
                End If

                ' Exact match, so a lower-case entry takes the general path below. The SUPERVISOR
                ' record goes through gf_setSecuritySettings, and the method returns right after
                ' the rebind. This skips the main module 0 update, the audit value, the event log
                ' and the reload.
                If txtEmployee.Text = "SUPERVISOR" Then
                    If chkSecurity.Checked = True Then
                        lsPwdString += "|1"
                    Else
                        lsPwdString += "|0"
                    End If
                    fs_pSettings = lsPwdString & "|" & fs_pSettings
                    gf_setSecuritySettings(CType("0", String), "SUPERVISOR", fs_pSettings, lsErrorString)

                    If txtEmployee.Text = "SUPERVISOR" Then
                        GrdModule.DataSource = f_DtModule
                        GrdModule.DataBind()
                    ElseIf HiddenField4.Value = 0 Then
                        GrdModule.DataSource = f_DV
                        GrdModule.DataBind()
                    ElseIf HiddenField4.Value = 1 Then
                    End If
                    Exit Sub
                End If


                ' Snapshot of the left grid: module ID from cell 1, name from cell 3, and the
                ' CheckBox1 state. Rows without the box are left out.
                If Not GrdModule Is Nothing Then
                    Dim dtCheck As New DataTable

                    Dim Rights As String = ""

                    Dim rowsdt As DataRow()

                    dtCheck.Columns.Add("MODID", Type:=System.Type.GetType("System.String"))
                    dtCheck.Columns.Add("MODNAME", Type:=System.Type.GetType("System.String"))
                    dtCheck.Columns.Add("Rights", Type:=System.Type.GetType("System.Boolean"))
                    If Not GrdModule Is Nothing Then
                        dtCheck.Rows.Clear()
                        Dim RCount As Int16
                        For RCount = 0 To CType(GrdModule.Items.Count - 1, Int16)

                            Dim chk As CheckBox = CType(GrdModule.Items(RCount).FindControl("CheckBox1"), CheckBox)
                            If chk IsNot Nothing Then
                                If chk.Checked = True Then
                                    Dim aRow1 As DataRow = dtCheck.NewRow()
                                    aRow1(0) = GrdModule.Items(RCount).Cells(1).Text
                                    aRow1(1) = GrdModule.Items(RCount).Cells(3).Text
                                    aRow1(2) = "True"

                                    dtCheck.Rows.Add(aRow1)

                                Else

                                    Dim aRow1 As DataRow = dtCheck.NewRow()

                                    aRow1(0) = GrdModule.Items(RCount).Cells(1).Text
                                    aRow1(1) = GrdModule.Items(RCount).Cells(3).Text
                                    aRow1(2) = "False"

                                    dtCheck.Rows.Add(aRow1)

                                End If
                            End If
                        Next
                    End If




                    ' IDs are looked up as the text "1" to f_DV.Count, so flag N lands in place N
                    ' only while every ID up to N has a grid row. With modules 1, 2 and 3 checked,
                    ' unchecked and checked, the result is "1|0|1|".
                    For REnd As Integer = 1 To f_DV.Count

                        rowsdt = dtCheck.Select("MODID= '" & REnd & "'")

                        If rowsdt.Length > 0 Then

                            Rights = rowsdt(0)("Rights")

                            If CType(Rights, Boolean) = True Then
                                fs_DataViewString &= "1|"
                            Else
                                fs_DataViewString &= "0|"
                            End If
                        End If
                    Next

                End If

                fs_pSettings = fs_DataViewString

                ' Pads with on flags, two characters per pass, until the string is at least as
                ' long as the stored flags: stored "1|0|1|1|" and new "1|0|" give "1|0|1|1|".
                If fs_pSettings.Length < fs_Settings.Length Then
                    While fs_pSettings.Length < fs_Settings.Length
                        fs_pSettings &= "1|"
                    End While
                End If

                'CHECK AND UPDATE IF DIFFERENCE IN SECURITY SETTINGS STRING EMPLOYEE NSS
                If txtEmployee.Text <> "SUPERVISOR" And (fs_Settings.Trim() <> fs_pSettings.Trim() Or lbAuditTrail = True) Then


                    lbAuditTrail = True
                    Dim lsUpdateCmd As String = ""

                    lsUpdateCmd = "UPDATE Employee SET EmpNSS= 'Custom' "


                    'SET LastUpdated = 'SQL time stamp'
                    If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                        lsUpdateCmd &= ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        lsUpdateCmd &= ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If


                    lsUpdateCmd &= " WHERE EmployeeID=?;"

                    Try
                        If Not lsUpdateCmd = "" Then
                            Dim ocmd As New OleDbCommand(lsUpdateCmd, Session("cnGlobal"))
                            ocmd.Parameters.AddWithValue("@EmployeeID", txtEmployee.Text.ToUpper())
                            ocmd.ExecuteNonQuery()
                        End If

                    Catch ex As Exception

                    End Try
                End If


                ' Module 0 becomes password|bit pattern|flags. The bit pattern is the stored one,
                ' because chkSecurity is read only for the SUPERVISOR target.
                fs_pSettings = lsPwdString & "|" & fs_SecurityBitPattern & "|" & fs_pSettings


            Else 'OTHER MODULES


                ' For other logged-in users the rebuild is the same as above, but the password
                ' written is always the stored one.
                If Not GrdModule Is Nothing Then
                    Dim dtCheck As New DataTable

                    Dim Rights As String = ""

                    Dim rowsdt As DataRow()

                    dtCheck.Columns.Add("MODID", Type:=System.Type.GetType("System.String"))
                    dtCheck.Columns.Add("MODNAME", Type:=System.Type.GetType("System.String"))
                    dtCheck.Columns.Add("Rights", Type:=System.Type.GetType("System.Boolean"))
                    If Not GrdModule Is Nothing Then
                        dtCheck.Rows.Clear()
                        Dim RCount As Int16
                        For RCount = 0 To CType(GrdModule.Items.Count - 1, Int16)

                            Dim chk As CheckBox = CType(GrdModule.Items(RCount).FindControl("CheckBox1"), CheckBox)
                            If chk IsNot Nothing Then
                                If chk.Checked = True Then
                                    Dim aRow1 As DataRow = dtCheck.NewRow()
                                    aRow1(0) = GrdModule.Items(RCount).Cells(1).Text
                                    aRow1(1) = GrdModule.Items(RCount).Cells(3).Text
                                    aRow1(2) = "True"

                                    dtCheck.Rows.Add(aRow1)

                                Else

                                    Dim aRow1 As DataRow = dtCheck.NewRow()

                                    aRow1(0) = GrdModule.Items(RCount).Cells(1).Text
                                    aRow1(1) = GrdModule.Items(RCount).Cells(3).Text
                                    aRow1(2) = "False"

                                    dtCheck.Rows.Add(aRow1)

                                End If
                            End If
                        Next
                    End If

                    For REnd As Integer = 1 To f_DV.Count

                        rowsdt = dtCheck.Select("MODID= '" & REnd & "'")

                        If rowsdt.Length > 0 Then

                            Rights = rowsdt(0)("Rights")

                            If CType(Rights, Boolean) = True Then
                                fs_DataViewString &= "1|"
                            Else
                                fs_DataViewString &= "0|"
                            End If
                        End If
                    Next

                End If

                fs_pSettings = fs_DataViewString

                If fs_pSettings.Length < fs_Settings.Length Then
                    While fs_pSettings.Length < fs_Settings.Length
                        fs_pSettings &= "1|"

                    End While
                End If

                'CHECK AND UPDATE IF DIFFERENCE IN SECURITY SETTINGS STRING EMPLOYEE NSS
                If txtEmployee.Text <> "SUPERVISOR" And (fs_Settings.Trim() <> fs_pSettings.Trim() Or lbAuditTrail = True) Then

                    lbAuditTrail = True
                    Dim lsUpdateCmd As String = ""

                    lsUpdateCmd = "UPDATE Employee SET EmpNSS= 'Custom' "


                    'SET LastUpdated = 'SQL time stamp'
                    If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                        lsUpdateCmd &= ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                    Else
                        lsUpdateCmd &= ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                    End If


                    lsUpdateCmd &= " WHERE EmployeeID=?;"

                    Try
                        If Not lsUpdateCmd = "" Then
                            Dim ocmd As New OleDbCommand(lsUpdateCmd, Session("cnGlobal"))
                            ocmd.Parameters.AddWithValue("@EmployeeID", txtEmployee.Text.ToUpper())
                            ocmd.ExecuteNonQuery()

                        End If

                    Catch ex As Exception

                    End Try
                End If

                ' Any typed password is ignored on this path.
                lsOldPassword = DoEncrypt(fs_Pwd)

                fs_pSettings = lsOldPassword & "|" & fs_SecurityBitPattern & "|" & fs_pSettings

            End If


            ' Every path that reaches here rewrites module 0 with fs_pSettings, after the first
            ' update has run.
            f_sSQl = "UPDATE SecurityTable SET Settings=?"

            Try
                If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                    f_sSQl &= ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
                Else
                    f_sSQl &= ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                End If

                f_sSQl &= " WHERE ModuleID=0  AND EmployeeID=?;"                                                   'specific fields are updated with the values obtained

                'Building the Event-Trapping details
                lsReturnMessage = "0" & Chr(254) & fs_pSettings & Chr(254) & "Custom"

            Catch ex As Exception

            End Try

            Try

                ' Same positional parameter order as the first update.
                Dim ocmd As New OleDbCommand(f_sSQl, Session("cnGlobal"))
                ocmd.Parameters.AddWithValue("@Settings", fs_pSettings)
                ocmd.Parameters.AddWithValue("@EmployeeID", txtEmployee.Text.ToUpper())

                ocmd.ExecuteNonQuery()
            Catch ex As Exception
                Throw
            End Try

            ' Stored as the selected-module record (empty in the module 0 path), Chr(251), the
            ' module 0 record, then Chr(254) and hddChangeUserSecurity's value. This is the record
            ' layout fp_UpdateTemplate uses, with "Custom" as the name.
            If lbAuditTrail = True Then
                Session("Security_UpdateValues") = lsModifyCmd & Chr(251) & lsReturnMessage & Chr(254) & hddChangeUserSecurity.Value
            End If

            ' A failure to write the event log neither stops nor undoes the save.
            Try
                'record the logged-in user's ID in the event log
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Security", "Modify", txtEmployee.Text.Trim() & " ")
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ' Every error, the password mismatch included, ends here with the same alert; the
            ' lines after this Try still run.
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('ERROR.'); </script>")
        End Try
        ' Reset so that ddShowList_SelectedIndexChanged again takes chkSecurity from the stored
        ' settings.
        HiddenField1.Value = 0
        ' Re-reads what was just written, so the fs_ fields and f_DV match the database before the
        ' rebind.
        fp_LoadSettings()


        ' For SUPERVISOR the table itself is bound. Others get f_DV when HiddenField4 is 0, and a
        ' value of 1 leaves the grid as it is.
        If txtEmployee.Text = "SUPERVISOR" Then
            GrdModule.DataSource = f_DtModule
            GrdModule.DataBind()
        ElseIf HiddenField4.Value = 0 Then
            GrdModule.DataSource = f_DV
            GrdModule.DataBind()
        ElseIf HiddenField4.Value = 1 Then
        End If

    End Sub
#End Region

End Class
