' Creates a project record for a client automatically, and marks a client's projects inactive.
' fp_AutoAddNewProject puts the interest settings into session and loads an optional source
' project. It then reads the empty schema of the Project table and finds a free ProjectID by
' adding a counter to the phase until a count query returns zero. The new row is either copied
' from the source project or built from form fields and settings, then inserted through a command
' builder, and the group tables are updated for the new ID. fp_UpdateInactiveClientProjects sets
' all projects of the session's client to InActive when the client status is InActive and the
' caller confirms.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.Page

Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WebSuite.mdlGProc

Partial Public Class Client_Edit
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Builds and inserts one Project row for the client on this page. It depends on the page
    ''' fields f_strProjCode, f_strProjPhase, f_strcmbProj and the f_strCli* values being set
    ''' beforehand. Any failure inside the Try is reported to the browser as an alert and is not
    ''' rethrown.
    ''' </summary>
    Private Sub fp_AutoAddNewProject()

        Dim f_command As OleDbCommand
        Dim f_dataadapter As OleDbDataAdapter
        Dim f_dataadapter1 As OleDbDataAdapter
        Dim f_commandbuilder As OleDbCommandBuilder
        Dim f_dataset As DataSet
        Dim f_datarow As DataRow
        Dim i As Short = 0
        Dim f_strSqlstring As String
        Dim f_query As String
        Dim f_strProjID As String
        Dim f_strMsg As String
        Dim f_intProjCount As Short
        Dim f_YesNoDlgValue As Short
        Dim f_dblIRate As Double
        Dim f_intIRateDays As Short
        Dim f_bProjectFound As Boolean

        f_dataset = New DataSet
        f_bProjectFound = False

        ' A zero setting is stored in session as the string "0", not as a number. Later code reads
        ' it back through CDbl, and CDbl accepts both forms.
        f_dblIRate = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_INTEREST_RATE", "0", False, "")

        If f_dblIRate <> 0 Then
            Session("ProjectIRate") = f_dblIRate
        Else
            Session("ProjectIRate") = "0"
        End If

        f_intIRateDays = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_INTEREST_DAYS", "0", False, "")

        If f_intIRateDays <> 0 Then
            Session("ProjectIRateDays") = f_intIRateDays
        Else
            Session("ProjectIRateDays") = "0"
        End If

        ' Runs only when a source project ID was chosen. If a row exists for it, f_bProjectFound
        ' switches the later fill to copying from that row.
        If Not f_strcmbProj.Trim() = "" Then
            f_query = "SELECT * FROM Project WHERE ProjectID=?;"
            f_command = New OleDbCommand(f_query, Session("cnGlobal"))
            f_command.Parameters.AddWithValue("?", Trim(f_strcmbProj))
            f_dataadapter1 = New OleDbDataAdapter(f_command)
            f_dataadapter1.Fill(f_dataset, "SRCProject")

            If f_dataset.Tables("SRCProject").Rows.Count > 0 Then
                f_bProjectFound = True
            End If

        End If

        ' Only the table structure is wanted from this query. It matches the empty ProjectID, so
        ' it is used for FillSchema and as the command builder's base.
        f_query = "SELECT * FROM Project WHERE ProjectID = '';"
        f_dataadapter = New OleDbDataAdapter(New OleDbCommand(f_query, Session("cnGlobal")))
        ' The builder derives the INSERT used by f_dataadapter.Update from this SELECT. It has to
        ' be created before Update is called.
        f_commandbuilder = New OleDbCommandBuilder(f_dataadapter)

        ' DESTProject gets the same column order as SRCProject because both come from SELECT * on
        ' Project. The copy loop relies on this ordering.
        f_dataadapter.FillSchema(f_dataset, SchemaType.Source, "DESTProject")
        f_dataadapter.MissingSchemaAction = MissingSchemaAction.Add ' For the non existent column errors

        ' Keeps the starting phase so that each retry adds the counter to the original phase. With
        ' phase A this gives A1, A2, and not A12.
        Session("ProjPhase") = f_strProjPhase ' Get the old project phase id

' Retry point. It is reached again whenever the candidate code:phase ID already exists.
AUTOADD_DGNK:
        f_strProjID = f_strProjCode & ":" & f_strProjPhase

        f_command = New OleDbCommand("SELECT Count(ProjectID) FROM Project WHERE projectID=?", Session("cnGlobal"))
        f_command.Parameters.AddWithValue("?", Trim(f_strProjID))

        ' The count query returns 0 for a free ID and 1 or more for an ID that is taken.
        f_intProjCount = f_command.ExecuteScalar
        f_command.Dispose()
        f_command = Nothing

        If f_intProjCount > 0 Then
            f_strMsg = "Project ID Already Exists. " + System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("gs_MyProductName"))) + " will Automatically create a new ID for You."

            ' All retries register the script under the same type and key. The page therefore
            ' emits this alert only once, however many IDs were tried.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('" & f_strMsg & "'); </script>")

            f_YesNoDlgValue = -1
            i = i + 1
            ' Example: code P100 with phase A collides on P100:A. i becomes 1, the phase becomes
            ' A1, and P100:A1 is checked next.
            f_strProjPhase = Session("ProjPhase") & CStr(i)
            ' Keeps only the rightmost 10 characters. Example: ABCDEFGHIJ plus counter 1 gives
            ' ABCDEFGHIJ1, which is cut to BCDEFGHIJ1.
            If Len(f_strProjPhase) > 10 Then
                f_strProjPhase = Microsoft.VisualBasic.Right(f_strProjPhase, 10)
            End If

            GoTo AUTOADD_DGNK ' Create a Project with a new phase id 
        End If

        ' Gives the same value the loop last checked, which the count query found to be free.
        f_strProjID = f_strProjCode & ":" & f_strProjPhase
        Try


            f_datarow = f_dataset.Tables("DESTProject").NewRow

            f_datarow("ProjectCode") = f_strProjCode

            ' An empty phase leaves ProjectPhase at its schema default.
            If Not f_strProjPhase = "" Then
                f_datarow("ProjectPhase") = f_strProjPhase
            End If

            f_datarow("ProjectID") = f_strProjID
            f_datarow("ProjectIsPhase") = 0

            ' Copy branch. Most columns come from the single source row, except identity, phase,
            ' calc-prefixed and cost/memo columns, which are kept off the new project.
            If f_bProjectFound Then

                With f_dataset.Tables("SRCProject")
                    ' i now serves as the column index. Ordinal i in SRCProject is written to
                    ' ordinal i of the new row, which holds because both tables share column
                    ' order.
                    For i = 0 To .Columns.Count - 1
                        'Do not copy the Following
                        If Not UCase(.Columns(i).ColumnName) = "PROJECTCODE" And _
                           Not UCase(.Columns(i).ColumnName) = "PARENTPROJECTID" And _
                           Not UCase(.Columns(i).ColumnName) = "PROJECTPHASE" And _
                           Not UCase(.Columns(i).ColumnName) = "PROJECTID" And _
                           Not UCase(Left(.Columns(i).ColumnName, 4)) = "CALC" And _
                           Not UCase(.Columns(i).ColumnName) = "CLICONID" And _
                           Not UCase(.Columns(i).ColumnName) = "PHASEDESCRIPTION" And _
                           Not UCase(.Columns(i).ColumnName) = "PHASEPERCENT" And _
                           Not UCase(.Columns(i).ColumnName) = "PROJECTCOST" And _
                           Not UCase(.Columns(i).ColumnName) = "PROJECTISPHASE" And _
                           Not UCase(.Columns(i).ColumnName) = "PROJECTMEMO" Then


                            ' Client and address columns prefer the current client's values.
                            ' Amounts and percent complete start at zero, and the start date is
                            ' today.
                            Select Case UCase(.Columns(i).ColumnName)
                                Case "CLIENTID"

                                    f_datarow(i) = txtCliID.Text

                                Case "PROJECTNAME"

                                    If Not f_strCliCo = "" Then
                                        f_datarow(i) = f_strCliCo
                                    Else
                                        f_datarow(i) = Session("gs_Project_CusLabels_0") & " by Auto Add"
                                    End If

                                Case "PROJECTSTREET"

                                    If Not f_strCliSt = "" Then
                                        f_datarow(i) = f_strCliSt
                                    Else
                                        ' When the client has no street, the source project's
                                        ' street is kept. City, state and zip below follow the
                                        ' same rule.
                                        f_datarow(i) = .Rows(0).Item(i)
                                    End If

                                Case "PROJECTCITY"
                                    If Not f_strCliCity = "" Then
                                        f_datarow(i) = f_strCliCity
                                    Else
                                        f_datarow(i) = .Rows(0).Item(i)
                                    End If

                                Case "PROJECTSTATE"
                                    If Not f_strCliState = "" Then
                                        f_datarow(i) = f_strCliState
                                    Else
                                        f_datarow(i) = .Rows(0).Item(i)
                                    End If

                                Case "PROJECTZIP"
                                    If Not f_strCliZip = "" Then
                                        f_datarow(i) = f_strCliZip
                                    Else
                                        f_datarow(i) = .Rows(0).Item(i)
                                    End If

                                Case "PERCENTCOMPLETE"
                                    f_datarow(i) = 0

                                Case "PROJECTSTARTDATE"
                                    f_datarow(i) = FormatDateTime(Now, DateFormat.ShortDate)

                                Case "MESSAGEONINVOICE"
                                    f_datarow(i) = .Rows(0).Item(i)

                                Case "PROJECTSERVAMT", "PROJECTEXPAMT"
                                    f_datarow(i) = 0

                                Case "AUTOAPPROVETE", "AUTOAPPROVEEL"
                                    f_datarow(i) = .Rows(0).Item(i)

                                ' Null source values are skipped, so those columns keep whatever
                                ' the new row already holds.
                                Case Else
                                    If Not IsDBNull(.Rows(0).Item(i)) Then
                                        f_datarow(i) = .Rows(0).Item(i)
                                    End If
                            End Select

                        End If
                    Next

                    ' Stored in UTC, converted from server local time.
                    f_datarow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                End With

            Else

                ' New-project branch. Values come from the client form, fixed defaults and global
                ' settings, because there is no source row.
                f_datarow("ClientID") = f_strCliID
                f_datarow("EmployeeID") = f_strCliMgr

                If Not f_strCliCo = "" Then
                    f_datarow("ProjectName") = f_strCliCo
                Else
                    f_datarow("ProjectName") = Session("gs_Project_CusLabels_0") & " by Auto Add"
                End If

                f_datarow("ProjectStatus") = "Active"
                f_datarow("ProjectConType") = "Hourly"
                f_datarow("ProjectStreet") = gf_ValidateConstraints(f_strCliSt, "String")
                f_datarow("ProjectStreet2") = gf_ValidateConstraints(txtStreet2.Text.Trim(), "String")
                f_datarow("ProjectCity") = gf_ValidateConstraints(f_strCliCity, "String")
                f_datarow("ProjectState") = gf_ValidateConstraints(f_strCliState, "String")
                f_datarow("ProjectZip") = gf_ValidateConstraints(f_strCliZip, "String")
                f_datarow("ProjectCountry") = gf_ValidateConstraints(f_strCliCountry, "String")
                f_datarow("PercentComplete") = 0
                f_datarow("ProjectInvoiceType") = DBNull.Value
                f_datarow("ProjectInvoiceFile") = DBNull.Value
                f_datarow("ProjectStatementType") = DBNull.Value
                f_datarow("ProjectStatementFile") = DBNull.Value
                f_datarow("ProjectMIType") = DBNull.Value
                f_datarow("ProjectMIFile") = DBNull.Value
                f_datarow("ProjectCost") = 0
                f_datarow("ProjectMemo") = DBNull.Value
                f_datarow("BudgetID") = DBNull.Value

                f_datarow("ProjectConType") = "Hourly"
                f_datarow("ProjectConAmt") = 0
                f_datarow("ProjectConRetainer") = 0
                f_datarow("ProjectIRate") = 0
                f_datarow("ProjectIRateDays") = 0
                f_datarow("UseCustomInvNum") = 0
                f_datarow("ExpPartofContract") = 0
                f_datarow("METNoItemTax") = 0
                f_datarow("MSTNoItemTax") = 0
                f_datarow("RetainagePercent") = 0
                f_datarow("MaxRetainageAmt") = 0
                f_datarow("FixedFee") = 0
                f_datarow("BillSchedID") = DBNull.Value
                f_datarow("ProjectStartDate") = Date.Today
                f_datarow("ProjectStatus") = "Active"
                f_datarow("FSID") = DBNull.Value
                ' Later assignments overwrite earlier ones. ProjectStartDate ends as the
                ' short-date string, and ProjectStatus and ProjectConType are set twice to the
                ' same value.
                f_datarow("ProjectStartDate") = FormatDateTime(Now, DateFormat.ShortDate)
                f_datarow("MainExpenseTax") = MainExpenseTax.Text
                f_datarow("MainServiceTax") = MainServiceTax.Text
                ' Uses the interest settings placed in session at the start of the method.
                f_datarow("ProjectIRate") = CDbl(Session("ProjectIRate"))
                f_datarow("ProjectIRateDays") = Session("ProjectIRateDays")

                ' CShort of a Boolean gives -1 for checked and 0 for unchecked. The other checkbox
                ' columns use the same encoding.
                f_datarow("Joint_Invoice") = CShort(chkJointInvoice.Checked)
                f_datarow("Email_Invoice") = CShort(chkEmailInvoice.Checked)

                f_datarow("ACRateSwitch") = 0
                f_datarow("Use_ACfromBudgetOnly") = 0
                f_datarow("Use_EmpfromBudgetOnly") = 0
                f_datarow("Use_ECfromBudgetOnly") = 0

                Dim f_intSkipEval As Short
                ' The setting string goes through CBool and then CShort. Any nonzero setting
                ' therefore stores -1, and "0" stores 0.
                f_intSkipEval = CShort(CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))) ' Check if Evaluate Time/expense is checked

                f_datarow("SkipTEEval") = f_intSkipEval
                f_datarow("SkipELEval") = f_intSkipEval

                f_datarow("UseProjectMemoOnInv") = 0
                f_datarow("AlwaysInBR") = 0
                f_datarow("NoTax") = CShort(chkTaxExempted.Checked)
                ' These two lines replace the zeros assigned to MSTNoItemTax and METNoItemTax
                ' earlier with the checkbox values.
                f_datarow("MSTNoItemTax") = CShort(ChckMstToExcludeSrvctax.Checked)
                f_datarow("METNoItemTax") = CShort(ChckMetToExcludeExpnstax.Checked)
                f_datarow("ProjectConSettlementPercent") = 0
                f_datarow("calc_TotLaborCostWOExtra") = 0
                f_datarow("calc_TotLaborCostExtra") = 0
                f_datarow("calc_TotalLaborCostAmt") = 0
                f_datarow("calc_TotalLaborBillAmtWOExtra") = 0
                f_datarow("calc_TotalExtraLaborBillAmt") = 0
                f_datarow("calc_TotalLaborBillAmt") = 0
                f_datarow("calc_TotNonReimbExpCost") = 0
                f_datarow("calc_TotReimbExpCost") = 0
                f_datarow("calc_TotalExpCostAmt") = 0
                f_datarow("ProjectCost") = 0
                f_datarow("calc_TotalExpBillAmt") = 0
                f_datarow("calc_TotalAmtBillable") = 0
                f_datarow("calc_TotalAmtBilled") = 0
                f_datarow("calc_TotalAmtPaid") = 0
                f_datarow("calc_TotalAmtOwed") = 0
                f_datarow("calc_RetainerPaid") = 0
                f_datarow("calc_Total_bHours") = 0
                f_datarow("calc_Total_aHours") = 0
                f_datarow("SendInvToContact") = 0
                f_datarow("ProjectServAmt") = 0
                f_datarow("ProjectExpAmt") = 0
                f_datarow("StopatCtrlHrs") = 0
                f_datarow("StopatCtrlExp") = 0
                f_datarow("IsPeachtreeProject") = 0

                ' Auto-approve flags for time entries and expense logs come from global settings,
                ' each defaulting to 0.
                Dim f_intAutoApproveTE As Short = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, "") 'Check if new projects need TE Approval
                Dim f_intAutoApproveEL As Short = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, "") 'Check if new projects need EL Approval

                f_datarow("AutoApproveTE") = f_intAutoApproveTE
                f_datarow("AutoApproveEL") = f_intAutoApproveEL
                f_datarow("StopatLimit") = 0
                f_datarow("SeparatePhaseInvoice") = 0
                f_datarow("ProjectBillSchedFreq") = 0
                f_datarow("TEMemoRequired") = 0
                f_datarow("ELMemoRequired") = 0
                f_datarow("ShowACTSummary") = -1
                f_datarow("ShowGST") = 0
                f_datarow("DefaultGroupID") = "ALL"

                ' If the list has no items, SelectedItem is Nothing. The exception then lands
                ' in the Catch, and no project is saved. FSID and FSExpID both take this
                ' same selected value.
                If Not cmbFSExp.SelectedItem.Text = "" Then
                    f_datarow("FSID") = cmbFSExp.SelectedValue
                End If

                If Not cmbFSExp.SelectedItem.Text = "" Then
                    f_datarow("FSExpID") = cmbFSExp.SelectedValue
                End If

                f_datarow("ProjectBillSchedRecurrAmt") = 0
                f_datarow("PreventTEEL") = 0
                f_datarow("PreventEL") = 0
                f_datarow("ContractLaborAmount") = 0
                f_datarow("ContractExpAmount") = 0
                f_datarow("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                ' Term and currency come from session values set elsewhere for the client being
                ' edited.
                f_datarow("TermID") = Session("Clie_TermID")
                f_datarow("CurrencyID") = Session("Clie_CurrencyID")

                If Not txtMsgOnInvoice.Text.Trim() = "" Then
                    f_datarow("MessageOnInvoice") = Me.txtMsgOnInvoice.Text.Trim()
                End If

                f_datarow("ProjectControlOff") = 0

            End If

            ' Both branches apply these defaults, so any value copied from the source project is
            ' replaced here.
            f_datarow("ProjectInvoiceFile") = gf_GetDefaultInvoices("HOURLY", False)  'Set up default invoice
            f_datarow("ProjectMIFile") = gf_GetDefaultInvoices("MANUAL", False)  'Set up default invoice
            f_datarow("ProjectJointInvFile") = gf_GetDefaultInvoices("JOINT", False)  'Set up default invoice
            f_datarow("ProjectStatementFile") = gf_GetDefaultInvoices("HOURLY", True)  'Set up default invoice

            ' When no default statement report is configured, a fixed statement report path is
            ' used.
            If f_datarow("ProjectStatementFile") = "" Then
                f_datarow("ProjectStatementFile") = "Billing\Statement(by project).rpt"
            End If

            ' The row is only staged at this point. The database insert happens in Update below.
            f_dataset.Tables("DESTProject").Rows.Add(f_datarow)

            ' Any failure here or above it goes to the Catch, which shows the user an alert.
            ' No row is added.
            f_dataadapter.Update(f_dataset.Tables("DESTProject"))

            ' Runs only after a successful insert, so group membership is recorded just for an ID
            ' that now exists.
            Call gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), f_strProjID, "Project", Session("gs_DataProvider"), "")

            ' The value is -1 only when at least one collision forced a new phase. It then tells
            ' the user the ID that was actually assigned.
            If f_YesNoDlgValue = -1 Then ' Do the alert as we have already changed the project id
                f_strMsg = "While automatically adding a new  " & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("gs_Project_CusLabels_0"))) & " for the " & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("Client_CustomLabel"))) & ", BillQuick detected\n"
                f_strMsg += " that the Project ID you provided already exists. BillQuick has assigned a new\n"
                f_strMsg += " " & System.Web.HttpUtility.JavaScriptStringEncode(CStr(Session("gs_Project_CusLabels_0"))) & " ID " & System.Web.HttpUtility.JavaScriptStringEncode(f_strProjID) & " to avoid duplicate IDs."
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message New ID", "<script language=Javascript> alert('" & f_strMsg & "'); </script>")
            End If

        Catch ex As Exception
            ' The label and exception text are JavaScript-encoded as one string so they can sit
            ' inside the alert's quoted literal.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Auto Add Error", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode("The new " & CStr(Session("gs_Project_CusLabels_0")) & " could not be added automatically. " & ex.Message) & "'); </script>")

        Finally
            ' Runs on success and on failure alike, releasing the dataset and the command builder.
            f_dataset.Dispose()
            f_dataset = Nothing

            f_strMsg = Nothing
            f_query = Nothing
            i = Nothing
            f_strProjID = Nothing
            f_strSqlstring = Nothing
            f_YesNoDlgValue = Nothing
            f_intProjCount = Nothing

            f_commandbuilder.Dispose()
            f_commandbuilder = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Marks every project of the session's client InActive. This happens only when the status list
    ''' reads InActive, the client has at least one project, and hdnField is exactly "true".
    ''' </summary>
    Private Sub fp_UpdateInactiveClientProjects(ByVal hdnField As String)

        Dim sqlstring As String = String.Empty
        Dim f_command As OleDbCommand = Nothing

        ' Any failure in the count or the update is ignored here, and the caller gets no sign of
        ' it.
        Try
            If cmbClientStatus.SelectedValue = "InActive" Then
                sqlstring = "SELECT Count(ProjectID) FROM Project WHERE  ( ClientID = ?);"
                f_command = New OleDbCommand(sqlstring, Session("cnGlobal"))
                f_command.Parameters.AddWithValue("?", CStr(Session("cClientID") & ""))
                ' The count only decides whether the UPDATE is worth running. When it is zero, no
                ' statement is sent.
                Dim icount As Short = f_command.ExecuteScalar
                If icount > 0 Then
                    ' The comparison is case-sensitive, so only the lowercase string "true"
                    ' triggers the update.
                    If hdnField = "true" Then
                        sqlstring = "UPDATE Project SET ProjectStatus ='InActive' WHERE ( ClientID = ?);"
                        f_command = New OleDbCommand(sqlstring, Session("cnGlobal"))
                        f_command.Parameters.AddWithValue("?", CStr(Session("cClientID") & ""))
                        f_command.ExecuteNonQuery()
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
