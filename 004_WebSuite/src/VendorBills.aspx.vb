' Saves the vendor bill entry from the edit panel into the TimeEntry table, either by updating the
' row already linked to the selected vendor bill or by inserting a new one. The method first
' normalises the form inputs and the session GUIDs, then looks for an existing row in TimeEntry.
' An existing row gets a single UPDATE statement built as text in a JET or non-JET form. A new row
' is filled column by column in a DataTable and written through an OleDbDataAdapter whose
' OleDbCommandBuilder produces the INSERT. It depends on state set elsewhere: the session
' connection cnGlobal, the provider name gs_DataProvider, the grid GUIDs ls_GridVBGuid and
' ls_GridGuid, the giVB_AllowUpdate flag, the VendorBillGuidID values in ViewState and the
' selected grid row; only the insert path refreshes the grid and hides the edit panel, and any
' exception ends in a browser alert.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region " Private Methods "
    ''' <summary>
    ''' Takes one of two paths, depending on whether TimeEntry already holds a row for the session
    ''' vendor bill GUID. The update path always leaves through Exit Sub or an exception before the
    ''' insert code, so everything from the TEID assignment onward runs only for new entries. When
    ''' lb_IsEntryBilled is True and a grid row is selected, the call clears the selection and hands
    ''' over to btnAdd_Click, and the selected entry is left untouched.
    ''' </summary>
    Private Sub fp_AddNew2TE(Optional ByVal lb_IsEntryBilled As Boolean = False)
        Dim ad_TE As OleDbDataAdapter
        Dim ar_TE As DataRow
        Dim aa_Archive As OleDbCommandBuilder
        Dim dt_TE As DataTable
        Dim ls_UpdateQuery As String
        Dim ls_validate As String
        Dim ls_ProjectExpApvl As String
        Dim ls_ActivityID As String
        Dim ls_NewActivity As String
        Dim ls_Status As String
        Dim ls_AccountID As String
        Dim ls_ExpAccountID As String
        Dim ls_AcctCashID As String
        Dim ls_Classification As String
        Dim lb_reccommon As Boolean
        Dim lvc_EmployeeRate As Double
        Dim lvc_subRate As Double
        Try

            If gridVendorBills.SelectedIndex <> -1 Then
                If lb_IsEntryBilled = True Then
                    gridVendorBills.SelectedIndex = -1
                    btnAdd_Click(Nothing, Nothing)
                    Exit Sub
                End If
            End If
            ls_AccountID = ""
            ls_ExpAccountID = ""

            ' The project's AutoApproveTE value is read once here and used twice: on update a
            ' value of "-1" leaves the approval columns alone, and on insert any value other than
            ' "0" marks the new entry approved.
            ls_ProjectExpApvl = gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            ' Keeps only the activity ID before the "|." separator, so "DES01|.Design" becomes
            ' "DES01"; the > 0 test leaves text that starts with the separator as it is. The same
            ' strip is repeated before the insert fields are filled.
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If

            ' Rewrites the session GUIDs in place into literals the provider accepts. For JET the
            ' vendor bill GUID becomes " {guid} " and the entry GUID "{guid}"; otherwise they
            ' become "'guid' " and "'{guid}' ". The entry GUID is wrapped only when the vendor
            ' bill GUID is present, and each call wraps again, so both must hold bare values
            ' before every call.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    If Session("ls_GridVBGuid") Is Nothing = False Then
                        Session("ls_GridVBGuid") = " {" & Session("ls_GridVBGuid").ToString & "} "
                        If Session("ls_GridGuid") Is Nothing = False Then
                            Session("ls_GridGuid") = "{" & Session("ls_GridGuid").ToString & "}"
                        End If
                    End If
                Case Else
                    If Session("ls_GridVBGuid") Is Nothing = False Then
                        Session("ls_GridVBGuid") = "'" & Session("ls_GridVBGuid").ToString & "' "
                        If Session("ls_GridGuid") Is Nothing = False Then
                            Session("ls_GridGuid") = "'{" & Session("ls_GridGuid").ToString & "}' "
                        End If
                    End If
            End Select
            ' Projects use the spaced " |. " separator, unlike activities, so "P100 |. Fit-out"
            ' becomes "P100".
            If txtProj.Text.Length > 0 And txtProj.Text.IndexOf(" |. ") > 0 Then
                txtProj.Text = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            End If


            ' If any of the three date dropdowns still shows its placeholder (MM, DD or YYYY),
            ' today's date is used instead of a partial date; ls_VBdate is declared outside this
            ' method.
            If ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY" Then
                ls_VBdate = gf_ConvertDateToString(DateTime.Today.Day, DateTime.Today.Month, DateTime.Today.Year)
            Else
                ls_VBdate = gf_ConvertDateToString(ddday.SelectedItem.Text, ddMonth.SelectedItem.Text, ddYear.SelectedItem.Text)
            End If

            ls_NewActivity = String.Empty
            lb_reccommon = False
            ls_ActivityID = ""
            ls_Classification = ""
            ls_AcctCashID = String.Empty
            ' Checks for an existing entry linked to this vendor bill. The GUID was already
            ' wrapped by the Select Case above, so no quotes are added here.
            ls_UpdateQuery = "SELECT TEID from TimeEntry WHERE VendorBillID=" & Session("ls_GridVBGuid") & ";"
            ls_validate = gf_ExecuteQueryScalar(ls_UpdateQuery, Session("cnGlobal"))
            ' A non-blank TEID selects the existing row. Otherwise the always-false 1 = 2 filter
            ' returns no rows but still gives Fill the TimeEntry columns, so NewRow below has
            ' every column to assign.
            If ls_validate.Trim <> "" Then
                ls_UpdateQuery = "SELECT * FROM TimeEntry WHERE  VendorBillID=" & Session("ls_GridVBGuid") & ";"
            Else
                ls_UpdateQuery = "SELECT * FROM TimeEntry WHERE 1 = 2 ;"
            End If

            ' The command builder is attached to the adapter so that ad_TE.Update can derive the
            ' INSERT from this SELECT, which reads the single TimeEntry table in both forms.
            ad_TE = New OleDbDataAdapter(ls_UpdateQuery, CType(Session("cnGlobal"), OleDbConnection))
            dt_TE = New DataTable
            aa_Archive = New OleDbCommandBuilder(ad_TE)
            ad_TE.Fill(dt_TE)
            ar_TE = dt_TE.NewRow

            ' Update path: the JET and non-JET branches set the same columns and differ only in
            ' how dates and GUIDs are quoted and in column order.
            If ls_validate.Trim <> "" Then
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ' Turns the date into a provider literal: #...# for JET and quoted text
                        ' otherwise. This reassigns ls_VBdate, but the update path exits before
                        ' the insert code reads it.
                        ls_VBdate = " #" & MakeUSDATE(CDate(ls_VBdate), False) & "# "
                    Case Else
                        ls_VBdate = "'" & MakeUSDATE(CDate(ls_VBdate), False) & "'"
                End Select

                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ls_UpdateQuery = "UPDATE TimeEntry SET "
                        ls_UpdateQuery = ls_UpdateQuery & "EmployeeID = '" & txtVendorID.Text.Replace("'", "''") & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "TEDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "ActivityID = '" & gf_CleanString(txtActivity.Text) & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "TEDate = " & ls_VBdate & ", "
                        ' TECostRate rules: a numeric, non-zero rate other than "Infinity" is
                        ' written, so "12.5" gives TECostRate = 12.5. A blank or zero rate writes
                        ' 0, and any other text, such as "abc", leaves the column unchanged.
                        If IsNumeric(txtrate.Text) AndAlso Not txtrate.Text = "Infinity" AndAlso Not txtrate.Text = 0 Then
                            If IsNumeric(CDec(txtrate.Text)) Then
                                ls_UpdateQuery = ls_UpdateQuery & "TECostRate = " & gf_ConvertNumToUSDecimal(CDec(txtrate.Text)) & ", "
                            End If
                        ElseIf txtrate.Text.Trim = "" OrElse (IsNumeric(txtrate.Text) AndAlso txtrate.Text = 0) Then
                            ls_UpdateQuery = ls_UpdateQuery & "TECostRate = 0 , "
                        End If
                        ' The stored activity is taken from grid cell 4, cut at "|.". Later steps
                        ' compare it with the textbox to decide which activity-derived columns to
                        ' rewrite. The cell must contain "|."; otherwise Substring throws and the
                        ' outer Catch shows the save alert.
                        ls_ActivityID = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim

                        ' Billable is stored as -1 when checked and 0 when unchecked, the same
                        ' encoding CInt gives TEXtraWork below.
                        ls_UpdateQuery += "TEBill = " & IIf(chkBillable.Checked, -1, 0) & ", "

                        ' aHours is rewritten only while its stored value still equals grid cell
                        ' 6. With aHours "8" and the cell "8", both aHours and TEHours take the
                        ' new units; with aHours "6", only TEHours changes. TEID is quoted here
                        ' around the braced session GUID.
                        ls_AcctCashID = gf_ExecuteQueryScalar("select aHours from TimeEntry WHERE TEID ='" & Session("ls_GridGuid").ToString & "';", Session("cnGlobal"))
                        If ls_AcctCashID <> "" Then
                            If ls_AcctCashID = gridVendorBills.SelectedItem.Cells(6).Text Then
                                ls_UpdateQuery = ls_UpdateQuery & "aHours = '" & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text)) & "', "
                            End If
                        End If
                        ls_UpdateQuery = ls_UpdateQuery & "TEHours = '" & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text)) & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "isSub ='-1',"
                        ' CInt of a Boolean gives -1 for True and 0 for False, so TEXtraWork
                        ' follows the same -1/0 convention.
                        ls_UpdateQuery = ls_UpdateQuery & "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                        ' The ViewState vendor bill GUID is concatenated without added quotes.
                        ls_UpdateQuery += "VendorBillID = " & ViewState("VendorBillGuidID") & ","

                        ls_UpdateQuery = ls_UpdateQuery & "ProjectID = '" & txtProj.Text.Replace("'", "''") & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "ProjectName = '" & fp_SqlText(gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))) & "', "

                        ' With project auto-approval ("-1") the approval columns are untouched.
                        ' Otherwise they are reset only when grid cell 17 is blank (rendered as
                        ' &nbsp;) or "0": ApprovalStatus becomes 0 or the cell value, ApprovedBy
                        ' becomes the project's EmployeeID and TEPosted becomes 0. Any other
                        ' status is kept.
                        If ls_ProjectExpApvl.Trim = "-1" Then

                        ElseIf gridVendorBills.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(17).Text.Trim = "0" Then
                            ls_UpdateQuery += "ApprovalStatus = '" & fp_SqlText(IIf(gridVendorBills.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "", 0, gridVendorBills.SelectedItem.Cells(17).Text.Trim)) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "ApprovedBy = '" & fp_SqlText(gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "TEPosted = 0 , "
                        End If

                        ' A blank memo clears TEMemo and sets TEMemoExists to 0, so deleting the
                        ' text removes the stored memo.
                        If txtNewMemo.Text.Trim <> "" Then
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemo = '" & gf_CleanString(txtNewMemo.Text) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemoExists ='-1',"
                        Else
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemo = '', "
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemoExists ='0',"
                        End If
                        ' The rate and classification variables passed here are the ones read by
                        ' the bill rate and classification steps below.
                        lb_reccommon = fp_getRatesfromSFS(txtProj.Text, txtVendorID.Text, _
                                                              gf_CleanString(txtActivity.Text), lvc_EmployeeRate, lvc_subRate, ls_Classification)
                        ' When fp_getRatesfromSFS returns True, TEBillRate is rewritten only if
                        ' the project (grid cell 3) or the activity differs from the grid row.
                        ' When it returns False, TEBillRate is rewritten whenever an activity is
                        ' entered.
                        If lb_reccommon Then
                            If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_ActivityID <> txtActivity.Text.Trim Then
                                ls_UpdateQuery = ls_UpdateQuery & "TEBillRate = " & gf_ConvertNumToUSDecimal(lvc_EmployeeRate) & ", "
                            End If
                        Else
                            If txtActivity.Text.Trim <> "" Then
                                ls_UpdateQuery = ls_UpdateQuery & "TEBillRate = " & gf_ConvertNumToUSDecimal(lvc_EmployeeRate) & ", "
                            End If
                        End If
                        ' For a tax-exempt project the three taxes are zeroed only when the
                        ' project changed. For a taxed project they are re-read from the activity
                        ' only when the activity changed, so an unchanged row keeps its stored
                        ' taxes.
                        If ff_IsProjectTaxExempted(txtProj.Text) = True Then
                            If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Then
                                ls_UpdateQuery = ls_UpdateQuery & "TETax1 = 0, "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax2 = 0, "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax3 = 0, "
                            End If
                        Else
                            If ls_ActivityID <> txtActivity.Text.Trim Then
                                ls_UpdateQuery = ls_UpdateQuery & "TETax1 = " & fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax2 = " & fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax3 = " & fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            End If
                        End If
                        ' Other1 to Other3 are looked up by activity and refreshed only when the
                        ' activity changed.
                        If ls_ActivityID <> txtActivity.Text.Trim Then
                            ls_UpdateQuery = ls_UpdateQuery & "Other1 = '" & fp_SqlText(fp_getELMarkup("Other1", "Activity", "ActivityID", txtActivity.Text)) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "Other2 = '" & fp_SqlText(fp_getELMarkup("Other2", "Activity", "ActivityID", txtActivity.Text)) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "Other3 = '" & fp_SqlText(fp_getELMarkup("Other3", "Activity", "ActivityID", txtActivity.Text)) & "', "
                        End If
                        ' On a project or activity change, the classification is taken in this
                        ' order: the classification textbox, then the value from
                        ' fp_getRatesfromSFS, then gf_GetClassification for the project and
                        ' vendor.
                        If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_ActivityID <> txtActivity.Text.Trim Then
                            If txtClassification.Text.Trim = "" Then
                                If ls_Classification = "" Then
                                    ls_UpdateQuery = ls_UpdateQuery & "Classification = '" & fp_SqlText(gf_GetClassification("", txtProj.Text, txtVendorID.Text)) & "', "
                                Else
                                    ls_UpdateQuery = ls_UpdateQuery & "Classification = '" & fp_SqlText(ls_Classification) & "', "
                                End If

                            Else
                                ls_UpdateQuery = ls_UpdateQuery & "Classification = '" & txtClassification.Text.Replace("'", "''") & "', "
                            End If
                        End If

                        ' The account IDs follow the activity and are rewritten only when it
                        ' changed; a blank lookup result writes NULL rather than an empty string.
                        If ls_ActivityID <> txtActivity.Text.Trim Then
                            ls_AccountID = gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Activity WHERE ActivityID = '" & txtActivity.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                            ls_ExpAccountID = gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Activity WHERE ActivityID = '" & txtActivity.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                            If ls_AccountID <> "" Then
                                ls_UpdateQuery = ls_UpdateQuery & " IncomeAccountID = '" & fp_SqlText(ls_AccountID) & "',"
                            Else
                                ls_UpdateQuery = ls_UpdateQuery & " IncomeAccountID=NULL,"
                            End If
                            If ls_ExpAccountID <> "" Then
                                ls_UpdateQuery = ls_UpdateQuery & " ExpenseAccountID = '" & fp_SqlText(ls_ExpAccountID) & "',"
                            Else
                                ls_UpdateQuery = ls_UpdateQuery & " ExpenseAccountID=NULL,"
                            End If
                        End If
                        ' LastUpdated is appended last without a trailing comma, closing the SET
                        ' list that every earlier fragment leaves open with a comma. The current
                        ' time is converted to UTC before formatting.
                        ls_UpdateQuery = ls_UpdateQuery & "LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ' JET matches TEID in quotes around the braced GUID, as TEID ='{guid}'.
                        ls_UpdateQuery = ls_UpdateQuery & " WHERE TEID ='" & Session("ls_GridGuid").ToString & "';"
                    ' The non-JET statement mirrors the JET one. The entry GUID already carries
                    ' its own quotes from the earlier Select Case, so TEID is concatenated bare
                    ' here and in the aHours lookup.
                    Case Else
                        ls_UpdateQuery = "UPDATE TimeEntry SET "
                        ls_UpdateQuery = ls_UpdateQuery & "EmployeeID = '" & txtVendorID.Text.Replace("'", "''") & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "TEDescription = '" & gf_CleanString(TxtDescription.Text) & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "ActivityID = '" & gf_CleanString(txtActivity.Text) & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "TEDate = " & ls_VBdate & ", "
                        If IsNumeric(txtrate.Text) AndAlso Not txtrate.Text = "Infinity" AndAlso Not txtrate.Text = 0 Then
                            If IsNumeric(CDec(txtrate.Text)) Then
                                ls_UpdateQuery = ls_UpdateQuery & "TECostRate = " & gf_ConvertNumToUSDecimal(CDec(txtrate.Text)) & ", "
                            End If
                        ElseIf txtrate.Text.Trim = "" OrElse (IsNumeric(txtrate.Text) AndAlso txtrate.Text = 0) Then
                            ls_UpdateQuery = ls_UpdateQuery & "TECostRate = 0 , "
                        End If
                        ls_ActivityID = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim

                        ls_UpdateQuery += "TEBill = " & IIf(chkBillable.Checked, -1, 0) & ", "
                        ls_AcctCashID = gf_ExecuteQueryScalar("select aHours from TimeEntry WHERE TEID =" & Session("ls_GridGuid").ToString & ";", Session("cnGlobal"))
                        If ls_AcctCashID <> "" Then
                            If ls_AcctCashID = gridVendorBills.SelectedItem.Cells(6).Text Then
                                ls_UpdateQuery = ls_UpdateQuery & "aHours = '" & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text)) & "', "
                            End If
                        End If
                        ls_UpdateQuery = ls_UpdateQuery & "TEHours = '" & gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text)) & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                        ls_UpdateQuery = ls_UpdateQuery & "isSub ='-1',"
                        ls_UpdateQuery += "VendorBillID = " & ViewState("VendorBillGuidID") & ", "

                        ls_UpdateQuery = ls_UpdateQuery & "ProjectID = '" & txtProj.Text.Replace("'", "''") & "', "
                        ls_UpdateQuery = ls_UpdateQuery & "ProjectName = '" & fp_SqlText(gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))) & "', "

                        ' Same approval rule as the JET branch: project auto-approval ("-1")
                        ' leaves the approval columns alone.
                        If ls_ProjectExpApvl.Trim = "-1" Then
                        ElseIf gridVendorBills.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(17).Text.Trim = "0" Then
                            ls_UpdateQuery += "ApprovalStatus = '" & fp_SqlText(IIf(gridVendorBills.SelectedItem.Cells(17).Text.Trim.Replace("&nbsp;", "") = "", 0, gridVendorBills.SelectedItem.Cells(17).Text.Trim)) & "' , "
                            ls_UpdateQuery = ls_UpdateQuery & "ApprovedBy = '" & fp_SqlText(gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "TEPosted = 0 , "
                        End If

                        If txtNewMemo.Text.Trim <> "" Then
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemo = '" & gf_CleanString(txtNewMemo.Text) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemoExists ='-1',"
                        Else
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemo = '', "
                            ls_UpdateQuery = ls_UpdateQuery & "TEMemoExists ='0',"
                        End If
                        lb_reccommon = fp_getRatesfromSFS(txtProj.Text, txtVendorID.Text, _
                                                              gf_CleanString(txtActivity.Text), lvc_EmployeeRate, lvc_subRate, ls_Classification)
                        If lb_reccommon Then
                            If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_ActivityID <> txtActivity.Text.Trim Then
                                ls_UpdateQuery = ls_UpdateQuery & "TEBillRate = " & gf_ConvertNumToUSDecimal(lvc_EmployeeRate) & ", "
                            End If
                        Else
                            If txtActivity.Text.Trim <> "" Then
                                ls_UpdateQuery = ls_UpdateQuery & "TEBillRate = " & gf_ConvertNumToUSDecimal(lvc_EmployeeRate) & ", "
                            End If
                        End If
                        If ff_IsProjectTaxExempted(txtProj.Text) = True Then
                            If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Then
                                ls_UpdateQuery = ls_UpdateQuery & "TETax1 = 0, "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax2 = 0, "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax3 = 0, "
                            End If
                        Else
                            If ls_ActivityID <> txtActivity.Text.Trim Then
                                ls_UpdateQuery = ls_UpdateQuery & "TETax1 = " & fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax2 = " & fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                                ls_UpdateQuery = ls_UpdateQuery & "TETax3 = " & fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            End If
                        End If
                        If ls_ActivityID <> txtActivity.Text.Trim Then
                            ls_UpdateQuery = ls_UpdateQuery & "Other1 = '" & fp_SqlText(fp_getELMarkup("Other1", "Activity", "ActivityID", txtActivity.Text)) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "Other2 = '" & fp_SqlText(fp_getELMarkup("Other2", "Activity", "ActivityID", txtActivity.Text)) & "', "
                            ls_UpdateQuery = ls_UpdateQuery & "Other3 = '" & fp_SqlText(fp_getELMarkup("Other3", "Activity", "ActivityID", txtActivity.Text)) & "', "
                        End If
                        If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_ActivityID <> txtActivity.Text.Trim Then
                            If txtClassification.Text.Trim = "" Then
                                If ls_Classification = "" Then
                                    ls_UpdateQuery = ls_UpdateQuery & "Classification = '" & fp_SqlText(gf_GetClassification("", txtProj.Text, txtVendorID.Text)) & "', "
                                Else
                                    ls_UpdateQuery = ls_UpdateQuery & "Classification = '" & fp_SqlText(ls_Classification) & "', "
                                End If
                            Else
                                ls_UpdateQuery = ls_UpdateQuery & "Classification = '" & txtClassification.Text.Replace("'", "''") & "', "
                            End If
                        End If
                        If ls_ActivityID <> txtActivity.Text.Trim Then
                            ls_AccountID = gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Activity WHERE ActivityID = '" & txtActivity.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                            ls_ExpAccountID = gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Activity WHERE ActivityID = '" & txtActivity.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
                            If ls_AccountID <> "" Then
                                ls_UpdateQuery = ls_UpdateQuery & " IncomeAccountID = '" & fp_SqlText(ls_AccountID) & "',"
                            Else
                                ls_UpdateQuery = ls_UpdateQuery & " IncomeAccountID=NULL,"
                            End If
                            If ls_ExpAccountID <> "" Then
                                ls_UpdateQuery = ls_UpdateQuery & " ExpenseAccountID = '" & fp_SqlText(ls_ExpAccountID) & "',"
                            Else
                                ls_UpdateQuery = ls_UpdateQuery & " ExpenseAccountID=NULL,"
                            End If
                        End If
                        ls_UpdateQuery = ls_UpdateQuery & "LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ls_UpdateQuery = ls_UpdateQuery & " WHERE TEID =" & Session("ls_GridGuid").ToString & ";"
                End Select

                ' When giVB_AllowUpdate is False, the statement is built but never run and the
                ' method returns silently. Otherwise a result of -1 from gf_ExecuteQuery is raised
                ' as an error. Either way the method exits here, so the update path never
                ' refreshes the grid or hides the edit panel.
                Try
                    If Session("giVB_AllowUpdate") = False Then
                        Exit Sub
                    Else
                        If gf_ExecuteQuery(Session("cnGlobal"), ls_UpdateQuery) = -1 Then Throw New Exception("The entry was not updated.")
                        Exit Sub
                    End If

                Catch ex As Exception
                    ' Rethrows to the outer Catch, which turns the failure into the save alert.
                    Throw
                End Try
            Else
                ' Insert path: the new row gets a fresh GUID as its key, and all code below runs
                ' only for entries not yet linked to this vendor bill.
                ar_TE("TEID") = Guid.NewGuid
            End If

            ar_TE("EmployeeID") = txtVendorID.Text
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If
            ' The cleaned activity ID is stored and then used as the key for the tax and Other
            ' lookups below.
            ar_TE("ActivityID") = txtActivity.Text
            ' Tax-exempt projects store zero taxes; otherwise each tax rate is read with
            ' fp_getELMarkup using the stored activity ID.
            If ff_IsProjectTaxExempted(txtProj.Text) Then
                ar_TE("TETax1") = 0
                ar_TE("TETax2") = 0
                ar_TE("TETax3") = 0
            Else
                ar_TE("TETax1") = fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", ar_TE("ActivityID"))
                ar_TE("TETax2") = fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", ar_TE("ActivityID"))
                ar_TE("TETax3") = fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", ar_TE("ActivityID"))
            End If
            ar_TE("TEDescription") = TxtDescription.Text
            ' TEBillRate is first set from the rate box, then replaced by lvc_EmployeeRate
            ' whatever fp_getRatesfromSFS returns, because both branches below assign it. Only
            ' TECostRate keeps the typed rate.
            ar_TE("TEBillRate") = gf_ConvertNumToUSDecimal((txtrate.Text))
            ar_TE("TECostRate") = gf_ConvertNumToUSDecimal((txtrate.Text))
            lb_reccommon = fp_getRatesfromSFS(txtProj.Text, ar_TE("EmployeeID"), _
                                                  ar_TE("ActivityID"), lvc_EmployeeRate, lvc_subRate, ls_Classification)
            If lb_reccommon Then
                ar_TE("TEBillRate") = lvc_EmployeeRate
            Else
                ar_TE("TEBillRate") = lvc_EmployeeRate
            End If
            ar_TE("TEBill") = IIf(chkBillable.Checked, -1, 0)
            ar_TE("Other1") = fp_getELMarkup("Other1", "Activity", "ActivityID", ar_TE("ActivityID"))
            ar_TE("Other2") = fp_getELMarkup("Other2", "Activity", "ActivityID", ar_TE("ActivityID"))
            ar_TE("Other3") = fp_getELMarkup("Other3", "Activity", "ActivityID", ar_TE("ActivityID"))
            ' On this path ls_VBdate still holds the gf_ConvertDateToString output, because only
            ' the update path wraps it as a provider literal.
            ar_TE("TEDate") = CDate(ls_VBdate)
            ' A new entry starts with aHours equal to TEHours; later updates move aHours only
            ' while it still matches grid cell 6.
            ar_TE("aHours") = gf_ConvertNumToUSDecimal(txtUnits.Text)
            ar_TE("TEHours") = gf_ConvertNumToUSDecimal(txtUnits.Text)
            ar_TE("isSub") = -1
            ' The update path inlines VendorBillGuidID into SQL, but the new row takes the
            ' VendorBillGuidID_AsString form as a column value.
            ar_TE("VendorBillID") = ViewState("VendorBillGuidID_AsString")

            ar_TE("ProjectID") = txtProj.Text
            ar_TE("ProjectName") = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            ' LastUpdated is stored in UTC, while CreatedOn below uses local Now().
            ar_TE("LastUpdated") = DateTime.UtcNow
            ar_TE("TEXtraWork") = CInt(chkXtra.Checked)
            ar_TE("WUD") = 1

            If ls_validate.Trim <> "" Then
            Else
                ' New entries start with TEBillStatus "N". Their approval comes from two checks in
                ' order: first an active sub employee with a non-zero AutoApproveTime, then the
                ' project's AutoApproveTE value.
                ar_TE("TEBillStatus") = "N"

                ls_Status = gf_ExecuteQueryScalar("select AutoApproveTime from employee WHERE employeeID='" & txtVendorID.Text.Replace("'", "''") & "' and Employee.IsSub=-1 AND Employee.Status='Active';", Session("cnGlobal"))
                ' Either auto-approval sets ApprovalStatus 2, with the current user as approver
                ' and TEPosted -1. An empty employee result counts as no employee approval, but an
                ' empty project value differs from "0" and so also approves.
                If ls_Status <> "0" AndAlso ls_Status <> "" Then
                    ar_TE("ApprovalStatus") = 2
                    ar_TE("ApprovedBy") = Session("gs_UserID")
                    ar_TE("TEPosted") = -1
                ElseIf ls_ProjectExpApvl <> "0" Then
                    ar_TE("ApprovalStatus") = 2
                    ar_TE("ApprovedBy") = Session("gs_UserID")
                    ar_TE("TEPosted") = -1
                Else
                    ' Without auto-approval the entry waits at status 0, with the project's
                    ' EmployeeID as approver.
                    ar_TE("ApprovalStatus") = 0
                    ar_TE("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
                    ar_TE("TEPosted") = 0
                End If
            End If

            If txtNewMemo.Text.Trim <> "" Then
                ar_TE("TEMemo") = txtNewMemo.Text
                ar_TE("TEMemoExists") = -1
            Else
                ' With no memo text, TEMemo is not assigned and keeps the new row's default.
                ar_TE("TEMemoExists") = 0
            End If
            ' Overtime, the three flags and comp time always start at 0 for vendor bill entries.
            ar_TE("TEOT") = 0
            ar_TE("TEFlag1") = 0
            ar_TE("TEFlag2") = 0
            ar_TE("TEFlag3") = 0
            ar_TE("TECompTime") = 0
            ' The two memo visibility columns come from stored settings; each result is tested as
            ' a Boolean and stored as -1 or 0.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") Then
                ar_TE("ShowMemoOnInvoice") = -1
            Else
                ar_TE("ShowMemoOnInvoice") = 0
            End If
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") Then
                ar_TE("ShowMemoOnJournal") = -1
            Else
                ar_TE("ShowMemoOnJournal") = 0
            End If
            ' Same order as on update: typed classification, then the fp_getRatesfromSFS value,
            ' then gf_GetClassification. Here the textbox is compared without trimming, so spaces
            ' alone count as a typed value.
            If txtClassification.Text = "" Then
                If ls_Classification = "" Then
                    ar_TE("Classification") = gf_GetClassification("", ar_TE("ProjectID") & "", txtVendorID.Text)
                Else
                    ar_TE("Classification") = ls_Classification
                End If

            Else
                ar_TE("Classification") = txtClassification.Text
            End If
            ' Unlike the update path, the account IDs are always looked up here, and a blank
            ' result is stored as DBNull.
            ls_AccountID = gf_ExecuteQueryScalar("SELECT IncomeAccountID FROM Activity WHERE ActivityID = '" & txtActivity.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
            ls_ExpAccountID = gf_ExecuteQueryScalar("SELECT ExpenseAccountID FROM Activity WHERE ActivityID = '" & txtActivity.Text.Trim.Replace("'", "''") & "';", Session("cnGlobal"))
            If ls_AccountID = "" Then
                ar_TE("IncomeAccountID") = DBNull.Value
            Else
                ar_TE("IncomeAccountID") = ls_AccountID
            End If
            If ls_ExpAccountID = "" Then
                ar_TE("ExpenseAccountID") = DBNull.Value
            Else
                ar_TE("ExpenseAccountID") = ls_ExpAccountID
            End If
            ar_TE("CreatedOn") = Now()
            ' The row is added to the table before the permission check. When giVB_AllowUpdate is
            ' False, it is never sent to the database and the panel is just hidden.
            dt_TE.Rows.Add(ar_TE)
            If Session("giVB_AllowUpdate") = False Then
                Call HideControls("Hide Edit Panel")
                Exit Sub
            Else
                'save
                ad_TE.Update(dt_TE)
                ad_TE.Dispose()
                dt_TE.Dispose()
            End If
            ' After a successful insert, the vendor bill grid is reloaded,
            ' CheckPreviousTab_IsClickedFirstTime is reset to 0 and the edit panel is hidden.
            Call fp_fillPreviouTabVendorBillgrid(0)
            ViewState("CheckPreviousTab_IsClickedFirstTime") = 0
            Call HideControls("Hide Edit Panel")

        Catch ex As Exception
            ' Every exception, including the rethrown update error and any lookup failure, ends in
            ' the same alert registered as a startup script. The exception itself is neither shown
            ' nor rethrown.
            ClientScript.RegisterStartupScript(Me.GetType(), "VBSaveError", "alert('The entry could not be saved.');", True)
        Finally
        End Try

    End Sub

#End Region

End Class
