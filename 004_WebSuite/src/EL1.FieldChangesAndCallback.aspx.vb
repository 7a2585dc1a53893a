Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports WebSuite.AJAXEngine
Imports WebSuite.BQENUMS

Partial Public Class EL1
    Inherits System.Web.UI.Page
    Implements System.Web.UI.ICallbackEventHandler

    ''' <summary>
    ''' Checks the fields in screen order and stops at the first blank one, so only that field gets
    ''' the alert and the focus. Returns True only when all three are non-blank after trimming.
    ''' </summary>
    Private Function ff_CheckELRequiredFields() As Boolean

        Dim strCheckRequired As String

        strCheckRequired = ""
        If strCheckRequired = txtEmpProj.Text.Trim Then
            ' RegisterClientScriptBlock keeps only the first script for a given type and key.
            ' Every alert on this page uses the key "Alert Message", so at most one alert reaches
            ' the browser per request.
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            Session("gs_ELFocusID") = "txtEmpProj"
            Return False
        ElseIf strCheckRequired = txtEmpProj2.Text.Trim Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            Session("gs_ELFocusID") = "txtEmpProj2"
            Return False
        ElseIf strCheckRequired = txtExpense.Text.Trim Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Please enter Expense ID first.'); </script>")
            Session("gs_ELFocusID") = "txtExpense"
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Handles both lookup boxes. For SelectedIndex 0 and 2, txtEmpProj holds the employee and
    ''' txtEmpProj2 the project. For index 1 the roles swap, and every branch below follows that
    ''' mapping.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpProj.TextChanged, txtEmpProj2.TextChanged

        Dim vl_strCheckRequired, vl_strClassification As String
        vl_strCheckRequired = ""

        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then 'Employee View or #Expense View
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            vl_strCheckRequired = txtEmpProj2.Text
            ' A call with no sender still loads the data below but leaves the stored focus
            ' unchanged.
            If sender Is Nothing Then
            Else
                If CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                    Session("gs_ELFocusID") = "txtEmpProj2"
                Else
                    Session("gs_ELFocusID") = "txtExpense"
                End If
            End If

        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            ' In this view vl_strCheckRequired holds the project ID, the same as in the other
            ' branch, so the project name lookup below works in either view.
            vl_strCheckRequired = txtEmpProj.Text
            If CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                Session("gs_ELFocusID") = "txtEmpProj2"
            Else
                Session("gs_ELFocusID") = "txtExpense"
            End If
        End If

        obj_GetDataTable.CurrentUserLoggedIn = CType(Session("gs_UserID"), String)
        obj_GetDataTable.EmpFilter = CType(Session("gs_EmpFilter"), String)
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' Falls back to 1000 rows when the session has no MaximumRecords.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' Project control defaults to on and is only re-read when a project ID has been entered.
        Session("UseProjectCtrl") = True
        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        Else
            If txtEmpProj2.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        End If
        obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.ProjectControlOnEmployeeControl = Session("giEL_ApplyPConEC")

        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")

        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")

        ' These calls must come after every obj_GetDataTable setting above, because those settings
        ' shape the lists stored here. The five lists are kept in session under the ...AJAX keys.
        Session("ExpEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.EmpVen, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage, "")
        Session("ExpEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Employees, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage, "")
        Session("ExpVendorTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Vendors, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage, "")
        Session("ExpProjectTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage, "")
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ExpenseLogPage, "")

        fp_SaveDisplaySettings()
        ' The form value is compared with the number 1, so VB converts it before comparing. The
        ' project name is only looked up when the client flags this postback. The lookup runs even
        ' if the alert above fires.
        If Request.Form("HdnDoPostBKtxtEmpProj2") = 1 Then
            Dim strCheckRequired As String = ""
            If strCheckRequired = txtEmpProj.Text.Trim Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
                Session("gs_ELFocusID") = "txtEmpProj"
            ElseIf strCheckRequired = txtEmpProj2.Text.Trim Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EL1), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
                Session("gs_ELFocusID") = "txtEmpProj2"
            End If

            ' Single quotes are doubled so a project ID such as O'Hara stays inside the SQL
            ' literal.
            txtProjectName.Text = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID = '" & Replace(vl_strCheckRequired, "'", "''") & "';",
                CType(Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        End If

        ' Classification is not captured when reloading an expense. The problem is, when expense reloaded to mask screen, textchanged triggers.
        ' So classification field is cleared, instead of getting previous value.
        If txtClassification.Text.Trim = "" Then
            vl_strClassification = ff_CheckEFSClassification()
            If vl_strClassification = "" Then
                If cmbViewBy.SelectedIndex = 1 Then
                    ' The only way to reach this call is with vl_strClassification empty. In both
                    ' views the project ID is passed before the employee ID.
                    txtClassification.Text = gf_GetClassification(vl_strClassification.Trim, txtEmpProj.Text.Trim, txtEmpProj2.Text.Trim)
                Else
                    txtClassification.Text = gf_GetClassification(vl_strClassification.Trim, txtEmpProj2.Text.Trim, txtEmpProj.Text.Trim)
                End If
            Else
                txtClassification.Text = vl_strClassification
            End If
        End If

        'update labels in the tab containters.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then 'Employee View or #Expense View
            ' In either view this passes the employee ID.
            GetEmployeeVendorCurrency(txtEmpProj.Text.Trim)
        Else
            GetEmployeeVendorCurrency(txtEmpProj2.Text.Trim)
        End If
        'check the security levels - make the approved checkbox disabled and unchecked if the user is not allowed to approve their security entries. if the user is allowed then don't 
        If (Session("ViewMode") & "".ToString).ToUpper = "NEW" AndAlso Session("gb_SecurityOn") = True Then
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then 'Employee View or #Expense View
                'If a new EL is being entered and the user's id equals the employee id of the EL and the user is not allowed to approve their entries then uncheck and disable the approve option
                If txtEmpProj.Text.ToUpper = Session("gs_UserID").ToString.ToUpper And Session("gi_ELAllowApproveMyExpenseEntries") = False Then
                    chkApproved.Checked = False
                    chkApproved.Enabled = False
                End If
            Else
                'If a new EL is being entered and the user's id equals the employee id of the EL and the user is not allowed to approve their entries then uncheck and disable the approve option
                If txtEmpProj2.Text.ToUpper = Session("gs_UserID").ToString.ToUpper And Session("gi_ELAllowApproveMyExpenseEntries") = False Then
                    chkApproved.Checked = False
                    chkApproved.Enabled = False
                End If
            End If
        End If
        If (Session("ViewMode") & "".ToString).ToUpper = "VIEW" Then
            'dashboard control issue
            'if the submitte doesn't equal false then set the value to all so the days work for any day then refresh the grids
            If String.IsNullOrEmpty(ViewState("DashBoard_ShowSubmittedTime")) OrElse ViewState("DashBoard_ShowSubmittedTime") = "False" Then
                fp_Refresh(gridEL.CurrentPageIndex)
            Else
                ddApplyFilters.SelectedValue = "Show All"
            End If

        End If
    End Sub

    Public Function GetCallbackResult() As String Implements System.Web.UI.ICallbackEventHandler.GetCallbackResult

        Return fs_callBackResponse

    End Function

    ''' <summary>
    ''' This page object serves one request, so fs_callBackResponse is only set when the query below
    ''' runs.
    ''' </summary>
    Public Sub RaiseCallbackEvent(ByVal eventArgument As String) Implements System.Web.UI.ICallbackEventHandler.RaiseCallbackEvent

        ' usage: <%= Page.ClientScript.GetCallbackEventReference(Me, "eventArgument", "ClientCallBack", "context") %>

        Dim vs_Results As String

        ' The expense ID is upper-cased before the comparison, so PreviousExpID has to be stored
        ' in upper case for a repeat to be detected. When it is a repeat, no query runs.
        If Session("PreviousExpID") <> eventArgument.ToUpper Then
            Dim vs_SelectQuery As String
            vs_SelectQuery = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & Replace(eventArgument, "'", "''") & "';"

            vs_Results = gf_ExecuteQueryScalar(vs_SelectQuery, CType(Session("cnGlobal"), OleDbConnection))
            ' Returns "true" only when the expense has a non-empty Exp_Memo.
            If vs_Results <> "" Then
                fs_callBackResponse = "true"
            Else
                fs_callBackResponse = "false"
            End If
        End If
    End Sub
    Protected Sub chkPaid_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPaid.CheckedChanged
        If chkPaid.Checked Then
            ' SelectedValue throws when the value is not one of the list items. The lists must
            ' hold unpadded numbers, for example "5" for the 5th, not "05". They must also hold
            ' the placeholders "DD", "MM" and "YYYY".
            ddDayPaid.SelectedValue = Today.Day
            ddMonthPaid.SelectedValue = Today.Month
            ddYearPaid.SelectedValue = Today.Year
        Else
            ddDayPaid.SelectedValue = "DD"
            ddMonthPaid.SelectedValue = "MM"
            ddYearPaid.SelectedValue = "YYYY"
        End If
    End Sub

    Private Sub fp_Bind_VendorBillImage()

        Dim dgi As DataGridItem = Nothing
        Dim CB As Image = Nothing
        Dim vl_Gridstatus As String = ""
        ' Rows in dt are matched to grid items by position. The loop stops when the grid shows
        ' fewer items than dt has rows.
        If dt Is Nothing Then Exit Sub

        For vl_rowCount As Int16 = 0 To dt.Rows.Count - 1

            If gridEL.Items.Count = vl_rowCount Then Exit For

            CB = gridEL.Items(vl_rowCount).FindControl("imgVendorBill")
            If Not IsDBNull(dt.Rows(vl_rowCount).Item("VendorBillID")) Then
                If CB Is Nothing Then
                Else
                    CB.ImageUrl = "~/images/VendorLink_14x14.png"
                    CB.ToolTip = "Linked to a " & Session("gs_VendorCusLabels_0") & " Bill"
                    ' The vendor bill ID and txtEmpProj are escaped so their values cannot break
                    ' the query string or the script.
                    CB.Attributes.Add("ondblClick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" + Uri.EscapeDataString(dt.Rows(vl_rowCount).Item("VendorBillID").ToString) + "&teVendorID=" + Uri.EscapeDataString(txtEmpProj.Text) + "&VBcaldFrm=TEEL','EL','status=1,scrollbars=1,resizable=0,width=935, Height=580');Nwnd.focus();")
                End If
            Else
                If CB Is Nothing Then
                Else
                    imgVB.Visible = False
                    lblVB.Visible = False
                    CType(gridEL.Items(vl_rowCount).FindControl("imgVendorBill"), Image).Visible = False
                    CB.Attributes.Remove("ondblClick")
                End If
            End If

            ' Cells(11) and Cells(13) are fixed column positions. Reordering the grid columns
            ' changes which values drive the row colour.
            vl_Gridstatus = gridEL.Items(vl_rowCount).Cells(11).Text 'BILLABLE COLUMN
            ' If billable = N then it's more important to see that than the billed status. Otherwise this shows as font yellow and the non billable highlighting is lost.
            If vl_Gridstatus = "N" Then
                gridEL.Items(vl_rowCount).ForeColor = gColor_NonBillableGridRowTextColor
            Else
                vl_Gridstatus = gridEL.Items(vl_rowCount).Cells(13).Text 'BILLING STATUS COLUMN
                ' A DataGrid renders an empty cell as "&nbsp;", so that text counts as no billing
                ' status. "N" and blank get the default colour, "L" gets the locked colour, and
                ' any other value gets the billed colour.
                If vl_Gridstatus = "N" Or vl_Gridstatus = "&nbsp;" Then
                    gridEL.Items(vl_rowCount).ForeColor = gColor_DefaultGridRowTextColor
                ElseIf vl_Gridstatus = "L" Then
                    gridEL.Items(vl_rowCount).ForeColor = gColor_LockedGridRowTextColor
                Else
                    gridEL.Items(vl_rowCount).ForeColor = gColor_BilledGridRowTextColor
                End If
            End If
        Next


    End Sub

    Protected Sub txtExpense_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExpense.TextChanged

        Dim cmd As OleDbCommand = Nothing
        Dim dr As OleDbDataReader = Nothing


        Dim vl_strSQL As String = String.Empty
        ' Every exception is swallowed. On failure the custom fields and classification may be
        ' partly filled, and the focus stays where it was.
        Try
            vl_strSQL = "SELECT Expense.Other1,Expense.Other2,Expense.Other3 FROM Expense WHERE ExpID = ?;"

            cmd = New OleDbCommand(vl_strSQL, CType(Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("@ExpID", txtExpense.Text)
            Dim vl_strFieldType(3) As String
            For vl_i As Integer = 1 To 3
                If Array.IndexOf(New String() {"Numeric", "Date", "Currency"}, Session("Other" & vl_i & "TypeExpens") & "") >= 0 Then
                    vl_strFieldType(vl_i) = gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Expense Code' and cFieldName='Other" & vl_i & "'", Session("cnGlobal")).ToString
                End If
            Next
            dr = cmd.ExecuteReader

            If dr.HasRows Then

                While dr.Read

                    Select Case Session("Other1TypeExpens")


                        '' Default when fieldtype is empty. Between 2.68 and 2.918 the string value was allowed more than 30 characters.
                        '' This caused a runtime overflow error message. Now field is resetted to 30 characters in database, so it should not fail on that error.
                        Case "String", "Text", ""
                            ' Text a user has already typed is kept. Otherwise the stored value is
                            ' used, and appending "" turns a DBNull into an empty string.
                            TxtCstm1.Text = IIf(TxtCstm1.Text <> "", TxtCstm1.Text, dr("Other1") & "")

                        Case "Numeric"
                            ' A valid number already in the box is kept. Otherwise CustomLabel is
                            ' read again, and the stored value is copied only if the field type
                            ' there is still Numeric.
                            If TxtCstm1.Text <> "" AndAlso IsNumeric(TxtCstm1.Text) Then
                            Else
                                TxtCstm1.Text = IIf(vl_strFieldType(1) = "Numeric", dr("Other1") & "", "")
                            End If

                        Case "Date"

                            If TxtCstm1.Text <> "" AndAlso IsDate(TxtCstm1.Text) Then
                            Else
                                TxtCstm1.Text = IIf(vl_strFieldType(1) = "Date", dr("Other1") & "", "")
                            End If

                        Case "Currency"
                            ' Currency never keeps typed text. The box always gets the stored
                            ' value, or "" when CustomLabel no longer says Currency.
                            TxtCstm1.Text = IIf(vl_strFieldType(1) = "Currency", dr("Other1") & "", "")

                    End Select

                    Select Case Session("Other2TypeExpens")

                        '' Default when fieldtype is empty. Between 2.68 and 2.918 the string value was allowed more than 30 characters.
                        '' This caused a runtime overflow error message. Now field is resetted to 30 characters in database, so it should not fail on that error.
                        Case "String", "Text", ""
                            TxtCstm2.Text = IIf(TxtCstm2.Text <> "", TxtCstm2.Text, dr("Other2") & "")

                        Case "Numeric"
                            If TxtCstm2.Text <> "" AndAlso IsNumeric(TxtCstm2.Text) Then
                            Else
                                TxtCstm2.Text = IIf(vl_strFieldType(2) = "Numeric", dr("Other2") & "", "")
                            End If

                        Case "Date"

                            If TxtCstm2.Text <> "" AndAlso IsDate(TxtCstm2.Text) Then
                            Else
                                TxtCstm2.Text = IIf(vl_strFieldType(2) = "Date", dr("Other2") & "", "")
                            End If

                        Case "Currency"
                            TxtCstm2.Text = IIf(vl_strFieldType(2) = "Currency", dr("Other2") & "", "")

                    End Select

                    Select Case Session("Other3TypeExpens")

                        '' Default when fieldtype is empty. Between 2.68 and 2.918 the string value was allowed more than 30 characters.
                        '' This caused a runtime overflow error message. Now field is resetted to 30 characters in database, so it should not fail on that error.
                        Case "String", "Text", ""
                            ' Same rules as Other1 and Other2, driven by
                            ' Session("Other3TypeExpens").
                            TxtCstm3.Text = IIf(TxtCstm3.Text <> "", TxtCstm3.Text, dr("Other3") & "")

                        Case "Numeric"
                            If TxtCstm3.Text <> "" AndAlso IsNumeric(TxtCstm3.Text) Then
                            Else
                                TxtCstm3.Text = IIf(vl_strFieldType(3) = "Numeric", dr("Other3") & "", "")
                            End If

                        Case "Date"

                            If TxtCstm3.Text <> "" AndAlso IsDate(TxtCstm3.Text) Then
                            Else
                                TxtCstm3.Text = IIf(vl_strFieldType(3) = "Date", dr("Other3") & "", "")
                            End If

                        Case "Currency"
                            TxtCstm3.Text = IIf(vl_strFieldType(3) = "Currency", dr("Other3") & "", "")

                    End Select

                End While

            End If

            ' Focus moves to the description only when the lookup finishes without an exception.
            Session("gs_ELFocusID") = "txtELDescription"

            ' The reader is closed before the classification lookups run their own queries on the
            ' same connection. It is set to Nothing so the Finally block does not close it a
            ' second time.
            dr.Close()
            dr = Nothing


            Dim vl_strClassification As String

            ' The classification is only filled when it is blank, so a value that is already there
            ' is kept, as in txtEmpProj_TextChanged.
            If txtClassification.Text.Trim = "" Then
                vl_strClassification = ff_CheckEFSClassification()
                If vl_strClassification = "" Then
                    If cmbViewBy.SelectedIndex = 1 Then
                        txtClassification.Text = gf_GetClassification(vl_strClassification.Trim, txtEmpProj.Text.Trim, txtEmpProj2.Text.Trim)
                    Else
                        txtClassification.Text = gf_GetClassification(vl_strClassification.Trim, txtEmpProj2.Text.Trim, txtEmpProj.Text.Trim)
                    End If
                Else
                    txtClassification.Text = vl_strClassification
                End If
            End If

        Catch ex As Exception

        Finally
            If Not dr Is Nothing Then
                dr.Close()
                dr = Nothing
            End If

            cmd = Nothing
            vl_strSQL = Nothing
        End Try

    End Sub

End Class
