' Server-side logic for a web page that records, edits, voids, deletes and prints credit memos,
' which are Payment rows with PayMethod '3' applied against a client's open invoices. The page
' runs in two modes held in ViewState("fbInNewMode"). Entry mode lists the chosen client's and
' project's open invoices in gridP. Browse mode lists the client's existing memos in
' gridCmbCreditMemo, with the transactions each one paid in grdAppliedTo. Rights read once by
' fp_AssignSecurity are kept in ViewState and gate saving, deleting, printing and entry. A new
' memo passes from txtAmount through chkAutoApply, which spreads the credit over invoices and sets
' ViewState("fbSave"), to btnSave_Click, which requires the row amounts to add up to the credit
' before fp_AddNew inserts the Payment row, one TransactionTable row per invoice and the
' disbursements held in the session table fdt_PayDetails.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.TimeZone
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Script.Serialization
Imports System.Web
Imports WebSuite.BQENUMS
Imports System.Data.SqlClient

Namespace BQWS_Payments
Partial Public Class CreditMemo
    Inherits System.Web.UI.Page


#Region "   VARIABLE DECLARATIONS "

    ''' <summary>
    ''' Rebuilt empty by fp_CreatePaymentTable on every call and filled by
    ''' fp_RetrievePaymentDetails. It is not kept between requests, so later handlers read the
    ''' posted gridP rows, not this table.
    ''' </summary>
    Private fdt_PaymentTable As DataTable
    Private fbAllowAddNew As Boolean = True
    Private fbInNewMode As Boolean = False
    Private sortField As String = String.Empty
    Private sortField2 As String = String.Empty
    ''' <summary>
    ''' Stored in ViewState so the ascending/descending alternation in fp_HandleGridSort survives
    ''' postbacks. A missing entry reads as False, so the first header-click sort comes out
    ''' descending.
    ''' </summary>
    Private Property blnToggle As Boolean
        Get
            If Me.ViewState("blnToggle") Is Nothing Then Return False
            Return CBool(Me.ViewState("blnToggle"))
        End Get
        Set(ByVal value As Boolean)
            Me.ViewState("blnToggle") = value
        End Set
    End Property
    Private Shared bToggle As Boolean
    Private Dtemp As DataTable
    Protected Obj_DL_Payment As DL_Payments
    Protected Obj_BL_Payment As BL_Payments
    ''' <summary>
    ''' Although declared Shared, the value lives in the current user's Session under
    ''' "CreditMemo_PayDetails", so each session has its own table. It holds the time and expense
    ''' disbursement lines: fp_GetDetails fills it, the Page_Load amount-edit branch reverts it,
    ''' fp_AddNew saves it through SaveTEAndELDisbursements and cmdCancel empties it.
    ''' </summary>
    Friend Shared Property fdt_PayDetails As DataTable
        Get
            Return gf_SessionTable("CreditMemo_PayDetails")
        End Get
        Set(ByVal value As DataTable)
            HttpContext.Current.Session("CreditMemo_PayDetails") = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Runs on every request. The session and permission checks end the response before anything
    ''' renders. The data-layer objects are rebuilt because page fields do not survive a postback,
    ''' and the disbursement table's columns are ensured. Only the first request sets up grids,
    ''' labels, security and entry mode. A postback raised by a row's txtAmntApp box instead undoes
    ''' that row's disbursements.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A Session("ID") that no longer matches the current session ID is treated as an expired
        ' login. Response.End stops the request, so no event handler runs afterwards.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_Credit_Memo") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' The business and data objects are created on every request with the flag False. The
        ' first request replaces them below with the flag True.
        Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), False)
        Obj_DL_Payment = New DL_Payments(Session("cnGlobal"), False)
        gp_AddGlobalClientVar(Page)
        fp_CreateDataTableForDetails()

        ' Order matters on the first request. Security must be in ViewState before
        ' fp_newCreditPayment builds the client list with fb_skipEmployeeControlCreditMemo. The
        ' payment table and pick lists must exist before entry mode binds and clears them.
        If Not IsPostBack Then
            Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), True)
            Obj_DL_Payment = New DL_Payments(Session("cnGlobal"), True)
            gp_FillNumofGridRowsDropdown(ddRows)
            fp_AssignSecurity()
            fp_CreatePaymentTable()
            fp_FillUnBoundCombos()
            fp_SetCustumLabels()
            fp_FillGridAppliedTo(2)
            fp_AssignClientSideAttributes()
            Call fp_newCreditPayment()
            ' When this setting is on, the delete controls are relabelled Void. btnDelete_Click
            ' later chooses between deleting and voiding by this text, which the link keeps across
            ' postbacks.
            Dim lb_VoidPayment As Boolean = gf_GetSettings(Session("cnGlobal"), "FRMINVREV_VOIDINVOICES", "0", False, "")

            If lb_VoidPayment Then
                lnkDelete.Text = "Void"
                lnkDelete.ToolTip = "Void"
                btnDelete.ToolTip = "Void"
            End If

            Me.ViewState("SortMode") = False

        ElseIf Request.Form(postEventSourceID).Contains("txtAmntApp") Then
            ' The event argument posted for the edited amount box is handed to
            ' RevertPaymentDisbursements together with the session table. hdnjson is then emptied
            ' so its earlier client data is not reused.
            Call Obj_DL_Payment.RevertPaymentDisbursements(fdt_PayDetails, Request.Form(postEventArgumentID))
            hdnjson.Value = ""
        End If

    End Sub

    ''' <summary>
    ''' Session values are joined with "" so a missing key becomes an empty string and the default
    ''' header text stays. Each label replaces a fixed column position: gridP column 5 and 2, and
    ''' grdAppliedTo column 0.
    ''' </summary>
    Private Sub fp_SetCustumLabels()
        If Session("NetBill_CustomLabel") & "" <> "" Then
            gridP.Columns(5).HeaderText = Session("NetBill_CustomLabel")
        End If

        If Session("Client_CustomLabel") & "" <> "" Then
            lblClient_Inv_ID.Text = Session("Client_CustomLabel") & " ID:"
        End If

        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
            grdAppliedTo.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID:"
            gridP.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID:"
        End If
    End Sub

    ''' <summary>
    ''' ListBoxSelect copies the clicked pick-list entry into the paired text box. currencyValidate
    ''' rewrites txtAmount on every key release, so the server normally receives a cleaned amount.
    ''' </summary>
    Private Sub fp_AssignClientSideAttributes()
        lstbxmemo.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxmemo','txtMemo')")
        lstbxReference.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxReference','txtReference')")
        txtAmount.Attributes.Add("onkeyup", "javascript:document.getElementById('txtAmount').value = currencyValidate(this.value);")
    End Sub

    ''' <summary>
    ''' Every right starts granted. Only when security is on and the user is not SUPERVISOR is the
    ''' stored option string for form 41 read and applied. Each option is one character between "|"
    ''' separators, and a 0 at option n clears a ViewState flag: 0 read, 1 update, 2 delete, 3
    ''' print, 4 add new, 5 employee control. An exception anywhere leaves the flags as they stood
    ''' at that point.
    ''' </summary>
    Private Sub fp_AssignSecurity()
        Dim li_i As Short
        Dim lb_OptionStatus(7) As Byte
        Dim ls_TempOptionStatus As String

        'Assign default security setting to the option (ON) 1-ON
        Me.ViewState("fbAllowRead") = True
        Me.ViewState("fbAllowUpdate") = True
        Me.ViewState("fbAllowDelete") = True
        Me.ViewState("fbAllowPrint") = True
        Me.ViewState("fbAllowAddNew") = True
        Me.ViewState("fb_skipEmployeeControlCreditMemo") = True
        Try
            For li_i = 0 To 7
                lb_OptionStatus(li_i) = "1"
            Next

            If Session("gb_SecurityOn") = True And (Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR") Then
                ls_TempOptionStatus = gf_GetSecuritySettings(41, Session("gs_UserID"), Session("cnGlobal"), True, False)

                ' Empty slots between separators are filled with "1", meaning allowed. A single
                ' Replace pass misses every second slot of a run, since "|||" becomes "|1||", so
                ' the pass is repeated. Example: "|1||0|" becomes "|1|1|0|".
                ls_TempOptionStatus = ls_TempOptionStatus.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Drops the first and the last character. For "|1|1|0|" (7 characters), Mid from 2
                ' for 5 gives "1|1|0", so the option characters sit at even indexes 0, 2 and 4.
                If Left(ls_TempOptionStatus, 1) = "|" Then
                    ls_TempOptionStatus = Mid(ls_TempOptionStatus, 2, ls_TempOptionStatus.Length - 2)
                End If
                Dim lnt_Index As Short
                ' Stepping by two maps character 2k to option k: for "1|1|0", options 0 and 1 are
                ' 1 and option 2 is 0. lnt_Index starts at zero. The Try blocks swallow the index
                ' error when the string holds more than eight options, so the extra options are
                ' ignored.
                For li_i = 0 To Len(Trim(ls_TempOptionStatus)) - 1 Step 2
                    Try
                        lb_OptionStatus(lnt_Index) = "1"
                    Catch
                    End Try
                    Try
                        lb_OptionStatus(lnt_Index) = ls_TempOptionStatus.Substring(li_i, 1)
                    Catch
                    End Try
                    lnt_Index += 1
                Next

                ' Without read rights the response ends right here, so the remaining flags never
                ' matter for that user.
                If lb_OptionStatus(0) = 0 Then
                    Me.ViewState("fbAllowRead") = False
                End If
                If Me.ViewState("fbAllowRead") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If lb_OptionStatus(1) = 0 Then
                    Me.ViewState("fbAllowUpdate") = False
                End If

                If lb_OptionStatus(2) = 0 Then
                    Me.ViewState("fbAllowDelete") = False
                End If

                If lb_OptionStatus(3) = 0 Then
                    Me.ViewState("fbAllowPrint") = False
                End If

                If lb_OptionStatus(4) = 0 Then
                    Me.ViewState("fbAllowAddNew") = False
                End If

                If lb_OptionStatus(5) = 0 Then
                    Me.ViewState("fb_skipEmployeeControlCreditMemo") = False
                End If

                ' The paid-user count overrides option 5. Below five paid users, employee control
                ' is always skipped. Otherwise the option's 0 or 1 decides.
                If gvi_NumOfPaidUsers < 5 Then
                    Me.ViewState("fb_skipEmployeeControlCreditMemo") = True
                Else
                    Me.ViewState("fb_skipEmployeeControlCreditMemo") = CBool(lb_OptionStatus(5))
                End If

            End If
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub fp_ApplyCustomLabels()
    End Sub

    ''' <summary>
    ''' The amount columns are strings holding FormatCurrency text. Only ApplyTo and the retainer
    ''' and discount columns are typed. Binding the empty table gives gridP its columns before any
    ''' invoices are loaded and clears whatever it showed before.
    ''' </summary>
    Private Sub fp_CreatePaymentTable()
        fdt_PaymentTable = New DataTable
        fdt_PaymentTable.Columns.Add("ProjectID", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Inv #", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Date", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("BillAmt", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("NetBill", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Paid", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("Bal", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("AmtApplied", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("ApplyTo", Type.GetType("System.Boolean"))
        fdt_PaymentTable.Columns.Add("CurrencyMulti", Type.GetType("System.String"))
        fdt_PaymentTable.Columns.Add("InvRetainerAmtApplied", Type.GetType("System.Double"))
        fdt_PaymentTable.Columns.Add("TransactionInvDiscount", Type.GetType("System.Double"))
        gridP.DataSource = fdt_PaymentTable
        gridP.DataBind()
    End Sub

    ''' <summary>
    ''' The pick lists offer every distinct non-empty reference and memo ever stored on Payment,
    ''' across all clients. A failure leaves the lists as they were, while the text boxes are
    ''' already emptied.
    ''' </summary>
    Private Sub fp_FillUnBoundCombos()
        txtMemo.Text = ""
        txtReference.Text = ""
        Try
            Dim ssql As String = "SELECT DISTINCT PayRef FROM Payment WHERE (PayRef Is Not Null AND  PayRef <> '');"
            fp_FillList(ssql, lstbxReference, "PayRef")

            ssql = "SELECT DISTINCT PayMemo FROM Payment WHERE (PayMemo Is Not Null AND  PayMemo <> '');"
            fp_FillList(ssql, lstbxmemo, "PayMemo")
        Catch ex As System.Exception
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' DataSource is cleared before DataValueField changes, so the new value field applies only to
    ''' the fresh binding.
    ''' </summary>
    Private Sub fp_FillList(ByVal sSQl As String, ByVal plstbx As ListBox, ByVal plstbxDataValue As String)
        plstbx.DataSource = Nothing
        plstbx.DataValueField = plstbxDataValue
        plstbx.DataSource = gf_GetDataTable2(Session("cnGlobal"), sSQl)
        plstbx.DataBind()
    End Sub


    ''' <summary>
    ''' Option 1 lists the transactions of the memo selected in gridCmbCreditMemo, with PayID taken
    ''' from cell 2. Any other option runs a WHERE 1=2 query that returns the same columns and no
    ''' rows, which empties grdAppliedTo. The option is saved in ViewState so paging, sorting and
    ''' row-count changes rebuild the same view. With option 1 and no selected memo the SQL stays
    ''' empty and the grid is not touched.
    ''' </summary>
    Private Sub fp_FillGridAppliedTo(Optional ByVal nOption As Integer = 1, Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False, Optional ByVal psortExpression As String = "")
        Dim DtTemp As DataTable
        Try
            Dim ls_PayID As String
            Dim sSQL As String = String.Empty
            Me.ViewState("nOption") = nOption
            If nOption = 1 Then
                If gridCmbCreditMemo.SelectedItem IsNot Nothing Then
                    ls_PayID = gridCmbCreditMemo.SelectedItem.Cells(2).Text

                    sSQL = "SELECT TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionInvNum AS InvNum, "
                    sSQL &= "TransactionTable.TransactionDate AS TransDate,  TransactionTable.TransactionPayAmtApplied AS AmtApplied "
                    sSQL = sSQL & " FROM TransactionTable "
                    ' SQL Server receives the GUID as a quoted string in braces, while the other
                    ' provider needs the {guid {...}} literal. The same split recurs in the PayID
                    ' filters throughout the page.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        sSQL = sSQL & "WHERE PayID='{" & ls_PayID.ToString & "}'"
                    Else
                        sSQL = sSQL & "WHERE PayID={guid {" & ls_PayID.ToString & "}}"
                    End If
                    ' Rows with invoice number '0' are left out, so only invoice lines paid by the
                    ' memo appear.
                    sSQL &= " AND  TransactionTable.TransactionInvNum<>'0'"
                End If
            Else
                sSQL = "SELECT TransactionTable.ProjectID AS ProjectID, TransactionTable.TransactionInvNum AS InvNum, "
                sSQL &= "TransactionTable.TransactionDate AS TransDate,  TransactionTable.TransactionPayAmtApplied AS AmtApplied "
                sSQL &= "FROM TransactionTable WHERE 1=2;"
            End If
            If sSQL <> "" Then
                ' DtTemp is handed to the paging helper and then to fp_HandleGridSort, which sorts
                ' it by invoice number unless a header sort expression was passed.
                gp_BindGridAndHandlePaging(grdAppliedTo, PageNumber, sSQL, True, ddRows.SelectedValue, True, DtTemp)
                fp_HandleGridSort(grdAppliedTo, DtTemp, psortExpression, "InvNum", "Dont Save")
            End If
        Catch ex As System.Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Leaves entry mode and shows the browse layout. Delete and print come back only for users
    ''' holding those rights, the project and invoice controls are hidden, and the amount becomes
    ''' read-only. The session disbursement table and hdnjson are emptied so nothing gathered during
    ''' entry survives. The client-change handler then reloads memos and projects for the current
    ''' client.
    ''' </summary>
    Private Sub cmdCancel()
        Try
            Me.ViewState("fbInNewMode") = False
            btnCancel.Enabled = False
            lnkCancel.Enabled = False
            If Me.ViewState("fbAllowDelete") = True Then
                btnDelete.Enabled = True
                lnkDelete.Enabled = True
            End If

            If Me.ViewState("fbAllowPrint") = True Then
                ' Removing the onclick alert added by fp_newCreditPayment lets print post back
                ' again.
                btnPrint.Attributes.Remove("onclick")
                lnkPrint.Attributes.Remove("onclick")
                btnPrint.Enabled = True
                lnkPrint.Enabled = True
            End If
            txtProjectID.Text = ""

            fp_FillCreditMemo()
            lblProjectID.Visible = False
            lblCreditMemo.Visible = True
            imgbtnCreditPaymenttgrid.Visible = True
            imgbtnCreditPaymenttgrid.Style("visibility") = "visible"
            imgbtnCreditPaymenttgrid.Style("display") = "block"
            txtShowCreditDate.Visible = True
            txtProjectID.Visible = False
            lstproject.Visible = False
            gridP.Visible = False
            grdAppliedTo.Visible = True
            gridCmbCreditMemo.Visible = True
            chkAutoApply.Visible = False
            chkAutoApply.Enabled = False
            txtAmount.ReadOnly = True
            txtDescCM.ReadOnly = False

            If fdt_PayDetails.Rows.Count > 0 Then
                fdt_PayDetails.Rows.Clear()
            End If
            If hdnjson.Value <> "" Then
                hdnjson.Value = ""
            End If
            ' With fbInNewMode now False, this call refreshes the applied-to grid and the memo
            ' list. It then rebuilds the project list and selects the first project.
            txtClientID_TextChanged(Nothing, Nothing)
        Catch ex As System.Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the invoice list for entry mode. Each row is one invoice and project of the client
    ''' in txtClientID, narrowed to txtProjectID when that is not blank. Draft lines and invoice '0'
    ''' lines are skipped, amounts are summed per group, and invoices whose remaining balance is a
    ''' cent or less are dropped. The grid is bound only when both client and project are filled.
    ''' Otherwise it keeps the empty table bound by fp_CreatePaymentTable, so earlier invoices
    ''' disappear.
    ''' </summary>
    Private Sub fp_RetrievePaymentDetails(Optional ByVal psortExpression As String = "", Optional ByVal pPageNumber As Integer = 0)
        Dim sSQL, sWhere As String
        Dim DTTemp As DataTable
        Dim dRow As DataRow
        Dim dRowOrg As DataRow
        fp_CreatePaymentTable()
        fp_FillUnBoundCombos()

        Dim dblAmt As Double
        Dim dblBillAmt As Double
        Dim dblTotalAmt As Double
        Try
            If txtProjectID.Text IsNot Nothing Then
                If txtProjectID.Text.Trim = "" Then
                    sWhere = ""
                Else
                    ' Single quotes are doubled so an ID containing an apostrophe stays inside the
                    ' SQL literal.
                    sWhere = " (Project.ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "') AND "
                End If
                sWhere = sWhere & " (Project.ClientID = '" & txtClientID.Text.Trim.Replace("'", "''") & "')"
                sWhere = sWhere & " AND (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft=0) AND TransactionTable.TransactionInvNum<>'0' "

                sSQL = "SELECT MAX(TransactionTable.ProjectID) AS cProjectID, TransactionTable.TransactionInvNum AS "
                sSQL = sSQL & "cTransactionInvNum, MIN(TransactionTable.InvoiceDate) AS cTransactionDate, "
                sSQL = sSQL & "SUM(TransactionTable.TransactionInvBillAmt) AS cTransactionInvBillAmt, MAX(Payment.PayMethod) AS "
                sSQL = sSQL & "cPayMethod, SUM(TransactionTable.TransactionPayAmtApplied) AS cTransactionPayAmtApplied, "
                sSQL = sSQL & "SUM(TransactionTable.TransactionInvDiscount) AS cTransactionInvDiscount, "
                sSQL = sSQL & "SUM(TransactionTable.InvRetainerAmtApplied) AS cInvRetainerAmtApplied, "
                sSQL = sSQL & "SUM(TransactionTable.TransactionPayLateFeeRecd) AS cTransactionPayLateFeeRecd, "

                ' The PayID is aggregated as text on SQL Server and directly on the other
                ' provider. Either way cPayID comes back as one value per invoice group.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSQL = sSQL & "MAX(Payment.ClientID) AS cClientID, MAX(CONVERT(VARCHAR(40),TransactionTable.PayID)) AS cPayID, MAX(Project.ProjectIRate) as cProjectIRate, "
                Else
                    sSQL = sSQL & "MAX(Payment.ClientID) AS cClientID, MAX(TransactionTable.PayID) AS cPayID, MAX(Project.ProjectIRate) as cProjectIRate, "
                End If
                sSQL = sSQL & "MIN(Payment.PayRetainer) AS cPayRetainer, MAX(Project.ProjectIRateDays) AS cProjectIRateDays "
                sSQL = sSQL & "FROM (TransactionTable LEFT JOIN Payment ON TransactionTable.PayID = Payment.PayID) "
                sSQL = sSQL & "INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID "
                sSQL = sSQL & "WHERE ((" & sWhere & ")) "
                sSQL = sSQL & "GROUP BY TransactionTable.TransactionInvNum,TransactionTable.ProjectID "
                sSQL = sSQL & "ORDER BY TransactionTable.TransactionInvNum;"

                DTTemp = gf_GetDataTable2(Session("cnGlobal"), sSQL)
                If Not DTTemp Is Nothing Then
                    If DTTemp.Rows.Count > 0 Then
                        For Each dRowOrg In DTTemp.Rows
                            dRow = fdt_PaymentTable.NewRow
                            dblBillAmt = (dblTotalAmt = dblAmt = False)
                            ' FormatCurrency rounds to two places and returns text that is
                            ' converted back to Double, so the balance is computed from rounded
                            ' sums. Example: billed 1,200.00 and applied 800.00 gives a balance of
                            ' 400.00.
                            dblBillAmt = FormatCurrency(iiif(dRowOrg.Item("cTransactionInvBillAmt")), 2)
                            dblAmt = FormatCurrency(iiif(dRowOrg.Item("cTransactionPayAmtApplied")), 2)
                            dblTotalAmt = dblBillAmt - dblAmt
                            dRow.Item("ProjectID") = dRowOrg.Item("cProjectID")
                            dRow.Item("Inv #") = dRowOrg.Item("cTransactionInvNum")
                            dRow.Item("Date") = CDate(dRowOrg.Item("cTransactionDate")).ToShortDateString
                            dRow.Item("BillAmt") = FormatCurrency(iiif(dRowOrg.Item("cTransactionInvBillAmt")), 2)
                            dRow.Item("NetBill") = FormatCurrency(iiif(dRowOrg.Item("cTransactionInvBillAmt")), 2)
                            dRow.Item("AmtApplied") = FormatCurrency(0, 2)
                            ' Each invoice starts with nothing applied and marked for auto-apply.
                            ' chkAutoApply reads this flag back from cell 9.
                            dRow.Item("ApplyTo") = True
                            dRow.Item("Paid") = FormatCurrency(iiif(dRowOrg.Item("cTransactionPayAmtApplied")), 2)
                            dRow.Item("Bal") = FormatCurrency(dblTotalAmt, 2)
                            ' iiif turns a null sum into 0, so the typed Double columns always
                            ' receive a number.
                            dRow.Item("InvRetainerAmtApplied") = iiif(dRowOrg.Item("cInvRetainerAmtApplied"))
                            dRow.Item("TransactionInvDiscount") = iiif(dRowOrg.Item("cTransactionInvDiscount"))

                            ' An absolute balance from 0 to 0.01 inclusive counts as settled and
                            ' the row is not added. Example: billed 1,200.00 and paid 1,200.00
                            ' gives 0, so the invoice is skipped. A balance of 0.02 is kept.
                            If System.Math.Abs(CDbl(dblTotalAmt)) >= 0.0 And System.Math.Abs(CDbl(dblTotalAmt)) <= 0.01 Then
                            Else
                                fdt_PaymentTable.Rows.Add(dRow)
                            End If

                        Next
                    End If
                End If
            End If
            ' Paging is switched off, so every open invoice shows on one page. This lets the
            ' auto-apply loop and the save see all of them in gridP.Items.
            gridP.PageSize = ddRows.SelectedValue
            gridP.AllowPaging = False
            If txtClientID.Text = "" Or txtProjectID.Text = "" Then
            Else
                gridP.DataSource = fdt_PaymentTable
                gridP.DataBind()
            End If
        Catch ex As System.Exception
        Finally
            dRowOrg = Nothing
            dRow = Nothing
            DTTemp = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets up custom paging. When asked, it runs the full query once only to count rows, and sets
    ''' the grid's page size and VirtualItemCount from that count. It then fetches just the
    ''' requested page through gf_GetDataTable with the page index and size. The page is bound and
    ''' the selection cleared unless pskipAssignDSource is set. The fetched table is returned
    ''' through pDT either way. Exceptions are swallowed, and pDT keeps its value when the failure
    ''' comes first.
    ''' </summary>
    Public Sub fp_InitailizeGridPagingAttributes(ByVal pGrid As DataGrid, ByVal pCurrentPageIndex As Integer, ByVal psSQL As String, _
        ByVal pbln_InitalizVirtCount As Boolean, ByVal pPageSize As Integer, _
        ByVal pskipAssignDSource As Boolean, Optional ByRef pDT As DataTable = Nothing)
        Dim DAdp1 As OleDbDataAdapter
        Dim dtSeltrue As DataTable
        Dim Dset As New DataSet
        Try
            Dim vi_Cnt As Integer


            If pbln_InitalizVirtCount = True Then
                DAdp1 = New OleDbDataAdapter(psSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                DAdp1.Fill(Dset, "DtTemp")
                vi_Cnt = Dset.Tables("DtTemp").Rows.Count

                pGrid.PageSize = pPageSize

                If Not IsDBNull(vi_Cnt) Then
                    vi_Cnt = vi_Cnt
                Else
                    vi_Cnt = 1
                End If
                pGrid.VirtualItemCount = vi_Cnt

            End If
            If pCurrentPageIndex = 0 Then
                pGrid.CurrentPageIndex = 0
            Else
                pGrid.CurrentPageIndex = pCurrentPageIndex
            End If

            dtSeltrue = gf_GetDataTable(HttpContext.Current.Session("cnGlobal"), psSQL, _
                                         pCurrentPageIndex, pPageSize, 10000, False)

            If Not pskipAssignDSource Then
                BindGrid(pGrid, dtSeltrue)
                pGrid.SelectedIndex = -1
            End If
            pDT = dtSeltrue
        Catch ex As Exception

        Finally
            dtSeltrue = Nothing
            Dset = Nothing
            DAdp1 = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' An empty table is bound as it is. Otherwise the default field sorts ascending, and a header
    ''' sort expression replaces that with a direction taken from the ViewState toggle. Example: a
    ''' first click on ProjectID with the toggle False sorts DESC and sets it True, and the next
    ''' click sorts ASC. One toggle serves every column, so switching columns continues the
    ''' alternation rather than restarting it. ToTable copies the rows in view order so the grid
    ''' binds them sorted.
    ''' </summary>
    Private Sub fp_HandleGridSort(ByVal pGrid As DataGrid, ByVal pDtempToSort As DataTable, ByVal psortExpression As String, ByVal pDefaultsortField As String, Optional ByVal pLastSortOrder As String = "Dont Save")
        Dim lsortField As String = String.Empty
        Dim lDview As DataView
        If pDtempToSort.Rows.Count <= 0 Then
            pGrid.DataSource = pDtempToSort
            pGrid.DataBind()
            Exit Sub
        End If
        lDview = pDtempToSort.DefaultView
        lDview.Sort = pDefaultsortField & " ASC "
        pLastSortOrder = (pDefaultsortField & " ASC ")
        If psortExpression <> "" Then
            lDview.Sort = ""
            If blnToggle = True Then
                lDview.Sort = psortExpression & " ASC "
                pLastSortOrder = (psortExpression & " ASC ")
            Else
                lDview.Sort = psortExpression & " DESC "
                pLastSortOrder = (psortExpression & " DESC ")
            End If
            blnToggle = Not (blnToggle)
        End If
        pDtempToSort = lDview.ToTable
        pGrid.DataSource = pDtempToSort
        pGrid.DataBind()

    End Sub

    ''' <summary>
    ''' Returns early once the session table has columns. The schema is added only once per session
    ''' table, and rows collected across postbacks are kept.
    ''' </summary>
    Private Sub fp_CreateDataTableForDetails()

        If fdt_PayDetails IsNot Nothing AndAlso fdt_PayDetails.Columns.Count > 0 Then Exit Sub
        fdt_PayDetails.Columns.Add("Date", Type.GetType("System.DateTime"))
        fdt_PayDetails.Columns.Add("ProjectID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("EmployeeID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("ActExpID", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("Description", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("Amount", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Paid", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Balance", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("AmountApplied", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Apply", Type.GetType("System.Double"))
        fdt_PayDetails.Columns.Add("Type", Type.GetType(" System.String"))
        fdt_PayDetails.Columns.Add("Inv #", Type.GetType("System.String"))
        fdt_PayDetails.Columns.Add("ID", Type.GetType("System.Guid"))
        fdt_PayDetails.Columns.Add("PreviousApplied", Type.GetType("System.Double"))
    End Sub

    ''' <summary>
    ''' Requires update rights and more than one paid user. It acts only on a checked row with a
    ''' positive applied amount while txtAmount is enabled. An empty amount box is set to "0", which
    ''' then fails the positive test. Cells 2 and 3 are the cells fp_AddNew writes to ProjectID and
    ''' TransactionInvNum. Cells 5, 6, 11 and 12 feed UpdatePaidColumn. Non-numeric cell text
    ''' throws, and the error is swallowed.
    ''' </summary>
    Private Sub fp_GetDetails(ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs)
        If Me.ViewState("fbAllowUpdate") = False Then Exit Sub
        If TimeLockRegLic.gvi_NumOfPaidUsers = 1 Then Exit Sub
        Try

            If CType(e.Item.FindControl("chkSel"), CheckBox).Checked = True Then
                Dim sTranID As String
                Dim dblAmtApp As Double
                Dim dblTotBalance As Double
                Dim dblInvRetainerAmtApplied As Double
                Dim dblTransactionDiscount As Double
                Dim stransactionID As String
                stransactionID = e.Item.Cells(2).Text.Trim
                sTranID = e.Item.Cells(3).Text

                dblAmtApp = e.Item.Cells(5).Text
                dblTotBalance = CDbl(e.Item.Cells(6).Text)
                dblInvRetainerAmtApplied = e.Item.Cells(11).Text
                dblTransactionDiscount = e.Item.Cells(12).Text
                If txtAmount.Enabled = True Then
                    If CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "" Then
                        CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "0"
                    End If
                    If CType(e.Item.FindControl("txtAmntApp"), TextBox).Text > 0 Then
                        hdnAmountAvailable.Value = CType(e.Item.FindControl("txtAmntApp"), TextBox).Text.Trim()
                        ' The session table first gains the invoice's time and expense lines, then
                        ' has its paid column updated from the row amounts. The result replaces
                        ' the session copy each time.
                        fdt_PayDetails = Obj_DL_Payment.GetTEandELDetails(fdt_PayDetails, sTranID, stransactionID)
                        fdt_PayDetails = Obj_DL_Payment.UpdatePaidColumn(fdt_PayDetails, dblTotBalance, dblAmtApp, Nothing, False, dblInvRetainerAmtApplied, dblTransactionDiscount, sTranID, stransactionID)
                    End If

                End If
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the View_Details command is handled. Other row commands do nothing here.
    ''' </summary>
    Private Sub gridP_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridP.ItemCommand
        'On Item command(View_Details, Fetch the data
        If e.CommandName = "View_Details" Then
            fp_GetDetails(e)
        End If
    End Sub

    ''' <summary>
    ''' The details image starts hidden on every data row, and chkAutoApply shows it on rows that
    ''' receive part of the credit. The amount box gets focus and change handlers. The invoice
    ''' number from cell 3 is JavaScript-encoded because it is placed inside a quoted script
    ''' argument.
    ''' </summary>
    Private Sub gridP_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridP.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Item, _
               ListItemType.AlternatingItem, _
               ListItemType.EditItem
                If (e.Item.FindControl("imgDetails")) IsNot Nothing Then
                    CType(e.Item.FindControl("imgDetails"), ImageButton).Style.Add("visibility", "hidden")
                End If

                If (e.Item.FindControl("txtAmntApp") IsNot Nothing) Then
                    CType(e.Item.FindControl("txtAmntApp"), TextBox).Attributes.Add("onfocus", "javascript:Focused(this)")
                    CType(e.Item.FindControl("txtAmntApp"), TextBox).Attributes.Add("onchange", "javascript:ShowConfirmation(this,'" & HttpUtility.JavaScriptStringEncode(e.Item.Cells(3).Text) & "')")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The sort expression is recorded in ViewState with SortMode True, and gridP is rebound from a
    ''' freshly built invoice table. The selection is cleared because the row order may change.
    ''' </summary>
    Private Sub gridP_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridP.SortCommand
        Try
            sortField2 = e.SortExpression
            fp_RetrievePaymentDetails(e.SortExpression)
            gridP.SelectedIndex = -1
            Me.ViewState("SortMode") = True

            Me.ViewState("LastSortExpression") = e.SortExpression

        Catch ex As System.Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Null and empty values become 0, and anything else goes through CDbl. Example: "12.50" gives
    ''' 12.5. A value CDbl rejects is swallowed, and the function then returns Nothing.
    ''' </summary>
    Private Function iiif(ByVal ob As Object) As Object
        Try
            If ob Is DBNull.Value Then
                Return (0)
            ElseIf CStr(ob) = "" Then
                Return (0)
            Else
                Return CDbl(ob)
            End If
        Catch ex As System.Exception
        End Try
    End Function

    ''' <summary>
    ''' The text counterpart of iiif: null or empty gives String.Empty, anything else CStr, and an
    ''' error returns Nothing.
    ''' </summary>
    Private Function iiifStr(ByVal ob As Object) As Object
        Try
            If ob Is DBNull.Value Then
                Return (String.Empty)
            ElseIf CStr(ob) = "" Then
                Return (String.Empty)
            Else
                Return CStr(ob)
            End If
        Catch ex As System.Exception
        End Try
    End Function

    ''' <summary>
    ''' Any project change reloads the open invoice list for the client and project.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        fp_RetrievePaymentDetails()
    End Sub

    ''' <summary>
    ''' In browse mode, a client change refreshes the applied-to grid and the memo list. The project
    ''' list is always rebuilt and its first project chosen, which loads that project's invoices. A
    ''' client without projects leaves the project box blank and does not reload the invoice list.
    ''' </summary>
    Protected Sub txtClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtClientID.TextChanged
        If Me.ViewState("fbInNewMode") = False Then
            fp_FillGridAppliedTo()
            fp_FillCreditMemo()
        End If
        fp_CreateAjaxSessionForProjects()
        txtProjectID.Text = ""
        If Not IsNothing(Session("CreditMemoProjects")) AndAlso CType(Session("CreditMemoProjects"), DataTable).Rows.Count > 0 Then
            txtProjectID.Text = CType(Session("CreditMemoProjects"), DataTable).Rows(0)(0)
            txtProjectID_TextChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The session key "CreditMemoClients" is the same name passed to GetItems, which ties the
    ''' type-ahead to this table. Inactive clients are included. The popup list page receives the
    ''' same employee-control flag as the business object.
    ''' </summary>
    Private Sub fp_CreateAjaxSessionForClients()
        Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), False)
        Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
        Obj_BL_Payment.SkipEmployeeControl = Me.ViewState("fb_skipEmployeeControlCreditMemo")
        Obj_BL_Payment.ShowActiveOnly = False
        Session("CreditMemoClients") = Obj_BL_Payment.GetClients
        txtClientID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CreditMemoClients',true)")
        txtClientID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtClientID')")
        txtClientID.Attributes.Add("autocomplete", "off")
        lstclient.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&reqtextbxName=txtClientID&CRul=True&flts=False&SkipEmployeeControl=" & Me.ViewState("fb_skipEmployeeControlCreditMemo") & "&ShowActiveClientsOnly=False','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');")
    End Sub

    ''' <summary>
    ''' Builds the project list of the client in txtClientID in the same way, under
    ''' "CreditMemoProjects". Opening the popup sets HdnDoPostBack to 1. When focus comes back to
    ''' the project box, its onfocus script posts back txtProjectID so the picked project's invoices
    ''' load. The client ID is JavaScript-encoded and escaped because it sits inside the script's
    ''' URL.
    ''' </summary>
    Private Sub fp_CreateAjaxSessionForProjects()
        Obj_BL_Payment = New BL_Payments(Session("cnGlobal"), False)
        Obj_BL_Payment.ClientID = txtClientID.Text
        Obj_BL_Payment.RetrieveClientProjects = True
        Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
        Obj_BL_Payment.SkipEmployeeControl = Me.ViewState("fb_skipEmployeeControlCreditMemo")
        Obj_BL_Payment.ShowActiveOnly = False
        Session("CreditMemoProjects") = Obj_BL_Payment.GetProjects
        txtProjectID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'CreditMemoProjects',true)")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        txtProjectID.Attributes.Add("autocomplete", "off")
        lstproject.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&CRul=True&flts=False&CLPS=True&status=0&SkipEmployeeControl=" & Me.ViewState("fb_skipEmployeeControlCreditMemo") & "&ClntID='+escape('" & HttpUtility.JavaScriptStringEncode(txtClientID.Text) & "'),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HdnDoPostBack').value=1")
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('HdnDoPostBack').value==1) __doPostBack('txtProjectID','');")
    End Sub

    ''' <summary>
    ''' Lists the client's Payment rows whose PayMethod is '3', the value fp_AddNew writes, so every
    ''' memo saved here shows up. Rows are copied into a typed table that numbers them 1..n in
    ''' PaymentID and carries isVoid, which the query fixes at 0. When any exist, the first is
    ''' selected and its handler called, so the form shows that memo. With none, the grid is empty
    ''' and the form fields keep their earlier values.
    ''' </summary>
    Private Sub fp_FillCreditMemo(Optional ByVal pPageNumber As Integer = 0)
        Dim DtTemp As DataTable
        Try
            Dim sSql As String

            sSql = "SELECT  Payment.PayDate, Payment.PayAmt, Payment.PayRef, Payment.PayMemo, 0 as isVoid , Payment.PayID FROM Payment " & _
                    "WHERE (((Payment.ClientID)='" & txtClientID.Text.Replace("'", "''") & "') AND ((Payment.PayMethod)='3'));"

            DtTemp = New DataTable
            With DtTemp
                .Columns.Add("PaymentID", Type.GetType("System.Double"))
                .Columns.Add("PayID", Type.GetType("System.Guid"))
                .Columns.Add("PayDate", Type.GetType("System.DateTime"))
                .Columns.Add("PayAmt", Type.GetType("System.Double"))
                .Columns.Add("PayRef", Type.GetType("System.String"))
                .Columns.Add("PayMemo", Type.GetType("System.String"))
                .Columns.Add("isVoid", Type.GetType("System.Double"))

            End With

            Dim dRow As DataRow
            Dim dRowOrg As DataRow
            Dim intCount As Integer
            intCount = 0
            Dim DTTempTmp As DataTable
            DTTempTmp = gf_GetDataTable2(Session("cnGlobal"), sSql)
            If Not DTTempTmp Is Nothing Then
                If DTTempTmp.Rows.Count > 0 Then
                    For Each dRowOrg In DTTempTmp.Rows
                        intCount = intCount + 1

                        dRow = DtTemp.NewRow
                        dRow.Item("PaymentID") = intCount
                        dRow.Item("PayID") = dRowOrg.Item("PayID")
                        dRow.Item("PayDate") = dRowOrg.Item("PayDate")
                        dRow.Item("PayAmt") = dRowOrg.Item("PayAmt")
                        ' Appending "" turns a null reference or memo into an empty string before
                        ' it is stored in the string column.
                        dRow.Item("PayRef") = dRowOrg.Item("PayRef") & ""
                        dRow.Item("PayMemo") = dRowOrg.Item("PayMemo") & ""
                        dRow.Item("isVoid") = dRowOrg.Item("isVoid") & ""
                        DtTemp.Rows.Add(dRow)
                    Next
                End If
            End If

            gridCmbCreditMemo.DataSource = DtTemp
            gridCmbCreditMemo.DataBind()
            If gridCmbCreditMemo.Items.Count > 0 Then
                ' Setting SelectedIndex in code does not raise SelectedIndexChanged, so the
                ' handler is called directly to load the memo's fields and applied-to grid.
                gridCmbCreditMemo.SelectedIndex = 0
                gridCmbCreditMemo_SelectedIndexChanged(Nothing, Nothing)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches to entry mode. Delete is disabled and print replaced by an explanatory alert, the
    ''' invoice grid is shown in place of the memo and applied-to grids, and all fields are cleared
    ''' with today's date. Entry controls open only with add-new rights. Since client and project
    ''' have just been blanked, the first client of the session list is filled in, and the change
    ''' handler loads its projects and the first project's invoices.
    ''' </summary>
    Private Sub fp_newCreditPayment()
        Me.ViewState("fbInNewMode") = True
        btnCancel.Enabled = True
        lnkCancel.Enabled = True

        btnDelete.Enabled = False
        lnkDelete.Enabled = False

        btnPrint.Attributes.Add("onclick", "javascript:alert('To print an existing Credit memo,click on the Cancel button and then select the Credit Memo from the list.')")
        lnkPrint.Attributes.Add("onclick", "javascript:alert('To print an existing Credit memo,click on the Cancel button and then select the Credit Memo from the list.')")
        btnPrint.Enabled = False
        lnkPrint.Enabled = False
        txtProjectID.Visible = True
        lstproject.Visible = True

        txtShowCreditDate.Visible = False
        gridCmbCreditMemo.Visible = False
        chkAutoApply.Visible = True

        fp_CreateAjaxSessionForClients()

        lblProjectID.Visible = True
        lblCreditMemo.Visible = False

        chkAutoApply.Visible = True
        gridP.Visible = True
        grdAppliedTo.Visible = False

        ' The button is hidden through style rather than Visible, so it is still rendered but
        ' takes no space.
        imgbtnCreditPaymenttgrid.Style("visibility") = "hidden"
        imgbtnCreditPaymenttgrid.Style("display") = "none"
        btnDelete.Enabled = False

        txtMemo.Text = ""
        txtReference.Text = ""
        txtDescCM.Text = ""
        txtAmount.Text = ""
        txtAmount.ReadOnly = False
        txtAmount.Focus()
        Payment_DateControl.PDate = Today()
        txtClientID.Text = ""
        txtProjectID.Text = ""
        fp_CreatePaymentTable()

        If Me.ViewState("fbAllowAddNew") = True Then
            chkAutoApply.Enabled = True
            txtAmount.Enabled = True
            lstbxmemo.Enabled = True
            lstbxReference.Enabled = True
            txtMemo.ReadOnly = False
            txtDescCM.ReadOnly = False
        End If

        If txtClientID.Text.Trim = "" And txtProjectID.Text.Trim = "" Then
            If Not IsNothing(Session("CreditMemoClients")) AndAlso CType(Session("CreditMemoClients"), DataTable).Rows.Count > 0 Then
                txtClientID.Text = CType(Session("CreditMemoClients"), DataTable).Rows(0)(0)
                txtClientID_TextChanged(Nothing, Nothing)
            End If
        Else
            txtClientID_TextChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Spreads the credit in txtAmount over the invoice rows when the box is checked, and rebuilds
    ''' the invoice list when it is unchecked. The first block rejects an empty invoice list, a
    ''' blank or zero amount, and non-numeric text by unchecking the box and returning focus to the
    ''' amount. SortMode is reset because the invoice list is rebuilt from its default order.
    ''' </summary>
    Private Sub chkAutoApply_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoApply.CheckedChanged
        Dim liCnt As Integer
        Dim aTotalamount() As Double
        Dim dblTotBlnc As Double

        Try
            Me.ViewState("SortMode") = False

            If chkAutoApply.Checked = True Then
                If gridP.Items.Count < 1 Then Exit Sub
                ' Comparing the text with 0 converts it to a number. Non-numeric text raises
                ' InvalidCastException, which the Catch below treats like a zero amount.
                If txtAmount.Text = "" Or txtAmount.Text = 0 Then
                    chkAutoApply.Checked = False
                    txtAmount.Focus()
                    Exit Sub
                End If
            End If
        Catch ex As System.Exception
            If ex.GetType().Name = "InvalidCastException" Then
                chkAutoApply.Checked = False
                txtAmount.Focus()
                Exit Sub
            End If
        End Try

        Try

            If chkAutoApply.Checked = True Then

                dblTotBlnc = CDbl(gf_ConvertUSNumToGlobalDecimal(txtAmount.Text))
                ' One slot per grid row holds that row's open balance, read from cell 7 as text
                ' and converted to Double.
                ReDim aTotalamount(gridP.Items.Count - 1)

                For liCnt = 0 To gridP.Items.Count - 1
                    ' Cell 9 carries ApplyTo. Only rows marked True take part in the distribution
                    ' and count against the credit.
                    If gridP.Items.Item(liCnt).Cells(9).Text = True Then

                        aTotalamount(liCnt) = gridP.Items.Item(liCnt).Cells(7).Text
                        If dblTotBlnc > 0 Then
                            CType(gridP.Items.Item(liCnt).FindControl("chkSel"), CheckBox).Checked = True
                            CType(gridP.Items.Item(liCnt).FindControl("chkSel"), CheckBox).Enabled = False
                            ' Rows are served in grid order. A row whose balance fits in the
                            ' remaining credit gets its whole balance and its cell 7 drops to
                            ' zero. Otherwise the row gets whatever credit remains, and that much
                            ' is subtracted from cell 7.
                            If dblTotBlnc >= aTotalamount(liCnt) Then
                                CType(gridP.Items.Item(liCnt).FindControl("txtAmntApp"), TextBox).Text = FormatCurrency(aTotalamount(liCnt), 2)

                                gridP.Items.Item(liCnt).Cells(7).Text = FormatCurrency(CDbl(CType(gridP.Items.Item(liCnt).FindControl("txtAmntApp"), TextBox).Text) - CDbl(CType(gridP.Items.Item(liCnt).FindControl("txtAmntApp"), TextBox).Text), 2)

                                CType(gridP.Items.Item(liCnt).FindControl("imgDetails"), ImageButton).Style.Add("visibility", "visible")
                            Else
                                CType(gridP.Items.Item(liCnt).FindControl("txtAmntApp"), TextBox).Text = FormatCurrency(dblTotBlnc, 2)
                                gridP.Items.Item(liCnt).Cells(7).Text = FormatCurrency(CDbl(gridP.Items.Item(liCnt).Cells(7).Text) - dblTotBlnc, -1)
                                CType(gridP.Items.Item(liCnt).FindControl("imgDetails"), ImageButton).Style.Add("visibility", "visible")
                            End If
                        End If
                        ' The row's balance is subtracted even when it was only partly covered, so
                        ' the remainder can go negative. Example: a credit of 1,000 over balances
                        ' of 600 and 700 gives 600 to the first row, leaving 400, and 400 to the
                        ' second, leaving -300.
                        dblTotBlnc = dblTotBlnc - aTotalamount(liCnt)
                    End If
                Next
                ' A positive remainder means the credit exceeds the combined balances of the
                ' participating rows. Example: 1,500 over 600 and 700 leaves 200. Then the user is
                ' alerted, fbSave is set False and the invoice list is reloaded without
                ' allocations. Otherwise fbSave is True, which btnSave_Click requires.
                If dblTotBlnc > 0 Then
                    chkAutoApply.Checked = False
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('The Credit Amount is more than balance on open invoice(s).'); </script>")
                    Me.ViewState("fbSave") = False
                    txtAmount.Focus()
                    fp_RetrievePaymentDetails()
                Else
                    Me.ViewState("fbSave") = True
                End If

            Else
                fp_RetrievePaymentDetails()

            End If
        Catch ex As System.Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Adds the applied amount of every gridP row and caches the sum in ViewState("fliTotAmount").
    ''' Any unconvertible box makes it return 0. btnSave_Click compares this sum with the credit
    ''' amount.
    ''' </summary>
    Private Function ff_calTotalAmt() As Double
        Try
            Dim i As Integer
            Dim fliTotAmount As Double
            For i = 0 To gridP.Items.Count - 1
                fliTotAmount = fliTotAmount + (gf_ConvertUSNumToGlobalDecimal(CType(gridP.Items(i).FindControl("txtAmntApp"), TextBox).Text))
            Next
            Me.ViewState("fliTotAmount") = fliTotAmount
        Catch ex As Exception
            Return 0
        End Try
        Return CDbl(Me.ViewState("fliTotAmount"))
    End Function

    ''' <summary>
    ''' Saves a new credit memo. It inserts the Payment row, then the session disbursements under
    ''' the new PayID, then one TransactionTable row per invoice that has a nonzero applied amount,
    ''' marking that invoice's unpaid lines with 'B'. Afterwards it refreshes the pick lists and
    ''' invoices and clears the form. It returns True when the steps complete and False on any
    ''' exception.
    ''' </summary>
    Private Function fp_AddNew() As Boolean
        Try
            Dim adp As OleDbDataAdapter = Nothing
            Dim daApplyInvoice As OleDbDataAdapter
            Dim adpTrans As OleDbDataAdapter
            Dim bdrPayment As OleDbCommandBuilder
            Dim bdrRooms As OleDbCommandBuilder
            Dim myCmd1 As OleDbCommand
            Dim bRoomDeleted As OleDbCommandBuilder
            Dim dSet, dsetTrans As DataSet
            Dim dsRooms, dsRoomCopy As DataSet
            Dim drDepart As DataRow
            Dim liTransactionPayRetainer As Short
            Dim i As Short
            Dim lsKeyTransactionID As Guid
            Dim lsTransactionID As Guid
            Dim ls_payCrMemo As String
            Dim j As Integer
            Dim lsTranPayID As Guid
            Dim lsPayID As Guid

            Try
                ' A zero credit skips every insert, but the form is still reset and True is
                ' returned.
                If gf_ConvertUSNumToGlobalDecimal(txtAmount.Text) <> 0 Then
                    ls_payCrMemo = txtAmount.Text
                    lsKeyTransactionID = Guid.NewGuid
                    lsTranPayID = Guid.NewGuid
                    Dim sSQL As String
                    dSet = New DataSet
                    dsetTrans = New DataSet
                    dsRooms = New DataSet
                    dsRoomCopy = New DataSet
                    Dim payMethod As String = "3"
                    Dim reviewed As Short = -1
                    ' WHERE 1 = 2 returns the columns and no rows. This gives an empty table whose
                    ' schema lets the command builder produce the INSERT for the new row.
                    sSQL = "SELECT Payment.* FROM Payment Where 1 = 2;"
                    daApplyInvoice = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
                    bdrPayment = New OleDbCommandBuilder(daApplyInvoice)

                    daApplyInvoice.Fill(dSet, "rsPayment")
                    drDepart = dSet.Tables("rsPayment").NewRow
                    ' This new GUID links the Payment row, its saved disbursements and each
                    ' transaction row inserted below.
                    drDepart.Item("PayID") = lsTranPayID
                    drDepart.Item("PayDate") = Me.Payment_DateControl.PDate
                    ' PayMethod "3" marks the row as a credit memo, and fp_FillCreditMemo lists
                    ' memos by this value.
                    drDepart.Item("PayMethod") = payMethod
                    If txtReference.Text <> "" Then
                        drDepart.Item("PayRef") = txtReference.Text
                    End If
                    If txtMemo.Text <> "" Then
                        drDepart.Item("PayMemo") = txtMemo.Text
                    End If
                    ' liTransactionPayRetainer still holds its default of 0 at this point.
                    drDepart.Item("PayRetainer") = liTransactionPayRetainer
                    drDepart.Item("ClientID") = txtClientID.Text & ""
                    drDepart.Item("PayLastModifiedOn") = FormatDateTime(Now, DateFormat.ShortDate)
                    ' LastUpdated is stored as UTC converted from the server's local clock, and
                    ' PayLastModifiedOn as short-date text.
                    drDepart.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    drDepart.Item("PayAmt") = CDbl(gf_ConvertUSNumToGlobalDecimal(txtAmount.Text))
                    Try
                        If txtDescCM.Text <> "" Then
                            ' The description passes through CRTF2Text before it is stored. A
                            ' failure there leaves PayNotes unset and the save continues.
                            drDepart.Item("PayNotes") = CRTF2Text(txtDescCM.Text) & ""
                        End If
                    Catch ex As System.Exception

                    End Try

                    dSet.Tables("rsPayment").Rows.Add(drDepart)

                    ' The Payment row is written first. Only after it exists do the disbursements
                    ' get saved against lsTranPayID.
                    daApplyInvoice.Update(dSet, "rsPayment")

                    ''Transaction & TransactionDisbursement Table Entry 
                    Call Obj_DL_Payment.SaveTEAndELDisbursements(fdt_PayDetails, lsTranPayID.ToString)

                    Dim PayID As String = txtClientID.Text & ":" & txtProjectID.Text & ":" & txtAmount.Text

                    lsPayID = drDepart.Item("PayID")

                    sSQL = "SELECT * FROM TransactionTable "
                    ' Loads the project's invoice '0' transaction rows. The adapter and its
                    ' command builder are then used to insert the new transaction rows below.
                    sSQL = sSQL & "WHERE ProjectID = '" & Trim(txtProjectID.Text).Replace("'", "''") & "'" & " AND TransactionInvNum = '0';"
                    adpTrans = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
                    bRoomDeleted = New OleDb.OleDbCommandBuilder(adpTrans)
                    adpTrans.Fill(dsetTrans, "Transaction")
                    bdrRooms = New OleDbCommandBuilder(adp)
                    myCmd1 = New OleDbCommand

                    ' The flag is fixed at 0, so the Case 0 branch is the one that runs.
                    liTransactionPayRetainer = 0
                    Select Case liTransactionPayRetainer
                        Case -1
                            ''updating the credits in Transaction table for the first invoice
                            ''that shows in the 'Payments' grid
                            reviewed = 0
                            drDepart = dsetTrans.Tables("Transaction").NewRow
                            drDepart.Item("TransactionID") = lsKeyTransactionID
                            lsTransactionID = drDepart.Item("TransactionID")
                            drDepart.Item("TransactionDate") = FormatDateTime(Now, DateFormat.ShortDate)
                            If txtProjectID.Text = "" Then
                                drDepart.Item("ProjectID") = "{CLIENT RETAINER}"
                            Else
                                drDepart.Item("ProjectID") = txtProjectID.Text.Trim
                            End If

                            drDepart.Item("TransactionInvSendBillFlag") = "B"
                            drDepart.Item("TransactionInvNum") = "0"
                            drDepart.Item("PayID") = lsPayID
                            drDepart.Item("TransactionPayAmtApplied") = CDbl(gf_ConvertUSNumToGlobalDecimal(txtAmount.Text))
                            drDepart.Item("ClientID") = Trim(txtClientID.Text)
                            drDepart.Item("TransactionJointInv") = 0
                            drDepart.Item("TransactionManInv") = 0
                            drDepart.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            drDepart.Item("EmployeeID") = Session("gs_UserID")
                            drDepart.Item("IsDraft") = 0
                            dsetTrans.Tables("Transaction").Rows.Add(drDepart)
                            adpTrans.Update(dsetTrans, "Transaction")

                            ''updating Project
                            Dim credRetainer As Decimal = 0
                            With dsetTrans.Tables("Transaction")
                                For j = 0 To .Rows.Count - 1
                                    credRetainer += .Rows(j).Item("TransactionPayAmtApplied")
                                Next j
                            End With

                            sSQL = "SELECT * FROM Project WHERE ProjectID = '" & Trim(txtProjectID.Text).Replace("'", "''") & "';"
                            adp = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
                            bdrRooms = New OleDbCommandBuilder(adp)
                            Dim strProjectStatus As String

                            adp.Fill(dsRooms, "rsProject")
                            With dsRooms.Tables("rsProject")
                                strProjectStatus = "Active" 'default value
                                If (.Rows.Count > 0) Then
                                    .Rows(0).Item("ProjectConRetainer") = credRetainer
                                    strProjectStatus = .Rows(0).Item("ProjectStatus")
                                    sSQL = "UPDATE Project SET " & _
                                            "ProjectConRetainer=" & credRetainer & _
                                            " WHERE ProjectID = '" & .Rows(0).Item("ProjectID") & "';"
                                    myCmd1.CommandText = sSQL
                                    daApplyInvoice.UpdateCommand = myCmd1
                                End If
                            End With
                            sSQL = "SELECT * FROM Project WHERE ProjectIsPhase = -1 AND  ParentProjectID = '" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "';"
                            myCmd1.CommandText = sSQL
                            myCmd1.Connection = Session("cnGlobal")
                            adp.SelectCommand = myCmd1
                            adp.Fill(dsRooms, "PhaseProjectTable")
                            With dsRooms.Tables("PhaseProjectTable")
                                If .Rows.Count > 0 Then ''If any Phase Projects
                                    For j = 0 To .Rows.Count - 1
                                        Dim PhasePercent As String
                                        If IsDBNull(.Rows(j).Item("PhasePercent")) Then
                                            PhasePercent = CStr(0)
                                        Else
                                            PhasePercent = CStr(.Rows(j).Item("PhasePercent"))
                                        End If
                                        .Rows(j).Item("ProjectConRetainer") = Convert.ToDouble(credRetainer) * ((CDbl(PhasePercent)) / 100)
                                    Next
                                    adp.Update(dsRooms, "PhaseProjectTable")
                                End If 'If .Rows.Count > 0 Then
                            End With
                        Case 0
                            'updating the debits in Transaction table
                            'for the invoices in the 'Payments' grid
                            myCmd1.CommandType = CommandType.Text
                            myCmd1.Connection = Session("cnGlobal")
                            ' Each grid row with a nonzero applied amount gets a new
                            ' TransactionTable row tied to the memo's PayID. The row takes its
                            ' project, invoice number and invoice date from cells 2, 3 and 4, and
                            ' the applied amount from its text box.
                            For i = 0 To gridP.Items.Count - 1
                                If gf_ConvertUSNumToGlobalDecimal(CType(gridP.Items(i).FindControl("txtAmntApp"), TextBox).Text) <> 0 Then
                                    drDepart = dsetTrans.Tables("Transaction").NewRow
                                    drDepart.Item("TransactionID") = Guid.NewGuid
                                    lsTransactionID = drDepart.Item("TransactionID")
                                    drDepart.Item("TransactionDate") = FormatDateTime(Now, DateFormat.ShortDate)

                                    drDepart.Item("ProjectID") = gridP.Items.Item(i).Cells(2).Text
                                    drDepart.Item("TransactionInvSendBillFlag") = "B"
                                    drDepart.Item("TransactionInvNum") = gridP.Items.Item(i).Cells(3).Text

                                    drDepart.Item("PayID") = lsPayID

                                    drDepart.Item("TransactionPayAmtApplied") = iiif(CType(gridP.Items(i).FindControl("txtAmntApp"), TextBox).Text)
                                    drDepart.Item("TransactionPayLateFeeRecd") = 0
                                    drDepart.Item("TransactionJointInv") = 0
                                    drDepart.Item("TransactionManInv") = 0
                                    drDepart.Item("ClientID") = Trim(txtClientID.Text)

                                    drDepart.Item("InvoiceDate") = gridP.Items.Item(i).Cells(4).Text
                                    drDepart.Item("EmployeeID") = Session("gs_UserID")
                                    Try
                                        ' Reference numbers are copied from the highest value
                                        ' already stored on the same invoice. A failed lookup
                                        ' leaves them empty and the insert goes on.
                                        drDepart.Item("ReferenceNum") = gf_ExecuteQueryScalar("SELECT MAX(ReferenceNum) FROM TransactionTable WHERE TransactionInvNum = '" & gridP.Items.Item(i).Cells(3).Text.Trim & "';", HttpContext.Current.Session("cnGlobal"))
                                        drDepart.Item("RFNumber") = gf_ExecuteQueryScalar("SELECT MAX(RFNumber) FROM TransactionTable WHERE TransactionInvNum = '" & gridP.Items.Item(i).Cells(3).Text.Trim & "';", HttpContext.Current.Session("cnGlobal"))
                                    Catch ex As Exception

                                    End Try
                                    drDepart.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                                    ' Each Update call inserts only the row just added, because
                                    ' rows written by earlier calls are accepted and no longer
                                    ' pending.
                                    dsetTrans.Tables("Transaction").Rows.Add(drDepart)

                                    ''Update the Transaction table found in the DataSet

                                    adpTrans.Update(dsetTrans, "Transaction")
                                    ''locking the invoice(s) just creating to avoid deletion of
                                    ''Invoices to avoid data inconsistency
                                    sSQL = "UPDATE TransactionTable SET TransactionInvSendBillFlag = 'B' WHERE "
                                    ' Invoice lines not yet tied to any payment get the same 'B'
                                    ' flag as the new row.
                                    sSQL = sSQL & "(TransactionInvNum = '" & gridP.Items.Item(i).Cells(3).Text & "' AND "
                                    sSQL = sSQL & "PayID IS Null);"
                                    myCmd1.CommandText = sSQL
                                    myCmd1.ExecuteNonQuery()
                                End If
                            Next i

                    End Select ''Select Case liTransactionPayRetainer

                    If reviewed = -1 Then
                        If Me.ViewState("fbAllowPrint") = True Then
                        End If
                    End If
                End If

                ' The invoice list is rebuilt from the database, so invoices now fully paid drop
                ' out of it.
                fp_FillUnBoundCombos()
                fp_RetrievePaymentDetails()
                txtMemo.Text = ""
                txtReference.Text = ""
                txtDescCM.Text = ""
                ' The amount box shows 0 after a save instead of going blank.
                txtAmount.Text = 0

                If gf_ConvertUSNumToGlobalDecimal(txtAmount.Text) <> 0 Then
                    bdrRooms.Dispose()
                    myCmd1.Dispose()
                    bRoomDeleted.Dispose()
                    drDepart = Nothing
                    dsetTrans.Dispose()
                    adpTrans.Dispose()
                    daApplyInvoice.Dispose()
                    dSet.Dispose()
                End If
                Return True

            Catch ex As Exception
                ' Any exception returns False, and the caller shows an alert. Rows written before
                ' the failure are not removed by this method.
                Return False
            End Try

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Shows the success message when fp_AddNew returns True, otherwise an alert that the memo
    ''' could not be saved.
    ''' </summary>
    Private Sub fp_CreateNewCreditMemo()
        Try
            If Me.fp_AddNew() Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Payment recorded successfully!','MID'); </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Credit Memo could not be saved.'); </script>")
            End If
        Catch ex As System.Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Updates the memo selected in gridCmbCreditMemo. The date is always written. Memo, reference
    ''' and notes are added to the SET list only when their boxes are not empty, so an empty box
    ''' keeps the stored value. Without update rights the statement is built but not run, and a
    ''' message is shown instead. A result of 0 rows shows a failure alert.
    ''' </summary>
    Private Sub fp_UpdateData()
        Dim sPayID As String
        Dim sSQL As String

        Try
            If txtClientID.Text IsNot Nothing And gridCmbCreditMemo.SelectedItem IsNot Nothing Then
                sPayID = gridCmbCreditMemo.SelectedItem.Cells(2).Text
                ' MakeUSDATE gives the date text. SQL Server takes it as a quoted string, and the
                ' other provider wraps it in # delimiters.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sSQL = "UPDATE Payment SET PayDate='" & MakeUSDATE(Payment_DateControl.PDate, False) & "' "
                Else
                    sSQL = "UPDATE Payment SET PayDate=#" & MakeUSDATE(Payment_DateControl.PDate, False) & "# "
                End If
                If txtMemo.Text <> "" Then
                    sSQL = sSQL & ", PayMemo='" & txtMemo.Text.Replace("'", "''") & "' "
                End If

                If txtReference.Text <> "" Then
                    sSQL = sSQL & ", PayRef='" & txtReference.Text.Replace("'", "''") & "' "
                End If

                If txtDescCM.Text <> "" Then
                    sSQL = sSQL & ", PayNotes='" & CRTF2Text(txtDescCM.Text).Replace("'", "''") & "' "
                End If

                ' Here "JET" is tested by name and every other provider gets the quoted form. The
                ' other PayID filters on the page instead test for "SQL".
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = sSQL & "  WHERE payID={guid {" & sPayID.ToString & "}};"
                Else
                    sSQL = sSQL & "  WHERE payID='{" & sPayID.ToString() & "}';"
                End If

                If Me.ViewState("fbAllowUpdate") = True Then
                    If ff_GenericNonQueryExecute(sSQL) = 0 Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Credit Memo could not be updated.'); </script>")
                    End If
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Cannot update credit memo! , please check your security settings.'); </script>")
                End If
            End If

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs one SQL statement on the session connection and returns the affected row count. An
    ''' empty statement returns 0 at once, and an exception is swallowed, leaving the default result
    ''' of 0. The caller therefore cannot tell no match from a failure.
    ''' </summary>
    Function ff_GenericNonQueryExecute(ByVal pSQL As String) As Integer
        Dim lobj_OleDbCommand As OleDbCommand = Nothing

        If pSQL = String.Empty Then
            ff_GenericNonQueryExecute = 0
            Exit Function
        End If

        Try
        Catch ex As System.Exception
            ff_GenericNonQueryExecute = 0
            Exit Function
        End Try

        Try
            lobj_OleDbCommand = New OleDbCommand
            With lobj_OleDbCommand
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
                .CommandText = pSQL
            End With
            Return lobj_OleDbCommand.ExecuteNonQuery()
        Catch ex As System.Exception


        Finally
            lobj_OleDbCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the target URL for a row link. An invoice number opens the disbursement page with the
    ''' invoice and project in the query string, and a blank one opens the Payment page.
    ''' </summary>
    Protected Function GetPostBackUrl(ByVal pInvNum As String, ByVal pProject As String)
        If pInvNum <> "" Then
            Return String.Format("~/Payments/PaymentDisbursement.aspx?pInvNum={0}&pProjectId={1}", pInvNum, pProject)
        End If
        Return "~/Payments/Payment.aspx"
    End Function

    ''' <summary>
    ''' The checks run in order and stop at the first failure. In entry mode both client and project
    ''' are required, and in browse mode only the client. A date on or before the closing date is
    ''' refused. Browse mode then updates the selected memo. Entry mode with add-new rights needs an
    ''' amount, fbSave True from auto-apply, and a row total equal to the credit.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        If Me.ViewState("fbInNewMode") = True AndAlso (txtClientID.Text.Trim = "" Or txtProjectID.Text.Trim = "") Then
            txtClientID.Focus()
            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Cannot Save! Either ClientID or ProjectID left blank.'); </script>")
        ElseIf txtClientID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Cannot Save! Either ClientID or ProjectID left blank.'); </script>")
        ElseIf Me.Payment_DateControl.PDate.ToString() <> "" AndAlso Session("gs_ClosingDate").ToString <> "" AndAlso Me.Payment_DateControl.PDate <= CDate(Session("gs_ClosingDate")) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Credit Memo date cannot be older than the closing date.'); </script>")
        ElseIf Me.ViewState("fbInNewMode") = False Then
            fp_UpdateData()
        ElseIf Me.ViewState("fbAllowAddNew") = True And Me.ViewState("fbInNewMode") = True Then

            If txtAmount.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Please enter payment amount to be applied.'); </script>")
            Else
                If Not Me.Payment_DateControl.PDate.ToString() Is Nothing Then
                    ' Example: a credit of 1,000 applied as 600 and 400 saves. Applied as 600 and
                    ' 300, the sums differ and the user is asked to apply the amount.
                    If Me.ViewState("fbSave") = True And ff_calTotalAmt() = gf_ConvertUSNumToGlobalDecimal(txtAmount.Text) Then   'it will check the autoapply button
                        txtAmount.Focus()

                        fp_CreateNewCreditMemo()
                        ' Unchecking after a save means the next memo needs a fresh auto-apply.
                        chkAutoApply.Checked = False
                    Else
                        Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Please apply payment amount to invoices.'); </script>")
                    End If

                End If
            End If
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Cannot create new credit memo! , please check your security settings.'); </script>")
        End If
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        Call cmdCancel()
    End Sub

    ''' <summary>
    ''' Loads the selected memo into the form. Cell 2 holds PayID, 3 the date, 4 the amount, 5 the
    ''' reference and 6 the memo. Notes are read from Payment separately, and the retainer amount
    ''' applied for the client and memo is placed in lblJsRtn. The delete/void buttons get client
    ''' scripts that match the memo's date, and the applied-to grid is refilled.
    ''' </summary>
    Protected Sub gridCmbCreditMemo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridCmbCreditMemo.SelectedIndexChanged
        Try

            ' The amount is rounded to two places, converted to a number by iiif and formatted
            ' back to plain text.
            txtAmount.Text = Format(iiif(FormatCurrency(gridCmbCreditMemo.SelectedItem.Cells(4).Text, 2)), "")
            Payment_DateControl.PDate = gridCmbCreditMemo.SelectedItem.Cells(3).Text
            ' Empty DataGrid cells render as "&nbsp;", which is stripped so an empty memo or
            ' reference shows as blank.
            txtMemo.Text = iiifStr(gridCmbCreditMemo.SelectedItem.Cells(6).Text.Replace("&nbsp;", ""))
            txtReference.Text = iiifStr(gridCmbCreditMemo.SelectedItem.Cells(5).Text.Replace("&nbsp;", ""))
            txtShowCreditDate.Text = gridCmbCreditMemo.SelectedItem.Cells(3).Text
            Dim sSQL As String = "SELECT PayNotes FROM Payment WHERE "

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = sSQL & "PayID = '{" & gridCmbCreditMemo.SelectedItem.Cells(2).Text & "}';"
            Else
                sSQL = sSQL & "PayID = {guid {" & gridCmbCreditMemo.SelectedItem.Cells(2).Text & "}};"
            End If

            txtDescCM.Text = CRTF2Text(gf_ExecuteQueryScalar(sSQL, Session("cnGlobal")))


            ' This data object is built from Session("gs_ConnectString") rather than the cnGlobal
            ' connection used elsewhere on the page.
            Obj_DL_Payment = New DL_Payments(Session("gs_ConnectString"), False)
            Obj_DL_Payment.ViewBy = BQWS_ViewBY.Client
            Obj_DL_Payment.ClientID = txtClientID.Text
            Obj_DL_Payment.PreviousPayId = gridCmbCreditMemo.SelectedItem.Cells(2).Text
            Obj_DL_Payment.ProjectID = txtProjectID.Text.Trim()
            lblJsRtn.Value = Obj_DL_Payment.GetRetainerPaymentApplied()

            ' A memo dated on or before the closing date gets scripts that alert and return false,
            ' which cancels the postback. The wording matches the current Delete or Void label.
            If CDate(gridCmbCreditMemo.SelectedItem.Cells(3).Text) <= Session("gs_ClosingDate") Then
                btnDelete.Attributes.Remove("onclick")
                lnkDelete.Attributes.Remove("onclick")


                If lnkDelete.Text = "Void" Then
                    btnDelete.Attributes.Add("onclick", "javascript:alert('Credit Payments with date prior to the closing date cannot be made Void.');return false;")
                    lnkDelete.Attributes.Add("onclick", "javascript:alert('Credit Payments with date prior to the closing date cannot be made Void.');return false;")
                Else
                    btnDelete.Attributes.Add("onclick", "javascript:alert('Credit Payments with date prior to the closing date cannot be deleted.');return false;")
                    lnkDelete.Attributes.Add("onclick", "javascript:alert('Credit Payments with date prior to the closing date cannot be deleted.');return false;")
                End If
            Else
                ' Later memos call DeletePaymentCM, with false in void mode and true in delete
                ' mode. The button posts back only when that script returns true.
                If lnkDelete.Text = "Void" Then
                    btnDelete.Attributes.Add("onclick", "javascript:return DeletePaymentCM(false)")
                    lnkDelete.Attributes.Add("onclick", "javascript:return DeletePaymentCM(false)")
                Else
                    btnDelete.Attributes.Add("onclick", "javascript:return DeletePaymentCM(true)")
                    lnkDelete.Attributes.Add("onclick", "javascript:return DeletePaymentCM(true)")
                End If
            End If

            fp_FillGridAppliedTo()
            DivPrevPaymnt.Style("visibility") = "hidden"
            DivPrevPaymnt.Style("display") = "none"

        Catch ex As System.Exception
        End Try
    End Sub

    Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
        Call fp_newCreditPayment()
    End Sub

    ''' <summary>
    ''' The link buttons forward to the image-button handlers with Nothing arguments. Those handlers
    ''' do not read sender or e, so Nothing is enough.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Call btnNew_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Paging is ignored when no memo is selected. Otherwise the same view option is rebuilt at the
    ''' new page.
    ''' </summary>
    Protected Sub grdAppliedTo_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdAppliedTo.PageIndexChanged
        If gridCmbCreditMemo.SelectedItem Is Nothing Then Exit Sub
        fp_FillGridAppliedTo(Me.ViewState("nOption"), e.NewPageIndex)
    End Sub

    ''' <summary>
    ''' Sorting keeps the current page and view option and passes the clicked expression to
    ''' fp_HandleGridSort.
    ''' </summary>
    Protected Sub grdAppliedTo_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdAppliedTo.SortCommand
        fp_FillGridAppliedTo(Me.ViewState("nOption"), grdAppliedTo.CurrentPageIndex, False, e.SortExpression)
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call btnSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Voids the selected memo. It needs a selection, a memo not already marked void in cell 7, and
    ''' a date after the closing date. The memo's transaction and payment rows are first copied to
    ''' the archive tables. Only when that copy succeeds are the live rows deleted, and all lists
    ''' are refreshed with the selection cleared.
    ''' </summary>
    Private Sub cmdVoid_Click()
        Dim PayID As String
        Try
            If Me.gridCmbCreditMemo.SelectedIndex = -1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Please select the payment you would like to Void from the Previous Payments list.'); </script>")
                Exit Sub
            End If

            If Me.gridCmbCreditMemo.SelectedItem.Cells(7).Text = "1" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Payement already Void'); </script>")
                Exit Sub
            End If
            If gridCmbCreditMemo.SelectedItem IsNot Nothing Then
                PayID = txtClientID.Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(3).Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(4).Text & ""
            End If

            If gridCmbCreditMemo.SelectedItem Is Nothing Then
                Exit Sub
            End If

            If Me.Payment_DateControl.PDate.ToString() <> "" And Session("gs_ClosingDate").ToString <> "" Then
                If Me.Payment_DateControl.PDate <= CDate(Session("gs_ClosingDate")) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Credit Memo with date prior to the closing date cannot be deleted.'); </script>")
                    Exit Sub
                End If
            End If
            ' The flag is set True here and read below to decide whether the delete and refresh
            ' run.
            Me.ViewState("fb_deleteRetPay") = True

            If Me.fp_deleteRetainerPayment(True) = True Then

            End If

            ' Archiving comes before deletion, so a failed copy stops the void with nothing
            ' deleted.
            If Not Me.ff_CopyPayment() Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Credit Memo could not be voided.'); </script>")
                Exit Sub
            End If

            If Me.ViewState("fb_deleteRetPay") = True Then
                fp_VoidPayment()
                fp_FillUnBoundCombos()
                fp_RetrievePaymentDetails()
                ' Option 2 empties the applied-to grid. fp_FillCreditMemo then relists the memos
                ' and selects the first, and SelectedIndex is cleared afterwards.
                fp_FillGridAppliedTo(2)
                fp_FillCreditMemo()
                gridCmbCreditMemo.SelectedIndex = -1
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Payment row and then every TransactionTable row carrying the selected PayID,
    ''' through one command on the session connection. In the SQL Server branch the PayID is
    ''' compared without braces.
    ''' </summary>
    Private Sub fp_VoidPayment()
        Dim sSQL, ls_PayID As String
        'Deleting data from the corresponding table
        Dim cmdToExecute As New OleDbCommand
        ls_PayID = gridCmbCreditMemo.SelectedItem.Cells(2).Text
        sSQL = "DELETE FROM Payment "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSQL = sSQL & "WHERE Payment.PayID ='" & ls_PayID.ToString & "';"
        Else
            sSQL = sSQL & "WHERE Payment.PayID ={guid {" & ls_PayID.ToString & "}};"
        End If

        With cmdToExecute
            .Connection = Session("cnGlobal")
            .CommandType = CommandType.Text
            .CommandText = sSQL
            .ExecuteNonQuery()
        End With

        sSQL = "DELETE FROM TransactionTable "
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSQL = sSQL & "WHERE TransactionTable.PayID ='" & ls_PayID.ToString & "';"
        Else
            sSQL = sSQL & "WHERE TransactionTable.PayID ={guid {" & ls_PayID.ToString & "}};"
        End If
        cmdToExecute.CommandText = sSQL
        cmdToExecute.ExecuteNonQuery()
        cmdToExecute.Dispose()
        On Error Resume Next
    End Sub
    ''' <summary>
    ''' Copies the selected memo's TransactionTable rows and then its Payment row into DataSet
    ''' tables named after the archive tables. It writes them through adapters whose command
    ''' builders target TransactionArchive and PaymentArchive. It returns True after both writes and
    ''' False on any exception.
    ''' </summary>
    Private Function ff_CopyPayment() As Boolean
        Dim PayID As String
        Try
            Dim O_DA As OleDb.OleDbDataAdapter
            Dim O_DAArchive As OleDb.OleDbDataAdapter
            Dim As_DSet As DataSet
            Dim OldDBC As OleDb.OleDbCommandBuilder
            Dim i As Integer
            Dim sSQL As String
            Dim ao_items As Object()

            PayID = gridCmbCreditMemo.SelectedItem.Cells(2).Text

            'Copy data to corresponding tables
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = "SELECT * FROM TransactionTable WHERE TransactionTable.PayID ='" & PayID.ToString & "';"
            Else
                sSQL = "SELECT * FROM TransactionTable WHERE TransactionTable.PayID ={guid {" & PayID.ToString & "}};"
            End If
            As_DSet = New DataSet
            O_DA = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            O_DA.Fill(As_DSet, "TransactionTable")


            sSQL = "SELECT * FROM TransactionArchive WHERE 1=2"
            O_DAArchive = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            OldDBC = New OleDbCommandBuilder(O_DAArchive)
            O_DA.Fill(As_DSet, "TransactionArchive")
            For i = 0 To As_DSet.Tables("TransactionTable").Rows.Count - 1
                ' Rows are copied by ItemArray, which is positional, so values land in the archive
                ' columns by column order rather than by name.
                ao_items = As_DSet.Tables("TransactionTable").Rows(i).ItemArray
                As_DSet.Tables("TransactionArchive").Rows.Add(ao_items)
            Next
            O_DAArchive.Update(As_DSet, "TransactionArchive")

            ' Clear removes the rows of every table but keeps the tables, so the payment phase
            ' starts from empty tables in the same DataSet.
            As_DSet.Clear()
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = "SELECT * FROM Payment WHERE Payment.PayID ='" & PayID.ToString & "';"
            Else
                sSQL = "SELECT * FROM Payment WHERE Payment.PayID ={guid {" & PayID.ToString & "}};"
            End If
            O_DA = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            O_DA.Fill(As_DSet, "Payment")
            sSQL = "SELECT * FROM PaymentArchive WHERE 1=2"
            O_DAArchive = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            OldDBC = New OleDbCommandBuilder(O_DAArchive)
            O_DA.Fill(As_DSet, "PaymentArchive")
            For i = 0 To As_DSet.Tables("Payment").Rows.Count - 1
                ao_items = As_DSet.Tables("Payment").Rows(i).ItemArray
                As_DSet.Tables("PaymentArchive").Rows.Add(ao_items)
            Next
            O_DAArchive.Update(As_DSet, "PaymentArchive")
            Return True
        Catch ex As System.Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Runs a scalar query for the amount applied on invoice '0' transaction rows of the client in
    ''' txtClientID and the selected PayID. The command is disposed whether or not the query fails.
    ''' </summary>
    Private Function fp_deleteRetainerPayment(Optional ByVal lb_Void As Boolean = False) As Boolean
        Dim gRS As OleDb.OleDbCommand = Nothing
        Dim PayID As String = gridCmbCreditMemo.SelectedItem.Cells(2).Text
        Try
            Dim PaymentSQL As String
            Dim fdbl_ConRet As Double
            Dim projectID As String

            projectID = txtClientID.Text.Trim
            PaymentSQL = "SELECT (TransactionTable.TransactionPayAmtApplied) FROM TransactionTable, Payment WHERE (TransactionTable.ClientID='" & projectID.Replace("'", "''") & "' And TransactionTable.PayID= '" & PayID.ToString & "' And TransactionTable.TransactionInvNum='0');"
            If PaymentSQL IsNot Nothing Then
                gRS = New OleDbCommand(PaymentSQL, Session("cnGlobal"))
                fdbl_ConRet = gRS.ExecuteScalar
            End If
        Catch ex As System.Exception
        Finally
            If gRS IsNot Nothing Then
                gRS.Dispose()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Deletes the selected memo outright: the Payment row, its TransactionTable rows, and then its
    ''' disbursements through DeletePaymentDisbursement. It returns True when all three calls
    ''' complete and False on any exception.
    ''' </summary>
    Private Function fp_DeletePayment() As Boolean
        Dim sSQL, ls_PayID As String
        Dim cmdTemp As OleDbCommand
        Dim PayID As Object
        Try
            'Deleting data from the corresponding tables
            cmdTemp = New OleDbCommand
            ls_PayID = gridCmbCreditMemo.SelectedItem.Cells(2).Text

            'Table Payment
            cmdTemp.Connection = Session("cnGlobal")

            sSQL = "DELETE FROM Payment "
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = sSQL & "WHERE Payment.PayID ='{" & ls_PayID.ToString & "}';"
            Else
                sSQL = sSQL & "WHERE Payment.PayID ={guid {" & ls_PayID.ToString & "}};"
            End If


            cmdTemp.CommandText = sSQL
            cmdTemp.ExecuteNonQuery()


            sSQL = "DELETE FROM TransactionTable "
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSQL = sSQL & "WHERE TransactionTable.PayID ='{" & ls_PayID.ToString & "}';"
            Else
                sSQL = sSQL & "WHERE TransactionTable.PayID ={guid {" & ls_PayID.ToString & "}};"
            End If

            cmdTemp.CommandText = sSQL
            cmdTemp.ExecuteNonQuery()


            ''Transaction & TransactionDisbursement Table Delete
            PayID = ls_PayID
            Call Obj_DL_Payment.DeletePaymentDisbursement(ls_PayID)

            Dim nPayID As String
            nPayID = txtClientID.Text & ":" & txtAmount.Text

            cmdTemp.Dispose()
            Return True
        Catch ex As Exception
            Return False
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Chooses the action from the link text set in Page_Load. "Delete" removes the memo and "Void"
    ''' archives it first.
    ''' </summary>
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDelete.Click
        If lnkDelete.Text = "Delete" Then
            Call cmdDelete_Click()
        ElseIf lnkDelete.Text = "Void" Then
            Call cmdVoid_Click()
        End If


    End Sub

    ''' <summary>
    ''' Deletes the selected memo. A missing selection is alerted. An empty applied-to grid makes it
    ''' return without a message. A date on or before the closing date is refused.
    ''' </summary>
    Private Sub cmdDelete_Click()
        Dim PayID As String

        Try
            If Me.gridCmbCreditMemo.SelectedIndex = -1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('You must select a specific Credit Memo Payment before deleting.'); </script>")
                Exit Sub
            Else
                If grdAppliedTo.Items.Count = 0 Then
                    Exit Sub
                End If
                If gridCmbCreditMemo.SelectedItem IsNot Nothing Then
                    PayID = txtClientID.Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(3).Text & ":" & gridCmbCreditMemo.SelectedItem.Cells(4).Text & ""
                End If

            End If

            If Me.Payment_DateControl.PDate.ToString() <> "" And Session("gs_ClosingDate").ToString <> "" Then
                If Me.Payment_DateControl.PDate <= CDate(Session("gs_ClosingDate")) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language=Javascript> alert('Credit Memo with date prior to the closing date cannot be deleted.'); </script>")
                    Exit Sub
                End If
            End If

            If Me.fp_DeletePayment() = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Payment deleted successfully!','MID'); </script>")
            End If
            ' Option 0 empties the applied-to grid. fp_FillCreditMemo then selects the first
            ' remaining memo, and its handler refills the grid with option 1.
            fp_FillGridAppliedTo(0)
            fp_FillCreditMemo()

        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers. For a memo marked void in delete mode, this confirm
    ''' script replaces the onclick set by the selection handler.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If gridCmbCreditMemo.SelectedIndex <> -1 Then
            Try
                If gridCmbCreditMemo.SelectedItem.Cells(7).Text = "1" And lnkDelete.Text = "Delete" Then
                    btnDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure to delete a void Credit Payment');")
                    lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure to delete a void Credit Payment');")
                ElseIf gridCmbCreditMemo.SelectedItem.Cells(7).Text = "1" And lnkDelete.Text = "Void" Then

                End If
            Catch ex As System.Exception
            End Try

        End If
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Call btnCancel_Click(Nothing, Nothing)
    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        If gridP.Visible = True Then
            fp_RetrievePaymentDetails()
        Else
            If gridCmbCreditMemo.SelectedIndex = -1 Then Exit Sub
            If gridCmbCreditMemo.SelectedItem Is Nothing Then Exit Sub
            fp_FillGridAppliedTo(Me.ViewState("nOption"))
        End If
    End Sub

    ''' <summary>
    ''' Disposes the page object and registers a startup script that calls LogoutNavigator in the
    ''' browser.
    ''' </summary>
    Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Me.Page.Dispose()
        Page.ClientScript.RegisterStartupScript(GetType(CreditMemo), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Me.Page.Dispose()
        Page.ClientScript.RegisterStartupScript(GetType(CreditMemo), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' With no memos listed, or none selected, the user is told how to pick one. Otherwise the
    ''' selected memo's PayID from cell 2 is sent to the report.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        Dim sAlertMessage As String
        sAlertMessage = "To print an existing Credit Memo, click the Cancel button and"
        sAlertMessage = sAlertMessage & "\n then select the Credit Memo from the list."

        If gridCmbCreditMemo.Items.Count = 0 Then
            gridCmbCreditMemo.SelectedIndex = -1
            Alert.Show(sAlertMessage, "alert")
        Else
            Try
                If Me.gridCmbCreditMemo.SelectedIndex <> -1 And Me.gridCmbCreditMemo.SelectedItem IsNot Nothing Then
                    If gridCmbCreditMemo.SelectedItem.Cells(2).Text.ToString <> "" Then
                        fp_PrintCreditMemo(gridCmbCreditMemo.SelectedItem.Cells(2).Text.ToString)
                    End If
                Else
                    Alert.Show(sAlertMessage, "alert")
                End If
            Catch ex As System.Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prints one memo through the "Credit Memo with pay desc" report. A blank PayID shows an alert
    ''' instead.
    ''' </summary>
    Private Sub fp_PrintCreditMemo(ByVal ls_PayID As String)

        If IsNothing(ls_PayID) And ls_PayID = "" Then
            Exit Sub
        End If

        If ls_PayID = "" Then
            Alert.Show("Payment must be of type Credit!", "alert")
            Exit Sub
        End If


        Dim lsSelForm As String
        Dim lsSelection As String = ""

        Dim ls_Report As String
        ls_Report = "Credit Memo with pay desc"
        If ls_Report = "" Then
            Exit Sub
        End If

        ' The selection formula limits the report to transaction rows of this PayID, written
        ' upper-case in braces. It reaches gp_OpenReport through Session("ls_SelFormula").
        lsSelForm = "{TransactionTable.PayID} = '{" & UCase(ls_PayID) & "}'"
        Session("ls_SelFormula") = lsSelForm

        Call gp_OpenReport(ls_Report, Session, Page, True, False)
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Call btnPrint_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Requires update rights. Opens the Payment page in a new window, passing the project, client
    ''' and amount from this form. Each value is URL-encoded for the query string and then
    ''' JavaScript-encoded because the URL sits inside a quoted script string.
    ''' </summary>
    Protected Sub cmdPayment_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPayment.Click
        If Not CBool(Me.ViewState("fbAllowUpdate")) Then
            Exit Sub
        End If

        Page.ClientScript.RegisterClientScriptBlock(GetType(CreditMemo), "Alert Message", "<script language='javascript'>var Nwnd= window.open('../Payments/Payment.aspx?PaymentcalledFrom=CreditMemo&pProjectID=" + HttpUtility.JavaScriptStringEncode(Server.UrlEncode(txtProjectID.Text.Trim)) + "&pClientID=" + HttpUtility.JavaScriptStringEncode(Server.UrlEncode(txtClientID.Text.Trim)) + "&pPayAmount=" + HttpUtility.JavaScriptStringEncode(Server.UrlEncode(txtAmount.Text)) + "','Payment','status=0,top=200,left=50,toolbar=0,width=930,height=800,scrollbars=1,resizable=1');Nwnd.focus();</script>")
    End Sub

    Protected Sub lnkPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPayment.Click
        Call cmdPayment_Click(Nothing, Nothing)
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Call btnDelete_Click(Nothing, Nothing)
    End Sub


End Class
End Namespace
