' Builds the reminder-recipient list for the employee page. The list is a grid of active employees
' and of active non-vendor employee groups, and each row carries a cSEL flag. One routine reads
' the employee's stored ReminderFor text, marks the recipients it names, and shows the count in a
' text box and a hidden field. Another routine binds the same list with nothing marked. Both
' choose JET or SQL Server syntax from the session data provider and query through the session
' connection, and a third routine resets the hours, billing and leave labels to zero in currency
' format.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports WebSuite.Employee_Employee_List
Imports CrystalDecisions

Partial Public Class Employee_EmployeeView
    Inherits System.Web.UI.Page

#Region "Routines..."

    ''' <summary>
    ''' Fills gridEmployee with the recipient list and marks those already saved for the employee
    ''' given by the EmployeeID request parameter. Any error is swallowed, which leaves the grid and
    ''' the summary as they were.
    ''' </summary>
    Private Sub fp_BuildRemindersFor_DataTable()
        Try

            Dim ldt_RF As New DataTable

            Dim strRemindersFor As String = ""
            Dim myCommand As OleDbCommand
            Dim CurReader As OleDbDataReader

            ' The lookup query; the list query built from its row below takes its place.
            strRemindersFor = "SELECT ReminderFor FROM Employee WHERE EmployeeID=?;"

            myCommand = New OleDbCommand(strRemindersFor, Session("CnGlobal"))
            ' OLE DB binds parameters by position, so the name is only a label. A missing
            ' EmployeeID is sent as an empty string, which matches no row.
            myCommand.Parameters.AddWithValue("@EmployeeID", If(Request.Params("EmployeeID"), ""))
            Try
                CurReader = myCommand.ExecuteReader()
                ' Each row read rebuilds the whole query, so only the last row's ReminderFor takes
                ' effect. With no row (a new employee, or no EmployeeID) it is built once, with nothing marked.
                Dim lb_RowRead As Boolean = CurReader.Read()
                Do
                    ' Doubling the single quotes keeps the stored text a valid SQL string literal
                    ' once it is spliced into the query below.
                    Dim strReminderForValue As String = If(lb_RowRead, Replace(CurReader("ReminderFor").ToString(), "'", "''"), "")
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' An employee row gets -1 when the stored text contains its ID wrapped in
                        ' þ. For example, text holding þE01þ marks E01 but not E0, because E0
                        ' would need þE0þ. INSTR takes the text first and the pattern second.
                        strRemindersFor = "(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle, IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen, IIF(INSTR('" & strReminderForValue & "','þ' + EmployeeID +'þ') > 0,-1,0) AS cSEL, 0 AS IsGroup FROM Employee WHERE (Status = 'Active' OR Status Is NULL ) ORDER BY EmployeeID) "
                        strRemindersFor += "UNION "
                        ' Group IDs are searched with þû in front, so an employee and a group that
                        ' share an ID do not mark each other.
                        strRemindersFor += "(SELECT EGID,EGNAME,'','',NULL,IIF(INSTR('" & strReminderForValue & " ','þû' + EGID + 'þ') > 0,-1,0) AS cSEL, 1 AS IsGroup FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0) ORDER BY EGID) "
                        ' Sorting on IsGroup places all employees (0) ahead of all groups (1).
                        strRemindersFor += "ORDER BY IsGroup;"
                    Else
                        ' Same list in SQL Server syntax. CHARINDEX takes the pattern first and
                        ' the text second, the reverse of INSTR.
                        strRemindersFor = "(SELECT EmployeeID, EmpLName, EmpFName, EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor' End as EmpVen, CASE WHEN CHARINDEX('þ' + EmployeeID + 'þ','" & strReminderForValue & "') > 0 THEN -1 ELSE 0 END AS cSEL,0 AS IsGroup FROM Employee WHERE (Status = 'Active' OR Status Is NULL )) "
                        strRemindersFor += "UNION "
                        strRemindersFor += "(SELECT EGID,EGNAME,'','',NULL, CASE WHEN CHARINDEX('þû' + EGID + 'þ','" & strReminderForValue & "') > 0 THEN -1 ELSE 0 END AS cSEL,1 AS IsGroup FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0)) "
                        strRemindersFor += "ORDER BY IsGroup;"
                    End If
                Loop While lb_RowRead AndAlso CurReader.Read()

            Catch ex As Exception
            Finally
                ' Closing the reader releases the connection for the list query that follows,
                ' since an open OLE DB reader blocks other commands on the same connection.
                If CurReader IsNot Nothing Then CurReader.Close()
            End Try

            ' The table returned here feeds both the grid binding and the marked-row counts below.
            ldt_RF = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDbConnection), strRemindersFor, 1, 10, Session("MaximumRecords"), True)
            Me.gridEmployee.DataSource = ldt_RF
            Me.gridEmployee.DataBind()
            ' Counts the rows whose cSEL is non-zero, which are the marked recipients. When there
            ' are none, the box shows Not Set and CountHiddenField keeps its previous value.
            If ldt_RF.Select("cSEL <> 0").Length = 0 Then
                Me.txtRemindersFor.Text = "Not Set"

            Else
                ' For example, three marked rows give "3 ", then the session's employee label,
                ' then "/Groups(s) Selected".
                Me.txtRemindersFor.Text = ldt_RF.Select("cSEL <> 0").Length & " " & Session("gs_Employee_CusLabels_0") & "/Groups(s) Selected"
                ' The hidden field holds the same count, so the number goes back with the form on
                ' postback.
                Me.CountHiddenField.Value = ldt_RF.Select("cSEL <> 0").Length
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Binds the same employee and group list with every cSEL set to 0, so no recipient appears
    ''' selected. Errors are passed to gp_ExceptionHandler.
    ''' </summary>
    Private Sub fp_FillReminderForDD()
        Dim strsql_EmpVen As String = ""
        Dim myDataAdapter As OleDbDataAdapter = Nothing
        Dim myDataSet As New DataSet

        Try
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' Here IsGroup comes before cSEL in the column order, unlike the marked list,
                ' while ORDER BY IsGroup still places employees first.
                strsql_EmpVen = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,IIF(IsSub = 0,'Employee', 'Vendor') as EmpVen,0 AS IsGroup, 0 AS cSEL FROM Employee WHERE (Status = 'Active' OR Status Is NULL) "
                strsql_EmpVen += "  UNION"
                strsql_EmpVen += "(SELECT EGID,EGNAME,'','',NULL,1 AS IsGroup,0 AS cSEL FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0))"
                strsql_EmpVen += " ORDER BY IsGroup;"
            Else
                strsql_EmpVen = "SELECT EmployeeID,EmpLName,EmpFName, EmpTitle,CASE IsSub WHEN 0 THEN 'Employee' ELSE 'Vendor'  End as EmpVen, 0 AS IsGroup,0 AS cSEL FROM Employee WHERE (Status = 'Active' OR Status Is NULL) "
                strsql_EmpVen += "  UNION"
                strsql_EmpVen += "(SELECT EGID,EGNAME,'','',NULL,1 AS IsGroup,0 AS cSEL FROM EmployeeGroup WHERE (IsVendorGroup=0 AND IsInActive=0))"
                strsql_EmpVen += " ORDER BY IsGroup;"
            End If
            myDataAdapter = New OleDbDataAdapter(strsql_EmpVen, DirectCast(Session("cnGlobal"), OleDbConnection))

            If Not myDataSet.Tables("EmployeeMgr") Is Nothing Then
                myDataSet.Tables("EmployeeMgr").Rows.Clear()
            End If
            myDataAdapter.Fill(myDataSet, "EmployeeMgr")

            ' An empty result skips the binding, so the grid keeps whatever it was bound to
            ' before.
            If myDataSet.Tables("EmployeeMgr").Rows.Count > 0 Then
                Me.gridEmployee.DataSource = myDataSet.Tables("EmployeeMgr")
                Me.gridEmployee.DataBind()
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            myDataAdapter.Dispose()
            myDataSet.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Resets every hours, billing, leave and comp-time label to zero in the current culture's
    ''' currency format. Hours, rates and percentages all get this same style.
    ''' </summary>
    Private Sub fp_SetDefaultCulture()
        lblBillableHrs.Text = Format("0", "Currency")
        lblNonBillableHrs.Text = Format("0", "Currency")
        lblTotalHrs.Text = Format("0", "Currency")
        lblUtilPercent.Text = Format("0", "Currency")

        lblBilledHrs.Text = Format("0", "Currency")
        lblBilledAmt.Text = Format("0", "Currency")
        lblRealizationRate.Text = Format("0", "Currency")
        lblRealizationPercent.Text = Format("0", "Currency")

        lblGrossBillableValue.Text = Format("0", "Currency")
        lblNetBillable.Text = Format("0", "Currency")
        lblWUD.Text = Format("0", "Currency")
        lblNetBillablePercent.Text = Format("0", "Currency")

        lblNetBillablePercent.Text = Format("0", "Currency")

        lblBillableAmt.Text = Format("0", "Currency")
        lblBillableAmt_Cost.Text = Format("0", "Currency")
        lblBillableAmt_Profit.Text = Format("0", "Currency")
        lblBillableAmt_Profit_Percent.Text = Format("0", "Currency")
        lblBillableAmt_Profit_Percent.Text = Format("0", "Currency")

        lblBilledAmt_1.Text = Format("0", "Currency")
        lblBilledAmt1_Cost.Text = Format("0", "Currency")
        lblBilledAmt1_Profit.Text = Format("0", "Currency")
        lblBilledAmt1_Profit_Percent.Text = Format("0", "Currency")
        lblBilledAmt1_Profit_Percent.Text = Format("0", "Currency")


        'Leave
        lblAllowedHrs_VAC.Text = Format("0", "Currency")
        lblUsedHrs_VAC.Text = Format("0", "Currency")
        lblPerHrsRem_VAC.Text = Format("0", "Currency")

        lblAllowedHrs_HOL.Text = Format("0", "Currency")
        lblUsedHrs_HOL.Text = Format("0", "Currency")
        lblPerHrsRem_HOL.Text = Format("0", "Currency")

        lblAllowedHrs_SICK.Text = Format("0", "Currency")
        lblUsedHrs_SICK.Text = Format("0", "Currency")
        lblPerHrsRem_SICK.Text = Format("0", "Currency")

        lblAllowedHrs_TOTAL.Text = Format("0", "Currency")
        lblUsedHrs_TOTAL.Text = Format("0", "Currency")
        lblPerHrsRem_TOTAL.Text = Format("0", "Currency")

        'Comp Time
        lblCompEarnedHrs.Text = Format("0", "Currency")
        lblCompUsedHrs.Text = Format("0", "Currency")
        lblCompRemHrs.Text = Format("0", "Currency")
    End Sub

#End Region

End Class
