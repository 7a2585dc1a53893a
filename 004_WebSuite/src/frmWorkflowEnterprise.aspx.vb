' Builds the choice lists and per-session permission flags for a workflow filter page.
' fp_FillCombos loads the employee list, plus an "All" row, into Session for the client-side
' "action by" lookup. It then binds the module, action-type and time-frame drop-downs, adding a
' module only when its security check passes. fp_GetSecurity first sets every workflow flag to
' True, then narrows them from a delimited permission string and per-module checks; any exception
' there calls fp_DenyAllSecurity. Both close handlers clear Session("moduleID") and emit client
' script chosen by the pFromScreen parameter.
Imports System.Web.UI.WebControls

Partial Public Class Workflow_frmWorkflow
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Any exception is traced and swallowed, so a failure partway leaves the later drop-downs
    ''' unbound; a missing custom label at a ToString call stops everything after it.
    ''' </summary>
    Private Sub fp_FillCombos()
        Try
            Dim lsSQL As String = String.Empty

            ' The SQL branch joins with + and wraps each name part in coalesce so a null part
            ' becomes empty text instead of nulling the whole ID; the other branch joins with &.
            If UCase(Session("gs_DataProvider")) = "SQL" Then

                ' Produces one column, ID, with parts separated by " |. ", e.g. "E01 |. Smith |.
                ' Ann |.  |. Clerk" when the middle initial is null.
                lsSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID  FROM Employee"
            Else
                lsSQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID  FROM Employee"
            End If
            ' When the flag is False the list holds only the current user; single quotes in the
            ' user ID are doubled so it stays one SQL literal.
            If fbAllowRUDForAllEmpData = False Then
                lsSQL += " WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
            End If
            lsSQL += " ORDER BY EmployeeID;"

            ' Runs on the connection held in Session("CnGlobal") and passes
            ' Session("MaximumRecords") through as the row cap.
            Dim l_dt As DataTable = mdlGProc.gf_GetDataTable(CType(Session("CnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL, 1, 10, Session("MaximumRecords"), True)

            ' The "All" row is appended after the sorted rows, so it comes last, and only its
            ' first column is set.
            Dim employeeIDNew As DataRow = Nothing
            employeeIDNew = l_dt.NewRow()
            employeeIDNew(0) = "All"
            l_dt.Rows.Add(employeeIDNew)

            ' Stored under the same key that txtActionBy's onkeyup handler passes to GetItems, so
            ' the client lookup reads this table.
            Session("WorkflowActionByData") = l_dt

            ' Module rows start with "All" = 0. The row indexer "value" reaches the "Value" column
            ' because DataTable column names match without regard to case when no other column
            ' differs only by case.
            Dim dt As DataTable = New DataTable
            dt.Columns.Add("Value", Type.GetType("System.Double"))
            dt.Columns.Add("Name", Type.GetType("System.String"))
            Dim dr1 As DataRow = dt.NewRow()
            dr1("value") = 0
            dr1("Name") = "All"
            dt.Rows.Add(dr1)
            ' Reset, then each allowed module appends a code and a comma, e.g. time entry and
            ' expense allowed gives "8,7,". Only the time-entry branch appends the same number as
            ' the first argument of its check.
            ls_INModules = ""
            ' These checks use the same arguments fp_GetSecurity uses for its fbAllow flags, so
            ' the list matches those flags except for the MainSecurity_* part.
            If mdlGProc.gf_GetSingleSecuritySetting(8, 0, 27) = True Then
                dr1 = dt.NewRow()
                dr1("value") = mdlGProc.enWorkFlowScreens.TimeEntry
                dr1("Name") = Session("TECustomLabel").ToString()
                dt.Rows.Add(dr1)
                ls_INModules += 8 & ","
            End If
            If mdlGProc.gf_GetSingleSecuritySetting(10, 0, 27) = True Then

                dr1 = dt.NewRow()
                dr1("value") = mdlGProc.enWorkFlowScreens.ExpenseLog
                dr1("Name") = Session("ELCustomLabel").ToString()
                dt.Rows.Add(dr1)
                ls_INModules += 7 & ","

            End If
            If mdlGProc.gf_GetSingleSecuritySetting(46, 0, 11) = True Then
                dr1 = dt.NewRow()
                dr1("value") = mdlGProc.enWorkFlowScreens.VendorBill
                ' Joined with & instead of ToString, so a missing label gives " Bills" rather than
                ' an exception.
                dr1("Name") = Session("VNDRCustonLabel") & " Bills"
                dt.Rows.Add(dr1)

                ls_INModules += 11 & ","


            End If

            If mdlGProc.gf_GetSingleSecuritySetting(44, 0, 12) = True Then
                dr1 = dt.NewRow()
                dr1("value") = mdlGProc.enWorkFlowScreens.Purchase_Order
                dr1("Name") = Session("PurchaseOrder_CustomLabel").ToString()
                dt.Rows.Add(dr1)

                ls_INModules += 15 & ","

            End If


            If mdlGProc.gf_GetSingleSecuritySetting(13, 0, 17) = True Then

                dr1 = dt.NewRow()
                dr1("value") = mdlGProc.enWorkFlowScreens.Invoices
                dr1("Name") = "Invoice"
                dt.Rows.Add(dr1)

                ls_INModules += 9 & ","

            End If
            If mdlGProc.gf_GetSingleSecuritySetting(49, 0, 6) = True Then

                dr1 = dt.NewRow()
                dr1("value") = mdlGProc.enWorkFlowScreens.PTO
                dr1("Name") = "PTO"
                dt.Rows.Add(dr1)

                ls_INModules += 16 & ","

            End If

            cmbModuleId.DataTextField = "Name"
            cmbModuleId.DataValueField = "value"
            cmbModuleId.DataSource = dt
            cmbModuleId.DataBind()


            ' "All" is -1 so that 0 can mean Unsubmit; values 0 to 4 are the action codes.
            Dim dtActions As New DataTable

            dtActions.Columns.Add("Value", Type.GetType("System.Double"))
            dtActions.Columns.Add("Name", Type.GetType("System.String"))

            Dim dr As DataRow = dtActions.NewRow()
            dr("Value") = -1
            dr("Name") = "All"
            dtActions.Rows.Add(dr)

            dr = dtActions.NewRow()
            dr("Value") = 0
            dr("Name") = "Unsubmit"
            dtActions.Rows.Add(dr)

            dr = dtActions.NewRow()
            dr("Value") = 1
            dr("Name") = "Submit"
            dtActions.Rows.Add(dr)

            dr = dtActions.NewRow()
            dr("Value") = 2
            dr("Name") = "Approve"
            dtActions.Rows.Add(dr)

            dr = dtActions.NewRow()
            dr("Value") = 3
            dr("Name") = "Forward"
            dtActions.Rows.Add(dr)

            dr = dtActions.NewRow()
            dr("Value") = 4
            dr("Name") = "Reject"
            dtActions.Rows.Add(dr)

            cmbActionType.DataTextField = "Name"
            cmbActionType.DataValueField = "value"
            cmbActionType.DataSource = dtActions
            cmbActionType.DataBind()

            ' Time frames are numbered 1 to 8, with "All" = 7 and "Custom" = 8 last.
            Dim dtTImeFrame As New DataTable

            dtTImeFrame.Columns.Add("Value", Type.GetType("System.Double"))
            dtTImeFrame.Columns.Add("Name", Type.GetType("System.String"))

            Dim drTime As DataRow = dtTImeFrame.NewRow()
            drTime("Value") = 1
            drTime("Name") = "Day"
            dtTImeFrame.Rows.Add(drTime)

            drTime = dtTImeFrame.NewRow()
            drTime("Value") = 2
            drTime("Name") = "Week"
            dtTImeFrame.Rows.Add(drTime)

            drTime = dtTImeFrame.NewRow()
            drTime("Value") = 3
            drTime("Name") = "Bi-Weekly"
            dtTImeFrame.Rows.Add(drTime)

            drTime = dtTImeFrame.NewRow()
            drTime("Value") = 4
            drTime("Name") = "Month"
            dtTImeFrame.Rows.Add(drTime)

            drTime = dtTImeFrame.NewRow()
            drTime("Value") = 5
            drTime("Name") = "Semi-Monthly"
            dtTImeFrame.Rows.Add(drTime)

            drTime = dtTImeFrame.NewRow()
            drTime("Value") = 6
            drTime("Name") = "Year"
            dtTImeFrame.Rows.Add(drTime)

            drTime = dtTImeFrame.NewRow()
            drTime("Value") = 7
            drTime("Name") = "All"
            dtTImeFrame.Rows.Add(drTime)


            drTime = dtTImeFrame.NewRow()
            drTime("Value") = 8
            drTime("Name") = "Custom"
            dtTImeFrame.Rows.Add(drTime)

            ' DataValueField is "Name", so each item's value is its text, e.g. "Week" and not 2.
            cmbTimeFrame.DataMember = "value"
            cmbTimeFrame.DataValueField = "Name"
            cmbTimeFrame.DataSource = dtTImeFrame
            cmbTimeFrame.DataBind()

        Catch ex As Exception
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Every flag starts allowed; only the branch for security on and a user other than SUPERVISOR
    ''' can revoke any, and an exception revokes all of them.
    ''' </summary>
    Private Sub fp_GetSecurity(ByVal UID As String)
        Dim i As Short
        Dim j As Short
        Dim l_sSqlStr As String = ""
        ' Three slots (indexes 0 to 2), each preset to 1 so a slot the permission string does not
        ' fill stays allowed.
        Dim tmpArray(2) As Byte

        For j = 0 To tmpArray.Length - 1
            tmpArray(j) = CByte("1")
        Next j

        'Initiallizing session variable
        Session("AllowRead_Workflow") = True
        Session("AllowDelete") = True
        Session("AllowDeleteforAll") = True
        Session("fbAllowTE") = True
        Session("fbAllowEL") = True
        Session("fbAllowIR") = True
        Session("fbAllowPO") = True
        Session("fbAllowVB") = True
        Session("fbAllowPTO") = True
        Session("TEAllowReadAllEmpData") = True
        Session("TEAllowReadEmpMgrData") = True

        Session("ELAllowReadAllEmpData") = True
        Session("ELAllowReadEmpMgrData") = True

        Session("PTOAllowReadAllEmpData") = True
        Session("PTOAllowReadEmpMgrData") = True

        Session("INVAllowReadAllEmpData") = True
        Session("TEAllowApprove") = True
        Session("TEAllowApproveMy") = True
        Session("ELAllowApprove") = True
        Session("ELAllowApproveMy") = True
        Session("fbAllIsValid") = True
        Session("fbVBAllowApprove") = True
        Session("fbPOAllowApprove") = True
        Session("fbINVAllowApprove") = True
        Session("fbPTOAllowApprove") = True

        ' The rate defaults here are the reverse of what fp_DenyAllSecurity sets.
        ViewState("TEHideShowRate") = False
        ViewState("ELShowRate") = True
        Try
            ' VB's And does not short-circuit, so gs_UserID is read even when security is off; an
            ' exception there goes to the Catch and denies everything.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString().ToUpper() <> "SUPERVISOR" Then

                l_sSqlStr = mdlGProc.gf_GetSecuritySettings(56, UID, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), True, False)

                ' Each Replace pass skips every other "||" in a run, so "|||" becomes "|1||" and
                ' then "|1|1|"; three passes turn empty slots into 1, e.g. "|0||1|" into
                ' "|0|1|1|".
                l_sSqlStr = l_sSqlStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Drops the first and last characters, so "|0|1|1|" (7 chars) becomes "0|1|1".
                If Left(l_sSqlStr, 1) = "|" Then l_sSqlStr = Mid$(l_sSqlStr, 2, Math.Max(l_sSqlStr.Length - 2, 0))

                ' Stepping by 2 reads the digit at each even position; i counts the slots. Writes
                ' past index 2 throw and are swallowed, so only the first three digits count.
                For j = 0 To Len(Trim(l_sSqlStr)) - 1 Step 2
                    'Use it to check array boundary
                    Try : tmpArray(i) = "1" : Catch : End Try
                    ' The one-character string is converted to Byte, so "0" gives 0; a non-digit
                    ' throws and the 1 written just before stays.
                    Try : tmpArray(i) = l_sSqlStr.Substring(j, 1) : Catch : End Try
                    i = i + 1
                Next j

                ' Slot 0 is workflow read access, slot 1 delete and slot 2 delete-for-all.
                If tmpArray(0) = 0 Then Session("AllowRead_Workflow") = False

                If Session("AllowRead_Workflow") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                    ' Response.End aborts the thread; the Catch below still runs and calls
                    ' fp_DenyAllSecurity before the abort goes on.
                    Response.End()
                End If

                If tmpArray(1) = 0 Then Session("AllowDelete") = False

                If tmpArray(2) = 0 Then Session("AllowDeleteforAll") = False

                ' A module stays enabled only when both its MainSecurity_* session flag and its
                ' own check pass.
                If Session("MainSecurity_TC") = False Or mdlGProc.gf_GetSingleSecuritySetting(8, 0, 27) = False Then Session("fbAllowTE") = False
                If mdlGProc.gf_GetSingleSecuritySetting(8, 4, 24) = False Then Session("TEAllowReadAllEmpData") = False
                If mdlGProc.gf_GetSingleSecuritySetting(8, 18, 24) = False Then Session("TEAllowReadEmpMgrData") = False
                If mdlGProc.gf_GetSingleSecuritySetting(8, 6, 24) = False Then Session("TEAllowApprove") = False
                If mdlGProc.gf_GetSingleSecuritySetting(8, 21, 24) = False Then Session("TEAllowApproveMy") = False

                If Session("MainSecurity_EL") = False Or mdlGProc.gf_GetSingleSecuritySetting(10, 0, 27) = False Then Session("fbAllowEL") = False
                If mdlGProc.gf_GetSingleSecuritySetting(10, 4, 27) = False Then Session("ELAllowReadAllEmpData") = False
                If mdlGProc.gf_GetSingleSecuritySetting(10, 19, 27) = False Then Session("ELAllowReadEmpMgrData") = False
                If mdlGProc.gf_GetSingleSecuritySetting(10, 6, 27) = False Then Session("ELAllowApprove") = False
                If mdlGProc.gf_GetSingleSecuritySetting(10, 21, 27) = False Then Session("ELAllowApproveMy") = False

                If Session("MainSecurity_IR") = False Or mdlGProc.gf_GetSingleSecuritySetting(13, 0, 17) = False Then Session("fbAllowIR") = False
                If mdlGProc.gf_GetSingleSecuritySetting(13, 5, 17) = False Then Session("INVAllowReadAllEmpData") = False
                If mdlGProc.gf_GetSingleSecuritySetting(13, 14, 17) = False Then Session("fbINVAllowApprove") = False

                If Session("MainSecurity_PurchaseOrder") = False Or mdlGProc.gf_GetSingleSecuritySetting(44, 0, 12) = False Then Session("fbAllowPO") = False
                If mdlGProc.gf_GetSingleSecuritySetting(44, 7, 12) = False Then Session("fbPOAllowApprove") = False

                If Session("MainSecurity_VendorBill") = False Or mdlGProc.gf_GetSingleSecuritySetting(46, 0, 11) = False Then Session("fbAllowVB") = False
                If mdlGProc.gf_GetSingleSecuritySetting(46, 9, 11) = False Then Session("fbVBAllowApprove") = False

                If Session("MainSecurity_PTO") = False Or mdlGProc.gf_GetSingleSecuritySetting(49, 0, 6) = False Then Session("fbAllowPTO") = False
                If mdlGProc.gf_GetSingleSecuritySetting(49, 4, 6) = False Then Session("PTOAllowReadAllEmpData") = False
                If mdlGProc.gf_GetSingleSecuritySetting(49, 5, 6) = False Then Session("PTOAllowReadEmpMgrData") = False
                If mdlGProc.gf_GetSingleSecuritySetting(49, 3, 6) = False Then Session("fbPTOAllowApprove") = False


                ' fbAllIsValid stays True only when all six module flags are still True.
                If Not (Session("fbAllowTE") = True And Session("fbAllowEL") = True And Session("fbAllowIR") = True And Session("fbAllowPO") = True And Session("fbAllowVB") = True And Session("fbAllowPTO") = True) Then
                    Session("fbAllIsValid") = False
                End If

                ' The two rate flags work in opposite senses: TEHideShowRate is set by a passing
                ' check, ELShowRate is cleared by a failing one.
                If mdlGProc.gf_GetSingleSecuritySetting(8, 26, 31) = True Then ViewState("TEHideShowRate") = True

                If mdlGProc.gf_GetSingleSecuritySetting(10, 26, 27) = False Then ViewState("ELShowRate") = False

                ' These attributes are added only inside the security branch, so with security
                ' off, or for SUPERVISOR, the box gets no lookup script.
                txtActionBy.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'WorkflowActionByData',true)")
                txtActionBy.Attributes.Add("autocomplete", "off")
                txtActionBy.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActionBy')")
                ' The list window gets txtActionBy as reqtextbxName in its query string.
                imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtActionBy&flts=True&SkipEmployeeControl=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

            End If

            'End of Session("gb_SecurityOn") = True

        Catch ex As Exception
            ' Any failure while reading settings leaves the session with every permission off.
            fp_DenyAllSecurity()
        End Try
    End Sub

    ''' <summary>
    ''' Sets to False the same Session keys fp_GetSecurity sets to True, so a new flag added there
    ''' also belongs in this list. The rate ViewState values are set to the opposite of their
    ''' defaults.
    ''' </summary>
    Private Sub fp_DenyAllSecurity()
        For Each lsKey As String In New String() {"AllowRead_Workflow", "AllowDelete", "AllowDeleteforAll", _
            "fbAllowTE", "fbAllowEL", "fbAllowIR", "fbAllowPO", "fbAllowVB", "fbAllowPTO", _
            "TEAllowReadAllEmpData", "TEAllowReadEmpMgrData", "ELAllowReadAllEmpData", "ELAllowReadEmpMgrData", _
            "PTOAllowReadAllEmpData", "PTOAllowReadEmpMgrData", "INVAllowReadAllEmpData", _
            "TEAllowApprove", "TEAllowApproveMy", "ELAllowApprove", "ELAllowApproveMy", "fbAllIsValid", _
            "fbVBAllowApprove", "fbPOAllowApprove", "fbINVAllowApprove", "fbPTOAllowApprove"}
            Session(lsKey) = False
        Next
        ViewState("TEHideShowRate") = True
        ViewState("ELShowRate") = False
    End Sub


    ''' <summary>
    ''' Comparing with Nothing treats an absent parameter as empty text, so a missing or empty
    ''' pFromScreen takes the Else branch.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Session("moduleID") = ""
        If Request.Params("pFromScreen") <> Nothing AndAlso Request.Params("pFromScreen") = "fromTEScreen" Then
            ' Script keys are unique per type, and only one branch registers per click.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "MyWin", "<script language=Javascript>LogoutNavigator(true);</script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If

    End Sub
    ''' <summary>
    ''' Same test as cmdClose_Click, but a call from the time-entry screen closes the window
    ''' directly instead of calling LogoutNavigator(true).
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Session("moduleID") = ""
        If Request.Params("pFromScreen") <> Nothing AndAlso Request.Params("pFromScreen") = "fromTEScreen" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "MyWin", "<script language=Javascript>window.close();</script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Workflow_frmWorkflow), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
    End Sub

End Class
