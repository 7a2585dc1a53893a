' Loads the invoice review page's custom captions, the user's saved filter state and the empty
' grid schema. fp_GetCustomLabels stores the company's late fee caption in ViewState, and
' fp_ImplementCustomLabels then reads it, together with the project and client captions held in
' Session, so it depends on that earlier call. fp_GetLastUserInfo either applies defaults or
' restores a comma-separated settings string, filling the list controls first through
' fp_FillInvoiceCombos and fp_FloodDropDownCombos. fp_CreateGridTable keeps the grid's DataTable
' schema in Session("dtIR"), and fp_SetControlSizes applies inline sizes and the popup script.
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class InvReview
    Inherits System.Web.UI.Page

#Region "Load Label and Load Data"

    Private Sub fp_GetCustomLabels()
        Dim cmd As OleDb.OleDbCommand
        Dim dtrCustomLabel As OleDb.OleDbDataReader = Nothing

        cmd = Nothing

        Dim strSelCL As String = String.Empty

        ' The default is set before querying, so when no row matches, the caption is null or the
        ' read fails, the later Replace calls swap "Late Fee" for itself and leave the text
        ' unchanged.
        ViewState("Company_CL_LateFee") = "Late Fee"

        ' Only Company rows are read, and each field name is upper-cased before matching, so "Late
        ' Fee" in any letter case hits the LATE FEE branch.
        strSelCL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType,UIType FROM CustomLabel WHERE cTableName = 'Company'"
        ' The command uses the connection kept in Session("cnGlobal"); this method neither opens
        ' nor closes it.
        cmd = New OleDb.OleDbCommand(strSelCL, Session("cnGlobal"))

        Try
            dtrCustomLabel = cmd.ExecuteReader
            While dtrCustomLabel.Read()
                Select Case CStr(dtrCustomLabel.Item("cFieldName")).ToUpper()
                    Case "LATE FEE"
                        If Not IsDBNull(dtrCustomLabel.Item("cFieldCaption")) Then
                            ViewState("Company_CL_LateFee") = dtrCustomLabel.Item("cFieldCaption")
                        End If
                    Case Else : 'do nothing
                End Select
            End While
        Catch Exc As Exception

        Finally
            ' The reader stays Nothing if ExecuteReader threw, hence the check before Close; cmd
            ' is assigned before the Try, so it is never Nothing at Dispose.
            If dtrCustomLabel IsNot Nothing Then
                dtrCustomLabel.Close()
            End If
            dtrCustomLabel = Nothing

            cmd.Dispose()
            cmd = Nothing

            strSelCL = Nothing
        End Try
    End Sub

    Private Sub fp_ImplementCustomLabels()
        ' Each caption is taken from Session with ToString, so a missing key raises an exception
        ' here; e.g. a project caption of "Job" makes Label4 read "Job Group:".
        Label1.Text = Session("gs_Project_CusLabels_0").ToString() & ":"
        Label2.Text = Session("Client_CustomLabel").ToString() & ":"
        Label5.Text = Session("Client_CustomLabel").ToString() & " Group:"
        Label4.Text = Session("gs_Project_CusLabels_0").ToString() & " Group:"
        Label3.Text = Session("gs_Project_CusLabels_0").ToString() & " Mgr:"

        ' Headers are addressed by fixed column index, so adding or reordering grid columns in
        ' markup requires updating 4, 5, 10 and 19.
        gridIR.Columns(4).HeaderText = Session("gs_Project_CusLabels_0").ToString() & " ID"
        gridIR.Columns(5).HeaderText = Session("gs_Project_CusLabels_0").ToString() & " Name"
        gridIR.Columns(10).HeaderText = Session("Client_CustomLabel").ToString() & " ID"
        gridIR.Columns(19).HeaderText = Session("gs_Project_CusLabels_0").ToString() & " Manager"

        lnkClientFilters.Text = Session("Client_CustomLabel").ToString() & " Filter"
        lnkProjFilter.Text = Session("gs_Project_CusLabels_0").ToString() & " Filter"

        ' Only the literal "Late Fee" in the markup text is replaced; with a caption of "Finance
        ' Charge", "Calc Late Fee" becomes "Calc Finance Charge".
        lblLateFeeUpTo.Text = lblLateFeeUpTo.Text.Replace("Late Fee", Me.ViewState("Company_CL_LateFee"))

        lnkCalLateFee.Text = lnkCalLateFee.Text.Replace("Late Fee", Me.ViewState("Company_CL_LateFee"))
        lnkCalLateFee.ToolTip = lnkCalLateFee.ToolTip.Replace("Late Fee", Me.ViewState("Company_CL_LateFee"))

        chkShowLateFeeInv.Text = chkShowLateFeeInv.Text.Replace("Late Fee", Me.ViewState("Company_CL_LateFee"))

        ' The selection is cleared before rebinding so the grid renders with the new headers and
        ' no previously selected row.
        gridIR.SelectedIndex = -1
        gridIR.DataBind()
    End Sub

    ''' <summary>
    ''' State changes only when draft mode is checked: the printed, unprinted and both status
    ''' filters are cleared and disabled, and the mark-printed controls are relabelled for
    ''' processing drafts.
    ''' </summary>
    Private Sub fp_ToggleDraftInv()
        If chkDraftInv.Checked = True Then
            chkPrinted.Checked = False
            chkPrinted.Enabled = False
            chkUnprinted.Checked = False
            chkUnprinted.Enabled = False
            chkISC.Checked = False
            chkISC.Enabled = False
            chkISO.Checked = False
            chkISO.Enabled = False
            cmdMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"
            lnkMarkPrinted.Text = "Process Inv"
            lnkMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"
        End If
    End Sub

    Private Sub fp_GetLastUserInfo()
        ' Any failing statement, such as an index past the end of the settings array or a string
        ' that will not convert to Boolean, is skipped and the next line runs.
        On Error Resume Next

        Dim strIRSettings As String
        Dim arrIRSettings() As String
        Dim strUserName As String

        ' When this Session flag is set, saved settings are bypassed; dates and rows default only
        ' when the session has not expired, and ShowInvoiceType then ticks the open or unprinted
        ' filter.
        If Session("ShowOpenUnPrinted") = True Then
            If Session("SessionExpired") = "False" Then
                chkDated.Checked = False
                txtDateFrom.Text = Date.Now.ToShortDateString
                txtDateTo.Text = Date.Now.ToShortDateString
                txtLateFeeDate.Text = Date.Now.ToShortDateString
                ddRows.SelectedIndex = 0
                chkFilters.Checked = False
            End If

            ' The list controls are filled before any filter is applied so the filter calls below
            ' have items to select.
            fp_FillInvoiceCombos(chkDraftInv.Checked)
            fp_FloodDropDownCombos()

            If Session("ShowInvoiceType").ToString = "OPEN" Then
                chkISO.Checked = True
            ElseIf Session("ShowInvoiceType").ToString = "UNPRINTED" Then
                chkUnprinted.Checked = True
            End If

            Exit Sub
        End If

        strUserName = UCase(Session("gs_UserID"))

        ' The saved string is read per upper-cased user ID, with "0" returned as the default when
        ' nothing is stored.
        strIRSettings = mdlGProc.gf_GetSettings(Session("cnGlobal"), "IR_DisplaySettings", "0", True, strUserName)
        ' The default "0" splits into one element (UBound 0), which sends control to the Else
        ' branch.
        arrIRSettings = Split(strIRSettings, ",")

        ' More than three fields enter this branch, yet indexes up to 23 are read; e.g. a
        ' ten-field string restores the invoice, project, client, client group and project group
        ' filters, and the PM lookup at index 11 fails and is skipped.
        If UBound(arrIRSettings) > 2 Then
            fp_FillInvoiceCombos(chkDraftInv.Checked)
            fp_FloodDropDownCombos()

            ' Filters are stored in pairs, an even-index value followed by an odd-index flag, and
            ' a flag of "N" leaves that filter untouched; only the invoice number call passes True
            ' as the last argument.
            If arrIRSettings(1) <> "N" Then
                gp_SetFilterSettings(Me.chkInv, Me.lbInvNo, Me.txtInvNo, arrIRSettings(0), arrIRSettings(1), True)
            End If

            If arrIRSettings(3) <> "N" Then
                gp_SetFilterSettings(Me.chkProj, Me.lstMatch, Me.txtProj, arrIRSettings(2), arrIRSettings(3), False)
            End If

            If arrIRSettings(5) <> "N" Then
                gp_SetFilterSettings(Me.chkClient, Me.lbClient, Me.txtClient, arrIRSettings(4), arrIRSettings(5), False)
            End If

            If arrIRSettings(7) <> "N" Then
                gp_SetFilterSettings(Me.chkCG, Me.lbCG, Me.txtCG, arrIRSettings(6), arrIRSettings(7), False)
            End If

            If arrIRSettings(9) <> "N" Then
                gp_SetFilterSettings(Me.chkPG, Me.lbPG, Me.txtPG, arrIRSettings(8), arrIRSettings(9), False)
            End If

            If arrIRSettings(11) <> "N" Then
                gp_SetFilterSettings(Me.chkPM, Me.lbPM, Me.txtPM, arrIRSettings(10), arrIRSettings(11), False)
            End If

            ' Indexes 12 to 20 and 23 are applied, with 21 and 22 not read here; check box values
            ' rely on implicit conversion of strings such as "True" or "False".
            If Session("SessionExpired") = "False" Then
                txtDateFrom.Text = arrIRSettings(12)
                txtDateTo.Text = arrIRSettings(13)
                chkISC.Checked = arrIRSettings(14)
                chkISO.Checked = arrIRSettings(15)
                chkUnprinted.Checked = arrIRSettings(16)
                chkPrinted.Checked = arrIRSettings(17)
                chkDraftInv.Checked = arrIRSettings(18)
                txtLateFeeDate.Text = arrIRSettings(19)
                chkLateFee.Checked = arrIRSettings(20)
                chkFilters.Checked = arrIRSettings(23)
            End If
        Else
            ' No usable saved settings: dates default to today and filters are off, again only
            ' when the session has not expired.
            If Session("SessionExpired") = "False" Then
                txtDateFrom.Text = Date.Now.ToShortDateString
                txtDateTo.Text = Date.Now.ToShortDateString
                txtLateFeeDate.Text = Date.Now.ToShortDateString
                ddRows.SelectedIndex = 0
                chkFilters.Checked = False
            End If

            fp_FillInvoiceCombos(chkDraftInv.Checked)
            fp_FloodDropDownCombos()
        End If
    End Sub

    ''' <summary>
    ''' Typed columns convert values assigned to them, while columns added without a type hold
    ''' strings; the finished table replaces whatever was stored in Session("dtIR").
    ''' </summary>
    Private Sub fp_CreateGridTable()
        Dim objTable As New DataTable("IR")
        Dim objColumns As DataColumnCollection

        objColumns = objTable.Columns

        With objColumns
            .Add("Inv")      '0
            .Add("Sta")      '1
            .Add("Inv#")
            .Add("Date", Type.GetType("System.DateTime"))
            .Add("Project ID")
            .Add("Project Name")
            .Add("Net Amount", Type.GetType("System.Decimal"))
            .Add("TransactionID")
            .Add("TransactionInvSendBill")
            .Add("TransactionJointInv")
            .Add("Row", Type.GetType("System.Decimal"))
            .Add("Memo")
            .Add("Paid", Type.GetType("System.Decimal"))
            .Add("Balance", Type.GetType("System.Decimal"))
            .Add("Late Fee", Type.GetType("System.Decimal"))
            .Add("InvType")
            .Add("InvFile")
            .Add("StatementType")
            .Add("StatementFile")
            .Add("JointInvType")
            .Add("JointInvFile")
            .Add("EmailFlag")
            .Add("Client ID")
            .Add("Emp ID")
            .Add("ProjectIRateDays")
            .Add("ProjectIRate")
            .Add("ProjectConType")
            .Add("LateFeeRecd")
            .Add("ProjIDJoint")
            ' Rows that never set ProjIDJoint get an empty string rather than DBNull.
            objTable.Columns("ProjIDJoint").DefaultValue = ""
            .Add("Amount", Type.GetType("System.Decimal"))
            .Add("MST", Type.GetType("System.Decimal"))
            .Add("MET", Type.GetType("System.Decimal"))
            .Add("Total Tax", Type.GetType("System.Decimal"))
            .Add("Due Date", Type.GetType("System.DateTime"))
            .Add("OverDue")
            .Add("IsVoid", Type.GetType("System.Boolean"))
            .Add("IsManualInv", Type.GetType("System.Int32"))
            .Add("ProjectManager")
            .Add("Retainage", Type.GetType("System.Decimal"))
            .Add("RetainagePaid", Type.GetType("System.Decimal"))
            .Add("FixedFee", Type.GetType("System.Decimal"))
            .Add("IsDraft", Type.GetType("System.Int32"))
            .Add("ApprovalStatus")
            .Add("SubmittedBy")
            .Add("ApprovedBy")
            .Add("LastPrintedOn")
            .Add("LastEmailedOn")
            .Add("ReferenceNum")
            .Add("RFNumber")
            .Add("ServiceAmt")
            .Add("ExpAmt")
            .Add("TransactionInvDiscount")
            .Add("IsLateFeeInvoice", Type.GetType("System.Int32"))
            .Add("ProjectPO")
        End With
        objColumns = Nothing

        Session("dtIR") = objTable
    End Sub

    Private Sub fp_SetControlSizes()
        lbInvNo.Style.Add("width", "194px")
        lbInvNo.Style.Add("height", "128px")

        lstMatch.Style.Add("width", "257px")
        lstMatch.Style.Add("height", "128px")

        lbClient.Style.Add("width", "257px")
        lbClient.Style.Add("height", "128px")

        lbCG.Style.Add("width", "194px")
        lbCG.Style.Add("height", "128px")

        lbPG.Style.Add("width", "194px")
        lbPG.Style.Add("height", "128px")

        lbPM.Style.Add("width", "194px")
        lbPM.Style.Add("height", "128px")

        txtInvNo.Style.Add("width", "138px")
        txtProj.Style.Add("width", "138px")
        txtClient.Style.Add("width", "138px")
        txtPG.Style.Add("width", "138px")
        txtCG.Style.Add("width", "138px")
        txtPM.Style.Add("width", "138px")

        ' Both controls open InvoiceChange.aspx in the same named window, so repeated clicks reuse
        ' it, and returning false stops the postback.
        ImgBtnChangeInvoice.Attributes.Add("onclick", "javascript:var Nwnd= window.open('InvoiceChange.aspx','InvoiceChange','status=0,top=200,left=50,toolbar=0,width=710,height=400,scrollbars=0,resizable=0');Nwnd.focus();return false;")
        LnkBtnChangeInvoice.Attributes.Add("onclick", "javascript:var Nwnd= window.open('InvoiceChange.aspx','InvoiceChange','status=0,top=200,left=50,toolbar=0,width=710,height=400,scrollbars=0,resizable=0');Nwnd.focus();return false;")

    End Sub

    Private Sub fp_FloodDropDownCombos()
        ' Only the project group and client group lists are bound here; the other lookups are kept
        ' in Session for the autocomplete handlers.
        lbPG.DataSource = ff_GetDropDownDataTable("PG")
        lbPG.DataBind()

        lbCG.DataSource = ff_GetDropDownDataTable("CG")
        lbCG.DataBind()

        'Bind Client, Project, PM, Client Group and Project Group data to Session variables for Autocomplete
        Session("InvReviewClientTableAJAX") = ff_GetDropDownDataTable("Client")

        ' Clearing first means that if building the project table throws, the key holds Nothing
        ' rather than an older table.
        Session("InvReviewProjectTableAJAX") = Nothing
        Session("InvReviewProjectTableAJAX") = ff_GetDropDownDataTable("Project")

        Session("InvReviewEmployeeTableAJAX") = ff_GetDropDownDataTable("PM")
        Session("InvReviewClientGrpTableAJAX") = ff_GetDropDownDataTable("CG")
        Session("InvReviewProjGrpTableAJAX") = ff_GetDropDownDataTable("PG")
    End Sub

#End Region

End Class
