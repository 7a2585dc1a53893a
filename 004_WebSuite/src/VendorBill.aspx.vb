' Serves the vendor bill editing page. It imports received purchase-order lines into a bill and
' classifies an item code as a service (Activity) or an expense. It then resolves the item's
' billable flag in layers: project controls, the item's own flag, and employee controls. Finally
' it submits the bill to the shared submit form by redirect. State moves through Session: the
' connection, permission flags, user ID and data provider. The bill's GUID is held in ViewState.
' The edit panels are disabled while an overlay is open and re-enabled when it closes.
' txtActivity_TextChanged must classify the code before it asks fp_getBillableStatus2 for the
' matching table.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports WebSuite.VendorBillHeader
Imports WebSuite.CompanyInfo
Imports System.Drawing
Imports WebSuite.TimeExpense
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    '*********************************************************
    '
    ' CLASS VARIABLES
    '
    '*********************************************************


    Protected WithEvents HiddenFieldUnReceivedPOs As System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Grid of received PO lines. Column 0 holds the "chkSel" checkbox and column 3 holds the
    ''' receipt ID, which lnkOk_Click parses as a Guid.
    ''' </summary>
    Protected WithEvents gridPORecv As System.Web.UI.WebControls.DataGrid
    ''' <summary>
    ''' Set to 1 by lnkOk_Click when the PO dialog reports "False" in HiddenFieldUnReceivedPOs.
    ''' </summary>
    Protected WithEvents hdnCancel As System.Web.UI.WebControls.HiddenField
    '*********************************************************
    '
    ' CLASS VARIABLES
    '
    '*********************************************************

    '*********************************************************
    '
    ' EVENT HANDLERS
    '
    '*********************************************************

#Region " Event Handlers "

    ''' <summary>
    ''' Confirms the received-PO dialog. It collects the checked receipt IDs into a comma list and
    ''' loads them with fp_fillItemReceivedWithoutBill. It then refreshes the vendor and adds the
    ''' line by calling those handlers directly with Nothing arguments, so they must not read sender
    ''' or e.
    ''' </summary>
    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkOk.Click

        ' The operators are Or/And rather than OrElse/AndAlso, so every Session value is
        ' evaluated. Approval status "2" is the one treated as approved here.
        If Session("giVB_AllowImport") = False Or _
            (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
            ' The alert is registered and the handler exits, so the panels keep their current
            ' enabled state.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            Exit Sub
        End If

        Dim iindex As Integer = 0
        Dim j As Integer

        ' Re-enable and show the edit panels that were disabled while the PO dialog was open, and
        ' hide the dialog panels.
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        pnlPODetails.Visible = False
        PanelAdEditSFSdetail.Visible = True

        Dim SelValues As String = ""

        ' Example: two checked rows with IDs A and B give "'{A}','{B}'" under the SQL provider and
        ' "{A},{B}" otherwise, once the trailing comma is removed. A checked row whose cell 3 does
        ' not parse as a Guid is skipped silently.
        If HiddenFieldUnReceivedPOs.Value = "True" Then
            For j = 0 To gridPORecv.Items.Count - 1
                Dim chkSel As CheckBox
                chkSel = CType(gridPORecv.Items(j).Cells(0).FindControl("chkSel"), CheckBox)

                Dim gRecvID As Guid
                ' AndAlso keeps TryParse from running on unchecked rows.
                If chkSel.Checked = True AndAlso Guid.TryParse(gridPORecv.Items(j).Cells(3).Text.Trim, gRecvID) Then
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        SelValues = SelValues & "'{" & gRecvID.ToString("D") & "}'" & ","
                    Else
                        SelValues = SelValues & "{" & gRecvID.ToString("D") & "}" & ","
                    End If

                End If
            Next

            ' SelValues only ever grows by non-blank pieces, so each test is true exactly when at
            ' least one row was collected. That guarantees the Remove below has a comma to drop.
            If SelValues.Trim <> "" Or SelValues.Length <> 0 Then

                ' Remove the trailing comma
                SelValues = SelValues.Remove(SelValues.Length - 1, 1)
                Me.fp_fillItemReceivedWithoutBill(SelValues)
            End If


        ElseIf HiddenFieldUnReceivedPOs.Value = "False" Then
            ' No receipts are collected on this branch, so SelValues stays empty and the
            ' refresh-and-add step below is skipped.
            Me.hdnCancel.Value = 1
        End If

        ' This check sits outside the branch above. It runs the vendor refresh and the add only
        ' when receipts were actually passed to fp_fillItemReceivedWithoutBill.
        If SelValues.Trim <> "" Or SelValues.Length <> 0 Then
            Call txtVendorID_TextChanged(Nothing, Nothing)
            Call btnAdd_Click(Nothing, Nothing)
        End If

        ' For a closed bill, the billed-message cancel handler runs after the import.
        If blnIsClosed = True Then
            BtnCancelPnlMsgOnbilled_Click(Nothing, Nothing)
        End If
        ' Every path that passes the permission check ends here with the edit panel hidden.
        Call HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' Returns 0 when the code exists in Expense, 1 when it exists in Activity, and -1 when it is
    ''' in neither or when any query fails. Expense is checked first, so a code present in both
    ''' tables counts as an expense.
    ''' </summary>
    Private Function fp_ExpenseOrService(ByVal sID As String) As Integer
        Try
            Dim iType As Integer
            Dim sel As String = ""
            Dim objResult As Object
            iType = -1
            ' Single quotes are doubled because the code is spliced into a quoted SQL literal.
            sID = Replace(sID, "'", "''")
            sel = "Select count(expID) from Expense where ExpID='" & sID & "'"
            objResult = mdlGProc.gf_ExecuteQueryScalar(sel, Session("CnGlobal"))
            ' objResult is an Object, so the > 0 comparison is late-bound against the returned
            ' count.
            If objResult > 0 Then
                iType = 0
                Return iType
            End If
            sel = "Select count(ActivityID) from Activity where ActivityID='" & sID & "'"
            objResult = mdlGProc.gf_ExecuteQueryScalar(sel, Session("CnGlobal"))
            If objResult > 0 Then
                iType = 1
                Return iType
            End If
            Return iType
        Catch exp As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Resolves an item's billable flag as the string "0" or "-1". A project control row for the
    ''' item overrides the item's own flag. When security applies, an employee control row overrides
    ''' both. Callers assign the result to Boolean, where "-1" becomes True and "0" becomes False.
    ''' </summary>
    Private Function fp_getBillableStatus2(ByVal pID As String, ByVal tbl As String, ByVal sProjectID As String) As String
        Dim sCtrl As String
        Dim sSelCommand As String
        Dim strTmp As String, strAccessKey As String
        Dim iIsBillable As String = ""
        Dim hasValue As Boolean = False

        Dim bIsBillableforProject As Boolean
        Dim strSelectCmd1 As String
        Dim eCtrlPOBillStatus As String


        Try
            'Check if any billable override
            strTmp = ""

            'Strip out the name of the item so that only the code is used for comparison
            If pID.IndexOf("|.") > 0 Then
                ' Drops a display suffix, e.g. "ACT01 |.Design" becomes "ACT01". A separator at
                ' index 0 is not stripped, because the test is > 0.
                pID = pID.Substring(0, pID.IndexOf("|."))
                pID = pID.Trim
            End If
            pID = Replace(pID, "'", "''")
            sProjectID = Replace(sProjectID, "'", "''")

            ' ControlType 2 marks activity rows and 3 marks expense rows in both ProjectControl
            ' and EmployeeControl.
            Select Case tbl.ToUpper
                Case "ACTIVITY"

                    strSelectCmd1 = "SELECT Count(ProjectID) FROM ProjectControl "
                    strSelectCmd1 += "WHERE ProjectID = '" & sProjectID & "' AND "
                    strSelectCmd1 += "ControlType = 2;"
                    eCtrlPOBillStatus = ""
                    ' A non-zero count means the project keeps its own control list for this item
                    ' type. Its Billable column is then read instead of the item's default.
                    eCtrlPOBillStatus = mdlGProc.gf_ExecuteQueryScalar(strSelectCmd1, Session("CnGlobal"))

                    If eCtrlPOBillStatus <> "" And eCtrlPOBillStatus <> "0" Then
                        bIsBillableforProject = True

                        strTmp = "SELECT ProjectControl.Billable FROM Activity INNER JOIN "
                        strTmp += " ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        strTmp &= " WHERE (ProjectControl.ControlType=2 AND projectControl.ProjectID='" & sProjectID & "' AND Activity.ActivityID='" & pID & "');"
                    Else
                        strTmp = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    End If

                Case "EXPENSE"
                    strSelectCmd1 = "SELECT Count(ProjectID) FROM ProjectControl "
                    strSelectCmd1 += "WHERE ProjectID = '" & sProjectID & "' AND "
                    strSelectCmd1 += "ControlType = 3;"
                    eCtrlPOBillStatus = ""
                    eCtrlPOBillStatus = mdlGProc.gf_ExecuteQueryScalar(strSelectCmd1, Session("CnGlobal"))

                    If eCtrlPOBillStatus <> "" And eCtrlPOBillStatus <> "0" Then
                        bIsBillableforProject = True

                        strTmp = "SELECT ProjectControl.Billable FROM EXPENSE INNER JOIN "
                        strTmp += " ProjectControl ON EXPENSE.ExpID = ProjectControl.ControlID "
                        strTmp &= " WHERE (ProjectControl.ControlType=3 AND ProjectControl.ProjectID='" & sProjectID & "' AND EXPENSE.ExpID ='" & pID & "');"
                    Else
                        strTmp = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If

            End Select

            ' The project has a control list but this item is not on it (empty result). In that
            ' case fall back to the item's own billable column.
            If bIsBillableforProject Then
                If mdlGProc.gf_ExecuteQueryScalar(strTmp, Session("CnGlobal")) = "" Then
                    If tbl.ToUpper = "ACTIVITY" Then
                        strTmp = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    ElseIf tbl.ToUpper = "EXPENSE" Then
                        strTmp = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If
                End If
            End If

            ' Normalises the result: empty becomes "0", and any other non-"0" value (e.g. "1" or
            ' "True") becomes "-1".
            iIsBillable = mdlGProc.gf_ExecuteQueryScalar(strTmp, Session("CnGlobal"))
            If iIsBillable = "" Then
                iIsBillable = 0
            End If
            If iIsBillable <> "0" Then
                iIsBillable = -1
            End If
            'EOF Check if any billable override


            strAccessKey = ""

            'Is Employee Billable Control used to autoselect?
            If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The employee layer runs only when the skip flag is off, security is on, and the
                ' user is not SUPERVISOR. Otherwise the project or item result above is final.
                Select Case tbl.ToUpper
                    Case "ACTIVITY"
                        hasValue = False
                        ' The project is read from txtProj rather than the sProjectID argument.
                        ' Employee controls are consulted only when project-over-employee control
                        ' is off or the project lists no activities.
                        sCtrl = mdlGProc.gf_GetProjectCtrlItems(2, Me.txtProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
                        If Session("giVB_AllowPConEC") = False Or sCtrl = "" Then
                            sSelCommand = "SELECT Count(EmployeeID) FROM EmployeeControl "
                            sSelCommand += "WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND "
                            sSelCommand += "ControlType = 2;"
                            strTmp = ""
                            strTmp = mdlGProc.gf_ExecuteQueryScalar(sSelCommand, Session("CnGlobal"))

                            If strTmp <> "" And strTmp <> "0" Then
                                hasValue = True
                                strAccessKey = "SELECT EmployeeControl.Billable FROM Activity INNER JOIN "
                                strAccessKey += " EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                                strAccessKey &= " WHERE (EmployeeControl.ControlType=2 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND Activity.ActivityID='" & pID & "');"
                            End If
                        End If

                    Case "EXPENSE"
                        hasValue = False
                        ' Same rule as the activity case, using control type 3 for expenses.
                        sCtrl = mdlGProc.gf_GetProjectCtrlItems(3, Me.txtProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
                        If Session("giVB_AllowPConEC") = False Or sCtrl = "" Then
                            sSelCommand = "SELECT Count(EmployeeID) FROM EmployeeControl "
                            sSelCommand += "WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND "
                            sSelCommand += "ControlType = 3;"
                            strTmp = ""
                            strTmp = mdlGProc.gf_ExecuteQueryScalar(sSelCommand, Session("CnGlobal"))
                            If strTmp <> "" And strTmp <> "0" Then
                                hasValue = True
                                strAccessKey = "SELECT EmployeeControl.Billable FROM EXPENSE INNER JOIN "
                                strAccessKey += " EmployeeControl ON EXPENSE.ExpID = EmployeeControl.ControlID "
                                strAccessKey &= " WHERE (EmployeeControl.ControlType=3 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND EXPENSE.ExpID ='" & pID & "');"
                            End If
                        End If
                End Select

                ' When the employee list has a row for this item, its Billable value wins after
                ' the same "0"/"-1" normalisation. An item missing from the list keeps the project
                ' or item result.
                If hasValue = True Then
                    If mdlGProc.gf_ExecuteQueryScalar(strAccessKey, Session("CnGlobal")) <> "" Then
                        iIsBillable = mdlGProc.gf_ExecuteQueryScalar(strAccessKey, Session("CnGlobal"))
                        If iIsBillable <> "0" Then
                            iIsBillable = -1
                        End If
                        Return iIsBillable
                    End If
                End If
            End If

            Return iIsBillable


        Catch exp As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Unable to determine the billable status of the selected item. Please check the billable setting before saving.'); </script>")
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the line details for a newly entered item code. It clears the old details,
    ''' classifies the code, then sets the extra checkbox, the rates, the billable flag and the memo
    ''' from the project and item.
    ''' </summary>
    Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtActivity.TextChanged
        Dim sSQL As String
        Call fp_ClearPreviousItemDetails()
        ' An activity makes the line a service and an expense code an expense; the steps below and the save read the box.
        chkdServiceOrExp.Checked = (fp_ExpenseOrService(txtActivity.Text.Trim) = 1)

        ' Both branches enable chkXtra; only expenses also decide whether it starts checked.
        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim <> "" Then
            If chkdServiceOrExp.Checked = True Then
                chkXtra.Enabled = True
            ElseIf (chkdServiceOrExp.Checked = False) Then
                chkXtra.Enabled = True
                '' now need to check whether xtra is billable or not
                sSQL = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & Replace(txtProj.Text, "'", "''") & "'"
                ' A project whose ExpPartofContract is "-1" never starts an expense line as extra.
                ' Otherwise the expense's resolved billable flag decides.
                If mdlGProc.gf_ExecuteQueryScalar(sSQL, Session("CnGlobal")) = "-1" Then
                    chkXtra.Checked = False
                Else
                    ' The String result converts to Boolean: "-1" gives True and "0" gives False.
                    If fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text) Then
                        chkXtra.Checked = True
                    Else
                        chkXtra.Checked = False
                    End If
                End If
            End If
        End If

        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim <> "" Then
            '' Set the billable rate for the activity
            Call fp_HandleSFS_EFSRates()

            TxtDescription.Focus()

        End If

        ' The billable flag is set even with a blank project. In that case the blank project ID is
        ' passed to fp_getBillableStatus2.
        If txtActivity.Text.Trim <> "" Then

            If chkdServiceOrExp.Checked = True Then
                chkBillable.Checked = fp_getBillableStatus2(Me.txtActivity.Text, "Activity", txtProj.Text)


            Else
                chkBillable.Checked = fp_getBillableStatus2(Me.txtActivity.Text, "Expense", txtProj.Text)

            End If

        End If
        ' The memo comes from AC_Memo for services and Exp_Memo for expenses, converted by
        ' CRTF2Text. An empty stored memo leaves txtNewMemo unchanged here.
        Dim sExpenseMemo As String = ""
        If chkdServiceOrExp.Checked Then
            sExpenseMemo = mdlGProc.gf_ExecuteQueryScalar("select AC_Memo from Activity where ActivityID='" & Replace(Me.txtActivity.Text, "'", "''") & "'", Session("CnGlobal"))
            If sExpenseMemo & "" <> "" Then
                Me.txtNewMemo.Text = mdlGProc.CRTF2Text(sExpenseMemo)
            End If
        Else
            sExpenseMemo = mdlGProc.gf_ExecuteQueryScalar("select Exp_Memo from Expense where ExpID='" & Replace(Me.txtActivity.Text, "'", "''") & "'", Session("CnGlobal"))
            If sExpenseMemo & "" <> "" Then
                Me.txtNewMemo.Text = mdlGProc.CRTF2Text(sExpenseMemo)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends the current bill to the shared submit form. The project is taken from column 3 of the
    ''' first grid row, and the bill's status fields are read from the database.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSubmit.Click
        ' Submit the vendor bill
        Dim sSelectApprovalStatus As String = ""
        Dim sSelectApprovedBy As String = ""
        Dim sSelectVBID As String = ""
        Dim sSelectProjectID As String = ""
        Dim sSelectVBSubmittedBy As String = ""
        If Me.gridVendorBills.Items.Count > 0 Then
            sSelectProjectID = Me.gridVendorBills.Items(0).Cells(3).Text.Trim
        End If

        ' Copies the ViewState bill ID into Session so it is still available after the redirect.
        Session("VendorBillGuidIDOnSubmit") = Me.ViewState("VendorBillGuidID")
        ' Nothing is submitted unless the VendorBill row is found. A read error shows its own
        ' alert.
        If Me.fp_GetPOStatus(sSelectApprovalStatus, sSelectApprovedBy, sSelectVBID, sSelectVBSubmittedBy) Then

            If Me.txtVendorID.Text.Trim <> "" Then
                ' Looks up the SubmitTo of the Employee row whose EmployeeID equals the vendor ID.
                Session("SubmitTowhome") = mdlGProc.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(Me.txtVendorID.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
            End If
            Session("CurrentVbID") = Me.txtBillNo.Text
            Session("FROM_VB") = True
            Session("ShowtheSubmitedOneVB") = Me.txtBillNo.Text

            ' The single-argument Response.Redirect ends the current response, so nothing after it
            ' runs.
            Response.Redirect("../TimeExpense/SubmitForm.aspx?pVB_GuidID=" & sSelectVBID & "&pVB_ApprovalStatus=" & sSelectApprovalStatus _
                                                            & "&pVB_ApprovedBy=" & Server.UrlEncode(sSelectApprovedBy.ToString) _
                                                            & "&pVB_SubmittedBy=" & Server.UrlEncode(sSelectVBSubmittedBy.ToString) _
                                                            & "&pVB_VendorID=" & Server.UrlEncode(Me.txtVendorID.Text.Trim) _
                                                            & "&pVB_ProjectID=" & Server.UrlEncode(sSelectProjectID) & "&pCalledFrmVB=VB")
        End If
    End Sub
    ''' <summary>
    ''' Fills the four ByRef values from the VendorBill row with the ViewState ID. Returns True only
    ''' when at least one row is read; with several rows, the last one's values remain. The ID is
    ''' spliced into the SQL unquoted, so the ViewState value must already be a literal the provider
    ''' accepts.
    ''' </summary>
    Private Function fp_GetPOStatus(ByRef pVBApprovalStaus As String, ByRef pVBApprovedBy As String, ByRef pVBGuidID As String, ByRef pVBSubmittedBy As String) As Boolean
        Dim rsTmp As OleDbDataReader = Nothing
        Dim strSelect As String
        Dim objCmd As OleDbCommand = Nothing
        Dim blnSuccess As Boolean

        strSelect = "select ApprovalStatus,ApprovedBy,VendorBillID,SubmittedBy from VendorBill where VendorBillID=" & Me.ViewState("VendorBillGuidID") & ""
        objCmd = New OleDbCommand(strSelect, Session("cnGlobal"))
        Try
            rsTmp = objCmd.ExecuteReader()
            If rsTmp.HasRows Then
                While rsTmp.Read()
                    ' Appending "" turns a DBNull column into an empty string.
                    pVBApprovalStaus = rsTmp("ApprovalStatus") & ""
                    pVBApprovedBy = rsTmp("ApprovedBy") & ""
                    pVBGuidID = rsTmp("VendorBillID").ToString
                    pVBSubmittedBy = rsTmp("SubmittedBy") & ""

                    blnSuccess = True
                End While
            Else
                blnSuccess = False
            End If
        Catch ex As Exception
            blnSuccess = False
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Unable to read the status of this Vendor Bill. The bill was not submitted.'); </script>")
        Finally
            ' The reader is closed in Finally, so the shared connection is free for later commands
            ' even after an exception.
            If rsTmp IsNot Nothing Then
                rsTmp.Close()
            End If
            rsTmp = Nothing
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' The link mirrors the image button by calling its handler directly.
    ''' </summary>
    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSubmit.Click
        'Submit Click issues
        Me.cmdSubmit_Click(Nothing, Nothing)

    End Sub


    ''' <summary>
    ''' Collects the IDs (column 11) of checked grid rows. Rows whose chkService box is checked go
    ''' to the time-entry array and the rest to the expense array. Both arrays are stored in Session
    ''' before redirecting to the submit form.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Dim chkSel As CheckBox
        Dim myTEID() As String
        Dim myEXPID() As String
        Dim rItm As DataGridItem
        Dim I As Integer
        Dim J As Integer

        Me.MaintainScrollPositionOnPostBack = False

        If Me.gridVendorBills.Items.Count = 0 Then Exit Sub

        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing

        I = 0
        J = 0

        ' Both arrays start sized for every row and are trimmed once the counts are known.
        ReDim myTEID(Me.gridVendorBills.Items.Count - 1)
        ReDim myEXPID(Me.gridVendorBills.Items.Count - 1)

        For Each rItm In Me.gridVendorBills.Items
            ' The selection checkbox is found by position, as the second control in cell 1. The
            ' grid template must keep it there.
            chkSel = rItm.Cells(1).Controls(1)

            If chkSel.Checked = True Then
                Dim chkBilled As CheckBox
                chkBilled = CType(rItm.FindControl("chkService"), CheckBox)
                If chkBilled.Checked Then
                    myTEID(I) = rItm.Cells(11).Text
                    I = I + 1
                Else
                    myEXPID(J) = rItm.Cells(11).Text
                    J = J + 1
                End If
            End If
        Next
        ' ReDim Preserve to upper bound -1 leaves an empty array. Example: 5 rows with 2 checked
        ' services and 1 checked expense give lengths 2 and 1; with nothing checked, both are 0.
        ReDim Preserve myTEID(I - 1)
        ReDim Preserve myEXPID(J - 1)

        ' Both arrays must be empty for the alert; one selected record of either kind is enough to
        ' submit.
        If myTEID.Length < 1 And myEXPID.Length < 1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('None of the time or expense records have been selected.'); </script>")
            Exit Sub
        Else
            'Preserve the IDs selected for submission during postback
            Session.Add("SubmitTEIDs", myTEID)
            Session.Add("SubmitELIDs", myEXPID)
            Session.Add("SubmitFilterOn", True)
            MaintainScrollPositionOnPostBack = False
            Response.Redirect("..\TimeExpense\SubmitForm.aspx?PSubmit=FrmVendorBill")
        End If
    End Sub

    ''' <summary>
    ''' Opens the time-detail overlay for the current vendor and disables the three edit panels so
    ''' it acts as a modal. With no vendor ID it does nothing.
    ''' </summary>
    Protected Sub cmdTD_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdTD.Click

        If txtVendorID.Text.Trim = "" Then Exit Sub
        Call fp_fillTEGrid()
        pnlfrmTE.Visible = True
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "245px")
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
    End Sub

    ''' <summary>
    ''' Same steps as cmdTD_Click, for the link version of the control.
    ''' </summary>
    Protected Sub lnkTD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkTD.Click
        If txtVendorID.Text.Trim = "" Then Exit Sub
        Call fp_fillTEGrid()
        pnlfrmTE.Visible = True
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "245px")
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
    End Sub

    ''' <summary>
    ''' Hides the overlay and re-enables the three panels that cmdTD_Click disabled.
    ''' </summary>
    Protected Sub btnCloseTE_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnCloseTE.Click
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
    End Sub

    ''' <summary>
    ''' Same steps as btnCloseTE_Click, for the link version of the control.
    ''' </summary>
    Protected Sub lnkCloseTE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCloseTE.Click
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
    End Sub

#End Region


End Class
