' Copies the items of a project's budget into project control items, and budgeted hours or units
' into employee project data. Each public Assign method first calls IsBudgetAssigned, which reads
' the project's BudgetID into m_BudgetID. It then checks that the budget row exists, builds a
' two-column array from a count query and a matching reader query, and calls InsertPCItem once per
' row. All queries share the inherited oledbCmd and connection, and each helper clears its
' CommandText and parameters before returning so the next one starts empty. m_BudgetID is set only
' by IsBudgetAssigned, so the other helpers depend on it having run first.
Imports Microsoft.VisualBasic
Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Data.OleDb
Namespace BQWebSuite_ProjectControl
Public Class ProjectControl_FromBudget
    Inherits DL_ProjectControl

    ''' <summary>
    ''' Filled only by IsBudgetAssigned from PROJECT.BudgetID. It is the parameter value for every
    ''' budget lookup and is exposed through BudgetIDAssignedToProject.
    ''' </summary>
    Private m_BudgetID As String = String.Empty
    ''' <summary>
    ''' Holds the SQL text of the query being run. The list helpers reset it to empty when they
    ''' finish.
    ''' </summary>
    Private m_Query As String = String.Empty
    ''' <summary>
    ''' Row total from a helper's count query, used to size that helper's result array. It is reset
    ''' to 0 afterwards.
    ''' </summary>
    Private m_RecordCount As Integer = 0

    ''' <summary>
    ''' Sets the connection string on the inherited connection, then replaces oledbConn with
    ''' whatever GetConnection returns and binds the text command to that connection.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.new()
        oledbCmd = New System.Data.OleDb.OleDbCommand
        oledbCmd.CommandType = Data.CommandType.Text
        oledbConn.ConnectionString = ConnectionString
        oledbConn = GetConnection()
        oledbCmd.Connection = oledbConn
    End Sub
    ''' <summary>
    ''' Same setup as the single-argument constructor, and also records the database type on the
    ''' base class.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String, ByVal DatabaseType As BQENUMS.BQWS_DataBaseType)
        MyBase.new()
        oledbCmd = New System.Data.OleDb.OleDbCommand
        oledbCmd.CommandType = Data.CommandType.Text
        oledbConn.ConnectionString = ConnectionString
        oledbConn = GetConnection()
        oledbCmd.Connection = oledbConn

        Me.DatabaseType = DatabaseType
    End Sub
    ''' <summary>
    ''' Stays empty until an Assign method has called IsBudgetAssigned. It reflects the project used
    ''' in the most recent call.
    ''' </summary>
    Public ReadOnly Property BudgetIDAssignedToProject() As String
        Get
            Return m_BudgetID
        End Get
    End Property

    'Replace the command's parameters with the given value, once for each placeholder
    Private Sub SetQueryParameters(ByVal value As String, ByVal count As Integer)
        ' OleDb placeholders are positional "?" marks, so the same value is added once per mark in
        ' order. For example, GetBudgetEmployees passes 4 for its four marks. A Nothing value is
        ' sent as an empty string.
        oledbCmd.Parameters.Clear()
        For index As Integer = 1 To count
            oledbCmd.Parameters.AddWithValue("?", If(value, String.Empty))
        Next
    End Sub

    ''' <summary>
    ''' Returns True only when the project row has a non-empty BudgetID, and stores that ID in
    ''' m_BudgetID as a side effect. If no row matches, ExecuteScalar gives Nothing, which VB
    ''' compares equal to String.Empty, so the result is False. An exception is swallowed and the
    ''' function falls through to its default of False.
    ''' </summary>
    Private Function IsBudgetAssigned() As Boolean
        m_Query = "SELECT BudgetID FROM PROJECT WHERE PROJECTID=?"
        oledbCmd.CommandText = m_Query
        SetQueryParameters(_ProjectID, 1)
        Try
            m_BudgetID = oledbCmd.ExecuteScalar
            If m_BudgetID <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            oledbCmd.CommandText = Nothing
            oledbCmd.Parameters.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the first column of the first Budget row matching m_BudgetID is non-empty.
    ''' No row or an empty value gives False. An exception is swallowed and the function returns the
    ''' Boolean default, False.
    ''' </summary>
    Private Function IsBudgetIDExisting() As Boolean
        m_Query = "SELECT * FROM Budget WHERE BudgetID=?"
        oledbCmd.CommandText = m_Query
        SetQueryParameters(m_BudgetID, 1)
        Try
            If oledbCmd.ExecuteScalar = String.Empty Or oledbCmd.ExecuteScalar Is Nothing Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
        Finally
            oledbCmd.CommandText = Nothing
            oledbCmd.Parameters.Clear()
        End Try
    End Function

    ''' <summary>
    ''' Two passes over the same filter: the first counts matching employees to size the array, the
    ''' second reads their EmployeeID and EmpTitle. An employee qualifies if Active and either named
    ''' directly in BudgetActivity or BudgetExpense for the budget, or a member of an employee group
    ''' (EGID) referenced there. Returns Nothing when the count is zero or reading fails.
    ''' </summary>
    Private Function GetBudgetEmployees() As String(,)
        m_Query = "SELECT Count(EmployeeID) FROM Employee " _
                & "WHERE Status = 'Active' AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID =?)) " _
                & "OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID " _
                & "WHERE BudgetActivity.BudgetID =?)) " _
                & "OR (EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID =?)) " _
                & "OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID " _
                & "WHERE BudgetExpense.BudgetID =?)))"
        oledbCmd.CommandText = m_Query
        SetQueryParameters(m_BudgetID, 4)
        ' Runs outside any Try block, so a failure of the count query reaches the caller uncaught.
        m_RecordCount = oledbCmd.ExecuteScalar

        ' With no qualifying rows, the shared command and fields are reset here because the early
        ' return skips the later Finally block.
        If m_RecordCount <= 0 Then
            If Not oledbCmd Is Nothing Then
                oledbCmd.CommandText = Nothing
                oledbCmd.Parameters.Clear()
            End If

            m_Query = String.Empty
            m_RecordCount = 0

            Return Nothing
        End If

        ' Bounds (count - 1, 1) give count rows by 2 columns; a count of 3 makes a 3 x 2 array of
        ' 6 cells. If the reader returned more rows than counted, the index would overflow and the
        ' Catch would return Nothing.
        Dim empAssignmentInfo(,) As String = New String(m_RecordCount - 1, 1) {}
        'Two columns to hold EmployeeID & EmpTItle 

        'Build the query that will retrieve the mentioned values
        m_Query = "SELECT EmployeeID,EmpTitle FROM Employee " _
                & "WHERE Status = 'Active' AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID =?)) " _
                & "OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID " _
                & "WHERE BudgetActivity.BudgetID =?)) " _
                & "OR (EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID =?)) " _
                & "OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID " _
                & "WHERE BudgetExpense.BudgetID =?)))"
        oledbCmd.CommandText = m_Query
        SetQueryParameters(m_BudgetID, 4)

        Dim rdr As OleDbDataReader = Nothing
        Dim intCounter As Integer = 0

        Try
            'Read the values stored in the DB and store them in the array
            rdr = oledbCmd.ExecuteReader
            While rdr.Read
                empAssignmentInfo(intCounter, 0) = rdr.Item("EmployeeID")
                ' Appending "" turns a DBNull title into an empty string instead of failing the
                ' String assignment.
                empAssignmentInfo(intCounter, 1) = rdr.Item("EmpTitle") & ""
                intCounter += 1
            End While
            Return empAssignmentInfo
        Catch ex As Exception
            Return Nothing
        Finally

            ' Closes the reader before the shared command is reused, whether the read succeeded or
            ' failed.
            If Not rdr Is Nothing Then rdr.Close()
            If Not oledbCmd Is Nothing Then
                oledbCmd.CommandText = Nothing
                oledbCmd.Parameters.Clear()
            End If
            m_Query = String.Empty
            m_RecordCount = 0


        End Try
    End Function

    ''' <summary>
    ''' Same two-pass pattern as GetBudgetEmployees, over activities whose isInActive is 0 or NULL.
    ''' Activities qualify if budgeted directly in BudgetActivity or through an activity group
    ''' (AGID). Only two placeholders, both given m_BudgetID.
    ''' </summary>
    Private Function GetBudgetActivities() As String(,)

        m_Query = "SELECT Count(ActivityID) FROM Activity  WHERE (isInActive = 0 or isInActive Is NULL) AND   ((ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID =?)) " _
                & "OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID " _
                & "WHERE BudgetActivity.BudgetID =?)))"
        oledbCmd.CommandText = m_Query
        SetQueryParameters(m_BudgetID, 2)
        m_RecordCount = oledbCmd.ExecuteScalar

        If m_RecordCount <= 0 Then
            If Not oledbCmd Is Nothing Then
                oledbCmd.CommandText = Nothing
                oledbCmd.Parameters.Clear()
            End If

            m_Query = String.Empty
            m_RecordCount = 0

            Return Nothing
        End If

        Dim actAssignmentInfo(,) As String = New String(m_RecordCount - 1, 1) {}
        'Two columns to hold ActivityID , billable status 

        'Build the query that will retrieve the mentioned values
        m_Query = "SELECT ActivityID,ActivityBillable FROM Activity  WHERE (isInActive = 0 or isInActive Is NULL) AND  ((ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID =?)) " _
                & "OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID " _
                & "WHERE BudgetActivity.BudgetID =?)))"

        oledbCmd.CommandText = m_Query
        SetQueryParameters(m_BudgetID, 2)

        Dim rdr As OleDbDataReader = Nothing
        Dim intCounter As Integer = 0

        Try
            'Read the values stored in the DB and store them in the array
            rdr = oledbCmd.ExecuteReader
            While rdr.Read
                actAssignmentInfo(intCounter, 0) = rdr.Item("ActivityID")
                ' ActivityBillable is converted to text when stored; the Assign method later
                ' copies it into _Billable.
                actAssignmentInfo(intCounter, 1) = rdr.Item("ActivityBillable")
                intCounter += 1
            End While
            Return actAssignmentInfo
        Catch ex As Exception
            Return Nothing
        Finally

            If Not rdr Is Nothing Then rdr.Close()
            If Not oledbCmd Is Nothing Then
                oledbCmd.CommandText = Nothing
                oledbCmd.Parameters.Clear()
            End If
            m_Query = String.Empty
            m_RecordCount = 0


        End Try
    End Function

    ''' <summary>
    ''' Same two-pass pattern for active expenses, budgeted directly in BudgetExpense or through an
    ''' expense group (XGID). Returns Nothing when none are found or the read fails.
    ''' </summary>
    Private Function GetBudgetExpenses() As String(,)
        m_Query = " SELECT Count(ExpID) FROM Expense  WHERE (isInActive = 0 or isInActive Is NULL) AND ((ExpID IN(SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID =?))" _
                & "OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID " _
                & "WHERE BudgetExpense.BudgetID =?)))"
        oledbCmd.CommandText = m_Query
        SetQueryParameters(m_BudgetID, 2)
        m_RecordCount = oledbCmd.ExecuteScalar

        If m_RecordCount <= 0 Then
            If Not oledbCmd Is Nothing Then
                oledbCmd.CommandText = Nothing
                oledbCmd.Parameters.Clear()
            End If

            m_Query = String.Empty
            m_RecordCount = 0

            Return Nothing
        End If

        Dim expAssignmentInfo(,) As String = New String(m_RecordCount - 1, 1) {}
        'Two columns to hold ExpID & ExpenseBillable 

        'Build the query that will retrieve the mentioned values
        m_Query = " SELECT ExpID, ExpDescription, ExpBillable FROM Expense  WHERE (isInActive = 0 or isInActive Is NULL) AND ((ExpID IN(SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID =?))" _
                & "OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID " _
                & "WHERE BudgetExpense.BudgetID =?)))"
        oledbCmd.CommandText = m_Query
        SetQueryParameters(m_BudgetID, 2)

        Dim rdr As OleDbDataReader = Nothing
        Dim intCounter As Integer = 0

        Try
            'Read the values stored in the DB and store them in the array
            rdr = oledbCmd.ExecuteReader
            While rdr.Read
                ' The reader query also returns ExpDescription, but only ExpID and ExpBillable are
                ' kept in the two columns.
                expAssignmentInfo(intCounter, 0) = rdr.Item("ExpID")
                expAssignmentInfo(intCounter, 1) = rdr.Item("ExpBillable")
                intCounter += 1
            End While
            Return expAssignmentInfo
        Catch ex As Exception
            Return Nothing
        Finally

            If Not rdr Is Nothing Then rdr.Close()
            If Not oledbCmd Is Nothing Then
                oledbCmd.CommandText = Nothing
                oledbCmd.Parameters.Clear()
            End If

            m_Query = String.Empty
            m_RecordCount = 0


        End Try
    End Function

    'Assign a project to be controlled 
    Public Function AssignEmployeesToProjectControl() As Boolean

        ' Returns True whenever the project has a budget ID, even if the Budget row is missing or
        ' no employees qualify. False only means no budget is assigned to the project.
        If IsBudgetAssigned() Then

            If IsBudgetIDExisting() Then

                Dim empAssignmentInfo(,) As String = GetBudgetEmployees()
                Dim overallRecordCount As Integer = 0, individualRecordCount As Integer = 0

                If Not empAssignmentInfo Is Nothing Then
                    ' Length counts every cell, so halving it gives the row count; a 3 x 2 array
                    ' has Length 6, giving 3 rows. A Nothing array leaves the count at 0 and the
                    ' loop does not run.
                    overallRecordCount = empAssignmentInfo.Length / 2
                End If

                'Write the values that were collected through the DB into respective project control items
                For individualRecordCount = 0 To overallRecordCount - 1
                    _ProjectID = _ProjectID
                    ' Control type 1 marks employee items; activities use 2 and expenses use 3.
                    ' Each iteration sets the inherited fields before InsertPCItem reads them.
                    _ControlType = 1
                    _ControlID = empAssignmentInfo(individualRecordCount, 0)
                    _EClassification = empAssignmentInfo(individualRecordCount, 1)
                    InsertPCItem("")
                Next
            End If
            Return True
        Else
            Return False
        End If
    End Function

    'Assign activties to be controlled
    Public Function AssignActivitiesToProjectControl() As Boolean

        ' Same flow as AssignEmployeesToProjectControl, but it fills _Billable instead of
        ' _EClassification.
        If IsBudgetAssigned() Then

            If IsBudgetIDExisting() Then

                Dim actAssignmentInfo(,) As String = GetBudgetActivities()

                Dim overallRecordCount As Integer = 0, individualRecordCount As Integer = 0

                If Not actAssignmentInfo Is Nothing Then
                    overallRecordCount = actAssignmentInfo.Length / 2
                End If
                'Write the values that were collected through the DB into respective project control items
                For individualRecordCount = 0 To overallRecordCount - 1
                    _ProjectID = _ProjectID
                    _ControlType = 2
                    _ControlID = actAssignmentInfo(individualRecordCount, 0)
                    _Billable = actAssignmentInfo(individualRecordCount, 1)
                    InsertPCItem("")
                Next

            End If
            Return True
        Else
            Return False
        End If
    End Function

    'Assign Expenses to be controlled
    Public Function AssignExpensesToProjectControl() As Boolean

        ' Same flow for expenses, with control type 3 and the expense billable flag in _Billable.
        If IsBudgetAssigned() Then
            If IsBudgetIDExisting() Then
                Dim expAssignmentInfo(,) As String = GetBudgetExpenses()

                Dim overallRecordCount As Integer = 0, individualRecordCount As Integer = 0

                If Not expAssignmentInfo Is Nothing Then
                    overallRecordCount = expAssignmentInfo.Length / 2
                End If
                'Write the values that were collected through the DB into respective project control items
                For individualRecordCount = 0 To overallRecordCount - 1
                    _ProjectID = _ProjectID
                    _ControlType = 3
                    _ControlID = expAssignmentInfo(individualRecordCount, 0)
                    _Billable = expAssignmentInfo(individualRecordCount, 1)
                    InsertPCItem("")
                Next
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds one EmployeeProjectData row per budgeted expense or activity line that names an
    ''' employee. Units comes from BEUnits or BAHours, and IsExpense is -1 for expense lines and 0
    ''' for activity lines. It uses lsBudgetID, not m_BudgetID, for both placeholders.
    ''' </summary>
    Private Sub fp_getBudgetedHrsToEmpProjData(ByVal strprojectID As String,
                                                ByVal lsBudgetID As String)

        Dim rdr As OleDbDataReader = Nothing
        Try
            Dim chkbyEmployee As Boolean = False
            Dim chkbyGroup As Boolean = False
            Dim ChekbyEmpGroup As Boolean = False
            Dim empProjectData As DataSet
            Dim empProdapt As OleDbDataAdapter
            Dim cmdBuilderemp As OleDbCommandBuilder
            Dim NewRow As DataRow
            Dim intCount As Integer
            Dim strQRY As String
            Dim errmsg As String = ""

            strQRY = "SELECT BudgetExpense.BEUnits AS Units, " & _
                      "BudgetExpense.EmployeeID AS EmployeeID, " & _
                      "BudgetExpense.ExpID AS ID, " & _
                      " '-1' AS IsExpense, " & _
                      " BudgetExpense.EGID  as EG, " & _
                      "BudgetExpense.XGID as GID " & _
                      "FROM Budget " & _
                      "INNER  JOIN BudgetExpense ON Budget.BudgetID = BudgetExpense.BudgetID " & _
                      "where  BudgetExpense.BudgetID=? " & _
                      "UNION " & _
                      "SELECT BudgetActivity.BAHours AS Units, " & _
                      "BudgetActivity.EmployeeID AS EmployeeID, " & _
                      "BudgetActivity.ActivityID AS ID, " & _
                      " '0' AS IsExpense, " & _
                      "BudgetActivity.EGID as EG, " & _
                      "BudgetActivity.AGID as GID " & _
                      " FROM Budget " & _
                      "INNER JOIN BudgetActivity ON Budget.BudgetID = " & _
                      " BudgetActivity.BudgetID where BudgetActivity.BudgetID=?;"
            intCount = 0
            empProjectData = New DataSet
            ' Loads the whole EmployeeProjectData table so that new rows get its schema. The
            ' command builder derives the INSERT that Update needs from this SELECT.
            empProdapt = New OleDbDataAdapter("SELECT EmployeeProjectData.* FROM EmployeeProjectData", oledbConn)
            cmdBuilderemp = New OleDbCommandBuilder(empProdapt)
            empProdapt.Fill(empProjectData, "EmpProjData")
            oledbCmd.CommandText = strQRY
            SetQueryParameters(lsBudgetID, 2)
            ' Reuses the shared command, so its text and parameters must already be set for the
            ' UNION query above.
            rdr = oledbCmd.ExecuteReader
            While rdr.Read
                ' ToString on a DBNull gives an empty string, so a missing EmployeeID is treated
                ' the same as a blank one. Such a line is skipped and only sets chkbyEmployee.
                If rdr("EmployeeID").ToString.Trim <> String.Empty Then
                    NewRow = empProjectData.Tables("EmpProjData").NewRow()
                    NewRow("LineID") = System.Guid.NewGuid
                    NewRow("EmployeeID") = rdr("EmployeeID")
                    NewRow("ProjectID") = strprojectID
                    ' A blank item ID means the budget line names a group instead of an item. The
                    ' employee group EG is preferred, then the item group GID, and IsItemGroup is
                    ' set to -1. For example, an empty ID with EG "G1" stores "G1" as the ID.
                    If rdr("ID") & "" = "" Then
                        If rdr("EG") & "" <> "" Then
                            NewRow("ID") = rdr("EG")
                        Else
                            NewRow("ID") = rdr("GID")
                        End If
                        NewRow("IsItemGroup") = -1
                    Else
                        NewRow("ID") = rdr("ID")
                        NewRow("IsItemGroup") = 0
                    End If
                    NewRow("Units") = rdr("Units")
                    NewRow("IsExpense") = rdr("IsExpense")
                    empProjectData.Tables("EmpProjData").Rows.Add(NewRow)
                    ' Sends only rows in the Added state. Update accepts the rows it saves, so
                    ' each call inserts just the row added in this pass.
                    empProdapt.Update(empProjectData.Tables("EmpProjData").Select(Nothing, Nothing, DataViewRowState.Added))
                Else
                    chkbyEmployee = True
                End If
            End While
            If chkbyEmployee Then
                errmsg = "Budget with Employee groups were found one or more times."
                errmsg = errmsg & " Cannot Allocate hours/units to such groups."
            End If
            rdr.Close()
            oledbCmd.Parameters.Clear()

        Catch ex As Exception
            ' Any failure ends the method silently. Rows already sent by earlier Update calls stay
            ' in the database.
            Return
        Finally
            ' Closes the reader if the Try block failed before its own Close.
            If Not rdr Is Nothing Then rdr.Close()
        End Try

    End Sub

End Class
End Namespace
