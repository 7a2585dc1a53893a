' Keeps one OLE DB connection per web session and uses it to work out how much retainer a project
' has left. gp_cnGlobal builds the connection string in Session. In HOST mode it uses a string
' already placed there; otherwise it reads the APPSETTINGS values from the file named in
' gs_SettingPath. It then opens, reuses, replaces or closes the OleDbConnection held in
' Session("cnGlobal") and records whether the server reports major version 8. Configuration and
' open failures are shown as an HTML error page and the response is ended. gp_CheckRetainer runs
' its queries on Session("cnGlobal"), so gp_cnGlobal with Flag True must already have run in the
' same session.
Imports System.Web
Imports System.Web.UI
Imports System.Resources
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Math
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

Partial Public Module mdlGProc

    ''' <summary>
    ''' Flag True opens, reuses or replaces the session connection. Flag False only closes it if it
    ''' is open, and leaves the object in Session so a later call can reopen it. In both cases the
    ''' provider and connection string values in Session are refreshed first, and IsSQL2000 is
    ''' recomputed at the end.
    ''' </summary>
    Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
        Dim sPassword As String
        Dim ErrorMsg, ErrorMsg2 As String

        ' Holds the connection string with stored passwords replaced by "*****", for display on
        ' error pages. It stays empty when no password is set, and then the page shows no
        ' connection string at all.
        Dim ErrorConnString As String = ""

        ' 06 Aug 2019. Check if db accessible. Former, db will not open cause product not configured. But app continue load. 
        ' cnGlobal may not be valid and will then cause run time error.
        If System.Web.HttpContext.Current.Session("Mode") = "HOST" Then
            ' HOST mode always uses the SQL provider and expects gs_ConnectString to be in Session
            ' already. Nothing is read from the settings file in this branch.
            System.Web.HttpContext.Current.Session("gs_DataProvider") = "SQL"
            ' With no connection string there is nothing to open, so the request stops here with
            ' an error page instead of failing later on a missing connection. The HOST page passes
            ' an empty third argument, so it carries no admin page value.
            If System.Web.HttpContext.Current.Session("gs_ConnectString") = "" Then
                ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                ErrorMsg += "<b>Database Connection String:-</b> " & System.Web.HttpContext.Current.Session("gs_ConnectString") & "<BR><BR><BR>"
                ErrorMsg2 = "If the Problem still persists, please Contact Technical Support for more Assistance. "
                System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, ""))
                ' Response.End stops the ASP.NET request by aborting the page, so the Exit Sub
                ' after it is only reached if End returns normally.
                System.Web.HttpContext.Current.Response.End()
                Exit Sub
            End If
        Else ' all mode else than HOST
            ' Each setting is read from the APPSETTINGS section of the file at gs_SettingPath and
            ' cached in Session, so the rest of the request uses these copies.
            System.Web.HttpContext.Current.Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            System.Web.HttpContext.Current.Session("DBName") = ff_GetSettings("APPSETTINGS", "DBName", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            ' Password, ProdCode and PWD go through DoDecrypt before caching, so Session holds the
            ' decrypted values used in the connection string.
            System.Web.HttpContext.Current.Session("Password") = DoDecrypt(ff_GetSettings("APPSETTINGS", "Password", System.Web.HttpContext.Current.Session("gs_SettingPath")))
            System.Web.HttpContext.Current.Session("ProdCode") = DoDecrypt(ff_GetSettings("APPSETTINGS", "ProdCode", System.Web.HttpContext.Current.Session("gs_SettingPath")))
            System.Web.HttpContext.Current.Session("gs_ServerName") = ff_GetSettings("APPSETTINGS", "ServerName", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            System.Web.HttpContext.Current.Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            System.Web.HttpContext.Current.Session("gs_saUID") = ff_GetSettings("APPSETTINGS", "UID", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            System.Web.HttpContext.Current.Session("gs_saPWD") = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", System.Web.HttpContext.Current.Session("gs_SettingPath")))
            System.Web.HttpContext.Current.Session("UseWinAuth") = ff_GetSettings("APPSETTINGS", "UseWinAuth", System.Web.HttpContext.Current.Session("gs_SettingPath"))

            ' The provider test is case-insensitive here. JET builds a Jet 4.0 OLE DB string with
            ' DBName as the data source and the decrypted Password as the database password.
            If UCase(System.Web.HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                sPassword = System.Web.HttpContext.Current.Session("Password")
                System.Web.HttpContext.Current.Session("gs_ConnectString") = "Provider=Microsoft.JET.OLEDB.4.0;" & _
                                    "Data Source=" & System.Web.HttpContext.Current.Session("DBName") & ";" & _
                                    "Jet OLEDB:Database Password=" & sPassword
            Else
                ' UseWinAuth is read again from the settings file rather than taken from Session.
                ' A blank value is treated as "0", which means a SQL Server login with UID and
                ' PWD. Any other value, such as "1", selects Windows integrated security and puts
                ' no user or password in the string.
                sPassword = ff_GetSettings("APPSETTINGS", "UseWinAuth", System.Web.HttpContext.Current.Session("gs_SettingPath"))
                If sPassword.Trim = "" Then sPassword = "0"
                If sPassword.Trim = "0" Then
                    ' https://www.connectionstrings.com/sql-server/
                    System.Web.HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;" & _
                        "Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";" & _
                        "Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";" & _
                        "User ID=" & System.Web.HttpContext.Current.Session("gs_saUID") & ";" & _
                        "Password=" & System.Web.HttpContext.Current.Session("gs_saPWD")
                Else
                    System.Web.HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;" & _
                        "Data Source=" & System.Web.HttpContext.Current.Session("gs_ServerName") & ";" & _
                        "Initial Catalog=" & System.Web.HttpContext.Current.Session("gs_InitialCatalog") & ";" & _
                        "Integrated Security = SSPI;"
                End If
            End If

            ' Every string built above starts with a Provider clause, so in this branch the check
            ' is decided by ProdCode being empty after decryption. A missing Session value
            ' compares equal to "" in Visual Basic, so it counts as empty too.
            If System.Web.HttpContext.Current.Session("gs_ConnectString") = "" Or System.Web.HttpContext.Current.Session("ProdCode") = "" Then
                ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                    If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then
                        ' Masking is a plain text replace. With PWD "abc", "Password=abc" becomes
                        ' "Password=*****", and any other "abc" in the string, such as inside a
                        ' server name, is masked as well.
                        ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                    End If
                    If System.Web.HttpContext.Current.Session("Password") <> "" Then
                        ' The database Password replace works on the SQL-masked string when one
                        ' exists, otherwise on the raw string. That way both secrets are hidden
                        ' when both are set.
                        ErrorConnString = If(ErrorConnString <> "", ErrorConnString, System.Web.HttpContext.Current.Session("gs_ConnectString").ToString).Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
                    End If
                Else
                    ErrorConnString = ""
                End If
                ErrorMsg = ErrorMsg & "Database Connection String : " & ErrorConnString & "<BR>"
                ErrorMsg += "<b>Product Code:-</b>  " & System.Web.HttpContext.Current.Session("ProdCode") & "<BR><BR>"
                ErrorMsg2 = System.Web.HttpContext.Current.Session("gs_MyProductName") + " is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "
                ' strAdminPage is passed as the third argument, which here points the user to the
                ' configuration page. Appending "" turns a missing Session value into an empty
                ' string.
                System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, System.Web.HttpContext.Current.Session("strAdminPage") & ""))
                System.Web.HttpContext.Current.Response.End()
                Exit Sub
            End If
        End If

        If Flag = True Then
            If Not (System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing) Then
                ' An identical connection string means the cached connection still targets the
                ' same database. It is reused and only opened if its state is Closed; an open
                ' connection is left untouched.
                If CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = System.Web.HttpContext.Current.Session("gs_ConnectString") Then
                    If CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                        Try
                            CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                        Catch ex As Exception
                            ' From here on, masking depends on the provider: JET hides only
                            ' Password, and every other provider hides only gs_saPWD. The page
                            ' adds the exception's message, stack trace and source for the
                            ' administrator.
                            ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ErrorConnString = ""
                            If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                    If System.Web.HttpContext.Current.Session("Password") <> "" Then
                                        ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
                                    End If
                                Else
                                    If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                End If
                            Else
                                ErrorConnString = ""
                            End If

                            ErrorMsg = ErrorMsg & "Database Connection String : " & ErrorConnString & "<BR>"
                            ErrorMsg = ErrorMsg & "Error Message:-  " & ex.Message & "<BR>"
                            ErrorMsg = ErrorMsg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                            ErrorMsg = ErrorMsg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"
                            ErrorMsg2 = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                            System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, System.Web.HttpContext.Current.Session("strAdminPage")))
                            System.Web.HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    ' The settings changed since the connection was cached, so a new one is opened
                    ' first. The old one is disposed only after that Open succeeds, so on failure
                    ' the previous object stays in Session. Only OleDbException is caught here;
                    ' any other exception from Open reaches the caller.
                    Dim cn As New OleDbConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        cn.Open()
                        CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).Dispose()
                        ' Replacing the Session entry makes every later use in this session pick
                        ' up the new connection.
                        System.Web.HttpContext.Current.Session("cnGlobal") = cn
                    Catch OExcept As OleDb.OleDbException
                        ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"

                        ErrorConnString = ""
                        If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                                If System.Web.HttpContext.Current.Session("Password") <> "" Then
                                    ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            End If
                        Else
                            ErrorConnString = ""
                        End If

                        ErrorMsg = ErrorMsg & "Database Connection String : " & ErrorConnString & "<BR>"
                        ErrorMsg = ErrorMsg & "Error Message:-  " & OExcept.Message & "<BR>"
                        ErrorMsg = ErrorMsg & "Error Stack Trace :-  " & OExcept.StackTrace & "<BR>"
                        ErrorMsg = ErrorMsg & "Error Source :-  " & OExcept.Source & "<BR><BR><BR>"

                        ErrorMsg2 = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, System.Web.HttpContext.Current.Session("strAdminPage")))
                        System.Web.HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                ' No connection is cached yet for this session. Open one and store it only if Open
                ' succeeds, so a failed attempt leaves cnGlobal as Nothing for the next call to
                ' retry.
                Dim cn As New OleDbConnection(System.Web.HttpContext.Current.Session("gs_ConnectString"))
                Try
                    cn.Open()
                    System.Web.HttpContext.Current.Session("cnGlobal") = cn
                Catch OExcept As OleDb.OleDbException
                    ' This comparison is case-sensitive, unlike the UCase and ToUpper tests
                    ' elsewhere, so the Jet password message is used only when the provider is
                    ' stored exactly as "JET".
                    If System.Web.HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        ' The lowercased provider message decides which page appears. A Jet "not a
                        ' valid password" error gets a short wrong-password page without a stack
                        ' trace. The ElseIf gives the same short treatment to "login failed for
                        ' user", but only for providers other than JET.
                        If OExcept.Message.ToLower.Contains("not a valid password") Then
                            ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                            ErrorConnString = ""
                            If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If System.Web.HttpContext.Current.Session("Password") <> "" Then
                                    ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                ErrorConnString = ""
                            End If
                            ErrorMsg = ErrorMsg & "Database Connection String : " & ErrorConnString & "<BR>"
                            ErrorMsg &= "Your data file password is incorrect. "
                            ErrorMsg2 = "If you are administrator, please click on below link and open your existing data file."""
                            ErrorMsg2 &= "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, System.Web.HttpContext.Current.Session("strAdminPage")))
                            System.Web.HttpContext.Current.Response.End()
                        End If
                    ElseIf OExcept.Message.ToLower.Contains("login failed for user") Then
                        ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                        ErrorConnString = ""
                        If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        Else
                            ErrorConnString = ""
                        End If
                        ErrorMsg = ErrorMsg & "Database Connection String : " & ErrorConnString & "<BR>"
                        ErrorMsg &= "Your database password is incorrect. "
                        ErrorMsg2 = "If you are administrator, please click on below link and open your existing data file."""
                        ErrorMsg2 &= "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                        System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, System.Web.HttpContext.Current.Session("strAdminPage")))
                        System.Web.HttpContext.Current.Response.End()
                    End If

                    ' Any OleDbException not matched above ends up here, because Response.End in
                    ' the matched cases stops the request before this point is reached.
                    ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"

                    ErrorConnString = ""
                    If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If System.Web.HttpContext.Current.Session("Password") <> "" Then
                                ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        ErrorConnString = ""
                    End If

                    ErrorMsg = ErrorMsg & "Database Connection String : " & ErrorConnString & "<BR>"
                    ErrorMsg = ErrorMsg & "Error Message:-  " & OExcept.Message & "<BR>"
                    ErrorMsg = ErrorMsg & "Error Stack Trace :-  " & OExcept.StackTrace & "<BR>"
                    ErrorMsg = ErrorMsg & "Error Source :-  " & OExcept.Source & "<BR><BR><BR>"

                    ErrorMsg2 = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, System.Web.HttpContext.Current.Session("strAdminPage")))
                    System.Web.HttpContext.Current.Response.End()
                Catch ex As Exception
                    ' Exceptions of any other type raised by Open get the same detailed page as an
                    ' OleDbException, with the password masked by provider.
                    ErrorMsg = System.Web.HttpContext.Current.Session("gs_MyProductName") + " encountered problem when trying to open your database.<BR><BR>"
                    ErrorConnString = ""
                    If System.Web.HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            If System.Web.HttpContext.Current.Session("Password") <> "" Then
                                ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If System.Web.HttpContext.Current.Session("gs_saPWD") <> "" Then
                                ErrorConnString = System.Web.HttpContext.Current.Session("gs_ConnectString").ToString.Replace(System.Web.HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        ErrorConnString = ""
                    End If

                    ErrorMsg = ErrorMsg & "Database Connection String : " & ErrorConnString & "<BR>"
                    ErrorMsg = ErrorMsg & "Error Message:-  " & ex.Message & "<BR>"
                    ErrorMsg = ErrorMsg & "Error Stack Trace :-  " & ex.StackTrace & "<BR>"
                    ErrorMsg = ErrorMsg & "Error Source :-  " & ex.Source & "<BR><BR><BR>"

                    ErrorMsg2 = "Please contact " + System.Web.HttpContext.Current.Session("gs_MyProductName") + " administrator and refer to installation guide section - Security Permission.<BR>"
                    System.Web.HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(ErrorMsg, ErrorMsg2, System.Web.HttpContext.Current.Session("strAdminPage")))
                    System.Web.HttpContext.Current.Response.End()
                End Try
            End If
        Else
            ' With Flag False the connection is closed but kept in Session. A later Flag True call
            ' with the same string finds it in the Closed state and reopens it.
            If Not (System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing) Then
                If CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                End If
            End If
        End If

        ' This is reset on every call so a True from an earlier connection does not carry over.
        ' Because it is set only for an open SQL connection, it is always False after a Flag False
        ' call or when the provider is JET.
        System.Web.HttpContext.Current.Session("IsSQL2000") = False
        If System.Web.HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            If Not (System.Web.HttpContext.Current.Session("cnGlobal") Is Nothing) Then
                If CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    ' ServerVersion has the form "##.##.####", so only major version 8 starts with
                    ' "08.". For example "08.00.0194" sets IsSQL2000 True, while "15.00.2000"
                    ' leaves it False.
                    Dim sSQLVersion As String = CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection).ServerVersion
                    If sSQLVersion.StartsWith("08.") Then
                        System.Web.HttpContext.Current.Session("IsSQL2000") = True
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the project's unused retainer minus the value of its unbilled billable time, as a
    ''' Double. Unused retainer is the sum of retainer payments less the amounts already applied on
    ''' invoices. A negative result means recorded time is worth more than the retainer left.
    ''' </summary>
    Public Function gp_CheckRetainer(ByVal project As String) As Double
        Try
            Dim sSQL As String
            Dim TotTimeInv As Double
            Dim TotRetainerLeft As Double
            Dim TotPayretainer As Double
            Dim TotRetainer1Applied As Double

            ' Get Total Retainer
            Dim Mycommand As New OleDbCommand
            With Mycommand
                .CommandType = CommandType.Text
                ' Runs on the shared session connection, which must already be open. The same
                ' command object is reused for both parameterised queries.
                .Connection = CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection)
                .CommandTimeout = 90
            End With
            ' OLE DB binds parameters by position to "?" markers, not by name. This single
            ' parameter fills the one "?" in each of the two queries that reuse the command, and
            ' appending "" turns Nothing into an empty string.
            Mycommand.Parameters.AddWithValue("@ProjectID", project & "")
            sSQL = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
            sSQL = sSQL + "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            sSQL = sSQL + "WHERE TransactionTable.ProjectID = ? "
            ' PayRetainer = -1 is how a True Yes/No value is stored, so only payments flagged as
            ' retainer are summed.
            sSQL = sSQL + "AND Payment.PayRetainer=-1;"
            Mycommand.CommandText = sSQL
            ' ExecuteScalar runs the query twice, once for the DBNull test and once to fetch the
            ' value. A SUM over no matching rows returns NULL, which leaves the total at 0.
            If Not IsDBNull(Mycommand.ExecuteScalar) Then TotPayretainer = Mycommand.ExecuteScalar

            ' Get Total Applied
            sSQL = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            ' Because of the GROUP BY, a project with no applied amounts returns no row at all.
            ' ExecuteScalar then gives Nothing, which passes the DBNull test and converts to 0.
            sSQL = sSQL + "From TransactionTable "
            sSQL = sSQL + "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            sSQL = sSQL + "AND (TransactionTable.ProjectID = ?) "
            sSQL = sSQL + "GROUP BY TransactionTable.ProjectID;"
            Mycommand.CommandText = sSQL
            ' Despite its name, this variable receives the total retainer already applied to
            ' invoices.
            If Not IsDBNull(Mycommand.ExecuteScalar) Then TotRetainerLeft = Mycommand.ExecuteScalar

            ' CDec makes the subtraction run in Decimal, so values such as 1000.10 - 300.05 come
            ' out as exactly 700.05 before being stored in the Double.
            TotRetainer1Applied = (CDec(TotPayretainer) - CDec(TotRetainerLeft))

            Dim fnresult As Double

            fnresult = TotRetainer1Applied

            ' Prices billable entries (TEBill = -1) at hours times bill rate. Only entries whose
            ' status is 'N', Null or empty are counted; any other status value is left out.
            sSQL = "SELECT SUM(TEHours*TEBillRate) as Amount FROM TimeEntry "
            ' The project ID is placed in the SQL as a literal with single quotes doubled, so A'B
            ' becomes 'A''B'.
            sSQL = sSQL + "WHERE (TEBill = -1) AND (ProjectID = '" & Replace(project, "'", "''") & "') "
            sSQL = sSQL + "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"
            TotTimeInv = gf_ExecuteQueryScalar(sSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "Double")

            ' For example, with 1000 of retainer payments, 300 applied, 250 of unbilled time and
            ' No_Decimals 2: 1000 - 300 = 700, then 700 - 250 = 450. FormatCurrency gives the
            ' currency string for 450.00, which is converted back into the Double 450.
            fnresult = FormatCurrency(CDec(TotRetainer1Applied) - CDec(TotTimeInv), System.Web.HttpContext.Current.Session("No_Decimals"))
            ' Any exception from the queries or conversions is discarded by the empty Catch, and
            ' the function then returns 0, the default Double, which is the same value as a zero
            ' balance.
            gp_CheckRetainer = fnresult

        Catch ex As Exception
        End Try
    End Function

End Module
