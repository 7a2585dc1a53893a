' Rejects the selected workflow record, forwards it to the submit form, and prints workflow
' reports. fp_Reject reads the selection the page keeps in ViewState: RowSelected, LinkedRecordID,
' EntryType, WorkFlowType and EmpID. For each workflow type still open on the record, it sets the
' source table's ApprovalStatus to 4, writes a Rejected workflow entry, then reloads the grid. The
' forward handlers pass the same ViewState values to SubmitForm.aspx in the query string. The
' print links build a Crystal selection formula from the module and action filters, store it in
' Session, and open the report viewer window.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb

Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Drawing.Color
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic

Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

#Region "Controls"

#End Region
#Region "Procedures"
    Private Sub fp_Reject()

        ' Workflow types to reject. It stays Nothing unless the parent-grid query returns rows.
        Dim lar_SelectedEmpId() As String
        Try

            ' Both a selected row and a linked record are required. On an early exit, Finally
            ' repeats this test, so the grid is neither re-enabled nor reloaded.
            If (ViewState("RowSelected") = "" Or IsNothing(ViewState("RowSelected"))) OrElse (ViewState("LinkedRecordID") = "" Or IsNothing(ViewState("LinkedRecordID"))) Then
                Exit Sub
            End If
            ' Disabled while the updates run. Finally enables it again, even after an exception,
            ' because its selection test matches the one above.
            gridWorkFlow.Enabled = False
            Dim ls_Sql As String
            Dim ldt_Temp2 As DataTable
            Dim i, ii As Integer
            ' For a parent-grid row, every workflow type still pending on this record is
            ' collected, not only the type stored in ViewState.
            If ViewState("RowSelected") = "ParentGrid" Then
                ls_Sql = "SELECT WorkFlowType FROM WorkFlow WHERE "
                ls_Sql = ls_Sql + " EntryType = " & ViewState("EntryType")
                ls_Sql = ls_Sql + " AND LinkedRecordID = '" & ViewState("LinkedRecordID") & "'"
                ls_Sql = ls_Sql + " AND WorkFlowAction = " & enWorkFlowAction.Pending
                ls_Sql = ls_Sql + ";"

                ldt_Temp2 = gf_GetDataTable2(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), ls_Sql)
                For i = 0 To ldt_Temp2.Rows.Count - 1
                    ' ReDim Preserve grows the array by one slot for each returned row and keeps
                    ' the earlier entries.
                    ReDim Preserve lar_SelectedEmpId(i)
                    lar_SelectedEmpId(i) = ldt_Temp2.Rows(i)("WorkFlowType").ToString
                Next
            End If
            ' Used when no pending rows came back or the selection is a child row: falls back to
            ' the single stored WorkFlowType.
            If lar_SelectedEmpId Is Nothing Then
                ReDim lar_SelectedEmpId(0)
                lar_SelectedEmpId(0) = ViewState("WorkFlowType")
            End If
            For ii = 0 To lar_SelectedEmpId.Length - 1
                ' Joins each record to its latest entry for this workflow type, the row with the
                ' greatest LastUpdated per LinkedRecordID. It counts matches that are Pending or
                ' Forwarded. A count of 0 means nothing is open for this type, so the type is
                ' skipped.
                ls_Sql = "SELECT Count(*) FROM WorkFlow "
                ls_Sql = ls_Sql + " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                ls_Sql = ls_Sql + " FROM WorkFlow WHERE WorkFlowType = '" & lar_SelectedEmpId(ii) & "'"
                ls_Sql = ls_Sql + " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                ls_Sql = ls_Sql + " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_Sql = ls_Sql + " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                ls_Sql = ls_Sql + " WHERE "
                ls_Sql = ls_Sql + " EntryType = " & ViewState("EntryType")
                ls_Sql = ls_Sql + " AND WorkFlow.LinkedRecordID = '" & ViewState("LinkedRecordID") & "'"
                ls_Sql = ls_Sql + " AND WorkFlowType = '" & lar_SelectedEmpId(ii) & "'"
                ls_Sql = ls_Sql + " AND (WorkFlowAction = " & enWorkFlowAction.Pending & " OR WorkFlowAction = " & enWorkFlowAction.ForwardForApproval & ")"
                ls_Sql = ls_Sql + ";"

                ' ls_Sql is reused to hold the scalar result, which is then compared as the text
                ' "0".
                ls_Sql = gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal"))
                If ls_Sql = "0" Then Continue For

                ' Same latest-entry join, now looking for Rejected. Any match skips this type, so
                ' a second rejection is not written for it.
                ls_Sql = "SELECT Count(*) FROM WorkFlow "
                ls_Sql = ls_Sql + " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                ls_Sql = ls_Sql + " FROM WorkFlow WHERE WorkFlowType = '" & lar_SelectedEmpId(ii) & "'"
                ls_Sql = ls_Sql + " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                ls_Sql = ls_Sql + " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                ls_Sql = ls_Sql + " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                ls_Sql = ls_Sql + " WHERE "
                ls_Sql = ls_Sql + " EntryType = " & ViewState("EntryType")
                ls_Sql = ls_Sql + " AND WorkFlow.LinkedRecordID = '" & ViewState("LinkedRecordID") & "'"
                ls_Sql = ls_Sql + " AND WorkFlowType = '" & lar_SelectedEmpId(ii) & "'"
                ls_Sql = ls_Sql + " AND WorkFlowAction = " & enWorkFlowAction.Rejected
                ls_Sql = ls_Sql + ";"
                ls_Sql = gf_ExecuteQueryScalar(ls_Sql, HttpContext.Current.Session("cnGlobal"))
                If ls_Sql <> "0" Then Continue For
                If ViewState("EntryType") = enWorkFlowScreens.TimeEntry Then
                    'UPDATE TimeEntry 
                    'Reject selected TimeEnrty ie, change  its status to Rejected...
                    ls_Sql = "UPDATE TimeEntry SET "
                    ' Only rows whose status is 1 or 3 become 4, and other statuses keep their
                    ' value. The workflow entry below is written whatever this update changed.
                    ls_Sql += " ApprovalStatus = 4 "
                    ls_Sql += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND "
                    ls_Sql += " TEID = "
                    ' Jet needs a GUID literal, so an ID X becomes {guid {X}}. Other providers get
                    ' X as the quoted text '{X}'.
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_Sql = ls_Sql & " {guid {" & ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_Sql = ls_Sql & " '{" & ViewState("LinkedRecordID") & "}'"
                    End If
                    ls_Sql = ls_Sql + ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.TimeEntry, enWorkFlowAction.Rejected, Session("gs_UserID"), ViewState("EmpID"), "", lar_SelectedEmpId(ii), Nothing, Nothing, "", -1)

                ElseIf ViewState("EntryType") = enWorkFlowScreens.ExpenseLog Then
                    'ExpenseLog
                    ls_Sql = "UPDATE ExpenseLog SET "
                    ls_Sql += " ApprovalStatus = 4 "
                    ls_Sql += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND "
                    ls_Sql += " ELID = "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_Sql = ls_Sql & " {guid {" & ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_Sql = ls_Sql & " '{" & ViewState("LinkedRecordID") & "}'"
                    End If
                    ls_Sql = ls_Sql + ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.ExpenseLog, enWorkFlowAction.Rejected, Session("gs_UserID"), ViewState("EmpID"), "", lar_SelectedEmpId(ii), Nothing, Nothing, "", -1)

                ElseIf ViewState("EntryType") = enWorkFlowScreens.Invoices Then
                    ' Invoices match on the invoice number as plain text rather than a GUID. Only
                    ' rows with no PayID are changed, and the current user is stamped as
                    ' ApprovedBy.
                    ls_Sql = "UPDATE TransactionTable SET "
                    ls_Sql += " ApprovalStatus = 4, "
                    ls_Sql += " ApprovedBy = '" & Session("gs_UserID") & "'"
                    ls_Sql += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND "
                    ls_Sql += " TransactionInvNum= '" & ViewState("LinkedRecordID") & "' AND (PayID IS NULL) "
                    ls_Sql += ";"
                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Invoices, enWorkFlowAction.Rejected, Session("gs_UserID"), ViewState("EmpID"), "", lar_SelectedEmpId(ii), Nothing, Nothing, "", -1)

                ElseIf ViewState("EntryType") = enWorkFlowScreens.PTO Then
                    ' PTO, purchase orders and vendor bills also stamp ApprovedBy with the current
                    ' user, unlike the time entry and expense updates above.
                    ls_Sql = "UPDATE PTORequests SET ApprovalStatus= 4, ApprovedBy=" & "'" & Session("gs_UserID") & "'"
                    ls_Sql += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND PTOID = "

                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_Sql = ls_Sql & " {guid {" & ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_Sql = ls_Sql & " '{" & ViewState("LinkedRecordID") & "}'"
                    End If
                    ls_Sql += ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.PTO, enWorkFlowAction.Rejected, Session("gs_UserID"), ViewState("EmpID"), "", lar_SelectedEmpId(ii), Nothing, Nothing, "", -1)

                ElseIf ViewState("EntryType") = enWorkFlowScreens.Purchase_Order Then
                    ls_Sql = "UPDATE PurchaseOrder SET ApprovalStatus= 4, ApprovedBy=" & "'" & Session("gs_UserID") & "'"
                    ls_Sql += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND POID = "

                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_Sql = ls_Sql & " {guid {" & ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_Sql = ls_Sql & " '{" & ViewState("LinkedRecordID") & "}'"
                    End If
                    ls_Sql += ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Purchase_Order, enWorkFlowAction.Rejected, Session("gs_UserID"), ViewState("EmpID"), "", lar_SelectedEmpId(ii), Nothing, Nothing, "", -1)

                ElseIf ViewState("EntryType") = enWorkFlowScreens.VendorBill Then
                    'UPDATE VendorBill 
                    ls_Sql = "UPDATE VendorBill SET ApprovalStatus= 4, ApprovedBy=" & "'" & Session("gs_UserID") & "'"
                    ls_Sql += " WHERE (ApprovalStatus = 1 OR ApprovalStatus = 3) AND VendorBillID = "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ls_Sql = ls_Sql & " {guid {" & ViewState("LinkedRecordID") & "}}"
                    Else
                        ls_Sql = ls_Sql & " '{" & ViewState("LinkedRecordID") & "}'"

                    End If
                    ls_Sql += ";"

                    gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), ls_Sql)
                    gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.VendorBill, enWorkFlowAction.Rejected, Session("gs_UserID"), ViewState("EmpID"), "", lar_SelectedEmpId(ii), Nothing, Nothing, "", -1)
                End If
            Next

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' Same test as at the start: the grid is restored and reloaded only when a selection
            ' existed.
            If (ViewState("RowSelected") = "" Or IsNothing(ViewState("RowSelected"))) OrElse (ViewState("LinkedRecordID") = "" Or IsNothing(ViewState("LinkedRecordID"))) Then
            Else
                gridWorkFlow.Enabled = True
                ' Reloads with True as the first argument, while the refresh handlers pass False.
                fp_getDetailsInGrid(True, "", False, Nothing)
            End If
        End Try
    End Sub

    
#End Region

    ''' <summary>
    ''' The image button and the text link both reach the same reject routine.
    ''' </summary>
    Protected Sub cmdReject_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdReject.Click
        fp_Reject()
    End Sub

    Protected Sub lnkReject_Click(sender As Object, e As System.EventArgs) Handles lnkReject.Click
        fp_Reject()
    End Sub

    
    Protected Sub cmdForward_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdForward.Click
        ' Response.Redirect with one argument ends the current request, so the session flag has to
        ' be set before it.
        Session("FROM_Workflow") = True
        ' ViewState values are joined into the URL as they stand. With no selection, the
        ' parameters arrive empty.
        Response.Redirect("../TimeExpense/SubmitForm.aspx?pLinkedRecordID=" & ViewState("LinkedRecordID") & "&pEntryType=" & ViewState("EntryType") & "&pWorkFlowType=" & ViewState("WorkFlowType") & "&pEmpID=" & ViewState("EmpID") & "")
    End Sub

    Protected Sub lnkForward_Click(sender As Object, e As System.EventArgs) Handles lnkForward.Click
        Session("FROM_Workflow") = True
        Response.Redirect("../TimeExpense/SubmitForm.aspx?pLinkedRecordID=" & ViewState("LinkedRecordID") & "&pEntryType=" & ViewState("EntryType") & "&pWorkFlowType=" & ViewState("WorkFlowType") & "&pEmpID=" & ViewState("EmpID") & "")
    End Sub

    Protected Sub lnkPrintWF1_Click(sender As Object, e As System.EventArgs) Handles lnkPrintWF1.Click
        fp_PrintWorkFlowReport("WorkFlow\WorkFlow.rpt")
    End Sub

    Protected Sub lnkPrintWF2_Click(sender As Object, e As System.EventArgs) Handles lnkPrintWF2.Click
        fp_PrintWorkFlowReport("WorkFlow\WorkFlow History.rpt")
    End Sub

    Private Sub fp_PrintWorkFlowReport(str_RptName As String)
        Dim intI As Short
        Dim ls_GroupName As String
        Dim ls_Formula(), ls_GroupField() As String
        Dim ls_Filename As String
        Dim ls_Parameter As String
        Dim ls_Path As String
        Dim ls_Condition As String
        Dim ls_RptTitle As String
        Dim ls_SelFormula As String
        Dim ls_SuccessMsg As String

        Try
            ls_Condition = ""
            Session("ls_SelFormula") = ""

            ' A module value of "0" means no module filter. For a DropDownList, Text returns the
            ' selected value, so both reads agree.
            If cmbModuleId.Text <> "0" Then

                ' Module 8 with action 2 gives "{WorkFlow.EntryType} = 8 AND
                ' {WorkFlow.WorkFlowAction} = 2". Action alone gives only the WorkFlowAction
                ' clause.
                Session("ls_SelFormula") = "{WorkFlow.EntryType} = " & cmbModuleId.SelectedValue
                
            End If
            If cmbActionType.Text <> "-1" Then
                    If Session("ls_SelFormula") <> "" Then
                        Session("ls_SelFormula") += " AND "
                    End If
                Session("ls_SelFormula") += " {WorkFlow.WorkFlowAction} = " & cmbActionType.SelectedValue
            End If

            ls_SelFormula = ""
            ls_GroupName = ""
            ls_Filename = ""
            intI = 0
            ls_GroupField = Nothing
            ls_Formula = Nothing
            ls_Path = ""

            ls_Parameter = "{?PARAM"

            ls_SuccessMsg = ""

            ' An empty report name jumps to the exit label, so nothing is printed.
            If str_RptName = "" Then
                GoTo Exit_Sub_Report_Error
            End If

            ' Joining an empty string turns a Nothing session value into "" before it is passed to
            ' the print routine.
            ls_SelFormula = Session("ls_SelFormula") & "".ToString

            Try

                ls_Path = Session("ReportsPath") & "\" & str_RptName
                ' The title comes from the file name, for example "WorkFlow History". Stripping
                ' spaces and punctuation gives "WorkFlowHistory", which becomes the browser window
                ' name. Opening the same report again reuses that window.
                ls_RptTitle = IO.Path.GetFileNameWithoutExtension(ls_Path)
                Dim ls_var As String = ""
                ls_var = ls_RptTitle
                ls_var = Replace(ls_var, " ", "")
                ls_var = Replace(ls_var, "(", "")
                ls_var = Replace(ls_var, ")", "")
                ls_var = Replace(ls_var, "-", "")
                ls_var = Replace(ls_var, ",", "")
                ls_var = Replace(ls_var, "-", "")
                ls_var = Replace(ls_var, "&", "")
                ls_var = Replace(ls_var, "+", "")


                ' An empty return opens the viewer. The text "False" shows nothing. Any other text
                ' is shown to the user as an alert.
                ls_SuccessMsg = gp_PrintReportNET("PV", ls_Path, ls_SelFormula, intI, ls_GroupField, ls_Formula, "", True, "", False, Nothing, "", False, False, "", Nothing, "", "")


                If ls_SuccessMsg <> "" Then
                    If ls_SuccessMsg <> "False" Then
                        ' JavaScriptStringEncode escapes quotes and line breaks, so the message
                        ' cannot end the alert's string literal early.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "Alert Message", _
                        "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_SuccessMsg) & "' ); </script>")
                    End If
                Else


                    ' Opens the report viewer 900 wide and 800 high at left 70, top 20, with
                    ' scrollbars and resizing.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "MyWin", _
                     "<script language=Javascript> var RptWnd=window.open('../ReportCenter/Report_View.aspx','" & ls_var & "','status=0,top=20,left=70,toolbar=0,height=" & 800 & ",scrollbars=1,resizable=1, " & _
                             "width=" & 900 & "');RptWnd.focus();</script>")


                End If
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            Finally
            End Try
' Target of the GoTo above. It sits inside the outer Try, so the jump only skips the printing
' block.
Exit_Sub_Report_Error:

        Catch ex As Exception
            ' The outer handler covers the filter and formula setup. The inner one covers building
            ' the path and printing.
            gp_ExceptionHandler(ex)
        Finally
        End Try
    End Sub
End Class
