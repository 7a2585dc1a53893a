' Login page that prepares the session and signs a user in. In hosted mode, a first request
' carries the database, server and license details in its query string. Page_Load stores them,
' builds and opens the shared OLE DB connection kept in Session("cnGlobal"), loads company,
' currency, date and folder settings into the session, marks the session as valid and hands off to
' the main page. Without a query string it redirects to the configured host URL. After that
' branch, the common part sets up the form, and a first load fills in the version, disclaimer,
' company name and update notice. cmdOK_Click checks the entered credentials and, on success,
' makes sure the connection is open and redirects to wbFrmMain.aspx.
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WebSuite.Company
Imports System.Configuration
Imports System.Collections.Generic
Imports System.Web.Configuration
Imports System.Globalization
Imports WebSuite.TimeSheet
Public Class wbFrmLogin
    Inherits System.Web.UI.Page
    Protected WithEvents lblVersion As System.Web.UI.WebControls.Label
    Protected WithEvents Hyperlink1 As System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblCompany As System.Web.UI.WebControls.Label

    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents txtMessage As System.Web.UI.WebControls.Label
    Protected WithEvents pnlLogin As System.Web.UI.WebControls.Panel
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents lblID As System.Web.UI.WebControls.Label
    Protected WithEvents txtID As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblPwd As System.Web.UI.WebControls.Label
    Protected WithEvents txtPW As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdOK_old As System.Web.UI.WebControls.Button
    Protected WithEvents lnkStartUpOptions As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdOK As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents pnlDisclaimer As System.Web.UI.WebControls.Panel
    Protected WithEvents chkDisclaimer As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDisclaimer As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Shown by cmdOK_Click in place of lblStatus when the login check returns a trial message.
    ''' </summary>
    Protected WithEvents pnlEvalAlert As System.Web.UI.WebControls.Panel
    Protected WithEvents lblEvalMsg As System.Web.UI.WebControls.Label
    Protected WithEvents lnkReadyToBuy As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkLicense As System.Web.UI.WebControls.LinkButton
   
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included, so the hosted-mode setup below runs again on each
    ''' request that still carries DBID and SID in its query string.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Runs first so that a request with Show=TRUE gets its diagnostic output before any
        ' session setup, and then stops there.
        fp_DebugUserEnvironment()
        ' If application is for BillQuick Online hosting then respective session variable for mode is set as "HOST"
        ' Also the session variable 'gs_MyProductName' is set to the configured product name
        'when application is desktop application then gs_MyProductName is set to Web Suite and
        ' Session variable for mode is set to ""
        If Not ConfigurationManager.AppSettings("HostMode") Is Nothing Then
            ' Any value CBool reads as true, such as "True" or "1", selects hosted mode. A missing
            ' key gives the same settings as false, and a value CBool cannot convert throws here.
            If CBool(ConfigurationManager.AppSettings("HostMode")) Then
                HttpContext.Current.Session.Item("Mode") = "HOST"
                HttpContext.Current.Session.Item("HelpFileLink") = "WebiHelp/billquickonline.htm"
                ' In hosted mode the MyProductName key must be present, because ToString on a
                ' missing key throws.
                Session("gs_MyProductName") = System.Web.Configuration.WebConfigurationManager.AppSettings("MyProductName").ToString()
            Else
                HttpContext.Current.Session.Item("Mode") = ""
                HttpContext.Current.Session.Item("HelpFileLink") = "WebSuiteHelp/websuite.htm"
                Session("gs_MyProductName") = "Web Suite"
            End If
        Else
            HttpContext.Current.Session.Item("Mode") = ""
            HttpContext.Current.Session.Item("HelpFileLink") = "WebSuiteHelp/websuite.htm"
            Session("gs_MyProductName") = "Web Suite"
        End If
        ' Retrieve the web.config setting and Set the serssion variable "BQCommandTimeOut" , if the web.config variable is not present or if key is not present , we are initializing this session with default value of 30.
        If Not IsPostBack Then
            ' Set only on a first load, so postbacks keep the stored value: the configured text,
            ' or the integer 30 when the key is absent.
            If Not System.Configuration.ConfigurationManager.AppSettings("BQCommandTimeOut") Is Nothing Then
                Session.Item("BQCommandTimeOut") = System.Configuration.ConfigurationManager.AppSettings("BQCommandTimeOut")
            Else
                Session.Item("BQCommandTimeOut") = 30
            End If
        End If

        ' Reset to False on every request, before any connection is made.
        Session.Item("IsSQL2000") = False

        ' Remote access to the online hosting
        Dim ldt_AccountDetail As DataTable
        Dim ls_FromDate As String
        Dim ls_Message As String
        Dim ls_Query As String
        Dim lcnTempConnection As OleDbConnection
        Dim ls_ErrMsg As String
        Dim ls_EmailMsg As String

        ' The hosted branch. Mode was set just above from HostMode, so a non-hosted site always
        ' skips to the line that clears Mode.
        If HttpContext.Current.Session("Mode") = "HOST" Then
            If Request.QueryString.Count > 0 Then
                ' Concatenating with "" turns a missing parameter into "", so both DBID and SID
                ' must be non-empty for setup to run. A hosted request that has other parameters
                ' but lacks either one does no setup and is not redirected.
                If Request.QueryString("DBID") & "" <> "" And Request.QueryString("SID") & "" <> "" Then
                    'retrieve and set the basic information from databasename, server name, actid and adid
                    HttpContext.Current.Session.Item("DBID") = Request.QueryString("DBID").ToString
                    HttpContext.Current.Session.Item("SID") = Request.QueryString("SID").ToString
                    HttpContext.Current.Session.Item("actID") = Request.QueryString("actID") & ""
                    HttpContext.Current.Session.Item("adID") = Request.QueryString("adID") & ""
                    'setting the product flavor from the license key
                    HttpContext.Current.Session.Item("LicKey") = Request.QueryString("LicKey").ToString
                    ' Only "BQOP" gives PRO. "BQOE", "BQOEPlus" and every other key give ENT.
                    Select Case HttpContext.Current.Session.Item("LicKey")
                        Case "BQOP" : TimeLockRegLic.gs_ProdFlavor = "PRO"
                        Case "BQOE", "BQOEPlus" : TimeLockRegLic.gs_ProdFlavor = "ENT"
                        Case Else : TimeLockRegLic.gs_ProdFlavor = "ENT" 'default value
                    End Select
                    HttpContext.Current.Session.Item("NumOfLicUser") = Request.QueryString("NumOfLicUser").ToString
                    'assign the num of license into global variable
                    If HttpContext.Current.Session.Item("NumOfLicUser") = "" Then
                        TimeLockRegLic.gvi_NumOfPaidUsers = 50
                    Else : TimeLockRegLic.gvi_NumOfPaidUsers = CShort(HttpContext.Current.Session.Item("NumOfLicUser"))
                    End If
                    HttpContext.Current.Session.Item("NumOfLicUser") = TimeLockRegLic.gvi_NumOfPaidUsers
                    ' Opens the host connection that the AccountDetail query below runs on.
                    gp_cnGlobalHost(True)
                    ls_Query = "SELECT adEmail, IsOwner FROM AccountDetail "
                    ' The account ID is wrapped in braces inside a quoted literal, and any single
                    ' quote in it is doubled, so a'b becomes a''b.
                    ls_Query += " WHERE adID ='{" & CStr(Session("adID")).Replace("'", "''") & "}';"
                    ldt_AccountDetail = gf_GetDataTableNative(CType(Session("cnGlobalHost"), SqlClient.SqlConnection), ls_Query, 1, 1000, 1000, True)
                    'Assign it to Email.
                    If ldt_AccountDetail IsNot Nothing AndAlso ldt_AccountDetail.Rows.Count > 0 Then
                        Session("adEmail") = ldt_AccountDetail.Rows(0)("adEmail")
                        Session("IsOwner") = ldt_AccountDetail.Rows(0)("IsOwner")
                    End If
                    'set the connection paramenter
                    HttpContext.Current.Session.Item("gs_DataProvider") = "SQL"
                    HttpContext.Current.Session.Item("gs_ServerName") = Request.QueryString("SID").ToString
                    HttpContext.Current.Session.Item("gs_InitialCatalog") = Request.QueryString("DBID").ToString
                    HttpContext.Current.Session.Item("gs_saUID") = "BillQuickSQL"
                    HttpContext.Current.Session.Item("gs_saPWD") = "<password>"
                    ' The builder quotes any value that needs it, so server or catalog names taken
                    ' from the query string cannot split into extra connection keywords.
                    Dim lcsb_Connect As New OleDbConnectionStringBuilder("Provider=SQLOLEDB")
                    lcsb_Connect("Data Source") = HttpContext.Current.Session.Item("gs_ServerName")
                    lcsb_Connect("Initial Catalog") = HttpContext.Current.Session.Item("gs_InitialCatalog")
                    lcsb_Connect("User ID") = HttpContext.Current.Session.Item("gs_saUID")
                    lcsb_Connect("Password") = HttpContext.Current.Session.Item("gs_saPWD")
                    HttpContext.Current.Session.Item("gs_ConnectString") = lcsb_Connect.ConnectionString
                    'Create the connection and keep it in the session

                    If Not HttpContext.Current.Session.Item("cnGlobal") Is Nothing Then
                        ' An existing connection is reused only when its connection string is
                        ' identical to the one just built. If it is closed it is reopened; a
                        ' failure shows an error page and Response.End stops the request.
                        If CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session.Item("gs_ConnectString") Then
                            If CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                                Try
                                    CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection).Open()
                                Catch exp As Exception
                                    ls_ErrMsg = Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                    ls_ErrMsg = ls_ErrMsg & "Database : " & HttpUtility.HtmlEncode(HttpContext.Current.Session.Item("gs_InitialCatalog") & "") & "<BR>"
                                    ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & exp.Message & "<BR>"
                                    ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & exp.StackTrace & "<BR>"
                                    ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & exp.Source & "<BR><BR><BR>"
                                    ' Error message to be sent in automatic email.
                                    ls_EmailMsg = ""
                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_EmailMsg, CType(HttpContext.Current.Session.Item("strAdminPage"), String)))
                                    HttpContext.Current.Response.End()
                                End Try
                            Else
                                'No Need to open a connection since already open
                            End If
                        Else
                            ' The new connection is opened before the old one is closed. If
                            ' opening fails, the session still holds the previous connection.
                            lcnTempConnection = New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                            'Try to open the connection
                            Try
                                lcnTempConnection.Open()
                                CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection).Close()
                                HttpContext.Current.Session.Item("cnGlobal") = lcnTempConnection
                            Catch exp As OleDb.OleDbException
                                ls_ErrMsg = Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                ls_ErrMsg = ls_ErrMsg & "Database : " & HttpUtility.HtmlEncode(HttpContext.Current.Session.Item("gs_InitialCatalog") & "") & "<BR>"
                                ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & exp.Message & "<BR>"
                                ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & exp.StackTrace & "<BR>"
                                ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & exp.Source & "<BR><BR><BR>"
                                ' Error message to be sent in automatic email.
                                ls_EmailMsg = ""
                                HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_EmailMsg, CType(HttpContext.Current.Session.Item("strAdminPage"), String)))
                                HttpContext.Current.Response.End()
                            End Try
                        End If
                    Else
                        ' With no connection in the session yet, a new one is opened and stored
                        ' only if Open succeeds.
                        lcnTempConnection = New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                        'Try to open the connection
                        Try
                            lcnTempConnection.Open()
                            HttpContext.Current.Session.Item("cnGlobal") = lcnTempConnection
                        Catch exp As OleDb.OleDbException
                            ' The provider was set to SQL just above, so on this path the SQL
                            ' wording applies. The specific password messages end the response.
                            ' Any other OLE DB error falls through to the generic message that
                            ' follows.
                            If HttpContext.Current.Session.Item("gs_DataProvider") = "JET" Then
                                'Microsoft Provider for JET.
                                'The error messages return by JET includes database name only.
                                If exp.Message.ToLower.Contains("not a valid password") Then
                                    'Authentication error.
                                    ls_ErrMsg = Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                    ls_ErrMsg = ls_ErrMsg & "Database : " & HttpUtility.HtmlEncode(HttpContext.Current.Session.Item("gs_InitialCatalog") & "") & "<BR>"
                                    ls_ErrMsg += "Your data file password is incorrect. "
                                    'Message for automatic email
                                    ls_EmailMsg = "If you are administrator, please click on below link and open your existing data file."""
                                    ls_EmailMsg += "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_EmailMsg, CType(HttpContext.Current.Session.Item("strAdminPage"), String)))
                                    HttpContext.Current.Response.End()
                                End If
                            Else
                                'Microsoft OLE DB Provider for SQL Server
                                'The error messages return by SQL Server includes both Server name & Catalog name.
                                '"Cannot open database "BQSharedTables" requested by the login. The login failed.
                                '"Login failed for user.
                                If exp.Message.ToLower.Contains("login failed for user") Then
                                    ls_ErrMsg = Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                                    ls_ErrMsg = ls_ErrMsg & "Database : " & HttpUtility.HtmlEncode(HttpContext.Current.Session.Item("gs_InitialCatalog") & "") & "<BR>"
                                    ls_ErrMsg += "Your database password is incorrect. "
                                    'Message for automatic email
                                    ls_EmailMsg = "If you are administrator, please click on below link and open your existing data file."""
                                    ls_EmailMsg += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"

                                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_EmailMsg, CType(HttpContext.Current.Session.Item("strAdminPage"), String)))
                                    HttpContext.Current.Response.End()
                                End If
                            End If
                            ' Generic error page with the exception's message, stack trace and
                            ' source. Only the catalog name is HTML-encoded.
                            ls_ErrMsg = Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                            ls_ErrMsg = ls_ErrMsg & "Database : " & HttpUtility.HtmlEncode(HttpContext.Current.Session.Item("gs_InitialCatalog") & "") & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & exp.Message & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & exp.StackTrace & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & exp.Source & "<BR><BR><BR>"
                            ' Error message to be sent in automatic email.
                            ls_EmailMsg = ""
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_EmailMsg, CType(HttpContext.Current.Session.Item("strAdminPage"), String)))
                            HttpContext.Current.Response.End()
                        Catch exp As Exception
                            ls_ErrMsg = Session("gs_MyProductName") & " encountered problem when trying to open your database.<BR><BR>"
                            ls_ErrMsg = ls_ErrMsg & "Database : " & HttpUtility.HtmlEncode(HttpContext.Current.Session.Item("gs_InitialCatalog") & "") & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Message:-  " & exp.Message & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Stack Trace :-  " & exp.StackTrace & "<BR>"
                            ls_ErrMsg = ls_ErrMsg & "Error Source :-  " & exp.Source & "<BR><BR><BR>"
                            ' Error message to be sent in automatic email.
                            ls_EmailMsg = ""
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ls_ErrMsg, ls_EmailMsg, CType(HttpContext.Current.Session.Item("strAdminPage"), String)))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                    'Create the connection and keep it in the session
                    gp_cnGlobal(True)
                    ' Get the company name from the host database and display it on the login page
                    ls_Query = "SELECT CoName FROM Company;"
                    ' An empty result clears both the label and Session("gs_Coname"), so a
                    ' previous company name does not carry over.
                    ls_Message = gf_ExecuteQueryScalar(ls_Query, CType(Session("cnGlobal"), OleDbConnection))
                    If ls_Message = "" Then
                        lblCompany.Text = ""
                        Session("gs_Coname") = ""
                    Else
                        lblCompany.Text = ls_Message
                        Session("gs_Coname") = ls_Message
                    End If
                    gp_SetCompanyInfoSession()
                    Try
                        ' MAX over Company gives a single value. An empty result stores
                        ' 01/01/1900. Any failure is swallowed, and gs_ClosingDate then keeps its
                        ' earlier value, or stays unset.
                        ls_Message = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company", CType(Session("cnGlobal"), OleDbConnection))
                        If ls_Message.Trim <> "" Then
                            HttpContext.Current.Session.Item("gs_ClosingDate") = CDate(ls_Message)
                        Else
                            HttpContext.Current.Session.Item("gs_ClosingDate") = CDate("01/01/1900")
                        End If
                    Catch exp As Exception
                    End Try

                    Try
                        ' The raw MAX text is handed to gf_GetCurrentFiscalYearStartDate, and ""
                        ' is passed when Company has no value. Failures are swallowed.
                        ls_Message = gf_ExecuteQueryScalar("SELECT MAX(CoFYBeginDate) FROM Company;", CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                        If ls_Message.Trim <> "" Then
                            HttpContext.Current.Session.Item("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate(ls_Message)
                        Else
                            HttpContext.Current.Session.Item("gs_CoFYBeginDate") = gf_GetCurrentFiscalYearStartDate("")
                        End If
                    Catch exp As Exception
                    End Try
                    Try
                        ' CONVERT turns the currency ID into text, so MAX returns a string that
                        ' can be wrapped in braces for the lookup. The provider is SQL on this
                        ' path, so the quoted '{...}' form is used; the {guid {...}} literal form
                        ' is only for JET.
                        ls_Message = gf_ExecuteQueryScalar("SELECT MAX(CONVERT(VARCHAR(40),CurrencyID)) AS CurrencyID FROM Company;", CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                        If ls_Message <> "" Then
                            'For Jet, Always SQL Update Query will be used. 
                            If HttpContext.Current.Session.Item("gs_DataProvider").ToUpper = "JET" Then
                                ls_Message = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID={guid {" & ls_Message.Replace("'", "''") & "}}", CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                            Else
                                ls_Message = gf_ExecuteQueryScalar("SELECT CurrencySymbol FROM CurrencyMultiplier WHERE CurrencyID='{" & ls_Message.Replace("'", "''") & "}'", CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                            End If
                            If ls_Message.Trim <> "" Then
                                HttpContext.Current.Session.Item("gs_CoCurrencySymbol") = ls_Message
                            Else
                                ' When no symbol is found, the server's current culture symbol is
                                ' used, for example "$" under en-US.
                                HttpContext.Current.Session.Item("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                            End If
                        Else
                            HttpContext.Current.Session.Item("gs_CoCurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
                        End If
                    Catch exp As Exception
                    End Try

                    ls_Query = ""
                    ' The earliest date across expense, time, invoice and payment records. MIN
                    ' skips the NULL that an empty table gives, so the result is empty only when
                    ' all four tables are empty.
                    ls_Query = "SELECT MIN(MinDate)  AS [Date] FROM ( "
                    ls_Query = ls_Query & "SELECT Min(ELDate) AS MinDate from ExpenseLog "
                    ls_Query = ls_Query & "UNION ALL "
                    ls_Query = ls_Query & "select Min(TEDAte) AS MinDate from TimeEntry "
                    ls_Query = ls_Query & "UNION ALL "
                    ls_Query = ls_Query & "SELECT Min(TransactionTable.InvoiceDate )AS MinDate  FROM TransactionTable "
                    ls_Query = ls_Query & "UNION ALL "
                    ls_Query = ls_Query & "SELECT Min(Payment.PayDate) AS MinDate  FROM Payment) TempTable;"
                    ls_FromDate = gf_ExecuteQueryScalar(ls_Query, CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                    If ls_FromDate <> "" Then
                        ' Only the year is kept: an earliest entry in March of year Y gives
                        ' January 1 of Y. The day, month, year order matches the order DateControl
                        ' uses.
                        HttpContext.Current.Session.Item("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", CStr(CDate(ls_FromDate).Year)))
                    Else
                        ' With no records at all, 1970 is used, the first year offered by
                        ' DateControl's year list.
                        HttpContext.Current.Session.Item("gd_FromDate") = CDate(gf_ConvertDateToString("1", "1", "1970"))
                    End If
                    ' Starts at 0 and is replaced by the stored ParamValue text only when that
                    ' text is non-empty.
                    HttpContext.Current.Session.Item("DisplayExceptions") = 0
                    Try
                        ls_Message = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='BQWS2009_DISPLAY_ERROR_MESSAGE';", CType(Session("cnGlobal"), OleDbConnection))
                        If ls_Message.Trim <> "" Then
                            HttpContext.Current.Session.Item("DisplayExceptions") = ls_Message
                        End If
                    Catch exp As Exception
                    End Try
                    ' Defaults to "$" unless the company's currency joins to a non-empty symbol.
                    HttpContext.Current.Session.Item("HomeCurrencySymbol") = "$"
                    Try
                        ls_Message = gf_ExecuteQueryScalar("SELECT CurrencyMultiplier.CurrencySymbol FROM Company INNER JOIN CurrencyMultiplier ON Company.CurrencyID = CurrencyMultiplier.CurrencyID;", CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                        If ls_Message.Trim <> "" Then
                            HttpContext.Current.Session.Item("HomeCurrencySymbol") = ls_Message
                        End If
                    Catch exp As Exception
                    End Try

                    gs_InitializeGlobilization()
                    gp_SetCultureSessions()

                    ' Closes the bracket opened by gp_cnGlobal(True) above, before the settings
                    ' file is read.
                    gp_cnGlobal(False)

                    ' The settings path must be set up before ff_GetSettings and ff_WriteSettings
                    ' can use Session("gs_SettingPath").
                    gp_InitializeSettingsFilePath()

                    ' Read the LinkedFilePath from the settings.
                    Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Session("gs_SettingPath"))
                    ' The catalog name becomes a subfolder: "D:\Files" and "D:\Files\" both give
                    ' "D:\Files\Cat" for catalog Cat.
                    If Session("LinkedFilePath").ToString().EndsWith("\") = False Then
                        Session("LinkedFilePath") += "\" & HttpContext.Current.Session.Item("gs_InitialCatalog")
                    Else
                        Session("LinkedFilePath") += HttpContext.Current.Session.Item("gs_InitialCatalog")
                    End If
                    ' A folder that cannot be created is ignored, so LinkedFilePath may point to a
                    ' folder that does not exist.
                    If System.IO.Directory.Exists(Session("LinkedFilePath")) = False Then
                        Try
                            System.IO.Directory.CreateDirectory(Session("LinkedFilePath"))
                        Catch
                        End Try
                    End If

                    ' Read the ReportsPath from the settings
                    HttpContext.Current.Session.Item("ReportsPath") = ff_GetSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Session.Item("gs_SettingPath"))
                    ' An empty or missing ReportsPath falls back to a Reports folder beside this
                    ' page, and that path is written back to the settings file so the next login
                    ' finds it.
                    If System.IO.Directory.Exists(HttpContext.Current.Session.Item("ReportsPath")) = False Then
                        'If not defined the set ReportsPath the Reports in sub folder of web root folder
                        HttpContext.Current.Session.Item("ReportsPath") = HttpContext.Current.Server.MapPath(".") & "\Reports"
                        ff_WriteSettings("APPSETTINGS", "ReportsPath", HttpContext.Current.Server.MapPath(".") & "\Reports", HttpContext.Current.Session.Item("gs_SettingPath"))
                    End If

                    ' Read the InvoicesPath from the settings
                    HttpContext.Current.Session.Item("InvoicesPath") = ff_GetSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Session.Item("gs_SettingPath"))
                    ' Same fallback and write-back for invoices, using an Invoices folder beside
                    ' this page.
                    If System.IO.Directory.Exists(HttpContext.Current.Session.Item("InvoicesPath")) = False Then
                        'If not defined the set InvoicesPath the Reports in sub folder of web root folder
                        HttpContext.Current.Session.Item("InvoicesPath") = HttpContext.Current.Server.MapPath(".") & "\Invoices"
                        ff_WriteSettings("APPSETTINGS", "InvoicesPath", HttpContext.Current.Server.MapPath(".") & "\Invoices", HttpContext.Current.Session.Item("gs_SettingPath"))
                    End If

                    ' Read the CustomInvoiceReportsPath from the settings
                    HttpContext.Current.Session.Item("CustomInvoiceReportsPath") = ff_GetSettings("APPSETTINGS", "CustomInvoiceReportsPath", HttpContext.Current.Session.Item("gs_SettingPath"))
                    ' An empty custom path makes the custom invoice and report paths follow
                    ' InvoicesPath and ReportsPath. Otherwise both point at the one custom folder,
                    ' which is created if missing, with failures ignored.
                    If HttpContext.Current.Session.Item("CustomInvoiceReportsPath") = "" Then
                        HttpContext.Current.Session.Item("gs_CustomInvoicesPath") = HttpContext.Current.Session.Item("InvoicesPath") & ""
                        HttpContext.Current.Session.Item("gs_CustomReportsPath") = HttpContext.Current.Session.Item("ReportsPath") & ""
                    Else
                        HttpContext.Current.Session.Item("gs_CustomInvoicesPath") = HttpContext.Current.Session.Item("CustomInvoiceReportsPath") & ""
                        HttpContext.Current.Session.Item("gs_CustomReportsPath") = HttpContext.Current.Session.Item("CustomInvoiceReportsPath") & ""
                        If System.IO.Directory.Exists(HttpContext.Current.Session.Item("CustomInvoiceReportsPath")) = False Then
                            Try
                                ' If the folder does not exist then create it.
                                System.IO.Directory.CreateDirectory(HttpContext.Current.Session.Item("CustomInvoiceReportsPath"))
                            Catch
                            End Try
                        End If
                    End If
                    ' Marks the session as valid. ColumnChooser compares Session("ID") with
                    ' SessionID and shows the session-timeout message when they differ.
                    HttpContext.Current.Session.Item("ID") = HttpContext.Current.Session.SessionID

                    lblStatus.Visible = True
                    lblStatus.Text = ""
                    txtMessage.Text = ""

                    ' Loads the application settings, then hands off to the hosted main page. The
                    ' rest of Page_Load only runs if that hand-off does not end the request.
                    gp_LoadApplicationSettings()
                    gp_LaunchMainPageForHost()
                End If
            Else
                ' A hosted request without any query string is sent to HostAppURL. Redirect with
                ' True ends the request, so nothing below runs.
                Dim ls_HostAppURL As String

                ls_HostAppURL = System.Web.Configuration.WebConfigurationManager.AppSettings("HostAppURL").ToString()
                Response.Redirect(ls_HostAppURL, True)
            End If
        Else
            ' Non-hosted requests get Mode "". The update check further down calls ToString on
            ' Mode and would throw if it were Nothing.
            HttpContext.Current.Session.Item("Mode") = ""
        End If

        ' changing the style from the .css file to display the validator message when validation failed
        txtPW.Style.Add("width", "270px")
        txtID.Style.Add("width", "270px")
        cmdOK.Style.Add("width", "67px")

        txtMessage.Text = ""
        gp_InitializeSettingsFilePath()
        If Not Page.IsPostBack Then
            ' Load Web Suite version information
            gp_LoadApplicationSettings()

            ' Opens the purchase page in a new window. Returning false stops the LinkButton from
            ' posting back.
            lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ReadyToBuy.asp','BillQuick','status=1,resizable=1'); Nwnd.focus();return false;")
            lblVersion.Text = Session("ls_Version")
            ' The options page address comes from Session("strAdminPage") and is opened through
            ' the page's OpenCustomizedPage script.
            lnkStartUpOptions.Attributes.Add("href", "javascript:OpenCustomizedPage('" & HttpContext.Current.Session.Item("strAdminPage") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/login.htm',true)")
            txtDisclaimer.Style.Add("width", "352px")
            txtDisclaimer.Style.Add("height", "52px")
            ' Both controls start hidden. cmdOK_Click only requires the box to be ticked when it
            ' is visible, so with the disclaimer off, login does not ask for agreement.
            chkDisclaimer.Visible = False
            txtDisclaimer.Visible = False
            If ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", Session("gs_SettingPath")) <> "" Then
                ' Only the exact text "True" turns the disclaimer on; "true" or "1" leave it
                ' hidden. The text shown comes from DISCLAIMERTEXT.
                If ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", Session("gs_SettingPath")) = "True" Then
                    chkDisclaimer.Visible = True
                    chkDisclaimer.Checked = False
                    txtDisclaimer.Visible = True
                    txtDisclaimer.Text = ff_GetSettings("APPSETTINGS", "DISCLAIMERTEXT", Session("gs_SettingPath"))
                End If
            End If

            If Not Request.QueryString("DBMode") Is Nothing Then
                ' DBMode=NEW, in any letter case, shows the first-login hint and opens the
                ' tutorial help.
                If Request.QueryString("DBMode").ToUpper = "NEW" Then
                    lblStatus.Text = "Your data file was created successfully.To get started, please login in with User ID as <b>supervisor</b> and Password as <b>supervisor</b>. <BR> "
                    lblStatus.Text += "It is highly recommended to view <a href=""WebSuiteHelp/introduction/web_suite_tutorial.htm"" target=""_blank"">getting started tutorial.</a>"
                    ClientScript.RegisterClientScriptBlock(GetType(Page), "New Datafile Tutorial", "<script language=Javascript> DisplayHelp('/web_suite_tutorial.htm',true); </script>")
                End If
            End If
            ' Display the company name on the login page.
            Try
                ' Opens the connection and labels the company. An error here goes to
                ' gp_ExceptionHandler instead of stopping the page.
                gp_cnGlobal(True)
                ls_Query = "SELECT CoName FROM Company;"
                ls_Message = gf_ExecuteQueryScalar(ls_Query, CType(Session("cnGlobal"), OleDbConnection))
                If ls_Message = "" Then
                    lblCompany.Text = ""
                Else
                    lblCompany.Text = ls_Message
                    '  If the data provider is OLE/JET then the application session variable will be state if the SQL server datatype then the variable value will be initial catalog value
                    'as the Jet provider connection string has a different format than SQL.
                    '  as in case of JET we will have the database path full where as with SQL we will have only the database name
                    If Session("gs_DataProvider") = "JET" Then
                        ' For JET only the file name after the last backslash is shown, so
                        ' "C:\Data\Co.mdb" gives " Using (Co.mdb)".
                        ls_Message = Session("DBName") & ""
                        If ls_Message <> "" Then
                            If (ls_Message.LastIndexOf("\") <> -1) Then
                                ls_Message = ls_Message.Substring(ls_Message.LastIndexOf("\") + 1, (ls_Message.Length - ls_Message.LastIndexOf("\") - 1))
                            End If
                        End If
                        lblCompany.Text += " Using (" & ls_Message & ")"
                    Else
                        ' For SQL the catalog is shown, and the server is shown only when a
                        ' catalog is present.
                        ls_Message = Session("gs_InitialCatalog") & ""
                        If ls_Message <> "" Then
                            lblCompany.Text += " Using (" & ls_Message & ")"
                            ls_Message = Session("gs_ServerName") & ""
                            If ls_Message <> "" Then
                                lblCompany.Text += " on (" & ls_Message & ")"
                            End If
                        End If
                    End If
                End If

            Catch exp As Exception
                gp_ExceptionHandler(exp)
            End Try


            'This code is added to skip the check for a latest update if the site is hosted on the BQ Online host
            If HttpContext.Current.Session.Item("Mode").ToString.ToUpper <> "HOST" Then
                Try
                    ' The check runs when CheckAutomaticUpdates is absent or "-1". The notice is
                    ' visible when ShowPatchUpdateMessage is absent or "-1". Any failure is
                    ' swallowed and leaves the message empty.
                    If ConfigurationManager.AppSettings("CheckAutomaticUpdates") Is Nothing OrElse ConfigurationManager.AppSettings("CheckAutomaticUpdates") = "-1" Then

                        If Not ConfigurationManager.AppSettings("ShowPatchUpdateMessage") Is Nothing Then
                            If ConfigurationManager.AppSettings("ShowPatchUpdateMessage") = "-1" Then
                                txtMessage.Visible = True
                            Else
                                txtMessage.Visible = False
                            End If
                        Else
                            txtMessage.Visible = True
                        End If
                        txtMessage.Text = gp_GetUpdates(True)
                    End If
                Catch ex As Exception
                End Try
            Else
                lnkStartUpOptions.Style.Add("display", "none")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the input, validates the credentials through gf_LoginValidateCode, and on success
    ''' makes sure Session("cnGlobal") is open before redirecting. On failure it shows either the
    ''' trial notice or the error text.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOK.Click

        Dim ll_Return As Boolean
        ' initially Taking blank value for Status Message
        lblStatus.Visible = True
        lblStatus.Text = ""
        txtMessage.Text = ""
        ' An ID made only of spaces counts as empty. The password is not checked here.
        If txtID.Text.Trim = "" Then
            lblStatus.Text = "Status: Please enter a valid User ID."
            Exit Sub
        End If
        ' Show the disclaimer     
        If chkDisclaimer.Visible = True Then
            If chkDisclaimer.Checked = False Then
                lblStatus.Text = "You have not agreed to the below mentioned terms and conditions."
                Exit Sub
            End If
        End If
        ' Return value of login in user session
        ' Handles the Alert Message using Trial Message (ls_Trial)
        ll_Return = False
        Dim ls_Trial As String = ""
        Dim ls_Err As String = ""
        ' ls_Trial and ls_Err start empty and are read after the call to decide which message to
        ' show.
        ll_Return = gf_LoginValidateCode(txtID.Text, txtPW.Text, ls_Trial, ls_Err)

        'Loging to the Application
        If ll_Return = True Then
            ' Check if connection, cnGlobal, is opened or not.  If not re-open it.
            'Open connection
            If Not CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection) Is Nothing Then
                If CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                    CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection).Open()
                Else
                    'Connection is open so no more required
                End If
            Else
                gp_cnGlobal(True)
            End If

            ' The redirect with True ends the request, so the message handling below only runs
            ' when validation failed.
            gp_OptimizeViews()
            Response.Redirect("wbFrmMain.aspx", True)
        End If
        ' if the message caused by evaluation about days left then the message will be displayed in Alert Message
        'and if the trial days is expired then the message will be displayed in status label

        If ls_Trial <> "" Then
            lblEvalMsg.Text = ls_Trial
            pnlEvalAlert.Visible = True
            lblStatus.Visible = False
        Else
            pnlEvalAlert.Visible = False
            lblStatus.Visible = True
            lblStatus.Text = ls_Err
        End If

    End Sub

    ''' <summary>
    ''' Builds a three-part code from the company name and a product code. The name is uppercased
    ''' and trimmed first, and an empty result gives "".
    ''' </summary>
    Private Function ff_GetRegistrationKey(ByVal coname As String, ByVal pdCode As String) As String
        ' Generates the client code for Edit Registration.
        ' If the company name is blank then a blank code is returned.

        coname = UCase(coname)
        coname = Trim(coname)

        Dim mCoNameLen As Long
        mCoNameLen = Len(coname)
        If mCoNameLen = 0 Then
            ff_GetRegistrationKey = ""
            Exit Function
        End If

        Dim TempChar As String

        Dim cwCurrPos As Long
        Dim cwASCII, cwMaxASCII, cwMinASCII As Long
        Dim sumASCII As Long
        ' One pass collects the smallest and largest character codes and their sum. Asc reads only
        ' the first character of each Mid piece, so each step uses the character at cwCurrPos. For
        ' "AB" this gives min 65, max 66 and sum 131.
        For cwCurrPos = 1 To mCoNameLen
            TempChar = Mid(coname, cwCurrPos, cwCurrPos)
            cwASCII = Asc(TempChar)
            If cwCurrPos = 1 Then
                cwMinASCII = cwASCII
                cwMaxASCII = cwASCII
            End If
            If cwMinASCII > cwASCII Then cwMinASCII = cwASCII
            If cwMaxASCII < cwASCII Then cwMaxASCII = cwASCII
            sumASCII = sumASCII + cwASCII
        Next

        Dim ml_Default As Integer
        ml_Default = 300 ' which is BQOP Code for registration
        cwMaxASCII = cwMaxASCII + Len(coname) = Len(coname)
        cwMinASCII = cwMinASCII + Len(coname)
        Dim x1 As Long
        x1 = (cwMaxASCII + cwMinASCII + ml_Default) * 12

        Dim x2 As Long
        x2 = (cwMaxASCII + cwMinASCII) * 13

        Dim x3 As Long
        ' "ENT" in any case uses 75 and 25, every other code uses 69 and 50. For a sum of 131: ENT
        ' gives 300*75+25+131 = 22656, any other code gives 300*69+50+131 = 20881.
        Select Case UCase(pdCode)
            Case "ENT"
                x3 = ml_Default * 75 + 25 + sumASCII
            Case Else
                x3 = ml_Default * 69 + 50 + sumASCII
        End Select

        Dim s3 As String
        Dim s1 As String
        Dim s2 As String

        ' Str puts a leading space before a positive number, and Trim removes it so the parts join
        ' without gaps.
        s3 = Trim(Str(x3))
        s1 = Trim(Str(x1))
        s2 = Trim(Str(x2))

        ' The parts are joined in x1, x3, x2 order.
        ff_GetRegistrationKey = s1 & "-" & s3 & "-" & s2

    End Function

    ''' <summary>
    ''' True only when the supervisor security setting starts with "1". An empty setting, a
    ''' non-numeric first character (read as 0), or any other digit gives False.
    ''' </summary>
    Private Function fp_IsBQSecurityOn() As Boolean
        Dim ls_Value As String
        Dim li_Value As Short
        ls_Value = gf_GetSecuritySettings(0, "SUPERVISOR", CType(Session("cnGlobal"), OleDbConnection), True, False)

        If ls_Value <> "" Then
            Try
                li_Value = CShort(Left(ls_Value, 1))
            Catch
                li_Value = 0
            End Try
            If li_Value = 1 Then
                fp_IsBQSecurityOn = True
            Else
                fp_IsBQSecurityOn = False
            End If
        Else
            fp_IsBQSecurityOn = False
        End If

    End Function

    ''' <summary>
    ''' On Error Resume Next lets the close be skipped without an error when no connection is
    ''' stored, and the entry is still cleared afterwards.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        On Error Resume Next

        Session("cnGlobal").Close()
        Session("cnGlobal") = Nothing

    End Sub

    ' This private function will retrieve the webi settings

    Private Sub fp_GetWebiSettings()
        Dim ls_Value As String

        ' Reads the per-database settings into the session. MAX_RECORDS falls back to the current
        ' session value, and each activity code falls back to its GEN: default.
        ls_Value = UCase(Session("gs_UserID"))
        gp_GetLastInvNum(Session, -1)
        Session("MaximumRecords") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

    End Sub


    ''' <summary>
    ''' Each setting is first given its default and then replaced by the BQSTable value when that
    ''' value is non-empty. A failed query is swallowed, so the default stays.
    ''' </summary>
    Public Sub fp_GetCustomActivities()
        Dim lcmd_Temp As OleDbCommand
        Dim ls_Value As String

        lcmd_Temp = New OleDbCommand
        lcmd_Temp.Connection = CType(Session("cnGlobal"), OleDbConnection)

        'Get the system default activities-----------------
        ' set the default activities here
        HttpContext.Current.Session.Item("gs_DefaultGENCOMP") = "GEN:COMP"
        Try
            lcmd_Temp.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            ' Concatenating with "" turns a missing row into "", so the Trim test does not fail on
            ' Nothing.
            ls_Value = lcmd_Temp.ExecuteScalar & ""
            If ls_Value.Trim <> "" Then
                HttpContext.Current.Session.Item("gs_DefaultGENCOMP") = ls_Value
            End If
        Catch
        End Try

        ' set the default activities here
        HttpContext.Current.Session.Item("gs_DefaultGENHOL") = "GEN:HOL"
        Try
            lcmd_Temp.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            ls_Value = lcmd_Temp.ExecuteScalar & ""
            If ls_Value.Trim <> "" Then
                HttpContext.Current.Session.Item("gs_DefaultGENHOL") = ls_Value
            End If
        Catch
        End Try

        ' set the default activities here
        HttpContext.Current.Session.Item("gs_DefaultGENSICK") = "GEN:SICK"
        Try
            lcmd_Temp.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            ls_Value = lcmd_Temp.ExecuteScalar & ""
            If ls_Value.Trim <> "" Then
                HttpContext.Current.Session.Item("gs_DefaultGENSICK") = ls_Value
            End If
        Catch
        End Try

        ' set the default activities here
        HttpContext.Current.Session.Item("gs_DefaultGENVAC") = "GEN:VAC"
        Try
            lcmd_Temp.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            ls_Value = lcmd_Temp.ExecuteScalar & ""
            If ls_Value.Trim <> "" Then
                HttpContext.Current.Session.Item("gs_DefaultGENVAC") = ls_Value
            End If
        Catch
        End Try

        'Miscellaneous - Display Decimal places
        Session.Item("No_Decimals") = 2
        Try
            lcmd_Temp.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            ls_Value = lcmd_Temp.ExecuteScalar & ""
            If ls_Value.Trim <> "" Then
                ' A numeric value such as "3" gives 3 decimal places. Non-numeric text makes CInt
                ' throw, the error is caught, and the default of 2 stays.
                Session.Item("No_Decimals") = CInt(ls_Value)
            End If
        Catch
        End Try
        ' Every query above is wrapped in its own Try, so this Dispose is reached after all five
        ' lookups.
        lcmd_Temp.Dispose()
    End Sub


    Protected Sub lnkLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLicense.Click
        ' The license page reads ReturnURL to return to the login page.
        Session("ReturnURL") = "../Default.aspx"
        Response.Redirect("Company/frmlicense.aspx", True)

    End Sub

    ''' <summary>
    ''' Writes identity and environment details only when the query string has Show=TRUE in any
    ''' case. Otherwise it returns without doing anything.
    ''' </summary>
    Private Sub fp_DebugUserEnvironment()
        If Request.QueryString("Show") Is Nothing = False Then
            If Request.QueryString("Show").ToUpper = "TRUE" Then
                Try
                    Response.Write("<DIV>")
                    Response.Write("Request LogonUserIdentity VARIABLE -------------------------")
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity Name: " & Request.LogonUserIdentity.Name)
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity User: " & Request.LogonUserIdentity.User.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity Owner: " & Request.LogonUserIdentity.Owner.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("ENVIRONMENT VARIABLE-----------------------------------------")
                    Response.Write("<BR>")
                    Response.Write("<BR>Environment Username: " & Environment.UserName.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Environment User Domain Name: " & Environment.UserDomainName.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("Page User Identity VARIABLE----------------------------------")
                    Response.Write("<BR>")
                    Response.Write("<br>Page User Identity Name: " & Me.Page.User.Identity.Name.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Page User IsAuthenticated: " & Me.Page.User.Identity.IsAuthenticated.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Page User AuthenticationType: " & Me.Page.User.Identity.AuthenticationType.ToString)
                    Response.Write("<DIV>")
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("<DIV>")
                Catch exp As NullReferenceException
                    Response.Write("Error")
                Finally
                    ' Finally always ends the response, whether the output completed or a
                    ' NullReferenceException was caught, so the login page never renders after a
                    ' debug request.
                    Response.End()
                End Try
            End If
        End If
    End Sub

End Class
