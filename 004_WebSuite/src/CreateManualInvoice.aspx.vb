' Lets a user create or re-edit a project's opening-balance ("BBF") invoice, along with an
' optional invoice payment, an optional retainer receipt and the matching detail lines. On the
' first request the project's existing BBF rows, or empty table schemas, are loaded into one
' DataSet kept in ViewState, and the amount boxes are filled from it. On Process, the adapters and
' row references are rebuilt from that ViewState DataSet. Its rows are then edited or added, and
' fp_UpdataData writes them back through the adapters. Whether the request param fBBFInvNum is
' present decides between updating and creating. Every instance field starts fresh on each
' request, so this rebuild must precede any write.
Imports System.Web.UI.WebControls
Imports System.Web.UI

Public Class CreateManualInvoice
    Inherits System.Web.UI.Page
    '--
    Private fProjectID As String = ""
    Private fClientID As String = ""
    ''' <summary>
    ''' Invoice number taken from the request on every load. When it is non-empty, Process runs in
    ''' update mode; the special value "0" marks a project whose BBF holds only a retainer receipt.
    ''' </summary>
    Private fs_InvoiceNo As String = ""
    Private fs_SQL As String = ""
    '--
    Private fda_TransactionTable As OleDb.OleDbDataAdapter = Nothing
    ''' <summary>
    ''' These adapters, together with the TransactionTable one above, are created anew on each
    ''' request with command-builder commands. The two Payment adapters share the same Payment
    ''' select and fill the separate DataSet tables "InvoicePayment" and "RetainerPayment".
    ''' </summary>
    Private fda_ManInvDetail As OleDb.OleDbDataAdapter = Nothing
    Private fda_InvoicePayment As OleDb.OleDbDataAdapter = Nothing
    Private fda_RetainerPayment As OleDb.OleDbDataAdapter = Nothing
    '--
    Private f_DataSet As DataSet = Nothing
    ''' <summary>
    ''' Filled in Page_Load from Session("ProjectID"). Almost every method reads item 0 for
    ''' ProjectID, ClientID and CurrencyID, so those methods fail if no project row was loaded.
    ''' </summary>
    Private fdr_CurrentProjectRow As DataRowCollection = Nothing
    ''' <summary>
    ''' BBF invoice rows: TransactionTable rows whose PayID is null or empty. Only element 0 is used
    ''' as the invoice.
    ''' </summary>
    Private fdr_TransactionInvoice As DataRow() = Nothing
    ''' <summary>
    ''' BBF payment rows, which have a PayID and an invoice number other than "0". fp_CreateInvoice
    ''' gives a new payment row the invoice's number, which keeps it inside this filter.
    ''' </summary>
    Private fdr_TransactionPayment As DataRow() = Nothing
    ''' <summary>
    ''' BBF retainer rows, recognised only by TransactionInvNum = "0", which fp_CreateInvoice always
    ''' writes for the retainer transaction.
    ''' </summary>
    Private fdr_TransactionRetainer As DataRow() = Nothing
    '--
    Private fb_MsgShow As Boolean = False
    ''' <summary>
    ''' These "Old" flags record what was already stored before this request. Together with the
    ''' matching fb_Has* flags they decide whether each row is edited, added or deleted.
    ''' </summary>
    Private fb_HasOldInvoicePayment As Boolean
    Private fb_HasOldRetainerPayment As Boolean
    Private fb_HasOldServiceLine As Boolean
    Private fb_HasOldExpenseLine As Boolean
    ''' <summary>
    ''' True only when BBF rows exist and the invoice number is not "0". It keeps the stored
    ''' TransactionID and invoice number instead of assigning new ones, and adds "re" to the
    ''' confirmation text.
    ''' </summary>
    Private fb_IsExistingInv As Boolean
    '--

    Private fb_ValidBBFEntry As Boolean
    ''' <summary>
    ''' These flags are set by fp_CheckValidEntries from non-zero text boxes. They describe what the
    ''' user entered now, as opposed to the fb_HasOld* flags above.
    ''' </summary>
    Private fb_HasInvoicePayment As Boolean
    Private fb_HasRetainerPayment As Boolean
    Private fb_HasRetainerApplied As Boolean
    Private fb_HasManInvServiceDetail As Boolean
    Private fb_HasManInvExpDetail As Boolean
    ''' <summary>
    ''' Set when fs_InvoiceNo is "0". The detail query then matches nothing, and the
    ''' invoice-specific boxes are not filled from stored rows.
    ''' </summary>
    Private fb_IsRetainerOnlyBBF As Boolean
    ''' <summary>
    ''' Set by fp_UpdataData when any adapter update throws. fp_CreateInvoice checks it to skip the
    ''' confirmation and the print.
    ''' </summary>
    Private fb_UpdateFailed As Boolean
    ''' <summary>
    ''' Runs on every request. It checks the session and billing permission, loads the project row
    ''' and fs_InvoiceNo, and wires client script. It builds the data objects only on the first GET;
    ''' postbacks rely on the DataSet saved in ViewState.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        '---------------------------------------------------------------------
        Call fp_GetSecuritySettings()
        ' ViewState("fb_AllowBill") was just set by fp_GetSecuritySettings, so this check always
        ' sees the current user's permission.
        If ViewState("fb_AllowBill") = False Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        '---------------------------------------------------------------------
        Call gp_AddGlobalClientVar(Me.Page)

        ' Exposes the culture's short date pattern to the browser in lower case with a two-digit
        ' year. For example, "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
        currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
        currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")

        ' Runs on postbacks too, because fdr_CurrentProjectRow and fs_InvoiceNo are instance
        ' fields that do not survive between requests. The project row is also shared with other
        ' code through Session("ActiveProjectRow").
        If Session("ProjectID") <> Nothing Then
            fs_SQL = "SELECT * FROM Project WHERE ProjectID='" & Replace(CStr(Session("ProjectID")), "'", "''") & "';"
            Session("ActiveProjectRow") = gf_GetDataRows(fs_SQL)
            fdr_CurrentProjectRow = Session("ActiveProjectRow")
            fs_InvoiceNo = Request.Params("fBBFInvNum")
        End If

        Call fp_ControlAttributes() 'set link button objects and style
        ' Loading happens only once. Later postbacks must not overwrite what the user typed, and
        ' they reuse ViewState("f_DataSet") instead.
        If Page.IsPostBack = False Then
            Call fp_CreateDataObjects(fs_InvoiceNo)
        End If
    End Sub
    ''' <summary>
    ''' Stores two permissions in ViewState and sets whether txtpaid can be edited. The checks apply
    ''' only when security is on and the user is not SUPERVISOR; otherwise both permissions are True
    ''' and txtpaid keeps its current state.
    ''' </summary>
    Private Sub fp_GetSecuritySettings()
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then
            If gf_GetSingleSecuritySetting(13, 12, 20) = True Then 'Allow Edit of Posted Invoice
                ViewState("fb_AllowEditPostedInvoice") = True
            Else
                ViewState("fb_AllowEditPostedInvoice") = False
            End If

            If gf_GetSingleSecuritySetting(4, 2, 12) = True _
                    AndAlso gf_GetSingleSecuritySetting(4, 0, 12) = True Then 'bill
                ViewState("fb_AllowBill") = True
            Else
                ViewState("fb_AllowBill") = False
            End If
            ' txtpaid stays enabled only when both prepayment settings return True. If either
            ' returns False, the box is disabled.
            If gf_GetSingleSecuritySetting(14, 0, 11) = False Then 'Allow Applying Prepayments
                txtpaid.Enabled = False
            Else
                txtpaid.Enabled = True
                If gf_GetSingleSecuritySetting(14, 3, 11) = False Then
                    'ApplyPrepayments
                    txtpaid.Enabled = False
                Else
                    txtpaid.Enabled = True
                End If
            End If
        Else
            ' This bypass path grants posted-invoice editing and billing without consulting any
            ' setting.
            ViewState("fb_AllowEditPostedInvoice") = True
            ViewState("fb_AllowBill") = True
        End If
    End Sub
    ''' <summary>
    ''' Attaches client-side handlers. The help buttons return false, so they never post back.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Enter_Opening_Balance.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/Enter_Opening_Balance.htm',false);return false;")
        'set onfocus & onblur client script
        txtservicebilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' Each amount box recalculates the BBF total in the browser on blur. This mirrors
        ' fp_RecalcBBF on the server, which fp_CreateInvoice runs again before saving.
        txtservicebilled.Attributes.Add("onblur", "javascript:RatesEdited('txtservicebilled');CalculateBBF()")
        txtservicetaxbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtservicetaxbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtservicetaxbilled');CalculateBBF()")
        txtmstbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtmstbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtmstbilled');CalculateBBF()")
        txtexpensebilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtexpensebilled.Attributes.Add("onblur", "javascript:RatesEdited('txtexpensebilled');CalculateBBF()")
        txtexpensetaxbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtexpensetaxbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtexpensetaxbilled');CalculateBBF()")
        txtmetbilled.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtmetbilled.Attributes.Add("onblur", "javascript:RatesEdited('txtmetbilled');CalculateBBF()")
        txtdiscountsapplied.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtdiscountsapplied.Attributes.Add("onblur", "javascript:RatesEdited('txtdiscountsapplied');CalculateBBF()")
        txtpaid.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtpaid.Attributes.Add("onblur", "javascript:RatesEdited('txtpaid');CalculateBBF()")
        txtretainerreceived.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtretainerreceived.Attributes.Add("onblur", "javascript:RatesEdited('txtretainerreceived');CalculateBBF()")
        txtretainerapplied.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtretainerapplied.Attributes.Add("onblur", "javascript:RatesEdited('txtretainerapplied');CalculateBBF()")
    End Sub
    ''' <summary>
    ''' Resets the date to today and every amount box to zero in the session's currency format, then
    ''' recomputes txtBBF. Any exception is swallowed, so a partial reset can go unreported.
    ''' </summary>
    Private Sub fp_DefaultValues()
        Try
            txtDateAsof.Text = CStr(Today)
            txtexpensebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtexpensetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtmetbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtmstbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtpaid.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtretainerapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtretainerreceived.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtservicebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtdiscountsapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtservicetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            txtBBF.Text = FormatCurrency(0, Session("Decimal_Places"))
            fp_RecalcBBF()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Disables and greys every TextBox found in pnlOpeningBalance. pIsPostedLock chooses between
    ''' the posted-invoice message and the existing-payment message.
    ''' </summary>
    Private Sub fp_LockTxtBoxes(ByRef pContainer As Control, Optional ByRef pIsPostedLock As Boolean = False)
        Try
            Dim xList As List(Of Control) = AllControls(pnlOpeningBalance)
            Dim i As Integer
            For i = 0 To xList.Count - 1
                If TypeOf (xList(i)) Is TextBox Then
                    CType(xList(i), TextBox).Enabled = False
                    CType(xList(i), TextBox).Style.Add("background-color", "#ECE9D8")
                End If
            Next i
            Dim s_Message As String
            ' fb_MsgShow limits the alert and the button disabling to one time per request, even
            ' if this method is called again.
            If fb_MsgShow = False Then
                If pIsPostedLock = False Then
                    s_Message = "System has detected that the BBF Invoice for this " & CStr(Session("gs_Project_CusLabels_0")) &
                                " has a Payment entry.\n To modify the current BBF, you will need to delete this Payment from the Payment screen before modifying this Invoice."
                Else
                    s_Message = "This Invoice is posted. You are not permitted to change posted Invoices."
                End If

                Alert.Show(s_Message, "alert")
                fb_MsgShow = True
                ' Disabling Process and Print as well stops the locked values from being
                ' resubmitted through either path.
                txtDateAsof.Enabled = False
                cmdProcess.Enabled = False
                lnkProcess.Enabled = False
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClear.Click

        fp_DefaultValues()
    End Sub
    Private Sub lnkClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClear.Click
        cmdClear_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Both Process controls pass update mode exactly when fs_InvoiceNo is non-empty, so reloading
    ''' the page with fBBFInvNum is what turns a save into an update.
    ''' </summary>
    Private Sub cmdProcess_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
        fp_CreateInvoice(If(fs_InvoiceNo <> "", True, False))
    End Sub
    Private Sub lnkProcess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
        fp_CreateInvoice(If(fs_InvoiceNo <> "", True, False))
    End Sub
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Closes the popup and asks the opener to refresh. If the opener's RefreshOpener call
        ' throws, the catch closes the window anyway.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Saves like Process, then previews. With pIsPrintOrPreview True and pIsPrint False,
    ''' fp_CreateInvoice calls fp_PrintInv in "PV" mode instead of showing the confirmation.
    ''' </summary>
    Private Sub cmdProcessAndPreview_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcessAndPreview.Click
        fp_CreateInvoice(If(fs_InvoiceNo <> "", True, False), True)

    End Sub
    Private Sub ProcessAndPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessAndPreview.Click
        fp_CreateInvoice(If(fs_InvoiceNo <> "", True, False), True)

    End Sub
    ''' <summary>
    ''' With pProcessInvoice False (first load), it reads the project's BBF rows from the database,
    ''' fills the four DataSet tables and the text boxes, saves the DataSet to ViewState and applies
    ''' locks. With True (during Process), it reads nothing new. It rebuilds the adapters and
    ''' recomputes the row arrays, payment IDs and "Old" flags from the ViewState DataSet, because
    ''' fp_CreateInvoice and fp_UpdataData need them.
    ''' </summary>
    Private Sub fp_GetExistingInvoiceDetails(ByVal pProcessInvoice As Boolean)
        Dim xcb As OleDb.OleDbCommandBuilder
        '--
        Dim s_PayID As String
        Dim s_RetainerPayID As String
        Dim s_InvTransactionID As String
        Dim b_IsPostedInvoice As Boolean

        Dim xdr_Rows() As DataRow
        If pProcessInvoice = True Then
            ' A BBF identified by "0" has no invoice row of its own, only a retainer. The flag
            ' stops fb_IsExistingInv and the detail query from treating it as an invoice.
            If fs_InvoiceNo = "0" Then

                fb_IsRetainerOnlyBBF = True
            End If
            ' Selects every BBF transaction of the project: invoice, payment and retainer rows
            ' together. The three kinds are told apart in memory by the filters below.
            fs_SQL = "SELECT * FROM TransactionTable WHERE ProjectID='" & Replace(fdr_CurrentProjectRow(0).Item("ProjectID") & "", "'", "''") & "' AND IsBBF=-1;"

            fda_TransactionTable = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            ' The builder generates insert, update and delete statements from this select. The
            ' adapter therefore needs no Fill in this branch to write changes later.
            xcb = New OleDb.OleDbCommandBuilder(fda_TransactionTable)
            fda_TransactionTable.InsertCommand = xcb.GetInsertCommand()
            fda_TransactionTable.UpdateCommand = xcb.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges
            xcb = Nothing
            '--
            If CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Rows.Count > 0 Then
                If fb_IsRetainerOnlyBBF = False Then
                    fb_IsExistingInv = True
                End If

                ' Example: an invoice row with null PayID and number 1001, a payment row with a
                ' PayID and number 1001, and a retainer row with number "0". These fall into the
                ' invoice, payment and retainer arrays respectively.
                fdr_TransactionInvoice = CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Select("ISNULL(PayID,'') = ''")
                s_InvTransactionID = If(fdr_TransactionInvoice.Length > 0, fdr_TransactionInvoice(0).Item("TransactionID").ToString(), "")
                fdr_TransactionPayment = CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Select("PAYID <> '' AND TransactionInvNum <> '0'")
                s_PayID = If(fdr_TransactionPayment.Length > 0, fdr_TransactionPayment(0).Item("PayID").ToString(), "")
                fdr_TransactionRetainer = CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Select("TransactionInvNum = '0'")
                s_RetainerPayID = If(fdr_TransactionRetainer.Length > 0, fdr_TransactionRetainer(0).Item("PayID").ToString(), "")

                If fb_IsRetainerOnlyBBF = False Then
                    ' The GUID literal depends on the provider: JET gets {guid {...}}, every other
                    ' provider gets a quoted '{...}' string. The same pattern is used for both
                    ' Payment lookups.
                    fs_SQL = "SELECT * FROM ManInvDetail WHERE TransactionID=" &
                                If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & s_InvTransactionID & "}}", " '{" & s_InvTransactionID & "}'") & ";"
                Else
                    ' A condition that never holds returns no rows but still gives the builder the
                    ' table schema, so a retainer-only BBF can still add detail lines.
                    fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"
                End If

                fda_ManInvDetail = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                xcb = New OleDb.OleDbCommandBuilder(fda_ManInvDetail)
                fda_ManInvDetail.InsertCommand = xcb.GetInsertCommand()
                fda_ManInvDetail.UpdateCommand = xcb.GetUpdateCommand()
                fda_ManInvDetail.DeleteCommand = xcb.GetDeleteCommand()
                xcb.ConflictOption = ConflictOption.OverwriteChanges
                xcb = Nothing
                '--
                If s_PayID <> "" Then
                    fs_SQL = "SELECT * FROM Payment WHERE PayID =" &
                                If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & s_PayID & "}}", " '{" & s_PayID & "}'") & ";"
                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If

                fda_InvoicePayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                xcb = New OleDb.OleDbCommandBuilder(fda_InvoicePayment)
                fda_InvoicePayment.InsertCommand = xcb.GetInsertCommand()
                fda_InvoicePayment.UpdateCommand = xcb.GetUpdateCommand()
                fda_InvoicePayment.DeleteCommand = xcb.GetDeleteCommand()
                xcb.ConflictOption = ConflictOption.OverwriteChanges
                xcb = Nothing

                If s_RetainerPayID <> "" Then
                    fs_SQL = "SELECT * FROM Payment WHERE PayID =" &
                                If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & s_RetainerPayID & "}}", " '{" & s_RetainerPayID & "}'") & ";"
                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If

                fda_RetainerPayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                xcb = New OleDb.OleDbCommandBuilder(fda_RetainerPayment)
                fda_RetainerPayment.InsertCommand = xcb.GetInsertCommand()
                fda_RetainerPayment.UpdateCommand = xcb.GetUpdateCommand()
                fda_RetainerPayment.DeleteCommand = xcb.GetDeleteCommand()
                xcb.ConflictOption = ConflictOption.OverwriteChanges
                xcb = Nothing

                ' The flags come from whether the payment and retainer rows exist at all, not from
                ' their amounts.
                fb_HasOldInvoicePayment = If(s_PayID <> "", True, False)
                fb_HasOldRetainerPayment = If(s_RetainerPayID <> "", True, False)
                ' Item type 1 marks the service line and 0 the expense line. fp_CreateInvoice
                ' writes these values, and the same filters later find the rows to edit or delete.
                If CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Rows.Count > 0 Then

                    xdr_Rows = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 1")
                    If xdr_Rows.Length > 0 Then
                        fb_HasOldServiceLine = True
                    End If

                    xdr_Rows = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 0")
                    If xdr_Rows.Length > 0 Then
                        fb_HasOldExpenseLine = True
                    End If
                End If
            End If

        Else
            ' First-load branch. It fills each DataSet table from the database before building its
            ' commands.
            If fs_InvoiceNo = "0" Then

                fb_IsRetainerOnlyBBF = True
            End If
            fs_SQL = "SELECT * FROM TransactionTable WHERE ProjectID='" & Replace(fdr_CurrentProjectRow(0).Item("ProjectID") & "", "'", "''") & "' AND IsBBF=-1;"

            fda_TransactionTable = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            f_DataSet = New DataSet
            ' The DataSet is created here. From now on, every table this page edits lives in it,
            ' and it persists through ViewState.
            fda_TransactionTable.Fill(f_DataSet, "TransactionTable")
            xcb = New OleDb.OleDbCommandBuilder(fda_TransactionTable)
            fda_TransactionTable.InsertCommand = xcb.GetInsertCommand()
            fda_TransactionTable.UpdateCommand = xcb.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges
            xcb = Nothing
            '--
            If f_DataSet.Tables("TransactionTable").Rows.Count > 0 Then
                If fb_IsRetainerOnlyBBF = False Then

                    fb_IsExistingInv = True
                End If

                fdr_TransactionInvoice = f_DataSet.Tables("TransactionTable").Select("ISNULL(PayID,'') = ''")
                s_InvTransactionID = If(fdr_TransactionInvoice.Length > 0, fdr_TransactionInvoice(0).Item("TransactionID").ToString(), "")
                fdr_TransactionPayment = f_DataSet.Tables("TransactionTable").Select("PAYID <> '' AND TransactionInvNum <> '0'")
                s_PayID = If(fdr_TransactionPayment.Length > 0, fdr_TransactionPayment(0).Item("PayID").ToString(), "")
                ' An invoice counts as posted when its send-bill flag is "B". fp_CreateInvoice
                ' writes "B" whenever txtpaid is not formatted zero, so an invoice saved with a
                ' payment reloads as posted.
                b_IsPostedInvoice = fdr_TransactionInvoice.Length > 0 AndAlso fdr_TransactionInvoice(0).Item("TransactionInvSendBillFlag").ToString() = "B"
                fdr_TransactionRetainer = f_DataSet.Tables("TransactionTable").Select("TransactionInvNum = '0'")
                s_RetainerPayID = If(fdr_TransactionRetainer.Length > 0, fdr_TransactionRetainer(0).Item("PayID").ToString(), "")

                If fb_IsRetainerOnlyBBF = False Then
                    fs_SQL = "SELECT * FROM ManInvDetail WHERE TransactionID=" &
                                If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & s_InvTransactionID & "}}", " '{" & s_InvTransactionID & "}'") & ";"
                Else
                    fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"
                End If

                fda_ManInvDetail = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                fda_ManInvDetail.Fill(f_DataSet, "ManInv")
                xcb = New OleDb.OleDbCommandBuilder(fda_ManInvDetail)
                fda_ManInvDetail.InsertCommand = xcb.GetInsertCommand()
                fda_ManInvDetail.UpdateCommand = xcb.GetUpdateCommand()
                fda_ManInvDetail.DeleteCommand = xcb.GetDeleteCommand()
                xcb.ConflictOption = ConflictOption.OverwriteChanges
                xcb = Nothing
                '--
                If s_PayID <> "" Then
                    fs_SQL = "SELECT * FROM Payment WHERE PayID =" &
                                If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & s_PayID & "}}", " '{" & s_PayID & "}'") & ";"
                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If

                fda_InvoicePayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                fda_InvoicePayment.Fill(f_DataSet, "InvoicePayment")
                xcb = New OleDb.OleDbCommandBuilder(fda_InvoicePayment)
                fda_InvoicePayment.InsertCommand = xcb.GetInsertCommand()
                fda_InvoicePayment.UpdateCommand = xcb.GetUpdateCommand()
                fda_InvoicePayment.DeleteCommand = xcb.GetDeleteCommand()
                xcb.ConflictOption = ConflictOption.OverwriteChanges
                xcb = Nothing

                If s_RetainerPayID <> "" Then
                    fs_SQL = "SELECT * FROM Payment WHERE PayID =" &
                                If(UCase(Session("gs_DataProvider")) = "JET", " {guid {" & s_RetainerPayID & "}}", " '{" & s_RetainerPayID & "}'") & ";"
                Else
                    fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
                End If

                fda_RetainerPayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                fda_RetainerPayment.Fill(f_DataSet, "RetainerPayment")
                xcb = New OleDb.OleDbCommandBuilder(fda_RetainerPayment)
                fda_RetainerPayment.InsertCommand = xcb.GetInsertCommand()
                fda_RetainerPayment.UpdateCommand = xcb.GetUpdateCommand()
                fda_RetainerPayment.DeleteCommand = xcb.GetDeleteCommand()
                xcb.ConflictOption = ConflictOption.OverwriteChanges
                xcb = Nothing

                fb_HasOldInvoicePayment = If(s_PayID <> "", True, False)
                fb_HasOldRetainerPayment = If(s_RetainerPayID <> "", True, False)
                If f_DataSet.Tables("ManInv").Rows.Count > 0 Then

                    '--Test to see if an existing Service line exists
                    xdr_Rows = f_DataSet.Tables("ManInv").Select("ManInvItemType = 1")
                    If xdr_Rows.Length > 0 Then
                        fb_HasOldServiceLine = True
                    End If
                    '--Test to see if an existing Expense line exists
                    xdr_Rows = f_DataSet.Tables("ManInv").Select("ManInvItemType = 0")
                    If xdr_Rows.Length > 0 Then
                        fb_HasOldExpenseLine = True
                    End If
                End If

                '--Having retrieved the contents of all transactions associated with the opening balance, yet to be paid,
                '--populate the datacontrols with values
                If fb_IsRetainerOnlyBBF = False Then
                    ' These boxes are filled only for a real invoice. For a retainer-only BBF they
                    ' keep their markup defaults, which fp_RecalcBBF then treats as zero if empty.
                    txtDateAsof.Text = CStr(fdr_TransactionInvoice(0).Item("InvoiceDate"))
                    txtservicebilled.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("ServiceAmt"), Session("Decimal_Places"))
                    txtservicetaxbilled.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("ServiceTaxAmt"), Session("Decimal_Places"))
                    txtmstbilled.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("MainServiceTaxAmt"), Session("Decimal_Places"))
                    txtexpensebilled.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("ExpAmt"), Session("Decimal_Places"))
                    txtexpensetaxbilled.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("ExpTaxAmt"), Session("Decimal_Places"))
                    txtmetbilled.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("MainExpenseTaxAmt"), Session("Decimal_Places"))

                    ' txtpaid is loaded only when this prepayment setting returns True, which
                    ' matches the first test that enables txtpaid. It shows the first payment
                    ' row's applied amount, or zero when no payment exists.
                    If gf_GetSingleSecuritySetting(14, 0, 11) = True Then
                        txtpaid.Text = If(fb_HasOldInvoicePayment = True, FormatCurrency(fdr_TransactionPayment(0).Item("TransactionPayAmtApplied"), Session("Decimal_Places")), FormatCurrency(0, Session("Decimal_Places")))
                    End If

                    txtdiscountsapplied.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("TransactionInvDiscount"), Session("Decimal_Places"))
                    txtretainerapplied.Text = FormatCurrency(fdr_TransactionInvoice(0).Item("InvRetainerAmtApplied"), Session("Decimal_Places"))

                End If
                ' The retainer amount comes from the retainer transaction row, not from the
                ' Payment table, so both sources have to stay in step on save.
                If fdr_TransactionRetainer.Length > 0 Then
                    txtretainerreceived.Text = FormatCurrency(fdr_TransactionRetainer(0).Item("TransactionPayAmtApplied"), Session("Decimal_Places"))
                End If

                ' Saved before locking, so a later Process postback can rebuild its state from it
                ' whatever the lock outcome.
                ViewState("f_DataSet") = f_DataSet

                ' The posted-invoice lock takes precedence. The payment lock applies only when the
                ' invoice is not posted, or when the user may edit posted invoices.
                If CBool(If(b_IsPostedInvoice = True AndAlso Not ViewState("fb_AllowEditPostedInvoice"), True, False)) Then
                    Call fp_LockTxtBoxes(pnlOpeningBalance, True)
                ElseIf fb_HasOldInvoicePayment = True Then
                    Call fp_LockTxtBoxes(pnlOpeningBalance, False)

                End If
                fp_RecalcBBF()
            Else

                ' No BBF rows were found. fs_InvoiceNo stays set, so Process will still run in
                ' update mode, but no old rows exist to reuse.
                Call fp_DefaultValues()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Runs on first load and picks between loading an existing BBF and preparing empty schemas.
    ''' Exceptions are swallowed so the page still renders; ViewState then holds no DataSet.
    ''' </summary>
    Private Sub fp_CreateDataObjects(ByVal pInvoiceNumber As String)
        '==Create Data Objects==
        Try
            If pInvoiceNumber <> "" Then
                Call fp_GetExistingInvoiceDetails(False)
            Else
                Call fp_CreateDataSchemaOnly(False)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' With pCreateInvoice True (during Process), it only builds adapters and commands, because the
    ''' rows come from ViewState. With False (first load), it resets the boxes and fills empty
    ''' tables so the DataSet has the four schemas before being saved to ViewState.
    ''' </summary>
    Private Sub fp_CreateDataSchemaOnly(ByVal pCreateInvoice As Boolean)
        Dim xcb As OleDb.OleDbCommandBuilder
        If pCreateInvoice = True Then
            ' WHERE 1=2 returns no rows. The select exists only so the builder can derive insert,
            ' update and delete commands.
            fs_SQL = "SELECT * FROM TransactionTable WHERE 1=2;"
            fda_TransactionTable = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            xcb = New OleDb.OleDbCommandBuilder(fda_TransactionTable)
            fda_TransactionTable.InsertCommand = xcb.GetInsertCommand()
            fda_TransactionTable.UpdateCommand = xcb.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges
            '--
            fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"
            fda_ManInvDetail = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            xcb = New OleDb.OleDbCommandBuilder(fda_ManInvDetail)
            fda_ManInvDetail.InsertCommand = xcb.GetInsertCommand()
            fda_ManInvDetail.UpdateCommand = xcb.GetUpdateCommand()
            fda_ManInvDetail.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges

            '--
            fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
            fda_InvoicePayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            xcb = New OleDb.OleDbCommandBuilder(fda_InvoicePayment)
            fda_InvoicePayment.InsertCommand = xcb.GetInsertCommand()
            fda_InvoicePayment.UpdateCommand = xcb.GetUpdateCommand()
            fda_InvoicePayment.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges
            '--
            fda_RetainerPayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            xcb = New OleDb.OleDbCommandBuilder(fda_RetainerPayment)
            fda_RetainerPayment.InsertCommand = xcb.GetInsertCommand()
            fda_RetainerPayment.UpdateCommand = xcb.GetUpdateCommand()
            fda_RetainerPayment.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges
        Else
            '==Set default values for data objects==
            Call fp_DefaultValues()
            '==Create Data Objects==
            '==Transaction Data==
            fs_SQL = "SELECT * FROM TransactionTable WHERE 1=2;"
            ' The adapters created in this branch end with the request. Before saving,
            ' fp_CreateInvoice builds fresh ones through the True branch above.
            fda_TransactionTable = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            f_DataSet = New DataSet
            fda_TransactionTable.Fill(f_DataSet, "TransactionTable")
            xcb = New OleDb.OleDbCommandBuilder(fda_TransactionTable)
            fda_TransactionTable.InsertCommand = xcb.GetInsertCommand()
            fda_TransactionTable.UpdateCommand = xcb.GetUpdateCommand()
            fda_TransactionTable.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges
            '--
            fs_SQL = "SELECT * FROM ManInvDetail WHERE 1=2;"
            fda_ManInvDetail = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            fda_ManInvDetail.Fill(f_DataSet, "ManInv")
            xcb = New OleDb.OleDbCommandBuilder(fda_ManInvDetail)
            fda_ManInvDetail.InsertCommand = xcb.GetInsertCommand()
            fda_ManInvDetail.UpdateCommand = xcb.GetUpdateCommand()
            fda_ManInvDetail.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges
            '--
            fs_SQL = "SELECT * FROM Payment WHERE 1=2;"
            fda_InvoicePayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            fda_InvoicePayment.Fill(f_DataSet, "InvoicePayment")
            fda_InvoicePayment.InsertCommand = xcb.GetInsertCommand()
            fda_InvoicePayment.UpdateCommand = xcb.GetUpdateCommand()
            fda_InvoicePayment.DeleteCommand = xcb.GetDeleteCommand()
            xcb = New OleDb.OleDbCommandBuilder(fda_InvoicePayment)
            xcb.ConflictOption = ConflictOption.OverwriteChanges
            '--
            fda_RetainerPayment = New OleDb.OleDbDataAdapter(fs_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            fda_RetainerPayment.Fill(f_DataSet, "RetainerPayment")
            xcb = New OleDb.OleDbCommandBuilder(fda_RetainerPayment)
            fda_RetainerPayment.InsertCommand = xcb.GetInsertCommand()
            fda_RetainerPayment.UpdateCommand = xcb.GetUpdateCommand()
            fda_RetainerPayment.DeleteCommand = xcb.GetDeleteCommand()
            xcb.ConflictOption = ConflictOption.OverwriteChanges

            ' Only this empty-schema DataSet is carried to the Process postback; the adapters are
            ' not.
            ViewState("f_DataSet") = f_DataSet
        End If
    End Sub
    ''' <summary>
    ''' Scans the text boxes in pnlOpeningBalance and raises a flag for each non-zero amount. A box
    ''' that CDec cannot parse throws, and the silent catch ends the scan, keeping only the flags
    ''' set so far.
    ''' </summary>
    Private Sub fp_CheckValidEntries(ByRef pContainer As WebControls.Panel)
        Dim xList As List(Of Control)
        Try
            xList = AllControls(pnlOpeningBalance)
            Dim i As Integer
            Dim s_CtrlName As String
            For i = 0 To xList.Count - 1
                If TypeOf (xList(i)) Is TextBox Then
                    s_CtrlName = CType(xList(i), TextBox).ID.ToString.ToUpper
                    ' Any non-zero value in the service amount, service tax or main-service tax
                    ' box makes the entry valid and requests a service detail line. For example, a
                    ' service amount of 0 with a tax of 5 still qualifies.
                    If s_CtrlName = "TXTSERVICEBILLED" _
                        OrElse s_CtrlName = "TXTSERVICETAXBILLED" _
                        OrElse s_CtrlName = "TXTMSTBILLED" Then
                        If CDec(CType(xList(i), TextBox).Text) <> 0 Then
                            fb_ValidBBFEntry = True
                            fb_HasManInvServiceDetail = True
                        End If
                    ElseIf s_CtrlName = "TXTEXPENSEBILLED" _
                        OrElse s_CtrlName = "TXTEXPENSETAXBILLED" _
                        OrElse s_CtrlName = "TXTMETBILLED" Then
                        If CDec(CType(xList(i), TextBox).Text) <> 0 Then
                            fb_ValidBBFEntry = True
                            fb_HasManInvExpDetail = True
                        End If
                    ElseIf s_CtrlName = "TXTPAID" Then
                        ' Paid and retainer amounts never set fb_ValidBBFEntry. An entry with only
                        ' a retainer received therefore fails validation in fp_CreateInvoice.
                        If CDec(CType(xList(i), TextBox).Text) <> 0 Then

                            fb_HasInvoicePayment = True
                        End If
                    ElseIf s_CtrlName = "TXTRETAINERAPPLIED" Then

                        If CDec(CType(xList(i), TextBox).Text) <> 0 Then

                            fb_HasRetainerApplied = True
                        End If
                    ElseIf s_CtrlName = "TXTRETAINERRECEIVED" Then

                        If CDec(CType(xList(i), TextBox).Text) <> 0 Then

                            fb_HasRetainerPayment = True
                        End If
                    End If
                End If
            Next i
        Catch excep As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns a new invoice number in pNewInvNumber and a tag in pInvNumberTag. By default both
    ''' come from gf_AutoIncrement; the project's custom numbering replaces them when enabled.
    ''' </summary>
    Private Sub GetNewInvNumberMI(ByRef pNewInvNumber As String, ByRef pInvNumberTag As String)
        Dim s_AutoIncrementInvNumber As String = gf_AutoIncrement(CStr(Session("LastInvNum")), "LastInvNum", False, "INV_NEXT")

        If s_AutoIncrementInvNumber <> "" Then
            ' The auto-increment value is capped at its first 95 characters before any brace
            ' stripping.
            If s_AutoIncrementInvNumber.Length > 95 Then
                s_AutoIncrementInvNumber = s_AutoIncrementInvNumber.Substring(0, 95)
            End If
        End If
        ' The tag keeps any braces; the invoice number has them removed. For example, "{1001}"
        ' gives tag "{1001}" and number "1001".
        pInvNumberTag = s_AutoIncrementInvNumber
        s_AutoIncrementInvNumber = Replace(Replace(s_AutoIncrementInvNumber, "{", ""), "}", "")
        '--
        pNewInvNumber = s_AutoIncrementInvNumber

        Dim s_PrefixPartOfInvNumber As String = ""
        '--
        Dim s_SuffixPartOfInvNumber As String = ""
        '--
        Dim s_OnlyNumericPartOfInvNumber As String = ""
        '--
        Dim s_SQL As String = "Select UseCustomInvNum, InvPrefix, InvNum, InvPostFix from Project where ProjectID = '" & Replace(fdr_CurrentProjectRow(0).Item("ProjectID") & "", "'", "''") & "';"
        Dim xdr_Project As DataRow = gf_GetDataTable2(CType(Session("CnGlobal"), OleDb.OleDbConnection), s_SQL).Rows(0)
        ' Custom numbering sets the number to prefix, then InvNum plus one, then postfix, and
        ' makes the tag the numeric part only. Example: "P-", "41", "/A" gives "P-42/A" with tag
        ' "42". An InvNum that Convert.ToInt64 cannot parse, such as an empty one, throws to the
        ' caller.
        If xdr_Project.Item("UseCustomInvNum") = -1 Then
            s_PrefixPartOfInvNumber = CStr(xdr_Project.Item("InvPrefix") & "")
            s_OnlyNumericPartOfInvNumber = CStr(xdr_Project.Item("InvNum") & "")
            s_SuffixPartOfInvNumber = CStr(xdr_Project.Item("InvPostfix") & "")
            s_OnlyNumericPartOfInvNumber = (Convert.ToInt64(s_OnlyNumericPartOfInvNumber) + 1).ToString

            s_AutoIncrementInvNumber = s_PrefixPartOfInvNumber & s_OnlyNumericPartOfInvNumber & s_SuffixPartOfInvNumber
            pInvNumberTag = s_OnlyNumericPartOfInvNumber
            pNewInvNumber = s_AutoIncrementInvNumber
        End If

    End Sub
    ''' <summary>
    ''' Saves the BBF. It validates the retainer and amounts, rebuilds adapters and row references,
    ''' then edits or adds rows in the ViewState DataSet in this order: invoice, payment and
    ''' retainer transactions, Payment rows, and service and expense lines. It then writes
    ''' everything through fp_UpdataData and finally confirms or previews. The Boolean result is
    ''' never assigned, so it is always False.
    ''' </summary>
    Private Function fp_CreateInvoice(ByRef pIsUpdate As Boolean, Optional ByVal pIsPrintOrPreview As Boolean = False, Optional ByVal pIsPrint As Boolean = False) As Boolean
        Try
            Try
                ' Blank retainer boxes are set to formatted zero first, so the CDec comparison
                ' below does not fail on empty text.
                If txtretainerapplied.Text = "" Then
                    txtretainerapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
                End If

                If txtretainerreceived.Text = "" Then
                    txtretainerreceived.Text = FormatCurrency(0, Session("Decimal_Places"))
                End If

                ' Example: applied 150 with received 100 shows the alert, copies "100" into
                ' applied and exits without saving. The user must submit again. A parse error here
                ' is caught and the save continues.
                If CDec(txtretainerapplied.Text) > CDec(txtretainerreceived.Text) Then

                    Alert.Show("Retainer applied cannot be greater than Retainer Received.", "alert")
                    txtretainerapplied.Text = txtretainerreceived.Text
                    Exit Function
                End If
            Catch ex As Exception
            End Try

            ' This must run before any row is touched. It recreates the adapters and the fdr_*
            ' arrays and "Old" flags, none of which survive from the previous request.
            If fs_InvoiceNo <> "" Then
                fp_GetExistingInvoiceDetails(True)
            Else
                fp_CreateDataSchemaOnly(True)
            End If

            fp_RecalcBBF()
            '--
            fb_ValidBBFEntry = False
            ' The flags are cleared before fp_CheckValidEntries, which only ever sets them to
            ' True.
            fb_HasInvoicePayment = False
            fb_HasInvoicePayment = False
            fb_HasRetainerApplied = False
            fb_HasManInvServiceDetail = False
            fb_HasManInvExpDetail = False
            fp_CheckValidEntries(pnlOpeningBalance)

            ' The save is refused unless at least one service or expense amount is non-zero,
            ' whatever the payment or retainer amounts are.
            If fb_ValidBBFEntry = False Then

                Alert.Show("This invoice requires a non zero Service or Expense amount to process.", "alert")
                Exit Function
            End If
            '--

            Dim s_CurrentMultiplier As Single
            Dim s_InvDate As String = ""
            Dim recBillFlag As String = ""
            ' The comparison is on text. Only text exactly equal to FormatCurrency("0") counts as
            ' unpaid and gives "Y"; anything else gives "B".
            If txtpaid.Text <> FormatCurrency("0", Session("Decimal_Places")) Then
                recBillFlag = "B"
            Else
                recBillFlag = "Y"
            End If
            Dim s_CurrencyDataFormat As String = ""
            Dim s_InvoiceNumTag As String = ""
            Dim r_ReferenceNum As Object
            Dim r_RFNumber As Object
            ' Fills the project's currency multiplier and format, which are stored on the invoice
            ' and retainer rows.
            gp_subGetCurMF(CStr(CType(fdr_CurrentProjectRow(0), DataRow).Item("CurrencyID") & ""), s_CurrentMultiplier, s_CurrencyDataFormat)
            ' s_InvDate receives the invoice number, not a date; an existing invoice keeps its own.
            If fb_IsExistingInv = True AndAlso fdr_TransactionInvoice.Length > 0 Then
                s_InvDate = CStr(fdr_TransactionInvoice(0).Item("TransactionInvNum"))
            Else
                GetNewInvNumberMI(s_InvDate, s_InvoiceNumTag)
            End If
            ' Both numbers are derived from the invoice number. A DBNull result is written as
            ' DBNull below.
            r_ReferenceNum = gf_GETReferenceNum(Trim(s_InvDate) & "")
            r_RFNumber = gf_GetRFNumber(Trim(s_InvDate) & "")
            ' A new GUID, unless an existing invoice row is being edited. The service and expense
            ' lines reuse this value, which links them to the invoice.
            Dim TransactionID As Guid = System.Guid.NewGuid()
            If fb_IsExistingInv = True AndAlso fdr_TransactionInvoice.Length > 0 Then TransactionID = fdr_TransactionInvoice(0).Item("TransactionID")
            Dim g_retainerPayID As Guid = System.Guid.NewGuid()
            Dim g_TranInvPayID As Guid = System.Guid.NewGuid()
            Dim g_TranRetainerPayID As Guid = System.Guid.NewGuid()
            ' Example: service 100, service tax 13, expense 50, other taxes 0, discount 10 and
            ' retainer applied 20 give 100+50+13−10−20 = 133. The payment is not subtracted.
            Dim fd_InvoiceAmount As Double = 0.0
            Dim s_MsgText As String
            '--If Remove Money Sign then convert value of invoice amount only into a Numeric variable
            fd_InvoiceAmount = fd_InvoiceAmount + CDbl(txtservicebilled.Text) + _
                                    CDbl(txtexpensebilled.Text) + _
                                    CDbl(txtservicetaxbilled.Text) + _
                                    CDbl(txtexpensetaxbilled.Text) + _
                                    CDbl(txtmetbilled.Text) + _
                                    CDbl(txtmstbilled.Text) - _
                                    CDbl(txtdiscountsapplied.Text) - _
                                    CDbl(txtretainerapplied.Text)

            Dim fdr_RowForTransactionTable As DataRow
            ' An existing invoice row is edited in place between BeginEdit and EndEdit. Otherwise
            ' a new row is built and added once it is complete.
            If pIsUpdate = True AndAlso Not fdr_TransactionInvoice Is Nothing AndAlso fdr_TransactionInvoice.Length > 0 Then
                fdr_RowForTransactionTable = fdr_TransactionInvoice(0)
                fdr_RowForTransactionTable.BeginEdit()

            Else
                fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow()
            End If
            '--------------
            '--Set data values for Opening Balance Invoice Record--
            fdr_RowForTransactionTable("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            ' InvoiceDate comes from the user's date text and uses the server culture. The audit
            ' timestamps are stored in UTC.
            fdr_RowForTransactionTable("InvoiceDate") = CDate(txtDateAsof.Text.Trim())
            fdr_RowForTransactionTable("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            fdr_RowForTransactionTable("calcAmtBilledtoDate") = 0
            fdr_RowForTransactionTable("calcAmtCreditedtoDate") = 0
            fdr_RowForTransactionTable("calcAmtOwedtoDate") = 0
            fdr_RowForTransactionTable("calcAmtPaidtoDate") = 0
            fdr_RowForTransactionTable("calcAmtWriteOfftoDate") = 0
            fdr_RowForTransactionTable("calcHoursWorked") = 0
            fdr_RowForTransactionTable("calcLastBillAmt") = 0
            fdr_RowForTransactionTable("calcLastBillInvNum") = 0
            fdr_RowForTransactionTable("calcLastBillPayAmt") = CDec(txtpaid.Text)
            fdr_RowForTransactionTable("ProjectID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ProjectID") & ""
            '--if not update then assign identity value
            If fb_IsExistingInv = False Then fdr_RowForTransactionTable("TransactionID") = TransactionID
            fdr_RowForTransactionTable("TransactionInvBillAmt") = fd_InvoiceAmount
            fdr_RowForTransactionTable("TransactionInvDiscount") = CDec(txtdiscountsapplied.Text)
            '-- if not update then assign new invoice number
            If fb_IsExistingInv = False Then
                fdr_RowForTransactionTable("TransactionInvNum") = s_InvDate
            Else
                s_InvDate = CStr(fdr_RowForTransactionTable("TransactionInvNum"))
            End If
            fdr_RowForTransactionTable("InvRetainerAmtApplied") = CDec(txtretainerapplied.Text)
            fdr_RowForTransactionTable("TransactionInvSendBillFlag") = recBillFlag
            fdr_RowForTransactionTable("InvSendStatementFlag") = "Y"
            fdr_RowForTransactionTable("TransactionJointInv") = 0
            fdr_RowForTransactionTable("TransactionManInv") = True
            fdr_RowForTransactionTable("TransactionManInvMiscAmt") = 0
            fdr_RowForTransactionTable("TransactionManInvPaidToday") = CDec(txtpaid.Text)

            fdr_RowForTransactionTable("ServiceTaxAmt") = CDec(txtservicetaxbilled.Text)
            fdr_RowForTransactionTable("ExpTaxAmt") = CDec(txtexpensetaxbilled.Text)
            fdr_RowForTransactionTable("ServiceAmt") = CDec(txtservicebilled.Text)
            fdr_RowForTransactionTable("ExpAmt") = CDec(txtexpensebilled.Text)
            fdr_RowForTransactionTable("MainServiceTaxAmt") = CDec(txtmstbilled.Text)
            fdr_RowForTransactionTable("MainExpenseTaxAmt") = CDec(txtmetbilled.Text)

            fdr_RowForTransactionTable("ClientID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ClientID") & ""
            fdr_RowForTransactionTable("calcServiceAmtBilledtoDate") = 0
            fdr_RowForTransactionTable("calcExpAmtBilledtoDate") = 0

            fdr_RowForTransactionTable("EmployeeID") = CStr(Session("gs_UserID")).ToString
            fdr_RowForTransactionTable("IsDraft") = 0
            fdr_RowForTransactionTable("CRA") = 0
            fdr_RowForTransactionTable("PRA") = CDec(txtretainerapplied.Text)

            fdr_RowForTransactionTable("CurrentMultiplier") = s_CurrentMultiplier
            fdr_RowForTransactionTable("CurrencyDataFormat") = s_CurrencyDataFormat

            fdr_RowForTransactionTable("calcServiceTaxAmtBilledtoDate") = 0
            fdr_RowForTransactionTable("calcMSTBilledToDate") = 0
            fdr_RowForTransactionTable("calcMETBilledToDate") = 0
            fdr_RowForTransactionTable("calcExpTaxAmtBilledToDate") = 0
            fdr_RowForTransactionTable("RetainageAmount") = 0
            fdr_RowForTransactionTable("FixedFee") = 0
            fdr_RowForTransactionTable("RetainagePayAmt") = 0
            fdr_RowForTransactionTable("CalcRetainageAmtToDate") = 0
            fdr_RowForTransactionTable("CalcRetainagePayAmtToDate") = 0
            fdr_RowForTransactionTable("calcExtraTaxAmtBilledToDate") = 0
            fdr_RowForTransactionTable("ExtraExpAmount") = CDec(txtexpensebilled.Text)
            fdr_RowForTransactionTable("calcExtraExpAmountBilledToDate") = 0
            fdr_RowForTransactionTable("ExtraExpTaxAmount") = 0
            fdr_RowForTransactionTable("calcExtraExpTaxAmtBilledToDate") = 0
            fdr_RowForTransactionTable("HasLinkedFiles") = 0
            fdr_RowForTransactionTable("ApprovalStatus") = 0

            ' Each value is written only if it is not DBNull, so ReferenceNum and RFNumber stay
            ' DBNull when no value is returned.
            If r_ReferenceNum Is DBNull.Value Then
                fdr_RowForTransactionTable("ReferenceNum") = System.DBNull.Value
            Else
                fdr_RowForTransactionTable("ReferenceNum") = r_ReferenceNum
            End If
            If r_RFNumber Is DBNull.Value Then
                fdr_RowForTransactionTable("RFNumber") = System.DBNull.Value
            Else
                fdr_RowForTransactionTable("RFNumber") = r_RFNumber
            End If
            ' Every row written here carries IsBBF = -1, which is the flag
            ' fp_GetExistingInvoiceDetails selects on when the invoice is reopened.
            fdr_RowForTransactionTable("IsBBF") = -1
            fdr_RowForTransactionTable("IsLateFeeInvoice") = 0
            ' The project's invoice message is copied only when non-empty. An existing row keeps
            ' its previous message if the project's is now blank.
            fs_SQL = "SELECT MessageOnInvoice FROM Project Where ProjectID='" & Replace(fdr_RowForTransactionTable("ProjectID") & "", "'", "''") & "';"
            Dim messageOnInvoice As String = gf_ExecuteQueryScalar(fs_SQL, Session("CnGlobal"))
            If messageOnInvoice <> "" Then
                fdr_RowForTransactionTable("MessageOnInvoice") = messageOnInvoice
            End If
            fs_SQL = ""
            '--

            If pIsUpdate = True AndAlso Not fdr_TransactionInvoice Is Nothing AndAlso fdr_TransactionInvoice.Length > 0 Then
                ' EndEdit commits the in-place edit. A new row only enters the table, and so the
                ' later update, when Rows.Add runs below.
                fdr_RowForTransactionTable.EndEdit()
            Else
                CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Rows.Add(fdr_RowForTransactionTable)

            End If

            ' The payment transaction row is written only when txtpaid is non-zero. Clearing the
            ' payment on an existing BBF is handled by the delete in fp_UpdataData.
            If fb_HasInvoicePayment = True Then
                If pIsUpdate = True AndAlso fb_HasOldInvoicePayment = True Then
                    fdr_RowForTransactionTable = fdr_TransactionPayment(0)
                    fdr_RowForTransactionTable.BeginEdit()

                Else
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow()
                End If
                fdr_RowForTransactionTable("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                fdr_RowForTransactionTable("InvoiceDate") = CDate(txtDateAsof.Text)
                fdr_RowForTransactionTable("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                ' A new payment transaction shares g_TranInvPayID with the Payment row added below
                ' and takes the invoice number, so it lands in the payment filter rather than the
                ' invoice or retainer filter.
                If fb_HasOldInvoicePayment = False Then
                    fdr_RowForTransactionTable("PayID") = g_TranInvPayID
                    fdr_RowForTransactionTable("TransactionID") = System.Guid.NewGuid()
                    fdr_RowForTransactionTable("TransactionInvNum") = s_InvDate
                End If
                fdr_RowForTransactionTable("ProjectID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ProjectID") & ""

                fdr_RowForTransactionTable("TransactionInvSendBillFlag") = recBillFlag
                fdr_RowForTransactionTable("TransactionJointInv") = 0
                fdr_RowForTransactionTable("TransactionManInv") = False
                fdr_RowForTransactionTable("TransactionPayAmtApplied") = CDec(txtpaid.Text)
                fdr_RowForTransactionTable("TransactionPayLateFeeRecd") = 0
                fdr_RowForTransactionTable("ClientID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ClientID") & ""

                fdr_RowForTransactionTable("FixedFee") = 0
                fdr_RowForTransactionTable("RetainagePayAmt") = 0
                fdr_RowForTransactionTable("CalcRetainageAmtToDate") = 0
                fdr_RowForTransactionTable("CalcRetainagePayAmtToDate") = 0
                fdr_RowForTransactionTable("calcExtraTaxAmtBilledToDate") = 0
                fdr_RowForTransactionTable("calcExtraExpAmountBilledToDate") = 0
                fdr_RowForTransactionTable("ExtraExpTaxAmount") = 0
                fdr_RowForTransactionTable("calcExtraExpTaxAmtBilledToDate") = 0
                fdr_RowForTransactionTable("HasLinkedFiles") = 0
                fdr_RowForTransactionTable("ApprovalStatus") = 0

                If r_ReferenceNum Is DBNull.Value Then
                    fdr_RowForTransactionTable("ReferenceNum") = System.DBNull.Value
                Else
                    fdr_RowForTransactionTable("ReferenceNum") = r_ReferenceNum
                End If
                If r_RFNumber Is DBNull.Value Then
                    fdr_RowForTransactionTable("RFNumber") = System.DBNull.Value
                Else
                    fdr_RowForTransactionTable("RFNumber") = r_RFNumber
                End If
                fdr_RowForTransactionTable("IsBBF") = -1
                fdr_RowForTransactionTable("IsLateFeeInvoice") = 0
                If pIsUpdate = True AndAlso fb_HasOldInvoicePayment = True Then
                    fdr_RowForTransactionTable.EndEdit()
                Else
                    CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Rows.Add(fdr_RowForTransactionTable)
                End If
            End If

            ' The retainer transaction is written when txtretainerreceived is non-zero. It reuses
            ' the stored retainer row in update mode.
            If fb_HasRetainerPayment = True Then

                If pIsUpdate = True AndAlso fb_HasOldRetainerPayment = True Then
                    fdr_RowForTransactionTable = fdr_TransactionRetainer(0)
                    fdr_RowForTransactionTable.BeginEdit()

                Else
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").NewRow()
                End If
                fdr_RowForTransactionTable("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                fdr_RowForTransactionTable("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                If fb_HasOldRetainerPayment = False Then
                    fdr_RowForTransactionTable("PayID") = g_TranRetainerPayID
                    fdr_RowForTransactionTable("TransactionID") = g_retainerPayID
                End If
                fdr_RowForTransactionTable("ProjectID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ProjectID") & ""

                ' The "0" invoice number is the only thing that identifies this row as the
                ' retainer transaction when the BBF is reloaded.
                fdr_RowForTransactionTable("TransactionInvNum") = CStr("0")
                fdr_RowForTransactionTable("TransactionInvSendBillFlag") = recBillFlag
                fdr_RowForTransactionTable("TransactionJointInv") = 0
                fdr_RowForTransactionTable("TransactionManInv") = 0
                fdr_RowForTransactionTable("TransactionPayAmtApplied") = CDec(txtretainerreceived.Text.Trim)
                fdr_RowForTransactionTable("ClientID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ClientID") & ""
                fdr_RowForTransactionTable("EmployeeID") = CStr(Session("gs_UserID")).ToString
                fdr_RowForTransactionTable("IsDraft") = 0
                fdr_RowForTransactionTable("CurrentMultiplier") = s_CurrentMultiplier
                fdr_RowForTransactionTable("CurrencyDataFormat") = s_CurrencyDataFormat
                fdr_RowForTransactionTable("IsBBF") = -1
                fdr_RowForTransactionTable("IsLateFeeInvoice") = 0
                If pIsUpdate = True AndAlso fb_HasOldRetainerPayment = True Then
                    fdr_RowForTransactionTable.EndEdit()
                Else
                    CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable").Rows.Add(fdr_RowForTransactionTable)
                End If
            End If

            ' Builds the Payment-table record for the invoice payment. In update mode it edits row
            ' 0 of InvoicePayment, which holds only the single payment fetched by PayID.
            If fb_HasInvoicePayment Then

                If pIsUpdate = True AndAlso fb_HasOldInvoicePayment Then
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").Rows(0)
                    fdr_RowForTransactionTable.BeginEdit()
                Else
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").NewRow()
                End If

                fdr_RowForTransactionTable("PayDate") = CDate(txtDateAsof.Text.Trim)
                fdr_RowForTransactionTable("PayLastModifiedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                fdr_RowForTransactionTable("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                ' A new Payment row uses g_TranInvPayID, the same PayID already placed on the
                ' payment transaction row, so the two records stay linked.
                If fb_HasOldInvoicePayment = False Then
                    fdr_RowForTransactionTable("PayID") = g_TranInvPayID
                End If

                fdr_RowForTransactionTable("PayAmt") = CDec(txtpaid.Text)
                fdr_RowForTransactionTable("PayMethod") = 1
                fdr_RowForTransactionTable("PayMemo") = "Balance Brought Forward Manual Invoice Payment"
                fdr_RowForTransactionTable("PayRetainer") = 0
                'this is a cash payment for an invoice
                fdr_RowForTransactionTable("ClientID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ClientID") & ""
                fdr_RowForTransactionTable("IsBBF") = -1
                If pIsUpdate = True AndAlso fb_HasOldInvoicePayment = True Then
                    fdr_RowForTransactionTable.EndEdit()
                Else
                    CType(ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").Rows.Add(fdr_RowForTransactionTable)
                End If
            End If

            ' Builds the Payment-table record for the retainer receipt. It mirrors the invoice
            ' payment but uses the retainer amount and PayID.
            If fb_HasRetainerPayment Then

                If pIsUpdate = True AndAlso fb_HasOldRetainerPayment Then
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").Rows(0)
                    fdr_RowForTransactionTable.BeginEdit()
                Else
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").NewRow()
                End If

                fdr_RowForTransactionTable("PayDate") = CDate(txtDateAsof.Text.Trim)
                fdr_RowForTransactionTable("PayLastModifiedOn") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                fdr_RowForTransactionTable("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If fb_HasOldRetainerPayment = False Then
                    fdr_RowForTransactionTable("PayID") = g_TranRetainerPayID
                End If

                fdr_RowForTransactionTable("PayAmt") = CDec(txtretainerreceived.Text.Trim)
                fdr_RowForTransactionTable("PayMethod") = 1
                fdr_RowForTransactionTable("PayMemo") = "Balance Brought Forward Manual Invoice Payment"
                ' CInt(True) is -1 in Visual Basic, so retainer receipts store -1 here, against 0
                ' for invoice payments.
                fdr_RowForTransactionTable("PayRetainer") = CInt(True)
                'this is a cash payment for an invoice
                fdr_RowForTransactionTable("ClientID") = CType(fdr_CurrentProjectRow(0), DataRow).Item("ClientID") & ""
                fdr_RowForTransactionTable("IsBBF") = -1
                If pIsUpdate = True AndAlso fb_HasOldRetainerPayment = True Then
                    fdr_RowForTransactionTable.EndEdit()
                Else
                    CType(ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").Rows.Add(fdr_RowForTransactionTable)
                End If
            End If


            ' Keeps a single service line. It is edited when one was stored, added when new, and
            ' deleted in the ElseIf below when the service amounts are now all zero in update
            ' mode.
            If fb_HasManInvServiceDetail Then
                If pIsUpdate = True AndAlso fb_HasOldServiceLine = True Then
                    Dim fdra_Rows() As DataRow = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 1")
                    If fdra_Rows.Length > 0 Then
                        fdr_RowForTransactionTable = fdra_Rows(0)
                        fdr_RowForTransactionTable.BeginEdit()
                    Else
                        fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow()
                    End If
                Else
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow()
                End If

                fdr_RowForTransactionTable("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                If fb_HasOldServiceLine = False Then
                    fdr_RowForTransactionTable("ManInvDetailID") = System.Guid.NewGuid()
                    fdr_RowForTransactionTable("TransactionID") = TransactionID
                End If
                '--
                fdr_RowForTransactionTable("ManInvDetailAmt") = CDec(txtservicebilled.Text)
                ' Example: service 200 and tax 26 give 26/200*100 = 13 percent and a total of 226.
                ' A zero amount yields 0 percent, which avoids a division by zero.
                fdr_RowForTransactionTable("ManInvDetailTaxPerc") = If(CDbl(txtservicebilled.Text) <> 0, CDec(txtservicetaxbilled.Text) / CDec(txtservicebilled.Text) * 100, 0)
                fdr_RowForTransactionTable("ManInvDetailTaxAmt") = CDec(txtservicetaxbilled.Text)
                fdr_RowForTransactionTable("ManInvDetailTot") = CDec(CDec(txtservicebilled.Text) + CDec(txtservicetaxbilled.Text))
                '--system assigned defaults
                fdr_RowForTransactionTable("ExpFlag") = 0
                fdr_RowForTransactionTable("ManInvLineNum") = 0
                fdr_RowForTransactionTable("ManInvItemID") = ""
                fdr_RowForTransactionTable("ManInvItemType") = 1
                fdr_RowForTransactionTable("ItemUnits") = 1
                fdr_RowForTransactionTable("ItemRate") = CDec(txtservicebilled.Text)
                fdr_RowForTransactionTable("ManInvDetailDesc") = "Balance Brought Forward For Services"

                If pIsUpdate = True AndAlso fb_HasOldServiceLine = True Then
                    fdr_RowForTransactionTable.EndEdit()
                Else
                    CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Rows.Add(fdr_RowForTransactionTable)
                End If
            ElseIf pIsUpdate = True AndAlso fb_HasOldServiceLine = True Then
                ' The row is only marked deleted here. The ManInv update in fp_UpdataData sends
                ' the delete.
                Dim fdra_OldRows() As DataRow = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 1")
                If fdra_OldRows.Length > 0 Then fdra_OldRows(0).Delete()
            End If

            ' Keeps a single expense line with the same edit, add or delete rules as the service
            ' line.
            If fb_HasManInvExpDetail Then
                If pIsUpdate = True AndAlso fb_HasOldExpenseLine = True Then
                    Dim fdra_Rows() As DataRow = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 0")
                    If fdra_Rows.Length > 0 Then
                        fdr_RowForTransactionTable = fdra_Rows(0)
                        fdr_RowForTransactionTable.BeginEdit()
                    Else
                        fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow()
                    End If
                Else
                    fdr_RowForTransactionTable = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").NewRow()
                End If

                fdr_RowForTransactionTable("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                If fb_HasOldExpenseLine = False Then
                    fdr_RowForTransactionTable("ManInvDetailID") = System.Guid.NewGuid()
                    fdr_RowForTransactionTable("TransactionID") = TransactionID
                End If
                '--
                fdr_RowForTransactionTable("ManInvDetailAmt") = CDec(txtexpensebilled.Text)
                ' Computed the same way as the service tax percent, from the expense tax box over
                ' the expense amount.
                fdr_RowForTransactionTable("ManInvDetailTaxPerc") = If(CDbl(txtexpensebilled.Text) <> 0, CDec(txtexpensetaxbilled.Text) / CDec(txtexpensebilled.Text) * 100, 0)
                fdr_RowForTransactionTable("ManInvDetailTaxAmt") = CDec(txtexpensetaxbilled.Text)
                fdr_RowForTransactionTable("ManInvDetailTot") = CDec(CDec(txtexpensebilled.Text) + CDec(txtexpensetaxbilled.Text))
                '--system assigned defaults
                fdr_RowForTransactionTable("ExpFlag") = 1
                fdr_RowForTransactionTable("ManInvLineNum") = 1
                fdr_RowForTransactionTable("ManInvItemID") = ""
                fdr_RowForTransactionTable("ManInvItemType") = 0
                fdr_RowForTransactionTable("ItemUnits") = 1
                fdr_RowForTransactionTable("ItemRate") = CDec(txtexpensebilled.Text)
                fdr_RowForTransactionTable("ManInvDetailDesc") = "Balance Brought Forward For Expenses"

                If pIsUpdate = True AndAlso fb_HasOldExpenseLine = True Then
                    fdr_RowForTransactionTable.EndEdit()
                Else
                    CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Rows.Add(fdr_RowForTransactionTable)
                End If
            ElseIf pIsUpdate = True AndAlso fb_HasOldExpenseLine = True Then
                Dim fdra_OldRows() As DataRow = CType(ViewState("f_DataSet"), DataSet).Tables("ManInv").Select("ManInvItemType = 0")
                If fdra_OldRows.Length > 0 Then fdra_OldRows(0).Delete()
            End If

            ' The flag is reset before the write, so a failure from an earlier call cannot leak
            ' into this one.
            fb_UpdateFailed = False
            Call fp_UpdataData(pIsUpdate)
            If fb_UpdateFailed = True Then Exit Function
            ' A normal Process shows a summary and closes the popup. The preview path skips the
            ' summary and opens the report instead.
            If pIsPrintOrPreview = False Then
                s_MsgText = "A Opening Balance Invoice with the following details has been " & If(fb_IsExistingInv = True, "re", "") & "generated for " & CStr(Session("gs_Project_CusLabels_0")) & " ID: " & CType(fdr_CurrentProjectRow(0), DataRow).Item("ProjectID") & "\n"
                s_MsgText = s_MsgText & "Invoice Number: " & s_InvDate & "\n"
                s_MsgText = s_MsgText & "Invoice Date: " & txtDateAsof.Text.Trim & "\n"
                s_MsgText = s_MsgText & "Invoice Amount: " & FormatCurrency(fd_InvoiceAmount, CInt(Session("Decimal_Places"))) & "\n"
                s_MsgText = s_MsgText & "Invoice Discount: " & FormatCurrency(txtdiscountsapplied.Text, CInt(Session("Decimal_Places"))) & "\n"
                s_MsgText = s_MsgText & "Invoice Payment: " & FormatCurrency(txtpaid.Text, CInt(Session("Decimal_Places"))) & "\n"

                s_MsgText = s_MsgText & "Invoice Retainer Applied: " & FormatCurrency(txtretainerapplied.Text, Session("Decimal_Places")) & "\n"
                If CDbl(txtretainerreceived.Text) <> 0 Then
                    s_MsgText = s_MsgText & "Retainer received:  " & FormatCurrency(txtretainerreceived.Text, CInt(Session("Decimal_Places")))
                End If

                Alert.Show(s_MsgText, "alert")
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Else
                ' "PR" is passed only when pIsPrint is True; the preview handlers leave it False
                ' and so get "PV".
                Call fp_PrintInv(If(pIsPrint = True, "PR", "PV"), s_InvDate, CType(fdr_CurrentProjectRow(0), DataRow).Item("ProjectID") & "")
            End If
        Catch excep As Exception
            ' Any error while building rows is reported, and every table's pending changes are
            ' rejected. The ViewState DataSet goes back to its last accepted state before the user
            ' retries.
            Call gp_ExceptionHandler(excep)
            Dim iLoop As Integer
            For iLoop = 0 To CType(ViewState("f_DataSet"), DataSet).Tables.Count - 1
                CType(ViewState("f_DataSet"), DataSet).Tables(iLoop).RejectChanges()
            Next iLoop
        End Try

    End Function
    ''' <summary>
    ''' Recomputes txtBBF from the boxes. Retainer applied is subtracted and then added back, so BBF
    ''' equals all billed amounts minus paid, minus discounts, minus retainer received. Example:
    ''' billed 163, paid 30, discount 10, retainer received 20 gives 103.
    ''' </summary>
    Private Sub fp_RecalcBBF()

        Dim fd_BBF As Double

        Dim fd_NewDuePlusTax As Double
        '--
        Try
            ' Blank boxes become formatted zero. This depends on CDbl accepting the
            ' currency-formatted text that FormatCurrency produces; a parse error leaves txtBBF
            ' unchanged.
            If txtservicebilled.Text = "" Then txtservicebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtexpensebilled.Text = "" Then txtexpensebilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtservicetaxbilled.Text = "" Then txtservicetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtexpensetaxbilled.Text = "" Then txtexpensetaxbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtmetbilled.Text = "" Then txtmetbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtmstbilled.Text = "" Then txtmstbilled.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtretainerapplied.Text = "" Then txtretainerapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtpaid.Text = "" Then txtpaid.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtdiscountsapplied.Text = "" Then txtdiscountsapplied.Text = FormatCurrency(0, Session("Decimal_Places"))
            If txtretainerreceived.Text = "" Then txtretainerreceived.Text = FormatCurrency(0, Session("Decimal_Places"))

            '-Get total BBF Value
            fd_NewDuePlusTax += CDbl(txtservicebilled.Text)
            fd_NewDuePlusTax += CDbl(txtexpensebilled.Text)
            fd_NewDuePlusTax += CDbl(txtservicetaxbilled.Text)
            fd_NewDuePlusTax += CDbl(txtexpensetaxbilled.Text)
            fd_NewDuePlusTax += CDbl(txtmetbilled.Text)
            fd_NewDuePlusTax += CDbl(txtmstbilled.Text)
            fd_NewDuePlusTax += -CDbl(txtretainerapplied.Text)

            '-Reget components used to calculate BBF because of recursive nature of the Amount control.
            fd_BBF += fd_NewDuePlusTax
            fd_BBF += CDbl(txtretainerapplied.Text)
            fd_BBF += -CDbl(txtpaid.Text)
            fd_BBF += -CDbl(txtdiscountsapplied.Text)
            fd_BBF += -CDbl(txtretainerreceived.Text)

            '-Reformat values for display
            txtBBF.Text = FormatCurrency(fd_BBF, Session("Decimal_Places"))

        Catch excep As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes the ViewState DataSet through the adapters rebuilt for this request. On any failure
    ''' it reports the error, sets fb_UpdateFailed and rejects all pending changes.
    ''' </summary>
    Private Sub fp_UpdataData(ByRef pIsUpdate As Boolean)
        Try
            If pIsUpdate = False Then
                ' The invoice transaction is written before the detail lines that carry its
                ' TransactionID. A Payment table is written only when that payment or retainer was
                ' entered now.
                fda_TransactionTable.Update(CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable"))

                If fb_HasInvoicePayment = True Then
                    fda_InvoicePayment.Update(CType(ViewState("f_DataSet"), DataSet).Tables("InvoicePayment"))

                End If

                If fb_HasRetainerPayment = True Then
                    fda_RetainerPayment.Update(CType(ViewState("f_DataSet"), DataSet).Tables("RetainerPayment"))

                End If

                fda_ManInvDetail.Update(CType(ViewState("f_DataSet"), DataSet).Tables("ManInv"))

            Else
                ' A payment that existed before but is now zero is removed in two places. The
                ' Payment row is deleted immediately, and its transaction row is marked here and
                ' deleted by the TransactionTable update below.
                If fb_HasInvoicePayment = False AndAlso fb_HasOldInvoicePayment = True Then
                    fdr_TransactionPayment(0).Delete()
                    CType(ViewState("f_DataSet"), DataSet).Tables("InvoicePayment").Rows(0).Delete()
                    fda_InvoicePayment.Update(CType(ViewState("f_DataSet"), DataSet).Tables("InvoicePayment"))

                End If

                If fb_HasRetainerPayment = False AndAlso fb_HasOldRetainerPayment = True Then
                    fdr_TransactionRetainer(0).Delete()
                    CType(ViewState("f_DataSet"), DataSet).Tables("RetainerPayment").Rows(0).Delete()
                    fda_RetainerPayment.Update(CType(ViewState("f_DataSet"), DataSet).Tables("RetainerPayment"))

                End If

                ' This single update sends all invoice, payment and retainer transaction changes,
                ' including the deletions marked above.
                fda_TransactionTable.Update(CType(ViewState("f_DataSet"), DataSet).Tables("TransactionTable"))

                If fb_HasInvoicePayment = True Then
                    fda_InvoicePayment.Update(CType(ViewState("f_DataSet"), DataSet).Tables("InvoicePayment"))

                End If

                If fb_HasRetainerPayment = True Then
                    fda_RetainerPayment.Update(CType(ViewState("f_DataSet"), DataSet).Tables("RetainerPayment"))

                End If

                fda_ManInvDetail.Update(CType(ViewState("f_DataSet"), DataSet).Tables("ManInv"))

            End If
        Catch excep As Exception
            ' Rejecting changes after a partial failure only resets the in-memory tables. Updates
            ' that reached the database before the error stay written.
            Call gp_ExceptionHandler(excep)
            fb_UpdateFailed = True
            Dim iLoop As Integer
            For iLoop = 0 To CType(ViewState("f_DataSet"), DataSet).Tables.Count - 1
                CType(ViewState("f_DataSet"), DataSet).Tables(iLoop).RejectChanges()
            Next iLoop
        End Try
    End Sub
    ''' <summary>
    ''' Finds the report file for the project and asks gp_PrintReportNET to prepare the invoice in
    ''' PrintMode. It then opens the report viewer or shows the returned error.
    ''' </summary>
    Private Sub fp_PrintInv(ByRef PrintMode As String, ByVal pInvNum As String, ByRef pProjectID As String)
        On Error GoTo DisplayError
        ' This Resume Next overrides the handler above, so any error in the custom-file lookup is
        ' ignored. The handler is reinstated right after the lookup.
        On Error Resume Next
        Dim RetError As String
        '--
        Dim ReportFilePath As String
        Dim ReportFileName As String = ""
        Dim s_MIFile As String = ""
        Dim s_SQL As String = "SELECT ProjectMIFile FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "' AND ProjectMIType = 'Custom';"
        Dim xs_MIFile As String = gf_ExecuteQueryScalar(s_SQL, Session("CnGlobal"))
        If xs_MIFile <> "" Then
            s_MIFile = xs_MIFile
        End If
        On Error GoTo DisplayError

        ' Without a custom file for the project (ProjectMIType 'Custom'), the standard manual
        ' invoice report under InvoicesPath is used.
        If s_MIFile = "" Then s_MIFile = "\Manual Invoices\Manual Invoice.rpc"

        If s_MIFile = "" Then
            Exit Sub
        End If

        ReportFilePath = Session("InvoicesPath") & s_MIFile
        '--
        Dim s_RecordSelectionFormula As String = "{TransactionTable.TransactionInvNum} = '" & pInvNum & "' AND IsNULL({TransactionTable.PayID}) "
        Dim UserFieldCaptions(1) As String
        Dim UserFieldValues(1) As String
        ReportFileName = System.IO.Path.GetFileNameWithoutExtension(ReportFilePath)
        Dim WinTitle As String = ""
        ' The file name is stripped of spaces and punctuation before being used as the window
        ' name. For example, "Manual Invoice" becomes "ManualInvoice".
        WinTitle = ReportFileName
        WinTitle = Replace(WinTitle, " ", "")
        WinTitle = Replace(WinTitle, "(", "")
        WinTitle = Replace(WinTitle, ")", "")
        WinTitle = Replace(WinTitle, "-", "")
        WinTitle = Replace(WinTitle, ",", "")
        WinTitle = Replace(WinTitle, "-", "")
        WinTitle = Replace(WinTitle, "&", "")
        WinTitle = Replace(WinTitle, "+", "")
        ' An empty result opens the report viewer. "False" produces nothing. Any other text is
        ' shown as an alert after JavaScript string encoding.
        RetError = gp_PrintReportNET(PrintMode, ReportFilePath, s_RecordSelectionFormula, 0, UserFieldCaptions, UserFieldValues, "", False, "", False, Nothing, False, False, False, pInvNum, Nothing, "", "")
        If RetError = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "MyWin", "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & WinTitle & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
        ElseIf RetError <> "False" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CreateManualInvoice), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(RetError) & "' ); </script>")
        End If
        Exit Sub
' Reached on any error after the lookup. Resume ShowMessage clears the error state before the
' alert is shown.
DisplayError:
        Dim MsgText As String = "An unknown Error occurred while opening the database in frm_ManInv fp_Print Procedure.\n"
        MsgText += " Please contact software vendor.  Error Num: " & Err.Number & "\n"
        MsgText += " " & vbLf & ErrorToString(Err.Number)
        Resume ShowMessage
ShowMessage:
        Alert.Show(MsgText, "alert")
    End Sub
End Class
