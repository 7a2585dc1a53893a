' Handles the password-guarded DCAA compliance checkbox and the buttons that push global values
' onto every project. The DCAA handlers all read the stored setting GENERAL_DCAAPASSWORD through
' gf_GetSettings and decrypt it with DoDecrypt. Each opened panel acts as a modal dialog:
' pnlOptions, pnlHdrMain and pnlTop are disabled, and every close or success path enables them
' again. ViewState("GS_CalledBy") carries across postbacks the fact that the checkbox, not the
' link, opened the change-password panel, so that cancelling can undo the checkbox toggle. The
' apply handlers build UPDATE statements from textbox values and run them through gf_ExecuteQuery
' on the session connection. Two checkbox handlers instead rewrite one position of the
' pipe-delimited Settings strings through fp_SetSpecificSecurity.
Option Strict Off
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Collections.Generic
Imports System.Linq
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl

Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The checkbox has already flipped by the time this runs. When the raw stored value is empty,
    ''' the handler opens the set-password panel and records itself in ViewState, so that
    ''' cmdChangePassClose_Click can flip the checkbox back. Otherwise it shows the verify panel. OK
    ''' on that panel keeps the new state and close reverts it.
    ''' </summary>
    Protected Sub chkDCAACompliant_CheckedChanged(sender As Object, e As EventArgs) Handles chkDCAACompliant.CheckedChanged
        Dim lcGetVal As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_DCAAPASSWORD", "", False, "")

        If lcGetVal = "" Then
            ' The key is read and then removed in cmdChangePassClose_Click. A link click never
            ' sets it, so closing after a link click leaves the checkbox alone.
            ViewState("GS_CalledBy") = "chkDCAACompliant_CheckedChanged"
            lnkChangeDCAAPassword_Click(Nothing, Nothing)
        Else
            pnlChangeDCAASetting.Visible = True
            pnlChangeDCAASetting.Style.Add("top", "410px")
            ' These three panels stay disabled until cmdDACCOk_Click or cmdDCAAClose_Click enables
            ' them again.
            pnlOptions.Enabled = False
            pnlHdrMain.Enabled = False
            pnlTop.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Compares the typed text with the decrypted password exactly, so case matters here, while
    ''' cmdChangePassOk_Click compares upper-cased values. On a match the panel closes and the
    ''' checkbox keeps the state the user gave it. On a mismatch the box is cleared and the panel
    ''' stays open.
    ''' </summary>
    Protected Sub cmdDACCOk_Click(sender As Object, e As ImageClickEventArgs) Handles cmdDACCOk.Click
        Dim LCGETVAL As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_DCAAPASSWORD", "", False, "")
        LCGETVAL = DoDecrypt(LCGETVAL)

        If txtDCAAPass.Text = LCGETVAL Then
            pnlChangeDCAASetting.Visible = False
            pnlOptions.Enabled = True
            pnlHdrMain.Enabled = True
            pnlTop.Enabled = True
        Else
            txtDCAAPass.Text = ""
            txtDCAAPass.Focus()
            ' RegisterClientScriptBlock registers only one block for a given type and key per
            ' request. Every handler here uses the key "Alert Message", so only the first such
            ' block in a request reaches the browser.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>alert('Please enter a valid password') </script>")
        End If
    End Sub
    Protected Sub lnkDACCOk_Click(sender As Object, e As EventArgs) Handles lnkDACCOk.Click
        ' The link mirrors the image button. Both arguments are passed as Nothing, which is
        ' possible because the target never reads them.
        cmdDACCOk_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Cancelling the check reverses the toggle the user just made. CheckedChanged already changed
    ''' the box, so inverting it restores the state it had before the click.
    ''' </summary>
    Protected Sub cmdDCAAClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdDCAAClose.Click
        pnlChangeDCAASetting.Visible = False
        pnlOptions.Enabled = True
        pnlHdrMain.Enabled = True
        pnlTop.Enabled = True

        If chkDCAACompliant.Checked = True Then
            chkDCAACompliant.Checked = False
        Else
            chkDCAACompliant.Checked = True
        End If

    End Sub
    Protected Sub lnkDCAAClose_Click(sender As Object, e As EventArgs) Handles lnkDCAAClose.Click
        cmdDCAAClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reached from the link and also from chkDCAACompliant_CheckedChanged when no password is
    ''' stored. ddDecNo is hidden while the panel is open, and both the close path and the success
    ''' path show it again.
    ''' </summary>
    Protected Sub lnkChangeDCAAPassword_Click(sender As Object, e As EventArgs) Handles lnkChangeDCAAPassword.Click
        Dim LCGETVAL As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_DCAAPASSWORD", "", False, "")
        LCGETVAL = DoDecrypt(LCGETVAL)

        'SEE IF THERE IS AN EXISTING PASSWORD
        If LCGETVAL = "" Then
            ' With no stored password the current-password field stays disabled and empty. An
            ' empty entry then matches the empty decrypted value in cmdChangePassOk_Click, so a
            ' first password can be set without typing a current one.
            txtChangeCurrentPass.Enabled = False
        Else
            txtChangeCurrentPass.Enabled = True
        End If

        'Show the Change DCAA Passwrd Panel
        pnlChangePassword.Visible = True
        pnlChangePassword.Style.Add("top", "350px")
        pnlOptions.Enabled = False
        pnlHdrMain.Enabled = False
        pnlTop.Enabled = False
        ddDecNo.Visible = False


    End Sub
    Protected Sub lnkChangePassClose_Click(sender As Object, e As EventArgs) Handles lnkChangePassClose.Click
        cmdChangePassClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The checkbox is reverted only when both conditions hold: the current-password field is
    ''' disabled, which means no password is stored, and the panel was opened from
    ''' chkDCAACompliant_CheckedChanged. Cancelling the very first password setup therefore undoes
    ''' the compliance toggle that triggered it.
    ''' </summary>
    Protected Sub cmdChangePassClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdChangePassClose.Click
        pnlChangePassword.Visible = False
        pnlOptions.Enabled = True
        pnlHdrMain.Enabled = True
        pnlTop.Enabled = True
        ddDecNo.Visible = True
        If txtChangeCurrentPass.Enabled = False And ViewState("GS_CalledBy") IsNot Nothing Then
            chkDCAACompliant.Checked = Not chkDCAACompliant.Checked
            ' Clearing the key stops a later cancel, opened from the link, from flipping the
            ' checkbox a second time.
            ViewState.Remove("GS_CalledBy")
        End If

    End Sub

    ''' <summary>
    ''' Runs three checks in order: the current password, then a blank new password, then whether
    ''' the confirmation matches. Each failure alerts and exits with the panel still open. Only when
    ''' all three pass is the new value encrypted with DoEncrypt and written back under the same key
    ''' that the other handlers decrypt.
    ''' </summary>
    Protected Sub cmdChangePassOk_Click(sender As Object, e As ImageClickEventArgs) Handles cmdChangePassOk.Click
        Dim LCGETVAL As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_DCAAPASSWORD", "", False, "")
        LCGETVAL = DoDecrypt(LCGETVAL)

        ' Both sides are upper-cased, so a stored "Secret" accepts "SECRET" or "secret".
        If txtChangeCurrentPass.Text.ToUpper <> LCGETVAL.ToUpper Then
            Alert.Show("You have entered an invalid 'current password'. Please try again", "alert")
            txtChangeCurrentPass.Focus()
            Exit Sub
        End If

        ' The blank test trims the text, but the value written later is the untrimmed
        ' txtNewPass.Text, so a password of " ab " is stored with its spaces.
        If txtNewPass.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>alert('Password cannot be blank. Please enter a valid password.') </script>")
            txtNewPass.Focus()
            Exit Sub
        End If

        ' This comparison is case-insensitive too, so "Pass1" confirmed as "PASS1" is accepted and
        ' "Pass1", as typed in the new-password box, is stored.
        If txtNewPass.Text.ToUpper <> txtConfirmPass.Text.ToUpper Then
            Alert.Show("The 'New Password' and 'Confirm New Password' values are not matching.", "alert")
            txtNewPass.Text = ""
            txtConfirmPass.Text = ""
            txtNewPass.Focus()
            Exit Sub
        Else
            Dim lcPass As String
            lcPass = DoEncrypt(txtNewPass.Text)
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_DCAAPASSWORD", lcPass, False, "")
        End If

        ' These lines are reached only after gf_WriteSettings has run, so the panel closes only
        ' once a new password has been saved.
        pnlChangePassword.Visible = False
        pnlOptions.Enabled = True
        pnlHdrMain.Enabled = True
        pnlTop.Enabled = True
        ddDecNo.Visible = True

        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Password changed successfully.','MID') </script>")

    End Sub
    Protected Sub lnkChangePassOk_Click(sender As Object, e As EventArgs) Handles lnkChangePassOk.Click
        cmdChangePassOk_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' lnFlag records which inputs were filled: 1 means both, 2 means rate only, 3 means days only.
    ''' For example, rate "5" with days blank gives flag 2, and only Project.ProjectIRate is set.
    ''' The radio button then chooses the WHERE clause: projects whose rate is null or zero, or else
    ''' projects whose ProjectIRateDays is above zero.
    ''' </summary>
    Protected Sub cmdApplyRates_Click(sender As Object, e As ImageClickEventArgs) Handles cmdApplyRates.Click
        Dim lcSQL As String = ""
        If Trim(txtInterestRate.Text) = "" And Trim(txtIntrestDays.Text) = "" Then
            Alert.Show("Both Interest Rate and Grace days cannot be blank", "alert")
        Else
            ' Only the days text is checked for being numeric here. The rate goes straight to
            ' gf_ConvertNumToUSDecimal.
            If Trim(txtIntrestDays.Text) <> "" And Not IsNumeric(Trim(txtIntrestDays.Text)) Then
                Alert.Show("Grace days must be a valid number", "alert")
                Exit Sub
            End If
            Dim lnFlag As Integer = 1
            If Trim(txtInterestRate.Text.Trim) <> "" And Trim(txtIntrestDays.Text.Trim) = "" Then
                lnFlag = 2
            End If
            If Trim(txtInterestRate.Text.Trim) = "" And Trim(txtIntrestDays.Text.Trim) <> "" Then
                lnFlag = 3
            End If

            If rdbApplyNonBlankRates.Checked = True Then
                lcSQL = "UPDATE Project SET "
                Select Case lnFlag
                    Case 1
                        lcSQL = lcSQL & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text) & ", "
                        ' CInt rounds rather than truncates, so days of "10.6" are written as 11.
                        lcSQL = lcSQL & "Project.ProjectIRateDays = " & CStr(CInt(txtIntrestDays.Text))
                    Case 2
                        lcSQL = lcSQL & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text)
                    Case 3
                        lcSQL = lcSQL & "Project.ProjectIRateDays = " & CStr(CInt(txtIntrestDays.Text))
                End Select
                lcSQL = lcSQL & " WHERE (((Project.ProjectIRate) Is Null)) OR (((Project.ProjectIRate)=0));"
            Else
                lcSQL = "UPDATE Project SET "
                Select Case lnFlag
                    Case 1
                        lcSQL = lcSQL & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text) & ", "
                        lcSQL = lcSQL & "Project.ProjectIRateDays = " & CStr(CInt(txtIntrestDays.Text))
                    Case 2
                        lcSQL = lcSQL & "Project.ProjectIRate = " & gf_ConvertNumToUSDecimal(txtInterestRate.Text)
                    Case 3
                        lcSQL = lcSQL & "Project.ProjectIRateDays = " & CStr(CInt(txtIntrestDays.Text))
                End Select
                lcSQL = lcSQL & " WHERE (Project.ProjectIRateDays>0);"
            End If
            ' No success message is registered here, unlike the other apply handlers.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcSQL)
        End If
    End Sub

    ''' <summary>
    ''' Builds two parallel UPDATE statements, one for Project and one for Client, each with no
    ''' WHERE clause, so every row in both tables receives the entered values.
    ''' </summary>
    Protected Sub cmdApplyTaxes_Click(sender As Object, e As ImageClickEventArgs) Handles cmdApplyTaxes.Click

        Dim lcSQL1 As String = ""
        Dim lcSQL2 As String = ""

        Try
            If txtMainServiceTax.Text.Trim = "" And txtMainExpenseTax.Text.Trim = "" Then
                Alert.Show("Both Main Service Tax and Main Expense Tax cannot be blank", "alert")
                Exit Sub
            End If

            If txtMainServiceTax.Text.Trim <> "" Then
                lcSQL1 = "Update Project Set Project.MainServiceTax=" & gf_ConvertNumToUSDecimal(txtMainServiceTax.Text.Trim)
                lcSQL2 = "Update Client Set Client.MainServiceTax=" & gf_ConvertNumToUSDecimal(txtMainServiceTax.Text.Trim)
            End If

            If txtMainExpenseTax.Text.Trim <> "" Then
                ' An empty lcSQL1 means the service tax was blank, so the expense tax starts the
                ' SET clause. Otherwise it is appended after a comma, as in "Set
                ' Project.MainServiceTax=7, Project.MainExpenseTax=3".
                If lcSQL1.Trim = "" Then
                    lcSQL1 = "Update Project Set Project.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim)
                    lcSQL2 = "Update Client Set Client.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim)
                Else
                    lcSQL1 = lcSQL1 & ", Project.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim)
                    lcSQL2 = lcSQL2 & ", Client.MainExpenseTax=" & gf_ConvertNumToUSDecimal(txtMainExpenseTax.Text.Trim)
                End If
            End If

            ' The Project update runs before the Client update. If the second one throws, the
            ' Project change has already been executed, and the Catch shows only the generic
            ' failure alert.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcSQL1)
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcSQL2)
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Taxes applied successfully.','MID') </script>")
        Catch ex As Exception
            Alert.Show("Taxes could not be applied. Please check the values and try again.", "alert")

        End Try

    End Sub

    Protected Sub lnkRemoveDCAAPassword_Click(sender As Object, e As EventArgs) Handles lnkRemoveDCAAPassword.Click
        Dim lcQuery As String = "DELETE FROM BQSTable WHERE ParamName='GENERAL_DCAAPASSWORD';"
        ' The stored password row is deleted directly. The success message appears only when
        ' gf_ExecuteQuery reports at least one affected row, and nothing is shown otherwise.
        Dim lnResult As Integer = gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcQuery)
        If lnResult > 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('DCAA Password removed successfully.','MID') </script>")
        End If
    End Sub

    ''' <summary>
    ''' Writes -1 when the box is checked and 0 when it is not, into ACRateSwitch on every Project
    ''' row, because the statement has no WHERE clause. The two memo handlers and
    ''' cmdTnEentryEval_Click that follow use the same pattern.
    ''' </summary>
    Protected Sub cmdUseRatesInActivityCodes_Click(sender As Object, e As ImageClickEventArgs) Handles cmdUseRatesInActivityCodes.Click
        Dim lcSQL As String = ""

        If chkUseRatesInActivityCodes.Checked = True Then
            lcSQL = "UPDATE PROJECT SET ACRateSwitch = -1;"
        Else
            lcSQL = "UPDATE PROJECT SET ACRateSwitch = 0;"
        End If
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcSQL)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub

    Protected Sub cmdTEMemoRequired_Click(sender As Object, e As ImageClickEventArgs) Handles cmdTEMemoRequired.Click
        Dim lcSQL As String = ""

        If chkTEMemoRequired.Checked = True Then
            lcSQL = "UPDATE PROJECT SET TEMemoRequired = -1;"
        Else
            lcSQL = "UPDATE PROJECT SET TEMemoRequired = 0;"
        End If
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcSQL)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub

    Protected Sub cmdELMemoRequired_Click(sender As Object, e As ImageClickEventArgs) Handles cmdELMemoRequired.Click
        Dim lcSQL As String = ""

        If chkELMemoRequired.Checked = True Then
            lcSQL = "UPDATE PROJECT SET ELMemoRequired = -1;"
        Else
            lcSQL = "UPDATE PROJECT SET ELMemoRequired = 0;"
        End If
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcSQL)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub
    Protected Sub cmdTnEentryEval_Click(sender As Object, e As ImageClickEventArgs) Handles cmdTnEentryEval.Click
        Dim lcSQL As String = ""

        If chkTnEentryEval.Checked = True Then
            ' Both evaluation columns are always set together from the one checkbox.
            lcSQL = "UPDATE PROJECT SET skipTEEval = -1, SkipELEval = -1;"
        Else
            lcSQL = "UPDATE PROJECT SET skipTEEval = 0, SkipELEval = 0;"
        End If
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lcSQL)
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Setting applied successfully.','MID') </script>")
    End Sub

    ''' <summary>
    ''' Maps the checkbox to 1 or 0 and writes it into a fixed module and item position through
    ''' fp_SetSpecificSecurity. The message is shown only on success. On failure the function has
    ''' already raised its own alert.
    ''' </summary>
    Protected Sub chkTEAuto_CheckedChanged(sender As Object, e As EventArgs) Handles chkTEAuto.CheckedChanged
        Dim lnVal As Short
        If chkTEAuto.Checked = True Then
            lnVal = 1
        Else
            lnVal = 0
        End If
        If fp_SetSpecificSecurity(8, 16, lnVal) = True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Security updated successfully.','MID') </script>")
        End If
    End Sub
    Protected Sub chkAppExpLog_CheckedChanged(sender As Object, e As EventArgs) Handles chkAppExpLog.CheckedChanged
        Dim lnVal As Short
        If chkAppExpLog.Checked = True Then
            lnVal = 1
        Else
            lnVal = 0
        End If
        If fp_SetSpecificSecurity(10, 15, lnVal) = True Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Security updated successfully.','MID') </script>")
        End If
    End Sub

    ''' <summary>
    ''' Two passes share the same loop: first SecurityTable for every employee except SUPERVISOR,
    ''' then EmpSecurityTemplate for every template not in the listed names, each filtered by
    ''' pModuleID. Each row's Settings is split on "|", padded with "0" up to pSecurityItem, given
    ''' pValue at that index, has its empty entries filled with "0", and is rejoined with a trailing
    ''' "|". Example: "1|0|" with item 3 and value 1 becomes "1|0|0|1|".
    ''' </summary>
    Private Function fp_SetSpecificSecurity(pModuleID As Short, pSecurityItem As Short, pValue As Short) As Boolean
        Try

            Dim RecCtr As Integer, TotalRecs As Integer
            Dim lcSqlStr As String

            'Security Table - Start
            lcSqlStr = "SELECT * FROM SecurityTable Where EmployeeID <> 'SUPERVISOR' AND ModuleID = " & CStr(pModuleID) & ";"

            Dim oDs As New DataSet
            Dim oDA As New OleDbDataAdapter(New OleDbCommand(lcSqlStr, CType(Session("cnGlobal"), OleDbConnection)))
            Dim oCB As New OleDbCommandBuilder(oDA)
            ' With OverwriteChanges the generated UPDATE matches rows by primary key only, so it
            ' overwrites whatever is in the table now, not just the values that were read.
            oCB.ConflictOption = System.Data.ConflictOption.OverwriteChanges

            oDA.Fill(oDs, "Security")

            Dim loRow As DataRow
            Dim Settings As String
            Dim arrSettings As String()
            Dim SettingsCount As Integer

            For Each loRow In oDs.Tables("Security").Rows
                Settings = ""
                arrSettings = Split(loRow!Settings, "|")
                SettingsCount = arrSettings.Length

                ' Split on "1|0|" yields three elements, the last one empty. For item 3 the array
                ' grows to four and the new slot gets "0". The empty middle slot is filled later,
                ' by the rebuild loop.
                If pSecurityItem > SettingsCount - 1 Then
                    ReDim Preserve arrSettings(pSecurityItem)
                    For RecCtr = SettingsCount To pSecurityItem
                        arrSettings(RecCtr) = "0"
                    Next RecCtr
                End If

                arrSettings(pSecurityItem) = CStr(pValue)

                For RecCtr = 0 To arrSettings.Length - 1
                    ' The final empty element comes from the trailing "|". Skipping it keeps the
                    ' rebuilt string from gaining an extra "0|" every time the function runs.
                    If RecCtr = arrSettings.Length - 1 And arrSettings(RecCtr) = "" Then
                        Exit For
                    End If
                    If arrSettings(RecCtr) = "" Then
                        arrSettings(RecCtr) = "0"
                    End If
                    Settings = Settings & arrSettings(RecCtr) & "|"
                Next

                'save back to the table
                loRow.BeginEdit()
                loRow!Settings = Settings
                ' Every fetched row gets a new LastUpdated value, so all matched rows are saved,
                ' even those whose Settings did not change.
                loRow!LastUpdated = Now
                loRow.EndEdit()

            Next loRow

            ' HasChanges is False only when the query returned no rows, which skips a needless
            ' Update call.
            If oDs.HasChanges Then
                oDA.Update(oDs.Tables("Security"))
            End If
            'Security Table - End

            'SecurityTemplate Table - Start
            RecCtr = 0 : TotalRecs = 0 : SettingsCount = 0
            ' Locals are reset so the template pass starts from the same state as the security
            ' pass.
            loRow = Nothing : Settings = Nothing
            arrSettings = Nothing : Settings = Nothing
            oDA = Nothing : oCB = Nothing : oDs = Nothing

            oDs = New DataSet
            lcSqlStr = "SELECT * FROM EmpSecurityTemplate Where SettingName NOT IN ('Billing and AP', 'Billing Only', 'Default', 'Full Access', 'Manager Level Access', 'Principal', 'Time and Expense Only', 'Time Entry Only') AND ModuleID = " & CStr(pModuleID) & ";"

            oDA = New OleDbDataAdapter(New OleDbCommand(lcSqlStr, CType(Session("cnGlobal"), OleDbConnection)))
            oCB = New OleDbCommandBuilder(oDA)
            oCB.ConflictOption = System.Data.ConflictOption.OverwriteChanges

            oDA.Fill(oDs, "SecurityTemplate")

            For Each loRow In oDs.Tables("SecurityTemplate").Rows
                Settings = ""
                ' Same transformation as the security pass, applied to template rows.
                arrSettings = CType(Split(loRow!Settings, "|"), String())
                SettingsCount = arrSettings.Length

                If pSecurityItem > SettingsCount - 1 Then
                    ReDim Preserve arrSettings(pSecurityItem)
                    For RecCtr = SettingsCount To pSecurityItem
                        arrSettings(RecCtr) = "0"
                    Next RecCtr
                End If

                arrSettings(pSecurityItem) = CStr(pValue)

                For RecCtr = 0 To arrSettings.Length - 1
                    If RecCtr = arrSettings.Length - 1 And arrSettings(RecCtr) = "" Then
                        Exit For
                    End If
                    If arrSettings(RecCtr) = "" Then
                        arrSettings(RecCtr) = "0"
                    End If
                    Settings = Settings & arrSettings(RecCtr) & "|"
                Next

                'save back to the table
                loRow.BeginEdit()
                loRow!Settings = Settings
                loRow!LastUpdated = Now
                loRow.EndEdit()

            Next loRow

            If oDs.HasChanges Then
                oDA.Update(oDs.Tables("SecurityTemplate"))
            End If
            'SecurityTemplate Table - End

            fp_SetSpecificSecurity = True

        Catch ex As Exception
            ' An exception in either pass returns False. When the template pass fails, changes
            ' already saved by the first pass's Update remain in SecurityTable.
            fp_SetSpecificSecurity = False
            Alert.Show("Security could not be updated. Please try again.", "alert")
        End Try
    End Function

End Class
