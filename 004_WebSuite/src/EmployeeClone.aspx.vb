' Copies an existing employee record into a new one under a new ID, along with that employee's
' group and security setup. On first load the page caches an employee pick list in session and may
' pre-fill the source ID from session; users without the read-all right are always locked to their
' own user ID. Either save control runs fp_CreateClone, which validates both IDs, copies every
' column of the source row into a new row, and then calls gp_UpdateGroupTables and fp_SecuritySave
' for the new ID. fp_SecuritySave picks the copy method from the source's EmpNSS value and writes
' SecurityTable rows, mostly through ff_setSecuritySettings. All database work uses the connection
' in Session("cnGlobal") as is; nothing here opens or closes it.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI

Partial Public Class EmployeeClone
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Page-level reader field; fp_CreateClone declares a local DataRow also named dr, which
    ''' shadows it inside that method.
    ''' </summary>
    Dim dr As OleDbDataReader

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(mdlGProc.gs_SessionExpireMessage)
            Response.End()
        End If

        ' Only on the first request; postbacks keep the cached list and whatever source ID the
        ' user typed.
        If Not Page.IsPostBack Then

            fp_PopulateCloneCombo()

            ' Pre-fills the source box from an ID another page left in session, trimmed and with
            ' single quotes doubled before it goes into the query. If the query throws, the box
            ' keeps its current value.
            If Session("txtEmpID") <> "" Then
                'Check that the emp id exists in the Employee table
                Dim oCmd As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM Employee WHERE EmployeeID='" & Replace(Trim(CStr(Session("txtEmpID"))), "'", "''") & "'", DirectCast(Session("cnGlobal"), OleDbConnection))
                Try
                    ' The count comes back as an Object and is compared late-bound; a count of 1
                    ' fills the box, 0 clears it.
                    If oCmd.ExecuteScalar > 0 Then txtEmpClone.Text = CStr(Session("txtEmpID")) Else txtEmpClone.Text = ""
                Catch ex As Exception

                Finally
                    oCmd.Dispose()
                    oCmd = Nothing
                End Try
            End If
        End If

        txtCloneID.Focus()

        ' Runs on every request and after the pre-fill, so a restricted user's source ID is reset
        ' to their own user ID even after a postback, and the box and list button are disabled.
        If Session("AllowReadUpdateDeleteAll_Emp") = False Then
            txtEmpClone.Text = Session("gs_UserID")
            txtEmpClone.Enabled = False
            imgList.Enabled = False
        End If

        ' Client attributes are not kept between requests, so they are added again each time.
        control_Attributes()

    End Sub

    ''' <summary>
    ''' Caches rows of EmployeeID plus a display string "ID |. Last |. First" in
    ''' Session("EmpCloneData"), excluding rows whose IsSub is -1.
    ''' </summary>
    Private Sub fp_PopulateCloneCombo()
        Dim ls_SQL As String
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' On the SQL provider + yields NULL if any part is NULL, so coalesce turns a missing
            ' name into ''. Example: E01, Smith, NULL gives "E01 |. Smith |. ".
            ls_SQL = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
        Else
            ' The other branch uses the & operator, which treats a Null name as an empty string.
            ls_SQL = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End If
        ls_SQL = ls_SQL & " FROM Employee WHERE IsSub <>-1  "
        Session("EmpCloneData") = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 10, CInt(Session("MaximumRecords")), True)
    End Sub

    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        fp_CreateClone()
    End Sub

    ''' <summary>
    ''' Returns True when the new ID already exists and also when the check itself fails, so the
    ''' caller aborts in both cases. A count of 0 is the only way to get False.
    ''' </summary>
    Private Function ff_IsDuplicateEmpID(ByVal NewEmpID As String) As Boolean
        Dim vResult As Boolean
        'Check that this is not a duplicate ID
        Dim oCmd As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM Employee WHERE EmployeeID='" & Replace(Trim(NewEmpID), "'", "''") & "'", DirectCast(Session("cnGlobal"), OleDbConnection))
        Dim ls_Msg As String
        Try
            If oCmd.ExecuteScalar > 0 Then

                ' The custom employee label from session is inserted twice into the alert text.
                Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("gs_Employee_CusLabels_0") & "  ID. " & Session("gs_Employee_CusLabels_0") & "  ID must be a unique value.'); </script>")
                vResult = True
            Else
                vResult = False
            End If

        Catch ex As Exception
            Alert.Show("Unable to verify that the " & Session("gs_Employee_CusLabels_0") & " ID is unique. Please try again.", "alert")
            vResult = True
        Finally
            oCmd.Dispose()
            oCmd = Nothing
            ls_Msg = Nothing
        End Try
        Return vResult

    End Function
    ''' <summary>
    ''' Checks run in a fixed order: non-empty source, non-empty target, reserved name, duplicate
    ''' ID, then add permission. Only after all of them pass is the source row read and copied.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim oCmd As OleDbCommand
        Dim ls_Arr() As String
        Dim ldt_Date As Date
        Dim ls_SQL, ls_SearchID As String

        Try
            If String.Concat(txtEmpClone.Text.Trim, "") = "" Then
                Alert.Show("Invalid " & Session("gs_Employee_CusLabels_0") & " ID.", "alert")
                txtEmpClone.Focus()
                Exit Sub
            End If

            If String.Concat(txtCloneID.Text.Trim, "") = "" Then
                Alert.Show("Clone to cannot be empty!", "alert")
                txtCloneID.Focus()
                Exit Sub
            End If

            ' Compared in upper case, so "Supervisor" and "supervisor" are both rejected.
            If txtCloneID.Text.ToUpper = "SUPERVISOR" Then
                Alert.Show("This is a reserved Login Name. Please enter a different login name.", "alert")
                txtCloneID.Focus()
                Exit Sub
            End If

            'Check that this is not a duplicate ID
            If ff_IsDuplicateEmpID(txtCloneID.Text.Trim) Then Exit Sub

            If Session("AllowAddNew_Emp") = False Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language=Javascript> alert('You dont have security permission to Add New Employee.') </script>")
                Exit Sub
            End If

            ls_SearchID = txtEmpClone.Text

            'For Employee Clone Retain the Lock value in the new Employee record

            ls_SQL = "SELECT Employee.* FROM Employee WHERE EmployeeID='" & Replace(ls_SearchID, "'", "''") & "';"

            ' The OleDbCommandBuilder derives an INSERT from this single-table SELECT, so
            ' da.Update can write the new row.
            Dim da As Data.OleDb.OleDbDataAdapter = New Data.OleDb.OleDbDataAdapter(ls_SQL, DirectCast(Session("cnGlobal"), OleDbConnection))
            Dim dt As New DataTable
            Dim objBuilder As OleDbCommandBuilder
            Dim dr As DataRow

            objBuilder = New OleDbCommandBuilder(da)

            da.Fill(dt)

            dr = dt.NewRow()
            ' If the source ID no longer exists, Rows(0) throws. The outer Catch then shows the
            ' "not available" message and nothing is inserted. ItemArray copies every column,
            ' including the lock value.
            dr.ItemArray = dt.Rows(0).ItemArray

            ' Only EmployeeID, LoginID and BQUser differ from the source; BQUser is reset to False
            ' rather than inherited.
            dr("EmployeeID") = txtCloneID.Text
            dr("LoginID") = gf_ValidateID("Employee", "LoginID", 50, String.Concat(txtCloneID.Text.Trim, ""), DirectCast(Session("cnGlobal"), OleDbConnection), True, txtCloneID.Text.Trim)
            dr("BQUser") = False
            ' The filled source row stays Unchanged, so Update sends exactly one INSERT, for the
            ' added row.
            dt.Rows.Add(dr)
            da.Update(dt)
            da.Dispose()
            da = Nothing
            dt = Nothing
            objBuilder.Dispose()
            objBuilder = Nothing
            dr = Nothing

            ' Reached only after the insert succeeded, because any exception above jumps straight
            ' to the Catch.
            gp_UpdateGroupTables(DirectCast(Session("cnGlobal"), OleDbConnection), txtCloneID.Text.Trim, "Employee", CStr(Session("gs_DataProvider")), "")

            fp_SecuritySave(True, txtCloneID.Text)

            ' Closes the popup and asks the opener to refresh; if the opener call fails, the
            ' script still closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

            Session("NewECloneID") = txtCloneID.Text.Trim

            ' Logging failures are caught here so they don't reach the outer Catch and show the
            ' error alert after a successful clone.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString, "Employee", "Clone", txtCloneID.Text)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ' Every exception in the block, whatever its cause, shows this same message.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language=Javascript> alert('Status: Record used for Cloning is not available in the  Database. It may be deleted by another user.') </script>")
        Finally
            ' Finally also runs on the Exit Sub paths above, so the target box is cleared after
            ' every save attempt, including rejected ones.
            txtCloneID.Text = ""
            ls_SQL = Nothing
            oCmd = Nothing
            ls_Arr = Nothing
            ldt_Date = Nothing
            ls_SearchID = Nothing
        End Try
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        ' Typing a '[' empties the box before the lookup script runs.
        txtEmpClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsEmpClone(this,event)")
        txtEmpClone.Attributes.Add("autocomplete", "off")
        txtEmpClone.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpClone')")

    End Sub

    Protected Sub lnkSave_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub

    Sub control_Attributes()

        ' Opens the list popup and passes txtEmpClone as reqtextbxName in the query string.
        imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtEmpClone&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtCloneID.Attributes.Add("onblur", "javascript:CleanString(this);gf_HideListBox('lstMatch',this.id,'EmployeeClone.aspx',' |. ')")
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

    End Sub

    ''' <summary>
    ''' Writes one default settings string for each module ID from 0 to 73, 74 writes in all. A
    ''' failure in one write doesn't stop the loop; strErrMsg ends up holding the last error text.
    ''' </summary>
    Private Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        Dim ls_Setting As String
        Dim i As Integer
        Dim strErrMsg As String = String.Empty

        ls_Setting = String.Empty

        For i = 0 To 73
            ls_Setting = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", i)
            ff_setSecuritySettings(i, ls_EmpID, ls_Setting, strErrMsg)
        Next i

    End Sub

    ''' <summary>
    ''' Upsert keyed on (ModuleID, EmployeeID): returns 0 when the update or insert ran and 1 on any
    ''' exception, with the message and stack trace in strErrMsg.
    ''' </summary>
    Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        '---------------------------------------------------------------------'
        'Usage          :   Update the Employee Security Table for Override  '
        '                   the existing settings with the current selection '
        ' Arguments:            moduleID --->Id of the Module whose settings  '
        '                                    to change                       '
        '                       EmpID    --->Employee Id                     '
        '---------------------------------------------------------------------'
        Dim iResult As Integer
        Dim strCheckSql, strInsertSql, strUpdateSql As String
        Dim objCmd As OleDbCommand
        Dim oRs As OleDbDataReader
        ' Settings are always stored ending in "|", for example "1|0" becomes "1|0|".
        If Not strSettings.EndsWith("|") Then strSettings = strSettings & "|"

        strCheckSql = "Select * from SecurityTable where ModuleID="
        strCheckSql = strCheckSql & moduleID
        strCheckSql = strCheckSql & " and EmployeeId='" & Replace(EmpId, "'", "''") & "'"

        strInsertSql = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values("
        strInsertSql = strInsertSql & moduleID & ",'"
        strInsertSql = strInsertSql & Replace(EmpId, "'", "''") & "','"
        strInsertSql = strInsertSql & Replace(strSettings, "'", "''") & "')"

        strUpdateSql = "Update SecurityTable set Settings='"
        strUpdateSql = strUpdateSql & Replace(strSettings, "'", "''") & "' where EmployeeId='"
        strUpdateSql = strUpdateSql & Replace(EmpId, "'", "''") & "' and ModuleID="
        strUpdateSql = strUpdateSql & moduleID & ""

        Try
            objCmd = New OleDbCommand(strCheckSql, DirectCast(Session("cnGlobal"), OleDbConnection))
            ' The reader is closed before the command is reused, because an OleDb connection
            ' allows only one open reader at a time.
            oRs = objCmd.ExecuteReader()
            If (oRs.Read()) Then
                oRs.Close()
                objCmd.CommandText = strUpdateSql
                Try
                    objCmd.ExecuteNonQuery()
                    iResult = 0
                Catch exp As Exception
                    iResult = 1
                    strErrMsg = exp.Message & vbCrLf & "(" & exp.StackTrace & ")" & vbCrLf
                End Try
            Else
                oRs.Close()
                objCmd.CommandText = strInsertSql
                Try
                    objCmd.ExecuteNonQuery()
                    iResult = 0
                Catch exp As Exception
                    iResult = 1
                    strErrMsg = exp.Message & vbCrLf & "(" & exp.StackTrace & ")" & vbCrLf
                End Try
            End If
            objCmd = Nothing
        Catch exp As Exception
            strErrMsg = exp.Message & vbCrLf & "(" & exp.StackTrace & ")" & vbCrLf
            iResult = 1
        Finally
            ' Covers the case where ExecuteReader or Read threw before a branch closed the reader.
            If (Not (oRs Is Nothing)) Then
                oRs.Close()
            End If
            If Not (objCmd Is Nothing) Then
                objCmd.Dispose()
            End If

        End Try
        ff_setSecuritySettings = iResult
    End Function
    ''' <summary>
    ''' The security type comes from the source employee's EmpNSS, and an empty value means
    ''' "Default". The rows written are keyed by the new ID: txtCloneID in the first two cases and
    ''' EmpID in the template case.
    ''' </summary>
    Private Sub fp_SecuritySave(ByVal explicitlyUpdate As Boolean, ByVal EmpID As String)
        Dim ls_strSQL As String = String.Empty
        Dim ls_SecurityType As String = String.Empty
        Dim j As Integer
        Dim objCmd As OleDbCommand
        Dim adpTemplate As OleDbDataAdapter = Nothing

        ls_strSQL = "SELECT EmpNSS FROM Employee WHERE EmployeeID = '" & Replace(txtEmpClone.Text, "'", "''") & "';"

        ls_SecurityType = gf_ExecuteQueryScalar(ls_strSQL, DirectCast(Session("cnGlobal"), OleDbConnection))
        If ls_SecurityType = "" Then
            ls_SecurityType = "Default"
        End If

        Dim strAdminMask As String
        Dim strDefaultCategory As String

        Select Case ls_SecurityType
            Case "Default", ""
                fp_AssignSecurityDefaults(txtCloneID.Text.Trim)
            Case "Custom"
                Dim tempZero As String = String.Empty
                Dim tempEmpId As String = String.Empty
                Try
                    ' Custom copies only the module-0 row. The part before the first "|" is
                    ' replaced by the encrypted new ID, for example "X|a|b" becomes DoEncrypt(new)
                    ' & "|a|b".
                    tempZero = gf_GetSecuritySettings(0, txtEmpClone.Text, DirectCast(Session("cnGlobal"), OleDbConnection), False, False)
                    If tempZero.Trim <> "" Then
                        ' If the string contains no "|", IndexOf returns -1, Remove throws, and
                        ' the alert below is shown.
                        tempZero = tempZero.Remove(0, tempZero.IndexOf("|"))
                        tempEmpId = DoEncrypt(txtCloneID.Text)
                        tempEmpId = tempEmpId & tempZero
                    End If
                    ' An empty source value leaves tempEmpId empty, and a row with empty settings
                    ' is inserted.
                    ls_strSQL = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values(0,'" & Replace(txtCloneID.Text, "'", "''") & "','" & Replace(tempEmpId, "'", "''") & "')"
                    gf_ExecuteQuery(DirectCast(Session("cnGlobal"), OleDbConnection), ls_strSQL)
                Catch ex As Exception
                    Alert.Show("Security settings could not be copied to the new " & Session("gs_Employee_CusLabels_0") & ".", "alert")
                End Try


            Case Else
                Dim tempSettings As String = String.Empty
                Dim tempErr As String = String.Empty
                objCmd = New OleDbCommand()
                strAdminMask = ""
                Dim dt As New DataTable()
                Try

                    ' Keeps the first segment of the new employee's own module-0 row if one
                    ' exists, and otherwise uses the encrypted ID. For example "ENC|x|y" becomes
                    ' "ENC|".
                    ls_strSQL = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = '" & Replace(EmpID, "'", "''") & "'"
                    objCmd.CommandText = ls_strSQL
                    objCmd.CommandType = CommandType.Text
                    objCmd.Connection = DirectCast(Session("cnGlobal"), OleDbConnection)
                    ' When no row is found, ExecuteScalar returns Nothing, and & "" turns it into
                    ' an empty string.
                    strAdminMask = objCmd.ExecuteScalar & ""

                    If strAdminMask.Trim = "" Then
                        strAdminMask = DoEncrypt(EmpID)
                        strAdminMask = strAdminMask & "|"
                    Else
                        Dim strAMask() As String = Split(strAdminMask, "|")
                        strAdminMask = strAMask(0) & "|"
                    End If

                    ls_strSQL = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName='" & Replace(ls_SecurityType, "'", "''") & "' ORDER BY ModuleID;"
                    adpTemplate = New OleDbDataAdapter(ls_strSQL, DirectCast(Session("cnGlobal"), OleDbConnection))
                    adpTemplate.Fill(dt)
                    For j = 0 To dt.Rows.Count - 1
                        ' The template's module-0 settings keep everything after the first "|",
                        ' behind the mask. For example, mask "ENC|" and template "T|a|b" give
                        ' "ENC|a|b".
                        If CShort(dt.Rows(j).Item(0)) = 0 Then
                            strDefaultCategory = dt.Rows(j).Item(1) & ""

                            strDefaultCategory = strDefaultCategory.Substring(strDefaultCategory.IndexOf("|") + 1)
                            tempSettings = strAdminMask & strDefaultCategory & ""
                        ElseIf j = 1 Then
                            tempSettings = dt.Rows(j).Item(1) & ""
                            If tempSettings.Length < 24 Then
                                tempSettings = tempSettings & "1|"
                            End If
                        Else
                            tempSettings = dt.Rows(j).Item(1) & ""
                        End If

                        ' The first failed write throws and ends the loop. Modules already written
                        ' stay written and later ones are skipped.
                        If ff_setSecuritySettings(CInt(dt.Rows(j).Item(0)), EmpID, tempSettings, tempErr) <> 0 Then
                            Throw New Exception(tempErr)
                        End If
                    Next j

                Catch ex As Exception
                    Alert.Show("Security settings could not be applied to the new " & Session("gs_Employee_CusLabels_0") & ".", "alert")
                Finally
                    ' The template adapter exists only if the SQL ran that far, hence the Nothing
                    ' check.
                    If Not adpTemplate Is Nothing Then adpTemplate.Dispose()
                    adpTemplate = Nothing
                    dt.Dispose()
                    dt = Nothing
                    objCmd.Dispose()
                    objCmd = Nothing
                End Try
        End Select
    End Sub
End Class
