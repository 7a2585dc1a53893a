' Loads posted time entries for the entered project and date range into the manual invoice table
' f_dtManInv, and fills a set of parallel per-row arrays that share each row's ArrayNum index. One
' OleDb query is built, either one row per entry or grouped by ActivityID and TEBill, with SQL
' Server or Access syntax chosen from the Session gs_DataProvider value. Each record then becomes
' a table row with its amount, tax percent, tax amount and total. A normal call clears the table
' and numbers rows from 0. With lb_FromBS True, only extra-work entries are read, and they are
' appended after fi_RowNum beneath an Extra Time header row. fi_RowNum and fi_LastRowNum end at
' the next free row number.
Imports System
Imports System.Data
Imports System.Math
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

#Region " TimeEntry Functions"
    '******************************************************************************************************
    '* Populates the Project Tasks grid control with information that meets the given search criteria
    '* code taken from procedure of same name in TimeSheet timeentrypopulatecode
    '* but adapted to this form by removing references to ad table etc and using DrowDowns rather than formfields and other
    '* chaages
    ' ***************************************************************************************************
    Private Sub fp_PopupateGridTE(Optional ByVal lb_FromBS As Boolean = False)

        Dim ls_Amount As Double
        Dim ls_SrchDateFromUS As String
        Dim ls_SrchDateToUS As String
        Dim ls_SQLString As String = ""
        Dim loCmd As New OleDbCommand
        Dim loDr As OleDbDataReader = Nothing
        Dim lb_ExtraWorkHdrRequired As Boolean = False
        ' Holds the current record's description and carries over between iterations; it is still
        ' empty when the Extra Time header is built on the first record, so that row's label is
        ' just Extra Time.
        Dim ls_HdrString As String = ""
        Dim ldr_ManInvRow As DataRow
        Dim ls_TaxPercentAdvTE As Double   'stores the Tax Percent associcated with Time Entry
        Dim ld_TEAmountSum As Double
        Dim ls_TEAmount As Double          'Stores the Time Entry Tax amount
        Dim ls_TEDescriptionAdvTE As String    'Stores Time Entry Description along with date
        ' Shared index: the same value goes into the DataRow's ArrayNum column and selects the
        ' slot written in every parallel array for that row.
        Dim li_RowNum As Integer
        ' Makes the Extra Time header be inserted once, and only if the query returns at least one
        ' record.
        Dim lb_Isfirstrecord As Boolean
        Dim ld_ManInvAmt As Double         'Stores Item Amount(Time Entry Amount + Time Entry Tax)

        ' With no project ID, nothing is queried, and the existing table rows and row counters are
        ' left untouched.
        If txtProjectID.Text.Trim = "" Then
            ' No project selected
        Else
            Try
                ls_SrchDateFromUS = mdlGProc.gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue) '' Conert the date to a string
                ls_SrchDateToUS = mdlGProc.gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
                ' CDate throws if the dropdowns form an impossible date, such as day 31 in a
                ' 30-day month; that lands in the Catch below and shows the alert instead of
                ' loading rows.
                ls_SrchDateFromUS = mdlGProc.MakeUSDATE(CDate(ls_SrchDateFromUS), False)                                 ' Convert string into a date that will make the database happy with any server regionaol seetings
                ls_SrchDateToUS = mdlGProc.MakeUSDATE(CDate(ls_SrchDateToUS), False)
                ' Per-entry mode returns one row for each time entry, with its own rate, tax
                ' columns and WUD.
                If Not chkGroupbyItem.Checked Then
                    ls_SQLString = "SELECT TEDate as pTEDate, TEBill as pTEBill, TEHours as pTEHours, TEDescription as pTEDescription,ActivityID as pActivityID, "  ' select all time entries for the project that are not yet billed
                    ls_SQLString = ls_SQLString & "TEBillRate as pTEBillRate, TETax1 as pTETax1, TETax2 as pTETax2, TETax3 as pTETax3, WUD as pWUD, "
                    ls_SQLString = ls_SQLString & "IncomeAccountID,ExpenseAccountID, "
                    'Calculate tax amount
                    ls_SQLString = ls_SQLString & " (TEHours*TEBillRate*(1+("
                    ' The charge amount is hours x rate x (1 + total tax percent / 100) x WUD; for
                    ' example, 2 hours at 50 with taxes 5 and 7 and WUD 1 gives 2 x 50 x 1.12 =
                    ' 112.
                    If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                        ls_SQLString = ls_SQLString & "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                    Else
                        ls_SQLString = ls_SQLString & "IIF(TETax1 = NULL ,0,TETax1) + IIF(TETax2 = NULL ,0,TETax2) + IIF(TETax3 = NULL ,0,TETax3)"
                    End If
                    ls_SQLString = ls_SQLString & ")/100))*WUD AS pChargeAmount "
                    ' Only posted entries (TEPosted=-1) with TEBillStatus 'L' for this project are
                    ' taken; the single ? marker is filled positionally by the one OleDb parameter
                    ' added before execution.
                    ls_SQLString = ls_SQLString & "FROM TimeEntry " _
                                   & "WHERE TEBillStatus='L' AND ProjectID=? AND TEPosted=-1 AND (TEDate BETWEEN "
                    ' Date literals and the BRID GUID need provider-specific delimiters: quoted
                    ' strings for SQL, and # around dates plus the {guid {...}} form for the other
                    ' provider.
                    Select Case Session("gs_DataProvider").ToString.ToUpper
                        Case "SQL"
                            ls_SQLString = ls_SQLString & "'" & ls_SrchDateFromUS & "' AND '" _
                                            & ls_SrchDateToUS & "') "
                            ls_SQLString = ls_SQLString & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}'"

                        Case Else
                            ls_SQLString = ls_SQLString & "#" & ls_SrchDateFromUS & "# AND #" _
                                           & ls_SrchDateToUS & "#) "
                            ls_SQLString = ls_SQLString & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}}"

                    End Select
                    ' if from basic service then if Extra work select for costing
                    If lb_FromBS = True Then
                        ' Narrowing to TEXtraWork=-1 is what lets these rows sit under the Extra
                        ' Time header that the loop inserts in basic-service mode.
                        ls_SQLString = ls_SQLString & "AND TimeEntry.TEXtraWork=-1  "
                    End If

                    ' When the box is unchecked, only TEBill values -1 and 1 come back, so the No
                    ' Charge branch in the loop can only run when non-billable items are
                    ' requested.
                    If Not chkNonBilllableItems.Checked Then
                        ls_SQLString = ls_SQLString & "AND (TEBill=-1 or TEBill = 1)"
                    End If

                    ls_SQLString = ls_SQLString & " ORDER BY TEDate;"
                Else   ' Group by Item ID 

                    ' Grouped mode collapses each ActivityID and TEBill pair into one row. Hours
                    ' already include WUD, so pWUD is fixed at 1, and the rate is an hour-weighted
                    ' average: 2 h at 50 and 3 h at 60 give (100 + 180) / 5 = 56.
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        ls_SQLString = "SELECT MAX(TEDate) as pTEDate, TEBill as pTEBill, SUM(TEHours*WUD) as pTEHours, MAX(TEDescription) as pTEDescription,ActivityID as pActivityID, "  ' select all time entries for the project that are not yet billed
                        ' Each CASE returns 0 instead of dividing by zero when the group has no
                        ' hours, or no billed amount for the tax averages; the tax columns are
                        ' weighted by billed amount, not hours.
                        ls_SQLString = ls_SQLString & "CASE WHEN SUM(TEHours)=0 THEN 0 ELSE (SUM(TEBillRate*TEHours)/SUM(TEHours)) END as pTEBillRate, "
                        ls_SQLString = ls_SQLString & "CASE WHEN SUM(TEHours*TEBillRate)=0 THEN 0 ELSE (SUM(TETax1*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) END as pTETax1, "
                        ls_SQLString = ls_SQLString & "CASE WHEN SUM(TEHours*TEBillRate)=0 THEN 0 ELSE (SUM(TETax2*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) END as pTETax2, "
                        ls_SQLString = ls_SQLString & "CASE WHEN SUM(TEHours*TEBillRate)=0 THEN 0 ELSE (SUM(TETax3*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) END as pTETax3, "
                        ls_SQLString = ls_SQLString & "1 as pWUD "

                        ' Account IDs are not grouping columns, so MAX picks one value per group.
                        ls_SQLString = ls_SQLString & ",MAX(TimeEntry.IncomeAccountID) as IncomeAccountID,MAX(TimeEntry.ExpenseAccountID) As ExpenseAccountID "

                    Else ' Access SQL
                        ' Same aggregates in Access syntax, with IIF doing the divide-by-zero
                        ' guard.
                        ls_SQLString = "SELECT MAX(TEDate) as pTEDate, TEBill as pTEBill, SUM(TEHours*WUD) as pTEHours, MAX(TEDescription) as pTEDescription,ActivityID as pActivityID, "
                        ls_SQLString = ls_SQLString & "IIF(SUM(TEHours)=0, 0, (SUM(TEBillRate*TEHours)/SUM(TEHours))) as pTEBillRate, "
                        ls_SQLString = ls_SQLString & "IIF(SUM(TEHours*TEBillRate)=0, 0, (SUM(TETax1*TEHours*TEBillRate)/SUM(TEHours*TEBillRate))) as pTETax1, "
                        ls_SQLString = ls_SQLString & "IIF(SUM(TEHours*TEBillRate)=0, 0, (SUM(TETax2*TEHours*TEBillRate)/SUM(TEHours*TEBillRate))) as pTETax2, "
                        ls_SQLString = ls_SQLString & "IIF(SUM(TEHours*TEBillRate)=0, 0, (SUM(TETax3*TEHours*TEBillRate)/SUM(TEHours*TEBillRate))) as pTETax3, "
                        ls_SQLString = ls_SQLString & "1 as pWUD "

                        ls_SQLString = ls_SQLString & ",MAX(TimeEntry.IncomeAccountID) as IncomeAccountID,MAX(TimeEntry.ExpenseAccountID) As ExpenseAccountID "

                    End If

                    'Calculate tax amount
                    ls_SQLString = ls_SQLString & " ,SUM((TEHours*TEBillRate*(1+("
                    ' Here pChargeAmount is the sum of each entry's taxed charge; the loop later
                    ' backs the group's effective tax percent out of it.
                    If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                        ls_SQLString = ls_SQLString & "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                    Else
                        ls_SQLString = ls_SQLString & "IIF(TETax1 IS NULL ,0,TETax1) + IIF(TETax2 IS NULL ,0,TETax2) + IIF(TETax3 IS NULL ,0,TETax3)"
                    End If
                    ls_SQLString = ls_SQLString & ")/100))*WUD) AS pChargeAmount "
                    ls_SQLString = ls_SQLString & "FROM TimeEntry " _
                                   & "WHERE TEBillStatus='L' AND ProjectID=? AND TEPosted=-1 AND (TEDate BETWEEN "

                    Select Case Session("gs_DataProvider").ToString.ToUpper
                        Case "SQL"
                            ls_SQLString = ls_SQLString & "'" & ls_SrchDateFromUS & "' AND '" _
                                            & ls_SrchDateToUS & "') "
                            ls_SQLString = ls_SQLString & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}'"

                        Case Else
                            ls_SQLString = ls_SQLString & "#" & ls_SrchDateFromUS & "# AND #" _
                                           & ls_SrchDateToUS & "#) "
                            ls_SQLString = ls_SQLString & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}}"

                    End Select
                    ' if from basic service then if Extra work select for costing
                    If lb_FromBS = True Then
                        ls_SQLString = ls_SQLString & "AND TimeEntry.TEXtraWork=-1  "
                    End If

                    If Not chkNonBilllableItems.Checked Then
                        ls_SQLString = ls_SQLString & "AND (TEBill=-1 or TEBill = 1)"
                    End If

                    ' Grouping on TEBill as well keeps billable and no-charge entries of the same
                    ' activity in separate rows, so each can take its own branch in the loop.
                    ls_SQLString = ls_SQLString & "GROUP BY ActivityID, TEBill "
                    ' Ordering must use the aggregate because TEDate itself is not grouped.
                    ls_SQLString = ls_SQLString & " ORDER BY MAX(TEDate);"


                End If
                ' The connection comes from the session and is neither opened nor closed here;
                ' ExecuteReader needs it to be open already.
                loCmd = New OleDbCommand(ls_SQLString, Session("cnGlobal"))
                loCmd.Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)
                loDr = loCmd.ExecuteReader()
                '*****************************************
                If lb_FromBS = False Then
                    ' Only a normal load clears the table; in basic-service mode the rows already
                    ' present stay, and the new ones follow them.
                    If Not f_dtManInv Is Nothing Then    'If table exists then clear the existing entries from table
                        f_dtManInv.Clear()
                    End If
                End If
                ' clear existing entries in table
                If lb_FromBS = True Then
                    ' Continuing from fi_RowNum keeps ArrayNum and the array slots of appended
                    ' rows from overlapping those of rows already loaded.
                    li_RowNum = fi_RowNum
                Else
                    li_RowNum = 0
                End If
                lb_Isfirstrecord = True
                ' Each record produces exactly one table row, plus one header row before the first
                ' record in basic-service mode.
                While loDr.Read()
                    If chkShowDates.Checked Then
                        ' The date prefix is padded on the left to 19 characters so the
                        ' descriptions line up when dates are shown.
                        ls_TEDescriptionAdvTE = DateValue(loDr("pTEDate")) & " - "
                        ls_TEDescriptionAdvTE = ls_TEDescriptionAdvTE.PadLeft(19, " "c)
                    Else
                        ls_TEDescriptionAdvTE = ""
                    End If
                    ' The header row carries zero amounts and does not call fp_AddListEntry; its
                    ' arrays are written at its own row number, and the counter then advances so
                    ' the first entry gets the next slot.
                    If lb_Isfirstrecord And lb_FromBS = True Then
                        ldr_ManInvRow = f_dtManInv.NewRow()
                        ldr_ManInvRow("Description") = ls_HdrString & "Extra Time"
                        ldr_ManInvRow("Amount") = 0
                        ldr_ManInvRow("PercentComplete") = System.DBNull.Value
                        ldr_ManInvRow("Taxpercent") = 0
                        ldr_ManInvRow("TaxAmt") = 0
                        ldr_ManInvRow("ArrayNum") = li_RowNum
                        ldr_ManInvRow("ExpFlag") = False
                        ldr_ManInvRow("ManInvItemID") = ""
                        ldr_ManInvRow("ManInvItemType") = 1
                        f_dtManInv.Rows.Add(ldr_ManInvRow)                 ' Add the newly created row to the table
                        fs_MIDescription.Item(li_RowNum) = ls_HdrString        ' store the Description
                        fs_MIAmt.Item(li_RowNum) = 0      ' Store the Item Amount
                        fs_PercentComplete.Item(li_RowNum) = ""          ' Store Percentage of Completion
                        fd_MITax.Item(li_RowNum) = 0                 ' Store Item Tax
                        fd_MITaxAmt.Item(li_RowNum) = 0              ' Store Tax Amount
                        fd_MITot.Item(li_RowNum) = 0                     ' Store Total Item Amount (Amount+ Taxes)
                        fd_MIPercentCompleteToTal.Item(li_RowNum) = 0    ' Store cumilative total of complete so far
                        fb_ExpFlag.Item(li_RowNum) = False              ' Flag to see if entry coming from expenses
                        li_RowNum = li_RowNum + 1
                        lb_Isfirstrecord = False
                    End If
                    ls_HdrString = ls_TEDescriptionAdvTE & loDr("pTEDescription")

                    ' A TEBill of 0 marks a no-charge entry; it becomes a zero-value row, with
                    ' rate and units also 0, so it appears on the invoice without adding to the
                    ' totals.
                    If loDr("pTEBill") = 0 Then
                        ldr_ManInvRow = f_dtManInv.NewRow()
                        ldr_ManInvRow("Description") = ls_HdrString & " (No Charge)"
                        ldr_ManInvRow("Amount") = 0
                        ldr_ManInvRow("PercentComplete") = System.DBNull.Value
                        ldr_ManInvRow("Taxpercent") = 0
                        ldr_ManInvRow("TaxAmt") = 0
                        ldr_ManInvRow("ArrayNum") = li_RowNum
                        ldr_ManInvRow("ExpFlag") = False
                        ldr_ManInvRow("ManInvItemID") = loDr("pActivityID") & ""
                        ldr_ManInvRow("ManInvItemType") = "1"
                        ldr_ManInvRow("ItemRate") = 0
                        ldr_ManInvRow("ItemUnits") = 0
                        ' In both branches fp_AddListEntry is called before any parallel array is
                        ' written at li_RowNum.
                        fp_AddListEntry()
                        fs_MIDescription.Item(li_RowNum) = ls_HdrString        ' store the Description
                        fs_MIAmt.Item(li_RowNum) = 0      ' Store the Item Amount
                        fs_PercentComplete.Item(li_RowNum) = ""          ' Store Percentage of Completion
                        fd_MITax.Item(li_RowNum) = 0                 ' Store Item Tax
                        fd_MITaxAmt.Item(li_RowNum) = 0              ' Store Tax Amount
                        fd_MITot.Item(li_RowNum) = 0                     ' Store Total Item Amount (Amount+ Taxes)
                        fd_Rate.Item(li_RowNum) = 0
                        fd_Units.Item(li_RowNum) = 0
                        fd_MIPercentCompleteToTal.Item(li_RowNum) = 0    ' Store cumilative total of complete so far
                        fb_ExpFlag.Item(li_RowNum) = False              ' Flag to see if entry coming from expenses
                        fs_ItemID.Item(li_RowNum) = loDr("pActivityID") & ""
                        fs_ItemType.Item(li_RowNum) = "1"
                        f_dtManInv.Rows.Add(ldr_ManInvRow)
                    Else  ' Keep Processing
                        ' Amount is hours x rate x WUD; in grouped mode WUD is already folded into
                        ' hours and pWUD is 1, so the last multiply changes nothing.
                        ld_TEAmountSum = (loDr("pTehours") * loDr("pTeBillRate")) ' Calculate the amount to be billed
                        ld_TEAmountSum = ld_TEAmountSum * loDr("pWUD")
                        ' Grouped rows have no single tax total, so the percent is taken from how
                        ' far the taxed charge exceeds the plain amount: a charge of 112 on an
                        ' amount of 100 gives (112 - 100) / 100 x 100 = 12 percent.
                        If chkGroupbyItem.Checked Then
                            'Tax% = (SUM(Chargeable amount)-Actual Time amount)/Actual Time amount
                            If ld_TEAmountSum = 0 Then ls_TaxPercentAdvTE = 0 Else ls_TaxPercentAdvTE = ((loDr("pChargeAmount") - ld_TEAmountSum) / ld_TEAmountSum) * 100
                        Else
                            ' Per-entry rows add up whichever tax columns are present; a DBNull
                            ' column reads as empty text and is skipped, so taxes of 5, 7 and null
                            ' give 12 percent.
                            ls_TaxPercentAdvTE = 0
                            If loDr("pTETax1").ToString <> "" Then ls_TaxPercentAdvTE = ls_TaxPercentAdvTE + loDr("pTETax1")
                            If loDr("pTETax2").ToString <> "" Then ls_TaxPercentAdvTE = ls_TaxPercentAdvTE + loDr("pTETax2")
                            If loDr("pTETax3").ToString <> "" Then ls_TaxPercentAdvTE = ls_TaxPercentAdvTE + loDr("pTETax3")
                        End If
                        ' Tax amount is computed on the unrounded amount: 12 percent on 100 gives
                        ' 12.
                        ls_TEAmount = ls_TaxPercentAdvTE * 0.01 * ld_TEAmountSum  ' Calculate tax amount
                        ' Recomputing the percent from the tax amount gives the same figure,
                        ' except that a zero amount forces it to 0.
                        If ld_TEAmountSum = 0 Then
                            ls_TaxPercentAdvTE = 0
                        Else
                            ls_TaxPercentAdvTE = (ls_TEAmount / ld_TEAmountSum) * 100  'calculate Tax%
                        End If
                        ' FormatNumber rounds with its default digit setting, and the resulting
                        ' text converts back to Double; because this happens after the tax step,
                        ' tax is based on the unrounded amount.
                        ld_TEAmountSum = FormatNumber(ld_TEAmountSum)
                        ls_TEAmount = FormatNumber(ls_TEAmount)
                        ldr_ManInvRow = f_dtManInv.NewRow()
                        ldr_ManInvRow("Description") = ls_HdrString
                        ldr_ManInvRow("Amount") = ld_TEAmountSum
                        ldr_ManInvRow("PercentComplete") = System.DBNull.Value
                        ' The stored tax percent is rounded to the Session No_Decimals setting,
                        ' while fd_MITax below keeps the unrounded value.
                        ldr_ManInvRow("Taxpercent") = FormatNumber(ls_TaxPercentAdvTE, CInt(Session("No_Decimals")))
                        ldr_ManInvRow("TaxAmt") = ls_TEAmount
                        ' The total is the rounded amount plus the rounded tax, for example 100 +
                        ' 12 = 112.
                        ldr_ManInvRow("TotalAmt") = (ld_TEAmountSum + ls_TEAmount)
                        ldr_ManInvRow("ArrayNum") = li_RowNum
                        ldr_ManInvRow("ExpFlag") = False
                        ldr_ManInvRow("ManInvItemID") = loDr("pActivityID") & ""
                        ldr_ManInvRow("ManInvItemType") = "1"

                        fp_AddListEntry()
                        ldr_ManInvRow("ItemRate") = loDr("pTEBillRate")
                        fd_Rate.Item(li_RowNum) = loDr("pTEBillRate")
                        ldr_ManInvRow("ItemUnits") = loDr("pTEHours")
                        fd_Units.Item(li_RowNum) = loDr("pTEHours")

                        ' Null account IDs are carried through as DBNull in both the row and its
                        ' array; any other value goes to the array as text.
                        If loDr("IncomeAccountID") Is System.DBNull.Value Then
                            ldr_ManInvRow("IncomeAccountID") = System.DBNull.Value
                            f_AL_IncomeAccountID.Item(li_RowNum) = System.DBNull.Value
                        Else
                            ldr_ManInvRow("IncomeAccountID") = loDr("IncomeAccountID")
                            f_AL_IncomeAccountID.Item(li_RowNum) = loDr("IncomeAccountID").ToString
                        End If
                        If loDr("ExpenseAccountID") Is System.DBNull.Value Then
                            ldr_ManInvRow("ExpenseAccountID") = System.DBNull.Value
                            f_AL_ExpenseAccountID.Item(li_RowNum) = System.DBNull.Value
                        Else
                            ldr_ManInvRow("ExpenseAccountID") = loDr("ExpenseAccountID")
                            f_AL_ExpenseAccountID.Item(li_RowNum) = loDr("ExpenseAccountID").ToString
                        End If

                        ldr_ManInvRow("ItemRate") = loDr("pTEBillRate")
                        fd_Rate.Item(li_RowNum) = loDr("pTEBillRate")

                        ldr_ManInvRow("ItemUnits") = loDr("pTEHours")
                        fd_Units.Item(li_RowNum) = loDr("pTEHours")

                        fs_MIDescription.Item(li_RowNum) = ls_HdrString
                        fs_MIAmt.Item(li_RowNum) = ld_TEAmountSum            ' Store the Item Amount
                        fs_PercentComplete.Item(li_RowNum) = ""          ' Store Percentage of Completion
                        fd_MITax.Item(li_RowNum) = ls_TaxPercentAdvTE           ' Store Item Tax
                        fd_MITaxAmt.Item(li_RowNum) = ls_TEAmount           ' Store Tax Amount
                        fd_MITot.Item(li_RowNum) = ld_TEAmountSum + ls_TEAmount           ' Store Total Item Amount (Amount+ Taxes)
                        ' For time entries the cumulative completion total is simply the full item
                        ' amount.
                        fd_MIPercentCompleteToTal.Item(li_RowNum) = ld_TEAmountSum                    ' Store cumilative total of complete so far
                        fb_ExpFlag.Item(li_RowNum) = False              ' Flag to see if entry coming from expenses
                        fs_ItemID.Item(li_RowNum) = loDr("pActivityID") & ""
                        fs_ItemType.Item(li_RowNum) = "1"

                        f_dtManInv.Rows.Add(ldr_ManInvRow)
                    End If
                    ' The counter advances for billable and no-charge rows alike, keeping ArrayNum
                    ' equal to the array index for every row.
                    li_RowNum = li_RowNum + 1
                End While
                ' Saving the next free number lets a later basic-service call append after these
                ' rows.
                fi_RowNum = li_RowNum
                fi_LastRowNum = fi_RowNum

            Catch ex As Exception   'Trap Errors
                ' Any failure, whether in building the query, executing it or reading a row, shows
                ' this alert. Rows added before the failure stay in the table, and fi_RowNum is
                ' not updated.
                Alert.Show("The time entries could not be loaded for the selected date range.", "alert")
            Finally
                ' The reader is closed and the command disposed whether or not the load succeeded;
                ' the session connection itself stays open.
                If loDr IsNot Nothing Then
                    loDr.Close()
                End If
                If loCmd IsNot Nothing Then
                    loCmd.Dispose()
                End If

                ldr_ManInvRow = Nothing

            End Try
        End If

    End Sub

#End Region
End Class
