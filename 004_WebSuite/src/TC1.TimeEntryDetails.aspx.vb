' Loads the time entry selected in gridTE into the edit panel and works out which update, delete
' and attach-file buttons the user may use. The entry comes from a BQWS_TimeEntry.TimeEntry object
' built on the session connection. Button states are set in several successive passes, covering
' bill status, approval, billed-edit and posted-edit permissions, and the closing date, so a later
' pass overrides an earlier one. A count query on the entry's GUID decides whether a vendor-bill
' popup is shown. Separately, the page's display choices are joined into one comma-separated
' string and saved per user.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class TC1_AJAX
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' The view mode and the fp_HideEditPanel call come before the empty-ID exit, so they take
    ''' effect even when nothing is loaded.
    ''' </summary>
    Public Sub FillTimeEntryDetails()
        Session("ViewMode") = "Edit"

        fp_HideEditPanel(False)

        ' Column 2 of the selected row carries the TEID; when that cell is empty, the other fields
        ' keep whatever the previous selection left in them.
        If gridTE.SelectedItem.Cells(2).Text = String.Empty Then
            Exit Sub
        End If
        txtTEID.Text = gridTE.SelectedItem.Cells(2).Text
        txtActivity.Visible = True
        txtEmpProj2.Visible = True
        ddMonth2.Visible = True
        ddDay2.Visible = True
        ddYear2.Visible = True
        Dim lobjTimeEntry As BQWS_TimeEntry.TimeEntry
        ' Only the provider text "JET" (any case) selects the MSAccess database type; every other
        ' value uses SQL.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lobjTimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.MSAccess)
        Else
            lobjTimeEntry = New BQWS_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.BQWS_DataBaseType.SQL)
        End If

        lobjTimeEntry.TEID = gridTE.SelectedItem.Cells(2).Text
        ' If the details cannot be read, the method stops here, with the date lists and the two
        ' text boxes made visible but still holding earlier values.
        If lobjTimeEntry.GetTimeEntryDetails("") = False Then
            Exit Sub
        End If
        ' The entry date is split into day, month and year, and each part must match an existing
        ' item value in its drop-down list.
        ddDay2.SelectedValue = Day((lobjTimeEntry.TEDate))
        ddMonth2.SelectedValue = Month((lobjTimeEntry.TEDate))
        ddYear2.SelectedValue = Year((lobjTimeEntry.TEDate))

        ' View-by indexes 0 and 2 put the employee in txtEmpProj and the project in txtEmpProj2;
        ' any other index swaps them, so index 1 shows the project ID in txtEmpProj.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            txtEmpProj2.Text = lobjTimeEntry.ProjectID
            txtEmpProj.Text = lobjTimeEntry.EmployeeID
        Else
            txtEmpProj.Text = lobjTimeEntry.ProjectID
            txtEmpProj2.Text = lobjTimeEntry.EmployeeID
        End If
        txtProjectName.Text = lobjTimeEntry.ProjectName

        txtActivity.Text = lobjTimeEntry.ActivityID
        txtaHours.Text = lobjTimeEntry.aHours
        txtTEHours.Text = lobjTimeEntry.TEHours

        'Display starttime/stoptime on screen.
        Dim iFindItem As Object = Nothing
        Dim strItemToFind As String = ""
        If Not IsDBNull(lobjTimeEntry.StartTime) Then
            ' The invariant "h:mm tt" format gives strings such as "9:05 AM", which must equal an
            ' item value in the time list for a match; with no match, the selection is left
            ' unchanged.
            strItemToFind = lobjTimeEntry.StartTime.ToString("h:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            iFindItem = ddStartTime.Items.FindByValue(strItemToFind)
            If Not iFindItem Is Nothing Then
                ddStartTime.SelectedValue = iFindItem.ToString
            End If
        End If
        If Not IsDBNull(lobjTimeEntry.StopTime) Then
            strItemToFind = lobjTimeEntry.StopTime.ToString("h:mm tt", System.Globalization.DateTimeFormatInfo.InvariantInfo)
            iFindItem = ddStartTime.Items.FindByValue(strItemToFind)
            If Not iFindItem Is Nothing Then
                ddStopTime.SelectedValue = iFindItem.ToString
            End If
        End If

        txtTECostRate.Text = lobjTimeEntry.CostRate
        txtTEBillRate.Text = lobjTimeEntry.BillRate
        txtTETax1.Text = lobjTimeEntry.Tax1
        txtTETax2.Text = lobjTimeEntry.Tax2
        txtTETax3.Text = lobjTimeEntry.Tax3
        txtTEMemo.Text = lobjTimeEntry.Memo
        txtTEDescription.Text = lobjTimeEntry.Description
        chkBillable.Checked = lobjTimeEntry.Billable
        chkApproved.Checked = lobjTimeEntry.IsApproved
        chkOT.Checked = lobjTimeEntry.IsOverTime
        chkXtra.Checked = lobjTimeEntry.ExtraWork
        chkComp.Checked = lobjTimeEntry.IsCompTime
        chkSubmit.Checked = lobjTimeEntry.ApprovalStatus
        ' The custom field is filled only when the session flag equals "True"; otherwise
        ' txtTEOther1 keeps its previous text.
        If Session("HasCustomField1") = "True" Then
            txtTEOther1.Text = lobjTimeEntry.TEOther1
        End If
        txtOther1.Text = lobjTimeEntry.Other1
        txtOther2.Text = lobjTimeEntry.Other2
        txtOther3.Text = lobjTimeEntry.Other3
        chkMemoOnJournal.Checked = lobjTimeEntry.ShowMemoOnJournal
        chkMemoOnInvoice.Checked = lobjTimeEntry.ShowMemoOnInvoice
        chkFlag1.Checked = lobjTimeEntry.Flag1
        chkFlag2.Checked = lobjTimeEntry.Flag2
        chkFlag3.Checked = lobjTimeEntry.Flag3
        txtClassification.Text = lobjTimeEntry.TEClassification

        ' Account IDs are shown through the cached account table: the row whose AccountID matches
        ' gives its ID column. When no row matches, Select returns an empty array, indexing (0)
        ' throws, and the catch shows the raw account ID instead. Empty or "12000" IDs leave the
        ' box blank. If the table is missing or empty, both boxes keep their old text.
        If Not (Session("TcSVIncomeExpenseAccountTableAJAX")) Is Nothing Then
            Dim lrsIncomeExpenseAccounts As DataTable = CType(Session("TcSVIncomeExpenseAccountTableAJAX"), DataTable)
            If (Not lrsIncomeExpenseAccounts Is Nothing) Then
                If lrsIncomeExpenseAccounts.Rows.Count > 0 Then
                    Dim drFindPlaceHolder As DataRow
                    txtIncomeAccount.Text = ""
                    txtExpenseAccount.Text = ""
                    If lobjTimeEntry.TEIncomeAccountID <> "" AndAlso lobjTimeEntry.TEIncomeAccountID <> "12000" Then
                        Try
                            drFindPlaceHolder = lrsIncomeExpenseAccounts.Select("AccountID = '" & lobjTimeEntry.TEIncomeAccountID & "'")(0)
                            txtIncomeAccount.Text = drFindPlaceHolder("ID")
                        Catch ex As Exception
                            txtIncomeAccount.Text = lobjTimeEntry.TEIncomeAccountID
                        End Try
                    End If
                    If lobjTimeEntry.TEExpenseAccountID <> "" AndAlso lobjTimeEntry.TEExpenseAccountID <> "12000" Then
                        Try
                            drFindPlaceHolder = lrsIncomeExpenseAccounts.Select("AccountID='" & lobjTimeEntry.TEExpenseAccountID & "'")(0)
                            txtExpenseAccount.Text = drFindPlaceHolder("ID")
                        Catch ex As Exception
                            txtExpenseAccount.Text = lobjTimeEntry.TEExpenseAccountID
                        End Try
                    End If
                    drFindPlaceHolder = Nothing
                End If
            End If
            lrsIncomeExpenseAccounts = Nothing
        End If
        'Set default states for new fields
        cmdUpdate.Enabled = True
        lnkUpdate.Enabled = True
        cmdDelete.Enabled = True
        lnkDelete.Enabled = True
        ' First pass: status "P" marks the bill-status box and either locks every action, when
        ' billed edits are not allowed, or follows the separate update and delete permissions. Any
        ' other status only applies those two permissions.
        If lobjTimeEntry.BillStatus = "P" And lobjTimeEntry.BillStatus <> "" Then
            chkBillStatus.Checked = True
            If Session("gi_TEAllowBilledEdit") = False Then
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
                lnkAttachFiles.Enabled = False
                cmdAttachFiles.Enabled = False
            Else
                If Session("giTEAllowUpdate") = True Then
                    cmdUpdate.Enabled = True
                    lnkUpdate.Enabled = True
                    lnkAttachFiles.Enabled = True
                    cmdAttachFiles.Enabled = True
                Else
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    lnkAttachFiles.Enabled = False
                    cmdAttachFiles.Enabled = False
                End If
                If Session("giTEAllowDelete") = True Then
                    cmdDelete.Enabled = True
                    lnkDelete.Enabled = True

                Else
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
            End If
        Else
            chkBillStatus.Checked = False
            If Session("giTEAllowUpdate") = True Then
                cmdUpdate.Enabled = True
                lnkUpdate.Enabled = True
                lnkAttachFiles.Enabled = True
                cmdAttachFiles.Enabled = True


            Else
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                lnkAttachFiles.Enabled = False
                cmdAttachFiles.Enabled = False
            End If
            If Session("giTEAllowDelete") = True Then
                cmdDelete.Enabled = True
                lnkDelete.Enabled = True

            Else
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
            End If



        End If


        ' Second pass for approved entries: with posted edits allowed, update and delete follow
        ' their own permissions and attach-file keeps its earlier state; without them, everything
        ' is locked.
        chkApproved.Checked = lobjTimeEntry.IsApproved
        If chkApproved.Checked = True Then
            If Session("gi_TEAllowPostedEdit") = True Then
                If Session("giTEAllowUpdate") = True Then
                    cmdUpdate.Enabled = True
                    lnkUpdate.Enabled = True


                Else
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False

                End If
                If Session("giTEAllowDelete") = True Then
                    cmdDelete.Enabled = True
                    lnkDelete.Enabled = True
                Else
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
            Else
                lnkUpdate.Enabled = False
                cmdUpdate.Enabled = False

                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
                lnkAttachFiles.Enabled = False
                cmdAttachFiles.Enabled = False
            End If

        End If
        ' Status "L" locks the fields, and the overtime, extra-work and billable boxes are
        ' disabled after setSecurity. Nothing later in this method re-enables them.
        If lobjTimeEntry.BillStatus = "L" Then
            fp_LockForEdit(True)
            setSecurity()
            chkOT.Enabled = False
            chkXtra.Enabled = False
            chkBillable.Enabled = False
        Else
            fp_LockForEdit(False)
            setSecurity()
        End If
        ' An existing entry is being shown, so Save stays off while Cancel All is available.
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancelAll.Enabled = True
        lnkCancelAll.Enabled = True
        Dim lsSQL, lsCount As String
        Dim bCount As Int16
        Try
            Dim lsTEID As String = gridTE.SelectedItem.Cells(2).Text
            Dim lgTEID As Guid
            ' The TEID is concatenated into the query text, so any value that does not parse as a
            ' GUID is replaced with Guid.Empty; only GUID text reaches the SQL.
            If Not Guid.TryParse(lsTEID, lgTEID) Then
                lsTEID = Guid.Empty.ToString
            End If

            ' SQL Server gets the braced GUID inside quotes, and the Jet branch uses an unquoted
            ' braced literal. The SQL 2000 flag switches to COUNT(*).
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT COUNT(TEID) FROM TimeEntry WHERE TEID = '{" & lsTEID & "}' And VendorBillID <>''  "
                If Session("IsSQL2000") = True Then
                    lsSQL = "SELECT COUNT(*) FROM TimeEntry WHERE TEID = '{" & lsTEID & "}' And VendorBillID <>''  "
                End If
            Else
                lsSQL = "SELECT COUNT(TEID) FROM TimeEntry WHERE TEID = {" & lsTEID & "} And VendorBillID <> ''  "
            End If
            lsCount = ""
            lsCount = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            ' A count above zero shows the vendor-bill icon, whose popup passes txtEmpProj encoded
            ' for the query string and the script. Any exception in this block, such as CInt
            ' failing on the scalar result, is ignored, and the icon keeps its prior state.
            If CInt(lsCount) > 0 Then

                bCount = 1
                lblVB.Visible = True
                imgVB.Visible = True
                imgVB.ImageUrl = "~/Images/Buttons/VendorBills.png"
                imgVB.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?teVendorID=" & fp_QueryValueForScript(txtEmpProj.Text) & "&VBcaldFrm=TEEL');Nwnd.focus();")
            Else

                imgVB.ImageUrl = ""
                imgVB.Attributes.Remove("onclick")
                lblVB.Visible = False
                imgVB.Visible = False
            End If
        Catch ex As Exception

        End Try
        ' The row checkbox in column 0 is ticked to match the loaded entry.
        CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = True

        'Disable field editing when Bill Status is billed and Allow Edit Billed Records? = false
        If chkBillStatus.Checked = True And (Session("gi_TEAllowBilledEdit") = False) Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            lnkAttachFiles.Enabled = False
            cmdAttachFiles.Enabled = False
        End If
        If lobjTimeEntry.BillStatus <> "" Then
            ' For "P" or "B", allowed billed edits re-enable update and attach only when update
            ' permission is true. When it is false, the earlier state stands.
            If lobjTimeEntry.BillStatus = "P" Or lobjTimeEntry.BillStatus = "B" Then
                If (Session("gi_TEAllowBilledEdit") = False) Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    lnkAttachFiles.Enabled = False
                    cmdAttachFiles.Enabled = False
                Else
                    If Session("giTEAllowUpdate") = True Then
                        cmdUpdate.Enabled = True
                        lnkUpdate.Enabled = True
                        lnkAttachFiles.Enabled = True
                        cmdAttachFiles.Enabled = True

                    End If
                End If
            End If
        End If
        'Disable field editing when selected item is approved and allow edit posted records? = false
        If lobjTimeEntry.IsApproved = True Then
            If lobjTimeEntry.BillStatus <> "" Then
                If (lobjTimeEntry.BillStatus <> "P") And (lobjTimeEntry.BillStatus <> "B") Then
                    If (Session("gi_TEAllowPostedEdit") = False) Then
                        cmdUpdate.Enabled = False
                        lnkUpdate.Enabled = False
                        lnkAttachFiles.Enabled = False
                        cmdAttachFiles.Enabled = False
                    Else
                        If Session("giTEAllowUpdate") = True Then
                            cmdUpdate.Enabled = True
                            lnkUpdate.Enabled = True
                            lnkAttachFiles.Enabled = True
                            cmdAttachFiles.Enabled = True

                        End If
                    End If
                End If
            End If
        End If

        Dim lsTeDate As String = ""
        ' The date is rebuilt from the drop-downs rather than read from the entry. An entry dated
        ' on or before the closing date loses update and attach, for example 3/31 against a 3/31
        ' closing date, while delete keeps the state set above.
        lsTeDate = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)
        If Not Session("gs_ClosingDate") Is Nothing Then

            If Not Session("gs_ClosingDate").ToString.Trim = "" Then

                If CDate(lsTeDate) <= CDate(Session("gs_ClosingDate")) Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    lnkAttachFiles.Enabled = False
                    cmdAttachFiles.Enabled = False
                End If
            End If
        End If
        ' The workflow links are built only when a TEID was loaded. The ID is trimmed and encoded
        ' before being placed in the script.
        If txtTEID.Text <> "" Then

            lnkWorkFlow.Attributes.Add("href", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & fp_QueryValueForScript(txtTEID.Text.Trim) & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")
            cmdWorkFlow.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Workflow/frmWorkflow.aspx?pFromScreen=fromTEScreen&pTEID=" & fp_QueryValueForScript(txtTEID.Text.Trim) & "','Workflow','status=0,top=200,left=50,toolbar=0,width=955,height=740,scrollbars=1,resizable=0');Nwnd.focus();")


        End If
        ' Classification handling runs last, after all button and field states are set.
        fp_PopulateClassification()

    End Sub

    ''' <summary>
    ''' URL-encodes first so the value is valid in a query string, then escapes the result for use
    ''' inside a single-quoted JavaScript string. For example, "A&amp;B" becomes "A%26B".
    ''' </summary>
    Private Function fp_QueryValueForScript(ByVal value As String) As String
        Return HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(value))
    End Function

    ''' <summary>
    ''' Builds twelve comma-separated fields in a fixed order: the view-by index, the txtEmpProj
    ''' text, the period, month, day, year and row indexes, then five check boxes. CInt turns True
    ''' into -1 and False into 0, so a string could read "0,E1,2,3,4,5,1,-1,0,0,-1,0". Reordering
    ''' these lines changes what each position means. The string is saved under
    ''' "TCSV_DisplaySettings" for the upper-cased user ID, and any exception is swallowed, leaving
    ''' nothing written.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Dim lsWriteThis As String
        Dim lsUserName As String
        Try
            lsUserName = Session("gs_UserID").ToUpper

            lsWriteThis = ""
            lsWriteThis = cmbViewBy.SelectedIndex
            lsWriteThis = lsWriteThis & "," & txtEmpProj.Text
            lsWriteThis = lsWriteThis & "," & cmbPeriod.SelectedIndex
            lsWriteThis = lsWriteThis & "," & ddMonth.SelectedIndex
            lsWriteThis = lsWriteThis & "," & ddDay.SelectedIndex
            lsWriteThis = lsWriteThis & "," & ddYear.SelectedIndex
            lsWriteThis = lsWriteThis & "," & ddRows.SelectedIndex
            lsWriteThis = lsWriteThis & "," & CInt(chkFilters.Checked)
            lsWriteThis = lsWriteThis & "," & CInt(chkMatchByName.Checked)
            lsWriteThis = lsWriteThis & "," & CInt(chkShowTotals.Checked)
            lsWriteThis = lsWriteThis & "," & CInt(chkSetStartTime.Checked)
            lsWriteThis = lsWriteThis & "," & CInt(chkShowControlHours.Checked)

            gf_WriteSettings(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), "TCSV_DisplaySettings", lsWriteThis, True, lsUserName)

        Catch ex As Exception
        End Try
    End Sub

End Class
