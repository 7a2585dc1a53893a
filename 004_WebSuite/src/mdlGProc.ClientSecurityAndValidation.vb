' Per-user helpers for web pages: record that the signed-in employee has used an activity, expense
' or project item, show exception details as a browser alert, load client-screen permissions, and
' validate three custom text fields. They share state through the ASP.NET session. The user ID,
' data provider, connection and security switch are read from it. gf_GetClientSecurity writes its
' results back as session flags, so it must run before a page reads any Allow..._Client or
' ..._ClientCon flag, because it first resets them all to True.
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports System.Drawing.Color
Imports System.Web.HttpServerUtility
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Type
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports QueryExtension


Partial Public Module mdlGProc

    ' Written out by refused screens in the folders below the root (as gs_SecurityPermissionMessageRoot at the root).
    Public gs_SecurityPermissionMessage As String = "<script type='text/javascript'>alert('You do not have permission to use this screen.');window.location.href='../Home.aspx';</script>"

    ''' <summary>
    ''' Adds one EmployeeControl row linking the session user to pID, unless such a row already
    ''' exists. Only the pTable values "Activity", "Expense" and "Project" write anything, and any
    ''' other name does nothing. Errors are swallowed by the empty Catch, so a failed lookup or
    ''' insert is silent to the caller.
    ''' </summary>
    Sub gp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)
        Dim SQL As String
        Dim ls_Result As String

        ' DoAll only relaxes this blank-ID check; nothing else in the routine reads it.
        If pID.Trim = "" And Not DoAll Then Exit Sub
        If pTable.Trim = "" Then Exit Sub
        Try
            Select Case pType
                ' The "DELETE" branch is empty, so that pType writes nothing here.
                Case "DELETE" 'Use Stored Procedure
                Case Else
                    ' Single quotes are doubled so the values can sit inside quoted SQL literals,
                    ' e.g. O'Hare becomes O''Hare.
                    Dim ls_ID As String = pID.Replace("'", "''")
                    ' If gs_UserID is missing from the session, ToString throws, the Catch takes
                    ' over and no row is written.
                    Dim ls_UserID As String = System.Web.HttpContext.Current.Session("gs_UserID").ToString.Replace("'", "''")
                    'Update Transaction date for new control
                    Select Case pTable
                        ' Activity rows use ControlType 2; the Expense branch uses 3 and the
                        ' Project branch uses 1, with otherwise identical steps.
                        Case "Activity"
                            'Check if ID exists 
                            SQL = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" & ls_UserID & "' AND ControlType =2 AND ControlID='" & ls_ID & _
                    "';"
                            ls_Result = gf_ExecuteQueryScalar(SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                            ' An empty result is treated like a zero count, so the row is inserted
                            ' in both cases.
                            If ls_Result = "0" Or ls_Result = "" Then
                                SQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                ' With provider "SQL" (compared upper-cased), the GUID goes in as
                                ' quoted text and the UTC time as ISO text. Any other provider
                                ' gets the {guid {...}} escape and the numeric date from
                                ' gf_GetDecimalDate.
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    ' Guid.NewGuid().ToString gives the hyphenated 36-character
                                    ' form, which is wrapped in braces here.
                                    SQL = SQL & " VALUES ('{" & System.Guid.NewGuid().ToString & "}','" & ls_UserID & "',2,'" & ls_ID & "','" & gf_ConvertDateToISOFormat(System.DateTime.UtcNow) & "');"
                                Else
                                    SQL = SQL & " VALUES ({guid {" & System.Guid.NewGuid().ToString & "}},'" & ls_UserID & "',2,'" & ls_ID & "'," & gf_GetDecimalDate(System.DateTime.UtcNow) & ");"
                                End If
                                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), SQL)
                            End If
                        ' Same check-then-insert sequence as Activity, keyed on ControlType 3.
                        Case "Expense"
                            'Check if ID exists 
                            SQL = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" & ls_UserID & "' AND ControlType =3 AND ControlID='" & ls_ID & _
                    "';"
                            ls_Result = gf_ExecuteQueryScalar(SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                            If ls_Result = "0" Or ls_Result = "" Then
                                SQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    SQL = SQL & " VALUES ('{" & System.Guid.NewGuid().ToString & "}','" & ls_UserID & "',3,'" & ls_ID & _
                                    "','" & gf_ConvertDateToISOFormat(System.DateTime.UtcNow) & "');"
                                Else
                                    SQL = SQL & " VALUES ({guid {" & System.Guid.NewGuid().ToString & "}},'" & ls_UserID & "',3,'" & ls_ID & _
                                    "'," & gf_GetDecimalDate(System.DateTime.UtcNow) & ");"
                                End If
                                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), SQL)
                            End If

                        ' Same check-then-insert sequence as Activity, keyed on ControlType 1.
                        Case "Project"
                            'Check if ID exists 
                            SQL = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" & ls_UserID & "' AND ControlType =1 AND ControlID='" & ls_ID & _
                    "';"
                            ls_Result = gf_ExecuteQueryScalar(SQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                            If ls_Result = "0" Or ls_Result = "" Then
                                SQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    SQL = SQL & " VALUES ('{" & System.Guid.NewGuid().ToString & "}','" & ls_UserID & "',1,'" & ls_ID & _
                                    "','" & gf_ConvertDateToISOFormat(System.DateTime.UtcNow) & "');"
                                Else
                                    SQL = SQL & " VALUES ({guid {" & System.Guid.NewGuid().ToString & "}},'" & ls_UserID & "',1,'" & ls_ID & _
                                    "'," & gf_GetDecimalDate(System.DateTime.UtcNow) & ");"
                                End If
                                gf_ExecuteQuery(System.Web.HttpContext.Current.Session("cnGlobal"), SQL)
                            End If

                    End Select
            End Select

        Catch err As Exception
            'Exit if Error
        End Try
    End Sub

    ''' <summary>
    ''' Writes the alert straight into the response stream only when the session's DisplayExceptions
    ''' is True; otherwise the exception produces no output at all.
    ''' </summary>
    Public Sub gp_ExceptionHandler(ByVal ex As Exception)
        'called from the Catch block of mylib event routines
        'displays browser popup to show original exception message and source
        'exception line# is not reported
        If HttpContext.Current.Session("DisplayExceptions") = True Then
            ' Apostrophes are stripped because the alert text is enclosed in single quotes. The
            ' literal \n\n is read by JavaScript as two line breaks between the message and the
            ' failing method.
            Dim msg As String = HttpUtility.JavaScriptStringEncode(ex.Message.ToString.Replace("'", "")) & "\n\n" & HttpUtility.JavaScriptStringEncode(ex.TargetSite.ToString.Replace("'", ""))
            msg = msg.Replace("'", "")
            Dim ls_stack As String = ex.StackTrace.ToString
            ' Splitting the whole trace on backslashes keeps only the text after its final
            ' backslash, normally the tail of the last frame's file path. A trace with no
            ' backslash is shown whole.
            Dim s2() As String = ls_stack.Split("\"c)
            msg = msg & "\n " & HttpUtility.JavaScriptStringEncode(s2(s2.Length - 1))
            HttpContext.Current.Response.Write("<script language=javascript> alert('" & msg & "'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Gives every client and client-contact flag a default of True. Then, when security is on and
    ''' the session user is not SUPERVISOR, it narrows those flags from the permission string
    ''' returned by gf_GetSecuritySettings for UID. Any exception sets every flag, including
    ''' giClient_SkipEmployeeControl, to False.
    ''' </summary>
    Sub gf_GetClientSecurity(ByVal UID As String, ByVal objPage As Page)
        Dim i As Short
        Dim lsSQLPermission As String
        ' Eighteen slots, 0 to 17, one per permission position; slots 7 and 17 are never read
        ' below.
        Dim abytPermission(17) As Byte
        Dim j As Short

        Try
            System.Web.HttpContext.Current.Session("AllowToUse_Client") = True
            System.Web.HttpContext.Current.Session("AllowUpdate_Client") = True
            System.Web.HttpContext.Current.Session("AllowDelete_Client") = True
            System.Web.HttpContext.Current.Session("AllowAddNew_Client") = True
            System.Web.HttpContext.Current.Session("AllowGroupToUse_Client") = True
            System.Web.HttpContext.Current.Session("AllowGroupUpdate_Client") = True
            System.Web.HttpContext.Current.Session("AllowGroupDelete_Client") = True
            System.Web.HttpContext.Current.Session("AllowAccessToAccTab_Client") = True
            System.Web.HttpContext.Current.Session("AllowAutoAddProject") = True
            System.Web.HttpContext.Current.Session("AllowClientHistory") = True
            System.Web.HttpContext.Current.Session("giClient_SkipEmployeeControl") = True
            System.Web.HttpContext.Current.Session("showCostOnAccountTabclient") = True

            System.Web.HttpContext.Current.Session("AllowToUse_ClientCon") = True
            System.Web.HttpContext.Current.Session("AllowUpdate_ClientCon") = True
            System.Web.HttpContext.Current.Session("AllowDelete_ClientCon") = True
            System.Web.HttpContext.Current.Session("AllowAddNew_ClientCon") = True

            ' Every slot starts at 1 (allowed), so positions beyond the end of a short permission
            ' string stay allowed.
            For i = 0 To 17
                abytPermission(i) = CByte("1")
            Next i

            ' The SUPERVISOR exemption is tested on the session user, while the permissions loaded
            ' below are those of UID.
            If System.Web.HttpContext.Current.Session("gb_SecurityOn") = True And System.Web.HttpContext.Current.Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                lsSQLPermission = gf_GetSecuritySettings(6, UID, System.Web.HttpContext.Current.Session("cnGlobal"), True, False)                                 'Get Task permissions for selected user.
                ' An empty field between pipes becomes 1. One Replace pass skips every other gap
                ' in a run of empty fields, hence the repeats. For example, "|0|||" becomes
                ' "|0|1||" after the first pass and "|0|1|1|" after the second.
                lsSQLPermission = lsSQLPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") 'Add permission level that does not exist.
                ' A leading pipe is taken to mean a trailing one too, and both are cut, e.g.
                ' "|0|1|1|" becomes "0|1|1".
                If Left(lsSQLPermission, 1) = "|" Then lsSQLPermission = Mid(lsSQLPermission, 2, lsSQLPermission.Length - 2)
                ' Reads every second character, so each field must be a single character; "0|1|1"
                ' sets slots 0, 1 and 2 to 0, 1 and 1. Once j passes 17 the writes throw and the
                ' inner Try blocks discard them.
                For i = 0 To Len(Trim(lsSQLPermission)) - 1 Step 2
                    Try
                        ' The slot is reset to 1 before parsing, so a non-digit character leaves
                        ' it allowed instead of keeping a stale value.
                        abytPermission(j) = CByte("1")
                    Catch
                    End Try
                    Try
                        ' A digit such as 2 is stored as-is and counts as allowed, since only 0 is
                        ' tested below.
                        abytPermission(j) = CByte(lsSQLPermission.Substring(i, 1))
                    Catch
                    End Try
                    j += 1
                Next i

                ' Slot 0 controls access to the whole client screen.
                If abytPermission(0) = 0 Then
                    System.Web.HttpContext.Current.Session("AllowToUse_Client") = False 'Remove Access to this task
                End If

                If System.Web.HttpContext.Current.Session("AllowToUse_Client") = False Then
                    objPage.MaintainScrollPositionOnPostBack = False
                    ' The message alerts and redirects to ../Home.aspx. Response.End then ends the
                    ' request by raising ThreadAbortException, which passes through the outer
                    ' Catch, so all flags are set to False on the way out.
                    HttpContext.Current.Response.Write(gs_SecurityPermissionMessage)
                    HttpContext.Current.Response.End()
                End If

                ' Slots 1 to 6 map in order to update, delete, add-new, group use, group update
                ' and group delete.
                If abytPermission(1) = 0 Then System.Web.HttpContext.Current.Session("AllowUpdate_Client") = False
                If abytPermission(2) = 0 Then System.Web.HttpContext.Current.Session("AllowDelete_Client") = False
                If abytPermission(3) = 0 Then System.Web.HttpContext.Current.Session("AllowAddNew_Client") = False
                If abytPermission(4) = 0 Then System.Web.HttpContext.Current.Session("AllowGroupToUse_Client") = False
                If abytPermission(5) = 0 Then System.Web.HttpContext.Current.Session("AllowGroupUpdate_Client") = False
                If abytPermission(6) = 0 Then System.Web.HttpContext.Current.Session("AllowGroupDelete_Client") = False

                ' Slots 12, 13, 14 and 16 control the account tab, auto-adding projects, client
                ' history and showing cost on the account tab.
                If abytPermission(12) = 0 Then System.Web.HttpContext.Current.Session("AllowAccessToAccTab_Client") = False
                If abytPermission(13) = 0 Then System.Web.HttpContext.Current.Session("AllowAutoAddProject") = False
                If abytPermission(14) = 0 Then System.Web.HttpContext.Current.Session("AllowClientHistory") = False
                If abytPermission(16) = 0 Then System.Web.HttpContext.Current.Session("showCostOnAccountTabclient") = False

                ' With fewer than 5 paid users the skip is always on. Otherwise slot 15 decides
                ' it: 0 gives False and any other value gives True.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    System.Web.HttpContext.Current.Session("giClient_SkipEmployeeControl") = True
                Else
                    System.Web.HttpContext.Current.Session("giClient_SkipEmployeeControl") = CBool(abytPermission(15)) 'Omit this filter
                End If

                ' Slots 8 to 11 govern the client-contact screen: use, update, delete and add-new.
                If abytPermission(8) = 0 Then System.Web.HttpContext.Current.Session("AllowToUse_ClientCon") = False
                If abytPermission(9) = 0 Then System.Web.HttpContext.Current.Session("AllowUpdate_ClientCon") = False
                If abytPermission(10) = 0 Then System.Web.HttpContext.Current.Session("AllowDelete_ClientCon") = False
                If abytPermission(11) = 0 Then System.Web.HttpContext.Current.Session("AllowAddNew_ClientCon") = False

            End If

        Catch ex As Exception
            ' Every flag, including the skip and show-cost flags, is forced to False, so a failure
            ' denies each action.
            For Each ls_Key As String In New String() {"AllowToUse_Client", "AllowUpdate_Client", "AllowDelete_Client", "AllowAddNew_Client", _
                                                       "AllowGroupToUse_Client", "AllowGroupUpdate_Client", "AllowGroupDelete_Client", _
                                                       "AllowAccessToAccTab_Client", "AllowAutoAddProject", "AllowClientHistory", _
                                                       "giClient_SkipEmployeeControl", "showCostOnAccountTabclient", _
                                                       "AllowToUse_ClientCon", "AllowUpdate_ClientCon", "AllowDelete_ClientCon", "AllowAddNew_ClientCon"}
                System.Web.HttpContext.Current.Session(ls_Key) = False
            Next
        End Try

    End Sub

    ''' <summary>
    ''' Checks three text boxes against types NUMERIC, DATE or CURRENCY (case-insensitive); blank
    ''' boxes and other type names are skipped. Normally the first invalid box is cleared and
    ''' focused, an alert is registered, and False is returned without checking later boxes. With
    ''' pCheckOnEdit, invalid boxes are just cleared and the result is True.
    ''' </summary>
    Function gf_ValidateCustomFields(ByVal txtOther1 As TextBox, ByVal txtOther2 As TextBox, ByVal txtOther3 As TextBox, ByVal othertype1 As String, ByVal othertype2 As String, ByVal othertype3 As String, ByVal PageName As Page, Optional ByVal pCheckOnEdit As Boolean = False) As Boolean
        'Validate Numeric, Date
        Dim i As Short
        ' Each box is paired with its type by index, so txt(i) is judged by typ(i).
        Dim txt(2) As TextBox
        Dim typ(2) As String

        txt(0) = txtOther1
        txt(1) = txtOther2
        txt(2) = txtOther3
        typ(0) = othertype1
        typ(1) = othertype2
        typ(2) = othertype3

        Try
            For i = 0 To txt.Length - 1
                If txt(i).Text <> "" Then
                    ' A Nothing type string throws at ToUpper and the outer Catch passes it on to
                    ' the caller.
                    Select Case typ(i).ToUpper
                        Case "NUMERIC"
                            ' IsNumeric runs on the trimmed text, so " 12.5 " passes while "12a"
                            ' fails.
                            If Not IsNumeric(txt(i).Text.Trim) Then
                                If pCheckOnEdit Then
                                    txt(i).Text = ""
                                Else
                                    ' All three alerts share this type and key. ClientScript
                                    ' registers a block only once per type and key, so only the
                                    ' first alert registered in a request is emitted.
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", _
                                    "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                    txt(i).Text = ""
                                    txt(i).Focus()
                                    Return False
                                End If
                            End If
                        Case "DATE"
                            If Not (IsDate(txt(i).Text.Trim)) Then
                                If pCheckOnEdit Then
                                    txt(i).Text = ""
                                Else
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", _
                                    "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                    txt(i).Text = ""
                                    txt(i).Focus()
                                    Return False
                                End If
                            End If
                        Case "CURRENCY"
                            Try
                                ' The text is parsed with currency style under the current culture
                                ' and then reformatted as currency. Under en-US, "$1,234.5" parses
                                ' to 1234.5 and ends up as "$1,234.50".
                                txt(i).Text = Convert.ToString(Double.Parse(txt(i).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txt(i).Text = Format(txt(i).Text.Trim, "Currency")
                            Catch ex As Exception
                                If pCheckOnEdit Then
                                    txt(i).Text = ""
                                Else
                                    PageName.Page.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "Alert Message", _
                                    "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                    txt(i).Text = ""
                                    txt(i).Focus()
                                    Return False
                                End If
                            End Try
                    End Select
                End If
            Next
            ' True also covers the pCheckOnEdit case where invalid boxes were silently cleared.
            Return True
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Module
