' Adds active projects to the billing review that would otherwise be left out by date: recurring
' contract types, manually selected ones and ones flagged to always show. For each project it
' gathers amounts billed and paid to date, available retainer, the last invoice date and any
' pending billing schedule step, and works out the amount due with taxes. The values go into a set
' of page-level parallel fs_ arrays that share one row index with the f_dtBillingReview table.
' fp_AddData then takes that slot and adds it. A final pass numbers groups of related projects for
' joint invoices and writes those numbers to the grid's G column.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls
Imports System.Math
Imports System.Text.RegularExpressions

Partial Public Class br
    Inherits System.Web.UI.Page

#Region " Private Methods "


    ''' <summary>
    ''' strFilter is appended right after a trailing AND in the project query, so it must be a
    ''' complete SQL condition. It is inserted as-is, without quoting. The method grows every fs_
    ''' array and relies on the page-level grid table and arrays already being in step with each
    ''' other.
    ''' </summary>
    Private Sub fp_AddRecurringProjects(ByVal strFilter As String)
        'this sub adds projects that are normally excluded due to dates but
        'are flagged to always show also adds projects that are marked recurring flat fee

        Dim lrow As DataRow
        Dim lds As New DataSet
        Dim lcmd As New OleDb.OleDbCommand
        Dim lblnSkip As Boolean = False
        Dim ladpt As OleDb.OleDbDataAdapter
        Dim lint As Integer

        'initialize variables
        Dim ldrAct As OleDb.OleDbDataReader
        ' liGRID holds the project's SelectionFlag. A value of -1 lets a project be added even
        ' when its billing frequency says it is not yet due.
        Dim liGRID As Integer
        Dim ldblNextDue As Decimal
        Dim ldblNextDueWOUD As Decimal
        ' ldblNextDueWOUD holds the retainer amount the next billing schedule step wants to apply.
        ' ldblNextDueWithRule holds that step's net bill.
        Dim ldblNextDueWithRule As Decimal
        Dim ldblDESBillAmt As Decimal

        Dim lsTransquery As String

        Try

            Dim liRow As Short
            Dim liRow2 As Short
            Dim liLast As Short
            Dim liMonths As Short
            Dim liYears As Short
            Dim liDays As Short
            Dim lsProjID As String
            Dim lsMsg As String
            Dim lsMessage As String
            Dim lsClientID As String
            Dim lsProjMgr As String
            Dim lsCurrency As String
            Dim lsFromProjID As String
            Dim lsToProjID As String
            Dim lsFromClientID As String
            Dim lsToClientID As String
            Dim lsFromBillingClientID As String
            Dim lsToBillingClientID As String
            Dim lsFreq As String

            lsProjID = ""
            lsClientID = ""
            lsProjMgr = ""
            lsCurrency = ""
            liGRID = 0

            ' The same From/To textbox pair is copied into project, client and billing-client
            ' bounds. Nothing later in this method reads these six variables.
            lsFromProjID = "" & txtIDFrom.Text
            lsToProjID = "" & txtIDTo.Text
            lsFromBillingClientID = "" & txtIDFrom.Text
            lsToBillingClientID = "" & txtIDTo.Text
            lsFromClientID = "" & txtIDFrom.Text
            lsToClientID = "" & txtIDTo.Text
  
            ' One command on the session connection is reused for every per-project aggregate
            ' query. Each reader it opens must be closed before the next ExecuteReader on the same
            ' connection.
            With lcmd
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
            End With

            lsTransquery = "SELECT Project.* "

            'IF USER IS SPECIAL AND EMPLOYEE CONTROL IS ON THEN JOIN EMPLOYEE CONTROL TABLE

            lsTransquery &= "FROM Project "
            ' Unless employee control is skipped for this screen, security is off, or the user is
            ' SUPERVISOR, the inner join limits results to projects listed for the current user in
            ' EmployeeControl with ControlType 1.
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The user ID is embedded as a literal, with single quotes doubled so a quote in
                ' the ID cannot end the string early.
                lsTransquery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                lsTransquery += "ON Project.ProjectID = EC.ControlID "
            End If

            ' A project qualifies by any of the three recurring contract types, a SelectionFlag of
            ' -1, or a nonzero AlwaysInBR. In every case it must also be Active.
            lsTransquery += "WHERE  (ProjectConType = 'Recurring' OR ProjectConType = 'Recurring With Cap' OR ProjectConType = 'Recurring + Expense'  OR SelectionFlag = -1 OR AlwaysInBR <> 0) AND (ProjectStatus = 'Active') AND "
            lsTransquery += strFilter

            ladpt = New OleDb.OleDbDataAdapter(lsTransquery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            If Not lds.Tables("Temp") Is Nothing Then
                lds.Tables("Temp").Clear()
            End If

            ' lds is freshly created here, so Fill builds the Temp table from this query alone.
            ladpt.Fill(lds, "Temp")

            ' Each project row is processed to the end, or left early through the NextRecord label
            ' when its billing period has not come round yet.
            For lint = 0 To lds.Tables("Temp").Rows.Count - 1
                lrow = lds.Tables("Temp").Rows(lint)

                'check if the project has already been inserted
                lsProjID = lrow.Item("ProjectID") & ""

                'SKIP IF PROJECT IS ALREADY IN DATAGRID
                If System.Array.IndexOf(fs_ProjID, lsProjID) >= 0 Then
                    ' fs_ProjID already holds the projects the review shows. This prevents the
                    ' same project appearing twice when it also matched an earlier date-based
                    ' selection.
                    GoTo NextRecord
                End If


                ' The slot index equals the grid table's current row count. The new entry
                ' therefore lines up with the row fp_AddData will add. If a project is skipped
                ' before fp_AddData, the row count is unchanged, so the next project gets the same
                ' index and overwrites this slot.
                liRow = f_dtBillingReview.Rows.Count

                ' Every parallel array is extended to the same upper bound, liRow, with existing
                ' entries kept. Any array missed here would fall out of step with the others and
                ' fail on the assignments below.
                ReDim Preserve fs_Grp(liRow)
                ReDim Preserve fs_ProjID(liRow)
                ReDim Preserve fs_Description(liRow)
                ReDim Preserve fs_ConType(liRow)
                ReDim Preserve fs_ConAmt(liRow)
                ReDim Preserve fs_InvNum(liRow)
                ReDim Preserve fs_DueDate(liRow)
                ReDim Preserve fs_VenServiceAmt(liRow)
                ReDim Preserve fs_VenServiceTaxAmt(liRow)
                ReDim Preserve fs_VenExpAmt(liRow)
                ReDim Preserve fs_VenExpTaxAmt(liRow)
                ReDim Preserve fs_HasRules(liRow)
                ReDim Preserve fs_WUD(liRow)
                ReDim Preserve fs_ExpMarkup(liRow)
                ReDim Preserve fs_ActualServiceAmt(liRow)
                ReDim Preserve fs_Memo2(liRow)
                ReDim Preserve fs_PONum(liRow)
                ReDim Preserve fs_TermID(liRow)
                ReDim Preserve fs_CurID(liRow)
                ReDim Preserve fs_AmtBilled(liRow)
                ReDim Preserve fs_AmtPaid(liRow)
                ReDim Preserve fs_AmtOwed(liRow)
                ReDim Preserve fs_Hrs(liRow)
                ReDim Preserve fs_AmtBillable(liRow)
                ReDim Preserve fs_Exp(liRow)
                ReDim Preserve fs_Retainer(liRow)
                ReDim Preserve fs_Discount(liRow)
                ReDim Preserve fs_AmtNextDue(liRow)
                ReDim Preserve fs_Bill(liRow)
                ReDim Preserve fs_Joint(liRow)
                ReDim Preserve fs_ClientID(liRow)
                ReDim Preserve fs_ParentProject(liRow)
                ReDim Preserve fs_PhaseDescription(liRow)
                ReDim Preserve fs_ProjectStatus(liRow)
                ReDim Preserve fs_ProjMgr(liRow)
                ReDim Preserve fs_Row(liRow)
                ReDim Preserve fs_BillSched(liRow)
                ReDim Preserve fs_BSDCounter(liRow)
                ReDim Preserve fs_Memo(liRow)
                ReDim Preserve fs_RetPaid(liRow)
                ReDim Preserve fs_RetApply(liRow)
                ReDim Preserve fs_RetAvail(liRow)
                ReDim Preserve fs_ClientRetAvail(liRow)
                ReDim Preserve fs_ExtraAmount(liRow)
                ReDim Preserve fs_ExtraAmountBilledToDate(liRow)
                ReDim Preserve fs_ServiceAmt(liRow)
                ReDim Preserve fs_ExpAmt(liRow)
                ReDim Preserve fs_ServiceTaxAmt(liRow)
                ReDim Preserve fs_ExpTaxAmt(liRow)
                ReDim Preserve fs_ProjJointFlag(liRow)
                ReDim Preserve fs_InvDate(liRow)
                ReDim Preserve fs_CliConID(liRow)
                ReDim Preserve fs_MainServiceTax(liRow)
                ReDim Preserve fs_MainExpenseTax(liRow)
                ReDim Preserve fs_MainServiceTaxAmt(liRow)
                ReDim Preserve fs_MainExpenseTaxAmt(liRow)
                ReDim Preserve fs_PercentComplete(liRow)
                ReDim Preserve fs_RetainageAmt(liRow)
                ReDim Preserve fs_retainageTillDate(liRow)
                ReDim Preserve fs_MaxRetainageAmt(liRow)
                ReDim Preserve fs_fixedFee(liRow)
                ReDim Preserve fs_fixedFeeToDate(liRow)
                ReDim Preserve fs_ProjectFixedFee(liRow)
                ReDim Preserve fs_ExcludeServiceLineTaxes(liRow)
                ReDim Preserve fs_ExcludeExpenseLineTaxes(liRow)
                ReDim Preserve fs_ExpensesPartOfContract(liRow)
                ReDim Preserve fs_SkipCustomInvoiceUpdate(liRow)
                ReDim Preserve fs_RetainagePayAmtToDate(liRow)
                ReDim Preserve fs_ExtraTaxAmount(liRow)
                ReDim Preserve fs_ExtraExpAmount(liRow)
                ReDim Preserve fs_ExtraExpTaxAmount(liRow)
                ReDim Preserve fs_ExtraTaxAmtBilledToDate(liRow)
                ReDim Preserve fs_ExtraExpAmountBilledToDate(liRow)
                ReDim Preserve fs_ExtraExpTaxAmtBilledToDate(liRow)

                ' Each field is reset first so nothing from a project that was skipped earlier at
                ' this same index carries over.
                fs_Grp(liRow) = ""
                fs_ProjID(liRow) = ""
                fs_Description(liRow) = ""
                fs_ConType(liRow) = ""
                fs_ConAmt(liRow) = ""
                If IsDBNull(lrow.Item("DueDate")) Then
                    fs_DueDate(liRow) = ""
                Else
                    fs_DueDate(liRow) = Format(lrow.Item("DueDate"), "Short Date")
                End If
                fs_VenServiceAmt(liRow) = "0"
                fs_VenServiceTaxAmt(liRow) = "0"
                fs_VenExpAmt(liRow) = "0"
                fs_VenExpTaxAmt(liRow) = "0"
                ' New entries start as having rules (-1), with multiplier-style fields set to 1
                ' and money fields set to the string "0". The later CType-to-Decimal steps need
                ' numeric text, not an empty string.
                fs_HasRules(liRow) = "-1"
                fs_WUD(liRow) = "1"
                fs_ExpMarkup(liRow) = "1"
                fs_ActualServiceAmt(liRow) = "0"
                fs_Memo2(liRow) = ""
                fs_PONum(liRow) = ""
                fs_TermID(liRow) = ""
                fs_CurID(liRow) = ""
                fs_AmtBilled(liRow) = "0"
                fs_AmtPaid(liRow) = "0"
                fs_AmtOwed(liRow) = "0"
                fs_Hrs(liRow) = ""
                fs_AmtBillable(liRow) = ""
                fs_Exp(liRow) = ""
                fs_Discount(liRow) = "0"
                fs_Retainer(liRow) = "0"
                fs_AmtNextDue(liRow) = ""
                fs_Bill(liRow) = "0"
                fs_Joint(liRow) = ""
                fs_ClientID(liRow) = ""
                fs_ProjMgr(liRow) = ""
                fs_Row(liRow) = ""

                fs_BillSched(liRow) = "0"
                fs_BSDCounter(liRow) = Nothing
                fs_Memo(liRow) = ""
                fs_RetPaid(liRow) = "0"
                fs_RetApply(liRow) = "0"
                fs_RetAvail(liRow) = "0"
                fs_ClientRetAvail(liRow) = "0"
                fs_ExtraAmount(liRow) = "0"
                fs_ExtraAmountBilledToDate(liRow) = "0"
                fs_ParentProject(liRow) = ""
                fs_PhaseDescription(liRow) = ""
                fs_ProjectStatus(liRow) = ""
                fs_ServiceAmt(liRow) = "0"
                fs_ExpAmt(liRow) = "0"
                fs_ServiceTaxAmt(liRow) = "0"
                fs_ExpTaxAmt(liRow) = "0"
                fs_ProjJointFlag(liRow) = False
                ' The invoice date defaults to today in the short date format.
                fs_InvDate(liRow) = FormatDateTime(Now, DateFormat.ShortDate)
                fs_CliConID(liRow) = ""

                fs_RetainageAmt(liRow) = "0"
                fs_retainageTillDate(liRow) = "0"
                fs_MaxRetainageAmt(liRow) = "0"

                fs_fixedFee(liRow) = "0"
                fs_fixedFeeToDate(liRow) = "0"

                fs_ProjectFixedFee(liRow) = "0"

                fs_ExcludeServiceLineTaxes(liRow) = "0"
                fs_ExcludeExpenseLineTaxes(liRow) = "0"
                fs_ExpensesPartOfContract(liRow) = "0"
                fs_SkipCustomInvoiceUpdate(liRow) = "0"
                fs_RetainagePayAmtToDate(liRow) = "0"

                fs_ExtraTaxAmount(liRow) = "0"
                fs_ExtraExpAmount(liRow) = "0"
                fs_ExtraExpTaxAmount(liRow) = "0"

                fs_ExtraTaxAmtBilledToDate(liRow) = "0"
                fs_ExtraExpAmountBilledToDate(liRow) = "0"
                fs_ExtraExpTaxAmtBilledToDate(liRow) = "0"

                ' A project with no billing frequency set is treated as Monthly for the due-period
                ' check below.
                lsFreq = lrow.Item("ProjectBillSchedFreq") & ""
                If lsFreq = "" Then
                    lsFreq = "Monthly"
                End If

                ' SelectionFlag is concatenated to a string and implicitly converted to Integer,
                ' so a stored -1 becomes -1 here.
                If Not IsDBNull(lrow.Item("SelectionFlag")) Then
                    liGRID = lrow.Item("SelectionFlag") & ""
                Else
                    liGRID = 0
                End If

                fs_ProjID(liRow) = lsProjID
                fs_ProjJointFlag(liRow) = lrow.Item("Joint_Invoice")
                fs_Description(liRow) = "" & lrow.Item("ProjectName")
                fs_ConType(liRow) = "" & lrow.Item("ProjectConType")
                fs_PONum(liRow) = "" & lrow.Item("ProjectPONum")

                If Not IsDBNull(lrow.Item("TermID")) Then
                    fs_TermID(liRow) = Convert.ToString(lrow.Item("TermID"))
                End If

                If Not IsDBNull(lrow.Item("CurrencyID")) Then
                    fs_CurID(liRow) = Convert.ToString(lrow.Item("CurrencyID"))
                End If

                fs_PercentComplete(liRow) = "" & lrow.Item("PercentComplete")

                If fs_PercentComplete(liRow) = "" Then
                    fs_PercentComplete(liRow) = "0"
                End If

                ' The contract amount goes through Double and is stored back as text. It is left
                ' empty when the column is null.
                If Not IsDBNull(lrow.Item("ProjectConAmt")) Then
                    fs_ConAmt(liRow) = CDbl(lrow.Item("ProjectConAmt") & "")
                End If

                'SET TAX RATES
                fs_MainServiceTax(liRow) = "" & lrow.Item("MainServiceTax")
                If fs_MainServiceTax(liRow) = "" Then
                    fs_MainServiceTax(liRow) = "0"
                End If
                fs_MainExpenseTax(liRow) = "" & lrow.Item("MainExpenseTax")
                If fs_MainExpenseTax(liRow) = "" Then
                    fs_MainExpenseTax(liRow) = "0"
                End If


                fs_Hrs(liRow) = "0"
                fs_AmtBillable(liRow) = "0"
                fs_Exp(liRow) = "0"
                ' The per-period recurring amount is the starting amount due. The frequency check
                ' below may multiply it by the number of periods missed.
                If Not IsDBNull(lrow.Item("ProjectBillSchedRecurrAmt")) Then
                    fs_AmtNextDue(liRow) = CDbl(lrow.Item("ProjectBillSchedRecurrAmt") & "")

                    If fs_AmtNextDue(liRow) = "" Then
                        fs_AmtNextDue(liRow) = "0"
                    End If

                Else
                    fs_AmtNextDue(liRow) = "0"

                End If

                fs_ClientID(liRow) = "" & lrow.Item("ClientID")
                fs_ParentProject(liRow) = "" & lrow.Item("ParentProjectID")
                fs_PhaseDescription(liRow) = "" & lrow.Item("PhaseDescription")
                fs_ProjectStatus(liRow) = "" & lrow.Item("ProjectStatus")

                fs_CliConID(liRow) = "" & lrow.Item("CliConID")

                fs_ProjMgr(liRow) = "" & lrow.Item("EmployeeID")
                ' fs_Row records the slot's own index as text.
                fs_Row(liRow) = "" & liRow
                fs_ProjectFixedFee(liRow) = lrow.Item("FixedFee")

                'SELECT AMOUNTS BILLED TO DATE FOR THIS PARTICULAR PROJECT
                lsTransquery = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.TransactionInvBillAmt)"

                ' One grouped row per project totals its invoiced transactions: billed, paid,
                ' service and expense amounts, taxes, retainer applied, retainage and extra
                ' amounts. The HAVING clause narrows the grouping to this one project.
                lsTransquery = lsTransquery & " AS SumOfTransactionInvBillAmt, Sum(TransactionPayAmtApplied) AS AmtPaid, "

                lsTransquery = lsTransquery & " SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, "
                lsTransquery = lsTransquery & " SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
                lsTransquery = lsTransquery & " SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
                lsTransquery = lsTransquery & " SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
                lsTransquery = lsTransquery & " SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
                lsTransquery = lsTransquery & " Sum(TransactionTable.PRA) AS SumOfInvRetainerAmtApplied,"
                lsTransquery = lsTransquery & " Sum(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate,"

                lsTransquery = lsTransquery & " Sum(TransactionTable.RetainageAmount) AS SumRetainageAmountToDate,"

                lsTransquery = lsTransquery & " Sum(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate,"
                lsTransquery = lsTransquery & " Sum(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate,"
                lsTransquery = lsTransquery & " Sum(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate,"
                lsTransquery = lsTransquery & " Sum (TransactionTable.ExpAmt) As ExpAmtBilledToDate "


                lsTransquery = lsTransquery & " From TransactionTable "
                ' An invoice number of '0' marks a transaction that is not an invoice. Late-fee
                ' invoices are also left out, so neither counts toward billed-to-date totals.
                lsTransquery = lsTransquery & " WHERE TransactionTable.TransactionInvNum <> '0' "
                lsTransquery = lsTransquery & " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0)"
                lsTransquery = lsTransquery & " GROUP BY TransactionTable.ProjectID"
                lsTransquery += " HAVING (((TransactionTable.ProjectID)= '" & Replace(lsProjID, "'", "''") & "'));"

                With lcmd
                    .CommandText = lsTransquery
                    ldrAct = .ExecuteReader
                End With


                ' At most one row comes back, because the query groups by ProjectID and keeps only
                ' this project. With no invoices, the loop never runs and the defaults set above
                ' stay.
                Do While ldrAct.Read

                    If Not IsDBNull(ldrAct.Item("SumOfTransactionInvBillAmt")) Then
                        fs_AmtBilled(liRow) = "" & ldrAct.Item("sumoftransactionInvBillAmt")
                    End If

                    'SIMPLY CAPTURE THIS VALUE, DONT AGGREGATE SINCE DESCENDING BILLING ONLY SUPPORTS ONE LEVEL OF DESCENT
                    If Not IsDBNull(ldrAct.Item("ServiceAmtBilledtoDate")) Then
                        fs_ServiceAmtBilledtoDate(liRow) = "" & ldrAct.Item("ServiceAmtBilledtoDate")
                    End If

                    'SIMPLY CAPTURE THIS VALUE, DONT AGGREGATE SINCE DESCENDING BILLING ONLY SUPPORTS ONE LEVEL OF DESCENT
                    If Not IsDBNull(ldrAct.Item("ServiceTaxAmtBilledtoDate")) Then
                        fs_ServiceTaxAmtBilledtoDate(liRow) = "" & ldrAct.Item("ServiceTaxAmtBilledtoDate")
                    End If

                    'SIMPLY CAPTURE THIS VALUE, DONT AGGREGATE SINCE DESCENDING BILLING ONLY SUPPORTS ONE LEVEL OF DESCENT
                    If Not IsDBNull(ldrAct.Item("ExpTaxAmtBilledToDate")) Then
                        fs_ExpTaxAmtBilledToDate(liRow) = "" & ldrAct.Item("ExpTaxAmtBilledToDate")
                    End If

                    ' Blank expense totals are forced to "0" so later Decimal conversions on them
                    ' succeed.
                    If fs_ExpTaxAmtBilledToDate(liRow) = "" Then
                        fs_ExpTaxAmtBilledToDate(liRow) = "0"
                    End If

                    If Not IsDBNull(ldrAct.Item("ExtraAmountBilledToDate")) Then
                        fs_ExtraAmountBilledToDate(liRow) = "" & ldrAct.Item("ExtraAmountBilledToDate")
                    End If

                    If Not IsDBNull(ldrAct.Item("ExtraTaxAmtBilledToDate")) Then
                        fs_ExtraTaxAmtBilledToDate(liRow) = "" & ldrAct.Item("ExtraTaxAmtBilledToDate")
                    End If

                    If Not IsDBNull(ldrAct.Item("ExtraExpAmountBilledToDate")) Then
                        fs_ExtraExpAmountBilledToDate(liRow) = "" & ldrAct.Item("ExtraExpAmountBilledToDate")
                    End If

                    If Not IsDBNull(ldrAct.Item("ExtraExpTaxAmtBilledToDate")) Then
                        fs_ExtraExpTaxAmtBilledToDate(liRow) = "" & ldrAct.Item("ExtraExpTaxAmtBilledToDate")
                    End If

                    If Not IsDBNull(ldrAct.Item("MSTBilledToDate")) Then
                        fs_MSTBilledToDate(liRow) = "" & ldrAct.Item("MSTBilledToDate")
                    End If

                    If Not IsDBNull(ldrAct.Item("METBilledToDate")) Then
                        fs_METBilledToDate(liRow) = "" & ldrAct.Item("METBilledToDate")
                    End If

                    If Not IsDBNull(ldrAct.Item("AmtPaid")) Then
                        fs_AmtPaid(liRow) = "" & ldrAct.Item("AmtPaid")
                    End If

                    If Not IsDBNull(ldrAct.Item("sumofInvRetainerAmtApplied")) Then
                        fs_RetApply(liRow) = "" & ldrAct.Item("sumofInvRetainerAmtApplied")
                    End If

                    ' Retainage to date is always given a value here, defaulting to 0 when the sum
                    ' is null.
                    If Not IsDBNull(ldrAct.Item("SumRetainageAmountToDate")) Then
                        fs_retainageTillDate(liRow) = "" & ldrAct.Item("SumRetainageAmountToDate")
                    Else
                        fs_retainageTillDate(liRow) = "0"
                    End If

                    If Not IsDBNull(ldrAct.Item("ExpAmtBilledToDate")) Then
                        fs_ExpAmtBilledtoDate(liRow) = "" & ldrAct.Item("ExpAmtBilledToDate")
                    End If

                    If fs_ExpAmtBilledtoDate(liRow) = "" Then
                        fs_ExpAmtBilledtoDate(liRow) = "0"
                    End If

                    ' Owed is billed minus paid. For example, 1200 billed and 700 paid leaves 500
                    ' owed.
                    fs_AmtOwed(liRow) = CType(fs_AmtBilled(liRow), Decimal) - CType(fs_AmtPaid(liRow), Decimal)

                Loop

                ' The reader must be closed before the same command runs the next query.
                ldrAct.Close()

                'GET SUM OF RETAINER AVAILABLE FOR DB AND CLIENT
                lsTransquery = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid From TransactionTable "
                ' Here the query sums only invoice-number '0' rows. Those are payments not
                ' attached to an invoice, and are counted as retainer paid into the project.
                lsTransquery = lsTransquery & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                lsTransquery = lsTransquery & " HAVING (((TransactionTable.ProjectID)= '" & Replace(lsProjID, "'", "''") & "'));"

                With lcmd
                    .CommandText = lsTransquery
                    ldrAct = .ExecuteReader
                End With

                ' RetPaid is preset to "0" so a project with no such payments still gets a number.
                fs_RetPaid(liRow) = "0"
                Do While ldrAct.Read

                    fs_RetPaid(liRow) = "" & ldrAct.Item("RetPaid")

                Loop

                ldrAct.Close()

                If fs_RetPaid(liRow) = "" Then
                    fs_RetPaid(liRow) = "0"
                End If

                ' Project retainer available is paid minus already applied. For example, 1000 paid
                ' and 400 applied leaves 600.
                fs_RetAvail(liRow) = CType(fs_RetPaid(liRow), Decimal) - CType(fs_RetApply(liRow), Decimal)

                ' Client-level retainer available is worked out the same way from the client's
                ' totals, using the two global helpers.
                fs_ClientRetAvail(liRow) = (gf_GetClientRetainerPaid(fs_ClientID(liRow)) - gf_GetClientRetainerApplied(fs_ClientID(liRow))).ToString

                'get date of most current invoice
                lsTransquery = "SELECT Max(TransactionTable.InvoiceDate) AS TDate, TransactionTable.ProjectID"
                ' The latest invoice date counts only invoices that billed something or applied
                ' retainer, again leaving out late-fee invoices. This date is where the frequency
                ' check below measures from.
                lsTransquery = lsTransquery & " From TransactionTable Where ((((TransactionTable.TransactionInvBillAmt) > 0))"
                lsTransquery = lsTransquery & " OR (TransactionTable.InvRetainerAmtApplied > 0))"
                lsTransquery = lsTransquery & " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
                lsTransquery = lsTransquery & " GROUP BY TransactionTable.ProjectID HAVING (((TransactionTable.ProjectID)='" & Replace(lsProjID, "'", "''") & "'));"


                ' The adapter appends on Fill, so the Recurring table is cleared first. Otherwise
                ' the previous project's last-invoice row would also be read for this project.
                If Not lds.Tables("Recurring") Is Nothing Then
                    lds.Tables("Recurring").Clear()
                End If

                With ladpt
                    ' The existing adapter is reused by swapping its select text. It fills from
                    ' the same session connection as the project query.
                    .SelectCommand.CommandText = lsTransquery
                    .Fill(lds, "Recurring")
                End With

                ' Only projects not flagged AlwaysInBR get the due-period check. Flagged ones go
                ' straight to the schedule and tax steps. A project never invoiced returns no
                ' Recurring row, so it is not skipped and keeps a single period's amount.
                If lds.Tables("Temp").Rows(lint).Item("AlwaysInBR") = "0" Then
                    For liRecurr As Integer = 0 To lds.Tables("Recurring").Rows.Count - 1

                        lrow = lds.Tables("Recurring").Rows(liRecurr)

                        ' When TDate is null, the day and month counts are not reset. They keep
                        ' whatever values they last held.
                        If Not IsDBNull(lrow.Item("TDate")) Then
                            liDays = DateDiff(DateInterval.Day, lrow.Item("TDate"), Now)
                            ' DateDiff by month counts calendar month boundaries crossed, not
                            ' whole elapsed months. For example, Jan 31 to Feb 1 counts as 1.
                            liMonths = DateDiff(DateInterval.Month, lrow.Item("TDate"), Now)
                            liYears = DateDiff(DateInterval.Year, lrow.Item("TDate"), Now)
                        End If

                        ' Each frequency case either skips the project because the period has not
                        ' passed, or multiplies the per-period amount when several periods have
                        ' gone unbilled. Between those thresholds, one period's amount is kept.
                        Select Case lsFreq

                            Case "Weekly"
                                ' Fewer than 7 days since the last invoice means not due. From 7
                                ' to 14 days, one period is billed.
                                If liDays < 7 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liDays > 14 Then
                                    ' More than 14 days bills whole weeks elapsed. For example, 22
                                    ' days gives Int(22/7) = 3 periods, so 3 × 100 = 300.
                                    fs_AmtNextDue(liRow) = Int(liDays / 7) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            Case "Biweekly"
                                If liDays < 14 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liDays > 28 Then
                                    fs_AmtNextDue(liRow) = Int(liDays / 14) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            Case "Semimonthly"
                                ' Semimonthly is due after 15 days. Once a month boundary has been
                                ' crossed, it bills two periods per month counted. For example, 2
                                ' months gives 4 × the amount.
                                If liDays < 15 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liMonths >= 1 Then
                                    fs_AmtNextDue(liRow) = Int(liMonths * 2) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            Case "Monthly"
                                ' Monthly needs at least one month boundary crossed. With 2 or
                                ' more it bills one period per month counted. For example, 3
                                ' months gives 3 × the amount.
                                If liMonths < 1 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liMonths >= 2 Then
                                    fs_AmtNextDue(liRow) = Int(liMonths) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            Case "Bimonthly"
                                If liMonths < 2 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liMonths >= 4 Then
                                    ' The longer frequencies follow the same pattern. They bill
                                    ' Int(months / period length) periods once two full periods
                                    ' have passed. For example, 7 months quarterly gives Int(7/3)
                                    ' = 2 periods.
                                    fs_AmtNextDue(liRow) = Int(liMonths / 2) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            Case "Quarterly"
                                If liMonths < 3 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liMonths >= 6 Then
                                    fs_AmtNextDue(liRow) = Int(liMonths / 3) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            Case "Semi-Annually"
                                If liMonths < 6 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liMonths >= 12 Then
                                    fs_AmtNextDue(liRow) = Int(liMonths / 6) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            Case "Annually"
                                If liMonths < 12 Then
                                    lblnSkip = True
                                    GoTo NextRecord
                                ElseIf liMonths >= 24 Then
                                    fs_AmtNextDue(liRow) = Int(liMonths / 12) * CType(fs_AmtNextDue(liRow), Decimal)
                                End If

                            ' A frequency text not listed above is treated as not due, and the
                            ' project is skipped.
                            Case Else
                                lblnSkip = True
                                GoTo NextRecord

                        End Select

                    Next
                End If

                Try

                    ' Billing schedule rules are read only for projects included through
                    ' SelectionFlag or AlwaysInBR. The three recurring types keep the recurring
                    ' amount worked out above.
                    If fs_ConType(liRow) <> "Recurring" And fs_ConType(liRow) <> "Recurring With Cap" And fs_ConType(liRow) <> "Recurring + Expense" Then

                        'get rules FOR PROJECT
                        lsTransquery = "SELECT BSDCounter, BSDAmount, BSDInclExp, BSDRetainerAppliedAmt,BSShowNotesonInv, BSDNotes, calc_BSDNetBill "
                        lsTransquery = lsTransquery & "FROM BillingScheduleDetail "
                        ' Only schedule steps not yet linked to a transaction are read, ordered by
                        ' bill number. The first row returned is therefore the next step to bill.
                        lsTransquery = lsTransquery & "WHERE (ProjectID = '" & Replace(fs_ProjID(liRow), "'", "''") & "') "
                        lsTransquery = lsTransquery & "AND (TransactionID IS NULL) "
                        lsTransquery = lsTransquery & "ORDER BY BSDBillNum;"

                        'HERE WE ARE ASSIGNING THE NEXT DUE AMT, BUT NOT TAKING CARE OF LINE ITEMS

                        Dim ldtBS As New DataTable

                        ldtBS = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsTransquery, 1, 10, Session("MaximumRecords"), True)
                        If Not ldtBS Is Nothing Then

                            If ldtBS.Rows.Count > 0 Then

                                ' A found step marks the slot as rule-driven and scheduled. The
                                ' amount due then comes from the step, not from the recurring
                                ' amount.
                                fs_HasRules(liRow) = -1
                                fs_BillSched(liRow) = True
                                ' A blank retainer-applied amount or net bill on the step is read
                                ' as 0.
                                ldblNextDueWOUD = Convert.ToDecimal(IIf(ldtBS.Rows(0).Item("BSDRetainerAppliedAmt") & "" = "", "0", ldtBS.Rows(0).Item("BSDRetainerAppliedAmt") & ""))
                                ldblNextDueWithRule = Convert.ToDecimal(IIf(ldtBS.Rows(0).Item("calc_BSDNetBill") & "" = "", "0", ldtBS.Rows(0).Item("calc_BSDNetBill") & ""))

                                ' When the step wants more retainer than the project and client
                                ' have available combined, only what is available is applied, and
                                ' the shortfall is added back to the amount due.
                                If ldblNextDueWOUD > Convert.ToDecimal(fs_RetAvail(liRow)) + Convert.ToDecimal(fs_ClientRetAvail(liRow)) Then
                                    fs_Retainer(liRow) = (Convert.ToDecimal(fs_RetAvail(liRow)) + Convert.ToDecimal(fs_ClientRetAvail(liRow))).ToString
                                    ' For example, a step applying 500 with 200 project and 100
                                    ' client retainer available applies 300. A net bill of 1000
                                    ' then becomes 1000 + (500 − 300) = 1200 due.
                                    fs_AmtNextDue(liRow) = (ldblNextDueWithRule + (ldblNextDueWOUD - Convert.ToDecimal(fs_Retainer(liRow)))).ToString
                                Else
                                    fs_Retainer(liRow) = (ldblNextDueWOUD).ToString
                                    fs_AmtNextDue(liRow) = (ldblNextDueWithRule).ToString
                                End If

                                ' The step's counter is stored so the later billing can tie the
                                ' invoice back to this schedule row.
                                fs_BSDCounter(liRow) = ldtBS.Rows(0).Item("BSDCounter")

                                If Not IsDBNull(ldtBS.Rows(0).Item("BSShowNotesonInv")) Then
                                    ' Step notes become the invoice memo only when the step's
                                    ' show-notes flag is -1.
                                    If ldtBS.Rows(0).Item("BSShowNotesonInv") = -1 Then
                                        fs_Memo(liRow) = "" & ldtBS.Rows(0).Item("BSDNotes")
                                    End If

                                End If

                            End If
                        End If

                    End If
                Catch ex As Exception
                    Throw
                End Try
' Selected projects that failed the due-period check re-enter here from NextRecord. That path also
' bypasses the schedule rule lookup above.
AddRecord:
                lblnSkip = False

                If fs_ConType(liRow) = "Recurring With Cap" Then
                    ' A capped recurring project never bills past its contract amount. For
                    ' example, a cap of 10000 with 9500 billed and 1000 due reduces the amount due
                    ' to 500.
                    If CType(fs_AmtNextDue(liRow), Decimal) + CType(fs_AmtBilled(liRow), Decimal) > CType(fs_ConAmt(liRow), Decimal) Then
                        fs_AmtNextDue(liRow) = CType(fs_ConAmt(liRow), Decimal) - CType(fs_AmtBilled(liRow), Decimal)
                    End If
                End If

                ' The pre-tax amount due becomes the service amount that the main tax below is
                ' charged on.
                fs_ServiceAmt(liRow) = fs_AmtNextDue(liRow)



                ' The service and expense tax amounts, and the expense amount, were all set to "0"
                ' for this slot above. So the service base equals the amount due here and the
                ' expense base is 0.
                ldblNextDue = CType(fs_ServiceAmt(liRow), Decimal) + CType(fs_ServiceTaxAmt(liRow), Decimal)
                ldblDESBillAmt = CType(fs_ExpAmt(liRow), Decimal) + CType(fs_ExpTaxAmt(liRow), Decimal)

                ' Main service tax is a percentage of the service base. For example, 8.25% of 1000
                ' gives 82.5. Results go through Double and are stored as text.
                lsMsg = CDec(CDbl(fs_MainServiceTax(liRow)) / 100 * CDbl(ldblNextDue))
                lsMessage = CDec(CDbl(fs_MainExpenseTax(liRow)) / 100 * CDbl(ldblDESBillAmt))

                ' A tax smaller than one cent in either direction is dropped to 0.
                If Abs(CDec(lsMsg)) < 0.01 Then lsMsg = "0"
                If Abs(CDec(lsMessage)) < 0.01 Then lsMessage = "0"

                ' The tax is rounded by formatting as currency to the configured number of decimal
                ' places, then parsing the text back. Both steps use the current culture, so the
                ' round trip stays consistent.
                lsMsg = Double.Parse(FormatCurrency(lsMsg, gs_DecimalPlacesForAmounts), Globalization.NumberStyles.Currency)
                lsMessage = Double.Parse(FormatCurrency(lsMessage, gs_DecimalPlacesForAmounts), Globalization.NumberStyles.Currency)

                'ASSIGN TAX AMOUNTS
                fs_AmtNextDue(liRow) = CType(fs_AmtNextDue(liRow), Decimal) + CType(lsMsg, Decimal) + CType(lsMessage, Decimal)
                ' The same rounded tax amounts are stored per slot, separate from the total due
                ' that now includes them.
                fs_MainServiceTaxAmt(liRow) = Double.Parse(FormatCurrency(lsMsg, gs_DecimalPlacesForAmounts), Globalization.NumberStyles.Currency)
                fs_MainExpenseTaxAmt(liRow) = Double.Parse(FormatCurrency(lsMessage, gs_DecimalPlacesForAmounts), Globalization.NumberStyles.Currency)

                ' The project's maximum retainage is read before fp_calculateRetainage runs for
                ' this slot.
                lsTransquery = "SELECT MaxRetainageAmt FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(liRow), "'", "''") & "'"
                fs_MaxRetainageAmt(liRow) = gf_ExecuteQueryScalar(lsTransquery, Session("cnGlobal"))

                fp_calculateRetainage(liRow)

                ' The slot's two main tax amounts and its amount due are passed to
                ' subApplyTaxCeiling together, after taxes and retainage have been set.
                subApplyTaxCeiling(fs_MainServiceTaxAmt(liRow), fs_MainExpenseTaxAmt(liRow), fs_AmtNextDue(liRow))

                ' The fully prepared slot is handed to fp_AddData only at this point. Projects
                ' skipped earlier never reach it.
                fp_AddData(liRow, True)

NextRecord:
                ' A project skipped for not being due is still added when its SelectionFlag is -1.
                ' lblnSkip is reset first, so the jump back happens only once per project.
                If liGRID = -1 And lblnSkip Then
                    lblnSkip = False
                    GoTo AddRecord
                End If
            Next

            liLast = 1

            ' Group numbers are assigned only when fi_Rows is above 1, starting from 1.
            If fi_Rows > 1 Then
                'establish numbering for groups
                For liRow = 0 To fi_Rows - 1

                    ' Each slot without a group starts a new group. Later slots with the same
                    ' client and the same non-blank parent project join it. For example, slots 0
                    ' and 2 sharing client and parent get group 1, while slot 1 gets group 2.
                    If fs_Grp(liRow) = "" Then
                        fs_Grp(liRow) = liLast

                        For liRow2 = liRow + 1 To fi_Rows - 1
                            If fs_ClientID(liRow2) = fs_ClientID(liRow) Then

                                ' A blank parent never matches. Slots with no parent project
                                ' therefore each get a group of their own.
                                If fs_ParentProject(liRow2).Trim <> "" Then
                                    If (fs_ParentProject(liRow2) = fs_ParentProject(liRow)) Then
                                        fs_Grp(liRow2) = liLast
                                    End If
                                End If

                            End If
                        Next

                        liLast = liLast + 1
                    End If
                Next

                For liRow = 0 To fi_Rows - 1
                    ' Only slots whose project allows joint invoicing keep their group number. It
                    ' is written to the grid row's G column. Other slots have the number cleared.
                    If fs_ProjJointFlag(liRow) = False Then
                        'MODIFY ARRAY
                        fs_Grp(liRow) = ""
                    Else
                        With f_dtBillingReview.Rows(liRow)
                            .BeginEdit()
                            .Item("G") = fs_Grp(liRow)
                            .EndEdit()
                        End With
                        'modify datagrid table
                    End If
                Next

            End If

            ' Exit Sub still runs the Finally block below.
            Exit Sub

        Catch ex As Exception
            Throw
        Finally

            ' A reader left open because an exception was thrown mid-read is closed here, before
            ' the command and adapter are disposed.
            If Not ldrAct Is Nothing AndAlso Not ldrAct.IsClosed Then
                ldrAct.Close()
            End If
            lds.Dispose()
            If Not ladpt Is Nothing Then
                ladpt.Dispose()
            End If
            lcmd.Dispose()
            lblnSkip = False

        End Try


    End Sub


#End Region

End Class
