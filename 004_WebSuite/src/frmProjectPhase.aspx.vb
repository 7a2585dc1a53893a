' Lets a user create a phase beneath the project whose ID is in the session: it loads the Project
' table, finds the parent row, and on save inserts a child row that copies many parent settings,
' plus a ProjectGroupDetail row tying the phase to group ALL. Page_Load runs on every request and
' rebuilds the adapter, dataset, parent row and an empty new row with column defaults, so each
' postback works against fresh database data. fp_CreatePhase validates the form, checks nesting
' depth and ID uniqueness, then calls fp_FillProjectPhaseRows(True) to fill and add the row before
' daProj.Update writes it. The contract type decides which amount fields are shown and required,
' and the phase percent box derives the contract amount from the parent amount kept in ViewState.
' Every message reaches the user as a browser alert script block.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class Project_frmProjectPhase
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Adapter over the whole Project table, rebuilt in each Page_Load; fp_CreatePhase reuses it to
    ''' push the added row back through the commands the command builder generates.
    ''' </summary>
    Dim daProj As OleDbDataAdapter
    ''' <summary>
    ''' Parent project row, taken from the filled table by matching Session ProjectID; it supplies
    ''' the display values and every inherited setting of the new phase.
    ''' </summary>
    Private drProjectPhase As DataRow
    ''' <summary>
    ''' Detached row created by NewRow in Page_Load; it enters the table only at the end of
    ''' fp_FillProjectPhaseRows(True), which is what makes daProj.Update insert it.
    ''' </summary>
    Private drProjectPhaseTobeAdded As DataRow
    ''' <summary>
    ''' Holds the Project table under the table name "ProjectPhase", which is the name every lookup
    ''' in this page uses.
    ''' </summary>
    Private WithEvents dsProjectPhase As New DataSet
    ''' <summary>
    ''' Exposes the same parent row held in drProjectPhase; assigning it replaces the row that the
    ''' copies in fp_FillProjectPhaseRows read from.
    ''' </summary>
    Public Property drProjectsPhaseDataRow() As DataRow
        Get
            Return drProjectPhase
        End Get
        Set(ByVal Value As DataRow)
            drProjectPhase = Value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Session("ID") must match the current session ID; when it does not, the expiry message is
        ' written and Response.End stops the request, so none of the loading below runs.
        If Session("ID") <> Session.SessionID Then
            'Warning!!! The code specified below should be executed only at the Page_Load event of the webform that has its EnableViewState property value set to false or the pages that use absoultely no webserver controls which maintain ViewState.
            Me.MaintainScrollPositionOnPostBack = False
            'Call the procedure that should be called at the beginning of the all page loads
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Only on the first request is the ID box seeded from the session; fp_FillProjectPhaseRows
        ' then overwrites it from the parent row a few lines later.
        If Not Page.IsPostBack Then
            txtProjectID.Text = Session.Item("ProjectID").ToString.Trim
        End If

        ' The whole Project table is read on every request, including postbacks, so the parent row
        ' and duplicate checks always see current data.
        daProj = New OleDbDataAdapter("SELECT * FROM Project", CStr(Session("gs_ConnectString")))
        ' The builder attaches itself to daProj and supplies the INSERT command that daProj.Update
        ' needs when the new phase row is added.
        Dim cbProj As New OleDbCommandBuilder(daProj)
        daProj.Fill(dsProjectPhase, "ProjectPhase")

        ' Defaults must be set after Fill creates the columns and before NewRow, because NewRow
        ' copies each column's DefaultValue into the new row at creation.
        fp_DefaultValue()
        ' Single quotes are doubled so an ID such as O'Neil stays inside the filter literal; if no
        ' row matches, drproj(0) raises an index error and the page fails.
        Dim drproj() As DataRow = dsProjectPhase.Tables("ProjectPhase").Select("ProjectID ='" & Session.Item("ProjectID").ToString.Trim.Replace("'", "''") & "'")
        drProjectPhase = drproj(0)
        drProjectPhaseTobeAdded = dsProjectPhase.Tables("ProjectPhase").NewRow
        ' Called without isFinal, so it only fills the form on the first request and changes no
        ' data.
        fp_FillProjectPhaseRows()
        ' Control values are restored from post data before Load, so this call already reflects a
        ' contract type the user has just changed.
        fp_ShowHideControls()

    End Sub


    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The close buttons run window.close in the browser through an onclick attribute added on
        ' every render.
        cmdClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("onclick", "javascript:window.close()")
        'Button Help
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/create_project_phase.htm',false);return false;")
        ' Help handlers return false so the click opens help without posting the page back.
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/create_project_phase.htm',false);return false;")
    End Sub

    ''' <summary>
    ''' Each listed column gets 0 as its default, so a column that fp_FillProjectPhaseRows does not
    ''' set is stored as 0 instead of DBNull. A column name missing from the Project table makes
    ''' Columns(...) return Nothing and this method throw.
    ''' </summary>
    Private Sub fp_DefaultValue()
        With dsProjectPhase.Tables("ProjectPhase")
            .Columns("ProjectIsPhase").DefaultValue = 0
            .Columns("SkipTEEval").DefaultValue = 0
            .Columns("SkipELEval").DefaultValue = 0
            .Columns("StopatLimit").DefaultValue = 0
            .Columns("ACRateSwitch").DefaultValue = 0
            .Columns("Use_EmpfromBudgetOnly").DefaultValue = 0
            .Columns("Use_ACfromBudgetOnly").DefaultValue = 0
            .Columns("Use_ECfromBudgetOnly").DefaultValue = 0
            .Columns("Joint_Invoice").DefaultValue = 0
            .Columns("Email_Invoice").DefaultValue = 0
            .Columns("PreventTEEL").DefaultValue = 0
            .Columns("SeparatePhaseInvoice").DefaultValue = 0
            .Columns("calc_TotLaborCostWOExtra").DefaultValue = 0
            .Columns("calc_TotLaborCostExtra").DefaultValue = 0
            .Columns("calc_TotalLaborCostAmt").DefaultValue = 0
            .Columns("calc_TotalLaborBillAmtWOExtra").DefaultValue = 0
            .Columns("calc_TotalExtraLaborBillAmt").DefaultValue = 0
            .Columns("calc_TotalLaborBillAmt").DefaultValue = 0
            .Columns("calc_TotNonReimbExpCost").DefaultValue = 0
            .Columns("calc_TotReimbExpCost").DefaultValue = 0
            .Columns("calc_TotalExpCostAmt").DefaultValue = 0
            .Columns("ProjectCost").DefaultValue = 0
            .Columns("calc_TotalExpBillAmt").DefaultValue = 0
            .Columns("calc_TotalAmtBillable").DefaultValue = 0
            .Columns("calc_TotalAmtBilled").DefaultValue = 0
            .Columns("calc_TotalAmtPaid").DefaultValue = 0
            .Columns("calc_TotalAmtOwed").DefaultValue = 0
            .Columns("calc_RetainerPaid").DefaultValue = 0
            .Columns("calc_Total_bHours").DefaultValue = 0
            .Columns("calc_Total_aHours").DefaultValue = 0
            .Columns("AutoApproveTE").DefaultValue = 0
            .Columns("AutoApproveEL").DefaultValue = 0
            .Columns("SendInvToContact").DefaultValue = 0
            .Columns("ProjectConAmt").DefaultValue = 0
            .Columns("ContractLaborAmount").DefaultValue = 0
            .Columns("ContractExpAmount").DefaultValue = 0
            .Columns("RetainagePercent").DefaultValue = 0
            .Columns("ProjectConRetainer").DefaultValue = 0
            .Columns("ProjectIRate").DefaultValue = 0
            .Columns("ProjectIRateDays").DefaultValue = 0
            .Columns("ProjectRetainApply").DefaultValue = 0
            .Columns("ProjectBillSchedRecurrAmt").DefaultValue = 0
            .Columns("MainServiceTax").DefaultValue = 0
            .Columns("MainExpenseTax").DefaultValue = 0
            .Columns("PercentComplete").DefaultValue = 0
            .Columns("PhasePercent").DefaultValue = 0
            .Columns("SelectionFlag").DefaultValue = 0
            .Columns("ProjectServAmt").DefaultValue = 0
            .Columns("ProjectExpAmt").DefaultValue = 0
            .Columns("ProjectRecurrExpFlag").DefaultValue = 0
            .Columns("IsPeachtreeProject").DefaultValue = 0
            .Columns("ProjectConSettlementPercent").DefaultValue = 0
            .Columns("DelayFSTriggerType").DefaultValue = 0
            .Columns("DelayFSTriggerValue").DefaultValue = 0
            .Columns("MSTNoItemTax").DefaultValue = 0
            .Columns("METNoItemTax").DefaultValue = 0
            .Columns("ExpPartofContract").DefaultValue = 0
            .Columns("UseCustomInvNum").DefaultValue = 0
            .Columns("MaxRetainageAmt").DefaultValue = 0
            .Columns("FixedFee").DefaultValue = 0
            .Columns("FixedFeePercentage").DefaultValue = 0
            .Columns("HasLinkedFiles").DefaultValue = 0
            .Columns("ProjectControlOff").DefaultValue = 0
            .Columns("TEMemoRequired").DefaultValue = 0
            .Columns("ELMemoRequired").DefaultValue = 0
            .Columns("PreventEL").DefaultValue = 0
            .Columns("ShowACTSummary").DefaultValue = 0
            .Columns("ShowGST").DefaultValue = 0
            .Columns("StopatCtrlHrs").DefaultValue = 0
            .Columns("StopatCtrlExp").DefaultValue = 0
            .Columns("UseProjectMemoOnInv").DefaultValue = 0
            .Columns("AlwaysInBR").DefaultValue = 0
            .Columns("NoTax").DefaultValue = 0
        End With
    End Sub

    ''' <summary>
    ''' The image button and the link button both post back into the same save routine.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_CreatePhase()
    End Sub

    Protected Sub lnkSave_Click(sender As Object, e As EventArgs) Handles lnkSave.Click
        fp_CreatePhase()
    End Sub

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, alerting the user. Only after every
    ''' check passes is the row built, inserted through daProj, logged and linked to the ALL project
    ''' group. Each alert is registered under the same type and key, and ClientScriptManager emits
    ''' only the first block registered under a given type and key, so at most one alert appears per
    ''' request.
    ''' </summary>
    Private Sub fp_CreatePhase()
        Dim strProjectCount As String = gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project ;", CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
        ' Only an empty scalar result triggers this message; the phase-blank branch below is then
        ' skipped because this is an If/ElseIf chain.
        If strProjectCount.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('There are no " & Session.Item("gs_Project_CusLabels_0") & " in the file'); </script>")
        ElseIf Trim(txtProjPhase.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('" & Session.Item("gs_Project_CusLabels_0") & " Phase cannot be blank'); </script>")
            txtProjPhase.Focus()
            Exit Sub
        Else

            ' A blank name falls back to the project ID text, so a blank name later in
            ' fp_FillProjectPhaseRows occurs only when the ID box is blank too, and that case is
            ' stopped just below.
            If Trim(txtProjName.Text) = "" Then
                txtProjName.Text = txtProjectID.Text.Trim()
            End If

            ' Level 4 means the parent project already has three ancestors above it. Phases can
            ' be added only under levels 1 to 3.
            If fp_GetLevelOfProjct(drProjectPhase("ProjectID").ToString.Trim()) = 4 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Phase creation for this level is not allowed.'); </script>")
                Exit Sub
            End If
            Try

                Dim blnBlank As Boolean = False
                Dim strMsg As String = String.Empty

                ' When both boxes are blank, the second assignment replaces the first, so the
                ' message names only the Phase field.
                If txtProjectID.Text.Trim = String.Empty Then
                    blnBlank = True
                    strMsg = Session.Item("gs_Project_CusLabels_0") & " Code, "
                End If

                If txtProjPhase.Text.Trim = String.Empty Then
                    blnBlank = True
                    strMsg = Session.Item("gs_Project_CusLabels_0") & " Phase, "
                End If

                If blnBlank Then
                    ' Strips the trailing comma and space, e.g. "Project Phase, " becomes "Project
                    ' Phase" before " cannot be blank." is appended.
                    strMsg = strMsg.Remove(strMsg.Length - 2)
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('" & strMsg & " cannot be blank.'); </script>")
                    Exit Sub
                End If

                ' IsNumeric accepts culture currency text, so a value such as "$1,250.00" passes
                ' here and again at the Currency-style parse below.
                If txtprojContractAmt.Text.Trim() <> "" Then
                    If Not IsNumeric(txtprojContractAmt.Text) Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Contract Amount is not Valid.'); </script>")
                        txtprojContractAmt.Focus()
                        Exit Sub
                    End If
                End If

                ' Blank amounts become a formatted zero using the session's Decimal_Places, so the
                ' later Decimal.Parse and CDec calls never see an empty string.
                If txtprojContractAmt.Text = "" Then
                    txtprojContractAmt.Text = FormatCurrency("0", CInt(Session.Item("Decimal_Places")))
                End If

                If txtFixedFee.Text = "" Then
                    txtFixedFee.Text = FormatCurrency("0", CInt(Session.Item("Decimal_Places")))
                End If

                ' These six contract types require a positive contract amount; a parse failure and
                ' a value of zero or less both end in the same alert.
                If cmbContractType.Text.Trim = "Fixed" Or cmbContractType.Text.Trim = "Hourly Not to Exceed" Or cmbContractType.Text.Trim = "Percentage" Or cmbContractType.Text.Trim = "Recurring With Cap" Or cmbContractType.Text.Trim = "Cost + Fixed Fee" Or cmbContractType.Text.Trim = "Cost + Percentage" Then
                    Dim blnContractError As Boolean = False
                    If txtprojContractAmt.Text.Trim = ("") Then
                        blnContractError = True
                    End If
                    Try

                        ' NumberStyles.Currency allows the currency symbol, group separators and
                        ' decimals, so "$1,250.00" parses to 1250.
                        If Decimal.Parse(txtprojContractAmt.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Then
                            blnContractError = True
                        Else
                            blnContractError = False
                        End If

                    Catch ex As Exception
                        blnContractError = True
                    End Try
                    If blnContractError Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('You need to specify a contract amount greater than zero.'); </script>")
                        txtprojContractAmt.Focus()
                        Exit Sub
                    End If

                End If
                ' Cost + Fixed Fee needs both the contract amount and the fixed fee above zero;
                ' the fee box was already given a formatted zero if it was blank.
                If cmbContractType.Text = "Cost + Fixed Fee" Then
                    If txtFixedFee.Text = ("") Then
                        txtFixedFee.Text = 0
                    End If
                    If Decimal.Parse(txtprojContractAmt.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Or Decimal.Parse(txtFixedFee.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Fixed Fee Amount need to be greater than zero for Cost + Fixed Fee " & Session.Item("gs_Project_CusLabels_0") & " type '); </script>")
                        txtFixedFee.Focus()
                        Exit Sub
                    End If
                End If
                ' For recurring types the fixed fee box holds the monthly recurring bill amount,
                ' which must be above zero; Recurring With Cap must therefore pass both this check
                ' and the contract amount check above.
                If cmbContractType.Text.Trim = "Recurring" Or cmbContractType.Text.Trim = "Recurring With Cap" Or cmbContractType.Text.Trim = "Recurring + Expense" Then
                    If txtFixedFee.Text = ("") Then
                        txtFixedFee.Text = 0
                    End If
                    If Decimal.Parse(txtFixedFee.Text.Trim, System.Globalization.NumberStyles.Currency) <= 0 Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Recurring Amount must to be greater than zero for Recurring " & Session.Item("gs_Project_CusLabels_0") & " type  '); </script>")
                        txtFixedFee.Focus()
                        Exit Sub
                    End If
                End If


                Dim strProjectID As String, strSQLstring As String, strCount As String

                Try

                    ' The new ID is the parent code, a colon, then the phase, e.g. "ABC" and "01"
                    ' give "ABC:01".
                    strProjectID = txtProjectID.Text.Trim + ":" + txtProjPhase.Text.Trim
                    strSQLstring = "SELECT COUNT(*) FROM Project WHERE ProjectID = '" & strProjectID.Replace("'", "''") & "';"
                    strCount = gf_ExecuteQueryScalar(strSQLstring, CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                    ' Any count other than empty or "0" means the ID exists; the phase box is
                    ' cleared so the user must enter a new value.
                    If strCount <> "" And strCount <> "0" Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('The " & Session.Item("gs_Project_CusLabels_0") & " ID is already in use. Please provide a different value for the Phase.'); </script>")
                        txtProjPhase.Focus()
                        txtProjPhase.Text = ""
                        Exit Sub
                    End If
                Catch ex As Exception
                    'error may be for duplicate primary Key


                End Try

                ' With isFinal True this copies form and parent values into the new row and adds
                ' it to the table.
                fp_FillProjectPhaseRows(True)
                ' The row just added makes HasChanges true, and Update sends its INSERT through
                ' the command builder's command.
                If dsProjectPhase.HasChanges Then
                    daProj.Update(dsProjectPhase.Tables("ProjectPhase"))
                    ' The log entry records the parent ID from the session, not the new phase ID.
                    WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Project", "New", Session.Item("ProjectID") & " ")
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Data Saved Sucessfully.'); </script>")
                    ' Errors while linking the phase to the project group are swallowed, so the
                    ' phase stays saved and the success alert still stands.
                    Try
                        ' The GUID and date literals differ by provider: SQL gets a quoted braced
                        ' GUID and an ISO date string, any other provider gets a {guid {...}}
                        ' literal and a decimal date from gf_GetDecimalDate.
                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL"
                                ' The ProjectID written here is rebuilt from the two boxes with
                                ' quotes doubled, matching the ID composed for the new row; the
                                ' timestamp is the current time converted to UTC.
                                strSQLstring = "INSERT INTO ProjectGroupDetail(PGDetailID,ProjectID,PGID, LastUpdated) VALUES( '{" & Guid.NewGuid.ToString() & "}','" & txtProjectID.Text.Replace("'", "''") & ":" & txtProjPhase.Text.Replace("'", "''") & "','ALL', '" & gf_ConvertDateToISOFormat(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "');"
                                gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), strSQLstring)
                            Case Else
                                strSQLstring = "INSERT INTO ProjectGroupDetail(PGDetailID,ProjectID,PGID, LastUpdated) VALUES({guid {" & Guid.NewGuid.ToString() & "}},'" & txtProjectID.Text.Replace("'", "''") & ":" & txtProjPhase.Text.Replace("'", "''") & "','ALL', " & gf_GetDecimalDate(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & ");"
                                gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), strSQLstring)
                        End Select
                    Catch ex As Exception

                    End Try

                End If

            Catch ex As Exception
                ' Any other failure during validation, row building or Update ends here with a
                ' generic message.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('The phase could not be saved.'); </script>")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' With isFinal False it only fills the form from the parent row on the first request and
    ''' exits. With isFinal True it trims the inputs, composes the phase ID, copies inherited
    ''' settings from the parent, marks the row as a phase and adds it to the table.
    ''' </summary>
    Private Sub fp_FillProjectPhaseRows(Optional ByVal isFinal As Boolean = False)

        If Not isFinal Then
            If Not Page.IsPostBack Then
                ' A parent that is itself a phase shows its full ID with colons turned into
                ' dashes, e.g. "ABC:01" shows as "ABC-01", so a child becomes "ABC-01:A"; a
                ' top-level parent shows its ProjectCode.
                If drProjectPhase("ProjectIsPhase") <> 0 Then
                    txtProjectID.Text = drProjectPhase("ProjectID").ToString.Replace(":", "-") & ""
                Else
                    txtProjectID.Text = drProjectPhase("ProjectCode") & ""
                End If

                cmbContractType.Text = drProjectPhase("ProjectConType") & ""
                If Not IsDBNull(drProjectPhase("ProjectConAmt")) Then
                    ' The parent contract amount is kept in ViewState because
                    ' txtProjTotalPercent_TextChanged runs on a later postback and derives the
                    ' phase amount from it.
                    ViewState("dblTotProjAmount") = CDbl(drProjectPhase("ProjectConAmt"))
                Else
                    ViewState("dblTotProjAmount") = 0
                End If
                txtProjPhase.Focus()
            End If
            Exit Sub
        End If


        drProjectPhaseTobeAdded.BeginEdit()


        txtProjectID.Text = txtProjectID.Text.Trim
        txtProjPhase.Text = txtProjPhase.Text.Trim
        ' Replace removes every colon, not only the trailing one, e.g. "ABC:01:" becomes "ABC01".
        If txtProjectID.Text.EndsWith(":") Then
            txtProjectID.Text = txtProjectID.Text.Replace(":", "")
        End If

        drProjectPhaseTobeAdded("ProjectID") = txtProjectID.Text & ":" & txtProjPhase.Text
        drProjectPhaseTobeAdded("Projectcode") = txtProjectID.Text

        drProjectPhaseTobeAdded("ProjectPhase") = txtProjPhase.Text


        drProjectPhaseTobeAdded("PhasePercent") = gf_ValidateConstraints(txtProjTotalPercent.Text, "String")


        ' Name falls back to the description, then to the parent's name when the description is
        ' blank too.
        If txtProjName.Text.Trim = "" Then
            drProjectPhaseTobeAdded("ProjectName") = txtProjPhaseDescription.Text
            Try
                If txtProjPhaseDescription.Text.Trim = "" Then
                    drProjectPhaseTobeAdded("ProjectName") = drProjectPhase("ProjectName")
                End If
            Catch ex As Exception
                'no description text 
            End Try
        Else
            drProjectPhaseTobeAdded("ProjectName") = txtProjName.Text
        End If

        If txtProjPhaseDescription.Text.Trim <> ("") Then
            drProjectPhaseTobeAdded("PhaseDescription") = txtProjPhaseDescription.Text
        End If
        drProjectPhaseTobeAdded("ProjectConType") = cmbContractType.Text
        ' The contract amount fills both ProjectConAmt and ContractLaborAmount.
        drProjectPhaseTobeAdded("ProjectConAmt") = CDec(gf_ValidateConstraints(txtprojContractAmt.Text, "String"))

        drProjectPhaseTobeAdded("ContractLaborAmount") = CDec(gf_ValidateConstraints(txtprojContractAmt.Text, "String"))
        drProjectPhaseTobeAdded("ProjectStartDate") = Now.Date


        ' The following assignments copy address, client, fee schedule, term, currency, tax,
        ' invoice and approval settings unchanged from the parent row.
        drProjectPhaseTobeAdded("ProjectStreet") = drProjectPhase("ProjectStreet")
        drProjectPhaseTobeAdded("ProjectStreet2") = drProjectPhase("ProjectStreet2")
        drProjectPhaseTobeAdded("ProjectCity") = drProjectPhase("ProjectCity")
        drProjectPhaseTobeAdded("ProjectState") = drProjectPhase("ProjectState")
        drProjectPhaseTobeAdded("ProjectCountry") = drProjectPhase("ProjectCountry")
        drProjectPhaseTobeAdded("ProjectZip") = drProjectPhase("ProjectZip")

        drProjectPhaseTobeAdded("ClientID") = drProjectPhase("ClientID")
        drProjectPhaseTobeAdded("EmployeeID") = drProjectPhase("EmployeeID")
        drProjectPhaseTobeAdded("FSID") = drProjectPhase("FSID")
        drProjectPhaseTobeAdded("FSID2") = drProjectPhase("FSID2")
        drProjectPhaseTobeAdded("FSExpID") = drProjectPhase("FSExpID")
        drProjectPhaseTobeAdded("TermID") = drProjectPhase("TermID")
        drProjectPhaseTobeAdded("CurrencyID") = drProjectPhase("CurrencyID")
        ' -1 is the integer form of Visual Basic True, the flag that fp_FillProjectPhaseRows reads
        ' back as a non-zero ProjectIsPhase.
        drProjectPhaseTobeAdded("ProjectISPhase") = -1
        ' ParentProjectID is the link that fp_GetLevelOfProjct follows upward when counting
        ' levels.
        drProjectPhaseTobeAdded("ParentProjectID") = drProjectPhase("ProjectID")

        drProjectPhaseTobeAdded("ProjectStatus") = "Active"
        drProjectPhaseTobeAdded("NoTax") = drProjectPhase("NoTax")

        drProjectPhaseTobeAdded("MainServiceTax") = drProjectPhase("MainServiceTax")
        drProjectPhaseTobeAdded("MainExpenseTax") = drProjectPhase("MainExpenseTax")

        drProjectPhaseTobeAdded("MSTNoItemTax") = drProjectPhase("MSTNoItemTax")
        drProjectPhaseTobeAdded("METNoItemTax") = drProjectPhase("METNoItemTax")
        drProjectPhaseTobeAdded("ExpPartofContract") = drProjectPhase("ExpPartofContract")
        drProjectPhaseTobeAdded("UseCustomInvNum") = drProjectPhase("UseCustomInvNum")
        drProjectPhaseTobeAdded("ProjectControlOff") = drProjectPhase("ProjectControlOff")

        drProjectPhaseTobeAdded("Email_Invoice") = drProjectPhase("Email_Invoice")
        drProjectPhaseTobeAdded("Joint_Invoice") = drProjectPhase("Joint_Invoice")
        drProjectPhaseTobeAdded("ProjectIRate") = drProjectPhase("ProjectIRate")
        drProjectPhaseTobeAdded("ProjectIRateDays") = drProjectPhase("ProjectIRateDays")
        drProjectPhaseTobeAdded("ACRateSwitch") = drProjectPhase("ACRateSwitch")

        drProjectPhaseTobeAdded("CliConID") = drProjectPhase("CliConID")
        drProjectPhaseTobeAdded("ProfileCode") = drProjectPhase("ProfileCode")

        drProjectPhaseTobeAdded("SkipTEEVal") = drProjectPhase("SkipTEEVal")
        drProjectPhaseTobeAdded("SkipELEval") = drProjectPhase("SkipELEval")

        drProjectPhaseTobeAdded("ProjectPONum") = drProjectPhase("ProjectPONum")
        drProjectPhaseTobeAdded("AutoApproveTE") = drProjectPhase("AutoApproveTE")
        drProjectPhaseTobeAdded("AutoApproveEL") = drProjectPhase("AutoApproveEL")
        drProjectPhaseTobeAdded("SendInvToContact") = drProjectPhase("SendInvToContact")
        drProjectPhaseTobeAdded("UseProjectMemoOnInv") = drProjectPhase("UseProjectMemoOnInv")
        drProjectPhaseTobeAdded("AlwaysInBR") = drProjectPhase("AlwaysInBR")

        drProjectPhaseTobeAdded("ProjectOther1") = drProjectPhase("ProjectOther1")
        drProjectPhaseTobeAdded("ProjectOther2") = drProjectPhase("ProjectOther2")
        drProjectPhaseTobeAdded("ProjectOther3") = drProjectPhase("ProjectOther3")
        drProjectPhaseTobeAdded("ProjectOther4") = drProjectPhase("ProjectOther4")
        drProjectPhaseTobeAdded("ProjectOther5") = drProjectPhase("ProjectOther5")
        drProjectPhaseTobeAdded("ProjectOther6") = drProjectPhase("ProjectOther6")
        drProjectPhaseTobeAdded("ProjectOther7") = drProjectPhase("ProjectOther7")

        drProjectPhaseTobeAdded("PreventTEEL") = drProjectPhase("PreventTEEL")
        drProjectPhaseTobeAdded("PreventEL") = drProjectPhase("PreventEL")

        drProjectPhaseTobeAdded("ProjectInvoiceFile") = drProjectPhase("ProjectInvoiceFile")
        drProjectPhaseTobeAdded("ProjectJointInvFile") = drProjectPhase("ProjectJointInvFile")
        drProjectPhaseTobeAdded("ProjectStatementFile") = drProjectPhase("ProjectStatementFile")
        drProjectPhaseTobeAdded("ProjectMIFile") = drProjectPhase("ProjectMIFile")

        ' By this point the box holds a number or the formatted zero set in fp_CreatePhase, which
        ' CDbl reads using the current culture.
        drProjectPhaseTobeAdded("FixedFee") = CDbl(txtFixedFee.Text)

        ' Recurring types get a monthly bill schedule whose amount comes from the same fixed fee
        ' box.
        If cmbContractType.Text.Trim = "Recurring" Or cmbContractType.Text.Trim = "Recurring With Cap" Or cmbContractType.Text.Trim = "Recurring + Expense" Then
            drProjectPhaseTobeAdded("ProjectBillSchedFreq") = "Monthly"
            drProjectPhaseTobeAdded("ProjectBillSchedRecurrAmt") = CDec(gf_ValidateConstraints(txtFixedFee.Text, "String"))
        End If
        drProjectPhaseTobeAdded.EndEdit()
        ' Adding the row gives it the Added state, which is what makes daProj.Update issue an
        ' INSERT for it.
        dsProjectPhase.Tables("ProjectPhase").Rows.Add(drProjectPhaseTobeAdded)

    End Sub

    ''' <summary>
    ''' Counts levels by following ParentProjectID upward at most three times; an empty scalar
    ''' result ends the walk. A top-level project returns 1, its phase 2, and a phase of that phase
    ''' 3. Any project with three or more ancestors returns 4, since the walk stops there.
    ''' </summary>
    Private Function fp_GetLevelOfProjct(ByVal strProjectID As String) As Integer
        Dim level As Integer
        Dim strSQLString As String = ""
        Dim strResult As String = ""
        strSQLString = "Select ParentProjectID from Project where ProjectID = '" & strProjectID.Replace("'", "''") & "'"
        strResult = gf_ExecuteQueryScalar(strSQLString, CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
        If strResult = "" Then
            level = 1
        Else
            strProjectID = strResult
            strSQLString = "Select ParentProjectID from Project where ProjectID = '" & strProjectID.Replace("'", "''") & "'"
            strResult = gf_ExecuteQueryScalar(strSQLString, CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
            If strResult = "" Then
                level = 2
            Else
                strProjectID = strResult
                strSQLString = "Select ParentProjectID from Project where ProjectID = '" & strProjectID.Replace("'", "''") & "'"
                strResult = gf_ExecuteQueryScalar(strSQLString, CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection))
                If strResult = "" Then
                    level = 3
                Else
                    level = 4
                End If
            End If
        End If
        Return level

    End Function

    ''' <summary>
    ''' Cost + Fixed Fee and the three recurring types show the shared amount box, each with its own
    ''' label; every other type hides it.
    ''' </summary>
    Private Sub fp_ShowHideControls()
        If cmbContractType.Text.Trim = "Cost + Fixed Fee" Then
            txtFixedFee.Visible = True
            lblFF.Visible = True
            lblFF.Text = "Fixed Fee:"
        ElseIf cmbContractType.Text.Trim = "Recurring" OrElse cmbContractType.Text.Trim = "Recurring With Cap" OrElse cmbContractType.Text.Trim = "Recurring + Expense" Then
            txtFixedFee.Visible = True
            lblFF.Visible = True
            lblFF.Text = "Recurring Bill Amt:"
        Else
            txtFixedFee.Visible = False
            lblFF.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Redraws the amount box after the user picks a contract type; the postback happens only if
    ''' the control posts back automatically.
    ''' </summary>
    Protected Sub cmbContractType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbContractType.SelectedIndexChanged
        fp_ShowHideControls()
    End Sub

    ''' <summary>
    ''' Turns the phase percent into a contract amount: a blank box counts as 0, a value over 100 is
    ''' refused, and any other value is applied to the parent amount held in ViewState.
    ''' </summary>
    Protected Sub txtProjTotalPercent_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProjTotalPercent.TextChanged
        Dim decPercentageAmount As Decimal
        Try


            If txtProjTotalPercent.Text.Trim = "" Then
                txtProjTotalPercent.Text = "0"
            End If
            ' The string is compared to 100 through Visual Basic's late-bound conversion;
            ' non-numeric text throws and lands in the general catch as "not Valid".
            If txtProjTotalPercent.Text > 100 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Percentage Value is too large.'); </script>")
                Exit Sub
            Else
                decPercentageAmount = Decimal.Parse(txtProjTotalPercent.Text.Trim)
            End If

            ' Example: a parent amount of 2000 and 25 percent give 500, which is formatted as
            ' currency and then reformatted with the session's Decimal_Places.
            txtprojContractAmt.Text = Format(CDbl((ViewState("dblTotProjAmount") * CDbl(txtProjTotalPercent.Text)) / 100), "Currency")
            txtprojContractAmt.Text = FormatCurrency(txtprojContractAmt.Text, CInt(Session.Item("Decimal_Places")))
        Catch overflox As OverflowException
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Percentage Value is too large.'); </script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_frmProjectPhase), "Alert Message", "<script language=Javascript> alert('Percentage Value is not Valid.'); </script>")
        End Try
    End Sub


End Class
