' Fills the manual-invoice page's item list and its invoice-number and estimate drop-downs, and
' turns the user's stored security settings into session flags and control states.
' fp_GetBRSecurity has to run before the other methods because they read what it writes:
' giBR_SkipEmployeeControl decides whether items come from the user's employee list or from the
' project's list, and the *_BR flags decide which buttons, links and fields fp_ImplementSecurity
' leaves usable. The item list is one query over activities and expenses whose result is stored in
' Session("MIItemsTableAJAX"). The estimate table is kept in Session("MInvdtEstimate"), so the
' database is queried for it only while that key is empty.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI.DataVisualization
Imports System.Web.UI.DataVisualization.Charting
Imports System.Drawing

Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region "   Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' Builds one UNION query of activities and then expenses, each row giving the item ID plus a
    ''' display string whose fields are joined by ' |. '. Activity strings hold ID, description,
    ''' '1', bill rate, three tax rates and minimum hours; expense strings hold ID, description,
    ''' '0', cost, three tax rates, markup and '1'. The third field tells the two kinds apart. For
    ''' example, activity A1 "Design" at rate 100 with taxes 5, 0, 0 and minimum hours 1 becomes "A1
    ''' |. Design |. 1 |. 100 |. 5 |. 0 |. 0 |. 1".
    ''' </summary>
    Sub fp_PopulateComboitems()
        Dim rsLocal As OleDbDataReader = Nothing
        Dim NewRow As DataRow
        Dim cmdCombo As New OleDbCommand
        Dim ls_SQL, ls_FilterItems As String
        ls_FilterItems = String.Empty

        ' Cleared first, so if building or running the query fails, no item list from an earlier
        ' call is left in the session.
        Session("MIItemsTableAJAX") = Nothing

        ' When employee control applies, only activities linked to the current user in
        ' EmployeeControl with ControlType 2 are offered.
        If Session("giBR_SkipEmployeeControl") = False Then '   use employeecontrol
            If Session("gs_DataProvider") = "JET" Then
                ls_SQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  AC_MinHours AS  ID "
                ls_SQL = ls_SQL & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                ls_SQL = ls_SQL & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
            Else
                ' SQL Server's + does not turn numbers into text when joining them with strings,
                ' so each numeric column is cast to nvarchar. Under the default settings a NULL in
                ' any column makes the whole string NULL, whereas Jet's & treats NULL as empty.
                ls_SQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                ls_SQL = ls_SQL & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                ls_SQL = ls_SQL & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
            End If
        Else
            ' A non-blank result means the project has its own activity list in ProjectControl,
            ' and only those activities are offered. A blank result falls through to all active
            ' activities.
            If mdlGProc.gf_GetProjectCtrlItems(2, txtProjectID.Text.Trim, CType(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ls_SQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  AC_MinHours  AS ID "
                    ls_SQL = ls_SQL & " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    ls_SQL = ls_SQL & " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
                Else
                    ls_SQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                    ls_SQL = ls_SQL & " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    ls_SQL = ls_SQL & " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
                End If
            Else
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ls_SQL = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' &  '1' & ' |. ' & AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate  &  ' |. ' &  AC_MinHours AS ID "
                    ls_SQL = ls_SQL & " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    ls_SQL = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' +  '1' + ' |. ' + CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                    ls_SQL = ls_SQL & " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If
                ' The saved filter applies only in the unrestricted branch, and it narrows the
                ' list only when the box is checked.
                If chkFilters.Checked Then
                    ls_FilterItems = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, Session("gs_UserID").ToString)
                    ' The ACTIVITY_FILTERS setting is placed inside IN(...) exactly as stored, so
                    ' it must already be written as a valid SQL list. An empty setting leaves the
                    ' list unfiltered.
                    If ls_FilterItems.Length <> 0 Then ls_SQL += " AND (ActivityID IN(" & ls_FilterItems & ")) "
                End If
            End If
        End If

        ' Both SELECTs return two columns, so they line up under the first query's names,
        ' ActivityID and ID. UNION also drops rows that are exact duplicates.
        ls_SQL = ls_SQL & " UNION "

        ' Makes the same three-way choice for expenses, using ControlType 3 and the
        ' EXPENSE_FILTERS setting.
        If Session("giBR_SkipEmployeeControl") = False Then '   use employeecontrol
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ls_SQL = ls_SQL & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup  &  ' |. ' &  '1' AS ID "
                ls_SQL = ls_SQL & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                ls_SQL = ls_SQL & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
            Else
                ls_SQL = ls_SQL & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                ls_SQL = ls_SQL & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                ls_SQL = ls_SQL & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
            End If
        Else
            If mdlGProc.gf_GetProjectCtrlItems(3, txtProjectID.Text.Trim, CType(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ls_SQL = ls_SQL & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup &  ' |. ' &  '1' AS ID "
                    ls_SQL = ls_SQL & " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    ls_SQL = ls_SQL & " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
                Else
                    ls_SQL = ls_SQL & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                    ls_SQL = ls_SQL & " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    ls_SQL = ls_SQL & " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
                End If
            Else
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ls_SQL = ls_SQL & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' &  '0' & ' |. ' & ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup &  ' |. ' &  '1' AS ID "
                    ls_SQL = ls_SQL & " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    ls_SQL = ls_SQL & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' +  '0' + ' |. ' + CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                    ls_SQL = ls_SQL & " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If
                If chkFilters.Checked Then
                    ls_FilterItems = mdlGProc.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, Session("gs_UserID").ToString)
                    If ls_FilterItems.Length <> 0 Then ls_SQL += " AND (ExpID IN(" & ls_FilterItems & ")) "
                End If
            End If
        End If

        ' ORDER BY ID sorts on the combined display string, which starts with the item ID, so
        ' activities and expenses are mixed together in the text order of their IDs.
        If ls_SQL <> "" Then ls_SQL = ls_SQL & " ORDER BY ID ASC "

        ls_SQL = ls_SQL & ";"

        ' The result is kept in session rather than bound to a control on this page.
        Session("MIItemsTableAJAX") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 10, Session("MaximumRecords"), True)

        ' Lists existing manual invoices for the invoice-number drop-down. Testing for both -1 and
        ' 1 matches a true flag as Jet stores it (-1) and as a SQL Server bit stores it (1). Rows
        ' flagged 'B' and late-fee invoices are left out.
        ls_SQL = "SELECT TransactionID, TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
        ls_SQL = ls_SQL & "FROM TransactionTable WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND TransactionInvSendBillFlag <> 'B'  AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0)"

        ls_SQL = ls_SQL & " ORDER BY TransactionInvNum;"

        ddInvNum.DataSource = Nothing
        ddInvNum.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 0, 0, True)
        ' A blank first row with a DBNull TransactionID makes the list open with no invoice
        ' selected and an empty value.
        NewRow = CType(ddInvNum.DataSource, DataTable).NewRow
        NewRow("TransactionInvNum") = ""
        NewRow("TransactionID") = DBNull.Value
        CType(ddInvNum.DataSource, DataTable).Rows.InsertAt(NewRow, 0)
        ddInvNum.DataTextField = "TransactionInvNum"
        ddInvNum.DataValueField = "TransactionID"
        ddInvNum.DataBind()
    End Sub

    ''' <summary>
    ''' Sets every BR flag to True and then, only when security is on, turns off each flag whose
    ''' position in the user's access string holds 0. Empty entries and characters that are not
    ''' digits count as 1, so they allow access. It also sets the TC and EL flags and disables their
    ''' buttons when the first entry of those sections is 0.
    ''' </summary>
    Private Sub fp_GetBRSecurity(ByVal UID As String)
        Dim i As Short
        ' Fourteen slots, w(0) through w(13), one per position in the access string.
        Dim w(13) As Byte
        Dim li_Enum As Short

        ' Without the main BR permission, the request stops here. In ASP.NET, Response.End aborts
        ' the current thread, so no code after it runs.
        If Session("MainSecurity_BR") = False Then
            Page.MaintainScrollPositionOnPostBack = False
            Response.Write(mdlGProc.gs_SecurityPermissionMessage)
            Response.End()
        End If

        '   Initialize variables.
        Session("AllowToUse_BR") = True
        Session("AllowUpdate_BR") = True
        Session("AllowToBill_BR") = True
        Session("ViewTD_BR") = True
        Session("AllowBillOtherMgrs_BR") = True
        Session("ViewExpDetails_BR") = True
        Session("UpdateMemo_BR") = True
        Session("AllowPrintProc_BR") = True
        Session("AllowPrint_BR") = True
        Session("ApplyRetainer_BR") = True
        Session("ApplyDiscount_BR") = True
        Session("AllowCreateDraftInv_BR") = True
        ' Stays True unless security is on and enough paid users are licensed.
        Session("giBR_SkipEmployeeControl") = True

        '   Set all to 1 (access)
        For i = 0 To 13
            w(i) = CByte("1")
        Next i

        If Session("gb_SecurityOn") = True Then
            '   re-read the settings
            Dim UserAccess As String = mdlGProc.gf_GetSecuritySettings(4, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            ' Each pass fills the empty entries that do not overlap. "|||" becomes "|1||" after
            ' one pass and "|1|1|" after the second, so up to three passes fill longer runs of
            ' empty entries.
            UserAccess = UserAccess.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") '  correct the option list
            If Left(UserAccess, 1) = "|" Then   '   remove the "|" from the beginning of the string if present
                ' Mid(s, 2, Len - 2) drops both the first and the last character. For example,
                ' "|1|0|1|" (7 characters) becomes "1|0|1", which assumes the string also ends
                ' with a pipe.
                UserAccess = Mid(UserAccess, 2, UserAccess.Length - 2)
            End If
            ' Stepping by 2 reads only the characters at even positions, which assumes
            ' single-character values separated by single pipes. For "1|0|1" this gives w(0)=1,
            ' w(1)=0 and w(2)=1.
            For i = 0 To Len(Trim(UserAccess)) - 1 Step 2
                Try
                    ' The slot is preset to 1, so if the next conversion fails on a non-digit it
                    ' keeps allowing access. Entries past w(13) throw inside both Try blocks and
                    ' are ignored.
                    w(li_Enum) = CByte("1")
                Catch
                End Try

                Try
                    w(li_Enum) = CByte(UserAccess.Substring(i, 1))
                Catch
                End Try
                li_Enum += 1S
            Next i
            '   check whether user has access to BR
            If w(0) = 0 Then Session("AllowToUse_BR") = False
            If Session("AllowToUse_BR") = False Then
                Page.MaintainScrollPositionOnPostBack = False
                Response.Write(mdlGProc.gs_SecurityPermissionMessage)
                Response.End()
            End If
            If w(1) = 0 Then Session("AllowUpdate_BR") = False
            If w(2) = 0 Then Session("AllowToBill_BR") = False
            If w(3) = 0 Then Session("ViewTD_BR") = False
            If w(4) = 0 Then Session("AllowBillOtherMgrs_BR") = False
            If w(5) = 0 Then Session("ViewExpDetails_BR") = False
            If w(6) = 0 Then Session("UpdateMemo_BR") = False
            If w(7) = 0 Then Session("AllowPrintProc_BR") = False
            If w(8) = 0 Then Session("AllowPrint_BR") = False
            If w(9) = 0 Then Session("ApplyRetainer_BR") = False
            If w(10) = 0 Then Session("ApplyDiscount_BR") = False
            ' With at least five paid users, a nonzero w(12) skips employee control and a 0
            ' enforces it.
            If gvi_NumOfPaidUsers < 5 Then '   if its trial or Single user keyLok , then SkipEmployeeControl must be true
                Session("giBR_SkipEmployeeControl") = True
            Else
                Session("giBR_SkipEmployeeControl") = CBool(w(12))
            End If

            Session("giAllowToUseTC") = True
            Dim ls_UserAccess As String = String.Empty
            ls_UserAccess = mdlGProc.gf_GetSecuritySettings(8, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            ' The section 8 string is used only when it splits into more than 14 entries. Its
            ' first entry is compared with 0 through VB's loose conversion.
            If ls_UserAccess.Split("|").Length > 14 Then
                If ls_UserAccess.Split("|")(0) = 0 Then Session("giAllowToUseTC") = False
            End If
            If Session("giAllowToUseTC") = False Then
                ' If fp_ImplementSecurity runs afterwards, its ViewTD_BR assignment overwrites
                ' these two settings.
                cmdTD.Enabled = False : lnkTD.Enabled = False
            End If
            ls_UserAccess = ""

            Session("giAllowToUseEL") = True
            ' Reads section 10 and applies the same more-than-14-entries rule. Here the
            ' expense-detail controls are disabled, and ViewExpDetails_BR in fp_ImplementSecurity
            ' can likewise overwrite them.
            ls_UserAccess = mdlGProc.gf_GetSecuritySettings(10, UID, CType(Session("cnGlobal"), OleDbConnection), True, False)
            If ls_UserAccess.Split("|").Length > 14 Then
                If ls_UserAccess.Split("|")(0) = 0 Then Session("giAllowToUseEL") = False
            End If
            If Session("giAllowToUseEL") = False Then
                cmdExpDetails.Enabled = False : lnkExpDetails.Enabled = False
            End If

        End If  '   Session("gb_SecurityOn") = true
    End Sub

    ''' <summary>
    ''' Applies the session flags that fp_GetBRSecurity set to the page's controls. With security
    ''' off, the controls keep their markup defaults.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        Dim lb_ReadOnly As Boolean
        If Session("gb_SecurityOn") = False Then
            '   if security is off, do not set any properties, just return
            Exit Sub
        End If
        ' Without update rights, the whole main and memo panels and the grid are locked together
        ' with the single fields.
        If Session("AllowUpdate_BR") = False Then
            txtInv.ReadOnly = True
            mskRetainer.ReadOnly = True
            mskDisc.ReadOnly = True
            grdManualInv.Enabled = False
            cmdProjJournal.Enabled = False : lnkProjJournal.Enabled = False
            pnlMemo.Enabled = False
            pnlMain.Enabled = False
        End If
        ' Not is applied directly to the session object, which relies on late-bound Boolean
        ' conversion.
        txtMemo.ReadOnly = Not Session("UpdateMemo_BR")
        cmdProcess.Enabled = CType(Session("AllowToBill_BR"), Boolean)
        lnkProcess.Enabled = cmdProcess.Enabled
        cmdNew.Enabled = CType(Session("AllowToBill_BR"), Boolean)
        lnkNew.Enabled = CType(Session("AllowToBill_BR"), Boolean)
        cmdTD.Enabled = CType(Session("ViewTD_BR"), Boolean)
        lnkTD.Enabled = CType(Session("ViewTD_BR"), Boolean)
        cmdExpDetails.Enabled = CType(Session("ViewExpDetails_BR"), Boolean)
        lnkExpDetails.Enabled = CType(Session("ViewExpDetails_BR"), Boolean)
        ' Printing follows billing: when processing is off, print is off too. Otherwise both
        ' AllowPrint_BR and AllowPrintProc_BR must be True.
        If cmdProcess.Enabled = False Then
            cmdPrint.Enabled = cmdProcess.Enabled
            lnkPrint.Enabled = cmdProcess.Enabled
        Else
            cmdPrint.Enabled = CType(Session("AllowPrint_BR") And Session("AllowPrintProc_BR"), Boolean)
            lnkPrint.Enabled = cmdPrint.Enabled
        End If
        ' These run after the AllowUpdate_BR block, so the retainer and discount fields end up
        ' following their own flags even when update rights are missing.
        mskRetainer.ReadOnly = Not Session("ApplyRetainer_BR")
        mskDisc.ReadOnly = Not Session("ApplyDiscount_BR")

        lb_ReadOnly = False
        If Session("AllowBillOtherMgrs_BR") = False Then lb_ReadOnly = True

        ' A False result hides the value by showing "-" in its place.
        If mdlGProc.gf_GetSingleSecuritySetting(14, 0, 12) = False Then mskPaidToday.Text = "-"

        ' Either of the two checks is enough to mask the client label.
        If mdlGProc.gf_GetSingleSecuritySetting(6, 8, 18) = False Then lblClient.Text = "-"
        If mdlGProc.gf_GetSingleSecuritySetting(6, 0, 18) = False Then lblClient.Text = "-"
    End Sub

    ''' <summary>
    ''' Fills the estimate drop-down with a blank first entry and then the active budgets marked as
    ''' estimates. The table is stored in session after its first successful load. On failure,
    ''' nothing is bound or stored, so the next call tries again.
    ''' </summary>
    Private Sub fp_PopulateComboEstimate()
        Dim rsLocal As OleDbDataReader = Nothing
        Dim cmdCombo As New OleDbCommand
        Dim bln_Return As Boolean
        If Session("MInvdtEstimate") Is Nothing Then
            Try
                Dim ls_SQL As String
                ' The status test is grouped, so only budgets marked as estimates are listed,
                ' whether their status is empty or 'Active'.
                ls_SQL = "SELECT BudgetID,BudgetGroupDesc FROM Budget WHERE (status IS NULL OR " & "status = 'Active') AND isEstimate = -1 ORDER BY BudgetID;"
                With cmdCombo
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = ls_SQL
                End With
                rsLocal = cmdCombo.ExecuteReader
                ' Cleared before loading, so repeated calls do not add rows to dtEstimate a second
                ' time.
                dtEstimate.Clear()
                dtEstimate.Load(rsLocal)
                ' The blank row lets the drop-down open with no estimate chosen.
                Dim NewRow As DataRow = dtEstimate.NewRow()
                NewRow("BudgetID") = ""
                dtEstimate.Rows.InsertAt(NewRow, 0)
                With ddEstimate
                    .DataSource = dtEstimate
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With
                bln_Return = True
                Session("MInvdtEstimate") = dtEstimate
            Catch ex As Exception

            End Try
        Else
            ' The stored table already contains the blank first row, so it is bound as it is.
            With ddEstimate
                .DataSource = CType(Session("MInvdtEstimate"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With
        End If
    End Sub

End Class
