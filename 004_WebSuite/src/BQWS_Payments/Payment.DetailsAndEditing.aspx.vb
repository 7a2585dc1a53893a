' Reloads a payments screen from what the user types: changes in the client/invoice box and the
' project box set filters on Obj_BL_Payment and reload the apply-payments grid and the
' previous-payments grid according to the ddViewBy mode. Refresh handlers and RefreshGridP reload
' the grids and hide the previous-payment panel, and fp_GetDetails builds detail rows for a
' checked invoice line. DeletePayment voids or deletes the payment held in Session("PrevPayID").
' In edit mode it first snapshots that payment and its transactions into ViewState through
' fp_CopyEditPayment, so that fp_SaveEditPayment can insert them again later. The session holds
' the connection, user ID, security string and client filters that these methods share.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Data.OleDb
Imports System.IO

Namespace BQWS_Payments
Partial Public Class Payment
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The box holds an invoice number, client ID or reference number depending on ddViewBy. In
    ''' every mode the text is looked up as a ClientID and the ProjectID found is kept in ViewState,
    ''' and single quotes are doubled, so O'Neil becomes O''Neil inside the SQL literal.
    ''' </summary>
    Protected Sub txtInv_ClientID_TextChanged(sender As Object, e As System.EventArgs) Handles txtInv_ClientID.TextChanged
        Me.ViewState("ProjectID") = gf_ExecuteQueryScalar("Select ProjectID from Project where ClientID='" + Replace(txtInv_ClientID.Text.Trim, "'", "''") + "'", Session("cnGlobal"))
        grdApplyPayments.Visible = True

        If (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Invoice) Then
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            GridPLoad(BQENUMS.BQWS_ViewBY.Invoice)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Invoice)
            ' Clearing txtProjectID and the session client key before loading means a project
            ' filter from an earlier search does not carry over into the new invoice load.
            txtProjectID.Text = ""
            Session("Projects_ClientForInvoiceMode") = Nothing

            If txtInv_ClientID.Text.Trim <> "" Then
                'Check the TransactionJointInv flag
                Dim sSQL As String = "SELECT TransactionJointInv FROM TransactionTable WHERE (TransactionInvNum='" + Replace(txtInv_ClientID.Text.Trim, "'", "''") + "');"
                ' When the invoice's TransactionJointInv is anything other than "-1" and the grid
                ' has rows, the first row's cell 3 is copied into txtProjectID. The project
                ' handler is then run directly, which in Invoice mode reloads both grids for that
                ' project's client.
                If (gf_ExecuteQueryScalar(sSQL, Session("cnGlobal")) <> "-1") And grdApplyPayments.Items.Count > 0 Then
                    'Get the Reference Num of the first row in the grid and populate the search textbox (before the grid was filtered based on the invoice pressumably)
                    txtProjectID.Text = grdApplyPayments.Items(0).Cells(3).Text
                    ' Passing Nothing is enough here because txtProjectID_TextChanged reads
                    ' neither sender nor e.
                    Call txtProjectID_TextChanged(Nothing, Nothing)
                End If
            End If

            ' Focus goes to whichever of the date control's month and day dropdowns comes first in
            ' tab order; when the two TabIndex values are equal, the day dropdown wins.
            If CType(Payment_DateControl.FindControl("ddMonth2"), DropDownList).TabIndex < CType(Payment_DateControl.FindControl("ddDay2"), DropDownList).TabIndex Then
                Payment_DateControl.FindControl("ddMonth2").Focus()
            Else
                Payment_DateControl.FindControl("ddDay2").Focus()
            End If

        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Client) Then
            txtProjectID.Text = ""

            ' The same business object is configured twice. GetClients runs with the client-active
            ' filter, and only then is ShowActiveOnly overwritten with the project-active filter
            ' for GetProjects, so these steps must stay in this order.
            Obj_BL_Payment.ShowActiveOnly = chkShowActiveClientOnly.Checked()
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            Session("PayClients") = Obj_BL_Payment.GetClients()

            Obj_BL_Payment.ClientID = txtInv_ClientID.Text
            Obj_BL_Payment.RetrieveClientProjects = True

            Obj_BL_Payment.ShowActiveOnly = chkShowActiveProjectIDonly.Checked
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            ' A "0" at index 4 of PaymentSecurity limits GetProjects to the employee's own
            ' projects. Otherwise RetrieveEmployeeProjectsOnly is not touched and keeps whatever
            ' value the object already had.
            If CStr(Session("PaymentSecurity")).Substring(4, 1) = "0" Then
                'PROJECT ASSIGNMENT Embeded here to always return projects 
                Obj_BL_Payment.RetrieveEmployeeProjectsOnly = True
                Session("PayProjects") = Obj_BL_Payment.GetProjects()
            Else
                'PROJECT ASSIGNMENT Embeded here to always return projects
                Session("PayProjects") = Obj_BL_Payment.GetProjects()
            End If

            GridPLoad(BQENUMS.BQWS_ViewBY.Client)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client)
            txtProjectID.Focus()

        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.ReferenceNum) Then
            ' ReferenceNum mode follows Invoice mode step for step, except that its session client
            ' key and the column searched are different.
            Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper
            Obj_BL_Payment.SkipEmployeeControl = Session("giPayment_SkipEmployeeControl")
            GridPLoad(BQENUMS.BQWS_ViewBY.ReferenceNum)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.ReferenceNum)
            txtProjectID.Text = ""
            Session("Projects_ClientForReferenceMode") = Nothing

            If txtInv_ClientID.Text.Trim <> "" Then
                Dim sSQL As String
                'Check the TransactionJointInv flag
                If Not IsNothing(Me.ViewState("lsReferenceField")) AndAlso Me.ViewState("lsReferenceField") <> "" Then
                    sSQL = "SELECT TransactionJointInv FROM TransactionTable WHERE (" & Me.ViewState("lsReferenceField") & "='" & Replace(txtInv_ClientID.Text.Trim, "'", "''") & "');"
                Else
                    sSQL = "SELECT TransactionJointInv FROM TransactionTable WHERE (ReferenceNum='" + Replace(txtInv_ClientID.Text.Trim, "'", "''") + "');"
                End If

                If (gf_ExecuteQueryScalar(sSQL, Session("cnGlobal")) <> "-1") And grdApplyPayments.Items.Count > 0 Then
                    'Get the Reference Num of the first row in the grid and populate the search textbox (before the grid was filtered based on the invoice pressumably)
                    txtProjectID.Text = grdApplyPayments.Items(0).Cells(3).Text
                    Call txtProjectID_TextChanged(Nothing, Nothing)
                End If
            End If

            If CType(Payment_DateControl.FindControl("ddMonth2"), DropDownList).TabIndex < CType(Payment_DateControl.FindControl("ddDay2"), DropDownList).TabIndex Then
                Payment_DateControl.FindControl("ddMonth2").Focus()
            Else
                Payment_DateControl.FindControl("ddDay2").Focus()
            End If

        End If

        ' Runs in every mode, so an earlier previous-payment selection is never left showing
        ' against a new search.
        txtPreviousPayment.Text = String.Empty
    End Sub

    ''' <summary>
    ''' ddViewBy decides only whether the project's client is resolved and stored first. Both grids
    ''' are always reloaded in Invoice mode, whatever ddViewBy shows.
    ''' </summary>
    Public Sub fp_CallInvoiceMode()

        grdApplyPayments.Visible = True

        If (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Invoice) Then
            Obj_BL_Payment.ProjectID = txtProjectID.Text
            Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient
            ' This key is cleared again whenever a new invoice number is typed in
            ' txtInv_ClientID_TextChanged.
            Session("Projects_ClientForInvoiceMode") = Obj_BL_Payment.ClientID
        End If

        GridPLoad(BQENUMS.BQWS_ViewBY.Invoice)
        GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Invoice)
        txtPreviousPayment.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Client and Project modes fill the client from the project and then fall through to a
    ''' Project-mode load at the end. Invoice and ReferenceNum modes load their own grid and exit
    ''' early, skipping the focus step.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(sender As Object, e As System.EventArgs) Handles txtProjectID.TextChanged
        grdApplyPayments.Visible = True

        If (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Client) Then
            ' With a blank project in Client mode, the typed client is kept and ProjectID becomes
            ' empty. If the client box is also empty, the handler exits and leaves both grids as
            ' they were.
            If txtProjectID.Text.Trim <> String.Empty Then
                Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                txtInv_ClientID.Text = Obj_BL_Payment.GetProjectClient
            End If
            Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim
            Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim

            If txtInv_ClientID.Text = String.Empty Then
                Exit Sub
            End If

        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Project) Then
            Obj_BL_Payment.ProjectID = txtProjectID.Text
            txtInv_ClientID.Text = Obj_BL_Payment.GetProjectClient
            ' A project with no client leaves Obj_BL_Payment.ClientID at its previous value.
            If txtInv_ClientID.Text <> String.Empty Then
                Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim
            End If
        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Invoice) Then
            Obj_BL_Payment.ProjectID = txtProjectID.Text
            Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient
            Session("Projects_ClientForInvoiceMode") = Obj_BL_Payment.ClientID
            GridPLoad(BQENUMS.BQWS_ViewBY.Invoice)
            ' The previous-payments grid is loaded by Project even though the apply grid uses
            ' Invoice mode; the ReferenceNum branch below does the same.
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            txtPreviousPayment.Text = String.Empty
            Exit Sub

        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.ReferenceNum) Then
            Obj_BL_Payment.ProjectID = txtProjectID.Text
            Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient
            Session("Projects_ClientForReferenceMode") = Obj_BL_Payment.ClientID
            GridPLoad(BQENUMS.BQWS_ViewBY.ReferenceNum)
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            txtPreviousPayment.Text = String.Empty
            Exit Sub

        End If

        ' Both Client and Project modes reach this point, so in Client mode the grids are also
        ' loaded by Project, narrowed to the project chosen.
        GridPLoad(BQENUMS.BQWS_ViewBY.Project)
        GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
        txtPreviousPayment.Text = String.Empty

        If CType(Payment_DateControl.FindControl("ddMonth2"), DropDownList).TabIndex < CType(Payment_DateControl.FindControl("ddDay2"), DropDownList).TabIndex Then
            Payment_DateControl.FindControl("ddMonth2").Focus()
        Else
            Payment_DateControl.FindControl("ddDay2").Focus()
        End If

    End Sub

    ''' <summary>
    ''' The image button and the link share one refresh path, so both always behave the same.
    ''' </summary>
    Protected Sub cmdRefresh_Click(sender As Object, e As ImageClickEventArgs) Handles cmdRefresh.Click
        fp_RefreshAll()
    End Sub

    Protected Sub lnkRefresh_Click(sender As Object, e As EventArgs) Handles lnkRefresh.Click
        fp_RefreshAll()
    End Sub

    Private Sub fp_RefreshAll()

        ' The previous-payments grid is reloaded only in Client or Project mode and only when one
        ' of the boxes has text. RefreshGridP always runs, which reloads the apply grid and hides
        ' the previous-payment panel.
        If (txtInv_ClientID.Text.Trim <> "") Or (txtProjectID.Text.Trim <> "") Then
            If (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Client) Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client)
            ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Project) Then
                GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
            End If
        End If
        RefreshGridP()
    End Sub

    ''' <summary>
    ''' Returns at once when character 2 of PaymentSecurity is "0" or there is one paid user.
    ''' txtAmount.Enabled separates applying a new payment (enabled) from viewing a previous one
    ''' (disabled). Any exception, such as a non-numeric cell, is shown as an alert and leaves the details
    ''' unchanged.
    ''' </summary>
    Private Sub fp_GetDetails(ByVal e As DataGridCommandEventArgs)

        If (CStr(Session("PaymentSecurity")).Substring(1, 1) = "0") Then
            'Do nothing
            Exit Sub
        End If

        If TimeLockRegLic.gvi_NumOfPaidUsers = 1 Then
            Exit Sub
        Else
            Try
                Dim ls_PayProject As String
                Dim ls_Type As String
                Dim ld_Amount As Double
                Dim ld_Paid As Double
                Dim _Balance As Double
                Dim _AmountApplied As Double

                ' Only checked rows are read. The cell indexes 3, 4, 6, 7, 15 and 16 depend on the
                ' grid's column order, so adding or moving a column shifts every one of them.
                If CType(e.Item.FindControl("chkSelInv"), CheckBox).Checked = True Then
                    ls_PayProject = e.Item.Cells(3).Text.Trim
                    ls_Type = e.Item.Cells(4).Text.Trim
                    ' Cell text is converted implicitly under the current culture; text the
                    ' conversion cannot read, such as an empty cell's &nbsp;, throws and ends in
                    ' the Catch alert.
                    ld_Amount = e.Item.Cells(6).Text
                    ld_Paid = e.Item.Cells(7).Text
                    _Balance = CDbl(e.Item.Cells(15).Text)
                    _AmountApplied = CDbl(e.Item.Cells(16).Text)

                    If txtAmount.Enabled = True Then
                        ' A blank applied amount is turned into "0" so that CDbl does not throw;
                        ' the greater-than-zero test then skips that row.
                        If CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "" Then
                            CType(e.Item.FindControl("txtAmntApp"), TextBox).Text = "0"
                        End If

                        If CDbl(CType(e.Item.FindControl("txtAmntApp"), TextBox).Text) > 0 Then
                            ' The applied amount is stored as currency with
                            ' gs_DecimalPlacesForAmounts decimals, for example "250" with 2
                            ' decimals gives $250.00 under a US culture.
                            hdnAmountAvailable.Value = FormatCurrency(CType(e.Item.FindControl("txtAmntApp"), TextBox).Text.Trim, gs_DecimalPlacesForAmounts)
                            ' Each call returns the table that replaces fdt_PayDetails, so rows
                            ' added for this type and project are carried into UpdatePaidColumn,
                            ' together with the row's paid, amount, balance and applied figures.
                            fdt_PayDetails = Obj_DL_Payment.GetTEandELDetails(fdt_PayDetails, ls_Type, ls_PayProject)
                            fdt_PayDetails = Obj_DL_Payment.UpdatePaidColumn(fdt_PayDetails, ld_Paid, ld_Amount, Nothing, False, _Balance, _AmountApplied, ls_Type, ls_PayProject)
                        End If
                    End If

                    'STATEMENT TO CALL A NEW TRANSACTIONS GRID PULLING ALL THE INFORMATION FOR THE PREVIOUS PAYMENT SELECTED
                    If txtAmount.Enabled = False Then
                        ' Only rows are cleared and the columns stay, so
                        ' fp_CreateDataTableForDetails will not rebuild the schema.
                        If fdt_PayDetails.Rows.Count > 0 Then
                            fdt_PayDetails.Rows.Clear()
                        End If
                        'RESETTING THE JSON OBJECT BECAUSE THERE SEEMS TO BE AN ERROR WHEN IT IS NO LONGER NEEDED
                        If hdnjson.Value <> "" Then
                            hdnjson.Value = ""
                        End If

                        ' The previous payment's details go into Session rather than into
                        ' fdt_PayDetails, which stays empty while a previous payment is being
                        ' viewed.
                        Session("PreviousPayment") = Obj_DL_Payment.GetTEandELDetailsOFPaidInvoice(ls_Type, ls_PayProject, ld_Paid, ld_Amount)
                    End If
                End If
            Catch ex As Exception
                Alert.Show(ex.Message, "alert")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' When the table already has columns the method returns at once, so repeated calls keep a
    ''' single fourteen-column schema.
    ''' </summary>
    Private Sub fp_CreateDataTableForDetails()

        'Used to create a second datatable to hold all TE and EL detils other than the expense selected
        If Not fdt_PayDetails Is Nothing = True Then
            If fdt_PayDetails.Columns.Count > 0 Then
                Exit Sub
            End If
        End If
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
    ''' Only the first segment of the stored display settings is used, and it becomes the
    ''' ddPayMethod index; for example "2 .| x" selects index 2.
    ''' </summary>
    Private Sub fp_GetPaymentSettings()
        Dim as_RetVal As String, as_Settings() As String
        as_RetVal = gf_GetSettings(Session("cnGlobal"), "Payment_DisplaySettings", 0, True, UCase(Session("gs_UserID")))
        as_Settings = Split(as_RetVal, " .| ")

        If UBound(as_Settings) >= 0 Then ddPayMethod.SelectedIndex = as_Settings(0)

        ' The current ddRows index is passed to gf_GetSettings along with the setting name and the
        ' upper-cased user ID.
        ddRows.SelectedIndex = gf_GetSettings(Session("cnGlobal"), "NUMBER_OF_ROWS_PAYMENT", Me.ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)

    End Sub

    ''' <summary>
    ''' Each of the four modes reloads the apply grid with the matching enum value; any other index
    ''' reloads nothing but still hides the panel.
    ''' </summary>
    Private Sub RefreshGridP()
        If (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Client) Then
            GridPLoad(BQENUMS.BQWS_ViewBY.Client)
        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Project) Then
            GridPLoad(BQENUMS.BQWS_ViewBY.Project)
        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Invoice) Then
            GridPLoad(BQENUMS.BQWS_ViewBY.Invoice)
        ElseIf (ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.ReferenceNum) Then
            GridPLoad(BQENUMS.BQWS_ViewBY.ReferenceNum)
        End If
        UIChange(True)
    End Sub

    ''' <summary>
    ''' Both style properties are set, so the panel is hidden and also takes up no space in the
    ''' layout.
    ''' </summary>
    Private Sub UIChange(ByVal Visible As Boolean)
        DivPrevPaymnt.Style("visibility") = "hidden"

        DivPrevPaymnt.Style("display") = "none"

    End Sub

    ''' <summary>
    ''' Labels are compared after trimming and upper-casing, so "Credit Card" and "credit card" give
    ''' the same result, and any label not listed falls back to CHECK.
    ''' </summary>
    Private Function PaymentMethod() As Integer
        Select Case ddPayMethod.SelectedItem.Text.Trim.ToUpper
            Case Is = "CASH"
                PaymentMethod = BQENUMS.BQWS_PayMethods.CASH

            Case Is = "CHECK"
                PaymentMethod = BQENUMS.BQWS_PayMethods.CHECK

            Case Is = "CREDIT"
                PaymentMethod = BQENUMS.BQWS_PayMethods.CREDIT

            Case Is = "CREDIT CARD"
                PaymentMethod = BQENUMS.BQWS_PayMethods.CREDITCARD

            Case Is = "DEBIT"
                PaymentMethod = BQENUMS.BQWS_PayMethods.DEBIT

            Case Is = "EFT"
                PaymentMethod = BQENUMS.BQWS_PayMethods.EFT

            Case Is = "MONEY ORDER"
                PaymentMethod = BQENUMS.BQWS_PayMethods.MONEY_ORDER

            Case Is = "WRITEOFF"
                PaymentMethod = BQENUMS.BQWS_PayMethods.WRITEOFF

            Case Is = "OTHER"
                PaymentMethod = BQENUMS.BQWS_PayMethods.OTHER
            Case Is = "USE RETAINER"
                PaymentMethod = BQENUMS.BQWS_PayMethods.USE_RETAINER
            Case Is = "NSF"
                PaymentMethod = BQENUMS.BQWS_PayMethods.NSF
            Case Is = "PAYPAL"
                PaymentMethod = BQENUMS.BQWS_PayMethods.PAYPAL
            ' The e-check label is built at run time from Session("CMainCheck"); a value of
            ' "Check" would match the label "E-CHECK".
            Case Is = "E-" + Session("CMainCheck").ToString().ToUpper()
                PaymentMethod = BQENUMS.BQWS_PayMethods.ECheck
            Case Is = "WIRE TRANSFER"
                PaymentMethod = BQENUMS.BQWS_PayMethods.WireTransfer
            Case Else
                PaymentMethod = BQENUMS.BQWS_PayMethods.CHECK
        End Select
    End Function

    ''' <summary>
    ''' In edit mode a failed snapshot stops the method before anything is deleted. Voiding copies
    ''' the payment first and then tags it with "Void", while deleting passes cell 12 of the
    ''' selected previous payment. Disbursements for PrevPayID are removed in both cases.
    ''' </summary>
    Private Sub DeletePayment(Optional ByVal isInEditMode As Boolean = False)
        Obj_DL_Payment.PreviousPayId = Session("PrevPayID")
        If Not isInEditMode Then
            ' The wait panel is shown only outside edit mode, and it is hidden again at the very
            ' end under the same condition.
            ShowWaitPanel("Deleting Payment.Please Wait...")
        End If

        'If this function was called from clicking the Edit link, first keep a copy of the payment being edited
        If isInEditMode Then
            If Not fp_CopyEditPayment() Then Exit Sub
        End If

        'Call the DeleteP function passing in the status (Void or Delete) - This proc renames and tags payments and transactions with Deleted or Void in the ReferenceNum field
        If lnkDelete.Text = "Void" Then
            'VOIDING A PAYMENT --- CREATE A PLACEHOLDER WITH THE SAME INFORMATION 
            Obj_DL_Payment.CopyPayment()
            Obj_DL_Payment.DeleteP("Void", "0")
            'Write it to the systems log file
            Dim LogMessage As String = gridPreviousPayments.SelectedItem.Cells(3).Text.Trim & ":" & gridPreviousPayments.SelectedItem.Cells(1).Text.Trim & ":" & gridPreviousPayments.SelectedItem.Cells(4).Text.Trim & ":" & gridPreviousPayments.SelectedItem.Cells(5).Text.Trim & ""
            Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Payment", "Voided", LogMessage)
        Else
            'DELETING A PAYMENT
            Obj_DL_Payment.DeleteP("Deleted", gridPreviousPayments.SelectedItem.Cells(12).Text)
            'Write it to the systems log file
            Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Payment", "Delete", txtInv_ClientID.Text.Trim & ":" & txtProjectID.Text.Trim)
        End If

        'Now delete from the PaymentDisbursements table
        Dim prevpayID = Session("PrevPayID")
        Obj_DL_Payment.DeletePaymentDisbursement(prevpayID)

        'Let the user know if their project is low on funds with a message stored in the properties when they delete a payment.
        If Not isInEditMode Then
            ' Any message left by the deletion is shown as a browser alert on the next page load,
            ' but only outside edit mode.
            If Not Obj_DL_Payment.ReturnMessage.Equals(String.Empty) Then
                Page.ClientScript.RegisterStartupScript(GetType(Payment), "Alert Message", "<script language=Javascript> alert('" + Obj_DL_Payment.ReturnMessage + "'); </script>")
            End If
        End If

        If isInEditMode Then
            'setting the dirty bit for user that is editing. There is a potential of another user making this dirty while the edited budget would be in another state of completion.
            ViewState.Add("fb_IsInEditMode", True)
            ' Setting isBufferDirty to -1 and choosing message 1 makes the page's client script
            ' treat the edit as unsaved until the payment is re-entered.
            Page.ClientScript.RegisterStartupScript(GetType(Payment), "MakeBufferDirty", "<script language=Javascript> isBufferDirty = -1; gi_DirtyBufferCustomMessageNum = 1; </script>")
        End If
        txtPreviousPayment.Text = String.Empty
        ' Every delete and re-enter control is disabled until a previous payment is selected
        ' again.
        btnDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdDeleteAndReenter.Enabled = False
        lnkDeleteAndReenter.Enabled = False
        ' The request thread waits four seconds before the grids are reloaded.
        System.Threading.Thread.Sleep(4000)
        RefreshGridP()
        ' As in fp_RefreshAll, the previous-payments grid is reloaded only in Client or Project
        ' mode.
        If ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Client Then
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Client)
        ElseIf ddViewBy.SelectedIndex = BQENUMS.BQWS_ViewBY.Project Then
            GridPreviousPaymentsLoad(BQENUMS.BQWS_ViewBY.Project)
        End If
        fp_Cancel(False)
        If Not isInEditMode Then
            HideWaitPanel()
        End If
    End Sub

    ''' <summary>
    ''' The TransactionTable and Payment rows for PrevPayID are held both in the page fields and in
    ''' ViewState, which fp_SaveEditPayment reads back. On an exception it alerts and returns False,
    ''' and DeletePayment then stops.
    ''' </summary>
    Private Function fp_CopyEditPayment() As Boolean
        'This function will keep a copy of the payment that is being edited and its transactions in the ViewState
        Try

            Dim ls_SQL As String = ""
            Dim ls_PreviousPaymentID As String = ""

            ls_PreviousPaymentID = Session("PrevPayID").ToString()

            '''''''''''''''''''''
            'TransactionTable
            '''''''''''''''''''''

            ls_SQL = ("SELECT * FROM TransactionTable WHERE TransactionTable.PayID ='" & ls_PreviousPaymentID.ToString() & "';")
            fdt_TransactionTable = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
            ViewState("dt_TransactionTable") = fdt_TransactionTable

            '''''''''''''''''''''
            'Payment
            '''''''''''''''''''''

            ls_SQL = ("SELECT * FROM Payment WHERE Payment.PayID ='" & ls_PreviousPaymentID.ToString() & "';")
            fdt_PaymentTable = gf_GetDataTable2(Session("cnGlobal"), ls_SQL)
            ViewState("dt_PaymentTable") = fdt_PaymentTable

            Return True

        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
            Return False
        End Try

    End Function

    Private Function fp_SaveEditPayment() As Boolean
        Try
            'This function will write the stored payment and its transactions back to the database

            'First check the payment is in EDIT mode
            If ViewState("fb_IsInEditMode") = False Then
                Return True
            End If

            'If the payment is in EDIT_IN_PROGRESS then exit there is a problem that needs to be resolved
            If ViewState("dt_PaymentTable") Is Nothing OrElse ViewState("dt_TransactionTable") Is Nothing Then
                Return False
            End If

            Dim ls_SQL As String = ""
            Dim dsResults As DataSet = New DataSet
            Dim dadpResults As OleDbDataAdapter = Nothing
            Dim cdbResults As OleDbCommandBuilder
            Dim i As Integer = 0

            'For simplicity the first commit will be the Transaction table
            ls_SQL = "SELECT * FROM TransactionTable WHERE 1=2"
            dadpResults = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            cdbResults = New OleDbCommandBuilder(dadpResults)
            dadpResults.Fill(dsResults, "TransactionTable")
            Dim newTransactionRows As Object()
            For i = 0 To (CType(ViewState("dt_TransactionTable"), DataTable).Rows.Count - 1)
                newTransactionRows = CType(ViewState("dt_TransactionTable"), DataTable).Rows(i).ItemArray
                dsResults.Tables("TransactionTable").Rows.Add(newTransactionRows)
            Next
            dadpResults.Update(dsResults, "TransactionTable")

            'Second commit will be the payment table
            dsResults.Clear()
            ls_SQL = "SELECT * FROM Payment WHERE 1=2"
            dadpResults = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            cdbResults = New OleDbCommandBuilder(dadpResults)
            dadpResults.Fill(dsResults, "Payment")
            Dim newPaymentRows As Object()
            ' Payments are inserted after their transactions. If this step fails, the transactions
            ' stay written while the ViewState copies and the edit flag stay set.
            For i = 0 To (ViewState("dt_PaymentTable").Rows.Count - 1)
                newPaymentRows = ViewState("dt_PaymentTable").Rows(i).ItemArray
                dsResults.Tables("Payment").Rows.Add(newPaymentRows)
            Next
            dadpResults.Update(dsResults, "Payment")

            'Reset flag
            ViewState("fb_IsInEditMode") = False
            ViewState("dt_PaymentTable") = Nothing
            ViewState("dt_TransactionTable") = Nothing
            ViewState("fb_IsInEditMode") = False

            Return True
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
            Return False
        End Try
    End Function

End Class
End Namespace
