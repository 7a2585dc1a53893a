Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports System.Web.UI

' Session-timeout messages, date and number-format helpers, main security slots and the HOST-mode
' connection of the module.
Partial Public Module mdlGProc

#Region " Session timeout "
    ''' <summary>Written by a page in a sub-folder when the session has expired: tells the user and goes to the login page.</summary>
    Public ReadOnly Property gs_SessionExpireMessage As String
        Get
            Return lf_SessionExpireScript("../Default.aspx")
        End Get
    End Property

    ''' <summary>The same for a page in the application's root folder.</summary>
    Public ReadOnly Property gs_SessionExpireMessageRoot As String
        Get
            Return lf_SessionExpireScript("Default.aspx")
        End Get
    End Property

    Private Function lf_SessionExpireScript(ByVal loginUrl As String) As String
        Return "<script type='text/javascript'>alert('Your session has expired. Please log in again.');" &
            "window.top.location.href='" & loginUrl & "';</script>"
    End Function

    ''' <summary>Drops what the page has written so far, so that the expiry message stands alone.</summary>
    Public Sub gp_DisplaySessionTimeOutMessage()
        Dim ctx As HttpContext = HttpContext.Current
        If ctx Is Nothing Then Exit Sub
        ctx.Response.Clear()
        ctx.Response.ContentType = "text/html"
    End Sub

    Private ReadOnly gs_ViewStateSessionKeys As String() = {"gs_UserID", "gs_DataProvider", "gs_SettingPath", "gs_ConnectString"}

    ''' <summary>
    ''' Keeps the user's key session values in the page's ViewState and, when the session has lost
    ''' them, stores them from ViewState back into the session. The login mark Session("ID") is never
    ''' restored, so an expired session still ends at the login page.
    ''' </summary>
    Public Sub gp_HandleSessionTimeout(ByVal pViewState As StateBag)
        Dim ses As SessionState.HttpSessionState = HttpContext.Current.Session
        Dim bRestored As Boolean = False
        For Each key As String In gs_ViewStateSessionKeys
            If ses(key) & "" <> "" Then
                pViewState("SES_" & key) = ses(key) & ""
            ElseIf pViewState("SES_" & key) & "" <> "" Then
                ses(key) = pViewState("SES_" & key)
                bRestored = True
            End If
        Next
        ' The pages read "True" (values came back from ViewState: set the page up again) or "False".
        ses("SessionExpired") = IIf(bRestored, "True", "False")
    End Sub
#End Region

#Region " Dates "
    ''' <summary>Month-first date text for SQL (M/D/YYYY), with HH:mm:ss when withTime.</summary>
    Public Function MakeUSDATE(ByVal inDate As DateTime, Optional ByVal withTime As Boolean = False) As String
        Dim OutDate As String = inDate.Month & "/" & inDate.Day & "/" & inDate.Year
        If withTime Then OutDate &= " " & inDate.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        Return OutDate
    End Function

    ''' <summary>The date as an OLE Automation number with a "." decimal point (a JET date literal).</summary>
    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        Return pDate.ToOADate.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>ISO 8601 date-time text (yyyy-MM-ddTHH:mm:ss) for SQL Server literals.</summary>
    Public Function gf_ConvertDateToISOFormat(ByVal pDate As Date) As String
        Return pDate.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Short date text in the current culture from day, month (number or month name) and year drop-down
    ''' values; a day past the month's end becomes its last day. A part left empty or at its placeholder
    ''' (DD, MM, YYYY) gives an empty string.
    ''' </summary>
    Public Function gf_ConvertDateToString(ByVal pDay As String, ByVal pMonth As String, ByVal pYear As String) As String
        If Not IsNumeric(pDay) OrElse Not IsNumeric(pYear) Then Return String.Empty
        Dim li_Month As Integer
        If IsNumeric(pMonth) Then
            li_Month = CInt(pMonth)
        Else
            Dim dtf As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            li_Month = Array.FindIndex(dtf.MonthNames, Function(m) String.Equals(m, pMonth, StringComparison.CurrentCultureIgnoreCase)) + 1
            If li_Month = 0 Then li_Month = Array.FindIndex(dtf.AbbreviatedMonthNames, Function(m) String.Equals(m, pMonth, StringComparison.CurrentCultureIgnoreCase)) + 1
        End If
        If li_Month = 0 Then Return String.Empty
        Dim li_Year As Integer = CInt(pYear)
        Dim li_Day As Integer = Math.Min(CInt(pDay), DateTime.DaysInMonth(li_Year, li_Month))
        Return New Date(li_Year, li_Month, li_Day).ToShortDateString()
    End Function
#End Region

#Region " Number and date formats "
    Public gs_DecimalPlaces As Integer = 2
    Public gs_BQNumberFormatInfo As NumberFormatInfo = CultureInfo.CurrentCulture.NumberFormat
    Public gs_DateSeparator As String = "/"

    ''' <summary>Takes the number and date formats of the current culture for the module's formatting.</summary>
    Public Sub gs_InitializeGlobilization()
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        gs_BQNumberFormatInfo = CType(ci.NumberFormat.Clone, NumberFormatInfo)
        gs_DateSeparator = ci.DateTimeFormat.DateSeparator
        gs_decChar = ci.NumberFormat.NumberDecimalSeparator
        gs_decGroupSep = ci.NumberFormat.NumberGroupSeparator
        gs_decCurrSym = ci.NumberFormat.CurrencySymbol
        gs_DecimalSeperator = gs_decChar
    End Sub

    ''' <summary>Decimal places for amounts, rates and units from the global settings (default 2), kept in the session too.</summary>
    Public Sub gp_SetDecFormat()
        Dim cn As OleDbConnection = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)
        gs_DecimalPlacesForAmounts = CInt(Val(gf_GetSettings(cn, "MODULE_MISC_DECIMAL_PLACES", "2")))
        gs_DecimalPlacesForRates = CInt(Val(gf_GetSettings(cn, "MODULE_MISC_DECIMAL_PLACES_RATE", "2")))
        gs_DecimalPlacesForUnits = CInt(Val(gf_GetSettings(cn, "MODULE_MISC_DECIMAL_PLACES_UNITS", "2")))
        gs_DecimalPlaces = gs_DecimalPlacesForAmounts
        gs_BQNumberFormatInfo.NumberDecimalDigits = gs_DecimalPlacesForAmounts
        HttpContext.Current.Session("DecimalPlacesForAmounts") = gs_DecimalPlacesForAmounts
        HttpContext.Current.Session("DecimalPlacesForRates") = gs_DecimalPlacesForRates
        HttpContext.Current.Session("DecimalPlacesForUnits") = gs_DecimalPlacesForUnits
    End Sub

    ''' <summary>Multiplier and "symbol|group separator|decimal char" of a currency; the session's own format when it has none.</summary>
    Public Sub gp_subGetCurMF(ByVal guidCurID As String, ByRef sngCurMultiplier As Single, ByRef strCurFormat As String)
        Dim ses As SessionState.HttpSessionState = HttpContext.Current.Session
        sngCurMultiplier = 1
        strCurFormat = ses("CurrencySymbol") & "|" & ses("CurrencyGroupSeparator") & "|" & ses("currencyDecimalSeparator")
        If (guidCurID & "").Trim = "" Then Exit Sub
        Using cmd As New OleDbCommand("SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar FROM CurrencyMultiplier WHERE CurrencyID = ?", CType(ses("cnGlobal"), OleDbConnection))
            cmd.Parameters.Add("@CurrencyID", OleDbType.Guid).Value = New Guid(guidCurID.Trim)
            Using dtr As OleDbDataReader = cmd.ExecuteReader()
                If dtr.Read() Then
                    If Not IsDBNull(dtr("CurrentMultiplier")) Then sngCurMultiplier = CSng(dtr("CurrentMultiplier"))
                    strCurFormat = If(dtr("CurrencySymbol") & "" = "", "$", dtr("CurrencySymbol") & "") & "|" &
                        If(dtr("SeparatorChar") & "" = "", ",", dtr("SeparatorChar") & "") & "|" &
                        If(dtr("DecimalChar") & "" = "", ".", dtr("DecimalChar") & "")
                End If
            End Using
        End Using
    End Sub
#End Region

#Region " Main security: slot of each main module in the SecurityTable module 0 string (its module number) "
    Public Const SECURITY_MAIN As Integer = 0
    Public Const MAIN_ACCOUNT_RECEIVABLE As Integer = 1
    Public Const MAIN_BILLING_SCHEDULE As Integer = 2
    Public Const MAIN_BILLING_REQUEST As Integer = 4
    Public Const MAIN_BUDGET As Integer = 5
    Public Const MAIN_CLIENT As Integer = 6
    Public Const MAIN_COMPANY As Integer = 7
    Public Const MAIN_TIME_CARD As Integer = 8
    Public Const MAIN_EMPLOYEE As Integer = 9
    Public Const MAIN_EXPENSE As Integer = 10
    Public Const MAIN_FACILITY_SERVICE As Integer = 11
    Public Const MAIN_CONTACTS As Integer = 13
    Public Const MAIN_PAYMENTS As Integer = 14
    Public Const MAIN_USER_SETTINGS As Integer = 15
    Public Const MAIN_PROJECTS As Integer = 16
    Public Const MAIN_REPORTS As Integer = 17
    Public Const MAIN_MORE_REPORTS As Integer = 19
    Public Const MAIN_SYS_SETTINGS As Integer = 20
    Public Const MAIN_EXCHANGE_COMPANY As Integer = 21
    Public Const MAIN_UTILITIES As Integer = 22
    Public Const MAIN_TIMER As Integer = 23
    Public Const MAIN_REMINDER As Integer = 26
    Public Const MAIN_FIND As Integer = 27
    Public Const MAIN_SECURITY As Integer = 28
    Public Const MAIN_VENDOR As Integer = 29
    Public Const MAIN_COLLECTION_LOG As Integer = 30
    Public Const MAIN_PROJECT_CONTROL As Integer = 31
    Public Const MAIN_ESTIMATE As Integer = 33
    Public Const MAIN_LOG_VIEWER As Integer = 35
    Public Const MAIN_CurrencyMultiplier As Integer = 36
    Public Const MAIN_Messaging As Integer = 37
    Public Const MAIN_CheckClearingHouse As Integer = 38
    Public Const MAIN_RetainerHistory As Integer = 39
    Public Const MAIN_AutoComplete As Integer = 40
    Public Const MAIN_Credit_Memo As Integer = 41
    Public Const MAIN_ProjectJournal As Integer = 42
    Public Const MAIN_PurchaseOrder As Integer = 44
    Public Const MAIN_ChartOfAccounts As Integer = 45
    Public Const MAIN_VendorBill As Integer = 46
    Public Const MAIN_ProjectJournalCategory As Integer = 48
    Public Const MAIN_PTO As Integer = 49
    Public Const MAIN_Reviewer As Integer = 50
    Public Const MAIN_FileAttach As Integer = 51
    Public Const MAIN_Assign As Integer = 52
    Public Const MAIN_MemorizedInvoice As Integer = 53
    Public Const MAIN_AllocateHoursAndUnits As Integer = 54
    Public Const MAIN_ToDoTask As Integer = 55
    Public Const MAIN_WorkFlow As Integer = 56
    Public Const MAIN_ProjectCenter As Integer = 71
#End Region

#Region " HOST mode "
    ''' <summary>Opens (True) or closes (False) Session("cnGlobalHost"), the host's account database (connection string cnGlobalHost in web.config).</summary>
    Public Sub gp_cnGlobalHost(ByVal pOpen As Boolean)
        Dim ses As SessionState.HttpSessionState = HttpContext.Current.Session
        Dim cn As SqlClient.SqlConnection = TryCast(ses("cnGlobalHost"), SqlClient.SqlConnection)
        If pOpen Then
            If cn Is Nothing Then
                cn = New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("cnGlobalHost").ConnectionString)
                ses("cnGlobalHost") = cn
            End If
            If cn.State <> ConnectionState.Open Then cn.Open()
        ElseIf cn IsNot Nothing Then
            cn.Close()
        End If
    End Sub

    ''' <summary>After a HOST-mode login: closes the host connection and opens the main frame.</summary>
    Public Sub gp_LaunchMainPageForHost()
        gp_cnGlobalHost(False)
        HttpContext.Current.Response.Redirect("wbFrmMain.aspx", True)
    End Sub
#End Region
End Module
