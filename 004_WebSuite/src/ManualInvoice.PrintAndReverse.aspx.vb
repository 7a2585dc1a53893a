' Handles the manual invoice page's print, preview, reversal, billing-schedule fill, save
' confirmation, memorize and retainer-entry actions. Each image button and its matching link call
' one shared routine. Print and preview both go through fp_PrintManualInv, which checks the
' invoice number against TransactionTable, resolves the report file name, and stores that name
' with the invoice number in Session for the report it opens. Reversal deletes the invoice's
' transaction rows and unlinks the billing schedule, expense and time rows that pointed at them.
' State passes between steps through Session keys, page fields such as f_dtManInv, and the
' parallel fs_/fd_ arrays indexed by ArrayNum.
#Region "Imports"
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Web.Mail
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.DateAndTime
#End Region

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region "Printing"
    ''' <summary>
    ''' PrintPreview is compared with exactly "Print" or "Preview". Any other value skips both
    ''' invoice checks and the report, and only stores the report file name and invoice number in
    ''' Session. Print needs a new invoice number and processes it through ff_process, then marks it
    ''' printed, starts a new invoice and opens the report. Preview needs an existing number and
    ''' opens the report straight away.
    ''' </summary>
    Private Sub fp_PrintManualInv(ByVal PrintPreview As String)
        Try
            Dim ri_Idx As Integer
            Dim lsSQL As String
            Dim lsCustomProjInvFileName, lsCustomReportPath As String
            Dim ls_SQL As String
            Dim lvNewID As String
            Dim lsMessage As String
            lsCustomProjInvFileName = ""
            ''' If Entered invoice number is already used for another invoice then 
            ''' prompt the message 'Duplicate invoice number' else allow to 
            ''' process the invoice.
            If txtProjectID.Text.Trim = "" Then
                ' Without a project nothing below is checked or stored. The alert takes its label
                ' from Session("gs_Project_CusLabels_0").
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing/Previewing an invoice.')</script>")
                Return
            End If
            ' For Print, any row already holding this number makes the scalar non-empty and stops
            ' the print. Single quotes are doubled so a number such as A'1 stays inside the SQL
            ' literal.
            If PrintPreview = "Print" Then
                lsSQL = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
                lsSQL += "WHERE (TransactionTable.TransactionInvNum = '" & Replace(Trim(txtInv.Text), "'", "''") & "');"
                lsMessage = ""
                lvNewID = mdlGProc.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                If Not lvNewID = "" Then
                    lsMessage = "You have entered a duplicate invoice number.\n"
                    lsMessage += "Please select a different invoice number."
                    Alert.Show(lsMessage, "alert")
                    Return
                End If
            End If
            ' Preview is the reverse check: the number must already exist in TransactionTable,
            ' otherwise nothing is opened.
            If PrintPreview = "Preview" Then
                lsSQL = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
                lsSQL += "WHERE (TransactionTable.TransactionInvNum = '" & Replace(Trim(txtInv.Text), "'", "''") & "');"
                lvNewID = mdlGProc.gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                If lvNewID = "" Then
                    lsMessage = "Please select an existing  Invoice to Preview. "
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & lsMessage & "'); </script>")
                    Return
                Else
                    gp_OpenReport("Manual Invoice", Session, Page, True, False)
                End If
            End If
            ' A result of 0 from ff_process stops here, so nothing is marked printed and no report
            ' opens.
            If PrintPreview = "Print" Then
                ri_Idx = ff_process(True)
                If ri_Idx = 0 Then
                    Exit Sub
                End If

            End If
            lsCustomProjInvFileName = ""
            ' Get the custom MI file selected for the project                  
            ls_SQL = "SELECT ProjectMIFile FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "' AND ProjectMIType = 'Custom';"
            ' The file name comes from the first source that yields one: the project's custom MI
            ' file, then the MODULE_REPORTS_MANUALINV setting, then "Manual Invoice.rpc".
            lsCustomReportPath = mdlGProc.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            If Not lsCustomReportPath = "" Then
                ' LastIndexOf is zero-based and Mid one-based, hence +2. For "Reports\Inv.rpc" the
                ' backslash is at index 7, so Mid starts at position 9 and gives "Inv.rpc". With
                ' no backslash LastIndexOf is -1, and the whole string is kept.
                lsCustomProjInvFileName = Mid(lsCustomReportPath, lsCustomReportPath.LastIndexOf("\") + 2)
            End If
            If lsCustomProjInvFileName = "" Then
                'get report name from the settings                  
                lsCustomProjInvFileName = mdlGProc.gf_GetSettings(Session("cnGlobal"), "MODULE_REPORTS_MANUALINV", "", False, "") & ""
                If lsCustomProjInvFileName = "" Then
                    lsCustomProjInvFileName = "Manual Invoice.rpc"
                Else
                    lsCustomProjInvFileName = Mid(lsCustomProjInvFileName, lsCustomProjInvFileName.LastIndexOf("\") + 2)
                End If
            End If
            ' Both values are set before gp_OpenReport below, which receives this Session.
            Session("MI_ProjectInvoiceFile") = lsCustomProjInvFileName
            Session("MI_InvNum") = txtInv.Text.Trim
            ' Marking printed and starting a new invoice come after the Session values are
            ' captured. Whatever fp_NewMInvoice changes on the form, the report uses the number
            ' already saved in MI_InvNum.
            If PrintPreview = "Print" Then
                fp_MarkInvPrinted()
                fp_NewMInvoice()
                gp_OpenReport("Manual Invoice", Session, Page, True, False)
            End If

        Catch ex As Exception
            ' Any exception, including a failed query, ends the action with its message shown in
            ' an alert.
            Alert.Show(ex.Message, "alert")
        End Try

    End Sub
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintManualInv("Print")
    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintManualInv("Print")
    End Sub

#End Region 'Printing 
#Region "Reversal"
    ''' <summary>
    ''' Reverses the manual invoice whose number is in txtInv and returns True on success. Only an
    ''' unpaid manual row qualifies (PAYID null, TransactionManInv -1). If none matches, it returns
    ''' False without changing anything.
    ''' </summary>
    Private Function fp_ReverseInvoice(ByVal pInvNum As String) As Boolean
        Dim ls_TransactionID, ls_SQL, lsInvNo As String
        Dim lb_Joint As Boolean
        Dim lsInvRev As Boolean
        Dim li_Payment As Integer
        Dim dt As DataTable
        li_Payment = 0
        dt = Session("dtIR")
        ' Get the Transaction ID for the entered InvNumber 
        ls_SQL = "SELECT TransactionID FROM TransactionTable WHERE (TransactionInvNum = '" & Replace(txtInv.Text.Trim, "'", "''") & "') "
        ls_SQL += "AND (PAYID IS NULL) AND (TransactionManInv = -1);"
        ls_TransactionID = mdlGProc.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
        If ls_TransactionID = "" Then
            Return False
        End If
        lsInvNo = txtInv.Text.Trim()
        Dim TransactionID = ls_TransactionID
        Dim CheckPayment = "0"
        lb_Joint = "-1"
        li_Payment = 0
        ' Arguments map by position onto ff_Reverse(CheckPayment, InvNum, TransactionID, Joint,
        ' IsManualInv). CheckPayment "0" lands in Joint and converts to False. lb_Joint, set from
        ' "-1", converts to True and lands in IsManualInv. So only this single TransactionID is
        ' reversed, and its ManInvDetail rows are deleted too.
        li_Payment = ff_Reverse(False, lsInvNo, TransactionID, CheckPayment, lb_Joint)

        ' ff_Reverse returns Boolean, and stored in an Integer True becomes -1 and False 0. Only 0
        ' counts as failure.
        If li_Payment = 0 Then
            lsInvRev = False
        Else
            lsInvRev = True
        End If
        Return lsInvRev
    End Function
    ''' <summary>
    ''' Undoes an invoice in a fixed order. It refuses if any payment is linked, then builds one
    ''' TransactionID filter. Using that filter, it deletes the manual detail and transaction rows
    ''' and releases the billing schedule, expense and time rows. Finally it renames the project
    ''' journal link. Returns True only when every step ran without error.
    ''' </summary>
    Private Function ff_Reverse(ByVal CheckPayment As Integer, ByVal InvNum As String, ByVal TransactionID As String, ByVal Joint As Boolean, ByVal IsManualInv As Boolean) As Boolean
        On Error GoTo L0
        Dim TrListcmd As OleDbCommand
        Dim TrListDR As OleDbDataReader
        Dim Trcmd As OleDbCommand
        Dim gb_Success As Boolean
        Dim ls_SQL As String = String.Empty
        Dim ls_Temp As String = String.Empty
        Dim ls_TempReversal As String = String.Empty
        Dim ls_PayId As String
        Dim lsLastInvNum As String
        ls_PayId = String.Empty
        TrListDR = Nothing
        TrListcmd = Nothing
        gb_Success = False
        ls_SQL = "SELECT TransactionTable.PayID FROM TRansactionTable "
        ' Any row with this invoice number and a non-empty PayID blocks the reversal. For the SQL
        ' provider PayID is converted to VARCHAR before comparing with ''; other providers compare
        ' it directly.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ls_SQL = ls_SQL & " WHERE ((CONVERT(VARCHAR(40),TransactionTable.PayID) <> '') AND (TransactionTable.PayID Is Not Null) "
        Else
            ls_SQL = ls_SQL & " WHERE ((TransactionTable.PayID <> '') AND (TransactionTable.PayID Is Not Null) "
        End If
        ls_SQL = ls_SQL & " AND (TransactionTable.TransactionInvNum = '" & Replace(InvNum.Trim(), "'", "''") & "'));"
        TrListcmd = New OleDbCommand(ls_SQL, Session("cnGlobal"))
        TrListDR = TrListcmd.ExecuteReader()
        ' A paid invoice returns False here with an alert, before any row is changed.
        If TrListDR.Read() Then
            ls_Temp = "Invoice #:" & InvNum.Trim() & " can not be edited because there are payments "
            ls_Temp = ls_Temp & "associated with this invoice."
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & ls_Temp & "'); </script>")
            TrListDR.Close()
            TrListDR = Nothing
            TrListcmd = Nothing
            Return gb_Success
        Else
            TrListDR.Close()
            TrListDR = Nothing
        End If
        ' ls_Temp is the TransactionID filter reused by every DELETE and UPDATE below. The ID is
        ' wrapped in braces, and the JET provider uses its {guid {...}} literal instead of a
        ' quoted string.
        If Joint = False Then
            If Session("gs_DataProvider") = "JET" Then
                ls_Temp = " (TransactionID = {guid {" & TransactionID.Trim() & "}})"
                ls_TempReversal = " WHERE (TransactionTable.TransactionID = {guid {" & TransactionID.Trim() & "}}) "
            Else
                ls_Temp = " (TransactionID = '{" & TransactionID.Trim() & "}')"
                ls_TempReversal = " WHERE (TransactionTable.TransactionID = '{" & TransactionID.Trim() & "}') "
            End If
        ElseIf Joint = True Then
            ' Joint gathers every transaction carrying this invoice number into an OR list so all
            ' are reversed together. Two rows give (TransactionID = '{a}') OR (TransactionID =
            ' '{b}').
            ls_SQL = "SELECT TransactionTable.TransactionID FROM TransactionTable WHERE TransactionInvNum = '" & Replace(InvNum.Trim(), "'", "''") & "';"
            TrListcmd.CommandText = ls_SQL
            TrListDR = TrListcmd.ExecuteReader()
            Do While TrListDR.Read
                If ls_Temp <> "" Then
                    ls_Temp = ls_Temp & " OR "
                End If
                ls_Temp = ls_Temp & "(TransactionID = '{" & TrListDR("TransactionID").ToString() & "}')"
            Loop
            TrListDR.Close()
            TrListDR = Nothing
            ls_TempReversal = " WHERE (TransactionTable.TransactionInvNum = '" & Trim(InvNum) & "' "
            ls_TempReversal = ls_TempReversal & " AND (TransactionTable.PayID is Null))"
        End If
        ' Manual invoice detail is deleted only when IsManualInv is True, and before the
        ' TransactionTable rows it is matched against.
        If IsManualInv = True Then
            ls_SQL = "DELETE FROM ManInvDetail "
            ls_SQL = ls_SQL & " WHERE " & ls_Temp & ";"
            TrListcmd.CommandText = ls_SQL
            TrListcmd.ExecuteNonQuery()
        End If
        ls_SQL = "DELETE FROM TransactionTable "
        ls_SQL = ls_SQL & " WHERE " & ls_Temp & ";"
        TrListcmd.CommandText = ls_SQL
        TrListcmd.ExecuteNonQuery()
        ' Linked rows are unlinked. Billing schedule lines lose their TransactionID and status,
        ' and expenses and time entries get billed status 'N' and a null TransactionID.
        ls_SQL = "UPDATE BillingScheduleDetail "
        ls_SQL = ls_SQL & " SET TransactionID = Null, BSDStatus = Null "
        ls_SQL = ls_SQL & " WHERE (" & ls_Temp & ");"
        TrListcmd.CommandText = ls_SQL
        TrListcmd.ExecuteNonQuery()
        ls_SQL = "UPDATE ExpenseLog "
        ls_SQL = ls_SQL & " SET ELBilled = 'N', TransactionID = Null "
        ls_SQL = ls_SQL & " WHERE (" & ls_Temp & ");"
        TrListcmd.CommandText = ls_SQL
        TrListcmd.ExecuteNonQuery()
        ls_SQL = "UPDATE TimeEntry "
        ls_SQL = ls_SQL & " SET TEBillStatus = 'N', TransactionID = Null "
        ls_SQL = ls_SQL & " WHERE (" & ls_Temp & ");"
        TrListcmd.CommandText = ls_SQL
        TrListcmd.ExecuteNonQuery()
        ' Journal entries linked to the invoice number are relinked to "REV-" plus that number, so
        ' 1001 becomes REV-1001.
        ls_SQL = "UPDATE ProjectJournal Set LinkID='" & "REV-" & Replace(InvNum.Trim, "'", "''") & "' WHERE LinkID='" & Replace(InvNum, "'", "''") & "'"
        TrListcmd.CommandText = ls_SQL
        TrListcmd.ExecuteNonQuery()
        ' If the reversed number equals the session's last issued number (braces stripped, case
        ' ignored), gf_AutoIncrement is called on LastInvNum with the "INV" argument.
        lsLastInvNum = Replace(Replace(Session("LastInvNum").ToString(), "{", ""), "}", "")
        If lsLastInvNum.ToUpper = InvNum.ToUpper Then
            mdlGProc.gf_AutoIncrement(Session, Session("LastInvNum"), "LastInvNum", True, "INV")
        End If

        gb_Success = True
        TrListcmd = Nothing
        Return gb_Success
L0:
        ' Any runtime error jumps here through On Error GoTo L0. Resume Next keeps this cleanup
        ' running even when the reader is Nothing, and the result is False.
        On Error Resume Next
        If TrListDR.IsClosed = False Then
            TrListDR.Close()
        End If
        gb_Success = False
        Return gb_Success

    End Function
#End Region 'Reversal
#Region "Preview"
    Protected Sub cmdPreview_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPreview.Click
        Call fp_PrintManualInv("Preview")
    End Sub
    Protected Sub lnkPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPreview.Click
        Call fp_PrintManualInv("Preview")
    End Sub
#End Region 'preview
#Region "Billing Schedule"
    ''' <summary>
    ''' A change refills the invoice only when both a schedule and a project are set. Panel
    ''' visibility is refreshed either way.
    ''' </summary>
    Protected Sub ddBillingSchedule_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddBillingSchedule.SelectedIndexChanged
        If ((ddBillingSchedule.Text.Trim <> "") And (txtProjectID.Text.Trim <> "")) Then
            fi_CurrBSProcessed = -1
            Call CreateInvoiceFromBS(ddBillingSchedule.Text.Trim, txtProjectID.Text.Trim)
        End If
        fp_SetPannelLoadFromVisible()

    End Sub
    ''' <summary>
    ''' Rebuilds the invoice grid from one billing schedule line. It adds a single Services row for
    ''' the scheduled amount, optionally followed by time and expense rows, and sets the retainer to
    ''' apply. The line is looked up by bill number in the session table MInvdtBS. With no match,
    ''' ldr_BS(0) throws and the catch shows the message.
    ''' </summary>
    Private Sub CreateInvoiceFromBS(ByVal BSID As String, ByVal ProjectID As String)
        Dim dr As DataRow
        Try
            Dim ldr_BS() As DataRow
            Dim ls_FromDate, ls_ToDate, ls_SQL As String
            Dim ls_BSAmount, lvar_RetainerApplied As String
            Dim ld_Tax As Double
            Dim ldec_AmtWithoutBCA As Double
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = -1
            ' Get the data from BSDetail Table and populate the MI Grid
            ls_FromDate = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            ls_ToDate = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            ls_FromDate = mdlGProc.MakeUSDATE(CDate(ls_FromDate), False)
            ls_ToDate = mdlGProc.MakeUSDATE(CDate(ls_ToDate), False)
            ' The time-entry date range from the dropdowns is put in US format. Unless time or
            ' expense rows were edited, the three processing calls run for that range first.
            If fb_IsTEELEdited = False Then
                Call fp_ProcessTEELforN()
                Call fp_CurrTEProcessedForL(ls_FromDate, ls_ToDate)
                Call fp_CurrExpProcessedForL(ls_FromDate, ls_ToDate)
            End If
            ' As in AutoFill, the invoice holds its entries either way, by the details once edited.
            fi_CurrTEProcessed = -1
            fi_CurrExpProcessed = -1
            fb_IsTEELEdited = False

            ls_SQL = "SELECT MainServiceTax FROM Project WHERE ProjectID='" & Replace(ProjectID.Trim(), "'", "''") & "'"
            Dim ls_MainTax As String = mdlGProc.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            If ls_MainTax <> "" Then
                ld_Tax = CDbl(ls_MainTax)
            End If
            Dim li_Count As Integer
            li_Count = 0
            dtBS = Session("MInvdtBS")
            ldr_BS = dtBS.Select("BSDBillNum='" & BSID.Trim() & "'")
            ' Null schedule amounts become "0" so the CDbl conversions below do not fail.
            ls_BSAmount = IIf((ldr_BS(0).Item("BSDAmount") & "") = "", "0", ldr_BS(0).Item("BSDAmount"))
            lvar_RetainerApplied = IIf((ldr_BS(0).Item("BSDRetainerAppliedAmt") & "") = "", "0", ldr_BS(0).Item("BSDRetainerAppliedAmt"))
            If Not IsDBNull(ldr_BS(0).Item("BSShowNotesonInv")) AndAlso (ldr_BS(0).Item("BSShowNotesonInv") = -1) Then
                If Not IsDBNull(ldr_BS(0).Item("BSDNotes")) Then
                    txtMemo.Text = ldr_BS(0).Item("BSDNotes")
                End If
            End If
            Dim ls_inclTE As Short
            Dim ls_inclexp As Short
            ' BSDInclExp and BSDInclExtra stay 0 when null, and 0 is the value that loads expense
            ' or time rows below.
            If Not IsDBNull(ldr_BS(0).Item("BSDInclExp")) Then
                ls_inclexp = ldr_BS(0).Item("BSDInclExp")
            End If
            If Not IsDBNull(ldr_BS(0).Item("BSDInclExtra")) Then
                ls_inclTE = ldr_BS(0).Item("BSDInclExtra")
            End If

            Dim ldec_TaxAmt As Double
            Dim ldec_progress, ldec_tax As Double
            ldec_AmtWithoutBCA = CDbl(ls_BSAmount)
            ldec_progress = 0
            ldec_TaxAmt = 0
            ldec_tax = ld_Tax
            ldec_tax = (ldec_AmtWithoutBCA + ldec_TaxAmt) * ldec_tax / 100
            If ldec_AmtWithoutBCA = 0 Then
                ldec_progress = 0
            Else
                ' ldec_TaxAmt is 0 here, so Taxpercent and TaxAmt on the row are 0 and TotalAmt
                ' equals the amount. An amount of 1000 gives TotalAmt 1000. A zero amount is
                ' guarded so nothing is divided by it.
                ldec_progress = (ldec_TaxAmt / ldec_AmtWithoutBCA) * 100
            End If
            ' FormatNumber rounds to Session("No_Decimals") places, and the string converts back
            ' into the Double.
            ldec_AmtWithoutBCA = FormatNumber(ldec_AmtWithoutBCA, Session("No_Decimals"))
            ldec_TaxAmt = FormatNumber(ldec_TaxAmt, Session("No_Decimals"))

            ' The session table is cleared, so any rows already on the invoice are replaced by
            ' this schedule line.
            f_dtManInv = Session("MInvmyTable")
            f_dtManInv.Clear()
            dr = f_dtManInv.NewRow()
            dr.Item("Description") = "Services"
            If ls_inclexp = 0 Then
                dr.Item("ExpFlag") = False
                fb_ExpFlag(0) = False
            Else
                dr.Item("ExpFlag") = True
                fb_ExpFlag(0) = True
            End If
            dr.Item("Amount") = ldec_AmtWithoutBCA
            dr.Item("PercentComplete") = System.DBNull.Value
            dr.Item("Taxpercent") = ldec_progress
            dr.Item("TaxAmt") = ldec_TaxAmt
            dr.Item("ItemRate") = ldec_AmtWithoutBCA
            dr.Item("ItemUnits") = 1
            dr.Item("TotalAmt") = ldec_AmtWithoutBCA + ldec_TaxAmt
            ' ArrayNum ties the grid row to its index in the session lists.
            dr.Item("ArrayNum") = li_Count
            dr.Item("ManInvItemID") = System.DBNull.Value
            dr.Item("ManInvItemType") = System.DBNull.Value
            f_dtManInv.Rows.Add(dr)
            ' The parallel arrays at index 0 mirror the grid row. fi_RowNum and fi_LastRowNum
            ' become 1, the number of rows added so far.
            fs_MIDescription(li_Count) = "Services"
            fs_MIAmt(li_Count) = ldec_AmtWithoutBCA
            fs_PercentComplete(li_Count) = ""
            fd_MITax(li_Count) = ldec_progress
            fd_MITaxAmt(li_Count) = ldec_TaxAmt
            fd_MITot(li_Count) = ldec_AmtWithoutBCA + ldec_TaxAmt
            fd_MIPercentCompleteToTal(li_Count) = ldec_AmtWithoutBCA
            li_Count = li_Count + 1
            fi_RowNum = li_Count
            fi_LastRowNum = fi_RowNum
            ' An include flag of 0 loads the time rows (BSDInclExtra) or expense rows (BSDInclExp)
            ' into the grid.
            If ls_inclTE = 0 Then
                Call fp_PopupateGridTE(True)
            End If
            If ls_inclexp = 0 Then
                Call fp_PopupateGridEL(True)
            End If
            ' The applied retainer is capped at the available amount in txtRetAva. 500 scheduled
            ' against 300 available sets 300, and zero or less sets 0.
            If CDbl(lvar_RetainerApplied) > 0 Then
                If CDbl(lvar_RetainerApplied) > CDbl(txtRetAva.Text) Then
                    mskRetainer.Text = txtRetAva.Text
                Else
                    mskRetainer.Text = lvar_RetainerApplied
                End If
            Else
                mskRetainer.Text = 0
            End If
            ' Totals are recalculated after all rows and the retainer are in place, then project
            ' details are read and the grid is redrawn.
            fp_CalcArrayTotsLoop()
            Call fs_getSelProjectDetail()
            Call fp_PopulateManualInvoiceGrid(0, False)
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        Finally
            dr = Nothing
        End Try

    End Sub
#End Region 'billing schedule
#Region "Save"
    ''' <summary>
    ''' Yes and No both save and then process, and differ only in the True or False passed to
    ''' ff_process. On success the script alerts and reloads ManualInvoice.aspx.
    ''' </summary>
    Protected Sub btnYes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
        Else
            fp_GeneralSave(True)
            If ff_process(True) = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Invoice was Successfully Processed.'); window.location='ManualInvoice.aspx'; </script>")
            End If
        End If
        ' This is reached after processing, or when no project is entered. It re-enables the page
        ' and hides the confirmation panel.
        Call DiablePageControls(True)
    End Sub


    Protected Sub btnNo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNo.Click
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
        Else
            fp_GeneralSave(True)
            If ff_process(False) = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Invoice was Successfully Processed.'); window.location='ManualInvoice.aspx'; </script>")
            End If
        End If

        Call DiablePageControls(True)
    End Sub
    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Call DiablePageControls(True)
    End Sub
    ''' <summary>
    ''' True enables the main panels and hides the confirmation panel. False disables them and shows
    ''' it, leaving the confirmation as the only active part.
    ''' </summary>
    Private Sub DiablePageControls(ByVal EnableDisable As Boolean)
        Panel1.Enabled = EnableDisable
        pnlToolBar.Enabled = EnableDisable
        grdManualInv.Enabled = EnableDisable
        pnlMain.Enabled = EnableDisable
        conformationPanel.Visible = Not EnableDisable

    End Sub

    ''' <summary>
    ''' ReturnURL is cleared before the project filter window opens for txtProjectID.
    ''' </summary>
    Protected Sub lnkProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProjFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("PROJECT", Page, "txtProjectID")
    End Sub
#End Region 'save
#Region "memorize"
    ''' <summary>
    ''' Sends the selected invoice's ID, number and displayed total to the memorized invoices page,
    ''' marked CalledFrom=MI. lnkMemorize builds the same query string.
    ''' </summary>
    Protected Sub cmdMemorize_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemorize.Click
        Dim ls_Para As String
        ls_Para = "TransactionID=" & ddInvNum.SelectedItem.Value
        ls_Para = ls_Para & "&TransactionInvNum=" & ddInvNum.SelectedItem.Text
        ls_Para = ls_Para & "&TransactionInvBillAmt=" & lblTotal.Text
        ls_Para = ls_Para & "&CalledFrom=" & "MI"
        Response.Redirect("MemorizedInvoicesMain.aspx?" & ls_Para)
    End Sub
    Protected Sub lnkMemorize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click
        Dim ls_Para As String
        ls_Para = "TransactionID=" & ddInvNum.SelectedItem.Value
        ls_Para = ls_Para & "&TransactionInvNum=" & ddInvNum.SelectedItem.Text
        ls_Para = ls_Para & "&TransactionInvBillAmt=" & lblTotal.Text
        ls_Para = ls_Para & "&CalledFrom=" & "MI"
        Response.Redirect("MemorizedInvoicesMain.aspx?" & ls_Para)
    End Sub
#End Region 'memorize 
#Region "retainer"
    ''' <summary>
    ''' Swaps the old master retainer amount for the new one in the total and balance due.
    ''' fs_GotFocusAmt is subtracted and the new entry added, so a total of 1000 with 100 before and
    ''' 250 now gives 1150. Errors are caught and dropped without a message.
    ''' </summary>
    Protected Sub txtMST_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMST.TextChanged
        Try
            ' when retainer is entered directly to Mstretainer , Entering larger values than total of Balance due give error.
            ' To avoid it added the below lines for Total and Balance due calculation.
            Dim ls_Total As String
            Dim ls_BalDue As String
            Dim ls_MST As String
            ' A "$" sign is stripped, and any non-numeric entry becomes 0.
            If txtMST.Text <> "" Then
                txtMST.Text = txtMST.Text.Replace("$", "")
                If Not IsNumeric(txtMST.Text) Then
                    txtMST.Text = "0"
                End If
            End If
            ' Concatenating "" turns Nothing into an empty string, so the check below covers both.
            fs_GotFocusAmt = fs_GotFocusAmt & ""
            If fs_GotFocusAmt = "" Then
                fs_GotFocusAmt = "0"
            End If
            If lblTotal.Text = "" Then
                lblTotal.Text = FormatCurrency("0", Session("DecimalPlacesForAmounts"))
            End If
            ls_Total = lblTotal.Text - fs_GotFocusAmt
            If lblBalDue.Text = "" Then
                lblBalDue.Text = "0"
            End If
            ls_BalDue = lblBalDue.Text - fs_GotFocusAmt
            ls_MST = Trim(txtMST.Text) & ""
            If ls_MST = "" Then
                ls_MST = "0"
            End If

            ls_Total = CDbl(ls_Total) + CDbl(ls_MST)
            ls_BalDue = CDbl(ls_BalDue) + CDbl(ls_MST)
            lblTotal.Text = FormatCurrency(ls_Total, gs_DecimalPlacesForAmounts)
            lblBalDue.Text = FormatCurrency(ls_BalDue, gs_DecimalPlacesForAmounts)
            If txtMST.Text = "" Then
                txtMST.Text = 0
            End If
            'End of code added
            txtMST.Text = FormatCurrency(txtMST.Text, gs_DecimalPlacesForAmounts)
            If txtProjectID.Text <> "" Then
                Call fp_ShowAvailableRetainer()
            End If
            ' ViewState records a retainer edit only when the formatted new value differs from the
            ' amount held before editing.
            If CDbl(fs_GotFocusAmt) <> CDbl(txtMST.Text) Then
                ViewState("fb_MSTEdit") = True
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region 'retainer
End Class
