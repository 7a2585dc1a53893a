' Turns raw report field names and stored codes into readable labels, and runs a report viewer
' page whose report documents live in session state. fp_MakeEasyFieldName maps a field or formula
' name, sometimes per table, to a caption, and fp_MakeEasyFieldValue maps coded values such as pay
' methods or "-1" flags to words. On the first request the viewer's Load handler fills the sort
' list with captions for the report's sort fields, shows a record count and sets Excel export
' options. On data binding, fp_ReLinkReport attaches the report chosen by lblReportIndex from the
' session list "ReportObjects". The sort buttons change the direction of the chosen sort field and
' refresh the viewer, which relies on the list order matching the report's sort field order.
Imports System.Web

Partial Public Class Report_View
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Matches the trimmed, upper-cased name against labels that are also upper-cased, so case does
    ''' not matter but spelling and inner spaces do. Unknown names come back as passed. If anything
    ''' throws, for example on a Nothing FilterName, the Catch also returns FilterName.
    ''' </summary>
    Public Function fp_MakeEasyFieldName(ByRef FilterName As String, ByRef TableName As String)
        Try
            Dim xTemp As String
            Select Case FilterName.Trim.ToUpper
                Case "ClientSince".ToUpper()
                    xTemp = "Client Since"
                Case "EmpDateHired".ToUpper()
                    xTemp = "Date Hired"
                Case "Status".ToUpper()
                    xTemp = "Client Status"
                Case "EmpManager".ToUpper()
                    xTemp = "Employee Manager"
                Case "ELDate".ToUpper()
                    xTemp = "Expense Date"
                Case "PayDate".ToUpper()
                    xTemp = "Payment Date"
                Case "ProjectStartDate".ToUpper()
                    xTemp = "Project Start Date"
                Case "TEDate".ToUpper()
                    ' TableName is compared exactly as passed, so "TimeExpense" in mixed case
                    ' falls to the Else caption. fp_SetSortCombo passes an empty TableName, so
                    ' from there TEDate always reads "Time Entry Date".
                    If TableName = "TIMEEXPENSE" Then
                        xTemp = "Time & ExpenseLog Date"
                    Else
                        xTemp = "Time Entry Date"
                    End If
                Case "TransactionDate".ToUpper()
                    xTemp = "Transaction Date"
                Case "InvoiceDate".ToUpper()
                    xTemp = "Invoice Date"
                Case "ActivityID".ToUpper()
                    xTemp = "Activity ID"
                Case "ActivityBillable".ToUpper()
                    xTemp = "Activity Billable"
                Case "AGID".ToUpper()
                    xTemp = "Activity Group"
                Case "BudgetID".ToUpper()
                    xTemp = "Budget ID"
                Case "ClientID".ToUpper()
                    xTemp = "Client ID"
                Case "ClientZip".ToUpper()
                    xTemp = "Client Zip Code"
                Case "CGID".ToUpper()
                    xTemp = "Client Group"
                Case "EmpDepartment".ToUpper()
                    xTemp = "Employee Department"
                Case "EmpTitle".ToUpper()
                    xTemp = "Employee Title"
                Case "EGID".ToUpper()
                    xTemp = "Employee Group"
                Case "ExpID".ToUpper()
                    xTemp = "Expense ID"
                Case "XGID".ToUpper()
                    xTemp = "Expense Group"
                Case "ELBillable".ToUpper()
                    xTemp = "Expense Billable"
                Case "ELBilled".ToUpper()
                    xTemp = "Expense Billed Status"
                Case "ELFlag1".ToUpper()
                    xTemp = "Expense Log Flag 1"
                Case "ELFlag2".ToUpper()
                    xTemp = "Expense Log Flag 2"
                Case "ELFlag3".ToUpper()
                    xTemp = "Expense Log Flag 3"
                Case "ELPosted".ToUpper()
                    xTemp = "Expense Approved"
                Case "ProjectID".ToUpper()
                    xTemp = "Project ID"
                Case "FSID".ToUpper()
                    xTemp = "Fee Schedule ID"
                Case "PayID".ToUpper()
                    xTemp = "Payment ID"
                Case "PayRetainer".ToUpper()
                    xTemp = "Payment Retainer"
                Case "ProjectConType".ToUpper()
                    xTemp = "Contract Type"
                Case "ProjectStatus".ToUpper()
                    xTemp = "Project Status"
                Case "PGID".ToUpper()
                    xTemp = "Project Group"
                Case "TEBill".ToUpper()
                    ' For TEBill and the other TE flag fields below, only TIMEENTRY gets the
                    ' time-entry wording. Any other table, including an empty name, gets the
                    ' combined Time/Expense wording.
                    If TableName = "TIMEENTRY" Then
                        xTemp = "Time Entry Billable"
                    Else
                        xTemp = "Time/Expense Billable"
                    End If
                Case "TEBillStatus".ToUpper()
                    If TableName = "TIMEENTRY" Then
                        xTemp = "Time Entry Bill Status"
                    Else
                        xTemp = "Time/Expense Bill Status"
                    End If
                Case "EmployeeID".ToUpper()
                    ' On the PROJECT table this field is captioned as the project manager; on
                    ' every other table, including an empty name, it is a plain Employee ID.
                    If TableName = "PROJECT" Then
                        xTemp = "Project Manager"
                    Else
                        xTemp = "Employee ID"
                    End If
                Case "TEXtraWork".ToUpper()
                    xTemp = "Extra Work"
                Case "TEPosted".ToUpper()
                    If TableName = "TIMEENTRY" Then
                        xTemp = "Time Entry Approved"
                    Else
                        xTemp = "Time/Expense Approved"
                    End If
                Case "TEFlag1".ToUpper()
                    If TableName = "TIMEENTRY" Then
                        xTemp = "Time Entry Flag 1"
                    Else
                        xTemp = "Time/Expense Flag 1"
                    End If
                Case "TEFlag2".ToUpper()
                    If TableName = "TIMEENTRY" Then
                        xTemp = "Time Entry Flag 2"
                    Else
                        xTemp = "Time/Expense Flag 2"
                    End If
                Case "TEFlag3".ToUpper()
                    If TableName = "TIMEENTRY" Then
                        xTemp = "Time Entry Flag 3"
                    Else
                        xTemp = "Time/Expense Flag 3"
                    End If
                Case "TEOT".ToUpper()
                    xTemp = "Overtime"
                Case "TransactionInvNum".ToUpper()
                    xTemp = "Invoice Number"
                Case "ParentProjectID".ToUpper()
                    xTemp = "Parent Project ID"
                Case "EmpOther1".ToUpper(), "EmpOther2".ToUpper(), "EmpOther3".ToUpper(), "EmpOther4".ToUpper(), "EmpOther5".ToUpper()
                    ' The last non-space character of the name is the number. For example, "EmpOther3" gives
                    ' "Employee Other 3".
                    xTemp = "Employee Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                ' Uses the same last-character rule as the employee case, so "ClientOther5" gives
                ' "Client Other 5". The trimmed name always has at least one character here, so
                ' the Substring start is in range.
                Case "ClientOther1".ToUpper(), "ClientOther2".ToUpper(), "ClientOther3".ToUpper(), "ClientOther4".ToUpper(), "ClientOther5".ToUpper()
                    xTemp = "Client Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                ' This group runs to seven names, so "ProjectOther7" gives "Project Other 7".
                Case "ProjectOther1".ToUpper(), "ProjectOther2".ToUpper(), "ProjectOther3".ToUpper(), "ProjectOther4".ToUpper(), "ProjectOther5".ToUpper(), "ProjectOther6".ToUpper(), "ProjectOther7".ToUpper()
                    xTemp = "Project Other " & FilterName.Trim.Substring(FilterName.Trim.Length - 1, 1)
                Case "PayMethod".ToUpper()
                    xTemp = "Payment Method"
                Case "IsInActive".ToUpper()
                    ' Unlike the table checks above, TableName is upper-cased here, so "Activity"
                    ' also matches. Any other table, including an empty one, is captioned as an
                    ' expense.
                    If TableName.ToUpper = "ACTIVITY" Then
                        xTemp = "Activity Is Inactive"
                    Else
                        xTemp = "Expense Is Inactive"
                    End If
                ' Formula names must match character for character after upper-casing, spaces and
                ' braces included. The client-grouped and project-grouped sums both read as Amount
                ' Billed.
                Case ("Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ClientID})").ToUpper, "Sum ({TransactionTable.TransactionInvBillAmt}, {TransactionTable.ProjectID})".ToUpper
                    xTemp = "Amount Billed"
                Case ("Sum ({@Amount}, {TimeEntry.EmployeeID})").ToUpper
                    xTemp = "Billable Amount"
                Case "DataTbl".ToUpper
                    xTemp = "Entry Type"
                Case "LineNumber".ToUpper
                    xTemp = "Entry Line Number"
                Case "Maximum ({VendorBill.BillNumber}, {TimeExpense.VendorBillID})".ToUpper
                    xTemp = "Vendor Bill Number"
                ' The doubled quotes stand for one quote inside the VB string, so the name to
                ' match contains MONTHLY in quotes.
                Case "MAXIMUM ({TRANSACTIONTABLE.INVOICEDATE}, {TRANSACTIONTABLE.INVOICEDATE}, ""MONTHLY"")".ToUpper
                    xTemp = "Invoice Date Month"
                Case "Maximum ({TransactionTable.ProjectID}, {TransactionTable.TransactionInvNum})".ToUpper
                    xTemp = "Project ID On Invoice"
                Case "Maximum ({@Emp_Name}, {@Emp_Name})".ToUpper
                    xTemp = "Employee Name"
                ' Falls back to the name as passed, not the trimmed upper-case form used for
                ' matching, so an unknown " foo " keeps its spaces.
                Case Else
                    xTemp = FilterName
            End Select
            fp_MakeEasyFieldName = xTemp
        Catch ex As Exception
            fp_MakeEasyFieldName = FilterName
        End Try
    End Function

    ''' <summary>
    ''' Translates a stored value of a given field into display text. FieldName is trimmed and
    ''' upper-cased before matching, but Value is compared exactly and not trimmed, so " -1" or "p"
    ''' are not recognized. Fields without a case, and any exception, return Value unchanged.
    ''' </summary>
    Public Function fp_MakeEasyFieldValue(ByRef FieldName As String, ByRef Value As String)
        Try
            Dim xTemp As String
            Select Case (FieldName.Trim.ToUpper)
                Case "PAYMETHOD"
                    ' Pay method codes are strings: "A" is a letter code, and "10" and "11" have
                    ' no case, so they come back as the raw code. Codes 1 and 13 both take their
                    ' text from the session entry "CMainCheck", with 13 adding an "E-" prefix.
                    Select Case Value
                        Case "1"
                            xTemp = HttpContext.Current.Session("CMainCheck")
                        Case "2"
                            xTemp = "Cash"
                        Case "3"
                            xTemp = "Credit"
                        Case "4"
                            xTemp = "Writeoff"
                        Case "5"
                            xTemp = "Other"
                        Case "6"
                            xTemp = "Debit"
                        Case "7"
                            xTemp = "Credit Card"
                        Case "8"
                            xTemp = "EFT"
                        Case "9"
                            xTemp = "Money Order"
                        Case "A"
                            xTemp = "Use Retainer"
                        Case "12"
                            xTemp = "PayPal"
                        Case "13"
                            xTemp = "E-" & Session("CMainCheck")
                        Case "14"
                            xTemp = "Wire Transfer"
                        Case Else
                            xTemp = Value
                    End Select
                Case "TEBILL"
                    ' Flag fields use "-1", VB's numeric True. Only that exact string gives the
                    ' positive caption; every other value, including "0", an empty string or
                    ' "True", gives the negative one.
                    If Value = "-1" Then
                        xTemp = "Billable"
                    Else
                        xTemp = "Non-Billable"
                    End If
                Case "ActivityBillable".ToUpper
                    If Value = "-1" Then
                        xTemp = "Billable"
                    Else
                        xTemp = "Non-Billable"
                    End If
                Case "ELBillable".ToUpper
                    If Value = "-1" Then
                        xTemp = "Billable"
                    Else
                        xTemp = "Non-Billable"
                    End If
                Case "ELBilled".ToUpper
                    ' Bill status fields treat "P" as billed. Any other code, lowercase "p"
                    ' included, shows as Un-Billed.
                    If Value = "P" Then
                        xTemp = "Billed"
                    Else
                        xTemp = "Un-Billed"
                    End If
                Case "ELPosted".ToUpper
                    If Value = "-1" Then
                        xTemp = "Yes"
                    Else
                        xTemp = "No"
                    End If
                Case "PayRetainer".ToUpper
                    If Value = "-1" Then
                        xTemp = "Yes"
                    Else
                        xTemp = "No"
                    End If
                Case "TEBillStatus".ToUpper
                    If Value = "P" Then
                        xTemp = "Billed"
                    Else
                        xTemp = "Un-Billed"
                    End If
                Case "TEXtraWork".ToUpper
                    If Value = "-1" Then
                        xTemp = "Yes"
                    Else
                        xTemp = "No"
                    End If
                Case "TEPosted".ToUpper
                    If Value = "-1" Then
                        xTemp = "Yes"
                    Else
                        xTemp = "No"
                    End If
                Case "TEOT".ToUpper
                    If Value = "-1" Then
                        xTemp = "Yes"
                    Else
                        xTemp = "No"
                    End If
                Case Else
                    xTemp = Value
            End Select
            fp_MakeEasyFieldValue = xTemp
        Catch ex As Exception
            fp_MakeEasyFieldValue = Value
        End Try
    End Function

    ''' <summary>
    ''' Whenever the viewer data-binds, fp_ReLinkReport sets its ReportSource from the session list.
    ''' </summary>
    Protected Sub CrystalReportViewer1_DataBinding(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.DataBinding
        fp_ReLinkReport()
    End Sub

    Protected Sub CrystalReportViewer1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles CrystalReportViewer1.Load
        ' The sort list, record count label and export options are set up only on the first
        ' request. Running fp_SetSortCombo on a postback would append the captions a second time.
        If Not Page.IsPostBack Then
            fp_SetSortCombo()
            lblTotalRecords.Text = "Total Records: " & fp_GetTotalRecords()
            fp_OverRideExcelExportOptions()
        End If
        ' These two viewer settings are applied on every load, postbacks included: the parameter
        ' panel toggle is hidden, and parameter values are reused when the report refreshes.
        CrystalReportViewer1.HasToggleParameterPanelButton = False
        CrystalReportViewer1.ReuseParameterValuesOnRefresh = True
    End Sub

    Protected Sub CrystalReportViewer1_Navigate(ByVal source As Object, ByVal e As CrystalDecisions.Web.NavigateEventArgs) Handles CrystalReportViewer1.Navigate

    End Sub

    ''' <summary>
    ''' Takes the report at the position held in lblReportIndex from the ArrayList in session
    ''' "ReportObjects" and hands it to the viewer; for example, index "2" picks the third stored
    ''' report. The label text is converted to an Integer implicitly. A non-numeric or out-of-range
    ''' index throws inside Try and is swallowed, which leaves the viewer's source unchanged and
    ''' shows no alert.
    ''' </summary>
    Protected Sub fp_ReLinkReport()
        Try
            Dim xIndex As String = lblReportIndex.Text
            Dim xReportDocument As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim xReportCollection As New ArrayList
            ' This replaces the new ArrayList. If the session list is gone, no report is attached
            ' and the alert below shows, as it also does when the stored entry itself is Nothing.
            xReportCollection = Session("ReportObjects")
            If xReportCollection Is Nothing Then
                xReportDocument = Nothing
            Else
                xReportDocument = xReportCollection.Item(xIndex)
            End If
            CrystalReportViewer1.ReportSource = xReportDocument
            ' The script block is keyed by the page type and "Alert Message", so it is emitted at
            ' most once per response even if this runs more than once.
            If CrystalReportViewer1.ReportSource Is Nothing Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Report_View), "Alert Message", "<script language=Javascript> alert('Your session was expired. Please reopen your Report/Invoice.' ); </script>")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub CrystalReportViewer1_ReportPartBookmarkNavigation(ByVal source As Object, ByVal e As CrystalDecisions.Web.ReportPartBookmarkNavigationEventArgs) Handles CrystalReportViewer1.ReportPartBookmarkNavigation

    End Sub

    ''' <summary>
    ''' On a viewer refresh, the session entry "currentReport" is preferred and "crReportDocument"
    ''' is used only when it is absent. The chosen document goes to fp_SetViewerParam; fp_SortReport
    ''' picks its document the same way.
    ''' </summary>
    Protected Sub CrystalReportViewer1_ReportRefresh(ByVal source As Object, ByVal e As CrystalDecisions.Web.ViewerEventArgs) Handles CrystalReportViewer1.ReportRefresh
        Try
            Dim _ReportDocument As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            If Session("currentReport") Is Nothing Then
                _ReportDocument = HttpContext.Current.Session("crReportDocument")
            Else
                _ReportDocument = HttpContext.Current.Session("currentReport")
            End If
            fp_SetViewerParam(_ReportDocument)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub CrystalReportViewer1_Search(ByVal source As Object, ByVal e As CrystalDecisions.Web.SearchEventArgs) Handles CrystalReportViewer1.Search

    End Sub

    Protected Sub CrystalReportViewer1_ViewZoom(ByVal source As Object, ByVal e As CrystalDecisions.Web.ZoomEventArgs) Handles CrystalReportViewer1.ViewZoom

    End Sub

    ''' <summary>
    ''' Adds one caption per report sort field, in the report's own order, so the combo's
    ''' SelectedIndex is the SortFields index that fp_SortReport uses. The report comes from the
    ''' crReportDocument field when it has a file name, otherwise from session "currentReport". If
    ''' neither yields a document, the property access throws and is swallowed, leaving the combo
    ''' empty and still enabled.
    ''' </summary>
    Public Sub fp_SetSortCombo()
        Try
            Dim xReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim xTemp As String
            If crReportDocument.FileName <> "" Then
                xReportDocument = crReportDocument
            Else
                xReportDocument = HttpContext.Current.Session("currentReport")
            End If
            ' A report without sort fields disables the whole sort area, so the buttons cannot
            ' call fp_SortReport with an index that has no field.
            If xReportDocument.DataDefinition.SortFields.Count = 0 Then
                cmbSort.Enabled = False
                btnSortAsc.Enabled = False
                btnSortDesc.Enabled = False
                lblSortText.Enabled = False
            Else
                For mySortFields As Integer = 0 To xReportDocument.DataDefinition.SortFields.Count - 1
                    ' An empty TableName is passed, so table-dependent names get their non-table
                    ' caption; for example, "EmployeeID" is shown as "Employee ID".
                    xTemp = fp_MakeEasyFieldName(xReportDocument.DataDefinition.SortFields(mySortFields).Field.Name, "")
                    cmbSort.Items.Add(xTemp)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' pSortIndex is the combo position. With nothing selected it is -1, the SortFields lookup
    ''' throws, and the Catch leaves the sort as it was. Any direction other than "ASC" sorts
    ''' descending, which is how the "DES" from btnSortDesc is handled.
    ''' </summary>
    Protected Sub fp_SortReport(ByVal pSortIndex As Integer, ByVal pSrtDirection As String)
        Try
            Dim xReportDocument As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            If Session("currentReport") Is Nothing Then
                xReportDocument = HttpContext.Current.Session("crReportDocument")
            Else
                xReportDocument = HttpContext.Current.Session("currentReport")
            End If
            If pSrtDirection = "ASC" Then
                xReportDocument.DataDefinition.SortFields(pSortIndex).SortDirection = CrystalDecisions.Shared.SortDirection.AscendingOrder
                ' The button for the direction just applied is disabled and the other is enabled,
                ' so the two buttons alternate after each click.
                btnSortAsc.Enabled = False
                btnSortDesc.Enabled = True
            Else
                xReportDocument.DataDefinition.SortFields(pSortIndex).SortDirection = CrystalDecisions.Shared.SortDirection.DescendingOrder
                btnSortDesc.Enabled = False
                btnSortAsc.Enabled = True
            End If
            ' The changed document goes through fp_SetViewerParam, and then the viewer is
            ' refreshed so it redraws in the new order.
            fp_SetViewerParam(xReportDocument)
            CrystalReportViewer1.RefreshReport()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the Excel export format options on the report's client document so that page areas are
    ''' exported for each page. It chooses the document the same way as fp_SetSortCombo:
    ''' crReportDocument when it has a file name, otherwise session "currentReport".
    ''' </summary>
    Public Sub fp_OverRideExcelExportOptions()
        Try
            Dim xReportDocument As CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim clientDoc As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
            If crReportDocument.FileName <> "" Then
                xReportDocument = crReportDocument
            Else
                xReportDocument = HttpContext.Current.Session("currentReport")
            End If
            Dim xformatOptions As CrystalDecisions.ReportAppServer.ReportDefModel.ExcelExportFormatOptions
            ' The COM class ID of ExcelExportFormatOptions; the options object is made directly
            ' (Mono cannot create COM objects from a class ID).
            Dim xReportObjectIdentifier As New System.Guid("D3E15E5A-9A3E-43A2-8A81-ECA7D3BB78CB")
            xformatOptions = New CrystalDecisions.ReportAppServer.ReportDefModel.ExcelExportFormatOptions
            clientDoc = xReportDocument.ReportClientDocument
            xformatOptions.ExportPageAreaPairType = CrystalDecisions.ReportAppServer.ReportDefModel.CrExportPageAreaKindEnum.crExportPageAreaKindForEachPage 'ExportPageAreaKindForEachPage
            ' Registering the options under the MS Excel format makes them apply to Excel exports
            ' of this document. Any error here is swallowed, which leaves the export options as
            ' they were.
            clientDoc.ExportOptionsController.SetFormatOptions(CrystalDecisions.ReportAppServer.ReportDefModel.CrReportExportFormatEnum.crReportExportFormatMSExcel, xformatOptions)
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub btnSortAsc_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSortAsc.Click
        ' The combo position is passed straight through as the sort field index, which depends on
        ' fp_SetSortCombo having filled the list in SortFields order.
        fp_SortReport(cmbSort.SelectedIndex, "ASC")
    End Sub

    Protected Sub btnSortDesc_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSortDesc.Click
        ' The string "DES" is not checked for; it sorts descending only because it is not "ASC".
        fp_SortReport(cmbSort.SelectedIndex, "DES")
    End Sub

End Class
