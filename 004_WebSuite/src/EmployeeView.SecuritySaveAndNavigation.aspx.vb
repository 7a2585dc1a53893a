' Backs the employee page with field checks, the employee pick list, per-module security saving,
' phone and mobile masks, custom-field validation, previous/next record paging and date-shortcut
' handling. Every query runs on the OleDb connection kept in Session("cnGlobal"), and
' Session("gs_DataProvider") picks between SQL Server syntax and the other provider's syntax.
' Security saving flows from fp_SecuritySave either into fp_AssignSecurityDefaults or into a
' template loop, and both end in ff_setSecuritySettings, which updates or inserts one
' SecurityTable row per module. Paging keeps its position in ViewState("rowIndex") and looks up
' IDs in a Hashtable in Session("hashtableEmpID"). The fSkipDDChange flag couples the shortcut
' drop-down with the two date boxes.
Imports System.Data
Imports System.Data.OleDb
Imports System.Exception
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class Employee_EmployeeView
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The TextChanged handlers of the date boxes leave the shortcut drop-down alone while this is
    ''' True; cmbDateShortCuts_SelectedIndexChanged holds it True only while it writes those boxes.
    ''' </summary>
    Dim fSkipDDChange As Boolean
    ''' <summary>
    ''' Both dates are passed to gp_selStaticDate for the chosen shortcut and then copied into
    ''' txtStartDate and txtEndDate.
    ''' </summary>
    Dim fs_StartDate As Date
    Dim fs_EndDate As Date  'Holds start and end dates

#Region "Data Verification Functions"
    ''' <summary>
    ''' Returns False and queues an alert when the ID, first name or last name is empty. Only the ID
    ''' is trimmed, so a name made only of spaces counts as given.
    ''' </summary>
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        'Check if employeeID is given
        If Trim(txtEmpID.Text) = "" Or txtEmpFName.Text = "" Or txtEmpLName.Text = "" Then
            ' Client script blocks registered with the same type and key are emitted only once per
            ' page, so when several checks share the "Alert Message" key, only the first one
            ' registered is shown.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Employee ID ,Last Name, First Name are required field and cannot be left blank.'); </script>")
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True only when no Project row carries the employee ID, which is read from
    ''' Session("txtEmpID") and not from the text box. Otherwise it queues an alert and returns
    ''' False.
    ''' </summary>
    Private Function ff_IsEmpAssociatedWithProj() As Boolean
        'Check if employee is associated with a project
        Dim ls_Sql As String = String.Empty
        ls_Sql = "SELECT EmployeeID FROM Project WHERE  EmployeeID = ?;"
        Dim lcmd_Company As New OleDbCommand(ls_Sql, CType(Session("cnGlobal"), OleDbConnection))
        lcmd_Company.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID") & "")
        ' ExecuteScalar yields Nothing when the query returns no row, which is the case where no
        ' project uses the employee.
        If lcmd_Company.ExecuteScalar = Nothing Then
            Return True
        End If
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Employee ID Associated with Project. Cant be set to Inactive.'); </script>")
        Return False
    End Function
#End Region
    '========================================================================================
    ' Procedure:        fp_FillList
    ' Description:      Fill employee list data.
    '========================================================================================

    Private Sub fp_FillList()
        ' Builds one display column per active, non-sub employee and stores the resulting table in
        ' Session("EmpManagerData"). Any error is swallowed, so the session value then keeps
        ' whatever it held before.
        Dim lds_ID As DataTable
        Dim ls_SQL As String
        Dim ls_Filters As String
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' SQL Server concatenates with + and a null operand nulls the whole result, so
                ' each name part is wrapped in coalesce and becomes empty. The parts are joined
                ' with the " |. " separator.
                ls_SQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ' The other provider concatenates with & and uses doubled quotes inside the VB
                ' string for the same separator.
                ls_SQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            ' Rows with IsSub = -1 are excluded, and a null Status counts as active. The trailing
            ' space lets the optional AND clause follow directly.
            ls_SQL = ls_SQL & " FROM Employee WHERE ( IsSub <> -1 AND (Status IS NULL OR Status='Active')) "

            ' The EMP_FILTERS setting is read for the upper-cased user ID and is spliced into an
            ' IN list as it stands.
            ls_Filters = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' Drops one trailing comma, so a setting such as "A,B," becomes "A,B" and the IN list
            ' stays well-formed.
            If ls_Filters.EndsWith(",") Then
                ls_Filters = ls_Filters.Substring(0, ls_Filters.Length - 1)
            End If
            ' The filter list applies only while the filter box is ticked and the setting is not
            ' empty.
            If chkFilters.Checked = True Then
                If ls_Filters <> "" Then
                    ls_SQL = ls_SQL + "AND EmployeeID IN(" & ls_Filters & ") "
                End If
            End If

            ls_SQL = ls_SQL & " ORDER BY EmployeeID;"

            lds_ID = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL, 1, 10, Session("MaximumRecords"), True)

            Session("EmpManagerData") = lds_ID
        Catch lexc_Exception As Exception
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Writes security settings for EmpID only when the security drop-down differs from
    ''' ViewState("fsLastNSS") or explicitlyUpdate is True. "Default" or an empty choice resets
    ''' every module to defaults. Any other choice copies that template's module rows.
    ''' </summary>
    Private Sub fp_SecuritySave(ByVal explicitlyUpdate As Boolean, ByVal EmpID As String)
        '========================================================================================
        ' Procedure:        fp_SecuritySave
        ' Description:      To save the Security Settings for this Employee.
        '========================================================================================
        Dim ls_SQL As String
        Dim I As Integer
        Dim strTemplate() As String
        Dim strTemplateSettings As String
        Dim strSettings As String
        Dim strModuleSettings As String
        Dim strErrMsg As String
        Dim lDA As OleDbDataAdapter = Nothing
        Dim lcmnd_Security As OleDbCommand
        Dim Tbl_Template As DataTable
        If ddEmpSecurity.Text <> ViewState("fsLastNSS") Or explicitlyUpdate Then
            ' Assign security defaults (set in the drop-down).
            Select Case ddEmpSecurity.Text
                Case "Default", ""
                    ' This branch uses the trimmed text box ID rather than EmpID and does not
                    ' update ViewState("fsLastNSS").
                    fp_AssignSecurityDefaults(txtEmpID.Text.Trim)
                Case Else
                    strErrMsg = String.Empty
                    strModuleSettings = String.Empty
                    lcmnd_Security = New OleDbCommand
                    strSettings = ""
                    Tbl_Template = New DataTable
                    Try
                        ' Get current settings for this employee.
                        ls_SQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
                        lcmnd_Security.CommandText = ls_SQL
                        lcmnd_Security.CommandType = CommandType.Text
                        lcmnd_Security.Connection = CType(Session("cnGlobal"), OleDbConnection)
                        lcmnd_Security.Parameters.AddWithValue("@EmployeeID", EmpID & "")
                        ' Appending "" turns a missing row or a null Settings value into an empty
                        ' string.
                        strSettings = lcmnd_Security.ExecuteScalar() & ""
                        'BT - 266 - If strSettings is an empty string then we need to add the employeeID to it.
                        If strSettings.Trim = "" Then
                            ' Without an existing module 0 row, the header field is built from the
                            ' encrypted ID followed by "|".
                            strSettings = DoEncrypt(EmpID) & "|"
                        Else
                            ' Only the first |-separated field of the current settings is kept, so
                            ' a value such as "X|a|b|" becomes "X|".
                            strTemplate = Split(strSettings, "|")
                            strSettings = strTemplate(0) & "|"
                        End If

                        ' Is the template a full nonmodular NSS or a single module.
                        ls_SQL = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName=?;"
                        ' One template can hold several rows, one per ModuleID.
                        lDA = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
                        lDA.SelectCommand.Parameters.AddWithValue("@SettingName", ddEmpSecurity.Text)
                        lDA.Fill(Tbl_Template)
                        ' Each template row is saved for its own ModuleID through
                        ' ff_setSecuritySettings. strErrMsg is passed ByRef each time, so it ends
                        ' up holding only the last error written.
                        For I = 0 To Tbl_Template.Rows.Count - 1
                            ' For module 0, the template's own first field is cut off and the
                            ' employee's header is put in front. With a template "T|1|0|" and a
                            ' header "X|", the saved value is "X|1|0|".
                            If CType(Tbl_Template.Rows(I).Item(0), Short) = 0 Then
                                strTemplateSettings = Tbl_Template.Rows(I).Item(1) & ""
                                strTemplateSettings = strTemplateSettings.Substring(strTemplateSettings.IndexOf("|") + 1)
                                strModuleSettings = strSettings & strTemplateSettings & ""
                            Else
                                ' I = 1 means the second row in the order the query returned them,
                                ' because the query has no ORDER BY.
                                If I = 1 Then
                                    strModuleSettings = Tbl_Template.Rows(I).Item(1) & ""
                                    ' A value shorter than 24 characters at that position gets one
                                    ' more "1|" field appended before saving.
                                    If strModuleSettings.Length < 24 Then
                                        strModuleSettings = strModuleSettings & "1|"
                                    End If
                                Else
                                    strModuleSettings = Tbl_Template.Rows(I).Item(1) & ""
                                End If
                            End If
                            ff_setSecuritySettings(CType(Tbl_Template.Rows(I).Item(0), Integer), EmpID, strModuleSettings, strErrMsg)
                        Next
                    Catch lexc_Exception As Exception
                    Finally
                        ' Cleanup runs even after a swallowed error.
                        lDA.Dispose() : lDA = Nothing
                        Tbl_Template.Dispose() : Tbl_Template = Nothing
                        lcmnd_Security.Dispose() : lcmnd_Security = Nothing
                        ' Recording the template name means a later postback with the same choice
                        ' skips the save unless explicitlyUpdate is set.
                        ViewState("fsLastNSS") = ddEmpSecurity.Text.Trim()
                    End Try
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Writes default settings for module IDs 0 through 73, which is 74 calls to
    ''' ff_setSecuritySettings. The last argument is only the ByRef error text, and it is not read
    ''' afterwards.
    ''' </summary>
    Private Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        '========================================================================================
        ' Procedure:        fp_AssignSecurityDefaults
        ' Description:      Assign default security settings.
        '========================================================================================
        Dim ls_Settings As String = String.Empty
        Dim ls_ModuleSettings As String = String.Empty
        Dim I As Integer

        For I = 0 To 73
            ' The default value for each module is built from the encrypted ID, the "H" argument
            ' and the module number.
            ls_Settings = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", I)
            ff_setSecuritySettings(I, ls_EmpID, ls_Settings, ls_ModuleSettings)
        Next I

    End Sub
    ''' <summary>
    ''' Updates the SecurityTable row for moduleID and EmpId if one exists, and inserts it
    ''' otherwise. Returns 0 on success, or 1 with strErrMsg set to the message and stack trace.
    ''' LastUpdated is stamped with the current time converted to UTC.
    ''' </summary>
    Public Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        '========================================================================================
        ' Procedure:        ff_setSecuritySettings
        ' Description:      To save the Security Settings for this Employee.
        '========================================================================================
        Dim lintRecordCount As Integer
        Dim lcmnd_Security As OleDbCommand
        Dim lreader_Settings As OleDbDataReader

        Dim strSQL As String
        Dim strSQLDefaultValues As String
        Dim strSQLUpdate As String

        ' Forces a trailing separator, so "1|0" is stored as "1|0|".
        If strSettings.EndsWith("|") = False Then
            strSettings = strSettings + "|"
        End If

        ' moduleID is an Integer and is written into the SQL text, while the employee ID and
        ' settings go in as ? parameters.
        strSQL = "Select * from SecurityTable where ModuleID="
        strSQL = strSQL & CStr(moduleID)
        strSQL = strSQL & " and EmployeeId=?"

        strSQLDefaultValues = "INSERT INTO SecurityTable(ModuleID,EmployeeID,Settings,LastUpdated) VALUES("
        strSQLDefaultValues = strSQLDefaultValues & CStr(moduleID) & ","
        strSQLDefaultValues = strSQLDefaultValues & "?,"
        strSQLDefaultValues = strSQLDefaultValues & "?"
        Try
            ' SQL Server receives the timestamp as a quoted ISO string, and the other provider
            ' receives the number from gf_GetDecimalDate.
            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                strSQLDefaultValues = strSQLDefaultValues & ",'" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "'"
            Else
                strSQLDefaultValues = strSQLDefaultValues & "," & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()))
            End If
            strSQLDefaultValues = strSQLDefaultValues & ")"
        Catch ex As Exception

        End Try

        ' The UPDATE text is assembled in pieces. For moduleID 5 it ends "... WHERE EmployeeId=?
        ' AND ModuleID=5".
        strSQLUpdate = "UPDATE SecurityTable SET Settings="
        Try
            strSQLUpdate = strSQLUpdate & "?"
            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper = "SQL" Then
                strSQLUpdate = strSQLUpdate & ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "'"
            Else
                strSQLUpdate = strSQLUpdate & ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()))
            End If
            strSQLUpdate = strSQLUpdate & " WHERE EmployeeId="
        Catch ex As Exception

        End Try

        strSQLUpdate = strSQLUpdate & "? AND ModuleID="
        strSQLUpdate = strSQLUpdate & CStr(moduleID) & ""
        Try
            lcmnd_Security = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            lcmnd_Security.Parameters.AddWithValue("@EmployeeId", EmpId & "")
            ' OleDb binds ? markers by position, not by name, so the order of the AddWithValue
            ' calls below must match the order of ? in each statement.
            lreader_Settings = lcmnd_Security.ExecuteReader
            ' A row that can be read means the record exists and gets the UPDATE. The reader is
            ' closed first because the same command and connection run the next statement.
            If lreader_Settings.Read = True Then
                lreader_Settings.Close()
                lcmnd_Security.CommandText = strSQLUpdate
                lcmnd_Security.Parameters.Clear()
                ' Settings is added before EmployeeId to match "SET Settings=? ... WHERE
                ' EmployeeId=?".
                lcmnd_Security.Parameters.AddWithValue("@Settings", strSettings)
                lcmnd_Security.Parameters.AddWithValue("@EmployeeId", EmpId & "")
                Try
                    lcmnd_Security.ExecuteNonQuery()
                    lintRecordCount = 0
                Catch ex As Exception
                    lintRecordCount = 1
                    strErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
                End Try
            Else
                lreader_Settings.Close()
                lcmnd_Security.CommandText = strSQLDefaultValues
                lcmnd_Security.Parameters.Clear()
                ' EmployeeId is added before Settings to match "VALUES(moduleID,?,?,time)".
                lcmnd_Security.Parameters.AddWithValue("@EmployeeId", EmpId & "")
                lcmnd_Security.Parameters.AddWithValue("@Settings", strSettings)
                Try
                    lcmnd_Security.ExecuteNonQuery()
                    lintRecordCount = 0
                Catch ex As Exception
                    lintRecordCount = 1
                    strErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
                End Try
            End If

            ' Clearing the reference here means the Dispose in Finally runs only when an exception
            ' skipped this line.
            lcmnd_Security = Nothing

        Catch ex As Exception
            strErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
            lintRecordCount = 1
        Finally
            If Not lreader_Settings Is Nothing Then
                lreader_Settings.Close()
            End If

            If Not lcmnd_Security Is Nothing Then
                lcmnd_Security.Dispose()
            End If
        End Try
        ' Stays 0 unless one of the Catch blocks set it to 1.
        Return lintRecordCount
    End Function

    ''' <summary>
    ''' Puts the Employee/Phone mask from CustomLabel into txtEmpPhone as its text. If several rows
    ''' match, the last one read wins, and with no row the box is left unchanged.
    ''' </summary>
    Private Sub fp_chkMask()
        '========================================================================================
        ' Procedure:        fp_chkMask()
        ' Description:      This is used to get phone mask
        '========================================================================================
        ' Defining required objects
        '========================================================================================
        Dim lcmd_command As OleDbCommand
        Dim lreader_Settings As OleDb.OleDbDataReader = Nothing
        Dim ls_sql As String


        ls_sql = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = 'Employee' and cFieldName='Phone'"
        lcmd_command = New OleDbCommand(ls_sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Try

            lreader_Settings = lcmd_command.ExecuteReader()
            ' Each row overwrites the previous one, so only the final row's mask remains.
            While lreader_Settings.Read()
                txtEmpPhone.Text = lreader_Settings("cFieldMask") & ""
            End While

        Catch ex As Exception
        Finally
            If lreader_Settings IsNot Nothing Then lreader_Settings.Close()
            lreader_Settings = Nothing
            lcmd_command.Dispose()
            lcmd_command = Nothing
            ls_sql = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors fp_chkMask for the Employee/Mobile mask and txtMobNo.
    ''' </summary>
    Private Sub fp_chkMaskMob()
        '========================================================================================
        ' Procedure:        fp_chkMaskMob()
        ' Description:      This is used to get Mob mask
        '========================================================================================
        ' Defining required objects
        '========================================================================================
        Dim lcmd_command As OleDbCommand
        Dim lreader_Settings As OleDb.OleDbDataReader = Nothing
        Dim ls_sql As String


        ls_sql = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = 'Employee' and cFieldName='Mobile'"
        lcmd_command = New OleDbCommand(ls_sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Try
            lreader_Settings = lcmd_command.ExecuteReader()
            While lreader_Settings.Read()
                txtMobNo.Text = lreader_Settings("cFieldMask") & ""
            End While
        Catch ex As Exception
        Finally
            If lreader_Settings IsNot Nothing Then lreader_Settings.Close()
            lreader_Settings = Nothing
            lcmd_command.Dispose()
            lcmd_command = Nothing
            ls_sql = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Formats the numeric text of the control passed late-bound in str, using the CustomLabel mask
    ''' that matches the control's id. The text is returned unchanged when no mask is found.
    ''' </summary>
    Function ConverToFormat(ByRef str As Object) As String
        '========================================================================================
        ' Procedure:        ConverToFormat()
        ' Description:      Get the mask and format the passed value
        '========================================================================================
        ' Defining required objects
        '========================================================================================
        Dim lcmd_command As OleDbCommand
        Dim lreader_Settings As OleDb.OleDbDataReader = Nothing
        Dim strText As String = str.text
        Dim ls_finalval As String = String.Empty
        Dim ls_val As String = String.Empty
        Dim d As Double = Convert.ToDouble(strText)
        Dim ls_sql1 As String = String.Empty
        '========================================================================================
        ' If control is Mobile control
        '========================================================================================
        If (str.id = "txtMobNo") Then
            ' An id other than txtMobNo or txtEmpPhone leaves the SQL text empty, so the reader
            ' fails, the error is swallowed and the text comes back unchanged.
            ls_sql1 = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = 'Employee' and cFieldName='Mobile'"
        End If
        '========================================================================================
        ' If control is phone control
        '========================================================================================
        If (str.id = "txtEmpPhone") Then
            ls_sql1 = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = 'Employee' and cFieldName='Phone'"
        End If
        lcmd_command = New OleDbCommand(ls_sql1, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Try
            lreader_Settings = lcmd_command.ExecuteReader()
            While lreader_Settings.Read()
                ls_finalval = lreader_Settings("cFieldMask") & ""
            End While
        Catch ex As Exception
        Finally
            If lreader_Settings IsNot Nothing Then lreader_Settings.Close()
            lreader_Settings = Nothing
            lcmd_command.Dispose()
            lcmd_command = Nothing
            ls_sql1 = Nothing
        End Try
        ' final value to return
        If (ls_finalval Is Nothing Or ls_finalval = "") Then
            ' An empty mask falls back to the original text.
            ConverToFormat = strText
            Exit Function
        Else
            ' In the mask, 9 is the digit placeholder, so it is swapped for #, the digit
            ' placeholder of .NET numeric formats. A mask "(999) 999-9999" applied to 1234567890
            ' gives "(123) 456-7890".
            ls_finalval = ls_finalval.Replace("9", "#")
            ls_val = d.ToString(ls_finalval)
            ConverToFormat = ls_val
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Switches PanelToShow to panel "0" and stores the label from
    ''' Session("gs_Employee_CusLabels_0") for the assign list.
    ''' </summary>
    Protected Sub lnkAssign_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAssign.Click
        '****************************************************************
        'Purpose: To open List page for assign
        'Tables used in the procedure: None
        'Tables updated in the procedure: None
        '****************************************************************
        PanelToShow.Text = "0"
        Session("ViewBYAssign") = Session("gs_Employee_CusLabels_0")
    End Sub
    ''' <summary>
    ''' Checks the custom-field boxes against the type at the same index of othertype; othertype
    ''' must be at least as long as txtOther. Empty boxes and unknown types pass. The first failure
    ''' clears that box, queues an alert and returns False.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim intI As Short
        Try
            For intI = 0 To CType(txtOther.Length - 1, Short)
                If txtOther(intI).Text <> "" Then
                    '****************************************************************
                    'Other type validations
                    'The Field's value must be numeric and/or Date and/or Currency
                    '****************************************************************
                    Select Case othertype(intI).ToUpper
                        ' The Select uses the upper-cased type, so "numeric", "Date" or "currency"
                        ' also match.
                        Case "NUMERIC"
                            If IsNumeric(txtOther(intI).Text.Trim) = False Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value for Custom fields.'); </script>")
                                txtOther(intI).Text = ""
                                Return (False)
                            End If
                        Case "DATE"
                            If IsDate(txtOther(intI).Text.Trim) = False Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date for Custom fields.'); </script>")
                                txtOther(intI).Text = ""
                                Return (False)
                            End If
                        Case "CURRENCY"
                            Try
                                ' Any currency text that parses under the current culture, such as
                                ' "$1,234.50" where $ is the currency symbol, becomes a plain
                                ' number first and is then reformatted with VB's named Currency
                                ' format.
                                txtOther(intI).Text = Convert.ToString(Double.Parse(txtOther(intI).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(intI).Text = Format(txtOther(intI).Text.Trim, "Currency")
                            Catch exc As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value for Custom fields. '); </script>")
                                txtOther(intI).Text = ""
                                Return (False)
                            End Try
                    End Select
                End If
            Next intI

            Return (True)
        Catch ex As System.Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens the attachment popup for the current employee ID and type 6, but only when the ID box
    ''' is not empty.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim Str As String
        Dim iDType As String
        iDType = txtEmpID.Text
        ' The ID is URL-encoded for the query string and then JavaScript-string-encoded because it
        ' sits inside a quoted script literal.
        Str = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & System.Web.HttpUtility.JavaScriptStringEncode(Server.UrlEncode(iDType))
        Str = Str & "&Type=" & CStr(6) & "'"
        If Not iDType = "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Employee_EmployeeView), "MyWin", Str & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub
    '********************************************************************************
    ' Begin : Event Procedure LnkEmpProjFilters_Click
    '   Opens the employee filter window
    '********************************************************************************
    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEmpProjFilters.Click
        '=========================================================
        ' Set Return URL
        '=========================================================
        Session("ReturnURL") = ""

        ' Clears ReturnURL before opening the Employee filter window, with txtMangr passed as the
        ' target control name.
        gp_OpenFilterWindow("Employee", Me.Page, "txtMangr")
    End Sub
    '********************************************************************************
    ' End : Event Procedure LnkEmpProjFilters_Click
    '********************************************************************************
    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        ' The link handler ignores its arguments, so Nothing is passed for both.
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub

    '********************************************************************************
    ' Begin : Event Procedure lnkPrevious_Click
    ' Date        Description
    ' 10/28/2008  Coding to display previous record after deleting last
    '             record 
    '********************************************************************************
    ' To Fetch previous records
    '********************************************************************************
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        ' Moves one record back through the IDs stored in Session("hashtableEmpID") under the keys
        ' "EmpID0", "EmpID1" and so on. From rowIndex 3 it loads "EmpID2". The decrement happens
        ' before the Try, so it stands even if loading fails.
        lnkNext.Enabled = True
        cmdNext.Enabled = True
        Me.ViewState.Item("rowIndex") = Me.ViewState.Item("rowIndex") - 1

        Try
            ' A missing session entry makes ToString throw; the Catch swallows it, and
            ' RowIndexForSelection is then left unchanged.
            If (Session("hashtableEmpID").ToString() <> "") Then

                If (Me.ViewState.Item("rowIndex") >= 0) Then
                    ' The status selections are cleared so the next record's values can be
                    ' selected without a second selected item remaining.
                    ddEmpFedStatus.ClearSelection()
                    ddEmpLocalStatus.ClearSelection()
                    ddEmpStateStatus.ClearSelection()
                    fp_ProcessSessionVariables(True, True, CStr(CType(Session("hashtableEmpID"), Hashtable).Item("EmpID" & Me.ViewState.Item("rowIndex"))))

                    ' Reaching index 0 means there is nothing earlier, so both Previous controls
                    ' are disabled.
                    If (Me.ViewState.Item("rowIndex") = 0) Then
                        lnkPrevious.Enabled = False
                        cmdPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    cmdPrevious.Enabled = False
                    ' Going below 0 clamps the index back to the first record.
                    Me.ViewState.Item("rowIndex") = 0
                End If

            End If
            ' This counter moves even when the index was clamped, so the two counters can differ.
            Me.ViewState("RowIndexForSelection") = CInt(Me.ViewState("RowIndexForSelection")) - 1

        Catch exc As Exception

        End Try
    End Sub
    '********************************************************************************
    ' Begin : Event Procedure lnkNext_Click
    ' Date        Description
    ' 10/28/2008  Coding to display next record after deleting last
    '             record 
    '********************************************************************************
    ' To Fetch next records
    '********************************************************************************
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        ' Moves one record forward. With Count 5 and rowIndex 3, it loads "EmpID4" and then
        ' disables Next, because 4 >= 5 - 1.
        lnkPrevious.Enabled = True
        cmdPrevious.Enabled = True
        Me.ViewState.Item("rowIndex") = Me.ViewState.Item("rowIndex") + 1

        Try
            If (Session("hashtableEmpID").ToString() <> "") Then

                ' Count serves as the upper bound, which assumes the keys run without gaps from
                ' EmpID0 to EmpID(Count-1).
                If (Me.ViewState.Item("rowIndex") < CType(Session("hashtableEmpID"), Hashtable).Count) Then
                    ddEmpFedStatus.ClearSelection()
                    ddEmpLocalStatus.ClearSelection()
                    ddEmpStateStatus.ClearSelection()
                    fp_ProcessSessionVariables(True, True, CStr(CType(Session("hashtableEmpID"), Hashtable).Item("EmpID" & Me.ViewState.Item("rowIndex"))))

                    If (Me.ViewState.Item("rowIndex") >= CType(Session("hashtableEmpID"), Hashtable).Count - 1) Then
                        lnkNext.Enabled = False
                        cmdNext.Enabled = False
                    End If
                Else
                    ' Past the end, the increment is undone, so the index stays on the last
                    ' record.
                    lnkNext.Enabled = False
                    cmdNext.Enabled = False
                    Me.ViewState.Item("rowIndex") = Me.ViewState.Item("rowIndex") - 1
                End If
            End If
            ' Incremented even when the step was undone, mirroring the Previous handler.
            Me.ViewState("RowIndexForSelection") = CInt(Me.ViewState("RowIndexForSelection")) + 1

        Catch exc As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Both image buttons reuse the link handlers, which ignore their arguments.
    ''' </summary>
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        lnkPrevious_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        lnkNext_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Fills both date boxes from the chosen shortcut and shows panel "7". A choice of "Custom", in
    ''' any case, leaves the dates as typed.
    ''' </summary>
    Protected Sub cmbDateShortCuts_SelectedIndexChanged(ByVal Sender As Object, ByVal e As EventArgs) Handles cmbDateShortCuts.SelectedIndexChanged
        ' With On Error Resume Next, a failing step is skipped and the rest of the procedure still
        ' runs.
        On Error Resume Next
        If UCase(cmbDateShortCuts.Text) = "CUSTOM" Then
            Exit Sub
        End If

        gp_selStaticDate(cmbDateShortCuts.SelectedItem.Text, fs_StartDate, fs_EndDate)

        ' The flag is raised only while the two boxes are written.
        fSkipDDChange = True
        txtStartDate.Text = CType(fs_StartDate, String)
        txtEndDate.Text = CType(fs_EndDate, String)
        fSkipDDChange = False

        PanelToShow.Text = Convert.ToString("7")
    End Sub

    ''' <summary>
    ''' A date typed by the user moves the shortcut list to its last item, unless fSkipDDChange is
    ''' set.
    ''' </summary>
    Protected Sub txtStartDate_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtStartDate.TextChanged
        If fSkipDDChange = False Then
            cmbDateShortCuts.SelectedIndex = cmbDateShortCuts.Items.Count - 1
        End If

    End Sub
    Protected Sub txtEndDate_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEndDate.TextChanged
        If fSkipDDChange = False Then
            cmbDateShortCuts.SelectedIndex = cmbDateShortCuts.Items.Count - 1
        End If
    End Sub
    ''' <summary>
    ''' The image button and the link share fp_RefreshEmployeeTotals.
    ''' </summary>
    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click
        fp_RefreshEmployeeTotals()
    End Sub
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
        fp_RefreshEmployeeTotals()
    End Sub

    ''' <summary>
    ''' Both task controls go through fp_RedirecttoToDo, which checks the permission.
    ''' </summary>
    Protected Sub cmdViewTasks_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdViewTasks.Click
        fp_RedirecttoToDo()
    End Sub
    Protected Sub lnkViewTasks_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewTasks.Click
        fp_RedirecttoToDo()
    End Sub

    ''' <summary>
    ''' Redirects to the task list when gf_GetSingleSecuritySetting(55, 0, 5) allows it, and shows
    ''' an alert otherwise.
    ''' </summary>
    Private Sub fp_RedirecttoToDo()
        If gf_GetSingleSecuritySetting(55, 0, 5) = True Then
            ' EmployeeID comes from Session("txtEmpID") while the linked record ID comes from the
            ' text box. Both are URL-encoded, and EntryType is fixed at 0.
            Response.Redirect("../ToDo/Tasks.aspx?EmployeeID=" & Server.UrlEncode(Session("txtEmpID")) & "&pParticularLinkedRecordID=" & Server.UrlEncode(txtEmpID.Text) & "&EntryType=" & 0)
        Else
            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
        End If
    End Sub

    ''' <summary>
    ''' Reuses the image button handler with Nothing for both arguments.
    ''' </summary>
    Protected Sub lnkTasks_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkTasks.Click
        cmdTasks_Click(Nothing, Nothing)
    End Sub
    Protected Sub cmdTasks_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTasks.Click
        ' This handler only alerts when permission is lacking; when permitted, it does nothing
        ' further.
        If (gf_GetSingleSecuritySetting(55, 1, 5)) = False Then
            Alert.Show("You need a higher level of permissions to access this feature.", "alert")
        End If
    End Sub

End Class
