' Records a workflow action against a linked record by inserting rows into the WorkFlow table,
' after checking the record's current workflow state so that a repeated or out-of-order action is
' skipped or stored under a different action code. A blank recipient is filled from the record's
' earlier action-1 row or, for some entry types, from the vendor or employee on the source
' document. Actions other than 1 and 3 can fan out to every workflow type whose latest row is in a
' matching state, giving one insert per type. Each check looks only at the latest row, by
' LastUpdated, for the record and type. The function returns True only when every planned row was
' inserted.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Module mdlGProc

    ''' <summary>
    ''' Returns False when nothing is written: an empty LinkedRecordID, a state check that rejects
    ''' the action, or any exception. Notes is read but never changed, and the last four optional
    ''' parameters are not read in this body. WorkFlowAction and WorkFlowType are reassigned inside
    ''' the body, but they are passed ByVal, so the caller's values are not affected.
    ''' </summary>
    Public Function gf_WriteToWorkFlow(ByVal LinkedRecordID As String, _
                              ByVal EntryType As Integer, _
                              ByVal WorkFlowAction As Integer, _
                              ByVal ActionBy As String, _
                              ByVal SentTo As String, _
                               ByRef Notes As String, _
                              ByVal WorkFlowType As String, _
                              Optional ByRef ps_EmailTo() As String = Nothing, _
                              Optional ByRef pGrid As DataGrid = Nothing, _
                              Optional ByVal psEmpID As String = "", _
                              Optional ByVal piIndex As Integer = -1) As Boolean

        Dim sSQL As String = ""
        Dim sDate, sDateLastUpdated As String
        Dim WorkFlowId As String
        Dim rsWorkflow As String
        Dim SQLquery As String
        Dim dtWorkFlow As DataTable
        Dim i, k As Integer
        ' Holds the workflow types to write in the insert loop, one WorkFlow row per element.
        Dim ar_WorkFlowType() As String
        Dim dtTransactions As String
        Dim j As Integer
        Dim sLastUpdatedDate As String
        Try
            ' With no linked record there is nothing to attach a row to, so control leaves the Try
            ' block with nothing queried.
            If LinkedRecordID = "" Then Exit Try
            ' Doubling single quotes lets these values sit inside the SQL string literals built
            ' below; it has to happen before the first query uses them.
            LinkedRecordID = Replace(LinkedRecordID, "'", "''")
            ActionBy = Replace(ActionBy, "'", "''")
            ' A blank recipient is first taken from whoever performed the record's action-1 entry
            ' for this entry type.
            If SentTo.Trim = "" Then
                SQLquery = "SELECT ActionBy FROM WorkFlow WHERE "
                SQLquery = SQLquery & " EntryType = " & EntryType
                SQLquery = SQLquery & " AND LinkedRecordID = '" & LinkedRecordID & "'"
                SQLquery = SQLquery & " AND WorkFlowAction = " & 1
                SQLquery = SQLquery & " ;"
                ' The scalar result replaces the query text in the same variable and then becomes
                ' the recipient.
                SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                SentTo = SQLquery
                ' If still blank, entry types 11, 15 and 9 pull the recipient from their source
                ' documents; any other entry type keeps a blank SentTo.
                If SentTo.Trim = "" Then
                    If EntryType = 11 Then
                        SQLquery = "SELECT VendorID From VendorBill WHERE VendorBillID = "
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                            ' The Jet provider needs a GUID literal in the {guid {...}} form,
                            ' while other providers compare the key as a braced string.
                            SQLquery = SQLquery & " {guid {" & LinkedRecordID & "}}"
                        Else
                            SQLquery = SQLquery & " '{" & LinkedRecordID & "}'"
                        End If
                        SQLquery = SQLquery & ";"
                        SentTo = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))

                    ElseIf EntryType = 15 Then
                        SQLquery = "SELECT VendorID From PurchaseOrder WHERE POID = "
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                            SQLquery = SQLquery & " {guid {" & LinkedRecordID & "}}"
                        Else
                            SQLquery = SQLquery & " '{" & LinkedRecordID & "}'"
                        End If
                        SQLquery = SQLquery & ";"
                        SentTo = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))

                    ElseIf EntryType = 9 Then
                        ' MAX collapses several transaction lines with the same invoice number
                        ' into a single employee ID for the scalar call.
                        SQLquery = "SELECT MAX(EmployeeID) From TransactionTable WHERE TransactionInvNum = "
                        SQLquery = SQLquery & "'" & LinkedRecordID & "'"
                        SQLquery = SQLquery & ";"
                        SentTo = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    End If
                End If
            End If
            ' Escaped after the lookups because values read back from the database, and the
            ' caller's own value, have not had their quotes doubled.
            SentTo = Replace(SentTo, "'", "''")

            'check if workflow was already have first action
            ReDim Preserve ar_WorkFlowType(0)
            ' By default, only the caller's workflow type gets a row.
            ar_WorkFlowType(0) = WorkFlowType
            'populate workflowactions seperately next will get in the loop at insert part
            If WorkFlowAction <> 1 And WorkFlowAction <> 3 Then
                ' The derived table finds the newest LastUpdated for each record and type pair, so
                ' the join keeps only each pair's latest row.
                SQLquery = " SELECT DISTINCT Workflow.WorkFlowType FROM WorkFlow INNER JOIN"
                SQLquery = SQLquery & " (SELECT WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                SQLquery = SQLquery & " FROM WorkFlow GROUP BY WorkFlow.LinkedRecordID, WorkFlow.WorkFlowType) LastWFItems"
                SQLquery = SQLquery & " ON (WorkFlow.LinkedRecordID = LastWFItems.LinkedRecordID AND WorkFlow.WorkFlowType = LastWFItems.WorkFlowType AND WorkFlow.LastUpdated ="
                SQLquery = SQLquery & " LastWFItems.MaxofLastUpdated)"
                SQLquery = SQLquery & " WHERE (WorkFlow.EntryType = " & EntryType & ") "
                ' The state each action follows: 4 needs a latest action of 1 or 3, 5 needs 2, 0
                ' needs 1, and 2 needs anything but 2. Any other action code adds no action
                ' filter.
                If WorkFlowAction = 4 Then
                    SQLquery = SQLquery & " AND (WorkFlow.WorkFlowAction=1 OR WorkFlow.WorkFlowAction=3) "
                ElseIf WorkFlowAction = 5 Then
                    SQLquery = SQLquery & " AND (WorkFlow.WorkFlowAction=2) "
                ElseIf WorkFlowAction = 0 Then
                    SQLquery = SQLquery & " AND (WorkFlow.WorkFlowAction=1) "
                ElseIf WorkFlowAction = 2 Then
                    SQLquery = SQLquery & " AND (WorkFlow.WorkFlowAction<>2) "
                End If
                SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                SQLquery = SQLquery & ";"
                ' Returns the distinct types for this record whose latest row passes the filter
                ' above.
                dtWorkFlow = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), SQLquery)

                If dtWorkFlow.Rows.Count > 0 Then
                    ' The list is replaced only when the caller's type is not among the matches.
                    ' For example, if type A is requested but only B and C match, rows are written
                    ' for B and C and none for A. If A matches, or nothing matches, only A is
                    ' written.
                    If dtWorkFlow.Select("WorkFlowType = '" & Replace(WorkFlowType, "'", "''") & "'").Length = 0 Then
                        ReDim ar_WorkFlowType(0)
                        For i = 0 To dtWorkFlow.Rows.Count - 1
                            ' The array grows by one element per row, keeping the earlier entries.
                            ReDim Preserve ar_WorkFlowType(i)
                            ar_WorkFlowType(i) = dtWorkFlow.Rows(i)("WorkFlowType").ToString
                        Next
                    End If
                End If
            End If


            ' Each pass checks one type against its latest row and either inserts a row or leaves
            ' the function. A Return False on a later type does not remove rows already inserted
            ' for earlier types.
            For j = 0 To ar_WorkFlowType.Length - 1
                ' The current type is escaped for the SQL literals that follow. The caller's
                ' WorkFlowType value is no longer used after this point.
                WorkFlowType = Replace(ar_WorkFlowType(j), "'", "''")
                'first check if we do not need to do this action
                'if delete item and has already the same action
                If WorkFlowAction = 3 Then
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    ' Latest rows are grouped by record within this type only, so a row counts
                    ' only if the record's newest row of this type also has the requested
                    ' EntryType.
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 3
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' The record's latest row of this type is already action 3, so no duplicate is
                    ' written.
                    If SQLquery <> "0" Then
                        Return False
                    Else
                        'now if is delete check also if it was first created
                        SQLquery = "SELECT Count(*) FROM WorkFlow "
                        SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                        SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                        SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                        SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                        SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                        SQLquery = SQLquery & " WHERE "
                        SQLquery = SQLquery & " EntryType = " & EntryType
                        SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                        SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                        SQLquery = SQLquery & " AND WorkFlowAction = " & 1
                        SQLquery = SQLquery & ";"
                        SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                        ' When the latest row is not an action 1, the entry is stored as action 1
                        ' instead of 3. Only one type is processed for action 3, so this change
                        ' affects only that single row.
                        If SQLquery = "0" Then
                            WorkFlowAction = 1
                        Else
                            SQLquery = "SELECT Count(*) FROM WorkFlow "
                            SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                            SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                            SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                            SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                            SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                            SQLquery = SQLquery & " WHERE "
                            SQLquery = SQLquery & " EntryType = " & EntryType
                            SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                            SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                            ' The latest row is known to be action 1 here, so this counts it only
                            ' when it was sent to the same recipient. In that case the action is
                            ' skipped; a different recipient lets action 3 be written.
                            SQLquery = SQLquery & " AND ((WorkFlowAction <> 1 ) OR (WorkFlowAction = 1 AND SentTo = '" & SentTo & "' ))"
                            SQLquery = SQLquery & ";"
                            SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                            If SQLquery <> "0" Then
                                Return False
                            End If
                        End If
                    End If
                ElseIf WorkFlowAction = 0 Then
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 0
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' The latest row is already action 0.
                    If SQLquery <> "0" Then
                        Return False
                    End If
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 1
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' Action 0 requires the latest row of this type to be action 1.
                    If SQLquery = "0" Then
                        Return False
                    End If
                ElseIf WorkFlowAction = 5 Then
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 5
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    If SQLquery <> "0" Then
                        Return False
                    End If
                ElseIf WorkFlowAction = 1 Then
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 1
                    SQLquery = SQLquery & " AND SentTo = '" & SentTo & "'"
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' The latest row already sends this record to the same recipient.
                    If SQLquery <> "0" Then
                        Return False
                    End If
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 2
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' Action 1 cannot follow a latest action 2.
                    If SQLquery <> "0" Then
                        Return False
                    End If
                    ' With the same-recipient and action-2 cases already excluded, the largest
                    ' latest action decides the outcome.
                    SQLquery = "SELECT MAX(WorkFlowAction) AS WorkFlowAction FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' No latest row (empty result), or a latest action of 0 or 4, lets action 1 be
                    ' written unchanged.
                    If SQLquery = "" Or SQLquery = "0" Or SQLquery = "4" Then
                    ElseIf SQLquery = "1" Then
                        ' A latest action 1 here must have a different recipient. For example,
                        ' action 1 to A, then action 1 to B, stores the second row as action 3 to
                        ' B.
                        WorkFlowAction = 3
                    Else ' For all cases
                        ' Any other latest action, such as 3 or 5, blocks action 1.
                        Return False
                    End If
                ElseIf WorkFlowAction = 2 Then
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND (WorkFlowAction = " & 2 & " OR WorkFlowAction = " & 1 & " OR WorkFlowAction = " & 3 & ")"
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' Only a record that already has an action 1, 2 or 3 in its history is checked
                    ' for a latest action 2. A record with none of these gets action 2 without
                    ' that check.
                    If SQLquery <> "0" Then
                        'now we check if we already insert that action(in case that we twise item
                        SQLquery = "SELECT Count(*) FROM WorkFlow "
                        SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                        SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                        SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                        SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                        SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                        SQLquery = SQLquery & " WHERE "
                        SQLquery = SQLquery & " EntryType = " & EntryType
                        SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                        SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                        SQLquery = SQLquery & " AND WorkFlowAction = " & 2
                        SQLquery = SQLquery & ";"
                        SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                        ' The latest row is already action 2, so the same action is not written
                        ' twice.
                        If SQLquery <> "0" Then
                            Return False
                        End If
                    End If
                ElseIf WorkFlowAction = 4 Then
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND (WorkFlowAction = " & 1 & " OR WorkFlowAction = " & 3 & ")"
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' The latest row is neither action 1 nor action 3.
                    If SQLquery = "0" Then
                        Return False
                    End If
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 4
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' The latest row is already action 4.
                    If SQLquery <> "0" Then
                        Return False
                    End If
                    SQLquery = "SELECT Count(*) FROM WorkFlow "
                    SQLquery = SQLquery & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                    SQLquery = SQLquery & " FROM WorkFlow WHERE WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                    SQLquery = SQLquery & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                    SQLquery = SQLquery & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                    SQLquery = SQLquery & " WHERE "
                    SQLquery = SQLquery & " EntryType = " & EntryType
                    SQLquery = SQLquery & " AND WorkFlow.LinkedRecordID = '" & LinkedRecordID & "'"
                    SQLquery = SQLquery & " AND WorkFlowType = '" & WorkFlowType & "'"
                    SQLquery = SQLquery & " AND WorkFlowAction = " & 2
                    SQLquery = SQLquery & ";"
                    SQLquery = gf_ExecuteQueryScalar(SQLquery, HttpContext.Current.Session("cnGlobal"))
                    ' The latest row is action 2.
                    If SQLquery <> "0" Then
                        Return False
                    End If
                End If
                ' A new GUID key is generated for each row, so each workflow type in a fan-out
                ' gets its own row ID.
                WorkFlowId = System.Guid.NewGuid.ToString
                rsWorkflow = "INSERT INTO WorkFlow(WorkFlowId,EventDate,LinkedRecordID,EntryType,WorkFlowAction,ActionBy"
                rsWorkflow = rsWorkflow & ",SentTo,Notes,WorkFlowType,LastUpdated) VALUES("
                ' The key uses the same provider-specific GUID syntax as the vendor lookups above.
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                    rsWorkflow = rsWorkflow & " {guid {" & WorkFlowId & "}},"
                Else
                    rsWorkflow = rsWorkflow & " '{" & WorkFlowId & "}',"
                End If
                ' EventDate is local time: a quoted string for the SQL provider and a #-delimited
                ' date literal for the others.
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    rsWorkflow = rsWorkflow & "'" & MakeUSDATE(Now, False) & "','"
                Else
                    rsWorkflow = rsWorkflow & "#" & MakeUSDATE(Now, False) & "#,'"
                End If
                rsWorkflow = rsWorkflow & LinkedRecordID & "',"
                rsWorkflow = rsWorkflow & EntryType.ToString & ","
                rsWorkflow = rsWorkflow & WorkFlowAction.ToString & ",'"
                rsWorkflow = rsWorkflow & ActionBy & "','"
                rsWorkflow = rsWorkflow & SentTo & "',"
                ' An empty note is stored as NULL; otherwise its quotes are doubled here, because
                ' Notes was not escaped earlier.
                rsWorkflow = rsWorkflow & If(Notes = "", "NULL", "'" & Replace(Notes, "'", "''") & "'") & ",'"
                ' Uses the same escaped type as WorkFlowType in this pass.
                rsWorkflow = rsWorkflow & Replace(ar_WorkFlowType(j), "'", "''") & "',"
                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                    ' LastUpdated is in UTC, unlike EventDate. Option Strict Off lets the Date be
                    ' held in a String and converted back with CDate.
                    sDate = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    sLastUpdatedDate = "SELECT MAX(LastUpdated) FROM Workflow ;"
                    ' The newest LastUpdated across the whole table, not just this record.
                    sLastUpdatedDate = gf_ExecuteQueryScalar(sLastUpdatedDate, HttpContext.Current.Session("cnGlobal"))
                    If sLastUpdatedDate <> "" Then
                        ' Keeps LastUpdated increasing across inserts. For example, if the table's
                        ' maximum is 10:00:00 and the UTC time now is also 10:00:00, the row gets
                        ' 10:00:01. Several inserts within one second therefore still get distinct
                        ' values.
                        If CDate(sLastUpdatedDate) >= CDate(sDate) Then
                            sDate = CDate(sLastUpdatedDate).AddSeconds(1)
                        End If
                    End If
                    ' The SQL provider receives the value as a quoted ISO-format string.
                    sDate = gf_ConvertDateToISOFormat(sDate)
                    rsWorkflow = rsWorkflow & "'" & sDate & "'"
                Else
                    sDate = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    sDateLastUpdated = "SELECT MAX(LastUpdated) FROM Workflow ;"
                    sDateLastUpdated = gf_ExecuteQueryScalar(sDateLastUpdated, HttpContext.Current.Session("cnGlobal"))
                    If sDateLastUpdated <> "" Then
                        If CDate(sDateLastUpdated) >= CDate(sDate) Then
                            sDate = CDate(sDateLastUpdated).AddSeconds(1)
                        End If
                    End If
                    ' Other providers receive whatever gf_GetDecimalDate returns, appended without
                    ' quotes.
                    sDate = gf_GetDecimalDate(sDate)
                    rsWorkflow = rsWorkflow & sDate
                End If
                rsWorkflow = rsWorkflow & " );"
                ' One INSERT per workflow type. Nothing in this function wraps the inserts in a
                ' transaction.
                gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), rsWorkflow)
            Next
            ' Reached only when every type in the list has been inserted.
            Return True
        Catch ex As Exception
            ' Any exception, whether from a query, a CDate conversion or a session value, ends up
            ' here as False. Rows already inserted are kept.
            Return False
        End Try
        ' Reached only through the empty-ID Exit Try, so the function returns the Boolean default,
        ' False.
        Exit Function

    End Function

End Module
