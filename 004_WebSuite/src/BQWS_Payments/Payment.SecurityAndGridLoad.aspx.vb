' Partial page code for the payment screen that turns the user's stored payment permissions into
' control states, attaches client-side script handlers to the form controls, and fills the invoice
' and previous-payment grids. GetPaymentSecurity builds a digit string and stores it in
' Session("PaymentSecurity"), together with Session("giPayment_SkipEmployeeControl").
' SetPaymentSecurity reads that string back, so it depends on GetPaymentSecurity having run
' earlier in the same session. The two grid loaders copy filter text from txtInv_ClientID and
' txtProjectID into the shared Obj_BL_Payment object according to the view mode, set paging, bind
' the returned DataTable and refresh the retainer and balance boxes. GridPLoad also passes the
' user ID and the skip-employee flag, and the InitializeLayout methods only set column headers.
Imports System.Web
Imports System.Web.UI
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Drawing.Color

Namespace BQWS_Payments

    Partial Public Class Payment
        Inherits System.Web.UI.Page

        ''' <summary>
        ''' Builds Session("PaymentSecurity") from the settings stored for UID, one digit per
        ''' permission position, and ends the response when the first position denies access.
        ''' Entries missing from the stored setting count as allowed (1).
        ''' </summary>
        Private Sub GetPaymentSecurity(ByVal UID As String)
            ' Number holds at most 12 parsed positions, indexes 0 to 11. lycountString is the
            ' output position, kept separate from lycount, which walks the raw string two
            ' characters at a time.
            Dim lsString As String, Number(11) As Byte, lycountString As Short = 0
            Dim lycount As Short
            ' The string "1" is converted to the Byte 1 on each assignment.
            For lycount = 0 To 11
                Number(lycount) = "1"
            Next

            ' Both values are reset before evaluation, so the supervisor and security-off path
            ' keeps the skip-employee flag True.
            Session("PaymentSecurity") = String.Empty
            Session("giPayment_SkipEmployeeControl") = True

            Dim stsSecurity As String = String.Empty

            ' The supervisor, or a session with security switched off, gets eleven 1s, which
            ' allows every position that SetPaymentSecurity checks.
            If Session("gs_UserID").ToUpper() = "SUPERVISOR" OrElse Session("gb_SecurityOn") = False Then
                Session("PaymentSecurity") = "11111111111"
            Else

                'BQ920. Added the 'skip employee control' setting and added extra position to Payments security settings.
                'Position 1: XXh - You CAN save an existing Payment (edit then click save) bypassing employee control
                'Position 2: XXh - You CAN void a voidable Payment (edit a payment only) bypassing employee control
                'Position 3: XXh - You CAN enter payments with the 'Add Payment' button (button/text remains) bypassing employee control - 'you can enter a payment' - renamed in BQ920 to 'add payment'
                'Position 4: Set=1 use dropdown NOT disabled, default to "by project", default to load, set=0 Disable Dropdown, default to PROJECT, default load
                'NOTE Position 5 TAKEN BY LEGAL ENTITY
                'So far, positions 1,2,3 and 5 utilize the new 'skip employee control' setting design
                'Position 4 not yet addressed but not important simply because the control finds a default value and it's always populated.
                lsString = mdlGProc.gf_GetSecuritySettings(14, UID, Session("cnGlobal"), True, False)

                ' Replace does not reuse the pipe it has just written, so "|||" becomes "|1||"
                ' after one pass and "|1|1|" after the second. The repeated passes fill
                ' consecutive empty fields with the allowed value 1.
                lsString = lsString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Add number substitute for reports (which is not in dB) by replacing the setting with "1"s until the length
                ' is the same as the number of permissionable items.
                Const minimumLength As Integer = 22
                ' Each loop step adds two characters, so the loop stops once the length reaches
                ' 22, which is 11 "x|" pairs, or 23 for an odd length. Strings longer than 22 are
                ' left as they are.
                If lsString.Length <= minimumLength Then
                    ' For example, a stored "1|0|1|" of 6 characters gains eight "1|" pairs and
                    ' becomes 22 characters long.
                    While lsString.Length < minimumLength
                        lsString &= "1|"
                    End While
                End If

                ' A leading pipe puts the values at odd positions. Mid drops the first and last
                ' characters so the values move to even positions for the loop, e.g. "|0|1|"
                ' becomes "0|1".
                If Left(lsString, 1) = "|" Then
                    lsString = Mid(lsString, 2, lsString.Length - 2)
                End If
                ' Reads every second character, which is the value of each "value|" pair. With the
                ' padded example "1|0|1|1|1|1|1|1|1|1|1|", the characters at 0, 2, ..., 20 give
                ' "10111111111".
                For lycount = 0 To Len(Trim(lsString)) - 1 Step 2
                    ' Each position starts as 1. Once lycountString passes 11, the array index
                    ' throws in all three blocks, so any further position adds nothing to
                    ' stsSecurity.
                    Try
                        Number(lycountString) = "1"
                    Catch
                    End Try
                    ' A character that cannot convert to a Byte, such as a letter, throws here and
                    ' leaves the default 1 in place.
                    Try
                        Number(lycountString) = lsString.Substring(lycount, 1)
                    Catch
                    End Try
                    Try
                        ' Concatenating a Byte to a string writes its decimal digits, so the
                        ' values 0 and 1 become "0" and "1".
                        stsSecurity = stsSecurity & Number(lycountString)
                    Catch
                    End Try
                    lycountString = lycountString + 1
                Next
                Session("PaymentSecurity") = stsSecurity

                ' With five or more paid users, the eleventh digit (index 10) decides the flag,
                ' and CBool turns "1" into True and "0" into False. With fewer paid users,
                ' employee control is always skipped.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then Session("giPayment_SkipEmployeeControl") = True Else Session("giPayment_SkipEmployeeControl") = CBool(stsSecurity.Substring(10, 1))

                ' A 0 in the first position writes the permission message and ends the response,
                ' so nothing after this point runs.
                If stsSecurity.Substring(0, 1) = "0" Then
                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    Response.End()
                End If

            End If

        End Sub

        ''' <summary>
        ''' Applies the digits saved by GetPaymentSecurity to the buttons, links, filters and grid
        ''' on the page. The blocks run in order, and a later block can override an earlier one for
        ''' the same control.
        ''' </summary>
        Private Sub SetPaymentSecurity()

            ' For the supervisor, or when security is off, every control keeps the state set by
            ' the markup and earlier code.
            If Session("gb_SecurityOn") = False Then Exit Sub
            If Session("gs_UserID").ToUpper() = "SUPERVISOR" Then Exit Sub

            Dim lsSecurity As String

            lsSecurity = Session("PaymentSecurity")
            If lsSecurity Is Nothing Then Exit Sub
            ' Repeats the access check from GetPaymentSecurity and ends the response when the
            ' first position is 0.
            If lsSecurity.Substring(0, 1) = "0" Then

                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If

            'disable save button to prevent edit when there is no item on grid selected 
            If gridPreviousPayments.SelectedIndex >= 0 Then     ' there is something in the grid, enable save button 
                ' Index 1 governs saving and delete-and-reenter only while a previous-payment row
                ' is selected. When nothing is selected, the index 3 block decides the save
                ' controls instead.
                If lsSecurity.Substring(1, 1) = "1" Then
                    btnSave.Enabled = True
                    lnkSave.Enabled = True
                    cmdDeleteAndReenter.Enabled = True
                    lnkDeleteAndReenter.Enabled = True
                Else
                    cmdDeleteAndReenter.Enabled = False
                    lnkDeleteAndReenter.Enabled = False
                    btnSave.Enabled = False
                    lnkSave.Enabled = False
                End If
            End If


            ' Index 2 enables or disables the delete/void buttons whether or not a row is
            ' selected.
            If lsSecurity.Substring(2, 1) = "1" Then
                btnDelete.Enabled = True
                lnkDelete.Enabled = True
            Else
                btnDelete.Enabled = False
                lnkDelete.Enabled = False
            End If

            ' This block runs after the index 1 block, so while a row is selected, index 2 alone
            ' decides delete-and-reenter. For example, digits "1101..." leave save enabled but
            ' disable delete-and-reenter.
            If gridPreviousPayments.SelectedIndex >= 0 Then
                If lsSecurity.Substring(2, 1) = "1" Then
                    cmdDeleteAndReenter.Enabled = True
                    lnkDeleteAndReenter.Enabled = True
                Else
                    cmdDeleteAndReenter.Enabled = False
                    lnkDeleteAndReenter.Enabled = False
                End If
            End If

            ' With no row selected, index 3 decides whether a new amount can be entered and saved.
            ' When it denies this, the controls are disabled only if ViewState("fb_IsInEditMode")
            ' is False, so an edit already in progress keeps them enabled.
            If gridPreviousPayments.SelectedIndex = -1 Then
                If lsSecurity.Substring(3, 1) = "1" Then
                    txtAmount.Enabled = True
                    btnSave.Enabled = True
                    lnkSave.Enabled = True
                Else
                    If ViewState("fb_IsInEditMode") = False Then
                        txtAmount.Enabled = False
                        btnSave.Enabled = False
                        lnkSave.Enabled = False
                    End If
                End If
            End If

            ' A 0 at index 4 forces the view selector to its second entry and locks it. It also
            ' disables the client/invoice box, the client list and the active-client checkbox,
            ' while the project filter stays usable.
            If lsSecurity.Substring(4, 1) = "0" Then
                ddViewBy.SelectedIndex = 1
                ddViewBy.Enabled = False
                txtInv_ClientID.Enabled = False
                chkShowActiveClientOnly.Enabled = False
                chkShowActiveProjectIDonly.Enabled = True
                txtProjectID.Enabled = True
                lstclient.Enabled = False

            Else
                ddViewBy.Enabled = True
                txtInv_ClientID.Enabled = True
                chkShowActiveClientOnly.Enabled = True
                chkShowActiveProjectIDonly.Enabled = True
                txtProjectID.Enabled = True
                lstclient.Enabled = True
            End If
            ' Index 5 governs the previous-payments grid. When access is denied, the image button
            ' also gets an alert whose handler returns false, so clicking it does not post back.
            If lsSecurity.Substring(5, 1) = "1" Then
                gridPreviousPayments.Enabled = True
            Else
                gridPreviousPayments.Enabled = False

                imgbtnPaymentgrid.Attributes.Add("onclick", "JavaScript:alert('You do not have permission to access this Feature.Please contact your System Administrator.');return false;")
            End If

            ' Index 6 enables or disables the print button and link.
            If lsSecurity.Substring(6, 1) = "1" Then
                btnPrint.Enabled = True
                lnkPrint.Enabled = True
            Else
                btnPrint.Enabled = False
                lnkPrint.Enabled = False
            End If


            'BQ920 Set the variable to skip employee control if only 4 users
            'Otherwise, read the setting
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then Session("giPayment_SkipEmployeeControl") = True Else Session("giPayment_SkipEmployeeControl") = CBool(lsSecurity.Substring(10, 1))

        End Sub

        ''' <summary>
        ''' Reads lnkDelete.Text to choose the delete handler, so it must run after that text has
        ''' been set.
        ''' </summary>
        Private Sub AddAttributesToControls()

            ' The memo and reference list boxes stay in the page but are hidden through both the
            ' visibility and the display styles.
            lstbxmemo.Style.Item("visibility") = "hidden"
            lstbxmemo.Style.Item("display") = "none"
            lstbxmemo.Style.Item("overflow") = "hidden"

            lstbxReference.Style.Item("visibility") = "hidden"
            lstbxReference.Style.Item("display") = "none"
            lstbxReference.Style.Item("overflow") = "hidden"

            ' Clicking an entry passes the list id and the target text box id to ListBoxSelect.
            lstbxmemo.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxmemo','txtMemo')")
            lstbxReference.Attributes.Add("onclick", "javascript:ListBoxSelect('lstbxReference','txtReference')")


            ' The text "Void" passes false to DeletePayment and any other text passes true.
            ' Returning the script's result lets a false value cancel the postback.
            If lnkDelete.Text = "Void" Then
                btnDelete.Attributes.Add("onclick", "javascript:return DeletePayment(false)")
                lnkDelete.Attributes.Add("onclick", "javascript:return DeletePayment(false)")
            Else
                btnDelete.Attributes.Add("onclick", "javascript:return DeletePayment(true)")
                lnkDelete.Attributes.Add("onclick", "javascript:return DeletePayment(true)")
            End If
            ' When the amount changes, it is first held to the global decimal count, and then
            ' fillRemainder runs on the new value.
            txtAmount.Attributes.Add("onchange", "javascript:EnforceNumberOfGlobalDecimals(this,'Amount');fillRemainder();")
            txtAmount.Attributes.Add("onkeyup", "javascript:return ValidateForNumerical('txtAmount')")
            ' Save posts back only when SavePayment does not return false.
            lnkSave.Attributes.Add("onclick", "javascript:return SavePayment()")
            btnSave.Attributes.Add("onclick", "javascript:return SavePayment()")

            chkAutoApply.Attributes.Add("onclick", "javascript:AutoApply();ShowDetailsIcon();")
            chkApplyRet.Attributes.Add("onclick", "javascript:UseRetainer()")
            ' The Debit and NSF methods disable chkAutoApply. Every change also reruns UseRetainer
            ' and AllowPaymentDisbursement.
            ddPayMethod.Attributes.Add("onchange", "javascript:UseRetainer();if(document.getElementById('ddPayMethod').value=='Debit' || document.getElementById('ddPayMethod').value=='NSF')document.getElementById('chkAutoApply').disabled=true; else document.getElementById('chkAutoApply').disabled=false;AllowPaymentDisbursement();")

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/payment.htm','false')")

            ' Each keystroke in the project box calls GetItemsPayment with the view selector id
            ' and the key event. The client box below is wired the same way.
            txtProjectID.Attributes.Add("onkeyup", "javascript:GetItemsPayment(this,'ddViewBy',event)") ' Added parameter

            ' Turns off the browser's own autocomplete on the box that GetItemsPayment serves;
            ' txtInv_ClientID gets the same setting below.
            txtProjectID.Attributes.Add("autocomplete", "off")

            ' Leaving the box calls onclicklist2.
            txtProjectID.Attributes.Add("onblur", "javascript:onclicklist2()")


            txtInv_ClientID.Attributes.Add("onkeyup", "javascript:GetItemsPayment(this,'ddViewBy',event);") ' Added parameter


            txtInv_ClientID.Attributes.Add("autocomplete", "off")

            txtInv_ClientID.Attributes.Add("onblur", "javascript:onclicklist2()")

        End Sub

        ''' <summary>
        ''' Loads the invoices a payment can be applied to. A filter box left empty leaves whatever
        ''' value Obj_BL_Payment already holds for that filter.
        ''' </summary>
        Private Sub GridPLoad(ByVal ViewBy As BQENUMS.BQWS_ViewBY)

            Dim ldtInvoices As DataTable = Nothing

            Try
                Obj_BL_Payment.ViewBy = ViewBy

                ' Client view can filter by both boxes, while Invoice and ReferenceNum views read
                ' the first box as an invoice number or a reference number.
                If ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                    If txtInv_ClientID.Text <> String.Empty Then
                        Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim
                    End If
                    If txtProjectID.Text <> String.Empty Then
                        Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                    End If
                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Invoice Then
                    If txtInv_ClientID.Text <> String.Empty Then
                        Obj_BL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim()
                    End If
                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                    If txtProjectID.Text <> String.Empty Then
                        Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                    End If
                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                    ' The reference method comes from ViewState("lsReferenceField").
                    Obj_BL_Payment.ReferenceMethod = Me.ViewState("lsReferenceField")
                    If txtInv_ClientID.Text <> String.Empty Then
                        Obj_BL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim()
                    End If
                End If

                Obj_BL_Payment.HidePaidInvoices = chkHidePaidInvoices.Checked
                ' The page index comes from the grid, and the ddRows value sets the page size for
                ' both the grid and the query, so they page alike. A non-numeric ddRows value
                ' makes CInt throw and lands in Catch.
                Obj_BL_Payment.CurrentPage = grdApplyPayments.CurrentPageIndex
                grdApplyPayments.PageSize = CInt(ddRows.SelectedValue)
                Obj_BL_Payment.PageSize = grdApplyPayments.PageSize
                Obj_BL_Payment.MaximumRecords = Session("MaximumRecords") 'added limit of records.

                'BQ920 Skip security according to number of paid users setting
                Obj_BL_Payment.EmployeeID = Session("gs_UserID").ToUpper()
                ' The user ID and the flag stored by the security methods are passed to the
                ' business object along with the filters.
                Obj_BL_Payment.SkipEmployeeControl = CBool(Session("giPayment_SkipEmployeeControl"))
                ' This second pass over ViewBy repeats the filters and adds client lookups. In
                ' Invoice or ReferenceNum view, a project ID with no client set fills ClientID
                ' from GetProjectClient.
                If ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                    If txtInv_ClientID.Text <> String.Empty Then
                        Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim
                    End If
                    If txtProjectID.Text <> String.Empty Then
                        Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                    End If
                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Invoice Or ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then 'added or referencenum
                    If ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then Obj_BL_Payment.ReferenceMethod = Me.ViewState("lsReferenceField")
                    If txtInv_ClientID.Text <> String.Empty Then
                        If ViewBy = BQENUMS.BQWS_ViewBY.Invoice Then
                            Obj_BL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim()
                        Else
                            Obj_BL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim()
                        End If

                    End If
                    If txtProjectID.Text <> String.Empty Then
                        Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                        If Obj_BL_Payment.ClientID = "" Or IsNothing(Obj_BL_Payment.ClientID) Then
                            Obj_BL_Payment.ClientID = Obj_BL_Payment.GetProjectClient()
                        End If
                    End If
                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                    If txtProjectID.Text <> String.Empty Then
                        Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                        ' In Project view, the first box sets ClientID only when none is set yet.
                        If txtInv_ClientID.Text <> String.Empty And Obj_BL_Payment.ClientID = "" Then
                            Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim
                        End If
                    End If
                End If
                ' The retainer and balance amounts are read before RetrievePaymentDetails runs and
                ' are formatted to Session("DecimalPlacesForAmounts") decimal places.
                txtProjectRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ProjectRetainerAvailable, Session("DecimalPlacesForAmounts"))
                txtClientRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ClientRetainerAvailable, Session("DecimalPlacesForAmounts"))
                txtBalance.Text = FormatCurrency(Obj_BL_Payment.NetBalance, Session("DecimalPlacesForAmounts"))
                ldtInvoices = Obj_BL_Payment.RetrievePaymentDetails()
                ' The data source is cleared before the new table is assigned and bound.
                grdApplyPayments.DataSource = Nothing
                grdApplyPayments.DataSource = ldtInvoices
                grdApplyPayments.DataBind()

            Catch ex As Exception
                ' Any failure above shows a browser alert instead of an error page, and the grid
                ' keeps whatever it was last bound to.
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "GridPLoadError", "alert('The invoices could not be loaded.');", True)
            Finally
            End Try

        End Sub
        ''' <summary>
        ''' Loads previously entered payments with the same per-view filters as GridPLoad's first
        ''' pass. It has no skip-employee flag and no client lookup, and checking
        ''' ChkShowVoidPayments includes voided payments.
        ''' </summary>
        Private Sub GridPreviousPaymentsLoad(ByVal ViewBy As BQENUMS.BQWS_ViewBY)

            Dim ldtPayments As DataTable = Nothing

            Try

                If ViewBy = BQENUMS.BQWS_ViewBY.Client Then
                    Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.Client

                    If txtInv_ClientID.Text <> String.Empty Then
                        Obj_BL_Payment.ClientID = txtInv_ClientID.Text.Trim
                    End If

                    If txtProjectID.Text <> String.Empty Then
                        Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                    End If

                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Invoice Then
                    Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.Invoice

                    If txtInv_ClientID.Text <> String.Empty Then
                        Obj_BL_Payment.InvoiceNo = txtInv_ClientID.Text.Trim()
                    End If
                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.Project Then
                    Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.Project

                    If txtProjectID.Text <> String.Empty Then
                        Obj_BL_Payment.ProjectID = txtProjectID.Text.Trim
                    End If
                ElseIf ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum Then
                    Obj_BL_Payment.ViewBy = BQENUMS.BQWS_ViewBY.ReferenceNum
                    Obj_BL_Payment.ReferenceMethod = Me.ViewState("lsReferenceField")
                    If txtInv_ClientID.Text <> String.Empty Then
                        Obj_BL_Payment.ReferenceNum = txtInv_ClientID.Text.Trim
                    End If
                End If

                ' Paging uses this grid's own page index and page size, not ddRows.
                Obj_BL_Payment.ShowVoidPayments = ChkShowVoidPayments.Checked
                Obj_BL_Payment.CurrentPage = gridPreviousPayments.CurrentPageIndex
                Obj_BL_Payment.PageSize = gridPreviousPayments.PageSize
                Obj_BL_Payment.MaximumRecords = Session("MaximumRecords") 'added limit of records.
                ldtPayments = Obj_BL_Payment.RetrievePreviousPayment()
                gridPreviousPayments.DataSource = Nothing
                gridPreviousPayments.DataSource = ldtPayments
                gridPreviousPayments.DataBind()

                ' Here the amounts are read after RetrievePreviousPayment has run.
                txtProjectRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ProjectRetainerAvailable, Session("DecimalPlacesForAmounts"))
                txtClientRetainerAvailable.Text = FormatCurrency(Obj_BL_Payment.ClientRetainerAvailable, Session("DecimalPlacesForAmounts"))
                txtBalance.Text = FormatCurrency(Obj_BL_Payment.NetBalance, Session("DecimalPlacesForAmounts"))

            Catch ex As Exception
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "GridPreviousPaymentsLoadError", "alert('The previous payments could not be loaded.');", True)
            Finally
                ' Setting the variable to Nothing only drops the local reference.
                If ldtPayments Is Nothing = False Then

                    ldtPayments = Nothing
                End If
            End Try

        End Sub
        ''' <summary>
        ''' Column 0 keeps the header from the markup, and column 3 is labelled from
        ''' Session("Client_CustomLabel").
        ''' </summary>
        Private Sub InitializeLayoutGridPayment()
            With gridPreviousPayments
                .Columns(1).HeaderText = "Invoice"
                .Columns(2).HeaderText = "Pay ID"
                .Columns(3).HeaderText = Session("Client_CustomLabel") & " ID"
                .Columns(4).HeaderText = "Date"
                .Columns(5).HeaderText = "Amount"
                .Columns(6).HeaderText = "Applied"


            End With

        End Sub
        ''' <summary>
        ''' Column 3 takes the project custom label. Column 6 falls back to "Net Bill" when the
        ''' custom label is empty or missing, because &amp; "" turns Nothing into "".
        ''' </summary>
        Private Sub InitializeLayoutGridInvoices()

            With grdApplyPayments
                .Columns(0).HeaderText = "Apply"
                .Columns(1).HeaderText = "Amount Applied"
                .Columns(2).HeaderText = "LateFee Applied"
                .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
                .Columns(4).HeaderText = "Invoice No"
                .Columns(5).HeaderText = "Invoice Date"
                .Columns(6).HeaderText = IIf(Session("NetBill_CustomLabel") & "" = "", "Net Bill", Session("NetBill_CustomLabel"))
                .Columns(7).HeaderText = "Paid"
                .Columns(8).HeaderText = "Balance"
                .Columns(9).HeaderText = "Late Fee"
                .Columns(10).HeaderText = "Foreign"
            End With

        End Sub

    End Class

End Namespace
