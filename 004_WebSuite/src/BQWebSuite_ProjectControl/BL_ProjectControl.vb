Imports WebSuite.BQWebSuite_ProjectControl.Variables_ProjectControl
Imports WebSuite.BQWebSuite_ProjectControl.DL_ProjectControl
Imports WebSuite.BQENUMS
Imports System.Data.OleDb
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Namespace BQWebSuite_ProjectControl
''' <summary>
''' Business object behind the assignment grids. It builds the list query for employees, projects,
''' activities or expenses against a project or an employee, and saves what the user ticked. The
''' dialect follows _DatabaseType: Access uses IIf, SQL Server uses CASE.
''' </summary>
Public Class BL_ProjectControl
    Inherits Variables_ProjectControl
    Dim strItemToAdd() As String
    ''' <summary>
    ''' Shared scratch list used by every save routine. Each routine resizes it before use, so
    ''' nothing carries over from an earlier save.
    ''' </summary>
    Dim strItemToRemove() As String
    ''' <summary>
    ''' Off unless set. When off, only rows with Employee.IsSub = 0 are listed.
    ''' </summary>
    Dim m_ShowVendors As Boolean = False
    ''' <summary>
    ''' Off unless set. It filters on active status only when _ShowOnlyAssigned is also on.
    ''' </summary>
    Dim m_ShowActive As Boolean = False
    ''' <summary>
    ''' Both data-layer objects are only used to read tables. Deletes and inserts go through a fresh
    ''' DL_ProjectControl made inside each save routine.
    ''' </summary>
    Private _obj_DL_ProjCtrl As DL_ProjectControl
    Private _obj_DL_EmpCtrl As DL_ProjectControl
    'This sets the type of projectcontrol to be saved and retrieved

    Public Sub New(ByVal DataBaseType As BQWS_DataBaseType)
        ' Every query builder and every save routine picks its SQL dialect from this value, so it
        ' has to match the database behind the connection.
        _DatabaseType = DataBaseType
        _obj_DL_ProjCtrl = New DL_ProjectControl
        _obj_DL_EmpCtrl = New DL_ProjectControl()
    End Sub 'New
    ''' <summary>
    ''' Write-only, and read only while a query string is being built. Set it before FillGrid, or it
    ''' has no effect on the list.
    ''' </summary>
    Public WriteOnly Property ShowVendors() As Boolean
        Set(ByVal Value As Boolean)
            m_ShowVendors = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, and read only while a query string is being built. Set it before FillGrid, or it
    ''' has no effect on the list.
    ''' </summary>
    Public WriteOnly Property ShowActive() As Boolean
        Set(ByVal Value As Boolean)
            m_ShowActive = Value
        End Set
    End Property

    ' Doubles single quotes so that a value can be placed inside a quoted SQL literal
    Private Shared Function SqlText(ByVal value As Object) As String
        ' Only quotes are doubled. Callers still wrap the result in single quotes, as every query
        ' in this class does. A Nothing or DBNull value gives an empty literal.
        Return Convert.ToString(value).Replace("'", "''")
    End Function

#Region "  Function to Fill Grid "
    ' Function to fill the Grid
    Public Function FillGrid(ByVal Fg As BQWS_FillGridAS) As DataTable
        ' dt stays Nothing when Fg is none of the four kinds below, and Nothing is what gets
        ' returned.
        Dim dt As DataTable = Nothing

        'Get Employee DataTable
        If Fg = BQWS_FillGridAS.Employee Then
            ' The query is built at call time from the current flags and IDs. Paging values are
            ' passed through to the data layer unchanged.
            dt = _obj_DL_ProjCtrl.GetDataTable(GetConnection(), EmployeeQuery, _CurrentPage, _PageSize, _GetAllRows)

            'Get Project DataTable
        ElseIf Fg = BQWS_FillGridAS.Project Then
            dt = _obj_DL_ProjCtrl.GetDataTable(GetConnection(), ProjectQuery, _CurrentPage, _PageSize, _GetAllRows)

            'Get Activity DataTable
        ElseIf Fg = BQWS_FillGridAS.Activity Then
            dt = _obj_DL_ProjCtrl.GetDataTable(GetConnection(), ActivityQuery, _CurrentPage, _PageSize, _GetAllRows)
            ' Any exception here is swallowed, including dt being Nothing, and dt is returned as
            ' it stands.
            Try
                For i As Int16 = 0 To dt.Rows.Count - 1
                    ' Column 4 is ControlBillable in every activity query. A null there becomes 0
                    ' so the billable checkbox binds to a number. Reordering the SELECT columns
                    ' moves this fix to another column.
                    If IsDBNull(dt.Rows(i).Item(4)) Then dt.Rows(i).Item(4) = 0
                Next
            Catch ex As Exception
            End Try

            'Get Expense DataTable
        ElseIf Fg = BQWS_FillGridAS.Expense Then
            dt = _obj_DL_ProjCtrl.GetDataTable(GetConnection(), ExpenseQuery, _CurrentPage, _PageSize, _GetAllRows)

            'Make sure flag is a number
            Try
                ' Column 4 is ControlBillable in every expense query as well. Keep it at that
                ' position in the SELECT or this loop touches a different column.
                For i As Int16 = 0 To dt.Rows.Count - 1
                    If IsDBNull(dt.Rows(i).Item(4)) Then dt.Rows(i).Item(4) = 0
                Next
            Catch ex As Exception
            End Try
        End If
        Return dt
    End Function
#End Region

    '============================= SaveProjectControl ==================================================

#Region "         Routines to SaveProjectControl  "

    ' Main Routine to Save ProjectControl
    Public Function SaveProjectControl(ByRef Grid As DataGrid, _
                                       ByVal ControlType As BQWS_ProjectControlType) As Boolean

        ' Declare Variables
        Dim ChkBoxCtrl As CheckBox
        ' AssignedItems is the next free row of AssignedItemsToSave. Row n holds (n,0,0) = ID from
        ' cell 0, (n,0,1) = billable flag, (n,1,0) = cell 7 TextBox text, and (n,1,1) = cell 8
        ' text.
        Dim AssignedItems As Integer
        Dim UnAssignedItems As Integer
        Dim dgi As DataGridItem

        ' Declare DataStructure to hold the Items to be saved
        Dim AssignedItemsToSave(Grid.Items.Count - 1, 1, 1) As String
        ' Both arrays are sized to the full grid, so every row fits whichever way it falls. An
        ' empty grid gives bound -1, which makes zero-length arrays, and the loop then does
        ' nothing.
        Dim UnAssignedItemsToSave(Grid.Items.Count - 1) As String

        'Get the Values and store them in Data Structures
        For Each dgi In Grid.Items
            ' Cell 2 must hold the assign CheckBox at Controls(1). Any other control there fails
            ' the implicit cast and the save stops with an exception.
            ChkBoxCtrl = dgi.Cells(2).Controls(1)
            If ChkBoxCtrl.Checked Then
                'Assigned Items
                AssignedItemsToSave(AssignedItems, 0, 0) = dgi.Cells(0).Text
                ' Cell 4 holds the billable CheckBox at Controls(1). CInt(True) is -1, so a ticked
                ' box is stored as "-1" and an unticked one as "0".
                ChkBoxCtrl = dgi.Cells(4).Controls(1)
                AssignedItemsToSave(AssignedItems, 0, 1) = CInt(ChkBoxCtrl.Checked)

                ' Cell 7 must hold a TextBox at Controls(1). SaveEmployeeIntoProjectControl reads
                ' this text back as EClassification.
                AssignedItemsToSave(AssignedItems, 1, 0) = CType(dgi.Cells(7).Controls(1), TextBox).Text
                ' Cell 8 text is read back as ProjectControlID by the activity and expense saves.
                AssignedItemsToSave(AssignedItems, 1, 1) = dgi.Cells(8).Text
                AssignedItems += 1
            ElseIf ChkBoxCtrl.Checked = False Then
                'UnAssigned Items
                UnAssignedItemsToSave(UnAssignedItems) = dgi.Cells(0).Text
                UnAssignedItems += 1
            End If
        Next

        'Redim the array the previous assigned value
        ReDim Preserve AssignedItemsToSave(Grid.Items.Count - 1, 1, 1)
        ' Trims the unassigned list to the rows actually filled. With no unticked rows the bound
        ' is -1, giving an empty array. The assigned array above keeps one row per grid row, so
        ' rows after the last ticked one stay Nothing.
        ReDim Preserve UnAssignedItemsToSave(UnAssignedItems - 1)

        ' Any other ControlType value saves nothing.
        If ControlType = BQWS_ProjectControlType.Employee Then
            SaveEmployeeIntoProjectControl(AssignedItemsToSave, UnAssignedItemsToSave)
        ElseIf ControlType = BQWS_ProjectControlType.Activity Then
            SaveActivitiesIntoProjectControl(AssignedItemsToSave, UnAssignedItemsToSave)
        ElseIf ControlType = BQWS_ProjectControlType.Expense Then
            SaveExpensesIntoProjectControl(AssignedItemsToSave, UnAssignedItemsToSave)
        End If
    End Function 'SaveProjectControl

#End Region
    '==================================================END=====================================

#Region " Routine to Save EmployeeControl "
    ' Main Routine to Save EmployeeControl
    Public Function SaveEmployeeControl(ByRef Grid As DataGrid, _
                                        ByVal ControlType As BQWS_EmployeeControlType) As Boolean

        ' Declare Variables
        Dim ChkBoxCtrl As CheckBox
        Dim AssignedItems As Integer
        Dim UnAssignedItems As Integer
        Dim dgi As DataGridItem

        ' Declare DataStructure to hold the Items to be saved
        Dim AssignedItemsToSave(Grid.Items.Count - 1, 1, 1) As String
        Dim UnAssignedItemsToSave(Grid.Items.Count - 1) As String

        'Get the Values and store them in Data Structures
        For Each dgi In Grid.Items
            ' The same cell layout as SaveProjectControl applies: cell 2 assign box, cell 4
            ' billable box, cell 0 ID.
            ChkBoxCtrl = dgi.Cells(2).Controls(1)
            If ChkBoxCtrl.Checked Then
                'Assigned Items
                AssignedItemsToSave(AssignedItems, 0, 0) = dgi.Cells(0).Text
                ChkBoxCtrl = dgi.Cells(4).Controls(1)
                ' Stored as "-1" for ticked and "0" for unticked, as CInt(True) is -1.
                AssignedItemsToSave(AssignedItems, 0, 1) = CInt(ChkBoxCtrl.Checked)

                ' Here cell 8 goes to (n,1,0), not (n,1,1). The employee-side saves read (i,1,0)
                ' as EmployeeControlID, and no cell 7 TextBox is needed.
                AssignedItemsToSave(AssignedItems, 1, 0) = dgi.Cells(8).Text
                AssignedItems += 1
            ElseIf ChkBoxCtrl.Checked = False Then
                'UnAssigned Items
                UnAssignedItemsToSave(UnAssignedItems) = dgi.Cells(0).Text
                UnAssignedItems += 1
            End If
        Next

        'Redim the array the previous assigned value
        ReDim Preserve AssignedItemsToSave(Grid.Items.Count - 1, 1, 1)
        ' With no unticked rows the bound is -1, giving an empty array. The delete step then finds
        ' nothing to remove.
        ReDim Preserve UnAssignedItemsToSave(UnAssignedItems - 1)

        ' Any other ControlType value saves nothing.
        If ControlType = BQWS_EmployeeControlType.Project Then
            SaveProjectIntoEmployeeControl(AssignedItemsToSave, UnAssignedItemsToSave)
        ElseIf ControlType = BQWS_EmployeeControlType.Activity Then
            SaveActivitiesIntoEmployeeControl(AssignedItemsToSave, UnAssignedItemsToSave)
        ElseIf ControlType = BQWS_EmployeeControlType.Expense Then
            SaveExpensesIntoEmployeeControl(AssignedItemsToSave, UnAssignedItemsToSave)
        End If
    End Function 'SaveEmployeeControl
#End Region

#Region " Routine to Query the Grid (Employee Controls) "
    '===================The Following routine is used to change the SQL Statement Based on Employee and Project Controls
    'It changes the Query to get Projects for specific Projects / Activities / Milestones / Steps
    ' Routine to get the Query for Employee controls
    Private Function EmployeeQuery() As String
        ' strOpenTags is the half that joins to existing ProjectControl rows for this project.
        ' strClosedTags is the half for employees with no type-1 row for it.
        Dim strOpenTags As String = ""
        Dim strClosedTags As String = ""
        ' Check for Database Type 
        If _DatabaseType = BQWS_DataBaseType.MSAccess Then

            ' The RIGHT JOIN keeps every employee. IsAssigned is True only where the joined row is
            ' for this project with ControlType 1. EClassification is looked up per employee from
            ' ProjectControl for this project.
            strOpenTags = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, " + _
            "Employee.EmpFName + '  ' + Employee.EmpLName as Item1," + _
            " IIf(Employee.Status='Active',-1,0) AS IsActive, IIf((ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'" + _
            " AND ProjectControl.ControlType=1 ),True,False) AS IsAssigned," + _
            " (SELECT Classification From ProjectCOntrol WHERE ProjectID='" + SqlText(_ProjectID) + "' AND Employee.EmployeeID=ProjectControl.ControlID ) AS EClassification," + _
            " ProjectControl.ProjectControlID AS EcPcID" + _
            " FROM ProjectControl RIGHT JOIN Employee ON ProjectControl.ControlID=Employee.EmployeeID " + _
            " WHERE (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "' OR ProjectControl.ProjectID IS NULL AND ProjectControl.ControlType=1) "

            ' The active filter applies only together with _ShowOnlyAssigned. The (1=1) branch
            ' adds no condition and only keeps the string shape the same.
            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (Employee.STATUS='Active') "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (1=1) "
            End If

            ' Without ShowVendors only IsSub = 0 rows are listed. With it, rows with IsSub -1 or 0
            ' are listed.
            If Not m_ShowVendors Then
                strOpenTags = strOpenTags + " AND (Employee.IsSub = 0) "
            Else
                strOpenTags = strOpenTags + " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If
            ' Both IIf branches give False, so every row of this half is unassigned.
            ' EClassification falls back to EmpTitle, and EcPcID is NULL because no control row
            ' exists.
            strClosedTags = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, " + _
            "Employee.EmpFName + '  ' + Employee.EmpLName as Item1," + _
            " IIf(Employee.Status='Active',-1,0) AS IsActive," + _
            "IIf( Employee.Status='Active',false,False) AS IsAssigned,Employee.EmpTitle as EClassification, " + _
            " NULL as EcPcID FROM  Employee WHERE (Employee.EmployeeID  NOT IN (SELECT  ProjectControl.ControlID" + _
            " from ProjectControl WHERE (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'  AND " + _
            "ProjectControl.ControlType=1 ))) "

            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (Employee.STATUS='Active') "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (1=1) "
            End If

            If Not m_ShowVendors Then
                strClosedTags = strClosedTags + " AND (Employee.IsSub=0) "
            Else
                strClosedTags = strClosedTags + " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If

            ' _ShowOnlyAssigned wins over _ShowOnlyUnAssigned. With neither set, the halves are
            ' joined by UNION, which matches columns by position and drops duplicate rows, so both
            ' SELECT lists must keep the same column order.
            If _ShowOnlyAssigned Then
                _SqlQuery = strOpenTags
            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = strClosedTags
            Else
                _SqlQuery = strOpenTags + "UNION " + strClosedTags
            End If

        Else ' This is for SQL Server Database

            ' On SQL Server IsAssigned comes before IsActive, the reverse of the Access text. Both
            ' halves here share that order, which the UNION requires.
            strOpenTags = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, " + _
            "Employee.EmpFName + '  ' + Employee.EmpLName as Item1," + _
            " (CASE WHEN (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "' AND ProjectControl.ControlType=1 ) THEN -1 ELSE 0 END) AS IsAssigned," + _
            " (CASE WHEN (Employee.Status='Active')THEN -1 ELSE 0 END) AS IsActive," + _
            " (SELECT Classification From ProjectCOntrol WHERE ProjectID='" + SqlText(_ProjectID) + "' AND Employee.EmployeeID=ProjectControl.ControlID ) AS EClassification," + _
            " CONVERT(nvarchar(50),ProjectControl.ProjectControlID) AS EcPcID" + _
            " FROM ProjectControl" + _
            " RIGHT JOIN Employee ON ProjectControl.ControlID=Employee.EmployeeID WHERE  (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "' OR ProjectControl.ProjectID IS NULL AND ProjectControl.ControlType=1) "

            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (Employee.STATUS='Active') "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (1=1) "
            End If

            If Not m_ShowVendors Then
                strOpenTags = strOpenTags + " AND (Employee.IsSub = 0) "
            Else
                strOpenTags = strOpenTags + " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If

            strClosedTags = "SELECT Employee.EmployeeID as ItemID,Employee.IsSub as Billable,'0'as ControlBillable, " + _
            "Employee.EmpFName + '  ' + Employee.EmpLName as Item1," + _
            " (CASE WHEN (Employee.Status='Active')THEN 0 ELSE 0 END) AS IsAssigned, (CASE WHEN (Employee.Status='Active')THEN -1 ELSE 0 END) AS IsActive, Employee.EmpTitle as EClassification , NULL as EcPcID " + _
            " FROM  Employee" + _
            " WHERE (Employee.EmployeeID  NOT IN (SELECT  ProjectControl.ControlID" + _
            " from ProjectControl WHERE (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'  AND ProjectControl.ControlType=1 )))  "

            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (Employee.STATUS='Active') "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (1=1) "
            End If

            If Not m_ShowVendors Then
                strClosedTags = strClosedTags + " AND (Employee.IsSub = 0) "
            Else
                strClosedTags = strClosedTags + " AND (Employee.IsSub= -1 OR Employee.IsSub= 0) "
            End If

            If _ShowOnlyAssigned Then
                _SqlQuery = strOpenTags
            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = strClosedTags
            Else
                _SqlQuery = strOpenTags + " UNION " + strClosedTags
            End If
        End If

        ' The text is also left in _SqlQuery, which later code in this class appends to.
        Return _SqlQuery
    End Function

#End Region

#Region " Routine to query Grid for Activity Control "
    ' Routine to get the Query for Activity controls
    Private Function ActivityQuery() As String
        ' Only ControlStatus "Project" or "Employee" builds a query. Any other value returns
        ' whatever _SqlQuery already held.
        Dim strOpenTags As String = ""
        Dim strClosedTags As String = ""

        ' Check for Database Type 
        If _DatabaseType = BQWS_DataBaseType.MSAccess Then

            If ControlStatus = "Project" Then

                ' Flags come out as -1 or 0, the same numbers Access uses for True and False, so
                ' both dialects give the grid the same values.
                strOpenTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " IIf(ProjectControl.ProjectID='" + SqlText(_ProjectID) + "',True,False) AS IsAssigned," + _
                " IIf(ProjectControl.Billable=True,-1,0) as ControlBillable," + _
                " IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification,ProjectControl.ProjectControlID AS EcPcID " + _
                " FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID=Activity.ActivityID " + _
                " WHERE  (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'  AND ProjectControl.ControlType=2) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                ' Both IIf branches give False, so this half always lists unassigned rows.
                ' ControlBillable is the text '0' to line up with the first half.
                strClosedTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " IIf( ACTIVITY.IsInActive=0,false,False) AS IsAssigned,'0'as ControlBillable,IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification , " + _
                " NULL as EcPcID  FROM  Activity where Activity.ActivityID  NOT IN (SELECT  ProjectControl.ControlID" + _
                " from ProjectControl  WHERE  ( ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'  AND " + _
                "ProjectControl.ControlType=2 ) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                ' The NOT IN subquery's parenthesis is still open until this line. So any filter
                ' added just above lands inside the subquery, not on the outer Activity list.
                strClosedTags = strClosedTags + " ) "

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If
            ElseIf ControlStatus = "Employee" Then
                ' Same shape as the project branch, with EmployeeControl in place of
                ' ProjectControl and _EmployeeID as the key.
                strOpenTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " IIf(EmployeeCOntrol.EmployeeID='" + SqlText(_EmployeeID) + "',True,False) AS IsAssigned," + _
                " IIf(EmployeeCOntrol.Billable=True,-1,0) as ControlBillable," + _
                " IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID " + _
                " FROM EmployeeControl  RIGHT JOIN Activity ON EmployeeControl.ControlID=Activity.ActivityID " + _
                " WHERE (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=2) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                ' In this text the subquery is already closed, so a filter added below applies to
                ' the outer Activity list.
                strClosedTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " IIf( ACTIVITY.IsInActive=0,false,False) AS IsAssigned,'0'as ControlBillable, IIf(Activity.IsInActive=0,-1,0) AS IsActive,'' as EClassification, " + _
                " NULL as EcPcID  FROM  Activity where Activity.ActivityID  NOT IN " + _
                " (SELECT  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=2 ) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If
            End If
        Else ' This is for SQL Server Database

            If ControlStatus = "Project" Then

                ' ProjectControl.Billable is compared with the text '-1', so only a stored -1
                ' counts as billable.
                strOpenTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " (CASE WHEN ProjectControl.ProjectID='" + SqlText(_ProjectID) + "' THEN -1 ELSE 0 END) AS IsAssigned," + _
                " (CASE WHEN ProjectControl.Billable='-1' THEN -1 ELSE 0 END) AS ControlBillable," + _
                " (CASE WHEN (ACTIVITY.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive,'' as EClassification,ProjectControl.ProjectControlID AS EcPcID " + _
                " FROM ProjectControl RIGHT JOIN Activity ON ProjectControl.ControlID=Activity.ActivityID " + _
                " WHERE (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "' OR ProjectControl.ProjectID IS NULL AND ProjectControl.ControlType=2) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                ' CASE gives 0 either way, so every row of this half is unassigned.
                strClosedTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " (CASE WHEN ACTIVITY.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable,(CASE WHEN (ACTIVITY.IsInActive=0) THEN -1 ELSE 0 END) AS IsActive," + _
                " '' as EClassification , NULL as EcPcID  FROM  Activity where Activity.ActivityID  NOT IN " + _
                " (SELECT  ProjectControl.ControlID from ProjectControl WHERE (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'  AND " + _
                "ProjectControl.ControlType=2 )"

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                ' As in the Access text, the subquery's parenthesis closes only here, so the
                ' filter above sits inside the NOT IN subquery.
                strClosedTags = strClosedTags + " ) "

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If

            ElseIf ControlStatus = "Employee" Then

                ' Same column order as the project branch, which keeps the grid bindings and the
                ' column-4 fix in FillGrid valid.
                strOpenTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " (CASE WHEN EmployeeCOntrol.EmployeeID='" + SqlText(_EmployeeID) + "'THEN -1 ELSE 0 END) AS IsAssigned," + _
                " (CASE WHEN EmployeeCOntrol.Billable='-1' THEN -1 ELSE 0 END) as ControlBillable,(CASE WHEN (ACTIVITY.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ," + _
                " '' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID  FROM EmployeeControl RIGHT JOIN Activity ON EmployeeControl.ControlID=Activity.ActivityID " + _
                " WHERE  (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=2) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                ' The subquery closes inside this string, so a filter added below applies to the
                ' outer Activity list.
                strClosedTags = "SELECT Activity.ActivityID as ItemID,Activity.ActivityBillable as Billable, " + _
                "Activity.ActivityDescription as Item1, " + _
                " (CASE WHEN ACTIVITY.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0'as ControlBillable,(CASE WHEN (ACTIVITY.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ," + _
                " '' as EClassification, NULL as EcPcID   FROM  Activity where Activity.ActivityID  NOT IN " + _
                " (SELECT  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=2 ) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (ACTIVITY.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If
            End If

        End If
     
        Return _SqlQuery
    End Function

#End Region


#Region " Routine to query Grid for Expense Control "
    ' Routine to get the Query for Expense controls
    Private Function ExpenseQuery() As String

        Dim strOpenTags As String = ""
        Dim strClosedTags As String = ""

        If _DatabaseType = BQWS_DataBaseType.MSAccess Then

            If ControlStatus = "Project" Then


                ' Expense rows use ControlType 3. Column 4 is ControlBillable, which FillGrid
                ' relies on.
                strOpenTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                "IIf(ProjectControl.ProjectID='" + SqlText(_ProjectID) + "',True,False)  AS IsAssigned,IIf(ProjectControl.Billable=True,-1,0) as ControlBillable," + _
                " IIf(Expense.IsInActive=0,-1,0) AS IsActive ,'' as EClassification,ProjectControl.ProjectControlID AS EcPcID " + _
                " FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID=Expense.ExpID " + _
                " WHERE (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'  AND ProjectControl.ControlType=3) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (Expense.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                ' Both IIf branches give False. The subquery closes in the string, so the filter
                ' below applies to the outer Expense list.
                strClosedTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                " IIf( Expense.IsInActive=0,false,False) AS IsAssigned,'0' as ControlBillable ,IIf(Expense.IsInActive=0,-1,0) AS IsActive ," + _
                " '' as EClassification , NULL as EcPcID  FROM  Expense where Expense.ExpID  NOT IN " + _
                " (SELECT ProjectControl.ControlID FROM ProjectControl WHERE  ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'" + _
                "  AND ProjectControl.ControlType=3 ) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (Expense.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If

            ElseIf ControlStatus = "Employee" Then

                ' Same shape as the project branch, keyed on EmployeeControl and _EmployeeID.
                strOpenTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                " IIf(EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "',True,False)  AS IsAssigned,IIf(EmployeeControl.Billable=True,-1,0) as ControlBillable," + _
                " IIf(Expense.IsInActive=0,-1,0) AS IsActive,'' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID" + _
                " FROM EmployeeControl " + _
                " RIGHT JOIN Expense ON EmployeeControl.ControlID=Expense.ExpID" + _
                " WHERE (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=3) "


                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (Expense.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                strClosedTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                " IIf( Expense.IsInActive=0,false,False) AS IsAssigned, '0' as ControlBillable, IIf(Expense.IsInActive=0,-1,0) AS IsActive," + _
                " '' as EClassification , NULL as EcPcID  FROM  Expense where Expense.ExpID  NOT IN " + _
                " (SELECT  EmployeeControl.ControlID from EmployeeControl WHERE  EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=3 ) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (Expense.IsInActive=0)"
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If
            End If

        Else ' This is for SQL Server Database

            If ControlStatus = "Project" Then

                ' ProjectControl.Billable is compared with the text '-1', as in the activity
                ' query.
                strOpenTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                " (CASE WHEN ProjectControl.ProjectID='" + SqlText(_ProjectID) + "' THEN -1 ELSE 0 END)  AS IsAssigned," + _
                " (CASE WHEN ProjectControl.Billable='-1' THEN -1 ELSE 0 END)  AS ControlBillable," + _
                " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ,'' as EClassification," + _
                " ProjectControl.ProjectControlID AS EcPcID" + _
                " FROM ProjectControl RIGHT JOIN Expense ON ProjectControl.ControlID=Expense.ExpID " + _
                " WHERE (ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'  AND ProjectControl.ControlType=3) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (Expense.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                ' CASE gives 0 either way, so every row of this half is unassigned.
                strClosedTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                " (CASE WHEN Expense.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable," + _
                " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive ,'' as EClassification, NULL as EcPcID " + _
                " FROM  Expense where Expense.ExpID  NOT IN (SELECT  ProjectControl.ControlID" + _
                " FROM ProjectControl  WHERE  ProjectControl.ProjectID='" + SqlText(_ProjectID) + "'" + _
                "  AND ProjectControl.ControlType=3 ) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (Expense.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If

            ElseIf ControlStatus = "Employee" Then

                ' "- 1" with a space still yields -1.
                strOpenTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                " (CASE WHEN EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "' THEN -1 ELSE 0 END)  AS IsAssigned," + _
                " (CASE WHEN EmployeeControl.Billable='-1' THEN - 1 ELSE 0 END)  AS ControlBillable," + _
                " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive," + _
                " '' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID " + _
                " FROM EmployeeControl RIGHT JOIN Expense ON EmployeeControl.ControlID=Expense.ExpID " + _
                " WHERE (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=3) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (Expense.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strOpenTags = strOpenTags + " AND (1=1) "
                End If

                ' The subquery closes in the string, so a filter added below applies to the outer
                ' Expense list.
                strClosedTags = "SELECT Expense.ExpID as ItemID,Expense.ExpBillable as Billable, " + _
                "Expense.ExpDescription as Item1, " + _
                " (CASE WHEN Expense.IsInActive=0 THEN 0 ELSE 0 END) AS IsAssigned,'0' as ControlBillable," + _
                " (CASE WHEN (Expense.IsInActive=0)THEN -1 ELSE 0 END) AS IsActive,'' as EClassification , NULL as EcPcID " + _
                " FROM  Expense WHERE Expense.ExpID  NOT IN (SELECT  EmployeeControl.ControlID" + _
                " FROM EmployeeControl  WHERE  EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=3 ) "

                If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (Expense.IsInActive=0) "
                ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And _ShowOnlyAssigned
                    strClosedTags = strClosedTags + " AND (1=1) "
                End If

                If _ShowOnlyAssigned Then
                    _SqlQuery = strOpenTags
                ElseIf _ShowOnlyUnAssigned Then
                    _SqlQuery = strClosedTags
                Else
                    _SqlQuery = strOpenTags + "UNION " + strClosedTags
                End If

            End If

        End If

        Return _SqlQuery
    End Function
#End Region

#Region " Working of SaveProjectControl "

    ' Routine to save Assigned / UnAssigned Employees 
    ' Named as Employee for now, whatever we have saved as project control is project now
    ' It can be either projects/employees/ activities/ expenses / milestones
    ' Eventhough BQWS_ProjectControlType is set to Employee that is completely unrelated to the current saving
    Private Sub SaveEmployeeIntoProjectControl(ByVal AssignedEmp(,,) As String, _
                                              ByVal UnAssignedEmp() As String)
        ' Deletes the unticked employees that have a type-1 ProjectControl row for _ProjectID,
        ' then passes every ticked row to InsertPCItem. This happens whether or not a row exists
        ' for it, and what the data layer does with an existing row decides the outcome.
        Dim DataTableProjectControl As New DataTable
        Dim dr As DataRow
        Dim i As Integer
        ' Sized for the worst case where every unticked ID has a control row. Trimmed after the
        ' match loop.
        ReDim strItemToRemove(UnAssignedEmp.Length - 1)

        ' it is possible for us to use  Dim rows as Datarow so that we don't hav to specify ("ControlID") as string but lets leave it like this for now

        'Get All the Project Control Matching the Project ID
        DataTableProjectControl = _obj_DL_ProjCtrl.GetDataTable(GetConnection, "SELECT * FROM ProjectControl WHERE (ControlType=1 AND ProjectID='" + SqlText(_ProjectID) + "')", CurrentPage, PageSize, GetAllRows)

        ' First for loop to find out which ID is not in the Database
        For Each dr In DataTableProjectControl.Rows
            ' The literal ControlType=1 in the SELECT above and BQWS_ProjectControlType.Employee
            ' set below must name the same kind, or the rows matched and the rows deleted differ.
            ' Each control row adds at most one ID. Two rows with the same ControlID add it twice
            ' and can push i past the array's bound.
            For j As Integer = 0 To UnAssignedEmp.Length - 1
                ' If the employee is found in the Grid, Remove it from the database
                ' This is the tricky part, we are checking the with assigned records only.
                ' if it founds the record that is in the Grid but not in the Database, it will save that
                ' because the array is going to subtract from the gridSave
                If UnAssignedEmp(j) = dr("ControlID") Then
                    'Save it for removing
                    strItemToRemove(i) = UnAssignedEmp(j)
                    i += 1
                    Exit For
                End If

            Next 'j
        Next 'DataRow

        ' With no matches i is 0, so the bound is -1 and the array is empty. The Length = 0 branch
        ' then deletes nothing.
        ReDim Preserve strItemToRemove(i - 1)

        '... Remove all the Employee Items 
        Dim DL_PC As New DL_ProjectControl
        With DL_PC
            ' Set all properties
            ' We just have to set the Connection string here like this SqlConnect.ConnectionString = _ConnectionString
            ' and it will connect automatically.
            ' or we can do like this SqlConnect.GetConnection() but I think there is a property to set this automatically to 1 as default
            ' But GetConnection() routine sets that value automatically I guess.
            .DatabaseType = _DatabaseType
            .ConnectionString = _ConnectionString
            ' DatabaseType and ConnectionString are set before GetConnection so the connection
            ' opens with this object's settings.
            .GetConnection()
            .ProjectID = _ProjectID
            ' ProjectID and ControlType must be set before any DeletePCItem or InsertPCItem call,
            ' as those calls use them together with ControlID.
            .ControlType = BQWS_ProjectControlType.Employee
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                .ControlID = strItemToRemove(0)
                .DeletePCItem()

                'Actually do not execute the second part if first happened. Second part is reduntant. I just put it to shut VB
            ElseIf strItemToRemove.Length = 0 Then
                'Do not do anything here
            Else
                ' Each ID is deleted by its own call. A failure midway leaves the earlier deletes
                ' done.
                For i = 0 To strItemToRemove.Length - 1
                    _SqlQuery = _SqlQuery + "'" + strItemToRemove(i) + "',"
                    .ControlID = strItemToRemove(i)
                    .DeletePCItem()
                Next

            End If
            '... Re-insert the saved records
            For i = 0 To AssignedEmp.Length / 4 - 1
                'Length is multiplied by four is because in asp array length of 0 is 1 and not 0
                'we multiplied the length by each column length ie: 4  eventhough the actual length is 1
                .ControlID = AssignedEmp(i, 0, 0)
                ' (i,1,0) is the cell 7 TextBox text gathered in SaveProjectControl.
                .EClassification = AssignedEmp(i, 1, 0)
                ' The array has Length = rows × 2 × 2, so Length / 4 is the grid row count. For
                ' example, 5 rows give 20 elements and i runs 0 to 4. Rows after the last ticked
                ' one were never filled and are skipped here because ControlID is Nothing.
                If .ControlID IsNot Nothing Then
                    .InsertPCItem("")
                End If
            Next
        End With
        If DL_PC IsNot Nothing Then
            DL_PC = Nothing
        End If
    End Sub 'SaveEmployeeIntoProjectControl

    ''' <summary>
    ''' Mirror of the routine above for one employee: type-1 EmployeeControl rows hold the
    ''' employee's projects. Unticked ones found there are deleted, and every ticked one goes to
    ''' InsertECItem.
    ''' </summary>
    Private Sub SaveProjectIntoEmployeeControl(ByVal AssignedEmp(,,) As String, _
                                          ByVal UnAssignedEmp() As String)
        Dim DataTableEmpControl As New DataTable
        Dim dr As DataRow
        Dim i As Integer
        ' Sized for the worst case where every unticked ID has a control row.
        ReDim strItemToRemove(UnAssignedEmp.Length - 1)

        ' it is possible for us to use  Dim rows as Datarow so that we don't hav to specify ("ControlID") as string but lets leave it like this for now

        'Get All the Employee Control Matching the Employee ID
        DataTableEmpControl = _obj_DL_EmpCtrl.GetDataTable(GetConnection, "SELECT * FROM EmployeeControl WHERE (ControlType=1 AND EmployeeID='" + SqlText(_EmployeeID) + "')", CurrentPage, PageSize, GetAllRows)

        ' First for loop to find out which ID is not in the Database
        For Each dr In DataTableEmpControl.Rows
            ' A ControlID appearing on two control rows is added twice and can push i past the
            ' array's bound.
            For j As Integer = 0 To UnAssignedEmp.Length - 1
                ' If the employee is found in the Grid, Remove it from the database
                ' This is the tricky part, we are checking the with assigned records only.
                ' if it founds the record that is in the Grid but not in the Database, it will save that
                ' because the array is going to subtract from the gridSave
                If UnAssignedEmp(j) = dr("ControlID") Then
                    'Save it for removing
                    strItemToRemove(i) = UnAssignedEmp(j)
                    i += 1
                    Exit For
                End If

            Next 'j
        Next 'DataRow

        ' With no matches the array becomes empty and no delete runs.
        ReDim Preserve strItemToRemove(i - 1)

        '... Remove all the Employee Items 
        Dim DL_PC As New DL_ProjectControl
        With DL_PC
            ' Set all properties
            ' We just have to set the Connection string here like this SqlConnect.ConnectionString = _ConnectionString
            ' and it will connect automatically.
            ' or we can do like this SqlConnect.GetConnection() but I think there is a property to set this automatically to 1 as default
            ' But GetConnection() routine sets that value automatically I guess.
            .DatabaseType = _DatabaseType
            .ConnectionString = _ConnectionString
            .GetConnection()
            .EmployeeID = _EmployeeID
            ' EControlType must be set before DeleteECItem and InsertECItem, and the literal
            ' ControlType=1 above must name the same kind.
            .EControlType = BQWS_EmployeeControlType.Project
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                .ControlID = strItemToRemove(0)
                .DeleteECItem()
                'Actually do not execute the second part if first happened. Second part is reduntant. I just put it to shut VB
            ElseIf strItemToRemove.Length = 0 Then
                'Do not do anything here.
            Else
                For i = 0 To strItemToRemove.Length - 1
                    _SqlQuery = _SqlQuery + "'" + strItemToRemove(i) + "',"
                    .ControlID = strItemToRemove(i)
                    .DeleteECItem()
                Next

            End If
            '... Re-insert the saved records
            For i = 0 To AssignedEmp.Length / 4 - 1
                'Length is multiplied by four is because in asp array length of 0 is 1 and not 0
                'we multiplied the length by each column length ie: 4  eventhough the actual length is 1
                .ControlID = AssignedEmp(i, 0, 0)
                ' (i,1,0) holds cell 8 text here, as gathered by SaveEmployeeControl.
                .EmployeeControlID = AssignedEmp(i, 1, 0)
                If .ControlID IsNot Nothing Then
                    ' Rows never filled have ControlID Nothing and are skipped. Length / 4 equals
                    ' the grid row count.
                    .InsertECItem(.EmployeeControlID)
                End If
            Next
        End With
        If DL_PC IsNot Nothing Then
            DL_PC = Nothing
        End If

    End Sub 'SaveProjectIntoEmployeeControl


    ' Routine to save Assigned / UnAssigned Activities 
    Private Sub SaveActivitiesIntoProjectControl(ByVal AssignedActivities(,,) As String, _
                                              ByVal UnAssignedActivities() As String)
        ' Deletes unticked activities that have a type-2 ProjectControl row for _ProjectID, then
        ' re-inserts every ticked one with its billable flag.
        Dim DataTableProjectControl As New DataTable
        Dim dr As DataRow
        Dim i As Integer
        ' Sized for the worst case where every unticked ID has a control row.
        ReDim strItemToRemove(UnAssignedActivities.Length - 1)

        ' it is possible for us to use  Dim rows as Datarow so that we don't hav to specify ("ControlID") as string but lets leave it like this for now

        'Get All the Project Control Matching the Project ID
        DataTableProjectControl = _obj_DL_ProjCtrl.GetDataTable(GetConnection, "SELECT * FROM ProjectControl WHERE (ControlType=2 AND ProjectID='" + SqlText(_ProjectID) + "')", CurrentPage, PageSize, GetAllRows)
        ' Any exception from the match, delete or insert steps is caught and passed on to the
        ' caller. Work done before it stays, and later items are not saved.
        Try
            ' First for loop to find out which ID is not in the Database
            For Each dr In DataTableProjectControl.Rows
                ' A ControlID appearing on two control rows is added twice and can push i past the
                ' array's bound.
                For j As Integer = 0 To UnAssignedActivities.Length - 1
                    ' If the activity is found in the Grid, Remove it from the database
                    If UnAssignedActivities(j) = dr("ControlID") Then
                        'Save it for removing
                        strItemToRemove(i) = UnAssignedActivities(j)
                        i += 1
                        Exit For
                    End If

                Next 'j
            Next 'DataRow

            ' With no matches the array becomes empty and the delete step does nothing.
            ReDim Preserve strItemToRemove(i - 1)

            '... Remove all the Activity Items 
            Dim DL_PC As New DL_ProjectControl
            With DL_PC
                ' Set all properties
                ' We just have to set the Connection string here like this SqlConnect.ConnectionString = _ConnectionString
                ' and it will connect automatically.
                ' or we can do like this SqlConnect.GetConnection() but I think there is a property to set this automatically to 1 as default
                ' But GetConnection() routine sets that value automatically I guess.
                .ConnectionString = _ConnectionString
                .DatabaseType = _DatabaseType
                .GetConnection()
                .ProjectID = _ProjectID
                ' Must stay in step with the literal ControlType=2 in the SELECT above.
                .ControlType = BQWS_ProjectControlType.Activity
                If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                    .ControlID = strItemToRemove(0)
                    .DeletePCItem()
                    'Actually do not execute the second part if first happened. Second part is reduntant. I just put it to shut VB
                ElseIf strItemToRemove.Length = 0 Then
                    'Do not do anything here.
                Else
                    For i = 0 To strItemToRemove.Length - 1
                        _SqlQuery = _SqlQuery + "'" + strItemToRemove(i) + "',"
                        .ControlID = strItemToRemove(i)
                        .DeletePCItem()
                    Next

                End If
                '... Re-insert the saved records
                For i = 0 To AssignedActivities.Length / 4 - 1
                    'Length is multiplied by four is because in asp array length of 0 is 1 and not 0
                    'we multiplied the length by each column length ie: 4  eventhough the actual length is 1
                    .ControlID = AssignedActivities(i, 0, 0)
                    ' The flag was stored as text. CShort("-1") is -1 for ticked and CShort("0")
                    ' is 0.
                    .Billable = CShort(AssignedActivities(i, 0, 1))
                    ' (i,1,1) is cell 8 text from SaveProjectControl.
                    .ProjectControlID = AssignedActivities(i, 1, 1)
                    ' Rows never filled have ControlID Nothing and are skipped. Length / 4 equals
                    ' the grid row count.
                    If .ControlID IsNot Nothing Then
                        .InsertPCItem(.ProjectControlID)
                    End If
                Next
            End With
            If DL_PC IsNot Nothing Then
                DL_PC = Nothing
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub 'SaveActivitiesIntoProjectControl

    ''' <summary>
    ''' Employee-side twin of the routine above, on type-2 EmployeeControl rows for _EmployeeID.
    ''' This one has no Try, so errors reach the caller.
    ''' </summary>
    Private Sub SaveActivitiesIntoEmployeeControl(ByVal AssignedActivities(,,) As String, _
                                             ByVal UnAssignedActivities() As String)
        Dim DataTableEmpControl As New DataTable
        Dim dr As DataRow
        Dim i As Integer
        ' Sized for the worst case where every unticked ID has a control row.
        ReDim strItemToRemove(UnAssignedActivities.Length - 1)

        ' it is possible for us to use  Dim rows as Datarow so that we don't hav to specify ("ControlID") as string but lets leave it like this for now

        'Get All the Employee Control Matching the Employee ID
        DataTableEmpControl = _obj_DL_EmpCtrl.GetDataTable(GetConnection, "SELECT * FROM EmployeeControl WHERE (ControlType=2 AND EmployeeID='" + SqlText(_EmployeeID) + "')", CurrentPage, PageSize, GetAllRows)

        ' First for loop to find out which ID is not in the Database
        For Each dr In DataTableEmpControl.Rows
            ' A ControlID appearing on two control rows is added twice and can push i past the
            ' array's bound.
            For j As Integer = 0 To UnAssignedActivities.Length - 1
                ' If the activity is found in the Grid, Remove it from the database
                ' This is the tricky part, we are checking the with assigned records only.
                ' if it founds the record that is in the Grid but not in the Database, it will save that
                ' because the array is going to subtract from the gridSave
                If UnAssignedActivities(j) = dr("ControlID") Then
                    'Save it for removing
                    strItemToRemove(i) = UnAssignedActivities(j)
                    i += 1
                    Exit For
                End If

            Next 'j
        Next 'DataRow

        ' With no matches the array becomes empty and no delete runs.
        ReDim Preserve strItemToRemove(i - 1)

        '... Remove all the Activity Items 
        Dim DL_PC As New DL_ProjectControl
        With DL_PC
            ' Set all properties
            ' We just have to set the Connection string here like this SqlConnect.ConnectionString = _ConnectionString
            ' and it will connect automatically.
            ' or we can do like this SqlConnect.GetConnection() but I think there is a property to set this automatically to 1 as default
            ' But GetConnection() routine sets that value automatically I guess.
            .ConnectionString = _ConnectionString
            .DatabaseType = _DatabaseType
            .GetConnection()
            .EmployeeID = _EmployeeID
            ' Must stay in step with the literal ControlType=2 in the SELECT above.
            .EControlType = BQWS_EmployeeControlType.Activity
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                .ControlID = strItemToRemove(0)
                .DeleteECItem()
                'Actually do not execute the second part if first happened. Second part is reduntant. I just put it to shut VB
            ElseIf strItemToRemove.Length = 0 Then
                'Do not do anything here.
            Else
                For i = 0 To strItemToRemove.Length - 1
                    _SqlQuery = _SqlQuery + "'" + strItemToRemove(i) + "',"
                    .ControlID = strItemToRemove(i)
                    .DeleteECItem()
                Next

            End If
            '... Re-insert the saved records
            For i = 0 To AssignedActivities.Length / 4 - 1
                'Length is multiplied by four is because in asp array length of 0 is 1 and not 0
                'we multiplied the length by each column length ie: 4  eventhough the actual length is 1
                .ControlID = AssignedActivities(i, 0, 0)
                ' The text "-1" or "0" is converted implicitly when assigned.
                .Billable = AssignedActivities(i, 0, 1)
                ' (i,1,0) is cell 8 text from SaveEmployeeControl.
                .EmployeeControlID = AssignedActivities(i, 1, 0)
                If .ControlID IsNot Nothing Then
                    .InsertECItem(.EmployeeControlID)
                End If
            Next
        End With
        If DL_PC IsNot Nothing Then
            DL_PC = Nothing
        End If

    End Sub 'SaveActivitiesIntoEmployeeControl


    ' Routine to save Assigned / UnAssigned Expenses
    Private Sub SaveExpensesIntoProjectControl(ByVal AssignedExp(,,) As String, _
                                               ByVal UnAssignedExp() As String)
        ' Deletes unticked expenses that have a type-3 ProjectControl row for _ProjectID, then
        ' re-inserts every ticked one with its billable flag.
        Dim DataTableProjectControl As New DataTable
        Dim dr As DataRow
        Dim i As Integer
        ' Sized for the worst case where every unticked ID has a control row.
        ReDim strItemToRemove(UnAssignedExp.Length - 1)

        ' it is possible for us to use  Dim rows as Datarow so that we don't hav to specify ("ControlID") as string but lets leave it like this for now

        'Get All the Project Control Matching the Project ID
        DataTableProjectControl = _obj_DL_ProjCtrl.GetDataTable(GetConnection, "SELECT * FROM ProjectControl WHERE (ControlType=3 AND ProjectID='" + SqlText(_ProjectID) + "')", CurrentPage, PageSize, GetAllRows)

        ' First for loop to just find out which ID is not in the Database
        For Each dr In DataTableProjectControl.Rows
            ' A ControlID appearing on two control rows is added twice and can push i past the
            ' array's bound.
            For j As Integer = 0 To UnAssignedExp.Length - 1
                ' If the expense is found in the Grid, Remove it from the database
                If UnAssignedExp(j) = dr("ControlID") Then
                    'Save it for removing
                    strItemToRemove(i) = UnAssignedExp(j)
                    i += 1
                    Exit For
                End If

            Next 'j
        Next 'DataRow

        ' With no matches the array becomes empty and no delete runs.
        ReDim Preserve strItemToRemove(i - 1)

        '... Remove all the Expense Items 
        Dim DL_PC As New DL_ProjectControl
        With DL_PC
            ' Set all properties
            ' We just have to set the Connection string here like this SqlConnect.ConnectionString = _ConnectionString
            ' and it will connect automatically.
            ' or we can do like this SqlConnect.GetConnection() but I think there is a property to set this automatically to 1 as default
            ' But GetConnection() routine sets that value automatically I guess.
            .ConnectionString = _ConnectionString
            .DatabaseType = _DatabaseType
            .GetConnection()
            .ProjectID = _ProjectID
            ' Must stay in step with the literal ControlType=3 in the SELECT above.
            .ControlType = BQWS_ProjectControlType.Expense
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                .ControlID = strItemToRemove(0)
                .DeletePCItem()

                'Actually do not execute the second part if first happened. Second part is reduntant. I just put it to shut VB
            ElseIf strItemToRemove.Length = 0 Then
                'Do not do anything here.
            Else
                For i = 0 To strItemToRemove.Length - 1
                    .ControlID = strItemToRemove(i)
                    .DeletePCItem()
                Next

            End If
            '... Re-insert the saved records
            For i = 0 To CInt(AssignedExp.Length / 4) - 1
                'Length is multiplied by four is because in asp array length of 0 is 1 and not 0
                'we multiplied the length by each column length ie: 4  eventhough the actual length is 1
                .ControlID = AssignedExp(i, 0, 0)
                ' CShort("-1") is -1 for ticked and CShort("0") is 0.
                .Billable = CShort(AssignedExp(i, 0, 1))
                ' (i,1,1) is cell 8 text from SaveProjectControl.
                .ProjectControlID = AssignedExp(i, 1, 1)
                ' Rows never filled have ControlID Nothing and are skipped. CInt(Length / 4) is
                ' the grid row count.
                If .ControlID IsNot Nothing Then
                    .InsertPCItem(.ProjectControlID)
                End If
            Next
        End With
        If DL_PC IsNot Nothing Then
            DL_PC = Nothing
        End If

    End Sub 'SaveExpensesIntoProjectControl

    ''' <summary>
    ''' Employee-side twin on type-3 EmployeeControl rows for _EmployeeID.
    ''' </summary>
    Private Sub SaveExpensesIntoEmployeeControl(ByVal AssignedExp(,,) As String, _
                                               ByVal UnAssignedExp() As String)
        Dim DataTableEmpControl As New DataTable
        Dim dr As DataRow
        Dim i As Integer
        ' Sized for the worst case where every unticked ID has a control row.
        ReDim strItemToRemove(UnAssignedExp.Length - 1)

        ' it is possible for us to use  Dim rows as Datarow so that we don't hav to specify ("ControlID") as string but lets leave it like this for now

        'Get All the Employee Control Matching the Employee ID
        DataTableEmpControl = _obj_DL_EmpCtrl.GetDataTable(GetConnection, "SELECT * FROM EmployeeControl WHERE (ControlType=3 AND EmployeeID='" + SqlText(_EmployeeID) + "')", CurrentPage, PageSize, GetAllRows)

        ' First for loop to just find out which ID is not in the Database
        For Each dr In DataTableEmpControl.Rows
            ' A ControlID appearing on two control rows is added twice and can push i past the
            ' array's bound.
            For j As Integer = 0 To UnAssignedExp.Length - 1
                ' If the expense is found in the Grid, Remove it from the database
                If UnAssignedExp(j) = dr("ControlID") Then
                    'Save it for removing
                    strItemToRemove(i) = UnAssignedExp(j)
                    i += 1
                    Exit For
                End If

            Next 'j
        Next 'DataRow

        ' With no matches the array becomes empty and no delete runs.
        ReDim Preserve strItemToRemove(i - 1)

        '... Remove all the Expense Items 
        Dim DL_PC As New DL_ProjectControl
        With DL_PC
            ' Set all properties
            ' We just have to set the Connection string here like this SqlConnect.ConnectionString = _ConnectionString
            ' and it will connect automatically.
            ' or we can do like this SqlConnect.GetConnection() but I think there is a property to set this automatically to 1 as default
            ' But GetConnection() routine sets that value automatically I guess.
            .ConnectionString = _ConnectionString
            .DatabaseType = _DatabaseType
            .GetConnection()
            .EmployeeID = _EmployeeID
            ' Must stay in step with the literal ControlType=3 in the SELECT above.
            .EControlType = BQWS_EmployeeControlType.Expense
            If strItemToRemove.Length = 1 And strItemToRemove.Length > 0 Then
                .ControlID = strItemToRemove(0)
                .DeleteECItem()

                'Actually do not execute the second part if first happened. Second part is reduntant. I just put it to shut VB
            ElseIf strItemToRemove.Length = 0 Then
                'Do not do anything here.
            Else
                For i = 0 To strItemToRemove.Length - 1
                    .ControlID = strItemToRemove(i)
                    .DeleteECItem()
                Next

            End If
            '... Re-insert the saved records
            For i = 0 To AssignedExp.Length / 4 - 1
                'Length is multiplied by four is because in asp array length of 0 is 1 and not 0
                'we multiplied the length by each column length ie: 4  eventhough the actual length is 1
                .ControlID = AssignedExp(i, 0, 0)
                ' CShort("-1") is -1 for ticked and CShort("0") is 0.
                .Billable = CShort(AssignedExp(i, 0, 1))
                ' (i,1,0) is cell 8 text from SaveEmployeeControl.
                .EmployeeControlID = AssignedExp(i, 1, 0)
                If .ControlID IsNot Nothing Then
                    .InsertECItem(.EmployeeControlID)
                End If
            Next
        End With
        If DL_PC IsNot Nothing Then
            DL_PC = Nothing
        End If

    End Sub 'SaveExpensesIntoEmployeeControl

#End Region

#Region " Routine to the Grid (Project Control) "
    ' Routine to Query the Grid (Projects)

    Private Function ProjectQuery() As String

        ' Projects listed for one employee. The open half joins to type-1 EmployeeControl rows,
        ' and the closed half lists projects with none for _EmployeeID.
        Dim strOpenTags As String = ""
        Dim strClosedTags As String = ""
        If _DatabaseType = BQWS_DataBaseType.MSAccess Then

            ' The column order here differs from the SQL Server text, but both Access halves
            ' agree, which the UNION needs.
            strOpenTags = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1," + _
            " IIf(Project.ProjectStatus='Active',-1,0) AS IsActive,'' as EClassification ," + _
            " IIf((EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "' AND EmployeeControl.ControlType=1 ),True,False) AS IsAssigned," + _
            " EmployeeControl.EmployeeControlID AS EcPcID" + _
            " FROM  EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID " + _
            " WHERE (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "' OR EmployeeControl.EmployeeID IS NULL AND EmployeeControl.ControlType=1) "

            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (Project.ProjectStatus='Active') "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (1=1) "
            End If

            ' When _ViewAllProjects is 0, only projects whose EmployeeID equals the session value
            ' gs_UserID are listed. This reads HttpContext.Current, so it only works inside a web
            ' request.
            If _ViewAllProjects = 0 Then
                strOpenTags += " AND (Project.EmployeeID ='" & SqlText(System.Web.HttpContext.Current.Session("gs_UserID")) & "')"
            End If

            strClosedTags = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable," + _
            "Project.ProjectName as Item1," + _
            " IIf(Project.ProjectStatus='Active',-1,0)AS IsActive,'' as EClassification ," + _
            " IIf(Project.ProjectStatus='Active',false,False) AS IsAssigned, NULL AS EcPcID" + _
            " FROM Project WHERE (Project.ProjectID NOT IN " + _
            " (SELECT  EmployeeControl.ControlID FROM EmployeeControl WHERE (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'AND EmployeeControl.ControlType=1 ))) "

            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (Project.ProjectStatus='Active') "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (1=1) "
            End If

            If _ViewAllProjects = 0 Then
                strClosedTags += " AND (Project.EmployeeID ='" & SqlText(System.Web.HttpContext.Current.Session("gs_UserID")) & "')"
            End If
            ' A single half can order by the table column. The UNION must order by the output name
            ' ITEMID, since it sorts the combined result.
            If _ShowOnlyAssigned Then
                _SqlQuery = strOpenTags + " ORDER BY Project.ProjectID ASC "
            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = strClosedTags + " ORDER BY Project.ProjectID ASC "
            Else
                _SqlQuery = strOpenTags + "UNION " + strClosedTags + " ORDER BY ITEMID ASC "
            End If

        Else ' This is for SQL Server Database

            ' This half has no OR ... IS NULL branch, unlike the Access text, so it returns only
            ' rows already joined to this employee.
            strOpenTags = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1," + _
            " (CASE WHEN (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "' AND EmployeeControl.ControlType=1 ) THEN - 1 ELSE 0 END) AS IsAssigned," + _
            " (CASE WHEN (Project.ProjectStatus='Active')THEN -1 ELSE 0 END) AS IsActive ,'' as EClassification,EmployeeControl.EmployeeControlID AS EcPcID " + _
            " FROM  EmployeeControl RIGHT JOIN Project ON EmployeeControl.ControlID = Project.ProjectID WHERE  " + _
            " (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'  AND EmployeeControl.ControlType=1) "

            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (Project.ProjectStatus='Active') "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And ShowOnlyAssigned
                strOpenTags = strOpenTags + " AND (1=1) "
            End If

            ' Same restriction as the Access branch, and it also needs a live request for the
            ' session read.
            If _ViewAllProjects = 0 Then
                strOpenTags += " AND (Project.EmployeeID ='" & SqlText(System.Web.HttpContext.Current.Session("gs_UserID")) & "')"
            End If
           

            ' CASE gives 0 either way, so every row of this half is unassigned.
            strClosedTags = "SELECT  Project.ProjectID AS ITEMID,'0'as Billable,'0'as ControlBillable,Project.ProjectName as Item1, " + _
            " (CASE WHEN (Project.ProjectStatus='Active')THEN 0 ELSE 0 END) AS IsAssigned, " + _
            " (CASE WHEN (Project.ProjectStatus='Active')THEN -1 ELSE 0 END) AS IsActive,'' as EClassification, " + _
            " NULL AS EcPcID  FROM Project WHERE(Project.ProjectID NOT IN (SELECT  EmployeeControl.ControlID FROM EmployeeControl " + _
            " WHERE (EmployeeControl.EmployeeID='" + SqlText(_EmployeeID) + "'AND EmployeeControl.ControlType=1 ))) "

            If m_ShowActive And _ShowOnlyAssigned Then ' m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (Project.ProjectStatus='Active' ) "
            ElseIf Not m_ShowActive And _ShowOnlyAssigned Then ' Not m_ShowActive And ShowOnlyAssigned
                strClosedTags = strClosedTags + " AND (1=1 ) "
            End If

            If _ViewAllProjects = 0 Then
                strClosedTags += " AND (Project.EmployeeID ='" & SqlText(System.Web.HttpContext.Current.Session("gs_UserID")) & "')"
            End If

            ' The UNION orders by ITEMID because only output column names apply to the combined
            ' result.
            If _ShowOnlyAssigned Then
                _SqlQuery = strOpenTags + " ORDER BY Project.ProjectID ASC "
            ElseIf _ShowOnlyUnAssigned Then
                _SqlQuery = strClosedTags + " ORDER BY Project.ProjectID ASC "
            Else
                _SqlQuery = strOpenTags + "UNION " + strClosedTags + " ORDER BY ITEMID ASC "
            End If
        End If

        Return _SqlQuery
    End Function

#End Region

End Class ' BL_ProjectControl
End Namespace
