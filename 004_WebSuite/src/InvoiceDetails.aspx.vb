' Shows one invoice's header, totals and attached files in a page that can close itself and
' refresh the window that opened it. On first load the invoice row is taken from session and
' copied into labels. Per-invoice sums are then read from TransactionTable, and the attachment
' grid is filled through a shared DataTable whose columns must be defined before rows are built.
' For joint invoices the project list is rebound so the user can pick one project. That choice
' feeds the project labels and the time and expense drill-downs, which redirect with the invoice's
' date range.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Partial Class Billing_InvoiceDetails
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Backing table for the attachment grid; it is a fresh instance on every request, so
    ''' fp_DefineGridDataTable must add its columns before fp_BuildDataset writes rows into it.
    ''' </summary>
    Dim dtNew As New DataTable

    ''' <summary>
    ''' Proj, DateFrom, Dateto and InvoiceNo are filled by the time and expense drill-downs just
    ''' before they build the redirect URL.
    ''' </summary>
    Private Proj As String = ""
    Private DateFrom As DateTime
    Private Dateto As DateTime
    Private InvoiceNo As String = ""

#Region "Page Events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Everything is queried and bound only on the first request; postbacks from buttons or the
        ' project list do not reload the invoice.
        If Not Page.IsPostBack Then
            fp_GetInvoiceDetails()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Fills the page in a fixed order: labels from the session row, then the project list, grid
    ''' columns, attachments, project labels, and finally the per-invoice sums that overwrite some
    ''' row-based labels.
    ''' </summary>
    Private Sub fp_GetInvoiceDetails()
        Dim vDesRow() As DataRow = Nothing
        Dim strSQL As String
        Dim dtrResults As DataRowCollection
        Dim pte As String


        ' The query-string value only decides whether the session row is used; the row itself
        ' identifies the invoice, and only its first element is read.
        If Request.QueryString("InvoiceNo").ToString <> "" Then
            vDesRow = Session("IR_SelectedRow")
        End If

        Try
            If vDesRow IsNot Nothing Then
                Me.Label9.Text = Session("gs_Project_CusLabels_0") & " ID:"
                Me.Label11.Text = Session("Client_CustomLabel") & " ID:"
                ' Concatenating with "" turns a DBNull column into an empty string, so each amount
                ' below is formatted with FormatCurrency only when the column had a value.
                Me.lblInvNum.Text = vDesRow(0).Item("Inv#") & ""
                Me.lblinvDate.Text = vDesRow(0).Item("Date") & ""
                ' lblProject is a list control despite its name; it starts with the single project
                ' from the row, selected, so later code can read SelectedItem.
                Me.lblProject.Items.Add(vDesRow(0).Item("Project ID") & "")
                Me.lblProject.Items(0).Selected = True
                Me.lblClientID.Text = vDesRow(0).Item("Client ID") & ""
                Me.lblProjectID.Text = vDesRow(0).Item("Project ID") & ""
                Me.lblProjectName.Text = vDesRow(0).Item("Project Name") & ""
                Me.lblDueDate.Text = vDesRow(0).Item("Due Date") & ""
                Me.lblServiceAmt.Text = vDesRow(0).Item("ServiceAmt") & ""
                If Me.lblServiceAmt.Text <> "" Then
                    Me.lblServiceAmt.Text = FormatCurrency(Me.lblServiceAmt.Text, gs_DecimalPlaces)
                End If
                Me.lblExpAmt.Text = vDesRow(0).Item("ExpAmt") & ""
                If Me.lblExpAmt.Text <> "" Then
                    Me.lblExpAmt.Text = FormatCurrency(Me.lblExpAmt.Text, gs_DecimalPlaces)
                End If
                Me.lblMST.Text = (vDesRow(0).Item("MST")) & ""
                If Me.lblMST.Text <> "" Then
                    Me.lblMST.Text = FormatCurrency(Me.lblMST.Text, gs_DecimalPlaces)
                End If
                Me.lblMET.Text = vDesRow(0).Item("MET") & ""
                If Me.lblMET.Text <> "" Then
                    Me.lblMET.Text = FormatCurrency(Me.lblMET.Text, gs_DecimalPlaces)
                End If
                Me.lblDiscount.Text = vDesRow(0).Item("TransactionInvDiscount") & ""
                If Me.lblDiscount.Text <> "" Then
                    Me.lblDiscount.Text = FormatCurrency(Me.lblDiscount.Text, gs_DecimalPlaces)
                End If
                Me.lblRetainerUsed.Text = vDesRow(0).Item("Retainage") & ""
                If Me.lblRetainerUsed.Text <> "" Then
                    Me.lblRetainerUsed.Text = FormatCurrency(Me.lblRetainerUsed.Text, gs_DecimalPlaces)
                End If
                Me.lblInvAmt.Text = vDesRow(0).Item("Amount") & ""
                If Me.lblInvAmt.Text <> "" Then
                    Me.lblInvAmt.Text = FormatCurrency(Me.lblInvAmt.Text, gs_DecimalPlaces)
                End If
                Me.lblBalDue.Text = vDesRow(0).Item("Balance") & ""
                If Me.lblBalDue.Text <> "" Then
                    Me.lblBalDue.Text = FormatCurrency(Me.lblBalDue.Text, gs_DecimalPlaces)
                End If
                Me.lblAmtPaid.Text = vDesRow(0).Item("Paid") & ""
                If Me.lblAmtPaid.Text <> "" Then
                    Me.lblAmtPaid.Text = FormatCurrency(Me.lblAmtPaid.Text, gs_DecimalPlaces)
                End If
                Me.lblApprovedBy.Text = vDesRow(0).Item("ApprovedBy") & ""
                Me.lblOutstandingFor.Text = vDesRow(0).Item("OverDue") & ""
                ' Posted is ticked only when TransactionInvSendBill is exactly "B"; printed and
                ' emailed are ticked whenever their date columns are non-empty.
                If vDesRow(0).Item("TransactionInvSendBill") & "" = "B" Then
                    Me.chkPosted.Checked = True
                Else
                    Me.chkPosted.Checked = False
                End If
                If vDesRow(0).Item("LastPrintedOn") & "" <> "" Then
                    Me.chkPrinted.Checked = True
                Else
                    Me.chkPrinted.Checked = False
                End If
                If vDesRow(0).Item("LastEmailedOn") & "" <> "" Then
                    Me.chkEmailed.Checked = True
                Else
                    Me.chkEmailed.Checked = False
                End If
                ' The value at column index 42 of the row names the status image, giving a path of
                ' the form ~/Images/Buttons/<value>.png.
                Me.lblApprovalStatus.ImageUrl = "~/Images/Buttons/" & vDesRow(0).Item(42) & ".png "
            End If

            ' A joint invoice covers several projects, so the list is rebound with every distinct
            ' project that has transactions under this invoice number.
            If Me.lblProject.SelectedItem.Text = "JOINT INV" Then
                strSQL = "SELECT DISTINCT TransactionTable.ProjectID AS ID, Project.ProjectName AS NAME "
                strSQL = strSQL & " FROM TransactionTable INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE "
                strSQL = strSQL & "TransactionTable.TransactionInvNum  ='" & Me.lblInvNum.Text.Trim.Replace("'", "''") & "';"

                Me.lblProject.DataSource = mdlGProc.gf_GetDataTable(Session("cnGlobal"), strSQL, 0, 0, 100, True)
                Me.lblProject.DataTextField = "NAME"
                Me.lblProject.DataValueField = "ID"
                Me.lblProject.DataBind()
                ' DataBind replaces the items, so "JOINT INV" is put back as the first entry;
                ' fp_FillProjectRelatedlabels and the drill-downs both test for that text.
                Me.lblProject.Items.Insert(0, "JOINT INV")

                ' No single project name applies to a joint invoice, so the name is blanked and
                ' the selectable list is shown in place of the ID label.
                Me.lblProjectName.Text = ""
                Me.lblProject.Enabled = True
                'The added code for the  JOINT INV
                Me.lblProject.Visible = True
                Me.lblProjectID.Visible = False

            Else
                Me.lblProject.Enabled = False
                Me.lblProject.Visible = False
                Me.lblProjectID.Visible = True
            End If


            pte = ""
            ' The trimmed invoice number is the LinkedRecordID that attachments for this invoice
            ' are stored under.
            pte = Me.lblInvNum.Text.Trim

            ' Must run before fp_GetData, because fp_BuildDataset assigns to these named columns.
            fp_DefineGridDataTable()
            ' Binds attachments to grid
            fp_GetData(FileAttachmentEntryType.Invoice, pte)

            fp_FillProjectRelatedlabels()

            ' Prior balance is the invoice's billed-to-date sum minus its paid-to-date sum across
            ' all its transactions; for example 1500 billed and 1000 paid shows 500 formatted as
            ' currency.
            strSQL = "SELECT sum(calcAmtBilledtoDate), sum(calcAmtPaidtoDate) FROM TransactionTable WHERE TransactionInvNum='" & vDesRow(0).Item("Inv#").ToString.Replace("'", "''") & "';"
            dtrResults = Nothing
            dtrResults = gf_GetDataRows(strSQL)
            Me.lblPreBal.Text = (dtrResults(0)(0) - dtrResults(0)(1))
            Me.lblPreBal.Text = FormatCurrency(Me.lblPreBal.Text, gs_DecimalPlaces)

            strSQL = "SELECT sum(ServiceTaxAmt) FROM TransactionTable WHERE TransactionInvNum='" & vDesRow(0).Item("Inv#").ToString.Replace("'", "''") & "';"
            dtrResults = Nothing
            dtrResults = gf_GetDataRows(strSQL)
            Me.lblServiceTax.Text = (dtrResults(0)(0) & "")
            Me.lblServiceTax.Text = FormatCurrency(Me.lblServiceTax.Text, gs_DecimalPlaces)

            strSQL = "SELECT sum(ExpTaxAmt) FROM TransactionTable WHERE TransactionInvNum='" & vDesRow(0).Item("Inv#").ToString.Replace("'", "''") & "';"
            dtrResults = Nothing
            dtrResults = gf_GetDataRows(strSQL)
            Me.lblExpTax.Text = (dtrResults(0)(0) & "")
            Me.lblExpTax.Text = FormatCurrency(Me.lblExpTax.Text, gs_DecimalPlaces)

            strSQL = "SELECT sum(TransactionPayAmtApplied) FROM TransactionTable WHERE TransactionInvNum = '" & vDesRow(0).Item("Inv#").ToString.Replace("'", "''") & "';"
            dtrResults = Nothing
            dtrResults = gf_GetDataRows(strSQL)
            ' A sum over no rows comes back as NULL, which ToString makes empty; substituting "0"
            ' lets FormatCurrency show a zero amount instead of failing.
            Me.lblPayRec.Text = IIf(dtrResults(0)(0).ToString = "", "0", (dtrResults(0)(0)))
            Me.lblPayRec.Text = FormatCurrency(Me.lblPayRec.Text, gs_DecimalPlaces)

            ' Retainer used is the applied amount from payments whose PayMethod is 'A'; this
            ' replaces the value taken from the row's Retainage column earlier.
            strSQL = "SELECT Sum(TransactionPayAmtApplied)"
            strSQL = strSQL & " FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID"
            strSQL = strSQL & " WHERE (((TransactionTable.TransactionInvNum)='" & vDesRow(0).Item("Inv#").ToString.Replace("'", "''") & "') AND ((Payment.PayMethod)='A'));"
            dtrResults = Nothing
            dtrResults = gf_GetDataRows(strSQL)
            Me.lblRetainerUsed.Text = IIf(dtrResults(0)(0).ToString = "", "0", (dtrResults(0)(0)))
            Me.lblRetainerUsed.Text = FormatCurrency(Me.lblRetainerUsed.Text, gs_DecimalPlaces)

            ' Credit payments are the applied amounts from payments whose PayMethod is '3'.
            strSQL = "SELECT Sum(TransactionPayAmtApplied)"
            strSQL = strSQL & " FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID"
            strSQL = strSQL & " WHERE (((TransactionTable.TransactionInvNum)='" & vDesRow(0).Item("Inv#").ToString.Replace("'", "''") & "') AND ((Payment.PayMethod)='3'));"
            dtrResults = Nothing
            dtrResults = gf_GetDataRows(strSQL)
            Me.lblCreditPay.Text = IIf(dtrResults(0)(0).ToString = "", "0", (dtrResults(0)(0)))
            Me.lblCreditPay.Text = FormatCurrency(Me.lblCreditPay.Text, gs_DecimalPlaces)

            ' The discount is re-summed across all transactions on the invoice, replacing the
            ' single-row value set earlier.
            strSQL = "SELECT sum(TransactionInvDiscount) FROM TransactionTable WHERE TransactionInvNum = '" & vDesRow(0).Item("Inv#").ToString.Replace("'", "''") & "';"
            dtrResults = Nothing
            dtrResults = gf_GetDataRows(strSQL)
            Me.lblDiscount.Text = IIf(dtrResults(0)(0).ToString = "", "0", (dtrResults(0)(0)))
            Me.lblDiscount.Text = FormatCurrency(Me.lblDiscount.Text, gs_DecimalPlaces)

            'Attached FIle
            If TimeLockRegLic.gvi_NumOfPaidUsers < 2 Then
            ElseIf TimeLockRegLic.gvi_NumOfPaidUsers >= 5 Then
                If Session("gb_SecurityOn") = True And Session("gs_UserID").Trim.ToUpper <> "SUPERVISOR" And (Session("MainSecurity_FileAttach") = False Or gf_GetSingleSecuritySetting(51, 0, 4) = False) Then
                End If
            End If

        Catch ex As Exception
            ' Any failure while filling the page is passed to the shared exception handler, and
            ' the labels set before the failure stay as they are.
            Call mdlGProc.gp_ExceptionHandler(ex)
        Finally

        End Try

    End Sub

#Region "AttchFuctions"

    ''' <summary>
    ''' Fills the contract type and terms labels for the selected project; called on first load and
    ''' again whenever the project selection changes.
    ''' </summary>
    Public Sub fp_FillProjectRelatedlabels()
        Dim strSQL As String

        ' A joint invoice has no single project, so type and terms are left blank.
        If Me.lblProject.SelectedItem.Text = "JOINT INV" Then
            Me.lblType.Text = ""
            Me.lblTerms.Text = ""
        Else
            Dim vProjectID As String = Me.lblProject.SelectedItem.Value.Replace("'", "''")

            strSQL = "SELECT ProjectConType FROM Project WHERE ProjectID='" & vProjectID & "';"
            ' TermID is read first and then resolved to the term's name in a second query; an
            ' empty TermID leaves the label empty.
            Me.lblType.Text = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

            strSQL = "SELECT TermID FROM Project WHERE ProjectID='" & vProjectID & "';"
            Me.lblTerms.Text = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If Me.lblTerms.Text.Trim <> "" Then
                ' A Jet provider needs the {guid {...}} literal form to compare a GUID column;
                ' other providers compare against the braced GUID as a quoted string.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    Me.lblTerms.Text = gf_ExecuteQueryScalar("SELECT Name FROM TermsTable WHERE TermID = {guid {" & Me.lblTerms.Text & "}};", Session("cnGlobal"))
                Else
                    Me.lblTerms.Text = gf_ExecuteQueryScalar("SELECT Name FROM TermsTable WHERE TermID = '{" & Me.lblTerms.Text & "}';", Session("cnGlobal"))
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds the LinkedFiles query for one entry type and record, binds the result to the grid,
    ''' and binds an empty table when the query returns nothing.
    ''' </summary>
    Private Sub fp_GetData(ByVal pEntryType As Integer, Optional ByVal pLinkedRecordID As String = "")
        Dim dtValidItems As DataTable
        Dim strSQL As String

        strSQL = "SELECT LinkedFileID, LinkedRecordID, EntryType, "
        strSQL = strSQL & "Description, LastUpdated,FileURL FROM LinkedFiles "
        strSQL = strSQL & "WHERE (EntryType = " & pEntryType & ") "

        'We need to add the special requirement for Jet or OleDB concerning Linked Record ID.
        ' Which gets checked as Strings or as dates, depending on the Table
        Select Case pEntryType
            ' For these entry types LinkedRecordID holds a GUID, so the value is written as a GUID
            ' literal in the provider's syntax instead of a plain quoted string.
            Case 1, 2, 10, 16, 17, 18
                'The linked record ID is a GUID. GUIDs do not/should not have ' around them
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    strSQL = strSQL & "AND (LinkedRecordID = {guid {" & pLinkedRecordID & "}}) "
                Else
                    strSQL = strSQL & "AND (LinkedRecordID = '{" & pLinkedRecordID & "}') "
                End If

            Case Else
                'All other files do not require a GUID. It is a time record ID
                'The same as Employee ID - Long Integer for example.
                strSQL = strSQL & "AND (LinkedRecordID = '" & pLinkedRecordID.Replace("'", "''") & "') "
        End Select

        'Check User Level SECURITY - Sorry It must be done like this. To many variables to fill a grid
        If gf_GetSingleSecuritySetting(51, 3, 4) = False Then
            ' When that security setting is off, the grid is limited to files whose EmployeeID
            ' matches the current user.
            strSQL = strSQL & "AND EmployeeID = '" & Session("gs_UserID") & "'"
        End If

        strSQL = strSQL & ";"

        dtValidItems = gf_GetDataTable(Session("cnGlobal"), strSQL, 0, 0, 100, True)

        ' A Nothing result clears any existing rows so the grid binds empty instead of failing.
        If dtValidItems IsNot Nothing Then
            fp_BuildDataset(dtValidItems)
        Else
            If Not dtNew Is Nothing AndAlso dtNew.Rows.Count > 0 Then
                dtNew.Clear()
            End If
        End If

        'Data Grid bind to dataset
        gridLinkedDocuments.DataSource = dtNew
        gridLinkedDocuments.DataBind()
    End Sub
    ''' <summary>
    ''' Copies each LinkedFiles row into dtNew, skipping DBNull columns and splitting FileURL into a
    ''' file name and a folder.
    ''' </summary>
    Private Sub fp_BuildDataset(ByVal pdt As DataTable)
        Dim vCount As Integer
        Dim vNewDR As DataRow
        Dim lp_Location As String

        ' Clearing first keeps rows from an earlier call from being shown twice.
        If Not dtNew Is Nothing AndAlso dtNew.Rows.Count > 0 Then
            dtNew.Clear()
        End If

        ' An empty source table leaves dtNew with no rows.
        For vCount = 0 To pdt.Rows.Count - 1

            lp_Location = ""
            vNewDR = dtNew.NewRow

            'Description
            If Not IsDBNull(pdt.Rows(vCount)("Description")) Then
                vNewDR("Description") = pdt.Rows(vCount)("Description") & ""
            End If

            'LastUpdated
            If Not IsDBNull(pdt.Rows(vCount)("LastUpdated")) Then
                vNewDR("LastUpdated") = pdt.Rows(vCount)("LastUpdated")
            End If

            'LinkedFileID
            If Not IsDBNull(pdt.Rows(vCount)("LinkedFileID")) Then
                vNewDR("LinkedFileID") = pdt.Rows(vCount)("LinkedFileID").ToString
            End If

            'LinkedRecordID
            If Not IsDBNull(pdt.Rows(vCount)("LinkedRecordID")) Then
                vNewDR("LinkedRecordID") = pdt.Rows(vCount)("LinkedRecordID") & ""
            End If

            'EntryType
            vNewDR("EntryType") = FileAttachmentEntryType.Invoice

            'FileLocation
            If Not IsDBNull(pdt.Rows(vCount)("FileURL")) Then
                lp_Location = pdt.Rows(vCount)("FileURL") & ""
            End If

            'FileName
            vNewDR("FileURL") = lp_Location
            If lp_Location <> "" Then
                ' Splits at the last backslash: "C:\Docs\inv.pdf" gives FileName "inv.pdf" and
                ' Location "C:\Docs". With no backslash, LastIndexOf is -1, so FileName is the
                ' whole string and Location stays unset.
                vNewDR("FileName") = lp_Location.Substring(lp_Location.LastIndexOf("\") + 1)
                ' A backslash at index 0, as in "\inv.pdf", also leaves Location unset because the
                ' prefix would be empty.
                If lp_Location.LastIndexOf("\") > 0 Then
                    vNewDR("Location") = lp_Location.Substring(0, lp_Location.LastIndexOf("\"))
                End If
            End If

            'IsDirty
            vNewDR("IsDirty") = 0
            ' EntryType is written as Invoice for every row whatever the source row held, and
            ' IsDirty starts at 0.
            dtNew.Rows.Add(vNewDR)
        Next

    End Sub
    ''' <summary>
    ''' Defines the grid's columns; LastUpdated is typed as a date and EntryType and IsDirty as
    ''' Int16, while the rest default to strings.
    ''' </summary>
    Private Sub fp_DefineGridDataTable()
        dtNew.Columns.Add("FileName")
        dtNew.Columns.Add("Location")
        dtNew.Columns.Add("Description")
        dtNew.Columns.Add("LastUpdated", Type.GetType("System.DateTime"))
        dtNew.Columns.Add("LinkedFileID")
        dtNew.Columns.Add("LinkedRecordID")
        dtNew.Columns.Add("EntryType", Type.GetType("System.Int16"))
        dtNew.Columns.Add("FileURL")
        dtNew.Columns.Add("IsDirty", Type.GetType("System.Int16"))
    End Sub

    ''' <summary>
    ''' Runs a query and joins every non-null first-column value with commas. For min or max queries
    ''' this is a single value, or Nothing when every value is NULL or an error occurs.
    ''' </summary>
    Private Function Get_Record(ByVal cmdtext As String)
        Try
            Dim cmdToExecute As OleDbCommand = New OleDbCommand
            Dim drdResults As OleDbDataReader
            Dim ReturnValue As Object
            Dim result As String
            ' Called before the session connection is given to the command.
            Call mdlGProc.gp_cnGlobal(True)
            With cmdToExecute
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                .CommandText = cmdtext
                drdResults = .ExecuteReader
            End With
            ' NULL values are skipped, so a min or max over no matching rows leaves result as
            ' Nothing.
            Do While drdResults.Read

                If Not IsDBNull(drdResults(0)) Then
                    If result = "" Then
                        result = CStr(drdResults(0))
                    Else
                        result = result & "," & drdResults(0)
                    End If
                End If
            Loop

            With drdResults
                .Close()
                drdResults = Nothing
            End With

            With cmdToExecute
                .Dispose()
                cmdToExecute = Nothing
            End With
            ReturnValue = result

            Return ReturnValue
        Catch ex As Exception
            Call mdlGProc.gp_ExceptionHandler(ex)
        End Try
    End Function

    ''' <summary>
    ''' Finds the earliest and latest time entries for the selected project on this invoice and
    ''' redirects to the time page with that range.
    ''' </summary>
    Private Sub fp_ShowTimeEntryDetails()

        If Session("giAllowToUseTC") = False Then
            'Permission denied. Please contact your System Administrator.
            Alert.Show("You do not have permission to access this page.Please contact your System Administrator.", "alert")
            Exit Sub
        End If

        Proj = Me.lblProject.SelectedItem.Value
        InvoiceNo = Me.lblInvNum.Text

        ' A date range needs one project, so the "JOINT INV" entry or an empty value is refused.
        If Proj = "JOINT INV" Or Proj = "" Then
            Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & " from " & Session("gs_Project_CusLabels_0") & " List", "alert")
        Else
            ' Time entries are tied to the invoice through TransactionID; the ProjectID filter
            ' keeps a joint invoice to the chosen project.
            Me.DateFrom = Me.Get_Record("SELECT  min(TimeEntry.TEDATE)FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & Me.lblInvNum.Text.Trim.Replace("'", "''") & "'and TransactionTable.ProjectID='" & Proj.Replace("'", "''") & "'")
            Me.Dateto = Me.Get_Record("SELECT  max(TimeEntry.TEDATE)FROM TimeEntry INNER JOIN TransactionTable ON TimeEntry.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & Me.lblInvNum.Text.Trim.Replace("'", "''") & "'and TransactionTable.ProjectID='" & Proj.Replace("'", "''") & "'")

            Dim vp_DateToDisplay As String

            vp_DateToDisplay = FormatDateTime(DateFrom, DateFormat.ShortDate)

            ' When Get_Record returns Nothing the date stays at its default of 1/1/0001, and this
            ' check recognises that value formatted with the configured separator.
            If vp_DateToDisplay = "1" & gs_DateSeparator & "1" & gs_DateSeparator & "0001" Then
                'there are no jobs!
                Alert.Show("No time records are available for the selected Invoice.", "alert")
            Else
                Session("InvoiceDetailsURLPart1") = "../TimeExpense/TC1_AJAX.aspx?ShowTimeEntryDetails="
                ' Project, dates and invoice number are URL-encoded so separators and spaces in
                ' them survive the query string.
                Response.Redirect(Session("InvoiceDetailsURLPart1") & Server.UrlEncode(Proj) & "&DateFrom=" & Server.UrlEncode(CStr(DateFrom)) & "&DateTo=" & Server.UrlEncode(CStr(Dateto)) & "&InvoiceNo=" & Server.UrlEncode(InvoiceNo) & " ")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the time drill-down, but over ExpenseLog.ELdate and redirecting to the expense
    ''' page.
    ''' </summary>
    Private Sub fp_ShowExpenseEntryDetails()

        If Session("giAllowToUseEL") = False Then
            'Permission denied. Please contact your System Administrator.
            Alert.Show("You do not have permission to access this page.Please contact your System Administrator.", "alert")
            Exit Sub
        End If

        Proj = Me.lblProject.SelectedItem.Value
        InvoiceNo = Me.lblInvNum.Text

        ' As with time details, a specific project must be selected.
        If Proj = "JOINT INV" Or Proj = "" Then
            Alert.Show("Please select a " & Session("gs_Project_CusLabels_0") & " from " & Session("gs_Project_CusLabels_0") & " List", "alert")
        Else
            Me.DateFrom = Me.Get_Record("SELECT  min(ExpenseLog.ELdate)FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & Me.lblInvNum.Text.Trim.Replace("'", "''") & "'and TransactionTable.ProjectID='" & Proj.Replace("'", "''") & "' ")
            Me.Dateto = Me.Get_Record("SELECT  max(ExpenseLog.ELdate)FROM ExpenseLog INNER JOIN TransactionTable ON ExpenseLog.TransactionID=TransactionTable.TransactionID WHERE TransactionTable.TransactionInvNum  ='" & Me.lblInvNum.Text.Trim.Replace("'", "''") & "'and TransactionTable.ProjectID='" & Proj.Replace("'", "''") & "'")
            Dim vp_DateToDisplay As String

            vp_DateToDisplay = FormatDateTime(DateFrom, DateFormat.ShortDate)

            ' A default 1/1/0001 start date means no expense rows matched the invoice and project.
            If vp_DateToDisplay = "1" & gs_DateSeparator & "1" & gs_DateSeparator & "0001" Then
                'there are no jobs!
                Alert.Show("No Expense records are available for the selected Invoice.", "alert")
            Else
                Session("InvoiceDetailsURLPart1") = "../TimeExpense/EL1.aspx?ShowExpenseEntryDetails="
                Response.Redirect(Session("InvoiceDetailsURLPart1") & Server.UrlEncode(Proj) & "&DateFrom=" & Server.UrlEncode(CStr(DateFrom)) & "&DateTo=" & Server.UrlEncode(CStr(Dateto)) & "&InvoiceNo=" & Server.UrlEncode(InvoiceNo) & " ")
            End If
        End If

    End Sub

    ''' <summary>
    ''' The script closes the window and asks the opener to refresh itself; the try/catch covers an
    ''' opener that is gone or lacks RefreshOpener.
    ''' </summary>
    Private Sub fp_closeWindow()
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceDetails), "MyWin", ("<script language=Javascript>window.close(); " _
                                                                                            & "try{window.opener.RefreshOpener()}catch(e){window.close();};</script>"))
    End Sub

#End Region

    Protected Sub gridLinkedDocuments_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridLinkedDocuments.ItemDataBound
        ' Header and footer items have no FileLink control, so only data rows get a link.
        If CType(e.Item.FindControl("FileLink"), HyperLink) IsNot Nothing Then
            ' The text of the item's first cell is passed as FID to the file attachment page.
            CType(e.Item.FindControl("FileLink"), HyperLink).NavigateUrl = "../FileAttach/FileAttach.aspx?FID=" & e.Item.Cells(0).Text
        End If


    End Sub

    ''' <summary>
    ''' The image button and the text link share one security check before opening time details.
    ''' </summary>
    Protected Sub cmdViewTimeDetails_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdViewTimeDetails.Click
        If gf_GetSingleSecuritySetting(8, 31, 33) = False Then
            'Alter your access rights or speak to your System Administrator.
            Alert.Show("your security settings does not allow you to view time details.", "alert")
        Else
            Me.fp_ShowTimeEntryDetails()
        End If
    End Sub

    Protected Sub lnkViewTimeDetails_Click(sender As Object, e As System.EventArgs) Handles lnkViewTimeDetails.Click
        If gf_GetSingleSecuritySetting(8, 31, 33) = False Then
            'Alter your access rights or speak to your System Administrator.
            Alert.Show("your security settings does not allow you to view time details.", "alert")
        Else
            Me.fp_ShowTimeEntryDetails()
        End If

    End Sub
    ''' <summary>
    ''' The image button and the text link share one security check before opening expense details.
    ''' </summary>
    Protected Sub cmdViewExpenseDetails_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdViewExpenseDetails.Click
        If gf_GetSingleSecuritySetting(10, 31, 32) = False Then
            'Alter your access rights or speak to your System Administrator.
            Alert.Show("your security settings does not allow you to view expense details.", "alert")
        Else
            Me.fp_ShowExpenseEntryDetails()
        End If
    End Sub

    Protected Sub lnkViewExpenseDetails_Click(sender As Object, e As System.EventArgs) Handles lnkViewExpenseDetails.Click
        If gf_GetSingleSecuritySetting(10, 31, 32) = False Then
            'Alter your access rights or speak to your System Administrator.
            Alert.Show("your security settings does not allow you to view expense details.", "alert")
        Else
            Me.fp_ShowExpenseEntryDetails()
        End If
    End Sub

    ''' <summary>
    ''' Both close controls call the same routine, which registers the close script for the
    ''' response.
    ''' </summary>
    Protected Sub cmdClose_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_closeWindow()
    End Sub

    Protected Sub lnkClose_Click(sender As Object, e As System.EventArgs) Handles lnkClose.Click
        fp_closeWindow()
    End Sub

#Region " PRE-RENDER & CALCULATIONS"

    ''' <summary>
    ''' Runs on every request, so the help button and the help link always get their handlers,
    ''' including after postbacks.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Me.cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/invoice_details.htm',false)")
        Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/invoice_details.htm',false)")
    End Sub

#End Region

    ''' <summary>
    ''' Changing the selected project refreshes the type and terms labels for the new selection.
    ''' </summary>
    Private Sub lblProject_TextChanged(sender As Object, e As EventArgs) Handles lblProject.TextChanged
        fp_FillProjectRelatedlabels()
    End Sub
End Class
