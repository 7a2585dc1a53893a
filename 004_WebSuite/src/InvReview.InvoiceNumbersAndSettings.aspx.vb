' Works out invoice numbers, saves edits made in the selected row of the invoice review grid, and
' stores or restores each user's filter and list selections. The next number comes from the
' project row when that project has custom numbering, and otherwise from the company pattern in
' Session("LastInvNum"). It is then incremented until no transaction already uses it. Edits are
' read from the controls of gridIR's selected item and matched to the cached Session("dtIR")
' table. The checks run before any invoice number is rewritten. Settings go out as comma-separated
' strings with pipe-separated list indexes, the shape that fp_GridSelectSavedRows reads back.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.math
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Services

Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''--------------------------------------------------------
    ''---------function created to update the
    ''---------inv#, inv# logging in the post shared  task
    ''---------04/24/07--------------------------------------------------
    Private Function ff_funGetNextInvNo(ByVal ProjectID As String) As String
        Dim HoldStrings As String
        Dim LastInvNumber As String = String.Empty
        Dim UsingProject As Boolean = False
        Dim NewNumStr, MidStr, NewNum, NewInvNum, OldInvNum, NewNumFull As String
        Dim PostFix As String = String.Empty
        Dim invPrefix, invNum, invPostFix As String
        Dim OldNum, FullNumLength, LenDiff, ReplaceLen As Integer
        Dim strSQLTable As String
        Dim ProjTable As DataTable
        Dim da As OleDb.OleDbDataAdapter
        Try
            'First check for a project level with numbering values
            strSQLTable = "SELECT InvPrefix, InvNum, InvPostFix FROM Project " & _
            "WHERE ProjectID=? AND UseCustomInvNum=-1"
            ' OleDb binds "?" placeholders by position, not by name, so the "@ProjectID" name is
            ' ignored. A project only supplies numbering when its UseCustomInvNum column is -1;
            ' any other project falls back to the company pattern below.
            da = New OleDb.OleDbDataAdapter(strSQLTable, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            da.SelectCommand.Parameters.AddWithValue("@ProjectID", ProjectID.Trim)
            ProjTable = New DataTable("Project")
            da.Fill(ProjTable)
            If ProjTable.Rows.Count > 0 Then
                'The project level numbers were found
                invPrefix = ProjTable.Rows(0)("InvPrefix").ToString()
                invNum = ProjTable.Rows(0)("InvNum").ToString()
                invPostFix = ProjTable.Rows(0)("InvPostFix").ToString()
            Else
                'else get the numbers from the company level
                LastInvNumber = CStr(Session("LastInvNum"))
                ' The company pattern must look like prefix{digits}postfix. For example,
                ' "INV-{0042}-A" splits into prefix "INV-", number "0042" and postfix "-A".
                ' Without both braces, IndexOf returns -1 and Substring throws, which reaches the
                ' caller through the rethrow.
                invPrefix = LastInvNumber.Substring(0, LastInvNumber.IndexOf("{"))
                invNum = CStr(LastInvNumber.Substring(LastInvNumber.IndexOf("{") + 1, LastInvNumber.IndexOf("}") - LastInvNumber.IndexOf("{") - 1))
                invPostFix = LastInvNumber.Substring(LastInvNumber.IndexOf("}") + 1)
            End If
            ' Remembers the width of the numeric part, leading zeros included, so each candidate
            ' can be padded back to it. If a project's InvNum is blank or not numeric,
            ' Convert.ToInt64 below throws.
            OldNum = invNum.Length
            Dim LongNum As Long
            Dim x As Short
            ' Each pass adds one and rebuilds both the unpadded and zero-padded forms. The loop
            ' ends at the first number where neither form exists in TransactionTable. For example,
            ' "0042" becomes 43, ReplaceLen is 4-2=2 and MidStr is "00", so "INV-43-A" and
            ' "INV-0043-A" are both checked. Once the number outgrows the width (9999 to 10000),
            ' ReplaceLen is negative and no zeros are added.
            Do
                LongNum = Convert.ToInt64(invNum) + 1
                invNum = LongNum.ToString()
                Dim ChkInv, HoldInv As String
                MidStr = ""
                ReplaceLen = OldNum - invNum.Length
                For x = 0 To ReplaceLen - 1
                    MidStr = MidStr & "0"
                Next x
                OldInvNum = invPrefix & invNum & invPostFix
                NewInvNum = invPrefix & MidStr & invNum & invPostFix
                ChkInv = mdlGProc.gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable " & _
                "WHERE TransactionInvNum ='" & OldInvNum.Replace("'", "''") & "' OR TransactionInvNum ='" & NewInvNum.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                ' gf_ExecuteQueryScalar is treated as returning "" when no row matches; any other
                ' value means the number is taken, so the loop tries the next one.
                If ChkInv = "" Then
                    UsingProject = False
                    ' The result keeps the braced layout, for example "INV-{0043}-A", rather than
                    ' the plain invoice number, so it has the same shape as the company pattern.
                    PostFix = invPrefix & "{" & MidStr & invNum & "}" & invPostFix
                Else
                    UsingProject = True
                End If
            Loop Until UsingProject = False
            ' Only project-level numbering is written back here, as the padded digits. The company
            ' pattern in Session is not changed by this function.
            If ProjTable.Rows.Count > 0 Then
                mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), "UPDATE Project SET InvNum = '" & MidStr & invNum & "' WHERE ProjectID = '" & ProjectID.Trim.Replace("'", "''") & "';")
            End If
            ProjTable.Dispose()
            da.Dispose()
        Catch ex As Exception
            Throw
        End Try
        Return PostFix.Trim
    End Function

    ''' <summary>
    ''' Saves the edits in the selected grid row. The printed and emailed dates, the project PO and
    ''' the late-fee amount are written first. After that, an invoice number change is rejected if
    ''' the invoice is blank, locked, paid or already in use; otherwise it is applied to every
    ''' transaction that carries the old number. Each rejection shows an alert and puts the stored
    ''' number back into the textbox.
    ''' </summary>
    Private Sub fp_UpdateInvNo()
        Dim SingleRowCollection() As DataRow
        Dim dtt As DataTable
        Dim ntInvoiceNum As String = ""
        Dim TransID As String = ""
        dtt = CType(Session("dtIR"), DataTable)
        Dim MyScalar As String
        Dim MySQL As String = ""
        MyScalar = ""
        Try
            ' A negative SelectedIndex means no row is selected, so the method stops before
            ' reading any cells.
            If gridIR.SelectedIndex < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Nothing Selected.'); </script>")
                Exit Sub
            End If
            ' Cell 27 holds the row's "Row" key, which is used to find its cached DataRow. If
            ' there is no match, indexing element 0 throws, and the Catch below shows the error.
            SingleRowCollection = dtt.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(27).Text)
            ntInvoiceNum = ff_GetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo").Trim
            ''-------04/20/07------checking the allowedit of posted invoice
            If Session("AllowEditingOfPostedInvoice") = False And (SingleRowCollection(0)("TransactionInvSendBill").ToString() <> "Y") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('You can not change a posted invoice.'); </script>")
                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", SingleRowCollection(0)("Inv#"))
                Exit Sub
            End If

            If ntInvoiceNum = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Invoice number cannot be blank.'); </script>")
                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", SingleRowCollection(0)("Inv#"))
                Exit Sub
            End If

            '-----------start:-below added for fixing the prob of change in invoice #-------
            If SingleRowCollection(0)("LastPrintedOn") <> CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtPrintedOn"), TextBox).Text.Trim Then
                'update the last printed on date
                MySQL = "UPDATE TransactionTable "
                If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtPrintedOn"), TextBox).Text.Replace("&nbsp;", "") <> "" Then
                    MySQL &= " SET TransactionTable.LastPrintedOn = " _
            & mdlGProc.gf_AppendSQLInsertString(MakeUSDATE(CDate(CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtPrintedOn"), TextBox).Text), False), "DATE", CStr(Session("gs_DataProvider")))
                    MySQL &= " WHERE TransactionTable.TransactionID = " & mdlGProc.gf_AppendSQLInsertString(SingleRowCollection(0)("TransactionID").ToString(), "GUID", CStr(Session("gs_DataProvider"))) & ";"
                    mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), MySQL)
                End If
            End If
            If SingleRowCollection(0)("LastEmailedOn") <> CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEmailedOn"), TextBox).Text.Trim Then
                If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEmailedOn"), TextBox).Text.Replace("&nbsp;", "") <> "" Then
                    'update the last emailed on date
                    MySQL = "UPDATE TransactionTable "
                    MySQL &= " SET TransactionTable.LastEmailedOn = " _
                        & mdlGProc.gf_AppendSQLInsertString(MakeUSDATE(CDate(CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtEmailedOn"), TextBox).Text), False), "DATE", CStr(Session("gs_DataProvider")))
                    MySQL &= " WHERE TransactionTable.TransactionID = " & mdlGProc.gf_AppendSQLInsertString(SingleRowCollection(0)("TransactionID").ToString(), "GUID", CStr(Session("gs_DataProvider"))) & ";"
                    mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), MySQL)
                End If
            End If

            '-----------------------------------------------------------------------------------------
            ' Update LateFee Amount and ProjectPO Number 
            '-----------------------------------------------------------------------------------------
            fp_UpdateLateFeeAmountAndProjectPoNum(SingleRowCollection)

            ' With the number unchanged, only the invoice date batch change applies, and the
            ' method returns early below.
            If SingleRowCollection(0)("Inv#") = ntInvoiceNum Then
                'If the invoice # hasnt changed then allow the date change
                fp_DateBatchChange(CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text, CType(gridIR.Items(gridIR.SelectedIndex).Cells(27).Text, Integer), gridIR.Items(gridIR.SelectedIndex), SingleRowCollection)
            End If
            If SingleRowCollection(0)("Inv#") = ntInvoiceNum Then
                '-----------------------------------------------------------------------------------------
                ' release data rows and exit because invoice # hasnt changed
                '-----------------------------------------------------------------------------------------
                SingleRowCollection = Nothing
                dtt.Dispose()
                Exit Sub
            End If
            TransID = CStr(SingleRowCollection(0)("TransactionID"))
            ' Any transaction under the old number with a PayID blocks the rename, because
            ' payments are recorded against that number.
            MySQL = "SELECT TransactionTable.TransactionID FROM TransactionTable "
            MySQL &= " WHERE ((TransactionTable.PayID Is Not Null) "
            MySQL &= " AND (TransactionTable.TransactionInvNum = '" & SingleRowCollection(0)("Inv#").ToString().Replace("'", "''") & "'));"

            MyScalar = mdlGProc.gf_ExecuteQueryScalar(MySQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If MyScalar <> "" Then
                '-----------------------------------------------------------------------------------------
                ' if pay exists log warning box and return to grid on OK, reset invoice # to original
                '-----------------------------------------------------------------------------------------
                Dim strMsg As String
                strMsg = "Invoice #:" & SingleRowCollection(0)("Inv#") & " can not be changed" & _
                     " because there are payment(s) "
                strMsg &= "associated with this invoice."
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(strMsg) & "'); </script>")
                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", SingleRowCollection(0)("Inv#"))
                '-----------------------------------------------------------------------------------------
                ' release data rows and exit because invoice # has on line pay history
                '-----------------------------------------------------------------------------------------
                Exit Sub
            End If
            '-----------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------
            'Add a <> around the invoice number if appropriate
            '-----------------------------------------------------------------------------------------
            If chkDraftInv.Checked Then
                ' In draft mode the new number is wrapped in angle brackets, and any bracket
                ' already present is kept. For example, "1043" becomes "<1043>" and "<1043" also
                ' becomes "<1043>".
                If Left(ntInvoiceNum, 1) <> "<" Then ntInvoiceNum = "<" & ntInvoiceNum
                If Right(ntInvoiceNum, 1) <> ">" Then ntInvoiceNum = ntInvoiceNum & ">"
            End If

            '-----------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------
            'Check if there is an existing invoice number with the same value the user wants it changed to 
            '-----------------------------------------------------------------------------------------
            MySQL = "SELECT COUNT(*) FROM TransactionTable "
            MySQL &= " WHERE (TransactionTable.TransactionInvNum = '" & ntInvoiceNum.Replace("'", "''") & "');"
            'the invoice you are "changing to" is already in use! 
            '-----------------------------------------------------------------------------------------
            MyScalar = mdlGProc.gf_ExecuteQueryScalar(MySQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' COUNT(*) comes back as text, so "0" means no transaction already carries the
            ' requested number, bracketed form included.
            If MyScalar <> "0" Then
                Dim strMsg As String
                strMsg = "Invoice #:" & SingleRowCollection(0)("Inv#") & " can not be changed" & _
                     " because the new invoice number " & Trim(ntInvoiceNum)
                strMsg &= " you are trying to assign is already in use."
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(strMsg) & "'); </script>")
                fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", SingleRowCollection(0)("Inv#"))
                '-----------------------------------------------------------------------------------------
                ' release data rows and exit because new invoice # in use
                '-----------------------------------------------------------------------------------------
                Exit Sub
            End If
            '-----------------------------------------------------------------------------------------
            'Change the invoice # for that grouping
            '-----------------------------------------------------------------------------------------
            MySQL = "UPDATE TransactionTable "
            MySQL &= " SET TransactionTable.TransactionInvNum = '" & ntInvoiceNum.Trim.Replace("'", "''") & "' "
            MySQL += ", TransactionTable.ReferenceNum = '" & mdlGProc.gf_GETReferenceNum(ntInvoiceNum.Trim) & "' "
            MySQL += ", TransactionTable.RFNumber = '" & mdlGProc.gf_GetRFNumber(ntInvoiceNum.Trim) & "' "
            MySQL += " WHERE TransactionTable.TransactionInvNum = '" & SingleRowCollection(0)("Inv#").ToString().Replace("'", "''") & "';"
            mdlGProc.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), MySQL)
            '-----------------------------------------------------------------------------------------
            'Ensure the datatable reflects the invoice change
            '-----------------------------------------------------------------------------------------
            SingleRowCollection(0).BeginEdit()
            SingleRowCollection(0)("Inv#") = Trim(ntInvoiceNum)
            SingleRowCollection(0).EndEdit()
            Session("dtIR") = dtt
            '-----------------------------------------------------------------------------------------
            'Update all prebill time and expense history affected
            '-----------------------------------------------------------------------------------------
            'from different invoices
            '-----------------------------------------------------------------------------------------
            fp_DateBatchChange(CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceDate"), TextBox).Text, CType(gridIR.Items(gridIR.SelectedIndex).Cells(27).Text, Integer), gridIR.Items(gridIR.SelectedIndex), SingleRowCollection)
            '-----------------------------------------------------------------------------------------
            'Refresh the grid display to reflect changes
            fp_RetrieveInvoices(False)
            fp_FillInvoiceCombos(chkDraftInv.Checked)
            '-----------------------------------------------------------------------------------------
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Invoice number was changed successfully!'); </script>")
            '-----------------------------------------------------------------------------------------
            ' release data rows and exit
            '-----------------------------------------------------------------------------------------
        Catch ex As Exception
            ' Every failure in the steps above ends here as a browser alert. The exception text is
            ' JavaScript-encoded so quotes cannot break the script block.
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Error Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode("Invoice could not be updated: " & ex.Message) & "'); </script>")
        Finally
            dtt.Dispose()
            SingleRowCollection = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes the project PO and, for late-fee invoices, the net bill amount from the selected grid
    ''' row into that row's transaction. Any exception is passed back up to fp_UpdateInvNo.
    ''' </summary>
    Private Sub fp_UpdateLateFeeAmountAndProjectPoNum(ByVal ldr() As DataRow)
        Try
            Dim MySQL As String = ""
            Dim strNEWnumREPL As String

            ' Appending "" turns a DBNull PO into an empty string for the comparison. A blank
            ' textbox stores an empty PO instead of skipping the update.
            If ldr(0)("ProjectPO") & "" <> CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtProjectPONumber"), TextBox).Text.Trim Then
                MySQL = "UPDATE TransactionTable SET "
                If CType(gridIR.Items(gridIR.SelectedIndex).Cells(1).FindControl("txtProjectPONumber"), TextBox).Text.Replace("&nbsp;", "") <> "" Then
                    MySQL &= "ProjectPO='" & CType(gridIR.Items(gridIR.SelectedIndex).Cells(1).FindControl("txtProjectPONumber"), TextBox).Text.Replace("&nbsp;", "").Replace("'", "''") & "' "
                Else
                    MySQL &= "ProjectPO=''"

                End If
                MySQL &= " WHERE TransactionTable.TransactionID = " & mdlGProc.gf_AppendSQLInsertString(ldr(0)("TransactionID").ToString(), "GUID", CStr(Session("gs_DataProvider"))) & ";"

                mdlGProc.gf_ExecuteQueryScalar(MySQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            End If

            'update the bill amount
            strNEWnumREPL = mdlGProc.gf_ConvertNumToUSDecimal(CType(gridIR.Items(gridIR.SelectedIndex).Cells(1).FindControl("txtEditNetAmnt"), TextBox).Text.Replace("&nbsp;", ""))
            'note: dont enclose strnewnumrepl in gf_Suppress , it might add chars.

            If IsNothing(strNEWnumREPL) Or strNEWnumREPL = "" Then
                strNEWnumREPL = 0
            End If

            If Not IsNumeric(strNEWnumREPL) OrElse CType(Val(strNEWnumREPL), Double) < 0 Then
                strNEWnumREPL = 0
            End If

            MySQL = "UPDATE TransactionTable SET TransactionTable.TransactionInvBillAmt=" & strNEWnumREPL & " "
            MySQL &= " WHERE TransactionTable.isLateFeeInvoice <> 0 and TransactionTable.TransactionID = " & mdlGProc.gf_AppendSQLInsertString(ldr(0)("TransactionID").ToString(), "GUID", CStr(Session("gs_DataProvider"))) & ";"
            ' The amount is written only when ViewState allows late-fee net edits, the row is a
            ' late-fee invoice, the amount is not "0" and TransactionInvSendBill is not "B". The
            ' SQL repeats the isLateFeeInvoice check, so a zero amount is never saved.
            If (ViewState("AllowEditNetBillAmountOnLateFee_IR") = True) AndAlso ldr(0)("isLateFeeInvoice") & "" <> "0" AndAlso strNEWnumREPL <> "0" AndAlso ldr(0)("TransactionInvSendBill") & "" <> "B" Then
                mdlGProc.gf_ExecuteQueryScalar(MySQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            End If
        Catch exp As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns the trimmed text of the named textbox in the given grid item, or an empty string
    ''' when the item has no control with that id.
    ''' </summary>
    Private Function ff_GetTemplateCellValue(ByVal rowID As Int32, ByVal controlName As String) As String

        Dim txtBox As TextBox
        txtBox = CType(gridIR.Items(rowID).FindControl(controlName), TextBox)
        If txtBox IsNot Nothing Then
            Return txtBox.Text.Trim
        Else
            Return String.Empty
        End If
    End Function

    '---------------------------------------------------------------------------------------------------
    '''' <summary>
    '''' set for one or multi col list boxes set checkbox and txtbox
    '''' </summary>
    '''' <param name="chk"></param>
    '''' <param name="lstBox"></param>
    '''' <param name="txtBox"></param>
    '''' <param name="chkVal"></param>
    '''' <param name="lBoxSel"></param>
    '''' <param name="SingleCol"></param>
    Sub gp_SetFilterSettings(ByRef chk As CheckBox, ByRef lstBox As ListBox, ByRef txtBox As TextBox, ByVal chkVal As Boolean, _
    ByVal lBoxSel As String, Optional ByVal SingleCol As Boolean = False)
        ' Sets the checkbox, selects the saved indexes and then summarises the selection in the
        ' textbox. More than one item gives "N Items Selected", and none gives an empty box. A
        ' single item in a multi-column list shows the text before "|. ", for example "ACME" from
        ' "ACME|. Acme Corp"; if that separator is missing, Substring throws. A single-column list
        ' shows the whole item text.
        Dim SelectedCount, Lastdex As Integer
        Dim I As Short
        SelectedCount = 0
        chk.Checked = chkVal
        ' Saved indexes are added to whatever is already selected, because the list's selection is
        ' not cleared first.
        fp_GridSelectSavedRows(lstBox, lBoxSel)
        For I = 0 To lstBox.Items.Count - 1
            If lstBox.Items(I).Selected Then
                SelectedCount += 1
                ' Lastdex only matters when exactly one item is selected, so keeping the last
                ' match is enough.
                Lastdex = I
            End If
        Next
        If SelectedCount > 1 Then
            txtBox.Text = SelectedCount & " Items Selected"
        ElseIf SelectedCount = 1 And SingleCol = False Then
            txtBox.Text = lstBox.Items(Lastdex).Text.Substring(0, lstBox.Items(Lastdex).Text.IndexOf("|. "))
        ElseIf SelectedCount = 1 And SingleCol = True Then
            txtBox.Text = lstBox.Items(Lastdex).Text
        Else
            txtBox.Text = ""
        End If
    End Sub
    '------------------------------------------------------------------------------------------
    '''' <summary>
    ''''      ' loop through the listbox to fill using a list of items separated by |
    ''''      ' the items passed can be multiple list boxes
    '''' </summary>
    '''' <param name="lstBox"></param>
    '''' <param name="MyList"></param>
    Friend Sub fp_GridSelectSavedRows(ByRef lstBox As ListBox, ByVal MyList As String)
        ' An empty string leaves the list untouched.
        If MyList = "" Then
            'if there was no value sent to function then exit
            Exit Sub
        End If
        ' Resume Next skips entries that are not numbers or are out of range, so a stale saved
        ' list selects only the indexes that still exist.
        On Error Resume Next

        Dim y() As String
        Dim X As Short
        ' MyList is a pipe-separated index list such as "0|3|7", which selects items 0, 3 and 7.
        y = Split(MyList, "|")
        For X = 0 To y.Length - 1
            lstBox.Items(CInt((y(X)))).Selected = True
        Next
    End Sub
    Private Sub fp_GetIRSettings()
        ' The rows-per-page choice is stored per upper-cased user id. The current index is passed
        ' as the default.
        ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "NUMBER_OF_ROWS_IR", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub

    'RETURN LAST USER LISTBOX SETTINGS
    Private Sub fp_SaveDisplaySettings()
        ' The settings are stored under the upper-cased user id, in a fixed comma-separated order
        ' that whoever reads them must follow.
        Dim NewSettings, SettingsVarName As String
        SettingsVarName = Session("gs_UserID").ToUpper
        Try
            ' Each list adds two fields: the checkbox as -1 or 0, then the selected indexes joined
            ' by pipes. For example, a checked box with items 0 and 3 selected adds "-1,0|3", and
            ' a list with nothing selected adds "0,N".
            NewSettings = ff_GetSettingsPattern(chkInv, lbInvNo)
            NewSettings &= "," & ff_GetSettingsPattern(chkProj, lstMatch)
            NewSettings &= "," & ff_GetSettingsPattern(chkClient, lbClient)
            NewSettings &= "," & ff_GetSettingsPattern(chkCG, lbCG)
            NewSettings &= "," & ff_GetSettingsPattern(chkPG, lbPG)
            NewSettings &= "," & ff_GetSettingsPattern(chkPM, lbPM)

            '-----------------------------------------------------------------------------------------
            'Date Controls----------UNCHECKED = YES MEANS WE ONLY SHOW VALUES AFTER THE DATE-----------------------
            '-----------------------------------------------------------------------------------------
            NewSettings &= "," & txtDateFrom.Text
            NewSettings &= "," & txtDateTo.Text
            ' CInt of a Boolean gives -1 for True and 0 for False, so each checkbox is saved as -1
            ' or 0.
            NewSettings &= "," & CInt(chkISC.Checked)
            NewSettings &= "," & CInt(chkISO.Checked)
            NewSettings &= "," & CInt(chkUnprinted.Checked)
            NewSettings &= "," & CInt(chkPrinted.Checked)
            NewSettings &= "," & CInt(chkDraftInv.Checked)
            NewSettings &= "," & txtLateFeeDate.Text
            NewSettings &= "," & CInt(chkLateFee.Checked)
            ' The chkPM/lbPM pattern is appended a second time here, so it fills two positions in
            ' the saved string.
            NewSettings &= "," & ff_GetSettingsPattern(chkPM, lbPM)
            NewSettings &= "," & CInt(chkFilters.Checked)

            ' The Catch is empty, so a failed save is silently ignored and the previously stored
            ' settings stay in place.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "IR_DisplaySettings", NewSettings, True, SettingsVarName)
        Catch ex As Exception

        End Try

    End Sub
    ' LOOP THROUGH THE LISTBOX ADDING SELECTED INDEXES SEPARATED
    ' BY | CHAR AND AT END RETURN STRING
    ' WE ARE SAVING THE PATTREN AS 0 IF ALL SELECTED 1 OR 0 IF CHECK IS VISIBLE
    Private Function ff_GetSettingsPattern(ByRef chk As CheckBox, ByRef lstBox As ListBox) As String
        'BOOLEAN CHECK IF WE ONTACT A SELECTED INDEX
        '-----------------------------------------------------------------------------------------
        Dim Started As Boolean = False
        ' The string starts with the checkbox flag. A comma is added before the first selected
        ' index, and each index is followed by a pipe.
        Dim ReturnPattern As String
        Dim I As Short
        ReturnPattern = CInt(chk.Checked)
        For I = 0 To lstBox.Items.Count - 1
            If lstBox.Items(I).Selected = True Then
                If Started = False Then
                    ReturnPattern = ReturnPattern & ","
                End If
                ReturnPattern &= I.ToString & "|"
                Started = True
            End If
        Next
        ' The trailing pipe is removed. For example, a checked box with items 2 and 5 selected
        ' gives "-1,2|5|" and then "-1,2|5".
        If Started Then
            Return ReturnPattern.Substring(0, ReturnPattern.Length - 1)
        Else
            ' With nothing selected, "0,N" is returned whatever the checkbox state is, so the
            ' result always has two comma-separated fields.
            Return "0,N"
        End If
    End Function

    Private Sub fp_GetOtherSettings()
        ' Loads the employee, project and client list sort fields for this user into Session. The
        ' defaults are EmployeeID, ProjectID and ClientID when nothing has been saved.
        Dim strSettingsVarName As String = UCase(Session("gs_UserID"))

        Session("IR_EmployeeListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "IR_EMP_SORTFLD", "EmployeeID", True, strSettingsVarName)

        Session("IR_ProjectListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "IR_PROJ_SORTFLD", "ProjectID", True, strSettingsVarName)

        Session("IR_ClientListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "IR_CLIENT_SORTFLD", "ClientID", True, strSettingsVarName)

    End Sub

End Class
