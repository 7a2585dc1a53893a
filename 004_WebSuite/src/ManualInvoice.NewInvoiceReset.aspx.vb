' Resets and fills the manual invoice page. It clears session caches, form boxes and per-line
' lists for a new invoice, reloads the lookup lists, and shows the client address and retainer
' balances for the chosen project. fp_NewMInvoice drives the reset, calling fp_FillInvCombo and
' fp_ResetGlobalVariables among others. It then calls fp_ProcessTEELforN, which returns time and
' expense rows tagged with this session's ID to unbilled when its flags ask for it.
' fp_FillInvCombo queries the database only when Session("MInvdtInvoice") is Nothing, which is why
' the reset sets those keys to Nothing first, and all database work goes through the OleDb
' connection held in Session("cnGlobal").
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math
Imports CrystalDecisions.Shared

Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the two retainer boxes. txtRetAva gets the retainer paid to the project less the PRA
    ''' amounts applied on its transactions, and txtClientRetainer gets the client-level retainer
    ''' paid less the CRA amounts applied for that client. For example, project payments of 500 and
    ''' PRA totals of 200 show 300 available. An exception before the boxes are set, such as a
    ''' project missing from the cached table, is caught and leaves them as they were.
    ''' </summary>
    Private Sub fp_ShowAvailableRetainer()
        Dim oCmd As New OleDbCommand
        Dim cSQLCmd_RetPaidAmtForProject As String
        Dim cSQLCmd_RetAmtTransForProject As String
        Dim cSQLCmd_RetPaidAmtForClient As String
        Dim cSQLCmd_RetAmtTransForClient As String
        Dim f_dtManInv As DataTable
        Dim cProjectID, cClientID As String
        Dim lTotalRetAmtPaidForClient, lTotalClientRetAmtPaid As Double
        Dim lTotalRetAmtTransForProject, lTotalRetAmtTransForClient As Double
        Dim lTotalRetAmtPaid As Double
        Dim lTotalRetForProject As Double
        Dim oDataRows() As DataRow

        'Get the invoice from manual invoice
        Try
            ' A blank project ends the method with the retainer boxes untouched; the Finally block
            ' still disposes the command.
            If txtProjectID.Text.Trim = vbNullString Then Exit Sub


            cProjectID = txtProjectID.Text.Trim
            f_dtManInv = DirectCast(Session("MInvdtProject"), DataTable)
            ' The project ID goes into the DataTable filter with single quotes doubled, so an ID
            ' containing an apostrophe still matches. The table must already be in
            ' Session("MInvdtProject"), and the client comes from the first matching row.
            oDataRows = f_dtManInv.Select("ProjectID='" & Replace(cProjectID, "'", "''") & "'")
            cClientID = oDataRows(0)("ClientID")

            With oCmd
                ' One command serves all four queries, so each query clears the parameters before
                ' adding its single positional "?" value.
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                'Get Retainer Amount Paid for Project
                cSQLCmd_RetPaidAmtForProject = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                cSQLCmd_RetPaidAmtForProject = cSQLCmd_RetPaidAmtForProject & " From TransactionTable "
                ' Retainer payments are transactions with invoice number '0'. With GROUP BY and
                ' HAVING, a project with none returns no row; ExecuteScalar then gives Nothing,
                ' which CDbl turns into 0.
                cSQLCmd_RetPaidAmtForProject = cSQLCmd_RetPaidAmtForProject & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                cSQLCmd_RetPaidAmtForProject = cSQLCmd_RetPaidAmtForProject & " HAVING (((TransactionTable.ProjectID)= ?));"
                .CommandText = cSQLCmd_RetPaidAmtForProject
                .Parameters.Clear()
                .Parameters.AddWithValue("?", cProjectID)
                ' ExecuteScalar runs once for the null test and again for the value; a NULL sum
                ' takes the Else branch and counts as 0.
                If IsDBNull(.ExecuteScalar) = False Then
                    lTotalRetAmtPaidForClient = CDbl(.ExecuteScalar)
                Else
                    lTotalRetAmtPaidForClient = 0
                End If
                'Get retainer Amount applied for Project
                cSQLCmd_RetAmtTransForProject = "SELECT Sum(TransactionTable.PRA) "
                cSQLCmd_RetAmtTransForProject = cSQLCmd_RetAmtTransForProject & "AS RetAmtApplied From TransactionTable "
                cSQLCmd_RetAmtTransForProject = cSQLCmd_RetAmtTransForProject & "WHERE "
                ' PRA is summed over every transaction of the project, whatever its invoice
                ' number.
                cSQLCmd_RetAmtTransForProject = cSQLCmd_RetAmtTransForProject & " (((TransactionTable.ProjectID)= ?));"
                .CommandText = cSQLCmd_RetAmtTransForProject
                .Parameters.Clear()
                .Parameters.AddWithValue("?", cProjectID)
                If IsDBNull(.ExecuteScalar) = False Then
                    lTotalRetAmtTransForProject = CDbl(.ExecuteScalar)
                Else
                    lTotalRetAmtTransForProject = 0
                End If
                'Check first if Retainer is paid already for the the Client
                cSQLCmd_RetPaidAmtForClient = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
                cSQLCmd_RetPaidAmtForClient = cSQLCmd_RetPaidAmtForClient & "FROM TransactionTable "
                cSQLCmd_RetPaidAmtForClient = cSQLCmd_RetPaidAmtForClient & "WHERE (TransactionTable.TransactionInvNum = '0') "
                cSQLCmd_RetPaidAmtForClient = cSQLCmd_RetPaidAmtForClient & "AND (TransactionTable.ClientID = ?) "
                ' Client-level retainer payments are stored against the literal ProjectID '{CLIENT
                ' RETAINER}' rather than a real project.
                cSQLCmd_RetPaidAmtForClient = cSQLCmd_RetPaidAmtForClient & "AND (ProjectID = '{CLIENT RETAINER}');"
                .CommandText = cSQLCmd_RetPaidAmtForClient
                .Parameters.Clear()
                .Parameters.AddWithValue("?", cClientID)

                If IsDBNull(.ExecuteScalar) = False Then
                    lTotalClientRetAmtPaid = CDbl(.ExecuteScalar)
                Else
                    lTotalClientRetAmtPaid = 0
                End If

                'Get retainer Amount applied for Client
                cSQLCmd_RetAmtTransForClient = "SELECT Sum(TransactionTable.CRA) "
                cSQLCmd_RetAmtTransForClient = cSQLCmd_RetAmtTransForClient & "AS RetAmtApplied From TransactionTable "
                cSQLCmd_RetAmtTransForClient = cSQLCmd_RetAmtTransForClient & "WHERE "
                ' CRA is summed over every transaction of the client, across all of its projects.
                cSQLCmd_RetAmtTransForClient = cSQLCmd_RetAmtTransForClient & " (((TransactionTable.ClientID)= ?));"
                .CommandText = cSQLCmd_RetAmtTransForClient
                .Parameters.Clear()
                .Parameters.AddWithValue("?", cClientID)
                If IsDBNull(.ExecuteScalar) = False Then
                    lTotalRetAmtTransForClient = CDbl(.ExecuteScalar)
                Else
                    lTotalRetAmtTransForClient = 0
                End If

            End With
            lTotalRetForProject = oDataRows(0)("ProjectConRetainer")
            ' Despite its name, lTotalRetAmtPaidForClient holds the project's paid total here. The
            ' result is project retainer paid less project retainer applied, and it is negative
            ' when more was applied than paid.
            lTotalRetAmtPaid = lTotalRetAmtPaidForClient - lTotalRetAmtTransForProject
            txtRetAva.Text = FormatCurrency(lTotalRetAmtPaid, gs_DecimalPlacesForAmounts)
            ' For example, 1000 paid at client level and 250 of CRA applied shows 750, formatted
            ' to gs_DecimalPlacesForAmounts places.
            txtClientRetainer.Text = FormatCurrency(CStr(lTotalClientRetAmtPaid - lTotalRetAmtTransForClient), gs_DecimalPlacesForAmounts)

            Exit Sub

        Catch objException As Exception
        Finally
            ' The command is disposed on every path, including the early Exit Sub calls inside the
            ' Try.
            oCmd.Dispose()
            ' Cleanup
        End Try
    End Sub


    ''' <summary>
    ''' The trimmed selected value is passed as the estimate key; the invoice is built from it
    ''' before panel visibility is adjusted.
    ''' </summary>
    Protected Sub ddEstimate_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ddEstimate.SelectedIndexChanged
        Dim lCurrEstimate As String = ddEstimate.SelectedValue.Trim
        fp_CreateInvFromEstimate(lCurrEstimate)
        fp_SetPannelLoadFromVisible()
    End Sub
    ''' <summary>
    ''' Applies the user's custom names for project, client, budget and estimate to the labels and
    ''' to the billing confirmation text. ToString on a missing Session entry for the project or
    ''' client label throws.
    ''' </summary>
    Private Sub fp_MICustomLabels()
        lblProjectID.Text = Session("gs_Project_CusLabels_0").ToString & " ID:"
        lblBudget.Text = Session("Budget_CustomLabel")
        lblEstimate.Text = Session("Estimate_CustomLabel")
        Label4.Text = Session("gs_Project_CusLabels_0").ToString & " Retainer"
        Label15.Text = Session("Client_CustomLabel").ToString & " Retainer"
        ' Process's question: Yes (ff_process(True)) bills the entries the invoice holds and, where it has taken up none, the project's unbilled ones.
        lblconformationText.Text = "Do you want to mark the time and expense entries of this " & Session("gs_Project_CusLabels_0").ToString & " as billed on this invoice?"
    End Sub
    ''' <summary>
    ''' Empties the parallel per-line lists and the current-invoice values so a new invoice starts
    ''' with no lines. Pass TEEditFlag True to keep the time and expense edit flags and processed
    ''' counters as they are.
    ''' </summary>
    Private Sub fp_ResetGlobalVariables(Optional ByVal TEEditFlag As Boolean = False)
        fg_TermID = System.Guid.Empty
        fg_CurID = System.Guid.Empty
        fi_RowNum = 0
        fi_LastRowNum = 0
        fs_MIDescription.Clear()
        fs_MIAmt.Clear()
        fs_MITotalAmt.Clear()
        fd_MITax.Clear()
        fs_PercentComplete.Clear()
        fd_MITaxAmt.Clear()
        fd_MITot.Clear()
        fd_MIPercentCompleteToTal.Clear()
        fb_ExpFlag.Clear()
        fb_Memo.Clear()
        fs_ItemID.Clear()
        fs_ItemType.Clear()
        fd_Units.Clear()
        fd_Rate.Clear()
        f_AL_IncomeAccountID.Clear()
        f_AL_ExpenseAccountID.Clear()
        fs_CurrTaxAmt = Nothing
        fs_CurrTotal = Nothing
        fi_CurrentPRA = 0
        fi_CurrentCRA = 0
        fs_CurrClientID = Nothing
        fg_CurrTransID = Nothing
        fs_CurrCliConID = Nothing
        fb_IsInvByEstimate = False
        fb_IsInvByBudget = False
        ' fp_ProcessTEELforN tests fb_TEDetailsClicked, fb_ELDetailsClicked and the processed
        ' counters, so once these are cleared it makes no updates until they are set again.
        If TEEditFlag = False Then
            fb_IsTEELEdited = False
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fb_TEDetailsClicked = False
            fb_ELDetailsClicked = False
        End If
        li_RetAvail = 0
    End Sub
    ''' <summary>
    ''' Appends default values for one new line to the per-line lists, which are read side by side
    ''' by position. A new line has one unit at rate 0 and DBNull income and expense accounts.
    ''' </summary>
    Private Sub fp_AddListEntry()
        fs_MIDescription.Add("")
        fs_MIAmt.Add("")
        fs_PercentComplete.Add("")
        fd_MITax.Add(0)
        fd_MITaxAmt.Add(0)
        fd_MITot.Add(0)
        fd_MIPercentCompleteToTal.Add(0)
        fb_ExpFlag.Add(False)
        fb_Memo.Add("")
        fs_ItemID.Add("")
        fs_ItemType.Add("")
        fd_Units.Add(1)
        fd_Rate.Add(0)
        f_AL_IncomeAccountID.Add(DBNull.Value)
        f_AL_ExpenseAccountID.Add(DBNull.Value)
    End Sub

    ''' <summary>
    ''' Writes the billing name and address to lblClient. With no contact ID it reads the Client
    ''' row; otherwise it reads the ClientContact row for that client and contact. The ByRef
    ''' arguments are only read, and errors are swallowed, leaving lblClient as it was.
    ''' </summary>
    Private Sub fp_GetClientInfo(ByRef ClientID As String, ByRef CliConID As String)
        Dim ClientInfo As String = ""
        Dim lCName As String = ""
        Dim FullName As String
        Dim TempStr As String
        Dim CliConCompany, CliConStreet, CliConStreet2 As String

        Dim rdr As OleDbDataReader = Nothing
        Dim cmdToExecute As OleDbCommand = New OleDbCommand
        Try
            With cmdToExecute
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With
            If Trim(CliConID) = "" Then
                FullName = "SELECT Client.ClientMainSalt as cSalt, Client.ClientFName as cFName, "
                FullName = FullName & "Client.ClientMI as cMI, Client.ClientLName as cLName, "
                FullName = FullName & "Client.ClientCompany, Client.ClientStreet, Client.ClientStreet2, "
                FullName = FullName & "Client.ClientCity, Client.ClientState, Client.ClientZip "
                FullName = FullName & "FROM Client "
                FullName = FullName & "WHERE ((Client.ClientID)=?);"
                cmdToExecute.Parameters.AddWithValue("?", ClientID & "")
            Else
                ' Contact columns are aliased to the Client column names, so one reader loop
                ' serves both queries.
                FullName = "SELECT ClientContact.CliConSalt as cSalt, ClientContact.CliConFName as cFName, "
                FullName = FullName & "ClientContact.CliConMI as cMI, ClientContact.CliConLName as cLName, "
                FullName = FullName & "ClientContact.CliConCompany AS ClientCompany, ClientContact.CliConStreet AS ClientStreet, ClientContact.CliConStreet2 AS ClientStreet2, "
                FullName = FullName & "ClientContact.CliConCity AS ClientCity, ClientContact.CliConState AS ClientState, ClientContact.CliConZip AS ClientZip "
                FullName = FullName & "FROM ClientContact "
                FullName = FullName & "WHERE (((ClientContact.ClientID)=?) AND "
                FullName = FullName & "((ClientContact.CliConID)=?));"
                ' OleDb binds parameters by position, so ClientID must be added before CliConID to
                ' match the order of the two "?" marks.
                cmdToExecute.Parameters.AddWithValue("?", ClientID & "")
                cmdToExecute.Parameters.AddWithValue("?", CliConID & "")

            End If
            cmdToExecute.CommandText = FullName
            rdr = cmdToExecute.ExecuteReader()
            While rdr.Read
                ' Appending "" turns a DBNull field into an empty string before Trim is called on
                ' it.
                TempStr = rdr.Item("CSalt") & ""
                If TempStr.Trim <> "" Then
                    lCName = TempStr & " "
                End If
                TempStr = rdr.Item("cFName") & ""
                If TempStr.Trim <> "" Then
                    lCName = lCName & TempStr & " "
                End If

                TempStr = rdr.Item("cMI") & ""
                If TempStr.Trim <> "" Then
                    ' The name is built from its non-blank parts only, and the initial gets a
                    ' period. Salutation "Dr", first "A", initial "B" and last "C" give "Dr A B.
                    ' C", followed by a line feed.
                    lCName = lCName & TempStr & ". "
                End If

                TempStr = rdr.Item("cLName") & ""
                If TempStr.Trim <> "" Then
                    lCName = lCName & TempStr
                End If
                lCName = lCName & ""
                If Trim(lCName) <> "" Then
                    lCName = Trim(lCName) & vbLf
                End If

                CliConCompany = rdr.Item("ClientCompany") & ""
                If CliConCompany.Trim <> "" Then
                    ' The company line starts ClientInfo afresh; the street lines follow, each
                    ' only when not blank.
                    ClientInfo = CliConCompany & vbLf
                End If
                CliConStreet = rdr.Item("ClientStreet") & ""
                If CliConStreet <> "" Then
                    ClientInfo = ClientInfo & rdr.Item("ClientStreet") & "" & ControlChars.Lf
                End If
                CliConStreet2 = rdr.Item("ClientStreet2") & ""
                If CliConStreet2.Trim <> "" Then
                    ClientInfo = ClientInfo & CliConStreet2 & vbLf
                End If
                ' City, state and zip are added even when blank, giving a final line of the form
                ' city, state zip.
                ClientInfo = ClientInfo & rdr.Item("ClientCity") & ", "
                ClientInfo = ClientInfo & rdr.Item("ClientState") & " "
                ClientInfo = ClientInfo & rdr.Item("ClientZip") & ""
                ClientInfo = lCName & ClientInfo
                ' The label is set inside the loop, so when no row matches it keeps its earlier
                ' text.
                lblClient.Text = ClientInfo

            End While
        Catch ex As Exception
        Finally
            ' The reader is closed on every path, even after a swallowed error.
            If rdr IsNot Nothing Then rdr.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Resets the page for a new manual invoice. It clears the cached session tables, form boxes,
    ''' per-line lists and grid, reloads the lookup lists, fetches a new invoice number and enables
    ''' buttons by the user's billing rights. An error part way through is held in lResetError, so
    ''' the trailing button hiding and focus setting still run before it is rethrown.
    ''' </summary>
    Private Sub fp_NewMInvoice()
        Dim lResetError As Exception = Nothing
        ViewState("lFocusSet") = False
        Try
            ' Setting these keys to Nothing makes fp_FillInvCombo, which uses its cache only while
            ' the key is set, query the invoices afresh.
            Session("MInvdtBudget") = Nothing
            Session("MInvdtProject") = Nothing
            Session("MInvdtEstimate") = Nothing
            Session("MInvdtInvoice") = Nothing
            Session("MInvdtItems") = Nothing
            Session("MInvdtBS") = Nothing

            fp_PopulateComboProject()
            fp_PopulateComboBudget()
            fp_PopulateComboEstimate()
            fp_FillInvCombo()
            fp_PopulateComboitems()

            txtProjectID.Text = ""
            ddBudget.SelectedValue = ""
            ddEstimate.SelectedValue = ""
            ' An empty string selects the blank row that fp_FillInvCombo appends; on a bound list,
            ' a value that is not present makes SelectedValue throw.
            ddPrevInvoice.SelectedValue = ""
            fb_IsInvByBudget = False
            fb_IsInvByEstimate = False
            txtInv.Text = ""
            fp_SetDateToToday(ddMonth, ddday, ddYear)
            fp_SetDateToToday(ddTEMonthFrom, ddTEDayFrom, ddTEYearFrom)
            fp_SetDateToToday(ddTEMonthTo, ddTEDayTo, ddTEYearTo)
            txtProjectID.Text = ""
            lblClient.Text = ""
            ddPrevInvoice.SelectedValue = ""
            lblTotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            lblsubtotal.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            lblTaxTot.Text = FormatCurrency("0", gs_DecimalPlacesForAmounts)
            mskMisc.Text = ""
            mskDisc.Text = ""
            mskPaidToday.Text = ""
            mskRetainer.Text = ""
            txtRetAva.Text = ""
            txtClientRetainer.Text = ""
            txtServiceAmt.Text = ""
            txtExpAmt.Text = ""
            lblBalDue.Text = ""
            txtMemo.Text = ""
            txtMST.Text = ""
            txtMET.Text = ""
            ' The line table must already be in Session("MInvmyTable"). It is cleared in place,
            ' the grid is rebuilt from it, and it is stored back.
            f_dtManInv = DirectCast(Session("MInvmyTable"), DataTable)
            f_dtManInv.Clear()
            fp_ResetGlobalVariables()
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1
            Session("MInvmyTable") = f_dtManInv

            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"

            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = 0
            GetNewInvNumberMI()
            ' Each button's Enabled state comes from a Session rights flag, so the user's
            ' permissions decide who may edit, bill or view time and expense details.
            txtInv.Enabled = Session("AllowUpdate_BR")
            cmdProcess.Enabled = Session("AllowToBill_BR")
            lnkProcess.Enabled = Session("AllowToBill_BR")
            grdManualInv.Enabled = Session("AllowUpdate_BR")

            cmdTD.Enabled = Session("ViewTD_BR")
            lnkTD.Enabled = Session("ViewTD_BR")
            cmdExpDetails.Enabled = Session("ViewExpDetails_BR")
            lnkExpDetails.Enabled = Session("ViewExpDetails_BR")
            cmdRefreshTE.Enabled = True
            lnkRefreshTE.Enabled = True
            fp_ProcessTEELforN()

            ' When flagged, ProjectJournal rows of type 5 whose LinkID matches 'ManInv{}' are
            ' deleted. The flag is then reset, so a later reset skips this step.
            If fb_DeleteJournalEntries = True Then
                Dim mySQL As String
                mySQL = "DELETE FROM ProjectJournal " _
                        & " WHERE JType = 5 AND LinkID Like 'ManInv{}'"
                gf_ExecuteQuery(Session("cnGlobal"), mySQL)
                fb_DeleteJournalEntries = False
            End If

        Catch ex As Exception
            lResetError = ex
        Finally
        End Try
        cmdMemorize.Visible = False
        lnkMemorize.Visible = False
        cmdProjJournal.Visible = False
        lnkProjJournal.Visible = False
        Session("gs_MIFocusID") = "txtProjectID"
        ' The rethrow comes only after the memorize and journal buttons are hidden and focus is
        ' set, so those controls are reset even when an earlier step failed.
        If lResetError IsNot Nothing Then Throw lResetError
    End Sub
    ''' <summary>
    ''' Releases rows this session tagged: those in status 'L' or 'N' whose BRID equals
    ''' Session("ManInv_SessionGUID") go back to 'N' with BRID cleared. Time entries are released
    ''' when their details were opened or fi_CurrTEProcessed is -1; expenses are released when
    ''' fb_ELDetailsClicked is set or fi_CurrExpProcessed is -1.
    ''' </summary>
    Private Sub fp_ProcessTEELforN()
        Dim lCommandString As String = ""
        If (fb_TEDetailsClicked = True Or fi_CurrTEProcessed = -1) Then

            lCommandString = "UPDATE TimeEntry SET TEBillStatus = 'N', "
            lCommandString = lCommandString & "BRID= NULL "
            lCommandString = lCommandString & "WHERE ((TEBillStatus = 'L')"
            lCommandString = lCommandString & " OR (TEBillStatus= 'N')) "

            ' GUID literals differ by provider. For Jet the filter reads BRID = {guid {g}}; for
            ' any other provider the column is compared with the quoted string '{g}'.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    lCommandString = lCommandString & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}};"
                Case Else
                    lCommandString = lCommandString & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(Session("cnGlobal"), lCommandString)

        End If
        If (fb_ELDetailsClicked = True Or fi_CurrExpProcessed = -1) Then

            lCommandString = ""
            lCommandString = "UPDATE ExpenseLog SET ELBilled = 'N', "
            lCommandString = lCommandString & "BRID= NULL "
            lCommandString = lCommandString & "WHERE ((ELBilled = 'L')"
            lCommandString = lCommandString & " OR (ELBilled= 'N')) "

            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    lCommandString = lCommandString & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}};"
                Case Else
                    lCommandString = lCommandString & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(Session("cnGlobal"), lCommandString)
        End If

    End Sub
    ''' <summary>
    ''' Selects today's month, day and year. The integers become unpadded strings such as "3" for
    ''' March, so the list values must be in that form or SelectedValue throws.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    ''' <summary>
    ''' Fills ddPrevInvoice with earlier manual invoices. The list is queried once and cached in
    ''' Session("MInvdtInvoice"), then filtered by the current project on each call.
    ''' </summary>
    Private Sub fp_FillInvCombo()
        Dim cSQLCmd As String

        Dim rdr As OleDbDataReader = Nothing
        Dim cmdToExecute As OleDbCommand = New OleDbCommand
        Dim lb_GotInvoice As Boolean
        Dim dvmytable As DataView
        If Session("MInvdtInvoice") Is Nothing Then
            cSQLCmd = "SELECT TransactionID,TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
            ' Employees other than the supervisor only see invoices of their own projects when security is on
            If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                cSQLCmd = cSQLCmd & "FROM TransactionTable "
                ' The employee filter keeps only projects listed in EmployeeControl rows of
                ' ControlType 1 for this user; its value is the only parameter in the command.
                cSQLCmd += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType=1 AND EmployeeControl.EmployeeID = ?) EC "
                cmdToExecute.Parameters.AddWithValue("?", Session("gs_UserID"))
                cSQLCmd += "ON TransactionTable.ProjectID = EC.ControlID "
            Else
                cSQLCmd = cSQLCmd & "FROM TransactionTable "
            End If
            ' Only manual invoices (TransactionManInv -1 or 1) are listed; rows whose
            ' IsLateFeeInvoice is set to anything but NULL or 0 are left out.
            cSQLCmd = cSQLCmd & "WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0) "
            cSQLCmd = cSQLCmd & "ORDER BY TransactionInvNum;"
            Try
                With cmdToExecute
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text

                    .CommandText = cSQLCmd
                End With
                rdr = cmdToExecute.ExecuteReader()
                dtInvoice.Clear()
                dtInvoice.Load(rdr)
                ' A blank row is appended after loading, with values in SELECT column order. Its
                ' empty invoice number and ProjectID '' give the list a blank choice that matches
                ' SelectedValue "" and passes the project filter.
                dtInvoice.Rows.Add(System.Guid.NewGuid, "", Nothing, "", Nothing)
                lb_GotInvoice = True
                Session("MInvdtInvoice") = dtInvoice
            Catch ex As Exception
                ' A failure rethrows before anything is stored in Session, so the next call
                ' queries again.
                Throw
            End Try
        End If
        ' filter the invoice table to show those assigned as well as blank ones
        dvmytable = DirectCast(Session("MInvdtInvoice"), DataTable).DefaultView
        If txtProjectID.Text <> vbNullString Then
            ' Filtering the cached table's DefaultView keeps this project's invoices plus the
            ' blank row; doubling the quotes keeps an apostrophe in an ID from breaking the
            ' filter.
            dvmytable.RowFilter = "ProjectId='" & Replace(txtProjectID.Text, "'", "''") & "' OR ProjectID =''"
        End If
        With ddPrevInvoice
            .DataSource = Nothing
            .DataSource = dvmytable
            .DataTextField = "TransactionInvNum"
            .DataValueField = "TransactionInvNum"
            .DataBind()
        End With
        ddPrevInvoice.SelectedValue = ""


    End Sub
    ''' <summary>
    ''' Fills ddBillingSchedule with the project's billing schedule lines whose status is NULL, 'N'
    ''' or 'L', ordered by bill number, and caches the table in Session("MInvdtBS"). Unlike
    ''' fp_FillInvCombo, it queries on every call.
    ''' </summary>
    Private Sub FillBillingScheduleCombo(ByVal ProjectID As String)
        Dim dr As DataRow
        Dim cSQLCmd As String

        Try

            cSQLCmd = "SELECT BSDCounter, ProjectID, BSDBillNum, BSDPercent, BSDAmount, BSDDate, TransactionID, BSDStatus, TransNumOld, BSDRetainerAppliedAmt, BSDInclExp, "
            cSQLCmd = cSQLCmd & "BSDInclExtra, BSDRetainerAppliedPerc, BSDBillSchedAmtPerc, calc_BSDNetBill, BSShowNotesonInv, BSDNotes, LastUpdated FROM BillingScheduleDetail "
            cSQLCmd = cSQLCmd & "WHERE ((BillingScheduleDetail.BSDStatus Is Null) OR (BillingScheduleDetail.BSDStatus ='N') OR (BillingScheduleDetail.BSDStatus ='L')) AND "
            ' The project ID is placed in the SQL text with single quotes doubled, so an ID
            ' containing an apostrophe stays inside the string literal.
            cSQLCmd = cSQLCmd & "ProjectID = '" & Replace(ProjectID, "'", "''") & "' ORDER BY BSDBillNum"

            If dtBS IsNot Nothing Then dtBS.Clear()
            dtBS = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), cSQLCmd, 0, 0, 0, True)
            ' A row with a DBNull bill number, inserted at index 0, makes the first list entry
            ' blank, so no bill is chosen until the user picks one.
            dr = dtBS.NewRow()
            dr("BSDBillNum") = DBNull.Value
            dtBS.Rows.InsertAt(dr, 0)
            With ddBillingSchedule
                .DataSource = dtBS
                .DataTextField = "BSDBillNum"
                .DataValueField = "BSDBillNum"
                .DataBind()
            End With
            Session("MInvdtBS") = dtBS

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
