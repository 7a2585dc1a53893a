' Runs the post-login sequence for a web session and fills the session with the settings and
' permission flags that later pages read. gf_DoPostLoginWork reads the INI file and database
' settings, opens the global connection, and then passes the user through the licence, web-user
' and password checks. Only after all three succeed does it call gp_SetSecuritySessionVariables,
' which sets every permission flag to True and records through gp_IsBQSecurityOn whether the
' per-user security loaders must run. Both routines use HttpContext.Current, so they only work
' inside a request that has session state.
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports BQHelp

Partial Public Module mdlGProc

    ''' <summary>
    ''' Stores the security on/off state, then sets every listed permission and report flag to True.
    ''' When security is off, gf_DoPostLoginWork skips the per-user loaders, so these True values
    ''' are the ones the session keeps.
    ''' </summary>
    Public Sub gp_SetSecuritySessionVariables()
        ' This call replaces the False that gf_DoPostLoginWork stores before the password check,
        ' so that caller reads the real state only after this line has run.
        HttpContext.Current.Session("gb_SecurityOn") = gp_IsBQSecurityOn()

        HttpContext.Current.Session("MainSecurity_BR") = True
        HttpContext.Current.Session("MainSecurity_IR") = True
        HttpContext.Current.Session("MainSecurity_CLIENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECT") = True
        HttpContext.Current.Session("MainSecurity_EMPLOYEE") = True
        HttpContext.Current.Session("MainSecurity_Vendor") = True
        HttpContext.Current.Session("MainSecurity_TC") = True
        HttpContext.Current.Session("MainSecurity_TIMER") = True
        HttpContext.Current.Session("MainSecurity_EL") = True
        HttpContext.Current.Session("MainSecurity_SEARCH") = True
        HttpContext.Current.Session("MainSecurity_AC") = True
        HttpContext.Current.Session("MainSecurity_EC") = True
        HttpContext.Current.Session("MainSecurity_REPORTS") = True
        HttpContext.Current.Session("MainSecurity_MOREREPORTS") = True
        HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = True
        HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = True
        HttpContext.Current.Session("MainSecurity_CL") = True
        HttpContext.Current.Session("MainSecurity_UTILITIES") = True
        HttpContext.Current.Session("MainSecurity_BUDGET") = True
        HttpContext.Current.Session("MainSecurity_ESTIMATE") = True
        HttpContext.Current.Session("MainSecurity_PAYMENT") = True
        HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = True
        HttpContext.Current.Session("MainSecurity_SFS") = True
        HttpContext.Current.Session("MainSecurity_EFS") = True
        HttpContext.Current.Session("giAllowMutipleTimer") = True
        HttpContext.Current.Session("giTimerAllowRun") = True
        HttpContext.Current.Session("SYS_AllowRead") = True
        HttpContext.Current.Session("SYS_AllowUpdate") = True
        HttpContext.Current.Session("giAllowToUseTC") = True
        HttpContext.Current.Session("Module_AllowToUse_SV_Only") = True
        HttpContext.Current.Session("Module_AllowToUse_STC_Only") = True
        HttpContext.Current.Session("AllowRead_IR") = True
        HttpContext.Current.Session("giAllowToUseEL") = True
        HttpContext.Current.Session("Module_AllowToUse_EL_Only") = True
        HttpContext.Current.Session("Module_AllowToUse_SEL_Only") = True
        HttpContext.Current.Session("giAllowRead") = True
        HttpContext.Current.Session("giAgingReports") = True
        HttpContext.Current.Session("giActivityReports") = True
        HttpContext.Current.Session("giExpenseReports") = True
        HttpContext.Current.Session("giBillingReports") = True
        HttpContext.Current.Session("giClientReports") = True
        HttpContext.Current.Session("giCompanyReports") = True
        HttpContext.Current.Session("giEmployeeReports") = True
        HttpContext.Current.Session("giProjectReports") = True
        HttpContext.Current.Session("giPaymentReports") = True
        HttpContext.Current.Session("giAnalysisReports") = True
        HttpContext.Current.Session("giRecentReports") = True
        HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = True
        HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = True
        HttpContext.Current.Session("MainSecurity_SECURITY") = True
        HttpContext.Current.Session("MainSecurity_COMPANY") = True
        HttpContext.Current.Session("MainSecurity_LOGVIEWER") = True
        HttpContext.Current.Session("MainSecurity_VendorBill") = True
        HttpContext.Current.Session("MainSecurity_PurchaseOrder") = True
        HttpContext.Current.Session("MainSecurity_ReceiveItems") = True
        HttpContext.Current.Session("MainSecurity_Terms") = True
        HttpContext.Current.Session("MainSecurity_BillingSchedule") = True
        HttpContext.Current.Session("MainSecurity_Reminder") = True
        HttpContext.Current.Session("MainSecurity_Message") = True
        HttpContext.Current.Session("MainSecurity_ProjectJournalCategory") = True
        HttpContext.Current.Session("MainSecurity_Find") = True
        HttpContext.Current.Session("MainSecurity_Reviewer") = True
        HttpContext.Current.Session("MainSecurity_FileAttach") = True
        HttpContext.Current.Session("MainSecurity_PTO") = True
        HttpContext.Current.Session("MainSecurity_MemorizedInvoice") = True
        HttpContext.Current.Session("MainSecurity_AllocateHoursAndUnits") = True
        HttpContext.Current.Session("MainSecurity_CurrencyMultiplier") = True
        HttpContext.Current.Session("MainSecurity_ToDoTask") = True
        HttpContext.Current.Session("MainSecurity_WorkFlow") = True
        HttpContext.Current.Session("MainSecurity_RetainerHistory") = True
        HttpContext.Current.Session("MainSecurity_Credit_Memo") = True
        HttpContext.Current.Session("MainSecurity_Assign") = True
        HttpContext.Current.Session("MainSecurity_AutoComplete") = True
        HttpContext.Current.Session("MainSecurity_ProjectCenter") = True
        HttpContext.Current.Session("MainSecurity_Collection") = True
    End Sub

    ''' <summary>
    ''' Reports security as on only when the first character of the SUPERVISOR setting converts to
    ''' the number 1.
    ''' </summary>
    Public Function gp_IsBQSecurityOn() As Boolean
        Dim lsSupervise As String, liSupervise As Short

        ' Queries through Session("cnGlobal"), so the global connection must already be open, as
        ' it is in gf_DoPostLoginWork.
        lsSupervise = gf_GetSecuritySettings(0, "SUPERVISOR", HttpContext.Current.Session("cnGlobal"), True, False)

        If lsSupervise <> "" Then
            Try
                ' The implicit conversion of the first character to Short can throw. For example,
                ' "1..." gives 1 and "0" gives 0, while a letter such as "Y" fails and is caught
                ' as 0, which means off.
                liSupervise = Left(lsSupervise, 1)
            Catch
                liSupervise = 0
            End Try

            If (liSupervise = 1) Then
                gp_IsBQSecurityOn = True
            Else
                gp_IsBQSecurityOn = False
            End If

        Else
            ' An empty setting string also means security is off.
            gp_IsBQSecurityOn = False
        End If

    End Function


    ''' <summary>
    ''' Returns an empty string on success and also when the licence, web-user or password check
    ''' fails. It returns Session("gsMessage") only when the logon log write fails outside
    ''' evaluation mode.
    ''' </summary>
    Public Function gf_DoPostLoginWork(ByVal pUserID As String, ByVal pPassword As String, ByVal pUserHostName As String) As String
        Dim lsMsg As String = ""

        ' MapPath("..") resolves relative to the current request's folder, so the INI file is
        ' expected in a Setting folder next to that folder.
        Dim lsSettingPath As String = HttpContext.Current.Server.MapPath("..") & "\Setting\BQWEBIS2012.ini"
        HttpContext.Current.Session("gs_SettingPath") = lsSettingPath
        HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID
        ' Security stays off until gp_SetSecuritySessionVariables runs after a valid password.
        HttpContext.Current.Session("gb_SecurityOn") = False

        gs_InitializeGlobilization()

        HttpContext.Current.Session("BQAppMode") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "BQAPPMODE", HttpContext.Current.Session("gs_SettingPath"))

        HttpContext.Current.Session("NOOFAJAXRECORDS") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", HttpContext.Current.Session("gs_SettingPath"))
        ' A missing or blank setting falls back to 29 records.
        If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
            HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
        End If

        HttpContext.Current.Session("gs_DataProvider") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("DBName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("gs_InitialCatalog") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))

        HttpContext.Current.Session("gs_ClientIPAddress") = pUserHostName

        ' The scalar queries below pass Session("cnGlobal"), so they depend on this call running
        ' first.
        gp_cnGlobal(True) 'OPEN CONNECTION
        Dim lsTempClose As String
        Try
            ' A blank result defaults the closing date to 1 January 1900. If the query throws, or
            ' CDate cannot parse the text, the exception is swallowed and gs_ClosingDate is not
            ' set.
            lsTempClose = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company", HttpContext.Current.Session("cnGlobal"))
            If (lsTempClose.Trim <> "") Then
                HttpContext.Current.Session("gs_ClosingDate") = CDate(lsTempClose)
            Else
                HttpContext.Current.Session("gs_ClosingDate") = gf_ConvertDateToString("1", "1", "1900")
            End If
        Catch
        End Try

        ' Defaults to 0 and is replaced by the raw ParamValue text only when the query returns
        ' non-blank text. A failed query keeps the 0.
        HttpContext.Current.Session("DisplayExceptions") = 0
        Try
            lsTempClose = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_DISPLAY_ERROR_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
            If (lsTempClose.Trim <> "") Then
                HttpContext.Current.Session("DisplayExceptions") = lsTempClose
            End If
        Catch
        End Try

        ' Uses the same default-then-override pattern as DisplayExceptions, keeping 0 on a blank
        ' or failed read.
        HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
        Try
            lsTempClose = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
            If (lsTempClose.Trim <> "") Then
                HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = lsTempClose
            End If
        Catch
        End Try

        HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("LogFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))
        ' Runs after the INI and database settings above have been stored in the session.
        gp_SetCultureSessions()


        Dim lsHelpSystemLibraryID As String = ""
        Dim lsHelpSystemPassword As String = ""

        ' The three checks are nested, so each runs only if the one before it succeeded. The
        ' help-system password value is passed on to the web-user and password checks.
        If gf_IsLicencedCopy(lsHelpSystemLibraryID, lsHelpSystemPassword) Then
            If gf_IsWebUser(pUserID, lsHelpSystemPassword) Then
                If gf_IsValidBQPassword(pUserID, pPassword, lsHelpSystemPassword) = True Then
                    gp_SetSecuritySessionVariables()

                    If HttpContext.Current.Session("gb_SecurityOn") = True Then
                        ' These loaders read gs_UserID from the session rather than using pUserID.
                        ' That value must be non-null by now, or ToString throws.
                        gp_GetMainSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gp_GetStandardReportsSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gp_getOtherUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                        gf_GetSystemSettingUserSecurity(HttpContext.Current.Session("gs_UserID").ToString)
                    End If

                    gp_GetWebiSettings()

                    gp_SetDecFormat()
                    gp_GetCustomLabels()
                    gp_GetCustomActivities()

                    ' Or, unlike OrElse, evaluates both sides, so gf_UserLog always writes the
                    ' LOGON entry even in evaluation mode. Evaluation mode then lets the login
                    ' proceed even when that write returns False.
                    If gf_UserLog(HttpContext.Current.Session("gs_UserID"), "LOGON") Or HttpContext.Current.Session("InEvalMode") = True Then
                        Try
                            ' A failure writing to the event log file is swallowed so that it
                            ' cannot block the login.
                            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Login", "Logged In", Trim(HttpContext.Current.Session("gs_CoName") & "") & " -- " & HttpContext.Current.Request.PhysicalApplicationPath & " (" & HttpContext.Current.Session("gs_UserID").ToString & ")")
                        Catch ex As Exception

                        End Try
                    Else
                        ' A failed logon log outside evaluation mode rejects the login. The
                        ' message is returned and the stored user ID and password are blanked.
                        lsMsg = HttpContext.Current.Session("gsMessage")
                        HttpContext.Current.Session("gs_UserID") = ""
                        HttpContext.Current.Session("gs_UserPassword") = ""
                    End If
                End If
            End If
        End If

        Return lsMsg
    End Function

End Module
