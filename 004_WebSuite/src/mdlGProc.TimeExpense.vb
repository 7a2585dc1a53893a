Imports System.Web
Imports System.Web.UI.WebControls

Partial Public Module mdlGProc

    ''' <summary>
    ''' Fills the start and stop time lists with the clock times of one day, one item every
    ''' pIncrMinutes minutes; text and value are the invariant "h:mm tt" form the time card selects
    ''' by. pClearFirst empties the lists before they are filled.
    ''' </summary>
    Public Sub PopulateStartTimeAndEndTimeCombos(ByVal pStart As DropDownList, ByVal pStop As DropDownList, ByVal pIncrMinutes As Double, ByVal pClearFirst As Boolean)
        If pIncrMinutes <= 0 Then pIncrMinutes = 15
        If pClearFirst Then
            pStart.Items.Clear()
            pStop.Items.Clear()
        End If
        Dim sTime As String
        Dim dMinutes As Double = 0
        Do While dMinutes < 24 * 60
            sTime = Today.AddMinutes(dMinutes).ToString("h:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            pStart.Items.Add(New ListItem(sTime, sTime))
            pStop.Items.Add(New ListItem(sTime, sTime))
            dMinutes += pIncrMinutes
        Loop
    End Sub

    ''' <summary>
    ''' Logs a submitted entry in the workflow as pending (action 1) for its approver; from the
    ''' submit dialog (pPage) its choice is the action (withdraw 0, approve 2, reject 4) and its memo
    ''' the notes. pRecord is the entry's row (TimeEntry, ExpenseLog, InvReview) or, for purchase
    ''' orders and vendor bills, the value array SubmitForm builds with the record ID first.
    ''' pEmailTo receives the addresses to notify.
    ''' </summary>
    Public Sub gp_ProcessWorkFlow(ByVal pPage As System.Web.UI.Page, ByVal pRecord As Object, ByVal pObjectType As String, Optional ByVal pSubmitTo As String = Nothing, Optional ByRef pEmailTo() As String = Nothing)
        Dim sRecordID As String
        Dim iEntryType As enWorkFlowScreens
        Select Case pObjectType
            Case "TimeEntry"
                iEntryType = enWorkFlowScreens.TimeEntry
                sRecordID = CType(pRecord, DataRow)("TEID").ToString
            Case "ExpenseLog"
                iEntryType = enWorkFlowScreens.ExpenseLog
                sRecordID = CType(pRecord, DataRow)("ELID").ToString
            Case "InvReview"
                iEntryType = enWorkFlowScreens.Invoices
                sRecordID = CType(pRecord, DataRow)(0).ToString
            Case "PurchaseOrder"
                iEntryType = enWorkFlowScreens.Purchase_Order
                sRecordID = CType(pRecord, Object())(0) & ""
            Case Else
                iEntryType = enWorkFlowScreens.VendorBill
                sRecordID = CType(pRecord, Object())(0) & ""
        End Select
        Dim iAction As Integer = enWorkFlowAction.Pending
        Dim sNotes As String = ""
        If pPage IsNot Nothing Then
            If CType(pPage.FindControl("rbUnSubmit"), RadioButton).Checked Then iAction = 0
            If CType(pPage.FindControl("rbApprove"), RadioButton).Checked Then iAction = enWorkFlowAction.Approved
            If CType(pPage.FindControl("rbReject"), RadioButton).Checked Then iAction = enWorkFlowAction.Rejected
            sNotes = CType(pPage.FindControl("txtMemo"), TextBox).Text
        End If
        gf_WriteToWorkFlow(sRecordID, iEntryType, iAction, HttpContext.Current.Session("gs_UserID") & "", pSubmitTo & "", sNotes, "Billing and Payroll", pEmailTo)
    End Sub

    ''' <summary>
    ''' Previews a report with a selection formula in the report viewer window (as the time card
    ''' prints), or shows the reason it could not be made.
    ''' </summary>
    Public Sub fp_PrintReportWithFilters(ByVal pReportPath As String, ByVal pSelectionFormula As String)
        Dim pg As System.Web.UI.Page = CType(HttpContext.Current.CurrentHandler, System.Web.UI.Page)
        Dim sMsg As String = mdlReports.gp_PrintReportNET("PV", pReportPath, pSelectionFormula, 1, Nothing, Nothing)
        If sMsg <> "" Then
            Alert.Show(sMsg)
        Else
            pg.ClientScript.RegisterClientScriptBlock(GetType(mdlGProc), "MyWin", "<script language=Javascript>var RptWnd=window.open('../ReportCenter/Report_View.aspx','Report','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1,width=900');RptWnd.focus();</script>")
        End If
    End Sub
End Module
