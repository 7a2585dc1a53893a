' Code-behind for the invoice review page. It creates a late fee for the selected invoice,
' approves the checked invoices in TransactionTable, and sends checked invoice numbers on to the
' submit form. It also reads security settings into Session and ViewState flags and opens popups
' for memos, attachments, linked documents, the column chooser and invoice details. The handlers
' share the DataTable in Session("dtIR") and match grid rows to its rows through the "Row" value
' shown in cell 27. gridIR.SelectedIndex gates the single-row actions, while the chkSelected boxes
' drive approve and submit. fp_GetIRSecurity writes the permission flags that lnkCalLateFee_Click
' and Page_PreRender read.
Imports System
Imports System.Data
Imports System.Data.DataTable
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Math
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.Mail

Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Works only on the one selected row. It finds the first unpaid transaction of that row's
    ''' invoice, passes it to gf_CalculateLateFee with the date typed in txtLateFeeDate, and counts
    ''' the invoice when a positive numeric fee comes back. It then reports the result in an alert.
    ''' </summary>
    Private Sub lnkCalLateFee_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCalLateFee.Click
        Dim TransID, InvNum As String
        Dim intNoOfLateFeeInvs As Integer
        Dim dv As DataRow()
        'Declare DataTable and assign Session object to it 
        Dim dt As DataTable

        ' SelectedIndex is -1 when no row is selected; the Items lookup below would throw for that
        ' index.
        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Select at least one row'); </script>")
            Exit Sub
        End If

        dt = Session("dtIR")
        ' Cell 27 carries the key that matches the table's Row column; dv(0) below requires at
        ' least one matching row.
        dv = dt.Select("Row=" & gridIR.Items.Item(gridIR.SelectedIndex).Cells(27).Text)
        TransID = ""
        InvNum = ""
        intNoOfLateFeeInvs = 0

        Try
            'If editing of invoices is not allowed and security is turned on then display
            'message to user and do not create the invoice
            If Session("AllowEditingofApprovedInvoice_IR") = False And Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper() <> "SUPERVISOR" And
                dv(0).Item("TransactionInvSendBill") <> "Y" Then
                ' Reached when approved invoices may not be edited, security is on, the user is
                ' not SUPERVISOR and TransactionInvSendBill is not "Y". The method then returns
                ' without an alert and without calculating a fee.
                Exit Sub
            End If

            dv(0).BeginEdit()
            ' InvNum holds the late-fee date text here, not an invoice number; it goes to
            ' gf_CalculateLateFee and into the alert wording.
            InvNum = txtLateFeeDate.Text

            Dim lsLateFeeAmt As String
            ' A balance of 0.009 or less counts as settled, so 0.005 is skipped while 0.01 goes
            ' on. Both the rate-days and rate fields must be non-empty strings.
            If CDbl(dv(0).Item("Balance")) > 0.009 AndAlso dv(0).Item("ProjectIRateDays") <> "" And dv(0).Item("ProjectIRate") <> "" Then
                Dim strSQL As String = ""
                lsLateFeeAmt = ""
                TransID = ""
                ' For joint invoices, ProjIDJoint is a pipe-separated project list and only its
                ' first entry is used, e.g. "P1|P2" searches under P1.
                If dv(0).Item("Project ID") <> "JOINT INV" Then
                    strSQL = "SELECT TOP 1 TransactionID FROM TransactionTable WHERE "
                    strSQL = strSQL & "ProjectID = '" & gf_CleanString(dv(0).Item("Project ID")) & "' "
                    strSQL += " AND TransactionInvNum = '" & CStr(dv(0).Item("Inv#") & "").Replace("'", "''") & "' "
                    ' PayID IS NULL limits the match to unpaid transaction rows, and TOP 1 returns
                    ' a single id even when several rows share the invoice number.
                    strSQL += "AND PayID IS NULL;"
                Else
                    Dim strProjs() As String
                    strProjs = Split(dv(0).Item("ProjIDJoint"), "|")
                    strSQL = "SELECT TOP 1 TransactionID FROM TransactionTable WHERE "
                    strSQL = strSQL & "ProjectID = '" & gf_CleanString(strProjs(0)) & "' "
                    strSQL += " AND TransactionInvNum = '" & CStr(dv(0).Item("Inv#") & "").Replace("'", "''") & "' "
                    strSQL += "AND PayID IS NULL;"
                End If
                TransID = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                ' An empty result means no unpaid transaction was found, so no fee is calculated
                ' and the count stays at zero.
                If TransID <> "" Then
                    lsLateFeeAmt = gf_CalculateLateFee(TransID, InvNum, dv(0).Item("ProjectIRateDays"), dv(0).Item("ProjectIRate"), dv(0).Item("Balance"))
                    ' AndAlso stops before the numeric comparison when the returned text is not
                    ' numeric, so a non-numeric result is simply not counted.
                    If IsNumeric(lsLateFeeAmt) AndAlso lsLateFeeAmt > 0 Then
                        intNoOfLateFeeInvs += 1
                    End If

                End If
            End If

            Dim strAlert As String
            strAlert = ""
            If intNoOfLateFeeInvs > 0 Then
                If intNoOfLateFeeInvs = 1 Then
                    strAlert = "A total of " & intNoOfLateFeeInvs & " late fee invoice was generated with\n"
                    strAlert = strAlert & "the invoice date of " & InvNum & ". To review this\n"
                    strAlert += "invoice, check the 'Late Fee' check box\n"
                    strAlert += "and click on the 'Refresh' button.\n"
                Else
                    strAlert = "A total of " & intNoOfLateFeeInvs & " late fee invoices were generated with\n"
                    strAlert = strAlert & "the invoice date of " & InvNum & ". To review these\n"
                    strAlert += "invoices, check the 'Late Fee' check box\n"
                    strAlert += "and click on the 'Refresh' button.\n"

                End If
            Else
                ' This message covers every zero-count case: balance at or below 0.009, missing
                ' rate settings, no unpaid transaction, or a fee that is not positive.
                strAlert = "Late fee invoices were not created because none of the selected invoice has\n"
                strAlert = strAlert & "earned a late fee as of " & InvNum & ".\n"

            End If
            Alert.Show(strAlert, "alert")

            dv(0).EndEdit()

            Session("dtIR") = dt
        Catch Excep As Exception
            ' Any failure inside the Try, including a failed query or conversion, is shown to the
            ' user as an alert with the exception text.
            Alert.Show(Excep.Message.ToString, "alert")
        End Try

    End Sub

    ''' <summary>
    ''' Turns every permission on, then, when security is enabled, clears flags whose position holds
    ''' 0 in pipe-delimited setting strings. Settings group 13 feeds most flags and group 4 feeds
    ''' only the billing flag.
    ''' </summary>
    Private Sub fp_GetIRSecurity(ByVal UID As String)
        Dim iCount As Short
        Dim inArray(20) As Byte

        ' Without main access, the permission message replaces the page and Response.End stops all
        ' further processing.
        If Session("MainSecurity_IR") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'Turn all access on by default
        Session("AllowRead_IR") = True
        Session("AllowUpdate_IR") = True
        Session("AllowtoReverseInvs_IR") = True
        Session("AllowtoPrintPrevInvs_IR") = True
        Session("AllowEditMemo_IR") = True
        Session("AllowRUDAllEmpData_IR") = True
        Session("AllowEmailInvoices_IR") = True
        Session("AllowPrintStatements_IR") = True
        Session("AllowChangeInvNum_IR") = True
        Session("giIR_SkipEmployeeControl") = True
        Session("AllowEditingOfPostedInvoice") = True
        Session("AllowToBill_BR") = True
        Session("AllowToPostInvoices_IR") = True
        Session("AllowApprove_IR") = True
        Session("AllowEditingofApprovedInvoice_IR") = True
        Session("AllowCreateLateFeeInvoices_IR") = True
        ViewState("AllowToReverseDraftedInv_IR") = True
        ViewState("AllowToReversePostedInv_IR") = True
        ViewState("AllowEditNetBillAmountOnLateFee_IR") = True
        ViewState("AllowChangeInvoiceDate_IR") = True

        ' Prefilling slots 0 to 19 with 1 makes any position missing from the settings string
        ' count as allowed; slot 20 is never read.
        For iCount = 0 To 19
            inArray(iCount) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            Dim sSQL As String
            sSQL = gf_GetSecuritySettings(13, UID, Session("cnGlobal"), True, False)

            ' One Replace pass only fills every other empty field in a run, so it runs three
            ' times. Example: "1|||0" becomes "1|1||0" and then "1|1|1|0".
            sSQL = sSQL.Replace("||", "|1|")
            sSQL = sSQL.Replace("||", "|1|")
            sSQL = sSQL.Replace("||", "|1|")
            ' Mid drops both the first and the last character, so "|1|0|" becomes "1|0"; this
            ' assumes a trailing pipe when there is a leading one.
            If Left(sSQL, 1) = "|" Then
                sSQL = Mid(sSQL, 2, sSQL.Length - 2)
            End If

            Dim icnt As Short = 0
            ' Step 2 reads only the single character between pipes, e.g. "1|0|1" gives slots 1, 0,
            ' 1. The first Try resets a slot to 1, so a character that fails to convert leaves it
            ' allowed. The empty Catch blocks also absorb indexes past the array.
            For iCount = 0 To Len(Trim(sSQL)) - 1 Step 2
                Try
                    inArray(icnt) = "1"
                Catch
                End Try
                Try
                    inArray(icnt) = sSQL.Substring(iCount, 1)
                Catch
                End Try
                icnt = icnt + 1
            Next
            ' Position 0 controls read access; a 0 ends the response just like the main-security
            ' check.
            If inArray(0) = 0 Then Session("AllowRead_IR") = False
            If Session("AllowRead_IR") = False Then

                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If inArray(1) = 0 Then Session("AllowUpdate_IR") = False
            If inArray(2) = 0 Then Session("AllowtoReverseInvs_IR") = False
            If inArray(3) = 0 Then Session("AllowtoPrintPrevInvs_IR") = False
            If inArray(4) = 0 Then Session("AllowEditMemo_IR") = False
            If inArray(5) = 0 Then Session("AllowRUDAllEmpData_IR") = False
            If inArray(6) = 0 Then Session("AllowEmailInvoices_IR") = False
            If inArray(7) = 0 Then Session("AllowPrintStatements_IR") = False
            If inArray(8) = 0 Then Session("AllowChangeInvNum_IR") = False
            '9 no access allowed here

            If gvi_NumOfPaidUsers < 5 Then
                ' With fewer than five paid users, position 11 is ignored and the flag stays True.
                ' Otherwise it is set directly from position 11, not only cleared.
                Session("giIR_SkipEmployeeControl") = True
            Else
                Session("giIR_SkipEmployeeControl") = (inArray(11) <> 0)
            End If
            If inArray(12) = 0 Then Session("AllowEditingOfPostedInvoice") = False
            If inArray(13) = 0 Then Session("AllowToPostInvoices_IR") = False
            If inArray(14) = 0 Then Session("AllowApprove_IR") = False
            If inArray(15) = 0 Then Session("AllowEditingofApprovedInvoice_IR") = False


            If inArray(16) = 0 Then Session("AllowCreateLateFeeInvoices_IR") = False
            If inArray(17) = 0 Then ViewState("AllowToReverseDraftedInv_IR") = False
            If inArray(18) = 0 Then ViewState("AllowToReversePostedInv_IR") = False
            If inArray(19) = 0 Then ViewState("AllowEditNetBillAmountOnLateFee_IR") = False
            ' Position 9 is skipped and position 10 maps to the invoice-date flag. The ViewState
            ' flags last only for this page's postbacks, while the Session flags persist across
            ' pages.
            If inArray(10) = 0 Then ViewState("AllowChangeInvoiceDate_IR") = False


            ' inArray is not reset to the defaults before the second string is parsed. Slots past
            ' its length keep group 13 values, but only slot 2 is read afterwards.
            sSQL = gf_GetSecuritySettings(4, UID, Session("cnGlobal"), True, False)

            sSQL = sSQL.Replace("||", "|1|")
            sSQL = sSQL.Replace("||", "|1|")
            sSQL = sSQL.Replace("||", "|1|")
            If Left(sSQL, 1) = "|" Then
                sSQL = Mid(sSQL, 2, sSQL.Length - 2)
            End If
            icnt = 0
            For iCount = 0 To Len(Trim(sSQL)) - 1 Step 2
                Try
                    inArray(icnt) = "1"
                Catch
                End Try
                Try
                    inArray(icnt) = sSQL.Substring(iCount, 1)
                Catch
                End Try
                icnt = icnt + 1
            Next
            If inArray(2) = 0 Then Session("AllowToBill_BR") = False

        End If
    End Sub
    ''' <summary>
    ''' Registers a call to the page's client-side ShowMemo function only when a row is selected.
    ''' lnkMemo_Click below does the same.
    ''' </summary>
    Protected Sub cmdMemo_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemo.Click
        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('No invoice selected'); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript>ShowMemo(); </script>")
        End If
    End Sub
    Protected Sub lnkMemo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMemo.Click
        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('No invoice selected'); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript>ShowMemo(); </script>")
        End If
    End Sub
    ''' <summary>
    ''' Saves the current display settings first. It then passes a fixed subset of column headers
    ''' (0, 2–4, 6–9, 32, 33) as a pipe-terminated list, with a width of 650.
    ''' </summary>
    Protected Sub lnkColChooser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkColChooser.Click
        fp_SaveDisplaySettings()
        Dim strAllString As String
        strAllString = ""

        strAllString = gridIR.Columns(0).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(2).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(3).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(4).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(6).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(7).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(8).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(9).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(32).HeaderText.ToString & "|"
        strAllString += gridIR.Columns(33).HeaderText.ToString & "|"


        mdlGProc.gp_OpenColumnChooser(gridIR, Session, Page, "IR", "", strAllString, 650)
    End Sub
    ''' <summary>
    ''' Sends the selected row's Inv# to the FileAttach popup with Type 9. No popup opens when no
    ''' row is selected or the invoice number is empty.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        'Declare a DataTable and assign Session object to it
        Dim dt As DataTable
        Dim takenID As String
        Dim str As String
        Dim takenIDLinked As String
        Dim dv As DataRow()
        takenID = ""


        Try
            dt = Session("dtIR")
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                dv = dt.Select("Row=" & gridIR.Items.Item(gridIR.SelectedIndex).Cells(27).Text)
                If Not dv Is Nothing Then
                    Dim sTemp As String = dv(0).Item("Inv#") & ""
                    takenID = sTemp
                End If
            End If
        Catch excep As System.ArgumentOutOfRangeException
            ' Reading Items at SelectedIndex -1 throws ArgumentOutOfRangeException, which is how a
            ' missing selection is detected here.
            takenID = ""
            Alert.Show("Please select a row from the grid.", "alert")
        Catch excep As Exception
            takenID = ""
        End Try

        takenIDLinked = takenID

        ' The value is URL-encoded for the query string, then JavaScript-encoded so quotes in it
        ' cannot end the single-quoted script literal.
        str = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(takenIDLinked))
        str += "&Type=" & 9 & "'"
        If takenIDLinked <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", str & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If

    End Sub
    ''' <summary>
    ''' The image button and the link both go through fp_Approve.
    ''' </summary>
    Protected Sub cmdApprove_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        fp_Approve()
    End Sub
    Protected Sub lnkApprove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkApprove.Click

        fp_Approve()
    End Sub

    ''' <summary>
    ''' Loops over every grid row and handles only rows whose chkSelected is checked and whose
    ''' chkIsVoid is not. It sets ApprovalStatus to 2 for all unpaid rows of that invoice number,
    ''' then writes an event-log entry and a workflow entry.
    ''' </summary>
    Private Sub fp_Approve()
        Dim i As Int16

        Dim strSQL As String
        Dim dv() As DataRow
        'Try catch is placed to catch any unforseen errors by system.
        Try

            ' This guard only catches an empty grid; with rows but none checked, the loop does
            ' nothing and the success message still appears.
            If gridIR.Items.Count = 0 Then
                Alert.Show("Please select at least one row.", "alert")
                Exit Sub
            End If

            dtIR = Session("dtIR")

            strSQL = ""
            'loop to be used for every row in the list.
            For i = 0 To gridIR.Items.Count - 1

                'cast the check box object of chkSelected of one row. 
                Dim chk1 As CheckBox = gridIR.Items.Item(i).Cells(1).FindControl("chkSelected")

                'statement is checked if selected check box is checked
                If chk1.Checked = True Then

                    Dim chkindignore As CheckBox = gridIR.Items.Item(i).Cells(22).FindControl("chkIsVoid")

                    'statement is executed only if selected row's ignore status is not true
                    'ignore status true means that selected row is only a place holder for the voided records.
                    If chkindignore.Checked = False Then
                        ' The row's data from the session table supplies Inv# and Emp ID for the
                        ' workflow entry below; dv(0) needs a matching Row key.
                        dv = dtIR.Select("Row=" & gridIR.Items.Item(i).Cells(27).Text)

                        ' This marks every unpaid transaction row with that invoice number as
                        ' approved, not just one row. Column 23 is empty as "&nbsp;" when the grid
                        ' shows a blank cell.
                        strSQL = "UPDATE TransactionTable SET " &
                        "ApprovalStatus=2," &
                        "SubmittedBy='" & gridIR.Items.Item(i).Cells(23).Text.Replace("&nbsp;", "").Replace("'", "''") & "', " &
                        "ApprovedBy='" & Session("gs_UserID").ToString.Trim.Replace("'", "''") & "' " &
                        "WHERE TransactionInvNum= '" & DirectCast(gridIR.Items.Item(i).FindControl("txtInvoiceNo"), TextBox).Text.Replace("'", "''") & "' " &
                        "AND (PayID IS NULL);"

                        'execute above query
                        gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                        'Write to the Event Log file
                        WriteToEventLogFile(Session("gs_UserID").ToString, "Invoice Review", "Modify", DirectCast(gridIR.Items.Item(i).FindControl("txtInvoiceNo"), TextBox).Text.Trim)

                        gf_WriteToWorkFlow(dv(0).Item("Inv#"), 9, 2, Session("gs_UserID"), dv(0).Item("Emp ID") & "", "", "Billing and Payroll", Nothing, Nothing, "", -1)

                    End If
                End If
            Next

            ' Shown after the loop finishes; any exception skips it and shows the error text
            ' instead.
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Invoices approved successfully.'); </script>")
        Catch excep As Exception
            Alert.Show(excep.Message.ToString, "alert")
        End Try

    End Sub
    ''' <summary>
    ''' Returns False for DBNull. Otherwise it converts the value to Boolean, so True or a nonzero
    ''' number gives True, and a value that cannot convert, such as "abc", gives False through the
    ''' Catch.
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        'This function checks the variable for <NULL> and returns respective boolean value.
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return objParam
            End If

        Catch excep As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gathers the invoice numbers of checked, non-void rows into Session("IRInvoiceNos") and
    ''' redirects to the submit form.
    ''' </summary>
    Private Sub fp_Submit()
        Dim intCount As Integer
        Dim strInvoiceNos() As String
        Dim i As Integer
        Dim chk1 As CheckBox

        'Try catch is placed to catch any unforseen errors by system.
        Try

            If gridIR.Items.Count = 0 Then
                Alert.Show("Please select at least one row.", "alert")
                Exit Sub
            End If

            ' Clearing the list first keeps a list from an earlier submit from surviving when this
            ' one fails.
            Session("IRInvoiceNos") = Nothing
            Session.Add("SubmitFromIR", True)
            intCount = 0
            ' Sized for every row, then trimmed to the checked count. With 5 rows and 2 checked,
            ' the final array has length 2. With none checked, ReDim to -1 leaves an empty array
            ' that the length check catches.
            ReDim strInvoiceNos(gridIR.Items.Count - 1)

            'loop to be used for every row in the list.
            For i = 0 To gridIR.Items.Count - 1

                'cast the check box object of chkSelected of one row. 
                chk1 = gridIR.Items.Item(i).Cells(27).FindControl("chkSelected")

                'statement is checked if selected check box is checked
                If chk1.Checked = True Then

                    Dim chkindignore As CheckBox = gridIR.Items.Item(i).Cells(22).FindControl("chkIsVoid")

                    'statement is executed only if selected row's ignore status is not true
                    'ignore status true means that selected row is only a place holder for the voided records.
                    If chkindignore.Checked = False Then
                        ' Each entry is wrapped in single quotes, with embedded quotes doubled.
                        strInvoiceNos(intCount) = "'" & DirectCast(gridIR.Items.Item(i).FindControl("txtInvoiceNo"), TextBox).Text.Trim.Replace("'", "''") & "'"
                        intCount += 1
                    End If
                End If
            Next

            ReDim Preserve strInvoiceNos(intCount - 1)

            'If atleast one row is not selected then give  alert to the user
            'Otherwise call the submit form to submit the request
            If strInvoiceNos.Length < 1 Then
                Alert.Show("Please select at least one row.", "alert")
                Exit Sub
            End If

            'Add to the session the list of invoice nos whose req. is to be submitted
            Session.Add("IRInvoiceNos", strInvoiceNos)

            If Session("IRInvoiceNos") Is Nothing Then
                Alert.Show("Please select at least one row.", "alert")
            Else
                ' Response.Redirect ends the request by throwing; the empty Catch below also means
                ' any other error leaves the page without a message.
                Response.Redirect("..\TimeExpense\SubmitForm.aspx?pIR=" & "InvoiceReview")
            End If

        Catch excep As Exception
        End Try

    End Sub
    Protected Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        ' fp_Submit also adds SubmitFromIR, so the flag is set either way.
        Session("SubmitFromIR") = True
        fp_Submit()
    End Sub
    Protected Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        Session("SubmitFromIR") = True
        fp_Submit()
    End Sub
    ''' <summary>
    ''' The checkbox disables itself while it runs and is re-enabled at the end. Showing late-fee
    ''' invoices clears and locks the Printed, Unprinted, ISC, ISO and Draft filters and disables
    ''' the late-fee link.
    ''' </summary>
    Protected Sub chkShowLateFeeInv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowLateFeeInv.CheckedChanged
        chkShowLateFeeInv.Enabled = False

        If chkShowLateFeeInv.Checked Then
            chkPrinted.Checked = False
            chkPrinted.Enabled = False

            chkUnprinted.Checked = False
            chkUnprinted.Enabled = False

            chkISC.Checked = False
            chkISC.Enabled = False

            chkISO.Checked = False
            chkISO.Enabled = False

            chkDraftInv.Checked = False
            chkDraftInv.Enabled = False

            lnkCalLateFee.Enabled = False
        Else
            chkPrinted.Enabled = True
            chkUnprinted.Enabled = True
            chkISC.Enabled = True
            chkISO.Enabled = True
            chkDraftInv.Enabled = True

            ' chkShowLateFeeInv is unchecked in this branch, so only chkDraftInv decides here.
            If chkDraftInv.Checked Or chkShowLateFeeInv.Checked Then
                lnkCalLateFee.Enabled = False
            Else
                lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
            End If

        End If

        chkShowLateFeeInv.Enabled = True

    End Sub
    ''' <summary>
    ''' PreRender runs after the click handlers. Its late-fee link setting therefore wins, and it
    ''' considers only chkDraftInv and the create-late-fee permission.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If chkDraftInv.Checked Then
            lnkCalLateFee.Enabled = False
        Else
            lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
        End If


        If gridIR.SelectedIndex <> -1 Then
            ' The popup uses the invoice number and transaction id held in ViewState rather than
            ' reading the selected grid row.
            LinkInvoiceDetails.Attributes.Add("href", "JavaScript:" & "var Nwnd= window.open('../Billing/InvoiceDetails.aspx?InvoiceNo=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(CStr(ViewState("fs_InvoiceNo")))) & "&LinkedRecordID=" & ViewState("lsTransID") & "','InvoiceDetails','status=0,top=230,left=212,toolbar=0,height=850,scrollbars=0,resizable=0, width=920');Nwnd.focus();")

        Else
            LinkInvoiceDetails.Attributes.Remove("href")
        End If
    End Sub

    ''' <summary>
    ''' Passes the session's IR_TransID and IR_InvNum together with the bill amount shown in cell 6
    ''' of the selected row. lnkMemorize_Click below does the same.
    ''' </summary>
    Protected Sub cmdMemorize_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemorize.Click

        ' IR_TransID and IR_InvNum come from the current selection, so a row must be selected.
        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('No invoice selected'); </script>")
            Exit Sub
        End If
        Dim substr As String = "TransactionID=" & Session("IR_TransID")
        substr += "&TransactionInvNum=" & Session("IR_InvNum")
        substr += "&TransactionInvBillAmt=" & gridIR.Items(gridIR.SelectedIndex).Cells(6).Text
        substr += "&CalledFrom=IR"
        Response.Redirect("MemorizedInvoicesMain.aspx?" & substr)
    End Sub

    Protected Sub lnkMemorize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click

        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('No invoice selected'); </script>")
            Exit Sub
        End If
        Dim substr As String = "TransactionID=" & Session("IR_TransID")
        substr += "&TransactionInvNum=" & Session("IR_InvNum")
        substr += "&TransactionInvBillAmt=" & gridIR.Items(gridIR.SelectedIndex).Cells(6).Text
        substr += "&CalledFrom=IR"

        Response.Redirect("MemorizedInvoicesMain.aspx?" & substr)
    End Sub
    Public Sub gp_GetDefaultInvoiceNames()
        Dim lsTemp As String = ""

        On Error Resume Next

        ' On Error Resume Next lets the second setting load even if this one fails; ViewState then
        ' receives whatever lsTemp still holds.
        lsTemp = gf_GetSettings(Session("cnGlobal"), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
        ViewState("gs_ManualInvDef") = lsTemp

        lsTemp = gf_GetSettings(Session("cnGlobal"), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
        ViewState("gs_JointInvDef") = lsTemp
    End Sub

    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        ' Reuses the attach handler; it does not use its sender or event arguments.
        lnkAttachFiles_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Checking a box moves the grid selection to that row and runs the selection handler.
    ''' Unchecking clears the selection only if that row was selected. Other checked boxes stay
    ''' checked for approve and submit.
    ''' </summary>
    Protected Sub chkSelect_Clicked(sender As Object, e As EventArgs)
        Dim checkBox As CheckBox = CType(sender, CheckBox)
        Dim row As DataGridItem = CType(checkBox.NamingContainer, DataGridItem)
        Dim itemIndex As Object = row.ItemIndex

        If checkBox.Checked Then
            gridIR.SelectedIndex = itemIndex
            gridIR_SelectedIndexChanged(Nothing, Nothing)
        Else
            If gridIR.SelectedIndex = itemIndex Then
                gridIR.SelectedIndex = -1
            End If
        End If
    End Sub

    Protected Sub cmdSelectExisting_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSelectExisting.Click
        If gridIR.SelectedIndex <> -1 Then
            ' The popup URL carries no row data; this handler only requires that some row is
            ' selected.
            ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", "<script language=Javascript> var Wnd=window.open('../FileAttach/SelectedlinkedDocuments.aspx','Linked_Documents','status=0,top=100,left=100,toolbar=0,height=600,scrollbars=1,resizable=0, width=880');Wnd.focus()</script>")
        Else
            Alert.Show("Please select a row from the grid.", "alert")
        End If
    End Sub
    Protected Sub lnkSelectExisting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSelectExisting.Click
        cmdSelectExisting_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Only warns when nothing is selected; the popup itself comes from the href built in
    ''' Page_PreRender.
    ''' </summary>
    Protected Sub LinkInvoiceDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkInvoiceDetails.Click
        If gridIR.SelectedIndex = -1 Then
            Alert.Show("Please select an Invoice to view its details", "alert")
            Exit Sub
        End If
    End Sub
End Class
