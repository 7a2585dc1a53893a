' Code-behind for a report page that loads user-defined captions from the CustomLabel table into
' Session, then swaps those captions into report column headings in place of built-in entity
' names. fp_GetCustomLabel must run for a group before fp_CustomLabelFieldHeadings can show that
' group's captions, because the two methods share state only through Session keys. The rest of the
' file wires the page's controls. It sets the click scripts for the add-report controls according
' to security settings, forwards dropdown and button events to shared helpers, and keeps each
' range/discrete filter pair in step.
Imports System.Web.UI.WebControls

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills one group of Session keys chosen by pLabelName, writing one key per custom field. Each
    ''' key first gets a default caption ("Flag1", "Custom 1", ...), which is kept unless the query
    ''' returns a non-blank caption. A pLabelName that matches no Case writes nothing. The parameter
    ''' is ByRef, but the method never assigns it.
    ''' </summary>
    Private Sub fp_GetCustomLabel(ByRef pLabelName As String)

        Dim cmdObj As OleDb.OleDbCommand
        Dim sSql As String
        Dim sValue As String = ""

        ' One command object is reused for every query in the chosen group, and only CommandText
        ' changes between queries. It runs on the connection stored in Session("cnGlobal"), which
        ' must already be open, because ExecuteScalar on a closed OleDb connection throws.
        cmdObj = New OleDb.OleDbCommand
        cmdObj.Connection = Session("cnGlobal")

        Select Case pLabelName

            ' Expense Log captions go into Session keys ELCustomLabelFlag1 to ELCustomLabelFlag3,
            ' taken from CustomLabel rows whose cFieldName is Flag1 to Flag3.
            Case "ELCustomLabelFlag"
                ' The default is written before the query so the key always holds a value, even
                ' when no row exists.
                Session("ELCustomLabelFlag1") = "Flag1"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag1'"
                cmdObj.CommandText = sSql
                ' ExecuteScalar returns Nothing when no row matches, and concatenating with ""
                ' turns that into an empty string so Trim cannot fail. For example, with no
                ' 'Flag2' row, Session("ELCustomLabelFlag2") stays "Flag2".
                sValue = (cmdObj.ExecuteScalar & "")
                ' A caption that is empty or only spaces counts as unset, so the default stays. A
                ' non-blank caption is stored untrimmed.
                If Not sValue.Trim = "" Then
                    Session("ELCustomLabelFlag1") = sValue
                End If

                Session("ELCustomLabelFlag2") = "Flag2"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag2'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("ELCustomLabelFlag2") = sValue
                End If

                Session("ELCustomLabelFlag3") = "Flag3"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag3'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("ELCustomLabelFlag3") = sValue
                End If


            ' Employee captions fill keys _1 to _5 from fields Other1 to Other5. The case does not
            ' set the _0 key, which fp_CustomLabelFieldHeadings reads as the Employee entity name.
            Case "gs_Employee_CusLabels"

                Session("gs_Employee_CusLabels_1") = "Custom 1"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other1'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Employee_CusLabels_1") = sValue
                End If
                Session("gs_Employee_CusLabels_2") = "Custom 2"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other2'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Employee_CusLabels_2") = sValue
                End If
                Session("gs_Employee_CusLabels_3") = "Custom 3"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other3'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Employee_CusLabels_3") = sValue
                End If

                Session("gs_Employee_CusLabels_4") = "Custom 4"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other4'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Employee_CusLabels_4") = sValue
                End If
                Session("gs_Employee_CusLabels_5") = "Custom 5"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other5'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Employee_CusLabels_5") = sValue
                End If

            ' Project has seven custom fields (Other1 to Other7), more than Employee or Client.
            ' Each key is paired by number with its Other field.
            Case "gs_Project_CusLabels"

                Session("gs_Project_CusLabels_1") = "Custom 1"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other1'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Project_CusLabels_1") = sValue
                End If

                Session("gs_Project_CusLabels_2") = "Custom 2"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other2'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Project_CusLabels_2") = sValue
                End If

                Session("gs_Project_CusLabels_3") = "Custom 3"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other3'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Project_CusLabels_3") = sValue
                End If

                Session("gs_Project_CusLabels_4") = "Custom 4"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other4'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Project_CusLabels_4") = sValue
                End If

                Session("gs_Project_CusLabels_5") = "Custom 5"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other5'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Project_CusLabels_5") = sValue
                End If

                Session("gs_Project_CusLabels_6") = "Custom 6"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other6'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Project_CusLabels_6") = sValue
                End If

                Session("gs_Project_CusLabels_7") = "Custom 7"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other7'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("gs_Project_CusLabels_7") = sValue
                End If


            ' Client captions use the key prefix Client_CustomLabel_, while
            ' fp_CustomLabelFieldHeadings reads the unsuffixed key Client_CustomLabel as the
            ' Client entity name.
            Case "Client_CustomLabel"
                Session("Client_CustomLabel_1") = "Custom 1"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other1'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("Client_CustomLabel_1") = sValue
                End If

                Session("Client_CustomLabel_2") = "Custom 2"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other2'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("Client_CustomLabel_2") = sValue
                End If

                Session("Client_CustomLabel_3") = "Custom 3"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other3'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("Client_CustomLabel_3") = sValue
                End If

                Session("Client_CustomLabel_4") = "Custom 4"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other4'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("Client_CustomLabel_4") = sValue
                End If

                Session("Client_CustomLabel_5") = "Custom 5"
                sSql = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other5'"
                cmdObj.CommandText = sSql
                sValue = (cmdObj.ExecuteScalar & "")
                If Not sValue.Trim = "" Then
                    Session("Client_CustomLabel_5") = sValue
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Sets the client-side onclick of both add-report controls. With permission, a click opens a
    ''' fixed-size upload popup; without it, a click shows an alert. In both cases the script ends
    ''' with "return false", so the click never posts back.
    ''' </summary>
    Private Sub fp_AddAttributes()
        Dim sScript As String
        ' The query string passes Source=ReportCenter and Type=21 to the upload page. The integer
        ' is concatenated straight into the URL text.
        sScript = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?Source=ReportCenter&Type=" & 21 & "'"
        sScript = sScript & ",'FileUpload',"
        sScript = sScript & "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=480, " &
                            "Height = 240 '); Nwnd.focus();return false;"

        ' Both security checks must pass to get the upload script; if either returns False, both
        ' controls get the alert instead.
        If Not mdlGProc.gf_GetSingleSecuritySetting(18, 0, 5) OrElse Not mdlGProc.gf_GetSingleSecuritySetting(18, 3, 5) Then
            cmdAddReports.Attributes.Add("onclick", "javascript:alert('You do not have proper permissions to add custom reports.');return false;")
            lnkAddreports.Attributes.Add("onclick", "javascript:alert('You do not have proper permissions to add custom reports.');return false;")
        Else
            cmdAddReports.Attributes.Add("onclick", sScript)
            lnkAddreports.Attributes.Add("onclick", sScript)
        End If

    End Sub
    ''' <summary>
    ''' Passes the changed dropdown itself to fp_FillCombos so the shared routine can tell which
    ''' field changed. DirectCast throws if sender is not a DropDownList.
    ''' </summary>
    Protected Sub cmbField7_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField7.SelectedIndexChanged
        If DirectCast(sender, DropDownList).SelectedValue IsNot Nothing Then
            fp_FillCombos(sender)
        End If
    End Sub
    ''' <summary>
    ''' Same forwarding as cmbField7, but for cmbField8.
    ''' </summary>
    Protected Sub cmbField8_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField8.SelectedIndexChanged
        If DirectCast(sender, DropDownList).SelectedValue IsNot Nothing Then
            fp_FillCombos(sender)
        End If
    End Sub
    ''' <summary>
    ''' Both select-items buttons share fp_ShowFilterGrid, and the sender tells it which filter
    ''' group (5 or 6) to work on.
    ''' </summary>
    Protected Sub btnSelectItems5_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems5.Click
        fp_ShowFilterGrid(sender)
    End Sub

    Protected Sub btnSelectItems6_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems6.Click
        fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Switches filter group 5 to range mode. The From/To text boxes follow the option's state, but
    ''' the two list image buttons are set to True whatever that state is. The discrete option is
    ''' set to the opposite state, and its text box and select button follow it. Setting Checked
    ''' from code does not raise OptDiscrete5_CheckedChanged, so this handler sets the whole group's
    ''' state itself.
    ''' </summary>
    Protected Sub OptRange5_CheckedChanged(sender As Object, e As EventArgs) Handles OptRange5.CheckedChanged
        TxtFrom5.Enabled = OptRange5.Checked
        TxtTo5.Enabled = OptRange5.Checked
        ImgListFrom5.Enabled = True
        ImgListTo5.Enabled = True


        OptDiscrete5.Checked = Not OptRange5.Checked
        txtDiscrete5.Enabled = OptDiscrete5.Checked
        btnSelectItems5.Enabled = OptDiscrete5.Checked

        ' Only the range handler calls fp_RemoveDataTbl, passing the group suffix; the discrete
        ' handler does not.
        fp_RemoveDataTbl("5")

        ' Group 5 is tied to chk7. Choosing range mode always ticks it, and the discrete handler
        ' leaves it unchanged.
        chk7.Checked = True
    End Sub
    ''' <summary>
    ''' Mirror of OptRange5_CheckedChanged for filter group 6, which is tied to chk8 and suffix "6".
    ''' </summary>
    Protected Sub OptRange6_CheckedChanged(sender As Object, e As EventArgs) Handles OptRange6.CheckedChanged
        TxtFrom6.Enabled = OptRange6.Checked
        TxtTo6.Enabled = OptRange6.Checked
        ImgListFrom6.Enabled = True
        ImgListTo6.Enabled = True

        OptDiscrete6.Checked = Not OptRange6.Checked
        txtDiscrete6.Enabled = OptDiscrete6.Checked
        btnSelectItems6.Enabled = OptDiscrete6.Checked

        fp_RemoveDataTbl("6")

        chk8.Checked = True
    End Sub

    ''' <summary>
    ''' Switches group 5 to discrete mode. The range text boxes are enabled only when discrete is
    ''' unchecked, but the list image buttons are always disabled here. The range option is set to
    ''' the opposite state, again without raising its own event.
    ''' </summary>
    Protected Sub OptDiscrete5_CheckedChanged(sender As Object, e As EventArgs) Handles OptDiscrete5.CheckedChanged
        TxtFrom5.Enabled = Not OptDiscrete5.Checked
        TxtTo5.Enabled = Not OptDiscrete5.Checked
        ImgListFrom5.Enabled = False
        ImgListTo5.Enabled = False

        OptRange5.Checked = Not OptDiscrete5.Checked
        txtDiscrete5.Enabled = OptDiscrete5.Checked
        btnSelectItems5.Enabled = OptDiscrete5.Checked


    End Sub

    ''' <summary>
    ''' Mirror of OptDiscrete5_CheckedChanged for filter group 6.
    ''' </summary>
    Protected Sub OptDiscrete6_CheckedChanged(sender As Object, e As EventArgs) Handles OptDiscrete6.CheckedChanged
        TxtFrom6.Enabled = Not OptDiscrete6.Checked
        TxtTo6.Enabled = Not OptDiscrete6.Checked
        ImgListFrom6.Enabled = False
        ImgListTo6.Enabled = False

        OptRange6.Checked = Not OptDiscrete6.Checked
        txtDiscrete6.Enabled = OptDiscrete6.Checked
        btnSelectItems6.Enabled = OptDiscrete6.Checked


    End Sub

    ''' <summary>
    ''' Rewrites pColumnHeader in place by replacing built-in token names with the captions held in
    ''' Session. The order of the checks matters. Numbered tokens such as "ProjectOther1" are
    ''' replaced before the bare entity names, because replacing "Project" first would break them
    ''' apart. Each replacement also runs over text inserted by earlier ones, so a caption that
    ''' contains a later token (for example "Client") is replaced again.
    ''' </summary>
    Private Sub fp_CustomLabelFieldHeadings(ByRef pColumnHeader As String)

        ' Worked example: header "ProjectOther2 Total" with gs_Project_CusLabels_0 = "Job" and
        ' gs_Project_CusLabels_2 = "Region" becomes "Job Region Total". Later, the "Project" check
        ' finds nothing left to replace.
        If pColumnHeader.Contains("ProjectOther1") Then
            ' The entity name and the field caption are joined with a single space. With &, a
            ' Session key that was never set adds an empty string, so the result starts with a
            ' space.
            pColumnHeader = pColumnHeader.Replace("ProjectOther1", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"))
        End If

        If pColumnHeader.Contains("ProjectOther2") Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther2", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"))
        End If

        If pColumnHeader.Contains("ProjectOther3") Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther3", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"))
        End If

        If pColumnHeader.Contains("ProjectOther4") Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther4", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"))
        End If

        If pColumnHeader.Contains("ProjectOther5") Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther5", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"))
        End If

        If pColumnHeader.Contains("ProjectOther6") Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther6", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"))
        End If

        If pColumnHeader.Contains("ProjectOther7") Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther7", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7"))
        End If

        ' Client tokens take their entity name from Session("Client_CustomLabel") rather than from
        ' a _0 key.
        If pColumnHeader.Contains("ClientOther1") Then
            pColumnHeader = pColumnHeader.Replace("ClientOther1", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"))
        End If

        If pColumnHeader.Contains("ClientOther2") Then
            pColumnHeader = pColumnHeader.Replace("ClientOther2", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"))
        End If

        If pColumnHeader.Contains("ClientOther3") Then
            pColumnHeader = pColumnHeader.Replace("ClientOther3", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"))
        End If

        If pColumnHeader.Contains("ClientOther4") Then
            pColumnHeader = pColumnHeader.Replace("ClientOther4", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"))
        End If

        If pColumnHeader.Contains("ClientOther5") Then
            pColumnHeader = pColumnHeader.Replace("ClientOther5", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5"))
        End If

        ' Employee tokens use the prefix "EmpOther", unlike the Project and Client tokens, which
        ' spell out the entity name.
        If pColumnHeader.Contains("EmpOther1") Then
            pColumnHeader = pColumnHeader.Replace("EmpOther1", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"))
        End If

        If pColumnHeader.Contains("EmpOther2") Then
            pColumnHeader = pColumnHeader.Replace("EmpOther2", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"))
        End If

        If pColumnHeader.Contains("EmpOther3") Then
            pColumnHeader = pColumnHeader.Replace("EmpOther3", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"))
        End If

        If pColumnHeader.Contains("EmpOther4") Then
            pColumnHeader = pColumnHeader.Replace("EmpOther4", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"))
        End If

        If pColumnHeader.Contains("EmpOther5") Then
            pColumnHeader = pColumnHeader.Replace("EmpOther5", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5"))
        End If

        ' From here on, whole entity words are replaced by a single caption with no field suffix.
        ' The Session object is passed straight to Replace, and a key that is not set gives
        ' Nothing, which removes the word from the header.
        If pColumnHeader.Contains("Activity") Then
            pColumnHeader = pColumnHeader.Replace("Activity", Session("Activity_CustomLabel"))
        End If

        ' "Expense" is replaced here and checked again further down. The second pass only changes
        ' the header if the inserted EC_CustomLabel caption itself contains "Expense".
        If pColumnHeader.Contains("Expense") Then
            pColumnHeader = pColumnHeader.Replace("Expense", Session("EC_CustomLabel"))
        End If

        ' This runs after every "ProjectOther" replacement, so it only reaches plain "Project"
        ' text, including any that an earlier caption inserted.
        If pColumnHeader.Contains("Project") Then
            pColumnHeader = pColumnHeader.Replace("Project", Session("gs_Project_CusLabels_0"))
        End If

        If pColumnHeader.Contains("Client") Then
            pColumnHeader = pColumnHeader.Replace("Client", Session("Client_CustomLabel"))
        End If

        If pColumnHeader.Contains("Employee") Then
            pColumnHeader = pColumnHeader.Replace("Employee", Session("gs_Employee_CusLabels_0"))
        End If

        If pColumnHeader.Contains("Vendor") Then
            pColumnHeader = pColumnHeader.Replace("Vendor", Session("VNDRCustonLabel"))
        End If

        If pColumnHeader.Contains("Budget") Then
            pColumnHeader = pColumnHeader.Replace("Budget", Session("Budget_CustomLabel"))
        End If

        ' Both spellings map to TECustomLabel. "TimeEntry" is checked first, and "Time Entry" then
        ' catches the spaced form.
        If pColumnHeader.Contains("TimeEntry") Then
            pColumnHeader = pColumnHeader.Replace("TimeEntry", Session("TECustomLabel"))
        End If

        If pColumnHeader.Contains("Time Entry") Then
            pColumnHeader = pColumnHeader.Replace("Time Entry", Session("TECustomLabel"))
        End If

        ' The Expense Log tokens come in both the joined and the spaced spelling, the same as Time
        ' Entry, and both map to ELCustomLabel.
        If pColumnHeader.Contains("ExpLog") Then
            pColumnHeader = pColumnHeader.Replace("ExpLog", Session("ELCustomLabel"))
        End If

        If pColumnHeader.Contains("Exp Log") Then
            pColumnHeader = pColumnHeader.Replace("Exp Log", Session("ELCustomLabel"))
        End If


        ' Second "Expense" pass, applied after the Time Entry and Expense Log replacements.
        If pColumnHeader.Contains("Expense") Then
            pColumnHeader = pColumnHeader.Replace("Expense", Session("EC_CustomLabel"))
        End If


        ' "Purchase Order" is checked last, so any "Purchase Order" text inserted by an earlier
        ' caption is also replaced.
        If pColumnHeader.Contains("Purchase Order") Then
            pColumnHeader = pColumnHeader.Replace("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If

    End Sub

End Class
