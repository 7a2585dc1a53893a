' Loads the project field captions from the CustomLabel table into Session and writes them, along
' with other label text already in Session, onto this page's labels, checkboxes and links.
' fp_GetProjectCustomLabel first seeds default captions and empty field types, then overwrites
' them from the rows whose cTableName is 'Project', so any field without a row keeps its default.
' Page text is built from Session after the read, and values such as gs_Project_CusLabels_0,
' Client_CustomLabel and Budget_CustomLabel are only read here, never set. fp_HideShowControls
' stands apart and switches the group and clone controls from two Session permission flags.
Imports System.Data.OleDb

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Session slots 1 to 7 hold the Other field captions, and slots 8 to 15 hold the fixed fields
    ''' (state, zip, the two taxes, code, phase, due date, PO number). The defaults must be written
    ''' before the query so that a missing row or a null caption still leaves text to show.
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()
        Dim oCmd As OleDbCommand = Nothing
        Dim oDR As OleDbDataReader = Nothing
        Dim lsSql As String = String.Empty

        Session("gs_Project_CusLabels_1") = "Custom 1"
        Session("gs_Project_CusLabels_2") = "Custom 2"
        Session("gs_Project_CusLabels_3") = "Custom 3"
        Session("gs_Project_CusLabels_4") = "Custom 4"
        Session("gs_Project_CusLabels_5") = "Custom 5"
        Session("gs_Project_CusLabels_6") = "Custom 6"
        Session("gs_Project_CusLabels_7") = "Custom 7"
        Session("gs_Project_CusLabels_8") = "State"
        Session("gs_Project_CusLabels_9") = "Zip"
        Session("gs_Project_CusLabels_10") = "Main Service Tax"
        Session("gs_Project_CusLabels_11") = "Main Expense Tax"
        Session("gs_Project_CusLabels_12") = "Code"
        Session("gs_Project_CusLabels_13") = "Phase"
        Session("gs_Project_CusLabels_14") = "Due Date"
        Session("gs_Project_CusLabels_15") = "PO Number"

        ' These are cleared on every call, so a field type loaded earlier in the session does not
        ' linger once its row is gone from the table.
        Session("ProjOther1Type") = ""
        Session("ProjOther2Type") = ""
        Session("ProjOther3Type") = ""
        Session("ProjOther4Type") = ""
        Session("ProjOther5Type") = ""
        Session("ProjOther6Type") = ""
        Session("ProjOther7Type") = ""

        lsSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType,UIType FROM CustomLabel WHERE cTableName = 'Project'"
        ' The command runs on the connection held in Session("cnGlobal"). If that connection
        ' cannot run it, ExecuteReader throws and the exception goes to the Catch below.
        oCmd = New OleDbCommand(lsSql, Session("cnGlobal"))
        Try
            oDR = oCmd.ExecuteReader()
            While oDR.Read
                ' Appending "" turns a DBNull name into an empty string before ToUpper. Because
                ' matching is upper-case, a stored "other1" or "Other1" both reach the OTHER1
                ' branch. Names with no Case are skipped.
                Select Case (oDR.Item("cFieldName") & "").ToUpper
                    Case "OTHER1"
                        ' Only a null caption keeps the default. An empty string from the table
                        ' does replace it, and the later Trim checks then leave that label's
                        ' designer text on the page.
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_1") = oDR.Item("cFieldCaption")
                        End If
                        ' A null type becomes "". UIType goes to ViewState rather than Session, so
                        ' it belongs to this page's postbacks only.
                        Session("ProjOther1Type") = oDR.Item("cFieldType") & ""
                        ViewState("UITypeOther1") = oDR.Item("UIType") & ""

                    Case "OTHER2"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_2") = oDR.Item("cFieldCaption")
                        End If
                        Session("ProjOther2Type") = oDR.Item("cFieldType") & ""
                        ViewState("UITypeOther2") = oDR.Item("UIType") & ""

                    Case "OTHER3"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_3") = oDR.Item("cFieldCaption")
                        End If
                        Session("ProjOther3Type") = oDR.Item("cFieldType") & ""
                        ViewState("UITypeOther3") = oDR.Item("UIType") & ""

                    Case "OTHER4"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_4") = oDR.Item("cFieldCaption")
                        End If
                        Session("ProjOther4Type") = oDR.Item("cFieldType") & ""
                        ViewState("UITypeOther4") = oDR.Item("UIType") & ""

                    Case "OTHER5"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_5") = oDR.Item("cFieldCaption")
                        End If
                        Session("ProjOther5Type") = oDR.Item("cFieldType") & ""
                        ViewState("UITypeOther5") = oDR.Item("UIType") & ""

                    Case "OTHER6"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_6") = oDR.Item("cFieldCaption")
                        End If
                        Session("ProjOther6Type") = oDR.Item("cFieldType") & ""
                        ViewState("UITypeOther6") = oDR.Item("UIType") & ""

                    Case "OTHER7"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_7") = oDR.Item("cFieldCaption")
                        End If
                        Session("ProjOther7Type") = oDR.Item("cFieldType") & ""
                        ViewState("UITypeOther7") = oDR.Item("UIType") & ""

                    ' For the fixed fields only the caption is read; cFieldType and UIType are
                    ' ignored.
                    Case "STATE LABEL"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_8") = oDR.Item("cFieldCaption")
                        End If

                    Case "ZIP LABEL"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_9") = oDR.Item("cFieldCaption")
                        End If

                    Case "MAIN SERVICE TAX (MST)"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_10") = oDR.Item("cFieldCaption")
                        End If

                    Case "MAIN EXPENSE TAX (MET)"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_11") = oDR.Item("cFieldCaption")
                        End If

                    Case "CODE"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_12") = oDR.Item("cFieldCaption")
                        End If

                    Case "PHASE"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_13") = oDR.Item("cFieldCaption")
                        End If

                    Case "DUE DATE"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_14") = oDR.Item("cFieldCaption")
                        End If

                    Case "PO NUMBER"
                        If Not IsDBNull(oDR.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_15") = oDR.Item("cFieldCaption")
                        End If


                End Select

            End While

            ' These texts use gs_Project_CusLabels_0, which this method reads but never sets.
            Label71.Text = Session("gs_Project_CusLabels_0") & " Retainer Paid"
            Label64.Text = Session("gs_Project_CusLabels_0") & " Retainer Avail"
            ' The three Budget_CustomLabel assignments just below overwrite these checkbox texts,
            ' so only those reach the page.
            chkUseEmpfromBudg.Text = "Budgeted " & Session("gs_Employee_CusLabels_0") & " Only"
            chkUse_ACfromBudgetOnly.Text = "Budgeted " & Session("Activity_CustomLabel") & " Only"
            chkUse_ECfromBudgetOnly.Text = "Budgeted " & Session("EC_CustomLabel") & " Only"

            cmdAddNewClient.ToolTip = "Add a New " & Session("Client_CustomLabel")
            ' This text is replaced again after the Try by the "... List..." form.
            lnklistClient.Text = "List " & Session("Client_CustomLabel")
            chkUse_ACfromBudgetOnly.Text = Session("Budget_CustomLabel") & "ed Activity Only"
            chkUse_ECfromBudgetOnly.Text = Session("Budget_CustomLabel") & "ed Expenses Only"
            chkUseEmpfromBudg.Text = Session("Budget_CustomLabel") & "ed " & Session("gs_Employee_CusLabels_0") & " Only"

        Catch ex As Exception
            ' After an exception the texts inside the Try are left unset. The code after End Try
            ' still runs on whatever Session holds, which is at least the defaults written above.
            gp_ExceptionHandler(ex)
        Finally
            ' oDR is still Nothing when ExecuteReader threw, hence the check. oCmd is created
            ' before the Try and is always set here.
            If oDR IsNot Nothing Then oDR.Close()
            oDR = Nothing
            oCmd.Dispose()
            oCmd = Nothing
            lsSql = Nothing
        End Try

        If Session("gs_Project_CusLabels_0") <> "" Then
            lblProject.Text = Session("gs_Project_CusLabels_0") & " ID:"
        End If

        ' And evaluates both sides. The text needs both the project label and slot 12; for example
        ' "Job" and "Code" give "Job Code:".
        If Session("gs_Project_CusLabels_12") <> "" And Session("gs_Project_CusLabels_0") <> "" Then
            lblProjCode.Text = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_12") & ":"
        End If

        ' Slot 0 is tested here but not used in the text. The later slot 13 check sets the same
        ' text without it, so in effect only slot 13 decides.
        If Session("gs_Project_CusLabels_13") <> "" And Session("gs_Project_CusLabels_0") <> "" Then
            lblProjPhase.Text = Session("gs_Project_CusLabels_13") & ":"
        End If

        ' Only zip is trimmed, so a caption of spaces skips the zip label but still sets the state
        ' label to "  :".
        If Trim(Session("gs_Project_CusLabels_9")) <> "" Then
            lblProjZip.Text = Session("gs_Project_CusLabels_9") & ":"
        End If
        If Session("gs_Project_CusLabels_8") <> "" Then
            lblProjState.Text = Session("gs_Project_CusLabels_8") & ":"
        End If

        ' Runs even after an exception, so the client link text never depends on the Try
        ' finishing.
        lnklistClient.Text = Session("Client_CustomLabel") & " List..."
        lblProjSettelement.Text = Session("gs_Project_CusLabels_0") & "  Settlement %: "
        chkProjectIsPhase.Text = "Set this " & Session("gs_Project_CusLabels_0") & " as Phase of:"
        Label77.Text = "% of Total " & Session("gs_Project_CusLabels_0") & ":"
        chkProjectMemo.Text = "Use " & Session("gs_Project_CusLabels_0") & " Memo on Invoices"

        ' Appending "" lets Trim work on a missing Session value. A blank caption keeps the
        ' designer text instead of showing a bare ":".
        If Trim(Session("gs_Project_CusLabels_1") & "") <> "" Then
            lblProjOther1.Text = Session("gs_Project_CusLabels_1") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_2") & "") <> "" Then
            lblProjOther2.Text = Session("gs_Project_CusLabels_2") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_3") & "") <> "" Then
            lblProjOther3.Text = Session("gs_Project_CusLabels_3") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_4") & "") <> "" Then
            lblProjOther4.Text = Session("gs_Project_CusLabels_4") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_5") & "") <> "" Then
            lblProjOther5.Text = Session("gs_Project_CusLabels_5") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_6") & "") <> "" Then
            lblProjOther6.Text = Session("gs_Project_CusLabels_6") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_7") & "") <> "" Then
            lblProjOther7.Text = Session("gs_Project_CusLabels_7") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_10") & "") <> "" Then
            lblProjMST.Text = Session("gs_Project_CusLabels_10") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_11") & "") <> "" Then
            lblProjMET.Text = Session("gs_Project_CusLabels_11") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_14") & "") <> "" Then
            lblProjDueDate.Text = Session("gs_Project_CusLabels_14") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_13") & "") <> "" Then
            lblProjPhase.Text = Session("gs_Project_CusLabels_13") & ":"
        End If
        If Trim(Session("gs_Project_CusLabels_15") & "") <> "" Then
            ' Label12 carries the PO number caption from slot 15.
            Label12.Text = Session("gs_Project_CusLabels_15") & ":"
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables the group and clone controls on the server. For the group button it also
    ''' registers a startup script that sets the disabled state of the element with id 'cmdGroup' in
    ''' the browser.
    ''' </summary>
    Private Sub fp_HideShowControls()

        If Session("AllowGroupToUse_Proj") = True Then
            ' Both branches use the same type and key. ClientScript registers a type/key pair once
            ' per page, so only one script of this name is rendered per request.
            Me.Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> document.getElementById('cmdGroup').disabled = false; </script>")
        Else
            Me.Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectEdit), "Alert Message", "<script language=Javascript> document.getElementById('cmdGroup').disabled = true; </script>")
        End If
        ' The group button and link both follow the single AllowGroupToUse_Proj flag, matching the
        ' script above.
        cmdGroup.Enabled = Session("AllowGroupToUse_Proj")
        lnkGroup.Enabled = Session("AllowGroupToUse_Proj")

        ' Cloning is tied to the add-new permission, so a user who cannot add a project cannot
        ' clone one either.
        cmdClone.Enabled = Session("AllowAddNew_Proj")
        lnkClone.Enabled = Session("AllowAddNew_Proj")

    End Sub

End Class
