Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web

Namespace BQWebSuite_ProjectControl
Public Class DL_ProjectControl
    Inherits Variables_ProjectControl

#Region "Private Variables"
    Protected _ProjectControlID As String
    Protected _EmployeeControlID As String
    Protected _ControlType As Integer
    Protected _EControlType As Integer
    Protected _ControlID As String = String.Empty
    ''' <summary>
    ''' Set once, in UTC, when the object is created. Every insert from this instance writes that
    ''' same time, while the existing-row updates stamp the current time.
    ''' </summary>
    Protected _LastUpdated As Date = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
    Public Const GI_TOTAL_SEC_MODULES As Short = 72
#End Region

#Region "Object Properties"
    Public Property ProjectControlID As String
        Get
            Return _ProjectControlID
        End Get
        Set(value As String)
            _ProjectControlID = value
        End Set
    End Property 'ProjectControlID
    Public Property EmployeeControlID As String
        Get
            Return _EmployeeControlID
        End Get
        Set(value As String)
            _EmployeeControlID = value
        End Set
    End Property 'EmployeeControlID
    Public WriteOnly Property ControlType As BQENUMS.BQWS_ProjectControlType
        Set(value As BQENUMS.BQWS_ProjectControlType)
            ' These numbers are written to and matched against the ControlType column. Any other
            ' enum value leaves the previous number in place, which is 0 if never set.
            If value = BQENUMS.BQWS_ProjectControlType.Employee Then
                _ControlType = 1
            ElseIf value = BQENUMS.BQWS_ProjectControlType.Activity Then
                _ControlType = 2
            ElseIf value = BQENUMS.BQWS_ProjectControlType.Expense Then
                _ControlType = 3
            End If
        End Set
    End Property 'ControlType
    Public WriteOnly Property EControlType As BQENUMS.BQWS_EmployeeControlType
        Set(value As BQENUMS.BQWS_EmployeeControlType)
            ' Same numbering for the EmployeeControl table, with Project taking the number that
            ' Employee takes in ControlType.
            If value = BQENUMS.BQWS_EmployeeControlType.Project Then
                _EControlType = 1
            ElseIf value = BQENUMS.BQWS_EmployeeControlType.Activity Then
                _EControlType = 2
            ElseIf value = BQENUMS.BQWS_EmployeeControlType.Expense Then
                _EControlType = 3
            End If
        End Set
    End Property 'EControlType
    Public Property ControlID As String
        Get
            Return _ControlID
        End Get
        Set(value As String)
            _ControlID = value
        End Set
    End Property 'ControlID


#End Region

#Region "Database command objects"
    Protected oledbCmd As System.Data.OleDb.OleDbCommand
    Protected str_Query As System.Text.StringBuilder
    Protected str_QueryDel As System.Text.StringBuilder
#End Region
    Public Sub InsertPCItem(Optional ByVal pExistingControlID As String = "")
        '----------------------------------------------------------------------
        '' <Description>
        ''   Execute the Insert Query
        '' </Description>
        '' <Inputs>
        ''  
        '' </Inputs>
        '' <Return>
        ''  
        '' </Return>
        ''---------------------------------------------------------------------
        '----------------------------------------------------------------------
        'Control if record already
        '----------------------------------------------------------------------
        str_Query = New Text.StringBuilder
        ' oledbCmd is shared across calls, so it is created only once, and its text is reset after
        ' each use.
        If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        str_Query.Append("INSERT INTO ProjectControl (ProjectControlID,ProjectID,ControlType,ControlID,Billable,Classification,LastUpdated) Values (")
        ' A fresh GUID is assigned before the existence check. So even when the row already exists
        ' and no insert runs, ProjectControlID ends up holding a GUID that was never stored.
        _ProjectControlID = System.Guid.NewGuid().ToString
        If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(_ProjectControlID)
            str_Query.Append("},'")
        Else
            str_Query.Append("'{")
            str_Query.Append(_ProjectControlID)
            str_Query.Append("}','")
        End If
        str_Query.Append(Replace(_ProjectID, "'", "''"))
        str_Query.Append("',")
        str_Query.Append(_ControlType)
        str_Query.Append(",'")
        str_Query.Append(Replace(_ControlID, "'", "''"))
        str_Query.Append("','")
        str_Query.Append(_Billable)
        str_Query.Append("','")
        str_Query.Append(Replace(_EClassification, "'", "''"))
        str_Query.Append("','")
        str_Query.Append(MakeUSDATE(_LastUpdated, True))
        str_Query.Append("');")
        oledbCmd.CommandType = CommandType.Text
        ' Set before the check. DeletePCItem keeps this connection because it only assigns
        ' oledbConn when none is set.
        oledbCmd.Connection = GetConnection()

        'Control if record already 
        Dim strSql As New Text.StringBuilder
        Try
            strSql.Append("SELECT COUNT(*) FROM ProjectControl WHERE (")
            strSql.Append("ProjectID='")
            strSql.Append(Replace(_ProjectID, "'", "''"))
            strSql.Append("' AND ControlType=")
            strSql.Append(_ControlType)
            strSql.Append(" AND ControlID='")
            strSql.Append(Replace(_ControlID, "'", "''"))
            strSql.Append("');")

            ' The check and the optional update run on the session connection, while the insert
            ' runs on oledbCmd's own connection. If the count fails or is not a number, the
            ' exception is swallowed and the insert below still runs.
            If Integer.Parse(gf_ExecuteQueryScalar(strSql.ToString, HttpContext.Current.Session("cnGlobal"))) > 0 Then
                ' An existing row is only touched when pExistingControlID is given. Even then,
                ' only its Billable and LastUpdated change.
                If pExistingControlID <> "" Then
                    If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                        ' In Access the id sits unquoted inside braces and the date inside #
                        ' delimiters. The id is therefore passed through GuidLiteralText rather
                        ' than escaped.
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE ProjectControl SET Billable=" & _Billable & ",LastUpdated=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#  WHERE ProjectControlID= {" & GuidLiteralText(pExistingControlID) & "}")
                    Else
                        ' Here the id is compared as text, so it must match the stored value
                        ' exactly, braces included.
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE ProjectControl SET Billable=" & _Billable & ", LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE  ProjectControlID='" & Replace(pExistingControlID, "'", "''") & "'")
                    End If
                End If
                ' Leaving here skips the insert, so an existing ProjectID, ControlType and
                ' ControlID combination is never added twice.
                Exit Sub
            Else
                ' Runs only when the count is zero. It reuses oledbCmd and overwrites its command
                ' text, which is why the insert text is assigned again in the next block.
                DeletePCItem()
            End If
        Catch ex As Exception
        Finally
            strSql = Nothing
            oledbCmd.CommandText = Nothing
            If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        End Try
        Try
            oledbCmd.CommandText = str_Query.ToString
            oledbCmd.ExecuteNonQuery()
        Catch ex_2 As Exception
            Throw
            '============================================
            'Return error
            '============================================
        Finally
            str_Query = Nothing
            oledbCmd.CommandText = Nothing
        End Try
    End Sub
    Public Sub InsertECItem(Optional ByVal pExistingControlID As String = "")
        '----------------------------------------------------------------------
        '' <Description>
        ''   Execute the Insert Query
        '' </Description>
        '' <Inputs>
        ''  
        '' </Inputs>
        '' <Return>
        ''  
        '' </Return>
        ''---------------------------------------------------------------------
        '----------------------------------------------------------------------
        'Control if record already
        '----------------------------------------------------------------------
        str_Query = New Text.StringBuilder
        If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        str_Query.Append("INSERT INTO EmployeeControl (EmployeeControlID,EmployeeID,ControlType,ControlID,Billable,LastUpdated) Values (")
        _EmployeeControlID = System.Guid.NewGuid().ToString
        If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(_EmployeeControlID)
            str_Query.Append("},'")
        Else
            str_Query.Append("'{")
            str_Query.Append(_EmployeeControlID)
            str_Query.Append("}','")
        End If
        str_Query.Append(Replace(_EmployeeID, "'", "''"))
        str_Query.Append("',")
        str_Query.Append(_EControlType)
        str_Query.Append(",'")
        str_Query.Append(Replace(_ControlID, "'", "''"))
        str_Query.Append("','")
        str_Query.Append(_Billable)
        str_Query.Append("','")
        str_Query.Append(MakeUSDATE(_LastUpdated, True))
        str_Query.Append("');")
        oledbCmd.CommandType = CommandType.Text
        ' Set before the check. DeleteECItem keeps this connection because it only assigns
        ' oledbConn when none is set.
        oledbCmd.Connection = GetConnection()

        'Control if record already 
        Dim strSql As New Text.StringBuilder
        Try
            strSql.Append("SELECT COUNT(*) FROM EmployeeControl WHERE (")
            strSql.Append("EmployeeID='")
            strSql.Append(Replace(_EmployeeID, "'", "''"))
            strSql.Append("' AND ControlType=")
            strSql.Append(_EControlType)
            strSql.Append(" AND ControlID='")
            strSql.Append(Replace(_ControlID, "'", "''"))
            strSql.Append("');")

            If Integer.Parse(gf_ExecuteQueryScalar(strSql.ToString, HttpContext.Current.Session("cnGlobal"))) > 0 Then
                If pExistingControlID <> "" Then
                    If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE EmployeeControl SET Billable=" & _Billable & ",LastUpdated=#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#  WHERE EmployeeControlID= {" & GuidLiteralText(pExistingControlID) & "}")
                    Else
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), "UPDATE EmployeeControl SET Billable=" & _Billable & ", LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "' WHERE  EmployeeControlID='" & Replace(pExistingControlID, "'", "''") & "'")
                    End If
                End If
                ' Leaving here skips the insert, so an existing EmployeeID, ControlType and
                ' ControlID combination is never added twice.
                Exit Sub
            Else
                ' Runs only when the count is zero. It reuses oledbCmd, so the insert text is
                ' assigned again below.
                DeleteECItem()
            End If
        Catch ex As Exception
        Finally
            strSql = Nothing
            oledbCmd.CommandText = Nothing
        End Try
        '----------------------------------------------------------------------
        Try
            oledbCmd.CommandText = str_Query.ToString
            oledbCmd.CommandType = CommandType.Text
            oledbCmd.ExecuteNonQuery()
        Catch ex_2 As Exception
            Throw
            '============================================
            'Return error
            '============================================
        Finally
            str_Query = Nothing
            oledbCmd.CommandText = Nothing
        End Try
    End Sub
    Public Sub DeletePCItemUsingProjectControlID()
        '----------------------------------------------------------------------
        '' <Description>
        ''   Execute the Delete Query
        '' </Description>
        '' <Inputs>
        ''
        '' </Inputs>
        '' <Return>
        ''  
        '' </Return>
        ''---------------------------------------------------------------------
        str_Query = New Text.StringBuilder
        If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        str_Query.Append("DELETE FROM PROJECTCONTROL WHERE PROJECTCONTROLID=")
        If _DatabaseType = BQENUMS.BQWS_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(GuidLiteralText(_ProjectControlID))
            str_Query.Append("}")
        Else
            str_Query.Append("'{")
            str_Query.Append(Replace(_ProjectControlID, "'", "''"))
            str_Query.Append("}'")
        End If
        oledbCmd.CommandText = str_Query.ToString
        oledbCmd.CommandType = CommandType.Text
        Try
            ' An existing connection on oledbCmd is kept; oledbConn is only used when none is set
            ' yet.
            If oledbCmd.Connection Is Nothing Then oledbCmd.Connection = oledbConn
            oledbCmd.ExecuteNonQuery()
        Catch ex As Exception
            '============================================
            'Return error
            '============================================
        Finally
            str_Query = Nothing
        End Try
    End Sub
    Public Sub DeletePCItem()
        ' The id is read before the delete because the row is gone afterwards. Only the first
        ' matching id is kept.
        Dim strID As String = "" 'for change history
        Dim str_QueryQuery As String
        str_QueryQuery = "SELECT ProjectControlID FROM ProjectControl WHERE ProjectID ='" & Replace(_ProjectID, "'", "''") & "'  AND ControlType =" & _ControlType & "  AND ControlID ='" & Replace(ControlID, "'", "''") & "';"
        strID = gf_ExecuteQueryScalar(str_QueryQuery, HttpContext.Current.Session("cnGlobal"))
        '----------------------------------------------------------------------
        str_QueryDel = New Text.StringBuilder
        If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        str_QueryDel.Append("DELETE FROM ProjectControl WHERE ")
        str_QueryDel.Append("(ProjectID='")
        str_QueryDel.Append(Replace(_ProjectID, "'", "''"))
        str_QueryDel.Append("' AND ControlType=")
        str_QueryDel.Append(_ControlType)
        str_QueryDel.Append(" AND ControlID='")
        str_QueryDel.Append(Replace(_ControlID, "'", "''"))
        str_QueryDel.Append("');")
        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text
        Try
            If oledbCmd.Connection Is Nothing Then oledbCmd.Connection = oledbConn
            ' History is written only when a row was really deleted and an id was found. If the
            ' session has no gs_UserID, the error is swallowed after the rows are already deleted,
            ' and no history is written.
            If oledbCmd.ExecuteNonQuery() > 0 Then
                If strID <> "" Then
                    gp_ChangeIDHistoryAddRecord(1, "ProjectControl", strID, strID, HttpContext.Current.Session("gs_UserID").ToString)
                End If
            End If
        Catch ex As Exception
            '============================================
            'Return error
            '============================================
        Finally
            str_QueryDel = Nothing
        End Try
    End Sub
    Public Sub DeleteECItem()
        ' Same order as DeletePCItem: the id is read first, and history is recorded only after a
        ' successful delete.
        Dim strID As String = "" 'for change history

        Dim str_QueryQuery As String
        str_QueryQuery = "SELECT EmployeeControlID FROM EmployeeControl WHERE EmployeeID ='" & Replace(_EmployeeID, "'", "''") & "'  AND ControlType =" & _EControlType & "  AND ControlID ='" & Replace(ControlID, "'", "''") & "';"
        strID = gf_ExecuteQueryScalar(str_QueryQuery, HttpContext.Current.Session("cnGlobal"))
        '----------------------------------------------------------------------
        str_QueryDel = New Text.StringBuilder
        If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        str_QueryDel.Append("DELETE FROM EmployeeControl WHERE ")
        str_QueryDel.Append("(EmployeeID='")
        str_QueryDel.Append(Replace(_EmployeeID, "'", "''"))
        str_QueryDel.Append("' AND ControlType=")
        str_QueryDel.Append(_EControlType)
        str_QueryDel.Append(" AND ControlID='")
        str_QueryDel.Append(Replace(_ControlID, "'", "''"))
        str_QueryDel.Append("');")
        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text
        Try
            If oledbCmd.Connection Is Nothing Then oledbCmd.Connection = oledbConn
            ' Same rule as in DeletePCItem: a missing gs_UserID is swallowed after the delete,
            ' leaving no history.
            If oledbCmd.ExecuteNonQuery() > 0 Then
                If strID <> "" Then
                    gp_ChangeIDHistoryAddRecord(1, "EmployeeControl", strID, strID, HttpContext.Current.Session("gs_UserID").ToString)
                End If
            End If
        Catch ex As Exception
            '============================================
            'Return error
            '============================================
        Finally
            str_QueryDel = Nothing
        End Try
    End Sub
    Public Function GetDataTable(ByRef pcnGlobal As OleDb.OleDbConnection, ByVal SQL As String, ByVal pCurrentPage As Short, ByVal pPageSize As Short, Optional ByVal GetAllRows As Boolean = False) As DataTable
        '----------------------------------------------------------------------
        '' <Description>
        ''   Returns datatable
        '' </Description>
        '' <Inputs>
        ''   SQL.....you know what it is
        '' </Inputs>
        '' <Return>
        ''   Datatable......with your data
        '' </Return>
        ''---------------------------------------------------------------------
        Dim da As New OleDb.OleDbDataAdapter(SQL, pcnGlobal)
        Dim objTmpDS As New DataSet
        Dim objTmpTable As New DataTable
        Dim iLowerBound As Integer
        ' Pages are zero-based: page 2 with 25 rows per page starts at row 50 and returns rows 50
        ' to 74.
        iLowerBound = CInt(pCurrentPage) * pPageSize
        ' Any failure inside returns Nothing, so callers must check for it.
        Try
            'GetAllRows =  True Gets all the data in the DB
            If GetAllRows Then
                da.Fill(objTmpDS, "WS")
                objTmpTable = objTmpDS.Tables("WS")
                Return objTmpTable
            Else
                da.Fill(objTmpDS, iLowerBound, pPageSize, "WS")
                objTmpTable = objTmpDS.Tables("WS")
                Return objTmpTable
            End If
        Catch ex As Exception
            '============================================
            'Return error
            '============================================
            Return Nothing
        Finally
            objTmpTable.Dispose()
            objTmpDS.Dispose()
            da.Dispose()
        End Try
    End Function
    Public Sub DeletePCGroupItem(ByVal str_QueryDel As String)
        If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        ' The argument is a list of ids joined by ',' without the outer quotes, for example a','b,
        ' which becomes IN(?,?) with two parameters. An empty or Nothing list yields one
        ' empty-string parameter, so only rows with an empty ProjectID match.
        str_QueryDel = "DELETE FROM ProjectControl WHERE ProjectID IN(" + BuildInParameters(str_QueryDel) + ");"
        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text
        Try
            If oledbCmd.Connection Is Nothing Then oledbCmd.Connection = oledbConn
            oledbCmd.ExecuteNonQuery()
        Catch ex As Exception
            '============================================
            'Return error
            '============================================
        Finally
            str_QueryDel = Nothing
            ' Clearing here keeps these parameters from riding along on the next text command sent
            ' through the shared oledbCmd.
            oledbCmd.Parameters.Clear()
        End Try
    End Sub
    Public Sub DeleteECGroupItem(ByVal str_QueryDel As String)
        If oledbCmd Is Nothing Then oledbCmd = New System.Data.OleDb.OleDbCommand
        ' Same list format as DeletePCGroupItem, matched against EmployeeID.
        str_QueryDel = "DELETE FROM EmployeeControl WHERE EmployeeID IN(" + BuildInParameters(str_QueryDel) + ");"
        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text
        Try
            If oledbCmd.Connection Is Nothing Then oledbCmd.Connection = oledbConn
            oledbCmd.ExecuteNonQuery()
        Catch ex As Exception
            '============================================
            'Return error
            '============================================
        Finally
            str_QueryDel = Nothing
            oledbCmd.Parameters.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' OleDb binds ? markers by position, so the parameter names are not used; markers and
    ''' parameters are added in the same order. Any earlier parameters are cleared first.
    ''' </summary>
    Private Function BuildInParameters(ByVal pIDList As String) As String
        Dim arrIDs() As String = Split(If(pIDList, String.Empty), "','")
        Dim sbMarkers As New Text.StringBuilder
        oledbCmd.Parameters.Clear()
        For i As Integer = 0 To arrIDs.Length - 1
            If i > 0 Then sbMarkers.Append(",")
            sbMarkers.Append("?")
            oledbCmd.Parameters.AddWithValue("@p" & i.ToString, arrIDs(i))
        Next
        Return sbMarkers.ToString
    End Function

    ''' <summary>
    ''' Returns the text unchanged only when it parses as a GUID, otherwise an empty string. This
    ''' keeps anything but GUID text out of an unquoted Access literal.
    ''' </summary>
    Private Shared Function GuidLiteralText(ByVal pValue As String) As String
        Dim gValue As Guid
        If Guid.TryParse(pValue, gValue) Then Return pValue
        Return String.Empty
    End Function

    Public Function fp_GetSpecificSecurity(ByRef pcnGlobal As OleDb.OleDbConnection, ByVal pModuleID As Short, ByVal pSecurityItem As Short, ByVal pValue As Short, ByVal EmpID As String) As Boolean
        '----------------------------------------------------------------------
        '' <Description>
        ''   Gets the employee's setting for the specified security item.
        '' </Description>
        '' <Inputs>
        ''   pModuleID The Module (i.e. Contacts, Service, Billing) to check
        ''   pSecurityItem The security item (i.e. Admin, Read, Edit) that
        ''                 you are looking for.
        ''   pValue Optional parameter to return for the item id
        ''   EmpID The employee to check
        '' </Inputs>
        '' <Return>
        ''   True/False value for the security setting that is being checked.
        '' </Return>
        ''---------------------------------------------------------------------
        Dim bReturnVal As Boolean = False

        Try
            Dim dtProjectSecurity As New DataTable
            Dim drRows() As DataRow
            Dim sQuery As String = "SELECT * FROM SecurityTable Where EmployeeID = '" & Replace(EmpID, "'", "''") & "';"
            Dim intSize As Integer
            Dim arrItems() As String
            Dim sOutputValue As String = String.Empty

            dtProjectSecurity = gf_GetDataTable2(pcnGlobal, sQuery)
            intSize = DL_ProjectControl.GI_TOTAL_SEC_MODULES

            ' Only the first row for the module is read.
            drRows = dtProjectSecurity.Select("ModuleID=" & pModuleID)

            ' True only when the module row exists and the item is "0". A missing row, a list that
            ' is too short, any other value, or an error all give False. Errors include a negative
            ' item or a null Settings.
            If drRows.Length > 0 Then
                ' A trailing pipe leaves an empty last element. For example, "0|1|0|" gives four
                ' items, so item 2 is True and item 3 is "" and therefore False.
                arrItems = Split(CStr(drRows(0).Item("Settings")), "|")

                'This handels new security items.  If they have a security item built into
                'their security record they can still at least access the project.
                If pSecurityItem > arrItems.Length - 1 Then
                    Return False
                End If

                If arrItems(pSecurityItem) = "0" Then
                    Return True
                End If
            End If
        Catch ex As Exception
            bReturnVal = False
        End Try

        Return bReturnVal
    End Function 'fp_GetSpecificSecurity
    Public Function fp_SetSpecificSecurity(ByRef pcnGlobal As OleDb.OleDbConnection, ByVal pModuleID As Short, ByVal pSecurityItem As Short, ByVal pValue As Short, ByVal EmpID As String) As Boolean
        '----------------------------------------------------------------------
        '' <Description>
        ''   Updates the specified security item with the new setting.
        '' </Description>
        '' <Inputs>
        ''   pModuleID The Module (i.e. Contacts, Service, Billing) to check
        ''   pSecurityItem The security item (i.e. Admin, Read, Edit) that
        ''                 you are looking for.
        ''   pValue The new setting
        ''   EmpID The employee to update
        '' </Inputs>
        '' <Return>
        ''   True/False value for success/failure
        '' </Return>
        ''---------------------------------------------------------------------

        Dim bSuccess As Boolean
        Dim drRows() As DataRow
        Dim i, j As Integer
        Dim shCurrentValue As Short = 0
        Dim arrItems As String() ' Declare a dynamic array
        Dim shNewSize As Short = 0

        Dim sSQL As String
        Dim sSortString As String = String.Empty
        Dim intSize As Integer = 0
        Dim strSettings As String = String.Empty

        Try

            'Build the query off of a filter
            sSQL = "SELECT * FROM SecurityTable Where EmployeeID = '" & Replace(EmpID, "'", "''") & "';"

            'Setup the new database objects and return the data
            Dim dsProjects As New DataSet
            Dim daProjects As New OleDb.OleDbDataAdapter(New OleDb.OleDbCommand(sSQL, pcnGlobal))
            Dim cbProjects As New OleDb.OleDbCommandBuilder(daProjects)
            daProjects.Fill(dsProjects, "Security")

            'Set the conflict option 
            cbProjects.ConflictOption = ConflictOption.OverwriteChanges

            'Normally this is going to be 72.  But, if there becomes a need to expand and change the security levels
            '72 might change.  So, it's just way more flexible to not need to worry about it.
            intSize = DL_ProjectControl.GI_TOTAL_SEC_MODULES
            'Step 1 will be to set the current module's information and then put everything
            'back together.  It's much easier than trying to work on the entire thing
            'and we only want to change one.

            drRows = dsProjects.Tables("Security").Select("ModuleID=" & pModuleID)

            ' With no row for the module, nothing is written and False is returned; the row is not
            ' created here.
            If drRows.Length > 0 Then
                '.25.01.01|.25.01.02|.25.01.10| <---  This string.  So....split it
                arrItems = Split(CStr(drRows(0).Item("Settings")), "|")
                Dim intOldSize As Integer = arrItems.Length

                'If the current module has an item setting that we want, but it does not exist yet.
                'the array will increment to that size and default all of the settings to '1', as read only.
                'This should not happen, because the default settings record should be created at project
                'creation.  But, just in case, we can default the settings.
                If pSecurityItem > intOldSize - 1 Then
                    ' Missing items up to the requested one are filled with "1". For example,
                    ' "0|1|" splits to "0","1",""; setting item 4 to 0 gives "0|1|1|1|0|", with
                    ' the empty slot filled by the loop below.
                    ReDim Preserve arrItems(pSecurityItem)

                    For i = intOldSize To pSecurityItem
                        arrItems(i) = "1"
                    Next
                End If

                'Set the value here
                arrItems(pSecurityItem) = pValue

                'Start putting it all back together....
                For j = 0 To arrItems.Length - 1
                    'This will prevent the pipe from being placed on the last one that might
                    'have been added to the array in the security reset.
                    If j = arrItems.Length - 1 And arrItems(j) = "" Then
                        ' A trailing empty element is dropped. So "0|1|" with item 1 set to 0
                        ' becomes "0|0|" and does not gain an extra pipe.
                        Continue For
                    End If

                    'This is a security code insurance policy.  It will take care of instances
                    'where no security might have been assigned.  We want everything but 1 if
                    'no security is set.
                    If arrItems(j) = "" Then
                        arrItems(j) = "1"
                    End If

                    ' Every item, including the last, is followed by a pipe, matching the stored
                    ' format.
                    strSettings &= arrItems(j) & "|"
                Next

                'Now that the record is completely done, it's time to update.
                'Update
                drRows(0).BeginEdit()
                drRows(0).Item("Settings") = strSettings
                drRows(0).EndEdit()
                ' Sends the change through the adapter on pcnGlobal. A failure here is caught and
                ' returns False.
                daProjects.Update(dsProjects.Tables("Security"))

                bSuccess = True
            End If

        Catch ex As Exception
            bSuccess = False
        End Try

        Return bSuccess
    End Function 'fp_SetSpecificSecurity

End Class
End Namespace 'WebSuite.BQWebSuite_ProjectControl
