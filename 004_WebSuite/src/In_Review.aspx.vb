' Turns the page's filter controls into one shared SQL WHERE fragment, which feeds a capped count
' query and then a grouped query that returns one row per invoice. Each grouped row becomes a row
' of the DataTable kept in Session("dtIR"), with balance, late fee, template choices, due date and
' days overdue worked out along the way. The grid is then bound to that table. When void invoices
' are requested, the same SQL is rerun against TransactionArchive, and those rows are appended and
' flagged as void. Several session values are one-shot inputs that are cleared once used, and
' every runtime error goes to a single handler that rebinds the grid and shows an alert.
Imports System.Data.OleDb
Imports System.Text
Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' A True argument forces the archive pass. Requires Session("dtIR") to hold a DataTable with
    ''' the column positions and names used below, and Session("cnGlobal") to hold an open OleDb
    ''' connection, because the main reader is executed on it directly.
    ''' </summary>
    Private Sub fp_RetrieveInvoices(Optional ByVal lb_RetriveVoid As Boolean = False)

        ' The memorize controls are hidden at the start of every retrieval, and nothing in this
        ' method shows them again.
        cmdMemorize.Visible = False : lnkMemorize.Visible = False
        ' Set before anything that can throw, so a bad date, a list entry without its separator or
        ' a failing query all end in Errorhandler rather than as an unhandled page error.
        On Error GoTo Errorhandler

        Dim cnInvHeader As OleDbCommand = Nothing
        Dim daInvHeader As OleDbDataAdapter
        Dim drNewRow As DataRow, drInvHeader As OleDbDataReader, dsInvHeader As DataSet
        Dim lb_Void As Boolean, li_RowCounter As Integer
        Dim ls_SQL As String = "", ls_WhereClause As String = String.Empty, ls_TableName As String = "TransactionTable"
        Dim LSI As Integer, ls_temp As String, lsb_Temp As StringBuilder
        Dim idxRecord As Integer
        Dim ldt_InvDate As Date

        cnInvHeader = Nothing : drInvHeader = Nothing : LSI = 0
        Session("IR_ContractType") = Nothing
        Session("IR_TransID") = Nothing


        ' A True argument always wins, and False defers to the check box. Callers can therefore
        ' force the archive pass but cannot suppress it when the box is ticked.
        If lb_RetriveVoid = False Then lb_RetriveVoid = chkShowVoidInvoices.Checked

        ' The send-bill flag separates the two states: 'Y' selects unprinted and 'B' selects
        ' printed. With both boxes ticked, or both cleared, no print filter is added and every
        ' invoice qualifies.
        If chkUnprinted.Checked = True And chkPrinted.Checked = False Then
            ' Display only the unprinted Invoices
            ls_WhereClause = "(" & ls_TableName & ".TransactionInvSendBillFlag = 'Y') "
        End If

        If chkUnprinted.Checked = False And chkPrinted.Checked = True Then
            ' Display only the Printed Invoices
            ls_WhereClause = "(" & ls_TableName & ".TransactionInvSendBillFlag = 'B') "
        End If

        '*********************************************
        'Filtering Project Manager
        If chkPM.Checked = True Then
            ' The ID is the text before the "|." separator. It is quoted, inner single quotes are
            ' doubled and a comma follows, so an entry "AB'C|.rest" gives 'AB''C',. An entry
            ' without the separator makes IndexOf return -1, Substring throws, and control passes
            ' to Errorhandler.
            lsb_Temp = New StringBuilder
            For LSI = 0 To getEmplyeeIds.Length - 1
                ls_temp = getEmplyeeIds(LSI).ToString()
                lsb_Temp.Append("'" & ls_temp.Substring(0, ls_temp.IndexOf("|.")).Replace("'", "''") & "',")
            Next
            ls_temp = lsb_Temp.ToString
            ' The clause is added only when at least one ID was collected, so an empty selection
            ' means no employee filter rather than an empty IN list.
            If ls_temp.Length > 0 Then
                If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                ls_WhereClause = ls_WhereClause & "(Project.EmployeeID IN ( "
                ls_WhereClause = ls_WhereClause & ls_temp
                ' Dropping the last character of the whole clause removes the comma after the
                ' final ID before both parentheses close, so "IN ( 'E1','E2'," becomes "IN (
                ' 'E1','E2'))".
                ls_WhereClause = ls_WhereClause.Substring(0, ls_WhereClause.Length - 1) & ")) "
            End If
        End If
        '*********************************************

        '*********************************************
        'Filtering Project 
        If chkProj.Checked = True Then
            ' Project IDs use the same extraction, quoting and trailing-comma trim as the employee
            ' filter.
            lsb_Temp = New StringBuilder
            For LSI = 0 To getProjectIds.Length - 1
                ls_temp = getProjectIds(LSI).ToString()
                lsb_Temp.Append("'" & ls_temp.Substring(0, ls_temp.IndexOf("|.")).Replace("'", "''") & "',")

            Next
            ls_temp = lsb_Temp.ToString
            If ls_temp.Trim.Length > 0 Then
                If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                ls_WhereClause = ls_WhereClause & "(Project.ProjectID IN ("
                ls_WhereClause = ls_WhereClause & ls_temp
                ls_WhereClause = ls_WhereClause.Substring(0, ls_WhereClause.Length - 1) & ")) "
            End If
        End If
        '*********************************************

        '*********************************************
        'Filtering Project Groups...
        If chkPG.Checked = True Then
            ' Only selected list items count, and their separator is "|. " with a trailing space.
            ' Group IDs are matched through ProjectGroupDetail, so projects in any chosen group
            ' qualify.
            lsb_Temp = New StringBuilder
            For LSI = 0 To lbPG.Items.Count - 1
                If lbPG.Items(LSI).Selected = True Then
                    ls_temp = lbPG.Items(LSI).Text
                    lsb_Temp.Append("'" & ls_temp.Substring(0, ls_temp.IndexOf("|. ")).Replace("'", "''") & "',")
                End If
            Next
            ls_temp = lsb_Temp.ToString
            If ls_temp.Length > 0 Then
                If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                ls_WhereClause = ls_WhereClause & " (Project.ProjectID IN (SELECT ProjectGroupDetail.ProjectID FROM ProjectGroupDetail "
                ls_WhereClause = ls_WhereClause & " WHERE ProjectGroupDetail.PGID "
                ls_WhereClause = ls_WhereClause & " IN ("
                ls_WhereClause = ls_WhereClause & ls_temp
                ' Removes the trailing comma, then closes the IN list, the subquery and the outer
                ' group, which is why three parentheses follow.
                ls_WhereClause = ls_WhereClause.Substring(0, ls_WhereClause.Length - 1) & "))) "
            End If
        End If
        '*********************************************


        '*********************************************
        'Filtering Client 
        If chkClient.Checked = True Then
            ' Client IDs use the same text-before-"|." extraction, quote doubling and
            ' trailing-comma trim as the project filters.
            lsb_Temp = New StringBuilder
            For LSI = 0 To getClientIds.Length - 1
                ls_temp = getClientIds(LSI).ToString()
                lsb_Temp.Append("'" & ls_temp.Substring(0, ls_temp.IndexOf("|.")).Replace("'", "''") & "',")
            Next
            ls_temp = lsb_Temp.ToString
            If ls_temp.Length > 0 Then
                If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                ls_WhereClause = ls_WhereClause & "(Project.ClientID IN ("
                ls_WhereClause = ls_WhereClause & ls_temp
                ls_WhereClause = ls_WhereClause.Substring(0, ls_WhereClause.Length - 1) & ")) "
            End If
        End If
        '*********************************************


        '*********************************************
        'Filtering Client Groups...
        If chkCG.Checked = True Then
            ' Client groups mirror project groups: only selected items count, the separator is "|.
            ' ", and the subquery on ClientGroupDetail matches on CGID.
            lsb_Temp = New StringBuilder
            For LSI = 0 To lbCG.Items.Count - 1
                If lbCG.Items(LSI).Selected = True Then
                    ls_temp = lbCG.Items(LSI).Text
                    lsb_Temp.Append("'" & ls_temp.Substring(0, ls_temp.IndexOf("|. ")).Replace("'", "''") & "',")
                End If
            Next
            ls_temp = lsb_Temp.ToString
            If ls_temp.Length > 0 Then
                If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                ls_WhereClause = ls_WhereClause & " (Project.ClientID IN (SELECT ClientGroupDetail.ClientID FROM ClientGroupDetail "
                ls_WhereClause = ls_WhereClause & " WHERE ClientGroupDetail.CGID "
                ls_WhereClause = ls_WhereClause & " IN ("
                ls_WhereClause = ls_WhereClause & ls_temp
                ls_WhereClause = ls_WhereClause.Substring(0, ls_WhereClause.Length - 1) & "))) "
            End If
        End If
        '*********************************************


        '*********************************************
        'Filtering Invoice Date
        If chkDated.Checked = True Then
            Dim ldt_Temp As String

            ' Both texts go through CDate below, so empty or unparsable text raises an error that
            ' lands in Errorhandler.
            ldt_Temp = txtDateFrom.Text

            Dim ldt_Temp2 As String
            ldt_Temp2 = txtDateTo.Text

            If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
            ls_WhereClause = ls_WhereClause & "(" & ls_TableName & ".InvoiceDate "

            ' The range covers whole days by pinning the start to 00:00:00 and the end to
            ' 23:59:59, so From 1 March and To 3 March spans all three days. The SQL provider gets
            ' quoted literals, and any other provider gets #-delimited literals.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_WhereClause = ls_WhereClause & "BETWEEN '" & MakeUSDATE(CDate(ldt_Temp), False) : ls_WhereClause = ls_WhereClause & " 00:00:00' AND '" & MakeUSDATE(CDate(ldt_Temp2), False) & " 23:59:59') "
            Else
                ls_WhereClause = ls_WhereClause & "BETWEEN #" & MakeUSDATE(CDate(ldt_Temp), False) : ls_WhereClause = ls_WhereClause & " 00:00:00# AND #" & MakeUSDATE(CDate(ldt_Temp2), False) & " 23:59:59#) "
            End If
        End If
        '*********************************************

        If chkInv.Checked = True Then
            ' When a submitted invoice is being shown, the single invoice number in session
            ' replaces the list-box selection. It is then blanked, so it applies to one retrieval
            ' only.
            If Session("ShowSubmitted") = True Then
                If Session("ShowSubmittedInvNum") <> "" Then
                    If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                    ls_WhereClause = ls_WhereClause + ("(" & ls_TableName & ".TransactionInvNum = '" & Replace(CStr(Session("ShowSubmittedInvNum")), "'", "''") & "') ")
                    Session("ShowSubmittedInvNum") = ""
                End If
            Else
                lsb_Temp = New StringBuilder
                ' Selected invoice numbers are used as whole text, with no separator parsing; only
                ' the single quotes are doubled.
                For LSI = 0 To lbInvNo.Items.Count - 1
                    If lbInvNo.Items(LSI).Selected = True Then
                        ls_temp = lbInvNo.Items(LSI).Text
                        lsb_Temp.Append("'" & ls_temp.Replace("'", "''") & "',")
                    End If
                Next
                ls_temp = lsb_Temp.ToString
                If ls_temp.Length > 0 Then
                    If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "

                    ls_WhereClause = ls_WhereClause & "(" & ls_TableName & ".TransactionInvNum IN ("
                    ls_WhereClause = ls_WhereClause & ls_temp
                    ls_WhereClause = ls_WhereClause.Substring(0, ls_WhereClause.Length - 1) & "))"
                End If
            End If
        End If

        ' One of the two draft clauses is always appended, and so is one of the two late-fee
        ' clauses below, so from here on the WHERE fragment is never empty. Draft mode also
        ' disables the late-fee link and records the mode in Session("IsDraftInvs").
        If chkDraftInv.Checked = True Then
            lnkCalLateFee.Enabled = False
            Session("IsDraftInvs") = True
            If ls_WhereClause <> "" Then ls_WhereClause = ls_WhereClause & " AND "
            ls_WhereClause = ls_WhereClause & "(" & ls_TableName & ".IsDraft = -1 ) "
        Else
            lnkCalLateFee.Enabled = CBool(Session("AllowCreateLateFeeInvoices_IR"))
            Session("IsDraftInvs") = False
            If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
            ' Non-draft covers both 0 and Null, so rows whose flag was never set count as
            ' non-draft.
            ls_WhereClause = ls_WhereClause & "(" & ls_TableName & ".IsDraft = 0 OR " & ls_TableName & ".IsDraft Is Null) "
        End If

        If chkShowLateFeeInv.Checked = True Then
            If ls_WhereClause <> "" Then ls_WhereClause = ls_WhereClause & " AND "
            ' The literal TransactionTable name is used here instead of ls_TableName. The archive
            ' pass still reads the archive because the finished SQL is rewritten by text
            ' replacement.
            ls_WhereClause = ls_WhereClause & "(TransactionTable.IsLateFeeInvoice = -1 ) "
        Else
            If ls_WhereClause <> "" Then ls_WhereClause = ls_WhereClause & " AND "
            ls_WhereClause = ls_WhereClause & "(TransactionTable.IsLateFeeInvoice = 0 OR TransactionTable.IsLateFeeInvoice Is Null) "
        End If

        ' Submitted mode is one-shot: both session keys are reset at the end of this block. For
        ' non-supervisors, the text in Session("ApprovedBy") is appended as-is, so it must already
        ' be a complete SQL condition.
        If Session("ShowSubmitted") = True Then
            If Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
                If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                ls_WhereClause = ls_WhereClause + Session("ApprovedBy")
            End If
            ' Session("ShowSubmittedEmpID") must not be Nothing here, because ToString is called
            ' on it before the length test.
            If Not Session("ShowSubmittedEmpID").ToString.Length = 0 Then
                If Not ls_WhereClause = "" Then ls_WhereClause = ls_WhereClause & " AND "
                ls_WhereClause = ls_WhereClause & " (TransactionTable.SubmittedBy = '" & Session("ShowSubmittedEmpID").ToString().Replace("'", "''") & "') "
            End If
            Session("ShowSubmittedEmpID") = ""
            Session("ShowSubmitted") = False
        End If

        '--------------------------------------------------------------------------------------
        ls_SQL = "SELECT " & ls_TableName & ".TransactionInvNum "
        ' The count pass selects only grouped invoice numbers. The right join from Payment keeps
        ' transactions that have no payment.
        ls_SQL = ls_SQL & "FROM Project INNER JOIN (Payment RIGHT JOIN " & ls_TableName
        ls_SQL = ls_SQL & " ON Payment.PayID = " & ls_TableName & ".PayID) "
        ls_SQL = ls_SQL & "ON Project.ProjectID = " & ls_TableName & ".ProjectID "
        ' The parenthesis opened after WHERE is closed by the ")" that follows <>'0' below. The
        ' result therefore reads WHERE (filters AND (T.TransactionInvNum)<>'0'), plus the optional
        ' employee condition.
        ls_SQL = ls_SQL & "WHERE (" & ls_WhereClause & " "

        If ls_WhereClause <> "" Then ls_SQL = ls_SQL & " AND "

        ' Without the all-employee permission, a user only sees invoices whose transaction
        ' EmployeeID equals their own user ID.
        If Session("AllowRUDAllEmpData_IR") = False Then
            ls_SQL = ls_SQL & "(" & ls_TableName & ".TransactionInvNum)<>'0') AND (" & ls_TableName & ".EmployeeID ='" & Replace(CStr(Session("gs_Userid")), "'", "''") & "') "
        Else
            ls_SQL = ls_SQL & "(" & ls_TableName & ".TransactionInvNum)<>'0') "
        End If


        ls_SQL = ls_SQL & "GROUP BY " & ls_TableName & ".TransactionInvNum "
        ls_SQL = ls_SQL & "ORDER BY " & ls_TableName & ".TransactionInvNum DESC; "

        ' Fill the dataset for the Invoices
        daInvHeader = New OleDbDataAdapter(ls_SQL, Session("gs_Connectstring").ToString())
        dsInvHeader = New DataSet()
        ' Reads at most 5001 rows from the first record. The adapter opens and closes its own
        ' connection from the connection string, unlike the main query, which uses the session
        ' connection.
        daInvHeader.Fill(dsInvHeader, 0, 5001, "Temp")
        daInvHeader.Dispose()

        ' fi_Rows is capped at 2000 to match the per-pass read limit in the loop below. For
        ' example, 3500 groups set fi_Rows to 2000 and show the alert once.
        fi_Rows = dsInvHeader.Tables("Temp").Rows.Count
        If fi_Rows > 2000 Then
            Dim ls_MSG1 As String
            ls_MSG1 = "There are over ten thousand invoices. " + Session("gs_MyProductName") + " will display the\n"
            ls_MSG1 = ls_MSG1 + "first 2000. Please use filters to narrow down your query results."
            fi_Rows = 2000
            ' The \n is a literal backslash-n in the VB string and becomes a line break inside the
            ' JavaScript alert. The message, including the product name from session, sits inside
            ' a single-quoted JavaScript string, so it must contain no single quote.
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('" & ls_MSG1 & "'); </script>")

        End If

        '-------------------------------------------------------------------------------------

        ls_SQL = "SELECT " & ls_TableName & ".TransactionInvNum, Min(" & ls_TableName & ".InvoiceDate) AS cTransactionDate, "
        ' One output row per invoice number. Values that are the same on every line of an invoice
        ' are picked with Max or Min, and money columns are summed.
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".ApprovalStatus) AS cApprovalStatus,Max(" & ls_TableName & ".SubmittedBy) AS cSubmittedBy,"
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".ApprovedBy) AS cApprovedBy,  "
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".LastPrintedOn) AS cLastPrintedOn, "
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".LastEmailedOn) AS cLastEmailedOn, "
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".ReferenceNum) AS cReferenceNum, "
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".RFNumber) AS cRFNumber, "
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".ProjectID) AS cProjectID, "
        ls_SQL = ls_SQL & "Max(Project.ProjectName) AS "

        ' On the SQL provider the transaction ID is converted to text before Max, while other
        ' providers take Max of the column directly. Both branches emit the same aliases, so the
        ' reading loop needs no provider check.
        If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
            ls_SQL = ls_SQL & "cProjectName, "            ' for SQL
            ls_SQL = ls_SQL & "Sum(" & ls_TableName & ".TransactionInvBillAmt) AS cNetAmount, "
            ls_SQL = ls_SQL & "Max(CONVERT(VARCHAR(40)," & ls_TableName & ".TransactionID)) AS cTransactionID, "
        Else
            ls_SQL = ls_SQL & "cProjectName, "               ' for Access
            ls_SQL = ls_SQL & "Sum(" & ls_TableName & ".TransactionInvBillAmt) AS cNetAmount, "
            ls_SQL = ls_SQL & "Max(" & ls_TableName & ".TransactionID) AS cTransactionID, "
        End If
        ls_SQL = ls_SQL & " Min(" & ls_TableName & ".TransactionInvSendBillFlag) AS cTransactionInvSendBillFlag, "
        ls_SQL = ls_SQL & "Min(" & ls_TableName & ".QBLinkID) AS cQBLinkID, "


        ls_SQL = ls_SQL & " Max(" & ls_TableName & ".TransactionInvBillAmt) as cMaxAmt, "
        ls_SQL = ls_SQL & "Max(" & ls_TableName & ".EmployeeID) as cMaxEmpID,"
        ls_SQL = ls_SQL & "Min(" & ls_TableName & ".TransactionJointInv) AS cTransactionJointInv,"
        ls_SQL = ls_SQL & "MAX(" & ls_TableName & ".LateFeeAmt) AS cTransactionLateFeeAmt, "
        ls_SQL = ls_SQL & "Sum(" & ls_TableName & ".TransactionPayLateFeeRecd) as cTransactionLateFeeRecd, "
        ls_SQL = ls_SQL & "Sum(" & ls_TableName & ".TransactionPayAmtApplied) "
        ls_SQL = ls_SQL & "AS TotPaid, "

        ls_SQL = ls_SQL & " Max(Project.ProjectInvoiceType) AS cProjectInvoiceType, Max(Project.ProjectMIType) "
        ls_SQL = ls_SQL & "AS cProjectMIType, Max(Project.ProjectInvoiceFile) AS cProjectInvoiceFile, Max(Project.ProjectMIFile) "
        ls_SQL = ls_SQL & "AS cProjectMIFile, Max(Project.ProjectStatementType) AS cProjectStatementType, "
        ls_SQL = ls_SQL & "Max(Project.ProjectStatementFile) AS cProjectStatementFile, Max(Project.ProjectIRateDays) as cProjectIRateDays, "
        ls_SQL = ls_SQL & "Max(Project.ProjectIRate) as cProjectIRate, Max(Project.ProjectConType) as cProjectConType, "
        ls_SQL = ls_SQL & "Min(" & ls_TableName & ".TransactionManInv) as cTransactionManInv,  Max(Project.ProjectJointInvType) AS cProjectJointInvType, "
        ls_SQL = ls_SQL & "Max(Project.ProjectJointInvFile) AS cProjectJointInvFile, Min(Project.Email_Invoice) as cEmail_Invoice, Max(Project.ClientID) as cClientID, "

        ' cAmount is services plus expenses. If either Sum is Null the total is Null, and the loop
        ' then stores 0.
        ls_SQL = ls_SQL & "(Sum(" & ls_TableName & ".ServiceAmt) + Sum(" & ls_TableName & ".ExpAmt)) AS cAmount, "
        ls_SQL = ls_SQL & "Sum(" & ls_TableName & ".ServiceAmt) AS cServiceAmt , Sum(" & ls_TableName & ".ExpAmt) AS cExpAmt, "
        ls_SQL = ls_SQL & "Max(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount, "

        ls_SQL = ls_SQL & "Sum(" & ls_TableName & ".MainServiceTaxAmt) AS cMST, Sum(" & ls_TableName & ".MainExpenseTaxAmt) AS cMET, "
        ls_SQL = ls_SQL & "(Sum(" & ls_TableName & ".MainServiceTaxAmt)+Sum(" & ls_TableName & ".MainExpenseTaxAmt)) AS cTotalTax, MAX(Project.EmployeeID) AS ProjectManager,  "
        ls_SQL = ls_SQL & "SUM(TransactionTable.RetainageAmount) AS cRetainageAmount, SUM(TransactionTable.RetainagePayAmt) AS cRetainagePayAmt, SUM(TransactionTable.FixedFee) AS cFixedFee, MAX(IsDraft) AS cIsDraft,  "
        ls_SQL = ls_SQL & "MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice, "
        ls_SQL = ls_SQL & "MAX(TransactionTable.ProjectPO) AS cProjectPO "

        'Apply the Employee Control unless it is skipped
        If Session("giIR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            'Make New JOIN to reflect NEW INVOICE REVIEW CONTROL (Chk Mark)
            ls_SQL = ls_SQL + " FROM EmployeeControl  "
            ' Employee control keeps only projects listed in EmployeeControl with ControlType 1
            ' for this user. It applies unless it is skipped, security is off, or the user is
            ' SUPERVISOR. The count query has no such join, so fi_Rows can exceed the rows
            ' actually listed.
            ls_SQL = ls_SQL + " INNER JOIN (Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) "
            ls_SQL = ls_SQL + " ON Project.ProjectID = TransactionTable.ProjectID ) ON EmployeeControl.ControlID = Project.ProjectID "
            ' The user ID is quote-escaped. The WHERE parenthesis opened here is closed by the
            ' TransactionInvNum condition below, as in the count query.
            ls_SQL = ls_SQL + " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & " AND (" & ls_WhereClause & " "
            If Not ls_WhereClause = "" Then ls_SQL = ls_SQL + " AND "
        Else
            ' Without employee control, the FROM and WHERE are the same as in the count query.
            ls_SQL = ls_SQL & "FROM Project INNER JOIN (Payment RIGHT JOIN " & ls_TableName
            ls_SQL = ls_SQL & " ON Payment.PayID = " & ls_TableName & ".PayID) "
            ls_SQL = ls_SQL & "ON Project.ProjectID = " & ls_TableName & ".ProjectID "
            ls_SQL = ls_SQL & "WHERE (" & ls_WhereClause & " "
            If Not ls_WhereClause = "" Then ls_SQL = ls_SQL + " AND "
        End If

        If Session("AllowRUDAllEmpData_IR") = False Then
            ls_SQL = ls_SQL & "(" & ls_TableName & ".TransactionInvNum)<>'0') AND (" & ls_TableName & ".EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
        Else
            ls_SQL = ls_SQL & "(" & ls_TableName & ".TransactionInvNum)<>'0') "
        End If


        ' Grouping by invoice number is what collapses many transaction lines into one row per
        ' invoice.
        ls_SQL = ls_SQL & " GROUP BY " & ls_TableName & ".TransactionInvNum "
        ls_SQL = ls_SQL & " ORDER BY " & ls_TableName & ".TransactionInvNum DESC; "

        dtIR = Session("dtIR")
        ' Rows are cleared once, before the loop, so a second (archive) pass appends its rows
        ' after the live ones instead of replacing them.
        dtIR.Rows.Clear()
        Do

            ' The counter restarts on each pass, so the live pass and the archive pass can each
            ' contribute up to 2000 rows.
            li_RowCounter = 0
            cnInvHeader = New OleDbCommand(ls_SQL, Session("cnGlobal"))
            drInvHeader = cnInvHeader.ExecuteReader()
            While drInvHeader.Read()
                li_RowCounter = li_RowCounter + 1
                ' Every row read is counted, including rows later dropped by the balance filters,
                ' so at most 2000 reader rows are examined per pass.
                If li_RowCounter > 2000 Then Exit While
                drNewRow = dtIR.NewRow()

                ' idxRecord starts at 0 and keeps counting across both passes and across dropped
                ' rows, so Row values are unique but may have gaps.
                drNewRow("Row") = idxRecord
                idxRecord = idxRecord + 1
                drNewRow(0) = "-1"
                drNewRow(1) = "0"

                drNewRow(6) = drInvHeader("cNetAmount")
                If IsDBNull(drNewRow(6)) Then drNewRow(6) = 0
                drNewRow(12) = drInvHeader("TotPaid") : If IsDBNull(drNewRow(12)) Then drNewRow(12) = 0
                ' Balance is net billed minus paid. For example, 1500.00 billed and 1499.995 paid
                ' gives 0.005, which the next step sets to 0, so remainders under a cent count as
                ' settled.
                drNewRow(13) = CDbl(drNewRow(6)) - CDbl(drNewRow(12)) : If IsDBNull(drNewRow(13)) Then drNewRow(13) = 0

                If Math.Abs(CDbl(drNewRow(13))) < 0.01 Then drNewRow(13) = 0

                ' Decide if we want to show the invoice depending on paid/unpaid criterea
                If chkISO.Checked = True And chkISC.Checked = False Then
                    ' In the open-only view (chkISO ticked, chkISC clear), invoices with no
                    ' positive balance are skipped and never added to dtIR.
                    If drNewRow(13) <= 0 Then
                        drNewRow.RejectChanges()
                        Continue While
                    End If
                End If

                If chkISO.Checked = False And chkISC.Checked = True Then
                    ' The closed-only view skips anything still owing a cent or more. Ticking both
                    ' boxes, or neither, keeps every balance, credits included.
                    If drNewRow(13) >= 0.01 Then
                        drNewRow.RejectChanges()
                        Continue While
                    End If
                End If

                ' Max ignores Nulls, so a Null cMaxAmt means no line of the invoice has a bill
                ' amount, and the row is discarded.
                If IsDBNull(drInvHeader("cMaxAmt")) Then
                    drNewRow.RejectChanges()
                Else
                    drNewRow("Late Fee") = 0
                    drNewRow(7) = drInvHeader("cTransactionID").ToString
                    drNewRow(8) = drInvHeader("cTransactionInvSendBillFlag") & ""
                    drNewRow(9) = drInvHeader("cTransactionJointInv") & ""
                    drNewRow(11) = ""
                    ' Columns are addressed partly by index and partly by name, so the session
                    ' table's column order must keep these positions.
                    drNewRow(2) = drInvHeader("TransactionInvNum") & ""
                    If Not IsDBNull(drInvHeader("cTransactionDate")) Then
                        drNewRow(3) = drInvHeader("cTransactionDate")
                    End If
                    drNewRow(4) = drInvHeader("cProjectID") & ""
                    drNewRow("ProjectIRateDays") = drInvHeader("cProjectIRateDays") & ""
                    drNewRow("ProjectIRate") = drInvHeader("cProjectIRate") & ""

                    ' Joint invoices show "JOINT INV" instead of the project name. CBool throws on
                    ' a Null flag, which would end in Errorhandler.
                    If CBool(drInvHeader("cTransactionJointInv")) = True Then
                        drNewRow(5) = "JOINT INV"
                    Else
                        drNewRow(5) = drInvHeader("cProjectName") & ""
                    End If
                    drNewRow("ProjectConType") = drInvHeader("cProjectConType") & ""

                    drNewRow(15) = drInvHeader("cProjectInvoiceType") & ""
                    ' A blank template type falls back to "Standard", here and for the joint and
                    ' statement types below.
                    If drNewRow(15) = "" Then
                        drNewRow(15) = "Standard"
                    End If
                    drNewRow(16) = drInvHeader("cProjectInvoiceFile") & ""
                    ' The fs_ fields live at page level and are overwritten on every row, so after
                    ' the loop they hold the values of the last row processed. Within a row, they
                    ' carry the project's files into the manual and joint branches.
                    fs_ProjectInvoiceFile = drNewRow(16)
                    drNewRow(19) = drInvHeader("cProjectJointInvType") & ""
                    If drNewRow(19) = "" Then
                        drNewRow(19) = "Standard"
                    End If
                    drNewRow(20) = drInvHeader("cProjectJointInvFile") & ""

                    drNewRow(17) = drInvHeader("cProjectStatementType") & ""
                    If drNewRow(17) = "" Then
                        drNewRow(17) = "Standard"
                    End If
                    drNewRow(18) = drInvHeader("cProjectStatementFile") & ""
                    fs_ProjectMIFile = drInvHeader("cProjectMIFile") & ""
                    fs_JointInvFile = drInvHeader("cProjectJointInvFile") & ""
                    fs_ProjectStatementFile = drInvHeader("cProjectStatementFile") & ""

                    drNewRow(22) = drInvHeader("cClientID") & ""
                    drNewRow(23) = drInvHeader("cMaxEmpID") & ""

                    'Check if this invoice is a Manual Invoice.
                    drNewRow("IsManualInv") = 0
                    ' A manual invoice switches to the project's manual-invoice type, or "Custom"
                    ' when none is set. It also switches to the project's manual file, or the
                    ' default in ViewState("gs_ManualInvDef") when that is blank.
                    If drInvHeader("cTransactionManInv") = True Then
                        'Send out Manual Invoice Template
                        If (drInvHeader("cProjectMIType") & "") = "" Then
                            drNewRow(15) = "Custom"
                        Else
                            drNewRow(15) = drInvHeader("cProjectMIType")
                        End If
                        drNewRow(16) = fs_ProjectMIFile
                        If Trim(drNewRow(16)) = "" Then
                            'Send out Default Manual Invoice.
                            drNewRow(16) = ViewState("gs_ManualInvDef")
                        End If
                        drNewRow("IsManualInv") = -1
                    End If
                    ' Late Fee ends as the largest LateFeeAmt on the invoice minus the total late
                    ' fee received. For example, 25 charged and 10 received leaves 15; with
                    ' nothing received, it stays at the charged amount.
                    If Not IsDBNull(drInvHeader("cTransactionLateFeeAmt")) Then
                        drNewRow("Late Fee") = drInvHeader("cTransactionLateFeeAmt")
                    Else
                        drNewRow("Late Fee") = "0"
                    End If
                    'Subtract the late fee already received from the late fee amount
                    If Not IsDBNull(drInvHeader("cTransactionLateFeeRecd")) Then
                        drNewRow("LateFeeRecd") = drInvHeader("cTransactionLateFeeRecd")
                        drNewRow("Late Fee") = CDec(drNewRow("Late Fee")) - drInvHeader("cTransactionLateFeeRecd")
                    Else
                        drNewRow("LateFeeRecd") = "0"
                    End If

                    'So that for joint invoices the Project IDs of all projects will be visible in the PROJ column
                    If CBool(drInvHeader("cTransactionJointInv")) = True Then
                        ' A second, parameterized query lists the ProjectID of each line with no
                        ' PayID that carries this invoice number, joined by " | ", for example "P1
                        ' | P2". It uses ls_TableName, so on the archive pass it reads
                        ' TransactionArchive.
                        Dim sbProjIDs As StringBuilder = New StringBuilder
                        Dim cmdProjIDs As OleDbCommand = New OleDbCommand("SELECT ProjectID FROM " & ls_TableName & " WHERE PayID IS NULL AND TransactionInvNum = ?;", Session("cnGlobal"))
                        cmdProjIDs.Parameters.AddWithValue("?", drInvHeader("TransactionInvNum") & "")
                        Dim drProjIDs As OleDbDataReader = cmdProjIDs.ExecuteReader(CommandBehavior.SequentialAccess)
                        While drProjIDs.Read()
                            If sbProjIDs.Length = 0 Then
                                sbProjIDs.Append(drProjIDs(0).ToString())
                            Else
                                sbProjIDs.Append(" | " & drProjIDs(0).ToString())
                            End If
                        End While
                        drProjIDs.Close()
                        cmdProjIDs = Nothing
                        'To avoid enumerating same projectIDs in the row. 
                        If drNewRow("ProjIDJoint") = "" Then
                            drNewRow("ProjIDJoint") = sbProjIDs
                        End If
                        ' Column 4 normally holds the project ID; for joint invoices it shows
                        ' "JOINT INV", and the real IDs are in ProjIDJoint. The file falls back to
                        ' ViewState("gs_JointInvDef") when the project has no joint file.
                        drNewRow(4) = "JOINT INV"
                        drNewRow(16) = fs_JointInvFile
                        If Trim(drNewRow(16)) = "" Then
                            'Send out Default Joint Invoice.
                            drNewRow(16) = ViewState("gs_JointInvDef")
                        End If
                        drNewRow(24) = ""
                    End If

                    drNewRow(21) = drInvHeader("cEmail_Invoice") & ""
                    If Not IsDBNull(drNewRow(3)) Then
                        drNewRow(3) = Format(drNewRow(3), "short date")
                    End If
                    ' lb_Void is False on the live pass and True on the archive pass, so IsVoid
                    ' marks every row read from TransactionArchive.
                    If lb_Void = True Then
                        drNewRow("IsVoid") = -1
                    Else
                        drNewRow("IsVoid") = 0
                    End If

                    drNewRow("IsDraft") = drInvHeader("cIsDraft")

                    drNewRow(29) = drInvHeader("cAmount") : If IsDBNull(drNewRow(29)) Then drNewRow(29) = 0
                    drNewRow(30) = drInvHeader("cMST") : If IsDBNull(drNewRow(30)) Then drNewRow(30) = 0
                    drNewRow(31) = drInvHeader("cMET") : If IsDBNull(drNewRow(31)) Then drNewRow(31) = 0
                    drNewRow(32) = drInvHeader("cTotalTax") : If IsDBNull(drNewRow(32)) Then drNewRow(32) = 0

                    ' ldt_InvDate is declared outside the loop and only set for non-Null dates. An
                    ' invoice without a date therefore reuses the previous row's date, or the
                    ' default Date on the first row, when its due date is computed.
                    If Not IsDBNull(drInvHeader("cTransactionDate")) Then
                        ldt_InvDate = CDate(drInvHeader("cTransactionDate"))
                    End If
                    If CBool(drInvHeader("cTransactionJointInv")) = True Then
                        ' ff_getDueDate gets the joint flag along with the project, client and
                        ' invoice date. Its result must convert with CDate for the overdue step
                        ' below.
                        drNewRow(33) = ff_getDueDate(True, drInvHeader("cProjectID") & "", drInvHeader("cClientID") & "", ldt_InvDate)
                    Else
                        drNewRow(33) = ff_getDueDate(False, drInvHeader("cProjectID") & "", drInvHeader("cClientID") & "", ldt_InvDate)
                    End If

                    ' Days overdue: a due date of 1 May viewed on 11 May gives 10. A due date of
                    ' today or later gives 0, never a negative count.
                    If DateDiff(DateInterval.Day, CDate(drNewRow(33)), Today()) > 0 Then
                        drNewRow(34) = DateDiff(DateInterval.Day, CDate(drNewRow(33)), Today())
                    Else
                        drNewRow(34) = 0
                    End If
                    drNewRow("ProjectManager") = drInvHeader("ProjectManager")

                    ' A Null total turns into empty text through ToString, so it is stored as "0";
                    ' other values are stored as returned.
                    drNewRow("Retainage") = IIf(drInvHeader("cRetainageAmount").ToString.Trim = "", "0", drInvHeader("cRetainageAmount"))
                    drNewRow("RetainagePaid") = IIf(drInvHeader("cRetainagePayAmt").ToString.Trim = "", "0", drInvHeader("cRetainagePayAmt"))
                    drNewRow("FixedFee") = IIf(drInvHeader("cFixedFee").ToString.Trim = "", "0", drInvHeader("cFixedFee"))

                    drNewRow("ApprovalStatus") = drInvHeader("cApprovalStatus") & ""
                    drNewRow("SubmittedBy") = drInvHeader("cSubmittedBy") & ""
                    drNewRow("ApprovedBy") = drInvHeader("cApprovedBy") & ""
                    drNewRow("LastPrintedOn") = drInvHeader("cLastPrintedOn") & ""
                    drNewRow("LastEmailedOn") = drInvHeader("cLastEmailedOn") & ""
                    drNewRow("ReferenceNum") = drInvHeader("cReferenceNum") & ""
                    drNewRow("RFNumber") = drInvHeader("cRFNumber") & ""
                    drNewRow("ProjectPO") = drInvHeader("cProjectPO") & ""

                    drNewRow("ServiceAmt") = drInvHeader("cServiceAmt")
                    If IsDBNull(drNewRow("ServiceAmt")) Then drNewRow("ServiceAmt") = 0
                    drNewRow("ExpAmt") = drInvHeader("cExpAmt")
                    If IsDBNull(drNewRow("ExpAmt")) Then drNewRow("ExpAmt") = 0

                    drNewRow("TransactionInvDiscount") = drInvHeader("cTransactionInvDiscount")
                    If IsDBNull(drNewRow("TransactionInvDiscount")) Then drNewRow("TransactionInvDiscount") = 0

                    drNewRow("IsLateFeeInvoice") = IIf(IsDBNull(drInvHeader("IsLateFeeInvoice")), 0, drInvHeader("IsLateFeeInvoice"))
                    ' Late-fee invoices always use the Standard type. When no invoice file is set,
                    ' they also use the fixed finance-charge template under Manual Invoices.
                    If drNewRow("IsLateFeeInvoice") = -1 Then
                        drNewRow(15) = "Standard"
                        If (drNewRow("InvFile") & "") = "" Then
                            fs_ProjectInvoiceFile = "Manual Invoices\" & "Finance Charge Invoice" & ".rpc"
                            drNewRow(16) = fs_ProjectInvoiceFile
                        End If
                    End If
                    drNewRow("ProjectIRateDays") = drInvHeader("cProjectIRateDays") & ""
                    If (drNewRow("InvFile") & "") = "" Then
                        ' Any row still without an InvFile gets one from ff_GetInvoiceTemplate,
                        ' based on the project and the invoice number.
                        drNewRow("InvFile") = ff_GetInvoiceTemplate(drInvHeader("cProjectID") & "", drInvHeader("TransactionInvNum"))
                    End If

                    ' Only rows that pass the balance filters and have a bill amount reach this
                    ' Add.
                    dtIR.Rows.Add(drNewRow)
                End If

            End While
            ' This stays in effect for the rest of the method. Errors after this point, including
            ' the whole archive pass, go to Errorhandler.
            On Error GoTo Errorhandler
            ' The reader is closed before the grid work and before the archive pass opens a new
            ' reader on the same session connection.
            If Not drInvHeader Is Nothing Then
                If Not drInvHeader.IsClosed Then drInvHeader.Close()
            End If
            If dtIR IsNot Nothing Then
                ' The session entry is reassigned only when the table has rows.
                If dtIR.Rows.Count > 0 Then Session("dtIR") = dtIR
            End If
            gridIR.CurrentPageIndex = 0 : gridIR.SelectedIndex = -1
            ' The grid goes back to its first page and is rebound after each pass. With void
            ' retrieval it is bound twice, ending with live and void rows together. The
            ' invoice-number column and the colour codes are applied after each bind.
            BindGrid(gridIR, CType(Session("dtIR"), DataTable))
            gridIR.SelectedIndex = -1
            fp_FillInvNoGridColumn()
            fp_ApplyColorCode()

            drInvHeader = Nothing
            cnInvHeader = Nothing

            If lb_RetriveVoid = True Then
                ls_TableName = "TransactionArchive"
                ' The archive pass reuses the finished SQL by text replacement, which also
                ' rewrites the literal TransactionTable references and the employee-control join.
                ' Clearing lb_RetriveVoid makes the loop end after this pass.
                ls_SQL = ls_SQL.Replace("TransactionTable", "TransactionArchive")
                ls_WhereClause = ls_WhereClause.Replace("TransactionTable", "TransactionArchive")
                lb_RetriveVoid = False : lb_Void = True
            Else
                Exit Do
            End If

        Loop
        ' Exit Sub keeps the normal path from falling through into the handler label below.
        Exit Sub
' Closes the reader, rebinds the grid to the current table and shows a message.
Errorhandler:
        If Not drInvHeader Is Nothing Then
            If Not drInvHeader.IsClosed Then drInvHeader.Close()
        End If
        gridIR.CurrentPageIndex = 0 : gridIR.SelectedIndex = -1
        BindGrid(gridIR, CType(Session("dtIR"), DataTable))
        fp_FillInvNoGridColumn()
        fp_ApplyColorCode()
        ' A fixed message is shown rather than the error text. The method then ends, so any
        ' archive pass that had not run yet is skipped.
        Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Retrieve Error", "<script language=Javascript> alert('The invoices could not be retrieved. Please check the filter values and try again.'); </script>")
        drInvHeader = Nothing
        cnInvHeader = Nothing
    End Sub

End Class
