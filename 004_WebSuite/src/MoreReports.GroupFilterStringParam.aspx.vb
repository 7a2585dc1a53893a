' Builds Crystal Reports selection clauses and ID lookup tables for the two group filters,
' numbered 7 and 8, on the MoreReports page. ff_CheckFilterStringParam_GROUP checks the filter's
' controls and resolves the chosen report field. It returns an "IN {?PARAMn}" clause, joined to
' earlier clauses with AND or OR. fp_MakeGroupDiscreteDataTable queries a group-detail table for
' the entity IDs in the chosen groups, picked either by a range of group IDs or by discrete
' selections. It stores the result in the session DataSet "ds_Filters". Filter 7 uses the value
' controls numbered 5 and filter 8 uses those numbered 6, and both methods share that mapping, the
' session connection "cnGlobal" and the session label values.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.DataVisualization
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Web
Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns the selection clause for group filter 7 or 8, or "" when the filter is incomplete,
    ''' out of range, rejected by ff_CheckFilterCrystalNET, or fails with an exception. firstfilled
    ''' tells whether a clause has already been emitted, so this one needs a leading connector.
    ''' pFilterType picks between range and discrete validation. ReportFile is passed through to
    ''' ff_CheckFilterCrystalNET.
    ''' </summary>
    Private Function ff_CheckFilterStringParam_GROUP(ByRef FilterNum As Short, ByRef firstfilled As Short, ByRef ReportFile As String, ByRef pFilterType As String) As String
        ' Default result. Every early Exit Function, and any exception swallowed by the empty
        ' Catch, leaves "" as the value the caller sees, meaning "no clause".
        ff_CheckFilterStringParam_GROUP = ""
        Try
            Dim ls_SelectField As String = ""
            Dim ls_AndOr As Short
            Dim ls_FromValue As String = ""
            Dim ls_ToValue As String = ""
            Dim ll_RecCount As Long
            Dim lb_boolean As Boolean = False
            Dim ls_Value As String
            Dim ls_Filter As String
            Dim ls_TableName As String = ""
            Dim ls_FieldName As String
            Dim ls_FromField As String = ""
            Dim ls_ToField As String = ""
            Dim ls_ParamName As String
            Dim li_string As Short = 0
            Dim li_number As Short = 0
            Dim lb_DoFilter As Boolean = False
            Dim ls_Arr() As String
            Dim ls_FieldNameWAlias As String
            Dim ls_FilterNA As String
            Dim ls_FilterItems As String = ""
            Dim ls_DisFilter As String = ""
            Dim ls_NA As String = ""
            Dim ls_NAField As String = ""
            Dim ll_Flag As Short

            Dim ls_fieldtype As String = ""

            ' Filter 7 reads cmbField7, Opt7a and chkNOT7 together with the value boxes numbered
            ' 5, and filter 8 reads the boxes numbered 6. fp_MakeGroupDiscreteDataTable uses the
            ' same pairing, so change both together.
            Select Case FilterNum
                Case Is = 7
                    ls_SelectField = Trim(cmbField7.Text) & ""
                    ' CShort of a Boolean gives -1 for True and 0 for False. These two values pick
                    ' AND or OR when the clause is joined below.
                    ls_AndOr = CShort(Opt7a.Checked)
                    lb_boolean = Me.chkNOT7.Checked

                    ' Any filter type other than "Range" is validated as discrete: a field must be
                    ' chosen and the discrete box must no longer show its "Select Items"
                    ' placeholder.
                    If pFilterType <> "Range" Then
                        'check if any entry in field 
                        If ls_SelectField <> "" And Me.txtDiscrete5.Text.Trim() <> "Select Items" Then
                        Else
                            Exit Function
                        End If
                    Else
                        'check if any entry in from to to
                        ls_FromValue = Me.TxtFrom5.Text
                        ls_ToValue = Me.TxtTo5.Text
                        ' Range mode only requires the field and both bounds to be non-empty. The
                        ' bounds are not compared here; fp_MakeGroupDiscreteDataTable orders them.
                        If ls_SelectField <> "" And ls_FromValue <> "" And ls_ToValue <> "" Then
                        Else
                            Exit Function
                        End If
                    End If

                Case Is = 8
                    ls_SelectField = Trim(cmbField8.Text) & ""
                    ls_AndOr = CShort(Opt8a.Checked)
                    lb_boolean = Me.chkNOT8.Checked

                    If pFilterType <> "Range" Then
                        'check if any entry in field 
                        If ls_SelectField <> "" And Me.txtDiscrete6.Text.Trim() <> "Select Items" Then
                        Else
                            Exit Function
                        End If
                    Else
                        'check if any entry in from to to
                        ls_FromValue = Me.TxtFrom6.Text
                        ls_ToValue = Me.TxtTo6.Text
                        If ls_SelectField <> "" And ls_FromValue <> "" And ls_ToValue <> "" Then
                        Else
                            Exit Function
                        End If
                    End If

                ' Only filters 7 and 8 can produce a clause; any other number returns "".
                Case Else
                    Exit Function

            End Select

            Const SEPARATOR As String = "^"
            Select Case FilterNum
                Case Is = 7
                    ' The part after the first "^" (index 1) is taken as the aliased field name,
                    ' e.g. "Label^Tbl.Fld" gives "Tbl.Fld". Text with no "^" throws here, and the
                    ' empty Catch turns that into a "" result.
                    ls_FieldNameWAlias = cmbField7.Text.Split(SEPARATOR)(1)
                Case Is = 8
                    ls_FieldNameWAlias = cmbField8.Text.Split(SEPARATOR)(1)
            End Select

            ' Converts the aliased name into the field reference used in the formula. ls_fieldtype
            ' is passed along with it and compared against type names below.
            ls_FieldName = mdlReports.gf_GetReportFieldName(ls_FieldNameWAlias, ls_fieldtype)
            ' The parameter number follows the filter number, so filter 8 gives "{?PARAM8}".
            ls_ParamName = "{?PARAM" & FilterNum.ToString & "}"


            If ls_fieldtype = "Boolean" Then
                li_string = -1 'True
            End If
            If ls_fieldtype = "Integer" Then
                li_number = -1  'True
            End If

            ' With field F and filter 7 this gives "(F IN {?PARAM7})". If chkNOT7 is ticked, the
            ' next step turns it into "NOT (F IN {?PARAM7})".
            ls_Filter = "(" & ls_FieldName & " IN " & ls_ParamName & ")"

            If lb_boolean = True Then
                ls_Filter = "NOT " & ls_Filter
            End If
            ' The check result is converted to Short and then compared with True, which VB
            ' converts to -1. Only a result that converts to -1 keeps the clause; any other value
            ' blanks it.
            ll_Flag = CShort(ff_CheckFilterCrystalNET(ReportFile, ls_FieldName, ls_SelectField))

            If ll_Flag = True Then
                ' firstfilled = -1 means an earlier clause exists, so a connector is prefixed.
                ' Otherwise the clause is returned bare to start the formula. Example: Opt7a
                ' ticked gives " AND (F IN {?PARAM7})", unticked gives " OR (F IN {?PARAM7})".
                If firstfilled = (-1) And ls_Filter <> "" Then
                    Select Case ls_AndOr
                        Case Is = (-1)
                            ls_Filter = " AND " & ls_Filter
                        Case Is = (0)
                            ls_Filter = " OR " & ls_Filter
                    End Select
                End If
            Else
                ' A clause rejected by the check is returned as "", the same value as incomplete
                ' input.
                ls_Filter = ""
            End If

            ff_CheckFilterStringParam_GROUP = ls_Filter

        Catch
        End Try

    End Function

    ''' <summary>
    ''' Fills the session DataSet "ds_Filters" with a table of entity IDs that belong to the chosen
    ''' groups, for filter "7" or "8". Range mode queries by group-ID bounds. Discrete mode reads
    ''' the rows with a non-zero Sel from an earlier selection table. Each result row has the ID,
    ''' SEL -1, ComboOrder equal to the filter number, CustomValue 0 and IsNumericValue 0. Nothing
    ''' is returned; the only output is the session table.
    ''' </summary>
    Private Sub fp_MakeGroupDiscreteDataTable(ByRef pFilterType As String, ByRef pFilterNum As String)

        Dim dt_table As DataTable
        Dim SelectFilter As String = ""
        Dim ls_SelectField As String = ""
        Dim ls_FromValue As String = ""
        Dim ls_ToValue As String = ""
        Dim ls_NewFilter As String = ""
        Dim ls_Value As String
        Dim ds_MyData_orig As DataSet
        Dim dv_table As DataView
        Dim ll_Cols As Integer
        Dim ls_NewTableName As String
        Dim ls_DisFilter As String

        ' "7" reads the selection table "_SelectItem5" and writes "_SelectItem10". "8" reads
        ' "_SelectItem6" and writes "_SelectItem11".
        Select Case pFilterNum
            Case "7"
                SelectFilter = "_SelectItem5"
                ls_NewTableName = "_SelectItem10"
                ' The whole item text is compared below against a session label followed by "
                ' Group", so it must match exactly to select a query.
                ls_SelectField = Me.cmbField7.SelectedItem.Text
                ls_FromValue = Me.TxtFrom5.Text
                ls_ToValue = Me.TxtTo5.Text
                ls_Value = Me.txtDiscrete5.Text
            Case "8"
                SelectFilter = "_SelectItem6"
                ls_NewTableName = "_SelectItem11"
                ls_SelectField = Me.cmbField8.SelectedItem.Text
                ls_FromValue = Me.TxtFrom6.Text
                ls_ToValue = Me.TxtTo6.Text
                ls_Value = Me.txtDiscrete6.Text
        End Select

        If pFilterType = "Range" Then
            'check if any entry in from to to
            If ls_FromValue = "" Or ls_ToValue = "" Then
                Exit Sub
            End If

            ' String.Compare orders text, not numbers. From "B", To "A" is swapped so the query
            ' runs A to B, but "10" to "9" is not swapped because "10" sorts first as text.
            If String.Compare(ls_FromValue, ls_ToValue) > 0 Then
                Dim Tmp As String = ls_ToValue
                Dim Tmp2 As String = ls_FromValue
                ls_FromValue = Tmp
                ls_ToValue = Tmp2
            End If

            ' Doubling single quotes keeps each bound inside its SQL string literal.
            ls_FromValue = ls_FromValue.Replace("'", "''")
            ls_ToValue = ls_ToValue.Replace("'", "''")

            ' Each case compares against a session label plus " Group", and the first match wins.
            ' When no case matches, no query runs, dt_table stays Nothing and ds_Filters is not
            ' touched.
            Select Case ls_SelectField
                Case Session("gs_Project_CusLabels_0") & " Group"
                    ' Worked example for filter "7" with bounds A and B: "SELECT ProjectID,-1 AS
                    ' SEL,7 AS ComboOrder,0 AS CustomValue,0 As IsNumericValue FROM
                    ' ProjectGroupDetail WHERE PGID >='A' And PGID <='B';". Both bounds are
                    ' inclusive.
                    ls_NewFilter = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ProjectGroupDetail" & " WHERE "
                    ls_NewFilter = ls_NewFilter & "PGID >='" & ls_FromValue & "'"
                    ls_NewFilter = ls_NewFilter & " And PGID <='" & ls_ToValue & "'" & ";"

                    ' The query runs on the OleDb connection kept in the session as "cnGlobal".
                    ' The table gets the output name so it can be found in ds_Filters later.
                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName
                    ' Creates ds_Filters on first use so the table lookup and Add below have a
                    ' DataSet to work on.
                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    ' Any table already stored under this name is removed first, because
                    ' DataSet.Tables.Add throws when the name is already taken. Each run therefore
                    ' replaces the previous result.
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same steps as the project case, returning ClientID from ClientGroupDetail with
                ' CGID as the group key.
                Case Session.Item("Client_CustomLabel") & " Group"
                    ls_NewFilter = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ClientGroupDetail" & " WHERE "
                    ls_NewFilter = ls_NewFilter & "CGID >='" & ls_FromValue & "'"
                    ls_NewFilter = ls_NewFilter & " And CGID <='" & ls_ToValue & "'" & ";"

                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName
                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same steps, returning ActivityID from ActivityGroupDetail with AGID as the group
                ' key.
                Case Session.Item("Activity_CustomLabel") & " Group"
                    ls_NewFilter = "SELECT ActivityID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ActivityGroupDetail" & " WHERE "
                    ls_NewFilter = ls_NewFilter & "AGID >='" & ls_FromValue & "'"
                    ls_NewFilter = ls_NewFilter & " And AGID <='" & ls_ToValue & "'" & ";"

                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName
                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same steps, returning ExpID from ExpenseGroupDetail with XGID as the group key.
                Case Session.Item("EC_CustomLabel") & " Group"
                    ls_NewFilter = "SELECT ExpID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ExpenseGroupDetail" & " WHERE "
                    ls_NewFilter = ls_NewFilter & "XGID >='" & ls_FromValue & "'"
                    ls_NewFilter = ls_NewFilter & " And XGID <='" & ls_ToValue & "'" & ";"

                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName
                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same steps, returning EmployeeID from EmployeeGroupDetail with EGID as the group
                ' key.
                Case Session.Item("gs_Employee_CusLabels_0") & " Group"
                    ls_NewFilter = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM EmployeeGroupDetail" & " WHERE "
                    ls_NewFilter = ls_NewFilter & "EGID >='" & ls_FromValue & "'"
                    ls_NewFilter = ls_NewFilter & " And EGID <='" & ls_ToValue & "'" & ";"

                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName
                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' This case runs the same EmployeeGroupDetail query as the case above. If both
                ' session labels hold the same text, the case above is taken first.
                Case Session.Item("VNDRCustonLabel") & " Group"
                    ls_NewFilter = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM EmployeeGroupDetail" & " WHERE "
                    ls_NewFilter = ls_NewFilter & "EGID >='" & ls_FromValue & "'"
                    ls_NewFilter = ls_NewFilter & " And EGID <='" & ls_ToValue & "'" & ";"

                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName
                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
            End Select
        Else
            ' Discrete mode does nothing while the box still shows its placeholder text.
            If ls_Value = "Select Items" Then
                Exit Sub
            End If
            ds_MyData_orig = New DataSet
            ' Filtering a copy keeps the RowFilter below off the DefaultView of the tables held in
            ' the session.
            ds_MyData_orig = CType(Session.Item("ds_Filters"), DataSet).Copy()
            ' The selection table for this filter must already be in ds_Filters. Its first column
            ' supplies the group IDs. This Sub has no exception handler, so a failure here reaches
            ' the caller.
            dv_table = ds_MyData_orig.Tables(SelectFilter).DefaultView
            ' Keeps only rows whose Sel is non-zero.
            dv_table.RowFilter = "Sel <> 0"
            Select Case ls_SelectField
                Case Session("gs_Project_CusLabels_0") & " Group"
                    ls_NewFilter = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ProjectGroupDetail" & " WHERE "
                    ' Index 0 starts the condition and later rows append with OR. Example:
                    ' selected IDs "G1" and "G2" give "PGID ='G1' OR PGID ='G2' ", with quotes
                    ' doubled inside each ID.
                    For ll_Cols = 0 To dv_table.Count - 1
                        If ll_Cols <> 0 Then
                            ls_DisFilter += "OR PGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        Else
                            ls_DisFilter = "PGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        End If
                    Next
                    ' The OR chain goes straight after "WHERE ". Unlike range mode, no ";" is
                    ' appended.
                    ls_NewFilter = ls_NewFilter & ls_DisFilter
                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName

                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same discrete steps for clients, matching CGID and returning ClientID.
                Case Session.Item("Client_CustomLabel") & " Group"
                    ls_NewFilter = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ClientGroupDetail" & " WHERE "
                    For ll_Cols = 0 To dv_table.Count - 1
                        If ll_Cols <> 0 Then
                            ls_DisFilter += "OR CGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        Else
                            ls_DisFilter = "CGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        End If
                    Next
                    ls_NewFilter = ls_NewFilter & ls_DisFilter
                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName

                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same discrete steps for activities, matching AGID and returning ActivityID.
                Case Session.Item("Activity_CustomLabel") & " Group"
                    ls_NewFilter = "SELECT ActivityID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ActivityGroupDetail" & " WHERE "
                    For ll_Cols = 0 To dv_table.Count - 1
                        If ll_Cols <> 0 Then
                            ls_DisFilter += "OR AGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        Else
                            ls_DisFilter = "AGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        End If
                    Next
                    ls_NewFilter = ls_NewFilter & ls_DisFilter
                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName

                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same discrete steps for expenses, matching XGID and returning ExpID.
                Case Session.Item("EC_CustomLabel") & " Group"
                    ls_NewFilter = "SELECT ExpID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM ExpenseGroupDetail" & " WHERE "
                    For ll_Cols = 0 To dv_table.Count - 1
                        If ll_Cols <> 0 Then
                            ls_DisFilter += "OR XGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        Else
                            ls_DisFilter = "XGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        End If
                    Next
                    ls_NewFilter = ls_NewFilter & ls_DisFilter
                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName

                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' Same discrete steps for employees, matching EGID and returning EmployeeID.
                Case Session.Item("gs_Employee_CusLabels_0") & " Group"
                    ls_NewFilter = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM EmployeeGroupDetail" & " WHERE "
                    For ll_Cols = 0 To dv_table.Count - 1
                        If ll_Cols <> 0 Then
                            ls_DisFilter += "OR EGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        Else
                            ls_DisFilter = "EGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        End If
                    Next
                    ls_NewFilter = ls_NewFilter & ls_DisFilter
                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName

                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
                ' The vendor label runs the same EmployeeGroupDetail query as the employee case
                ' just above.
                Case Session.Item("VNDRCustonLabel") & " Group"
                    ls_NewFilter = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder,0 AS CustomValue,0 As IsNumericValue"
                    ls_NewFilter = ls_NewFilter & " FROM EmployeeGroupDetail" & " WHERE "
                    For ll_Cols = 0 To dv_table.Count - 1
                        If ll_Cols <> 0 Then
                            ls_DisFilter += "OR EGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        Else
                            ls_DisFilter = "EGID ='" & Convert.ToString(dv_table(ll_Cols)(0)).Replace("'", "''") & "' "
                        End If
                    Next
                    ls_NewFilter = ls_NewFilter & ls_DisFilter
                    dt_table = gf_GetDataTable_NoDataSet(ls_NewFilter, CType(Session.Item("cnGlobal"), OleDbConnection))
                    dt_table.TableName = ls_NewTableName

                    If CType(Session.Item("ds_Filters"), DataSet) Is Nothing Then
                        Session.Item("ds_Filters") = New DataSet
                    End If
                    If CType(Session.Item("ds_Filters"), DataSet).Tables(ls_NewTableName) IsNot Nothing Then
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Remove(ls_NewTableName)
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    Else
                        CType(Session.Item("ds_Filters"), DataSet).Tables.Add(dt_table)
                    End If
            End Select
        End If

        ' dt_table is Nothing when no label case matched, or when range mode exited early.
        If Not dt_table Is Nothing Then
            ' An empty result gets one placeholder row: an empty ID, SEL -1, ComboOrder set to the
            ' filter number, and 0 in the last two columns. dt_table is the same object already
            ' added to ds_Filters, so the stored table gets this row too and is never left empty.
            If dt_table.Rows.Count = 0 Then
                Dim dr_NewRow As DataRow
                dr_NewRow = dt_table.NewRow
                dr_NewRow.Item(0) = ""
                dr_NewRow.Item(1) = -1
                dr_NewRow.Item(2) = pFilterNum
                dr_NewRow.Item(3) = 0
                dr_NewRow.Item(4) = 0
                dt_table.Rows.Add(dr_NewRow)
            End If
        End If

    End Sub

End Class
