' Helpers for the web pages that work on the current request, session and culture. One swaps the
' screen positions and tab order of a day and a month dropdown when the culture's short date
' pattern puts the day first. One returns an HTML error panel built from request server variables
' plus text supplied by the caller. One loads user settings into Session through the
' OleDbConnection held in Session("cnGlobal"), and it expects Session("gs_UserID") to be set
' beforehand.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.DateTime
Imports System.Globalization
Imports System.Text

Partial Public Module mdlGProc


    ''' <summary>
    ''' The controls change places only when the culture's short date pattern matches one of three
    ''' day-first patterns exactly. A second call under the same culture swaps them back, because
    ''' nothing records that a swap has already been done.
    ''' </summary>
    Public Sub gp_SetDDmonthDDdayLocation(ByRef ddMonth As DropDownList, ByRef ddDay As DropDownList)
        '** Purpose: depending on the regional setting, the location of these dropdownlist must be in a different
        '**          positions
        '** Parameter: ddMonth and ddDay dropdownlist
        '** Need to change the stage between changing the day and month dropdownlist
        '** well, at least for European format

        Dim lsDateSeparator As String = DateTimeFormatInfo.CurrentInfo.DateSeparator
        Dim lsDayMonthFormat As String

        Dim lsMonthFormat As String
        Dim lsDayFormat As String

        ' With "/" as the separator the three candidates are "d/MM/yyyy", "dd/MM/yyyy" and
        ' "d/M/yyyy". Another day-first pattern, such as "dd/MM/yy", matches none of them and
        ' leaves the controls unchanged.
        lsDayMonthFormat = "d" & lsDateSeparator & "MM" & lsDateSeparator & "yyyy"
        lsDayFormat = "dd" & lsDateSeparator & "MM" & lsDateSeparator & "yyyy"
        lsMonthFormat = "d" & lsDateSeparator & "M" & lsDateSeparator & "yyyy"

        ' This is exact string equality, so an en-US pattern "M/d/yyyy" fails all three tests and
        ' no swap takes place.
        If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = lsDayMonthFormat Or
            DateTimeFormatInfo.CurrentInfo.ShortDatePattern = lsDayFormat Or
            DateTimeFormatInfo.CurrentInfo.ShortDatePattern = lsMonthFormat Then

            ' All four positions are read before any of them is written; otherwise the first
            ' assignment would overwrite a value that the other control still needs.
            Dim lsLeft1 As String = ddDay.Style.Item("left")
            Dim lsTop1 As String = ddDay.Style.Item("top")
            Dim lsLeft2 As String = ddMonth.Style.Item("left")
            Dim lsTop2 As String = ddMonth.Style.Item("top")
            ' The tab indexes make a round trip through strings and back to Short, which keeps
            ' their values while the two controls exchange them.
            Dim lsMonth As String = CType(ddMonth.TabIndex, String)
            Dim lsDay As String = CType(ddDay.TabIndex, String)

            ddDay.Style.Item("left") = lsLeft2
            ddDay.Style.Item("top") = lsTop2
            ddMonth.Style.Item("left") = lsLeft1
            ddMonth.Style.Item("top") = lsTop1
            ddMonth.TabIndex = CType(lsDay, Short)
            ddDay.TabIndex = CType(lsMonth, Short)
        End If
    End Sub

    ''' <summary>
    ''' Returns a style block followed by a table as one string, and the caller places it in the
    ''' page. Example: gf_BuildHTMLErrMsg("Timeout") gives rows for request data, "Timeout", the
    ''' default suggestion and no return link.
    ''' </summary>
    Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String
        '** Purpose: This function builds a table with information about the error and/or recommendation to handle such an error
        '   Pre-requisite: pErrMessage - Hold the error message and info 
        '                  pErrSuggestion - Error suggestion
        '                  pReturnPage - If it is fatal, then we will provide a button to return back to the page that
        '                                          called this page (usually the menu)
        '   1. We first build the main technical error message table
        Dim lsHTML As New StringBuilder

        ' Nothing also compares equal to "" in VB, so a missing suggestion receives the default
        ' text as well.
        If pErrSuggestion = "" Then
            pErrSuggestion = "Please refer to installation documentation or help file<BR>"
            pErrSuggestion = pErrSuggestion + "You can also visit Knowledge Base for more details."
        End If

        '   2. Add that to the web page HTML
        lsHTML.Append("<style type=""text/css"">")
        lsHTML.Append("<!--")
        lsHTML.Append(".basix {")
        lsHTML.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        lsHTML.Append("font-size: 12px;")
        lsHTML.Append("}")
        lsHTML.Append(".header1 {")
        lsHTML.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
        lsHTML.Append("font-size: 12px;")
        lsHTML.Append("font-weight: bold;")
        lsHTML.Append("color: #000099;")
        lsHTML.Append("}")
        lsHTML.Append(".tlbbkground1 {")
        lsHTML.Append("background-color: #000099;")
        lsHTML.Append("}")
        lsHTML.Append("-->")
        lsHTML.Append("</style>")

        lsHTML.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
        lsHTML.Append("<tr bgcolor=""#eeeeee"">")
        lsHTML.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + HttpContext.Current.Request.ServerVariables("REMOTE_ADDR") + "</td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
        ' The user agent, the page URL and the query string go through HtmlEncode, so characters
        ' such as "<" from the request show up as text.
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")) + "</td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + HttpUtility.HtmlEncode(HttpContext.Current.Request.Url.AbsoluteUri) + "</td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Port</td>")
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + HttpContext.Current.Request.ServerVariables("SERVER_PORT") + "</td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Query String</td>")
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + HttpUtility.HtmlEncode(HttpContext.Current.Request.ServerVariables("QUERY_STRING")) + "</td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
        ' Now is joined with "&", so the time appears in the current culture's default date and
        ' time format.
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Now & " </td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Server OS</td>")
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE") + " </td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
        ' The details and the suggestion are written without encoding, so callers may pass markup,
        ' as the default suggestion does with <BR>.
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + pErrMessage + "</td>")
        lsHTML.Append("</tr>")
        lsHTML.Append("<tr>")
        lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Suggestions</td>")
        lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" + pErrSuggestion + "</td>")
        lsHTML.Append("</tr>")
        ' The link row is added only for a non-empty return page, and its label stays the same
        ' whatever the target is.
        If pReturnPage <> "" Then
            lsHTML.Append("<tr>")
            lsHTML.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Return Page</td>")
            lsHTML.Append("<td bgcolor=""#FFFFFF"" class=""basix""><a href=""" + pReturnPage + """>Go to Company File Options</a></td>")
            lsHTML.Append("</tr>")
        End If
        lsHTML.Append("</table>")
        gf_BuildHTMLErrMsg = lsHTML.ToString
    End Function


    ''' <summary>
    ''' Fills session values from the settings lookups, the Employee table and the vendor check, in
    ''' that order, so later pages can read them.
    ''' </summary>
    Public Sub gp_GetWebiSettings()
        Dim lcCmd As OleDbCommand
        Dim lsUserID As String
        Dim lsEmpRole As String

        '   Reset User's Settings
        lsUserID = UCase(HttpContext.Current.Session("gs_UserID"))
        gp_GetLastInvNum(HttpContext.Current.Session, -1)

        '   Get maximum limit
        HttpContext.Current.Session("MaximumRecords") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", HttpContext.Current.Session("MaximumRecords"))

        '   Get default activity
        HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC")
        HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK")
        HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL")
        HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP")

        '   For employeer role in view RSS feed
        lcCmd = New OleDbCommand()
        ' Session items are Objects, so the connection is bound late here, and the command runs on
        ' that shared connection.
        lcCmd.Connection = HttpContext.Current.Session("cnGlobal")
        ' "0" is stored before the query runs, so it remains the role whenever the lookup fails,
        ' finds no row or returns a blank value.
        HttpContext.Current.Session("EmployeeRole") = "0"
        Try
            lcCmd.CommandText = "SELECT EmpRole FROM Employee " +
                                "WHERE EmployeeID = ?;"
            ' OleDb binds parameters by position to the "?" markers, and appending "" turns a
            ' missing user ID into an empty string.
            lcCmd.Parameters.AddWithValue("EmployeeID", HttpContext.Current.Session("gs_UserID") & "")
            ' ExecuteScalar gives Nothing when there is no row, and appending "" turns that into
            ' "". Example: " " trims to blank and keeps "0", while "2" is stored as "2".
            lsEmpRole = lcCmd.ExecuteScalar & ""  'avoid setting null
            If lsEmpRole.Trim <> "" Then HttpContext.Current.Session("EmployeeRole") = lsEmpRole
        Catch
        End Try
        ' The empty Catch swallows every exception from the query, so this Dispose is always
        ' reached. Only the command is released; the shared connection is left as it was.
        lcCmd.Dispose()

        '   Implement support for Vendor logins
        HttpContext.Current.Session("gs_IsLoggedInUserVendor") = gf_IsLoggedInUserVendor()
    End Sub

End Module
