' Crystal Reports viewer page that limits what a logged-in user can see to the projects,
' activities and expenses assigned to them in the EmployeeControl table. gp_CheckEmployeeControl
' decides from session flags, the paid-user count and the report's ReportList row and security
' settings whether to restrict the report. If so, gp_ImplementEmployeeControl_Reports loads the
' user's allowed IDs into three tables and appends IN clauses on {?PARAM_...} parameters to the
' record selection formula. gp_SetParameters_RASAPI then creates those parameters in the report
' client document and fills them from the tables. State is shared through Session: user ID,
' security flag, the OLE DB connection "cnGlobal", the data provider name and the open report
' documents, which the close button releases.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Math
Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web.CrystalReportViewer
#End Region

Partial Public Class Report_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Viewer control on the page; fp_SetViewerParam copies the report's parameter fields into its
    ''' ParameterFieldInfo.
    ''' </summary>
    Protected WithEvents CrystalReportViewer1 As Global.CrystalDecisions.Web.CrystalReportViewer

    '************************************************************************************************
    '* DW 1: GetTotalRecords Function - Disimissed from indirect relative from V.5.0
    '* DW 2: Check EmployeecControl
    '* DW 3: Implement EmployeeControl in Reports RAS Ver 13.3.0
    '************************************************************************************************

    '************************************************************************************************
    '* DW 1: GetTotalRecords Function - Disimissed from indirect relative from V.5.0
    '#########################################################
    Private Function fp_GetTotalRecords() As Integer
        Dim lrpt As ReportDocument
        ' Uses the page's crReportDocument when it has a file loaded, otherwise the report kept in
        ' Session("currentReport"); with neither, the count is 0.
        If Not crReportDocument.FileName = "" Then
            lrpt = crReportDocument
        Else
            If Session("currentReport") Is Nothing Then
                Return 0
            Else
                lrpt = HttpContext.Current.Session("currentReport")
            End If
        End If

        Dim lDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        ' The RAS client document gives access to the rowset controller that the cursor below is
        ' created from.
        lDoc = lrpt.ReportClientDocument

        ' Passed to CreateCursor as Nothing rather than an actual group path.
        Dim lisc_Group As CrystalDecisions.ReportAppServer.DataDefModel.ISCRGroupPath = Nothing
        Try
            Dim cursor As CrystalDecisions.ReportAppServer.Controllers.RowsetCursor = CType(lDoc.RowsetController, CrystalDecisions.ReportAppServer.Controllers.ISCRRowsetController).CreateCursor(lisc_Group, Nothing, 0)
            Dim lRecordIndex As Integer = 0
            ' The count comes from the last record alone, so the rows in between are not read one
            ' by one.
            cursor.MoveLast()
            ' Treats the value in the last column of the last record as a zero-based position and
            ' adds one; a value of 41 gives a count of 42.
            Dim lRecordCnt As Integer = CInt(cursor.CurrentRecord(cursor.CurrentRecord.Count - 1) + 1)
            Return lRecordCnt
        Catch ex As Exception
            ' Any failure, including a report with no rows or a value that cannot become an
            ' Integer, also gives 0, so callers cannot tell an empty report from an error.
            Return 0
        End Try

    End Function

    '************************************************************************************************
    '* DW 2: Check EmployeecControl
    '#########################################################
    Function gp_CheckEmployeeControl(ByVal pObjReport As ReportDocument) As Boolean

        Try

            ' OrElse means the user ID is only read when security is on; with security off, or for
            ' the SUPERVISOR user in any letter case, the report is shown unrestricted.
            If Session("gb_SecurityOn") = False OrElse Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                Return True
            End If

            ' Keeps only the part after the last backslash; "C:\Reports\Hours.rpt" gives
            ' "Hours.rpt", and a name with no backslash is kept whole because LastIndexOf returns
            ' -1.
            Dim lstrReportName As String = pObjReport.FileName.Substring(pObjReport.FileName.LastIndexOf("\") + 1)
            Dim lstrSQL_RepName As String = "SELECT ReportName FROM ReportList WHERE ReportFileName='" & lstrReportName.Replace("'", "''") & "';"
            ' Appending "" turns a Nothing result into an empty string, so the Trim calls below do
            ' not fail when the file is not listed.
            Dim lstrRepName As String = gf_ExecuteQueryScalar(lstrSQL_RepName, CType(Session("cnGlobal"), OleDb.OleDbConnection)) & ""
            Dim lstrSQL_Count As String = "SELECT Count(*) FROM ReportList WHERE ReportFileName='" & lstrReportName.Trim.Replace("'", "''") & "' AND ReportName='" & lstrRepName.Trim.Replace("'", "''") & "';"
            ' A count of 0 means the file name and report name pair is not registered in
            ' ReportList, which switches employee control off below.
            Dim lintRepCount As Integer = gf_ExecuteQueryScalar(lstrSQL_Count, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            Dim lbln_Is_EC_Enabled As Boolean
            ' Fewer than 5 paid users, or an unregistered report, leaves employee control
            ' disabled; Or evaluates both sides.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Or lintRepCount = 0 Then
                lbln_Is_EC_Enabled = False
            Else
                Dim lBlnSysReport As Boolean
                Dim lstrSQL_SysRep As String = "SELECT IsSystemReport FROM ReportList WHERE ReportFileName='" & lstrReportName.Trim.Replace("'", "''") & "' AND ReportName='" & lstrRepName.Trim.Replace("'", "''") & "';"
                ' A system report reads its flag from settings group 17 at position 12; any other
                ' report uses group 18 at position 4.
                lBlnSysReport = CBool(gf_ExecuteQueryScalar(lstrSQL_SysRep, CType(Session("cnGlobal"), OleDb.OleDbConnection)))
                Dim lstr_SecuritySettings As String
                If lBlnSysReport = True Then
                    lstr_SecuritySettings = gf_GetSecuritySettings(17, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)
                    ' One Replace pass does not overlap matches, so "0|||0" becomes "0|1||0"; the
                    ' later passes turn it into "0|1|1|0". Empty fields thus read as "1", which
                    ' counts as disabled. A field empty at the very start or end has only one bar
                    ' next to it and stays empty.
                    lstr_SecuritySettings = lstr_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    Dim larrSett As String() = lstr_SecuritySettings.Split("|")

                    ' With 12 or fewer fields the flag keeps its default of False, so a short
                    ' settings string never turns employee control on.
                    If larrSett.Length > 12 Then
                        ' Only the exact value "0" enables employee control.
                        If larrSett(12) = "0" Then
                            lbln_Is_EC_Enabled = True
                        Else
                            lbln_Is_EC_Enabled = False
                        End If
                    End If

                Else
                    lstr_SecuritySettings = gf_GetSecuritySettings(18, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDb.OleDbConnection), True, False)
                    lstr_SecuritySettings = lstr_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                    Dim larrSett As String() = lstr_SecuritySettings.Split("|")
                    ' Same rule as the system-report branch, with the flag taken from the fifth
                    ' field.
                    If larrSett.Length > 4 Then
                        If larrSett(4) = "0" Then
                            lbln_Is_EC_Enabled = True
                        Else
                            lbln_Is_EC_Enabled = False
                        End If
                    End If
                End If
            End If
            ' When restriction applies, the result of applying the filters decides whether the
            ' report may be shown; otherwise True lets it through unfiltered.
            If lbln_Is_EC_Enabled And Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                Return gp_ImplementEmployeeControl_Reports(pObjReport)
            Else
                Return True
            End If

        Catch ex As Exception
            ' Any exception, such as a missing session value or a failed query, returns False
            ' rather than showing the report unfiltered.
            Return False
        End Try

    End Function

    '************************************************************************************************
    '* DW 3: Implement EmployeeControl in Reports RAS Ver 13.3.0
    '#########################################################
    Function gp_ImplementEmployeeControl_Reports(ByRef prpt As ReportDocument) As Boolean
        ' Changes the report passed in: its record selection formula and, through
        ' gp_SetParameters_RASAPI, its parameters. True means the report may be shown; False means
        ' a step failed.
        Try

            Dim lstrSQL As String
            Dim lDSFilters As New DataSet
            Dim ldt As DataTable
            Dim ldtActivity As DataTable
            Dim ldtExp As DataTable
            Dim ltabIndex As Integer
            Dim lfieldIndex As Integer
            Dim lstrRangeFormula As String
            Dim lBlnProjectLinked As Boolean = False
            Dim lBlnActivityLinked As Boolean = False
            Dim lBlnExpLinked As Boolean = False
            Dim lActivityNewRow As DataRow
            Dim lrowidx, lcolidx As Integer

            ' ControlType 1 rows hold the project IDs assigned to the user; the activity and
            ' expense queries below use types 2 and 3 in the same way.
            lstrSQL = "SELECT ProjectID " & _
                        "FROM Project " & _
                         "INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID " & _
                         " WHERE " & _
                            " (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=1)"

            ldt = gf_GetDataTable_NoDataSet(lstrSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' The three added columns follow the ID column, so index 0 is the ID and the last
            ' three are read by position (Count-3, Count-2, Count-1) in gp_SetParameters_RASAPI.
            ldt.Columns.Add("ComboOrder")
            ldt.Columns.Add("CustomValues")
            ldt.Columns.Add("IsNumericValue")
            ' A user with no assignments still gets one row, because row 0 carries the metadata
            ' below. Its ID stays null and is later sent as an empty string value.
            If ldt.Rows.Count = 0 Then
                Dim ldtrow As DataRow
                ldtrow = ldt.NewRow()
                ldt.Rows.Add(ldtrow)
            End If
            ' gp_SetParameters_RASAPI prefixes "PARAM", so "_PROJECT" names the parameter
            ' PARAM_PROJECT, matching {?PARAM_PROJECT} in the formula.
            ldt.Rows(0)(ldt.Columns.Count - 3) = "_PROJECT"
            ' False in CustomValues makes gp_SetParameters_RASAPI take values from column 0, the
            ' queried ID.
            ldt.Rows(0)(ldt.Columns.Count - 2) = False
            ' False in IsNumericValue makes the parameter a string field.
            ldt.Rows(0)(ldt.Columns.Count - 1) = False

            ' The table is added to the data set by reference, so rows added to it later, like the
            ' expense rows copied below, still reach gp_SetParameters_RASAPI.
            lDSFilters.Tables.Add(ldt)

            lstrSQL = "SELECT Activity.ActivityID FROM Activity " & _
                     " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID " & _
                    " WHERE " & _
                    "((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=2)) "

            ldtActivity = gf_GetDataTable_NoDataSet(lstrSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ldtActivity.Columns.Add("ComboOrder")
            ldtActivity.Columns.Add("CustomValues")
            ldtActivity.Columns.Add("IsNumericValue")
            If ldtActivity.Rows.Count = 0 Then
                Dim ldtrow As DataRow
                ldtrow = ldtActivity.NewRow()
                ldtActivity.Rows.Add(ldtrow)
            End If
            ldtActivity.Rows(0)(ldtActivity.Columns.Count - 3) = "_ACTIVITY"
            ldtActivity.Rows(0)(ldtActivity.Columns.Count - 2) = False
            ldtActivity.Rows(0)(ldtActivity.Columns.Count - 1) = False

            lDSFilters.Tables.Add(ldtActivity)

            lstrSQL = "SELECT Expense.ExpID FROM Expense " & _
           " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID " & _
          " WHERE " & _
          "((EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') AND (EmployeeControl.ControlType=3)) "

            ldtExp = gf_GetDataTable_NoDataSet(lstrSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ldtExp.Columns.Add("ComboOrder")
            ldtExp.Columns.Add("CustomValues")
            ldtExp.Columns.Add("IsNumericValue")
            If ldtExp.Rows.Count = 0 Then
                Dim ldtrow As DataRow
                ldtrow = ldtExp.NewRow()
                ldtExp.Rows.Add(ldtrow)
            End If
            ldtExp.Rows(0)(ldtExp.Columns.Count - 3) = "_EXPENSE"
            ldtExp.Rows(0)(ldtExp.Columns.Count - 2) = False
            ldtExp.Rows(0)(ldtExp.Columns.Count - 1) = False

            lDSFilters.Tables.Add(ldtExp)

            ' Scans every field of every report table; each flag makes sure a filter kind is added
            ' only once, for the first matching table found.
            For ltabIndex = 0 To prpt.Database.Tables.Count - 1
                For lfieldIndex = 0 To prpt.Database.Tables(ltabIndex).Fields.Count - 1
                    If prpt.Database.Tables(ltabIndex).Fields(lfieldIndex).Name.ToUpper = "PROJECTID" And Not lBlnProjectLinked Then
                        lstrRangeFormula = "{" & prpt.Database.Tables(ltabIndex).Name & ".ProjectID}"
                        If prpt.RecordSelectionFormula.Trim <> "" Then
                            ' Wrapping the existing formula keeps its OR clauses intact: "{A.x}=1
                            ' OR {A.y}=2" becomes "({A.x}=1 OR {A.y}=2) AND {T.ProjectID} IN
                            ' {?PARAM_PROJECT}".
                            prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                            prpt.RecordSelectionFormula &= " AND " & lstrRangeFormula & " IN {?PARAM_PROJECT}"
                        Else
                            prpt.RecordSelectionFormula = lstrRangeFormula & " IN {?PARAM_PROJECT}"
                        End If
                        lBlnProjectLinked = True
                        ' Moves on to the next field of the same table.
                        Continue For
                    ElseIf prpt.Database.Tables(ltabIndex).Fields(lfieldIndex).Name.ToUpper = "ACTIVITYID" And Not lBlnActivityLinked Then
                        lstrRangeFormula = "{" & prpt.Database.Tables(ltabIndex).Name & ".ActivityID}"
                        ' In the TimeExpense table, ActivityID is filtered by PARAM_ACTIVITY only
                        ' after the user's expense IDs are copied into the activity table, so one
                        ' parameter accepts both kinds of ID.
                        If Not prpt.Database.Tables(ltabIndex).Name.ToUpper = "TIMEEXPENSE" Then
                            If prpt.RecordSelectionFormula.Trim <> "" Then
                                prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                                prpt.RecordSelectionFormula &= " AND " & lstrRangeFormula & " IN {?PARAM_ACTIVITY}"
                            Else
                                prpt.RecordSelectionFormula = lstrRangeFormula & " IN {?PARAM_ACTIVITY}"
                            End If
                            lBlnActivityLinked = True
                            Continue For
                        Else
                            For lrowidx = 0 To ldtExp.Rows.Count - 1
                                lActivityNewRow = ldtActivity.NewRow
                                For lcolidx = 0 To ldtExp.Columns.Count - 1
                                    ' Copies every column as text, including the expense metadata;
                                    ' only row 0 metadata is read later, so the activity table's
                                    ' own settings still apply.
                                    lActivityNewRow(lcolidx) = ldtExp.Rows(lrowidx)(lcolidx).ToString
                                Next
                                ldtActivity.Rows.Add(lActivityNewRow)
                            Next
                            If prpt.RecordSelectionFormula.Trim <> "" Then
                                prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                                prpt.RecordSelectionFormula &= " AND " & lstrRangeFormula & " IN {?PARAM_ACTIVITY}"
                            Else
                                prpt.RecordSelectionFormula = lstrRangeFormula & " IN {?PARAM_ACTIVITY}"
                            End If
                            lBlnActivityLinked = True
                            ' Also marks expenses as linked, so a later ExpID field does not add a
                            ' separate PARAM_EXPENSE clause.
                            lBlnExpLinked = True
                            Continue For
                        End If
                    ElseIf prpt.Database.Tables(ltabIndex).Fields(lfieldIndex).Name.ToUpper = "EXPID" And Not lBlnExpLinked Then
                        lstrRangeFormula = "{" & prpt.Database.Tables(ltabIndex).Name & ".ExpID}"
                        If prpt.RecordSelectionFormula.Trim <> "" Then
                            prpt.RecordSelectionFormula = "(" & prpt.RecordSelectionFormula & ")"
                            prpt.RecordSelectionFormula &= " AND " & lstrRangeFormula & " IN {?PARAM_EXPENSE}"
                        Else
                            prpt.RecordSelectionFormula = lstrRangeFormula & " IN {?PARAM_EXPENSE}"
                        End If
                        lBlnExpLinked = True
                        Continue For
                    End If
                Next
            Next
            ' Parameters are set only when a placeholder appears in the formula. All three filter
            ' tables are then passed, so a parameter is created for each kind, linked or not.
            If prpt.RecordSelectionFormula.Contains("{?PARAM_PROJECT}") Or prpt.RecordSelectionFormula.Contains("{?PARAM_ACTIVITY}") Or prpt.RecordSelectionFormula.Contains("{?PARAM_EXPENSE}") Then
                Return gp_SetParameters_RASAPI(prpt, lDSFilters)
            Else
                Return True
            End If

        Catch ex As Exception
            ' Any failure returns False, leaving whatever formula changes were already made in
            ' place.
            Return False
        End Try

    End Function
    ''' <summary>
    ''' For each filter table, creates a discrete, multi-value report parameter, adds it to the
    ''' report's data definition and result fields, and hides the field object that carries its name
    ''' in the detail section. It then sets the parameter's current values from the table rows.
    ''' </summary>
    Function gp_SetParameters_RASAPI(ByVal rpt As ReportDocument, ByVal pDSFilters As DataSet) As Boolean
        Dim dtValues As DataTable
        Dim fieldobjs As CrystalDecisions.CrystalReports.Engine.FieldObject
        Dim j, i, k, aindex As Integer
        Dim fldVal As CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
        Dim field As CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
        Dim clientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        Dim vrindex As Integer
        Dim vlues As CrystalDecisions.ReportAppServer.DataDefModel.Values
        Dim valFlag As Boolean
        Dim Rgenerator As New System.Guid("59014BBC-B7AC-4320-95D1-8CE01872C196")
        field = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
        Rgenerator = New System.Guid("DE663703-0A3B-4A9E-85C1-785C3FD8C61A")
        fldVal = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
        Rgenerator = New System.Guid("BCAEDADC-7B32-4A0D-B01F-D220B34B7EA9")
        vlues = New CrystalDecisions.ReportAppServer.DataDefModel.Values

        dtValues = New DataTable()
        Try
            clientDoc = rpt.ReportClientDocument

            For CtblCount As Integer = 0 To pDSFilters.Tables.Count - 1

                Rgenerator = New System.Guid("59014BBC-B7AC-4320-95D1-8CE01872C196")
                field = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterField
                Rgenerator = New System.Guid("BCAEDADC-7B32-4A0D-B01F-D220B34B7EA9")
                vlues = New CrystalDecisions.ReportAppServer.DataDefModel.Values

                ' Parameter name is "PARAM" plus the ComboOrder value of row 0, such as
                ' PARAM_PROJECT.
                Dim ParmName As String = "PARAM" & pDSFilters.Tables(CtblCount).Rows(0)(pDSFilters.Tables(CtblCount).Columns.Count - 3).ToString
                field.AllowCustomCurrentValues = True
                field.AllowNullValue = False
                field.Description = "BRINOMEX_RUNTIME_PARAMETER"
                field.ParameterType = CrystalDecisions.ReportAppServer.DataDefModel.CrParameterFieldTypeEnum.crParameterFieldTypeReportParameter
                field.ValueRangeKind = CrystalDecisions.ReportAppServer.DataDefModel.CrParameterValueRangeKindEnum.crParameterValueRangeKindDiscrete
                field.Name = ParmName
                ' The column holds "False" or "True" as text, which converts to Boolean; any other
                ' text throws and the method returns False.
                valFlag = pDSFilters.Tables(CtblCount).Rows(0)(pDSFilters.Tables(CtblCount).Columns.Count - 1).ToString
                If valFlag = False Then

                    field.Type = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeStringField
                    field.AllowMultiValue = True
                Else
                    field.Type = CrystalDecisions.ReportAppServer.DataDefModel.CrFieldValueTypeEnum.crFieldValueTypeNumberField
                    field.AllowMultiValue = True
                End If
                ' Saves the detail section height before the result field is added, so it can be
                ' set back afterwards.
                For k = 0 To rpt.ReportDefinition.Areas.Count - 1
                    If rpt.ReportDefinition.Areas(k).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                        vrindex = rpt.ReportDefinition.Areas(k).Sections(0).Height
                    End If
                Next
                ' The parameter must be defined before it can be added as a result field; adding
                ' it at index ResultFields.Count appends it after all existing result fields.
                clientDoc.DataDefController.ParameterFieldController.Add(field)
                clientDoc.DataDefController.ResultFieldController.Add(clientDoc.DataDefController.DataDefinition.ResultFields.Count, field)

                For i = 0 To rpt.ReportDefinition.Areas.Count - 1
                    If rpt.ReportDefinition.Areas(i).Kind = CrystalDecisions.Shared.AreaSectionKind.Detail Then
                        For j = 0 To rpt.ReportDefinition.Areas(i).Sections(0).ReportObjects.Count - 1
                            If rpt.ReportDefinition.Areas(i).Sections(0).ReportObjects(j).Kind = CrystalDecisions.Shared.ReportObjectKind.FieldObject Then
                                fieldobjs = CType(rpt.ReportDefinition.Areas(i).Sections(0).ReportObjects(j), CrystalDecisions.CrystalReports.Engine.FieldObject)
                                ' The object bound to the new parameter is suppressed and sized to
                                ' zero, so the value does not print on every detail row.
                                If fieldobjs.DataSource.Name = ParmName Then
                                    rpt.ReportDefinition.Areas(i).Sections(0).ReportObjects(j).ObjectFormat.EnableSuppress = True
                                    rpt.ReportDefinition.Areas(i).Sections(0).ReportObjects(j).Top = 0
                                    rpt.ReportDefinition.Areas(i).Sections(0).ReportObjects(j).Width = 0
                                    rpt.ReportDefinition.Areas(i).Sections(0).ReportObjects(j).Height = 0
                                End If

                            End If

                        Next
                        ' Puts back the height saved above; only the first detail area is handled,
                        ' because of the Exit For.
                        rpt.ReportDefinition.Areas(i).Sections(0).Height = vrindex
                        Exit For
                    End If
                Next

                ' Refers to the filter table itself, not a copy, so the Dispose below disposes the
                ' caller's table.
                dtValues = pDSFilters.Tables(CtblCount)
                Dim pFlg As Boolean = pDSFilters.Tables(CtblCount).Rows(0)(pDSFilters.Tables(CtblCount).Columns.Count - 2).ToString
                Dim VIndx As Integer
                ' With the tables built by gp_ImplementEmployeeControl_Reports this flag is always
                ' False, so values come from column 0.
                If pFlg = False Then
                    VIndx = 0
                Else
                    VIndx = 1
                End If
                If valFlag = False Then
                    ' For a JET provider (trimmed, any case), a string parameter with more than
                    ' 250 values closes the client document and returns False, so the report is
                    ' not shown.
                    If Session("gs_DataProvider_Original").Trim.ToUpper = "JET" AndAlso dtValues.Rows.Count > 250 Then
                        dtValues.Dispose()
                        clientDoc.Close()
                        Return False
                    End If
                    For aindex = 0 To dtValues.Rows.Count - 1
                        Rgenerator = New System.Guid("DE663703-0A3B-4A9E-85C1-785C3FD8C61A")
                        fldVal = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
                        ' A null ID, such as the placeholder row for a user with no assignments,
                        ' becomes an empty string here.
                        fldVal.Value = dtValues.Rows(aindex).Item(VIndx).ToString
                        vlues.Add(fldVal)
                    Next
                    clientDoc.DataDefController.ParameterFieldController.SetCurrentValues("", ParmName, vlues)
                Else
                    For aindex = 0 To dtValues.Rows.Count - 1
                        Rgenerator = New System.Guid("DE663703-0A3B-4A9E-85C1-785C3FD8C61A")
                        fldVal = New CrystalDecisions.ReportAppServer.DataDefModel.ParameterFieldDiscreteValue
                        ' Numeric parameters need every value to parse as an Integer; one bad
                        ' value throws and the method returns False.
                        fldVal.Value = CInt(dtValues.Rows(aindex).Item(VIndx).ToString)
                        vlues.Add(fldVal)
                    Next
                    clientDoc.DataDefController.ParameterFieldController.SetCurrentValues("", ParmName, vlues)

                End If
            Next

            ' Reached only after every filter table has had its parameter created and filled.
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Fills a standalone DataTable, with no DataSet, through an OleDbDataAdapter on the given
    ''' connection.
    ''' </summary>
    Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As System.Data.OleDb.OleDbConnection) As DataTable
        Dim objOleDbDataAdapter As OleDb.OleDbDataAdapter = Nothing
        Try
            Dim ldt As New DataTable
            objOleDbDataAdapter = New OleDb.OleDbDataAdapter(pSQL, pConn)
            ' BeginLoadData turns off notifications, index maintenance and constraints during
            ' Fill; EndLoadData turns them back on.
            ldt.BeginLoadData()
            objOleDbDataAdapter.Fill(ldt)
            ldt.EndLoadData()
            Return ldt

        Catch ex As Exception
            ' Rethrows with the original stack, so callers such as
            ' gp_ImplementEmployeeControl_Reports handle the failure.
            Throw
        Finally
            ' The adapter is disposed whether the fill succeeds or fails; the connection itself is
            ' left to its owner.
            objOleDbDataAdapter.Dispose()
        End Try
    End Function
    Private Sub fp_SetViewerParam(ByVal prpt As ReportDocument)


        Try
            ' Only the counts are compared, so a parameter collection with the same number of
            ' fields is left as is; errors are ignored.
            If CrystalReportViewer1.ParameterFieldInfo.Count <> prpt.ParameterFields.Count Then
                CrystalReportViewer1.ParameterFieldInfo = prpt.ParameterFields
            End If
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub cmdClosepage_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClosepage.Click
        ' Releases only one report per click, checking Session("crReportDocument") before
        ' Session("currentReport"). Clearing the entry stops later requests from using a disposed
        ' document.
        If Session("crReportDocument") IsNot Nothing Then
            CType(HttpContext.Current.Session("crReportDocument"), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            CType(HttpContext.Current.Session("crReportDocument"), CrystalDecisions.CrystalReports.Engine.ReportDocument).Dispose()
            Session("crReportDocument") = Nothing
        ElseIf Session("currentReport") IsNot Nothing Then
            CType(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).Close()
            CType(HttpContext.Current.Session("currentReport"), CrystalDecisions.CrystalReports.Engine.ReportDocument).Dispose()
            Session("currentReport") = Nothing

        End If

        ' Registering under the page type and the key "Report_View" adds the script once per
        ' response; it closes the browser window on the client.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "Report_View", "<script language=Javascript>window.close();</script>")
    End Sub

End Class
