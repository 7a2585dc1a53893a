' Loads and applies the expense code page's per-user state, most of it through Session.
' fp_GetExpenseSecurity turns a security settings string into the Allow*_Exp flags, and
' fp_ImplementExpenseSecurity then reads those flags to enable buttons, so it must run after them.
' fp_GetExpenseCodeCustomLabel stores the label captions that fp_DisplayCustomLabels later shows.
' The rest load expense groups, tax rates and account lists, and save or restore the user's find
' text.
Imports System.Data.OleDb

' Members of the expense code page that its other pieces call, written after their counterparts
' on the activity code page (ActivityCodes.aspx.vb).
Partial Public Class ExpenseCodes

    Private Sub fp_GetExpenseSecurity(ByVal UID As String)
        Dim aSecurity(12) As Byte
        Dim ix As Short
        Dim sSettings As String

        ' Every right starts granted, so it stays granted when security is off or the settings
        ' give no value for it.
        Session("AllowRead_Exp") = True
        Session("AllowUpdate_Exp") = True
        Session("AllowDelete_Exp") = True
        Session("AllowAddNew_Exp") = True
        Session("AllowPrint_Exp") = True
        Session("AllowGroupToUse_Exp") = True
        Session("AllowAccessToCostRateMarkup_Exp") = True
        Session("giEC_SkipEmployeeControl") = True
        ' A slot the settings string does not reach keeps 1, which means allowed.
        For ix = 0 To 12
            aSecurity(ix) = 1
        Next

        If Session("gb_SecurityOn") = True Then
            sSettings = gf_GetSecuritySettings(2, UID, Session("cnGlobal"))
            ' Replace does not rescan its own output, so "1|||0" becomes "1|1||0" after one pass
            ' and "1|1|1|0" after two; each pass turns more empty fields into an allowed 1.
            sSettings = sSettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            Dim j As Short = 0
            ' Reads only the character at each even position, so values must be single characters
            ' divided by single separators. For example, "1|0|1" gives slots 0, 1 and 2 the values
            ' 1, 0 and 1.
            For ix = 0 To Len(Trim(sSettings)) - 1 Step 2
                Try
                    ' A non-digit character, or a slot index past 12, throws, and the error is
                    ' swallowed, so that slot keeps its default.
                    aSecurity(j) = CByte(sSettings.Substring(ix, 1))
                Catch
                End Try
                j = j + 1
            Next
            ' Only slots 0 to 5 are read here; the group and cost-rate markup flags are never
            ' turned off by this method.
            If aSecurity(0) = 0 Then Session("AllowRead_Exp") = False
            If aSecurity(1) = 0 Then Session("AllowUpdate_Exp") = False
            If aSecurity(2) = 0 Then Session("AllowDelete_Exp") = False
            If aSecurity(3) = 0 Then Session("AllowAddNew_Exp") = False
            If aSecurity(4) = 0 Then Session("AllowPrint_Exp") = False
            ' add/update expenses without control setting if users are less than 5
            If TimeLockRegLic.gvi_NumOfPaidUsers >= 5 AndAlso aSecurity(5) = 0 Then
                Session("giEC_SkipEmployeeControl") = False
            End If
        End If
    End Sub

    Private Sub fp_ImplementExpenseSecurity()
        ' Response.End stops the request, so a user without read access gets only the message and
        ' none of the button states below.
        If Session("AllowRead_Exp") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        cmdUpdate.Enabled = CBool(Session("AllowUpdate_Exp"))
        lnkUpdate.Enabled = CBool(Session("AllowUpdate_Exp"))
        cmdChange.Enabled = CBool(Session("AllowUpdate_Exp"))
        lnkChange.Enabled = CBool(Session("AllowUpdate_Exp"))
        cmdNew.Enabled = CBool(Session("AllowAddNew_Exp"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Exp"))
        cmdSave.Enabled = CBool(Session("AllowAddNew_Exp"))
        lnkSave.Enabled = CBool(Session("AllowAddNew_Exp"))
        cmdPrint.Enabled = CBool(Session("AllowPrint_Exp"))
        lnkPrint.Enabled = CBool(Session("AllowPrint_Exp"))
        cmdPrintEditPanel.Enabled = CBool(Session("AllowPrint_Exp"))
        lnkPrintEditPanel.Enabled = CBool(Session("AllowPrint_Exp"))
        cmdGroup.Enabled = CBool(Session("AllowGroupToUse_Exp"))
        lnkGroup.Enabled = CBool(Session("AllowGroupToUse_Exp"))
    End Sub

    Private Sub fp_GetExpenseCodeCustomLabel()
        Session("EXP_CustomLabel_1") = "Tax1"
        Session("EXP_CustomLabel_2") = "Tax2"
        Session("EXP_CustomLabel_3") = "Tax3"
        Session("Expense_CustomLabel_Other1") = ""
        Session("Expense_CustomLabel_Other2") = ""
        Session("Expense_CustomLabel_Other3") = ""
        ' Uses Session("cnGlobal"), which must already be open.
        Dim lcmd As New OleDbCommand("SELECT cFieldName,cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code'", Session("cnGlobal"))
        Dim oReader As OleDbDataReader = Nothing
        Try
            oReader = lcmd.ExecuteReader()
            While oReader.Read()
                ' A null caption is skipped, so that field keeps the default set above.
                If IsDBNull(oReader.Item("cFieldCaption")) Then Continue While
                ' Field names match case-insensitively because they are upper-cased.
                Select Case CStr(oReader.Item("cFieldName")).ToUpper
                    Case "OTHER1" : Session("Expense_CustomLabel_Other1") = oReader.Item("cFieldCaption")
                    Case "OTHER2" : Session("Expense_CustomLabel_Other2") = oReader.Item("cFieldCaption")
                    Case "OTHER3" : Session("Expense_CustomLabel_Other3") = oReader.Item("cFieldCaption")
                    Case "TAX1" : Session("EXP_CustomLabel_1") = oReader.Item("cFieldCaption")
                    Case "TAX2" : Session("EXP_CustomLabel_2") = oReader.Item("cFieldCaption")
                    Case "TAX3" : Session("EXP_CustomLabel_3") = oReader.Item("cFieldCaption")
                End Select
            End While
        Catch ex As Exception
        Finally
            If oReader IsNot Nothing Then oReader.Close()
            lcmd.Dispose()
        End Try
    End Sub

    Private Sub fp_DisplayCustomLabels()
        ' Appending "" turns a missing Session value into an empty string; an empty caption keeps
        ' the label's markup text, unlike the tax labels, which are always overwritten.
        If Session("Expense_CustomLabel_Other1") & "" <> "" Then Lbl1Other1.Text = Session("Expense_CustomLabel_Other1") & ":"
        If Session("Expense_CustomLabel_Other2") & "" <> "" Then Lbl1Other2.Text = Session("Expense_CustomLabel_Other2") & ":"
        If Session("Expense_CustomLabel_Other3") & "" <> "" Then Lbl1Other3.Text = Session("Expense_CustomLabel_Other3") & ":"
        lblExpCodeTax1.Text = Session("EXP_CustomLabel_1") & ":"
        lblExpCodeTax2.Text = Session("EXP_CustomLabel_2") & ":"
        lblExpCodeTax3.Text = Session("EXP_CustomLabel_3") & ":"
        If Session("EC_CustomLabel") & "" <> "" Then lnkChange.Text = Session("EC_CustomLabel") & " Change"
    End Sub

    ' Expense groups for the default group look-up (read by the client through ExpenseGroupDataTable).
    Private Sub fp_GetExpenseGroups()
        ' ID packs three " |. "-separated parts: the group code, the name (or "" when null), and
        ' "-1" when inactive, else "0". A row "TRV", "Travel", active gives "TRV |. Travel |. 0".
        Dim sSql As String = "SELECT XGID + ' |. ' + COALESCE(XGName,'') + ' |. ' + (CASE WHEN IsInActive = -1 THEN '-1' ELSE '0' END) AS ID, XGName AS NAME FROM ExpenseGroup;"
        Try
            ' On failure the previous Session value stays.
            Session("ExpenseGroupDataTable") = gf_GetDataTable(Session("cnGlobal"), sSql, 0, 100, Session("MaximumRecords"))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_GetEXPTaxRatesFromGlobalSettings()
        Session("EXP_RateTax1") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX1AMT", "0", False)
        Session("EXP_RateTax2") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX2AMT", "0", False)
        Session("EXP_RateTax3") = gf_GetSettings(Session("cnGlobal"), "TAXES_TAX3AMT", "0", False)
    End Sub

    Private Sub fp_HideShowControls()
        cmdGroup.Enabled = CBool(Session("AllowGroupToUse_Exp"))
        lnkGroup.Enabled = CBool(Session("AllowGroupToUse_Exp"))
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
    End Sub

    Private Sub fp_FillAccountCombos()
        Dim sSql As String = "SELECT AccountList.AccountID AS ID, AccountList.AccountID + '  -  ' + AccountList.AccountName + ' |. ' + AccountTypeList.AccountTypeName AS ActName " &
                             "FROM AccountTypeList INNER JOIN AccountList ON (AccountTypeList.AccountTypeID = AccountList.AccountTypeID AND AccountList.IsInActive <> -1) " &
                             "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"
        Try
            ' Each list runs the same query separately and gets its own table.
            For Each dd As DropDownList In New DropDownList() {DDIncAccntID, DDExpnseAccntID}
                dd.Items.Clear()
                dd.DataValueField = "ID"
                dd.DataTextField = "ActName"
                dd.DataSource = gf_GetDataTable(Session("cnGlobal"), sSql, 0, 10, Session("MaximumRecords"), True)
                dd.DataBind()
                ' A blank item is added after binding and then selected, so no account is chosen
                ' until the user picks one.
                dd.Items.Add("")
                dd.SelectedValue = ""
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_SaveDisplaySettings()
        Try
            gf_WriteSettings(Session("cnGlobal"), "Expense_DisplaySettings", txtFind.Text.Trim, True, Session("gs_UserID").ToUpper)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_GetLastUserInfo()
        ' Only the text before the first " .| " becomes the find text; a user with no stored
        ' setting gets "Search Item...".
        Dim arrSettings() As String = Split(gf_GetSettings(Session("cnGlobal"), "Expense_DisplaySettings", "Search Item...", True, UCase(Session("gs_UserID"))), " .| ")
        If UBound(arrSettings) >= 0 Then txtFind.Text = arrSettings(0)
    End Sub

End Class
