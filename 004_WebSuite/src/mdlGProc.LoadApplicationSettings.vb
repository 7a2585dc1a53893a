' Loads per-user settings into the ASP.NET session, taking one of two paths depending on the
' HostMode app setting. In host mode it works from license and database values already in session.
' It sets the product flavor and paid-user count, reads account details from the global host
' database, and builds an OLE DB connection string that it uses to reuse or replace the session's
' cnGlobal connection. Otherwise it reads the version, folders and database details from the
' settings file, and redirects to the admin startup page when setup is incomplete. Both paths then
' read company dates, currency symbols and display parameters over cnGlobal. A failure to open the
' database writes an HTML error page and ends the response; gf_ConnectStringWithoutPassword keeps
' the password out of that page.
Imports Microsoft.VisualBasic
#Region " Imports "
Imports System.Collections.Generic
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Web.Security
Imports System.Configuration
Imports Jayrock.Json.Conversion
Imports Jayrock.Json
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Mail
Imports App_Code
Imports System.Math
#End Region

Partial Public Module mdlGProc

    ''' <summary>
    ''' Needs a request with a live session, because every input and result goes through
    ''' HttpContext.Current.Session keys. It returns nothing; apart from session keys, it only
    ''' writes the module globals gs_ProdFlavor and gvi_NumOfPaidUsers.
    ''' </summary>
    Public Sub gp_LoadApplicationSettings()
        'Host mode is set in web.config or not
        If (ConfigurationManager.AppSettings("HostMode") IsNot Nothing) Then
            'Following code determines whether application to be started in Host mode OR legacy websuite mode
            If (ConfigurationManager.AppSettings("HostMode")) Then
                ' The HostMode text is converted to Boolean by implicit late-bound conversion, so
                ' "True" or "False" selects a branch and any other non-empty text throws
                ' InvalidCastException, because nothing here catches it.
                HttpContext.Current.Session("Mode") = "HOST"
                HttpContext.Current.Session("HelpFileLink") = "WebiHelp/billquickonline.htm"
                ' In host mode the MyProductName app setting must exist, because calling ToString
                ' on a missing key throws a NullReferenceException before any session value below
                ' is set.
                HttpContext.Current.Session("gs_MyProductName") = WebConfigurationManager.AppSettings("MyProductName").ToString()
            Else
                ' An explicit HostMode of False gets the same three defaults as a missing key; the
                ' empty Mode is what later sends control to the settings-file branch.
                HttpContext.Current.Session("Mode") = ""
                HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"
                HttpContext.Current.Session("gs_MyProductName") = "Web Suite"
            End If
        Else
            HttpContext.Current.Session("Mode") = ""
            HttpContext.Current.Session("HelpFileLink") = "WebSuiteHelp/websuite.htm"
            HttpContext.Current.Session("gs_MyProductName") = "Web Suite"
        End If

        ' This Object-to-string comparison picks between the hosted path and the settings-file
        ' path, based only on the Mode value just stored.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            Dim SQLcny As SqlConnection
            Dim strSelect As String
            Dim objRowData As DataTable
            Dim strMsg As String
            Dim strErrMsg As String = Nothing

            ' DBID and SID must already be in the session, since ToString on a missing key throws.
            ' If either value is empty, the whole hosted block is skipped and none of the company,
            ' currency or path keys are loaded.
            If HttpContext.Current.Session("DBID").ToString.ToUpper() <> "" And HttpContext.Current.Session("SID").ToString.ToUpper() <> "" Then
                'To Set the Correct Product Flavor when License is SQL + Internet
                Select Case HttpContext.Current.Session("LicKey")
                    ' Only BQOP gives PRO. Example: BQOE, BQOEPlus, any other text and a missing
                    ' LicKey all end with gs_ProdFlavor = "ENT".
                    Case "BQOP"
                        gs_ProdFlavor = "PRO"
                    Case "BQOE", "BQOEPlus"
                        gs_ProdFlavor = "ENT"
                    Case Else
                        gs_ProdFlavor = "ENT"
                End Select

                ' Appending "" turns a missing NumOfLicUser into an empty string, so a user with
                ' no licence count gets 50 paid users; any other value is assigned with implicit
                ' conversion.
                If HttpContext.Current.Session("NumOfLicUser") & "" = "" Then
                    gvi_NumOfPaidUsers = 50
                Else
                    gvi_NumOfPaidUsers = HttpContext.Current.Session("NumOfLicUser")
                End If

                'Set the SQLcny object containing the connection to global database
                gp_cnGlobalHost(True)

                ' The account ID is wrapped in braces as a GUID literal and its single quotes are
                ' doubled, so the value stays inside the quoted string. Example: adID abc becomes
                ' WHERE adID ='{abc}'.
                strSelect = "SELECT adEmail, IsOwner FROM AccountDetail "
                strSelect += " WHERE adID ='{" & CStr(HttpContext.Current.Session("adID") & "").Replace("'", "''") & "}';"

                ' The connection is read from the session key that the preceding
                ' gp_cnGlobalHost(True) call fills, so these two steps must stay in this order.
                SQLcny = HttpContext.Current.Session("cnGlobalHost")
                'Use gf_GetDataTableNative function instead of gf_GetDataTable function
                objRowData = gf_GetDataTableNative(SQLcny, strSelect, 1, 1000, 1000, True)
                ' This guards against Nothing and against an empty table before reading Rows(0).
                If Not objRowData Is Nothing AndAlso objRowData.Rows.Count > 0 Then
                    ' Only the first matching row is used; when no row is found, adEmail and
                    ' IsOwner keep whatever values the session already held.
                    HttpContext.Current.Session("adEmail") = objRowData.Rows(0).Item("adEmail")
                    HttpContext.Current.Session("IsOwner") = objRowData.Rows(0).Item("IsOwner")
                End If

                Dim strConame As String

                ' For hosted users the provider is fixed to SQL, the session SID becomes the
                ' server name and DBID becomes the catalog; these keys feed the connection string
                ' built next.
                HttpContext.Current.Session("gs_DataProvider") = "SQL"
                HttpContext.Current.Session("gs_ServerName") = HttpContext.Current.Session("SID").ToString()
                HttpContext.Current.Session("gs_InitialCatalog") = HttpContext.Current.Session("DBID").ToString()
                HttpContext.Current.Session("gs_saUID") = "BillQuickSQL"
                HttpContext.Current.Session("gs_saPWD") = "YOUR_DB_PASSWORD"

                ' The builder starts from Provider=SQLOLEDB and adds four keys, quoting values
                ' where needed; the string it produces is compared word for word with the cached
                ' connection to decide whether to reuse it.
                Dim objConnectBuilder As New OleDb.OleDbConnectionStringBuilder("Provider=SQLOLEDB")
                objConnectBuilder("Data Source") = HttpContext.Current.Session("gs_ServerName")
                objConnectBuilder("Initial Catalog") = HttpContext.Current.Session("gs_InitialCatalog")
                objConnectBuilder("User ID") = HttpContext.Current.Session("gs_saUID")
                objConnectBuilder("Password") = HttpContext.Current.Session("gs_saPWD")
                HttpContext.Current.Session("gs_ConnectString") = objConnectBuilder.ConnectionString
                ' Three cases follow. With no cached connection, a new one is opened and stored.
                ' When the cached connection has an identical connection string, it is only
                ' reopened if closed. When the string differs, a new connection is opened and the
                ' old one is closed and replaced.
                If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                    ' The match is an exact string comparison, so the same keys in another order
                    ' or format count as a different database.
                    If CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection).ConnectionString = _
                                                HttpContext.Current.Session("gs_ConnectString") Then

                        If CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection).State = ConnectionState.Closed Then
                            Try
                                ' Reopening the cached connection is the only step here that
                                ' catches every exception type; on failure, the error page is
                                ' written and Response.End aborts the request, so nothing below
                                ' runs.
                                CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection).Open()
                            Catch excError As Exception
                                ' The page shows the product name, the connection string with the
                                ' password removed, and the exception's message, stack trace and
                                ' source; strErrMsg is still Nothing here, so no second paragraph
                                ' is added.
                                strMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                strMsg += "Database Connection String : " & gf_ConnectStringWithoutPassword(HttpContext.Current.Session("gs_ConnectString") & "") & "<BR>"
                                strMsg += "Error Message:-  " & excError.Message & "<BR>"
                                strMsg += "Error Stack Trace :-  " & excError.StackTrace & "<BR>"
                                strMsg += "Error Source :-  " & excError.Source & "<BR><BR><BR>"
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, strErrMsg, HttpContext.Current.Session("strAdminPage")))
                                HttpContext.Current.Response.End()
                            End Try
                        End If

                    Else
                        ' The new connection is opened before the old one is touched, so if the
                        ' open fails, the previous cached connection is left in the session
                        ' unchanged.
                        Dim cnGlobal As New OleDb.OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                        Try
                            cnGlobal.Open()
                            ' The old connection is closed only after the new one has opened
                            ' successfully, and is then replaced in the session.
                            CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection).Close()
                            HttpContext.Current.Session("cnGlobal") = cnGlobal
                        Catch eOleEx As OleDb.OleDbException
                            ' Only OleDbException is caught on this path, so any other exception
                            ' from opening propagates to the caller without an error page.
                            strMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            strMsg += "Database Connection String : " & gf_ConnectStringWithoutPassword(HttpContext.Current.Session("gs_ConnectString") & "") & "<BR>"
                            strMsg += "Error Message:-  " & eOleEx.Message & "<BR>"
                            strMsg += "Error Stack Trace :-  " & eOleEx.StackTrace & "<BR>"
                            strMsg += "Error Source :-  " & eOleEx.Source & "<BR><BR><BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, strErrMsg, HttpContext.Current.Session("strAdminPage")))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    ' With no cached connection, a new one is opened and stored only after it
                    ' succeeds.
                    Dim cnGlobal As New OleDb.OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        cnGlobal.Open()
                        HttpContext.Current.Session("cnGlobal") = cnGlobal
                    Catch eOleEx As OleDb.OleDbException
                        ' The message is chosen by provider and exception text. For JET, text
                        ' containing "not a valid password" reports a data file password problem;
                        ' otherwise, text containing "login failed for user" reports a database
                        ' password problem. Both cases add an administrator paragraph in
                        ' strErrMsg.
                        If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                            If eOleEx.Message.ToLower.Contains("not a valid password") Then
                                strMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                                strMsg += "Database Connection String : " & gf_ConnectStringWithoutPassword(HttpContext.Current.Session("gs_ConnectString") & "") & "<BR>"
                                strMsg += "Your data file password is incorrect. "
                                strErrMsg = "If you are administrator, please click on below link and open your existing data file."""
                                strErrMsg += "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, strErrMsg, HttpContext.Current.Session("strAdminPage")))
                                ' Response.End throws to abort the request, so the generic message
                                ' below is not written after this specific one.
                                HttpContext.Current.Response.End()
                            End If
                        ElseIf eOleEx.Message.ToLower.Contains("login failed for user") Then
                            strMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            strMsg += "Database Connection String : " & gf_ConnectStringWithoutPassword(HttpContext.Current.Session("gs_ConnectString") & "") & "<BR>"
                            strMsg += "Your database password is incorrect. "
                            strErrMsg = "If you are administrator, please click on below link and open your existing data file."""
                            strErrMsg += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, strErrMsg, HttpContext.Current.Session("strAdminPage")))
                            ' Ending here also stops control before it reaches the generic handler
                            ' text that follows.
                            HttpContext.Current.Response.End()
                        End If
                        ' Reached when neither specific message applied; the generic message lists
                        ' the exception's message, stack trace and source.
                        strMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        strMsg += "Database Connection String : " & gf_ConnectStringWithoutPassword(HttpContext.Current.Session("gs_ConnectString") & "") & "<BR>"
                        strMsg += "Error Message:-  " & eOleEx.Message & "<BR>"
                        strMsg += "Error Stack Trace :-  " & eOleEx.StackTrace & "<BR>"
                        strMsg += "Error Source :-  " & eOleEx.Source & "<BR><BR><BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, strErrMsg, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    Catch excError As Exception
                        ' Any exception other than OleDbException from opening gets the same
                        ' generic message and ends the response.
                        strMsg = HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        strMsg += "Database Connection String : " & gf_ConnectStringWithoutPassword(HttpContext.Current.Session("gs_ConnectString") & "") & "<BR>"
                        strMsg += "Error Message:-  " & excError.Message & "<BR>"
                        strMsg += "Error Stack Trace :-  " & excError.StackTrace & "<BR>"
                        strMsg += "Error Source :-  " & excError.Source & "<BR><BR><BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMsg, strErrMsg, HttpContext.Current.Session("strAdminPage")))
                        HttpContext.Current.Response.End()
                    End Try
                End If

                ' The queries below are bracketed by gp_cnGlobal(True) here and gp_cnGlobal(False)
                ' after culture setup; every gf_ExecuteQueryScalar call in between runs on
                ' Session("cnGlobal").
                gp_cnGlobal(True)

                ' Unlike the lookups that follow, this query is not wrapped in a Try, so a failure
                ' here propagates out of the method.
                strConame = gf_ExecuteQueryScalar("SELECT CoName FROM Company;", HttpContext.Current.Session("cnGlobal"))

                If strConame = "" Then
                    HttpContext.Current.Session("gs_Coname") = ""
                Else
                    HttpContext.Current.Session("gs_Coname") = strConame
                End If
                ' Runs after gs_Coname is set, so it sees the company name just read.
                gp_SetCompanyInfoSession()

                Try
                    ' Each lookup below has its own Try with an empty Catch, so a failed query or
                    ' date conversion leaves that key unset or at its prior value and loading
                    ' continues.
                    strConame = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                    If strConame.Trim <> "" Then
                        ' A non-blank MAX result is parsed with CDate under the current culture; a
                        ' blank result falls back to 1 January 1900, which reads the same in
                        ' month-first and day-first cultures.
                        HttpContext.Current.Session("gs_ClosingDate") = CDate(strConame)
                    Else
                        HttpContext.Current.Session("gs_ClosingDate") = CDate("01/01/1900")
                    End If

                Catch
                End Try

                Try
                    strConame = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                    If strConame.Trim <> "" Then
                        ' gf_GetCurrentFiscalYearStartDate receives the stored begin date, or an
                        ' empty string when the company has none.
                        HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(strConame)
                    Else
                        HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                    End If
                Catch
                End Try


                Try
                    ' CurrencyID is converted to text inside the query, and MAX gives a single
                    ' value, which then keys the symbol lookup. JET uses a {guid {...}} literal;
                    ' other providers get a quoted, braced string. Example: ID 1234 gives
                    ' CurrencyID='{1234}'.
                    strConame = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS CurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
                    ''Currency Id datatype was uniqueidentifier, it throws error for JetProvider
                    ''So JET provider compare with string format so we used it.
                    If strConame <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                            strConame = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" + strConame + "}}", HttpContext.Current.Session("cnGlobal"))
                        Else
                            strConame = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" + strConame + "}'", HttpContext.Current.Session("cnGlobal"))
                        End If
                        If strConame.Trim <> "" Then
                            HttpContext.Current.Session("gs_CoCurrencySymbol") = strConame
                        Else
                            ' When the company has no symbol, the current culture's currency
                            ' symbol is used instead, for example "$" under en-US.
                            HttpContext.Current.Session("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                        End If
                    Else
                        HttpContext.Current.Session("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                    End If
                Catch
                End Try

                Dim strDate As String = ""
                Dim strFromDate As String
                ' The earliest activity date is the outer MIN over four per-table minimums joined
                ' by UNION ALL; a table with no rows contributes NULL, which SQL MIN ignores.
                strDate = "SELECT MIN(MinDate)  AS [Date] FROM ( "
                strDate += "SELECT Min(ELDate) AS MinDate from ExpenseLog "
                strDate += "UNION ALL "
                strDate += "select Min(TEDAte) AS MinDate from TimeEntry "
                strDate += "UNION ALL "
                strDate += "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
                strDate += "UNION ALL "
                strDate += "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"
                ' This query is not inside a Try, so a failure here propagates to the caller.
                strFromDate = gf_ExecuteQueryScalar(strDate, HttpContext.Current.Session("cnGlobal"))
                If strFromDate <> "" Then
                    ' Only the year of the earliest date is kept, paired with day and month 1.
                    ' Example: an earliest entry in March 2012 gives 1 January 2012, and no
                    ' activity gives 1 January 1970.
                    HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CDate(strFromDate).Year))
                Else
                    HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                End If
                ' The default is set before the Try, so a failed or blank lookup still leaves 0; a
                ' non-blank ParamValue replaces it as text.
                HttpContext.Current.Session("DisplayExceptions") = 0
                Try
                    strConame = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_DISPLAY_ERROR_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
                    If strConame.Trim <> "" Then
                        HttpContext.Current.Session("DisplayExceptions") = strConame
                    End If
                Catch
                End Try

                ' Same pattern as DisplayExceptions: 0 unless the parameter row holds non-blank
                ' text.
                HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
                Try
                    strConame = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
                    If strConame.Trim <> "" Then
                        HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = strConame
                    End If
                Catch
                End Try


                ' HomeCurrencySymbol starts at "$" and is replaced only by a non-blank joined
                ' symbol, unlike gs_CoCurrencySymbol, which falls back to the culture's symbol.
                HttpContext.Current.Session("HomeCurrencySymbol") = "$"
                Try
                    strConame = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", HttpContext.Current.Session("cnGlobal"))
                    If strConame.Trim <> "" Then
                        HttpContext.Current.Session("HomeCurrencySymbol") = strConame
                    End If
                Catch
                End Try


                ' Globalization and culture setup run after the currency and date keys are stored,
                ' and before the connection bracket is closed.
                gs_InitializeGlobilization()

                gp_SetCultureSessions()

                ' This call closes the gp_cnGlobal(True) bracket opened before the company
                ' queries.
                gp_cnGlobal(False)
                ' Every ff_GetSettings and ff_WriteSettings call below uses
                ' Session("gs_SettingPath"), so this call must come first.
                gp_InitializeSettingsFilePath()
                HttpContext.Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
                ' The attachment folder is made per database by appending the catalog name and
                ' adding a backslash only when needed. Example: D:\Files and D:\Files\ with
                ' catalog Acme both give D:\Files\Acme.
                If Not (HttpContext.Current.Session("LinkedFilePath").ToString().EndsWith("\")) Then
                    HttpContext.Current.Session("LinkedFilePath") += "\" & HttpContext.Current.Session("gs_InitialCatalog")
                Else
                    HttpContext.Current.Session("LinkedFilePath") += HttpContext.Current.Session("gs_InitialCatalog")
                End If

                ' Folder creation errors are ignored, so LinkedFilePath may still not exist
                ' afterwards.
                If Not Directory.Exists(HttpContext.Current.Session("LinkedFilePath")) Then
                    Try
                        Directory.CreateDirectory(HttpContext.Current.Session("LinkedFilePath"))
                    Catch
                    End Try
                End If

                HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session("gs_SettingPath"))
                ' A missing reports folder falls back to Reports under the current request's
                ' physical directory, and that path is written back so later reads find it.
                ' Example: C:\site gives C:\site\Reports.
                If Not Directory.Exists(HttpContext.Current.Session("ReportsPath")) Then
                    HttpContext.Current.Session("ReportsPath") = HttpContext.Current.Server.MapPath(".") & "\Reports"
                    ff_WriteSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Server.MapPath(".") & "\Reports", HttpContext.Current.Session("gs_SettingPath"))
                End If

                HttpContext.Current.Session("InvoicesPath") = ff_GetSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Session("gs_SettingPath"))
                'If InvoicesPath does not exist then use the "Invoices" folder
                'and add its path to the Settings File
                If Not Directory.Exists(HttpContext.Current.Session("InvoicesPath")) Then
                    ' Same fallback as reports: the Invoices folder under the request directory,
                    ' persisted to the settings file.
                    HttpContext.Current.Session("InvoicesPath") = HttpContext.Current.Server.MapPath(".") & "\Invoices"
                    ff_WriteSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Server.MapPath(".") & "\Invoices", HttpContext.Current.Session("gs_SettingPath"))
                End If
                ' The session stores its own SessionID under the ID key.
                HttpContext.Current.Session("ID") = HttpContext.Current.Session.SessionID

                'To give the settings file path for CustomInvoiceReportsPath
                HttpContext.Current.Session("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", HttpContext.Current.Session("gs_SettingPath"))
                ' With no custom path, the custom invoice and report paths reuse the folders
                ' resolved above; otherwise both point at the one custom folder, which is created
                ' if missing, with errors ignored.
                If HttpContext.Current.Session("CustomInvoiceReportsPath") = "" Then
                    HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("InvoicesPath") & ""
                    HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("ReportsPath") & ""
                Else
                    HttpContext.Current.Session("gs_CustomInvoicesPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
                    HttpContext.Current.Session("gs_CustomReportsPath") = HttpContext.Current.Session("CustomInvoiceReportsPath") & ""
                    'If the CustomInvoiceReportsPath folder does not exist then create it
                    If Not Directory.Exists(HttpContext.Current.Session("CustomInvoiceReportsPath")) Then
                        Try
                            Directory.CreateDirectory(HttpContext.Current.Session("CustomInvoiceReportsPath"))
                        Catch
                        End Try
                    End If
                End If
            End If
        Else
            'Purpose: Open the global database and load the default company
            '           specific General parameters with the default values. 
            '           Then, over-lay any customizations to these parameters
            '           from the settings file.
            Dim pProductVer As String
            ' The settings path is set first because every read below passes
            ' Session("gs_SettingPath").
            gp_InitializeSettingsFilePath()

            pProductVer = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
            If pProductVer Is Nothing Or pProductVer = "" Or pProductVer = "0.0.0.0" Then
                pProductVer = ff_GetSettings("APPSETTINGS", "AppVer", HttpContext.Current.Session("gs_SettingPath"))
            End If

            pProductVer = "Version: " & pProductVer
            HttpContext.Current.Session("ls_Version") = pProductVer

            'Get the no of records needed to be displayed for sub forms on load.
            HttpContext.Current.Session("NOOFAJAXRECORDS") = ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", HttpContext.Current.Session("gs_SettingPath"))
            ' An empty setting becomes the Integer 29; any configured value stays as the text
            ' read.
            If HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
                HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
            End If
            ' Unlike the hosted path, the attachment folder here is taken as configured, with no
            ' catalog suffix and no directory creation.
            HttpContext.Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))

            HttpContext.Current.Session("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session("gs_SettingPath"))
            ' Same fallback as the hosted path: Reports under the request directory, written back
            ' to the settings file.
            If Not Directory.Exists(HttpContext.Current.Session("ReportsPath")) Then
                HttpContext.Current.Session("ReportsPath") = HttpContext.Current.Server.MapPath(".") & "\Reports"
                ff_WriteSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Server.MapPath(".") & "\Reports", HttpContext.Current.Session("gs_SettingPath"))
            End If

            HttpContext.Current.Session("InvoicesPath") = ff_GetSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Session("gs_SettingPath"))
            'If InvoicesPath does not exist then use the "Invoices" folder
            'and add its path to the Settings File
            If Not Directory.Exists(HttpContext.Current.Session("InvoicesPath")) Then
                HttpContext.Current.Session("InvoicesPath") = HttpContext.Current.Server.MapPath(".") & "\Invoices"
                ff_WriteSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Server.MapPath(".") & "\Invoices", HttpContext.Current.Session("gs_SettingPath"))
            End If


            ' The root is the request URL up to its last slash. Example: a URL ending in
            ' /ws/default.aspx gives a root ending in /ws, from which the startup and admin page
            ' addresses are built.
            Dim m_strAppURI As String = System.Web.HttpContext.Current.Request.Url.OriginalString
            Dim m_WebSuiteRoot As String = m_strAppURI.Substring(0, m_strAppURI.LastIndexOf("/"))
            Dim m_strAdminPage As String
            Dim gs_WSStartupPage As String
            Dim objParam As String

            gs_WSStartupPage = m_WebSuiteRoot & "/default.aspx"
            ' The physical path has its backslashes turned into forward slashes; neither parameter
            ' value is URL-encoded.
            objParam = "ReturnURL=" & gs_WSStartupPage & "&ReturnPath=" & HttpContext.Current.Server.MapPath(".").Replace("\", "/")
            m_strAdminPage = m_WebSuiteRoot & "/Admin/frmStartupOptions.aspx?" & objParam
            HttpContext.Current.Session("strAdminPage") = m_strAdminPage

            HttpContext.Current.Session("BQAppMode") = ff_GetSettings("APPSETTINGS", "BQAPPMODE", HttpContext.Current.Session("gs_SettingPath"))

            ' A missing BQAPPMODE setting skips the check, while an empty value or one containing
            ' NEW in any case redirects to the startup options page; Redirect with True ends the
            ' request.
            If Not HttpContext.Current.Session("BQAppMode") Is Nothing Then
                If HttpContext.Current.Session("BQAppMode") = "" Or CStr(HttpContext.Current.Session("BQAppMode")).ToUpper.Contains("NEW") Then
                    HttpContext.Current.Response.Redirect(m_strAdminPage, True)
                End If
            End If

            'Get the database information from the settings file.
            HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("DBName") = ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
            HttpContext.Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))

            ' A JET setup needs DBName and a SQL setup needs InitialCatalog; if either is missing,
            ' the request is redirected to the admin page. Any other provider value passes
            ' through.
            If HttpContext.Current.Session("DBName") = "" And HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                'Global Database Is Not Defined.
                HttpContext.Current.Response.Redirect(HttpContext.Current.Session("strAdminPage"), True)
            Else

                If HttpContext.Current.Session("gs_InitialCatalog") = "" And HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                    'Global Database Is Not Defined.
                    HttpContext.Current.Response.Redirect(HttpContext.Current.Session("strAdminPage"), True)
                Else

                    Dim strConame As String
                    Dim strDate As String
                    Dim strFromDate As String
                    ' The custom field settings are read each time, while ShowDisclaimer and
                    ' DisclaimerText are reset to their defaults on every load.
                    HttpContext.Current.Session("HasCustomField1") = ff_GetSettings("APPSETTINGS", "HasCustomField1", HttpContext.Current.Session("gs_SettingPath"))
                    HttpContext.Current.Session("LabelCustomField1") = ff_GetSettings("APPSETTINGS", "LabelCustomField1", HttpContext.Current.Session("gs_SettingPath"))
                    HttpContext.Current.Session("ShowDisclaimer") = "0"
                    HttpContext.Current.Session("DisclaimerText") = ""

                    ' An existing cnGlobal is reused and reopened if it is closed; otherwise
                    ' gp_cnGlobal(True) is called. The Open call is not in a Try, so a failure
                    ' propagates.
                    If Not CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection) Is Nothing Then
                        If CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection).State = ConnectionState.Closed Then
                            CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection).Open()
                        End If
                    Else
                        gp_cnGlobal(True)
                    End If

                    Try
                        ' Same closing-date lookup as the hosted path, except the 1900 fallback is
                        ' built through gf_ConvertDateToString.
                        strConame = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                        If strConame.Trim <> "" Then
                            HttpContext.Current.Session("gs_ClosingDate") = CDate(strConame)
                        Else
                            HttpContext.Current.Session("gs_ClosingDate") = CDate(gf_ConvertDateToString("1", "1", "1900"))
                        End If
                    Catch
                    End Try


                    Try
                        strConame = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", HttpContext.Current.Session("cnGlobal"))
                        If strConame.Trim <> "" Then
                            HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(strConame)
                        Else
                            HttpContext.Current.Session("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                        End If

                    Catch
                    End Try


                    Try
                        ' Same two-step currency lookup as the hosted path, with the provider read
                        ' from the settings file, so the JET literal form can be used here.
                        strConame = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS CurrencyID FROM Company;", HttpContext.Current.Session("cnGlobal"))
                        ''Currency Id datatype was uniqueidentifier, it throws error for JetProvider
                        ''So JET provider compare with string format so we used it.
                        If strConame <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToUpper = "JET" Then
                                strConame = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" + strConame + "}}", HttpContext.Current.Session("cnGlobal"))
                            Else
                                strConame = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" + strConame + "}'", HttpContext.Current.Session("cnGlobal"))
                            End If
                            If strConame.Trim <> "" Then
                                HttpContext.Current.Session("gs_CoCurrencySymbol") = strConame
                            Else
                                HttpContext.Current.Session("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                            End If
                        Else
                            HttpContext.Current.Session("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                        End If
                    Catch
                    End Try

                    strDate = ""
                    strDate = "SELECT MIN(MinDate)  AS [Date] FROM ( "
                    strDate += "SELECT Min(ELDate) AS MinDate from ExpenseLog "
                    strDate += "UNION ALL "
                    strDate += "select Min(TEDAte) AS MinDate from TimeEntry "
                    strDate += "UNION ALL "
                    strDate += "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
                    strDate += "UNION ALL "
                    strDate += "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"
                    ' Same earliest-activity query as the hosted path, also outside any Try.
                    strFromDate = gf_ExecuteQueryScalar(strDate, HttpContext.Current.Session("cnGlobal"))
                    If strFromDate <> "" Then
                        HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CDate(strFromDate).Year))
                    Else
                        HttpContext.Current.Session("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                    End If

                    ' Each display parameter defaults to 0 before its guarded lookup, exactly as
                    ' in the hosted path.
                    HttpContext.Current.Session("DisplayExceptions") = 0
                    Try
                        strConame = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_DISPLAY_ERROR_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
                        If strConame.Trim <> "" Then
                            HttpContext.Current.Session("DisplayExceptions") = strConame
                        End If
                    Catch
                    End Try

                    HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
                    Try
                        strConame = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_TURN_OFF_SAVEUPDATE_MESSAGE';", HttpContext.Current.Session("cnGlobal"))
                        If strConame.Trim <> "" Then
                            HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = strConame
                        End If
                    Catch
                    End Try

                    ' "$" remains the home symbol unless the company's joined currency row gives
                    ' non-blank text.
                    HttpContext.Current.Session("HomeCurrencySymbol") = "$"
                    Try
                        strConame = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", HttpContext.Current.Session("cnGlobal"))
                        If strConame.Trim <> "" Then
                            HttpContext.Current.Session("HomeCurrencySymbol") = strConame
                        End If
                    Catch
                    End Try

                    ' These two keys are read again from the same settings, overwriting the values
                    ' stored earlier in this branch.
                    HttpContext.Current.Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", HttpContext.Current.Session("gs_SettingPath"))
                    HttpContext.Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", HttpContext.Current.Session("gs_SettingPath"))
                    gs_InitializeGlobilization()

                    gp_SetCultureSessions()

                    ' Closes the connection bracket after globalization and culture setup,
                    ' mirroring the hosted path.
                    gp_cnGlobal(False)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parses the string, removes the Password key if present (key matching ignores case) and
    ''' rebuilds the text. Example: Provider=SQLOLEDB;Data Source=S;Password=p gives
    ''' Provider=SQLOLEDB;Data Source=S, and a string without a password comes back unchanged.
    ''' </summary>
    Private Function gf_ConnectStringWithoutPassword(ByVal strConnect As String) As String
        Dim objBuilder As New OleDb.OleDbConnectionStringBuilder(strConnect)
        objBuilder.Remove("Password")
        Return objBuilder.ConnectionString
    End Function

End Module 'mdlGProc
