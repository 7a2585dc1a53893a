' Handles posting of invoices and the selection of a row on the invoice-review page.
' fp_MarkPrinted goes through the checked grid rows and looks each one up in the DataTable cached
' in Session("dtIR"). It then either flags the invoice as billed or gives a '<'-numbered invoice a
' new number, and finally reloads the grid. fp_FloodSessionVariables responds to the selected row:
' it enables or disables the action controls by permission, closing date and posting state, and
' stores the invoice's identity, type and report template in Session and ViewState for later
' handlers. ff_GetInvoiceTemplate supplies a template when neither the row nor the settings give
' one. ff_CopyInvoice copies the rows that match a WHERE clause into the archive table.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class InvReview
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' ls_filter is appended right after the table name, so it must be a full clause that starts
    ''' with WHERE; an empty filter copies every row. The result only tells whether gf_ExecuteQuery
    ''' threw: False means an exception, and True does not prove that any row was copied.
    ''' </summary>
    Private Function ff_CopyInvoice(ByVal ls_filter As String) As Boolean
        Try
            '--copy selected invoice from Transaction Table to Archieve
            Dim sql As String = "Insert into TransactionArchive  SELECT * FROM TransactionTable " & ls_filter & ";"
            mdlGProc.gf_ExecuteQuery(Session("cnGlobal"), sql)
            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Posts every checked row, not only the selected one; gridIR.SelectedIndex only guards entry.
    ''' Each row's data is found by matching the Row column against the text in cell 27, so that
    ''' cell and Session("dtIR") must come from the same retrieval. After the loop the grid is
    ''' reloaded and recoloured so that new flags and numbers appear.
    ''' </summary>
    Private Sub fp_MarkPrinted()
        ' Never changes, so the ElseIf below is taken whenever TransactionJointInv is true.
        Dim lblnPostFlag As Boolean = True
        Dim lbln_Expense As Boolean
        Dim lbln_JointInvoice As Boolean
        Dim lsFilter As String
        Dim lsAfterPostCommand As String
        Dim lsInvSendBillFlag As String
        Dim lsInvNumber As String

        lsFilter = String.Empty
        lsInvNumber = String.Empty
        ' The guard tests the grid selection, not the checkboxes. If a row is selected but no box
        ' is checked, the loop does nothing and the grid is still refreshed.
        If gridIR.SelectedIndex < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview),
                                                            "Alert Message",
                                                            "<script language=Javascript> alert('Nothing selected.'); </script>")
            Exit Sub

        End If
        Dim dt As DataTable
        Dim dr As DataRow()
        Dim liPosted As Int16
        dt = Session("dtIR")
        Dim lblnPosted As Boolean = False
        For lItem As Integer = 0 To gridIR.Items.Count - 1
            With gridIR.Items(lItem)
                If CType(.FindControl("chkSelected"),
                         CheckBox).Checked Then

                    ' Select can return an empty array, and dr(0) is read below without a check,
                    ' so a key that is missing from the cached table raises an error.
                    dr = dt.Select("Row=" & gridIR.Items(lItem).Cells(27).Text)
                Else
                    Continue For

                End If

                ' Concatenating "" turns DBNull into an empty string, so null columns do not fail
                ' here.
                lsInvSendBillFlag = dr(0)("TransactionInvSendBill") & ""
                lsInvNumber = dr(0)("Inv#") & ""
                Dim lsTransID As String = dr(0)("TransactionID") & ""
                ' VB's implicit String-to-Boolean conversion accepts text such as "True", "False"
                ' or numeric text such as "-1".
                lbln_JointInvoice = dr(0)("TransactionJointInv") & ""
                ' An invoice number that starts with '<' takes the else branch, which assigns a
                ' real number and clears IsDraft. An empty Inv# would make Substring throw.
                If lsInvNumber.Substring(0, 1) = "<" Then
                    lbln_Expense = True
                Else
                    lbln_Expense = False
                End If
                ' Reset for each row so that one row's result does not carry into the PDF and
                ' message checks of the next.
                liPosted = 0
                lblnPosted = False
                If Not lbln_Expense Then
                    If Not lbln_JointInvoice Then
                        ' A single invoice is matched by its TransactionID wrapped in braces. A
                        ' joint invoice is matched by every unpaid row (PayID null) that shares
                        ' the invoice number, so all of its parts are flagged together.
                        lsFilter = " WHERE (TransactionTable.TransactionID = '{" & Replace(lsTransID, "'", "''") & "}') "
                    ElseIf lbln_JointInvoice = lblnPostFlag Then
                        lsFilter = " WHERE (TransactionTable.TransactionInvNum = '" & Replace(lsInvNumber.Trim, "'", "''") & "' "
                        lsFilter &= " AND (TransactionTable.PayID is Null)) "
                    End If
                    ' Posting here means setting TransactionInvSendBillFlag to 'B' on the filtered
                    ' rows.
                    lsAfterPostCommand = "UPDATE TransactionTable "
                    lsAfterPostCommand = lsAfterPostCommand & "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
                    lsAfterPostCommand = lsAfterPostCommand & lsFilter & ";"

                    ' Rows that already carry 'B' are not updated, so liPosted stays 0 and no PDF
                    ' or message follows for them.
                    If Not lsInvSendBillFlag = "B" Then
                        lblnPosted = True
                        liPosted = gf_ExecuteQuery(Session("cnGlobal"), lsAfterPostCommand)
                    Else
                        lblnPosted = False
                    End If

                Else
                    Dim lsNewInvNum As String
                    Dim lsNewRefNum As String
                    Dim lsNewRFNum As String
                    ' The new number comes from the project; braces are removed before it is used
                    ' to get the reference and RF numbers.
                    lsNewInvNum = ff_funGetNextInvNo(dr(0)("Project ID"))
                    lsNewInvNum = Replace(Replace(lsNewInvNum, "{", ""), "}", "")
                    lsNewRefNum = gf_GETReferenceNum(lsNewInvNum) & ""
                    lsNewRFNum = gf_GetRFNumber(lsNewInvNum) & ""
                    ' Every row with the old '<' number is renumbered and marked IsDraft = 0. The
                    ' result goes into liPosted, which the later checks compare with 0 to decide
                    ' whether anything was posted.
                    lsAfterPostCommand = "UPDATE TransactionTable SET TransactionInvNum = '" & Replace(lsNewInvNum, "'", "''") & "', IsDraft = 0, "
                    lsAfterPostCommand &= "ReferenceNum='" & Replace(lsNewRefNum, "'", "''") & "', " & "RFNumber='" & Replace(lsNewRFNum, "'", "''") & "' " & "WHERE "
                    lsAfterPostCommand &= "TransactionInvNum = '" & Replace(lsInvNumber, "'", "''") & "';"
                    liPosted = gf_ExecuteQuery(Session("cnGlobal"), lsAfterPostCommand)

                    ' Linked files and workflow entries of EntryType 9 that point at the old
                    ' number are moved to the new one so they stay attached; the results of these
                    ' two updates are not checked.
                    lsAfterPostCommand = "UPDATE LinkedFiles SET LinkedRecordID = '" & Replace(lsNewInvNum, "'", "''") & "' "
                    lsAfterPostCommand &= "WHERE LinkedRecordID = '" & Replace(lsInvNumber, "'", "''") & "' AND EntryType = 9;"
                    gf_ExecuteQuery(Session("cnGlobal"), lsAfterPostCommand)

                    lsAfterPostCommand = "UPDATE WorkFlow SET LinkedRecordID = '" & Replace(lsNewInvNum, "'", "''") & "' "
                    lsAfterPostCommand &= "WHERE LinkedRecordID = '" & Replace(lsInvNumber, "'", "''") & "' AND EntryType = 9;"
                    gf_ExecuteQuery(Session("cnGlobal"), lsAfterPostCommand)
                End If

                ' For a renumbered '<' invoice lblnPosted stays False. A PDF can therefore be
                ' created here while no success alert is shown below.
                If liPosted > 0 Then
                    If System.Web.HttpContext.Current.Session("Mode") & "" <> "HOST" _
                        AndAlso Hdn_ConvertToPdfFlag.Value = "true" Then
                        fp_EmailInvoices_OrCreatePDF(True, "No Preview", "PDF")
                    End If
                End If
                Dim sMsgDialog As String = String.Empty

                If liPosted > 0 Then
                    If lblnPosted = True Then
                        sMsgDialog = "Selected Invoice was successfully Posted"
                    End If
                End If
                ' In this mode, when PDF conversion was requested, the export folder is appended
                ' to the message. The folder is built from the drive part of the application's
                ' physical path: for example, "D:\Sites\App" gives "D:" followed by the fixed
                ' export subfolder.
                If System.Web.HttpContext.Current.Session("Mode") & "" <> "HOST" Then
                    If Hdn_ConvertToPdfFlag.Value = "true" Then
                        'display the location
                        Dim sServerPath As String
                        sServerPath = System.Web.HttpContext.Current.Server.MapPath(".").Substring(0, System.Web.HttpContext.Current.Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2012\ReportExports\"

                        sMsgDialog = sMsgDialog & "\nand pdf copy of the invoice created to location "
                        ' The line breaks and backslashes are written as escape sequences (\n,
                        ' \\), not as real characters, so Alert.Show receives text that is already
                        ' escaped for a script.
                        sMsgDialog = sMsgDialog & "\n\n" & sServerPath.ToString.Replace("\", "\\")
                    End If
                    ' The alert is shown only for a flag post, and never in HOST mode.
                    If lblnPosted = True Then
                        Alert.Show(sMsgDialog, "AlertInvoicePosted")
                    End If

                End If
            End With
        Next lItem
        fp_RetrieveInvoices(False)
        fp_ApplyColorCode()
    End Sub
    ''' <summary>
    ''' Works on gridIR.SelectedIndex and the cached Session("dtIR"). Because of On Error Resume
    ''' Next, any step that fails (a missing control, an unparsable date, a null column) is skipped
    ''' and the routine goes on, so later state can be set from partial data. Several controls are
    ''' only switched on or off under certain conditions, so their final state also depends on the
    ''' state they had before this call.
    ''' </summary>
    Private Sub fp_FloodSessionVariables()
        Dim txtEdit As TextBox
        On Error Resume Next
        txtEdit = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEditNetAmnt"), TextBox)

        Dim dr As DataRow()
        Dim li_Isdraft As Integer
        Dim lbln_IsVoid As Boolean
        Dim dt As DataTable
        dt = Session("dtIR")
        dr = dt.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(27).Text)
        ' The net amount can be edited only for a late-fee invoice ("-1") that is not yet billed,
        ' and then gets an onblur handler. Otherwise the box is read-only and the handler is
        ' removed.
        If dr(0)("IsLateFeeInvoice") = "-1" And dr(0)("TransactionInvSendBill") <> "B" Then
            CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEditNetAmnt"), TextBox).ReadOnly = False
            txtEdit.Attributes.Add("onblur", "javascript:OnAmount_Change(this)")
        Else
            txtEdit.Attributes.Remove("onblur")
            CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEditNetAmnt"), TextBox).ReadOnly = True
        End If
        ' The invoice number and the transaction ID go to ViewState for later postbacks of this
        ' page; the matched row array goes to Session.
        Me.ViewState("fs_InvoiceNo") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceNo"), TextBox).Text

        Me.ViewState("lsTransID") = dr(0)("TransactionID") & ""

        Session("IR_SelectedRow") = dr
        ' When ApprovalStatus is "2" and Session("AllowEditingofApprovedInvoice_IR") is False,
        ' editing the number, posting and memo are disabled.
        If Session("AllowEditingofApprovedInvoice_IR") = False And dr(0)("ApprovalStatus").ToString = "2" Then
            CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceNo"), TextBox).Enabled = False
            lnkUpdateInvNo.Enabled = False
            cmdUpdateInvNo.Enabled = False
            lnkMarkPrinted.Enabled = False
            cmdMarkPrinted.Enabled = False
            lnkMemo.Enabled = False
            cmdMemo.Enabled = False

        End If
        lbln_IsVoid = CType(dr(0)("IsVoid"), Boolean)
        li_Isdraft = CType(dr(0)("IsDraft"), Integer)
        Session("IsVoidInv") = lbln_IsVoid
        Session("IsLateFeeInvoice") = CType(dr(0)("IsLateFeeInvoice"), Boolean)

        ' li_Isdraft is compared with True, which VB turns into -1. Posting is therefore enabled
        ' for non-void invoices unless IsDraft holds -1; for example, IsDraft = 1 still counts as
        ' not a draft here.
        If Not li_Isdraft = True Then
            If Session("AllowToPostInvoices_IR") = True Then
                cmdMarkPrinted.Enabled = Not lbln_IsVoid
                lnkMarkPrinted.Enabled = Not lbln_IsVoid
            End If
        End If
        ' If either permission is missing, this overrides any enabling done just above.
        If Session("AllowUpdate_IR") = False Or Session("AllowToBill_BR") = False Then
            cmdMarkPrinted.Enabled = False
            lnkMarkPrinted.Enabled = False
        End If
        ' For unbilled rows where posting is enabled, both buttons get a client-side onclick
        ' prompt. When Mode is empty, the prompt is added only if the product flavor is not
        ' "Basic", and removed for -1 drafts; any other Mode always gets it.
        If dr(0)("TransactionInvSendBill") <> "B" Then
            If cmdMarkPrinted.Enabled = True Then
                If CStr(Session("Mode")) = "" Then
                    If TimeLockRegLic.gs_ProdFlavorFullName <> "Basic" Then
                        If li_Isdraft <> True Then
                            cmdMarkPrinted.Attributes.Add("onclick", "javascript:JS_showMsgToConvertToPdf(this);")
                            lnkMarkPrinted.Attributes.Add("onclick", "javascript:JS_showMsgToConvertToPdf(this);")
                        Else
                            cmdMarkPrinted.Attributes.Remove("onclick")
                            lnkMarkPrinted.Attributes.Remove("onclick")
                        End If
                    Else
                        'Skip for BQ : Basic
                    End If
                Else
                    If CStr(Session("Mode")) <> "" Then
                        cmdMarkPrinted.Attributes.Add("onclick", "javascript:JS_showMsgToConvertToPdf(this);")
                        lnkMarkPrinted.Attributes.Add("onclick", "javascript:JS_showMsgToConvertToPdf(this);")
                    End If
                End If
            End If
        End If

        ' These Session values identify the invoice and its report type for the handlers that run
        ' after the selection.
        Session("IR_ContractType") = dr(0)("ProjectConType")
        Session("IR_InvNum") = dr(0)("Inv#")
        Session("IR_TransID") = dr(0)("TransactionID")

        Session("IR_IsJointInv") = CType(dr(0)("TransactionJointInv"), Boolean)
        Session("IR_IsManualInv") = CType(dr(0)("IsManualInv"), Boolean)
        Session("IR_ProjectInvoiceType") = dr(0)("InvType") & ""
        Session("IR_ProjectInvoiceFile") = dr(0)("InvFile") & ""

        Dim liIsValidDate As Integer
        ' liIsValidDate is 0 when no closing date is set or the invoice date is after it. It is 1
        ' when the invoice date is on or before the closing date, so an invoice dated earlier than
        ' the closing date gives 1.
        If (Session("gs_ClosingDate").ToString.Trim = "" OrElse CDate(CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text) > CDate(Session("gs_ClosingDate"))) Then
            liIsValidDate = 0

        Else
            liIsValidDate = 1
        End If
        ' An invoice in a closed period, or a billed one without permission to edit posted
        ' invoices, cannot be renumbered, given a memo or have its late fee recalculated. Reversal
        ' then follows the reverse permission, except that it is turned off when the invoice date
        ' is on or before the closing date.
        If liIsValidDate <> 0 Or (dr(0)("TransactionInvSendBill").ToString.Trim.ToUpper = "B" And Session("AllowEditingOfPostedInvoice") = False) Then
            cmdUpdateInvNo.Enabled = False
            lnkUpdateInvNo.Enabled = False
            If Session("gs_ClosingDate").ToString.Trim <> "" Then
                If CDate(CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text) <= CDate(Session("gs_ClosingDate")) Then
                    cmdReverse.Enabled = False
                    lnkReverse.Enabled = False
                Else
                    cmdReverse.Enabled = Session("AllowtoReverseInvs_IR")
                    lnkReverse.Enabled = Session("AllowtoReverseInvs_IR")
                End If
            Else
                'No closing date
                cmdReverse.Enabled = Session("AllowtoReverseInvs_IR")
                lnkReverse.Enabled = Session("AllowtoReverseInvs_IR")

            End If
            cmdMemo.Enabled = False
            lnkMemo.Enabled = False
            lnkCalLateFee.Enabled = False

        End If

        ' Late-fee invoices are forced to "Standard" so that the template resolution below runs
        ' for them.
        If Session("IsLateFeeInvoice") = True Then
            Session("IR_ProjectInvoiceType") = "Standard"
        End If

        ' The template is resolved only when no file is set or the type is Standard, and only if a
        ' contract type exists. Manual invoices use the fixed late-fee file or the
        ' REPORTS_MANUALINV setting, and joint invoices use REPORTS_JOINTINV; both leave early
        ' after setting the workflow link. Otherwise a template typed in the grid wins, and the
        ' lookup function is the fallback.
        If Session("IR_ProjectInvoiceFile") = "" Or Session("IR_ProjectInvoiceType") = "Standard" Then
            If Session("IR_ContractType") <> "" Then
                Session("IR_ProjectInvoiceType") = "Custom"
                If Session("IR_IsManualInv") = True Then
                    If Session("IsLateFeeInvoice") = True Then
                        Session("IR_ProjectInvoiceFile") = "Manual Invoices\Finance Charge Invoice.rpc"
                    Else
                        Session("IR_ProjectInvoiceFile") = gf_GetSettings(Session("cnGlobal"), "REPORTS_MANUALINV", "", False, "") & ""
                    End If
                    ' JavaScriptStringEncode escapes the invoice number so it fits inside the
                    ' quoted URL of the script.
                    lnkWorkFlow.Attributes.Add("href",
                                                "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=" _
                                                & "fromTEScreen&pTEID=" & System.Web.HttpUtility.JavaScriptStringEncode(Session("IR_InvNum").ToString) _
                                                & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
                    Exit Sub
                ElseIf Session("IR_IsJointInv") = True Then
                    Session("IR_ProjectInvoiceFile") = gf_GetSettings(Session("cnGlobal"), "REPORTS_JOINTINV", "", False, "") & ""
                    lnkWorkFlow.Attributes.Add("href",
                                                "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=" _
                                                & "fromTEScreen&pTEID=" & System.Web.HttpUtility.JavaScriptStringEncode(Session("IR_InvNum").ToString) _
                                                & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
                    Exit Sub
                Else
                    If gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate") IsNot Nothing Then

                        If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim = "" Then
                            Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(dr(0)("Project ID"), dr(0)("Inv#"))
                        Else
                            Session("IR_ProjectInvoiceFile") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                        End If
                    Else
                        Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(dr(0)("Project ID"), dr(0)("Inv#"))
                    End If

                End If
            End If
        End If

        dt.Dispose()

        dr = Nothing
        ' Sets the workflow popup link on the normal path; the early exits above set the same link
        ' themselves.
        If Session("IR_InvNum") <> "" Then
            lnkWorkFlow.Attributes.Add("href",
                                        "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=" _
                                        & "fromTEScreen&pTEID=" & System.Web.HttpUtility.JavaScriptStringEncode(Session("IR_InvNum").ToString) _
                                        & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
        End If
    End Sub
    ''' <summary>
    ''' Returns a template path by priority: a joint invoice uses the project's custom joint file or
    ''' the joint default; a manual invoice uses its custom file or the manual default; next comes
    ''' the project's custom invoice file; last is a per-contract-type setting. The flags are
    ''' compared with the text "-1", so only that stored value chooses the joint or manual route.
    ''' Any exception returns the hourly default.
    ''' </summary>
    Private Function ff_GetInvoiceTemplate(ByVal pProjectID As String,
                                           ByVal pInvNum As String) As String
        Dim lsTemplate As String = ""
        lsTemplate = "Hourly Invoices\Hourly Invoice.rpc"

        Dim lsSQL As String = ""
        Dim lsContractType As String = ""
        Dim lsbln_JointInvoice As String = ""
        Dim lsbln_ManualInvoice As String = ""

        Dim lsCustomTemplate As String = ""
        Try
            lsSQL = "SELECT TransactionJointInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" &
                    Replace(pProjectID, "'", "''") & "') "
            lsSQL &= "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            ' Only unpaid rows (PayID null) for this project and invoice number are read.
            lsbln_JointInvoice = gf_ExecuteQueryScalar(lsSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
            If lsbln_JointInvoice = "-1" Then
                lsSQL = "SELECT ProjectJointInvFile FROM Project WHERE (ProjectJointInvType = 'Custom') AND "
                lsSQL &= "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                lsTemplate = gf_ExecuteQueryScalar(lsSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                If lsTemplate <> "" Then
                    Return lsTemplate
                Else
                    Return "Joint Invoices\Joint Invoice.rpc"
                End If
            End If

            lsSQL = "SELECT TransactionManInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" &
                    Replace(pProjectID, "'", "''") & "') "
            lsSQL &= "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
            lsbln_ManualInvoice = gf_ExecuteQueryScalar(lsSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
            If lsbln_ManualInvoice = "-1" Then
                lsSQL = "SELECT ProjectMIFile FROM Project WHERE (ProjectMIType = 'Custom') AND "
                lsSQL &= "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                lsTemplate = gf_ExecuteQueryScalar(lsSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                If lsTemplate <> "" Then
                    Return lsTemplate
                Else
                    Return "Manual Invoices\Manual Invoice.rpc"
                End If
            End If

            lsSQL = "SELECT ProjectInvoiceFile FROM Project WHERE (ProjectInvoiceType = 'Custom') AND "
            lsSQL &= "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
            lsCustomTemplate = gf_ExecuteQueryScalar(lsSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

            If lsCustomTemplate <> "" Then
                Return lsCustomTemplate

            Else

                lsSQL = "SELECT ProjectConType FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
                lsContractType = gf_ExecuteQueryScalar(lsSQL, System.Web.HttpContext.Current.Session("cnGlobal"))
                ' A project with no contract type gets the hourly default without reading any
                ' settings.
                If lsContractType = "" Then
                    Return "Hourly Invoices\Hourly Invoice.rpc"
                Else
                    ' The contract type is matched without regard to case. Each case reads a
                    ' settings key with its own fallback file; for example, "recurring with cap"
                    ' reads REPORTS_FIXEDINV and falls back to the fixed template. An unlisted
                    ' type gets the hourly account-summary template.
                    Select Case lsContractType.ToUpper
                        Case "FIXED"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                        Case "HOURLY"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                        Case "HOURLY NOT TO EXCEED"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                        Case "MARKETING"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                        Case "OVERHEAD"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice.rpc", False, "")
                        Case "PERCENTAGE"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                        Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                        Case "RETAINER"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                        Case "COST + FIXED FEE", "COST + PERCENTAGE"
                            Return gf_GetSettings(Session("cnGlobal"), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")
                        Case Else
                            Return "Hourly Invoices\Hourly Invoice(acc sum).rpc"

                    End Select
                End If
            End If
        Catch ex As Exception
            ' Any failing query or conversion ends in the plain hourly template, so callers always
            ' receive a path.
            Return "Hourly Invoices\Hourly Invoice.rpc"

        End Try
    End Function
End Class
