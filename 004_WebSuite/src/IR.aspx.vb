' Gives the invoice review page its actions on the rows checked in the gridIR grid. Every email
' link and image button calls fp_EmailInvoices_OrCreatePDF, passing True, "EMAIL" and a recipient
' label. fp_change reads a batch of requested edits from Session("InvChangeParameters") and, for
' each checked row, hands the row, its grid item and its matching DataRow to the date, template,
' memo and post/unpost helpers. Those helpers build UPDATE statements against TransactionTable or
' Project and run them on Session("cnGlobal"). The helpers rely on fixed grid cell positions (4,
' 27, 32, 33) and on session permission flags. fp_CustomInvoice finds the next unused invoice
' number, and ff_IsVoidInvoice checks the checked rows for voided invoices.
Imports System.Web.UI.WebControls

Partial Public Class InvReview
    Inherits System.Web.UI.Page
    Private dtIR As System.Data.DataTable

    ''' <summary>
    ''' Each link/image-button pair runs the same call. The calls differ only in the recipient label
    ''' ("Client", "Client Manager", "Project Manager", "No Preview", "Other").
    ''' </summary>
    Protected Sub lnkEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEmail.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client", "EMAIL")
    End Sub
    Private Sub cmdEmail_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEmail.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client", "EMAIL")
    End Sub
    Protected Sub lnkClient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClient.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client", "EMAIL")
    End Sub
    Private Sub cmdClient_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClient.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client", "EMAIL")
    End Sub
    Protected Sub lnkClientManager_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClientManager.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client Manager", "EMAIL")
    End Sub
    Private Sub cmdClientManager_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClientManager.Click
        fp_EmailInvoices_OrCreatePDF(True, "Client Manager", "EMAIL")
    End Sub
    Private Sub lnkProjectManager_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProjectManager.Click
        fp_EmailInvoices_OrCreatePDF(True, "Project Manager", "EMAIL")
    End Sub
    Private Sub cmdProjectManager_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProjectManager.Click
        fp_EmailInvoices_OrCreatePDF(True, "Project Manager", "EMAIL")
    End Sub
    Private Sub lnkSWPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSWPreview.Click
        fp_EmailInvoices_OrCreatePDF(True, "No Preview", "EMAIL")
    End Sub
    Private Sub cmdSWPreview_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSWPreview.Click
        fp_EmailInvoices_OrCreatePDF(True, "No Preview", "EMAIL")
    End Sub
    Private Sub lnkOther_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkOther.Click
        fp_EmailInvoices_OrCreatePDF(True, "Other", "EMAIL")
    End Sub
    Private Sub cmdOther_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOther.Click
        fp_EmailInvoices_OrCreatePDF(True, "Other", "EMAIL")
    End Sub

    ''' <summary>
    ''' Applies the batch edit to every checked grid row. The parameter string splits into ten
    ''' fields: fields 0–4 are Boolean switches for invoice date, template, memo 1, memo 2 and
    ''' post/unpost. Fields 5–9 hold the matching new values. For example, switches
    ''' True,False,False,False,True with field 9 "Post" change the date and post each checked row.
    ''' </summary>
    Private Sub fp_change()
        Try
            Dim li As Integer
            Dim li_CurrRow As Integer
            Dim ldr As DataRow()
            Dim lsa_data As String()
            Dim dt_InvReview As DataTable

            ' Grid rows are matched to this table through its "Row" column, using the value shown
            ' in grid cell 27.
            dt_InvReview = Session("dtIR")
            If fp_getGridSelectedItemsCount() = 0 Then
                Alert.Show("Unable to apply changes,Please select row(s) to change first.", "alert")
                Exit Try
            End If

            lsa_data = Nothing
            ' The split runs before the empty check below. An empty string gives a one-element
            ' array, and the check exits before any index above 0 is read.
            lsa_data = Session("InvChangeParameters").ToString.Split(Chr(254))
            If Session("InvChangeParameters") = "" Then Exit Sub

            For li = 0 To gridIR.Items.Count - 1
                ' Unchecked rows are left untouched. Each checked row is processed independently,
                ' in grid order.
                If CType(gridIR.Items(li).Cells(1).FindControl("chkSelected"), CheckBox).Checked Then
                    li_CurrRow = gridIR.Items(li).Cells(27).Text
                    ldr = dt_InvReview.Select("Row=" & li_CurrRow)

                    If CBool(lsa_data(0)) Then
                        fp_DateBatchChange(CDate(lsa_data(5)), li_CurrRow, gridIR.Items(li), ldr)
                    End If
                    If CBool(lsa_data(1)) Then
                        ' With no Mode set, template changes are applied only under the Enterprise
                        ' product flavor. With any non-empty Mode they are always applied.
                        If Session("Mode") = "" AndAlso UCase(TimeLockRegLic.gs_ProdFlavorFullName) = UCase("Enterprise") Then
                            fp_changeTemplate(lsa_data(6), li_CurrRow, gridIR.Items(li), ldr)
                        ElseIf Session("Mode") <> "" Then
                            fp_changeTemplate(lsa_data(6), li_CurrRow, gridIR.Items(li), ldr)
                        End If
                    End If
                    If CBool(lsa_data(2)) Then
                        fp_ChangeMemo("TransactionMemo", lsa_data(7), CType(gridIR.Items(li).FindControl("txtInvoiceNo"), TextBox).Text, li_CurrRow, ldr)
                    End If
                    If CBool(lsa_data(3)) Then
                        fp_ChangeMemo("TransactionMemo2", lsa_data(8), CType(gridIR.Items(li).FindControl("txtInvoiceNo"), TextBox).Text, li_CurrRow, ldr)
                    End If
                    If CBool(lsa_data(4)) Then
                        ' Any value other than "Post" in field 9 unposts.
                        If lsa_data(9) = "Post" Then
                            fp_PostUnpost(True, li_CurrRow, gridIR.Items(li), ldr)
                        Else
                            fp_PostUnpost(False, li_CurrRow, gridIR.Items(li), ldr)
                        End If
                    End If
                End If
            Next
            Exit Try

        Catch Exp As Exception
            ' An exception stops the loop. Updates already run for earlier rows stay in the
            ' database.
            Alert.Show(Exp.Message, "alert")
        End Try

    End Sub
    ''' <summary>
    ''' Changes the invoice date of every TransactionTable row sharing the grid row's invoice
    ''' number. Posted rows ("B") are never changed. The update is also skipped when the current or
    ''' the new date falls on or before the closing date, or when the invoice is approved (status
    ''' "2") and editing approved invoices is not allowed.
    ''' </summary>
    Private Sub fp_DateBatchChange(ByVal dt_Changedate As DateTime, _
            ByVal li_CurrRow As Integer, _
            ByRef row As DataGridItem, _
            ByVal pldr As DataRow())

        Dim ls_TransactionInvNo As String = ""
        Dim ls_SqlString As String

        Dim txtdate As TextBox
        txtdate = row.FindControl("txtInvoiceDate")
        If pldr(0).Item("TransactionInvSendBill") & "" <> "B" Then
            If Session("gs_ClosingDate").ToString <> "" Then
                ' Example: with closing date 31 Mar, a current date of 15 Apr and a new date of 20
                ' Mar, the new date is not after closing, so nothing changes.
                If CDate(txtdate.Text) <= CDate(Session("gs_ClosingDate")) OrElse dt_Changedate <= CDate(Session("gs_ClosingDate")) Then
                    Exit Sub
                End If
            End If
            If Session("AllowEditingofApprovedInvoice_IR") = False And pldr(0).Item("ApprovalStatus") = "2" Then
                Exit Sub
            End If

            ls_TransactionInvNo = CType(row.FindControl("txtInvoiceNo"), TextBox).Text

            ' SQL Server takes the date quoted with apostrophes. Any other provider gets
            ' Access-style # delimiters.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SqlString = "UPDATE TransactionTable "
                ls_SqlString = ls_SqlString & "SET TransactionTable.InvoiceDate = '" & MakeUSDATE(dt_Changedate, False) & "' "
                ls_SqlString = ls_SqlString & "WHERE TransactionTable.TransactionInvNum='" & ls_TransactionInvNo.Replace("'", "''") & "';"
            Else
                ls_SqlString = "UPDATE TransactionTable "
                ls_SqlString = ls_SqlString & "SET TransactionTable.InvoiceDate = #" & MakeUSDATE(dt_Changedate, False) & "# "
                ls_SqlString = ls_SqlString & "WHERE TransactionTable.TransactionInvNum ='" & ls_TransactionInvNo.Replace("'", "''") & "';"
            End If
            ' The final permission is read from ViewState rather than Session. When it is not
            ' True, the statement is built but not run.
            If ViewState("AllowChangeInvoiceDate_IR") = True Then
                gf_ExecuteQuery(Session("cnGlobal"), ls_SqlString)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Posting sets TransactionInvSendBillFlag to 'B'. Unposting sets it to 'Y' and applies only to
    ''' rows already posted, not paid, and only when editing posted invoices is allowed. Posting
    ''' requires AllowToPostInvoices_IR.
    ''' </summary>
    Private Sub fp_PostUnpost(ByVal lb_Post As Boolean, _
            ByVal li_CurrRow As Integer, _
            ByRef row As DataGridItem, _
            ByVal pldr As DataRow())

        Dim lb_SourceDocDelete As Boolean
        Dim ls_TransactionInvNo As String
        Dim ls_WhereCondition As String
        Dim lb_IsTemporary As Boolean

        If lb_Post = True AndAlso Session("AllowToPostInvoices_IR") = False Then Exit Sub

        ls_TransactionInvNo = CType(row.FindControl("txtInvoiceNo"), TextBox).Text
        ' Empty invoice numbers, or numbers beginning with "<", are skipped for both posting and
        ' unposting.
        If ls_TransactionInvNo = "" OrElse ls_TransactionInvNo.Substring(0, 1) = "<" Then
            Exit Sub
        End If
        ' Unposting a row that is not posted does nothing.
        If Not lb_Post Then
            '===========================
            'checking if unpost the transaction of Batch
            '===========================
            If pldr(0).Item("TransactionInvSendBill") & "" = "B" Then

                If Session("AllowEditingOfPostedInvoice") = False Then Exit Sub
                If Double.Parse(CStr(pldr(0).Item("Paid"))) > 0 Then
                    Exit Sub
                End If

                lb_SourceDocDelete = False
                ' Cell 32 text is converted to Boolean, so "-1" or "True" give True. False targets
                ' the single TransactionID, written in braces. True targets every row with this
                ' invoice number that has no PayID.
                lb_SourceDocDelete = row.Cells(32).Text

                If Not lb_SourceDocDelete Then
                    ls_WhereCondition = " WHERE (TransactionTable.TransactionID = '{" _
                        & pldr(0).Item("TransactionID") & "}') "
                ElseIf lb_SourceDocDelete = True Then
                    ls_WhereCondition = " WHERE (TransactionTable.TransactionInvNum = '" & ls_TransactionInvNo.Trim.Replace("'", "''") & "' "
                    ls_WhereCondition &= " AND (TransactionTable.PayID is Null ))"
                End If

                Dim ls_UpdateString As String
                ls_UpdateString = "UPDATE TransactionTable "
                ls_UpdateString &= "SET TransactionTable.TransactionInvSendBillFlag = 'Y' "
                ls_UpdateString = ls_UpdateString & ls_WhereCondition & ";"
                gf_ExecuteQueryScalar(ls_UpdateString, Session("cnGlobal"))
                Exit Sub

            ElseIf pldr(0).Item("TransactionInvSendBill") & "" <> "B" Then
                Exit Sub
            End If
        End If
        If ls_TransactionInvNo.Substring(0, 1) = "<" Then
            lb_IsTemporary = True
        Else
            lb_IsTemporary = False
        End If

        ' Reaching here means posting, since every unpost path has already exited.
        If Not lb_IsTemporary Then
            lb_SourceDocDelete = False
            lb_SourceDocDelete = row.Cells(32).Text

            If Not lb_SourceDocDelete Then
                ls_WhereCondition = " WHERE (TransactionTable.TransactionID = '{" _
                    & pldr(0).Item("TransactionID") & "}') "
            ElseIf lb_SourceDocDelete = True Then
                ls_WhereCondition = " WHERE (TransactionTable.TransactionInvNum = '" & ls_TransactionInvNo.Trim.Replace("'", "''") & "' "
                ls_WhereCondition &= " AND (TransactionTable.PayID is Null ))"
            End If

            Dim ls_UpdateString As String
            ls_UpdateString = "UPDATE TransactionTable "
            ls_UpdateString &= "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
            ls_UpdateString = ls_UpdateString & ls_WhereCondition & ";"
            gf_ExecuteQueryScalar(ls_UpdateString, Session("cnGlobal"))
        Else
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Returns the next unused invoice number, with the numeric middle part wrapped in braces.
    ''' strMid must parse as Int64. Each pass adds 1 and pads with zeros back to the original width.
    ''' The pass then checks both the padded and the unpadded form against TransactionTable.
    ''' Example: "INV-", "0099", "" tries "INV-100" and "INV-0100". If neither exists, it returns
    ''' "INV-{0100}".
    ''' </summary>
    Private Function fp_CustomInvoice(ByVal strStart As String, ByVal strMid As String, _
            ByVal strEnd As String) As String

        Dim blnExists As Boolean
        Dim lngOriginalLen As Integer
        Dim lngNewLen As Integer
        Dim strInvoiceNumberBase As String
        Dim strInvoiceNumberBaseWithZeros As String
        Dim strReturnValue As String ' used if either already exists or if top value has just been incremented

        lngOriginalLen = strMid.Length
        Do
            strMid = (Convert.ToInt64(strMid) + 1).ToString()

            Dim strExistingNumber As String
            Dim strLeadingZeros As String = ""

            ' When the number outgrows its original width (e.g. "99" to "100"), this is negative
            ' and no zeros are added.
            lngNewLen = lngOriginalLen - strMid.Length
            Dim i As Short
            For i = 0 To lngNewLen - 1
                strLeadingZeros &= "0"
            Next i

            strInvoiceNumberBase = strStart & strMid & strEnd
            strInvoiceNumberBaseWithZeros = strStart & strLeadingZeros & strMid & strEnd
            ' The flag is reset on every pass, so each candidate is queried.
            blnExists = False
            If Not blnExists Then
                strExistingNumber = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" _
                        & strInvoiceNumberBase.Replace("'", "''") & "' OR TransactionInvNum ='" _
                        & strInvoiceNumberBaseWithZeros.Replace("'", "''") & "';", _
                        Session("cnGlobal"))
                ' An empty result is taken as no match, which ends the loop with this candidate.
                If strExistingNumber = "" Then
                    strReturnValue = strStart & "{" & strLeadingZeros & strMid & "}" & strEnd
                Else
                    blnExists = True
                End If
            End If
        Loop While blnExists
        fp_CustomInvoice = strReturnValue
    End Function

    ''' <summary>
    ''' Sets the invoice template file on the project(s) behind a grid row. Paid rows are never
    ''' changed. Posted rows are changed only when editing posted invoices is allowed. Cell 33 =
    ''' "-1" selects ProjectMIFile, otherwise cell 32 = "-1" selects ProjectJointInvFile, otherwise
    ''' ProjectInvoiceFile is used.
    ''' </summary>
    Private Sub fp_changeTemplate(ByVal ls_Template As String, _
        ByVal li_CurrRow As Integer, _
        ByRef row As DataGridItem, _
        ByVal pldr As DataRow())

        If pldr(0).Item("TransactionInvSendBill") & "" = "B" Then
            If Session("AllowEditingOfPostedInvoice") = False Then Exit Sub
        End If
        If Double.Parse(CStr(pldr(0).Item("Paid"))) > 0 Then
            Exit Sub
        End If


        Dim strQuery As String
        Try
            If row.Cells(33).Text = "-1" Then
                strQuery = "UPDATE Project SET ProjectMIFile='" & ls_Template.Replace("'", "''") & "'"
            ElseIf row.Cells(32).Text = "-1" Then
                strQuery = "UPDATE Project SET ProjectJointInvFile='" & ls_Template.Replace("'", "''") & "'"
            Else
                strQuery = "UPDATE Project SET ProjectInvoiceFile='" & ls_Template.Replace("'", "''") & "'"
            End If

            ' Joint rows update every project in the pipe-separated ProjIDJoint list. For example,
            ' "P1|P2" becomes 'P1','P2' inside the IN clause. Other rows update the single project
            ' ID shown in cell 4.
            If row.Cells(32).Text = "-1" Then
                Dim ls_projIDs As String
                ls_projIDs = pldr(0).Item("ProjIDJoint")
                ls_projIDs = "'" & ls_projIDs.Replace("'", "''").Replace("|", "','") & "'"
                strQuery = strQuery & " WHERE ProjectID IN(" & ls_projIDs & ");"
            Else
                strQuery = strQuery & " WHERE ProjectID='" & row.Cells(4).Text.Replace("'", "''") & "';"
            End If
            gf_ExecuteQuery(Session("cnGlobal"), strQuery)
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        End Try

    End Sub

    ''' <summary>
    ''' Writes a memo to every TransactionTable row with the given invoice number. The column name
    ''' is inserted as passed; fp_change passes either TransactionMemo or TransactionMemo2. The same
    ''' posted and paid guards as template changes apply.
    ''' </summary>
    Private Sub fp_ChangeMemo(ByVal ls_FieldValue As String, _
            ByVal ls_memo As String, _
        ByVal strInvNos As String, _
        ByVal li_CurrRow As Integer, _
        ByVal pldr As DataRow())


        If pldr(0).Item("TransactionInvSendBill") & "" = "B" Then
            If Session("AllowEditingOfPostedInvoice") = False Then Exit Sub
        End If
        If Double.Parse(CStr(pldr(0).Item("Paid"))) > 0 Then
            Exit Sub
        End If

        Dim ls_strsql As String

        Try
            ls_strsql = "UPDATE TransactionTable "

            ls_strsql = ls_strsql & "SET TransactionTable." & ls_FieldValue & "='" & ls_memo.Replace("'", "''") & "' "
            ls_strsql = ls_strsql & "WHERE TransactionTable.TransactionInvNum='" & strInvNos.Replace("'", "''") & "';"

            gf_ExecuteQuery(Session("cnGlobal"), ls_strsql)
        Catch ex As Exception
            Alert.Show(ex.Message, "alert")
        End Try
    End Sub
    ''' <summary>
    ''' Delegates to fp_PreviewPrint in "PRINT" mode.
    ''' </summary>
    Private Sub fp_SetPrintedFlagsandRetreiveFormula()
        fp_PreviewPrint("PRINT")
    End Sub
    ''' <summary>
    ''' Returns True when any checked row has its void box checked. When the grid has no selected
    ''' index, it shows an alert and returns False. Any exception returns True, so a failed check
    ''' reads as "void".
    ''' </summary>
    Private Function ff_IsVoidInvoice() As Boolean

        Try
            Dim li_CurrRow As Integer
            If gridIR.SelectedIndex = -1 Then
                Alert.Show("Please select a row.", "alert")
                Exit Try

            Else
                For li_CurrRow = 0 To gridIR.Items.Count - 1
                    If CType(gridIR.Items(li_CurrRow).FindControl("chkSelected"), CheckBox).Checked = True Then
                        If CType(gridIR.Items(li_CurrRow).FindControl("chkIsVoid"), CheckBox).Checked = True Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        Catch Exp As Exception
            Return True
        End Try
    End Function


End Class
