Imports System.Data.SqlClient

''' <summary>
''' Global state and data helpers of the class library (cf. GlobalProc's "GlobalProc.bas" region):
''' the SqlClient counterparts of the web suite's mdlGProc helpers. The open connection and the
''' values read with it are kept per thread, so that each service call works on its own data file.
''' New SQL takes its values as @p0, @p1... parameters.
''' </summary>
Public Module mdlGlobal

    Public Enum enTables
        ExpenseLog = 7
        TimeEntries = 8
    End Enum

    Public Enum enUserType
        Employee = 2
    End Enum

    Public gs_DataProvider As String = "SQL"
    <ThreadStatic()> Public cnGlobal As SqlConnection
    <ThreadStatic()> Public gs_UserID As String
    <ThreadStatic()> Public DecimalPlaces As Integer
    <ThreadStatic()> Public gs_DefaultGENVAC As String
    <ThreadStatic()> Public gs_DefaultGENSICK As String
    <ThreadStatic()> Public gs_DefaultGENHOL As String
    <ThreadStatic()> Public gs_DefaultGENCOMP As String

#Region "Connection"
    ''' <summary>
    ''' Flag True opens cnGlobal on the connect string and loads the data file's settings (maximum
    ''' records, default activities, decimal places) for user pUserID; False closes it.
    ''' </summary>
    Public Sub gp_cnGlobal(ByVal Flag As Boolean, Optional ByVal pConnectString As String = "", Optional ByVal pUserID As String = "")
        If Not Flag Then
            If cnGlobal IsNot Nothing Then cnGlobal.Close()
            cnGlobal = Nothing
            Exit Sub
        End If
        cnGlobal = New SqlConnection(pConnectString)
        cnGlobal.Open()
        gs_UserID = pUserID
        Dim ll_MaxRecords As Integer = CInt(Val(gf_GetSettings("MAX_RECORDS", "1000", cnGlobal)))
        GlobalProc.maxNumberOfRecords = CStr(If(ll_MaxRecords > 0, ll_MaxRecords, 1000))
        gs_DefaultGENVAC = gf_GetSettings("ACTIVITY_VAC", "GEN:VAC", cnGlobal)
        gs_DefaultGENSICK = gf_GetSettings("ACTIVITY_SICK", "GEN:SICK", cnGlobal)
        gs_DefaultGENHOL = gf_GetSettings("ACTIVITY_HOL", "GEN:HOL", cnGlobal)
        gs_DefaultGENCOMP = gf_GetSettings("ACTIVITY_COMP", "GEN:COMP", cnGlobal)
        gp_SetDecFormat(cnGlobal)
    End Sub
#End Region

#Region "Query helpers"
    Private Function fp_Command(ByVal pString As String, ByVal pCN As SqlConnection, ByVal pValues() As Object) As SqlCommand
        Dim cmd As New SqlCommand(pString, If(pCN, cnGlobal))
        If pValues IsNot Nothing Then
            For i As Integer = 0 To pValues.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(pValues(i), DBNull.Value))
            Next
        End If
        Return cmd
    End Function

    ''' <summary>First column of the first row as text; "" when there is none or on error.</summary>
    Public Function gf_ExecuteQueryScalar(ByVal pString As String, ByVal pCN As SqlConnection, ParamArray pValues() As Object) As String
        If pString.Trim() = String.Empty Then Return String.Empty
        Try
            Dim pRet As Object = fp_Command(pString, pCN, pValues).ExecuteScalar
            If pRet Is Nothing OrElse IsDBNull(pRet) Then Return ""
            Return CStr(pRet)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>Rows affected; -1 for an empty statement or on error.</summary>
    Public Function gf_ExecuteQuery(ByVal pString As String, ByVal pCN As SqlConnection, ParamArray pValues() As Object) As Integer
        If pString.Trim() = "" Then Return -1
        Try
            Return fp_Command(pString, pCN, pValues).ExecuteNonQuery()
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>All rows of a query; Nothing on error.</summary>
    Public Function gf_GetDataTable(ByVal pString As String, ByVal pCN As SqlConnection, ParamArray pValues() As Object) As DataTable
        Dim oTable As New DataTable()
        Try
            Using oDA As New SqlDataAdapter(fp_Command(pString, pCN, pValues))
                oDA.Fill(oTable)
            End Using
            Return oTable
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>One page (pCurrentPage is zero based) or, with GetAllRows, up to maxRecords rows (all when 0).</summary>
    Public Function gf_GetDataTable(ByRef pcnGlobal As SqlConnection, ByVal SQL As String, ByVal pCurrentPage As Int16, ByVal pPageSize As Int16, ByVal maxRecords As Integer, Optional ByVal GetAllRows As Boolean = False) As DataTable
        Dim oda As New SqlDataAdapter(SQL, pcnGlobal)
        Dim dst As New DataSet
        Try
            dst.EnforceConstraints = False
            If Not GetAllRows Then
                oda.Fill(dst, pCurrentPage * pPageSize, pPageSize, "WS")
            ElseIf maxRecords > 0 Then
                oda.Fill(dst, 0, maxRecords, "WS")
            Else
                oda.Fill(dst, "WS")
            End If
            Return dst.Tables("WS")
        Catch ex As Exception
            Return Nothing
        Finally
            oda.Dispose()
        End Try
    End Function

    ''' <summary>BQSTable value of a key (GENERAL*/MODULE_* keys as they are, others as BQWS2009_key); the default when empty.</summary>
    Public Function gf_GetSettings(ByVal KeyName As String, ByVal defValue As String, ByVal pCN As SqlConnection) As String
        Dim strKeyName As String = KeyName.ToUpper
        If strKeyName.StartsWith("MODULE_") Then
            strKeyName = strKeyName.Substring(7)
        ElseIf Not strKeyName.StartsWith("GENERAL") Then
            strKeyName = "BQWS2009_" & strKeyName
        End If
        Dim rtnVal As String = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName = @p0", pCN, strKeyName).Trim
        Return If(rtnVal = "", defValue, rtnVal)
    End Function

    Public Sub gp_SetDecFormat(ByVal pCN As SqlConnection)
        DecimalPlaces = CInt(Val(gf_GetSettings("MISC_DECIMAL_PLACES", "2", pCN)))
    End Sub
#End Region

#Region "Text and dates"
    ''' <summary>Converts a date to a US date (M/D/YYYY) for SQL.</summary>
    Public Function MakeUSDATE(ByVal inDate As DateTime) As String
        Return inDate.Month & "/" & inDate.Day & "/" & inDate.Year
    End Function

    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        Return pDate.ToOADate.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function gf_ConvertDateToISOFormat(ByVal pDate As Date) As String
        Return pDate.ToString("yyyy-MM-ddTHH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Text up to the first Chr(0).</summary>
    Public Function MyTrim(ByVal pString As String) As String
        Dim li_Pos As Integer = pString.IndexOf(Chr(0))
        Return If(li_Pos >= 0, pString.Substring(0, li_Pos), pString)
    End Function

    ''' <summary>Decrypts what the web suite's DoEncrypt wrote (settings file values, stored passwords).</summary>
    Public Function DoDecrypt(ByVal StringPassed As String) As String
        Const Key As String = "BRINOMEX"
        If String.IsNullOrEmpty(StringPassed) Then Return ""
        Dim retval As String = ""
        Dim hKey As Integer = CInt(Val("&H" & Left(StringPassed, 2)))
        Dim lKey As Integer = 0
        For ctr As Integer = 3 To Len(StringPassed) Step 2
            Dim bSrc As Integer = CInt(Val("&H" & Trim(Mid(StringPassed, ctr, 2))))
            lKey = If(lKey < Key.Length, lKey + 1, 1)
            Dim bDest As Integer = bSrc Xor Asc(Mid(Key, lKey, 1))
            bDest = If(bDest <= hKey, 255 + bDest - hKey, bDest - hKey)
            retval &= Chr(bDest)
            hKey = bSrc
        Next
        Return retval.Replace(ControlChars.NullChar, "")
    End Function
#End Region

#Region "Security and login"
    ''' <summary>
    ''' The SecurityTable settings of a module for a user, through pSettings. Module 0 keeps the
    ''' password field decrypted in front. With no stored row: pDefault, else the defaults.
    ''' </summary>
    Public Function gf_getSecuritySettings(ByVal moduleID As String, ByVal empID As String, ByRef pSettings As String, ByVal pDefault As String, ByVal pCN As SqlConnection) As Boolean
        pSettings = gf_ExecuteQueryScalar("SELECT Settings FROM SecurityTable WHERE ModuleID = @p0 AND EmployeeID = @p1", pCN, CInt(moduleID), empID)
        If pSettings = "" Then
            pSettings = If(pDefault <> "", pDefault, GlobalProc.getDefaultSecuritySettings(CInt(moduleID)) & "")
            Return False
        End If
        If CInt(moduleID) = 0 AndAlso pSettings.Contains("|") Then
            pSettings = DoDecrypt(pSettings.Substring(0, pSettings.IndexOf("|"))).Trim & pSettings.Substring(pSettings.IndexOf("|"))
        End If
        Return True
    End Function

    ''' <summary>Security is on when SUPERVISOR's first module-0 flag after the password is 1.</summary>
    Public Function isSecurityOn(ByVal pCN As SqlConnection) As Boolean
        Dim ls_Security As String = ""
        If Not gf_getSecuritySettings("0", "SUPERVISOR", ls_Security, "", pCN) Then Return False
        Dim ar_Flags() As String = ls_Security.Split("|"c)
        Return ar_Flags.Length > 1 AndAlso ar_Flags(1).Trim = "1"
    End Function

    ''' <summary>Flag 22 of a time (8) or expense (10) security string: employee control is skipped.</summary>
    Public Function gf_SkipEmployeeControl(ByVal pSecurity As String, ByVal pModuleID As String) As Boolean
        Dim ar_Flags() As String = (pSecurity & "").Split("|"c)
        If ar_Flags.Length <= 22 OrElse ar_Flags(22).Trim = "" Then Return True
        Return Val(ar_Flags(22)) <> 0
    End Function

    ''' <summary>
    ''' Checks a login ID (or SUPERVISOR) and password against the module-0 security password;
    ''' with no stored password the password must equal the ID. GENERAL_MPCS "0" compares without case.
    ''' </summary>
    Public Function gf_IsValidBQPassword(ByVal UID As String, ByVal PWD As String, ByRef RtnStatusMsg As String, ByVal pCN As SqlConnection) As Boolean
        Dim ls_EmpID As String = UID.Trim.ToUpper
        If ls_EmpID <> "SUPERVISOR" Then
            ls_EmpID = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Employee WHERE LoginID = @p0", pCN, UID.Trim)
        End If
        Dim lb_Valid As Boolean = False
        If ls_EmpID <> "" Then
            Dim ls_Settings As String = ""
            Dim ls_Password As String = ""
            If gf_getSecuritySettings("0", ls_EmpID, ls_Settings, "", pCN) AndAlso ls_Settings.Contains("|") Then
                ls_Password = ls_Settings.Substring(0, ls_Settings.IndexOf("|"))
            End If
            If ls_Password = "" Then
                lb_Valid = PWD.Trim.ToUpper = UID.Trim.ToUpper
            ElseIf gf_GetSettings("GENERAL_MPCS", "0", pCN) = "0" Then
                lb_Valid = PWD.ToUpper = ls_Password.ToUpper
            Else
                lb_Valid = PWD = ls_Password
            End If
        End If
        If lb_Valid Then gs_UserID = ls_EmpID Else RtnStatusMsg = "Access Denied: Not a Valid User ID or Password."
        Return lb_Valid
    End Function

    ''' <summary>A login other than SUPERVISOR must hold a WebUsers row for the product code.</summary>
    Public Function gf_IsWebUser(ByRef UID As String, ByVal ProdCode As String, ByRef RtnStatusMsg As String, ByVal pCN As SqlConnection) As Boolean
        If UID.Trim.ToUpper = "SUPERVISOR" Then Return True
        Dim ls_Count As String = gf_ExecuteQueryScalar("SELECT COUNT(WebUsers.EmployeeID) FROM WebUsers INNER JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID " &
                                                       "WHERE WebUsers.ProductID = @p0 AND Employee.LoginID = @p1", pCN, ProdCode, UID.Trim)
        If Val(ls_Count) > 0 Then Return True
        RtnStatusMsg = "Access Denied: " & UID & " is not set up as a web user."
        Return False
    End Function
#End Region

#Region "Projects"
    ''' <summary>Project control of a type is on when the project has it on and holds controls of that type.</summary>
    Public Function gf_IsProjectControlOn(ByVal pProjectID As String, ByVal pEmployeeID As String, ByVal pControlType As Integer, ByVal pCN As SqlConnection) As Boolean
        Return Val(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM Project INNER JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID " &
                                         "WHERE Project.ProjectID = @p0 AND Project.ProjectControlOff = 0 AND ProjectControl.ControlType = @p1", pCN, pProjectID, pControlType)) > 0
    End Function

    Public Function gf_IsProjectTaxExempted(ByVal pProjectID As String) As Boolean
        Return Val(gf_ExecuteQueryScalar("SELECT NoTax FROM Project WHERE ProjectID = @p0", cnGlobal, pProjectID.Trim)) <> 0
    End Function

    ''' <summary>
    ''' An empty classification becomes the employee's project-control classification (when project
    ''' control is on), else the employee's title; a given one stays.
    ''' </summary>
    Public Function gf_Classification_priority_Chk(ByVal pClassification As String, ByVal pProjectID As String, ByVal pEmployeeID As String, ByVal pCN As SqlConnection) As String
        If pClassification <> "" Then Return pClassification
        Dim ls_Value As String = ""
        If gf_ExecuteQueryScalar("SELECT ProjectControlOff FROM Project WHERE ProjectID = @p0", pCN, pProjectID) = "0" Then
            ls_Value = gf_ExecuteQueryScalar("SELECT Classification FROM ProjectControl WHERE ProjectID = @p0 AND ControlID = @p1 AND ControlType = 1", pCN, pProjectID, pEmployeeID)
        End If
        If ls_Value = "" Then ls_Value = gf_ExecuteQueryScalar("SELECT EmpTitle FROM Employee WHERE EmployeeID = @p0", pCN, pEmployeeID)
        Return ls_Value
    End Function

    ''' <summary>
    ''' Contract amount used by a project: time with tax, plus expenses at cost (or, when expenses
    ''' are part of the contract, non-billable ones at cost and billable ones marked up and taxed).
    ''' pAmountSpent counts billable entries only when pEvaluateTEELBillableOnly.
    ''' </summary>
    Public Sub gp_ContractAmountSpent(ByVal pProjectID As String, ByVal pEvaluateTEELBillableOnly As Boolean, ByVal pExpPartOfContractAmt As Boolean,
                                      ByRef pAmountSpent As Double, ByRef pFullAmount As Double, ByVal pCN As SqlConnection)
        Const TE As String = "SELECT SUM((TEHours*TEBillRate) + (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) AS Amount FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID=@p0"
        Const ELCOST As String = "SELECT SUM(ELCost*ELUnits) AS Amount FROM ExpenseLog WHERE ProjectID=@p0"
        Const ELBILL As String = "SELECT SUM((ELCost*ELUnits) * (1+(ELMarkup/100)) * (1+(ELTax1+ELTax2+ELTax3)/100)) AS Amount FROM ExpenseLog WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID=@p0"
        Dim ls_Full As String = If(pExpPartOfContractAmt, TE & " UNION ALL " & ELCOST & " AND ELBillable=0 UNION ALL " & ELBILL, TE & " UNION ALL " & ELCOST & " AND ELXtra=0")
        pFullAmount = Val(gf_ExecuteQueryScalar("SELECT SUM(Amount) AS AmountSpent FROM (" & ls_Full & ") AS Q1", pCN, pProjectID))
        If pEvaluateTEELBillableOnly Then
            pAmountSpent = Val(gf_ExecuteQueryScalar("SELECT SUM(Amount) AS EvalAmount FROM (" & TE & " AND TEBill=-1 UNION ALL " & ELBILL & ") AS Q1", pCN, pProjectID))
        Else
            pAmountSpent = pFullAmount
        End If
    End Sub

    ''' <summary>Retainer paid, less retainer applied to invoices, less unbilled billable time.</summary>
    Public Function gp_CheckRetainer(ByVal pProjectID As String) As Double
        Dim ld_Paid As Double = Val(gf_ExecuteQueryScalar("SELECT SUM(Payment.PayAmt) FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID " &
                                                         "WHERE TransactionTable.ProjectID = @p0 AND Payment.PayRetainer = -1", cnGlobal, pProjectID))
        Dim ld_Applied As Double = Val(gf_ExecuteQueryScalar("SELECT SUM(InvRetainerAmtApplied) FROM TransactionTable WHERE InvRetainerAmtApplied <> 0 AND ProjectID = @p0", cnGlobal, pProjectID))
        Dim ld_Time As Double = Val(gf_ExecuteQueryScalar("SELECT SUM(TEHours*TEBillRate) FROM TimeEntry WHERE TEBill = -1 AND ProjectID = @p0 " &
                                                         "AND (TEBillStatus = 'N' OR TEBillStatus IS NULL OR TEBillStatus = '')", cnGlobal, pProjectID))
        Return Math.Round(ld_Paid - ld_Applied - ld_Time, DecimalPlaces)
    End Function
#End Region

#Region "Work flow and linked files"
    Private Function fp_EntryTable(ByVal pEntryType As Integer, ByRef pKey As String) As String
        Select Case pEntryType
            Case enTables.ExpenseLog : pKey = "ELID" : Return "ExpenseLog"
            Case enTables.TimeEntries : pKey = "TEID" : Return "TimeEntry"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Resolves [[My Manager]] (the employee's manager), [[Client Manager]] (the client's
    ''' employee) and [[Project Manager]] (the project's employee) for a time or expense entry; the
    ''' project's employee when the first two are empty.
    ''' </summary>
    Public Function gp_GetSubmitToID(ByVal pSentTo As String, ByVal pEmployeeID As String, ByVal pLinkedRecordID As String, ByVal pEntryType As Integer, ByVal pCN As SqlConnection) As String
        Dim ls_Key As String = ""
        Dim ls_Table As String = fp_EntryTable(pEntryType, ls_Key)
        If ls_Table = "" Then Return pSentTo
        Dim ls_ProjectID As String = gf_ExecuteQueryScalar("SELECT ProjectID FROM " & ls_Table & " WHERE " & ls_Key & " = @p0", pCN, "{" & pLinkedRecordID & "}")
        Dim ls_ID As String = ""
        If pSentTo = "[[My Manager]]" Then
            ls_ID = gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = @p0", pCN, pEmployeeID)
        ElseIf pSentTo = "[[Client Manager]]" Then
            ls_ID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID = @p0", pCN, ls_ProjectID)
        End If
        If ls_ID.Trim = "" Then ls_ID = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = @p0", pCN, ls_ProjectID)
        Return ls_ID
    End Function

    ''' <summary>
    ''' Adds a WorkFlow row for a record (sent to the first submitter when SentTo is empty), unless
    ''' its latest row already holds the same action for the same person. LastUpdated stays later
    ''' than every row so far. ar_Values (date, employee, project, activity/expense, hours/units) and
    ''' the mail arguments describe the entry for notifications, which the library does not send.
    ''' </summary>
    Public Function gf_WriteToWorkFlow(ByVal LinkedRecordID As String, ByVal EntryType As Integer, ByVal WorkFlowAction As Integer, ByVal ActionBy As String,
                                       ByVal SentTo As String, ByVal Notes As String, ByVal WorkFlowType As String,
                                       ByVal ps_EmailTo() As String, ByVal pGrid As Object, ByVal psEmpID As String, ByVal piIndex As Integer,
                                       ByVal ar_Values() As String, ByVal pCN As SqlConnection) As Boolean
        Try
            If LinkedRecordID = "" Then Return False
            If SentTo Is Nothing OrElse SentTo.Trim = "" Then
                SentTo = gf_ExecuteQueryScalar("SELECT ActionBy FROM WorkFlow WHERE EntryType = @p0 AND LinkedRecordID = @p1 AND WorkFlowAction = 1", pCN, EntryType, LinkedRecordID)
            End If
            Dim ls_Latest As String = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM WorkFlow WHERE EntryType = @p0 AND LinkedRecordID = @p1 AND WorkFlowType = @p2 " &
                                                            "AND WorkFlowAction = @p3 AND SentTo = @p4 AND LastUpdated = (SELECT MAX(LastUpdated) FROM WorkFlow " &
                                                            "WHERE LinkedRecordID = @p1 AND WorkFlowType = @p2)", pCN, EntryType, LinkedRecordID, WorkFlowType, WorkFlowAction, SentTo)
            If Val(ls_Latest) > 0 Then Return False
            Dim ld_Now As Date = Date.UtcNow
            Dim ls_Max As String = gf_ExecuteQueryScalar("SELECT MAX(LastUpdated) FROM WorkFlow", pCN)
            If ls_Max <> "" AndAlso CDate(ls_Max) >= ld_Now Then ld_Now = CDate(ls_Max).AddSeconds(1)
            Return gf_ExecuteQuery("INSERT INTO WorkFlow (WorkFlowId, EventDate, LinkedRecordID, EntryType, WorkFlowAction, ActionBy, SentTo, Notes, WorkFlowType, LastUpdated) " &
                                   "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9)", pCN,
                                   "{" & Guid.NewGuid.ToString & "}", Now, LinkedRecordID, EntryType, WorkFlowAction, ActionBy, SentTo,
                                   If(Notes = "", Nothing, Notes), WorkFlowType, ld_Now) > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Deletes the whole work flow of a record, or (pbEntireFlow False) one WorkFlow row by its ID.</summary>
    Public Function gf_DeleteFromWorkFlow(ByVal pTable As enTables, ByVal psRecordID As String, Optional ByVal pbEntireFlow As Boolean = True,
                                          Optional ByVal lsCheckLatest As String = Nothing, Optional ByVal lsWorkFlowType As String = Nothing) As Integer
        If pbEntireFlow Then
            Return gf_ExecuteQuery("DELETE FROM WorkFlow WHERE EntryType = @p0 AND LinkedRecordID = @p1", cnGlobal, CInt(pTable), psRecordID)
        End If
        Return gf_ExecuteQuery("DELETE FROM WorkFlow WHERE WorkFlowId = @p0", cnGlobal, "{" & psRecordID & "}")
    End Function

    ''' <summary>Puts a work flow action on its time or expense entry: its approval status and approver.</summary>
    Public Function gf_UpdateTEELFromWorkFlow(ByVal pLinkedRecordID As String, ByVal pEntryType As Integer, ByVal pWorkFlowAction As Integer, ByVal pSentTo As String, ByVal pCN As SqlConnection) As Boolean
        Dim ls_Key As String = ""
        Dim ls_Table As String = fp_EntryTable(pEntryType, ls_Key)
        If ls_Table = "" Then Return False
        Return gf_ExecuteQuery("UPDATE " & ls_Table & " SET ApprovalStatus = @p0, ApprovedBy = @p1 WHERE " & ls_Key & " = @p2", pCN,
                               CStr(pWorkFlowAction), pSentTo, "{" & pLinkedRecordID & "}") > 0
    End Function

    ''' <summary>Sets HasLinkedFiles of an expense (entry type "1") or time (entry type "2") entry from its LinkedFiles rows.</summary>
    Public Function gf_UpdateTEELFromLinkedFiles(ByVal psLinkedID As String, ByVal psEntryType As String, ByVal pCN As SqlConnection) As Boolean
        Dim ls_Table As String = If(psEntryType = "1", "ExpenseLog", If(psEntryType = "2", "TimeEntry", ""))
        If ls_Table = "" Then Return False
        Dim ls_ID As String = "{" & psLinkedID.Trim("{"c, "}"c) & "}"
        Dim li_Has As Integer = If(Val(gf_ExecuteQueryScalar("SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = @p0 AND EntryType = @p1", pCN, ls_ID, CInt(psEntryType))) > 0, -1, 0)
        Return gf_ExecuteQuery("UPDATE " & ls_Table & " SET HasLinkedFiles = @p0 WHERE " & If(psEntryType = "1", "ELID", "TEID") & " = @p1", pCN, li_Has, ls_ID) > 0
    End Function

    Public Function gf_GetAttachementFilePath(ByVal pLinkedFileID As String, ByVal pCN As SqlConnection) As String
        Return gf_ExecuteQueryScalar("SELECT FileURL FROM LinkedFiles WHERE LinkedFileID = @p0", pCN, "{" & pLinkedFileID.Trim("{"c, "}"c) & "}")
    End Function
#End Region

End Module
