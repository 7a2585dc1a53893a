' Lets a user choose how the web admin suite starts: open an existing company data file, create a
' new one, or open the bundled sample file, and which data provider to use. Page_Load reads the
' version and the query string, stores return paths and the settings path in Session, and
' maintains the encrypted DataMode and BQAPPMODE entries in the settings INI file. cmdOK_Click
' either redirects to frmNewdatabase.aspx with Mode and DataProviderType, or calls
' fp_OpenSampleDatafile. That routine locates or copies the sample Jet database, opens it, checks
' its version with fp_checkValidDB, records the connection details in the INI file, and then
' redirects to the caller's default.aspx.
Imports BQLib
Imports System.IO
Imports System.Data.OleDb
Imports System.Web
Imports System.Data.SqlClient
Imports System.Threading


Public Class frmStartupOptions
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Every request first sets isFirstTime to "false", and only the first non-postback load
        ' turns it to "true", so postbacks always leave it "false".
        Session("isFirstTime") = "false"
        If Not IsPostBack Then
            Session("isFirstTime") = "true"
            'Get the version
            Dim ls_Version As String
            ls_Version = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
            If ls_Version Is Nothing Or ls_Version = "" Or ls_Version = "0.0.0.0" Then
                ls_Version = ff_GetSettings("APPSETTINGS", "AppVer", Session("gs_SettingPath"))
            End If
            ls_Version = "Version: " & ls_Version
            Me.lblVersion.Text = ls_Version
            Session("ls_Version") = ls_Version

            ' Returning false from these client handlers stops the buttons from posting back, so
            ' Cancel and Help never reach server code.
            cmdCancel.OnClientClick = "window.location='../wbFrmMain.aspx'; return false;"
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/billquick_web_suite_admin_options.htm',false);return false;")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/billquick_web_suite_admin_options.htm',false);return false;")

            Dim ls_app_mode As String
            Dim ls_data_mode As String
            Dim ldt_next_launch As Date
            Dim ls_expire As String
            ' All INI handling below depends on ReturnURL and ReturnPath, so it runs only when the
            ' page is opened with a query string.
            If Request.QueryString.Count > 0 Then
                Dim strReturnURL As String = Request.QueryString("ReturnURL").ToString
                Dim strReturnPath As String = Request.QueryString("ReturnPath").ToString
                Session("strRequestReturnURL") = strReturnURL
                ' ReturnPath arrives with forward slashes and is turned into a Windows path, e.g.
                ' "C:/Sites/App" becomes "C:\Sites\App", so the setting path below can be appended
                ' with backslashes.
                Session("strRequestReturnPath") = strReturnPath.Replace("/", "\")
                'Store the setting Path , should check if path string is empty before doing so
                If Session("gs_SettingPath") Is Nothing Then
                    ' The settings path is derived from ReturnPath only when no earlier page has
                    ' already set it in Session.
                    Dim ls_setting_path As String = Session("strRequestReturnPath") & "\Setting\" & "BQWEBIS2012.ini"
                    Session("gs_SettingPath") = ls_setting_path
                End If
                Try
                    ' Permission errors are swallowed, so a failure to change the folder's
                    ' permissions never stops the page from loading.
                    Dim strPath As New DirectoryInfo(Session("gs_SettingPath"))
                    gp_ApplyFolderPermission(strPath) 'Apply Permission to folder to all user
                Catch ex As Exception

                End Try

                ls_app_mode = ff_GetSettings("APPSETTINGS", "BQAPPMODE", Session("gs_SettingPath"))
                ls_data_mode = ff_GetSettings("APPSETTINGS", "DataMode", Session("gs_SettingPath"))
                ' An empty or "NEW" BQAPPMODE means first run: DataMode is set to now plus 30 days
                ' when it was empty, otherwise to yesterday.
                If ls_app_mode = "" Or ls_app_mode.ToUpper.Contains("NEW") Then
                    ldt_next_launch = Now
                    If ls_data_mode = "" Then
                        ldt_next_launch = ldt_next_launch.AddDays(30)
                    Else
                        ldt_next_launch = ldt_next_launch.AddDays(-1)
                    End If
                    ' The date is stored only after DoEncrypt, and BQAPPMODE is then written as
                    ' "Exists", so later loads take the Else branch and decrypt it.
                    ls_expire = DoEncrypt(ldt_next_launch.ToShortDateString)
                    Call ff_WriteSettings("APPSETTINGS", "DataMode", ls_expire, Session("gs_SettingPath"))
                    Call ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                Else
                    Try
                        ' DoDecrypt's result is converted implicitly to a Date, so an unreadable
                        ' or non-date value lands in the Catch below.
                        ldt_next_launch = DoDecrypt(ls_data_mode)
                        ' A stored date more than 31 days ahead is treated as tampered. For
                        ' example, a value 40 days from now gives 40 > 31, and it is reset to
                        ' yesterday.
                        If DateDiff(DateInterval.Day, Now, ldt_next_launch) > 31 Then
                            'Incorrect expiry value detected (by manual change of INI file)
                            ldt_next_launch = Now
                            ldt_next_launch = ldt_next_launch.AddDays(-1)
                            ls_expire = DoEncrypt(ldt_next_launch.ToShortDateString)
                            Call ff_WriteSettings("APPSETTINGS", "DataMode", ls_expire, Session("gs_SettingPath"))
                            Call ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                        End If
                    Catch e1 As Exception
                        'no such value or cannot decrypt this value - thus, incorrect value.
                        ldt_next_launch = Now
                        ldt_next_launch = ldt_next_launch.AddDays(-1)
                        ls_expire = DoEncrypt(ldt_next_launch.ToShortDateString)
                        Call ff_WriteSettings("APPSETTINGS", "DataMode", ls_expire, Session("gs_SettingPath"))
                        Call ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                    End Try
                End If

                Dim StrOpenAs As String
                Dim StrCalledFromGlobalSetting As String
                If Request.QueryString("OpenAs") IsNot Nothing Then
                    StrOpenAs = Request.QueryString("OpenAs").ToString
                    Session("OpenAs") = StrOpenAs.ToString.ToUpper
                    ' OpenAs preselects the radio item: NEW and any unknown value pick item 1,
                    ' OPEN picks item 0, and SAMPLE picks item 2 and disables the MSDE and SQL
                    ' providers, because the sample is always opened through Jet.
                    Select Case Session("OpenAs").ToString.ToUpper()
                        Case "NEW"
                            radCompanyFileOptions.Items(1).Selected = True
                        Case "OPEN"
                            radCompanyFileOptions.Items(0).Selected = True
                        Case "SAMPLE"
                            radCompanyFileOptions.Items(2).Selected = True
                            'disable other options or set as disable.
                            Me.radMSDE.Enabled = False
                            Me.radSQL.Enabled = False
                        Case Else
                            radCompanyFileOptions.Items(1).Selected = True
                    End Select
                End If

                If Request.QueryString("CalledFromGlobalSetting") IsNot Nothing Then
                    StrCalledFromGlobalSetting = Request.QueryString("CalledFromGlobalSetting").ToString
                    If StrCalledFromGlobalSetting.ToUpper = "TRUE" Then
                        ' Only "JET" or "SQL" change the provider radios; any other value leaves
                        ' the designer defaults.
                        If Request.QueryString("DataProviderType") = "JET" Then
                            radStandard.Checked = True
                            radSQL.Checked = False
                        ElseIf Request.QueryString("DataProviderType") = "SQL" Then
                            radSQL.Checked = True
                            radStandard.Checked = False
                        End If
                        ' cmdOK_Click uses neither sender nor e, so it can be called with Nothing
                        ' to act at once as if OK were pressed.
                        cmdOK_Click(Nothing, Nothing)
                    End If
                End If


            End If
        End If

    End Sub

    Protected Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        ' JET is the fallback when no provider radio is checked.
        Dim DataProvider As String = "JET"
        If radStandard.Checked Then
            DataProvider = "JET"
        ElseIf radMSDE.Checked Then
            DataProvider = "MSDE"
        ElseIf radSQL.Checked Then
            DataProvider = "SQL"
        End If

        ' The selected value is compared as a string: "0" opens, "1" creates, and "2" opens the
        ' sample. Any other value does nothing.
        Select Case radCompanyFileOptions.SelectedValue
            Case Is = CStr(0)                    'Open an existing Company File

                ' Passing True ends the current response right after the redirect.
                Response.Redirect("frmNewdatabase.aspx?Mode=Open&DataProviderType=" & DataProvider, True)
            Case Is = CStr(1)       'Create a new Company File
                Response.Redirect("frmNewdatabase.aspx?Mode=New&DataProviderType=" & DataProvider, True)
            Case Is = CStr(2)       'Open the Sample File
                Call fp_OpenSampleDatafile()
        End Select

    End Sub

    ''' <summary>
    ''' The sample database lives under a fixed BillQuickData\2012 folder on the drive root of the
    ''' application's physical path. The bundled copy under the app's Setting folder is copied there
    ''' when it is missing. The routine then opens the file with Jet, retrying with a password from
    ''' a sidecar file, and saves the result to the INI file.
    ''' </summary>
    Private Sub fp_OpenSampleDatafile()

        Const ls_MY_SAMPLE As String = "Sample_Datafile2012.mdb"
        Dim ls_db2String As String
        Dim FL_NAME As String = ls_MY_SAMPLE
        Dim ls_fileattachment_path As String = ""
        Dim ls_DBPWD As String
        ' The drive prefix is taken up to and including the first colon, e.g. "D:\inetpub\app"
        ' gives "D:", so the file becomes "D:\BillQuickData\2012\Sample_Datafile2012.mdb".
        FL_NAME = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\BillQuickData\2012\" + FL_NAME
        ls_fileattachment_path = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\BillQuickData\2012\FileAttachment\"

        Dim fdi As New System.IO.FileInfo(FL_NAME)

        'Check if the file exists or not
        If fdi.Exists = False Then
            'not exist check if the directory exist or not
            If Not Directory.Exists(fdi.DirectoryName) Then
                ' Directory creation and permission failures are ignored here; a missing folder
                ' only shows up later, when the copy or the open fails.
                Try
                    Directory.CreateDirectory(fdi.DirectoryName)
                    Dim DirUtility1 As String = fdi.DirectoryName
                    Try
                        Dim strPath1 As New DirectoryInfo(DirUtility1)
                        gp_ApplyFolderPermission(strPath1) 'Apply Permission to folder to all user
                    Catch ex As Exception

                    End Try
                Catch ex1 As Exception


                End Try
            End If

            'Case 2:Sample installed file does not exist
            If fdi.Exists = False Then
                '***Copy the Installed sample 2012 datafile to the directory where the application data resides.
                Dim LS_OLD_INSTALLED_SETUP_FILE As String = Server.MapPath(".") + "\Setting\" + ls_MY_SAMPLE

                'check if the installed sample data file exists or not
                If IO.File.Exists(LS_OLD_INSTALLED_SETUP_FILE) Then

                    ' lsFolderPath is the same folder computed from FL_NAME, so the copy lands
                    ' exactly where FL_NAME already points.
                    Dim lsFolderPath As String = fdi.DirectoryName
                    'check if the directory exists or not
                    If Not Directory.Exists(lsFolderPath) Then
                        Try
                            Directory.CreateDirectory(lsFolderPath)
                        Catch ex As Exception
                            'Tolerant

                        End Try
                    End If
                    Try
                        Dim strPath As New DirectoryInfo(lsFolderPath)
                        gp_ApplyFolderPermission(strPath) 'Apply Permission to folder to all user
                    Catch ex As Exception

                    End Try

                    'File copy to the directory
                    Try
                        ' File.Copy does not overwrite, which is fine here because this branch
                        ' runs only when the target file does not exist.
                        System.IO.File.Copy(LS_OLD_INSTALLED_SETUP_FILE, lsFolderPath + "\" + ls_MY_SAMPLE)
                        FL_NAME = lsFolderPath + "\" + ls_MY_SAMPLE

                        'Wait for 6 secs, after copying installed sample data file to the specified data directory
                        System.Threading.Thread.Sleep(6000)

                    Catch ex As Exception

                    End Try


                Else
                    ' Execution continues even when the bundled file is missing, so the open
                    ' attempt below fails and reports the error.
                    txtMessage.Text = "Installed Sample Data file could not be located."
                End If

            End If
        End If
        ' Permissions are applied to the file path even when the copy failed or was skipped.
        gp_ApplyFolderFilePermission(FL_NAME)

        'create attachment directory if not exist
        If Not Directory.Exists(ls_fileattachment_path) Then
            Try
                Directory.CreateDirectory(ls_fileattachment_path)
                Try
                    gp_ApplyFolderFilePermission(ls_fileattachment_path) 'Apply Permission to sub folder to asp.NET user
                Catch ex As Exception
                    'Tolerant
                End Try
            Catch ex As Exception
                'Tolerant
            End Try
        End If


        ''Apply Permission to Sub Folder to ASP.Net user
        Try
            Dim strPath As New DirectoryInfo(ls_fileattachment_path)
            gp_ApplyFolderPermission(strPath) 'Apply Permission to folder to all user
        Catch ex As Exception

        End Try

        'open sample data file

        If Session("gs_SettingPath") Is Nothing Then
            ' This fallback puts the INI file in the application's own Setting folder when
            ' Page_Load did not set a path from ReturnPath.
            Dim ls_setting_path As String = Server.MapPath(".") & "\Setting\" & "BQWEBIS2012.ini"
            Session("gs_SettingPath") = ls_setting_path
        End If
        ls_DBPWD = "admin"
        Dim pCon As OleDbConnection
        ' The first attempt uses the built-in default password; a password error falls through to
        ' the sidecar-file retry below.
        ls_db2String = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & FL_NAME & ";Jet OLEDB:Database Password=" & ls_DBPWD

        pCon = New OleDbConnection(ls_db2String)
        Dim lsResult As String = ""
        Try
            pCon.Open()
            ' fp_checkValidDB returns an empty string for a usable file; anything else is shown as
            ' an HTML error, and the response ends.
            lsResult = fp_checkValidDB(pCon)
            If Not lsResult = "" Then
                'not the latest version
                pCon.Close()
                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsResult, "", ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        Catch ex As OleDbException

            If ex.Message.ToLower.Contains("not a valid password") Then
                Dim mystrSearchString As String
                ' The password file sits next to the database, with the last three characters
                ' swapped: "…\Sample_Datafile2012.mdb" becomes "…\Sample_Datafile2012.PWD".
                mystrSearchString = FL_NAME.Substring(0, FL_NAME.Length - 3) + "PWD"
                If IO.File.Exists(mystrSearchString) Then
                    '-----------------------------------------------
                    ' OPEN FILE FOR READING
                    Dim myFs_file As StreamReader = New StreamReader(mystrSearchString)

                    ls_DBPWD = myFs_file.ReadLine

                    myFs_file.Close()

                End If

                ' A password read from the file is decrypted. When there is no file or it is
                ' empty, the built-in default is kept.
                If Not ls_DBPWD = "" Then
                    ls_DBPWD = DoDecrypt(ls_DBPWD)
                Else
                    ls_DBPWD = "admin"
                End If
                ls_db2String = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & FL_NAME & ";Jet OLEDB:Database Password=" & ls_DBPWD
                pCon.ConnectionString = ls_db2String

                Try
                    ' The retry skips fp_checkValidDB. A second password failure hands off to
                    ' frmNewdatabase.aspx with PWDMODE=ON so the user can enter the password,
                    ' while any other error leaves the connection closed.
                    pCon.Open()
                Catch ex2 As OleDbException
                    If ex2.Message.ToLower.Contains("not a valid password") Then
                        Response.Redirect("frmNewdatabase.aspx?Mode=OPENSAMPLE&DataProviderType=JET&PWDMODE=ON")
                    End If

                End Try

            End If
        Catch ex As Exception
            Dim ErrMessage As String = Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
            ' The connection string shown to the user has the session's sa password and user
            ' password masked with asterisks.
            ErrMessage += "Database Connection String : " & HttpContext.Current.Session("gs_ConnectString").ToString().Replace(HttpContext.Current.Session("gs_saPWD").ToString(), "*****").Replace(HttpContext.Current.Session("Password").ToString(), "*****") & "<BR>"
            ErrMessage += "Error Message:-  " & ex.Message & "<BR>"
            ErrMessage += "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
            ErrMessage += "Error Source :-  " & ex.Source & "<BR><BR><BR>"
            Dim ls_recommendation As String = "Please contact " + Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
            pCon.Close()
            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrMessage, ls_recommendation, ""))
            HttpContext.Current.Response.End()
            Exit Sub
        End Try


        ' Success is judged by the connection's state, which covers both the first attempt and the
        ' retry; settings are written only when a connection was opened.
        If pCon.State = ConnectionState.Open Then
            'Close connection and set to nothing
            pCon.Close()
            pCon = Nothing
            ' The password that actually worked (default, decrypted or re-read) is stored
            ' encrypted, so later opens of the sample use it.
            Dim ls_Pwd As String = DoEncrypt(ls_DBPWD)
            ff_WriteSettings("APPSETTINGS", "Password", ls_Pwd, Session("gs_SettingPath"))

            Dim ls_key As String = DoEncrypt("WS2012E")
            ff_WriteSettings("APPSETTINGS", "ProdCode", ls_key, Session("gs_SettingPath"))

            Call ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
            ' The provider is always recorded as JET, because the sample file is opened only
            ' through the Jet OLE DB provider.
            Call ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))

            Call ff_WriteSettings("APPSETTINGS", "DBName", FL_NAME, Session("gs_SettingPath"))
            Call ff_WriteSettings("APPSETTINGS", "DBName", FL_NAME, Session("gs_SettingPath"))
            Call ff_WriteSettings("APPSETTINGS", "FileAttachmentPath", ls_fileattachment_path, Session("gs_SettingPath"))

            txtMessage.Text = "Sample Opened sucessfully."
        Else
            txtMessage.Text = "Failed to Open Sample data file. Please try again!"
            Exit Sub
        End If

        'Send the user back to the DEFAULT LOGIN  page - do not display the req. page.

        Dim strReturnURL As String = Session("strRequestReturnURL") & ""
        If strReturnURL.Length > 0 Then
            Dim luTarget As Uri = Nothing
            ' ReturnURL is resolved against the current request URL, and the redirect happens only
            ' when the host matches the current host, ignoring case.
            If Uri.TryCreate(Request.Url, strReturnURL, luTarget) AndAlso String.Equals(luTarget.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase) Then
                ' Everything after the last slash is cut off and default.aspx appended. For
                ' example, "/app/sub/page.aspx" becomes "/app/sub/default.aspx".
                strReturnURL = strReturnURL.Substring(0, strReturnURL.LastIndexOf("/"))
                Response.Redirect(strReturnURL & "/default.aspx", True)
            End If
        End If

    End Sub


    Protected Sub radCompanyFileOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radCompanyFileOptions.SelectedIndexChanged

        ' Index 2 is the sample option; it allows only the standard (Jet) provider, which matches
        ' the SAMPLE handling in Page_Load.
        If Me.radCompanyFileOptions.SelectedIndex = 2 Then 'SAMPLE DATA FILE
            radStandard.Enabled = True
            radMSDE.Enabled = False
            radSQL.Enabled = False
        Else
            radStandard.Enabled = True
            radMSDE.Enabled = True
            radSQL.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Returns an empty string when the Miscellaneous table's VersionNum is DBNull or exactly
    ''' "13.00", and otherwise a user-facing upgrade message. Any exception, such as a missing
    ''' table, returns its message text, so the caller treats it as invalid too.
    ''' </summary>
    Private Function fp_checkValidDB(ByRef pCon As OleDbConnection) As String
        Dim ls_ErrMsg As String = ""
        Dim ls_VERSION_NUM As String = String.Empty
        Dim li_counter As Integer = 0

        Dim lsResult As String

        'Open a port and Check version num
        Try
            Dim com1 As New OleDbCommand("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", pCon)
            ' ExecuteScalar is run twice, once for the null test and again for the value. An empty
            ' table yields Nothing, which is not DBNull, and CStr gives "", which then fails the
            ' "13.00" check.
            If Not IsDBNull(com1.ExecuteScalar()) Then
                ls_VERSION_NUM = CStr(com1.ExecuteScalar())
                ' This is an exact string comparison, so "13.0" or "13.00 " also count as a wrong
                ' version.
                If ls_VERSION_NUM <> "13.00" Then
                    com1 = Nothing
                    ls_ErrMsg = Session("gs_MyProductName") + " has detected that your data file needs "
                    ls_ErrMsg = ls_ErrMsg + ("to be updated to the current version. " + Session("gs_MyProductName") + " ")
                    ls_ErrMsg = ls_ErrMsg + "cannot open this file.<BR>"
                    ls_ErrMsg = ls_ErrMsg + "You need to update your data file using BillQuick 2012. <BR>"
                    lsResult = ls_ErrMsg
                    Return lsResult
                End If
            End If
            lsResult = ""
            Return lsResult
        Catch ex As Exception

            lsResult = ex.Message
            Return lsResult
        End Try

    End Function

End Class
