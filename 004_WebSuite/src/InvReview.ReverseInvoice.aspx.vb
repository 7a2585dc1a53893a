' Reverses or voids the invoices checked in the invoice review grid, and also colours grid rows
' and computes due dates. fp_ReverseInvoice walks the checked rows of gridIR and finds each row's
' DataRow in the session table "dtIR" through the row number held in cell 27. It skips rows the
' ViewState permission flags forbid and rows with linked transactions, then calls ff_Reverse for
' each remaining invoice. ff_Reverse checks for payments, then deletes or archives the transaction
' rows, releases billed time, expense and billing schedule records, renames journal links and may
' step back an invoice counter. Invoices it skips are gathered into one alert before
' fp_RetrieveInvoices reloads the grid. State is shared through Session keys ("dtIR", "cnGlobal",
' "gs_DataProvider") and the ViewState key "IR_paymentMsg", which ff_Reverse appends to and
' fp_ReverseInvoice reads and then clears.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class InvReview
    Inherits System.Web.UI.Page


#Region " Grid Functions - BEGIN "

    ''' <summary>
    ''' Rebinds the grid to pTable and steps back one page when the grid showed at most one item on
    ''' a page past the first. For example, page index 3 with a single item left moves to index 2,
    ''' so the page does not come back empty. At this point Items still holds the rows from the
    ''' previous binding. When pTable is Nothing, DataBind is skipped and the DataSource stays
    ''' cleared.
    ''' </summary>
    Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
        grid.DataSource = Nothing
        grid.DataSource = pTable
        If (Not grid Is Nothing) AndAlso (grid.Items.Count <= 1) AndAlso _
        (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
        End If
        If Not (pTable Is Nothing) Then
            grid.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' With On Error Resume Next, a statement that fails is skipped and the loop carries on. For
    ''' example, if a grid row has no matching DataRow, the Rows(0) lookups fail and are passed
    ''' over.
    ''' </summary>
    Private Sub fp_ApplyColorCode()
        On Error Resume Next
        Dim Rows() As DataRow
        Dim Idx As Integer
        Dim InvNo As String
        Idx = 0

        ' Reloads the page-level dtIR from the session copy, so that row lookups run against the
        ' rows that were last bound.
        dtIR = Session("dtIR")
        For Idx = 0 To gridIR.Items.Count - 1
            ' Cell 27 carries the table's "Row" value. A cell text of "5" gives the filter
            ' "Row=5", which returns the DataRow behind this grid line.
            Rows = dtIR.Select("Row=" & gridIR.Items(Idx).Cells(27).Text)
            ' Voided rows get the default text colour. A billed row is recoloured at the next
            ' step, so the billed colour wins when a row is both.
            If (CType(gridIR.Items(Idx).FindControl("chkIsVoid"), CheckBox).Checked) Then
                gridIR.Items(Idx).ForeColor = gColor_DefaultGridRowTextColor
            End If
            If Session("AllowUpdate_IR") = True Then

                InvNo = CType(gridIR.Items(Idx).FindControl("txtInvoiceNo"), TextBox).Text
                ' Points the journal link at a ProjectJournal popup, using the project ID from
                ' cell 4 and the invoice number as the link ID (JType=2). Both values are
                ' URL-escaped, and the appended "" turns Nothing into an empty string.
                CType(gridIR.Items(Idx).FindControl("lstProjJournal"), LinkButton).Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & Uri.EscapeDataString(gridIR.Items(Idx).Cells(4).Text & "") & "&jLinkID=" & Uri.EscapeDataString(InvNo & "") & "&JType=2','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();")

            End If
            ' "B" marks a billed invoice. When the session forbids editing posted invoices, the
            ' row's journal link is disabled, its href is removed and the template browse button
            ' loses its onclick handler.
            If (Rows(0).Item("TransactionInvSendBill") & "" = "B") Then
                gridIR.Items(Idx).ForeColor = gColor_BilledGridRowTextColor
                If (Session("AllowEditingOfPostedInvoice") = False) Then
                    CType(gridIR.Items(Idx).FindControl("lstProjJournal"), LinkButton).Enabled = False
                    CType(gridIR.Items(Idx).FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")

                    CType(gridIR.Items(Idx).FindControl("cmdBrowseInvTemplate"), ImageButton).Attributes.Add("onclick", "javascript:document.getElementById('Hdn_CheckTemplateChange').value='false';")
                    CType(gridIR.Items(Idx).FindControl("cmdBrowseInvTemplate"), ImageButton).Attributes.Remove("onclick")
                    CType(gridIR.Items(Idx).FindControl("cmdBrowseInvTemplate"), ImageButton).ToolTip = "feature disabled due to your security settings"
                End If
            End If
            ' Every row's invoice date box is made read-only, but only when the row template
            ' contains one.
            If Not IsNothing(CType(gridIR.Items(Idx).FindControl("txtInvoiceDate"), TextBox)) Then
                CType(gridIR.Items(Idx).FindControl("txtInvoiceDate"), TextBox).ReadOnly = True
                CType(gridIR.Items(Idx).FindControl("txtInvoiceDate"), TextBox).ToolTip = "Invoice Date"
            End If

        Next
    End Sub

#End Region 'Grid Functions - END

    ''' <summary>
    ''' Looks up the TermID on the project (when isJoint is False) or on the client (when isJoint is
    ''' True), reads that term's GraceDays, and adds them to invDate. For example, GraceDays 15
    ''' gives invDate plus 15 days. An empty TermID falls back to 30 days. The lookup must return a
    ''' row, because its scalar result is converted with ToString.
    ''' </summary>
    Private Function ff_getDueDate(ByVal isJoint As Boolean, ByVal Proj As String, ByVal client As String, ByVal invDate As DateTime) As DateTime
        Dim termName As String
        Dim Due As DateTime
        Dim graceDays As Integer
        Dim isGetTermForProject As Boolean
        isGetTermForProject = True
        Dim cmd As New OleDbCommand
        cmd.Connection = Session("cnGlobal")


        If isJoint = False Then


            cmd.CommandText = "Select TermID from Project Where ProjectID='" & Replace(Proj, "'", "''") & "'"
        ElseIf isJoint = isGetTermForProject Then
            cmd.CommandText = "Select TermID from Client Where ClientID='" & Replace(client, "'", "''") & "'"
        End If

        termName = cmd.ExecuteScalar().ToString()

        If termName <> "" Then
            ' Jet takes the TermID as an unquoted braced GUID literal, while other providers
            ' compare it as a quoted string wrapped in braces.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                cmd.CommandText = "Select GraceDays from TermsTable Where TermID={" & termName & "}"
            Else
                cmd.CommandText = "Select GraceDays from TermsTable Where TermID='{" & termName & "}'"
            End If

            graceDays = cmd.ExecuteScalar

            Due = DateAdd(DateInterval.Day, graceDays, DateTime.Parse(invDate))

        Else
            Due = DateAdd(DateInterval.Day, 30, DateTime.Parse(invDate))
        End If
        Return Due
    End Function

    ''' <summary>
    ''' Clears every IR_ session key and the grid table, saves display settings, turns off scroll
    ''' restoration and registers a call to the client-side LogoutNavigator. Resume Next lets each
    ''' later step run even if an earlier one fails.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        Session("dtIR") = Nothing
        Session("IR_ProjectID") = Nothing
        Session("IR_ContractType") = Nothing
        Session("IR_InvNum") = Nothing
        Session("IR_TransID") = Nothing
        Session("IR_IsJointInv") = Nothing
        Session("IR_IsManualInv") = Nothing
        Session("IR_EmployeeListSortField") = Nothing
        Session("IR_ProjectListSortField") = Nothing
        Session("IR_ClientListSortField") = Nothing
        Session("IR_LastSortField") = Nothing
        Session("IR_LastSortOrder") = Nothing
        Session("IR_ProjectInvoiceType") = Nothing
        Session("IR_ProjectInvoiceFile") = Nothing
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    ''' <summary>
    ''' Copies each row's "Inv#" from its backing DataRow into the row's txtInvoiceNo box. Every
    ''' grid row must have a matching Row value in dtIR, since Rows(0) is read without a check.
    ''' </summary>
    Private Sub fp_FillInvNoGridColumn()
        Dim dtInv As DataTable
        Dim Rows() As DataRow
        dtInv = Session("dtIR")
        Dim Idx As Integer
        For Idx = 0 To gridIR.Items.Count - 1
            Rows = dtInv.Select("Row=" & gridIR.Items(Idx).Cells(27).Text)
            fp_SetTemplateCellValue(Idx, "txtInvoiceNo", Rows(0).Item("Inv#"))
        Next
    End Sub
    Private Sub fp_ReverseInvoice()
        Dim HasPayment As Boolean
        Dim Rows() As DataRow
        Dim dtInv As DataTable
        Dim Idx As Integer
        Dim isJointInv As String = String.Empty
        Dim TransactionID As String = ""
        ' The permission check comes first, so a user without reverse rights gets that alert even
        ' when the grid is empty.
        If Session("AllowtoReverseInvs_IR") = False Then
            ' The backslash before the apostrophe keeps the single-quoted JavaScript string
            ' intact. The product name comes from the session.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('You don\'t have " + Session("gs_MyProductName") + " Permission to Reverse Invoice(s).'); </script>")
        ElseIf gridIR.Items.Count <= 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Nothing selected.'); </script>")
        Else

            HasPayment = False
            Dim paidMsg As String = ""
            Dim counter As Integer = 0
            Dim isReversed As Boolean = False 'boolean flag to decide whether the invoices to be reversed or not


            'Retrieving the invoice number which has payments
            'Loop thru the selected invoices in the invoice grid
            Dim invStatus As String
            'changes made for voiding
            '************************start**************************
            Dim invoiceNo As String = ""

            Dim txtValue As String
            Dim sqlString As String
            Dim projID As String

            Dim isManualInvoice As Boolean
            dtInv = Session("dtIR")
            ' Only rows whose chkSelected box is checked are processed. All other rows are left
            ' alone.
            For Idx = 0 To gridIR.Items.Count - 1
                If DirectCast(gridIR.Items(Idx).Cells(1).FindControl("chkSelected"), CheckBox).Checked = True Then
                    projID = ""
                    Rows = dtInv.Select("Row=" & gridIR.Items(Idx).Cells(27).Text)
                    If Rows Is Nothing = False AndAlso Rows.Count > 0 Then
                        invStatus = Rows(0).Item("TransactionInvSendBill") & ""
                        invoiceNo = Rows(0).Item("Inv#") & ""
                        TransactionID = Rows(0).Item("TransactionID") & ""
                        isJointInv = Rows(0).Item("TransactionJointInv") & ""
                        ' The text form of IsManualInv is converted implicitly to Boolean.
                        isManualInvoice = Rows(0).Item("IsManualInv") & ""
                        projID = Rows(0).Item("Project ID") & ""
                        ' An empty joint flag becomes "0", so the CType to Boolean in the
                        ' ff_Reverse call yields False. "-1" yields True.
                        If isJointInv.Trim = "" Then isJointInv = "0"
                        isReversed = False

                        ' A billed ("B") invoice is skipped silently when posted reversal is not
                        ' allowed. Likewise a draft (IsDraft "-1") is skipped when draft reversal
                        ' is not allowed, and neither case is mentioned in the final alert.
                        If Me.ViewState("AllowToReversePostedInv_IR") = False _
                            AndAlso invStatus = "B" Then 'Invoice Status is Billed 
                            Continue For
                        End If
                        If Me.ViewState("AllowToReverseDraftedInv_IR") = False _
                            AndAlso Rows(0).Item("IsDraft") & "" = "-1" Then
                            Continue For
                        End If

                    End If

                    ' Counts transactions whose LinkedTransactionID points at this invoice's
                    ' transaction. Any count above zero keeps the invoice from being reversed. SQL
                    ' Server takes a quoted braced string; other providers take a {guid {...}}
                    ' literal.
                    sqlString = "SELECT COUNT(TransactionID) FROM TransactionTable "

                    'put curly brackets on transactionid in reverse invoice (SG32)
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        sqlString &= "WHERE LinkedTransactionID = '{" & TransactionID & "}';"
                    Else
                        sqlString &= "WHERE LinkedTransactionID = {guid {" & TransactionID & "}};"
                    End If
                    ' Errors from the count query are caught and ignored, and processing moves on
                    ' to the reversal check.
                    Try
                        'issue that Reverse Invoice does not reverse (when Allow Partial Payment is checked
                        'in Security) for invoice with partial payments
                        txtValue = gf_ExecuteQueryScalar(sqlString, Session("cnGlobal"))
                        ' An empty scalar result is treated as a count of zero before the CDec
                        ' conversion.
                        If txtValue = "" Then txtValue = "0"
                        If CDec(txtValue) > 0 Then
                            ' Each blocked invoice number is followed by a literal backslash-n
                            ' sequence, not a VB line break, and ends up in the second alert
                            ' block.
                            paidMsg = paidMsg & invoiceNo.Trim() & "\n"
                            HasPayment = True
                        Else
                            HasPayment = False
                        End If
                    Catch ex As Exception

                    End Try

                    ' Only invoices with no linked transactions and a non-empty number are passed
                    ' to ff_Reverse. Only a successful reversal removes the invoice from workflow
                    ' and adds to counter.
                    If HasPayment = False AndAlso invoiceNo <> "" Then
                        isReversed = ff_Reverse(0, invoiceNo, TransactionID, CType(isJointInv, Boolean), isManualInvoice, projID)
                        If isReversed Then gf_DeleteFromWorkFlow(invoiceNo, True, Nothing, CStr(9))
                        If isReversed Then
                            counter += 1
                        End If
                    End If


                End If
            Next

            Dim temptext As String = ""
            Dim str As String = ""
            ' The first block lists the invoices that ff_Reverse found with a PayID, read from
            ' ViewState "IR_paymentMsg". The verb is "reversed" when the link reads "Reverse" and
            ' "voided" otherwise.
            temptext = "The following invoice(s) was not " & IIf(lnkReverse.Text = "Reverse", "reversed", "voided") & " because payment(s) were associated with these invoice(s).\n\n"
            If Not Me.ViewState("IR_paymentMsg") Is Nothing Then

                str = temptext & Me.ViewState("IR_paymentMsg") & "\n\n"
            End If
            ' The second block reports the invoices counted as having linked transactions, using
            ' the session's custom late-fee label, and asks the user to handle that invoice first.
            temptext = "The following invoice(s) was not " & IIf(lnkReverse.Text = "Reverse", "reversed", "voided") & " because there is an associated " & Session("LateFee_CustomLabel") & "\n"
            temptext += "invoice. Please " & lnkReverse.Text.ToLower() & " the " & Session("LateFee_CustomLabel") & " invoice first for the following invoice(s):\n\n"
            If paidMsg <> "" Then

                str = str & temptext & paidMsg
            End If

            ' counter counts every success, so the success alert shows when any invoice was
            ' reversed.
            If counter > 0 Then
                ' The success count is shown only when no invoice was blocked. When some were,
                ' only the blocked-invoice text appears, even if others succeeded.
                If str = "" Then
                    If lnkReverse.Text.Trim <> "Reverse" Then
                        Alert.Show(counter & " Selected Invoice(s) were Voided  Successfully!", "alert")
                    Else
                        Alert.Show(counter & " Selected Invoice(s) were Reversed Successfully!", "alert")
                    End If
                Else
                    Alert.Show(str, "alert")
                End If
            Else
                If str <> "" Then
                    Alert.Show(str, "alert")
                End If
            End If
            '************************end**************************
            fp_RetrieveInvoices(False)
            ' Cleared after the alert, because ff_Reverse appends to this value rather than
            ' replacing it.
            Me.ViewState("IR_paymentMsg") = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Writes a value into a TextBox of the grid's row rowID. A missing control is left unchanged.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, ByVal value As Object)
        Dim cnt As TextBox
        cnt = gridIR.Items(rowID).FindControl(controlName)

        If Not cnt Is Nothing Then
            cnt.Text = value
        End If
    End Sub
    ''' <summary>
    ''' Finds the grid row whose backing DataRow has this TransactionID, comparing trimmed text, and
    ''' returns that row's chkIsVoid state. It returns False when no row matches or the table has no
    ''' such row.
    ''' </summary>
    Private Function ff_IsGridRowVoid(ByVal TransactionID As String) As Boolean
        Dim Idx As Integer
        Dim Rows() As DataRow
        Dim dtInv As DataTable = Session("dtIR")
        For Idx = 0 To gridIR.Items.Count - 1
            Rows = dtInv.Select("Row=" & gridIR.Items(Idx).Cells(27).Text)
            If Rows.Length > 0 AndAlso (Rows(0).Item("TransactionID") & "").Trim = (TransactionID & "").Trim Then
                Return CType(gridIR.Items(Idx).FindControl("chkIsVoid"), CheckBox).Checked
            End If
        Next
        Return False
    End Function
#Region " Reverse Invoice - BEGIN "
    ''' <summary>
    ''' Returns True only after every step has run. A runtime error jumps to CatchErr with IsDone
    ''' still False. Statements already executed stay applied, since no transaction wraps them.
    ''' </summary>
    Private Function ff_Reverse(ByVal CheckPayment As Integer, ByVal InvNum As String, ByVal TransactionID As String, ByVal Joint As Boolean, ByVal IsManualInv As Boolean, ByVal ProjectID As String) As Boolean
        Dim TempInvNum As String = String.Empty

        On Error GoTo CatchErr

        Dim cmdReverse As OleDbCommand
        Dim rdReverse As OleDbDataReader
        Dim dtLatest As DataTable

        Dim IsDone As Boolean
        Dim WhereClause As String = String.Empty
        Dim ConstraintClause As String = String.Empty
        Dim SelectStr As String = String.Empty

        rdReverse = Nothing
        cmdReverse = Nothing
        Dim S_FP As Boolean = False

        ' When late-fee invoices are shown, S_FP is True, and the release of billing schedule,
        ' expense and time entry rows below is skipped.
        If chkShowLateFeeInv.Checked = True Then
            S_FP = True
        Else
            S_FP = False
        End If

        IsDone = False

        ' If any row with this invoice number has a non-empty PayID, the number is appended to
        ' ViewState "IR_paymentMsg" and the function returns False before anything is changed.
        SelectStr = "SELECT TransactionTable.PayID FROM TRansactionTable "
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            SelectStr &= " WHERE ((CONVERT(VARCHAR(40),TransactionTable.PayID) <> '') AND (TransactionTable.PayID Is Not Null) "
        Else
            SelectStr &= " WHERE ((TransactionTable.PayID <> '') AND (TransactionTable.PayID Is Not Null) "
        End If

        SelectStr &= " AND (TransactionTable.TransactionInvNum = '" & Replace(InvNum.Trim(), "'", "''") & "'));"


        cmdReverse = New OleDbCommand(SelectStr, Session("cnGlobal"))
        rdReverse = cmdReverse.ExecuteReader()
        If rdReverse.Read() = True Then
            Me.ViewState("IR_paymentMsg") += InvNum.Trim() & "\n"
            rdReverse.Close()
            rdReverse = Nothing
            cmdReverse = Nothing
            Return IsDone
        End If

        rdReverse.Close()
        rdReverse = Nothing

        Dim transID As String = ""

        Dim IsVoid As Boolean = False
        ' For a single invoice, ConstraintClause (for child tables) and WhereClause (for
        ' TransactionTable) both match only the one TransactionID, in the provider's GUID syntax.
        If Not Joint Then
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ConstraintClause = " (TransactionID = '{" & (TransactionID & "").Trim & "}')"
                WhereClause = " WHERE (TransactionTable.TransactionID = '{" & (TransactionID & "").Trim & "}') "
            Else
                ConstraintClause = " (TransactionID = {guid {" & (TransactionID & "").Trim & "}})"
                WhereClause = " WHERE (TransactionTable.TransactionID = {guid {" & (TransactionID & "").Trim & "}}) "
            End If
            transID = TransactionID.Trim()
            transID = transID.Replace("{", "")
            transID = transID.Replace("}", "")
            Dim sqlTranID As String

            'put curly brackets on transactionid in reverse invoice (SG32)
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                ' Reads the transaction's UsedWUD into IsVoid. An empty result leaves it False.
                sqlTranID = "SELECT UsedWUD FROM TransactionTable WHERE TransactionID = '{" & TransactionID.Trim & "}';"
            Else
                sqlTranID = "SELECT UsedWUD FROM TransactionTable WHERE TransactionID = {guid {" & TransactionID.Trim & "}};"
            End If

            Dim txt As String = gf_ExecuteQueryScalar(sqlTranID, CType(Session("cnGlobal"), OleDbConnection))
            If txt <> "" Then
                IsVoid = CBool(txt)
            End If
        Else
            If Joint = True Then
                ' For a joint invoice, every transaction with the invoice number is ORed into
                ' ConstraintClause, always in quoted-brace form. For example, two rows A and B
                ' give "(TransactionID = '{A}') OR (TransactionID = '{B}')". The command and
                ' connection from the payment check are reused.
                SelectStr = "SELECT TransactionTable.TransactionID, UsedWUD FROM TransactionTable WHERE TransactionInvNum = '" & Replace((InvNum & "").Trim, "'", "''") & "';"
                cmdReverse.CommandText = SelectStr
                rdReverse = cmdReverse.ExecuteReader()
                While (rdReverse.Read())
                    If ConstraintClause <> "" Then ConstraintClause = ConstraintClause & " OR "
                    ConstraintClause = ConstraintClause & "(TransactionID = '{" & rdReverse("TransactionID").ToString & "}')"
                    If IsVoid = False Then


                        If Not IsDBNull(rdReverse.Item("UsedWUD")) Then IsVoid = rdReverse.Item("UsedWUD")

                    End If
                End While
                rdReverse.Close()
                rdReverse = Nothing
                ' The joint WHERE clause deletes only rows of the invoice that have a null PayID.
                WhereClause = " WHERE (TransactionTable.TransactionInvNum = '" & Replace(Trim(InvNum), "'", "''") & "' "
                WhereClause = WhereClause + " AND (TransactionTable.PayID is Null))"

            End If

        End If


        ' When the FRMINVREV_VOIDINVOICES setting is on (default "0"), the invoice is passed to
        ' ff_CopyInvoice first. Matching TransactionArchive rows then get LastUpdated stamped in
        ' UTC, as an ISO string on SQL Server and as a decimal date otherwise. A row already
        ' marked void returns False here, with no changes made.
        Dim isVoidInvoices As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_VOIDINVOICES", "0", False, ""))
        If (isVoidInvoices) Then
            ' The void state is read from the grid row of the transaction passed in.
            Dim isAlreadyVoid As Boolean = ff_IsGridRowVoid(TransactionID)

            If (isAlreadyVoid = False) Then
                ff_CopyInvoice(WhereClause)
                If (Session("gs_DataProvider").ToString.ToUpper = "SQL") Then
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE TransactionArchive SET LastUpdated='" & gf_ConvertDateToISOFormat(DateTime.UtcNow) & "' WHERE TransactionInvNum = '" & Replace((InvNum & "").Trim, "'", "''") & "';")
                Else
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE TransactionArchive SET LastUpdated=" & gf_GetDecimalDate(DateTime.UtcNow) & " WHERE TransactionInvNum = '" & Replace((InvNum & "").Trim, "'", "''") & "';")
                End If
            Else
                Return IsDone
            End If
        End If

        ' The same WhereClause drives the delete, so a joint invoice loses all of its unpaid rows
        ' at once.
        SelectStr = "DELETE FROM TransactionTable "
        SelectStr = SelectStr & WhereClause & ";"

        ' For a void row, every "TransactionTable" in the statement, the qualified column names
        ' included, becomes "TransactionArchive", so the archived copy is deleted instead. Time,
        ' expense and schedule rows are not touched in this branch.
        If (ff_IsGridRowVoid(TransactionID) = True) Then
            SelectStr = SelectStr.Replace("TransactionTable", "TransactionArchive")
            cmdReverse.CommandText = SelectStr
            cmdReverse.ExecuteNonQuery()

            If IsManualInv = True Then
                SelectStr = "DELETE FROM ManInvDetail  WHERE " & ConstraintClause & ";"
                cmdReverse.CommandText = SelectStr
                cmdReverse.ExecuteNonQuery()

            End If

            If (Joint) Then
                ' Joint invoices are recorded under "Joint" with the invoice number. Single
                ' invoices pass the trimmed TransactionID in both positions.
                gp_ChangeIDHistoryAddRecord(1, "TransactionArchive", "Joint", InvNum, CStr(Session("gs_Userid")))
            Else
                gp_ChangeIDHistoryAddRecord(1, "TransactionArchive", TransactionID.Trim, TransactionID.Trim, CStr(Session("gs_Userid")))
            End If
        Else
            cmdReverse.CommandText = SelectStr
            cmdReverse.ExecuteNonQuery()

            If (Joint) Then
                gp_ChangeIDHistoryAddRecord(1, "TransactionTable", "Joint", InvNum, CStr(Session("gs_Userid")))
            Else
                gp_ChangeIDHistoryAddRecord(1, "TransactionTable", TransactionID.Trim, TransactionID.Trim, CStr(Session("gs_Userid")))
            End If

            If IsManualInv = True Then
                SelectStr = "DELETE FROM ManInvDetail  WHERE " & ConstraintClause & ";"
                cmdReverse.CommandText = SelectStr
                cmdReverse.ExecuteNonQuery()

            End If

            ' Recurring schedules are removed only for the TransactionID passed in, even for joint
            ' invoices, and only while Session "IsVoidInv" is False.
            If Session("IsVoidInv") = False Then
                SelectStr = "DELETE FROM RecurringSchedules WHERE TransactionID="
                If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                    SelectStr = SelectStr & "'{" & TransactionID.Trim & "}';"
                Else
                    SelectStr = SelectStr & "{guid {" & TransactionID.Trim & "}};"
                End If

                cmdReverse.CommandText = SelectStr
                cmdReverse.ExecuteNonQuery()

            End If

            ' Frees billing schedule rows for rebilling by clearing their TransactionID and
            ' status. All of the invoice's transactions are covered through ConstraintClause.
            If S_FP = False Then

                'Update the Billing ScheduleDetail record with Actual Amount.
                SelectStr = "UPDATE BillingScheduleDetail "
                SelectStr = SelectStr & " SET TransactionID = Null, BSDStatus = Null "
                SelectStr = SelectStr & " WHERE (" & ConstraintClause & ");"

                cmdReverse.CommandText = SelectStr
                cmdReverse.ExecuteNonQuery()

            End If

            If S_FP = False Then

                ' Marks the linked expenses as unbilled ('N') and detaches them from the
                ' transaction.
                SelectStr = "UPDATE ExpenseLog "
                SelectStr = SelectStr & " SET ELBilled = 'N', TransactionID = Null "
                SelectStr = SelectStr & " WHERE (" & ConstraintClause & ");"

                cmdReverse.CommandText = SelectStr
                cmdReverse.ExecuteNonQuery()
            End If

            If S_FP = False Then
                ' Marks the linked time entries as unbilled. When FRMINVREV_REVERSE_WUD is on,
                ' WUD=1 is also set.
                SelectStr = "UPDATE TimeEntry "
                SelectStr = SelectStr & " SET TEBillStatus = 'N', TransactionID = NULL "
                If CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_REVERSE_WUD", "0", False, "")) <> "0" Then
                    SelectStr = SelectStr & ",WUD=1 "
                End If
                SelectStr = SelectStr & " WHERE (" & ConstraintClause & ");"

                cmdReverse.CommandText = SelectStr
                cmdReverse.ExecuteNonQuery()

            End If

        End If


        ' Journal entries linked to the invoice get a "REV-" prefix, for example "INV100" becomes
        ' "REV-INV100", so they no longer match the invoice number.
        SelectStr = "UPDATE ProjectJournal Set LinkID='REV-" & Replace(InvNum.Trim(), "'", "''") & "' WHERE LinkID='" & Replace(InvNum, "'", "''") & "'"
        cmdReverse.CommandText = SelectStr
        cmdReverse.ExecuteNonQuery()

        ' For joint invoices, ProjectID is replaced by the project whose prefix, number and
        ' postfix, with nulls read as empty, join to this invoice number. For example, "A-", "12"
        ' and "" match "A-12". SQL Server uses COALESCE and Jet uses IIF.
        If Joint = True Then
            SelectStr = "SELECT ProjectID FROM Project WHERE ("
            If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                SelectStr = SelectStr & "COALESCE(InvPrefix, '') + " & "COALESCE(InvNum,'') + COALESCE(InvPostFix,'')"
            Else
                SelectStr = SelectStr & "IIF(InvPrefix = NULL ,'',InvPrefix) & " & "IIF(InvNum = NULL ,'',InvNum) & IIF(InvPostFix = NULL ,'',InvPostFix)"

            End If


            SelectStr = SelectStr & ")='" & Replace(InvNum, "'", "''") & "'"

            ProjectID = gf_ExecuteQueryScalar(SelectStr, Session("cnGlobal"))
        End If

        'get latest invoice number used from project master
        dtLatest = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID='" & Replace(ProjectID, "'", "''") & "'", 0, 10, Session("MaximumRecords"), True)
        ' The project counter is stepped back only outside void mode, for projects with custom
        ' numbering (-1), and only when this invoice is that project's latest number. For example,
        ' prefix "P", InvNum "15" and an invoice "P15" leave InvNum at "14".
        If Not isVoidInvoices AndAlso dtLatest.Rows.Count > 0 AndAlso dtLatest.Rows(0)("UseCustomInvNum") = -1 AndAlso InvNum.Trim = (dtLatest.Rows(0)("InvPrefix").ToString.Trim & dtLatest.Rows(0)("InvNum").ToString.Trim & dtLatest.Rows(0)("InvPostFix").ToString.Trim) Then
            ' CLng drops leading zeros before stepping back one, so a zero-padded InvNum is padded
            ' back to its width, e.g. "0042" is written back as "0041".
            Dim prevInvNum As String = (CLng(dtLatest.Rows(0)("InvNum")) - 1L).ToString()
            If dtLatest.Rows(0)("InvNum").ToString.Trim.StartsWith("0") Then prevInvNum = prevInvNum.PadLeft(dtLatest.Rows(0)("InvNum").ToString.Trim.Length, "0"c)
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Project SET InvNum = '" & prevInvNum & "' WHERE ProjectID = '" & Replace(ProjectID.Trim, "'", "''") & "';")
        Else
            ' Otherwise the global session LastInvNum, stripped of braces, is compared without
            ' regard to case. Only an exact match is handed to gf_AutoIncrement.
            TempInvNum = Replace(Replace(Session("LastInvNum").ToString(), "{", ""), "}", "")
            If TempInvNum.ToUpper = InvNum.ToUpper Then
                gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", True, "INV")
            End If
        End If

        IsDone = True
        ' The log action is "Voided" when the link reads "Void" and "Reverse" otherwise.
        WriteToEventLogFile(Session("gs_UserID").ToString, "Invoice Review", IIf(lnkReverse.Text = "Void", "Voided", "Reverse"), InvNum.Trim)

        cmdReverse = Nothing
        Return IsDone
' Switches to Resume Next so cleanup cannot raise again, and closes any reader left open. An error
' raised after IsDone was set, during logging, still returns True.
CatchErr:
        On Error Resume Next

        If rdReverse Is Nothing = False Then

            If rdReverse.IsClosed = False Then
                rdReverse.Close()
            End If
        End If

        Return IsDone
    End Function
#End Region ' Reverse Invoice - END

End Class
