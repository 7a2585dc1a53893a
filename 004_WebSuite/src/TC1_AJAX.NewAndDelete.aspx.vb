' Handles the time-card page's filter toggle, new-entry setup and deletion of time entries checked
' in the grid, with Session as the shared state. The filter toggle rebuilds five lookup tables in
' Session from the page's filter settings, then calls fp_GetCurrentIDs. fp_GetCurrentIDs moves the
' current project, employee and activity IDs into the "Last" keys, then takes new ones from the
' lookup text boxes. fp_NewTE resets the edit panel and button states, and may preset the start
' time from the employee's latest stop time. fp_DeleteTE checks each checked grid row against
' closing-date, billing, approval, vendor-bill, ownership and permission rules, deletes only rows
' that pass, and then refreshes the grid.
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    'grid variables

    Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' Any statement below that raises an error is skipped and the handler carries on, so a
        ' failed load leaves that session key at the Nothing set just below rather than the
        ' previous table.
        On Error Resume Next

        'Start and Stop Time Filters Handles
        Dim ibl_FiltersON As Boolean = chkFilters.Checked
        'get new set of tables/refresh recordset based on selected date range
        Session("TcSVEmpVenTableAJAX") = Nothing
        Session("TcSVEmployeeTableAJAX") = Nothing
        Session("TcSVVendorTableAJAX") = Nothing
        Session("TcSVProjectTableAJAX") = Nothing
        Session("TcSVActivityTableAJAX") = Nothing

        'grid variables
        obj_GetDataTable.CurrentEmployeeID = Session("TCSV_CurrentEmployeeID")
        obj_GetDataTable.CurrentProjectID = Session("TCSV_CurrentProjectID")
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = " ProjectID + ' |. ' + ProjectName"
        'Maximimum number of records to be retrieved from the database
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            ' When Session holds no limit, 1000 records are used.
            obj_GetDataTable.MaximumRecords = 1000
        End If

        'Determines whether to apply the ProjectControl
        If cmbViewBy.SelectedIndex = 1 Then
            ' Project control is looked up again only in view index 1 with a non-empty txtEmpProj;
            ' otherwise the value left in Session by an earlier postback is reused.
            If txtEmpProj.Text <> "" Then Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, Session("cnGlobal"))
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        ' CBool of a missing session value yields False, so an absent flag turns that option off.
        obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTE_SkipEmployeeControl"))
        obj_GetDataTable.ProjectControlOnEmployeeControl = CBool(Session("giTE_ApplyPConEC"))
        obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTERUDNUrTEs"))
        obj_GetDataTable.EmployeeManagerSecurity = CBool(Session("gi_TEAllow_RUD_EmpMNGR"))


        ' The five tables are loaded only after every filter property above is set, so each call
        ' sees the same filter state.
        Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.EmpVen, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Employees, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Vendors, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Projects, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")
        Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.BQWS_TableName.Activities, BQENUMS.BQWS_Status.Active, BQENUMS.BQWS_CallingPage.TimeCardPage, "")

        ' Runs after the reload, so the IDs are taken from the text boxes as they stand on this
        ' postback.
        Call fp_GetCurrentIDs()

    End Sub

    ''' <summary>
    ''' A non-empty txtTEID only gates the call; fp_DeleteTE acts on the rows checked in gridTE, not
    ''' on the ID in this text box.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If Not txtTEID.Text.Trim.Equals(String.Empty) Then
            fp_DeleteTE()
            fp_HideEditPanel(True)
        End If
    End Sub

    ''' <summary>
    ''' Image-button counterpart of lnkDelete_Click with the same gate and steps.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If Not txtTEID.Text.Trim.Equals(String.Empty) Then
            fp_DeleteTE()
            fp_HideEditPanel(True)
        End If
    End Sub

    Private Sub fp_GetCurrentIDs()

        ' Current values are copied to the Last keys first, so Last keeps the previous selection;
        ' when a text box is empty its Current key is left unchanged and then equals Last.
        Session("TCSV_LastProjectID") = Session("TCSV_CurrentProjectID")
        Session("TCSV_LastEmployeeID") = Session("TCSV_CurrentEmployeeID")
        Session("TCSV_LastActivityID") = Session("TCSV_CurrentActivityID")

        ' In views 0 and 2, txtEmpProj2 holds the project and txtEmpProj the employee; view 1
        ' swaps the two boxes and also reads the activity.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            If txtEmpProj2 IsNot Nothing Then
                If (txtEmpProj2.Text <> "") Then
                    Dim as_txtEP As String = txtEmpProj2.Text
                    ' Text of the form "ID|. Name" keeps only what precedes the separator, e.g.
                    ' "P100|. Bridge" gives "P100"; text without the separator is stored whole.
                    If as_txtEP.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentProjectID") = as_txtEP.Substring(0, as_txtEP.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentProjectID") = as_txtEP
                    End If
                End If
            End If

            If txtEmpProj IsNot Nothing Then
                If (txtEmpProj.Text <> "") Then
                    Dim as_txtEID As String = txtEmpProj.Text
                    If as_txtEID.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentEmployeeID") = as_txtEID.Substring(0, as_txtEID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentEmployeeID") = as_txtEID
                    End If
                End If
            End If

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj IsNot Nothing Then
                If (txtEmpProj.Text <> "") Then
                    Dim as_txtEP As String = txtEmpProj.Text
                    If as_txtEP.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentProjectID") = as_txtEP.Substring(0, as_txtEP.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentProjectID") = as_txtEP
                    End If
                End If
            End If

            If txtEmpProj2 IsNot Nothing Then
                If (txtEmpProj2.Text <> "") Then
                    Dim as_txtEID As String = txtEmpProj2.Text
                    If as_txtEID.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentEmployeeID") = as_txtEID.Substring(0, as_txtEID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentEmployeeID") = as_txtEID
                    End If
                End If
            End If

            ' The current activity ID is tracked only in view 1.
            If txtActivity IsNot Nothing Then
                If (txtActivity.Text <> "") Then
                    Dim as_txtAID As String = txtActivity.Text
                    If as_txtAID.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentActivityID") = as_txtAID.Substring(0, as_txtAID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentActivityID") = as_txtAID
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True only when the project, the employee and the activity each exist, checked in
    ''' that order and stopping at the first count of zero; quotes are doubled so an apostrophe in
    ''' an ID stays part of the literal.
    ''' </summary>
    Private Function ReqFieldVal(ByVal Proj As String, ByVal Act As String, ByVal Emp As String) As Boolean
        Dim vntAnswer As Object = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PROJECT WHERE PROJECTID = '" & Replace(Proj, "'", "''") & "'", Session("CnGlobal"))
        If vntAnswer = "" Or vntAnswer = 0 Then
            Return False
        End If
        'Check for employeeid field if not empty
        vntAnswer = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM EMPLOYEE WHERE EMPLOYEEID = '" & Replace(Emp, "'", "''") & "'", Session("CnGlobal"))
        If vntAnswer = "" Or vntAnswer = 0 Then
            Return False
        End If

        'Check for activityid field if not empty
        vntAnswer = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ACTIVITY WHERE ACTIVITYID = '" & Replace(Act, "'", "''") & "'", Session("CnGlobal"))
        If vntAnswer = "" Or vntAnswer = 0 Then
            Return False
        End If
        Return True
    End Function

    Private Sub fp_NewTE()
        Session("ViewMode") = "New"

        ImgCover.Visible = False

        txtActivity.Text = String.Empty

        txtTEDescription.Text = ""

        Dim lsSQL As String

        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            txtProjectName.Text = ""
        Else
            ' In this view txtEmpProj holds the project ID; the name is looked up only when the
            ' name box is blank, so a name already shown is kept.
            If txtEmpProj.Text.Trim <> "" And txtProjectName.Text.Trim = "" Then
                lsSQL = "SELECT ProjectName FROM Project WHERE ProjectID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';"
                txtProjectName.Text = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            End If
        End If

        txtaHours.Text = ""
        txtTEHours.Text = ""
        txtTECostRate.Text = ""
        txtTEBillRate.Text = ""

        ' A tax box is reset to "0" only when it is shown; a hidden box keeps its old text.
        If Session("ShowTax1FieldforTE") = True Then
            txtTETax1.Text = "0"
            txtTETax1.Visible = True
            lblTETax1.Visible = True
        Else
            txtTETax1.Visible = False
            lblTETax1.Visible = False
        End If
        If Session("ShowTax2FieldforTE") = True Then
            txtTETax2.Text = "0"
            txtTETax2.Visible = True
            lblTETax2.Visible = True
        Else
            txtTETax2.Visible = False
            lblTETax2.Visible = False
        End If
        If Session("ShowTax3FieldforTE") = True Then
            txtTETax3.Text = "0"
            txtTETax3.Visible = True
            lblTETax3.Visible = True
        Else
            txtTETax3.Visible = False
            lblTETax3.Visible = False
        End If


        chkFlag1.Checked = False
        chkFlag2.Checked = False
        chkFlag3.Checked = False


        chkOT.Checked = False
        chkXtra.Checked = False

        chkSubmit.Checked = False
        chkApproved.Checked = False

        txtTEMemo.Text = ""
        txtTEID.Text = ""
        chkComp.Checked = False

        cmdSave.Enabled = True
        lnkSave.Enabled = True
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdPrint.Enabled = True
        lnkPrint.Enabled = True
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdCancelAll.Enabled = True
        lnkCancelAll.Enabled = True

        ' The update controls are disabled again after setSecurity, so a new entry never starts
        ' with Update enabled, whatever setSecurity sets.
        setSecurity()

        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

        If Session("HasCustomField1") = "True" Then
            txtTEOther1.Text = ""
        End If

        txtOther1.Text = ""
        txtOther2.Text = ""
        txtOther3.Text = ""

        txtClassification.Text = ""

        txtIncomeAccount.Text = Nothing

        txtExpenseAccount.Text = Nothing

        imgVB.ImageUrl = ""
        imgVB.Attributes.Remove("onclick")

        lblVB.Visible = False
        imgVB.Visible = False

        Session("Other1TypeAct") = ""
        Session("Other2TypeAct") = ""
        Session("Other3TypeAct") = ""

        ' The defaults "-1" and "0" are used when the setting is not stored.
        chkMemoOnInvoice.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
        chkMemoOnJournal.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

        ' The combos must be rebuilt before setStartTimeCombo, which searches ddStartTime's items.
        mdlGProc.PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, CDbl(Session("SSTimeIncr")), True)

        If chkSetStartTime.Checked = True Then
            setStartTimeCombo()
        End If

        ' Cleared last because setStartTimeCombo reads the employee from txtEmpProj2 in view 1.
        txtEmpProj2.Text = String.Empty

    End Sub

    ''' <summary>
    ''' Presets ddStartTime to the latest StopTime recorded for the selected employee, reading the
    ''' value as minutes after midnight.
    ''' </summary>
    Private Sub setStartTimeCombo()

        Dim strSql As String = ""
        Dim hrs, mins As Integer
        Dim ttlMins As Double
        Dim item As ListItem
        Dim startTime As DateTime


        ' Any exception, such as a non-numeric StopTime, is swallowed and the start combo stays as
        ' it was.
        Try
            If cmbViewBy.SelectedIndex = 1 Then
                strSql = "Select Top 1 StopTime From TimeEntry Where EmployeeID='" & Replace(txtEmpProj2.Text.Trim, "'", "''") & "' Order By StopTime Desc;"
            Else
                strSql = "Select Top 1 StopTime From TimeEntry Where EmployeeID='" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' Order By StopTime Desc;"
            End If

            strSql = gf_ExecuteQueryScalar(strSql, Session("cnGlobal"))

            If strSql <> String.Empty Then
                ' Example: 810 minutes gives hrs 13 and mins 30, which the branches below turn
                ' into "01:30 PM".
                ttlMins = CDbl(strSql)
                hrs = CInt(ttlMins \ 60)
                mins = CInt(ttlMins - hrs * 60)

                ' Hour 0 maps to 12 AM, hour 12 to 12 PM, 1–11 stay AM, and 13–23 drop 12 and
                ' become PM.
                If hrs = 0 Then
                    startTime = Format(12, "00") & ":" & Format(mins, "00") & " AM"

                ElseIf hrs = 12 Then
                    startTime = Format(12, "00") & ":" & Format(mins, "00") & " PM"

                ElseIf hrs >= 1 And hrs <= 11 Then
                    startTime = Format(hrs, "00") & ":" & Format(mins, "00") & " AM"

                ElseIf hrs > 12 And hrs <= 23 Then
                    startTime = Format(hrs - 12, "00") & ":" & Format(mins, "00") & " PM"
                End If

                item = Nothing
                ' Re-formatting with "h:mm tt" and invariant info drops the leading zero, so
                ' "01:30 PM" is matched as "1:30 PM"; if no item matches, the selection is left
                ' unchanged.
                item = ddStartTime.Items.FindByValue(startTime.ToString("h:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo))

                If item IsNot Nothing Then
                    ddStartTime.SelectedValue = item.ToString()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ' Delete Function has to handle Multiple Deletions at once.
    Private Sub fp_DeleteTE()
        ' Goes through every checked grid row, deletes the entries that pass all checks, reports
        ' whether any were refused, then clears the edit fields and refreshes the grid.
        Dim Index As Short
        Dim SMSG As String = String.Empty
        Dim lsDate As String = String.Empty
        Dim lb_SPError As Boolean = False
        Dim lo_TE As BQWS_TimeEntry.TimeEntry

        ' The "\n" sequences are plain text here and become line breaks inside the JavaScript
        ' alert built at the end.
        SMSG = "Some of the time entries were not deleted due to the following reason(s):\n\n"
        SMSG += "1. They were linked to " & Session("VNDRCustonLabel") & " bill(s) or\n"
        SMSG += "2. They were Billed/Approved or\n"
        SMSG += "3. May have time entry date prior to the closing date or\n"
        SMSG += "4. May have DCAA restriction or\n"
        SMSG += "5. Do not have proper permission to delete."

        lb_SPError = False
        ' The time-entry helper is built for Access when the provider is "JET", and for SQL
        ' otherwise.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lo_TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lo_TE = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        lsDate = ""
        ' Each checked row overwrites this value with its own date, so the dropdown date is kept
        ' only when no row is checked.
        lsDate = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)

        Dim lsVendorBill As String
        Dim lsVBID As String
        Dim lo_TEGuid As Guid
        Dim lb_ValidTEID As Boolean

        ' Grid cells used: 0 holds the chkSelected checkbox, 2 the entry ID, 3 the entry date and
        ' 4 the owning user ID.
        For Index = 0 To (gridTE.Items.Count - 1)
            If CType(gridTE.Items(Index).Cells(0).FindControl("chkSelected"), CheckBox).Checked Then

                lsDate = gridTE.Items(Index).Cells(3).Text.Trim
                ' Each checked row overwrites txtTEID, so after the loop it holds the ID of the
                ' last checked row.
                txtTEID.Text = gridTE.Items(Index).Cells(2).Text.Trim

                'Get TimeEntry Details so as to check for Billing Status
                'Needs ReturnMessage, IsApproved,BillStatus properties
                lo_TE.GetTimeEntryDetails(txtTEID.Text.Trim)


                'Determine if Entry is post closing Date
                If Session("gs_ClosingDate").ToString.Trim <> "" AndAlso CDate(lsDate) <= CDate(Session("gs_ClosingDate")) Then
                    ' The test is <=, so an entry dated on the closing date itself is refused; the
                    ' checks run in order, the first that matches refuses the row, and the row is
                    ' skipped.
                    lb_SPError = True

                'Determine if Entry is billed and Restricted
                ElseIf lo_TE.BillStatus <> "" AndAlso (lo_TE.BillStatus = "P" Or lo_TE.BillStatus = "B") AndAlso Session("gi_TEAllowBilledEdit") = False Then
                    ' Bill status "P" or "B" refuses the row unless billed editing is allowed.
                    lb_SPError = True

                'Determine if entry is Approved and Restricted
                'In Jet ISAPPROVED is -1 if it is approved and, in SQL -1,1
                'So use just if bolIsapproved =true
                ElseIf lo_TE.IsApproved = True AndAlso ((Not lo_TE.BillStatus = "P") And Not lo_TE.BillStatus = "B") AndAlso Session("gi_TEAllowPostedEdit") = False Then
                    ' This branch applies to approved entries whose bill status is not "P" or "B",
                    ' an empty bill status included.
                    lb_SPError = True

                Else
                    lsVendorBill = ""
                    lsVBID = ""
                    ' A TEID that does not parse as a GUID is refused without querying the vendor
                    ' bill link.
                    lb_ValidTEID = Guid.TryParse(txtTEID.Text.Trim, lo_TEGuid)
                    If lb_ValidTEID Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ' The SQL form puts the braced GUID in quotes; the form below leaves
                            ' it unquoted. Format "D" gives the hyphenated 36-character GUID.
                            lsVendorBill = "SELECT VendorBillID FROM TimeEntry WHERE TEID = " & " '{" & lo_TEGuid.ToString("D") & "}' " & " "
                        Else
                            lsVendorBill = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {" & lo_TEGuid.ToString("D") & "} " & " "
                        End If

                        lsVBID = gf_ExecuteQueryScalar(lsVendorBill, Session("cnGlobal"))
                    End If

                    ' Any non-empty VendorBillID links the entry to a vendor bill and refuses it.
                    If Not lb_ValidTEID OrElse lsVBID <> "" Then
                        lb_SPError = True

                    'Determine if dcaa restricted
                    'Determine if suser can Delete their own entry
                    ElseIf (Me.ViewState("DCAA_Compliant") = True Or Session("giTE_SelfEditingOnly") = True) AndAlso Session("gs_UserID") <> gridTE.Items(Index).Cells(4).Text.Trim Then
                        ' The owner check applies only when DCAA compliance or self-editing-only
                        ' is on, and refuses rows whose cell 4 differs from the logged-in user.
                        lb_SPError = True

                    'Check if the user is allowed to delete a TE
                    ElseIf Session("giTEAllowDelete") = False Then
                        lb_SPError = True

                    Else
                        ' On success the entry is deleted, removed from workflow and logged in the
                        ' ID history, in that order.
                        lo_TE.DeleteTimeEntry(txtTEID.Text)
                        gf_DeleteFromWorkFlow(txtTEID.Text, True, Nothing, 8)
                        gp_ChangeIDHistoryAddRecord(1, "TimeEntry", txtTEID.Text.Trim, txtTEID.Text.Trim, Session("gs_UserID"))
                    End If
                End If
            End If
        Next

        'Anything not deleted?
        If lb_SPError = True Then
            ' lb_SPError is never reset inside the loop, so a single refused row shows this alert
            ' even when other rows were deleted; ReturnMessage comes from the helper's last call.
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>alert('" & lo_TE.ReturnMessage & "\n" & SMSG & "') </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Confirmation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lo_TE.ReturnMessage & "','MID'); </script>")
        End If

        ' Project views keep txtEmpProj and clear only the second box; the other views also clear
        ' the project name.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            txtProjectName.Text = String.Empty
            txtEmpProj2.Text = String.Empty
        Else
            txtEmpProj2.Text = String.Empty
        End If

        txtTEBillRate.Text = String.Empty
        txtTECostRate.Text = String.Empty
        txtTEDescription.Text = String.Empty
        txtTEMemo.Text = String.Empty
        txtTETax1.Text = String.Empty
        txtTETax2.Text = String.Empty
        txtTETax3.Text = String.Empty
        txtActivity.Text = String.Empty

        ' The same grid page is reloaded; if it comes back empty, the cancel-all handler runs.
        fp_Refresh(gridTE.CurrentPageIndex)
        'Open existing version of new record
        If gridTE.Items.Count = 0 Then
            cmdCancelAll_Click(cmdCancelAll, Nothing)
        End If

        ' Clears the grid selection so no row remains highlighted after the deletion.
        gridTE.SelectedIndex = -1


    End Sub

End Class
