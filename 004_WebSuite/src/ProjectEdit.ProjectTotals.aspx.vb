' Computes a project's cost, billing, retainer and unbilled totals for the project edit page by
' running a chain of OleDb aggregate queries against the time entry, expense log, transaction and
' payment tables. Each figure from the first group of queries is written three ways: into the
' project's in-memory DataRow, into a growing UPDATE statement, and into a label. That statement
' is executed once at the end. The cumulative checkbox widens only that first group to the project
' plus its child projects, while the later unpaid and unbilled queries always use the single
' project. Several labels are set early and then overwritten or read back as numbers by later
' steps, so the order of the sections matters.
Imports System.Data.OleDb
Imports System.Globalization

Partial Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reads the project ID from lblID, the project row from f_dtProject and the client ID from
    ''' txtClientAjax, and writes only to labels, to that row and to the Project table. Nothing is
    ''' returned. A missing ID or row ends the routine quietly, and any query error is rethrown
    ''' after the Finally block; in both cases the security step at the end is skipped.
    ''' </summary>
    Private Sub fp_RefreshProjectTotals()
        '********************************************************************************'
        'Description:   This routine refreshes the totals on the Projet.                 '
        '
        '********************************************************************************'
        Dim ls_FldValue As Double 'Stores the amount of each field
        Dim ls_Cost, ls_Chargable As Double
        Dim ls_Sql As String

        Dim ls_ProjectID As String ' Stores current Project ID
        Dim ls_AllChildProjects As String ' Stores String containing current Project ID and all that project's
        ' child Projects ID's

        Dim ldtr_PRows() As DataRow
        Dim ls_DefaultProjectID As String
        Dim ls_RetainerPaid As Double
        Dim ls_CBHours, ls_CAHours As Double
        Dim ls_TotalCostAmt, ls_SumLaborBillAmt As Double
        Dim ls_TotalLaborBillAmt As Double
        Dim ls_TotalNonReimbExpCost As Double
        Dim ls_TotalReimbExpCost As Double
        Dim ls_TotalCost, ls_TotalExpCostAmt As Double
        Dim ls_SumExpBillAmt, ls_SumChargable As Double
        Dim ls_LaborCostExtra, ls_LaborCostNoExtra As Double
        Dim ls_NetBillAmt, ls_ServiceAmtBilledToDate As Double
        Dim ls_ExpAmtBilledToDate, ls_RetAmtUsedToPayPrjCost As Double
        Dim ls_RetAmtUsed As Double
        Dim ls_Amount As Double
        Dim ls_TotalAmtBillable, ls_AmtBilled, ls_AmtPaid As Double
        Dim ls_ExpCost, ls_LaborCost As Double
        Dim li_Counter, li_Counter2 As Integer
        Dim li_DecimalPlace, li_Start, li_End As Short
        Dim ls_Link, ls_Temp, ls_QueryResult As String
        Dim lo_Value, lo_Row, lo_Item, lo_Result, lo_Field1, lo_Field2, lo_Field3 As Object
        ' One reader variable is reused for every reader query and closed before the next command
        ' runs, because an OleDb connection cannot serve a new command while a reader on it is
        ' still open.
        Dim lar_reader As OleDbDataReader

        Dim lcn_Cnn As OleDbConnection
        ' The same session connection is read again as Session("cnGlobal") by every command below,
        ' so all the queries and the final UPDATE share one connection.
        lcn_Cnn = Session("cnGlobal")
        ' A decimal setting of 0 is kept for the Session value used by most labels.
        Dim li_DefaultDecimals As Short = gf_GetSettings(lcn_Cnn, "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        ' Negative settings fall back to 2 places; otherwise the value is stored as read, e.g. a
        ' setting of 3 makes labels formatted with Session("Decimal_Places") show amounts like
        ' 12.346.
        If li_DefaultDecimals >= 0 Then
            Session("Decimal_Places") = CType(li_DefaultDecimals, Short)
        Else
            Session("Decimal_Places") = 2
        End If

        ls_ProjectID = lblID.Text

        ' With no ID the routine returns before the Try, so no label changes, nothing is written
        ' and the security step at the end is skipped.
        If ls_ProjectID = "" Then
            Exit Sub
        End If

        ' Doubles any single quote and wraps the ID in quotes so it can be placed in SQL as a
        ' literal, e.g. AB'1 becomes 'AB''1'. It is used in the row Select, in every
        ' single-project query and in the final WHERE.
        Dim ls_ProjectIDSql As String = "'" & ls_ProjectID.Replace("'", "''") & "'"

        Dim ls_Sql1 As String

        ls_DefaultProjectID = ""

        lar_reader = Nothing
        ls_AllChildProjects = String.Empty

        Try
            '****************************************************************************
            '   Determine if we are using Cumulative or single Project
            '****************************************************************************
            If chkCumulativeData.Checked Then
                ' The returned text is placed verbatim inside every IN(...) list of the first
                ' group of queries, so it has to take the same form as ls_ProjectIDSql, a
                ' comma-separated list of quoted IDs.
                ls_AllChildProjects = ff_GetAllChildNodes(ls_ProjectID)
            Else
                ' Without the checkbox the IN list holds just this project, so every IN(...)
                ' clause acts as an equality test.
                ls_AllChildProjects = ls_ProjectIDSql
            End If

            lblNetLaborCost.Text = String.Format("Currency")
            ' Runs before f_dtProject is searched; the row found next is the in-memory target for
            ' every calc_ total set below.
            fp_PopulateProjectDataTable(False)

            ldtr_PRows = f_dtProject.Select("ProjectID = " & ls_ProjectIDSql)
            ' No matching row ends the routine here. The Finally block still runs, but no totals
            ' are written and the security step at the end is skipped.
            If ldtr_PRows.Length < 1 Then
                Exit Sub
            End If

            ' ls_Sql1 collects one UPDATE for the Project table. It is started with "UPDATE
            ' Project Set" after the first labor query, each later section appends a
            ' ",column=value" pair, and the WHERE clause is added just before it runs. Any new
            ' column must be appended with a leading comma after that first assignment.
            ls_Sql1 = ""

            'Labor Section
            ls_Sql = "SELECT Sum(TimeEntry.TECostRate*TimeEntry.aHours) AS qResult, "
            ls_Sql = ls_Sql & "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours "
            ls_Sql = ls_Sql & "FROM timeentry "
            ls_Sql = ls_Sql & "WHERE (((TimeEntry.ProjectID)IN(" & ls_AllChildProjects & ") "
            ' TEXtraWork is compared with 0 here and with -1 in the next query, the Jet-style
            ' false and true values, so ordinary and extra-work time form two separate sums. Rows
            ' holding any other value, including NULL, fall into neither.
            ls_Sql = ls_Sql & ")AND ((TimeEntry.TEXtraWork)=0));"

            'Labor Without Extra Expenses
            Dim lcmd_command As New OleDbCommand(ls_Sql, Session("cnGlobal"))
            lar_reader = lcmd_command.ExecuteReader
            ' An aggregate query with no GROUP BY returns exactly one row even when nothing
            ' matches, so one Read is enough. The sums are then NULL, and the IsDBNull checks
            ' leave the Doubles at their default of 0.
            lar_reader.Read()

            ' Cost multiplies aHours by TECostRate, while the billed figures further down use
            ' TEHours, so the two hour columns feed different totals.
            If Not IsDBNull(lar_reader.Item("qResult")) Then
                ls_LaborCostNoExtra = lar_reader.Item("qResult")
            End If

            If Not IsDBNull(lar_reader.Item("qTEHours")) Then
                ls_CBHours = lar_reader.Item("qTEHours")
            End If

            If Not IsDBNull(lar_reader.Item("qaHours")) Then
                ls_CAHours = lar_reader.Item("qaHours")
            End If

            lar_reader.Close()
            ' CDec turns the Double into Decimal for the row's column; the same value is then
            ' appended to the UPDATE as invariant text.
            ldtr_PRows(0).Item("calc_TotLaborCostWOExtra") = CDec(ls_LaborCostNoExtra)

            ls_Sql1 = "UPDATE Project Set "
            ' InvariantCulture keeps the decimal point as "." whatever the server culture. Under a
            ' comma culture 1234.5 would otherwise become 1234,5 and break the SET list into two
            ' values.
            ls_Sql1 = ls_Sql1 & "calc_TotLaborCostWOExtra=" & CDec(ls_LaborCostNoExtra).ToString(CultureInfo.InvariantCulture)

            'Extra Labor Section
            ls_Sql = "SELECT Sum(TimeEntry.TECostRate*TimeEntry.aHours) AS qResult, "
            ls_Sql = ls_Sql & "Sum(TimeEntry.TEHours) as qTEHours, Sum(TimeEntry.aHours) as qaHours "
            ls_Sql = ls_Sql & "From TimeEntry "
            ls_Sql = ls_Sql & "WHERE (((TimeEntry.ProjectID) IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ")AND ((TimeEntry.TEXtraWork)=-1));"

            ' Labor with travel
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))
            lar_reader = lcmd_command.ExecuteReader()
            lar_reader.Read()

            If Not IsDBNull(lar_reader.Item("qResult")) Then
                ls_LaborCostExtra = lar_reader.Item("qResult")
            End If
            If Not IsDBNull(lar_reader.Item("qTEHours")) Then
                ' Adding to the values from the first query makes both hour totals cover ordinary
                ' and extra work together, e.g. 10 ordinary plus 4 extra hours stores 14.
                ls_CBHours += lar_reader.Item("qTEHours")
            End If

            If Not IsDBNull(lar_reader.Item("qaHours")) Then
                ls_CAHours += lar_reader.Item("qaHours")
            End If

            lar_reader.Close()

            ldtr_PRows(0).Item("calc_TotLaborCostExtra") = CDec(ls_LaborCostExtra)

            ls_Sql1 = ls_Sql1 & ",calc_TotLaborCostExtra=" & CDec(ls_LaborCostExtra).ToString(CultureInfo.InvariantCulture)
            ldtr_PRows(0).Item("Calc_Total_BHours") = CDec(ls_CBHours)
            ls_Sql1 = ls_Sql1 & ",Calc_Total_BHours=" & CDec(ls_CBHours).ToString(CultureInfo.InvariantCulture)

            ldtr_PRows(0).Item("Calc_Total_AHours") = CDec(ls_CAHours)
            ls_Sql1 = ls_Sql1 & ",Calc_Total_AHours=" & CDec(ls_CAHours).ToString(CultureInfo.InvariantCulture)

            'Billed Labor Section, including tax
            ls_Sql = "SELECT Sum(([TEBillRate]*(1+((TETax1+TETax2+TETax3)/100)))*[TEHours]) AS qResult "
            ls_Sql = ls_Sql & "From TimeEntry "
            ls_Sql = ls_Sql & "WHERE (((TimeEntry.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ")AND ((TimeEntry.TEXtraWork)=0)) AND (TimeEntry.TEBill=-1);"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))

            lar_reader = lcmd_command.ExecuteReader
            lar_reader.Read()

            If Not IsDBNull(lar_reader.Item("qResult")) Then
                ls_SumLaborBillAmt = lar_reader.Item("qResult")
            End If

            'Close Reader
            lar_reader.Close()

            ldtr_PRows(0).Item("calc_TotalLaborBillAmtWOExtra") = CDec(ls_SumLaborBillAmt)
            ls_Sql1 = ls_Sql1 & ",calc_TotalLaborBillAmtWOExtra=" & CDec(ls_SumLaborBillAmt).ToString(CultureInfo.InvariantCulture)

            'Extra Billed Labor Section, including tax
            ls_Sql = "SELECT Sum(([TEBillRate]*(1+((TETax1+TETax2+TETax3)/100)))*[TEHours]) AS qResult "
            ls_Sql = ls_Sql & "From TimeEntry "
            ls_Sql = ls_Sql & "WHERE (((TimeEntry.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ") AND ((TimeEntry.TEXtraWork)=-1) AND ((TimeEntry.TEBill)=-1));"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))

            ' ExecuteScalar returns the first column of the single aggregate row. That column is
            ' DBNull when no entry matches, which leaves the Double at 0.
            If Not IsDBNull(lcmd_command.ExecuteScalar) Then
                ls_SumChargable = lcmd_command.ExecuteScalar
            End If

            ldtr_PRows(0).Item("calc_TotalExtraLaborBillAmt") = CDec(ls_SumChargable)
            ls_Sql1 = ls_Sql1 & ",calc_TotalExtraLaborBillAmt=" & CDec(ls_SumChargable).ToString(CultureInfo.InvariantCulture)

            ls_TotalNonReimbExpCost = 0
            ls_TotalReimbExpCost = 0
            ls_SumExpBillAmt = 0

            'Non-Reimb Expense Section
            ls_Sql = "SELECT Sum(ELCost*ELUnits) AS qResult "
            ls_Sql = ls_Sql & "From ExpenseLog "
            ls_Sql = ls_Sql & "WHERE (((ExpenseLog.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ")AND ((ExpenseLog.ELXtra)=0));"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))

            If Not IsDBNull(lcmd_command.ExecuteScalar) Then
                ls_TotalNonReimbExpCost = lcmd_command.ExecuteScalar
            End If
            ldtr_PRows(0).Item("calc_TotNonReimbExpCost") = CDec(ls_TotalNonReimbExpCost)
            ls_Sql1 = ls_Sql1 & ",calc_TotNonReimbExpCost=" & CDec(ls_TotalNonReimbExpCost).ToString(CultureInfo.InvariantCulture)

            'reimb Expense Section
            ls_Sql = "SELECT Sum(ELCost*ELUnits) AS qResult "
            ls_Sql = ls_Sql & "From ExpenseLog "
            ls_Sql = ls_Sql & "WHERE (((ExpenseLog.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ")AND ((ExpenseLog.ELXtra)=-1));"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))

            If Not IsDBNull(lcmd_command.ExecuteScalar) Then
                ls_TotalReimbExpCost = lcmd_command.ExecuteScalar
            End If

            ldtr_PRows(0).Item("calc_TotReimbExpCost") = CDec(ls_TotalReimbExpCost)
            ls_Sql1 = ls_Sql1 & ",calc_TotReimbExpCost=" & CDec(ls_TotalReimbExpCost).ToString(CultureInfo.InvariantCulture)

            'Billed Non-Reimb Exp Section
            ls_Sql = "SELECT Sum(ExpenseLog.ELChgAmt) AS qResult "
            ls_Sql = ls_Sql & "From ExpenseLog "
            ls_Sql = ls_Sql & "WHERE (((ExpenseLog.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ")AND ((ExpenseLog.ELBillable)=-1));"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))

            If Not IsDBNull(lcmd_command.ExecuteScalar) Then
                ls_SumExpBillAmt = (lcmd_command.ExecuteScalar)
            End If

            ldtr_PRows(0).Item("calc_TotalExpBillAmt") = CDec(ls_SumExpBillAmt)
            ls_Sql1 = ls_Sql1 & ",calc_TotalExpBillAmt=" & CDec(ls_SumExpBillAmt).ToString(CultureInfo.InvariantCulture)

            ls_QueryResult = ""
            ls_Chargable = 0
            ls_AmtBilled = 0
            ls_AmtPaid = 0

            ' Retrieves the billed and paid amounts of the project, excluding late fee invoices
            ls_Sql = "SELECT Sum(TransactionTable.TransactionPayAmtApplied) AS amtPaid, "
            ' NetBillAmt subtracts both tax sums from the billed sum inside SQL. If either tax sum
            ' is NULL, the whole expression is NULL and ls_NetBillAmt stays 0.
            ls_Sql += "Sum(TransactionTable.TransactionInvBillAmt) AS amtBilled, Sum(TransactionInvBillAmt) -(Sum(MainServiceTaxAmt) + Sum(MainExpenseTaxAmt)) AS NetBillAmt, "
            ls_Sql += "Sum(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, Sum(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate "
            ls_Sql += "From TransactionTable "
            ls_Sql += "WHERE (((TransactionTable.ProjectID)IN(" & ls_AllChildProjects & ") "
            ' Only rows with a real invoice number count: the numbers '0' and '' are excluded.
            ' Late fee invoices are also excluded, and a NULL late fee flag is treated the same as
            ' 0.
            ls_Sql += ") AND ((TransactionTable.TransactionInvNum)<>'0'AND (TransactionTable.IsLateFeeInvoice IS NULL Or TransactionTable.IsLateFeeInvoice=0) "
            ls_Sql += "And (TransactionTable.TransactionInvNum)<>''));"

            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))
            lar_reader = lcmd_command.ExecuteReader
            lar_reader.Read()
            If Not IsDBNull(lar_reader.Item("amtBilled")) Then
                ls_AmtBilled = lar_reader.Item("amtBilled")
            End If
            If Not IsDBNull(lar_reader.Item("amtPaid")) Then
                ls_AmtPaid = lar_reader.Item("amtPaid")
            End If

            If Not IsDBNull(lar_reader.Item("NetBillAmt")) Then
                ls_NetBillAmt = Convert.ToDouble(lar_reader.Item("NetBillAmt"))
            End If

            If Not IsDBNull(lar_reader.Item("ServiceAmtBilledtoDate")) Then
                ls_ServiceAmtBilledToDate = Convert.ToDouble(lar_reader.Item("ServiceAmtBilledtoDate"))
            End If

            If Not IsDBNull(lar_reader.Item("ExpAmtBilledtoDate")) Then
                ls_ExpAmtBilledToDate = Convert.ToDouble(lar_reader.Item("ExpAmtBilledtoDate"))
            End If
            'Close Reader
            lar_reader.Close()
            ' These three labels use gs_DecimalPlacesForAmounts rather than
            ' Session("Decimal_Places"). The service and expense billed-to-date labels are
            ' assigned again further down from the unpaid transaction sums, so only lblBillAmt
            ' keeps the value set here.
            lblBillAmt.Text = FormatCurrency(ls_NetBillAmt, gs_DecimalPlacesForAmounts)
            lblServiceAmtBilledToDt.Text = FormatCurrency(ls_ServiceAmtBilledToDate, gs_DecimalPlacesForAmounts)
            lblExpenseAmtBilledToDt.Text = FormatCurrency(ls_ExpAmtBilledToDate, gs_DecimalPlacesForAmounts)

            ldtr_PRows(0).Item("calc_TotalAmtBilled") = CDec(ls_AmtBilled)
            ls_Sql1 = ls_Sql1 & ",calc_TotalAmtBilled=" & CDec(ls_AmtBilled).ToString(CultureInfo.InvariantCulture)

            ' Project Amt Paid, Retainer Info
            ldtr_PRows(0).Item("calc_TotalAmtPaid") = CDec(ls_AmtPaid)

            ls_Sql1 = ls_Sql1 & ",calc_TotalAmtPaid=" & CDec(ls_AmtPaid).ToString(CultureInfo.InvariantCulture)

            ' To calculate Retainer Paid
            ls_Sql = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
            ' Retainer paid is the sum of PayAmt over payments flagged PayRetainer = -1, reached
            ' through the PayID on the project's transactions.
            ls_Sql = ls_Sql & "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ls_Sql = ls_Sql & "WHERE (((TransactionTable.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ")AND ((Payment.PayRetainer)=-1));"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))

            If Not IsDBNull(lcmd_command.ExecuteScalar) Then
                ls_RetainerPaid = lcmd_command.ExecuteScalar
            End If
            ' This is for calculating the Total Retainer Amt for the selected Project
            ldtr_PRows(0).Item("calc_RetainerPaid") = CDec(ls_RetainerPaid)
            ls_Sql1 = ls_Sql1 & ",calc_RetainerPaid=" & CDec(ls_RetainerPaid).ToString(CultureInfo.InvariantCulture)

            'To calculate Retainer used
            ls_Sql = "SELECT Sum(TransactionTable.PRA) AS RetAmtApplied "
            ls_Sql = ls_Sql & "From TransactionTable "
            ' Retainer used is the sum of PRA on transactions where some retainer was applied,
            ' that is, where InvRetainerAmtApplied is not 0.
            ls_Sql = ls_Sql & "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            ls_Sql = ls_Sql & "AND (TransactionTable.ProjectID IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ");"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))
            If Not IsDBNull(lcmd_command.ExecuteScalar) Then
                ls_RetAmtUsed = lcmd_command.ExecuteScalar
            End If

            lblRetUsed.Text = FormatCurrency(CDec(ls_RetAmtUsed), CType(Session("Decimal_Places"), Integer))
            ' Available project retainer is paid minus used, e.g. 500 paid and 200 used shows 300.
            ' It shows a negative amount when more was used than paid.
            lblProjRetainerAvl.Text = FormatCurrency(CDec(ls_RetainerPaid) - CDec(ls_RetAmtUsed), CType(Session("Decimal_Places"), Integer))

            ls_RetAmtUsedToPayPrjCost = 0

            ls_Sql = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            ls_Sql = ls_Sql & "FROM Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            ls_Sql = ls_Sql & "WHERE (((TransactionTable.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & ")AND ((Payment.PayMethod)='A') "
            ls_Sql = ls_Sql & "AND ((TransactionTable.InvRetainerAmtApplied)<>0)) "
            ls_Sql = ls_Sql & ";"

            ' Reuses the previous command object with new text, which needs no parameters. The
            ' result feeds only the gross billed figure below.
            lcmd_command.CommandText = ls_Sql
            ' When nothing matches, Sum gives NULL, so the IsDBNull check leaves the value
            ' at 0.
            If Not IsDBNull(lcmd_command.ExecuteScalar) Then
                ls_RetAmtUsedToPayPrjCost = lcmd_command.ExecuteScalar
            End If

            ' To calculate Retainer Amount applied to clients other projects
            ls_Sql = "SELECT SUM(Payment.PayAmt) as qResult "
            ls_Sql = ls_Sql & "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            ' Client-level retainer payments sit on transactions whose ProjectID is the literal
            ' '{CLIENT RETAINER}', so this sums them per client rather than per project.
            ls_Sql = ls_Sql & "WHERE (TransactionTable.ClientID = ? AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "
            ls_Sql = ls_Sql & "AND (Payment.PayRetainer=-1);"
            lcmd_command = New OleDbCommand(ls_Sql, Session("cnGlobal"))
            ' OleDb binds parameters to each ? by position, so the name "@ClientID" is only a
            ' label. The value bound is the trimmed text of txtClientAjax.
            lcmd_command.Parameters.AddWithValue("@ClientID", Me.txtClientAjax.Text.Trim)
            lar_reader = lcmd_command.ExecuteReader
            Dim ls_RetainerPaidByClient As Double = 0
            ' The aggregate returns one row, so the loop body runs once and keeps that sum, or 0
            ' when it is NULL.
            While lar_reader.Read
                If Not IsDBNull(lar_reader.Item("qResult")) Then
                    ls_RetainerPaidByClient = lar_reader.Item("qResult")
                End If
            End While
            lar_reader.Close()

            'RetainerUsed-B4CSD
            ls_Sql = "SELECT SUM(TransactionTable.CRA) as qResult "
            ls_Sql = ls_Sql & "From TransactionTable "
            ls_Sql = ls_Sql & "WHERE (TransactionTable.ClientID = ?) "
            ls_Sql += "AND (TransactionTable.InvRetainerAmtApplied <> 0);"
            ' Only the text changes, so the ClientID parameter added above is still attached and
            ' binds to this query's ? placeholder.
            lcmd_command.CommandText = ls_Sql
            Dim ls_TotalCliRetainerUsed As Double = 0
            lar_reader = lcmd_command.ExecuteReader
            While lar_reader.Read
                If Not IsDBNull(lar_reader.Item("qResult")) Then
                    ls_TotalCliRetainerUsed = lar_reader.Item("qResult")
                End If
            End While
            lar_reader.Close()
            'To subtract the amt applied to the Project, which client retainer attached on it.
            ls_Sql = "SELECT SUM(TransactionTable.CRA) as qResult "
            ls_Sql = ls_Sql & "From TransactionTable "
            ls_Sql = ls_Sql & "WHERE (TransactionTable.ProjectID)IN(" & ls_AllChildProjects & ") "
            ls_Sql = ls_Sql & "AND (TransactionTable.InvRetainerAmtApplied <> 0);"
            ' The project query has no placeholder, so the leftover ClientID parameter is cleared
            ' before the text is replaced.
            lcmd_command.Parameters.Clear()
            lcmd_command.CommandText = ls_Sql
            ' This project-side CRA total feeds only the gross billed figure; the client balance
            ' below uses the client-wide CRA sum instead.
            Dim ls_ModRetAmtUsed As Double = 0
            lar_reader = lcmd_command.ExecuteReader
            lar_reader.Read()
            If Not IsDBNull(lar_reader.Item("qResult")) Then
                ls_ModRetAmtUsed = lar_reader.Item("qResult")
            End If
            lar_reader.Close()

            ' Client retainer balance is all retainer paid by the client minus all CRA applied for
            ' that client, e.g. 1000 − 250 = 750. It is shown but not written to the Project
            ' table.
            ls_Amount = ls_RetainerPaidByClient - ls_TotalCliRetainerUsed

            'To get Client Retainer Balance
            lblCliRetainerAvl.Text = FormatCurrency(CDec(ls_Amount), CType(Session("Decimal_Places"), Integer))

            ' The derived totals are plain sums of the figures above. Labor cost is ordinary plus
            ' extra cost, and project cost adds the expense costs, e.g. 1200 labor plus 300
            ' expenses gives 1500.
            ls_TotalCostAmt = CDbl(ls_LaborCostNoExtra) + CDbl(ls_LaborCostExtra)
            ldtr_PRows(0).Item("calc_TotalLaborCostAmt") = CDec(ls_TotalCostAmt)
            ls_Sql1 = ls_Sql1 & ",calc_TotalLaborCostAmt=" & CDec(ls_TotalCostAmt).ToString(CultureInfo.InvariantCulture)

            ls_TotalExpCostAmt = (ls_TotalNonReimbExpCost + ls_TotalReimbExpCost)
            ldtr_PRows(0).Item("calc_TotalExpCostAmt") = CDec(ls_TotalExpCostAmt)
            ls_Sql1 = ls_Sql1 & ",calc_TotalExpCostAmt=" & CDec(ls_TotalExpCostAmt).ToString(CultureInfo.InvariantCulture)
            ls_TotalCost = ls_TotalCostAmt + ls_TotalExpCostAmt
            ldtr_PRows(0).Item("ProjectCost") = CDec(ls_TotalCost)
            ls_Sql1 = ls_Sql1 & ",ProjectCost=" & CDec(ls_TotalCost).ToString(CultureInfo.InvariantCulture)

            ls_TotalLaborBillAmt = ls_SumChargable + ls_SumLaborBillAmt
            ldtr_PRows(0).Item("calc_TotalLaborBillAmt") = CDec(ls_TotalLaborBillAmt)
            ls_Sql1 = ls_Sql1 & ",calc_TotalLaborBillAmt=" & CDec(ls_TotalLaborBillAmt).ToString(CultureInfo.InvariantCulture)

            ' Billable adds the labor bill amounts to the billable expense charges, e.g. 2000 plus
            ' 500 gives 2500.
            ls_TotalAmtBillable = ls_TotalLaborBillAmt + ls_SumExpBillAmt
            ldtr_PRows(0).Item("calc_TotalAmtBillable") = CDec(ls_TotalAmtBillable)
            ls_Sql1 = ls_Sql1 & ",calc_TotalAmtBillable=" & CDec(ls_TotalAmtBillable).ToString(CultureInfo.InvariantCulture)

            lblEarnedValue.Text = FormatCurrency(CDec(ls_TotalAmtBillable), CType(Session("Decimal_Places"), Integer))
            lblTotalBillable.Text = FormatCurrency(CDec(ls_TotalAmtBillable), CType(Session("Decimal_Places"), Integer))
            ' A NULL contract amount leaves the percent label untouched, and a contract of 0 or
            ' less shows 0% so no division by zero occurs. For example, 2500 billable against
            ' 10000 gives 2500 × 100 / 10000 = 25%.
            If Not IsDBNull(ldtr_PRows(0).Item("ProjectConAmt")) Then
                If ldtr_PRows(0).Item("ProjectConAmt") > 0 Then
                    'Formatnumber gives only the percentage, not currency
                    lblEarnedValuePercent.Text = (FormatNumber(CDec(ls_TotalAmtBillable * 100) / ldtr_PRows(0).Item("ProjectConAmt"), CType(Session("Decimal_Places"), Integer))) & "%"
                Else
                    lblEarnedValuePercent.Text = FormatNumber(CDec(0), CType(Session("Decimal_Places"), Integer)) & "%"
                End If
            End If

            ' Gross billed is billed, plus PRA retainer used, plus project CRA, minus retainer
            ' applied through method 'A' payments, e.g. 1000 + 200 + 100 − 50 = 1250.
            lblGrossBilled.Text = FormatCurrency(CDec(ls_AmtBilled + ls_RetAmtUsed + ls_ModRetAmtUsed - ls_RetAmtUsedToPayPrjCost), CType(Session("Decimal_Places"), Integer))

            ' Amount Billed shows the net billed value for this project
            lblTotAmtBilled.Text = FormatCurrency(CDec(ls_AmtBilled), CType(Session("Decimal_Places"), Integer))
            ' Amount owed is set only on the in-memory row. It is not appended to ls_Sql1, so the
            ' UPDATE does not store it.
            ldtr_PRows(0).Item("calc_TotalAmtOwed") = CDec(ls_AmtBilled) - CDec(ls_AmtPaid)

            ' These labels repeat figures already written to the row. lblNonReimbExpCost,
            ' lblTotExpCostAmt, lblTotalCost, lblTotExpBillAmt and lblTotAmtBillable are
            ' reassigned later, and lblTotExpBillAmt and lblTotLbrCostAmt are first read back as
            ' numbers.
            lblNetLaborCost.Text = FormatCurrency(CDec(ls_LaborCostNoExtra), CType(Session("Decimal_Places"), Integer))
            lblExtraLaborCost.Text = FormatCurrency(CDec(ls_LaborCostExtra), CType(Session("Decimal_Places"), Integer))
            lblTotLbrCostAmt.Text = FormatCurrency(CDec(ls_TotalCostAmt), CType(Session("Decimal_Places"), Integer))
            lblNetLaborBillAmt.Text = FormatCurrency(CDec(ls_SumLaborBillAmt), CType(Session("Decimal_Places"), Integer))
            lblExtraLaborAmt.Text = FormatCurrency(CDec(ls_SumChargable), CType(Session("Decimal_Places"), Integer))
            lblTotLbrBillAmt.Text = FormatCurrency(CDec(ls_TotalLaborBillAmt), CType(Session("Decimal_Places"), Integer))
            lblNonReimbExpCost.Text = FormatCurrency(CDec(ls_TotalNonReimbExpCost), CType(Session("Decimal_Places"), Integer))
            lblReimbExpCost.Text = FormatCurrency(CDec(ls_TotalReimbExpCost), CType(Session("Decimal_Places"), Integer))
            ' This label is recomputed further down from the expense cost totals.
            lblTotExpCostAmt.Text = FormatCurrency(CDec(ls_TotalExpCostAmt), CType(Session("Decimal_Places"), Integer))
            lblTotalCost.Text = FormatCurrency(CDec(ls_TotalCost), CType(Session("Decimal_Places"), Integer))
            lblTotExpBillAmt.Text = FormatCurrency(CDec(ls_SumExpBillAmt), CType(Session("Decimal_Places"), Integer))
            lblTotAmtBillable.Text = FormatCurrency(CDec(ls_TotalAmtBillable), CType(Session("Decimal_Places"), Integer))
            lblTotAmtBilled.Text = FormatCurrency(CDec(ls_AmtBilled), CType(Session("Decimal_Places"), Integer))
            ' Hours use gs_DecimalPlacesForUnits, not the amount decimal setting.
            LblTotalAHours.Text = FormatNumber(CDec(ls_CAHours), gs_DecimalPlacesForUnits)
            LblTotalBHours.Text = FormatNumber(CDec(ls_CBHours), gs_DecimalPlacesForUnits)
            lblTotAmtPaid.Text = FormatCurrency(CDec(ls_AmtPaid), CType(Session("Decimal_Places"), Integer))
            lblRetainerPaid.Text = FormatCurrency(CDec(ls_RetainerPaid), CType(Session("Decimal_Places"), Integer))
            lblTotalAmtOwed.Text = FormatCurrency(CDec(ls_AmtBilled) - CDec(ls_AmtPaid), CType(Session("Decimal_Places"), Integer))

            ' Get the un-invoiced Extra Service Amounts
            ls_Sql = "SELECT SUM(ExtraAmount) FROM TransactionTable "
            ' From here on the queries use ls_ProjectIDSql, so the cumulative checkbox no longer
            ' widens them. PayID IS NULL selects transactions with no payment linked.
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID)=" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"

            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            ' An empty result is replaced by "0" before conversion, since converting an empty
            ' string to Decimal throws.
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            Dim ls_UnBillExtAmount As Decimal = ls_QueryResult

            ls_Sql = "SELECT SUM(ExtraTaxAmount) FROM TRansactionTable "
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID)=" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            ' The extra service total combines ExtraAmount and ExtraTaxAmount of the unpaid
            ' transactions.
            ls_UnBillExtAmount = ls_UnBillExtAmount + CDec(ls_QueryResult)

            lblExtraServicesBilled.Text = FormatCurrency(ls_UnBillExtAmount, CType(Session("Decimal_Places"), Integer))

            ' Get the Un-Invoiced Service Amounts
            ls_Sql = "SELECT SUM(ServiceAmt) FROM TransactionTable "
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID) =" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            Dim ls_UnBill_SerAmount As Decimal = CDec(ls_QueryResult)

            ls_Sql = "SELECT SUM(ServiceTaxAmt) FROM TransactionTable "
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID)=" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            ' Service amount plus its tax, minus the extra service total, e.g. 800 + 80 − 150 =
            ' 730. Adding the extra back below gives 880, the plain service-plus-tax sum.
            ls_UnBill_SerAmount = ls_UnBill_SerAmount + CDec(ls_QueryResult) - ls_UnBillExtAmount
            ' The TriState arguments keep a leading zero, show negatives in parentheses and group
            ' digits, so a negative result here displays in parentheses.
            lblServiceAmtBilledToDt.Text = FormatCurrency(ls_UnBill_SerAmount, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Set Service Amount Billed to Date including the extra service paid transaction
            Dim ls_TotalServiceBilled As Decimal = ls_UnBill_SerAmount + ls_UnBillExtAmount

            lblTotalServicesBilled.Text = FormatCurrency(ls_TotalServiceBilled, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Get the Expenses Billed Amount
            ls_Sql = "SELECT Sum(ELCost*ELUnits) AS qResult "
            ls_Sql = ls_Sql & "From ExpenseLog "
            ls_Sql = ls_Sql & "WHERE (((ExpenseLog.ProjectID) =" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (ELXtra = 0));"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            Dim ls_UnBillNonReimbExpCost As Decimal = CDec(ls_QueryResult)

            ' Replaces the earlier text with this project's ELXtra = 0 cost only. With the
            ' checkbox on, the label then shows the single project while the row holds the
            ' cumulative figure.
            lblNonReimbExpCost.Text = FormatCurrency(ls_UnBillNonReimbExpCost, CType(Session("Decimal_Places"), Integer))

            ' Billable expenses without the purchase tax
            ls_Sql = "SELECT SUM( (ELCost*ELUnits) / (1+(PurchaseTaxRate/100)) ) AS qResult "
            ls_Sql = ls_Sql & "From ExpenseLog "
            ls_Sql = ls_Sql & "WHERE (((ExpenseLog.ProjectID) =" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND ((ExpenseLog.ELBillable)=-1) AND (ELXtra = 0));"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If
            Dim ls_FinUnBillExpCost As Decimal = CDec(ls_QueryResult)
            lblExtraExpBillable.Text = FormatCurrency(ls_FinUnBillExpCost, CType(Session("Decimal_Places"), Integer))

            Dim ls_TotalBillableExp As Decimal = ls_FinUnBillExpCost + CDec(ls_SumExpBillAmt)
            ' Shows ls_SumExpBillAmt, the billable expense charge total from the first group of
            ' queries.
            lblTotalExpBillable.Text = FormatCurrency(ls_SumExpBillAmt, CType(Session("Decimal_Places"), Integer))

            ' Subtract the Total Unbilled Expense Amount from Total Expense Billed Amount
            lblTotExpBillAmt.Text = FormatCurrency(CDbl(lblTotExpBillAmt.Text) - ls_FinUnBillExpCost, CType(Session("Decimal_Places"), Integer))

            ' Get the Extra Expenses Billed Amount
            ls_Sql = "SELECT SUM(ExtraExpAmount) FROM TransactionTable "
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID)=" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            Dim ls_FinalExtraExp As Decimal = CDec(ls_QueryResult)

            ls_Sql = "SELECT SUM(ExtraExpTaxAmount) FROM TransactionTable "
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID)=" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            ' The extra expense total is ExtraExpAmount plus ExtraExpTaxAmount of the unpaid
            ' transactions.
            ls_FinalExtraExp = ls_FinalExtraExp + CDec(ls_QueryResult)
            lblExtraExpBIlled.Text = FormatCurrency(ls_FinalExtraExp, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            'To get the Expense Billed amount from transaction table where PayID IS NULL (Payment is not received)
            ls_Sql = "SELECT SUM(ExpAmt) FROM TransactionTable "
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID)=" & ls_ProjectIDSql & ")"
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            Dim ls_ExpBilled As Decimal = CDec(ls_QueryResult)

            ls_Sql = "SELECT SUM(ExpTaxAmt) FROM TransactionTable "
            ls_Sql = ls_Sql & "WHERE ((TransactionTable.ProjectID)=" & ls_ProjectIDSql & ")"
            ls_Sql = ls_Sql & "AND (TransactionTable.PayID IS NULL);"
            ls_QueryResult = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
            If ls_QueryResult = "" Then
                ls_QueryResult = "0"
            End If

            'To subtract the extra expense billed from the total expense billed amount
            ls_ExpBilled = ls_ExpBilled + CDec(ls_QueryResult) - ls_FinalExtraExp
            ' For example, ExpAmt 400 plus tax 40 minus extra 60 shows 380 as expenses billed, and
            ' adding the 60 back gives 440 billed to date.
            lblExpBilled.Text = FormatCurrency(ls_ExpBilled, CType(Session("Decimal_Places"), Integer))
            'To Add the unbilled extra expense amount (where PayID is NULL) to the billed total
            Dim ls_FinExpBilled As Decimal = ls_ExpBilled + ls_FinalExtraExp
            ' Continuing the examples, 880 of services plus 440 of expenses shows 1320 as total
            ' billable, replacing the value set from the first group.
            lblExpenseAmtBilledToDt.Text = FormatCurrency(ls_FinExpBilled, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)
            ' Sum Service and Expense Total Amounts
            lblTotAmtBillable.Text = FormatCurrency(CDec(ls_TotalServiceBilled) + CDec(ls_FinExpBilled), CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)
            ' This uses the same non-reimbursable and reimbursable cost figures as the labour
            ' totals, so both come from the same set of projects.
            lblTotExpCostAmt.Text = FormatCurrency(CDec(ls_TotalNonReimbExpCost) + CDec(ls_TotalReimbExpCost), CType(Session("Decimal_Places"), Integer))

            'Set total Cost amount
            ls_ExpCost = CDbl(lblTotExpCostAmt.Text)
            ' Both costs are parsed back from label text, so these lines must come after
            ' lblTotExpCostAmt and lblTotLbrCostAmt are set. Their sum replaces the total cost
            ' label.
            ls_LaborCost = CDbl(lblTotLbrCostAmt.Text)
            lblTotalCost.Text = FormatCurrency(ls_ExpCost + ls_LaborCost, CType(Session("Decimal_Places"), Integer))

            ' Compute total un-billed services

            ' Get the Un-billed billable Service Amount from Time Entry
            ls_Sql = "SELECT Sum((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours) AS qResult "
            ls_Sql = ls_Sql & "From TimeEntry "
            ls_Sql = ls_Sql & "WHERE ((TimeEntry.ProjectID =" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TEBillStatus IS NULL OR TEBillStatus = 'N') "
            ' Status NULL or 'N' marks time not yet billed. TEXtraWork <> -1 keeps 0 and any other
            ' non-NULL value, and only TEBill = -1 entries count.
            ls_Sql = ls_Sql & "AND ((TimeEntry.TEXtraWork)<>-1)) AND (TimeEntry.TEBill=-1);"
            ' Unlike the earlier scalar calls, this one passes "0" as a third argument and has no
            ' empty-string check after it.
            Dim ls_BilledAmtServices As Decimal = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"), "0")
            lblServicesUnBilled.Text = FormatCurrency(ls_BilledAmtServices, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Get the Un-billed billable Extra Service Amount from Time Entry, including tax
            ls_Sql = "SELECT Sum((TEBillRate*(1+((TETax1+TETax2+TETax3)/100)))*TEHours) AS qResult "
            ls_Sql = ls_Sql & "From TimeEntry "
            ls_Sql = ls_Sql & "WHERE ((TimeEntry.ProjectID =" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (TEBillStatus IS NULL OR TEBillStatus = 'N') "
            ls_Sql = ls_Sql & "AND ((TimeEntry.TEXtraWork)=-1)) AND (TimeEntry.TEBill=-1);"
            Dim ls_BilledAmtExtraServices As Decimal = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"), "0")
            lblExtraServicesUnBilled.Text = FormatCurrency(ls_BilledAmtExtraServices, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Sum Total of un-billed service and Extra Service
            lblTotalServicesUnBilled.Text = FormatCurrency(CDec(ls_BilledAmtServices) + CDec(ls_BilledAmtExtraServices), CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Compute total un-billed expenses

            ' Get the Un-billed billable Expense Amount from Expense Log
            ls_Sql = "SELECT Sum(ELChgAmt) AS qResult "
            ls_Sql = ls_Sql & "From ExpenseLog "
            ls_Sql = ls_Sql & "WHERE (ExpenseLog.ProjectID =" & ls_ProjectIDSql & ") "
            ' Expense lines with ELBilled NULL, 'N' or 'L' count as unbilled. ELXtra <> -1 here
            ' and = -1 in the next query split ordinary from extra expenses.
            ls_Sql = ls_Sql & "AND (ELBilled IS NULL OR ELBilled = 'N' OR ELBilled = 'L') "
            ls_Sql = ls_Sql & "AND (ELBillable = -1) "
            ls_Sql = ls_Sql & "AND (ELXtra <> -1);"
            Dim ls_BilledAmtExp As Decimal = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"), "0")
            lblExpUnBilled.Text = FormatCurrency(ls_BilledAmtExp, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Get the Un-billed billable Extra Expense Amount from Expense Log
            ls_Sql = "SELECT Sum(ELChgAmt) AS qResult "
            ls_Sql = ls_Sql & "From ExpenseLog "
            ls_Sql = ls_Sql & "WHERE (ExpenseLog.ProjectID =" & ls_ProjectIDSql & ") "
            ls_Sql = ls_Sql & "AND (ELBilled IS NULL OR ELBilled = 'N' OR ELBilled = 'L') "
            ls_Sql = ls_Sql & "AND (ELBillable = -1) "
            ls_Sql = ls_Sql & "AND (ELXtra = -1);"
            Dim ls_BilledAmtExtraExp As Decimal = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"), "0")
            lblExtraExpUnBilled.Text = FormatCurrency(ls_BilledAmtExtraExp, CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Sum Total of un-billed billable expenses
            lblTotalExpUnBilled.Text = FormatCurrency(CDec(ls_BilledAmtExp) + CDec(ls_BilledAmtExtraExp), CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            'Sum total of services and expense un-billed billable amounts
            lblTotalUnBilled.Text = FormatCurrency(CDec(ls_BilledAmtServices) + CDec(ls_BilledAmtExtraServices) + CDec(ls_BilledAmtExp) + CDec(ls_BilledAmtExtraExp), CType(Session("Decimal_Places"), Integer), TriState.True, TriState.True, TriState.True)

            ' Compute total amount spent to date
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' Jet SQL has no CASE expression, so IIF is used there and CASE for other
                ' providers. Both forms value rows with DataTbl 'TE' at bill rate and all other
                ' rows at cost rate.
                ls_Sql = "SELECT SUM(IIF(DataTbl='TE',TEHours*TEBillRate,TEHours*TECostRate))"
            Else
                ls_Sql = "SELECT SUM(CASE WHEN DataTbl='TE' THEN TEHours*TEBillRate ELSE  TEHours*TECostRate END) "
            End If
            ' For example, a 'TE' row of 5 hours at bill rate 100 and another row of 2 hours at
            ' cost rate 40 give 500 + 80 = 580. Extra-work rows are left out.
            ls_Sql = ls_Sql & "FROM TimeExpense WHERE ProjectID= " & ls_ProjectIDSql & " AND TExtraWork=0;"
            Dim ls_LabSpent As Double = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"), "0")
            txtTotalSpent.Text = FormatCurrency(ls_LabSpent, gs_DecimalPlacesForAmounts, TriState.True, TriState.True, TriState.True)

            ' Store Amounts in Project table
            ls_Sql1 = ls_Sql1 & " WHERE ProjectID=" & ls_ProjectIDSql & ";"
            gf_ExecuteQuery(Session("cnGlobal"), ls_Sql1)

            ' Reached only when every query above succeeded.
            fp_CopySessionVariables()
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, after the
            ' Finally block has run.
            Throw
        Finally
            ls_ProjectID = Nothing
            ls_Sql = Nothing
            ls_DefaultProjectID = Nothing
            ls_Chargable = 0
            ls_Cost = 0
            lo_Value = Nothing
            ls_Link = Nothing
            ls_QueryResult = Nothing
            ls_LaborCostNoExtra = 0
            ls_LaborCostExtra = 0
            ls_TotalCostAmt = 0
            ls_SumLaborBillAmt = 0
            ls_SumChargable = 0
            ls_TotalLaborBillAmt = 0
            ls_TotalNonReimbExpCost = 0
            ls_TotalReimbExpCost = 0
            ls_TotalExpCostAmt = 0
            ls_TotalCost = 0
            ls_SumExpBillAmt = 0
            ls_TotalAmtBillable = 0
            ls_AmtPaid = 0
            ls_RetainerPaid = 0
            ls_AmtBilled = 0
            ls_CBHours = 0
            ls_CAHours = 0
            ls_RetAmtUsed = 0
            ls_NetBillAmt = 0
            ls_ServiceAmtBilledToDate = 0
            ls_ExpAmtBilledToDate = 0
            ls_RetAmtUsedToPayPrjCost = 0
            li_DecimalPlace = 0
            lo_Row = Nothing
            li_Start = 0
            li_End = 0
            ls_FldValue = 0
            ' Close the reader if it is still open
            If Not lar_reader Is Nothing Then
                lar_reader.Close()
                lar_reader = Nothing
            End If
            li_Counter = 0
            li_Counter2 = 0
            lo_Item = Nothing
            lo_Field3 = Nothing
            lo_Field1 = Nothing
            lo_Field2 = Nothing
            lo_Result = Nothing
            ls_Temp = Nothing
        End Try

        ' This runs after success. It does not run after an error or the early exits, when
        ' there is no ID or no project row.
        fp_ImplementProjectSecurity()

    End Sub

End Class
