' This partial class loads a previously saved manual invoice back into the ManualInvoice page and
' resets time and expense records tied to a project. Choosing an invoice number in ddPrevInvoice
' looks up its TransactionID in the session table "MInvdtInvoice". fp_GetOldInv then reads the
' detail lines and the header row, fills the per-line arrays and the session grid table
' "MInvmyTable", rebinds the grid and fills the header controls. Loading an existing invoice sets
' mblnEnableDisableControls, so the PreRender handler later disables editing through
' DisableManualInvoice(False). The last two routines set matching TimeEntry and ExpenseLog rows to
' 'L', using SQL syntax chosen by the session data provider.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports System.DBNull


Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds the editing state for one saved manual invoice. It fetches every manual-invoice
    ''' detail row, filters them in memory to TransactionID, fills the arrays and the grid table,
    ''' then reads the header row for the form fields.
    ''' </summary>
    Private Sub fp_GetOldInv(ByVal TransactionID As Guid)
        Dim dt_ManInv As New DataTable("Trans")
        Dim rowsTrans As DataRow()
        Dim oleReader As OleDbDataReader = Nothing
        Dim rowNew As DataRow
        Dim cmdManInv As New OleDbCommand()

        Try
            Dim strQuery As String = ""

            With TransactionID
                'the query should also get the amounts 
                strQuery = "SELECT TransactionTable.TransactionID, TransactionTable.TransactionInvNum, "
                strQuery += "TransactionTable.InvoiceDate, TransactionTable.ProjectID,TransactionTable.TransactionManInv, "
                strQuery += "TransactionTable.TransactionManInvMiscAmt, TransactionTable.TransactionManInvPaidToday, "
                strQuery += "TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionInvDiscount, ManInvDetail.ManInvDetailDesc, "
                strQuery += "ManInvDetail.ManInvDetailAmt, ManInvDetail.PercentComplete, ManInvDetail.ManInvDetailTaxPerc, "
                strQuery += "ManInvDetail.ManInvDetailTaxAmt, ManInvDetail.ManInvDetailTot, ManInvDetail.ManInvItemID, ManInvDetail.ManInvItemType,ItemUnits,ItemRate,IncomeAccountID,ExpenseAccountID, "
                strQuery += "TransactionTable.FixedFee,TransactionTable.MainserviceTaxamt,TransactionTable.MainexpenseTaxamt, "
                strQuery += "TransactionTable.ServiceAmt, TransactionTable.ServiceTaxAmt, TransactionTable.ExpAmt, TransactionTable.ExpTaxAmt, "
                strQuery += "ManInvDetail.ExpFlag, ManInvDetail.ManInvLineNum, TransactionTable.TransactionMemo "
                strQuery += "FROM TransactionTable INNER JOIN ManInvDetail ON TransactionTable.TransactionID = ManInvDetail.TransactionID "
                ' The inner join returns only transactions that have at least one ManInvDetail
                ' row, and the WHERE keeps only those flagged as manual invoices (-1); the
                ' in-memory Select then narrows the result to the chosen TransactionID.
                strQuery += "WHERE (TransactionTable.TransactionManInv= -1) ;"

                'set up the command
                With cmdManInv
                    ' ExecuteReader needs an open connection, so the shared session connection
                    ' must already be open when this runs.
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = strQuery
                End With
                dt_ManInv.Clear()
                dt_ManInv.Load(cmdManInv.ExecuteReader)
                'filter by selected TransactionID
                rowsTrans = dt_ManInv.Select("TransactionID = '" & TransactionID.ToString & "'", "ManInvLineNum ASC")
                'chk if invoice posted and how
                If rowsTrans.Length > 0 Then
                    ' The closed-period check runs only when the invoice has a date and a closing
                    ' date is configured. An invoice dated on the closing date itself counts as
                    ' closed, because the test is <=.
                    If rowsTrans(0)("InvoiceDate").ToString <> "" Then
                        'Add error message if the inv selected is in Closed Period
                        If Session("gs_ClosingDate").ToString().Trim() <> "" Then
                            'If the Invoice Date is less than or equal to the closing date 
                            If CDate(rowsTrans(0)("InvoiceDate").ToString) <= CDate(Session("gs_ClosingDate")) Then
                                ' The alert is registered under the key "AlertMsg". Disabling
                                ' right here blocks editing during this request, before PreRender
                                ' runs.
                                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('Invoice with date prior to the closing date cannot be updated.')</script>")
                                DisableManualInvoice(False)
                            End If
                        End If
                    End If
                End If

                'reset some global variables
                fp_ResetGlobalVariables(False)
                ' The session grid table is reused and emptied so that lines from an earlier
                ' invoice do not remain when this invoice's rows are added.
                f_dtManInv = Session("MInvmyTable")
                f_dtManInv.Clear()
                'load the detail info into grids
                For intDetails As Integer = 0 To rowsTrans.Length - 1
                    ' intDetails is both the array slot and the ArrayNum value stored in the grid
                    ' row, which is how a grid row finds its array entries again. The rows arrive
                    ' sorted by ManInvLineNum, so the slots follow the line order.
                    rowNew = rowsTrans(intDetails)
                    'add a new list entry
                    fp_AddListEntry()
                    'add variables to the arrays
                    fs_MIDescription(intDetails) = rowNew("ManInvDetailDesc") & ""
                    fs_ItemID(intDetails) = rowNew("ManInvItemID") & ""
                    fs_ItemType(intDetails) = rowNew("ManInvItemType") & ""
                    fs_MIAmt(intDetails) = rowNew("ManInvDetailAmt") & ""
                    ' CDbl("") throws, so the tax percent, tax amount and total columns must be
                    ' non-null for a line to load.
                    fd_MITax(intDetails) = CDbl(rowNew("ManInvDetailTaxPerc") & "")
                    fd_MITaxAmt(intDetails) = CDbl(rowNew("ManInvDetailTaxAmt") & "")
                    fd_MITot(intDetails) = CDbl(rowNew("ManInvDetailTot") & "")
                    'handle unit and rate
                    If Not IsDBNull(rowNew("ItemUnits")) Then
                        fd_Units(intDetails) = CDbl(rowNew("ItemUnits") & "")
                    Else
                        ' A missing unit count defaults to 1 and a missing rate to 0, so a line
                        ' with neither still has usable numbers.
                        fd_Units(intDetails) = 1
                    End If
                    If Not IsDBNull(rowNew("ItemRate")) Then
                        fd_Rate(intDetails) = CDbl(rowNew("ItemRate") & "")
                    Else
                        fd_Rate(intDetails) = 0
                    End If
                    If Not IsDBNull(rowNew("IncomeAccountID")) Then
                        f_AL_IncomeAccountID(intDetails) = rowNew("IncomeAccountID") & ""
                    Else
                        ' Account IDs stay DBNull instead of "", which keeps "no account" apart
                        ' from an empty value.
                        f_AL_IncomeAccountID(intDetails) = DBNull.Value
                    End If
                    If Not IsDBNull(rowNew("ExpenseAccountID")) Then
                        f_AL_ExpenseAccountID(intDetails) = rowNew("ExpenseAccountID") & ""
                    Else
                        f_AL_ExpenseAccountID(intDetails) = DBNull.Value
                    End If

                    ' The progress total is the amount scaled by the percent, for example amount
                    ' 200 with 25 percent gives 200 * (25 / 100) = 50. With no percent the full
                    ' amount is used, and an empty amount gives 0.
                    If (rowNew("PercentComplete") & "") <> "" Then
                        fs_PercentComplete(intDetails) = CDbl(rowNew("PercentComplete") & "")
                        fd_MIPercentCompleteToTal(intDetails) = CDbl(fs_MIAmt(intDetails)) * (CDbl(fs_PercentComplete(intDetails)) / 100)
                    Else
                        fs_PercentComplete(intDetails) = ""
                        If Not (CStr(fs_MIAmt(intDetails)) & "") = "" Then
                            fd_MIPercentCompleteToTal(intDetails) = CDbl(fs_MIAmt(intDetails))
                        Else
                            fd_MIPercentCompleteToTal(intDetails) = 0
                        End If
                    End If 'add a flag to the list to indicate if time/expense
                    ' CBool accepts the "True"/"False" text of the flag; an empty value here would
                    ' throw.
                    fb_ExpFlag(intDetails) = CBool(rowNew("ExpFlag") & "")
                    fb_Memo(intDetails) = rowNew("TransactionMemo") & ""
                    'add a row to the datagrid... for easier display of values
                    Dim rowManInv As DataRow = f_dtManInv.NewRow()
                    rowManInv.Item("Description") = rowNew("ManInvDetailDesc")
                    rowManInv.Item("Amount") = rowNew("ManInvDetailAmt")
                    rowManInv.Item("PercentComplete") = rowNew("PercentComplete")
                    rowManInv.Item("Taxpercent") = rowNew("ManInvDetailTaxPerc")
                    rowManInv.Item("TaxAmt") = rowNew("ManInvDetailTaxAmt")
                    rowManInv.Item("TotalAmt") = rowNew("ManInvDetailTot")
                    rowManInv.Item("ArrayNum") = intDetails
                    rowManInv.Item("ExpFlag") = rowNew("ExpFlag")
                    'handle unit and rate
                    rowManInv.Item("ItemUnits") = rowNew("ItemUnits")
                    rowManInv.Item("ItemRate") = rowNew("ItemRate")
                    rowManInv.Item("IncomeAccountID") = rowNew("IncomeAccountID")
                    rowManInv.Item("ExpenseAccountID") = rowNew("ExpenseAccountID")

                    ' When the item type is missing, it is derived from the expense flag: 0 for an
                    ' expense line and 1 for a time line.
                    If IsDBNull(rowNew("ManInvItemType")) Then
                        If rowNew("ExpFlag") = True Then
                            rowManInv.Item("ManInvItemType") = 0 'expense
                        Else
                            rowManInv.Item("ManInvItemType") = 1 'time
                        End If
                    Else
                        rowManInv.Item("ManInvItemType") = rowNew("ManInvItemType")
                    End If
                    rowManInv.Item("ManInvItemID") = rowNew("ManInvItemID") & ""
                    ' Every line belongs to the same transaction, so each pass writes the same
                    ' memo. A failed RTF conversion is ignored and leaves the earlier text in
                    ' place.
                    Try
                        txtMemo.Text = CRTF2Text(rowNew("TransactionMemo") & "")
                    Catch ex As Exception
                    End Try
                    ' After the loop both counters equal the number of lines loaded. For example,
                    ' three lines leave both at 3, so the next new line takes that position.
                    fi_LastRowNum = intDetails + 1
                    fi_RowNum = intDetails + 1
                    f_dtManInv.Rows.Add(rowManInv)
                Next intDetails
                ' Clearing the sort field lets the grid bind in line-number order. The selection
                ' is cleared, and the filled table is stored back in session for later postbacks.
                sortField = ""
                fp_PopulateManualInvoiceGrid(0, False)
                grdManualInv.SelectedIndex = -1
                Session.Item("MInvmyTable") = f_dtManInv

                ' The second query reads the full header row, including columns the join did not
                ' select, such as ClientID, CliConID, RetainageAmount and InvRetainerAmtApplied.
                cmdManInv.CommandText = "SELECT * FROM TransactionTable WHERE TransactionID ='" & TransactionID.ToString & "';"

                ' Clear removes the earlier rows but keeps their columns; Load adds any new header
                ' columns to the same table.
                dt_ManInv.Clear()
                dt_ManInv.Load(cmdManInv.ExecuteReader)

                If dt_ManInv.Rows.Count > 0 Then
                    txtProjectID.Text = dt_ManInv.Rows(0).Item("ProjectID")
                    txtFixedFee.Text = FormatCurrency(dt_ManInv.Rows(0).Item("FixedFee") & "", gs_DecimalPlacesForAmounts)
                    txtMST.Text = FormatCurrency(dt_ManInv.Rows(0).Item("MainserviceTaxamt") & "", gs_DecimalPlacesForAmounts)
                    txtMET.Text = FormatCurrency(dt_ManInv.Rows(0).Item("MainexpenseTaxamt") & "", gs_DecimalPlacesForAmounts)
                    txtInv.Text = dt_ManInv.Rows(0).Item("TransactionInvNum") & ""
                    ' CDate("") throws, so the header must have an InvoiceDate. The day, month and
                    ' year are split across three dropdowns.
                    Dim dtInvDate As Date = CDate(dt_ManInv.Rows(0).Item("InvoiceDate") & "")
                    ddday.SelectedValue = dtInvDate.Day
                    ddMonth.SelectedValue = dtInvDate.Month
                    ddYear.SelectedValue = dtInvDate.Year

                    mskMisc.Text = FormatCurrency(dt_ManInv.Rows(0).Item("TransactionManInvMiscAmt") & "", gs_DecimalPlacesForAmounts)
                    mskDisc.Text = FormatCurrency(dt_ManInv.Rows(0).Item("TransactionInvDiscount") & "", gs_DecimalPlacesForAmounts)
                    mskPaidToday.Text = FormatCurrency(dt_ManInv.Rows(0).Item("TransactionManInvPaidToday") & "", gs_DecimalPlacesForAmounts)
                    ' The client details are loaded from the row values before the current client
                    ' and contact IDs are stored in the page fields.
                    fp_GetClientInfo(dt_ManInv.Rows(0).Item("ClientID") & "", dt_ManInv.Rows(0).Item("CliConID") & "")
                    fs_CurrClientID = dt_ManInv.Rows(0).Item("ClientID") & ""
                    fs_CurrCliConID = dt_ManInv.Rows(0).Item("CliConID") & ""
                    txtRetainage.Text = FormatCurrency(dt_ManInv.Rows(0).Item("RetainageAmount") & "", gs_DecimalPlacesForAmounts)
                    mskRetainer.Text = FormatCurrency(dt_ManInv.Rows(0).Item("InvRetainerAmtApplied") & "", gs_DecimalPlacesForAmounts)
                End If

                ' A blank client ID is shown as a notice in the client label rather than stopping
                ' the load.
                If fs_CurrClientID.Trim = "" Then
                    lblClient.Text = " Missing Client Info"
                End If
                'must load the actual hours and expenses under TE and Exp
                fs_getSelProjectDetail()
            End With
        Catch ex As Exception
            ' Rethrowing with plain Throw keeps the original stack trace. The Finally block only
            ' releases the local row references.
            Throw
        Finally
            rowNew = Nothing
            rowsTrans = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs after the postback's event handlers, so disabling here overrides any enabling
    ''' those handlers did. Resetting the flag makes it take effect only for the request in which an
    ''' invoice was loaded.
    ''' </summary>
    Protected Sub ddPrevInvoice_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPrevInvoice.PreRender
        If mblnEnableDisableControls Then
            DisableManualInvoice(False)
            mblnEnableDisableControls = False
        End If
    End Sub

    ''' <summary>
    ''' A blank selection starts a new invoice but keeps the project ID already typed. Any other
    ''' value is matched against invoice numbers in the session table, and the first match is
    ''' loaded.
    ''' </summary>
    Protected Sub ddPrevInvoice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPrevInvoice.SelectedIndexChanged
        Dim strProjectID As String
        Dim rowsTrans As DataRow()

        If Trim(ddPrevInvoice.SelectedValue) = "" Then
            strProjectID = txtProjectID.Text.Trim
            fp_NewMInvoice()
            'Manual invoice issues.
            txtProjectID.Text = strProjectID
            mblnEnableDisableControls = False
        Else
            rowsTrans = CType(Session.Item("MInvdtInvoice"), DataTable).Select("TransactionInvNum = '" & ddPrevInvoice.SelectedValue.Trim & "'")
            ' When no row in the session table has this invoice number, rowsTrans(0) throws, so
            ' the dropdown values must come from that table.
            fp_GetOldInv(rowsTrans(0).Item("TransactionID"))
            'Dec 05 2016
            mblnEnableDisableControls = True
        End If

        ' The load-from panel visibility is refreshed after both branches.
        fp_SetPannelLoadFromVisible()
    End Sub

    ''' <summary>
    ''' A value of True enables the invoice actions and False disables them. Either way, the budget
    ''' and estimate choices are cleared and the matching invoice-by flags get the same value.
    ''' </summary>
    Private Sub DisableManualInvoice(ByVal EnableDisable As Boolean)
        ddBudget.SelectedValue = ""
        ddEstimate.SelectedValue = ""
        fb_IsInvByBudget = EnableDisable
        fb_IsInvByEstimate = EnableDisable

        cmdProcess.Enabled = EnableDisable
        cmdRefreshTE.Enabled = EnableDisable
        grdManualInv.Enabled = EnableDisable
        cmdTD.Enabled = EnableDisable
        cmdExpDetails.Enabled = EnableDisable
        cmdPrint.Enabled = EnableDisable
        cmdProjJournal.Enabled = EnableDisable
        lnkProcess.Enabled = EnableDisable
        lnkRefreshTE.Enabled = EnableDisable
        lnkTD.Enabled = EnableDisable
        lnkPrint.Enabled = EnableDisable
        lnkExpDetails.Enabled = EnableDisable
        lnkProjJournal.Enabled = EnableDisable
        ' Client-side onclick handlers that return false are added only when disabling, so the
        ' links cannot post back in the browser. The amount fields get onblur handlers of the same
        ' kind.
        If EnableDisable = False Then
            lnkProcess.Attributes.Add("onclick", "javascript:return false;")
            lnkRefreshTE.Attributes.Add("onclick", "javascript:return false;")
            lnkTD.Attributes.Add("onclick", "javascript:return false;")
            lnkExpDetails.Attributes.Add("onclick", "javascript:return false;")
            lnkPrint.Attributes.Add("onclick", "javascript:return false;")
            lnkProjJournal.Attributes.Add("onclick", "javascript:return false;")
            lnkProjJournal.Attributes.Add("onclick", "javascript:return false;")
            mskMisc.Attributes.Add("onblur", "javascript:return false;")
            mskDisc.Attributes.Add("onblur", "javascript:return false;")
            mskRetainer.Attributes.Add("onblur", "javascript:return false;")
            mskPaidToday.Attributes.Add("onblur", "javascript:return false;")
            txtRetainage.Attributes.Add("onblur", "javascript:return false;")
        End If
        txtMemo.ReadOnly = Not EnableDisable

        ' The journal cleanup runs only when its flag is set, and the flag is cleared afterwards
        ' so the delete happens once.
        If fb_DeleteJournalEntries = True Then
            Dim strSql1 = "DELETE FROM ProjectJournal WHERE JType = 5 AND LinkID Like 'ManInv{}'"
            gf_ExecuteQuery(Session("cnGlobal"), strSql1)
            fb_DeleteJournalEntries = False
        End If
    End Sub
    'copied from ManualInv.aspx.vb
    Private Sub fp_CurrTEProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")
        'While deleting the Manual Invoice, change MI to L and reset the checkbox for Time Entry
        Session("ResetTEEL") = True
        ' Marks posted time entries for the project in txtProjectID as 'L' when their bill status
        ' is null, empty or 'N', and stamps each with the session GUID in BRID. The optional date
        ' range narrows which entries change.
        Dim cmdSQL As New OleDbCommand()
        Dim strSQL As String
        Try
            cmdSQL.Connection = Session("cnGlobal")
            cmdSQL.CommandType = CommandType.Text
            ' The provider value picks the SQL form. "SQL" tests posted as -1 or 1, while every
            ' other provider uses a table alias and tests True or 1.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = "UPDATE TimeEntry SET TEBillStatus = 'L', "
                    strSQL = strSQL + "BRID='" & Session("ManInv_SessionGUID").ToString & "'  "
                    strSQL = strSQL + "WHERE (((TEBillStatus) IS NULL Or (TEBillStatus)='' "
                    strSQL = strSQL + "Or (TEBillStatus)='N') AND "
                    ' Only startDate decides whether the range filter is added, so endDate must be
                    ' supplied whenever startDate is. On the SQL branch the dates are passed as
                    ' strings.
                    If startDate <> "" Then
                        strSQL = strSQL + "((TEDate >= ?) AND (TEDate <= ?)) AND "
                        cmdSQL.Parameters.AddWithValue("StartDate", startDate)
                        cmdSQL.Parameters.AddWithValue("EndDate", endDate)
                    End If
                    strSQL = strSQL + "((ProjectID)= ?) AND "
                    strSQL = strSQL + "(TEPosted = -1 or TEPosted = 1));"
                Case Else
                    strSQL = "UPDATE TimeEntry AS TE SET TE.TEBillStatus = 'L' ,"
                    strSQL = strSQL + "TE.BRID='" & Session("ManInv_SessionGUID").ToString & "' "
                    strSQL = strSQL + "WHERE (((TE.TEBillStatus) Is Null Or (TE.TEBillStatus)='' "
                    strSQL = strSQL + "Or (TE.TEBillStatus)='N') AND "
                    If startDate <> "" Then
                        strSQL = strSQL + "((TEDate >= ?) AND (TEDate <= ?)) AND "
                        ' Outside the SQL branch the dates are parsed with the invariant culture,
                        ' so the strings must be in that format or Parse throws.
                        cmdSQL.Parameters.AddWithValue("StartDate", DateTime.Parse(startDate, CultureInfo.InvariantCulture))
                        cmdSQL.Parameters.AddWithValue("EndDate", DateTime.Parse(endDate, CultureInfo.InvariantCulture))
                    End If
                    strSQL = strSQL + "((TE.ProjectID)= ?) AND "
                    strSQL = strSQL + "((TE.TEPosted)=True or TE.TEPosted = 1));"
            End Select
            cmdSQL.CommandText = strSQL
            ' OleDb binds ? placeholders by position, so ProjectID is added last to match the
            ' final placeholder, after any two date parameters.
            cmdSQL.Parameters.AddWithValue("ProjectID", txtProjectID.Text.Trim)
            cmdSQL.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            cmdSQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Does the same reset as the time-entry routine for ExpenseLog: posted expenses for the
    ''' project with ELBilled null, empty or 'N' become 'L' and are stamped with the session GUID.
    ''' </summary>
    Private Sub fp_CurrExpProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")
        'While deleting the Manual Invoice, change MI to L and reset the checkbox for Expense Entry
        Session("ResetTEEL") = True
        Dim cmdSQL As New OleDbCommand()
        Dim strSQL As String
        Try
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = "UPDATE ExpenseLog SET ELBilled = 'L', "
                    strSQL = strSQL + "BRID='" & Session("ManInv_SessionGUID").ToString & "' "
                    strSQL = strSQL + "WHERE (((ELBilled) Is Null Or (ELBilled)='' "
                    strSQL = strSQL + "Or (ELBilled)='N') AND "
                    If startDate <> "" Then
                        strSQL = strSQL + "((ELDate >= ?) AND (ElDate <= ?)) AND "
                        cmdSQL.Parameters.AddWithValue("StartDate", startDate)
                        cmdSQL.Parameters.AddWithValue("EndDate", endDate)
                    End If
                    strSQL = strSQL + "((ProjectID)= ?) AND "
                    strSQL = strSQL + "((ELPosted)= -1 Or (ELPosted)=1 ));"
                Case Else
                    strSQL = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'L' ,"
                    strSQL = strSQL + "EL.BRID='" & Session("ManInv_SessionGUID").ToString & "' "
                    strSQL = strSQL + "WHERE (((EL.ELBilled) Is Null Or (EL.ELBilled)='' "
                    strSQL = strSQL + "Or (EL.ELBilled)='N') AND "
                    If startDate <> "" Then
                        strSQL = strSQL + "((ELDate >= ?) AND (ElDate <= ?)) AND "
                        cmdSQL.Parameters.AddWithValue("StartDate", DateTime.Parse(startDate, CultureInfo.InvariantCulture))
                        cmdSQL.Parameters.AddWithValue("EndDate", DateTime.Parse(endDate, CultureInfo.InvariantCulture))
                    End If
                    strSQL = strSQL + "((EL.ProjectID)= ?) AND "
                    strSQL = strSQL + "((EL.ELPosted)=True Or (EL.ELPosted)=1 ));"
            End Select
            ' The date parameters were added inside the Select, before ProjectID here, which keeps
            ' the parameter order in step with the ? placeholders in the text.
            With cmdSQL
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Parameters.AddWithValue("ProjectID", txtProjectID.Text.Trim)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            Throw
        Finally
            cmdSQL.Dispose()
        End Try

    End Sub
    'end of copy from ManualInv.aspx.vb

End Class
