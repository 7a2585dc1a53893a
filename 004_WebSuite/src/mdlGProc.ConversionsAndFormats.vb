' Converts values between the forms users type, the forms the database stores and the forms the
' browser scripts expect, using the current culture, the public separator and decimal-place
' globals, and several Session keys. Hour:minute text and decimal hours are converted both ways
' through gs_DecimalSeperator, while gs_decChar, gs_decGroupSep and gs_decCurrSym drive the switch
' between local number text and "." number text. gp_SetCultureSessions stores the uppercased
' region name in Session("cultureSetting"), so it must run before gf_FormatPhoneNumber2 chooses a
' default mask or gp_AddGlobalClientVar emits that name. Masks are read from CustomLabel by
' gf_chkMask and wired to TextBox client events by gf_SetMaskAttributes. The two SQL builders turn
' one typed value into a literal, with empty input giving NULL and dates checked by
' lf_ValidateDateText before they are wrapped in delimiters.
Imports System.Data.OleDb
Imports System.data.sqlClient
Imports System.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.io
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Scripting.JavaScriptInfo
Imports System.Web.Scripting
Imports System.Text
Imports System.Globalization 'Added by bug-id 59649
Imports System.Configuration
Partial Public Module mdlGProc

    ''' <summary>
    ''' Read in this code only by gp_AddGlobalClientVar, which passes them to the browser inside
    ''' quotes, so scripts receive them as strings rather than numbers.
    ''' </summary>
    Public gs_DecimalPlacesForRates As Integer
    Public gs_DecimalPlacesForUnits As Integer
    Public gs_DecimalPlacesForAmounts As Integer
    ''' <summary>
    ''' Local decimal, group and currency characters used by gf_ConvertNumToUSDecimal and
    ''' gf_ConvertUSNumToGlobalDecimal, and emitted to client script; the number branches of the SQL
    ''' builders assume gs_decChar matches the current culture's separator, because CDec and CStr
    ''' parse and print with that culture.
    ''' </summary>
    Public gs_decChar As String
    Public gs_decGroupSep As String
    Public gs_decCurrSym As String
    ''' <summary>
    ''' Used only by the hour:minute and decimal-hours conversions, independent of gs_decChar.
    ''' </summary>
    Public gs_DecimalSeperator As String


#Region "FUNCTIONS"

    ''' <summary>
    ''' Returns the configured first day of the week as "1" (Sunday) to "7" (Saturday) and stores
    ''' the same text in Session("FirstDayOfWeek").
    ''' </summary>
    Public Function gf_ConvertWeekDayToNumber(ByVal WeekDay As String) As String
        Dim strWeekDay As String
        Dim strFirstDayOfWeek As String = ""
        Dim strDayNames As String()
        'Get the default First day of the week
        strFirstDayOfWeek = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")
        strDayNames = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
        If Trim(strFirstDayOfWeek) = "" Then strFirstDayOfWeek = strDayNames(0)
        ' Comparison is case-insensitive against the current culture's day names; for example
        ' "monday" under an English culture matches DayNames(1) and gives "2", while a name from
        ' another language matches nothing and falls to "1".
        Select Case strFirstDayOfWeek.ToLower
            Case strDayNames(1).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "2"
                strWeekDay = "2"
            Case strDayNames(2).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "3"
                strWeekDay = "3"
            Case strDayNames(3).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "4"
                strWeekDay = "4"
            Case strDayNames(4).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "5"
                strWeekDay = "5"
            Case strDayNames(5).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "6"
                strWeekDay = "6"
            Case strDayNames(6).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "7"
                strWeekDay = "7"
            Case Else
                HttpContext.Current.Session("FirstDayOfWeek") = "1"
                strWeekDay = "1"
        End Select

        Return strWeekDay
    End Function

    'produces corresponding Decimal value for entered time value
    Public Function gf_ConvertTimeInToDecimal(ByVal strHours As String, Optional ByVal pDecimalPlaces As Short = 2) As Decimal
        ' Appending "00" makes sure two characters always follow the colon, so "7:" reads as 7:00
        ' and "7:5" reads as minutes "50".
        If strHours.Contains(":") Then
            strHours = strHours & "00"
        End If

        Try
            ' Empty input fails this test and the function ends returning 0; input without a colon
            ' passes, but the Substring calls below then throw, so it also returns 0 through the
            ' Catch.
            If strHours.Length - strHours.IndexOf(":") > 1 Then

                ' Minutes become hundredths of an hour scaled by pDecimalPlaces; for "7:45" with 2
                ' places, 45/60 = 0.75, times 100 gives 75.
                Dim img_intDecimal As Long = CLng(((CDbl(strHours.Substring(strHours.IndexOf(":") + 1, 2)) / 60) * (10 ^ pDecimalPlaces)))
                Dim strDecimal As String = img_intDecimal

                ' Small values need leading zeros to keep their place, so "7:05" gives 5/60*100 =
                ' 8.33, CLng gives 8, and it is padded to "08" to produce 7.08 and not 7.8.
                If strDecimal.Trim.Length < pDecimalPlaces Then
                    strDecimal = strDecimal.PadLeft(pDecimalPlaces, "0")

                End If

                ' When rounding reaches 10^places, the leading digit is carried into the hours;
                ' "7:60" gives 100, the text becomes "7.00", and adding the carry of 1 converts it
                ' numerically to 8.
                If CDbl(strDecimal) > 10 ^ pDecimalPlaces - 1 Then
                    'Added by bug-id 59649
                    Dim strcarry As String
                    strcarry = strDecimal.Substring(0, 1)
                    strDecimal = strDecimal.Substring(1)
                    strDecimal = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & strDecimal
                    strDecimal = strDecimal + Int(strcarry)
                    'End Of bug-id 59649
                Else
                    strDecimal = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & strDecimal
                End If

                If strDecimal.Contains(":") Then strDecimal = strDecimal.Substring(0, strDecimal.IndexOf(":"))
                ' CDec parses with the current culture, so gs_DecimalSeperator must be that
                ' culture's decimal separator or the result is wrong or an error returns 0.
                Return CDec(strDecimal)

            End If
        Catch ex As Exception
            ' Any parse or Substring failure makes the result 0 rather than an exception.
            Return 0
        Finally
        End Try

    End Function


    'produces corresponding time value for entered decimal value
    Public Function gf_ConvertDecimalInToTime(ByVal strDecimal As String) As String

        Dim strTime As String = Nothing

        ' Padding with "00" makes sure two fraction digits exist, so "7.5" is read as fraction
        ' "50".
        If strDecimal.Contains(gs_DecimalSeperator) Then
            strDecimal = strDecimal & "00"
        End If

        Try
            ' Empty input skips to the Nothing return; input without a separator throws in the
            ' Substring calls and also returns Nothing.
            If strDecimal.Length - strDecimal.IndexOf(gs_DecimalSeperator) > 1 Then
                ' Two fraction digits are treated as hundredths of an hour; "7.75" gives 0.75*60 =
                ' 45 minutes, and "7.99" gives 59.4, which rounds to 59.
                Dim decHours As Double = (CDbl(strDecimal.Substring(strDecimal.IndexOf(gs_DecimalSeperator) + 1, 2)) / 100) * 60
                Dim strcarry As String
                strTime = decHours

                If strTime.Trim.Length = 1 Then
                    strTime = "0" & strTime

                End If
                If CDbl(strTime) > 99 Then
                    strcarry = strTime.Substring(0, 1)
                    strTime = strTime.Substring(1)
                    strTime = Math.Round(CDbl(strTime), 0).ToString
                    If strTime.Length <= 1 Then
                        strTime = "0" & strTime
                    End If
                    strTime = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) & ":" & strTime
                    strTime = strTime + Int(strcarry)
                Else
                    ' Minutes are rounded and padded to two digits, so "7.05" gives 3 minutes and
                    ' the result "7:03".
                    strTime = Math.Round(CDbl(strTime), 0).ToString
                    If strTime.Length <= 1 Then
                        strTime = "0" & strTime
                    End If
                    strTime = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) & ":" & strTime
                End If

                If strTime.Contains(gs_DecimalSeperator) Then strTime = strTime.Substring(0, strTime.IndexOf(gs_DecimalSeperator))
                Return strTime

            End If

            Return Nothing

        Catch ex As Exception
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Inserts or updates the settings row for a module and employee, returning 0 on success or 1
    ''' with the message and stack trace in pStrErrMsg.
    ''' </summary>
    Public Function gf_setSecuritySettings( _
        ByVal pModuleID As Integer, _
        ByVal pEmpID As String, _
        ByVal pStrSettings As String, _
        ByRef pStrErrMsg As String) As Integer
        'Inserts or Updates Security Settings for a Module 

        Dim lngRetCode As Integer 'Holds the Return Value
        Dim cmdGlobal As OleDbCommand = Nothing 'Holds the Command Object
        Dim drGlobal As OleDbDataReader = Nothing 'Holds the Data Reader Object

        Dim strSqlSelect As String = "" 'Holds the Select SQL
        Dim strSqlInsert As String = "" 'Holds the Insert SQL
        Dim strSqlUpdate As String = "" 'Holds the Update SQL

        gp_cnGlobal(True) 'Function to create the Global Connection

        If pEmpID Is Nothing Then pEmpID = ""
        ' Stored settings always end with "|", so adding one here keeps callers from having to.
        If Not pStrSettings.EndsWith("|") Then pStrSettings = pStrSettings & "|"

        ' The module ID is an Integer and can be concatenated directly, while the employee ID goes
        ' through a parameter.
        strSqlSelect = "SELECT * FROM SecurityTable WHERE ModuleID="
        strSqlSelect &= pModuleID
        strSqlSelect &= " AND EmployeeId=?"

        'Insert SQL
        strSqlInsert = "INSERT INTO "
        strSqlInsert &= "SecurityTable(ModuleID,EmployeeID,Settings,LastUpdated) VALUES("
        strSqlInsert &= pModuleID & ","
        strSqlInsert &= "?,"
        strSqlInsert &= "?"
        Try
            ' A missing Session("gs_DataProvider") makes ToString throw, which is caught below and
            ' returns 1; "SQL" gets a quoted ISO text date and every other provider gets the
            ' number from gf_GetDecimalDate, both taken from the current UTC time.
            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strSqlInsert &= ",'" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                strSqlInsert &= "," & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            strSqlInsert &= ")"
        Catch ex As Exception
            pStrErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
            Return 1
        End Try
        'Update SQL

        strSqlUpdate = "UPDATE SecurityTable SET Settings="
        Try
            strSqlUpdate &= "?"

            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strSqlUpdate &= ",LastUpdated = '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)) & "'"
            Else
                strSqlUpdate &= ",LastUpdated = " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now))
            End If
            strSqlUpdate &= " WHERE EmployeeId="
        Catch ex As Exception
            pStrErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
            Return 1
        End Try
        strSqlUpdate &= "? AND ModuleID="
        strSqlUpdate &= pModuleID & ""

        Try
            ' The command reuses the Session connection; that connection is set up earlier by
            ' gp_cnGlobal(True).
            cmdGlobal = New OleDbCommand(strSqlSelect, HttpContext.Current.Session("cnGlobal"))
            cmdGlobal.Parameters.AddWithValue("@EmployeeId", pEmpID)
            drGlobal = cmdGlobal.ExecuteReader

            ' The reader is closed before the command is run again, because the connection cannot
            ' run a second command while this reader is open.
            If drGlobal.Read Then 'Check if the record exists
                drGlobal.Close()
                cmdGlobal.CommandText = strSqlUpdate
                ' OleDb binds "?" placeholders by position and ignores parameter names, so the
                ' order of AddWithValue must follow the SQL: Settings then EmployeeId for the
                ' update, EmployeeID then Settings for the insert.
                cmdGlobal.Parameters.Clear()
                cmdGlobal.Parameters.AddWithValue("@Settings", pStrSettings)
                cmdGlobal.Parameters.AddWithValue("@EmployeeId", pEmpID)
                Try
                    cmdGlobal.ExecuteNonQuery()
                    lngRetCode = 0
                Catch ex As Exception
                    lngRetCode = 1
                    pStrErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
                End Try
            Else 'Insert the record
                drGlobal.Close()
                cmdGlobal.CommandText = strSqlInsert
                cmdGlobal.Parameters.Clear()
                cmdGlobal.Parameters.AddWithValue("@EmployeeId", pEmpID)
                cmdGlobal.Parameters.AddWithValue("@Settings", pStrSettings)
                Try
                    cmdGlobal.ExecuteNonQuery()
                    lngRetCode = 0
                Catch ex As Exception
                    lngRetCode = 1
                    pStrErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
                End Try
            End If

            cmdGlobal = Nothing
        Catch ex As Exception
            pStrErrMsg = ex.Message & vbCrLf & "(" & ex.StackTrace & ")" & vbCrLf
            lngRetCode = 1
        Finally
            If Not drGlobal Is Nothing Then drGlobal.Close()
            If Not cmdGlobal Is Nothing Then cmdGlobal.Dispose()
        End Try
        gf_setSecuritySettings = lngRetCode
    End Function

    ''' <summary>
    ''' Formats raw characters through a mask in which "(", ")", "-", "." and space are copied as
    ''' they are and every other mask character takes the next input character.
    ''' </summary>
    Public Function gf_FormatPhoneNumber2(ByVal pStrPhoneNumber As String, _
                             ByVal formatpassed As String, _
                             Optional ByVal pType As String = "Phone") As String
        On Error Resume Next
        'Parameters 
        'pType is to identify the type of masks . default is Phone 
        'other options ZIP and SSN

        Dim lngLoopCnt As Integer 'Generic Counter

        Dim pStrFormattedPhoneNo As String 'Formatted Phone Number

        Dim ilngCount As Integer

        Dim iintMod As Double = 0

        Dim lngStringCnt As Integer

        Dim pStrInformat As String



        Dim pStrZip As String
        Dim pStrPhone As String
        Dim pStrSsn As String
        ' With no mask given, a default is chosen from the uppercased region display name set by
        ' gp_SetCultureSessions and from pType (PHONE, ZIP or SSN, in any case); any other pType
        ' leaves the mask empty and the result "".
        If formatpassed = "" Then
            Select Case HttpContext.Current.Session("cultureSetting")
                Case "UNITED STATES"
                    pStrZip = "99999-9999"
                    pStrPhone = "(999) 999-9999"
                    pStrSsn = "999-99-9999"
                Case "AUSTRALIA"
                    pStrZip = "&&&-9999"
                    pStrPhone = "99-9999-9999"
                    pStrSsn = "999-99-9999"
                Case "CANADA"
                    pStrZip = "&&&-&&&"
                    pStrPhone = "999-999-9999"
                    pStrSsn = "999-99-9999"
                Case "UNITED KINGDOM"
                    pStrZip = "&&&&&&&&&"
                    pStrPhone = "9999 999999"
                    pStrSsn = "999-99-9999"
                Case "NEW ZEALAND"
                    pStrZip = "&&&&&&&&&"
                    pStrPhone = "99-9-999-9999"
                    pStrSsn = "999-99-9999"
                Case "NETHERLANDS"
                    pStrZip = "&&&&-&&-&&&"
                    pStrPhone = "9999 999999"
                    pStrSsn = "999-99-9999"
                Case Else
                    pStrZip = "&&&&&&"
                    pStrPhone = "999-999-9999"
                    pStrSsn = "999-99-9999"
            End Select
            Select Case pType.ToUpper
                Case "PHONE"
                    formatpassed = pStrPhone
                Case "ZIP"
                    formatpassed = pStrZip
                Case "SSN"
                    formatpassed = pStrSsn
            End Select


        End If

        ' Null or empty input comes back unchanged.
        If pStrPhoneNumber Is Nothing Or pStrPhoneNumber = "" Then
            Return pStrPhoneNumber
        End If

        pStrInformat = pStrPhoneNumber

        pStrFormattedPhoneNo = ""
        lngStringCnt = 0

        ' With mask "(999) 999-9999", input "5551234567" gives "(555) 123-4567"; extra input past
        ' the end of the mask is dropped, and input that already has separators puts them into
        ' digit slots.
        For lngLoopCnt = 0 To formatpassed.Length - 1
            'Check if there are no more input numbers
            'If yes then exit the loop
            If lngStringCnt = pStrInformat.Length Then

                If pStrFormattedPhoneNo.IndexOf("(") > -1 And pStrFormattedPhoneNo.IndexOf(")") = -1 Then
                    pStrFormattedPhoneNo += ")"
                End If

                gf_FormatPhoneNumber2 = pStrFormattedPhoneNo
                Exit Function
            End If

            'Check format character
            Select Case formatpassed.Substring(lngLoopCnt, 1)
                Case "("
                    'Append it to the output
                    pStrFormattedPhoneNo = pStrFormattedPhoneNo & "("

                Case ")"
                    'Append it to the output
                    pStrFormattedPhoneNo = pStrFormattedPhoneNo & ")"

                Case "-"
                    'Append it to the output
                    pStrFormattedPhoneNo = pStrFormattedPhoneNo & "-"

                Case "."
                    'Append it to the output
                    pStrFormattedPhoneNo = pStrFormattedPhoneNo & "."

                Case " "
                    'Append it to the output
                    pStrFormattedPhoneNo = pStrFormattedPhoneNo & " "

                Case Else
                    pStrFormattedPhoneNo &= pStrInformat(lngStringCnt)
                    lngStringCnt = lngStringCnt + 1
            End Select
        Next

        gf_FormatPhoneNumber2 = pStrFormattedPhoneNo
    End Function 'gf_FormatPhoneNumber2

    ''' <summary>
    ''' Adds client-side keypress filtering and an onblur mask formatter to a TextBox, returning
    ''' False without changes when the mask is empty or Nothing.
    ''' </summary>
    Public Function gf_SetMaskAttributes(ByVal Cntrl As TextBox, ByVal MskFormate As String) As Boolean
        Dim MaskType As String = ""
        If MskFormate = "" Or IsNothing(MskFormate) = True Then
        Else

            ' The checks run in order and later ones overwrite earlier ones, so "&" wins over "?"
            ' and "?" wins over "9"; for example "&&&-9999" gets the alphanumeric filter.
            If MskFormate.Contains("9") Then
                MaskType = "9"
            End If
            If MskFormate.Contains("?") Then
                MaskType = "?"
            End If
            If MskFormate.Contains("&") Then
                MaskType = "&"
            End If

            Select Case MaskType
                Case "9"
                    Cntrl.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event);")
                Case "?"
                    Cntrl.Attributes.Add("onkeypress", "javascript:return AphabetsOnly(event);")
                Case "&"
                    Cntrl.Attributes.Add("onkeypress", "javascript:return AlphaNumericPhoneOnly(event);")
            End Select
            ' The onblur handler is added even when no mask character matched, and MaskType is
            ' then passed as ''.
            Cntrl.Attributes.Add("onblur", "javascript:return dFilter (event, this, '" & MskFormate & "','" & MaskType & "');")
            ' MaxLength equals the trimmed mask length, literals included, so "(999) 999-9999"
            ' allows 14 characters.
            Cntrl.MaxLength = MskFormate.Trim.ToString.Length
            Return True
        End If
        Return False
    End Function 'gf_SetMaskAttributes

    ''' <summary>
    ''' Returns the cFieldMask stored in CustomLabel for a table and field name, or "" when there is
    ''' no row, the value is null or the query fails.
    ''' </summary>
    Public Function gf_chkMask(ByVal ModName As String, ByVal MskFld As String) As String
        Dim cmdTemp As OleDbCommand
        Dim drTemp As OleDbDataReader = Nothing
        cmdTemp = Nothing
        Dim strSQL As String = ""
        Dim strLoc As String = ""
        Try
            strSQL = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = ?  and cFieldName=?"
            cmdTemp = New OleDbCommand(strSQL, HttpContext.Current.Session("cnGlobal"))
            cmdTemp.Parameters.AddWithValue("@cTableName", If(ModName, ""))
            cmdTemp.Parameters.AddWithValue("@cFieldName", If(MskFld, ""))
            drTemp = cmdTemp.ExecuteReader
            If drTemp.HasRows Then
                ' With several matching rows the last one read wins; appending "" turns a database
                ' null into an empty string.
                While drTemp.Read
                    strLoc = drTemp("cFieldMask") & ""
                End While
            Else
                strLoc = ""
            End If

        Catch ex As Exception
        Finally
            If Not drTemp Is Nothing Then
                drTemp.Close()
                drTemp = Nothing
            End If
            If Not cmdTemp Is Nothing Then
                cmdTemp.Dispose()
                cmdTemp = Nothing
            End If
            ' Setting the result in Finally means the function returns strLoc even when the query
            ' throws.
            gf_chkMask = strLoc
        End Try
    End Function


    'To overcome some locations
    'where this culture name is not coming
    Public Sub gp_SetCultureSessions()
        'Adding Culture name 
        HttpContext.Current.Session("cultureSetting") = System.Globalization.RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper

        'Adding decimal seperator
        HttpContext.Current.Session("currencyDecimalSeparator") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString

        'Adding Currency Symbol
        HttpContext.Current.Session("CurrencySymbol") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol.ToString
        HttpContext.Current.Session("CurrencyGroupSeparator") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString

        'Adding the Currency format
        HttpContext.Current.Session("CurrencyFormat") = ""
        HttpContext.Current.Session("NumberFormat") = ""
        ' NumberFormat becomes "0", the decimal separator, then one zero per currency decimal
        ' digit; for a culture with "." and 2 digits this is "0.00", and CurrencyFormat becomes
        ' the symbol in front of it, such as "$0.00".
        HttpContext.Current.Session("NumberFormat") = "0" & HttpContext.Current.Session("currencyDecimalSeparator")

        Dim lngLoopCnt As Short 'Generic counters
        For lngLoopCnt = 0 To System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits - 1
            HttpContext.Current.Session("NumberFormat") = HttpContext.Current.Session("NumberFormat") & "0"
        Next
        HttpContext.Current.Session("CurrencyFormat") = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & HttpContext.Current.Session("NumberFormat")

        'Added the datetime format
        HttpContext.Current.Session("ShortDateTimePattern") = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern

    End Sub
    ''' <summary>
    ''' Writes the separator and decimal-place globals and the culture name into a script block as
    ''' quoted JavaScript variables for client-side formatting.
    ''' </summary>
    Public Sub gp_AddGlobalClientVar(ByVal objPage As System.web.ui.page)
        Dim sb As New System.text.StringBuilder

        sb.Append("<script type='text/javascript'> " & vbCrLf)
        sb.AppendFormat("var decChar = '{0}';" & vbCrLf, gs_decChar)
        sb.AppendFormat("var decGroupSep = '{0}';" & vbCrLf, gs_decGroupSep)
        sb.AppendFormat("var decCurrSym = '{0}';" & vbCrLf, gs_decCurrSym)
        sb.AppendFormat("var jsg_decPlacesRates = '{0}';" & vbCrLf, gs_DecimalPlacesForRates)
        sb.AppendFormat("var jsg_decPlacesUnits = '{0}';" & vbCrLf, gs_DecimalPlacesForUnits)
        sb.AppendFormat("var jsg_decPlacesAmount = '{0}';" & vbCrLf, gs_DecimalPlacesForAmounts)
        sb.AppendFormat("var gi_fromYear = '{0}';" & vbCrLf, "1970") 'Calendar Micro-Suite
        sb.AppendFormat("var gs_CurrentCultureName = '{0}';" & vbCrLf, HttpContext.Current.Session("cultureSetting"))
        sb.Append("</script>" & vbCrLf)
        ' Registration uses the page type and a fixed key, so calling this more than once for the
        ' same page emits the block only once.
        objPage.ClientScript.RegisterClientScriptBlock(objPage.GetType, "gf_ConvertNumToUSDecimal", sb.ToString)
    End Sub
    ''' <summary>
    ''' Turns local number text into "." form by removing the currency symbol and group separator
    ''' before replacing the decimal character, so a "." group separator is removed first; with "€",
    ''' "." and ",", "€1.234,50" becomes "1234.50".
    ''' </summary>
    Public Function gf_ConvertNumToUSDecimal(ByVal objNumValue As String) As String
        'Function used to convert decimal to US Culture setting
        If objNumValue = "" Then
            gf_ConvertNumToUSDecimal = ""
        Else
            gf_ConvertNumToUSDecimal = objNumValue.Replace(gs_decCurrSym, "").Replace(gs_decGroupSep, "").Replace(gs_decChar, ".")
        End If
    End Function
    ''' <summary>
    ''' Only the decimal point is replaced and no grouping is added, so "1234.50" becomes "1234,50"
    ''' when gs_decChar is ",".
    ''' </summary>
    Public Function gf_ConvertUSNumToGlobalDecimal(ByVal objNumValue As String) As String
        'Function used to convert decimal to Global Culture setting
        If objNumValue = "" Then
            gf_ConvertUSNumToGlobalDecimal = ""
        Else
            gf_ConvertUSNumToGlobalDecimal = objNumValue.Replace(".", gs_decChar)
        End If
    End Function

#End Region

    ''' <summary>
    ''' Throws the same error VB gives for a failed date conversion when the text contains a quote
    ''' or "#", which would break the delimiters the callers add, or when it parses in neither the
    ''' current nor the invariant culture; otherwise it returns the text unchanged.
    ''' </summary>
    Private Function lf_ValidateDateText(ByVal pValue As String) As String
        Dim dtValue As Date
        If pValue.IndexOf("'"c) >= 0 OrElse pValue.IndexOf("#"c) >= 0 OrElse _
            (Not Date.TryParse(pValue, CultureInfo.CurrentCulture, DateTimeStyles.None, dtValue) AndAlso _
             Not Date.TryParse(pValue, CultureInfo.InvariantCulture, DateTimeStyles.None, dtValue)) Then
            Throw New InvalidCastException("Conversion from string """ & pValue & """ to type 'Date' is not valid.")
        End If
        Return pValue
    End Function

    ''' <summary>
    ''' Builds "field = literal" for an UPDATE; pDataType is matched case-insensitively, but
    ''' pDataProvider must be exactly "JET" for the JET forms, and any other value gets quoted
    ''' forms.
    ''' </summary>
    Public Function gf_AppendSQLUpdateString(ByVal pFieldName As String, ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET") As String

        Dim pstrReturn As String = ""
        Dim pstrFormattedValue As String = ""


        pstrFormattedValue = pValue

        Select Case pDataType.ToLower

            Case "guid"

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                ElseIf pDataProvider = "JET" Then
                    ' Guid.Parse is used only to reject malformed text by throwing; its result is
                    ' discarded and the original text is wrapped.
                    Guid.Parse(pstrFormattedValue)
                    pstrFormattedValue = "{guid {" & pstrFormattedValue & "}}"
                Else
                    Guid.Parse(pstrFormattedValue)
                    pstrFormattedValue = "'{" & pstrFormattedValue & "}'"
                End If


            Case "number" 'Allows the user to enter the negative sign also

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else

                    Dim strVal As String = ""
                    ' The value goes from "." form to local form, through CDec and CStr in the
                    ' current culture, and back, which also normalizes it; with "." as separator,
                    ' ("Qty","12.50","Number") gives "Qty = 12.5", while text CDec cannot read
                    ' throws here.
                    strVal = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(pstrFormattedValue)))

                    If IsNumeric(strVal) Then
                        strVal = gf_ConvertNumToUSDecimal(strVal)
                        pstrFormattedValue = "" & strVal & ""
                    Else
                        pstrFormattedValue = ""
                        ' In this branch the bare empty string is returned, without the field
                        ' name.
                        Return pstrFormattedValue
                    End If
                End If
            Case "currency"
                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else
                    ' Parsing uses the current culture but output is invariant with two decimals;
                    ' 0.5 gives ".50" because "#" prints no leading zero.
                    pstrFormattedValue = CDec(pstrFormattedValue).ToString("#.00", CultureInfo.InvariantCulture)
                End If

            Case "date"

                ' For a field named lastupdated, in any case, the given value is replaced by
                ' MakeUSDATE of the current UTC time before the empty check, so even an empty
                ' value gets a timestamp.
                If pFieldName.ToLower = "lastupdated" Then
                    pstrFormattedValue = MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)
                End If

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else
                    pstrFormattedValue = lf_ValidateDateText(pstrFormattedValue)
                    If pDataProvider = "JET" Then
                        pstrFormattedValue = "#" & pstrFormattedValue & "#"
                    Else
                        pstrFormattedValue = "'" & pstrFormattedValue & "'"
                    End If
                End If

            Case Else

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else
                    ' Text goes through gf_CleanString before it is put inside single quotes.
                    pstrFormattedValue = gf_CleanString(pstrFormattedValue)
                    pstrFormattedValue = "'" & pstrFormattedValue & "'"
                End If


        End Select
        pstrFormattedValue = pFieldName & " = " & pstrFormattedValue
        pstrReturn = pstrFormattedValue
        Return pstrReturn

    End Function

    ''' <summary>
    ''' Same conversions as gf_AppendSQLUpdateString but returns only the literal for a VALUES list,
    ''' has no lastupdated rule and accepts "date2".
    ''' </summary>
    Public Function gf_AppendSQLInsertString(ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET") As String

        Dim pstrReturn As String = ""
        Dim pstrFormattedValue As String = ""


        pstrFormattedValue = pValue

        Select Case pDataType.ToLower

            Case "guid"

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                ElseIf pDataProvider = "JET" Then
                    Guid.Parse(pstrFormattedValue)
                    pstrFormattedValue = "{guid {" & pstrFormattedValue & "}}"
                Else
                    Guid.Parse(pstrFormattedValue)
                    pstrFormattedValue = "'{" & pstrFormattedValue & "}'"
                End If


            Case "number" 'Allows the user to enter the negative sign also

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else

                    Dim strVal As String = ""
                    strVal = CStr(CDec(gf_ConvertUSNumToGlobalDecimal(pstrFormattedValue)))

                    If IsNumeric(strVal) Then
                        strVal = gf_ConvertNumToUSDecimal(strVal)
                        pstrFormattedValue = "" & strVal & ""
                    Else
                        ' A value that fails the numeric check becomes "" and is still returned,
                        ' unlike the update builder, which returns at that point.
                        pstrFormattedValue = ""
                    End If
                End If

            Case "currency"
                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else
                    pstrFormattedValue = CDec(pstrFormattedValue).ToString("#.00", CultureInfo.InvariantCulture)
                End If

            Case "date", "date2"

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else

                    If pDataType.ToLower = "date2" Then
                        ' For "date2" the text is parsed as a local date in the current culture,
                        ' converted to UTC, and turned back into text in the current culture
                        ' before validation.
                        pstrFormattedValue = System.TimeZone.CurrentTimeZone.ToUniversalTime(CType(pstrFormattedValue, Date))
                    End If

                    pstrFormattedValue = lf_ValidateDateText(pstrFormattedValue)

                    If pDataProvider = "JET" Then
                        pstrFormattedValue = "#" & pstrFormattedValue & "#"
                    Else
                        pstrFormattedValue = "'" & pstrFormattedValue & "'"
                    End If
                End If


            Case Else

                If pstrFormattedValue = "" Then
                    pstrFormattedValue = "NULL"
                Else
                    pstrFormattedValue = gf_CleanString(pstrFormattedValue)
                    pstrFormattedValue = "'" & pstrFormattedValue & "'"
                End If

        End Select

        pstrReturn = pstrFormattedValue
        Return pstrReturn

    End Function

End Module
