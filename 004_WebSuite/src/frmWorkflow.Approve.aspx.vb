' Approves the workflow entry picked in either grid of the workflow page, once for each workflow
' type that still needs approval. The selection handlers store the record key, entry type,
' workflow type and employee ID in ViewState, and fp_Approve reads them from there. For a parent
' grid row it first collects every pending workflow type of the record. For each type it checks
' whether that type's latest workflow row is already Approved, and if not, and the session grants
' the matching permission, it updates the source table's approval fields and logs an Approved
' workflow entry. Both approve controls call the same routine, and the grid is reloaded
' afterwards.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.DBNull
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.UI

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource


Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Nothing is written, and no message is shown, when no row is selected, when the entry type
    ''' matches no branch, or when the session lacks the needed approve flag.
    ''' </summary>
    Private Sub fp_Approve()
        Dim l_strSQL As String
        Dim l_strWorkFlowTypeList() As String
        Dim l_rsTmp As DataTable
        Dim l_i As Integer
        Dim l_j As Integer
        Dim lErr As Exception

        Try

            ' ViewState returns Object, so a missing key also compares equal to an empty string
            ' here; either way the routine stops before building any SQL.
            If (ViewState("RowSelected") = "" Or IsNothing(ViewState("RowSelected"))) OrElse (ViewState("LinkedRecordID") = "" Or IsNothing(ViewState("LinkedRecordID"))) Then
                Exit Sub
            End If

            l_strSQL = ""

            ' Only a parent grid row gathers every pending workflow type for the record; a child
            ' grid row approves just the one type it shows.
            If ViewState("RowSelected") = "ParentGrid" Then
                l_strSQL = "SELECT WorkFlowType FROM WorkFlow WHERE "
                l_strSQL = l_strSQL & " EntryType = " & ViewState("EntryType")
                l_strSQL = l_strSQL & " AND LinkedRecordID = '" & ViewState("LinkedRecordID") & "'"
                l_strSQL = l_strSQL & " AND WorkFlowAction = " & enWorkFlowAction.Pending
                l_strSQL = l_strSQL & ";"
                l_rsTmp = gf_GetDataTable2(HttpContext.Current.Session("cnGlobal"), l_strSQL)
                ' The array grows by one slot per returned row; with no rows it stays Nothing,
                ' which the check below relies on.
                For l_i = 0 To l_rsTmp.Rows.Count - 1
                    ReDim Preserve l_strWorkFlowTypeList(l_i)
                    l_strWorkFlowTypeList(l_i) = l_rsTmp.Rows(l_i).Item("WorkFlowType").ToString
                Next l_i
            End If

            ' Reached for child grid rows and for parent rows with no pending entries, so the loop
            ' always runs at least once, using the selected row's type.
            If l_strWorkFlowTypeList Is Nothing Then
                ReDim l_strWorkFlowTypeList(0)
                l_strWorkFlowTypeList(0) = ViewState("WorkFlowType")
            End If

            For l_j = 0 To l_strWorkFlowTypeList.Length - 1

                ' The derived table finds the newest LastUpdated per record among rows of this
                ' type. The count is nonzero only when that newest row, for this record and entry
                ' type, is an Approved action.
                l_strSQL = "SELECT Count(*) FROM WorkFlow "
                l_strSQL = l_strSQL & " INNER JOIN (SELECT WorkFlow.LinkedRecordID, Max(WorkFlow.LastUpdated) AS MaxOfLastUpdated"
                l_strSQL = l_strSQL & " FROM WorkFlow WHERE WorkFlowType = '" & l_strWorkFlowTypeList(l_j) & "'"
                l_strSQL = l_strSQL & " GROUP BY WorkFlow.LinkedRecordID) AS WF "
                l_strSQL = l_strSQL & " ON ((WorkFlow.LinkedRecordID = WF.LinkedRecordID) "
                l_strSQL = l_strSQL & " AND (WorkFlow.LastUpdated = WF.MaxOfLastUpdated)) "
                l_strSQL = l_strSQL & " WHERE "
                l_strSQL = l_strSQL & " EntryType = " & ViewState("EntryType")
                l_strSQL = l_strSQL & " AND WorkFlow.LinkedRecordID = '" & ViewState("LinkedRecordID") & "'"
                l_strSQL = l_strSQL & " AND WorkFlowType = '" & l_strWorkFlowTypeList(l_j) & "'"
                l_strSQL = l_strSQL & " AND WorkFlowAction = " & enWorkFlowAction.Approved
                l_strSQL = l_strSQL & ";"

                ' The scalar result is stored back in the SQL string variable, so it is compared
                ' as text with "0" below.
                l_strSQL = gf_ExecuteQueryScalar(l_strSQL, HttpContext.Current.Session("cnGlobal"))

                ' A nonzero count means this type's latest step is already Approved, and the type
                ' is skipped. For example, with two pending types where one was last approved,
                ' only the other is updated and logged.
                If l_strSQL = "0" Then

                    ' A time entry for one's own employee ID needs both TEAllowApprove and
                    ' TEAllowApproveMy; anyone else's needs only TEAllowApprove. When neither case
                    ' holds, no later branch matches either, so the record is left as it was.
                    If ViewState("EntryType") = enWorkFlowScreens.TimeEntry _
                        AndAlso ((ViewState("EmpID") = Session("gs_UserID") _
                            And Session("TEAllowApprove") = True And Session("TEAllowApproveMy") = True) _
                            OrElse (ViewState("EmpID") <> Session("gs_UserID") And Session("TEAllowApprove") = True)) Then

                        l_strSQL = "UPDATE TimeEntry SET "
                        l_strSQL = l_strSQL & " ApprovalStatus = " & 2
                        l_strSQL = l_strSQL & " , ApprovedBy = '" & Session("gs_UserID") & "'"

                        ' The posted flag reads the WorkFlowType of the selected row, not the
                        ' loop's current type, so every pass of the loop sets the same value.
                        If ViewState("WorkFlowType") = "Payroll" Then
                            l_strSQL = l_strSQL & " , TEPosted = 0 "
                        Else
                            l_strSQL = l_strSQL & " , TEPosted = -1 "
                        End If

                        l_strSQL = l_strSQL & " WHERE  TEID = "
                        ' JET takes the key as a guid literal; other providers get it as a quoted
                        ' string. Both wrap the stored ID in braces.
                        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            l_strSQL = l_strSQL & " {guid {" & ViewState("LinkedRecordID") & "}}"
                        Else
                            l_strSQL = l_strSQL & " '{" & ViewState("LinkedRecordID") & "}'"
                        End If
                        l_strSQL = l_strSQL & ";"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_strSQL)

                        ' The log entry follows the table update for each type. It is this
                        ' Approved row that makes the count above nonzero when the record is
                        ' approved again.
                        gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.TimeEntry,
                            enWorkFlowAction.Approved, Session("gs_UserID"), ViewState("EmpID"), "",
                            l_strWorkFlowTypeList(l_j), Nothing, Nothing, "", -1)
                    ElseIf ViewState("EntryType") = enWorkFlowScreens.ExpenseLog _
                        AndAlso ((ViewState("EmpID") = Session("gs_UserID") _
                            And Session("ELAllowApprove") = True And Session("ELAllowApproveMy") = True) _
                            OrElse (ViewState("EmpID").ToString <> Session("gs_UserID") And Session("ELAllowApprove") = True)) Then

                        l_strSQL = "UPDATE ExpenseLog SET "
                        l_strSQL = l_strSQL & " ApprovalStatus = " & 2
                        l_strSQL = l_strSQL & " , ApprovedBy = '" & Session("gs_UserID") & "'"

                        If ViewState("WorkFlowType") = "Payroll" Then
                            l_strSQL = l_strSQL & " , ELPosted = 0 "
                        Else
                            l_strSQL = l_strSQL & " , ELPosted = -1 "
                        End If

                        l_strSQL = l_strSQL & " WHERE ELID = "
                        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            l_strSQL = l_strSQL & " {guid {" & ViewState("LinkedRecordID") & "}}"
                        Else
                            l_strSQL = l_strSQL & " '{" & ViewState("LinkedRecordID") & "}'"
                        End If
                        l_strSQL = l_strSQL & ";"

                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_strSQL)
                        gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.ExpenseLog,
                            enWorkFlowAction.Approved, Session("gs_UserID"), ViewState("EmpID"), "",
                            l_strWorkFlowTypeList(l_j), Nothing, Nothing, "", -1)
                    ElseIf ViewState("EntryType") = enWorkFlowScreens.Invoices AndAlso Session("fbINVAllowApprove") = True Then

                        ' Invoices are matched by invoice number rather than by a braced ID, and
                        ' only lines with no PayID are marked approved.
                        l_strSQL = "UPDATE TransactionTable SET " &
                            "ApprovalStatus= " & 2 & ", ApprovedBy='" & Session("gs_UserID") & "'"
                        l_strSQL = l_strSQL & " WHERE TransactionInvNum= '" & ViewState("LinkedRecordID") & "' AND (PayID IS NULL);"

                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_strSQL)
                        ' Invoices, purchase orders and vendor bills log an empty employee ID,
                        ' whereas time, expense and PTO entries pass the selected row's EmpID.
                        gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Invoices, enWorkFlowAction.Approved, Session("gs_UserID"), "", "", l_strWorkFlowTypeList(l_j), Nothing, Nothing, "", -1)
                    ElseIf ViewState("EntryType") = enWorkFlowScreens.PTO AndAlso Session("fbPTOAllowApprove") = True Then
                        ' PTO, purchase orders and vendor bills each need only one session flag,
                        ' with no separate rule for one's own records.
                        l_strSQL = "UPDATE PTORequests SET " &
                            "ApprovalStatus= " & 2 & ", ApprovedBy='" & Session("gs_UserID") & "'"
                        l_strSQL = l_strSQL & " WHERE PTOID = "
                        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            l_strSQL = l_strSQL & " {guid {" & ViewState("LinkedRecordID") & "}}"
                        Else
                            l_strSQL = l_strSQL & " '{" & ViewState("LinkedRecordID") & "}'"
                        End If
                        l_strSQL = l_strSQL & ";"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_strSQL)

                        gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.PTO, enWorkFlowAction.Approved, Session("gs_UserID"), ViewState("EmpID"), "", l_strWorkFlowTypeList(l_j), Nothing, Nothing, "", -1)
                    ElseIf ViewState("EntryType") = enWorkFlowScreens.Purchase_Order AndAlso Session("fbPOAllowApprove") = True Then
                        l_strSQL = "UPDATE PurchaseOrder SET " &
                            "ApprovalStatus= " & 2 & ", ApprovedBy='" & Session("gs_UserID") & "'"
                        l_strSQL = l_strSQL & " WHERE POID = "
                        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            l_strSQL = l_strSQL & " {guid {" & ViewState("LinkedRecordID") & "}}"
                        Else
                            l_strSQL = l_strSQL & " '{" & ViewState("LinkedRecordID") & "}'"
                        End If
                        l_strSQL = l_strSQL & ";"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_strSQL)

                        gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.Purchase_Order, enWorkFlowAction.Approved, Session("gs_UserID"), "", "", l_strWorkFlowTypeList(l_j), Nothing, Nothing, "", -1)
                    ElseIf ViewState("EntryType") = enWorkFlowScreens.VendorBill AndAlso Session("fbVBAllowApprove") = True Then
                        l_strSQL = "UPDATE VendorBill SET " &
                            "ApprovalStatus= " & 2 & ", ApprovedBy='" & Session("gs_UserID") & "'"
                        l_strSQL = l_strSQL & " WHERE VendorBillID = "
                        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                            l_strSQL = l_strSQL & " {guid {" & ViewState("LinkedRecordID") & "}}"
                        Else
                            l_strSQL = l_strSQL & " '{" & ViewState("LinkedRecordID") & "}'"
                        End If
                        l_strSQL = l_strSQL & ";"
                        gf_ExecuteQuery(HttpContext.Current.Session("cnGlobal"), l_strSQL)

                        gf_WriteToWorkFlow(ViewState("LinkedRecordID"), enWorkFlowScreens.VendorBill, enWorkFlowAction.Approved, Session("gs_UserID"), "", "", l_strWorkFlowTypeList(l_j), Nothing, Nothing, "", -1)
                    End If
                End If
            Next l_j
        Catch lErr
            ' Rethrows the original exception unchanged; the Finally block still runs first and
            ' refreshes the grid.
            Throw
        Finally
            ' Repeats the entry guard so the grid is rebuilt only when a record was selected. This
            ' also runs after an exception, so an approval that succeeded partway still shows.
            If (ViewState("RowSelected") = "" Or IsNothing(ViewState("RowSelected"))) OrElse (ViewState("LinkedRecordID") = "" Or IsNothing(ViewState("LinkedRecordID"))) Then

            Else
                gridWorkFlow.Enabled = True
                ' Reloads the grid so that approved rows and the new workflow entries appear at
                ' once.
                fp_getDetailsInGrid(True, "", False, Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' The image button and the link both run the same approval, with no arguments, relying only on
    ''' the ViewState set at selection.
    ''' </summary>
    Protected Sub cmdApprove_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        fp_Approve()
    End Sub

    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkApprove.Click
        fp_Approve()
    End Sub

End Class
