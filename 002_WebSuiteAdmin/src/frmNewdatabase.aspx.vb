Imports System.Data.OleDb
Imports System.Math
Imports System.IO
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Web

Partial Public Class frmNewdatabase

    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Starts True; within this page only gf_LicKeyCheck60 changes it, clearing it when the
    ''' time-lock result is 0 and setting it True on every other outcome.
    ''' </summary>
    Private gb_InEvalMode As Boolean = True

    ''' <summary>
    ''' Handles the OK button for every mode. The outer If picks SQL Server or a Jet file from
    ''' chkSQLDB, which Page_Load forces from the provider type; inside each branch
    ''' Session("DBMode") chooses between creating (NEW) and opening (any other value). Every
    ''' validation failure sets txtMessage and exits before anything is written. The common tail
    ''' after the branches writes settings, prepares folders, seeds or migrates the data and
    ''' redirects, and it only runs with li_ReturnCode at 0.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click

        Dim sqlSvr, sqlLogin, sqlPwd, ls_ConnString, ls_DBName As String
        Dim lh_Access As Object

        Dim li_ReturnCode As Integer

        Dim MyConn As OleDbConnection
        Dim CmdSQL As OleDbCommand
        Dim li_Reminder As Integer
        Dim li_Continue As Boolean
        Dim li_LicKeyOK As Integer
        Dim ls_CurrUser, ls_CurrPwd As String

        Dim ls_ADODBConnString As String
        Dim rsCreateDB As Boolean
        Dim ls_AttachFilePath, ls_LogFilePath As String
        Dim intCounter As Integer
        Dim ls_strRequestReturnURL, ls_TrimmedSTR As String
        Dim ls_DBMode As String

        sqlSvr = ""
        sqlLogin = ""
        sqlPwd = ""
        ls_DBName = ""
        ' Default Jet database password. It is used when nothing is typed, and it is the fallback
        ' when the .PWD side file yields nothing. For a newly created file this is the value that
        ' is later encrypted into the Password setting.
        ls_CurrPwd = "admin"
        ' Pre-filled with 255 spaces before it is handed to the create routines; after a failed
        ' create, whatever it then holds is shown in the error message next to the return code.
        ls_ConnString = Space(255)

        ls_DBName = txtDatabaseName.Text
        lblVersion.Text = Session("ls_Version")

        If chkSQLDB.Checked = True Then

            sqlSvr = txtSQLServerName.Text
            ls_DBName = txtDatabaseName.Text
            sqlLogin = txtSQLUserID.Text
            sqlPwd = txtSQLPassword.Text

            ' NEW mode on SQL Server needs a company name even though the name is only used later,
            ' when fp_updateCompanyTable inserts it after the database exists.
            If Session("DBMode") = "NEW" Then
                If txtCompanyName.Text.Trim = "" Then
                    txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                    Exit Sub
                End If

                ' With SQL logins, all four fields are required and the typed login creates the
                ' database. With Windows authentication (the Else branch), the login and password
                ' arguments are passed as empty strings and the last argument is "1" instead of
                ' "0".
                If Not chkUseWinAuth.Checked Then

                    If sqlSvr = "" Or ls_DBName = "" Or sqlLogin = "" Or sqlPwd = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    End If

                    ' A fixed string, not the typed company name, is passed as the first argument
                    ' to the create call.
                    Dim gs_CoName As String = "BQ2012"
                    Dim ls_UserSQLPath As String = ""
                    Dim li_ProgressMode As String = "0"

                    ' A return code of 0 means the database was created; any other value stops the
                    ' click and shows the code with ls_ConnString.
                    li_ReturnCode = gf_CreateSQLDatabase(gs_CoName, sqlSvr, sqlLogin, sqlPwd, ls_DBName, ls_ConnString, ls_UserSQLPath, li_ProgressMode)

                    If li_ReturnCode = 0 Then
                        txtMessage.Text = "Database created sucessfully."
                    Else
                        txtMessage.Text = "An error occured while creating data base ( " & ls_ConnString & " - " & li_ReturnCode.ToString & " )"
                        Exit Sub
                    End If

                Else

                    If sqlSvr = "" Or ls_DBName = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name and database name."
                        Exit Sub
                    End If

                    Dim gs_CoName As String = "BQ2012"
                    Dim ls_UserSQLPath As String = ""
                    Dim li_ProgressMode As String = "1"

                    li_ReturnCode = gf_CreateSQLDatabase(gs_CoName, sqlSvr, "", "", ls_DBName, ls_ConnString, "", li_ProgressMode)

                    If li_ReturnCode = 0 Then
                        txtMessage.Text = "Database created sucessfully."
                    Else
                        txtMessage.Text = "An error occured while creating data base ( " & ls_ConnString & " - " & li_ReturnCode.ToString & " )"
                        Exit Sub
                    End If
                End If
            Else
                ' OPEN mode on SQL Server builds its own SQLOLEDB connection string instead of
                ' calling a create routine. Example with a SQL login: server SRV1, catalog Acme,
                ' user u1 gives Provider=SQLOLEDB;Data Source=SRV1;Initial Catalog=Acme;User
                ' ID=u1;Password=... With Windows authentication, the User ID/Password pair is
                ' replaced by Integrated Security = SSPI.
                If (Not chkUseWinAuth.Checked) Then
                    If sqlSvr = "" Or ls_DBName = "" Or sqlLogin = "" Or sqlPwd = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    Else
                        ls_ConnString = "Provider=SQLOLEDB;Data Source=" & sqlSvr & ";Initial Catalog=" & ls_DBName & _
                        ";User ID=" & sqlLogin & ";Password=" & sqlPwd
                    End If
                Else
                    If sqlSvr = "" Or ls_DBName = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name."
                        Exit Sub
                    Else
                        ls_ConnString = "Provider=SQLOLEDB;Data Source=" & sqlSvr & ";Initial Catalog=" & _
                        ls_DBName & ";Integrated Security = SSPI;"
                    End If
                End If

                ' This connection is only a probe. It proves that the server, catalog and
                ' credentials work, and then fp_checkValidDB rejects catalogs whose version value
                ' is not the one expected.
                Dim cn_Temp = New OleDbConnection(ls_ConnString)

                Try
                    cn_Temp.Open()
                    Dim ls_ErrMsg As String
                    ' fp_checkValidDB never throws; it returns its message, so a bad version or a
                    ' failed version query ends up in txtMessage rather than in the catch blocks
                    ' below.
                    ls_ErrMsg = fp_checkValidDB(cn_Temp)
                    If ls_ErrMsg <> "" Then
                        txtMessage.Text = ls_ErrMsg
                        cn_Temp.Close()
                        Exit Sub
                    End If
                Catch e1 As OleDbException
                    ' Errors raised by Open as provider exceptions stay on the form as a message
                    ' with the provider's error code. Any other exception type is treated as a
                    ' permissions problem and rendered as a full error page.
                    txtMessage.Text = e1.Message & "<BR>" & "Error Code: " & e1.ErrorCode
                    Exit Sub
                Catch ex As Exception

                    Dim sb As String
                    Dim details As String

                    sb = "Web Suite encountered problem when trying to open your database.<BR><BR>"

                    sb += "Error Message:-  " & ex.Message & "<BR>"
                    sb += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                    details = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"

                    ' Writes a standalone HTML error page and ends the response, so the form
                    ' itself is not rendered again.
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sb, details, ""))

                    HttpContext.Current.Response.End()

                    Exit Sub

                Finally
                End Try

                ' Reached only after a successful open and version check. The probe is closed and
                ' the SQL settings are saved. UseWinAuth is stored as CInt of the checkbox (-1
                ' when checked, 0 when not), which Page_Load turns back into a Boolean with CBool.
                ' The same keys are written again in the success block further down.
                If cn_Temp.State = ConnectionState.Open Then
                    cn_Temp.Close()
                    cn_Temp = Nothing

                    ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "DBName", "", Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "ServerName", sqlSvr, Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "InitialCatalog", ls_DBName, Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "UID", sqlLogin, Session("gs_SettingPath"))
                    ' The SQL password is saved encrypted and read back in Page_Load through
                    ' DoDecrypt; an empty password is still encrypted and saved.
                    ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(sqlPwd), Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkUseWinAuth.Checked), Session("gs_SettingPath"))

                    li_ReturnCode = 0
                End If
            End If

        Else

            ' Jet branch: the typed name is turned into a full .mdb path before any existence
            ' checks, so the folder and file tests below always see the final path.
            ls_DBName = txtDatabaseName.Text

            If ls_DBName <> "" Then
                ' Any name that does not already end in the lowercase extension gets it appended,
                ' e.g. "Acme" becomes "Acme.mdb".
                If Not ls_DBName.EndsWith(".mdb") Then
                    ls_DBName += ".mdb"
                End If

                'If no path is specified, use the default data folder on the web site's drive

                If Not ls_DBName.Contains("\") Then
                    ' Takes the drive of the site's physical folder. For D:\inetpub\site,
                    ' IndexOf(":") is 1, so Substring(0, 2) gives "D:", and the fixed data folder
                    ' and file name are appended to that. A name containing any backslash is kept
                    ' exactly as typed.
                    ls_DBName = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2012\" & ls_DBName
                End If

                Dim fiDBPath As New FileInfo(ls_DBName)

                ' A missing folder is created only in NEW mode, and only once a company name has
                ' been given. Creation and permission errors are swallowed and the flow moves on
                ' to the file check. In any other mode a missing folder ends the click.
                If Directory.Exists(fiDBPath.DirectoryName) = False Then
                    If Session("DBMode") = "NEW" Then
                        If txtCompanyName.Text.Trim = "" Then
                            txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                            Exit Sub
                        End If

                        Try
                            Dim di As DirectoryInfo = Directory.CreateDirectory(fiDBPath.DirectoryName)
                            gp_ApplyFolderPermission(di)
                        Catch ex As Exception
                        End Try

                    Else
                        txtMessage.Text = "The specified data file path does not exists. or you do not have proper permission to this data path. Please select a correct data file name and path or check permissions."
                        Exit Sub
                    End If

                End If

                ' Covers the four combinations of mode and file existence. NEW with no file
                ' creates the file. NEW with an existing file is refused, so nothing is
                ' overwritten. OPEN with no file is refused. OPEN with an existing file connects
                ' to it further down.
                If Not fiDBPath.Exists Then
                    If Session("DBMode") = "NEW" Then
                        If txtCompanyName.Text.Trim = "" Then
                            txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                            Exit Sub
                        End If

                        ' As on SQL Server, a fixed first argument is used, and the backup path is
                        ' passed empty; a non-zero result stops the click.
                        Dim gs_CoName As String = "BQ2012"
                        Dim gs_BackupPath As String = ""

                        li_ReturnCode = gf_CreateAccessDatabase(gs_CoName, ls_DBName, ls_ConnString, gs_BackupPath)

                        If li_ReturnCode = 0 Then
                            txtMessage.Text = "Database created sucessfully."
                        Else
                            txtMessage.Text = "An error occured while creating data base ( " & ls_ConnString & " - " & li_ReturnCode.ToString & " )"
                            Exit Sub
                        End If
                    Else
                        txtMessage.Text = "The File ( " & ls_DBName & " ) does not exists. Please select a valid BillQuick data file."
                        Exit Sub
                    End If

                Else
                    If Session("DBMode") = "NEW" Then
                        txtMessage.Text = "The file ( " & ls_DBName & " ) already exists. Please select a different data file name."
                        Exit Sub
                    Else
                        ' The password box is only visible when the page was reloaded with
                        ' PWDMODE=ON. Otherwise it holds nothing and the "admin" default stays.
                        If txtPassword.Text IsNot Nothing Then
                            If txtPassword.Text <> "" Then
                                ls_CurrPwd = txtPassword.Text
                            End If
                        End If

                        ' Jet connection string carrying the database password, e.g.
                        ' Provider=Microsoft.JET.OLEDB.4.0;Data Source=C:\Data\Acme.mdb;Jet
                        ' OLEDB:Database Password=admin.
                        ls_ConnString = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & ls_DBName & _
                        ";Jet OLEDB:Database Password=" & ls_CurrPwd
                        MyConn = New OleDbConnection(ls_ConnString)

                        Try
                            MyConn.Open()
                            Dim ls_ErrMsg As String
                            ls_ErrMsg = fp_checkValidDB(MyConn)
                            If ls_ErrMsg <> "" Then
                                txtMessage.Text = ls_ErrMsg
                                MyConn.Close()
                                Exit Sub
                            End If
                        Catch e1 As OleDbException

                            ' The provider's message text is lower-cased and searched to tell a
                            ' password failure apart from other open errors. Only a password
                            ' failure triggers the retry below.
                            If e1.Message.ToLower.Contains("not a valid password") Then
                                ' The side file sits next to the database: the last three
                                ' characters of the path are replaced by "PWD", so
                                ' C:\Data\Acme.mdb becomes C:\Data\Acme.PWD. Only its first line
                                ' is read.
                                Dim ls_PWDFILE = ls_DBName.Substring(0, ls_DBName.Length - 3) & "PWD"

                                If File.Exists(ls_PWDFILE) Then
                                    Dim sr As StreamReader = New StreamReader(ls_PWDFILE)
                                    ls_CurrPwd = sr.ReadLine()
                                    sr.Close()
                                End If

                                'Password has been encryted using DoEncrypt function. Need to 
                                'decrypt it first.

                                If ls_CurrPwd <> "" Then
                                    ' The side file holds DoEncrypt output, so it is decrypted
                                    ' before use; an empty value falls back to "admin".
                                    ls_CurrPwd = DoDecrypt(ls_CurrPwd)
                                Else
                                    ls_CurrPwd = "admin"
                                End If

                                ls_ConnString = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & ls_DBName & _
                                    ";Jet OLEDB:Database Password=" & ls_CurrPwd

                                ' The same connection object is reused with the new string. A
                                ' second password failure sends the browser back to this page with
                                ' Mode=OPEN, JET and PWDMODE=ON, so Page_Load shows the password
                                ' box, and Redirect ends the current request.
                                MyConn.ConnectionString = ls_ConnString

                                Try
                                    MyConn.Open()
                                Catch ex As OleDbException
                                    If ex.Message.ToLower.Contains("not a valid password") Then
                                        Response.Redirect("frmNewdatabase.aspx?Mode=OPEN&DataProviderType=JET&PWDMODE=ON")
                                    End If
                                End Try

                            End If

                            ' If neither attempt left the connection open, the first provider
                            ' error (not the retry's) is rendered as a full error page with the
                            ' HTML-encoded database path, and the response is ended.
                            If MyConn.State <> ConnectionState.Open Then
                            Dim sb As String
                            Dim details As String

                            sb = "Web Suite encountered problem when trying to open your database.<BR><BR>"

                            sb += "Database : " & HttpUtility.HtmlEncode(ls_DBName) & "<BR>"
                            sb += "Error Message:-  " & e1.Message & "<BR>"
                            sb += "Error Stack Trace :-  " & e1.StackTrace & "<BR>"
                            sb += "Error Source :-  " & e1.Source & "<BR><BR><BR>"

                            details = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"

                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sb, details, ""))

                            HttpContext.Current.Response.End()
                            End If

                        Catch ex As Exception

                            Dim sb As String
                            Dim details As String

                            sb = "Web Suite encountered problem when trying to open your database.<BR><BR>"

                            sb += "Error Message:-  " & ex.Message & "<BR>"
                            sb += "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                            details = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"

                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(sb, details, ""))

                            HttpContext.Current.Response.End()
                            Exit Sub

                        Finally

                        End Try

                        ' Open here means a password worked and the version check passed. The Jet
                        ' settings are saved, including whichever password actually opened the
                        ' file (typed, side file or default), stored encrypted.
                        If (MyConn.State = ConnectionState.Open) Then

                            MyConn.Close()
                            MyConn = Nothing

                            ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
                            ff_WriteSettings("APPSETTINGS", "DBName", ls_DBName, Session("gs_SettingPath"))
                            Dim ls_DBPwd As String = DoEncrypt(ls_CurrPwd)
                            ff_WriteSettings("APPSETTINGS", "Password", ls_DBPwd, Session("gs_SettingPath"))

                            ' DoEncrypt starts from a random value, so the stored text for the
                            ' same product code differs on every write.
                            ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2012E"), Session("gs_SettingPath"))
                            li_ReturnCode = 0
                        End If
                    End If
                End If
            Else
                txtMessage.Text = "Please provide your company data file name."
                Exit Sub
            End If

        End If

        ' Falls back to the Setting folder under the current page directory when the session holds
        ' no settings path; every write from here on uses the path held in session.
        If Session("gs_SettingPath") Is Nothing Then
            Dim ls_settingPath As String
            ls_settingPath = Server.MapPath(".") & "\Setting\BQWEBIS2012.ini"
            Session("gs_SettingPath") = ls_settingPath
        End If

        ' Common success path for all four branches; each failed create has already exited, so a
        ' database is ready when this runs.
        If li_ReturnCode = 0 Then

            ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''' Creating necessary folders and related permissions for the new data file
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            ' Change Application Settings values to reflect the current data file.
            If chkSQLDB.Checked = False Then
                ' Jet: rewrites the provider, the full path and the encrypted password. The text
                ' box is set to the resolved path, so a re-rendered form shows where the file
                ' really is, and that same path is given to gp_ApplyFolderFilePermission.
                ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "DBName", ls_DBName, Session("gs_SettingPath"))
                Dim ls_DBPwd As String = DoEncrypt(ls_CurrPwd)
                ff_WriteSettings("APPSETTINGS", "Password", ls_DBPwd, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2012E"), Session("gs_SettingPath"))

                txtDatabaseName.Text = ls_DBName

                gp_ApplyFolderFilePermission(ls_DBName)
            Else
                ' SQL Server: DBName is blanked, so only ServerName and InitialCatalog describe
                ' the database, together with the login, encrypted password and authentication
                ' flag.
                ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "DBName", "", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ServerName", sqlSvr, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "InitialCatalog", ls_DBName, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "UID", sqlLogin, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(sqlPwd), Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkUseWinAuth.Checked), Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2012E"), Session("gs_SettingPath"))
            End If

            ' Reports and invoices folders follow the same rules. An empty box leaves the stored
            ' setting untouched. An existing folder is saved as typed. A folder that does not
            ' exist is replaced by the Reports or Invoices folder one level above the page
            ' directory.
            If txtReportsLocation.Text.Trim <> "" Then
                If Directory.Exists(txtReportsLocation.Text.Trim) Then
                    ff_WriteSettings("APPSETTINGS", "ReportsPath", txtReportsLocation.Text.Trim, Session("gs_SettingPath"))
                Else
                    ff_WriteSettings("APPSETTINGS", "ReportsPath", Server.MapPath("..\Reports"), Session("gs_SettingPath"))
                End If
            End If

            If txtInvoicesLocation.Text.Trim <> "" Then
                If Directory.Exists(txtInvoicesLocation.Text.Trim) Then
                    ff_WriteSettings("APPSETTINGS", "InvoicesPath", txtInvoicesLocation.Text.Trim, Session("gs_SettingPath"))
                Else
                    ff_WriteSettings("APPSETTINGS", "InvoicesPath", Server.MapPath("..\Invoices"), Session("gs_SettingPath"))
                End If
            End If

            ls_AttachFilePath = ""
            If txtFileAttachment.Text.Trim <> "" Then
                ls_AttachFilePath = txtFileAttachment.Text.Trim
            Else
                ' With an empty box, attachments default to a FileAttachment subfolder of the
                ' default data folder on the site's drive, built the same way as the default
                ' database path.
                ls_AttachFilePath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2012\FileAttachment\"
            End If

            ''Create the file attachment path if it does not exist and apply permissions.
            If ls_AttachFilePath <> "" Then
                ' The folder is created when missing, and permissions are applied whether it was
                ' new or not. Both steps ignore errors, and the setting is saved even if they
                ' failed.
                If Not Directory.Exists(ls_AttachFilePath) Then
                    Try
                        Dim di As DirectoryInfo = Directory.CreateDirectory(ls_AttachFilePath)
                        gp_ApplyFolderPermission(di)
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        Dim di As DirectoryInfo = New DirectoryInfo(ls_AttachFilePath)
                        gp_ApplyFolderPermission(di)
                    Catch ex As Exception
                    End Try
                End If

                ff_WriteSettings("APPSETTINGS", "FileAttachmentPath", ls_AttachFilePath, Session("gs_SettingPath"))
            End If

            ls_LogFilePath = ""

            If txtLogPath.Text.Trim <> "" Then
                ls_LogFilePath = txtLogPath.Text.Trim
            Else
                ' The log folder follows the same pattern and defaults to the data folder itself.
                ' LogEvents stores the checkbox Boolean, which Page_Load reads back with CBool.
                ls_LogFilePath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2012\"
            End If

            If ls_LogFilePath <> "" Then
                If Not Directory.Exists(ls_LogFilePath) Then
                    Try
                        Dim di As DirectoryInfo = Directory.CreateDirectory(ls_LogFilePath)
                        gp_ApplyFolderPermission(di)
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        Dim di As DirectoryInfo = New DirectoryInfo(ls_LogFilePath)
                        gp_ApplyFolderPermission(di)
                    Catch ex As Exception
                    End Try
                End If

                ff_WriteSettings("APPSETTINGS", "LogPath", ls_LogFilePath, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "LogEvents", chkLogPath.Checked, Session("gs_SettingPath"))
            End If

            ' Opens the shared connection in Session("cnGlobal"); the account creation, seed
            ' imports and migrations below all run through it.
            gp_cnGlobal(True) 'Connect to the newly attached database

            'For newly created database - Creating SQL accounts in MSSQl server and importing default data.
            If Session("DBMode") = "NEW" Then

                ' For SQL Server databases, gf_CreateSQLAccounts is run on the shared connection,
                ' and any error is ignored so seeding still continues.
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    Try
                        'Create new User/Login account in SQL server for Web Suite single use whenever a company data is created.
                        Dim cn_Temp As OleDb.OleDbConnection
                        cn_Temp = Session("cnGlobal")
                        gf_CreateSQLAccounts(cn_Temp, "")

                    Catch ex As Exception
                    End Try

                End If

                ' The typed company name goes into session before seeding. fp_updateCompanyTable
                ' inserts it into Company, and gp_GetCompanyInfo reads it back after the reconnect
                ' below.
                If txtCompanyName.Text.Trim <> "" Then
                    Session("gs_CoName") = txtCompanyName.Text.Trim
                End If

                ' Seed order: the company row, activity codes with their group links, currency
                ' multipliers, account types, accounts, the report list, the employee security
                ' template and finally the invoice template settings. The copy routines from
                ' fp_importActivityCodes to fp_ImportEmpSecurityTemplate each discard their own
                ' errors, so one failing import does not stop the rest.
                fp_updateCompanyTable()
                fp_importActivityCodes()
                fp_ImportCurrencyMultipliers()
                fp_ImportChartOfAccounts()
                fp_ImportAccountListing()
                gp_ImportReportList()
                fp_ImportEmpSecurityTemplate()
                fp_SetDefaultInvoiceTemplates()
            End If

            ' The session is signed in as SUPERVISOR. The shared connection is then opened again,
            ' and company info, settings, custom activities, labels and security variables are
            ' loaded into session before the migrations run.
            Session("gs_UserID") = "SUPERVISOR"

            'Connect to the newly attached database
            gp_cnGlobal(True)
            gp_GetCompanyInfo()

            Session("ID") = Session.SessionID
            Session("gb_SecurityOn") = False
            gp_GetWebiSettings()
            gp_GetCustomActivities()
            gp_GetCustomLabels()
            gp_SetSecuritySessionVariables()

            ' Called in every mode, but it only acts for an opened database with the migrate box
            ' checked. The WebUsers product-code update below runs every time.
            fp_MigratePreviousFilterSettingsForAllUsers()

            '''''''''''''''''Migrating previous WebUsers'''''''''''''''''
            fp_MigratePreviousVersionWebUsers()

            ' Closes the shared connection before the redirect.
            gp_cnGlobal(False)

            ' Return URL from session, with & "" turning a missing value into an empty string. It
            ' is resolved against the current request URL and followed only when the host matches.
            ' Example: "/app/admin/login.aspx" on the same host is cut at its last slash to
            ' "/app/admin", and the browser goes to "/app/admin/default.aspx", with ?DBMode=NEW
            ' for a new database. Otherwise no redirect happens and the form re-renders with its
            ' message.
            ls_strRequestReturnURL = Session("strRequestReturnURL") & ""
            Dim luTarget As Uri = Nothing
            If ls_strRequestReturnURL.Length > 0 AndAlso Uri.TryCreate(Request.Url, ls_strRequestReturnURL, luTarget) AndAlso String.Equals(luTarget.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase) Then

                ls_strRequestReturnURL = ls_strRequestReturnURL.Substring(0, ls_strRequestReturnURL.LastIndexOf("/"))

                If Session("DBMode") = "NEW" Then
                    Response.Redirect(ls_strRequestReturnURL & "/default.aspx?DBMode=NEW", True)
                Else
                    Response.Redirect(ls_strRequestReturnURL & "/default.aspx", True)
                End If
            End If

        End If

    End Sub

#Region "Migrate previous year Filter settings"
    ''' <summary>
    ''' Renames the previous year's per-user setting rows in BQSTable to the current year. The year
    ''' comes from the database version: VersionNum "13.00" keeps "13", and 2000 + 13 - 1 gives
    ''' 2012, so the patterns start with BQWS2011 and % matches any segment. A VersionNum without a
    ''' dot makes Substring throw, and the empty catch skips the whole migration.
    ''' </summary>
    Private Sub fp_MigratePreviousFilterSettingsForAllUsers()
        Try

            Dim ls_PrevV As String
            Dim ls_VersionNo As String = ""
            Dim ls_V As Integer

            If Session("DBMode").ToString.ToUpper <> "NEW" Then
                If chkMigratePreviousFilterSettings.Checked Then
                    ls_VersionNo = ""
                    ls_VersionNo = gf_ExecuteQueryScalar("SELECT VersionNum FROM Miscellaneous;", Session("cnGlobal"))

                    If ls_VersionNo <> "" Then
                        ls_VersionNo = ls_VersionNo.Substring(0, ls_VersionNo.IndexOf("."))
                        ls_V = 2000 + CInt(ls_VersionNo) - 1
                    End If

                    'Migrate filter settings from last year to current year
                    fp_MigrateFilterSettings("BQWS" & (ls_V - 1) & "_%_%_FILTERS", ls_V)
                    fp_MigrateFilterSettings("BQWS" & (ls_V - 1) & "_%_%_TE", ls_V)
                    fp_MigrateFilterSettings("BQWS" & (ls_V - 1) & "_%_%_EE", ls_V)
                    fp_MigrateFilterSettings("BQWS" & (ls_V - 1) & "_%_%_DISPLAYSETTINGS", ls_V)
                    fp_MigrateFilterSettings("BQWS" & (ls_V - 1) & "_%_AUTOFILL_SIMPLE_%", ls_V)
                    fp_MigrateFilterSettings("BQWS" & (ls_V - 1) & "_%_START_STOP", ls_V)

                    'Fix the last visited path at Defaults.aspx
                    fp_UpdatePaths("SUPERVISOR_MY_LAST_VISITED_PAGE", ls_V)

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Migrating previous version web users to current version"
    ''' <summary>
    ''' Moves WebUsers rows from the previous product codes to the current ones, with one UPDATE for
    ''' each edition suffix (E, P, B). The updates share one Try, so a failure stops the remaining
    ''' ones and is ignored.
    ''' </summary>
    Private Sub fp_MigratePreviousVersionWebUsers()
        Dim ls_SQL As String
        Try
            ls_SQL = ""

            ls_SQL = "UPDATE WebUsers SET WebUsers.ProductID='WS2012E' WHERE WebUsers.ProductID = 'WS2011E';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)

            ls_SQL = "UPDATE WebUsers SET WebUsers.ProductID='WS2012P' WHERE WebUsers.ProductID = 'WS2011P';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)

            ls_SQL = "UPDATE WebUsers SET WebUsers.ProductID='WS2012B' WHERE WebUsers.ProductID = 'WS2011B';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "SetDefaultInvoiceTemplates"
    ''' <summary>
    ''' Stores a default invoice template file, as a relative path, for each invoice-type setting
    ''' key through gf_WriteSettingsMain; ls_SQL only carries that path value, not SQL.
    ''' </summary>
    Private Sub fp_SetDefaultInvoiceTemplates()
        Dim ls_SQL As String = ""
        Try

            ls_SQL = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_FIXEDINV", ls_SQL, False, "")

            ls_SQL = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_HOURLYINV", ls_SQL, False, "")

            ls_SQL = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_HNTEINV", ls_SQL, False, "")

            ls_SQL = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_MARKETINGINV", ls_SQL, False, "")

            ls_SQL = "Hourly Invoices\Hourly Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_OVERHEADINV", ls_SQL, False, "")

            ls_SQL = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_PERCENTAGEINV", ls_SQL, False, "")

            ls_SQL = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_RECURRINGINV", ls_SQL, False, "")

            ls_SQL = "Fixed Invoices\Fixed Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_RNTEINV", ls_SQL, False, "")

            ls_SQL = "Manual Invoices\Manual Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_MANUALINV", ls_SQL, False, "")

            ls_SQL = "Joint Invoices\Joint Invoice.rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_JOINTINV", ls_SQL, False, "")

            ls_SQL = "Cost Plus Invoices\Cost Plus(by emp title).rpc"
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "REPORTS_COSTPLUSINV", ls_SQL, False, "")

        Catch ex As Exception
        End Try

        ' This is outside the Try, so an error here reaches cmdOK_Click. FRMPROJECT_SHOW_GST is
        ' set to -1 whenever the current region's display name, upper-cased, is anything other
        ' than "UNITED STATES".
        If System.Globalization.RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper <> "UNITED STATES" Then
            gf_WriteSettingsMain(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "FRMPROJECT_SHOW_GST", "-1", False, "")
        End If

    End Sub
#End Region

#Region "Import Report List"
    ''' <summary>
    ''' Refreshes ReportList in the opened database from the seed file. System reports
    ''' (isSystemReport = -1) are deleted from the target first. Then every seed row is added to a
    ''' DataTable filled from the target, and a single adapter Update sends them using the INSERT
    ''' that OleDbCommandBuilder generates. Only the seed connection is closed here; the shared
    ''' connection is left as it was.
    ''' </summary>
    Sub gp_ImportReportList()

        Dim oleCNActivity As OleDbConnection
        Dim oleDA_ActivityCodes As OleDbDataAdapter
        Dim ds_Activity As DataSet
        Dim oleCMD_ActCode As OleDbCommand
        Dim oleDR_ActCode As OleDbDataReader
        Dim oleCB_Activity As OleDbCommandBuilder
        Dim ls_Path As String
        Dim dr_Activity As DataRow
        Dim ls_SQLConnStr, ls_SQL As String


        Try
            ds_Activity = New DataSet
            ls_Path = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_SQLConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ls_Path & ""

            oleCNActivity = New OleDbConnection(ls_SQLConnStr)
            oleCNActivity.Open()
            'Refresh: remove any existing System reports to refresh the reportlist, once the seed file is open
            ls_SQL = "DELETE FROM ReportList WHERE isSystemReport = -1;"
            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)
            oleCMD_ActCode = New OleDbCommand("SELECT ReportList.* FROM ReportList;", oleCNActivity)
            oleDR_ActCode = oleCMD_ActCode.ExecuteReader()
            oleDA_ActivityCodes = New OleDbDataAdapter("SELECT ReportList.* FROM ReportList;", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
            ' Filling first gives the DataTable the target's schema and existing rows, so Update
            ' inserts only the rows added after Fill.
            oleDA_ActivityCodes.Fill(ds_Activity, "ReportList")

            oleCB_Activity = New OleDbCommandBuilder(oleDA_ActivityCodes)

            Do While oleDR_ActCode.Read()
                dr_Activity = ds_Activity.Tables("ReportList").NewRow()
                dr_Activity.Item("ReportID") = oleDR_ActCode.Item("ReportID")

                ' & "" turns DBNull seed values into empty strings before they are stored; the
                ' other import routines use the same idiom.
                dr_Activity.Item("ReportName") = oleDR_ActCode.Item("ReportName") & ""
                dr_Activity.Item("ReportFileName") = oleDR_ActCode.Item("ReportFileName") & ""
                dr_Activity.Item("isSystemReport") = oleDR_ActCode.Item("isSystemReport") & ""
                dr_Activity.Item("ReportGroup") = oleDR_ActCode.Item("ReportGroup") & ""
                dr_Activity.Item("Industry") = oleDR_ActCode.Item("Industry") & ""
                dr_Activity.Item("Description") = oleDR_ActCode.Item("Description") & ""

                ' LastUpdated is the current local time converted to UTC.
                dr_Activity.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ds_Activity.Tables("ReportList").Rows.Add(dr_Activity)

            Loop
            oleDR_ActCode.Close()

            ' One Update sends all new rows. If an insert fails, the exception ends the import and
            ' the empty catch discards it, while rows sent before it stay in the table.
            oleDA_ActivityCodes.Update(ds_Activity.Tables.Item("ReportList"))
            oleCMD_ActCode.Dispose()
            oleCNActivity.Close()

            oleDA_ActivityCodes.Dispose()
            oleCB_Activity.Dispose()

        Catch ex As Exception

        Finally
            If oleDR_ActCode IsNot Nothing Then oleDR_ActCode.Close()
            If oleCNActivity IsNot Nothing Then oleCNActivity.Close()
        End Try
    End Sub
#End Region

#Region "Import activity code list"
    ''' <summary>
    ''' Copies the general activities GEN with subcodes SICK, VAC, HOL and COMP from the seed file
    ''' into ACTIVITY. Each one is followed by a link row in ActivityGroupDetail under group "ALL".
    ''' Unlike the adapter-based imports, it builds literal INSERT statements, so the date syntax
    ''' depends on the provider.
    ''' </summary>
    Sub fp_importActivityCodes()

        Dim SQLConnStr, Path, ls_Code, ls_sub, ls_ID As String
        Dim oleCNActivity As OleDbConnection
        Dim OleDR_ActCode As OleDbDataReader
        Dim OleCMD_ActCode As OleDbCommand
        Dim liBillable As Short
        Dim OleCMD_MainActCode As OleDbCommand
        Dim ls_SQL, ls_Desc As String

        Path = "" 'initialize
        SQLConnStr = "" 'initialize
        ls_ID = ""
        ls_Code = ""
        ls_sub = ""
        ls_Desc = ""
        Try

        '---------------------------
        ' update Activity database
        '---------------------------
        Path = Server.MapPath(".") & "\Setting\Activity.cdb"
        SQLConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path & ""

        OleCMD_ActCode = New OleDbCommand
        OleCMD_MainActCode = New OleDbCommand

        ls_SQL = ""
        'make ADO connection to database
        oleCNActivity = New OleDbConnection

        With oleCNActivity
            .ConnectionString = SQLConnStr
            .Open()
        End With

        ls_SQL = "SELECT * FROM ActivityBank WHERE " & _
                     " Code = 'GEN' AND Sub IN ('SICK','VAC','HOL','COMP') " & _
                     " ORDER BY Code , Sub"

        With OleCMD_ActCode
            .Connection = oleCNActivity
            .CommandType = CommandType.Text
            .CommandTimeout = 90
            .CommandText = ls_SQL
        End With

        OleDR_ActCode = OleCMD_ActCode.ExecuteReader

        With OleCMD_MainActCode
            .Connection = CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection)
            .CommandType = CommandType.Text
            .CommandTimeout = 90
        End With

        Do While OleDR_ActCode.Read()

            ls_Code = OleDR_ActCode.Item("Code") & ""
            ls_sub = OleDR_ActCode.Item("Sub") & ""
            ' The activity key joins code and subcode with a colon, e.g. "GEN:SICK"; the same key
            ' links the group detail row.
            ls_ID = ls_Code & ":" & ls_sub
            ls_Desc = OleDR_ActCode.Item("ActivityDescription") & ""

            ' CBool(-1) is True, so a billable seed row becomes -1 in ActivityBillable and any
            ' other row becomes 0.
            If OleDR_ActCode.Item("Billable") = CBool(-1) Then
                liBillable = -1
            Else
                liBillable = 0
            End If

            ls_SQL = "INSERT INTO ACTIVITY (ActivityID, ActivityCode,ActivitySub,ActivityDescription, " & _
                            "ActivityBillable,IsInActive) " & _
                            "VALUES("

            ls_SQL = ls_SQL & "'" & ls_ID & "', "
            ls_SQL = ls_SQL & "'" & ls_Code & "', "
            ls_SQL = ls_SQL & "'" & ls_sub & "', "
            ls_SQL = ls_SQL & "'" & ls_Desc & "', "
            ls_SQL = ls_SQL & "" & liBillable & ",0);"

            OleCMD_MainActCode.CommandText = ls_SQL
            OleCMD_MainActCode.ExecuteNonQuery()

            ' Each link row gets a new braced GUID as its key. The timestamp is converted to text
            ' by the current culture and quoted for SQL Server, or wrapped in # for Jet, which is
            ' Jet's date-literal delimiter.
            If Session("gs_DataProvider").ToUpper = "SQL" Then
                ls_SQL = "INSERT INTO ActivityGroupDetail" & _
                                "(AGDetailID,ActivityID,AGID, LastUpdated) VALUES ( '{" & _
                                Guid.NewGuid.ToString & "}" & "','" & _
                                (ls_ID).Trim & "','" & _
                                "ALL" & "', '" & _
                                TimeZone.CurrentTimeZone.ToUniversalTime(Now) & "');"
                OleCMD_MainActCode.CommandText = ls_SQL
                OleCMD_MainActCode.ExecuteNonQuery()
            Else
                ls_SQL = "INSERT INTO ActivityGroupDetail " & _
                            "(AGDetailID,ActivityID,AGID, LastUpdated) " & _
                            " VALUES ('{" & _
                            Guid.NewGuid.ToString & "}" & "','" & _
                            (ls_ID).Trim & "','" & _
                            "ALL" & "', #" & _
                            TimeZone.CurrentTimeZone.ToUniversalTime( _
                            Now) & "#);"
                OleCMD_MainActCode.CommandText = ls_SQL
                OleCMD_MainActCode.ExecuteNonQuery()

            End If

        Loop
        OleCMD_MainActCode.Connection = Nothing
        OleCMD_MainActCode = Nothing

        OleCMD_ActCode.Connection = Nothing
        OleCMD_ActCode = Nothing

        oleCNActivity.Close()
        oleCNActivity = Nothing

        Catch ex As Exception
        Finally
            If oleCNActivity IsNot Nothing Then oleCNActivity.Close()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Toggles the SQL Server fields with the SQL checkbox; Page_Load also sets these fields on
    ''' every request according to the provider type.
    ''' </summary>
    Protected Sub chkSQLDB_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSQLDB.CheckedChanged
        If chkSQLDB.Checked Then
            txtSQLUserID.Enabled = True
            txtSQLPassword.Enabled = True
            txtSQLServerName.Enabled = True
        Else
            txtSQLUserID.Enabled = False
            txtSQLPassword.Enabled = False
            txtSQLServerName.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Copies every CurrencyBank row from the seed file into CurrencyMultiplier on the shared
    ''' connection. It uses the same Fill, add-rows, Update pattern as gp_ImportReportList, but
    ''' deletes nothing first.
    ''' </summary>
    Sub fp_ImportCurrencyMultipliers()

        Dim oleCNActivity As OleDbConnection = Nothing
        Dim oleDA_ActivityCodes As OleDbDataAdapter = Nothing
        Dim oleCMD_ActCode As OleDbCommand = Nothing
        Dim oleDR_ActCode As OleDbDataReader = Nothing

        Try

            Dim oleCB_Activity As OleDbCommandBuilder
            Dim ls_SQLConnStr As String
            Dim ds_Activity As DataSet = Nothing
            Dim ls_Path As String = ""
            Dim dr_Activity As DataRow

            ds_Activity = New DataSet
            ls_Path = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_SQLConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ls_Path & ""

            oleCNActivity = New OleDbConnection(ls_SQLConnStr)
            oleCNActivity.Open()
            oleCMD_ActCode = New OleDbCommand("SELECT CurrencyBank.* FROM CurrencyBank;", oleCNActivity)
            oleDR_ActCode = oleCMD_ActCode.ExecuteReader()

            oleDA_ActivityCodes = New OleDbDataAdapter("SELECT CurrencyMultiplier.* FROM CurrencyMultiplier;", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            oleDA_ActivityCodes.Fill(ds_Activity, "CurrencyMultiplier")
            oleCB_Activity = New OleDbCommandBuilder(oleDA_ActivityCodes)

            Do While oleDR_ActCode.Read()

                dr_Activity = ds_Activity.Tables("CurrencyMultiplier").NewRow()
                dr_Activity.Item("CurrencyID") = oleDR_ActCode.Item("CurrencyID")
                dr_Activity.Item("Country") = oleDR_ActCode.Item("Country") & ""
                dr_Activity.Item("CurrentMultiplier") = oleDR_ActCode.Item("CurrentMultiplier") & ""
                dr_Activity.Item("CurrencySymbol") = oleDR_ActCode.Item("CurrencySymbol") & ""
                dr_Activity.Item("DecimalChar") = oleDR_ActCode.Item("DecimalChar") & ""
                dr_Activity.Item("SeparatorChar") = oleDR_ActCode.Item("SeparatorChar") & ""
                dr_Activity.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dr_Activity.Item("CountryCode") = oleDR_ActCode.Item("CountryCode") & ""
                ds_Activity.Tables("CurrencyMultiplier").Rows.Add(dr_Activity)

            Loop
            oleDR_ActCode.Close()

            oleDA_ActivityCodes.Update(ds_Activity.Tables.Item("CurrencyMultiplier"))
            oleCMD_ActCode.Dispose()
            oleCNActivity.Close()
            oleDA_ActivityCodes.Dispose()
            oleCB_Activity.Dispose()

        Catch ex As Exception

        Finally
            If oleDR_ActCode IsNot Nothing Then oleDR_ActCode.Close()
            If oleCNActivity IsNot Nothing Then oleCNActivity.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Copies the seed ChartOfAccounts rows into AccountTypeList; here LastUpdated is stamped with
    ''' DateTime.UtcNow directly.
    ''' </summary>
    Sub fp_ImportChartOfAccounts()

        Dim oleCNActivity As OleDbConnection = Nothing
        Dim oleDA_ActivityCodes As OleDbDataAdapter = Nothing
        Dim oleCMD_ActCode As OleDbCommand = Nothing
        Dim oleDR_ActCode As OleDbDataReader = Nothing

        Try

            Dim oleCB_Activity As OleDbCommandBuilder
            Dim ls_SQLConnStr As String
            Dim ds_Activity As DataSet = Nothing
            Dim ls_Path As String = ""
            Dim dr_Activity As DataRow

            ds_Activity = New DataSet
            ls_Path = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_SQLConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ls_Path & ""

            oleCNActivity = New OleDbConnection(ls_SQLConnStr)
            oleCNActivity.Open()
            oleCMD_ActCode = New OleDbCommand("SELECT ChartOfAccounts.* FROM ChartOfAccounts;", oleCNActivity)
            oleDR_ActCode = oleCMD_ActCode.ExecuteReader()

            oleDA_ActivityCodes = New OleDbDataAdapter("SELECT AccountTypeList.* FROM AccountTypeList;", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            oleDA_ActivityCodes.Fill(ds_Activity, "AccountTypeList")
            oleCB_Activity = New OleDbCommandBuilder(oleDA_ActivityCodes)

            Do While oleDR_ActCode.Read()

                dr_Activity = ds_Activity.Tables("AccountTypeList").NewRow()
                dr_Activity.Item("AccountTypeID") = oleDR_ActCode.Item("AccountTypeID") & ""
                dr_Activity.Item("AccountTypeName") = oleDR_ActCode.Item("AccountTypeName") & ""
                dr_Activity.Item("ExcludeFromBalanceSheet") = oleDR_ActCode.Item("ExcludeFromBalanceSheet") & ""
                dr_Activity.Item("LastUpdated") = DateTime.UtcNow
                ds_Activity.Tables("AccountTypeList").Rows.Add(dr_Activity)
            Loop
            oleDR_ActCode.Close()

            oleDA_ActivityCodes.Update(ds_Activity.Tables.Item("AccountTypeList"))
            oleCMD_ActCode.Dispose()
            oleCNActivity.Close()

            oleDA_ActivityCodes.Dispose()
            oleCB_Activity.Dispose()

        Catch ex As Exception

        Finally
            If oleDR_ActCode IsNot Nothing Then oleDR_ActCode.Close()
            If oleCNActivity IsNot Nothing Then oleCNActivity.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Copies seed AccountList rows into the target AccountList, held in a DataTable named
    ''' BQAccountList. Every account starts with OpenBalance 0 and IsInActive 0.
    ''' </summary>
    Sub fp_ImportAccountListing()

        Dim oleCNActivity As OleDbConnection = Nothing
        Dim oleDA_ActivityCodes As OleDbDataAdapter = Nothing
        Dim oleCMD_ActCode As OleDbCommand = Nothing
        Dim oleDR_ActCode As OleDbDataReader = Nothing

        Try

            Dim oleCB_Activity As OleDbCommandBuilder
            Dim ls_SQLConnStr As String
            Dim ds_Activity As DataSet = Nothing
            Dim ls_Path As String = ""
            Dim dr_Activity As DataRow

            ds_Activity = New DataSet
            ls_Path = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_SQLConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ls_Path & ""

            oleCNActivity = New OleDbConnection(ls_SQLConnStr)
            oleCNActivity.Open()
            oleCMD_ActCode = New OleDbCommand("SELECT AccountList.* FROM AccountList;", oleCNActivity)
            oleDR_ActCode = oleCMD_ActCode.ExecuteReader()

            oleDA_ActivityCodes = New OleDbDataAdapter("SELECT AccountList.* FROM AccountList;", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            oleDA_ActivityCodes.Fill(ds_Activity, "BQAccountList")
            oleCB_Activity = New OleDbCommandBuilder(oleDA_ActivityCodes)

            Do While oleDR_ActCode.Read()

                dr_Activity = ds_Activity.Tables("BQAccountList").NewRow()
                dr_Activity.Item("AccountID") = oleDR_ActCode.Item("AccountID") & ""
                dr_Activity.Item("AccountTypeID") = oleDR_ActCode.Item("AccountTypeID") & ""
                dr_Activity.Item("AccountName") = oleDR_ActCode.Item("AccountName") & ""
                dr_Activity.Item("ParentAccountID") = oleDR_ActCode.Item("ParentAccountID") & ""
                dr_Activity.Item("AccountDesc") = oleDR_ActCode.Item("AccountDesc") & ""
                dr_Activity.Item("OpenBalance") = "0"
                dr_Activity.Item("IsInActive") = "0"
                dr_Activity.Item("isSystemType") = oleDR_ActCode.Item("isSystemType") & ""
                dr_Activity.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dr_Activity.Item("AccountLevel") = oleDR_ActCode.Item("AccountLevel") & ""
                dr_Activity.Item("ExcludeFromBalanceSheet") = oleDR_ActCode.Item("ExcludeFromBalanceSheet") & ""
                ds_Activity.Tables("BQAccountList").Rows.Add(dr_Activity)
            Loop
            oleDR_ActCode.Close()

            ' The Update has its own Try, so a failed insert is ignored and the command,
            ' connection and adapter objects are still closed and disposed.
            Try
                oleDA_ActivityCodes.Update(ds_Activity.Tables.Item("BQAccountList"))
            Catch ex As Exception

            End Try

            oleCMD_ActCode.Dispose()
            oleCNActivity.Close()

            oleDA_ActivityCodes.Dispose()
            oleCB_Activity.Dispose()

        Catch ex As Exception

        Finally
            If oleDR_ActCode IsNot Nothing Then oleDR_ActCode.Close()
            If oleCNActivity IsNot Nothing Then oleCNActivity.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the typed company name, passed through gf_CleanString, as a new Company row. There
    ''' is no Try here, so any exception from gf_ExecuteQuery reaches cmdOK_Click.
    ''' </summary>
    Sub fp_updateCompanyTable()
        Dim SQL As String
        SQL = "INSERT INTO Company(CoName) VALUES ( '" & gf_CleanString(txtCompanyName.Text.Trim) & "');"
        gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), SQL)
    End Sub

    ''' <summary>
    ''' Copies the seed EmpSecurityTemplate rows (module, setting name, settings) into the same
    ''' table on the shared connection.
    ''' </summary>
    Sub fp_ImportEmpSecurityTemplate()

        Dim oleCNActivity As OleDbConnection = Nothing
        Dim oleDA_ActivityCodes As OleDbDataAdapter = Nothing
        Dim oleCMD_ActCode As OleDbCommand = Nothing
        Dim oleDR_ActCode As OleDbDataReader = Nothing

        Try

            Dim oleCB_Activity As OleDbCommandBuilder
            Dim ls_SQLConnStr As String
            Dim ds_Activity As DataSet = Nothing
            Dim ls_Path As String = ""
            Dim dr_Activity As DataRow

            ds_Activity = New DataSet
            ls_Path = Server.MapPath(".") & "\Setting\Activity.cdb"
            ls_SQLConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & ls_Path & ""

            oleCNActivity = New OleDbConnection(ls_SQLConnStr)
            oleCNActivity.Open()
            oleCMD_ActCode = New OleDbCommand("SELECT * FROM EmpSecurityTemplate;", oleCNActivity)
            oleDR_ActCode = oleCMD_ActCode.ExecuteReader()
            oleDA_ActivityCodes = New OleDbDataAdapter("SELECT * FROM EmpSecurityTemplate;", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            oleDA_ActivityCodes.Fill(ds_Activity, "EmpSecurityTemplate")
            oleCB_Activity = New OleDbCommandBuilder(oleDA_ActivityCodes)

            Do While oleDR_ActCode.Read()

                dr_Activity = ds_Activity.Tables("EmpSecurityTemplate").NewRow()

                dr_Activity.Item("ModuleID") = oleDR_ActCode.Item("ModuleID") & ""
                dr_Activity.Item("SettingName") = oleDR_ActCode.Item("SettingName") & ""
                dr_Activity.Item("Settings") = oleDR_ActCode.Item("Settings") & ""
                dr_Activity.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ds_Activity.Tables("EmpSecurityTemplate").Rows.Add(dr_Activity)

            Loop
            oleDR_ActCode.Close()

            oleDA_ActivityCodes.Update(ds_Activity.Tables.Item("EmpSecurityTemplate"))
            oleCMD_ActCode.Dispose()
            oleCNActivity.Close()

            oleDA_ActivityCodes.Dispose()
            oleCB_Activity.Dispose()

        Catch ex As Exception

        Finally
            If oleDR_ActCode IsNot Nothing Then oleDR_ActCode.Close()
            If oleCNActivity IsNot Nothing Then oleCNActivity.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when Miscellaneous.VersionNum is NULL or exactly "13.00", and a
    ''' message otherwise. The scalar query runs twice, once for the NULL test and once for the
    ''' value. With no rows the scalar is Nothing, which VB compares as an empty string, so the file
    ''' is rejected. A query that throws, for example because the table is missing, returns the
    ''' exception message instead.
    ''' </summary>
    Function fp_checkValidDB(ByRef pCon As OleDbConnection) As String
        Dim cmdSQL As OleDbCommand
        Dim ls_SQL As String
        Dim ls_ErrMsg As String = ""
        Dim ls_BQHasDBVER As String = String.Empty
        Dim li_VerLib As Integer = 0
        Try

            cmdSQL = New OleDbCommand("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", pCon)

            If Not IsDBNull(cmdSQL.ExecuteScalar) Then
                ls_BQHasDBVER = cmdSQL.ExecuteScalar()
                If ls_BQHasDBVER <> "13.00" Then
                    cmdSQL = Nothing
                    ls_ErrMsg = "Web Suite has detected that your data file needs "
                    ls_ErrMsg &= "to be updated to the current version. Web Suite "
                    ls_ErrMsg &= "cannot open this file."
                    ls_ErrMsg &= "You need to update your data file using BillQuick 2012. <BR>"
                    Return ls_ErrMsg

                End If
            End If
            Return ""

        Catch e As Exception
            Return e.Message
        End Try
    End Function

    ''' <summary>
    ''' Runs on every request. On the first request only, it stores the mode and provider from the
    ''' query string in session and pre-fills the fields from saved settings. On every request it
    ''' sets captions, tips, help links and which controls are shown, based on the values held in
    ''' session.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Cancel runs only in the browser: it goes back one history entry and returns false, so no
        ' postback happens.
        cmdCancel.OnClientClick = "javascript:window.history.go(-1);return false;"
        lblVersion.Text = Session("ls_Version")

        Dim ls_Mode As String
        Dim ls_Msg As String = ""
        Dim ls_DBMode As String

        If Not IsPostBack Then
            ls_Mode = "NEW"
            ls_DBMode = "JET"

            Dim ls_QueryStr As String

            ' Without a query string, the defaults NEW and JET are used; with one, both values
            ' come from the Mode and DataProviderType keys.
            If Request.QueryString.Count > 0 Then
                ls_Mode = Request.QueryString.Get("Mode")
                ls_DBMode = Request.QueryString.Get("DataProviderType")
            End If

            Session("DBMode") = ls_Mode.ToUpper
            Session("DBProviderType") = ls_DBMode.ToUpper

            chkMigratePreviousFilterSettings.Visible = True

            ' The migrate checkbox is hidden in NEW mode;
            ' fp_MigratePreviousFilterSettingsForAllUsers also ignores it for NEW.
            If Session("DBMode").ToString.ToUpper = "NEW" Then
                chkMigratePreviousFilterSettings.Visible = False
            End If

            Try
                ' Pre-fills either the Jet path, or the SQL server, catalog, login, decrypted
                ' password and Windows-auth flag. Errors are ignored and leave the fields as
                ' rendered, for example when CBool cannot convert an empty UseWinAuth value.
                If Session("DBProviderType").ToString.ToUpper = "JET" Then
                    txtDatabaseName.Text = ff_GetSettings("APPSETTINGS", "DBName", Session("gs_SettingPath"))
                Else
                    txtSQLServerName.Text = ff_GetSettings("APPSETTINGS", "ServerName", Session("gs_SettingPath"))
                    txtDatabaseName.Text = ff_GetSettings("APPSETTINGS", "InitialCatalog", Session("gs_SettingPath"))
                    txtSQLUserID.Text = ff_GetSettings("APPSETTINGS", "UID", Session("gs_SettingPath"))
                    txtSQLPassword.Text = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", Session("gs_SettingPath")))
                    chkUseWinAuth.Checked = CBool(ff_GetSettings("APPSETTINGS", "UseWinAuth", Session("gs_SettingPath")))
                End If
            Catch e1 As Exception

            End Try

            Try
                Dim ls_attath As String
                ' Each path falls back to the same default that cmdOK_Click saves when its box is
                ' empty or invalid: attachments under the site's drive, reports and invoices one
                ' folder above the page, and logs in the data folder.
                ls_attath = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Session("gs_SettingPath"))

                'If no attachment path is set, use the default folder
                If ls_attath = "" Then
                    ls_attath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2012\FileAttachment\"
                End If

                txtFileAttachment.Text = ls_attath
            Catch exc As Exception

            End Try

            Try
                'Get report location
                Dim ls_ReportPath As String = ""
                ls_ReportPath = ff_GetSettings("APPSETTINGS", "ReportsPath", Session("gs_SettingPath"))
                If ls_ReportPath = "" Then
                    ls_ReportPath = Server.MapPath("..\Reports")

                End If
                txtReportsLocation.Text = ls_ReportPath

            Catch e43 As Exception

            End Try

            Try

                'get invoice location
                Dim ls_InvoicePath As String = ""
                ls_InvoicePath = ff_GetSettings("APPSETTINGS", "InvoicesPath", Session("gs_SettingPath"))

                If ls_InvoicePath = "" Then
                    ls_InvoicePath = Server.MapPath("..\Invoices")

                End If
                txtInvoicesLocation.Text = ls_InvoicePath


            Catch e4 As Exception

            End Try


            Try
                Dim ls_LogFilePath As String = ""
                Dim ls_LogEventFlag As String = ""

                ls_LogFilePath = ff_GetSettings("APPSETTINGS", "LogPath", Session("gs_SettingPath"))

                If String.IsNullOrEmpty(ls_LogFilePath) Then
                    ls_LogFilePath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2012\"
                End If

                txtLogPath.Text = ls_LogFilePath

                ''''''' Log flag'''''''''''''
                ls_LogEventFlag = ""
                ls_LogEventFlag = ff_GetSettings("APPSETTINGS", "LogEvents", Session("gs_SettingPath"))

                ' A missing LogEvents value is read as "0", which CBool turns into unchecked.
                If String.IsNullOrEmpty(ls_LogEventFlag) Then
                    ls_LogEventFlag = "0"
                End If

                chkLogPath.Checked = CBool(ls_LogEventFlag)

            Catch exc As Exception

            End Try
        End If

        ' OPENSAMPLE and OPEN differ only in their caption, and both hide the company name. NEW
        ' shows it and adds a script that copies the company name into an empty database name box
        ' when the company field loses focus.
        Select Case Session("DBMode").ToString.ToUpper
            Case "OPENSAMPLE"
                lblCaption.Text = "Open Sample database"
                cmdOK.Text = "Open"

                txtCompanyName.Visible = False
                lblCompanyName.Visible = False

                If Session("DBProviderType").ToUpper = "JET" Then
                    ls_Msg = "Please enter full path of your BillQuick 2012 data file.<BR>"
                    ls_Msg += "Example: C:\BillQuickData\2012\MyCompany.mdb"
                Else
                    ls_Msg = "Please enter your SQL Server name, database name and login credentials. By default "
                    ls_Msg += "BillQuick 2012 SQL Server User ID is <b>BillQuickSQL</b> and Password is <b>admin</b>"
                End If

                cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/open_existing_company_file.htm');Nwnd.focus();")
                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/open_existing_company_file.htm');Nwnd.focus();")
            Case "OPEN"
                lblCaption.Text = "Open an existing database"
                cmdOK.Text = "Open"

                txtCompanyName.Visible = False
                lblCompanyName.Visible = False

                If Session("DBProviderType").ToUpper = "JET" Then
                    ls_Msg = "Please enter full path of your BillQuick 2012 data file.<BR>"
                    ls_Msg += "Example: C:\BillQuickData\2012\MyCompany.mdb"
                Else
                    ls_Msg = "Please enter your SQL Server name, database name and login credentials. By default "
                    ls_Msg += "BillQuick 2012 SQL Server User ID is <b>BillQuickSQL</b> and Password is <b>admin</b>"
                End If

                cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/open_existing_company_file.htm');Nwnd.focus();")
                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/open_existing_company_file.htm');Nwnd.focus();")
            Case "NEW"
                lblCaption.Text = "Create a new database"
                cmdOK.Text = "Create"
                If Session("DBProviderType").ToUpper = "JET" Then
                    ls_Msg = "Please enter your company name and data file name. By default "
                    ls_Msg += "your data file will be created in <b>BillQuickData</b> folder on the same drive as your web site.<BR>"
                    ls_Msg += "Example: C:\BillQuickData\2012\MyCompany.mdb"
                Else
                    ls_Msg = "Please enter SQL Server Name, database name and SQL Server system administrator's User ID and Password."

                End If

                txtCompanyName.Enabled = True
                lblCompanyName.Enabled = True
                txtCompanyName.Attributes.Add("onblur", "javascript:if(document.getElementById('txtDatabaseName').value=='') document.getElementById('txtDatabaseName').value=this.value;")

                cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/new_company.htm');Nwnd.focus();")
                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../WebSuitehelp/new_company.htm');Nwnd.focus();")
        End Select

        ' The Jet password box is hidden on every request and shown again further down only for
        ' JET with PWDMODE=ON.
        txtPassword.Visible = False
        lblPassword.Visible = False

        lblTips.Text = ls_Msg
        ' JET hides all SQL controls and forces chkSQLDB off, which sends cmdOK_Click into the Jet
        ' branch. SQL and MSDE both force chkSQLDB on. For JET, the lower panels are moved to
        ' fixed top positions.
        Select Case Session("DBProviderType").ToString.ToUpper
            Case "JET"
                chkUseWinAuth.Enabled = False
                txtSQLUserID.Enabled = False
                txtSQLPassword.Enabled = False
                txtSQLServerName.Enabled = False
                chkUseWinAuth.Visible = False
                txtSQLUserID.Visible = False
                txtSQLPassword.Visible = False
                txtSQLServerName.Visible = False

                txtDatabaseName.Enabled = True
                chkSQLDB.Checked = False
                chkSQLDB.Visible = False
                pnlSQLServer.Visible = False
                cmdBrowse.Visible = True
                If Request.QueryString.Get("PWDMODE") = "ON" Then
                    txtPassword.Visible = True
                    lblPassword.Visible = True
                End If

                pnlFileAttachment.Style("top") = "110px"
                pnlReportsLocation.Style("top") = "145px"
                pnlLogFile.Style("top") = "222px"

            Case "SQL", "MSDE"
                cmdBrowse.Visible = False
                chkUseWinAuth.Enabled = True
                txtSQLUserID.Enabled = True
                txtSQLPassword.Enabled = True
                txtSQLServerName.Enabled = True
                txtDatabaseName.Enabled = True
                chkSQLDB.Checked = True
                chkUseWinAuth.Visible = True
                txtSQLUserID.Visible = True
                txtSQLPassword.Visible = True
                txtSQLServerName.Visible = True

                pnlSQLServer.Visible = True

        End Select
    End Sub

    ''' <summary>
    ''' Runs the licensing and time-lock checks for the session company and returns 0 to continue,
    ''' or the time-lock code otherwise. When the company name is empty, li_LicKeyOK keeps its
    ''' default 0, so the first Case is taken. Codes 999 and 1000 take identical branches: they set
    ''' gvi_NumOfPaidUsers to 5 when it is 0, and switch the product globals to the ENT values when
    ''' li_Continue is non-zero.
    ''' </summary>
    Function gf_LicKeyCheck60(ByRef pCN As OleDbConnection) As Integer

        Dim li_Continue As Integer
        Dim li_TimeLockOn As Integer
        Dim ll_Temp1 As Integer
        Dim li_LicKeyOK As Integer

        If Session("gs_CoName") <> "" Then
            li_Continue = gf_CheckLicensing(pCN, Session("gs_CoName"), "WS2012", "BillQuick Web Suite 2012", "2012V130")
            '' Check for TimeLock
            li_LicKeyOK = gf_CheckTimeLock(Session("gs_CoName"), "WS2012", "BillQuick Web Suite 2012", "2012V130")
        Else
            gb_InEvalMode = True
            li_Continue = 0
        End If

        Select Case li_LicKeyOK
            Case 0 ' License Key is Valid
                li_Continue = gf_CheckLicensing(pCN, Session("gs_CoName"), gs_ProdCode, "BillQuick Web Suite 2012", "2012V130")
                gb_InEvalMode = False
                Return 0
            Case 999 'Temp Upgrade Standard to Enterprise modules for testing
                If gvi_NumOfPaidUsers = 0 Then gvi_NumOfPaidUsers = 5
                If li_Continue <> 0 Then
                    gs_ProdFlavor = "ENT"
                    gs_ProdCode = "WS2012E"
                    gs_ProdName = "BillQuick Web Suite Enterprise"
                End If
                gb_InEvalMode = True
                Return 0
            Case 1000 'Temp Upgrade Standard to Enterprise modules for testing
                If gvi_NumOfPaidUsers = 0 Then gvi_NumOfPaidUsers = 5
                If li_Continue <> 0 Then
                    gs_ProdFlavor = "ENT"
                    gs_ProdCode = "WS2012E"
                    gs_ProdName = "BillQuick Web Suite Enterprise"
                End If
                gb_InEvalMode = True
                Return 0
            Case Else  'License Key Has Expired    
                gb_InEvalMode = True
                Return (li_LicKeyOK)
        End Select

    End Function

    ''' <summary>
    ''' Reversible keyed scrambler. Encrypting ("E") picks a random start value and writes it as
    ''' hex. For each character it adds the running value modulo 255, XORs the result with the next
    ''' key character (cycling through the key), and appends it as hex. That output then becomes the
    ''' running value, so each byte depends on all the earlier ones. Any other Action decrypts by
    ''' reading the start from the first two hex digits and undoing each step, one pair at a time.
    ''' </summary>
    Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object

        Dim i As Short, j As Short
        Dim c As Short, Work As Short, tempString As Short, charCode As Short, retStr As String = String.Empty
        Dim TestExit As String = String.Empty

        TestExit = Src
        c = Key.Length  'Number of characters in encryption key
        If Action = "E" Then
            Randomize()
            Work = CShort(Rnd() * 10000 Mod 255 + 1)  'Get a random number to start
            ' Hex writes values below 16 as a single digit, while decryption always reads
            ' two-digit pairs; the round-trip loops in DoEncrypt and DoDecrypt compare the decoded
            ' text before accepting a result.
            retStr = Hex(Work)
            For i = 1 To Len(Src)  'Process each character in turn
                ' Worked step: character code 65 with running value 32 gives (65 + 32) Mod 255 =
                ' 97, which is then XORed with the key character.
                tempString = CShort((Asc(Mid(Src, i, 1)) + Work) Mod 255)  'Get the ASCII code of the next char
                If j < c Then
                    j = CShort(j + 1)  'Each time around increment which character of Key
                Else
                    j = 1 'we have used all the characters in Key so start again
                End If
                tempString = CShort(tempString Xor Asc(Mid(Key, j, 1)))  'Combine key & text
                retStr = retStr & Hex(tempString)  'Add next ASCII code as HEX to ret.Str
                Work = tempString  'Set-up for the next character
            Next
        Else
            Work = CShort(Val("&H" & Left(Src, 2)))  'Take the number off the string start
            For i = 3 To Len(Src) Step 2 'Work through all remaining pairs
                tempString = CShort(Val("&H" & Trim(Mid(Src, i, 2))))  'Get the code in accessible form
                If j < c Then
                    j = CShort(j + 1) 'Increment character counter
                Else
                    j = 1
                End If 'If the end of Key then go to start
                charCode = CShort(tempString Xor Asc(Mid(Key, j, 1)))  'Re-combine 
                ' Inverse of the Mod 255. After the XOR, 97 with running value 32 gives 97 - 32 =
                ' 65. When the sum wrapped, e.g. code 250 with running value 200 encrypts to 450
                ' Mod 255 = 195, then 195 <= 200 and 255 + 195 - 200 restores 250.
                If charCode <= Work Then
                    charCode = CShort(255 + charCode - Work) 'Deal with modular effects
                Else
                    charCode = CShort(charCode - Work)
                End If
                retStr = retStr & Chr(charCode)
                Work = tempString  'Set up for next character
            Next
        End If
        Return (retStr)
    End Function

    ''' <summary>
    ''' Encrypts with the fixed key and checks the round trip, stripping null characters on both
    ''' sides. It retries with a fresh random start up to 101 times and returns the first ciphertext
    ''' that decrypts back to the input, or the last attempt if none does. Nothing is treated as an
    ''' empty string.
    ''' </summary>
    Function DoEncrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim EncryptedString As String = ""
        Dim DecryptedString As String = ""
        Dim x As Integer

        For x = 0 To 100
            EncryptedString = gf_crypt("E", "BRINOMEX", StringPassed)
            EncryptedString = EncryptedString.Replace(vbNullChar, "")

            DecryptedString = gf_crypt("D", "BRINOMEX", EncryptedString)
            DecryptedString = DecryptedString.Replace(vbNullChar, "")

            If DecryptedString = StringPassed Then
                Return EncryptedString
            End If
        Next
        Return EncryptedString
    End Function
    ''' <summary>
    ''' Decrypts with the fixed key, then re-encrypts and decrypts again to confirm the result is
    ''' stable, and returns the first decryption that passes. The decryption is the same on every
    ''' try; only the random re-encryption varies. The last decryption is returned if none passes.
    ''' </summary>
    Function DoDecrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim EncryptedString As String = ""
        Dim DecryptedString As String = ""
        Dim x As Integer

        For x = 0 To 100
            DecryptedString = gf_crypt("D", "BRINOMEX", StringPassed)
            DecryptedString = DecryptedString.Replace(vbNullChar, "")

            EncryptedString = gf_crypt("E", "BRINOMEX", DecryptedString)
            EncryptedString = EncryptedString.Replace(vbNullChar, "")

            If DecryptedString = gf_crypt("D", "BRINOMEX", EncryptedString) Then
                Return DecryptedString
            End If
        Next
        Return DecryptedString
    End Function

    ''' <summary>
    ''' Stores the CoName value that gf_ExecuteQueryScalar returns into Session("gs_CoName"). An
    ''' empty result stores an empty string, and an error leaves the session value as it was.
    ''' </summary>
    Sub gp_GetCompanyInfo()
        'Get the company name
        Try
            Dim ls_SQL, ls_CompanyName As String

            ls_SQL = "SELECT CoName FROM Company;"
            ls_CompanyName = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))

            If ls_CompanyName = "" Then
                Session("gs_CoName") = ""
            Else
                Session("gs_CoName") = ls_CompanyName
            End If

        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Reads a value from a subkey of HKEY_CURRENT_USER. When the subkey is missing, the result is
    ''' defaultValue, or empty if no default is given. When the subkey exists but the value does
    ''' not, GetValue returns Nothing. An opened key is always closed before returning.
    ''' </summary>
    Function gf_GetfromReg(ByRef keybuffer As String, ByRef KeyValue As String, Optional ByVal defaultValue As String = "") As String

        'retrieves information from the Windows registry
        Dim lreturnString As String = ""
        Dim lKey_Buffer As String

        lKey_Buffer = keybuffer
        Dim MyRegistryKey As RegistryKey = Registry.CurrentUser.OpenSubKey(lKey_Buffer)
        If MyRegistryKey Is Nothing Then
            If defaultValue <> "" Then lreturnString = defaultValue
        Else
            lreturnString = MyRegistryKey.GetValue(KeyValue)
        End If
        If MyRegistryKey IsNot Nothing Then MyRegistryKey.Close()

        gf_GetfromReg = lreturnString

    End Function

    ''' <summary>
    ''' Wires each Browse button to open folderlist.aspx in a popup and names the text box to fill
    ''' through txtBox. For a Jet database, the picker uses SelMode=Folder in NEW mode, where the
    ''' file must not exist yet, and SelMode=File otherwise. The attachment, log, reports and
    ''' invoices pickers always choose folders.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If Session("DBProviderType").ToString.ToUpper = "JET" Then
            If Session("DBMode").ToString.ToUpper = "NEW" Then
                cmdBrowse.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtDatabaseName&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            Else
                cmdBrowse.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtDatabaseName&RootFolder=&FileType=mdb&SelMode=File&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            End If
        End If

        cmdBrowseFileLink.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtFileAttachment&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseLogPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtLogPath&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        cmdBrowseReports.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtReportsLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseInvoices.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtInvoicesLocation&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

    End Sub

#Region "Migrate filter settings"
    ''' <summary>
    ''' Renames BQSTable rows whose ParamName matches the LIKE pattern, replacing every occurrence
    ''' of the previous year in the name with pCurrentYear. Example: BQWS2011_JOHN_X_FILTERS becomes
    ''' BQWS2012_JOHN_X_FILTERS. The matches are loaded into a DataTable, and the reader is closed
    ''' before any update runs on the same connection.
    ''' </summary>
    Private Sub fp_MigrateFilterSettings(ByVal pLastyearPName As String, ByVal pCurrentYear As Integer)
        Dim ls_SQL As String = ""
        Dim ls_RecCount As String = ""

        Dim lrst_Settings As OleDbDataReader = Nothing
        Dim lcmd_Temp As OleDbCommand = Nothing
        Dim ls_NewSetting As String = ""

        Try
            lcmd_Temp = New OleDbCommand("SELECT ParamName FROM BQSTable " & _
                                            "WHERE ParamName LIKE '" & pLastyearPName & "';", System.Web.HttpContext.Current.Session("cnGlobal"))

            lrst_Settings = lcmd_Temp.ExecuteReader
            Dim ldt_Settings As New DataTable
            ldt_Settings.Load(lrst_Settings)
            lrst_Settings.Close()
            If ldt_Settings.Rows.Count > 0 Then
                For Each ldr_Setting As DataRow In ldt_Settings.Rows
                    ls_NewSetting = Replace(ldr_Setting("ParamName"), CStr(pCurrentYear - 1), CStr(pCurrentYear))

                    ls_RecCount = gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable " & _
                                                                    "WHERE ParamName='" & ls_NewSetting & "'", Session("cnGlobal"))
                    ' With no row under the new name yet, the old row is simply renamed. When one
                    ' exists, it is deleted and the old row renamed over it, so the previous
                    ' year's value wins. Recounting the old name skips a row already renamed
                    ' earlier in the loop, and a count returned as "" counts as zero.
                    If ls_RecCount = "0" Or ls_RecCount = "" Then
                        ls_SQL = "UPDATE BQSTable SET ParamName='" & ls_NewSetting & "' WHERE ParamName = '" & _
                                            ldr_Setting.Item("ParamName") & "'"
                        gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)
                    Else
                        ls_RecCount = gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable " & _
                                                                    "WHERE ParamName='" & ldr_Setting.Item("ParamName") & "'", Session("cnGlobal"))
                        If ls_RecCount <> "0" And ls_RecCount <> "" Then
                            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "DELETE FROM BQSTable " & _
                                                                            "WHERE ParamName='" & ls_NewSetting & "'")
                            ls_SQL = "UPDATE BQSTable SET ParamName='" & ls_NewSetting & "' WHERE ParamName = '" & _
                                                ldr_Setting.Item("ParamName") & "'"
                            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)
                        End If
                    End If
                Next
            End If

        Catch ex As Exception

        Finally
            If lrst_Settings IsNot Nothing Then lrst_Settings.Close()
        End Try
    End Sub
#End Region

#Region "Update Paths"
    ''' <summary>
    ''' For versions after 2011, rewrites the ParamValue of paramName to new page-load script text
    ''' when the old value mentions one of four settings or report pages; the checks run in order,
    ''' so the first page found wins. The replacement strings use doubled single quotes because they
    ''' are embedded in a SQL string literal. The UPDATE applies to every row with exactly that
    ''' name.
    ''' </summary>
    Private Sub fp_UpdatePaths(ByVal paramName As String, ByVal ls_WS_Version As Integer)
        Dim ls_SQL As String = ""
        Dim ls_RecCount As String = ""

        Dim lrst_Settings As OleDbDataReader = Nothing
        Dim lcmd_Temp As OleDbCommand = Nothing
        Dim ls_NewSetting As String = ""

        Try

            lcmd_Temp = New OleDbCommand("SELECT ParamValue FROM BQSTable " & _
               "WHERE ParamName LIKE '" & paramName & "';", System.Web.HttpContext.Current.Session("cnGlobal"))

            lrst_Settings = lcmd_Temp.ExecuteReader
            If lrst_Settings.HasRows Then
                While lrst_Settings.Read()
                    If ls_WS_Version > 2011 Then
                        If lrst_Settings("ParamValue").ToString.Contains("GlobalSettings.aspx") Then
                            ls_NewSetting = "pageLoad(''ApplicationSettings/GlobalSettings.aspx'', ''ts_setting'', ''Global Settings'',null);pageLoadfromTabs(''ApplicationSettings/GlobalSettings.aspx'',''ts_setting'',''Global Settings'',''tab_globalsetting'')"
                        ElseIf lrst_Settings("ParamValue").ToString.Contains("UserPreference.aspx") Then
                            ls_NewSetting = "pageLoad(''ApplicationSettings/UserPreference.aspx'', ''ts_setting'', ''Preferences'',''btnsetting'');pageLoadfromTabs(''ApplicationSettings/GlobalSettings.aspx'',''ts_setting'',''Preferences'',''tab_userpreference'')"
                        ElseIf lrst_Settings("ParamValue").ToString.Contains("changePwd.aspx") Then
                            ls_NewSetting = "pageLoad(''ApplicationSettings/changePwd.aspx'', ''ts_setting'', ''Password'',''btnsetting'');pageLoadfromTabs(''ApplicationSettings/changePwd.aspx'',''ts_setting'',''Password'',''tab_password'')"
                        ElseIf lrst_Settings("ParamValue").ToString.Contains("MoreReports.aspx") Then
                            ls_NewSetting = "pageLoad(''ReportCenter/MoreReports.aspx'', ''ts_report'', ''Report Center'',''btnreport'');"
                        End If

                        If ls_NewSetting <> "" Then
                            ls_SQL = "UPDATE BQSTable SET ParamValue='" & ls_NewSetting & "' WHERE ParamName = '" & _
                                          paramName & "'"
                            gf_ExecuteQuery(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), ls_SQL)
                        End If
                    End If
                End While
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region
End Class
