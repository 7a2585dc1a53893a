' Looks up the classification for a time or expense entry and runs the web login, all through the
' connection held in Session("cnGlobal"). gf_GetClassification keeps a given classification;
' otherwise it uses the project-control classification when the project's control is on, and then
' the employee's title. gf_CheckSFSClassification finds the classification in the project's fee
' schedule instead. gf_LoginValidateCode records session details and rejects unlicensed setups and
' out-of-date databases. It then checks the licence, web-user status and password in that order,
' loads security and settings, logs the logon and closes the connection. gf_ValidateViewState
' loads the application settings before handing off to the login.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports System.Net.Mail


Partial Public Module mdlGProc
#Region " Public function "
#Region "  Others "

    ''' <summary>
    ''' An empty classification is filled in and a non-empty one comes back unchanged. On any error
    ''' the function returns whatever value pClassificationValue held at that moment.
    ''' </summary>
    Public Function gf_GetClassification(ByVal pClassificationValue As String, ByVal pProjectID As String, ByVal pEmpID As String) As String
        Try

            Dim vClassification As String
            If pClassificationValue = "" Then
                vClassification = ""
                ' Only an exact "0" counts as project control being on. An empty result, such as
                ' for an unknown project, falls through to the employee title. Single quotes are
                ' doubled so that each ID fits inside its SQL literal.
                If gf_ExecuteQueryScalar("SELECT ProjectControlOff FROM Project " & _
                                                    "WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'", _
                                                    HttpContext.Current.Session("cnGlobal")) = "0" Then
                    ' Control rows of type 1 are keyed by the employee, held in ControlID.
                    vClassification = gf_ExecuteQueryScalar("SELECT Classification FROM Projectcontrol " & _
                                                            "WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "'" & _
                                                            " AND ControlID = '" & Replace(pEmpID, "'", "''") & "' " & _
                                                            "AND ControlType = 1 ", _
                                                            HttpContext.Current.Session("cnGlobal"))
                End If
                
                If vClassification = "" Then
                    ' The appended "" turns a Nothing result into an empty string.
                    pClassificationValue = gf_ExecuteQueryScalar("SELECT EmpTitle FROM Employee WHERE EmployeeID='" & Replace(pEmpID, "'", "''") & "'", HttpContext.Current.Session("cnGlobal")) & ""
                Else
                    pClassificationValue = vClassification
                End If


            End If
            Return pClassificationValue
        Catch ex As Exception
            Return pClassificationValue
        End Try
    End Function

    Public Function gf_CheckSFSClassification(ByVal pProjectID As String, ByVal pActivityID As String, ByVal pEmployeeID As String) As String
        Try
            ' A project with no FSID has no fee schedule, so the result is "".
            Dim vFSID As String = gf_ExecuteQueryScalar("SELECT FSID FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';", HttpContext.Current.Session("cnGlobal"))
            Dim vSql As String
            Dim vReturnValue As String = ""
            If vFSID <> "" Then
                vSql = "SELECT fsd.Classification "
                ' A fee schedule detail row matches when its activity equals pActivityID directly
                ' or through an activity group. Its employee must also match, either directly or
                ' through an employee group.
                vSql = vSql & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                vSql = vSql & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                vSql = vSql & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                vSql = vSql & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                vSql = vSql & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                vSql = vSql & " WHERE ((FSID = '" & Replace(vFSID, "'", "''") & "') "
                vSql = vSql & " AND ((fsd.ActivityID = '" & Replace(pActivityID, "'", "''") & "' OR "
                vSql = vSql & "ActivityGroupDetail.ActivityID = '" & Replace(pActivityID, "'", "''") & "') AND "
                vSql = vSql & "(fsd.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "' OR "
                vSql = vSql & "EmployeeGroupDetail.EmployeeID = '" & Replace(pEmployeeID, "'", "''") & "'))) ORDER BY PriorityNumber ASC;"
                ' The scalar call takes the first row, so the match with the lowest PriorityNumber
                ' wins. For example, rows with priorities 1 "SR" and 3 "JR" give "SR".
                vReturnValue = gf_ExecuteQueryScalar(vSql, HttpContext.Current.Session("cnGlobal"))
                Return vReturnValue
            Else
                Return ""
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

#End Region


#Region " Login Helper "
    Public Function gf_LoginValidateCode(ByVal pUserID As String, ByVal pPassword As String, Optional ByRef RtnEvalMsg As String = "", Optional ByRef RtnStatusMsg As String = "") As Boolean

        HttpContext.Current.Session("gs_ClientIPAddress") = HttpContext.Current.Request.UserHostName
        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
        HttpContext.Current.Session("SessionExpired") = "False"

        Call gp_cnGlobal(True)

        'Check Per computer Enterprise Version
        If InStr(1, HttpContext.Current.Session("gs_ConnectString").ToString(), "SQLOLEDB") <> 0 And UCase(HttpContext.Current.Session("ProdCode")) = "REG" Then
            HttpContext.Current.Response.Write(("<P><P><U><Center><B><FONT Face= 'Arial' color ='darkBlue' size=4 >Invalid " + HttpContext.Current.Session("gs_MyProductName") + " Enterprise License Number" _
                                                & "</B><br><P></U><P>" _
                                                + "<FONT Face= 'Arial' color ='black' size=3 >You don't have a valid License for " + HttpContext.Current.Session("gs_MyProductName") + " Enterprise version.<br>To purchase License for Enterprise version please call Acme Corp.") & "<BR> <P>")
            HttpContext.Current.Session("gs_ConnectString") = ""
            HttpContext.Current.Session("cnGlobal") = Nothing
            HttpContext.Current.Response.End()
            Return False
        Else

            'Check the database version
            Dim sVersion As String = gf_ExecuteQueryScalar("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", _
                                                    HttpContext.Current.Session("cnGlobal"))
            ' An empty version, which means no row or a failed query, is let through. Any other
            ' value that differs from the expected one blocks the login and closes the connection.
            If sVersion <> "13.00" AndAlso sVersion <> "" Then

                'Show the message to the user.
                Dim sString As String = ""
                sString = "The system has detected that your database needs "
                sString = sString & "to be updated to the current version.\n"
                sString = sString & "System cannot open this file unless the file is updated.\n\n"
                sString = sString & "Please contact your system administrator."

                Alert.Show(sString, "alert")
                Try
                    HttpContext.Current.Session("cnGlobal").Close()
                Catch
                End Try

                Return False

            Else
                ' The flag is reset first so a value left from an earlier login in the session is
                ' not kept. gp_SetSecuritySessionVariables may then turn it on.
                HttpContext.Current.Session("gb_SecurityOn") = False
                ' AndAlso runs each check only when the earlier ones passed. RtnStatusMsg
                ' therefore carries the message of the first check that failed.
                If gf_IsLicencedCopy(RtnEvalMsg, RtnStatusMsg) AndAlso gf_IsWebUser(pUserID.Trim, RtnStatusMsg) AndAlso gf_IsValidBQPassword(pUserID.Trim, pPassword.Trim, RtnStatusMsg) Then
                    gp_SetSecuritySessionVariables()
                    ' Module, report, other-user and system-setting security are loaded only when
                    ' security is on. Settings, decimal format, labels and activities are loaded
                    ' in every case.
                    If HttpContext.Current.Session("gb_SecurityOn") = True Then
                        gp_GetMainSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        'for standard reports
                        gp_GetStandardReportsSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gp_getOtherUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gf_GetSystemSettingUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                    End If
                    gp_GetWebiSettings()
                    gp_SetDecFormat()
                    gp_GetCustomLabels()      'for receiving/terms report
                    gp_GetCustomActivities()
                    Dim pbUserLog As Boolean = False
                    ' Or evaluates both sides, so gf_UserLog always runs. In evaluation mode the
                    ' logon counts as successful even if the user log fails.
                    pbUserLog = gf_UserLog(HttpContext.Current.Session("gs_UserID"), "LOGON") Or HttpContext.Current.Session("InEvalMode")
                    Try
                        ' The connection is closed once all settings are loaded, whichever way the
                        ' user log turned out.
                        HttpContext.Current.Session("cnGlobal").Close()
                    Catch
                    End Try
                    If pbUserLog Then
                        Try
                            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Login", "Logged In", Trim(HttpContext.Current.Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & HttpContext.Current.Session("gs_UserID").ToString & ")")
                        Catch ex As Exception
                        End Try
                        Return True
                    Else
                        ' When the logon is refused, the message comes from Session("gsMessage")
                        ' and the stored user ID and password are cleared.
                        RtnStatusMsg = HttpContext.Current.Session("gsMessage")
                        HttpContext.Current.Session("gs_UserID") = ""
                        HttpContext.Current.Session("gs_UserPassword") = ""
                        Return False
                    End If
                Else
                    Try
                        ' Event-log failures are swallowed so they cannot change the login result.
                        WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Security", "Login Failed", pUserID.Trim & " tried to login but failed.")
                    Catch ex As Exception
                    End Try
                    Try
                        HttpContext.Current.Session("cnGlobal").Close()
                    Catch
                    End Try
                End If
            End If
        End If
        Return False
    End Function
#End Region


#Region " Viewstate Helper"

    Public Function gf_ValidateViewState(ByVal pUserID As String, ByVal pPassword As String) As Boolean
        ' An empty user ID returns False without loading settings or touching the connection.
        If pUserID <> "" Then
            gp_LoadApplicationSettings()
            If gf_LoginValidateCode(pUserID, pPassword) Then
                'Gain access
                Return True
            Else
                'Something is wrong
                Return False
            End If
        Else
            Return False
        End If
    End Function

#End Region


#End Region 'End Public function

End Module
