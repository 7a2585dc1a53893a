' Finalizes the time and expense entries picked for a manual invoice and handles this page's grid,
' project, invoice-combo and close events. The two "ProcessedForB" routines first run an UPDATE
' that moves rows held under this session's ManInv_SessionGUID from 'L' to 'P' and stamps them
' with fg_CurrTransID. They then reload those rows through a command-builder adapter to renumber
' LineNumber, and for time entries they also rescale WUD. Changing the project loads the client,
' combos, security state and contract/tax settings, ending in fs_getSelProjectDetail. Most SQL is
' built twice: one form for the "SQL" provider with quoted braced GUIDs, and one using the {guid
' {...}} literal form for the other provider.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Collections
Imports System.Web
Imports System.Web.UI      
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Releases this session's held ('L') posted time entries for the current project into
    ''' transaction fg_CurrTransID, clearing BRID. It then scales each entry's WUD so the
    ''' transaction's billable service total matches the service amount plus service tax typed on
    ''' the page. Errors are rethrown to the caller, so a failed step stops the rest.
    ''' </summary>
    Private Sub fp_TEProcessedForB()
        'Update items processed to ("P")rocessed for Hold
        Dim lastCBTrId As String
        Try
            lastCBTrId = ""
            ' Both branches match the same rows: status 'L', BRID equal to the session GUID, the
            ' trimmed project ID with quotes doubled, and TEPosted = -1. Only the GUID literal
            ' syntax and the table alias differ.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lastCBTrId = "UPDATE TimeEntry SET TEBillStatus = 'P', "
                lastCBTrId += "BRID = NULL, "
                lastCBTrId &= " TransactionID = '" & fg_CurrTransID.ToString & "'"
                lastCBTrId += " WHERE (TEBillStatus='L' AND "
                lastCBTrId &= " BRID = '{" & Session("ManInv_SessionGUID").ToString & "}' AND "
                lastCBTrId &= " ProjectID= '" & Replace(txtProjectID.Text.Trim, "'", "''") & "') AND "
                lastCBTrId += " TEPosted=-1;"
            Else
                lastCBTrId = "UPDATE TimeEntry AS TE SET TE.TEBillStatus = 'P', "
                lastCBTrId += "TE.BRID = NULL, "
                lastCBTrId &= " TE.TransactionID = '" & fg_CurrTransID.ToString & "'"
                lastCBTrId += " WHERE (TE.TEBillStatus='L' AND "
                lastCBTrId &= " TE.BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}} AND "
                lastCBTrId &= " TE.ProjectID= '" & Replace(txtProjectID.Text.Trim, "'", "''") & "') AND "
                lastCBTrId += " TE.TEPosted=-1;"
            End If

            Call gf_ExecuteQuery(Session("cnGlobal"), lastCBTrId)

            ' Computes the billable total already stored for this transaction: WUD × hours × rate,
            ' raised by the three line tax percentages. For example, WUD 1, 10 h at 100 with 5% +
            ' 5% tax gives 1100. Rows with TEBill = 0 are left out.
            lastCBTrId = "SELECT SUM(WUD * TEHours * TEBillRate * ( 1 + (TETax1 + TETax2 + TETax3 ) /100 )) AS ServiceTaxAmt FROM TimeEntry WHERE TransactionID = "
            lastCBTrId += IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            lastCBTrId += " AND TEBill<>0;"

            Dim servProcessed As String = gf_ExecuteQueryScalar(lastCBTrId, Session("cnGlobal"))

            ' CDbl throws on a non-numeric textbox, and the exception reaches the rethrow below.
            ' The Double sum is stored as text so it can be compared with the scalar result as
            ' strings.
            Dim ServAmount As String = CDbl(txtServiceAmt.Text) + CDbl(txtServiceTaxAmt.Text)
            Dim multval As Double
            multval = 1

            ' The ratio is used only when both totals are non-blank and not "0". Example: typed
            ' total 1210 and stored total 1100 give multval 1.1, so every WUD grows by 10% and the
            ' recomputed total becomes 1210. Otherwise multval stays 1.
            If (servProcessed.Trim <> "" And servProcessed.Trim <> "0") And (ServAmount.Trim <> "" And ServAmount.Trim <> "0") Then
                multval = ServAmount.Trim / servProcessed.Trim
                ' A zero ratio would zero every WUD, so it falls back to 1 and leaves the weights
                ' unchanged.
                If multval = 0 Then
                    multval = 1
                End If
            End If

            ' SELECT * is used so the command builder can derive the UPDATE from the full row set.
            ' CreatedOn ordering makes LineNumber follow creation order.
            lastCBTrId = "SELECT * FROM TimeEntry WHERE TransactionID = "
            lastCBTrId += IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            lastCBTrId += " ORDER BY CreatedOn;"
            Dim ViewAnnotDadapter As New OleDb.OleDbDataAdapter(lastCBTrId, CType(Session("cnGlobal"), OleDbConnection))
            Dim OleDBViewAnnotationssCmdBldr As New OleDb.OleDbCommandBuilder(ViewAnnotDadapter)
            Dim oleDsAnnotations As DataTable
            Dim OleDBAnnotationRow As DataRow

            oleDsAnnotations = New DataTable
            'Fill Dataset with Records from TimeEntry table for the particular TimeEntry Transaction (fg_CurreTransID)
            ViewAnnotDadapter.Fill(oleDsAnnotations)

            Dim i As Integer = 0
            ' i runs in step with the For Each loop, so Rows(i) is the current row. A blank WUD
            ' counts as 1.0, so with multval 1 it is written back as 1.
            For Each OleDBAnnotationRow In oleDsAnnotations.Rows
                OleDBAnnotationRow("LineNumber") = i + 1
                OleDBAnnotationRow("WUD") = (multval * If(oleDsAnnotations.Rows(i).Item("WUD").ToString = "", 1.0, CDbl(oleDsAnnotations.Rows(i).Item("WUD"))))

                i = i + 1
            Next
            ' Writes back only the rows changed above, using the builder-generated UPDATE
            ' commands.
            ViewAnnotDadapter.Update(oleDsAnnotations)
            ViewAnnotDadapter.Dispose()
            oleDsAnnotations.Dispose()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Expense counterpart of fp_TEProcessedForB. It moves held ('L') posted ExpenseLog rows for
    ''' this session and project to 'P' in fg_CurrTransID, then renumbers them 1..n by CreatedOn. It
    ''' does no amount scaling, and exceptions end here without being rethrown; the command is
    ''' disposed either way.
    ''' </summary>
    Private Sub fp_ExpProcessedForB()
        Dim OleDBUpdtCmd As New OleDbCommand
        Dim lastCBTrId As String
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lastCBTrId = "UPDATE ExpenseLog SET ELBilled = 'P', "
                lastCBTrId += "BRID = NULL, "
                lastCBTrId &= "TransactionID = '" & fg_CurrTransID.ToString & "'"
                lastCBTrId += " WHERE (((ELBilled)='L') AND "
                lastCBTrId += "((ProjectID) = ?) AND "
                lastCBTrId &= "BRID = '{" & Session("ManInv_SessionGUID").ToString & "}' AND "
                ' Posted is accepted as -1 or 1 here, and as True or 1 in the other provider's
                ' form.
                lastCBTrId += "((ELPosted) =-1  or (ELPosted) = 1));"

            Else
                lastCBTrId = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'P', "
                lastCBTrId += "EL.BRID = NULL, "
                lastCBTrId &= "EL.TransactionID = '" & fg_CurrTransID.ToString & "'"
                lastCBTrId += " WHERE (((EL.ELBilled)='L') AND "
                lastCBTrId &= "EL.BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}} AND "
                lastCBTrId += "((EL.ProjectID) = ?) AND "
                lastCBTrId += "((EL.ELPosted)=True OR (EL.ELPosted)=1 ));"
            End If

            OleDBUpdtCmd.Connection = Session("cnGlobal")
            OleDBUpdtCmd.CommandType = CommandType.Text
            OleDBUpdtCmd.CommandText = lastCBTrId
            ' OleDb binds parameters by position, so the name is ignored. Each branch has exactly
            ' one ?, the project ID, wherever it sits in the WHERE clause.
            OleDBUpdtCmd.Parameters.AddWithValue("@ProjectID", Trim(txtProjectID.Text.Trim))

            OleDBUpdtCmd.ExecuteNonQuery()
            lastCBTrId = "SELECT * FROM ExpenseLog WHERE TransactionID = "
            lastCBTrId += IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            lastCBTrId += " ORDER BY CreatedOn;"
            Dim ViewAnnotDadapter As New OleDb.OleDbDataAdapter(lastCBTrId, CType(Session("cnGlobal"), OleDbConnection))
            Dim OleDBViewAnnotationssCmdBldr As New OleDb.OleDbCommandBuilder(ViewAnnotDadapter)
            Dim oleDsAnnotations As DataTable
            Dim OleDBAnnotationRow As DataRow
            oleDsAnnotations = New DataTable
            'Fill Dataset with Records from Expense Log table for this transaction
            ViewAnnotDadapter.Fill(oleDsAnnotations)

            ' Starts at 1, giving the same 1-based LineNumber as the time-entry loop's i + 1.
            Dim i As Integer = 1
            For Each OleDBAnnotationRow In oleDsAnnotations.Rows
                OleDBAnnotationRow("LineNumber") = i
                i = i + 1
            Next
            ViewAnnotDadapter.Update(oleDsAnnotations)
            ViewAnnotDadapter.Dispose()
            oleDsAnnotations.Dispose()
        Catch ex As Exception
        Finally
            OleDBUpdtCmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The image button and its paired link both refresh the time-entry data through AutoFill. The
    ''' same pairing recurs for the TD, expense-details and close handlers below.
    ''' </summary>
    Protected Sub cmdRefreshTE_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefreshTE.Click
        AutoFill()
    End Sub

    Protected Sub lnkRefreshTE_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefreshTE.Click
        AutoFill()
    End Sub

    ''' <summary>
    ''' Stores the clicked column's sort expression in sortField, then repopulates while keeping the
    ''' current page index. Failures leave the grid as it was.
    ''' </summary>
    Private Sub grdManaulInv_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdManualInv.SortCommand

        Try
            sortField = e.SortExpression
            fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex, False)

            'Set the Selected Item Index to nothing, so the first item in the list doesn't have
            'attributes inherited from the previous Selected Index.
            grdManualInv.SelectedIndex = -1

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A change in rows per page repopulates with the default arguments of
    ''' fp_PopulateManualInvoiceGrid.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            fp_PopulateManualInvoiceGrid()
            'Set the Selected Item Index to nothing, so the first item in the list doesn't have
            'attributes inherited from the previous Selected Index.
            grdManualInv.SelectedIndex = -1
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Order matters here. Building from an estimate or a budget clears lflagCrTaxArray, which
    ''' skips the later fp_CalcArrayTotsLoop call. The project row comes from the session table
    ''' MInvdtProject. If no row matches, client info, combos and security are left alone, but the
    ''' schedule combo, invoice combo, invoice number and project detail are still refreshed.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        ViewState("lFocusSet") = False

        Dim lflagCrTaxArray As Boolean 'Variable used to decide to Calcaulate Fresh Tax Array or not
        Dim ldrow() As DataRow
        Try
            lflagCrTaxArray = True
            fp_ShowAvailableRetainer() ' Get Retainer Available
            fp_PopulateManualInvoiceGrid()
            If ddEstimate.Text <> "" Then
                fp_CreateInvFromEstimate(ddEstimate.Text)
                lflagCrTaxArray = False
            End If

            If ddBudget.Text <> "" Then
                fp_CreateInvFromBudget(ddBudget.Text)
                lflagCrTaxArray = False
            End If

            ' DataTable.Select uses an expression string, so single quotes in the project ID are
            ' doubled to keep the filter valid.
            ldrow = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Replace(Trim(txtProjectID.Text), "'", "''") & "'")

            ' Reset first so a project that isn't found in MInvdtProject leaves the exempt-tax
            ' value at "0".
            txtExemptItemTax.text = "0"

            If ldrow.Length > 0 Then

                fp_GetClientInfo(Trim(ldrow(0).Item("ClientID")), "")
                ' Processed counters are zeroed so totals for the newly chosen project start
                ' fresh.
                fi_CurrTEProcessed = 0
                fi_CurrExpProcessed = 0
                fi_CurrBSProcessed = 0
                fs_CurrClientID = Trim(ldrow(0).Item("ClientID"))
                ' Appending "" turns a DBNull contact ID into an empty string.
                fs_CurrCliConID = ldrow(0).Item("CliConID") & "" 'Get Client Contact ID

                fp_PopulateComboitems()
                If lflagCrTaxArray = True Then
                    'Recalculate Array Tots
                    fp_CalcArrayTotsLoop()
                End If

               
                txtExemptItemTax.text = ldrow(0).Item("NoTax")
                'Disable Process button if the User is not granted to Bill for other managers project.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    If Session("gs_UserID").ToString = ldrow(0).Item("EmployeeID").ToString Then
                        fp_ImplementSecurity()
                    Else
                        cmdProcess.Enabled = False
                        cmdPrint.Enabled = False
                        lnkPrint.Enabled = False
                        lnkProcess.Enabled = False
                    End If
                End If
            End If
            FillBillingScheduleCombo(txtProjectID.Text.Trim)

            fp_FillInvCombo()
            GetNewInvNumberMI()
            fs_getSelProjectDetail()

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the project row into f_dsProject's "projectvalues" table and copies its tax and
    ''' contract settings into page fields, then recalculates totals. The project ID must be
    ''' non-empty, and the project must exist, because Rows(0) is read without a count check.
    ''' </summary>
    Public Sub fs_getSelProjectDetail()
        Dim lsSQL As String

        If txtProjectID.Text.Trim = "" Then
            ' Shows an alert using the project's custom label from the session, puts focus back on
            ' the box, and stops.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " first.')</script>")
            txtProjectID.Focus()
            Exit Sub
        End If

        ' Cleared before the Fill so Rows(0) is this project's row and not one left from an
        ' earlier selection.
        If Not f_dsProject.Tables("projectvalues") Is Nothing Then
            f_dsProject.Tables("projectvalues").Clear()
        End If
        f_daProject = New OleDbDataAdapter("SELECT * FROM project WHERE ProjectID = ?;", CType(Session("cnGlobal"), OleDbConnection))
        f_daProject.SelectCommand.Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)
        f_daProject.Fill(f_dsProject, "projectvalues")

        ' MST and MET are overwritten only when the column has a value; a null keeps whatever the
        ' field held before.
        If IsDBNull(f_dsProject.Tables("projectvalues").Rows(0).Item("mainservicetax")) = False Then
            MST = f_dsProject.Tables("projectvalues").Rows(0).Item("mainservicetax")
        End If

        If IsDBNull(f_dsProject.Tables("projectvalues").Rows(0).Item("mainexpensetax")) = False Then
            MET = f_dsProject.Tables("projectvalues").Rows(0).Item("mainexpensetax")
        End If

        ' -1 is the stored true value, so only -1 excludes line-item taxes; any other value
        ' includes them.
        If f_dsProject.Tables("projectvalues").Rows(0).Item("mstnoitemtax") = -1 Then
            fb_ExcludeServiceLineTaxes = True
        Else
            fb_ExcludeServiceLineTaxes = False
        End If

        If f_dsProject.Tables("projectvalues").Rows(0).Item("metnoitemtax") = -1 Then
            fb_ExcludeExpenseLineTaxes = True
        Else
            fb_ExcludeExpenseLineTaxes = False               
        End If

        fb_Expensepartofcontract = f_dsProject.Tables("projectvalues").Rows(0).Item("exppartofcontract")
        ' For "Cost + Fixed Fee", the fee percent is fixedfee / projectconamt × 100; for example,
        ' 5000 / 50000 gives 10. The fee already billed is summed over this project's transactions
        ' whose invoice number isn't '0', and the cap is the project's fixedfee. "Cost +
        ' Percentage" takes the stored percentage with a cap of 0, and any other type disables
        ' fixed-fee handling.
        If f_dsProject.Tables("projectvalues").Rows(0).Item("projectcontype") = "Cost + Fixed Fee" Then
            fd_fixedfeepercent = CDec(f_dsProject.Tables("projectvalues").Rows(0).Item("fixedfee") / f_dsProject.Tables("projectvalues").Rows(0).Item("projectconamt") * 100)
            lsSQL = "SELECT "
            lsSQL += " Sum(TransactionTable.fixedfee) AS SumfixedfeeAmountToDate"
            lsSQL += " From TransactionTable "
            lsSQL += " WHERE TransactionTable.TransactionInvNum <> '0' GROUP BY TransactionTable.ProjectID"
            lsSQL &= " HAVING (((TransactionTable.ProjectID)= '" & Replace(txtProjectID.Text, "'", "''") & "'));"
            fd_fixedfeeTillDate = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"), "Decimal")
            fd_Maxfixedfee = f_dsProject.Tables("projectvalues").Rows(0).Item("fixedfee")
            fb_isfixedfee = True
        ElseIf f_dsProject.Tables("projectvalues").Rows(0).Item("projectcontype") = "Cost + Percentage" Then
            fd_fixedfeepercent = f_dsProject.Tables("projectvalues").Rows(0).Item("fixedfeepercentage")
            fd_Maxfixedfee = 0
            fb_isfixedfee = True
        Else
            fb_isfixedfee = False
        End If

        fb_IsoldInv = False

       
        'Recalculate Array Tots
        fp_CalcArrayTotsLoop()
    End Sub


    ''' <summary>
    ''' Toggling the filters starts a new manual invoice.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_NewMInvoice()
    End Sub


    Protected Sub lnkTD_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTD.Click
        fp_TD_Click()
    End Sub


    Protected Sub cmdTD_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTD.Click
        fp_TD_Click()
    End Sub
    Protected Sub cmdExpDetails_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdExpDetails.Click
        fp_ED_Click()
    End Sub

    Protected Sub lnkExpDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExpDetails.Click
        fp_ED_Click()
    End Sub
    ''' <summary>
    ''' Runs after the event handlers on each request, so the client attributes added reflect the
    ''' controls' final state.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    ''' <summary>
    ''' Saves display settings, then either closes the window or runs the client-side
    ''' LogoutNavigator. The window is closed when the page was opened from an Estimate, signalled
    ''' by the query string or by the session flag; the session flag is cleared once used.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False
        If Request.Params("BgtCalledFrm") <> Nothing AndAlso Request.Params("BgtCalledFrm") = "Estimate" Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "MyWin", "<script language=Javascript>window.close();</script>")
        ElseIf Session("pBgtCalledFrm") <> Nothing AndAlso Session("pBgtCalledFrm") = "Estimate" Then

            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "MyWin", "<script language=Javascript>window.close();</script>")
            Session("pBgtCalledFrm") = Nothing
        Else

            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
            Session("gs_MIFocusID") = ""
        End If
    End Sub
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' cmdClose_Click doesn't read its arguments, so Nothing is passed for both.
        cmdClose_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Deletes one manual-invoice line. Without event args it does nothing. The grid row is mapped
    ''' to its table index, and that same index is removed from the session table and from every
    ''' parallel list so they stay aligned.
    ''' </summary>
    Private Sub fp_DeleteRecord(Optional ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs = Nothing)

        If (e Is Nothing) Then
            Exit Sub
        End If

        Dim lidx As Integer

        Dim i As Integer

        ' The session object itself is edited and then stored back after renumbering.
        f_dtManInv = Session("MInvmyTable")

        If (f_dtManInv.Rows.Count = 0) Then
        Else

            ' Handle the Delete command

            ' Get the row id for the clicked node
            lidx = e.Item.ItemIndex + grdManualInv.CurrentPageIndex * (grdManualInv.PageSize)

            ' Use the ArrayList RemoveAt method to delete an entry
            f_dtManInv.Rows.RemoveAt(lidx)
            fs_MIDescription.RemoveAt(lidx)
            fs_ItemID.RemoveAt(lidx)
            fs_ItemType.RemoveAt(lidx)
            fs_MIAmt.RemoveAt(lidx)
            fs_PercentComplete.RemoveAt(lidx)
            f_AL_IncomeAccountID.RemoveAt(lidx)
            f_AL_ExpenseAccountID.RemoveAt(lidx)
            fd_MITax.RemoveAt(lidx)
            fd_MITaxAmt.RemoveAt(lidx)
            fd_MITot.RemoveAt(lidx)
            fd_MIPercentCompleteToTal.RemoveAt(lidx)
            fb_ExpFlag.RemoveAt(lidx)
            fb_Memo.RemoveAt(lidx)
            ' Points the current and last row markers at the row before the deleted one; deleting
            ' the first row sets them to -1.
            fi_LastRowNum = lidx - 1
            fi_RowNum = lidx - 1

            ' ArrayNum is rewritten as 0..n-1 so each row again matches its position in the
            ' parallel lists.
            For i = 0 To f_dtManInv.Rows.Count - 1
                f_dtManInv.Rows(i)("ArrayNum") = i
            Next

            fp_CalcArrayTotsLoop()

            Session("MInvmyTable") = f_dtManInv

            ' Reset DataGrid Edit Index
            grdManualInv.EditItemIndex = -1

            ' Rebind data to DataGrid
            fp_PopulateManualInvoiceGrid()
        End If

    End Sub

    ''' <summary>
    ''' Fills ddInvNum with manual invoices that aren't late-fee invoices and aren't flagged 'B',
    ''' ordered by invoice number. The number is displayed and TransactionID is the value.
    ''' fp_MarkInvPrinted sets that flag, so marked invoices drop out on the next fill.
    ''' </summary>
    Public Sub fp_PopulateComboitems(ByVal InvoiceOnly As Boolean)
        Try
            Dim strSqlProj As String = ""

            Try
                strSqlProj = "SELECT TransactionID,TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
                strSqlProj &= "FROM TransactionTable " _
                    & "WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND TransactionInvSendBillFlag <>'B'  AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0)"
                strSqlProj &= " ORDER BY TransactionInvNum;"
                ddInvNum.DataSource = Nothing
                ddInvNum.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSqlProj, 0, 0, 0, True)
                ddInvNum.DataTextField = "TransactionInvNum"
                ddInvNum.DataValueField = "TransactionID"
                ddInvNum.DataBind()
            Catch ex As Exception

            End Try
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Loads the chosen existing invoice by TransactionID in edit mode and sets PrevInvoice.
    ''' Memorize visibility follows a security setting. If the invoice has already been scheduled, a
    ''' confirm prompt showing the count is attached; memstr must be numeric for the CDbl check.
    ''' </summary>
    Protected Sub ddInvNum_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddInvNum.SelectedIndexChanged
        ViewState("lFocusSet") = False
        ViewState("EditModeMI") = True
        fp_CreateInvFromExistingInv(ddInvNum.SelectedValue)
        Session("PrevInvoice") = 1
        If ddInvNum.SelectedItem.Text <> "" Then
            cmdMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
            lnkMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
            Dim memstr As String

            memstr = fp_CheckScheduledMemorizedInvoices(ddInvNum.SelectedValue)
            If CDbl(memstr) > 0 Then
                cmdMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & memstr & " time(s). Do you want to schedule it again?');")
                lnkMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & memstr & " time(s). Do you want to schedule it again?');")
            Else
                ' Removing the attribute keeps a prompt from an earlier selection from carrying
                ' over.
                cmdMemorize.Attributes.Remove("onclick")
                lnkMemorize.Attributes.Remove("onclick")
            End If
        Else
            cmdMemorize.Visible = False
            lnkMemorize.Visible = False
        End If
        cmdProjJournal.Visible = True
        lnkProjJournal.Visible = True


    End Sub

    ''' <summary>
    ''' Only the "Delete" command is acted on; the footer is shown again afterwards.
    ''' </summary>
    Protected Sub do_Delete(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles grdManualInv.DeleteCommand
        If (e.CommandName = "Delete") Then
            fp_DeleteRecord(e)
            grdManualInv.ShowFooter = True
        End If
    End Sub


    ''' <summary>
    ''' Flags the invoice whose number is in txtInv as 'B' in TransactionTable. The match is by
    ''' invoice number, so every row with that number is updated, and all of them leave the ddInvNum
    ''' list.
    ''' </summary>
    Private Sub fp_MarkInvPrinted()
        Dim OleDBTUpCmd As New OleDbCommand
        Dim strSqlUpd As String
        Try
            OleDBTUpCmd.CommandType = CommandType.Text
            OleDBTUpCmd.Connection = Session("cnGlobal")
            strSqlUpd = "UPDATE TransactionTable "
            strSqlUpd &= "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
            strSqlUpd &= " WHERE (TransactionTable.TransactionInvNum = ?);"
            OleDBTUpCmd.CommandText = strSqlUpd
            OleDBTUpCmd.Parameters.AddWithValue("@TransactionInvNum", Trim(txtInv.Text))
            OleDBTUpCmd.ExecuteNonQuery()
        Catch ex As Exception

        Finally
            OleDBTUpCmd.Dispose()
        End Try
    End Sub
End Class
