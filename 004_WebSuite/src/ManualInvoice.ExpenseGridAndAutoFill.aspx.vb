' Builds the expense part of a manual invoice from the current project's expense log and drives
' the auto-fill that rebuilds the whole invoice grid. Per-user state lives in Session through the
' small properties at the top. AutoFill clears the shared DataTable, resets counters, runs the
' entry-processing helpers unless the entries were edited in the details screen, and then appends
' time rows and expense rows in that order. Each appended row is written both to f_dtManInv and to
' parallel arrays at the same index, which continues from fi_RowNum. fp_TD_Click copies invoice
' context into Session, checks with fp_TimeEntriesExist that matching time entries exist, and only
' then opens the details screen.
Option Strict Off
Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Stored in Session so the value survives postbacks. An unset key reads as 0 through CInt, and
    ''' -1 marks the time entries as already processed for the current fill.
    ''' </summary>
    Private Property fi_CurrTEProcessed() As Integer
        Get
            Return CInt(Session("ManInv_CurrTEProcessed"))
        End Get
        Set(ByVal value As Integer)
            Session("ManInv_CurrTEProcessed") = value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as the time counter. AutoFill zeroes it before processing and sets it to -1
    ''' once the fill has run.
    ''' </summary>
    Private Property fi_CurrExpProcessed() As Integer
        Get
            Return CInt(Session("ManInv_CurrExpProcessed"))
        End Get
        Set(ByVal value As Integer)
            Session("ManInv_CurrExpProcessed") = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the current client ID. AutoFill saves it and writes it back around the reset and
    ''' retainer calls, so the client selection outlives the refill.
    ''' </summary>
    Private Property fs_CurrClientID() As String
        Get
            Return CStr(Session("ManInv_CurrClientID"))
        End Get
        Set(ByVal value As String)
            Session("ManInv_CurrClientID") = value
        End Set
    End Property
    ''' <summary>
    ''' Client contact ID, kept across AutoFill the same way as the client ID. An unset key reads as
    ''' Nothing through CStr.
    ''' </summary>
    Private Property fs_CurrCliConID() As String
        Get
            Return CStr(Session("ManInv_CurrCliConID"))
        End Get
        Set(ByVal value As String)
            Session("ManInv_CurrCliConID") = value
        End Set
    End Property
    ''' <summary>
    ''' fp_TD_Click sets this to True on every click, even when no project is selected. An unset key
    ''' reads as False.
    ''' </summary>
    Private Property fb_TEDetailsClicked() As Boolean
        Get
            Return CBool(Session("ManInv_TEDetailsClicked"))
        End Get
        Set(ByVal value As Boolean)
            Session("ManInv_TEDetailsClicked") = value
        End Set
    End Property
    ''' <summary>
    ''' When True, the next AutoFill deletes type 5 project journal rows whose LinkID matches
    ''' 'ManInv{}' and then clears the flag, so the delete runs once per request.
    ''' </summary>
    Private Property fb_DeleteJournalEntries() As Boolean
        Get
            Return CBool(Session("ManInv_DeleteJournalEntries"))
        End Get
        Set(ByVal value As Boolean)
            Session("ManInv_DeleteJournalEntries") = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the project's expense log rows for the chosen dates and session BRID and appends one
    ''' invoice row per entry, or one per ExpID and billable pair when grouping is on. Indexes start
    ''' at fi_RowNum, and on success both fi_RowNum and fi_LastRowNum are left at the next free
    ''' index. When lb_FromBS is set, non-billable entries are always filtered out and an "Expenses"
    ''' heading row is inserted before the first entry.
    ''' </summary>
    Private Sub fp_PopupateGridEL(Optional ByVal lb_FromBS As Boolean = False)
        Dim ls_MIDesc, ls_ExpSQL, ls_dtFrom, ls_dtTo, ls_ManInvItemID As String
        ls_ExpSQL = ""
        Dim cmdExecute As OleDbCommand
        Dim cmdExecuteReader As OleDbDataReader
        ' Starts as Nothing so the Finally block can tell whether a reader was ever opened.
        cmdExecuteReader = Nothing
        Dim lr_NewRow As DataRow
        cmdExecute = New OleDbCommand
        ls_MIDesc = ""
        ' With no project nothing is appended, and fi_RowNum and fi_LastRowNum keep their earlier
        ' values.
        If txtProjectID.Text.Trim = "" Then
            Exit Sub
        End If
        Try
            ls_dtFrom = mdlGProc.gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            ls_dtTo = mdlGProc.gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            ' The dates go into the SQL text as literals, so they are converted to US order here.
            ' A date the dropdowns cannot form makes CType throw, and the Catch block reports the
            ' failure.
            ls_dtFrom = mdlGProc.MakeUSDATE(CType(ls_dtFrom, Date), False)
            ls_dtTo = mdlGProc.MakeUSDATE(CType(ls_dtTo, Date), False)
            ' Ungrouped mode selects each entry as stored, one row per expense log record.
            If chkGroupbyItem.Checked = False Then
                ls_ExpSQL = "SELECT ELDate as pELDate,ELDescription as pELDescription, ExpID as pExpID,ELUnits as pELUnits, "
                ls_ExpSQL = ls_ExpSQL & "ELCost as pELCost, ELMarkup as pELMarkup, ELChgAmt as pELChgAmt, ELBillable as pELBillable, "
                ls_ExpSQL = ls_ExpSQL & "ELTax1 as pELTax1, ELTax2 as pELTax2, ELTax3 as pELTax3, WUD as pWUD "
                ls_ExpSQL = ls_ExpSQL & ",IncomeAccountID,ExpenseAccountID "
                ls_ExpSQL = ls_ExpSQL & " FROM ExpenseLog "
                ls_ExpSQL = ls_ExpSQL & "WHERE ELBilled='L' AND ProjectID= ? AND ELPosted=-1 AND (ELDate BETWEEN "
                ' "SQL" gets quoted date literals and a quoted GUID string. Any other provider
                ' value gets Jet-style #date# literals and the {guid {...}} form.
                Select Case Session("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        ls_ExpSQL = ls_ExpSQL & "'" & ls_dtFrom & "' AND '" & ls_dtTo & "')"
                        ls_ExpSQL = ls_ExpSQL & " AND BRID = '{" + Session("ManInv_SessionGUID").ToString + "}'"
                    Case Else
                        ls_ExpSQL = ls_ExpSQL & "#" & ls_dtFrom & "# AND #" & ls_dtTo & "#)"
                        ls_ExpSQL = ls_ExpSQL & " AND BRID = {guid {" + Session("ManInv_SessionGUID").ToString + "}}"
                End Select
                ' Or evaluates both sides, and the filter is added when the non-billable box is
                ' unchecked or the call comes from BS. ELBillable values -1 and 1 both count as
                ' billable.
                If chkNonBilllableItems.Checked = False Or lb_FromBS Then
                    ls_ExpSQL = ls_ExpSQL & " AND (Elbillable=-1 or ElBillable = 1) "
                End If
                ls_ExpSQL = ls_ExpSQL & " ORDER BY ELDate;"
            Else
                ' Grouped mode returns one row per ExpID and ELBillable pair. Dates and
                ' descriptions come from MAX, units are summed, and cost is a markup-weighted
                ' average.
                ls_ExpSQL = "SELECT MAX(ELDate) as pELDate,MAX(ELDescription) as pELDescription, ExpID as pExpID,SUM(ELUnits) as pELUnits, "
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ' pELCost = sum(cost*units*(1+markup/100)) / sum(units*(1+markup/100)), with a
                    ' zero denominator replaced by 1. For example, cost 10 × 2 units at 0% plus
                    ' cost 20 × 1 unit at 100% gives (20+40)/(2+2) = 15.
                    ls_ExpSQL += "(SUM(ELCost*ELUnits*(1+ELMarkup/100))/CASE WHEN SUM(ELUnits*(1+ELMarkup/100))=0 THEN 1 Else SUM(ELUnits*(1+ELMarkup/100)) END) as pELCost, "
                Else
                    ls_ExpSQL += "(SUM(ELCost*ELUnits*(1+ELMarkup/100))/IIF(SUM(ELUnits*(1+ELMarkup/100))=0,1,SUM(ELUnits*(1+ELMarkup/100)))) as pELCost, "
                End If

                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ' Markup is averaged with cost×units as the weight. With the same two entries:
                    ' (0 + 20×1×100) / (20+20) = 50.
                    ls_ExpSQL += "(SUM(ELCost*ELUnits*ELMarkup)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELMarkup, "
                Else
                    ls_ExpSQL += "(SUM(ELCost*ELUnits*ELMarkup)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELMarkup, "
                End If
                ls_ExpSQL += "SUM(ELChgAmt) as pELChgAmt, "
                ls_ExpSQL += "ELBillable as pELBillable, "
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    ' Each of the three tax rates is averaged with cost×units as the weight, and a
                    ' zero total cost divides by 1 instead.
                    ls_ExpSQL += "(SUM(ELCost*ELTax1*ELUnits)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELTax1, (SUM(ELCost*ELTax2*ELUnits)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELTax2, (SUM(ELCost*ELTax3*ELUnits)/CASE WHEN SUM(ELCost*ELUnits)=0 THEN 1 Else SUM(ELCost*ELUnits) END) as pELTax3"
                Else
                    ls_ExpSQL += "(SUM(ELCost*ELTax1*ELUnits)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELTax1, (SUM(ELCost*ELTax2*ELUnits)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELTax2, (SUM(ELCost*ELTax3*ELUnits)/IIF(SUM(ELCost*ELUnits)=0,1,SUM(ELCost*ELUnits))) as pELTax3"
                End If

                ls_ExpSQL += ", AVG(WUD) as pWUD "
                ls_ExpSQL += ", MAX(PurchaseTaxRate) AS PurchaseTaxRate  "

                ls_ExpSQL += ",MAX(ExpenseLog.IncomeAccountID) as IncomeAccountID,MAX(ExpenseLog.ExpenseAccountID) As ExpenseAccountID "
                ls_ExpSQL += "FROM ExpenseLog "
                ls_ExpSQL += "WHERE (((ELBilled)='L') AND "
                ls_ExpSQL = ls_ExpSQL & "((ProjectID)= ?) "
                ls_ExpSQL += "AND ((ELPosted)=-1)) "
                Select Case UCase(Session("gs_DataProvider").ToString())
                    Case "SQL"
                        ls_ExpSQL = ls_ExpSQL & " AND (ELDate BETWEEN '" & ls_dtFrom & "' AND '" & ls_dtTo & "') "
                        ls_ExpSQL = ls_ExpSQL & " AND BRID = '{" + Session("ManInv_SessionGUID").ToString + "}'"
                    Case Else
                        ls_ExpSQL = ls_ExpSQL & " AND (ELDate BETWEEN #" & ls_dtFrom & "# AND #" & ls_dtTo & "#) "
                        ls_ExpSQL = ls_ExpSQL & " AND BRID = {guid {" + Session("ManInv_SessionGUID").ToString + "}}"
                End Select
                If chkNonBilllableItems.Checked = False Or lb_FromBS Then
                    ls_ExpSQL = ls_ExpSQL & " AND (Elbillable=-1 or ElBillable = 1) "
                End If
                ' Grouping by ELBillable as well keeps no-charge entries of an ExpID apart from
                ' its billable ones, so each becomes its own row.
                ls_ExpSQL = ls_ExpSQL & "GROUP BY ExpID, ELBillable "
                ls_ExpSQL = ls_ExpSQL & " ORDER BY MAX(ELDate);"
            End If

            ' The project ID is the only bound parameter and fills the single positional "?". The
            ' dates and the GUID are already written into the text.
            cmdExecute = New OleDbCommand(ls_ExpSQL, Session("cnGlobal"))
            cmdExecute.Parameters.AddWithValue("?", txtProjectID.Text.Trim)
            cmdExecuteReader = cmdExecute.ExecuteReader()

            Dim li_RowNum As Integer = 0
            Dim ldbl_ELAmt, ldbl_ELTaxAmt As Double
            Dim ldbl_ELTaxPercent As Double
            Dim lb_NoItemTax As Boolean
            ' Numbering continues after any rows already added, such as time rows, so that
            ' ArrayNum and the array indexes match the table rows.
            li_RowNum = fi_RowNum
            ' Stays True until the BS heading row has been inserted, which allows at most one
            ' heading per call.
            Dim lb_DescAdded As Boolean = True

            lb_NoItemTax = False
            If mdlGProc.gf_ExecuteQueryScalar("SELECT METNoItemTax FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", Session("cnGlobal")) = -1 Then
                lb_NoItemTax = True
            End If

            While cmdExecuteReader.Read()
                ' With dates shown, each description is prefixed with the entry date and " - ",
                ' padded on the left to 19 characters.
                If chkShowDates.Checked Then
                    ls_ManInvItemID = CStr(DateValue((cmdExecuteReader.Item("pELDate")))) + " - "
                    ls_ManInvItemID = ls_ManInvItemID.PadLeft(19, " "c)
                Else
                    ls_ManInvItemID = ""
                End If

                ' At this point ls_MIDesc is still empty, so the heading reads "Expenses". The
                ' heading uses up its own index, and its ManInvItemType is 1, unlike the 0 used
                ' for expense rows.
                If lb_DescAdded = True And lb_FromBS Then
                    lr_NewRow = f_dtManInv.NewRow
                    lr_NewRow("Description") = ls_MIDesc & "Expenses"
                    lr_NewRow("Amount") = 0
                    lr_NewRow("PercentComplete") = System.DBNull.Value
                    lr_NewRow("Taxpercent") = 0
                    lr_NewRow("TaxAmt") = 0
                    lr_NewRow("ArrayNum") = li_RowNum
                    lr_NewRow("ExpFlag") = False
                    lr_NewRow("ItemRate") = 0
                    lr_NewRow("ItemUnits") = 0
                    lr_NewRow("ManInvItemID") = ""
                    lr_NewRow("ManInvItemType") = 1
                    f_dtManInv.Rows.Add(lr_NewRow)
                    fs_MIDescription(li_RowNum) = ls_MIDesc
                    fs_MIAmt(li_RowNum) = 0
                    fs_PercentComplete(li_RowNum) = ""
                    fd_MITax(li_RowNum) = 0
                    fd_MITaxAmt(li_RowNum) = 0
                    fd_MITot(li_RowNum) = 0
                    fd_MIPercentCompleteToTal(li_RowNum) = 0
                    fb_ExpFlag(li_RowNum) = False
                    li_RowNum += 1
                    lb_DescAdded = False
                End If

                ls_MIDesc = ls_ManInvItemID & cmdExecuteReader.Item("pElDescription")
                ' No-charge entries become a zero-value row that still carries the ExpID, an
                ' ExpFlag and its own array index.
                If cmdExecuteReader.Item("pElBillable") = 0 Then 'No charge items
                    lr_NewRow = f_dtManInv.NewRow
                    lr_NewRow("Description") = ls_MIDesc & " (No Charge)"
                    lr_NewRow("Amount") = 0
                    lr_NewRow("PercentComplete") = System.DBNull.Value
                    lr_NewRow("Taxpercent") = 0
                    lr_NewRow("TaxAmt") = 0
                    lr_NewRow("TotalAmt") = 0
                    lr_NewRow("ArrayNum") = li_RowNum
                    lr_NewRow("ExpFlag") = True
                    lr_NewRow("ManInvItemID") = cmdExecuteReader.Item("pExpID") & ""
                    lr_NewRow("ManInvItemType") = "0"
                    f_dtManInv.Rows.Add(lr_NewRow)
                    ' fp_AddListEntry runs before the arrays at li_RowNum are written, and both
                    ' branches keep this order.
                    fp_AddListEntry()
                    fs_MIDescription(li_RowNum) = ls_MIDesc
                    fs_MIAmt(li_RowNum) = 0
                    fs_PercentComplete(li_RowNum) = ""
                    fd_MITax(li_RowNum) = 0
                    fd_MITaxAmt(li_RowNum) = 0
                    fd_MITot(li_RowNum) = 0
                    fd_MIPercentCompleteToTal(li_RowNum) = 0
                    fb_ExpFlag(li_RowNum) = True
                    fs_ItemID(li_RowNum) = cmdExecuteReader.Item("pExpID") & ""
                    fs_ItemType(li_RowNum) = "0"
                Else
                    ' Amount = cost × units × WUD × (1 + markup/100), with a null markup left out.
                    ' For example, cost 50, 2 units, WUD 1 and markup 10 give 110.
                    ldbl_ELAmt = CDbl(cmdExecuteReader.Item("pElcost") * cmdExecuteReader.Item("pELUnits"))
                    ldbl_ELAmt = CDbl(ldbl_ELAmt * cmdExecuteReader.Item("pWUD"))
                    If Not IsDBNull(cmdExecuteReader.Item("pELMarkup")) Then
                        ldbl_ELAmt = CDbl(ldbl_ELAmt * (1 + (cmdExecuteReader.Item("pELMarkup") / 100)))
                    End If
                    ' Grouped rows hold no single tax rate, so the percent is taken from the
                    ' charged total: with pELChgAmt 121 and an amount of 110, it is
                    ' (121-110)/110×100 = 10. A zero amount avoids the division.
                    If chkGroupbyItem.Checked Then
                        If ldbl_ELAmt = 0 Then
                            ldbl_ELTaxPercent = 0
                        Else
                            ldbl_ELTaxPercent = CDbl((cmdExecuteReader.Item("pELChgAmt") - ldbl_ELAmt) / (ldbl_ELAmt) * 100)
                        End If
                    Else
                        ' Ungrouped rows add up the three tax rates. A DBNull rate converts to ""
                        ' and is skipped.
                        ldbl_ELTaxPercent = 0
                        If (cmdExecuteReader.Item("pElTax1").ToString <> "") Then
                            ldbl_ELTaxPercent = ldbl_ELTaxPercent + cmdExecuteReader.Item("pElTax1")
                        End If
                        If (cmdExecuteReader.Item("pElTax2").ToString <> "") Then
                            ldbl_ELTaxPercent = ldbl_ELTaxPercent + cmdExecuteReader.Item("pElTax2")
                        End If
                        If (cmdExecuteReader.Item("pElTax3").ToString <> "") Then
                            ldbl_ELTaxPercent = ldbl_ELTaxPercent + cmdExecuteReader.Item("pElTax3")
                        End If
                    End If
                    ' Tax amount = percent × 0.01 × amount. The percent is then worked out again
                    ' from these two values and forced to 0 when the amount is 0.
                    ldbl_ELTaxAmt = CDbl(ldbl_ELTaxPercent * 0.01 * ldbl_ELAmt)
                    If ldbl_ELAmt = 0 Then
                        ldbl_ELTaxPercent = 0
                    Else
                        ldbl_ELTaxPercent = CDbl(ldbl_ELTaxAmt / ldbl_ELAmt * 100)
                    End If
                    lr_NewRow = f_dtManInv.NewRow
                    ' FormatNumber rounds using its default number of digits, and CDbl reads the
                    ' result back, so the stored amount and the later total use rounded values.
                    ldbl_ELAmt = CDbl(FormatNumber(ldbl_ELAmt))
                    ldbl_ELTaxAmt = CDbl(FormatNumber(ldbl_ELTaxAmt))
                    lr_NewRow("Description") = ls_MIDesc
                    lr_NewRow("Amount") = ldbl_ELAmt
                    lr_NewRow("PercentComplete") = System.DBNull.Value
                    ' The percent column takes a formatted string that uses the session's decimal
                    ' count.
                    lr_NewRow("Taxpercent") = FormatNumber(ldbl_ELTaxPercent, Session("No_Decimals"))
                    lr_NewRow("TaxAmt") = ldbl_ELTaxAmt
                    ' The total is the rounded amount plus the rounded tax. The same sum goes into
                    ' fd_MITot below.
                    lr_NewRow("TotalAmt") = lr_NewRow("Amount") + ldbl_ELTaxAmt
                    lr_NewRow("ArrayNum") = li_RowNum
                    lr_NewRow("ExpFlag") = True
                    lr_NewRow("ManInvItemID") = cmdExecuteReader.Item("pExpID") & ""
                    lr_NewRow("ManInvItemType") = "0"
                    fp_AddListEntry()

                    ' A null account ID stays DBNull in both the row and the array. Any other
                    ' value is stored as-is in the row and as a string in the array.
                    If cmdExecuteReader.Item("IncomeAccountID") Is DBNull.Value Then
                        lr_NewRow("IncomeAccountID") = System.DBNull.Value
                        f_AL_IncomeAccountID(li_RowNum) = System.DBNull.Value
                    Else
                        lr_NewRow("IncomeAccountID") = cmdExecuteReader.Item("IncomeAccountID")
                        f_AL_IncomeAccountID(li_RowNum) = cmdExecuteReader.Item("IncomeAccountID").ToString
                    End If
                    If cmdExecuteReader.Item("ExpenseAccountID") Is DBNull.Value Then
                        lr_NewRow("ExpenseAccountID") = System.DBNull.Value
                        f_AL_ExpenseAccountID(li_RowNum) = System.DBNull.Value
                    Else
                        lr_NewRow("ExpenseAccountID") = cmdExecuteReader.Item("ExpenseAccountID")
                        f_AL_ExpenseAccountID(li_RowNum) = cmdExecuteReader.Item("ExpenseAccountID").ToString
                    End If

                    lr_NewRow("ItemRate") = cmdExecuteReader.Item("pElCost")
                    fd_Rate(li_RowNum) = cmdExecuteReader.Item("pElCost")
                    lr_NewRow("ItemUnits") = cmdExecuteReader.Item("pELUnits")
                    fd_Units(li_RowNum) = cmdExecuteReader.Item("pELUnits")
                    fs_MIDescription(li_RowNum) = ls_MIDesc
                    fs_MIAmt(li_RowNum) = ldbl_ELAmt
                    fs_PercentComplete(li_RowNum) = ""
                    fd_MITax(li_RowNum) = ldbl_ELTaxPercent
                    fd_MITaxAmt(li_RowNum) = ldbl_ELTaxAmt
                    fd_MITot(li_RowNum) = ldbl_ELAmt + ldbl_ELTaxAmt
                    fd_MIPercentCompleteToTal(li_RowNum) = ldbl_ELAmt
                    fb_ExpFlag(li_RowNum) = True
                    fs_ItemID(li_RowNum) = cmdExecuteReader.Item("pExpID") & ""
                    fs_ItemType(li_RowNum) = "0"
                    ' In this branch the row is added only after every column and array slot has
                    ' been set.
                    f_dtManInv.Rows.Add(lr_NewRow)

                End If
                ' Every entry takes one index, whether it is billable or no-charge.
                li_RowNum = li_RowNum + 1
            End While
            ' Only reached without an exception. fi_LastRowNum is the value AutoFill checks to see
            ' whether anything was loaded.
            fi_RowNum = li_RowNum
            fi_LastRowNum = fi_RowNum
        Catch ex As Exception
            ' Rows added before the failure stay in the table, but fi_RowNum is not advanced.
            Alert.Show("The expense entries could not be loaded for the selected date range.", "alert")
        Finally
            ' The reader is closed before its command is disposed, and both steps are skipped when
            ' the object was never created.
            If Not (cmdExecuteReader Is Nothing) Then
                cmdExecuteReader.Close()
            End If

            If Not (cmdExecute Is Nothing) Then
                cmdExecute.Dispose()
            End If
            lr_NewRow = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the invoice from scratch for the current project and date range. It clears the
    ''' session DataTable and resets totals, reprocesses entries unless they were edited in the
    ''' details screen, appends time rows and then expense rows, and recomputes totals.
    ''' </summary>
    Private Sub AutoFill()
        Dim ls_dtFrom, ls_dtTo, ls_ClientId, ls_CliConID As String
        If txtProjectID.Text.Trim = "" Then
            Exit Sub
        End If

        fp_ShowHiddenGridColumns(True)
        ddEstimate.SelectedValue = ""
        ddBudget.SelectedValue = ""
        ' The session DataTable is reused, and only its rows are cleared, so its columns stay as
        ' they were.
        f_dtManInv = CType(Session("MInvmyTable"), DataTable)
        f_dtManInv.Clear()

        ls_ClientId = fs_CurrClientID
        ls_CliConID = fs_CurrCliConID
        fp_ResetGlobalVariables(True)
        fp_ShowAvailableRetainer()
        fs_CurrClientID = ls_ClientId
        fs_CurrCliConID = ls_CliConID

        Try
            ' This session value is also read by fp_TimeEntriesExist, fp_ExpenseEntriesExist and
            ' the details screen.
            Session("BR_TEDProjectID") = Trim(txtProjectID.Text)
            If Session("BR_TEDProjectID") = "" Then
                Exit Sub
            End If
            Dim i As Integer
            Dim ls_tmp As String

            ls_dtFrom = mdlGProc.gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            ls_dtTo = mdlGProc.gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)

            ' The running totals and processing counters are zeroed before the processing helpers
            ' run.
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = 0
            ls_dtFrom = mdlGProc.MakeUSDATE(CType(ls_dtFrom, Date), False)
            ls_dtTo = mdlGProc.MakeUSDATE(CType(ls_dtTo, Date), False)
            ' The processing steps run only when the entries were not edited in the details
            ' screen, so an edited selection is not overwritten.
            If fb_IsTEELEdited = False Then
                fp_ProcessTEELforN()
                fp_CurrTEProcessedForL(ls_dtFrom, ls_dtTo)
                fp_CurrExpProcessedForL(ls_dtFrom, ls_dtTo)
            End If
            ' The invoice holds its entries either way (those ticked in the details once edited): processing holds no others.
            fi_CurrTEProcessed = -1
            ' Marking both counters as processed stops fp_TD_Click from reprocessing the time
            ' entries. Clearing the edited flag makes the next AutoFill process entries again.
            fi_CurrExpProcessed = -1
            fb_IsTEELEdited = False
            ' Time rows come first, and the expense fill carries on the numbering from where they
            ' stopped. The combined table is then bound to the grid.
            fp_PopupateGridTE(False)
            fp_PopupateGridEL()
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1

            Session("MInvmyTable") = f_dtManInv
            i = f_dtManInv.Rows.Count - 1
            ' Checked after both fills. A value of 0 or less sends the "no records" alert to the
            ' browser.
            If fi_LastRowNum <= 0 Then
                ls_tmp = "There are no approved billable time or expense records for this " & Session("gs_Project_CusLabels_0")
                ls_tmp += " for the selected date range."
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & ls_tmp & "') </script>")
            End If
            fs_getSelProjectDetail()
            Call fp_CalcArrayTotsLoop()
            ' Runs the one-time journal cleanup that was requested through
            ' fb_DeleteJournalEntries.
            If fb_DeleteJournalEntries = True Then
                Dim ls_strSQL As String
                ls_strSQL = "DELETE FROM ProjectJournal WHERE JType = 5 AND LinkID Like 'ManInv{}'"
                mdlGProc.gf_ExecuteQuery(Session("cnGlobal"), ls_strSQL)
                fb_DeleteJournalEntries = False
            End If
            lblsubtotal.Focus() 'To set focus at the end of page
        Catch ex As Exception
            Alert.Show("The invoice could not be filled for the selected date range.", "alert")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Counts posted time entries with bill status 'L' for the session project and the
    ''' details-screen BRID. It alerts and returns False when the count is 0.
    ''' </summary>
    Private Function fp_TimeEntriesExist() As Boolean
        Dim ls_sql As String
        ls_sql = "SELECT COUNT(TEID) FROM TimeEntry WHERE TEBillStatus='L' AND"
        ' Only "JET" gets the {guid {...}} literal here, and every other provider gets the quoted
        ' string form. The expense grid query instead tests for "SQL".
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                ls_sql += " ( BRID = {guid {" + Session("TEDetails_SessionGUID").ToString + "}} ) AND "
            Case Else
                ls_sql += " ( BRID = '{" + Session("TEDetails_SessionGUID").ToString + "}' ) AND "
        End Select
        ls_sql = ls_sql & "ProjectID='" & Replace(Session("BR_TEDProjectID").ToString, "'", "''") & "' AND " & "TEPosted=-1;"
        Try
            ' If the query fails, the alert is shown and the function returns its default False.
            If CInt(mdlGProc.gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))) > 0 Then
                fp_TimeEntriesExist = True
            Else
                Alert.Show("There are no associated time entries for the selected project.", "alert")
                fp_TimeEntriesExist = False
            End If
        Catch Exp As Exception
            Alert.Show("The time entries for the selected project could not be checked.", "alert")
        End Try
    End Function
    ''' <summary>
    ''' Counts posted expense log entries with ELBilled 'L' for the session project and the
    ''' expense-details BRID. It alerts when there are none, and a failed query returns False.
    ''' </summary>
    Private Function fp_ExpenseEntriesExist() As Boolean
        Dim ls_sql As String
        ls_sql = "SELECT COUNT(ELID) FROM ExpenseLog WHERE ELBilled='L' AND "
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                ls_sql += " ( BRID = {guid {" + Session("ExpDetails_SessionGUID").ToString + "}} ) AND "
            Case Else
                ls_sql += " ( BRID = '{" + Session("ExpDetails_SessionGUID").ToString + "}' ) AND "
        End Select
        ls_sql = ls_sql & " ProjectID= '" & Replace(Session("BR_TEDProjectID").ToString, "'", "''") & "' AND " & "ELPosted = -1 "

        Try
            If CInt(mdlGProc.gf_ExecuteQueryScalar(ls_sql, Session("cnGlobal"))) > 0 Then
                fp_ExpenseEntriesExist = True
            Else
                Alert.Show("There are no associated expense entries for the selected project.", "alert")
                fp_ExpenseEntriesExist = False
            End If
        Catch Exp As Exception
            Alert.Show("The expense entries for the selected project could not be checked.", "alert")
        End Try
    End Function
    ''' <summary>
    ''' Prepares Session for the time details screen and opens it through client script, but only if
    ''' the project has matching time entries.
    ''' </summary>
    Private Sub fp_TD_Click()
        fb_TEDetailsClicked = True
        If txtProjectID.Text.Trim = "" Then
            Dim ls_tmp As String
            ls_tmp = "<script language=Javascript> alert('Please select a " & Session("gs_Project_CusLabels_0") & "  to view its Details'); </script>"
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", ls_tmp)
            Exit Sub
        End If

        Session("BR_TEDProjectID") = Trim(txtProjectID.Text)
        ' The time entries are reprocessed, with empty dates, only when this fill has not already
        ' processed them. The counter is set to -1 first, so repeated clicks skip the step.
        If fi_CurrTEProcessed = -1 Then 'Do not process TE again
        Else
            fi_CurrTEProcessed = -1
            fp_CurrTEProcessedForL("", "") 'Reprocess TEs for L to N conversion
        End If
        If Not Session("BR_TEDProjectID") Is Nothing Then
            Session("ReturnURL") = "ManualInvoice.aspx"
            ' The details screen gets the invoice's BRID GUID. It is set before
            ' fp_TimeEntriesExist, which reads this key, so the check covers the same rows this
            ' page queries.
            Session("TEDetails_SessionGUID") = Session("ManInv_SessionGUID")
            ' Marks the entries as edited, so the next AutoFill skips processing and keeps the
            ' choices made in the details screen.
            fb_IsTEELEdited = True
            Session("TEProjID") = txtProjectID.Text.Trim
            Session("TEInvNO") = txtInv.Text.Trim
            Session("TEInvNoBraces") = txtInv.Attributes("InvNoWithBraces")

            Dim ds_tmp, dt_tmp As String
            ds_tmp = mdlGProc.gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            dt_tmp = mdlGProc.gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            ' These dates are stored as returned by gf_ConvertDateToString, without the US
            ' conversion used in the queries.
            Session("TEdtFrom") = ds_tmp
            Session("TEdtTo") = dt_tmp
            Session("Clientaddress") = lblClient.Text.Trim & ""
            Session("MIClientRet") = txtClientRetainer.Text.Trim
            Session("MIProjRetAva") = txtRetAva.Text.Trim
            Session("chkNonBilllableItems") = chkNonBilllableItems.Checked
            Session("chkShowDates") = chkShowDates.Checked
            Session("TransID") = ddInvNum.SelectedValue
            Session("TEBillSched") = ddBillingSchedule.SelectedValue
            'Validate if there are any time entries for the selected project
            If Not fp_TimeEntriesExist() Then
                Exit Sub
            End If
            'Open the Time Details Screen
            ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "keyTimeDetails_Click", "<script language=Javascript> OpenTEELDetailsScreen('../Billing/TEDetails.aspx');</script>")
        End If
    End Sub

End Class
