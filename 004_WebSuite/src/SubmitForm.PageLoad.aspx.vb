' Sets up the submit form on its first request only, by working out which screen or workflow
' opened it from session flags and query-string values tested in a fixed order. The first match
' decides whether approve and reject are enabled, sets _ReqPage and fills the employee dropdown
' through ff_Build_ddTables with that context's project and employee IDs. For simple time entry
' with custom submittal validation turned on, it swaps the submit-to panel for a custom panel and
' loads a state list. It then binds the dropdown, appends SUPERVISOR, picks the default submit-to
' option from a pending or stored SubmitTo code, and fills the submit type list.
Imports System.Web.UI
Imports System.Data.OleDb

Partial Public Class SubmitForm
    Inherits System.Web.UI.Page

    '================================================================================
    '   Events
    '================================================================================
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' All setup runs only on the first request, so postbacks never reset the user's choices.
        If Not Page.IsPostBack Then
            ' Reset on each fresh load so an earlier visit's value cannot carry over; only the
            ' SIMPLETE branch sets it True, and the submit-to default below reads it.
            Session("UseCustomSubmitalValidation") = False
            ' The employee list stays disabled unless the SubmitTo code below turns out empty or
            ' 0.
            cmbEmp.Enabled = False

            ' Matches either the V2 pattern (TCWV2 set, TCSV2 and EL2 cleared) or the V1 pattern
            ' (TCSV1 set, the other two cleared). Branches are tested in order and the first match
            ' wins, so a session meeting this test never reaches the AJAX, SIMPLETE or workflow
            ' branches.
            If (Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True) Or (Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False) Then
                If Session("giAllowToApproveTEs") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If
                ' This branch and every later one set 0; only the EL branch sets 1.
                _ReqPage = 0
                ' Arguments are the filter flag, upper-cased user ID, record cap, upper-cased
                ' provider, shared connection and this context's project and employee IDs; later
                ' branches differ only in that ID pair.
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
            ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                If Session("giELAllowPost") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If
                _ReqPage = 1
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("EL_CurrentProjectID"), Session("EL_CurrentEmployeeID"), True)
            ElseIf Session("AJAX") = True Or Session("SIMPLETE") = True Then
                If Session("SIMPLETE") = True Then
                    ' Custom validation needs the setting to exist and convert to True; in the
                    ' three other cases the normal submit-to panel is shown.
                    If System.Configuration.ConfigurationManager.AppSettings("UseCustomSubmitalValidation") IsNot Nothing Then
                        If CBool(System.Configuration.ConfigurationManager.AppSettings("UseCustomSubmitalValidation")) Then
                            Session("UseCustomSubmitalValidation") = True
                            divSubmitTo.Style.Add("display", "none")
                            divCustom.Style.Add("display", "block")

                            Dim dtStates As New DataTable
                            Dim SQLstate As String = "SELECT CustomddListDetail.Description as CustomListID "
                            SQLstate &= " FROM CustomddList INNER JOIN CustomddListDetail ON CustomddList.ListID = CustomddListDetail.ListID "
                            SQLstate &= " WHERE CustomddList.ListName='StateList' ORDER BY CustomddListDetail.Description;"

                            dtStates = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SQLstate, 0, 10, 0, True)

                            ' With no rows the custom dropdown stays unbound and gets no
                            ' placeholder.
                            If dtStates IsNot Nothing AndAlso dtStates.Rows.Count > 0 Then
                                cmbCustomValidationDropDown.DataSource = dtStates
                                cmbCustomValidationDropDown.DataValueField = "CustomListID"
                                cmbCustomValidationDropDown.DataTextField = "CustomListID"
                                cmbCustomValidationDropDown.DataBind()
                                ' The placeholder goes in at index Count, i.e. after the last
                                ' state (with 3 states it lands at index 3), and is selected so no
                                ' state is preselected.
                                cmbCustomValidationDropDown.Items.Insert(cmbCustomValidationDropDown.Items.Count, "-----")
                                cmbCustomValidationDropDown.SelectedValue = "-----"
                            End If

                            rbProjManager.Checked = True ' the default 
                        Else
                            divSubmitTo.Style.Add("display", "block")
                            divCustom.Style.Add("display", "none")
                        End If
                    Else
                        divSubmitTo.Style.Add("display", "block")
                        divCustom.Style.Add("display", "none")
                    End If
                Else
                    divSubmitTo.Style.Add("display", "block")
                    divCustom.Style.Add("display", "none")
                End If
                ' Same approve rule as the first branch, applied whether or not custom validation
                ' was switched on.
                If Session("giAllowToApproveTEs") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If
                _ReqPage = 0
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
            ElseIf Session("AJAX") = True Or Session("SIMPLEEL") = True Then
                If Session("giELAllowPost") = False Then
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If
                _ReqPage = 0
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("ELST_CurrentProjectID"), Session("ELST_CurrentEmployeeID"), True)
                '--support PO Workflow
            ElseIf Request.QueryString("PSubmit") <> Nothing Then
                ' Compared after trimming and upper-casing, spelled as the calling page sends it.
                If Request.QueryString("PSubmit").Trim.ToUpper = "FRMREVEIWER" Then
                    ' Approve and reject are disabled only when both the time-entry and expense
                    ' permissions are off.
                    If Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False Then
                        rbApprove.Enabled = False
                        rbReject.Enabled = False
                    Else
                        rbApprove.Enabled = True
                        rbReject.Enabled = True
                    End If
                    _ReqPage = 0
                    cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
                ElseIf Request.QueryString("PSubmit").Trim.ToUpper = "FRMVENDORBILL" Then
                    ' Vendor bills always get both options, with no permission check.
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                    _ReqPage = 0
                    cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
                End If
                '--support Vendor bill from PO
            ElseIf Request.QueryString("pCalledFrmPO") <> Nothing Then
                If Request.QueryString("pCalledFrmPO").Trim.ToUpper = "PO" Then
                    ' Only approve is set here; reject keeps whatever state the markup gives it.
                    ' The same holds in the VB and invoice review branches.
                    If Session("giPurchaseOrder_AllowApprove") = False Then
                        rbApprove.Enabled = False
                    Else
                        rbApprove.Enabled = True
                    End If
                    _ReqPage = 0
                    cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
                End If
                '--support Vendor bill from VB
            ElseIf Request.QueryString("pCalledFrmVB") <> Nothing Then
                If Request.QueryString("pCalledFrmVB").Trim.ToUpper = "VB" Then
                    If Session("giVB_AllowApprove") = False Then
                        rbApprove.Enabled = False
                    Else
                        rbApprove.Enabled = True
                    End If
                    _ReqPage = 0
                    cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
                End If
            ElseIf Request.QueryString("pIR") <> Nothing Then
                ' Unlike the other parameters this one is trimmed but not upper-cased, so the
                ' match is case-sensitive.
                If Request.QueryString("pIR").Trim() = "InvoiceReview" Then
                    If Session("AllowApprove_IR") = False Then
                        rbApprove.Enabled = False
                    Else
                        rbApprove.Enabled = True
                    End If
                    _ReqPage = 0
                    cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)
                End If
                '---Support WorkFlow-----
            ElseIf Session("FROM_Workflow") = True Then
                fp_handleSumbitPanelWorkFlow()
                _ReqPage = 0
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), UCase(Session("gs_UserID")), CInt(Session("MaximumRecords")), UCase(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection), Session("TCSV_CurrentProjectID"), Session("TCSV_CurrentEmployeeID"), True)

            End If

            ' Value and text both come from the ID column, so every table built above must contain
            ' one.
            cmbEmp.DataValueField = "ID"
            cmbEmp.DataTextField = "ID"
            ' If no branch above matched, this code assigns no data source, and SUPERVISOR is the
            ' only item it adds.
            cmbEmp.DataBind()
            ' Appended last, after the bound IDs.
            cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")

            Dim strSubmitTo As String
            ' Custom validation forces the project manager option and skips the stored SubmitTo
            ' code.
            If Session("UseCustomSubmitalValidation") = True Then
                rbProjManager.Checked = True
            Else
                ' A pending SubmitTowhome value is used once and cleared so later loads query
                ' again; a SUPERVISOR user always takes this path, and an empty value then selects
                ' the employee option.
                If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
                    strSubmitTo = Session("SubmitTowhome")
                    Session("SubmitTowhome") = ""
                Else
                    ' Single quotes in the user ID are doubled so the value stays inside the SQL
                    ' string literal.
                    strSubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
                End If

                ' The string is compared with late binding, so "2" matches Case 2 and selects
                ' project manager; a code outside 0 to 3 checks no option.
                Select Case strSubmitTo
                    Case "", 0
                        rbSubmitTo.Checked = True
                        cmbEmp.Enabled = True
                    Case 1
                        rbClientmanager.Checked = True
                    Case 2
                        rbProjManager.Checked = True
                    Case 3
                        rbEmpManager.Checked = True
                End Select
            End If
            ' Runs after the default is chosen so it overrides it, including the project manager
            ' choice forced by custom validation.
            If Session("FROM_PO") Or Session("FROM_VB") Then
                rbProjManager.Checked = False
                rbProjManager.Enabled = False
            End If

            ' Called directly with Nothing for sender and e to apply the vendor checkbox's state
            ' on first load, so the handler must cope with null arguments.
            chk_ShowVendors_CheckedChanged(Nothing, Nothing)
            addattributes()
            ' An upper bound of 2 gives three elements.
            Dim arrType(2) As String
            arrType(0) = "Billing and Payroll" : arrType(1) = "Billing" : arrType(2) = "Payroll"

            '-- refresh data for the combo box when request page from option form change
            cmbSubmitType.DataSource = Nothing
            ' Binding a string array makes each string both text and value.
            cmbSubmitType.DataSource = arrType
            cmbSubmitType.DataBind()

            If Session("FROM_Workflow") = True Then
                ' The workflow type must equal one of the three strings exactly to be selected.
                cmbSubmitType.SelectedValue = Request.Params("pWorkFlowType")
            Else
                cmbSubmitType.SelectedIndex = 0
            End If
            ' The short date-time pattern is placed inside a JavaScript string literal passed to
            ' insertTimeStamp along with the memo box ID.
            memoTimeStamp.Attributes.Add("OnClick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "');")

            ' Runs last, after every control above has been configured.
            fp_setCustomLabels()

        End If

    End Sub

End Class
