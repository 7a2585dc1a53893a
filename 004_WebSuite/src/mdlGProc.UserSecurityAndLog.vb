' Copies a user's permission flags from stored settings strings into session values, and tracks
' logged-on web users in the BQUsers table to enforce the purchased license count. Each security
' routine asks gf_GetSecuritySettings for one settings category, passing the user ID and the
' shared session connection "cnGlobal". It fills empty fields with "1", splits the text on "|",
' and writes the fields to named session keys. Most routines only ever write False, so a key keeps
' its earlier value unless its field is 0. gf_UserLog relies on session values already holding the
' connection, product code, client IP address, paid-user count and evaluation flag.
Option Strict Off
Option Explicit On
Imports System
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Web
Imports System.Net.Mail
Imports System.Web


Partial Public Module mdlGProc
    ''' <summary>
    ''' Because of On Error Resume Next, any failing assignment is skipped and the rest still run. A
    ''' missing index or a field CBool cannot convert leaves that session key unchanged.
    ''' </summary>
    Public Sub gp_GetMainSecurity(ByVal UID As String)
        On Error Resume Next
        Dim lsSQL As String = ""
        Dim laVar() As String

        lsSQL = gf_GetSecuritySettings(SECURITY_MAIN, UID, HttpContext.Current.Session("cnGlobal"), True, False)

        ' One String.Replace pass fills only every other empty field in a run, because matches
        ' cannot overlap, so it is repeated. For example "1|||0" becomes "1|1||0" after the first
        ' pass and "1|1|1|0" after the second. A trailing empty field is never filled.
        lsSQL = lsSQL.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        If lsSQL <> "" Then
            ' The MAIN_ constants give field positions in the split array. CBool turns "1" into
            ' True and "0" into False, so this routine can set keys to True as well as False.
            laVar = Split(lsSQL, "|")

            HttpContext.Current.Session("MainSecurity_AC") = CBool(laVar(MAIN_ACCOUNT_RECEIVABLE))
            HttpContext.Current.Session("MainSecurity_BillingSchedule") = CBool(laVar(MAIN_BILLING_SCHEDULE))
            HttpContext.Current.Session("MainSecurity_BR") = CBool(laVar(MAIN_BILLING_REQUEST))
            ' MI reads the same field as BR, so these two keys always end up with the same value.
            HttpContext.Current.Session("MainSecurity_MI") = CBool(laVar(MAIN_BILLING_REQUEST))
            HttpContext.Current.Session("MainSecurity_BUDGET") = CBool(laVar(MAIN_BUDGET))
            HttpContext.Current.Session("MainSecurity_CLIENT") = CBool(laVar(MAIN_CLIENT))
            HttpContext.Current.Session("MainSecurity_COMPANY") = CBool(laVar(MAIN_COMPANY))
            HttpContext.Current.Session("MainSecurity_TC") = CBool(laVar(MAIN_TIME_CARD))
            ' These values are stored exactly as gf_GetSingleSecuritySetting returns them, without
            ' going through CBool.
            HttpContext.Current.Session("Module_AllowToUse_SV_Only") = gf_GetSingleSecuritySetting(8, 31, 34)
            HttpContext.Current.Session("Module_AllowToUse_STC_Only") = gf_GetSingleSecuritySetting(8, 32, 34)
            HttpContext.Current.Session("MainSecurity_EMPLOYEE") = CBool(laVar(MAIN_EMPLOYEE))
            HttpContext.Current.Session("MainSecurity_EL") = CBool(laVar(MAIN_EXPENSE))
            HttpContext.Current.Session("Module_AllowToUse_EL_Only") = gf_GetSingleSecuritySetting(10, 31, 34)
            HttpContext.Current.Session("Module_AllowToUse_SEL_Only") = gf_GetSingleSecuritySetting(10, 32, 34)
            HttpContext.Current.Session("MainSecurity_SFS") = CBool(laVar(MAIN_FACILITY_SERVICE))
            ' EFS is read from fixed position 12 rather than from a named constant.
            HttpContext.Current.Session("MainSecurity_EFS") = CBool(laVar(12))
            HttpContext.Current.Session("MainSecurity_IR") = CBool(laVar(MAIN_CONTACTS))
            HttpContext.Current.Session("MainSecurity_PAYMENT") = CBool(laVar(MAIN_PAYMENTS))
            HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = CBool(laVar(MAIN_USER_SETTINGS))
            HttpContext.Current.Session("MainSecurity_PROJECT") = CBool(laVar(MAIN_PROJECTS))
            HttpContext.Current.Session("MainSecurity_REPORTS") = CBool(laVar(MAIN_REPORTS))
            HttpContext.Current.Session("MainSecurity_MOREREPORTS") = CBool(laVar(MAIN_MORE_REPORTS))
            HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = CBool(laVar(MAIN_SYS_SETTINGS))
            HttpContext.Current.Session("MainSecurity_EC") = CBool(laVar(MAIN_EXCHANGE_COMPANY))
            HttpContext.Current.Session("MainSecurity_UTILITIES") = CBool(laVar(MAIN_UTILITIES))
            HttpContext.Current.Session("MainSecurity_TIMER") = CBool(laVar(MAIN_TIMER))
            HttpContext.Current.Session("MainSecurity_Reminder") = CBool(laVar(MAIN_REMINDER))
            HttpContext.Current.Session("MainSecurity_Find") = CBool(laVar(MAIN_FIND))
            HttpContext.Current.Session("MainSecurity_SECURITY") = CBool(laVar(MAIN_SECURITY))
            HttpContext.Current.Session("MainSecurity_Vendor") = CBool(laVar(MAIN_VENDOR))
            HttpContext.Current.Session("MainSecurity_CL") = CBool(laVar(MAIN_COLLECTION_LOG))
            HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = CBool(laVar(MAIN_PROJECT_CONTROL))
            HttpContext.Current.Session("MainSecurity_ESTIMATE") = CBool(laVar(MAIN_ESTIMATE))
            HttpContext.Current.Session("MainSecurity_LOGVIEWER") = CBool(laVar(MAIN_LOG_VIEWER))
            HttpContext.Current.Session("MainSecurity_CurrencyMultiplier") = CBool(laVar(MAIN_CurrencyMultiplier))
            HttpContext.Current.Session("MainSecurity_Message") = CBool(laVar(MAIN_Messaging))
            HttpContext.Current.Session("MainSecurity_Terms") = CBool(laVar(MAIN_CheckClearingHouse))
            HttpContext.Current.Session("MainSecurity_RetainerHistory") = CBool(laVar(MAIN_RetainerHistory))
            HttpContext.Current.Session("MainSecurity_AutoComplete") = CBool(laVar(MAIN_AutoComplete))
            HttpContext.Current.Session("MainSecurity_Credit_Memo") = CBool(laVar(MAIN_Credit_Memo))
            HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = CBool(laVar(MAIN_ProjectJournal))
            HttpContext.Current.Session("MainSecurity_PurchaseOrder") = CBool(laVar(MAIN_PurchaseOrder))
            ' ReceiveItems reads the purchase order field, so it always matches
            ' MainSecurity_PurchaseOrder.
            HttpContext.Current.Session("MainSecurity_ReceiveItems") = CBool(laVar(MAIN_PurchaseOrder))
            HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = CBool(laVar(MAIN_ChartOfAccounts))
            HttpContext.Current.Session("MainSecurity_VendorBill") = CBool(laVar(MAIN_VendorBill))
            HttpContext.Current.Session("MainSecurity_ProjectJournalCategory") = CBool(laVar(MAIN_ProjectJournalCategory))
            HttpContext.Current.Session("MainSecurity_PTO") = CBool(laVar(MAIN_PTO))

            HttpContext.Current.Session("MainSecurity_Reviewer") = CBool(laVar(MAIN_Reviewer))
            HttpContext.Current.Session("MainSecurity_FileAttach") = CBool(laVar(MAIN_FileAttach))
            HttpContext.Current.Session("MainSecurity_Assign") = CBool(laVar(MAIN_Assign))

            HttpContext.Current.Session("MainSecurity_MemorizedInvoice") = CBool(laVar(MAIN_MemorizedInvoice))
            HttpContext.Current.Session("MainSecurity_AllocateHoursAndUnits") = CBool(laVar(MAIN_AllocateHoursAndUnits))
            HttpContext.Current.Session("MainSecurity_ToDoTask") = CBool(laVar(MAIN_ToDoTask))
            HttpContext.Current.Session("MainSecurity_WorkFlow") = CBool(laVar(MAIN_WorkFlow))

            HttpContext.Current.Session("MainSecurity_ProjectCenter") = CBool(laVar(MAIN_ProjectCenter))
            ' Position 72 needs at least 73 fields. With a shorter string the error is skipped and
            ' this key keeps its old value.
            HttpContext.Current.Session("MainSecurity_Collection") = CBool(laVar(72))
        End If
    End Sub
    Public Sub gp_GetStandardReportsSecurity(ByVal UID As String)
        ' liItems starts at the default value 0 and counts which slot of laView is being filled.
        Dim liItems As Short
        ' The array has 13 slots, 0 to 12. Each slot holds 1 (allowed) or 0 (denied) for one
        ' report group.
        Dim laView(12) As Byte
        Dim lsSelectedItem As String
        Dim liTotal As Short, liCnt As Short

        For liCnt = 0 To 12
            ' Option Strict Off converts the string "1" to the Byte 1, so every slot starts as
            ' allowed.
            laView(liCnt) = "1"
        Next liCnt

        'Reads from the database. Report Access securities users have.

        lsSelectedItem = gf_GetSecuritySettings(17, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        lsSelectedItem = lsSelectedItem.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


        ' Mid with a length of Len - 2 removes both the first and the last character, so "|1|0|"
        ' becomes "1|0". If the string does not also end in "|", its last digit is lost and that
        ' slot stays 1.
        If Left(lsSelectedItem, 1) = "|" Then
            lsSelectedItem = Mid(lsSelectedItem, 2, lsSelectedItem.Length - 2)
        End If

        liTotal = 0

        ' Stepping by 2 reads the characters at even positions, which assumes every field is one
        ' character with a single "|" between fields. For example, "1|0|1" sets slot 0 to 1, slot
        ' 1 to 0 and slot 2 to 1.
        For liCnt = liTotal To Len(Trim(lsSelectedItem)) - 1 Step 2
            Try
                ' The slot is reset to 1 before it is read. Once liItems passes 12, both
                ' assignments throw and the Try blocks swallow the error.
                laView(liItems) = "1"
            Catch ex As Exception

            End Try

            Try
                ' The one-character substring is converted to a Byte. A non-digit character
                ' throws, the error is swallowed, and the slot keeps 1.
                laView(liItems) = lsSelectedItem.Substring(liCnt, 1)
            Catch ex As Exception

            End Try


            liItems = liItems + 1
        Next liCnt

        ' Each report flag below is only switched off, never set to True.
        If laView(0) = 0 Then
            HttpContext.Current.Session("giAllowRead") = False
        End If

        If laView(1) = 0 Then
            HttpContext.Current.Session("giAgingReports") = False
        End If

        If laView(2) = 0 Then
            HttpContext.Current.Session("giActivityReports") = False
        End If

        If laView(3) = 0 Then
            HttpContext.Current.Session("giExpenseReports") = False
        End If

        If laView(4) = 0 Then
            HttpContext.Current.Session("giBillingReports") = False
        End If

        If laView(5) = 0 Then
            HttpContext.Current.Session("giClientReports") = False
        End If

        If laView(6) = 0 Then
            HttpContext.Current.Session("giCompanyReports") = False
        End If

        If laView(7) = 0 Then
            HttpContext.Current.Session("giEmployeeReports") = False
        End If

        If laView(8) = 0 Then
            HttpContext.Current.Session("giProjectReports") = False
        End If

        If laView(9) = 0 Then
            HttpContext.Current.Session("giPaymentReports") = False
        End If

        If laView(10) = 0 Then
            HttpContext.Current.Session("giAnalysisReports") = False
        End If

        If laView(11) = 0 Then
            HttpContext.Current.Session("giRecentReports") = False
        End If

    End Sub

    ''' <summary>
    ''' No Return statement is reached, so callers always receive the default value False.
    ''' </summary>
    Public Function gp_getOtherUserSecurity(ByVal UID As String) As Boolean
        Dim lsSelectedItem As String, laVarSelectedItem() As String

        'Reads from the database. Data access securities users have.

        lsSelectedItem = gf_GetSecuritySettings(23, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        lsSelectedItem = lsSelectedItem.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


        ' Field 0 is compared with the number 0, so under Option Strict Off the string is
        ' converted to a number. An empty settings string splits into one empty field, and
        ' comparing it with 0 raises a conversion error that this function does not catch. Field 2
        ' also needs at least three fields.
        laVarSelectedItem = lsSelectedItem.Split("|")
        If laVarSelectedItem(0) = 0 Then
            HttpContext.Current.Session("giTimerAllowRun") = False
        End If

        If laVarSelectedItem(2) = 0 Then
            HttpContext.Current.Session("giAllowMutipleTimer") = False
        End If

        laVarSelectedItem = Nothing
        ' Settings categories 8, 13 and 10 are each checked at field 0 only, using the same
        ' fill-and-split steps.
        lsSelectedItem = gf_GetSecuritySettings(8, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        lsSelectedItem = lsSelectedItem.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        laVarSelectedItem = lsSelectedItem.Split("|")
        If laVarSelectedItem(0) = 0 Then
            HttpContext.Current.Session("giAllowToUseTC") = False
        End If

        laVarSelectedItem = Nothing
        lsSelectedItem = gf_GetSecuritySettings(13, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        lsSelectedItem = lsSelectedItem.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        laVarSelectedItem = lsSelectedItem.Split("|")
        If laVarSelectedItem(0) = 0 Then
            HttpContext.Current.Session("AllowRead_IR") = False
        End If

        laVarSelectedItem = Nothing
        lsSelectedItem = gf_GetSecuritySettings(10, UID, HttpContext.Current.Session("cnGlobal"), True, False)
        lsSelectedItem = lsSelectedItem.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        laVarSelectedItem = lsSelectedItem.Split("|")
        If laVarSelectedItem(0) = 0 Then
            HttpContext.Current.Session("giAllowToUseEL") = False
        End If

    End Function

    ''' <summary>
    ''' Unlike the routines above, this one compares the fields with the string "0", so an empty
    ''' field produces no conversion error and simply leaves the flag alone.
    ''' </summary>
    Public Function gf_GetSystemSettingUserSecurity(ByVal UID As String) As Boolean
        Dim lsSelectedItem As String, laUserSecurity() As String


        lsSelectedItem = gf_GetSecuritySettings(20, UID, HttpContext.Current.Session("cnGlobal"), True, False)

        lsSelectedItem = lsSelectedItem.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


        laUserSecurity = lsSelectedItem.Split("|")

        'Non-Administrative user with security turned on has Read/Update rights on System Settings only

        If HttpContext.Current.Session("gb_SecurityOn") = True Then

            ' Both flags are written only while gb_SecurityOn is True, and only ever to False.
            If laUserSecurity(0) = "0" Then
                HttpContext.Current.Session("SYS_AllowRead") = False
            End If
            If laUserSecurity(1) = "0" Then
                HttpContext.Current.Session("SYS_AllowUpdate") = False
            End If

        End If

    End Function
    ''' <summary>
    ''' fAction is matched case-insensitively. LOGON adds a row after the license checks, LOGOFF
    ''' removes the employee's rows, and RESET removes every row for the product code. Any other
    ''' action falls through and returns False.
    ''' </summary>
    Public Function gf_UserLog(ByVal empID As String, ByVal fAction As String) As Boolean
        'maintain the log time stamp for each user login
        Dim lsSQL As String = ""
        Dim NumOfCurrentUser As Short = 0
        Dim lsDate As String

        ' The message is cleared first, so after this call gsMessage holds only text produced by
        ' this call.
        HttpContext.Current.Session("gsMessage") = ""


        ' A blank employee ID returns False before any database work is done.
        If empID.Trim = "" Then
            Return False
        End If


        Select Case fAction.ToUpper()
            Case "LOGON"
                'If Web user is over and is not evaluation
                If HttpContext.Current.Session("giBQWebUsers") > HttpContext.Current.Session("gvi_NumOfPaidWebUsers") And HttpContext.Current.Session("InEvalMode") = False Then
                    ' This is reached when more employees are marked as web users than licenses
                    ' were paid for, outside evaluation mode. The message uses HTML line breaks so
                    ' it can be shown on a page.
                    HttpContext.Current.Session("gsMessage") = " Number of purchased licenses = " & CStr(HttpContext.Current.Session("gvi_NumOfPaidWebUsers")) & "<br>"
                    HttpContext.Current.Session("gsMessage") += " Number of Employees marked as Web Users = " & CStr(HttpContext.Current.Session("giBQWebUsers")) & "<br>"
                    HttpContext.Current.Session("gsMessage") += " If you like to purchase additional licenses, please call <br>"
                    HttpContext.Current.Session("gsMessage") += " Northwind Apps Sales department at 555-0100.  <br>"

                    Return False
                Else
                    Dim oCmd2 As OleDbCommand
                    oCmd2 = New OleDb.OleDbCommand

                    Try
                        'Make sure this user does not have old user record first
                        If HttpContext.Current.Session("gs_ClientIPAddress") <> "" Then
                            ' The IP address goes through gf_CleanString and is written back to
                            ' the session, so the insert below uses the same cleaned value.
                            HttpContext.Current.Session("gs_ClientIPAddress") = gf_CleanString(HttpContext.Current.Session("gs_ClientIPAddress"))
                            ' The user's earlier row for the same product code and address is
                            ' deleted first, so logging in again does not count that user twice.
                            lsSQL = "DELETE FROM BQUsers WHERE (BQUsers.Misc1=?) AND (BQUsers.Misc2=?) AND (BQUsers.EmployeeID=?);"
                            oCmd2.Connection = HttpContext.Current.Session("cnGlobal")
                            oCmd2.CommandText = lsSQL
                            ' OleDb binds "?" placeholders by position and ignores parameter
                            ' names, so these values must be added in the same order as Misc1,
                            ' Misc2 and EmployeeID appear in the SQL.
                            oCmd2.Parameters.AddWithValue("@Misc1", CStr(HttpContext.Current.Session("ProdCode")))
                            oCmd2.Parameters.AddWithValue("@Misc2", CStr(HttpContext.Current.Session("gs_ClientIPAddress")))
                            oCmd2.Parameters.AddWithValue("@EmployeeID", empID.ToUpper())
                            oCmd2.ExecuteNonQuery()
                        End If

                        ' The count covers every logged-on row for this product code, after the
                        ' user's own old row has been removed.
                        lsSQL = "SELECT COUNT(*) FROM BQUsers WHERE Misc1=?"
                        oCmd2.CommandText = lsSQL
                        oCmd2.Parameters.Clear()
                        oCmd2.Parameters.AddWithValue("@Misc1", CStr(HttpContext.Current.Session("ProdCode")))
                        ' ExecuteScalar runs twice. The second result is the one stored.
                        If Not IsDBNull(oCmd2.ExecuteScalar) Then
                            NumOfCurrentUser = oCmd2.ExecuteScalar
                        End If

                        ' Because the test uses ">", a count equal to the paid number still
                        ' passes. For example, with 5 paid licenses and 5 rows, the login is
                        ' allowed and the table grows to 6 rows. Evaluation mode skips this check.
                        If NumOfCurrentUser > HttpContext.Current.Session("gvi_NumOfPaidWebUsers") And HttpContext.Current.Session("InEvalMode") = False Then
                            HttpContext.Current.Session("gsMessage") = " Number of purchased licenses = " & CStr(HttpContext.Current.Session("gvi_NumOfPaidWebUsers")) & "<br>"
                            HttpContext.Current.Session("gsMessage") += " Number of users currently logged = " & CStr(NumOfCurrentUser) & "<br>"
                            HttpContext.Current.Session("gsMessage") += " If you like to purchase additional licenses, please call <br>"
                            HttpContext.Current.Session("gsMessage") += " Northwind Apps at 555-0100.  <br>"
                            Return False
                        Else
                            ' The decimal date is used by the non-SQL provider branch. The SQL
                            ' branch instead embeds an ISO-format date in quotes.
                            lsDate = gf_GetDecimalDate(Now())

                            If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                                ' The login time and a new brace-wrapped GUID for UserID are
                                ' written into the SQL text, while the other three values are
                                ' bound as parameters in placeholder order.
                                lsSQL = "INSERT INTO BQUsers (Misc1,Misc2,LoginTime,EmployeeID, UserID) VALUES(?,?,'" & gf_ConvertDateToISOFormat(Now()) & "',?,'" & "{" & System.Guid.NewGuid().ToString() & "}" & "');"
                            Else
                                lsSQL = "INSERT INTO BQUsers (Misc1,Misc2,LoginTime,EmployeeID, UserID) VALUES(?,?," & lsDate & ",?,'" & "{" & System.Guid.NewGuid().ToString() & "}" & "');"
                            End If
                            oCmd2.CommandText = lsSQL
                            oCmd2.Parameters.Clear()
                            oCmd2.Parameters.AddWithValue("@Misc1", CStr(HttpContext.Current.Session("ProdCode")))
                            oCmd2.Parameters.AddWithValue("@Misc2", CStr(HttpContext.Current.Session("gs_ClientIPAddress")))
                            oCmd2.Parameters.AddWithValue("@EmployeeID", empID.ToUpper())
                            oCmd2.ExecuteNonQuery()
                            Return True
                        End If

                    Catch ex As Exception
                        ' Any database error returns False with gsMessage still empty, which tells
                        ' it apart from the license-limit refusals.
                        Return False
                    Finally
                        ' Finally runs on every exit from the Try, including the Return statements
                        ' inside it, so the command is always disposed.
                        oCmd2.Dispose()
                    End Try
                End If

            Case "LOGOFF"
                Dim oCmd1 As New OleDb.OleDbCommand

                ' Logging off removes all of the employee's rows for this product code whatever
                ' their address, unlike the LOGON cleanup, which also matches the IP address.
                lsSQL = "DELETE FROM BQUsers WHERE (EmployeeID=?) "
                lsSQL = lsSQL & "AND (Misc1 = ?)"

                Try
                    oCmd1.Connection = HttpContext.Current.Session("cnGlobal")
                    oCmd1.CommandText = lsSQL
                    oCmd1.Parameters.AddWithValue("@EmployeeID", empID.ToUpper)
                    oCmd1.Parameters.AddWithValue("@Misc1", CStr(HttpContext.Current.Session("ProdCode")))
                    oCmd1.ExecuteNonQuery()
                    Return True

                Catch
                    Return False
                Finally
                    oCmd1.Dispose()
                End Try
            Case "RESET"
                Dim oCmd1 As New OleDb.OleDbCommand
                ' A reset removes every logged-on row for this product code, which brings the
                ' current user count to zero.
                lsSQL = "DELETE FROM BQUsers WHERE Misc1 = ?"
                Try
                    oCmd1.Connection = HttpContext.Current.Session("cnGlobal")
                    oCmd1.CommandText = lsSQL
                    oCmd1.Parameters.AddWithValue("@Misc1", CStr(HttpContext.Current.Session("ProdCode")))
                    oCmd1.ExecuteNonQuery()
                    Return True
                Catch
                    Return False
                Finally
                    oCmd1.Dispose()
                End Try
        End Select

    End Function
    ''' <summary>
    ''' Trims the text form of the value and returns DBNull.Value when it is blank, so that empty
    ''' input is stored as a database null. For example, "  abc " gives "abc", and "   " gives
    ''' DBNull.Value.
    ''' </summary>
    Public Function gf_ValidateConstraints(ByVal pValue As Object, Optional ByVal pDataType As String = "String") As Object

        Select Case True
            Case pValue.ToString.Trim = ""
                Return (DBNull.Value)
            Case Else
                Return (pValue.ToString.Trim)
        End Select

    End Function

End Module
