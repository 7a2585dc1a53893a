' Handles the custom fields and file attachments of the time-entry page. When the activity code
' changes, the page first reloads the three custom field captions and types into session. It then
' fills in a blank classification and copies the activity's Other1 to Other3 values into the entry
' boxes according to those types. A validation routine clears custom field text that does not fit
' its declared type and reformats currency. The attach link and the attach button both build a
' client script that opens the attachment window for the current entry, keyed by its ID or by a
' session GUID.
Imports System.Text
Imports System.Web.UI.WebControls

Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    Protected Sub txtActivity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
        Dim mySQL As String = String.Empty
        Dim dr As OleDb.OleDbDataReader = Nothing
        Dim cmd As OleDb.OleDbCommand = Nothing
        Dim result1, sProjIDOne, sProjIDTwo As String
        mySQL = String.Empty
        sProjIDOne = ""
        sProjIDTwo = ""

        ' Must run first, because it resets and reloads Session Other1TypeAct to Other3TypeAct,
        ' which the Select Case blocks below read.
        fp_GetCustomLabelAndTypes_CustomFields()

        ' The two project/employee boxes swap roles with the view mode. For index 0 or 2 the first
        ' box supplies sProjIDOne, and for index 1 the second box does. Any other index leaves
        ' both IDs empty.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            sProjIDOne = txtEmpProj.Text.Trim
            sProjIDTwo = txtEmpProj2.Text.Trim
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            sProjIDOne = txtEmpProj2.Text.Trim
            sProjIDTwo = txtEmpProj.Text.Trim
        End If

        ' A classification the user has already typed is never replaced. Otherwise the SFS check
        ' result is used when it is non-empty, and gf_GetClassification supplies one when it is
        ' empty.
        If txtClassification.Text.Trim = "" Then
            result1 = mdlGProc.gf_CheckSFSClassification(sProjIDTwo, txtActivity.Text.Trim, sProjIDOne)
            If result1 = "" Then
                If cmbViewBy.SelectedIndex = 1 Then
                    txtClassification.Text = mdlGProc.gf_GetClassification(txtClassification.Text.Trim, sProjIDTwo, sProjIDOne)
                Else
                    txtClassification.Text = mdlGProc.gf_GetClassification(txtClassification.Text.Trim, sProjIDTwo, sProjIDOne)
                End If
            Else
                txtClassification.Text = result1
            End If
        End If

        Try
            ' The activity ID is passed as a positional OleDb parameter, so the ? placeholder is
            ' bound by order, not by name.
            mySQL = "SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = ?;"
            cmd = New OleDb.OleDbCommand(mySQL, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("?", txtActivity.Text.Trim)
            dr = cmd.ExecuteReader

            If dr.HasRows = True Then
                While dr.Read()
                    ' Types come from the Time Entry labels loaded above. String, Text or no label
                    ' at all keep any text already entered and only fill an empty box from the
                    ' activity.
                    Select Case Session("Other1TypeAct")
                        Case "String", "Text", ""
                            txtOther1.Text = IIf(txtOther1.Text <> "", txtOther1.Text, dr.Item("Other1") & "")
                        ' A valid numeric entry is left alone. Otherwise the activity value is
                        ' copied only if the Activity Code label for Other1 is also Numeric, so a
                        ' mismatch between the two label tables blanks the box.
                        Case "Numeric"
                            If txtOther1.Text <> "" AndAlso IsNumeric(txtOther1.Text) = True Then
                            Else
                                txtOther1.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other1'", Session("cnGlobal")).ToString = "Numeric", dr.Item("Other1") & "", "")
                            End If
                        Case "Date"
                            If txtOther1.Text <> "" AndAlso IsDate(txtOther1.Text) = True Then
                            Else
                                txtOther1.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other1'", Session("cnGlobal")).ToString = "Date", dr.Item("Other1") & "", "")
                            End If
                        ' Currency is overwritten even when the user already typed an amount. It
                        ' gets the activity value when the Activity Code label also says Currency,
                        ' and an empty string otherwise.
                        Case "Currency"
                            txtOther1.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other1'", Session("cnGlobal")).ToString = "Currency", dr.Item("Other1") & "", "")
                    End Select
                    ' Other2 follows the same rules as Other1 but checks the Other2 Activity Code
                    ' label.
                    Select Case Session("Other2TypeAct")
                        Case "String", "Text", ""
                            txtOther2.Text = IIf(txtOther2.Text <> "", txtOther2.Text, dr.Item("Other2") & "")
                        Case "Numeric"
                            If txtOther2.Text <> "" AndAlso IsNumeric(txtOther2.Text) = True Then
                            Else
                                txtOther2.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other2'", Session("cnGlobal")).ToString = "Numeric", dr.Item("Other2") & "", "")
                            End If
                        Case "Date"
                            If txtOther2.Text <> "" AndAlso IsDate(txtOther2.Text) = True Then
                            Else
                                txtOther2.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other2'", Session("cnGlobal")).ToString = "Date", dr.Item("Other2") & "", "")
                            End If
                        Case "Currency"
                            txtOther2.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other2'", Session("cnGlobal")).ToString = "Currency", dr.Item("Other2") & "", "")
                    End Select
                    ' Other3 follows the same rules as Other1 but checks the Other3 Activity Code
                    ' label.
                    Select Case Session("Other3TypeAct")
                        Case "String", "Text", ""
                            txtOther3.Text = IIf(txtOther3.Text <> "", txtOther3.Text, dr.Item("Other3") & "")
                        Case "Numeric"
                            If txtOther3.Text <> "" AndAlso IsNumeric(txtOther3.Text) = True Then
                            Else
                                txtOther3.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other3'", Session("cnGlobal")).ToString = "Numeric", dr.Item("Other3") & "", "")
                            End If
                        Case "Date"
                            If txtOther3.Text <> "" AndAlso IsDate(txtOther3.Text) = True Then
                            Else
                                txtOther3.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other3'", Session("cnGlobal")).ToString = "Date", dr.Item("Other3") & "", "")
                            End If
                        Case "Currency"
                            txtOther3.Text = IIf(mdlGProc.gf_ExecuteQueryScalar("SELECT cFieldType FROM CustomLabel WHERE cTablename='Activity Code' AND cFieldName='Other3'", Session("cnGlobal")).ToString = "Currency", dr.Item("Other3") & "", "")
                    End Select
                End While
            End If
            ' Focus moves to the description box only when the query succeeds; an exception skips
            ' this and leaves the focus target as it was.
            Session("gs_TC1FocusID") = "txtTEDescription"
            dr.Close()
            dr = Nothing
            ' Exit Sub still runs the Finally block, and dr is already Nothing there, so the
            ' reader is not closed twice.
            Exit Sub
        Catch ex As Exception
        Finally
            ' Closes the reader when an exception left it open before the normal close.
            If Not dr Is Nothing Then
                dr.Close()
                dr = Nothing
            End If
            cmd = Nothing
            mySQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Checks each text box against the type at the same index in othertype, so othertype needs at
    ''' least as many entries as txtOther. Empty boxes are skipped. Returns True after the loop; an
    ''' exception, such as one from a short othertype array, returns the default False.
    ''' </summary>
    Private Function fp_ValidateActivity_CustomFields(ByVal txtOther() As TextBox, ByVal othertype As String()) As Boolean
        Dim i As Int16
        Try
            For i = 0 To txtOther.Length - 1
                If txtOther(i).Text.Trim <> "" Then
                    ' Type names are compared in upper case, so 'Numeric' and 'NUMERIC' match
                    ' alike. Any other type is not checked.
                    Select Case othertype(i).ToUpper
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(i).Text.Trim) Then
                                txtOther(i).Text = ""
                                ' Each failing box overwrites the focus target, so focus ends on
                                ' the last invalid box in array order.
                                Session("gs_TC1FocusID") = txtOther(i).ClientID
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(i).Text.Trim) Then
                                txtOther(i).Text = ""
                                Session("gs_TC1FocusID") = txtOther(i).ClientID
                            End If
                        Case "CURRENCY" '1303
                            Try
                                ' Parses with the currency rules of the current culture before
                                ' applying the Currency format. Under en-US, for example,
                                ' '$1,234.5' parses to 1234.5. Text that cannot be parsed is
                                ' cleared instead.
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, Globalization.NumberStyles.Currency))
                                txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")
                            Catch ex As Exception
                                txtOther(i).Text = ""
                                Session("gs_TC1FocusID") = txtOther(i).ClientID
                            End Try
                        Case Else
                    End Select
                End If
            Next
            Return True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the label and type state used by txtActivity_TextChanged. The three type keys are
    ''' cleared first, so a field with no Time Entry label row ends up with the empty type, which is
    ''' handled as text.
    ''' </summary>
    Private Sub fp_GetCustomLabelAndTypes_CustomFields()
        Dim cmd As OleDb.OleDbCommand = Nothing
        Dim sSql As String = String.Empty
        Dim dr As OleDb.OleDbDataReader = Nothing

        Session("Other1TypeAct") = ""
        Session("Other2TypeAct") = ""
        Session("Other3TypeAct") = ""
        ' Empty session labels fall back to the default names, so the header assignments below get
        ' text for Project and Employee.
        If Session("gs_Project_CusLabels_0") = "" Then
            Session("gs_Project_CusLabels_0") = "Project"
        End If
        If Session("gs_Employee_CusLabels_0") = "" Then
            Session("gs_Employee_CusLabels_0") = "Employee"
        End If

        If Not mdlGProc.GetColumnByHeaderText(gridTE, "Project") Is Nothing Then
            mdlGProc.GetColumnByHeaderText(gridTE, "Project").HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project", Session("gs_Project_CusLabels_0"))
        End If
        If Not mdlGProc.GetColumnByHeaderText(gridTE, "Employee") Is Nothing Then
            mdlGProc.GetColumnByHeaderText(gridTE, "Employee").HeaderText = IIf(Session("gs_Employee_CusLabels_0") = "", "Employee", Session("gs_Employee_CusLabels_0"))
        End If
        If Not mdlGProc.GetColumnByHeaderText(gridTE, "Activity") Is Nothing Then
            mdlGProc.GetColumnByHeaderText(gridTE, "Activity").HeaderText = Session("Activity_CustomLabel")
        End If
        If Not mdlGProc.GetColumnByHeaderText(gridTE, "Project Name") Is Nothing Then
            ' The name column header is derived from the project label; for example, a label 'Job'
            ' gives 'Job Name'.
            mdlGProc.GetColumnByHeaderText(gridTE, "Project Name").HeaderText = Session("gs_Project_CusLabels_0") & " Name"
        End If

        Dim MyLabel As String = ""
        'Set the Labels for Tax1,Tax2,Tax3
        MyLabel = mdlReports.gf_GetSingleCustomLabelSetting("Activity Code", "Tax1", "cFieldCaption", "")
        ' Tax and billable-hour captions replace the existing label text only when a non-empty
        ' caption is configured.
        If MyLabel <> "" Then
            lblTETax1.Text = MyLabel & " :"
        End If
        MyLabel = mdlReports.gf_GetSingleCustomLabelSetting("Activity Code", "Tax2", "cFieldCaption", "")
        If MyLabel <> "" Then
            lblTETax2.Text = MyLabel & " :"
        End If
        MyLabel = mdlReports.gf_GetSingleCustomLabelSetting("Activity Code", "Tax3", "cFieldCaption", "")
        If MyLabel <> "" Then
            lblTETax3.Text = MyLabel & " :"
        End If

        'Set the Billable Hours Label
        MyLabel = mdlReports.gf_GetSingleCustomLabelSetting("Time Entry", "B-Hrs", "cFieldCaption", "")
        If MyLabel <> "" Then
            lblTEHours.Text = MyLabel & " :"
        End If

        sSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Time Entry'"
        cmd = New OleDb.OleDbCommand(sSql, Session("cnGlobal"))
        Try
            dr = cmd.ExecuteReader
            While dr.Read()
                ' Field names are matched in upper case. Rows for other Time Entry fields are read
                ' and ignored.
                Select Case CStr(dr("cFieldName")).ToUpper
                    Case "OTHER1"
                        If IsDBNull(dr("cFieldCaption")) = False Then
                            Session("Act_CustomLabel_Other1") = dr("cFieldCaption")
                        End If

                        ' A DBNull caption converts to an empty string here, so it falls back to
                        ' the 'Custom n:' default while the session caption is left unchanged.
                        If dr("cFieldCaption").ToString <> "" Then
                            lblOther1.Text = dr("cFieldCaption") & ":"
                        Else
                            lblOther1.Text = "Custom 1:"
                        End If

                        ' Appending an empty string turns a DBNull type into an empty string for
                        ' the session key.
                        Session("Other1TypeAct") = dr("cFieldType") & ""
                    Case "OTHER2"
                        If IsDBNull(dr("cFieldCaption")) = False Then
                            Session("Act_CustomLabel_Other2") = dr("cFieldCaption")
                        End If

                        If dr("cFieldCaption").ToString <> "" Then
                            lblOther2.Text = dr("cFieldCaption") & ":"
                        Else
                            lblOther2.Text = "Custom 2:"
                        End If

                        Session("Other2TypeAct") = dr("cFieldType") & ""
                    Case "OTHER3"
                        If IsDBNull(dr("cFieldCaption")) = False Then
                            Session("Act_CustomLabel_Other3") = dr("cFieldCaption")
                        End If

                        If dr("cFieldCaption").ToString <> "" Then
                            lblOther3.Text = dr("cFieldCaption") & ":"
                        Else
                            lblOther3.Text = "Custom 3:"
                        End If

                        Session("Other3TypeAct") = dr("cFieldType") & ""
                    Case Else
                End Select
            End While
        Catch ex As Exception
        Finally
            ' Runs whether or not the read fails. A failed read keeps whatever labels and types
            ' were already set, and the reader and command are still released.
            If dr IsNot Nothing Then dr.Close()
            dr = Nothing
            cmd.Dispose()
            cmd = Nothing
            sSql = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The link and the image button run the same attachment routine.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub
    Protected Sub cmdAttachFiles_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAttachFiles.Click
        fp_AttachFiles()
    End Sub
    ''' <summary>
    ''' Opens the attachment popup for the current time entry and passes its bill status along.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Session("gs_TC1FocusID") = "DoNotFocus"
        Dim sKey As String
        sKey = Me.txtTEID.Text.Trim

        Dim MyScript As StringBuilder
        Dim sBilled As String = ""
        ' With no entry ID on the form, a GUID kept in session serves as the key. Its bill status
        ' is read only when it parses as a GUID.
        If sKey = "" AndAlso Session("TC1_AJAX_LinkFileGuid") IsNot Nothing Then
            sKey = Session("TC1_AJAX_LinkFileGuid")
            Dim gKey As Guid
            If Guid.TryParse(sKey, gKey) Then
                ' GUID literal syntax differs by provider: SQL gets the braced value inside
                ' quotes, while other providers get the braces alone.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sBilled = mdlGProc.gf_ExecuteQueryScalar("SELECT TEBillStatus FROM TimeEntry WHERE TEID =  '{" & sKey & "}';", Session("cnGlobal"))
                Else
                    sBilled = mdlGProc.gf_ExecuteQueryScalar("SELECT TEBillStatus FROM TimeEntry WHERE TEID = {" & sKey & "};", Session("cnGlobal"))
                End If
            End If
        End If
        ' A selected grid row takes precedence. Its bill status comes from cell 13, the fourteenth
        ' column, and replaces any value read above.
        If gridTE.SelectedItem IsNot Nothing Then
            sBilled = gridTE.SelectedItem.Cells(13).Text
        End If
        MyScript = New StringBuilder
        MyScript.Append("<script language=javascript> ")
        MyScript.Append("function openWindow() {")
        ' Values go through fp_ScriptUrlValue because they sit in a query string inside a
        ' single-quoted script string.
        MyScript.Append("var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & fp_ScriptUrlValue(sKey))
        MyScript.Append("&Type=" & 2 & "&Billed=" & fp_ScriptUrlValue(sBilled) & "'")
        MyScript.Append(",'FileAttach',")
        MyScript.Append("'status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1,width=630');")
        MyScript.Append("Wnd.focus();")
        MyScript.Append("return false;")
        MyScript.Append("}")
        MyScript.Append("openWindow();")
        MyScript.Append("</script>")

        ' Without a key nothing is registered, so the click has no visible effect. The fixed key
        ' MyWin allows only one such script block per request.
        If sKey <> "" Then
            Me.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.TC1_AJAX), "MyWin", MyScript.ToString)
        End If

    End Sub

    ''' <summary>
    ''' A null value becomes empty. The value is URL-encoded first so it forms a valid query
    ''' component, then script-encoded so quotes and backslashes cannot end the surrounding string
    ''' literal; for example, 'a b' becomes 'a+b'.
    ''' </summary>
    Private Function fp_ScriptUrlValue(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(If(value, "")))
    End Function

End Class
