' Serves the mobile calls over the database named in the settings file. ValidateUser builds a
' connect string from that file, checks the login on a connection opened only for the check, and
' stores a TokenInfo under a new token in a shared dictionary. Every tokened operation goes
' through fp_Call: it looks the token up, opens the module-wide mdlGlobal connection with the
' token's connect string and employee, runs the work and closes the connection in a Finally. Read
' operations turn DataTables into contracts by column name with fp_ToList. Batch saves go through
' fp_Each, so a failing item becomes a failed ReturnStatus and the rest of the batch still runs.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.ServiceModel.Web
Imports System.Web.Hosting
Imports BQClassLibrary

''' <summary>
''' The mobile service. ValidateUser opens the data file named in the web suite's settings file
''' (appSettings "SettingsFile", default ..\..\004_WebSuite\src\Setting\BQWEBIS2012.ini; datafileID
''' names another database on the same server), checks the login and hands back a token: the key of
''' the open session (connect string, employee, security) kept in memory. Every other call passes it;
''' an unknown token gets HTTP 401. Each call opens the data file through 001 for its own work.
''' </summary>
Public Class BQOService
    Implements IBQOService

    ''' <summary>
    ''' Session state captured once at login and read by each tokened call. ConnectString reopens
    ''' the global connection on every call. The three security fields are copied into the static
    ''' settings of Project and Expense before those are queried.
    ''' </summary>
    Private Class TokenInfo
        Public ConnectString As String
        Public EmployeeID As String
        Public IsSecurityOn As Boolean
        Public TESecurity As String
        Public ELSecurity As String
        Public FileAttachmentPath As String
    End Class

    ''' <summary>
    ''' Key is the 32-digit token made in ValidateUser. Reads and writes take a SyncLock on the
    ''' dictionary itself, because service calls can run at the same time and Dictionary is not
    ''' built for concurrent writers.
    ''' </summary>
    Private Shared ReadOnly go_Tokens As New Dictionary(Of String, TokenInfo)
    ''' <summary>
    ''' Expense and Project keep their security in shared properties. This lock holds those
    ''' properties steady from the moment one call sets them until its query has read them, so
    ''' another token's values cannot be swapped in between.
    ''' </summary>
    Private Shared ReadOnly go_SecurityLock As New Object

#Region "Session"
    ''' <summary>
    ''' A relative setting is resolved against the site's physical folder when the service is
    ''' hosted, and against the AppDomain base folder otherwise. Backslashes become the platform
    ''' separator first, so a Windows-style value also resolves on other systems.
    ''' </summary>
    Private Shared Function fp_SettingsFile() As String
        Dim ls_File As String = ConfigurationManager.AppSettings("SettingsFile")
        If String.IsNullOrEmpty(ls_File) Then ls_File = Path.Combine("..", "..", "004_WebSuite", "src", "Setting", "BQWEBIS2012.ini")
        ls_File = ls_File.Replace("\", Path.DirectorySeparatorChar)
        Return Path.GetFullPath(Path.Combine(If(HostingEnvironment.ApplicationPhysicalPath, AppDomain.CurrentDomain.BaseDirectory), ls_File))
    End Function

    ''' <summary>Runs pWork on the token's data file, or answers 401 (and Nothing) for an unknown token.</summary>
    Private Shared Function fp_Call(Of T)(ByVal pTokenID As String, ByVal pWork As Func(Of TokenInfo, T)) As T
        Dim lo_Token As TokenInfo = Nothing
        SyncLock go_Tokens
            ' Appending "" turns a Nothing token into "", since Dictionary throws on a null key.
            ' "" is never a stored key, so that lookup simply fails.
            go_Tokens.TryGetValue(pTokenID & "", lo_Token)
        End SyncLock
        If lo_Token Is Nothing Then
            ' Outside a web context, such as a direct call in a test, no status is set, but
            ' Nothing is still returned, which is the default of T.
            If WebOperationContext.Current IsNot Nothing Then
                WebOperationContext.Current.OutgoingResponse.StatusCode = HttpStatusCode.Unauthorized
                WebOperationContext.Current.OutgoingResponse.StatusDescription = "Invalid or expired token."
            End If
            Return Nothing
        End If
        ' pWork reaches the database only through mdlGlobal.cnGlobal, so the connection must be
        ' opened here before it runs. The Finally closes it even when pWork throws, and the
        ' exception still goes on to the caller.
        mdlGlobal.gp_cnGlobal(True, lo_Token.ConnectString, lo_Token.EmployeeID)
        Try
            Return pWork(lo_Token)
        Finally
            mdlGlobal.gp_cnGlobal(False)
        End Try
    End Function

    ''' <summary>Rows of a data table as data contracts, filled by column name.</summary>
    Private Shared Function fp_ToList(Of T As New)(ByVal pTable As DataTable) As List(Of T)
        ' Throws instead of returning an empty list, so a failed read shows as a fault and not as
        ' "no rows".
        If pTable Is Nothing Then Throw New InvalidOperationException("The data file could not be read.")
        Dim lo_List As New List(Of T)
        For Each lo_Row As DataRow In pTable.Rows
            Dim lo_Item As New T
            For Each lo_Prop In GetType(T).GetProperties()
                ' A property with no matching column, or with a DBNull value, keeps whatever value
                ' the new instance already had.
                If Not pTable.Columns.Contains(lo_Prop.Name) OrElse IsDBNull(lo_Row(lo_Prop.Name)) Then Continue For
                Dim lo_Value As Object = lo_Row(lo_Prop.Name)
                If lo_Prop.PropertyType Is GetType(String) Then
                    ' Date columns become US-format text through MakeUSDATE, and other values
                    ' become text through ToString.
                    lo_Value = If(TypeOf lo_Value Is Date, mdlGlobal.MakeUSDATE(CDate(lo_Value)), lo_Value.ToString)
                End If
                ' Non-string properties are converted with invariant culture, so a column of
                ' another numeric type still fits, for example a small integer column into an
                ' Integer or Decimal property. A value that cannot be converted throws and fails
                ' the whole read.
                lo_Prop.SetValue(lo_Item, Convert.ChangeType(lo_Value, lo_Prop.PropertyType, CultureInfo.InvariantCulture), Nothing)
            Next
            lo_List.Add(lo_Item)
        Next
        Return lo_List
    End Function

    Private Shared Function fp_Table(ByVal pTable As String, ByVal pKey As String, ByVal pValue As String) As DataTable
        Dim lo_Table As DataTable = mdlGlobal.gf_GetDataTable("SELECT * FROM " & pTable & " WHERE " & pKey & " = @p0", mdlGlobal.cnGlobal, pValue)
        If lo_Table Is Nothing OrElse lo_Table.Rows.Count = 0 Then Throw New ArgumentException(pTable & " " & pValue & " does not exist.")
        Return lo_Table
    End Function

    Private Shared Function fp_Status(ByVal pRecordID As String, ByVal pStatus As Boolean, ByVal pMessage As String) As ReturnStatus
        ' Appending "" sends empty strings instead of nulls to the caller.
        Return New ReturnStatus With {.RecordID = pRecordID & "", .Status = pStatus, .Message = pMessage & ""}
    End Function

    ''' <summary>A record ID as the data file keeps it: GUIDs in braces, other keys as they are.</summary>
    Private Shared Function fp_RecordID(ByVal pID As String) As String
        Dim lo_Guid As Guid
        ' Guid.TryParse accepts the value with or without braces or hyphens and rewrites it as
        ' lowercase hyphenated digits inside braces. A value that is not a GUID, or Nothing (which
        ' becomes ""), passes through unchanged.
        Return If(Guid.TryParse(pID & "", lo_Guid), "{" & lo_Guid.ToString & "}", pID & "")
    End Function

    Private Shared Function fp_Date(ByVal pDate As String) As Date
        ' Parses with invariant culture, so numeric dates are read month first whatever the
        ' server's culture is. Text that cannot be parsed throws, and the item then fails.
        Return Date.Parse(pDate, CultureInfo.InvariantCulture)
    End Function
#End Region

    Public Function ValidateUser(ByVal pUserID As String, ByVal pPassword As String, Optional ByVal pBaseUrl As String = "", Optional ByVal pDataFileID As String = "") As ValidateUser Implements IBQOService.ValidateUser
        ' IsValid stays False and TokenID stays empty unless both login checks pass.
        Dim lo_Result As New ValidateUser With {.UserID = pUserID}
        Dim ls_Ini As String = fp_SettingsFile()
        ' Only SQL Server data files are supported. Any other provider, or a missing setting, ends
        ' the call here with a message and no connection opened.
        If GlobalProc.ff_GetSettings("APPSETTINGS", "DataProvider", ls_Ini).ToUpper <> "SQL" Then
            lo_Result.Message = "The data file is not set up, or is not a SQL Server data file."
            Return lo_Result
        End If
        ' A caller-supplied data file ID replaces the InitialCatalog setting, but the server name
        ' still comes from the settings file.
        Dim ls_Catalog As String = If(pDataFileID <> "", pDataFileID, GlobalProc.ff_GetSettings("APPSETTINGS", "InitialCatalog", ls_Ini))
        Dim lo_Token As New TokenInfo With {.FileAttachmentPath = GlobalProc.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", ls_Ini)}
        lo_Token.ConnectString = "Data Source=" & GlobalProc.ff_GetSettings("APPSETTINGS", "ServerName", ls_Ini) & ";Initial Catalog=" & ls_Catalog & ";"
        ' Val gives 0 for an empty or non-numeric UseWinAuth, so that case falls back to a SQL
        ' login with the decrypted stored password.
        If Val(GlobalProc.ff_GetSettings("APPSETTINGS", "UseWinAuth", ls_Ini)) = 0 Then
            lo_Token.ConnectString &= "User ID=" & GlobalProc.ff_GetSettings("APPSETTINGS", "UID", ls_Ini) & ";Password=" & GlobalProc.BQDecrypt(GlobalProc.ff_GetSettings("APPSETTINGS", "PWD", ls_Ini))
        Else
            lo_Token.ConnectString &= "Integrated Security = SSPI;"
        End If
        Try
            mdlGlobal.gp_cnGlobal(True, lo_Token.ConnectString)
            Dim ls_Message As String = ""
            Dim ls_ProdCode As String = GlobalProc.BQDecrypt(GlobalProc.ff_GetSettings("APPSETTINGS", "ProdCode", ls_Ini))
            ' AndAlso runs IsWebUser only after the password check passes. Either check can put
            ' the reason for refusal in ls_Message, which goes back to the caller.
            If GlobalProc.IsValidBQPassword(pUserID, pPassword, ls_Message, mdlGlobal.cnGlobal) AndAlso
               GlobalProc.IsWebUser(pUserID, ls_ProdCode, ls_Message, mdlGlobal.cnGlobal) Then
                ' The employee ID is read from mdlGlobal.gs_UserID after the checks, not from
                ' pUserID, and the security values are looked up for that employee.
                lo_Token.EmployeeID = mdlGlobal.gs_UserID
                lo_Token.IsSecurityOn = GlobalProc.CheckIsSecurityOn(mdlGlobal.cnGlobal)
                lo_Token.TESecurity = GlobalProc.getTimeEntrySecurity(lo_Token.EmployeeID, mdlGlobal.cnGlobal)
                lo_Token.ELSecurity = GlobalProc.getExpenseLogSecurity(lo_Token.EmployeeID, mdlGlobal.cnGlobal)
                ' The token is a new GUID written as 32 hex digits with no braces or hyphens.
                lo_Result.TokenID = Guid.NewGuid.ToString("N")
                SyncLock go_Tokens
                    go_Tokens(lo_Result.TokenID) = lo_Token
                End SyncLock
                lo_Result.IsValid = True
                lo_Result.EmployeeID = lo_Token.EmployeeID
                lo_Result.IsSecurityOn = lo_Token.IsSecurityOn
                lo_Result.TESecurity = lo_Token.TESecurity
                lo_Result.ELSecurity = lo_Token.ELSecurity
            End If
            ' The message is set whether or not the login passed.
            lo_Result.Message = ls_Message
        Catch ex As Exception
            ' A connection or lookup failure returns IsValid False with the error text instead of
            ' throwing to the caller.
            lo_Result.Message = "The data file could not be opened: " & ex.Message
        Finally
            ' The connection opened only for the check is always closed. Later calls reopen their
            ' own connection from the token.
            mdlGlobal.gp_cnGlobal(False)
        End Try
        Return lo_Result
    End Function

#Region "Lists"
    Public Function GetActivityList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pProjectID As String = "", Optional ByVal pWhereClause As String = "") As List(Of ActivityData) Implements IBQOService.GetActivityList
        Return fp_Call(pTokenID, Function(lo_Token)
                                     ' Employee control (activities assigned to the employee) unless the time
                                     ' security skips it; else the project's activity control.
                                     Dim ls_SQL As String = "SELECT * FROM (SELECT TOP " & GlobalProc.maxNumberOfRecords & " Activity.ActivityID, ActivityDescription, ActivityBillable, AC_MinHours FROM Activity "
                                     ' The employee's own activity list applies when security is
                                     ' on and the time security does not skip it. Otherwise, when
                                     ' a project is given and that project's activity control is
                                     ' on, the project's list applies. If neither case holds,
                                     ' every active activity is returned.
                                     If lo_Token.IsSecurityOn AndAlso Not mdlGlobal.gf_SkipEmployeeControl(lo_Token.TESecurity, "8") Then
                                         ls_SQL &= "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 2 AND EmployeeID = @p0) EC ON Activity.ActivityID = EC.ControlID "
                                     ElseIf pProjectID <> "" AndAlso mdlGlobal.gf_IsProjectControlOn(pProjectID, pEmployeeID, 2, mdlGlobal.cnGlobal) Then
                                         ls_SQL &= "INNER JOIN (SELECT ControlID FROM ProjectControl WHERE ControlType = 2 AND ProjectID = @p1) PC ON Activity.ActivityID = PC.ControlID "
                                     End If
                                     ls_SQL &= "WHERE IsInActive = 0 "
                                     ' Rows never stamped with LastUpdated are always returned, so
                                     ' an incremental fetch does not miss them.
                                     If pLastUpdated <> "" Then ls_SQL &= "AND ((LastUpdated > @p2) OR (LastUpdated IS NULL)) "
                                     ' The caller's filter goes in as SQL text inside parentheses,
                                     ' so an OR in it cannot widen past the other conditions.
                                     If pWhereClause <> "" Then ls_SQL &= "AND (" & pWhereClause & ") "
                                     ' The inner TOP keeps the most recently updated rows, up to
                                     ' maxNumberOfRecords. The outer SELECT then returns them
                                     ' ordered by ActivityID.
                                     ls_SQL &= "ORDER BY LastUpdated DESC) ActTemp ORDER BY ActivityID ASC"
                                     Return fp_ToList(Of ActivityData)(mdlGlobal.gf_GetDataTable(ls_SQL, mdlGlobal.cnGlobal, pEmployeeID, pProjectID, pLastUpdated))
                                 End Function)
    End Function

    Public Function GetExpenseList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pProjectID As String = "", Optional ByVal pWhereClause As String = "") As List(Of ExpenseData) Implements IBQOService.GetExpenseList
        Return fp_Call(pTokenID, Function(lo_Token)
                                     ' Each caller's security is set on the shared Expense
                                     ' properties and read by GetExpense within one lock, so
                                     ' concurrent tokens cannot mix.
                                     SyncLock go_SecurityLock
                                         Expense.isSecurityOn = lo_Token.IsSecurityOn
                                         Expense.ELSecurity = lo_Token.ELSecurity
                                         Return fp_ToList(Of ExpenseData)(Expense.GetExpense(mdlGlobal.cnGlobal, pEmployeeID, pLastUpdated, pProjectID, pWhereClause))
                                     End SyncLock
                                 End Function)
    End Function

    Public Function GetProjectList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of ProjectData) Implements IBQOService.GetProjectList
        Return fp_Call(pTokenID, Function(lo_Token)
                                     ' Same pattern as the expense list, except Project needs both
                                     ' the time and the expense security.
                                     SyncLock go_SecurityLock
                                         Project.isSecurityOn = lo_Token.IsSecurityOn
                                         Project.TESecurity = lo_Token.TESecurity
                                         Project.ELSecurity = lo_Token.ELSecurity
                                         Return fp_ToList(Of ProjectData)(Project.GetProject(mdlGlobal.cnGlobal, pEmployeeID, pLastUpdated, pWhereClause))
                                     End SyncLock
                                 End Function)
    End Function

    Public Function GetEmployeeList(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of EmployeeData) Implements IBQOService.GetEmployeeList
        ' Employee, time entry and expense log lists use no per-token security, so they need no
        ' lock.
        Return fp_Call(pTokenID, Function(lo_Token) fp_ToList(Of EmployeeData)(Employee.GetEmployee(mdlGlobal.cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)))
    End Function

    Public Function GetTimeEntry(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of TimeEntryData) Implements IBQOService.GetTimeEntry
        Return fp_Call(pTokenID, Function(lo_Token) fp_ToList(Of TimeEntryData)(TimeEntry.GetTimeEntry(mdlGlobal.cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)))
    End Function

    Public Function GetExpenseLog(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLastUpdated As String, Optional ByVal pWhereClause As String = "") As List(Of ExpenseLogData) Implements IBQOService.GetExpenseLog
        Return fp_Call(pTokenID, Function(lo_Token) fp_ToList(Of ExpenseLogData)(ExpenseLog.GetExpenseLog(mdlGlobal.cnGlobal, pEmployeeID, pLastUpdated, pWhereClause)))
    End Function
#End Region

#Region "Saves"
    ''' <summary>Runs pSave on each item; an item that throws gets its error as its status.</summary>
    Private Shared Function fp_Each(Of T)(ByVal pList As List(Of T), ByVal pID As Func(Of T, String), ByVal pSave As Func(Of T, ReturnStatus)) As List(Of ReturnStatus)
        ' A Nothing list gives an empty result. Otherwise there is one status per item, in input
        ' order.
        Dim lo_Result As New List(Of ReturnStatus)
        For Each lo_Item In If(pList, New List(Of T))
            Try
                lo_Result.Add(pSave(lo_Item))
            Catch ex As Exception
                ' pID supplies the item's own ID, so the caller can match a failure to what it
                ' sent.
                lo_Result.Add(fp_Status(pID(lo_Item), False, ex.Message))
            End Try
        Next
        Return lo_Result
    End Function

    ''' <summary>Status of a delete (pDone: the entry was found and deleted) or a save (pDone: saved).</summary>
    Private Shared Function fp_Outcome(ByVal pID As String, ByVal pDone As Boolean, ByVal pDelete As Boolean, ByVal pMessage As String) As ReturnStatus
        ' A delete counts as done only if the entry was found and the entry class reported exactly
        ' "Data deleted successfully.". A missing entry reports "Entry not found.". A save that
        ' succeeds gets the fixed success message, and a failed save passes the class's message
        ' on.
        If pDelete Then Return fp_Status(pID, pDone AndAlso pMessage = "Data deleted successfully.", If(pDone, pMessage, "Entry not found."))
        Return fp_Status(pID, pDone, If(pDone, "Data saved successfully.", pMessage))
    End Function

    Public Function SaveTimeEntryData(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pTimeEntryList As List(Of SaveTimeEntry)) As List(Of ReturnStatus) Implements IBQOService.SaveTimeEntryData
        Return fp_Call(pTokenID, Function(lo_Token) fp_Each(pTimeEntryList, Function(lo_Item) lo_Item.TEID, Function(lo_Item)
            Dim lo_TE As New BQTimeEntry.TimeEntry(mdlGlobal.cnGlobal, BQTimeEntry.DataBaseType.SQL) With {.TEID = lo_Item.TEID & ""}
            ' An empty TEID means a new entry, and short-circuiting skips the lookup. Otherwise
            ' GetTimeEntryDetails loads the stored entry into lo_TE, and its result decides
            ' between update and insert.
            Dim lb_Exists As Boolean = lo_Item.TEID <> "" AndAlso lo_TE.GetTimeEntryDetails(lo_Item.TEID)
            If lo_Item.ToBeDeleted Then
                If lb_Exists Then lo_TE.DeleteTimeEntry()
                ' Deleting an unknown ID deletes nothing and reports not found.
                Return fp_Outcome(lo_Item.TEID, lb_Exists, True, lo_TE.ReturnMessage)
            End If
            ' The stored hours are captured before TEHours is overwritten below, because
            ' UpdateTimeEntry takes the previous hours as its argument.
            Dim ld_PrevHrs As Double = If(lb_Exists, lo_TE.TEHours, 0)
            ' Each of the three lookups throws if its row is missing, which fails only this item.
            lo_TE.ProjectTable = fp_Table("Project", "ProjectID", lo_Item.ProjectID)
            lo_TE.ActivityTable = fp_Table("Activity", "ActivityID", lo_Item.ActivityID)
            lo_TE.EmployeeTable = fp_Table("Employee", "EmployeeID", pEmployeeID)
            ' Only new entries take their billable flag from the activity. An existing entry keeps
            ' the flag loaded from the data file.
            If Not lb_Exists Then lo_TE.Billable = CInt(lo_TE.ActivityTable.Rows(0)("ActivityBillable"))
            ' The increment comes from the database setting, with 0.25 as the default, and is
            ' applied to every entry saved here.
            lo_TE.MinimumTimeIncrement = Val(GlobalProc.GetSettings("FRMTIMECARD_TIMEINCR", "0.25", mdlGlobal.cnGlobal))
            ' ApprovedBy is the logged-in token's employee, which may differ from pEmployeeID, the
            ' employee the entries belong to.
            lo_TE.ApprovedBy = lo_Token.EmployeeID
            lo_TE.TEDate = fp_Date(lo_Item.TEDate)
            lo_TE.TEHours = lo_Item.TEHours
            ' aHours of 0 means "same as TEHours". For example, TEHours 1.5 with aHours 0 stores
            ' aHours 1.5.
            lo_TE.aHours = If(lo_Item.aHours <> 0, lo_Item.aHours, lo_Item.TEHours)
            lo_TE.Description = lo_Item.TEDescription & ""
            lo_TE.Memo = lo_Item.TEMemo & ""
            Dim lb_Saved As Boolean = If(lb_Exists, lo_TE.UpdateTimeEntry(ld_PrevHrs), lo_TE.InsertTimeEntry())
            ' A new entry reports the ID left in InsertedGUIDArray by the insert. The return and
            ' error messages are joined with a space for the failure case.
            Return fp_Outcome(If(lb_Exists, lo_Item.TEID, lo_TE.InsertedGUIDArray), lb_Saved, False, lo_TE.ReturnMessage & " " & lo_TE.ErrorMessage)
        End Function))
    End Function

    Public Function SaveExpenseEntryData(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pExpenseEntryList As List(Of SaveExpenseEntry)) As List(Of ReturnStatus) Implements IBQOService.SaveExpenseEntryData
        Return fp_Call(pTokenID, Function(lo_Token) fp_Each(pExpenseEntryList, Function(lo_Item) lo_Item.ELID, Function(lo_Item)
            Dim lo_EL As New BQExpenseLog.ExpenseEntry(mdlGlobal.cnGlobal, BQExpenseLog.DataBaseType.SQL) With {.ELID = lo_Item.ELID & ""}
            Dim lb_Exists As Boolean = lo_Item.ELID <> "" AndAlso lo_EL.GetExpenseEntryDetails(lo_Item.ELID)
            If lo_Item.ToBeDeleted Then
                ' In a single-line If the statement after the colon is also conditional, so the
                ' entry's own project, loaded by GetExpenseEntryDetails, is read only when the
                ' entry exists and is then deleted.
                If lb_Exists Then lo_EL.ProjectTable = fp_Table("Project", "ProjectID", lo_EL.ProjectID) : lo_EL.DeleteExpenseEntry()
                Return fp_Outcome(lo_Item.ELID, lb_Exists, True, lo_EL.ReturnMessage)
            End If
            lo_EL.ProjectTable = fp_Table("Project", "ProjectID", lo_Item.ProjectID)
            lo_EL.ExpenseTable = fp_Table("Expense", "ExpID", lo_Item.ExpID)
            lo_EL.EmployeeTable = fp_Table("Employee", "EmployeeID", pEmployeeID)
            If Not lb_Exists Then
                ' New expense entries take both the billable and the reimbursable flags from the
                ' expense item. Existing entries keep their stored flags.
                lo_EL.Billable = CInt(lo_EL.ExpenseTable.Rows(0)("ExpBillable"))
                lo_EL.Reimbursable = CInt(lo_EL.ExpenseTable.Rows(0)("Reimbursable"))
            End If
            lo_EL.ELDate = fp_Date(lo_Item.ELDate)
            lo_EL.Units = lo_Item.ELUnits
            lo_EL.ELCost = lo_Item.ELCost
            lo_EL.Description = lo_Item.ELDescription & ""
            lo_EL.Memo = lo_Item.ELMemo & ""
            ' Updates take no previous amount, unlike time entries.
            Dim lb_Saved As Boolean = If(lb_Exists, lo_EL.UpdateExpenseEntry(), lo_EL.InsertExpenseLog())
            Return fp_Outcome(If(lb_Exists, lo_Item.ELID, lo_EL.InsertedGUIDArray), lb_Saved, False, lo_EL.ReturnMessage & " " & lo_EL.ErrorMessage)
        End Function))
    End Function

    Public Function SaveSubmitalInfo(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pWorkFlowList As List(Of WorkFlowData)) As List(Of ReturnStatus) Implements IBQOService.SaveSubmitalInfo
        Return fp_Call(pTokenID, Function(lo_Token) fp_Each(pWorkFlowList, Function(lo_Item) lo_Item.LinkedRecordID, Function(lo_Item)
            Dim lo_WF As New WorkFlow(mdlGlobal.cnGlobal) With {.LinkedRecordID = lo_Item.LinkedRecordID, .EntryType = lo_Item.EntryType,
                .WorkFlowAction = CStr(lo_Item.WorkFlowAction), .SentTo = lo_Item.SentTo, .Notes = lo_Item.Notes,
                .WorkFlowType = lo_Item.WorkFlowType, .EmployeeID = pEmployeeID}
            Dim ls_Message As String = lo_WF.SaveWorkflow()
            ' Success means SaveWorkflow returned exactly "Success". Any other text counts as
            ' failure and is passed back as the message.
            Return fp_Status(lo_Item.LinkedRecordID, ls_Message = "Success", ls_Message)
        End Function))
    End Function

    Public Function GetGlobalSettings(ByVal pTokenID As String, ByVal pParamID As String, ByVal pDefaultValue As String) As List(Of ReturnStatus) Implements IBQOService.GetGlobalSettings
        ' The setting's value travels in Message and the parameter ID in RecordID. Status is
        ' always True, so a missing setting shows up only as the default value.
        Return fp_Call(pTokenID, Function(lo_Token) New List(Of ReturnStatus) From {fp_Status(pParamID, True, GlobalProc.GetSettings(pParamID, pDefaultValue & "", mdlGlobal.cnGlobal))})
    End Function
#End Region

#Region "Linked files"
    ''' <summary>Stores the file in the attachment folder and links it to the entry (1 expense, 2 time, ...).</summary>
    Public Function UploadFile(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pfileName As String, ByVal plinkedRecordID As String, ByVal pEntryType As Integer, ByVal pBaseUrl As String, ByVal imageStream As Stream) As ReturnStatus Implements IBQOService.UploadFile
        Return fp_Call(pTokenID, Function(lo_Token)
                                     ' The folder setting may be written with backslashes, so they
                                     ' are switched to the platform separator. CreateDirectory
                                     ' does nothing if the folder already exists.
                                     Dim ls_Folder As String = lo_Token.FileAttachmentPath.Replace("\", Path.DirectorySeparatorChar)
                                     Directory.CreateDirectory(ls_Folder)
                                     ' GetFileName drops any directory part of the client's name,
                                     ' so the file always lands in the attachment folder.
                                     Dim ls_Name As String = Path.GetFileName(pfileName)
                                     Dim ls_Path As String = Path.Combine(ls_Folder, ls_Name)
                                     Dim li_Copy As Integer = 0
                                     ' Adds a counter before the extension until the name is free.
                                     ' For example, if photo.jpg and photo1.jpg exist, the file is
                                     ' stored as photo2.jpg.
                                     Do While File.Exists(ls_Path)
                                         li_Copy += 1
                                         ls_Path = Path.Combine(ls_Folder, Path.GetFileNameWithoutExtension(ls_Name) & li_Copy & Path.GetExtension(ls_Name))
                                     Loop
                                     Using lo_File As FileStream = File.Create(ls_Path)
                                         imageStream.CopyTo(lo_File)
                                     End Using
                                     Dim ls_ID As String = Guid.NewGuid.ToString
                                     ' Stored as the web's upload stores it: the attachment path as set, "\", the file's name.
                                     Dim ls_URL As String = lo_Token.FileAttachmentPath & If(lo_Token.FileAttachmentPath.EndsWith("\"), "", "\") & Path.GetFileName(ls_Path)
                                     Dim li_Rows As Integer = mdlGlobal.gf_ExecuteQuery("INSERT INTO LinkedFiles (LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, LastUpdated, EmployeeID) " &
                                                                                        "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)", mdlGlobal.cnGlobal,
                                                                                        "{" & ls_ID & "}", fp_RecordID(plinkedRecordID), pEntryType, ls_URL, "File: " & Path.GetFileName(ls_Path), Date.UtcNow, pEmployeeID)
                                     ' The stored file is left in place when no row was inserted,
                                     ' and the caller gets a failed status with the new ID.
                                     If li_Rows <= 0 Then Return fp_Status(ls_ID, False, "The file was stored but could not be linked.")
                                     ' Refreshes the entry's linked-files flag once the link row
                                     ' exists.
                                     GlobalProc.UpdateTEELFromLinkedFiles(plinkedRecordID, CStr(pEntryType), mdlGlobal.cnGlobal)
                                     Return fp_Status(ls_ID, True, "File uploaded successfully = " & Path.GetFileName(ls_Path))
                                 End Function)
    End Function

    Public Function DownloadFile(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLinkedFileID As String, ByVal pBaseUrl As String) As Stream Implements IBQOService.DownloadFile
        Return fp_Call(pTokenID, Function(lo_Token)
                                     ' The stored path may use backslashes, so they are switched
                                     ' to the platform separator before the existence check.
                                     Dim ls_Path As String = GlobalProc.GetAttachementFilePath(pLinkedFileID, mdlGlobal.cnGlobal).Replace("\", Path.DirectorySeparatorChar)
                                     ' A missing row or file throws instead of returning an empty
                                     ' stream.
                                     If ls_Path = "" OrElse Not File.Exists(ls_Path) Then Throw New FileNotFoundException("The linked file does not exist.", ls_Path)
                                     If WebOperationContext.Current IsNot Nothing Then
                                         WebOperationContext.Current.OutgoingResponse.ContentType = "application/octet-stream"
                                         WebOperationContext.Current.OutgoingResponse.Headers("Content-Disposition") = "attachment; filename=" & Path.GetFileName(ls_Path)
                                     End If
                                     ' The open file stream is the response body. The database
                                     ' connection is closed by fp_Call before the stream is read.
                                     Return CType(File.OpenRead(ls_Path), Stream)
                                 End Function)
    End Function

    Public Function GetLinkedFiles(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal plinkedRecordID As String) As List(Of LinkedFile) Implements IBQOService.GetLinkedFiles
        Return fp_Call(pTokenID, Function(lo_Token)
                                     Dim lo_Table As DataTable = mdlGlobal.gf_GetDataTable("SELECT LinkedFileID, LinkedRecordID, EntryType, FileURL, Description, LastUpdated, EmployeeID FROM LinkedFiles " &
                                                                                          "WHERE LinkedRecordID = @p0 ORDER BY LastUpdated", mdlGlobal.cnGlobal, fp_RecordID(plinkedRecordID))
                                     ' fp_ToList adds one item per row in row order, so index i
                                     ' matches table row i below.
                                     Dim lo_List As List(Of LinkedFile) = fp_ToList(Of LinkedFile)(lo_Table)
                                     For i As Integer = 0 To lo_List.Count - 1
                                         ' FileName has no column of its own. Switching
                                         ' backslashes to slashes lets GetFileName take the last
                                         ' part of a Windows-style FileURL on any platform.
                                         lo_List(i).FileName = Path.GetFileName((lo_Table.Rows(i)("FileURL") & "").Replace("\", "/"))
                                     Next
                                     Return lo_List
                                 End Function)
    End Function

    ''' <summary>Operation 2 removes the link (and its file); any other refreshes the entry's linked-files flag.</summary>
    Public Function SaveLinkedFiles(ByVal pTokenID As String, ByVal pEmployeeID As String, ByVal pLinkedFileID As String, ByVal pOperation As Integer) As List(Of ReturnStatus) Implements IBQOService.SaveLinkedFiles
        Return fp_Call(pTokenID, Function(lo_Token)
                                     ' The ID is matched in braces whether or not the caller sent
                                     ' them; for example, abc and {abc} both become {abc}.
                                     Dim ls_ID As String = "{" & pLinkedFileID.Trim("{"c, "}"c) & "}"
                                     Dim lo_Table As DataTable = mdlGlobal.gf_GetDataTable("SELECT LinkedRecordID, EntryType, FileURL FROM LinkedFiles WHERE LinkedFileID = @p0", mdlGlobal.cnGlobal, ls_ID)
                                     ' An unknown ID does nothing and reports "Linked file not
                                     ' found.".
                                     If lo_Table Is Nothing OrElse lo_Table.Rows.Count = 0 Then Return New List(Of ReturnStatus) From {fp_Status(pLinkedFileID, False, "Linked file not found.")}
                                     If pOperation = 2 Then
                                         mdlGlobal.gf_ExecuteQuery("DELETE FROM LinkedFiles WHERE LinkedFileID = @p0", mdlGlobal.cnGlobal, ls_ID)
                                         ' FileURL is used as the file's path, so the file is
                                         ' removed only if that path exists on this server. The
                                         ' link row is deleted first in any case.
                                         Dim ls_Path As String = (lo_Table.Rows(0)("FileURL") & "").Replace("\", Path.DirectorySeparatorChar)
                                         If File.Exists(ls_Path) Then File.Delete(ls_Path)
                                     End If
                                     ' The entry's linked-files flag is refreshed after any
                                     ' operation, including a delete, using the record ID and type
                                     ' read before the row was removed.
                                     Dim lb_Done As Boolean = GlobalProc.UpdateTEELFromLinkedFiles(lo_Table.Rows(0)("LinkedRecordID").ToString, lo_Table.Rows(0)("EntryType").ToString, mdlGlobal.cnGlobal)
                                     Return New List(Of ReturnStatus) From {fp_Status(pLinkedFileID, lb_Done, If(lb_Done, "Linked files saved.", "The entry could not be updated."))}
                                 End Function)
    End Function
#End Region

#Region "Account host"
    ''' <summary>
    ''' No token is required. The account host fills ls_AccountID through the reference argument,
    ''' and an empty ID after the call counts as failure.
    ''' </summary>
    Public Function CreateNewAccount(ByVal pAccount As AccountData) As ReturnStatus Implements IBQOService.CreateNewAccount
        Dim ls_AccountID As String = ""
        Try
            Dim ls_Message As String = New BQOHostWebServices.BQOHostWebServices().CreateNewAccount(pAccount.CRMID, pAccount.Email, pAccount.FirstName, pAccount.LastName,
                pAccount.CompanyName, pAccount.Phone, pAccount.CountryName, pAccount.IndustryName, pAccount.AdminUserName, pAccount.AdminPassword, ls_AccountID)
            Return fp_Status(ls_AccountID, ls_AccountID <> "", ls_Message)
        Catch ex As Exception
            ' If the host cannot be called, the result is a failed status with the exception text
            ' instead of a fault.
            Return fp_Status(ls_AccountID, False, "The account host could not be reached: " & ex.Message)
        End Try
    End Function

    Public Function GetVersion() As Stream Implements IBQOService.GetVersion
        If WebOperationContext.Current IsNot Nothing Then WebOperationContext.Current.OutgoingResponse.ContentType = "text/plain"
        ' Returned as UTF-8 plain text; appending "" turns a Nothing version into an empty body.
        Return New MemoryStream(Text.Encoding.UTF8.GetBytes(New BQOHostWebServices.BQOHostWebServices().GetVersion() & ""))
    End Function
#End Region

End Class
