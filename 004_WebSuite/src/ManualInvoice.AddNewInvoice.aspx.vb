Imports System.Data.OleDb
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region "------------------------Local Sub Procedures---------------------"

#Region "Sub for adding New Manual Invoice"

    ''' <summary>
    ''' Saves in a fixed order: the line items, then the invoice row under the same TransactionID,
    ''' then any payment with its own transaction row, then links time, expenses and schedules, then
    ''' the auto-complete check and totals. Each Update is sent on its own, so if a later step
    ''' throws, the rows already submitted stay in the database.
    ''' </summary>
    Private Sub fp_AddNewInv()
        '----------------------------------------------------------
        'PURPOSE: To Add a New Manual Invoice (Save the data on Manual Invoice 
        'page into the respective records in the database)
        '----------------------------------------------------------
        'TABLES: ManInvDetail, TransactionTable, Payment
        '----------------------------------------------------------
        'PARAMETERS: None
        '----------------------------------------------------------
        'RETURNS: None
        '----------------------------------------------------------

        'Create a data adapter
        Dim l_daInvMI As OleDbDataAdapter = New OleDbDataAdapter
        Dim l_daPayment As OleDbDataAdapter = New OleDbDataAdapter

        'Create Command Builders
        Dim l_cmdblInvMI As OleDbCommandBuilder = Nothing
        Dim l_cmdblPayment As OleDbCommandBuilder = Nothing
        Dim l_cmdblTransaction As OleDbCommandBuilder = Nothing

        'Create Local Variables
        Dim l_drInvMI As DataRow
        Dim l_dtCurrentDate As Date
        Dim l_stSQLQuery As String
        Dim l_cmdToExecute As OleDbCommand = New OleDbCommand
        Dim l_datePayment As Date
        ' Today's date is the fallback invoice date if the selected day, month and year fail to
        ' convert below.
        l_dtCurrentDate = Now.ToShortDateString

        'NEED TO CHECK EACH VALUE. IF USER HASNT FOCUSED OUT BY BLIND SUBMIT ENTER KEY
        'DEFAULT TO 0 OR ''
        If Session("Pay_Memo ") Is Nothing Then
            Session("Pay_Memo ") = "MANUAL INVOICE"
        End If
        If Session("paymethod") Is Nothing Then
            ' This value is passed to gf_PaymentMethod when the payment row is built.
            Session("paymethod") = "5"
        End If

        If Session("PaymentDate") Is Nothing Then
            ' With no payment date stored, the selected invoice date is used.
            Session("PaymentDate") = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        End If

        Try
            ' If the conversion throws, the invoice date stays today's date.
            l_dtCurrentDate = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        Catch ex As Exception
        End Try

        Dim drowProject() As DataRow
        Dim PayDate As Date
        Dim PayAmt As Decimal
        Dim LastPayDate As Date
        Dim ProjectID As String
        Dim LastTransID As Guid

        Try

            PayAmt = 0
            l_cmdblInvMI = New OleDbCommandBuilder(l_daInvMI)
            l_cmdblPayment = New OleDbCommandBuilder(l_daPayment)
            l_cmdblTransaction = New OleDbCommandBuilder(l_daTransaction)

            Dim IsPay As Short = -1
            Dim PayLocal As Short = -1

            'some JS grabs these values
            'so forcing Server Side Value as ZERO when its empty
            If mskPaidToday.Text = "" Then
                mskPaidToday.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If mskMisc.Text = "" Then
                mskMisc.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If mskDisc.Text = "" Then
                mskDisc.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If mskRetainer.Text = "" Then
                mskRetainer.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If
            If txtRetainage.Text = "" Then
                txtRetainage.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If txtServiceAmt.Text = "" Then
                txtServiceAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If txtServiceTaxAmt.Text = "" Then
                txtServiceTaxAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If txtExpAmt.Text = "" Then
                txtExpAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If txtExpTaxAmt.Text = "" Then
                txtExpTaxAmt.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            If lblTotal.Text = "" Then
                lblTotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            End If

            'Set the SQL string
            With l_cmdToExecute
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                ' l_daTransaction shares this command object with the other adapters, so each Fill
                ' reads whatever CommandText is set at that moment.
                l_daTransaction.SelectCommand = l_cmdToExecute
            End With

            ' This loads every existing ManInvDetail row; only the table layout is used, for
            ' NewRow and the builder's INSERT.
            l_stSQLQuery = "SELECT * FROM ManInvDetail;"

            'Set the command text
            l_cmdToExecute.CommandText = l_stSQLQuery

            'Set the data adapter's command property
            l_daInvMI.SelectCommand = l_cmdToExecute

            'if there is a table in the dataset already, clear it
            If (Not l_dsTransaction.Tables("ManInv") Is Nothing) Then
                l_dsTransaction.Tables("ManInv").Clear()
            End If

            'Fill the dataset table
            l_daInvMI.Fill(l_dsTransaction, "ManInv")

            l_cmdblInvMI = New OleDbCommandBuilder(l_daInvMI)
            Call fp_AddListEntry()
            'Insert the data in the al_XXXXX vars into the dataset table
            Dim l_intCount As Short
            Dim l_intLineNum As Integer = 0
            Dim l_TransID As Guid
            ' One ID is shared by every line item and by the invoice row below. fg_CurrTransID,
            ' fp_AssocBillSched and fp_CalcInvTotals all rely on it.
            l_TransID = Guid.NewGuid
            ' The fs_/fd_/fb_ lists are parallel and indexed together; each must hold at least
            ' fs_MIDescription.Count entries. The counter is a Short, which caps the loop at 32767
            ' lines.
            For l_intCount = 0 To fs_MIDescription.Count - 1 Step 1

                'Check if this is a blank line item
                'If it is, then don't insert this record, skip to the next record
                If (fs_MIDescription(l_intCount).ToString.Trim = "" And _
                    fs_ItemID(l_intCount).ToString.Trim = "" And _
                    fs_MIAmt(l_intCount).ToString.Trim = "" And _
                    fs_PercentComplete(l_intCount).ToString.Trim = "" And _
                    fd_MITot(l_intCount).ToString.Trim = "0") Then
                    GoTo SkipBlankEntry    'Rows with no data values in them are skipped
                Else
                    'Create a row
                    l_drInvMI = l_dsTransaction.Tables("ManInv").NewRow

                    'Add the data to the row
                    l_drInvMI.Item("ManInvDetailID") = System.Guid.NewGuid()
                    l_drInvMI.Item("TransactionID") = l_TransID
                    l_drInvMI.Item("ManInvDetailDesc") = fs_MIDescription(l_intCount) & ""
                    If fd_Units(l_intCount) = "" Then
                        l_drInvMI.Item("ItemUnits") = DBNull.Value
                    Else
                        l_drInvMI.Item("ItemUnits") = fd_Units(l_intCount) & ""
                    End If

                    If fd_Rate(l_intCount) = "" Then
                        l_drInvMI.Item("ItemRate") = DBNull.Value
                    Else
                        l_drInvMI.Item("ItemRate") = fd_Rate(l_intCount) & ""
                    End If
                    l_drInvMI.Item("IncomeAccountID") = f_AL_IncomeAccountID(l_intCount)
                    l_drInvMI.Item("ExpenseAccountID") = f_AL_ExpenseAccountID(l_intCount)

                    If fs_ItemID(l_intCount) = "" Then
                        l_drInvMI.Item("ManInvItemID") = DBNull.Value
                    Else
                        l_drInvMI.Item("ManInvItemID") = fs_ItemID(l_intCount) & ""
                    End If
                    If fs_ItemType(l_intCount) <> "" Then
                        l_drInvMI.Item("ManInvItemType") = fs_ItemType(l_intCount)
                    End If
                    If CStr(fs_MIAmt(l_intCount)) <> "" Then
                        l_drInvMI.Item("ManInvDetailAmt") = CDec(fs_MIAmt(l_intCount))
                    End If
                    If CStr(fs_PercentComplete(l_intCount)) <> "" Then
                        l_drInvMI.Item("PercentComplete") = CDec(fs_PercentComplete(l_intCount))
                    End If
                    l_drInvMI.Item("ManInvDetailTaxPerc") = fd_MITax(l_intCount)
                    l_drInvMI.Item("ManInvDetailTaxAmt") = fd_MITaxAmt(l_intCount)
                    l_drInvMI.Item("ManInvDetailTot") = CDec(fd_MITot(l_intCount))
                    l_drInvMI.Item("ExpFlag") = fb_ExpFlag(l_intCount)

                    ' Skipped lines take no number, so ManInvLineNum runs 0, 1, 2… with no gaps.
                    ' Each row is submitted inside the loop, so lines added before a failing line
                    ' are already saved.
                    l_drInvMI.Item("ManInvLineNum") = l_intLineNum
                    l_intLineNum = l_intLineNum + 1

                    l_drInvMI.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                    'Add the row to the dataset table
                    l_dsTransaction.Tables("ManInv").Rows.Add(l_drInvMI)

                    'Submit the dataset table to the database
                    l_daInvMI.Update(l_dsTransaction.Tables("ManInv"))
SkipBlankEntry:
                End If

            Next

            'Set the SQL string for the TransactionTable
            l_stSQLQuery = "SELECT  TransactionTable.* FROM TransactionTable"

            'Set the command text
            l_cmdToExecute.CommandText = l_stSQLQuery

            'Set the data adapter's command property
            l_daInvMI.SelectCommand = l_cmdToExecute

            'if there is a table in the dataset already, clear it
            If (Not l_dsTransaction.Tables("TransactionTable") Is Nothing) Then
                l_dsTransaction.Tables("TransactionTable").Clear()
            End If

            'Fill the dataset table
            l_daTransaction.Fill(l_dsTransaction, "TransactionTable")

            l_cmdblTransaction = New OleDbCommandBuilder(l_daTransaction)
            l_cmdblTransaction.ConflictOption = Data.ConflictOption.OverwriteChanges


            'Add a row to the dataset table
            l_drInvMI = l_dsTransaction.Tables("TransactionTable").NewRow

            'Add the data to the row
            l_drInvMI.Item("TransactionID") = l_TransID

            l_drInvMI.Item("TransactionDate") = Now()     'CreatedOn Date
            PayDate = l_dtCurrentDate
            l_drInvMI.Item("InvoiceDate") = PayDate    'InvoiceDate
            ' Appending "" turns Nothing into an empty string.
            l_drInvMI.Item("ProjectID") = Trim(txtProjectID.Text.Trim) & ""    'Prevents possible DB corruption

            ' FormatNumber rounds to gs_DecimalPlacesForAmounts; with 2 places, 12.346 becomes
            ' "12.35". The result is text that the column then converts.
            l_drInvMI.Item("ServiceAmt") = FormatNumber(CDec(txtServiceAmt.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("RetainageAmount") = FormatNumber(CDec(txtRetainage.Text), gs_DecimalPlacesForAmounts)
            ' The total is stored as entered, without rounding.
            l_drInvMI.Item("TransactionInvBillAmt") = CDec(lblTotal.Text)
            Dim Stsql As String
            Stsql = "SELECT MessageOnInvoice FROM Project Where ProjectID='" & Replace(Trim(txtProjectID.Text), "'", "''") & "'"
            l_drInvMI.Item("MessageOnInvoice") = gf_ExecuteQueryScalar(Stsql, Session("cnGlobal"))
            ' An empty invoice message from the project is stored as NULL.
            If l_drInvMI.Item("MessageOnInvoice").ToString.Trim = "" Then
                l_drInvMI.Item("MessageOnInvoice") = DBNull.Value
            End If
            ' A payment taken now marks the invoice "B". The payment block below uses the same
            ' test, so the flag and the payment row always agree.
            If mskPaidToday.Text <> FormatCurrency("0", gs_DecimalPlacesForAmounts) Then
                l_drInvMI.Item("TransactionInvSendBillFlag") = "B"
            Else
                l_drInvMI.Item("TransactionInvSendBillFlag") = "Y"
            End If
            l_drInvMI.Item("InvSendStatementFlag") = "Y"
            l_drInvMI.Item("TransactionInvNum") = Trim(txtInv.Text) & ""
            l_drInvMI.Item("TransactionManInv") = -1
            l_drInvMI.Item("TransactionManInvMiscAmt") = FormatNumber(CDec(mskMisc.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("TransactionManInvPaidToday") = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("TransactionInvDiscount") = FormatNumber(CDec(mskDisc.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("InvRetainerAmtApplied") = FormatNumber(CDec(mskRetainer.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("MainServiceTaxAmt") = FormatNumber(CDec(txtMST.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("MainExpenseTaxAmt") = FormatNumber(CDec(txtMET.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("Fixedfee") = FormatNumber(CDec(txtFixedFee.Text.Trim), gs_DecimalPlacesForAmounts)

            ' CRA and PRA are used once and then reset, so the next invoice saved in this session
            ' does not carry them over.
            l_drInvMI.Item("CRA") = fi_CurrentCRA
            l_drInvMI.Item("PRA") = fi_CurrentPRA
            fi_CurrentCRA = 0
            fi_CurrentPRA = 0

            If Trim(fs_CurrClientID) <> "" Then
                l_drInvMI.Item("ClientID") = fs_CurrClientID
            End If

            If Trim(fs_CurrCliConID) <> "" Then
                l_drInvMI.Item("CliConID") = fs_CurrCliConID
            End If

            l_drInvMI.Item("ServiceTaxAmt") = FormatNumber(CDec(txtServiceTaxAmt.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("ExpAmt") = FormatNumber(CDec(txtExpAmt.Text), gs_DecimalPlacesForAmounts)
            l_drInvMI.Item("ExpTaxAmt") = FormatNumber(CDec(txtExpTaxAmt.Text), gs_DecimalPlacesForAmounts)

            l_drInvMI.Item("IsDraft") = 0
            l_drInvMI.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            Dim Val As String
            Val = gf_ExecuteQueryScalar("Select ProjectPONum from Project where ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", Session("cnGlobal"))
            ' The PO number is stored only when a project ID was entered.
            If txtProjectID.Text.Trim <> "" Then
                l_drInvMI.Item("ProjectPO") = Val
            End If

            ' Precondition: when a project ID is entered, this table must hold a row for it,
            ' because the code reads row 0 without checking.
            drowProject = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "'")
            If txtProjectID.Text.Trim <> "" Then

                If Not IsDBNull(drowProject(0).Item("TermID")) Then
                    fg_TermID = drowProject(0).Item("TermID")
                Else
                    fg_TermID = System.Guid.Empty
                End If

                If Not IsDBNull(drowProject(0).Item("CurrencyID")) Then
                    'get the CurrencyID of project
                    fg_CurID = drowProject(0).Item("CurrencyID")
                Else
                    'If ths CurrencyID is nothing
                    fg_CurID = System.Guid.Empty
                End If

            Else
                fg_TermID = System.Guid.Empty 'set nothing
                fg_CurID = System.Guid.Empty 'set nothing
            End If


            'Check if the TermID is empty or not
            If fg_TermID.ToString <> "00000000-0000-0000-0000-000000000000" Then
                'if the TermID is not empty then insert the TermID to the Invoice table
                l_drInvMI.Item("TermID") = fg_TermID 'Adding the Projects 'TermID'to the DB corresponding 'TermID' field of the PROJECT TABLE
            End If
            Dim l_dblMultiplier As Single
            Dim l_strDataFormat As String
            ' When the project has no currency, this receives the text of Guid.Empty.
            fp_subGetCurMF(fg_CurID.ToString, l_dblMultiplier, l_strDataFormat) ' this will fetch multiplication factor & dataformat

            l_drInvMI.Item("CurrentMultiplier") = l_dblMultiplier 'Addint the multiplication factor
            l_drInvMI.Item("CurrencyDataFormat") = l_strDataFormat

            Dim blnUseMemo2 As Boolean = False
            blnUseMemo2 = CBool(gf_GetSettings(Session("cnGlobal"), "FRMBILLREV_USEMEMO2", "0", False, ""))

            ' The setting decides which memo column gets the text. The other column was never set,
            ' so it reads as empty and becomes NULL below.
            If blnUseMemo2 Then
                l_drInvMI.Item("TransactionMemo2") = txtMemo.Text.Trim
            Else
                l_drInvMI.Item("TransactionMemo") = txtMemo.Text.Trim
            End If

            ' Empty memos are stored as NULL rather than as blank text.
            If (l_drInvMI.Item("TransactionMemo").ToString.Trim = "") Then
                l_drInvMI.Item("TransactionMemo") = DBNull.Value
            End If

            If (l_drInvMI.Item("TransactionMemo2").ToString.Trim = "") Then
                l_drInvMI.Item("TransactionMemo2") = DBNull.Value
            End If

            ' This writes the same value as the earlier RetainageAmount assignment.
            l_drInvMI.Item("RetainageAmount") = FormatNumber(CDec(txtRetainage.Text), gs_DecimalPlacesForAmounts)
            'To get the SUM of all RetainageAmount
            Dim str_SumCRA As String
            ' This sum runs before the new invoice row is submitted, so it covers earlier
            ' transactions only. For example, earlier retainage of 100 and 50 gives 150 here, even
            ' if this invoice adds 25. An empty result, from no rows or a NULL sum, is stored as
            ' 0.
            str_SumCRA = gf_ExecuteQueryScalar("SELECT SUM(RetainageAmount) FROM TransactionTable WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", Session("cnGlobal"))
            'Write the total amount Of RetainageAmount
            l_drInvMI.Item("CalcRetainageAmtToDate") = IIf(str_SumCRA.Trim = "", 0, str_SumCRA)
            l_drInvMI.Item("TransactionJointInv") = 0
            l_drInvMI.Item("EmployeeID") = Session("gs_UserID").ToString
            l_drInvMI.Item("isLateFeeInvoice") = 0

            l_drInvMI.Item("ReferenceNum") = gf_GETReferenceNum(txtInv.Text)
            l_drInvMI.Item("RFNumber") = gf_GetRFNumber(txtInv.Text)

            'Add the row to the dataset table
            l_dsTransaction.Tables("TransactionTable").Rows.Add(l_drInvMI)

            'Submit the dataset table to the database
            l_daTransaction.Update(l_dsTransaction.Tables("TransactionTable"))

            'store CurrTransID as GUID of new trans
            fg_CurrTransID = l_TransID

            ' The payment and its transaction row are written only when paid-today differs from
            ' formatted zero.
            If mskPaidToday.Text <> FormatCurrency("0", gs_DecimalPlacesForAmounts) Then
                'Set the SQL string
                l_stSQLQuery = "SELECT Payment.* FROM Payment;"
                'Set the command text
                l_cmdToExecute.CommandText = l_stSQLQuery
                'Set the data adapter's command property
                l_daPayment.SelectCommand = l_cmdToExecute
                'if there is a table in the dataset already, clear it
                If (Not l_dsTransaction.Tables("Pay") Is Nothing) Then
                    l_dsTransaction.Tables("Pay").Clear()
                End If
                'Fill the dataset table
                l_daPayment.Fill(l_dsTransaction, "Pay")
                l_cmdblPayment = New OleDbCommandBuilder(l_daPayment)

                'Add a row to the dataset table
                l_drInvMI = l_dsTransaction.Tables("Pay").NewRow
                'Add the data to the row
                l_drInvMI.Item("PayID") = System.Guid.NewGuid()
                l_datePayment = l_dtCurrentDate
                ' The payment date comes from Session, not from l_datePayment.
                l_drInvMI.Item("PayDate") = Session("PaymentDate")
                l_drInvMI.Item("PayAmt") = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts)
                PayAmt = CDec(l_drInvMI.Item("PayAmt"))
                l_drInvMI.Item("PayMemo") = Session("Pay_Memo ")
                l_drInvMI.Item("ClientID") = fs_CurrClientID
                l_drInvMI.Item("PayLastModifiedOn") = Session("PaymentDate")
                l_drInvMI.Item("PayRef") = Session("PayRef")
                l_drInvMI.Item("PayNotes") = Session("PayCliNote")
                l_drInvMI.Item("PayRetainer") = 0
                l_drInvMI.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                l_drInvMI.Item("PayMethod") = gf_PaymentMethod(Session("paymethod").ToString) ' Assign Payment Method
                'Add the row to the dataset table
                l_dsTransaction.Tables("Pay").Rows.Add(l_drInvMI)
                'Submit the dataset table to the database
                l_daPayment.Update(l_dsTransaction.Tables("Pay"))

                'store PayID as LastPayID
                With l_dsTransaction.Tables("Pay")
                    ' Rows.Add appends, so the last row is the payment just submitted.
                    LastTransID = .Rows(.Rows.Count - 1).Item("PayID")
                End With

                'Add a row to the dataset table
                l_drInvMI = l_dsTransaction.Tables("TransactionTable").NewRow

                'Add the data to the row
                l_drInvMI.Item("TransactionID") = System.Guid.NewGuid()
                ' Unlike the invoice row, here TransactionDate takes the selected invoice date and
                ' InvoiceDate takes the current time.
                LastPayDate = l_dtCurrentDate
                l_drInvMI.Item("TransactionDate") = LastPayDate  'CreatedOn Date
                l_drInvMI.Item("InvoiceDate") = Now() ' get the current date
                l_drInvMI.Item("ProjectID") = Trim(txtProjectID.Text) & ""    'Prevents possible DB corruption
                l_drInvMI.Item("TransactionInvSendBillFlag") = "B"    'B = Bill
                l_drInvMI.Item("PayID") = LastTransID 'PayID of the payment just added
                l_drInvMI.Item("TransactionPayAmtApplied") = FormatNumber(CDec(mskPaidToday.Text), gs_DecimalPlacesForAmounts)  'Manual Invoice's Paid Today Amount
                l_drInvMI.Item("TransactionInvNum") = Trim(txtInv.Text) & ""   'This prevents possible DB corruption
                l_drInvMI.Item("ReferenceNum") = gf_GETReferenceNum(Trim(txtInv.Text) & "")
                l_drInvMI.Item("RFNumber") = gf_GetRFNumber(Trim(txtInv.Text) & "")
                l_drInvMI.Item("TransactionPayLateFeeRecd") = 0
                l_drInvMI.Item("ClientID") = fs_CurrClientID & ""
                l_drInvMI.Item("TransactionJointInv") = 0
                ' 0 marks this as the payment's transaction, while the invoice row carries -1.
                l_drInvMI.Item("TransactionManInv") = 0
                l_drInvMI.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                If blnUseMemo2 Then
                    l_drInvMI.Item("TransactionMemo2") = IIf(txtMemo.Text.Trim = "", DBNull.Value, txtMemo.Text.Trim)
                Else
                    l_drInvMI.Item("TransactionMemo") = IIf(txtMemo.Text.Trim = "", DBNull.Value, txtMemo.Text.Trim)
                End If

                'Add the row to the dataset table
                l_dsTransaction.Tables("TransactionTable").Rows.Add(l_drInvMI)

                'Submit the dataset table to the database
                l_daTransaction.Update(l_dsTransaction.Tables("TransactionTable"))
            End If

            'Insert the Expense and TimeExp entries into the respective tables
            Call fp_TEProcessedForB()

            Call fp_ExpProcessedForB()

            'Associate the 'B' bill and Billing Sched to this transaction
            Call fp_AssocBillSched(l_TransID)

            'Set the project to status = 'Completed' if it has been billed for it's complete Project Amount
            ProjectID = Trim(txtProjectID.Text.Trim)

            ' The sum includes the invoice just saved. Payment rows leave ServiceAmt unset, so SUM
            ' ignores them. For example, a contract of 10,000 billed as 6,000 and then 4,000
            ' reaches 10,000 and is marked Completed. Projects already Completed return no
            ' contract amount and are skipped.
            If Session("Auto_Completed") = True Then
                Dim CalSumAmt As String
                Dim Contot As String

                CalSumAmt = gf_ExecuteQueryScalar("SELECT SUM(TransactionTable.ServiceAmt) FROM TransactionTable where ProjectID ='" & Replace(ProjectID, "'", "''") & "'", Session("cnGlobal"))
                Contot = gf_ExecuteQueryScalar("SELECT ProjectConAmt FROM Project where ProjectID ='" & Replace(ProjectID, "'", "''") & "' AND  ProjectStatus <>'Completed'", Session("cnGlobal"))
                If CalSumAmt = "" = False And _
                   Contot = "" = False Then
                    ' Currency style lets currency symbols and thousands separators parse. A
                    ' contract amount of zero or less never triggers completion.
                    If Decimal.Parse(Contot, Globalization.NumberStyles.Currency) > 0 Then
                        If Decimal.Parse(CalSumAmt, Globalization.NumberStyles.Currency) >= Decimal.Parse(Contot, Globalization.NumberStyles.Currency) Then
                            Dim strSQL As String = "UPDATE Project SET ProjectStatus ='Completed' WHERE ProjectID ='" & Replace(ProjectID, "'", "''") & "'"
                            gf_ExecuteQuery(Session("cnGlobal"), strSQL)

                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('One or more of your " & Session("gs_Project_CusLabels_0").ToString & "(s) have been billed 100% of the Contract Amount.'); </script>")
                        End If
                    End If
                End If
            End If
            ' PayAmt stays 0 when no payment was taken.
            Call fp_CalcInvTotals(l_TransID, ProjectID, l_dsTransaction.Tables("TransactionTable"), PayAmt)
        Catch ex As Exception
            Throw
        Finally
            l_cmdToExecute.Dispose()
            l_cmdblInvMI.Dispose()
            l_daInvMI.Dispose()
            l_cmdblPayment.Dispose()
            l_daPayment.Dispose()
            l_drInvMI = Nothing
        End Try

    End Sub
#End Region

#End Region

End Class
