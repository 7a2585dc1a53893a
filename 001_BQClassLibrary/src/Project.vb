' Holds one project's fields and returns the projects an employee may log time or expenses
' against, as a DataTable with IsTEProj and IsELProj flag columns. GetProject reads the shared
' security settings isSecurityOn, TESecurity and ELSecurity, so callers must set them before
' calling. Those settings, passed through gf_SkipEmployeeControl, decide whether time-entry and
' expense-log access are each open. When both are open, one UNION query returns the projects.
' Otherwise a single capped query returns them, and a second query over EmployeeControl raises the
' closed side's flag on projects linked to the employee.
Imports System.Data
Imports System.Data.SqlClient

Public Class Project

    Public Sub New()
    End Sub

    Public Sub New(ByVal projid As String)
        _projid = projid
    End Sub

    Private _projid As String = String.Empty
    Property ProjID() As String
        Get
            Return _projid
        End Get
        Set(ByVal value As String)
            _projid = value
        End Set
    End Property

    Private _projName As String = String.Empty
    Property ProjName() As String
        Get
            Return _projName
        End Get
        Set(ByVal value As String)
            _projName = value
        End Set
    End Property

    Private _clientID As String = String.Empty
    Property ClientID() As String
        Get
            Return _clientID
        End Get
        Set(ByVal value As String)
            _clientID = value
        End Set
    End Property

    Private _projStatus As String = String.Empty
    Property ProjectStatus() As String
        Get
            Return _projStatus
        End Get
        Set(ByVal value As String)
            _projStatus = value
        End Set
    End Property

    Private _projStreet As String = String.Empty
    Property ProjectStreet() As String
        Get
            Return _projStreet
        End Get
        Set(ByVal value As String)
            _projStreet = value
        End Set
    End Property

    Private _projZip As String = String.Empty
    Property ProjectZip() As String
        Get
            Return _projZip
        End Get
        Set(ByVal value As String)
            _projZip = value
        End Set
    End Property

    ''' <summary>
    ''' When False, GetProject leaves both access flags True and never consults TESecurity or
    ''' ELSecurity. It is shared, so one setting applies to every caller.
    ''' </summary>
    Private Shared _isSecurityOn As Boolean

    Shared Property isSecurityOn() As Boolean
        Get
            Return _isSecurityOn
        End Get
        Set(ByVal value As Boolean)
            _isSecurityOn = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to gf_SkipEmployeeControl only when isSecurityOn is True, and its result decides
    ''' whether time-entry access is open. Being shared, a value set once is seen by every later
    ''' GetProject call.
    ''' </summary>
    Private Shared _TESecurity As String = String.Empty
    Shared Property TESecurity() As String
        Get
            Return _TESecurity
        End Get
        Set(ByVal value As String)
            _TESecurity = value
        End Set
    End Property

    ''' <summary>
    ''' The expense-log counterpart of TESecurity, read under the same isSecurityOn condition.
    ''' </summary>
    Private Shared _ELSecurity As String = String.Empty
    Shared Property ELSecurity() As String
        Get
            Return _ELSecurity
        End Get
        Set(ByVal value As String)
            _ELSecurity = value
        End Set
    End Property

    ''' <summary>
    ''' pLastUpdated keeps only rows changed after that value, or never stamped. pWhereClause is
    ''' pasted in as a bare SQL condition, so it must be valid SQL over Project's columns. Either
    ''' may be empty to skip that filter.
    ''' </summary>
    Public Shared Function GetProject(ByVal cnGlobal As System.Data.SqlClient.SqlConnection, ByVal pEmployeeID As String, ByVal pLastUpdated As String, ByVal pWhereClause As String) As DataTable

        Try
            ' Doubling single quotes keeps the value inside its SQL string literal, so an ID of
            ' O'Neil becomes O''Neil. pWhereClause is not treated this way.
            pEmployeeID = Replace(pEmployeeID, "'", "''")
            pLastUpdated = Replace(pLastUpdated, "'", "''")

            ' Both flags start True, so with security off the full UNION branch always runs.
            Dim bIsTEProj As Boolean = True
            Dim bIsELProj As Boolean = True
            If (_isSecurityOn) Then
                bIsTEProj = gf_SkipEmployeeControl(_TESecurity, "8")
                bIsELProj = gf_SkipEmployeeControl(_ELSecurity, "10")
            End If


            If (bIsTEProj And bIsELProj) Then
                Dim sProjFrom As String = "Project"
                ' Filters are applied inside a derived table re-aliased as Project. This narrows
                ' the rows before the joins without changing any Project.column reference below.
                ' With only pLastUpdated = X, the result is "(SELECT * FROM Project WHERE 1 = 1
                ' AND ( (LastUpdated > 'X') OR (LastUpdated IS NULL) )) Project".
                If pLastUpdated <> "" Or pWhereClause <> "" Then
                    ' "1 = 1" lets each optional condition start with AND whichever ones are
                    ' present.
                    sProjFrom = "(SELECT * FROM Project WHERE 1 = 1"
                    If pLastUpdated <> "" Then sProjFrom = sProjFrom & " AND ( (LastUpdated > '" & pLastUpdated & "') OR (LastUpdated IS NULL) )"
                    If pWhereClause <> "" Then sProjFrom = sProjFrom & " AND (" & pWhereClause & ")"
                    sProjFrom = sProjFrom & ") Project"
                End If
                ' First part: active, not-prevented, control-on projects that have a ControlType 1
                ' ProjectControl row naming this employee.
                Dim sSQLMain2 As String = "SELECT Project.ProjectID, ProjectName, ClientID, ProjectStreet, ProjectZip, 1 AS IsTEProj , 1 AS IsELProj "
                sSQLMain2 = sSQLMain2 & " FROM " & sProjFrom & " LEFT JOIN ProjectControl ON Project.ProjectID = ProjectControl.ProjectID "
                sSQLMain2 = sSQLMain2 & " WHERE (ProjectStatus = 'Active') AND (PreventTEEL <> -1) AND ProjectControlOff = 0 "
                sSQLMain2 = sSQLMain2 & " AND (ProjectControl.ProjectID IS NOT NULL) AND (ProjectControl.ControlType=1) AND (ProjectControl.ControlID='" & pEmployeeID & "') "

                ' Second part: such projects with no ControlType 1 row in ProjectControl at all,
                ' meaning open to everyone. The left join leaves dProjectControl.ProjectID null
                ' for them.
                sSQLMain2 = sSQLMain2 & " UNION "
                sSQLMain2 = sSQLMain2 & " SELECT Project.ProjectID, ProjectName, ClientID, ProjectStreet, ProjectZip,1 AS IsTEProj , 1 AS IsELProj "
                sSQLMain2 = sSQLMain2 & " FROM " & sProjFrom & " LEFT JOIN "
                sSQLMain2 = sSQLMain2 & " (SELECT ProjectControl.ProjectID FROM ProjectControl WHERE ControlType=1) dProjectControl "
                sSQLMain2 = sSQLMain2 & " ON Project.ProjectID = dProjectControl.ProjectID "
                sSQLMain2 = sSQLMain2 & " WHERE (ProjectStatus = 'Active') AND (PreventTEEL <> -1)  AND  (((dProjectControl.ProjectID) Is  Null)) AND ProjectControlOff = 0 "

                ' Third part: projects with ProjectControlOff = -1, included whatever their
                ' ProjectControl rows. UNION drops rows repeated across the three parts.
                sSQLMain2 = sSQLMain2 & " UNION "
                sSQLMain2 = sSQLMain2 & " SELECT Project.ProjectID, ProjectName, ClientID, ProjectStreet, ProjectZip,1 AS IsTEProj , 1 AS IsELProj"
                sSQLMain2 = sSQLMain2 & " FROM " & sProjFrom & " WHERE (ProjectStatus = 'Active') AND (PreventTEEL <> -1) AND ProjectControlOff = -1 "

                Return gf_GetDataTableSQL(sSQLMain2, cnGlobal)
            Else
                ' Reached when at least one side is closed. The inner query is wrapped so it can
                ' be capped and sorted by recency, then re-sorted by ProjectID outside.
                Dim sSQLMain3 As String = "SELECT * FROM ("

                ' TOP together with the inner ORDER BY LastUpdated DESC keeps the
                ' maxNumberOfRecords most recently updated projects.
                sSQLMain3 = sSQLMain3 & "SELECT TOP " & maxNumberOfRecords & " ProjectID, ProjectName, ClientID, ProjectStreet, ProjectZip,"
                ' The flag columns follow the open sides: TE closed gives 0,1 and EL closed gives
                ' 1,0. With both closed the columns are 1,1, because the join below already limits
                ' rows to the employee's own projects.
                If (bIsTEProj And bIsELProj) Then
                    sSQLMain3 = sSQLMain3 & " 1 AS IsTEProj , 1 AS IsELProj "
                ElseIf (Not bIsTEProj And bIsELProj) Then
                    sSQLMain3 = sSQLMain3 & " 0 AS IsTEProj , 1 AS IsELProj "
                ElseIf (bIsTEProj And Not bIsELProj) Then
                    sSQLMain3 = sSQLMain3 & " 1 AS IsTEProj , 0  AS IsELProj "
                ElseIf (Not bIsTEProj And Not bIsELProj) Then
                    sSQLMain3 = sSQLMain3 & " 1 AS IsTEProj , 1 AS IsELProj "
                End If
                sSQLMain3 = sSQLMain3 & "FROM Project "
                ' Only when both sides are closed is the list limited to projects in
                ' EmployeeControl with ControlType 1 for this employee.
                If (Not bIsTEProj And Not bIsELProj) Then
                    sSQLMain3 = sSQLMain3 & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & pEmployeeID & "') EC "
                    sSQLMain3 = sSQLMain3 & "ON Project.ProjectID = EC.ControlID "
                End If

                sSQLMain3 = sSQLMain3 & " WHERE ProjectStatus = 'Active'"
                If pLastUpdated <> "" Then sSQLMain3 = sSQLMain3 & " AND ( (LastUpdated > '" & pLastUpdated & "') OR (LastUpdated IS NULL) )"
                If pWhereClause <> "" Then sSQLMain3 = sSQLMain3 & " AND (" & pWhereClause & ")"

                ' The ORDER BY inside the derived table exists to make TOP pick the newest rows.
                ' The outer ORDER BY sets the returned order.
                sSQLMain3 = sSQLMain3 & " ORDER BY LastUpdated DESC)"

                sSQLMain3 = sSQLMain3 & " ProjectTemp ORDER BY ProjectID ASC;"

                Dim dtHigh As DataTable = gf_GetDataTableSQL(sSQLMain3, cnGlobal)
                Dim drHigh As DataRow = Nothing
                ' TE closed, EL open: projects linked to the employee through EmployeeControl get
                ' IsTEProj raised from 0 to 1 in the capped result.
                If (Not bIsTEProj And bIsELProj) Then
                    ''getallnorestrictedproject
                    Dim sSQLGetAllNoRestrictedProject As String = "SELECT ProjectID "
                    sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "FROM Project "
                    sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & pEmployeeID & "') EC "
                    sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "ON Project.ProjectID = EC.ControlID "
                    If pLastUpdated <> "" Then
                        ' This query has no ProjectStatus filter. Its rows only matter when the
                        ' same ProjectID is already in dtHigh, which holds active projects only.
                        sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "WHERE (LastUpdated > '" & pLastUpdated & "') OR (LastUpdated IS NULL) "
                    End If
                    If pWhereClause <> "" Then
                        If pLastUpdated = "" Then
                            sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "WHERE "
                        Else
                            sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "AND "
                        End If
                        sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "(" & pWhereClause & ");"
                    End If
                    Dim dtProjectLow As DataTable = gf_GetDataTableSQL(sSQLGetAllNoRestrictedProject, cnGlobal)
                    ' Flags are updated only when both the linked list and the capped result have
                    ' rows. Linked projects outside the capped set are ignored.
                    If dtProjectLow IsNot Nothing And dtProjectLow.Rows.Count > 0 Then
                        If dtHigh IsNot Nothing And dtHigh.Rows.Count > 0 Then
                            For Each drLow In dtProjectLow.Rows
                                Dim strProjID As String = drLow("ProjectID")
                                ' ProjectID is quoted for the DataTable filter expression, so
                                ' embedded quotes are doubled here too.
                                Dim dr() As DataRow = dtHigh.Select("ProjectID ='" & Replace(strProjID, "'", "''") & "'")
                                If (dr IsNot Nothing) AndAlso (dr.Length > 0) Then
                                    drHigh = dr(0)
                                    ' AcceptChanges right after the edit leaves the row Unchanged,
                                    ' so the caller sees no pending modifications.
                                    drHigh("IsTEProj") = 1
                                    drHigh.AcceptChanges()
                                End If
                            Next
                            dtHigh.AcceptChanges()
                        End If
                    End If
                End If

                ' EL closed, TE open: the mirror pass, raising IsELProj to 1 for projects linked
                ' to the employee.
                If (Not bIsELProj And bIsTEProj) Then
                    ''getallnorestrictedproject
                    Dim sSQLGetAllNoRestrictedProject As String = "SELECT ProjectID "
                    sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "FROM Project "
                    sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & pEmployeeID & "') EC "
                    sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "ON Project.ProjectID = EC.ControlID "
                    If pLastUpdated <> "" Then
                        sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "WHERE (LastUpdated > '" & pLastUpdated & "') OR (LastUpdated IS NULL) "
                    End If
                    If pWhereClause <> "" Then
                        If pLastUpdated = "" Then
                            sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "WHERE "
                        Else
                            sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "AND "
                        End If
                        sSQLGetAllNoRestrictedProject = sSQLGetAllNoRestrictedProject & "(" & pWhereClause & ");"
                    End If
                    Dim dtProjectLow As DataTable = gf_GetDataTableSQL(sSQLGetAllNoRestrictedProject, cnGlobal)
                    If dtProjectLow IsNot Nothing And dtProjectLow.Rows.Count > 0 Then
                        If dtHigh IsNot Nothing And dtHigh.Rows.Count > 0 Then
                            For Each drLow In dtProjectLow.Rows
                                Dim strProjID As String = drLow("ProjectID")
                                Dim dr() As DataRow = dtHigh.Select("ProjectID ='" & Replace(strProjID, "'", "''") & "'")
                                If (dr IsNot Nothing) AndAlso (dr.Length > 0) Then
                                    drHigh = dr(0)
                                    drHigh("IsELProj") = 1
                                    drHigh.AcceptChanges()
                                End If
                            Next
                            dtHigh.AcceptChanges()
                        End If
                    End If
                End If
                ' The capped, ProjectID-ordered table is returned, possibly empty.
                Return dtHigh
            End If


        Catch ex As Exception
            ' Rethrow keeps the original exception and stack trace for the caller.
            Throw
        End Try
    End Function

End Class
