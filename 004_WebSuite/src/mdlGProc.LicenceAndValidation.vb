' Checks licensing and logins for a web session, and adds two helpers: a project's
' spent-versus-full contract amount and a unique-ID generator. gf_IsLicencedCopy loads the company
' row into session and then calls gf_IsRegistered. That call decides between registered,
' evaluating and expired, and sets Session("InEvalMode"). Next comes gf_LicKeyCheck70, which reads
' that flag and copies product flavor, code and paid-user count from TimeLockRegLic into session.
' gf_IsWebUser reads InEvalMode and the ProdCode written by gf_LicKeyCheck70, so it has to run
' after that check. gf_IsValidBQPassword resolves a login to an EmployeeID in
' Session("gs_UserID"), and most queries here use the OleDb connection in Session("cnGlobal").
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime

Imports Jayrock.Json
Imports System.Web
Imports System.Web.UI

Imports System.Math

Imports CrystalDecisions.CrystalReports.Engine

Partial Public Module mdlGProc

    ''' <summary>
    ''' Module-level, so one value is shared by every session in the application; gf_LicKeyCheck70
    ''' rebuilds it as an HTML notice naming the product flavor each time it runs.
    ''' </summary>
    Public gs_ProdFlavorPermissionMessage As String

    ''' <summary>
    ''' Fills pAmountSpent and pFullAmount for one project from time entries and expense logs. Time
    ''' counts hours × bill rate plus its three tax percents, leaving out extra work.
    ''' pExpPartOfContractAmt picks how expenses count toward the full amount, and
    ''' pEvaluateTEELBillableOnly limits the spent amount to billable time and billable expenses.
    ''' </summary>
    Public Sub gp_ContractAmountSpent(ByVal pProjectID As String, ByVal pEvaluateTEELBillableOnly As Boolean, _
                                    ByVal pExpPartOfContractAmt As Boolean, _
                                      ByRef pAmountSpent As Double, ByRef pFullAmount As Double)


        Dim ls_Sql As String = ""
        Dim ls_Result As String = ""
        ' Quotes are doubled so the project ID can sit inside the single-quoted literals of every
        ' query below.
        Dim ls_ProjectID As String = Replace(pProjectID, "'", "''")


        ' Both outputs start at 0, so an empty query result leaves them at zero rather than at the
        ' caller's values.
        pAmountSpent = 0
        pFullAmount = 0

        If pExpPartOfContractAmt = False Then

            If Not pEvaluateTEELBillableOnly Then

                ' UNION ALL keeps both subtotals even when they are equal, where plain UNION would
                ' drop one. Example: 10 hours at 100 with taxes 5, 0 and 0 gives 1000 + 1000 ×
                ' 5/100 = 1050; expenses here count at plain cost × units.
                ls_Sql = "SELECT SUM(Amount) AS AmountSpent" & _
                            " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount" & _
                            " FROM TimeEntry Where TEXtraWork=0 AND ProjectID='" & ls_ProjectID & "'" & _
                            " UNION ALL" & _
                            " SELECT SUM(ELCost*ELUnits) as Amount" & _
                            " FROM ExpenseLog" & _
                           " WHERE ELXtra=0 AND ProjectID='" & ls_ProjectID & "') AS Q1;"

                ls_Result = gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                If ls_Result <> "" Then
                    pFullAmount = CDbl(ls_Result)
                    pAmountSpent = CDbl(ls_Result)
                End If

            Else

                ' Gives the same total as the branch above for the full amount; the spent amount
                ' comes from the next query.
                ls_Sql = "SELECT SUM(Amount) AS AmountSpent" & _
                            " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount" & _
                            " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & ls_ProjectID & "'" & _
                            " UNION ALL" & _
                            " SELECT SUM(ELCost*ELUnits) as Amount" & _
                            " FROM ExpenseLog" & _
                           " WHERE ELXtra=0 AND ProjectID='" & ls_ProjectID & "') AS Q1;"

                ls_Result = gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                If ls_Result <> "" Then
                    pFullAmount = CDbl(ls_Result)
                End If

                ' Spent covers only billable time (TEBill = -1) and billable, non-extra expenses
                ' with markup and taxes. Example: cost 50 × 2 units with 10 markup and 5 tax gives
                ' 100 × 1.1 × 1.05 = 115.5.
                ls_Sql = "SELECT SUM(Amount) AS EvalAmount" & _
                            " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount" & _
                            " FROM TimeEntry WHERE TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & ls_ProjectID & "'" & _
                            " UNION ALL" & _
                            " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount" & _
                            " FROM ExpenseLog" & _
                           " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "') AS Q1;"

                ls_Result = gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                If ls_Result <> "" Then
                    pAmountSpent = CDbl(ls_Result)
                End If
            End If

        Else

            If Not pEvaluateTEELBillableOnly Then

                ' Here expenses count in two parts: non-billable ones at plain cost, with no
                ' ELXtra filter, and billable non-extra ones marked up and taxed as in the
                ' evaluation queries.
                ls_Sql = "SELECT SUM(Amount) AS AmountSpent" & _
                            " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount" & _
                            " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & ls_ProjectID & "'" & _
                            " UNION ALL" & _
                            " SELECT SUM(ELCost*ELUnits)  as Amount" & _
                            " FROM ExpenseLog" & _
                            " Where ELBillable=0 AND ProjectID='" & ls_ProjectID & "'" & _
                            " UNION ALL" & _
                            " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount" & _
                            " From ExpenseLog" & _
                           " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "') AS Q1;"

                ls_Result = gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                If ls_Result <> "" Then
                    pFullAmount = CDbl(ls_Result)
                    pAmountSpent = CDbl(ls_Result)
                End If
            Else
                ' The full amount uses the same three-part sum as the branch above; the query
                ' after it sets the spent amount to the billable-only figure.
                ls_Sql = "SELECT SUM(Amount) AS AmountSpent" & _
                           " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount" & _
                           " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & ls_ProjectID & "'" & _
                           " UNION ALL" & _
                           " SELECT SUM(ELCost*ELUnits)  as Amount" & _
                           " FROM ExpenseLog" & _
                           " WHERE ELBillable=0 AND ProjectID='" & ls_ProjectID & "'" & _
                           " UNION ALL" & _
                           " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount" & _
                           " FROM ExpenseLog" & _
                          " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "') AS Q1;"

                ls_Result = gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                If ls_Result <> "" Then
                    pFullAmount = CDbl(ls_Result)
                End If

                ' This query matches the billable-only query of the other branch, so the spent
                ' figure does not depend on pExpPartOfContractAmt.
                ls_Sql = "SELECT SUM(Amount) AS EvalAmount" & _
                            " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount" & _
                            " FROM TimeEntry Where TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & ls_ProjectID & "'" & _
                            " UNION ALL" & _
                            " SELECT SUM((ELCost*ELUnits) * (1+ (ELMarkup/100)) * ((1+ (ELTax1+ELTax2+ELTax3)/100)))  as Amount" & _
                            " FROM ExpenseLog Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & ls_ProjectID & "'" & _
                                                ") AS Q1;"

                ls_Result = gf_ExecuteQueryScalar(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                If ls_Result <> "" Then
                    pAmountSpent = CDbl(ls_Result)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the company row has a name, gf_IsRegistered succeeds and
    ''' gf_LicKeyCheck70 returns True; RtnEvalMsg and RtnStatusMsg carry the text to show on
    ''' failure.
    ''' </summary>
    Public Function gf_IsLicencedCopy(ByRef RtnEvalMsg As String, ByRef RtnStatusMsg As String) As Boolean
        Dim lErrNum As Short = -1
        Dim lSQL As String
        Dim lCmd As OleDbCommand
        Dim lDR As OleDbDataReader

        gp_cnGlobal(True)
        lSQL = "SELECT CoName, COAddress, COAddress2, COCity, COState, COZip,CoPhone,CoFax FROM Company;"

        lCmd = New OleDb.OleDbCommand(lSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        lCmd.CommandText = lSQL

        ' SingleRow reads just the first company row; any others are ignored.
        lDR = lCmd.ExecuteReader(CommandBehavior.SingleRow)

        Try
            If lDR.Read Then
                'Grab the company info from the stored settings
                'Assume that there is one company record
                If lDR.Item("CoName").ToString.Trim = "" Then
                    gf_IsLicencedCopy = False
                    ' A blank name stops validation because the name is what gf_IsRegistered and
                    ' gf_LicKeyCheck70 pass to the registration and licence checks.
                    RtnStatusMsg = "The Company Name in your database is blank. Please enter your company name in BillQuick application."

                    gf_IsLicencedCopy = False
                    Exit Function
                Else

                    ' gs_CoName is read by gf_IsRegistered and gf_LicKeyCheck70 below, so these
                    ' session values must be set before those calls.
                    HttpContext.Current.Session.Item("gs_CoName") = lDR.Item("CoName").ToString.Trim
                    HttpContext.Current.Session.Item("gs_CoAddress") = lDR.Item("CoAddress").ToString.Trim
                    HttpContext.Current.Session.Item("gs_CoAddress2") = lDR.Item("CoAddress2").ToString.Trim
                    HttpContext.Current.Session.Item("gs_CoCity") = lDR.Item("CoCity").ToString.Trim
                    HttpContext.Current.Session.Item("gs_CoState") = lDR.Item("CoState").ToString.Trim
                    HttpContext.Current.Session.Item("gs_CoZip") = lDR.Item("CoZip").ToString.Trim
                    HttpContext.Current.Session.Item("gs_CoPhone") = lDR.Item("CoPhone").ToString.Trim
                    HttpContext.Current.Session.Item("gs_CoFax") = lDR.Item("CoFax").ToString.Trim
                End If

            Else
                'No company record found
                gf_IsLicencedCopy = False
                RtnStatusMsg = "The Company Name in your database is blank. Please enter your company name in BillQuick application."

                gf_IsLicencedCopy = False
                Exit Function
            End If

            ' The reader is closed before gf_IsRegistered and gf_LicKeyCheck70 run further
            ' commands on the same connection.
            If Not lDR.IsClosed Then
                lDR.Close()
            End If

            If Not gf_IsRegistered(RtnEvalMsg, RtnStatusMsg) Then
                gf_IsLicencedCopy = False
                Exit Function

            End If


            ' Every path inside the Try ends with Exit Function, and the Finally still closes the
            ' reader and disposes the command.
            gf_IsLicencedCopy = gf_LicKeyCheck70(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            Exit Function

        Catch ex As Exception
            lErrNum = 0
            RtnEvalMsg = "An Error Occurred While Validating Licence Key" & vbCrLf & "Error: " & ex.Message & vbCrLf & "Please Contact Technical Support for Assistance."
        Finally
            If Not lDR Is Nothing Then
                lDR.Close()
            End If

            lCmd.Dispose()
            lDR = Nothing


        End Try

        ' Execution reaches here only after the Catch has set lErrNum to 0, so this yields False.
        gf_IsLicencedCopy = (lErrNum <> 0)

    End Function


    ''' <summary>
    ''' Decides between a valid registration key, an evaluation still inside its window and an
    ''' expired evaluation. It returns True for the first two and records which case held in
    ''' Session("InEvalMode").
    ''' </summary>
    Public Function gf_IsRegistered(ByRef RtnEvalMsg As String, ByRef RtnStatusMsg As String) As Boolean
        Dim ls_DataMode As String
        Dim ls_EncryptedEvalDate As String
        Dim li_DaysRemaining As Object

        Dim ls_RegistrationKey As String

        ' DataMode comes from the settings file at Session("gs_SettingPath"); DoDecrypt below
        ' turns it into the evaluation end date.
        ls_DataMode = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataMode", HttpContext.Current.Session("gs_SettingPath"))

        ls_RegistrationKey = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WS2012_REGKEY", "", False, "")

        If ls_RegistrationKey <> "" Then

            ' The key is checked against the company name loaded by gf_IsLicencedCopy; if it
            ' fails, the evaluation rules below apply as if no key existed.
            gf_IsRegistered = TimeLockRegLic.gf_IsRegKeyOK(ls_RegistrationKey, HttpContext.Current.Session("gs_CoName"), "WS2012E", "2012V130")
            If Not gf_IsRegistered Then

                ls_EncryptedEvalDate = DoDecrypt(ls_DataMode)

                If ls_EncryptedEvalDate <> "" Then

                    If Not IsDate(ls_EncryptedEvalDate) Then
                        ' An unreadable or empty date becomes yesterday, which fails the window
                        ' test below and so reads as expired.
                        ls_EncryptedEvalDate = Today.AddDays(-1).ToShortDateString
                    End If
                Else
                    ls_EncryptedEvalDate = Today.AddDays(-1).ToShortDateString
                End If


                ' The evaluation is live only when its end date is after today and less than 31
                ' days ahead. With today Mar 1, an end of Mar 20 gives 19 days remaining, while an
                ' end of Mar 1 or Apr 5 counts as expired.
                If CDate(ls_EncryptedEvalDate) > Today And CDate(ls_EncryptedEvalDate) < Today.AddDays(31) Then
                    li_DaysRemaining = DateDiff(DateInterval.Day, Today(), CDate(ls_EncryptedEvalDate))
                    HttpContext.Current.Session("EvalMessage") = "You are currently using an evaluation copy of " + HttpContext.Current.Session("gs_MyProductName") + "."
                    HttpContext.Current.Session("EvalMessage") += "The program will expire on " + ls_EncryptedEvalDate
                    HttpContext.Current.Session("EvalMessage") += ". Days remaining = " & li_DaysRemaining
                    gf_IsRegistered = True
                    ' Marking the key as EVAL is what sets Session("InEvalMode") to True at the
                    ' end; a valid real key or an expiry leaves it False.
                    ls_RegistrationKey = "EVAL"
                Else
                    RtnEvalMsg = "Your Evaluation period has expired." & vbLf
                    RtnEvalMsg = RtnEvalMsg & "Please call 800-555-0199 to purchase license keys." & vbLf
                    gf_IsRegistered = False

                    ' RtnStatusMsg is cleared so only the expiry text in RtnEvalMsg is shown.
                    RtnStatusMsg = ""
                End If
            End If

        Else

            ' With no stored key, the same evaluation rules as above decide the result.
            ls_EncryptedEvalDate = DoDecrypt(ls_DataMode)

            If ls_EncryptedEvalDate <> "" Then

                If Not IsDate(ls_EncryptedEvalDate) Then
                    ls_EncryptedEvalDate = Today.AddDays(-1).ToShortDateString
                End If
            Else
                ls_EncryptedEvalDate = Today.AddDays(-1).ToShortDateString
            End If

            If CDate(ls_EncryptedEvalDate) > Today And CDate(ls_EncryptedEvalDate) < Today.AddDays(31) Then
                li_DaysRemaining = DateDiff(DateInterval.Day, Today(), CDate(ls_EncryptedEvalDate))
                HttpContext.Current.Session("EvalMessage") = "You are currently using an evaluation copy of " + HttpContext.Current.Session("gs_MyProductName") + "."
                HttpContext.Current.Session("EvalMessage") += ("The program will expire on " + ls_EncryptedEvalDate)
                HttpContext.Current.Session("EvalMessage") += ". Days remaining = " & li_DaysRemaining
                gf_IsRegistered = True
                ls_RegistrationKey = "EVAL"
            Else
                RtnEvalMsg = "Your Evaluation period has expired." & vbLf
                RtnEvalMsg = RtnEvalMsg + "Please call 800-555-0199 to purchase license keys." & vbLf
                gf_IsRegistered = False

                RtnStatusMsg = ""
            End If

        End If

        If ls_RegistrationKey = "EVAL" Then
            HttpContext.Current.Session("InEvalMode") = True

        Else
            HttpContext.Current.Session("InEvalMode") = False

        End If
    End Function


    ''' <summary>
    ''' Runs TimeLockRegLic's licence check for this company and product, then copies product
    ''' flavor, code, name and paid web-user count into the session. Every path that completes
    ''' returns True; the check's own result only matters in evaluation mode.
    ''' </summary>
    Public Function gf_LicKeyCheck70(ByRef pCN As System.Data.OleDb.OleDbConnection) As Boolean

        Dim li_Result As Integer


        li_Result = TimeLockRegLic.gf_CheckLicensing(pCN, HttpContext.Current.Session("gs_CoName").ToString.Trim, "WS2012", "BillQuick Web Suite 2012", "2012V130", "")

        gs_ProdFlavorPermissionMessage = "<div style='font-family:""Trebuchet MS"", Arial, Helvetica, sans-serif; font-size: 13px; border: 1px solid;margin: 10px 0px;padding: 25px 25px 20px 60px;background-repeat: no-repeat;background-position: 10px center;position:absolute;top:80px;width:420px;left:250px;color: #00529B;background-color: #BDE5F8;background-image: url(""../imagescss/AlertIcons/info.png"");'><center>" & "This feature is not available in Web Suite " & TimeLockRegLic.gs_ProdFlavorFullName & "<br></center></div>"

        ' Evaluation mode is set by gf_IsRegistered, so that call must come first.
        If HttpContext.Current.Session("InEvalMode") = True Then

            ' In evaluation, 5 paid users are assumed when none are recorded. A non-zero check
            ' result, used as a Boolean, moves the product to the enterprise flavor and code.
            If TimeLockRegLic.gvi_NumOfPaidUsers = 0 Then
                TimeLockRegLic.gvi_NumOfPaidUsers = 5
            End If

            If li_Result Then
                TimeLockRegLic.gs_ProdFlavor = "ENT"
                TimeLockRegLic.gs_ProdCode = "WS2012E"
                TimeLockRegLic.gs_ProdName = "BillQuick Web Suite Enterprise"
            End If
        End If


        ' gf_IsWebUser later filters WebUsers by Session("ProdCode"), so it depends on this
        ' assignment.
        HttpContext.Current.Session("gvi_NumOfPaidWebUsers") = TimeLockRegLic.gvi_NumOfPaidUsers
        HttpContext.Current.Session("gs_ProdFlavor") = TimeLockRegLic.gs_ProdFlavor
        HttpContext.Current.Session("ProdCode") = TimeLockRegLic.gs_ProdCode
        HttpContext.Current.Session("gs_ProdName") = TimeLockRegLic.gs_ProdName
        gf_LicKeyCheck70 = True


    End Function


    ''' <summary>
    ''' Allows the login when in evaluation or when UID is SUPERVISOR. Otherwise the employee with
    ''' that LoginID needs a WebUsers row for the current product code, and on denial RtnStatusMsg
    ''' gets the not-authorized text.
    ''' </summary>
    Public Function gf_IsWebUser(ByVal UID As String, ByRef RtnStatusMsg As String) As Boolean

        If HttpContext.Current.Session("InEvalMode") = True Then
            gf_IsWebUser = True
            Exit Function
        End If

        Dim lrs_Generic As OleDbCommand = Nothing
        Dim ls_Sql As String = String.Empty
        Dim lErrNum As Short = -1

        Try
            If UID.ToUpper <> "SUPERVISOR" Then
                ' Counts WebUsers rows for this product joined to the employee whose LoginID
                ' matches; a count of zero or a null denies access.
                ls_Sql = "Select Count(WebUsers.EmployeeID) FROM WebUsers INNER JOIN Employee ON WebUsers.EmployeeID =Employee.EmployeeID where WebUsers.ProductID='" & HttpContext.Current.Session("ProdCode") & "' AND Employee.LoginID='" & Replace(UID, "'", "''") & "';"


                lrs_Generic = New OleDbCommand(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

                If Not IsDBNull(lrs_Generic.ExecuteScalar) Then
                    HttpContext.Current.Session("giBQWebUsers") = lrs_Generic.ExecuteScalar
                    If HttpContext.Current.Session("giBQWebUsers") < 1 Then
                        lErrNum = 0
                    End If
                Else
                    lErrNum = 0
                End If

            Else

                ' SUPERVISOR skips the WebUsers lookup and stays allowed.
                lErrNum = -1
            End If

            ' After the user check, giBQWebUsers is overwritten with the total number of web users
            ' for the product, so that is what it holds when this returns.
            ls_Sql = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.ProductID = '" & HttpContext.Current.Session("ProdCode") & "';"

            lrs_Generic = New OleDbCommand(ls_Sql, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))

            If Not IsDBNull(lrs_Generic.ExecuteScalar) Then
                HttpContext.Current.Session("giBQWebUsers") = lrs_Generic.ExecuteScalar
            Else
                HttpContext.Current.Session("giBQWebUsers") = 0
            End If

        Catch ex As Exception

            ' Any exception denies access; because lErrNum is 0, the not-authorized text below
            ' then replaces the message set next.
            lErrNum = 0

            RtnStatusMsg = "An Error Occurred While Validating Web Users" & vbCrLf & "Error: " & ex.Message _
                            & vbCrLf & "Please Contact Technical Support for Assistance."
        Finally
            lrs_Generic.Dispose()

        End Try

        If lErrNum = 0 Then

            RtnStatusMsg = "You are not authorized to use " + HttpContext.Current.Session("gs_MyProductName") + "." & vbCrLf & "Please contact your system administrator."
        End If

        gf_IsWebUser = (lErrNum <> 0)
    End Function
    ''' <summary>
    ''' Returns pValue, or a variant of it with a numeric suffix, that no row of TableName holds in
    ''' FieldName. With pIsLoginID, rows of employee pEmpId do not count, so an employee keeps their
    ''' own login. A trailing colon stays at the end after the suffix.
    ''' </summary>
    Public Function gf_ValidateID(ByVal TableName As String, ByVal FieldName As String, ByVal FieldLength As Short, _
       ByVal pValue As String, ByVal pConn As OleDbConnection, _
       Optional ByVal pIsLoginID As Boolean = False, Optional ByVal pEmpId As String = "") As String

        Dim li_LastElement As Short
        Dim ls_Sql As String
        Dim ls_Value As String
        Dim lb_IsColonPresent As Boolean

        ls_Value = pValue
        Dim ls_TempResult As String
        li_LastElement = 0

        ' Each pass tests ls_Value, then builds the next candidate from the original pValue and a
        ' rising counter: "SMITH" with FieldLength 10 goes SMITH, SMITH1, SMITH2 and so on.
        Do While True
            ls_Sql = "SELECT COUNT(" & FieldName & _
                                ") FROM " & TableName & _
                                " WHERE " & FieldName & "='" & Replace(ls_Value, "'", "''") & "'"

            If pIsLoginID Then
                ls_Sql += " AND EmployeeID <> '" & Replace(pEmpId, "'", "''") & "'"
            End If

            ls_Sql += ";"

            ls_TempResult = gf_ExecuteQueryScalar(ls_Sql, pConn)

            ' An empty or zero count means the candidate is free and becomes the result.
            If ls_TempResult = "" Or ls_TempResult = "0" Then
                Exit Do
            End If
            li_LastElement = CShort(li_LastElement + 1)

            If pValue.EndsWith(":") Then
                lb_IsColonPresent = True
                ls_Value = pValue.Substring(0, pValue.Length - 1)
            Else
                lb_IsColonPresent = False
                ls_Value = pValue
            End If

            'This is the case where we try to get a unique ID but the ID entered by the user has reached the max length and cannot
            'be extended to make it unique
            If pValue.Length >= FieldLength Then
                'Now if the value of counter has reached 10, we need to replace 2 characters from the ID
                If li_LastElement > 9 Then
                    ' A full-length value gives up its last two characters for a one-digit
                    ' counter, or three for two digits: "ABCDEFGHI:" with FieldLength 10 becomes
                    ' "ABCDEFGH1:".
                    ls_Value = ls_Value.Substring(0, FieldLength - 3)
                Else
                    ls_Value = ls_Value.Substring(0, FieldLength - 2)
                End If

                ls_Value = ls_Value & li_LastElement

                If lb_IsColonPresent Then
                    ls_Value = ls_Value + ":"
                End If
            Else
                ' Shorter values are trimmed only as far as the suffix needs: with FieldLength 8,
                ' "ABCDEFG" becomes "ABCDEFG1", and from the tenth try "ABCDEF10".
                If li_LastElement > 9 Then
                    If (FieldLength - 2) > ls_Value.Length Then
                        'Do nothing
                    Else
                        ls_Value = ls_Value.Substring(0, FieldLength - 2)
                    End If
                Else
                    If (FieldLength - 1) > ls_Value.Length Then
                        'Do nothing
                    Else
                        ls_Value = ls_Value.Substring(0, FieldLength - 1)
                    End If
                End If

                ls_Value = ls_Value & li_LastElement

                If lb_IsColonPresent Then
                    ls_Value = ls_Value + ":"
                End If
            End If
        Loop

        gf_ValidateID = ls_Value

    End Function
    ''' <summary>
    ''' Checks a login and, on success, leaves the EmployeeID (or SUPERVISOR) in
    ''' Session("gs_UserID") and the trimmed password in Session("gs_UserPassword"). Any unexpected
    ''' exception returns False.
    ''' </summary>
    Public Function gf_IsValidBQPassword(ByVal UID As String, ByVal PWD As String, ByRef RtnStatusMsg As String) As Boolean

        Dim ls_Password As String = ""
        Dim li_ValidUser As Short = 0
        Dim ls_OrigPass As String = ""
        Dim li_Pos As Integer

        Try
            ' Lookup errors are swallowed here so the check goes on, while an unknown LoginID
            ' returns False at once with the access-denied text.
            Try

                'Get password for user from database
                If UID.ToUpper.Trim <> "SUPERVISOR" Then
                    HttpContext.Current.Session("gs_UserID") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Employee WHERE LoginID = '" & _
                                                gf_CleanString(UID.Trim) & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                    If HttpContext.Current.Session("gs_UserID") = "" Then
                        'Local failure = 0
                        li_ValidUser = 0
                        RtnStatusMsg = "Access Denied: Not a Valid User ID or Password."

                        gf_IsValidBQPassword = li_ValidUser <> 0
                        Exit Function
                    End If
                End If

            Catch ex As Exception
            End Try

            If UID.ToUpper.Trim <> "SUPERVISOR" Then
                ' The stored value is read by EmployeeID for normal users and by the raw UID for
                ' SUPERVISOR; the password is the part before the first "|".
                ls_OrigPass = gf_GetSecuritySettings(0, _
                HttpContext.Current.Session("gs_UserID"), _
                CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), False, False)
            Else
                ls_OrigPass = gf_GetSecuritySettings(0, UID, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), False, False)
            End If

            If ls_OrigPass.Trim <> "" Then
                li_Pos = ls_OrigPass.IndexOf("|")
                If li_Pos <> -1 Then
                    ls_Password = ls_OrigPass.Substring(0, li_Pos)
                    ' A GENERAL_MPCS setting of "0" compares passwords ignoring case; any other
                    ' value needs an exact match.
                    If gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_MPCS", "0", False, "") = "0" Then
                        If PWD.ToUpper = ls_Password.ToUpper Then
                            li_ValidUser = -1
                        Else
                            li_ValidUser = 0
                        End If
                    Else
                        If PWD = ls_Password Then
                            li_ValidUser = -1
                        Else
                            li_ValidUser = 0
                        End If
                    End If
                Else
                    'Passwords not available in the database for this employee, assuming that userid and password are both same
                    If PWD.Trim.ToUpper = UID.Trim.ToUpper Then
                        ' Both sides are trimmed and upper-cased here, so a password " admin "
                        ' matches login ID "Admin".
                        li_ValidUser = -1
                    Else
                        li_ValidUser = 0
                    End If
                End If
            Else
                'Passwords not available in the database for this employee, assuming that userid and password are both same
                If PWD.Trim.ToUpper = UID.Trim.ToUpper Then
                    li_ValidUser = -1
                Else
                    li_ValidUser = 0
                End If
            End If

            If li_ValidUser = 0 Then
                RtnStatusMsg = "Access Denied: Not a Valid User ID or Password."
            Else
                ' Set to the upper-cased UID first, so SUPERVISOR is stored as "SUPERVISOR"; for
                ' other users it is then replaced with their EmployeeID.
                HttpContext.Current.Session("gs_UserID") = UID.ToUpper.Trim

                Try

                    If UID.ToUpper.Trim <> "SUPERVISOR" Then
                        'Get Userid for user from database
                        HttpContext.Current.Session("gs_UserID") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Employee WHERE LoginID = '" & _
                                                    gf_CleanString(UID.Trim) & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        ' An empty EmployeeID on this second lookup turns the success into a
                        ' failure before the result is returned.
                        If HttpContext.Current.Session("gs_UserID") = "" Then
                            'Local failure = 0
                            li_ValidUser = 0
                        End If
                    End If
                Catch ex As Exception

                End Try

                HttpContext.Current.Session("gs_UserPassword") = PWD.Trim
            End If

            gf_IsValidBQPassword = (li_ValidUser <> 0)
        Catch ex As Exception
            gf_IsValidBQPassword = False
        End Try
    End Function
End Module
