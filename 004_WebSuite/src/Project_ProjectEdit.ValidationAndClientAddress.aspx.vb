' Checks the project edit form before it is saved and fills empty address, terms and currency
' fields from the chosen client. The validation function normalises the amount boxes, then runs an
' ordered chain of checks; each failure registers a JavaScript alert and returns True. The
' client-address routine reads the client row by the ID typed in the client box. It then resolves
' the term and currency IDs into the display values used by the two dropdowns, and writes only to
' controls, so nothing reaches the database until the user saves.
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Math

Partial Public Class Project_ProjectEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' True means a problem was found and an alert script was registered. Reaching the end without
    ''' a Return gives VB's default False.
    ''' </summary>
    Private Function ff_IsPartialEntry() As Boolean
        ' A blank amount becomes a formatted zero first, so the conversions below always get text
        ' to work on.
        If Trim(txtContractAmt.Text) = "" Then txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
        Dim sTemp As String = ""
        sTemp = gf_ConvertUSNumToGlobalDecimal(txtContractAmt.Text)
        ' Numeric input is reformatted as currency. Anything else is reset to zero, so the later
        ' CDec calls on txtContractAmt.Text see formatted currency text.
        If IsNumeric(sTemp) = True Then
            ' CDec parses the text, and the assignment turns the decimal back into a string for
            ' sTemp.
            sTemp = CDec(sTemp)
            txtContractAmt.Text = FormatCurrency(sTemp, gs_DecimalPlacesForAmounts)
        Else
            txtContractAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
            sTemp = "0"
        End If
        ' Only negative amounts are rejected here. For example, "-5" alerts and returns True,
        ' while "0" passes and is judged later by contract type.
        If CDec(sTemp) < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('You need to specify a contract amount greater than zero.'); </script>")
            Return True
        End If

        ' The settlement, labor and expense boxes are only defaulted to zero and not checked
        ' further.
        If Trim(txtProjectSettelementAmt.Text) = "" Then
            txtProjectSettelementAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
        End If
        If Trim(txtLaborAmt.Text) = "" Then txtLaborAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)
        If Trim(txtExpAmt.Text) = "" Then txtExpAmt.Text = FormatCurrency(0, gs_DecimalPlacesForAmounts)

        ' The ElseIf chain runs in order, so only the first failing rule shows an alert.
        If Trim(txtCode.Text) = "" Or Trim(txtName.Text) = "" Or Trim(txtClientAjax.Text) = "" Or Trim(txtMangr.Text).ToString = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('The following fields are required when entering or modifying a " & Session("gs_Project_CusLabels_0") & ":\n" & Session("gs_Project_CusLabels_0") & " Code, " & Session("gs_Project_CusLabels_0") & " Name, Client, Contract Type, " & Session("gs_Project_CusLabels_0") & " Manager, and " & Session("gs_Project_CusLabels_0") & " Status.'); </script>")
            Return True
        ElseIf Not Trim(cmbContractType.SelectedItem.Text) = "Recurring" And Not Trim(cmbContractType.SelectedItem.Text) = "Hourly" And Not Trim(cmbContractType.SelectedItem.Text) = "Marketing" _
                And Not Trim(cmbContractType.SelectedItem.Text) = "Overhead" And (Trim(cmbContractType.SelectedItem.Text) = "" Or Trim(cmbContractType.SelectedItem.Text) = "0") Then
            ' A blank or "0" contract type selection reaches this branch and stops the save.
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('You need to specify a contract amount greater than zero.'); </script>")
            Return True
        ElseIf Trim(cmbContractType.SelectedItem.Text) = "Fixed" And CDec(txtContractAmt.Text) <= 0 Then
            ' Fixed contracts need an amount strictly above zero, so a formatted zero fails here.
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('You need to specify a contract amount greater than zero.'); </script>")
            Return True
        ElseIf Trim(cmbStatus.SelectedItem.Text) = "Archived" Then
            'If the status is changed to archived, display warning to run archive restore
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('You cannot assign the Archive status to a " & Session("gs_Project_CusLabels_0") & ". In order to archive project, run Archive Restore in WebSuite application.'); </script>")
            ' Archived is not allowed as a status from this page.
            Return True     '// 2.02.001
        ElseIf (Trim(cmbContractType.SelectedItem.Text) = "Percentage" Or Trim(cmbContractType.SelectedItem.Text) = "Recurring With Cap" _
                                          Or Trim(cmbContractType.SelectedItem.Text) = "Hourly Not to Exceed") _
                                          AndAlso CDec(txtContractAmt.Text) <= 0 Then
            ' These three contract types also need a positive contract amount.
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('You need to specify a contract amount greater than zero.'); </script>")
            Return True
        ElseIf Trim(cmbContractType.SelectedValue) = "Cost + Fixed Fee" AndAlso ((CDec(txtContractAmt.Text) <= 0) Or (Val(txtFixedFee.Text) <= 0)) Then
            ' This branch matches on SelectedValue, not the item text. Val reads only leading
            ' digits, so a fee typed as "1,500" counts as 1.
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('The contract type selected is Cost + Fixed Fee. You need to specify a contract and Fixed Fee amount greater than zero.' ); </script>")
            Return True     '// 2.02.001
        ElseIf fp_CheckPhasedProject() = False Then
            'Do Nothing.
        End If
    End Function

    Private Sub fp_defaultValues()
        If chkProjectIsPhase.Checked <> True Then chkProjectIsPhase.Checked = False
    End Sub

#Region "Not used for Version 1"

    ''' <summary>
    ''' Counts Project rows with the trimmed ID. A count above zero alerts and returns True.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        Dim cmd As OleDb.OleDbCommand

        ' OLE DB binds ? by position, so the parameter name does not affect matching.
        cmd = New OleDb.OleDbCommand("SELECT Count(*) FROM Project WHERE ProjectID=?", Session("cnGlobal"))
        cmd.Parameters.AddWithValue("@ProjectID", Trim(ProjID))
        Try
            ' If the query throws, the empty Catch lets the function end with its default False.
            If cmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.Project_ProjectEdit), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("gs_Project_CusLabels_0") & " ID. Code and phase combination must be unique.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            ' Finally disposes the command on every path, including after either Return.
            cmd.Dispose()
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Fills each empty address field from the client record and resolves the client's term and
    ''' currency into dropdown selections.
    ''' </summary>
    Private Sub fp_UseClientAddress()
        'Use this sub to fill in missing project address information with client address.
        'Only use the clients address information if there is no information entered on the project.

        'NOTE - this information will not be saved on the project until the user clicks save.

        Dim sSQL As String
        Dim dt As DataTable

        'Get the address, terms, and currency info for the selected client
        sSQL = "SELECT ClientStreet, ClientStreet2, ClientCity, ClientState, ClientZip, ClientCountry,ClientOther1,ClientOther2, TermID, CurrencyID "
        ' Single quotes in the client ID are doubled so the quoted literal stays intact.
        sSQL = sSQL & "FROM Client WHERE ClientID = '" & Trim(txtClientAjax.Text).Replace("'", "''") & "';"

        dt = New DataTable
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSQL, 1, 10, 10, True)

        ' With no matching client, every field is left as the user entered it.
        If dt.Rows.Count > 0 Then
            'Plug in the client address if no value is on the Project
            If Trim(txtStreet.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientStreet")) Then
                ' A field is filled only when it is blank after trimming and the client value is
                ' not DBNull, so user entries are never overwritten.
                txtStreet.Text = dt.Rows(0).Item("ClientStreet")
            End If
            If Trim(txtStreet2.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientStreet2")) Then
                txtStreet2.Text = dt.Rows(0).Item("ClientStreet2")
            End If
            If Trim(txtCity.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientCity")) Then
                txtCity.Text = dt.Rows(0).Item("ClientCity")
            End If
            If Trim(txtState.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientState")) Then
                txtState.Text = dt.Rows(0).Item("ClientState")
            End If
            If Trim(txtZip.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientZip")) Then
                txtZip.Text = dt.Rows(0).Item("ClientZip")
            End If
            If Trim(txtCountry.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientCountry")) Then
                txtCountry.Text = dt.Rows(0).Item("ClientCountry")
            End If
            If Trim(txtOther1.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientOther1")) Then
                txtOther1.Text = dt.Rows(0).Item("ClientOther1")
            End If
            If Trim(txtOther2.Text) = "" And Not IsDBNull(dt.Rows(0).Item("ClientOther2")) Then
                txtOther2.Text = dt.Rows(0).Item("ClientOther2")
            End If
            Dim sLookupSql As String = String.Empty
            Dim oReader As Data.OleDb.OleDbCommand = Nothing
            Dim sfullname As String = String.Empty
            'fill Terms
            If Not IsDBNull(dt.Rows(0).Item("TermID")) Then
                ' The SQL provider compares TermID with a quoted, braced string. Other providers
                ' get the braced value without quotes.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sLookupSql = "Select Name from TermsTable where TermID = '{" & dt.Rows(0).Item("TermID").ToString & "}'"
                Else
                    sLookupSql = "Select Name from TermsTable where TermID = {" & dt.Rows(0).Item("TermID").ToString & "}"
                End If
                oReader = New Data.OleDb.OleDbCommand(sLookupSql, Session("cnGlobal"))
                Using oReader
                    Dim oTermName As Object = oReader.ExecuteScalar()
                    ' ExecuteScalar gives Nothing when no row matches, and DBNull when Name is
                    ' null. Both leave the term dropdown unchanged.
                    If oTermName IsNot Nothing AndAlso Not IsDBNull(oTermName) Then
                        sfullname = oTermName.ToString
                        ' The dropdown is selected by the term's Name, so its item values must be
                        ' names and not IDs.
                        ddProjectTerm.SelectedValue = sfullname.ToString
                    End If
                End Using
            End If

            'fill Currency
            If Not IsDBNull(dt.Rows(0).Item("CurrencyID")) Then
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sLookupSql = "Select Country  from CurrencyMultiplier  where CurrencyID= '{" & dt.Rows(0).Item("CurrencyID").ToString & "}'"
                Else
                    ' Non-SQL providers take a {guid {...}} literal for CurrencyID.
                    sLookupSql = "Select Country  from CurrencyMultiplier  where CurrencyID = {guid {" & dt.Rows(0).Item("CurrencyID").ToString & "}}"
                End If
                oReader = New Data.OleDb.OleDbCommand(sLookupSql, Session("cnGlobal"))
                ' The currency's Country is what selects the currency dropdown item.
                sfullname = gf_ExecuteQueryScalar(sLookupSql, Session("cnGlobal"))
                ddProjectCurrency.SelectedValue = sfullname.ToString
            End If
        End If
    End Sub

End Class
