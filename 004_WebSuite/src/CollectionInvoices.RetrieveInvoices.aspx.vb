' Builds and runs one aggregated invoice query, keeps the result in Session("Collection_dtIR") and
' binds it to gridIR. fp_RetrieveInvoices puts the WHERE clause together from the page's
' checkboxes, view-by range and date boxes, then adds a SELECT whose text depends on
' Session("gs_DataProvider"). After the query runs, fp_ApplyOpen_ClosedInvoiceFilters may replace
' the session table with a filtered copy, and only then does BindGrid show what the session holds.
' The grid's sort handler also builds its view from that same session table, so sorting works on
' the filtered rows. fp_CreateGridTable puts an empty typed table in the same session slot, and
' fp_FillInvNoGridColumn reads it back to fill each grid row's invoice-number text box.
Imports System.Data.OleDb
Imports System.Web.SessionState
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Jayrock.Json
Imports System.Web.UI.WebControls
Imports System.Web.UI

Partial Public Class CollectionInvoices
    Inherits System.Web.UI.Page

#Region "ctl_l20Assembly Declaration"

#Region "Private Declaration"

#End Region


#Region "Web Form Control Declaration"

#End Region
#End Region

#Region "ctl_l30Methods"
    ''' <summary>
    ''' When lb_SchemaOnly is True, the WHERE holds only a late-fee clause, with no print, draft,
    ''' range or date filters. The SELECT, grouping and binding still run in full, so the grid gets
    ''' that query's columns and whatever rows match.
    ''' </summary>
    Private Sub fp_RetrieveInvoices(Optional ByVal lb_SchemaOnly As Boolean = False)
        '' If lb_SchemaOnly = True, then create table schema only
        If Session("Collection_AllowRead_IR") = False _
            OrElse gf_GetSingleSecuritySetting(13, 0, 20) = False _
            Or Session("MainSecurity_IR") = False Then
            ' If any one of the three permission flags is False, the method stops here, before the
            ' date boxes or the grid are touched, so the grid keeps what it last showed.
            Alert.Show("you do not have permission to view invoices.", "alert")
            Exit Sub
        End If

        ' Goes into SELECT TOP, so at most 30001 invoices come back.
        Dim iMax As Integer = 30001
        Dim sql As String
        Dim IsSearch As String

        ' A single filled date is copied into the empty box, so entering only one date gives a
        ' one-day range.
        If txtDateFrom1.Text = "" Then
            txtDateFrom1.Text = txtDateTo1.Text
        End If
        If txtDateTo1.Text = "" Then
            txtDateTo1.Text = txtDateFrom1.Text
        End If

        ' This is reached only when both boxes were empty.
        If txtDateFrom1.Text = "" Then
            Alert.Show("please enter a date.", "alert")
            Exit Sub
        End If

        ' CDate raises an InvalidCastException if the text is not a date, and nothing in this
        ' method catches it.
        Dim sDate1 As String = MakeUSDATE(CDate(txtDateFrom1.Text), False)
        Dim sDate2 As String = MakeUSDATE(CDate(txtDateTo1.Text), False)

        '' get search string
        If lb_SchemaOnly = True Then
            '' create table schema only
            IsSearch &= "(TransactionTable.IsLateFeeInvoice <> -1 AND TransactionTable.IsLateFeeInvoice <> 0) "
        Else
            ' When both print-status boxes are checked, or neither is, no print-status clause is
            ' added and both flag values pass.
            If chkUnprinted.Checked = True And chkPrinted.Checked = False Then
                IsSearch = "(TransactionTable.TransactionInvSendBillFlag = 'Y') "
            End If
            If chkUnprinted.Checked = False And chkPrinted.Checked = True Then
                IsSearch = "(TransactionTable.TransactionInvSendBillFlag = 'B') "
            End If

            '' Apply Draft Invoice filter
            If chkDraftInv.Checked = True Then
                ' Records which draft filter this retrieval used. A draft clause is always added,
                ' and a null IsDraft counts as not draft.
                fbIsDraftInvs = True
                If IsSearch <> "" Then
                    IsSearch += " AND "
                End If
                IsSearch += "(TransactionTable.IsDraft = -1 ) "
            Else
                fbIsDraftInvs = False
                If IsSearch <> "" Then
                    IsSearch += " AND "
                End If
                IsSearch += "(TransactionTable.IsDraft = 0 OR TransactionTable.IsDraft Is Null) "
            End If

            '' Apply Show Late Fee Invoice Filter
            If chkShowLateFeeInv.Checked = True Then
                ' Sets the flag that later decides whether the placeholder text must be rewritten,
                ' so the two must stay in step.
                fbIsLateFeeInvs = True
                If IsSearch <> "" Then
                    IsSearch += " AND "
                End If
                IsSearch += "(TransactionTable.IsLateFeeInvoice = -1 ) "
            Else
                If IsSearch <> "" Then
                    IsSearch += " AND "
                End If
                ' A placeholder, not valid SQL. The replace steps after the SELECT is built turn
                ' it into the non-late-fee condition.
                IsSearch += "(CREATEJOIN) "

                fbIsLateFeeInvs = False
            End If


            ' Both ends must be filled. The first case label equal to the combo's text decides
            ' which column the range applies to, and a text matching no label adds no range
            ' clause. Single quotes are doubled before the values go into the literals.
            If txtFrom.Text.Trim <> "" AndAlso txtTo.Text <> "" Then
                Select Case cmbViewBy.Text
                    Case Session("Client_CustomLabel")
                        If IsSearch <> "" Then
                            IsSearch += " AND "
                        End If
                        ' BETWEEN includes both ends, so From "A100" and To "A199" keep clients
                        ' A100 through A199 in the column's text order.
                        IsSearch = IsSearch & " (Project.ClientID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "') "
                    Case Session("gs_Project_CusLabels_0")
                        If IsSearch <> "" Then
                            IsSearch += " AND "
                        End If
                        IsSearch = IsSearch & " (TransactionTable.ProjectID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "') "
                    Case Session("gs_Project_CusLabels_0") & " Manager"
                        If IsSearch <> "" Then
                            IsSearch += " AND "
                        End If
                        IsSearch = IsSearch & " (Project.EmployeeID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "') "
                    Case Session("Client_CustomLabel") & " Manager"
                        If IsSearch <> "" Then
                            IsSearch += " AND "
                        End If
                        ' Manager and group choices go through a subquery that turns the range
                        ' into a list of client or project IDs, which the main query then tests
                        ' with IN.
                        IsSearch = IsSearch & " (Project.ClientID IN ( SELECT ClientID FROM Client WHERE EmployeeID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "')) "
                    Case Session("Client_CustomLabel") & " Group"
                        If IsSearch <> "" Then
                            IsSearch += " AND "
                        End If
                        IsSearch = IsSearch & " (Project.ClientID IN ( SELECT ClientID FROM ClientGroupDetail WHERE CGID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "')) "
                    Case Session("gs_Project_CusLabels_0") & " Group"
                        If IsSearch <> "" Then
                            IsSearch += " AND "
                        End If
                        IsSearch = IsSearch & " (Project.ProjectID IN ( SELECT ProjectID FROM ProjectGroupDetail WHERE PGID BETWEEN '" & txtFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtTo.Text.Trim.Replace("'", "''") & "')) "

                End Select
            End If

            ' The date clause is added on every non-schema path, so IsSearch is never empty once
            ' this branch ends.
            If IsSearch <> "" Then
                IsSearch += " AND "
            End If
            ' SQL Server takes quoted date literals. Any other provider value gets #-delimited
            ' dates, the Jet/Access form.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    IsSearch = IsSearch & "((TransactionTable.InvoiceDate) Between '" & MakeUSDATE(CDate(txtDateFrom1.Text), False) _
                & "' And '" & MakeUSDATE(CDate(txtDateTo1.Text), False) & "')"
                Case Else
                    IsSearch = IsSearch & "((TransactionTable.InvoiceDate) Between #" & MakeUSDATE(CDate(txtDateFrom1.Text), False) _
                    & "# And #" & MakeUSDATE(CDate(txtDateTo1.Text), False) & "#)"
            End Select

        End If

        '' Transaction.TransactionInvNum - Use this as invoice number
        sql = "SELECT TOP " & iMax & " " _
        & "SUM(TransactionTable.ServiceAmt+TransactionTable.ExpAmt) AS TotalAmount,SUM(TransactionTable.MainServiceTaxAmt) AS MainServiceTaxAmt,SUM(TransactionTable.MainExpenseTaxAmt) AS MainExpenseTaxAmt,SUM(TransactionTable.MainServiceTaxAmt+TransactionTable.MainExpenseTaxAmt) AS TotalTaxAmt,"
        ' Grouping is by invoice number only, so each result row is one invoice. Every other
        ' column has to be a Min, Max or Sum over that invoice's transaction rows.
        sql &= "TransactionTable.TransactionInvNum As [Inv#], Min(TransactionTable.InvoiceDate) AS [Date], Min(TransactionTable.TransactionDate) AS cTransactionDate, "
        ' The blank constant columns, here and below, give the result fixed slots that this query
        ' never fills.
        sql &= "Max(TransactionTable.ProjectID) AS [Project ID],'' as JointProjectID, Max(Project.ProjectName) AS [Project Name], "
        sql &= "Max(TransactionTable.InvRetainerAmtApplied) AS InvRetainerAmtApplied, "
        sql &= "Max(TransactionTable.TransactionInvDiscount) AS TransactionInvDiscount, "
        sql &= "SUM(TransactionTable.ServiceAmt) AS ServiceAmt, "
        sql &= "SUM(TransactionTable.ExpAmt) AS ExpAmt, Sum(TransactionTable.TransactionInvBillAmt) AS Amount,"
        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            ' Gives the lowest transaction ID among the invoice's rows that have no PayID. SQL
            ' Server converts it to text first, so MIN compares the IDs as strings.
            sql &= "MIN(CASE WHEN TransactionTable.PayID IS NULL THEN CONVERT(VARCHAR(40),TransactionTable.TransactionID) ELSE NULL END) AS TransactionID, "
        Else
            sql &= "MIN(IIF(TransactionTable.PayID IS NULL,TransactionTable.TransactionID,NULL)) as TransactionID,"
        End If
        sql &= " Min(TransactionTable.TransactionInvSendBillFlag) AS TransactionInvSendBill, Min(TransactionTable.QBLinkID) AS QBLinkID, "
        sql &= " Max(TransactionTable.TransactionInvBillAmt) as cMaxAmt, Max(TransactionTable.EmployeeID) as [Emp ID],"
        sql &= "Min(TransactionTable.TransactionJointInv) AS TransactionJointInv, "
        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            ' A null applied payment counts as 0. An invoice with rows billed 100 and 50, and
            ' applied amounts of 30 and null, gives Paid 30 and Balance 120. The text ends
            ' mid-column, and the alias AS ProjectMIType is appended in the next step.
            sql &= "SUM(CASE WHEN TransactionTable.TransactionPayAmtApplied IS NULL THEN 0 ELSE TransactionTable.TransactionPayAmtApplied END) as Paid,Sum(TransactionTable.TransactionInvBillAmt) - SUM(CASE WHEN TransactionTable.TransactionPayAmtApplied IS NULL THEN 0 ELSE TransactionTable.TransactionPayAmtApplied END) AS Balance, Max(Project.ProjectInvoiceType) AS InvType, Max(Project.ProjectMIType) "
        Else
            sql &= "Sum(IIf(TransactionTable.TransactionPayAmtApplied Is NULL, 0, TransactionTable.TransactionPayAmtApplied)) AS Paid,Sum(TransactionTable.TransactionInvBillAmt) - Sum(IIf(TransactionTable.TransactionPayAmtApplied Is NULL, 0, TransactionTable.TransactionPayAmtApplied))  AS  Balance, Max(Project.ProjectInvoiceType) AS InvType, Max(Project.ProjectMIType) "
        End If
        sql &= "AS ProjectMIType, Max(Project.ProjectInvoiceFile) AS InvFile, Max(Project.ProjectMIFile) "
        sql &= "AS ProjectMIFile, Max(Project.ProjectStatementType) AS StatementType, "
        sql &= "Max(Project.ProjectStatementFile) AS StatementFile, Max(Project.ProjectIRateDays) as cProjectIRateDays, "
        sql &= "Max(Project.ProjectIRate) as cProjectIRate, Max(Project.ProjectConType) as ProjectConType, "
        sql &= "Min(TransactionTable.TransactionManInv) as ManInv,  Max(Project.ProjectJointInvType) AS JointInvType, "
        sql &= "Max(Project.ProjectJointInvFile) AS JointInvFile, Min(Project.Email_Invoice) as EmailFlag, Max(Project.ClientID) as [Client ID], "
        sql &= "Max(Project.EmployeeID) AS ProjectManager, "
        sql &= "SUM(TransactionTable.RetainageAmount) AS RetainageAmount, "
        sql &= "SUM(TransactionTable.FixedFee) AS FixedFee, "
        sql &= "SUM(TransactionTable.RetainagePayAmt) AS RetainagePayAmt, "
        sql &= "MAX(Project.ProjectStatus) AS ProjectStatus, "
        sql &= "MAX(TransactionTable.ProjectPO) AS ProjectPO, "
        sql &= "'' AS [Due Date],0 AS [Days Past Due], "
        If Session("gs_DataProvider").ToUpper() = "JET" Then '' is not supported in Sql Server
            ' Linked is 1 when any of the four accounting link IDs is set on the invoice, and 0
            ' when all are null. Jet has no CASE, so SWITCH over the Max values is used.
            sql &= "SWITCH(Not (MAX(TransactionTable.QBLinkID) Is Null AND MAX(TransactionTable.ptlinkid) Is Null AND  MAX(TransactionTable.MYOBLinkID) Is Null AND MAX(TransactionTable.SBAlinkID) Is Null),1, (MAX(TransactionTable.QBLinkID) Is Null AND MAX(TransactionTable.ptlinkid) Is Null AND  MAX(TransactionTable.MYOBLinkID) Is Null AND MAX(TransactionTable.SBAlinkID) Is Null),0) AS Linked,MIN(TransactionTable.HasLinkedFiles) AS HasLinkedFiles,"
        Else
            ' Uses the SQL Server "alias = expression" form. One linked row is enough to make Max
            ' return 1.
            sql &= "Linked = Max(CASE WHEN TransactionTable.QBLinkID IS NULL AND TransactionTable.ptlinkid Is Null AND  TransactionTable.MYOBLinkID Is Null AND TransactionTable.SBAlinkID Is Null THEN 0 ELSE 1 END),MIN(TransactionTable.HasLinkedFiles) AS HasLinkedFiles, "
        End If
        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            ' TermID is converted to text so that Max works on it in SQL Server.
            sql &= "Max(CONVERT(VARCHAR(40),Project.TermID)) as TermID "
        Else
            sql &= "Max(Project.TermID) as TermID "
        End If
        sql &= ", Max(TransactionTable.ApprovalStatus) as ApprovalStatus,Max(TransactionTable.SubmittedBy) as SubmittedBy,"
        sql &= "Max(TransactionTable.ApprovedBy) as ApprovedBy, "
        sql &= "MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, "
        sql &= "Min(TransactionTable.LastPrintedOn) AS LastPrintedOn, "
        sql &= "Min(TransactionTable.LastEmailedOn) AS LastEmailedOn,"
        sql &= "Min(TransactionTable.ReferenceNum) AS ReferenceNum, "
        sql &= "Min(TransactionTable.RFNumber) AS RFNumber,"
        sql &= "'' AS PayInv,"
        If Session("gs_DataProvider").ToUpper() = "SQL" Then
            sql &= "MIN(cast(TransactionTable.LinkedTransactionID AS varchar(255))) AS LinkedTransactionID "
        Else
            sql &= "MIN(TransactionTable.LinkedTransactionID) AS LinkedTransactionID "
        End If

        ' When security is on, the skip flag is off and the user is not SUPERVISOR, only projects
        ' listed for this user in EmployeeControl with ControlType 1 are kept. The WHERE opens a
        ' parenthesis before IsSearch, and the invoice-number clause closes it.
        If (Session("giCollection_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToUpper() <> "SUPERVISOR") Then
            sql &= " FROM EmployeeControl  "
            sql &= " INNER JOIN (Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) "
            sql &= " ON Project.ProjectID = TransactionTable.ProjectID ) ON EmployeeControl.ControlID = Project.ProjectID "
            sql &= " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & " AND (" & IsSearch & " "
            ' IsSearch is non-empty on every path, so this AND is always added.
            If IsSearch <> "" Then
                sql &= " AND "
            End If
            ' Both branches drop invoice number '0'. Without the read-all permission, rows are
            ' also limited to projects whose EmployeeID is the current user.
            If Session("Collection_AllowRUDAllEmpData_IR") <> False Then '' Allow Read All Employees Data
                sql &= "(TransactionTable.TransactionInvNum)<>'0') "
            Else
                sql &= "(TransactionTable.TransactionInvNum)<>'0') AND (Project.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
            End If
        Else
            sql &= "FROM Project INNER JOIN  "
            sql &= " (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) "
            sql &= "ON Project.ProjectID = TransactionTable.ProjectID "
            sql &= "WHERE (" & IsSearch & " "
            If IsSearch <> "" Then
                sql &= " AND "
            End If
            If Session("Collection_AllowRUDAllEmpData_IR") = False Then '' Allow Read All Employees Data
                sql &= "(TransactionTable.TransactionInvNum)<>'0') AND (Project.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
            Else
                sql &= "(TransactionTable.TransactionInvNum)<>'0') "
            End If
        End If
        ' Descending order makes TOP keep the highest invoice numbers when more than 30001 match.
        sql &= " GROUP BY TransactionTable.TransactionInvNum "
        sql &= " ORDER BY TransactionTable.TransactionInvNum DESC; "

        ' The first replace turns the placeholder into "= -1 )", and the second rewrites that text
        ' to "= 0 OR ... is null". The draft clause tests IsDraft, not IsLateFeeInvoice, so the
        ' second replace does not change it.
        If fbIsLateFeeInvs = False Then
            '' Only show the non Late Fee invoices
            sql = sql.Replace("(CREATEJOIN)", "(TransactionTable.IsLateFeeInvoice = -1 )")
            sql = sql.Replace("(TransactionTable.IsLateFeeInvoice = -1 )", "(TransactionTable.IsLateFeeInvoice = 0 OR TransactionTable.IsLateFeeInvoice is null)")
            dtIR = gf_GetDataTable2(Session("cnGlobal"), sql)
        Else
            '' Only show the Late Fee invoices
            dtIR = gf_GetDataTable2(Session("cnGlobal"), sql)
        End If

        ' When no table comes back, the session table and the grid stay as they were.
        If IsNothing(dtIR) Then
        Else
            Session("Collection_dtIR") = dtIR

            ' May swap the session table for a filtered copy, so it must run before the bind
            ' below, which reads the session value.
            fp_ApplyOpen_ClosedInvoiceFilters(Session("Collection_dtIR"))

            ' Resets the page and selection, so an old index cannot point into the new rows.
            gridIR.CurrentPageIndex = 0
            gridIR.SelectedIndex = -1

            Me.BindGrid(gridIR, CType(Session("Collection_dtIR"), DataTable))
            gridIR.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' grid.Items and PageCount still come from the previous DataBind, not from pTable. If that
    ''' bind showed one item or none on a page after the first, the grid steps back a page, so index
    ''' 2 becomes 1. fp_RetrieveInvoices sets the index to 0 first, so the step-back never runs
    ''' there.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable
        If grid IsNot Nothing Then
            If grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
                grid.CurrentPageIndex -= 1
            End If
        End If
        If pTable IsNot Nothing Then
            grid.DataSource = pTable
            grid.DataBind()
        End If
    End Sub

    ''Open Closed Invoice filters
    Private Sub fp_ApplyOpen_ClosedInvoiceFilters(ByVal dtIR As DataTable)
        ' Sets RowFilter on the table's own DefaultView, so that filter stays on dtIR after this
        ' call.
        Dim dvIRData As DataView = dtIR.DefaultView
        Dim lsFilter As String = String.Empty ''variable to hold filter criteria

        ' Open means more than one cent still owed. Amount 100 with Paid 99.995 leaves 0.005, so
        ' that invoice counts as closed.
        If chkISO.Checked = True And chkISC.Checked = False Then
            lsFilter = "Amount-Paid > 0.01"
        End If
        If chkISO.Checked = False And chkISC.Checked = True Then
            lsFilter = "Amount-Paid <= 0.01"
        End If
        Try
            ' With both boxes checked, or neither, no filter is set and the session table is left
            ' untouched.
            If (lsFilter <> String.Empty) Then
                dvIRData.RowFilter = lsFilter
                ' ToTable copies only the rows that pass the filter into a new table, which
                ' replaces the session value.
                Session("Collection_dtIR") = dvIRData.ToTable()
            End If
        Catch ex As Exception
            ' If the filter expression fails, the unfiltered table is stored instead.
            Session("Collection_dtIR") = dtIR
        End Try
    End Sub

    ''' <summary>
    ''' Builds an empty typed table and puts it in Session("Collection_dtIR"), replacing any earlier
    ''' result. Amount columns are Decimal and dates are DateTime, so rows added later get these
    ''' types.
    ''' </summary>
    Private Sub fp_CreateGridTable()
        ' Creating the Invoice Track table 
        Dim IRGrid As DataTable
        IRGrid = New DataTable("IR")
        Dim col As DataColumnCollection = IRGrid.Columns
        col.Add("Inv")
        col.Add("Sta")
        col.Add("Inv#")              ' TransactionInvNum
        col.Add("Date", System.Type.GetType("System.DateTime")) ' InvoiceDate
        col.Add("Project ID")       ' Project.ProjectID
        col.Add("Project Name")
        col.Add("Net Amount", System.Type.GetType("System.Decimal"))   ' Sum of Service & Exp - Sum(TransactionTable.ServiceAmt)+sum(TransactionTable.ExpAmt)
        col.Add("TransactionID")
        col.Add("TransactionInvSendBill")
        col.Add("TransactionJointInv")
        col.Add("Row", System.Type.GetType("System.Decimal"))
        col.Add("Memo")
        col.Add("Paid", System.Type.GetType("System.Decimal"))
        col.Add("Balance", System.Type.GetType("System.Decimal"))
        col.Add("Late Fee", System.Type.GetType("System.Decimal"))
        col.Add("InvType")
        col.Add("InvFile")
        col.Add("StatementType")
        col.Add("StatementFile")
        col.Add("JointInvType")
        col.Add("JointInvFile")
        col.Add("EmailFlag")
        col.Add("Client ID")
        col.Add("Emp ID")
        col.Add("ProjectIRateDays")
        col.Add("ProjectIRate")
        col.Add("ProjectConType")
        col.Add("LateFeeRecd")
        col.Add("ProjIDJoint")
        ' New rows get "" instead of DBNull in this column.
        IRGrid.Columns("ProjIDJoint").DefaultValue = ""
        col.Add("Amount", System.Type.GetType("System.Decimal"))
        col.Add("MST", System.Type.GetType("System.Decimal"))
        col.Add("MET", System.Type.GetType("System.Decimal"))
        col.Add("Total Tax", System.Type.GetType("System.Decimal"))
        col.Add("Due Date", System.Type.GetType("System.DateTime"))
        col.Add("OverDue")
        col.Add("IsVoid", System.Type.GetType("System.Boolean"))
        col.Add("IsManualInv", System.Type.GetType("System.Int32"))
        col.Add("ProjectManager")
        col.Add("Retainage", System.Type.GetType("System.Decimal"))
        col.Add("RetainagePaid", System.Type.GetType("System.Decimal"))
        col.Add("FixedFee", System.Type.GetType("System.Decimal"))
        col.Add("IsDraft", System.Type.GetType("System.Int32"))
        col.Add("ApprovalStatus")
        col.Add("SubmittedBy")
        col.Add("ApprovedBy")
        col.Add("LastPrintedOn")
        col.Add("LastEmailedOn")
        col.Add("ReferenceNum")
        col.Add("RFNumber")
        col.Add("ServiceAmt")
        col.Add("ExpAmt")
        col.Add("TransactionInvDiscount")
        col.Add("IsLateFeeInvoice", System.Type.GetType("System.Int32"))
        col.Add("ProjectPO")
        col = Nothing
        Session("Collection_dtIR") = IRGrid
    End Sub

    ''' <summary>
    ''' For each grid item, reads cell 27 as a Row value and finds the matching row in the session
    ''' table. It then copies that row's Inv# into the item's txtInvoiceNo box. Cell text "5" gives
    ''' Select("Row=5"). When no row matches, dRows(0) raises IndexOutOfRangeException.
    ''' </summary>
    Private Sub fp_FillInvNoGridColumn()
        Dim IRGrid As DataTable = Session("Collection_dtIR")
        Dim rowID As Integer
        Dim dRows As DataRow()

        For rowID = 0 To gridIR.Items.Count - 1
            dRows = IRGrid.Select("Row=" & gridIR.Items(rowID).Cells(27).Text)
            fp_SetTemplateCellValue(rowID, "txtInvoiceNo", dRows(0).Item("Inv#"))
        Next

    End Sub

    ''' <summary>
    ''' If the item has no control with that name, nothing is set. Otherwise the value is turned
    ''' into a string when it is assigned to Text.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, ByVal value As Object)
        Dim txtBox As TextBox
        txtBox = gridIR.Items(rowID).FindControl(controlName)
        If Not txtBox Is Nothing Then
            txtBox.Text = value
        End If
    End Sub

#End Region

#Region "ctl_l90Others"
#End Region

End Class
