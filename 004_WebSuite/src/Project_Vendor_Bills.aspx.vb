' Saves a vendor bill page: first the bill header into the VendorBill table over OleDb, then the
' selected line item as a time entry or an expense entry. A save runs from cmdSave_Click or
' lnkSave_Click into fp_SaveChanges, which calls fp_AddinVendorBillTable to check the closing date
' and then update or insert the header through fp_ExecuteVendorBillQuery. The results come back
' through the shared blnIsClosed field and ByRef Boolean flags. Session values supply the
' connection, the provider dialect ("JET" or other), the permission switches and the closing date,
' and each SQL statement is built in the matching dialect.
Imports System.Data.OleDb
Imports System.Web.UI

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region " fp_SaveChanges "

    ''' <summary>
    ''' Validates the header, saves it through fp_AddinVendorBillTable, then replaces the selected
    ''' line item. pExitSave is set to True only for a missing vendor or bill number, or when
    ''' bCantInsert is set (a duplicate bill number, a refused new bill or a bill not saved). A
    ''' closing-date stop or a refused update returns without setting it, so the caller still clears
    ''' and reloads.
    ''' </summary>
    Private Sub fp_SaveChanges(Optional ByRef pExitSave As Boolean = False)

        ' Locals used by the header and line-item steps; lsBillStatus records whether the selected
        ' line is already in status P or L.
        Dim ls_SQL As String = String.Empty
        Dim lsResult As String = String.Empty
        Dim lsBillStatus As Boolean = False
        Dim bCantInsert As Boolean = False
        Dim ls_Msg As String = ""
        Dim ls_Msg1 As String = ""
        Dim lnJournalDetailItem As Integer
        Dim ls_Msg2 As String = ""

        ' Or evaluates both sides, so either an empty vendor or an empty bill number stops the
        ' save before any database work. The label uses the session's custom vendor caption when
        ' one is set.
        If txtVendorID.Text = "" Or txtBillNo.Text = "" Then
            ls_Msg = IIf(Session("VNDRCustonLabel") = "", "Vendor Id", Session("VNDRCustonLabel") & " Id")
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Please Enter " & ls_Msg & " and Bill No '); </script>")
            ' Setting the flag tells cmdSave_Click to leave the form as typed, so the user can
            ' correct it.
            pExitSave = True
            Return
        End If

        If gridVendorBills.SelectedIndex <> -1 Then
            ' The BillStatus column is found by its bound name rather than a fixed index.
            lnJournalDetailItem = mdlGProc.GetDataGridBoundColumnIndexByName(gridVendorBills, "BillStatus")
            If IsNothing(gridVendorBills.SelectedItem.Cells(lnJournalDetailItem).Text.Replace("&nbsp;", "")) = False Then
                ' A status of P or L marks the line so that the old TimeEntry or ExpenseLog row is
                ' not deleted further down. The flag is still passed to fp_AddNew2TE or
                ' fp_AddNew2EL.
                If (gridVendorBills.SelectedItem.Cells(lnJournalDetailItem).Text.Trim = "P" Or gridVendorBills.SelectedItem.Cells(lnJournalDetailItem).Text = "L") Then
                    lsBillStatus = True
                End If
            End If
        End If

        'call the add vendor bill procedure
        fp_AddinVendorBillTable(bCantInsert)

        ' fp_AddinVendorBillTable sets blnIsClosed when the bill date falls on or before the
        ' closing date. The method then stops, and the caller still clears and reloads.
        If blnIsClosed = True Then
            Return
        End If

        ' A refused insert, a duplicate bill number or a failed statement stops the whole save and
        ' keeps the user's input.
        If bCantInsert Then
            pExitSave = True
            Return
        End If

        'check for project and activity 	
        If txtProj.Text = "" Or txtActivity.Text = "" Then
            ' Custom captions from the session replace "Project" and "Activity" in the prompt when
            ' they are defined.
            ls_Msg1 = IIf(Session("gs_Project_CusLabels_0") = "", "Project Id", Session("gs_Project_CusLabels_0") & " Id")
            ls_Msg2 = IIf(Session("Activity_CustomLabel") = "", "Activity Id", Session("Activity_CustomLabel") & " Id")
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Please Enter " & ls_Msg1 & " and " & ls_Msg2 & " for New Line Item'); </script>")
            Return
        End If

        ' Cell 18 holds the selected line's date. For example, with a closing date of 31 March, a
        ' line dated 15 March is rejected here, even though the header has already been saved
        ' above.
        If Not gridVendorBills.SelectedIndex = -1 AndAlso (CDate(gridVendorBills.SelectedItem.Cells(18).Text.Trim) <= Session("gs_ClosingDate")) Then
            Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Cannot Update! ,Line item date cannot be older than the closing date.'); </script>")
        Else
            ' A checked box sends the line to TimeEntry. If the line was previously an expense
            ' (fs_isService "False"), its ExpenseLog row must be removed first, so that the entry
            ' does not exist in both tables.
            If chkdServiceOrExp.Checked = True Then

                If Session("fs_isService") = "False" Then
                    Try
                        ' A missing GUID becomes an empty string so that ToString below does not
                        ' fail on Nothing.
                        If Session("ls_GridGuid") Is Nothing Then
                            Session("ls_GridGuid") = ""
                        End If
                        ' This update permission check applies only when a line is switching from
                        ' expense to service.
                        If Session("giVB_AllowUpdate") = False Then
                            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Update Record, Please contact your System Administrator.'); </script>")
                            Return
                        End If
                        '''Below code is to delete those entries which are present in the Expense Log
                        If Session("gs_DataProvider") = "JET" Then
                            ' JET stores GUIDs wrapped in braces, so the key is wrapped here to
                            ' match; other providers take the bare string.
                            ls_SQL = "Delete from ExpenseLog where ELID='{" & Session("ls_GridGuid").ToString & "}'"
                        Else
                            ls_SQL = "Delete from ExpenseLog where ELID='" & Session("ls_GridGuid").ToString & "'"
                        End If
                        If lsBillStatus = False Then
                            ' A non-empty result from gf_ExecuteQuery clears ls_GridVBGuid. Any
                            ' exception is swallowed, so the new entry is still added after a
                            ' failed delete.
                            lsResult = mdlGProc.gf_ExecuteQuery(Session("CnGlobal"), ls_SQL)
                            'if problem then notify.
                            If lsResult <> "" Then
                                Session("ls_GridVBGuid") = ""
                            End If
                        End If
                    Catch ex As Exception
                        'do nothing
                    End Try
                End If
                'call the procedure to change the column value
                fp_AddNew2TE(lsBillStatus)
            Else

                ' The reverse switch: a line that was a service entry has its TimeEntry row
                ' deleted before it is re-added as an expense.
                If Session("fs_isService") = "True" Then
                    Try
                        If Session("ls_GridGuid") Is Nothing Then
                            Session("ls_GridGuid") = ""
                        End If

                        If Session("gs_DataProvider") = "JET" Then
                            ls_SQL = "Delete from TimeEntry where TEID='{" & Session("ls_GridGuid").ToString & "}'"
                        Else
                            ls_SQL = "Delete from TimeEntry where TEID='" & Session("ls_GridGuid").ToString & "'"
                        End If
                        If lsBillStatus = False Then
                            lsResult = mdlGProc.gf_ExecuteQuery(Session("CnGlobal"), ls_SQL)
                            'if problem then notify.
                            If lsResult <> "" Then
                                Session("ls_GridVBGuid") = ""
                            End If

                        End If

                    Catch ex As Exception
                        'do nothing
                    End Try

                End If

                'call the procedure to change the column value
                fp_AddNew2EL(lsBillStatus)
            End If

            ' Once a line exists, the vendor is locked. The lookup image's click handler is
            ' replaced with one that returns false, so the picker cannot open.
            txtVendorID.Enabled = False
            imgListVendorID.Attributes.Add("onclick", "javascript:return false;")

            WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "New", txtVendorID.Text)

        End If

    End Sub

#End Region

#Region " cmdSave_Click "

    ''' <summary>
    ''' The sender and e arguments are never read, so lnkSave_Click can pass Nothing for both.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdSave.Click
        Dim lsVendorBillID As String
        Dim bCantSave As Boolean = False

        'call the save button procedure
        fp_SaveChanges(bCantSave)
        ' A True flag means the input needs correcting, so the line item is not cleared and the
        ' grids are not refilled.
        If bCantSave Then
            Return
        End If

        'disable the line item
        fp_ClearLineItem()

        ' The New and Submit buttons are re-enabled only as far as the session permissions allow.
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        cmdSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")

        lsVendorBillID = Nothing

        ' The bill key kept in ViewState reloads the line grid for the bill just saved, and the
        ' list on the previous tab is refreshed as well.
        lsVendorBillID = ViewState("VendorBillGuidID_AsString")

        'call the refill grid procedue
        fp_fillGrid(lsVendorBillID, 0)
        'call the refill grid in previous tab
        fp_fillPreviouTabVendorBillgrid(0)
    End Sub

#End Region


    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        'Call Procedure for Save
        cmdSave_Click(Nothing, Nothing)
    End Sub

    Private Function ff_IsDuplicateVBID(ByVal NewEmpID As String) As Boolean

        Dim ls_SQL As String

        ls_SQL = "SELECT Count(*) FROM " & "VendorBill where " & "BillNumber=?;"

        Dim cmdCnt As OleDbCommand
        cmdCnt = New OleDbCommand(ls_SQL, Session("cnGlobal"))
        cmdCnt.Parameters.AddWithValue("@BillNumber", If(NewEmpID, ""))

        Try

            ' If ExecuteScalar throws, the empty Catch lets execution fall through, and the
            ' function yields the Boolean default, False.
            If cmdCnt.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Bill ID. Bill ID must be a unique value.'); </script>")
                Return True
            End If

            Return False

        Catch ex As Exception

        Finally
            cmdCnt.Dispose()
            cmdCnt = Nothing

            ls_SQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Builds the bill-date fragment, including its trailing separator, for direct concatenation
    ''' into SQL. It stores the result in the ls_VBdate field and also returns it. If any dropdown
    ''' still shows its placeholder, the fragment is " NULL".
    ''' </summary>
    Private Function VBill_Date() As String

        If ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY" Then
            ls_VBdate = " NULL"
        Else
            ls_VBdate = mdlGProc.gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
            ' JET takes #date# literals while other providers take quoted strings; either way the
            ' trailing comma lets the next column follow in the SQL.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_VBdate = " #" & CDate(ls_VBdate) & "#, "
            Else
                ls_VBdate = "'" & CDate(ls_VBdate) & "',"
            End If

        End If
        Return ls_VBdate

    End Function
    
#Region " fp_AddinVendorBillTable "

    ''' <summary>
    ''' Writes the header. A count on the ViewState bill key decides between UPDATE and INSERT.
    ''' blnIsClosed reports a closing-date stop, and pExitStatus reports a refusal, a duplicate or a
    ''' failure. Any exception, including a date that CDate cannot parse, ends in the Catch, which
    ''' shows a generic alert and sets pExitStatus.
    ''' </summary>
    Private Sub fp_AddinVendorBillTable(Optional ByRef pExitStatus As Boolean = False)
        'Process for add, update the records to/from the table

        Dim ls_SQL As String
        Dim GetTime As DateTime

        GetTime = Now()

        Try

            ' A fresh GUID is generated on every call, but only the insert branch uses it.
            VendorGuid = System.Guid.NewGuid()

            '------cheking Bill date  -been older than the closing date.' and show the messgae"
            ls_VBdate = VBill_Date()
            ' With saved lines present, the check uses the bill date stored in
            ' Session("ls_VBdate") after the last successful save. With an empty grid, it uses the
            ' date picked in the dropdowns.
            If gridVendorBills.Items.Count > 0 Then

                If (CDate(Session("ls_VBdate")) <= Session("gs_ClosingDate")) Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill date cannot be older than the closing date.'); </script>")
                    blnIsClosed = True
                    Return
                Else
                    blnIsClosed = False
                End If
            ElseIf gridVendorBills.Items.Count = 0 And CDate(ls_VBdate.Replace("'", "").Replace(",", "")) <= CDate(Session("gs_ClosingDate")) Then
                Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill date cannot be older than the closing date.'); </script>")
                blnIsClosed = True
                Return
            Else
                blnIsClosed = False
            End If

            ' The due date is optional. A placeholder in any of its dropdowns yields "NULL,",
            ' which the update and insert statements drop in unchanged.
            If ddDuemonth.SelectedValue = "MM" Or ddDueDay.SelectedValue = "DD" Or ddDueYear.SelectedValue = "YYYY" Then
                ls_VBduedate = "NULL,"
            Else
                ls_VBduedate = mdlGProc.gf_ConvertDateToString(ddDueDay.SelectedValue, ddDuemonth.SelectedValue, ddDueYear.SelectedValue)
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_VBduedate = " #" & CDate(ls_VBduedate) & "#, "
                Else
                    ls_VBduedate = " '" & CDate(ls_VBduedate) & "',"
                End If
            End If

            'check for already exist
            Dim lsValue As String
            ' The ViewState key is concatenated as it stands. A positive count means this bill
            ' already exists and is updated rather than inserted.
            ls_SQL = "SELECT COUNT(*) FROM VendorBill where VendorBillID =" & Me.ViewState("VendorBillGuidID") & ";"

            lsValue = ""
            lsValue = mdlGProc.gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))

            ' An empty scalar result skips both branches, so the method ends without saving and
            ' without setting either flag.
            If lsValue <> "" Then
                '---Convert date to US date format using the function MakeUSDATE
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Both dates are rebuilt through MakeUSDATE in US order. The due date is only
                    ' reformatted when it is not "NULL,".
                    ls_VBdate = "#" & mdlGProc.MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "#,"
                    If ls_VBduedate <> "NULL," Then ls_VBduedate = "#" & mdlGProc.MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "")), False) & "#,"

                Else
                    ls_VBdate = "'" & mdlGProc.MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "',"
                    If ls_VBduedate <> "NULL," Then ls_VBduedate = "'" & mdlGProc.MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "")), False) & "',"
                End If

                If CInt(lsValue) > 0 Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' The date fragments already end with a comma, so the placeholders follow
                        ' in the order VendorID, BillMemo, BillRef, BillNumber. LastUpdated is the
                        ' current time converted to UTC.
                        ls_SQL = "UPDATE VendorBill SET "
                        ls_SQL = ls_SQL & "BillDate= " & ls_VBdate & ""
                        ls_SQL = ls_SQL & "VendorID = ?, "
                        ls_SQL = ls_SQL & "BillMemo = ?, "
                        ls_SQL = ls_SQL & "BillRef = ?, "
                        ls_SQL = ls_SQL & "BillDueDate =" & ls_VBduedate & ""
                        ls_SQL = ls_SQL & "BillNumber = ?, "
                        ls_SQL = ls_SQL & "LastUpdated = #" & mdlGProc.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
                        ls_SQL += " WHERE VendorBillID = " & Me.ViewState("VendorBillGuidID") & ";"

                    Else
                        ls_SQL = "UPDATE VendorBill SET "
                        ls_SQL = ls_SQL & "BillDate= " & ls_VBdate & ""
                        ls_SQL = ls_SQL & "VendorID = ?, "
                        ls_SQL = ls_SQL & "BillMemo = ?, "
                        ls_SQL = ls_SQL & "BillRef = ?, "
                        ls_SQL = ls_SQL & "BillDueDate =" & ls_VBduedate & ""
                        ls_SQL = ls_SQL & "BillNumber = ?, "
                        ls_SQL = ls_SQL & "LastUpdated = '" & mdlGProc.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"

                        ls_SQL += " WHERE VendorBillID = " & Me.ViewState("VendorBillGuidID") & ";"
                    End If

                    ' A refused update clears the memo but leaves pExitStatus False, so
                    ' fp_SaveChanges goes on to the line item.
                    If Session("giVB_AllowUpdate") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Update Record, Please contact your System Administrator.'); </script>")
                        txtMemo.Text = ""
                        Return
                    End If

                    ' The values are passed in the same order as the four "?" markers. A non-empty
                    ' error string is raised as an exception so that the Catch reports it.
                    If fp_ExecuteVendorBillQuery(ls_SQL, txtVendorID.Text, txtMemo.Text, txtReference.Text, txtBillNo.Text.Trim.Replace("'", "")) <> "" Then Throw New Exception("The bill was not saved.")
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "Modify", txtBillNo.Text)
                    ' The saved date is kept in the session; the closing-date test above reads it
                    ' once the grid has rows.
                    Session("ls_VBdate") = mdlGProc.gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

                Else

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' The placeholders stand, in order, for BillNumber, VendorID, BillMemo and
                        ' BillRef, matching the argument order in the execute call below. The key
                        ' and the LastUpdated time are written into the SQL text.
                        ls_SQL = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_SQL += "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"
                        ls_SQL = ls_SQL & " VALUES ('{" & VendorGuid.ToString() & "}',?," & ls_VBdate & "?,?," & ls_VBduedate & "?,#" & mdlGProc.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#);"
                    Else
                        ls_SQL = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_SQL += "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"
                        ls_SQL = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_SQL += "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"
                        ls_SQL = ls_SQL & " VALUES ( '" & VendorGuid.ToString() & "',?," & ls_VBdate & "?,?," & ls_VBduedate & "?,'" & mdlGProc.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "');"
                    End If

                    ' The add permission is checked only after the statement is built; a refusal
                    ' sets pExitStatus, so the caller stops.
                    If Session("giVB_AllowAddNew") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permission to Add New record, Please contact your System Administrator.'); </script>")
                        pExitStatus = True
                        Return
                    End If

                    ' A bill number already in use stops the insert, and the helper has already
                    ' shown the alert.
                    If ff_IsDuplicateVBID(txtBillNo.Text.Trim.Replace("'", "")) Then
                        pExitStatus = True
                        Return
                    End If

                    ' After a successful insert, the new GUID goes to fp_GetVendorBillIDJetSql.
                    ' When the bill number equals the brace-stripped ViewState("VBInvNumFull"),
                    ' that full value is saved as the VB_LASTVBNUM setting.
                    If fp_ExecuteVendorBillQuery(ls_SQL, txtBillNo.Text.Trim.Replace("'", ""), txtVendorID.Text.Trim(), txtMemo.Text.Trim(), txtReference.Text.Trim()) <> "" Then Throw New Exception("The bill was not saved.")
                    fp_GetVendorBillIDJetSql(VendorGuid.ToString)
                    'Check if the bill no is the same as Last billing number.
                    If txtBillNo.Text = ViewState("VBInvNumFull").ToString.Replace("{", "").Replace("}", "") Then
                        'Update name to the last VBNum
                        mdlGProc.gf_WriteSettings(Session("cnGlobal"), "VB_LASTVBNUM", ViewState("VBInvNumFull"), False, "")
                    End If
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "New", txtBillNo.Text)
                    Session("ls_VBdate") = mdlGProc.gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
                    ' The journal links are enabled only once a new bill has been stored.
                    lnklistProjJournal.Enabled = True
                    imgJournal.Enabled = True

                End If
            End If

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The record could not be saved.'); </script>")
            pExitStatus = True
        End Try

    End Sub

    ''' <summary>
    ''' Runs one statement with its values bound by position as p0, p1 and so on, with Nothing sent
    ''' as an empty string. It returns "" on success or the exception message on failure, and Using
    ''' disposes the command either way.
    ''' </summary>
    Private Function fp_ExecuteVendorBillQuery(ByVal pSQL As String, ByVal ParamArray pValues() As String) As String
        Try
            Using cmdExec As New OleDbCommand(pSQL, Session("cnGlobal"))
                For i As Integer = 0 To pValues.Length - 1
                    cmdExec.Parameters.AddWithValue("@p" & i.ToString(), If(pValues(i), ""))
                Next
                cmdExec.ExecuteNonQuery()
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns the form to its blank state after a save or a cancel. Units go back to 1 as a
    ''' default quantity, and the line grid is refilled with an empty bill id.
    ''' </summary>
    Sub fp_ClearControls()

        'this procedure resets all textbox fields
        txtVendorID.Text = ""
        txtReference.Text = ""
        txtMemo.Text = ""
        txtReference.Text = ""

        txtProj.Text = ""
        txtActivity.Text = ""
        TxtDescription.Text = ""

        txtUnits.Text = "1"

        txtrate.Text = ""
        txtMarkUp.Text = ""
        txtAmount.Text = ""
        txtNewMemo.Text = ""

        txtClassification.Text = ""

        chkdServiceOrExp.Checked = False
        txtBillNo.Text = ""
        chkXtra.Checked = False
        chkBillable.Checked = False

        'this procedure resets the whole grid
        fp_fillGrid(String.Empty, 0)

    End Sub

End Class
