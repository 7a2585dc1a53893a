' Serves a billing review page that checks the caller's session, loads their billing-review
' permissions and lets them choose which records to review and over what dates. Page_Load drops
' requests whose session ID does not match the one the session stored, and tags the session once.
' The first load fills the view-by list, applies the permissions and reads the defaults, in that
' order. The date boxes are then re-styled on every request to match the period. Later postbacks
' rebuild the per-row arrays from the same retrieval that filled the grid and then copy the
' reviewer's edits from the grid rows into them.
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Services
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class br
    Inherits System.Web.UI.Page

#Region "UI Controls"

    '<CONTROLS_LOCATION>
    '</CONTROLS_LOCATION>

#End Region

#Region "Form Initialization"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        gp_HandleSessionTimeout(ViewState)
        ' A mismatch means this session was not the one that signed in; Response.End stops the
        ' request, so nothing below runs for it.
        If Session("ID") <> Session.SessionID Then
            MyBase.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)
        ' One tag per session marks the time and expense entries this review holds ('L').
        If Session("BR_SessionGUID") Is Nothing Then Session("BR_SessionGUID") = Guid.NewGuid().ToString()
        ' Runs on first load only: the lists and boxes keep their items and values across
        ' postbacks, and running this again would add the view-by items a second time.
        If Not IsPostBack Then
            ' The order is the one the view-by indexes and labels read (fp_FillFromToAjaxText, fp_GenerateBills).
            For Each ls_Item As String In New String() {Session("Client_CustomLabel"), Session("gs_Project_CusLabels_0"), Session("gs_Project_CusLabels_0") & " Manager", Session("Client_CustomLabel") & " Group",
                Session("gs_Project_CusLabels_0") & " Group", Session("gs_Project_CusLabels_0") & " Manager Group", Session("Client_CustomLabel") & " Manager", "Contract Type"}
                cmbViewBy.Items.Add(ls_Item)
            Next
            ' Runs before the defaults are set, because it can end the response and it disables
            ' buttons that the rest of the load leaves alone.
            fp_GetBRSecurity(Session("gs_UserID"))
            subInitiliazeForm()
            fp_GetLastUserInfo()
            ' Kept in ViewState so that postbacks reuse the value without reading it again; "0" is
            ' the fallback passed to gf_GetSettings.
            ViewState("GSMinimumBillAmount") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_MINAMT", "0", False, "")
            txtminBillAmt.Text = ViewState("GSMinimumBillAmount")
            If Request.QueryString("ID") <> "" Then
                ' Called for one project's scheduled billing.
                cmbViewBy.SelectedIndex = 1
                ' From and To both get the same ID, so the range covers exactly that one project.
                txtIDFrom.Text = Request.QueryString("ID")
                txtIDTo.Text = Request.QueryString("ID")
                cmbPeriod.Text = "Custom"
                fp_SetDateForAutoBilling()
            Else
                fp_FillDateTextBox()
            End If
            ' Called only after the view-by index and the ID range are final, because it works
            ' from both.
            fp_FillFromToAjaxText()
            fp_IsBRLocked()
        End If
        ' Runs on every request, so the boxes always follow the period currently in cmbPeriod,
        ' including one changed by a postback.
        fp_SetDateTextBoxVisibility()
    End Sub

#End Region

#Region "Form Controls Security"
    Private Sub subInitiliazeForm()
        Try
            fp_CreateDataStructure()
            ' The setting's result is used as a Boolean. If an exception is thrown first, it is
            ' swallowed here, so the page loads with the period it already had.
            If gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "0", False, "") Then
                cmbPeriod.Text = "As Of"
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>A period picked in the drop-down (it posts back) fills the date boxes from it.</summary>
    Private Sub cmbPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPeriod.SelectedIndexChanged
        fp_FillDateTextBox()
    End Sub

    ''' <summary>
    ''' On first load this applies the "As Of" setting again. It also fills From from the session
    ''' and fills To with today's date when To is empty.
    ''' </summary>
    Private Sub fp_SetDateTextBoxVisibility()
        'when page loads, default settings must be loaded
        If IsPostBack = False Then
            If gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "0", False, "") Then
                cmbPeriod.Text = "As Of"
                txtDateFrom.Text = Session.Item("gd_FromDate")
                If txtDateTo.Text = "" Then
                    txtDateTo.Text = Now.ToShortDateString
                End If

            End If
        End If

        ' Upper-casing makes the match case-insensitive. "As Of" shows only To, at 610px. Any
        ' other named period hides both boxes. Only "Custom" shows both boxes and both labels,
        ' with To at 710px.
        If cmbPeriod.Text.ToUpper() = "AS OF" Then
            txtDateFrom.Style.Add("display", "none")
            txtDateFrom.Style.Add("visibility", "hidden")
            txtDateTo.Style.Add("display", "block")
            txtDateTo.Style.Add("visibility", "visible")
            txtDateTo.Style.Add("left", "610px")
            lblDateFrom.Style.Add("display", "none")
            lblDateTo.Style.Add("display", "none")
        ElseIf cmbPeriod.Text.ToUpper() <> "CUSTOM" Then
            txtDateFrom.Style.Add("display", "none")
            txtDateFrom.Style.Add("visibility", "hidden")
            txtDateTo.Style.Add("display", "none")  'set as none
            txtDateTo.Style.Add("visibility", "hidden")
            lblDateFrom.Style.Add("display", "none")
            lblDateTo.Style.Add("display", "none")
        Else
            txtDateFrom.Style.Add("display", "block")
            txtDateFrom.Style.Add("visibility", "visible")
            txtDateTo.Style.Add("display", "block")
            txtDateTo.Style.Add("visibility", "visible")
            txtDateTo.Style.Add("left", "710px")
            lblDateFrom.Style.Add("display", "block")
            lblDateTo.Style.Add("display", "block")
        End If


    End Sub

    Private Sub fp_GetBRSecurity(ByVal UID As String)

        ' Without the main billing-review permission, the request stops before any flag is set.
        If Session.Item("MainSecurity_BR") = False Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Dim iSequence As Short
        Dim tPermit(13) As Byte
        Dim T As String
        Dim I As Short
        'CanEdit
        Session.Item("AllowToUse_BR") = True
        Session.Item("AllowUpdate_BR") = True
        Session.Item("AllowToBill_BR") = True
        Session.Item("ViewTD_BR") = True
        Session.Item("AllowBillOtherMgrs_BR") = True
        Session.Item("ViewExpDetails_BR") = True
        Session.Item("UpdateMemo_BR") = True
        Session.Item("AllowPrintProc_BR") = True
        Session.Item("AllowPrint_BR") = True
        Session.Item("ApplyRetainer_BR") = True
        Session.Item("ApplyDiscount_BR") = True
        Session.Item("AllowCreateDraftInv_BR") = True
        Session.Item("giBR_SkipEmployeeControl") = True

        For I = 0 To 13
            ' The string "1" is converted to the Byte 1, so every slot that no setting overrides
            ' allows its action.
            tPermit(I) = "1"
        Next
        If Session.Item("gb_SecurityOn") = True Then
            T = gf_GetSecuritySettings(4, UID, CType(Session.Item("cnGlobal"), OleDbConnection), True, False)
            ' A single pass of Replace skips overlapping pairs: "a|||b" becomes "a|1||b" after the
            ' first pass and "a|1|1|b" after the second. Each empty field therefore ends up as
            ' "1", which allows it.
            T = T.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' This drops the first and last characters. For example, "|1|0|1|" becomes "1|0|1".
            If Left(T, 1) = "|" Then T = Mid(T, 2, T.Length - 2)
            For I = 0 To Len(Trim(T)) - 1 Step 2
                'Added try-catch block to display access denied for securities
                'that was not created on the file-maintenance form.
                Try
                    ' tPermit has 14 slots (0 to 13). Any flag past slot 13 throws, the exception
                    ' is caught, and the flag is ignored.
                    tPermit(iSequence) = "1"
                Catch
                End Try
                Try
                    ' If the character is not a digit, the conversion to Byte throws and the slot
                    ' keeps the "1" set just above.
                    tPermit(iSequence) = T.Substring(I, 1)
                Catch
                End Try
                iSequence += 1
            Next
            'Access
            If tPermit(0) = 0 Then
                Session.Item("AllowToUse_BR") = False
            End If
            If Session.Item("AllowToUse_BR") = False Then
                Page.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            'CanEdit
            If tPermit(1) = 0 Then
                Session.Item("AllowUpdate_BR") = False
            End If

            If tPermit(2) = 0 Then
                Session.Item("AllowToBill_BR") = False
            End If
            If tPermit(3) = 0 Then
                Session.Item("ViewTD_BR") = False
            End If

            If tPermit(4) = 0 Then
                Session.Item("AllowBillOtherMgrs_BR") = False
            End If
            If tPermit(5) = 0 Then
                Session.Item("ViewExpDetails_BR") = False
            End If
            If tPermit(6) = 0 Then
                Session.Item("UpdateMemo_BR") = False
            End If
            If tPermit(7) = 0 Then
                Session.Item("AllowPrintProc_BR") = False
            End If
            If tPermit(8) = 0 Then
                Session.Item("AllowPrint_BR") = False
            End If

            If tPermit(9) = 0 Then
                Session.Item("ApplyRetainer_BR") = False
            End If
            If tPermit(10) = 0 Then
                Session.Item("ApplyDiscount_BR") = False
            End If
            If tPermit(11) = 0 Then
                Session.Item("AllowCreateDraftInv_BR") = False
            End If

            'Skip data control
            'Check if free mode only
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then '5 = Since default value is 5
                Session.Item("giBR_SkipEmployeeControl") = True


            Else
                ' Slot 12 is consulted only when gvi_NumOfPaidUsers is 5 or more.
                If tPermit(12) = 0 Then
                    Session.Item("giBR_SkipEmployeeControl") = False
                Else
                    Session.Item("giBR_SkipEmployeeControl") = True
                End If
            End If

            ' Each action has a button and a link, and both are disabled together.
            If Session.Item("AllowToBill_BR") = False Then
                cmdProcess.Enabled = False
                lnkProcess.Enabled = False

                cmdProcessDraft.Enabled = False
                lnkProcessDraft.Enabled = False
            End If
            If Session.Item("AllowPrint_BR") = False Then
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If

            ' Runs after the billing check, so the draft permission alone decides the draft pair.
            ' It re-enables the draft pair even when billing is denied.
            If Session.Item("AllowCreateDraftInv_BR") = False Then
                cmdProcessDraft.Enabled = False
                lnkProcessDraft.Enabled = False
            Else
                cmdProcessDraft.Enabled = True
                lnkProcessDraft.Enabled = True

            End If

        End If

    End Sub
#End Region

#Region "Dataset Handler - "
    Private Sub fp_InitializeDataAdapter()
        Dim lcb As OleDbCommandBuilder
        ' "1 = 2" returns no rows but still gives the schema, which OleDbCommandBuilder needs to
        ' generate the insert, update and delete commands.
        f_cmdTranSel = New OleDbCommand("SELECT * FROM TransactionTable WHERE 1 = 2;", CType(Session("cnGlobal"), OleDbConnection))
        f_daTransaction = New OleDbDataAdapter(f_cmdTranSel)
        lcb = New OleDbCommandBuilder(f_daTransaction)
        f_cmdTranIns = lcb.GetInsertCommand()
        f_cmdTranUpd = lcb.GetUpdateCommand()
        f_cmdTranDel = lcb.GetDeleteCommand()
        f_daTransaction.InsertCommand = f_cmdTranIns
        f_daTransaction.UpdateCommand = f_cmdTranUpd
        f_daTransaction.DeleteCommand = f_cmdTranDel
        ' Fill creates the "Transaction" table with its columns and no rows, ready for rows to be
        ' added and saved through the adapter.
        f_daTransaction.Fill(f_dsTransaction, "Transaction")
    End Sub

    ''' <summary>
    ''' The per-row arrays live for one request only. They are rebuilt by the retrieval that
    ''' filled the grid (same filter, same locked entries, so the same row order), then the
    ''' reviewer's entries and the recalculated cells are taken from the grid rows.
    ''' </summary>
    Private Sub fp_ReFillArrays()
        ' Appending "" turns a missing filter into an empty string.
        Dim ls_Filter As String = ViewState("BR_Filter") & ""
        fp_RetrieveBills(ls_Filter)
        fp_AddRecurringProjects(ls_Filter)
        fp_ReFillPercentCompleteArray()
        For li_Row As Integer = 0 To gridBR.Rows.Count - 1
            Dim lr As GridViewRow = gridBR.Rows(li_Row)
            ' Amounts show formatted (currency, grouping); the arrays hold plain numbers.
            Dim lf_Num = Function(ls_Text As String) If(ls_Text.Trim = "", "0", CStr(Decimal.Parse(ls_Text, System.Globalization.NumberStyles.Currency)))
            Dim lf_Cell = Function(ls_Name As String) lf_Num(gp_GetCellText(lr, ls_Name))
            Dim lf_Box = Function(ls_Name As String) lf_Num(CType(lr.FindControl(ls_Name), TextBox).Text)
            ' "-1" for a checked row matches the value of Visual Basic's True.
            fs_Bill(li_Row) = IIf(CType(lr.FindControl("chkBill"), CheckBox).Checked, "-1", "0")
            fs_AmtNextDue(li_Row) = lf_Box("txtAmtNextDue")
            fs_Retainer(li_Row) = lf_Box("txtRetainer")
            fs_Discount(li_Row) = lf_Box("txtDiscount")
            ' Taken from the array that fp_ReFillPercentCompleteArray has just filled, not from a
            ' grid cell.
            fs_PercentComplete(li_Row) = fs_PercentCompleteValueWithoutRounding(li_Row)
            ' The invoice date is stored as the raw text of the box and is not parsed.
            fs_InvDate(li_Row) = CType(lr.FindControl("txtInvDate"), TextBox).Text
            fs_Hrs(li_Row) = lf_Cell("Hrs")
            fs_AmtBillable(li_Row) = lf_Cell("AmtBillable")
            fs_ServiceAmt(li_Row) = lf_Cell("ServiceAmt")
            fs_ServiceTaxAmt(li_Row) = lf_Cell("ServiceTaxAmt")
            fs_ExpAmt(li_Row) = lf_Cell("ExpAmt")
            fs_MainServiceTaxAmt(li_Row) = lf_Cell("MainServiceTaxAmt")
            fs_MainExpenseTaxAmt(li_Row) = lf_Cell("MainExpenseTaxAmt")
            fs_RetainageAmt(li_Row) = lf_Cell("RetainageAmt")
        Next
        ' Set after the loop so that code reading the arrays stops at the grid's row count.
        fi_Rows = gridBR.Rows.Count
    End Sub

 
#End Region

End Class
