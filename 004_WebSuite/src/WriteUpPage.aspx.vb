' Shows the posted, billable time entries of one project within a billing date range and billing
' session GUID, lets the user narrow them by employee, employee group, activity or activity group,
' and applies a write-up or write-down percentage to the rows they tick. Inputs such as the
' project, dates, GUID, provider and OleDb connection come from Session. Working state is also
' kept there between postbacks: the fetched table in "BR_WUDTimeEntries", the active row filter in
' "WUDRowFilter" and the last sort field and order. First load fills the labels, combos, totals
' and grid in that order. Refresh filters the cached table, sorting reapplies the saved filter,
' and update writes WUD to the database, reloads the grid and recomputes the current net amount.
#Region ""

Option Explicit On
Imports System.Data.OleDb
Imports System.Data.SqlClient

#End Region


''' <summary>
''' Write-up / Write down Screen
''' </summary>
Partial Public Class WriteUpPage
    Inherits System.Web.UI.Page

#Region "Web Form Designer Generated Code"


	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	''' <summary>
	''' Runs the designer initializer at Init. InitializeComponent is empty, so nothing is set up
	''' here.
	''' </summary>
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.

		InitializeComponent()

	End Sub

#End Region


#Region "Page Load"

    ''' <summary>
    '''  Page load, sets the page state on first load.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A request whose stored "ID" does not match the current SessionID gets the expiry
        ' message, and Response.End stops the request, so no later handler or Load code runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' First-load order matters. The filter is cleared so a sort before any refresh shows every
        ' row. cmbViewBy must be filled before the From/To combos because their query is chosen by
        ' its selected index. The grid fill stores the table that refresh, sort and update all
        ' read from Session.
        If Not Page.IsPostBack Then
            Session("WUDRowFilter") = Nothing
            fp_FillProjectInfo()
            fp_FillViewByCombo()
            fp_FloodFromToCombos()
            ' True sets the original amount label once, here. The update handlers pass False, so
            ' that label keeps the first-load figure.
            fp_FillCalcServiceAmt(True)
            fp_FloodTimeEntryGrid()

            ' Putting To on the last item makes the default From..To range cover the whole list.
            If cmbTo.Items.Count > 0 Then
                cmbTo.SelectedIndex = cmbTo.Items.Count - 1
            End If

            cmbViewBy.Style.Add("width", "152px")
            cmbFrom.Style.Add("width", "257px")
            cmbTo.Style.Add("width", "257px")
            txtWUDPercentage.Style.Add("width", "64px")

            ' This calls gridTE.DataBind, so it runs after fp_FloodTimeEntryGrid has given the
            ' grid its data.
            fp_ImplementCustomLabels()

        End If

        ' This is evaluated on every request, postbacks included, so the edit controls always
        ' follow the current "AllowUpdate_BR" session value.
        If Session("AllowUpdate_BR") = False Then
            txtWUDPercentage.ReadOnly = True
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        Else
            txtWUDPercentage.ReadOnly = False
            cmdUpdate.Enabled = True
            lnkUpdate.Enabled = True
        End If
    End Sub

#End Region

#Region "Custom Labels"

    ''' <summary>
    ''' Set the custom labels as defined in the Global ERP settings.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_ImplementCustomLabels()
        ' Grid columns 3, 4 and 5 are assumed to be the project, employee and activity ID columns.
        ' Moving grid columns means changing these indexes.
        lblProjectID.Text = Session("gs_Project_CusLabels_0").ToString & " ID"
        lblProjectName.Text = Session("gs_Project_CusLabels_0").ToString & " Name"
        gridTE.Columns(3).HeaderText = Session("gs_Project_CusLabels_0").ToString & " ID"
        gridTE.Columns(4).HeaderText = Session("gs_Employee_CusLabels_0").ToString & " ID"
        gridTE.Columns(5).HeaderText = Session("Activity_CustomLabel").ToString & " ID"
        gridTE.DataBind()
    End Sub

#End Region

#Region "Refresh Work Unit Details Grid with Selected Report Criteria - Sub routine to refresh grid"
   ''' <summary>
    ''' Filter the Work Unit Details Grid based on user from and to selections from the View By dropdown list box.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_FilterTEntryGrid()
        ' The view wraps the table cached by fp_FloodTimeEntryGrid, so filtering never queries
        ' TimeEntry again. Only the group modes read the database, to resolve group members.
        Dim lv_DataView As New DataView(CType(Session("BR_WUDTimeEntries"), DataTable))
        Dim lv_sSQLString As String
        Dim lv_sSQLfrom As String
        Dim lv_sRowFilter As String
        Dim lv_Dtable As DataTable
        Dim lv_DataRow As DataRow
        Dim lv_Dtable2 As DataTable
        Dim lv_DataRow2 As DataRow
        Dim lv_sSQLString2 As String
        Dim lv_string2 As String

        Try
            ' Combo values come from fp_FloodFromToCombos as "<id> |. <description>", and only the
            ' text before the first "|. " is kept. If the separator is missing, IndexOf returns
            ' -1, Substring throws and the Catch shows the alert.
            lv_sSQLfrom = Request.Form("cmbFrom")
            lv_sSQLfrom = lv_sSQLfrom.Substring(0, lv_sSQLfrom.IndexOf("|. "))

            lv_sSQLString = Request.Form("cmbTo")
            lv_sSQLString = lv_sSQLString.Substring(0, lv_sSQLString.IndexOf("|. "))
            ' These case numbers follow the item order added in fp_FillViewByCombo.
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    'Where the ORDER BY IS BY Employee#.
                    If lv_sSQLString > lv_sSQLfrom Then
                        ' The comparison is between strings, not numbers. A reversed pick still
                        ' works: From "E050" and To "E010" take the Else branch and give
                        ' EmployeeID <= 'E050' AND >= 'E010'. Equal values also take the Else
                        ' branch and match that single ID.
                        lv_DataView.RowFilter = "EmployeeID >='" & lv_sSQLfrom.Replace("'", "''") & "' AND EmployeeID <='" & lv_sSQLString.Replace("'", "''") & "'"
                    Else
                        lv_DataView.RowFilter = "EmployeeID <='" & lv_sSQLfrom.Replace("'", "''") & "' AND EmployeeID >='" & lv_sSQLString.Replace("'", "''") & "'"
                    End If
                    lv_DataView.Sort = "EmployeeID"
                Case 1
                    'Where the ORDER BY is BY Employee GROUP.
                    lv_sSQLString2 = "SELECT MAX([EmployeeGroupDetail].[EmployeeID]) "
                    ' MAX with GROUP BY EmployeeID returns each employee once, even if they belong
                    ' to several groups in the range. BETWEEN is not swapped here, so From must
                    ' sort before To or no group matches.
                    lv_sSQLString2 &= " FROM EmployeeGroup INNER JOIN EmployeeGroupDetail ON [EmployeeGroup].[EGID]=[EmployeeGroupDetail]" _
                        & ".[EGID]"
                    lv_sSQLString2 &= "  WHERE ((([EmployeeGroup].[EGID]) Between '" & lv_sSQLfrom.Replace("'", "''") & "' And '" & lv_sSQLString.Replace("'", "''") & "'))" _
                    & "GROUP BY [EmployeeGroupDetail].[EmployeeID];"
                    lv_Dtable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lv_sSQLString2, 0, 10, CInt(Session("MaximumRecords")), True)
                    lv_sRowFilter = ""
                    ' This builds a quoted list. IDs E1 and E2 give "E1','E2','", and removing the
                    ' last three characters gives "E1','E2", which the IN clause wraps as
                    ' ('E1','E2'). With no members the filter becomes IN (''), which matches no
                    ' real ID.
                    For Each lv_DataRow In lv_Dtable.Rows
                        lv_sRowFilter += lv_DataRow(0).ToString().Replace("'", "''") & "','"
                    Next
                    If lv_sRowFilter <> "" Then
                        lv_sRowFilter = lv_sRowFilter.Remove(lv_sRowFilter.Length - 3, 3)
                    End If
                    lv_DataView.RowFilter = "EmployeeID IN ('" & lv_sRowFilter & "')"
                    lv_DataView.Sort = "EmployeeID"

                Case 2
                    'Where the ORDER BY is BY Activity.
                    If lv_sSQLString > lv_sSQLfrom Then
                        ' This is the same ordering rule as the employee range, applied to
                        ' ActivityID.
                        lv_DataView.RowFilter = "ActivityID >='" & lv_sSQLfrom.Replace("'", "''") & "' AND ActivityID <='" & lv_sSQLString.Replace("'", "''") & "'"
                    Else
                        lv_DataView.RowFilter = "ActivityID <='" & lv_sSQLfrom.Replace("'", "''") & "' AND ActivityID >='" & lv_sSQLString.Replace("'", "''") & "'"
                    End If
                    lv_DataView.Sort = "ActivityID"
                Case 3
                    'Where the ORDER BY is BY Activity Group.
                    lv_sSQLString2 = "SELECT MAX([ActivityGroupDetail].[ActivityID]) "
                    lv_sSQLString2 &= " FROM ActivityGroup INNER JOIN ActivityGroupDetail ON [ActivityGroup]." & _
                     "[AGID]=[ActivityGroupDetail].[AGID]"
                    ' MAX with GROUP BY gives each activity in the AGID range once. As with
                    ' employee groups, the From value must not sort after To.
                    lv_sSQLString2 &= "  WHERE ((([ActivityGroup].[AGID]) BETWEEN '" & lv_sSQLfrom.Replace("'", "''") & "' AND '" & lv_sSQLString.Replace("'", "''") & "'))" & _
                     "GROUP BY [ActivityGroupDetail].[ActivityID];"
                    lv_Dtable2 = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lv_sSQLString2, 0, 10, CInt(Session("MaximumRecords")), True)
                    lv_string2 = ""
                    ' Rows are joined as in the employee-group case, with the trailing "','"
                    ' removed before wrapping in IN ('...').
                    For Each lv_DataRow2 In lv_Dtable2.Rows
                        lv_string2 += lv_DataRow2(0).ToString().Replace("'", "''") & "','"
                    Next
                    If lv_string2 <> "" Then
                        lv_string2 = lv_string2.Remove(lv_string2.Length - 3, 3)
                    End If
                    lv_DataView.RowFilter = "ActivityID IN ('" & lv_string2 & "')"
                    lv_DataView.Sort = "ActivityID"

            End Select
            ' The filter is saved so gridTE_SortCommand can sort within the same range instead of
            ' showing every entry.
            Session("WUDRowFilter") = lv_DataView.RowFilter
            ' CurrentRows leaves deleted rows out of the bound view.
            lv_DataView.RowStateFilter = DataViewRowState.CurrentRows
            gridTE.DataSource = lv_DataView
            gridTE.DataBind()
        Catch
            ' Any failure, such as a missing separator or a database error, only raises a browser
            ' alert. The grid keeps its previous binding.
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.WriteUpPage), "Alert Message", "<script language=Javascript> alert('Unable to filter the time entries for the selected range'); </script>")
        Finally
            lv_DataView.Dispose()
        End Try
    End Sub
#End Region

#Region "Setup Project Information"
    ''' <summary>
    ''' Set the project labels as per user selection
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_FillProjectInfo()
        ' Each of these session keys must be set by the calling page before this page loads, since
        ' ToString is called on every one.
        lblBillingDateFrom.Text = Session("BR_WUDDateFrom").ToString
        lblBillingDateTo.Text = Session("BR_WUDDateTo").ToString
        lblTextProjectID.Text = Session("BR_TEDProjectID").ToString
        lblTextProjectName.Text = Session("BR_TEDProjectName").ToString
    End Sub
#End Region

#Region "Populate combo cmbViewBy"
    ''' <summary>
    ''' Fill ViewBy Combo with Customized Fields
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_FillViewByCombo()
        ' The order of these four items defines the index values used by the Select Case blocks in
        ' the filter and flood routines.
        cmbViewBy.Items.Clear()
        cmbViewBy.Items.Add(Session("gs_Employee_CusLabels_0").ToString)
        cmbViewBy.Items.Add(Session("gs_Employee_CusLabels_0").ToString & " Group")
        cmbViewBy.Items.Add(Session("Activity_CustomLabel").ToString)
        cmbViewBy.Items.Add(Session("Activity_CustomLabel").ToString & " Group")
    End Sub
#End Region

#Region "Flood cmbTo and cmbFrom Combo Boxes - Flood Report Criteria From and To Combo Boxes"
    ''' <summary>
    ''' Populate the from and to combo box values based on the Viewby selection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_FloodFromToCombos()
        Dim lv_Dtable As DataTable
        Dim lv_sSQLString As String = String.Empty
        Dim lv_sStartDate As String
        Dim lv_sEndDate As String

        lv_sStartDate = String.Empty
        lv_sEndDate = String.Empty

        ' The range dates are read from Session and go through MakeUSDATE before they are placed
        ' in the SQL text.
        lv_sStartDate = FormatDateTime(CDate(Session("BR_WUDDateFrom")), DateFormat.GeneralDate)
        lv_sEndDate = FormatDateTime(CDate(Session("BR_WUDDateTo")), DateFormat.GeneralDate)

        Select Case cmbViewBy.SelectedIndex ' For which the data needs to be displayed.
            Case 0

                ' SQL Server joins strings with + and other providers with &. Either way one
                ' column named ID is produced, in the "<id> |. <name>" form that
                ' fp_FilterTEntryGrid splits.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lv_sSQLString = "SELECT Distinct(TimeEntry.EmployeeID) + ' |. ' + Employee.EmpFName + ' ' + Employee.EmpLName AS" _
                    & " ID "
                Else
                    lv_sSQLString = "SELECT Distinct(TimeEntry.EmployeeID) & ' |. ' & Employee.EmpFName & ' ' & Employee.EmpLName AS" _
                    & " ID "
                End If

                lv_sSQLString &= "FROM TimeEntry , Employee "
                ' Only entries with status 'L' that are posted and billable (flags compared with
                ' -1) for this billing GUID and project are listed, matching the grid query.
                lv_sSQLString &= "WHERE TEBillStatus='L' AND "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        ' JET gets the GUID as a {guid {...}} literal. Every other provider gets
                        ' it as a quoted '{...}' string.
                        lv_sSQLString &= " BRID = {guid {" & Session("BR_SessionGUID").ToString() & "}})AND "
                    Case Else
                        lv_sSQLString &= " BRID = '{" & Session("BR_SessionGUID").ToString() & "}') AND "
                End Select
                lv_sSQLString &= "ProjectID='" & Session("BR_TEDProjectID").ToString().Replace("'", "''") & "'"
                lv_sSQLString &= " AND TEPosted=-1 AND TEBill=-1 AND "

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        ' SQL Server dates are quoted and other providers use # delimiters.
                        ' Employee names come from the WHERE join on EmployeeID.
                        lv_sSQLString &= "((TimeEntry.TEDate) BETWEEN '" & MakeUSDATE(lv_sStartDate, False) & "' And '" & MakeUSDATE(lv_sEndDate, False) & "') " _
                                      & " AND TimeEntry.EmployeeID = Employee.EmployeeID;"
                    Case Else
                        lv_sSQLString &= "((TimeEntry.TEDate) BETWEEN #" & MakeUSDATE(lv_sStartDate, False) & "# And #" & MakeUSDATE(lv_sEndDate, False) & "#) " _
                                      & " AND TimeEntry.EmployeeID = Employee.EmployeeID;"
                End Select


            ' The group modes list every group in the table, not only groups that have entries on
            ' this project.
            Case 1
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lv_sSQLString = "SELECT EmployeeGroup.EGID  + ' |. ' + EmployeeGroup.EGName AS ID From EmployeeGroup;"
                Else
                    lv_sSQLString = "SELECT EmployeeGroup.EGID  & ' |. ' & EmployeeGroup.EGName AS ID From EmployeeGroup;"
                End If
            Case 2
                'Where the ORDER BY is BY Activity.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' The billable flag is cast to nvarchar because the + operator on SQL Server
                    ' needs string operands here. The & operator on other providers converts it on
                    ' its own.
                    lv_sSQLString = "SELECT Distinct(TimeEntry.ActivityID) + ' |. ' + Activity.ActivityDescription + ' ' + CAST(Activity.ActivityBillable AS nvarchar) AS ID "
                Else
                    lv_sSQLString = "SELECT Distinct(TimeEntry.ActivityID) & ' |. ' & Activity.ActivityDescription & ' ' & Activity.Activit" _
                                 & "yBillable AS ID "
                End If

                lv_sSQLString &= "FROM TimeEntry , Activity "
                lv_sSQLString &= "WHERE TEBillStatus='L' AND "

                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        lv_sSQLString &= " BRID = {guid {" & Session("BR_SessionGUID").ToString() & "}})AND "
                    Case Else
                        lv_sSQLString &= " BRID = '{" & Session("BR_SessionGUID").ToString() & "}') AND "
                End Select
                lv_sSQLString &= "ProjectID='" & Session("BR_TEDProjectID").ToString().Replace("'", "''") & "'"
                lv_sSQLString &= " AND TEPosted=-1 AND TEBill=-1 AND "


                Select Case CStr(Session("gs_DataProvider")).ToUpper()
                    Case "SQL"
                        lv_sSQLString &= "((TimeEntry.TEDate) BETWEEN '" & MakeUSDATE(lv_sStartDate, False) & "' And '" & MakeUSDATE(lv_sEndDate, False) & "') " _
                                      & " AND TimeEntry.ActivityID = Activity.ActivityID;"
                    Case Else
                        lv_sSQLString &= "((TimeEntry.TEDate) BETWEEN #" & MakeUSDATE(lv_sStartDate, False) & "# And #" & MakeUSDATE(lv_sEndDate, False) & "#) " _
                                      & " AND TimeEntry.ActivityID = Activity.ActivityID;"
                End Select

            Case 3
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lv_sSQLString = "SELECT ActivityGroup.AGID + ' |. ' + ActivityGroup.AGDesc AS ID FROM ActivityGroup;"
                Else
                    lv_sSQLString = "SELECT ActivityGroup.AGID & ' |. ' & ActivityGroup.AGDesc AS ID FROM ActivityGroup;"
                End If

        End Select
        ' One result table feeds both combos, so From and To always hold the same items.
        lv_Dtable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lv_sSQLString, 0, 10, CInt(Session("MaximumRecords")), True)

        cmbFrom.DataSource = lv_Dtable
        cmbFrom.DataBind()

        cmbTo.DataSource = lv_Dtable
        cmbTo.DataBind()

        ' The table is disposed once both combos have been bound from it.
        If Not lv_Dtable Is Nothing Then
            lv_Dtable.Dispose()
        End If

    End Sub
#End Region

#Region "Return Button Handling"
    ''' <summary>
    ''' Return to the parent page when the return button is clicked.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        fp_Return()
    End Sub
    ''' <summary>
    ''' Clear the session variables and return to the parent page.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_Return()
        ' Clearing these keys means the next visit starts from values set by the calling page, not
        ' from this page's cached data.
        Session("BR_TEDProjectID") = Nothing
        Session("BR_WUDTimeEntries") = Nothing
        Session("BR_WUDDateFrom") = Nothing
        Session("BR_WUDDateTo") = Nothing
        Session("BR_TEDProjectName") = Nothing
        Session("BR_SelectedBillNo") = Nothing
        Session("BR_TEDProjectName") = Nothing
        Session("BR_TEDClientID") = Nothing
        Me.MaintainScrollPositionOnPostBack = False
        ' Session("ReturnURL") must hold the parent page address. Redirect ends this response.
        Response.Redirect(Session("ReturnURL"))
    End Sub
#End Region

#Region "cmbViewBy SelectedIndexChanged - Event Handling - When ViewBy combo box changed, the From and To combo boxes should also change."

    ''' <summary>
    ''' This rebinds From and To for the new mode. It does not move To to the last item as first
    ''' load does, and it does not touch the grid or the saved filter.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        'When ViewBy combo box changed, the From and To combo boxes should also change.
        fp_FloodFromToCombos()
    End Sub

#End Region

#Region "Current Net Service Amt calculation"
    ''' <summary>
    ''' Calculation of original and actual service amount based on write-up & write down amount
    ''' </summary>
    ''' <param name="fillOriginalServAmt"></param>
    ''' <remarks></remarks>
    Private Sub fp_FillCalcServiceAmt(Optional ByVal fillOriginalServAmt As Boolean = True)
        ' Computes two sums over the same entries the grid loads, using project, GUID, status,
        ' flags and date range, but ignoring the From/To filter. Fees are SUM(WUD*hours*rate) and
        ' taxes are SUM(WUD*hours*rate*(tax1+tax2+tax3)/100). The net amount is fees plus taxes.
        ' For example, WUD 1.1, 10 hours, rate 100 and taxes 5+3+0 give fees 1100, tax 88 and net
        ' 1188.
        Dim lvWOFeesTotal As Double = 0
        Dim lvWOTaxesTotal As Double = 0
        Dim lvWOAmtBillTaxable As Double = 0
        Dim lvWOAmtBillTotal As Double = 0
        Dim lvWOTotalChargesDue As Double = 0
        Dim lvWOAmtDueBillCur As Double = 0
        Dim lvServAmt As String = "0"
        Dim lvServFees As String = "0"
        Dim lvStartDate As String
        Dim lvEndDate As String

        lvStartDate = FormatDateTime(CDate(Session("BR_WUDDateFrom")), DateFormat.GeneralDate)
        lvEndDate = FormatDateTime(CDate(Session("BR_WUDDateTo")), DateFormat.GeneralDate)

        Dim lvSQLFees As String = "SELECT SUM((TimeEntry.WUD)*TimeEntry.TEHours*"
        lvSQLFees &= "TimeEntry.TEBillRate) AS ServiceAmt "
        lvSQLFees &= "FROM TimeEntry "
        ' The opening "(((" is closed by the parentheses after the BRID test and at the end of the
        ' statement.
        lvSQLFees &= "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1) AND "
        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                lvSQLFees &= " BRID = {guid {" & Session("BR_SessionGUID").ToString() & "}})AND "
            Case Else
                lvSQLFees &= " BRID = '{" & Session("BR_SessionGUID").ToString() & "}') AND "
        End Select
        Select Case CStr(Session("gs_DataProvider")).ToUpper()
            Case "SQL"
                lvSQLFees &= "((TimeEntry.TEDate) Between '" & MakeUSDATE(lvStartDate, False) & "' And '" & MakeUSDATE(lvEndDate, False) & "') AND "
            Case Else
                lvSQLFees &= "((TimeEntry.TEDate) Between #" & MakeUSDATE(lvStartDate, False) & "# And #" & MakeUSDATE(lvEndDate, False) & "#) AND "
        End Select

        lvSQLFees &= " (TimeEntry.ProjectID = '" & Session("BR_TEDProjectID").ToString().Replace("'", "''") & "') "
        lvSQLFees &= " AND ((TimeEntry.TEPosted)=-1)); "
        ' The scalar comes back as text. An empty result, such as SUM over no rows, is treated as
        ' "0" below so CDbl does not fail.
        lvServFees = gf_ExecuteQueryScalar(lvSQLFees, CType(Session("cnGlobal"), OleDbConnection))

        If lvServFees = "" Then
            lvServFees = "0"
        End If

        ' WUD multiplies each row before the tax percentage is applied, so a write-down also
        ' reduces tax.
        Dim lvSQLCount As String = "SELECT SUM((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
        lvSQLCount &= "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))) AS AmtBillable FROM TimeEntry "
        lvSQLCount &= "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.TEBill)=-1) AND "

        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                lvSQLCount &= " BRID = {guid {" & Session("BR_SessionGUID").ToString() & "}})AND "
            Case Else
                lvSQLCount &= " BRID = '{" & Session("BR_SessionGUID").ToString() & "}') AND "
        End Select

        Select Case CStr(Session("gs_DataProvider")).ToUpper()
            Case "SQL"
                lvSQLCount &= "((TimeEntry.TEDate) Between '" & MakeUSDATE(lvStartDate, False) & "' And '" & MakeUSDATE(lvEndDate, False) & "') AND "
            Case Else
                lvSQLCount &= "((TimeEntry.TEDate) Between #" & MakeUSDATE(lvStartDate, False) & "# And #" & MakeUSDATE(lvEndDate, False) & "#) AND "
        End Select

        lvSQLCount &= " (TimeEntry.ProjectID = '" & Session("BR_TEDProjectID").ToString().Replace("'", "''") & "') "
        lvSQLCount &= " AND ((TimeEntry.TEPosted)=-1)); "
        lvServAmt = gf_ExecuteQueryScalar(lvSQLCount, CType(Session("cnGlobal"), OleDbConnection))

        If lvServAmt = "" Then
            lvServAmt = "0"
        End If
        lvWOFeesTotal = CDbl(lvServFees)
        lvWOAmtBillTotal = lvWOFeesTotal
        lvWOAmtBillTaxable = CDbl(lvServAmt)
        lvWOTaxesTotal = lvWOAmtBillTaxable

        ' Both labels show fees plus tax. The original label is set only when fillOriginalServAmt
        ' is True, and the current label is set on every call.
        lvWOTotalChargesDue = lvWOFeesTotal + lvWOAmtBillTaxable

        lvWOAmtDueBillCur = lvWOTotalChargesDue
        If fillOriginalServAmt = True Then
            ' The currency format uses Session("No_Decimals") as the number of decimal places.
            lblOrgNetServiceAmt.Text = FormatCurrency(lvWOTotalChargesDue, CInt(Session("No_Decimals")))
        End If
        lblCurrentNetServiceAmt.Text = FormatCurrency(lvWOAmtDueBillCur, CInt(Session("No_Decimals")))
    End Sub
#End Region

#Region "Fill the Time Entries Grid for Writeup/Writedown for the selected from date to the selected end date - Sub routine to refresh grid"
    ''' <summary>
    ''' Loads the full entry set for this project, GUID and date range into a table that is bound to
    ''' gridTE and cached in Session for filtering, sorting and updates. WUD2 is 100*(WUD-1), the
    ''' percentage form: WUD 1.25 shows 25 and WUD 0.8 shows -20.
    ''' </summary>
    Private Sub fp_FloodTimeEntryGrid()
        Dim lv_stringBuilder As New System.Text.StringBuilder
        Dim lvDataTable As New DataTable
        Dim lvStartDate As String
        Dim lvEndDate As String

        lvStartDate = FormatDateTime(CDate(Session("BR_WUDDateFrom")), DateFormat.GeneralDate)
        lvEndDate = FormatDateTime(CDate(Session("BR_WUDDateTo")), DateFormat.GeneralDate)
        lv_stringBuilder.Append("SELECT TEID, TEDate , ProjectID, EmployeeID, ActivityID, TEHours, ")
        lv_stringBuilder.Append("TEDescription, TEBillRate, TEBillStatus, TEPosted, LastUpdated, WUD, 100*(WUD-1) as WUD2 ")
        lv_stringBuilder.Append("FROM TimeEntry ")
        lv_stringBuilder.Append("WHERE TEBillStatus='L' AND ")

        Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                ' The GUID is delimited for JET or quoted for other providers, the same way as in
                ' the other queries on this page.
                lv_stringBuilder.Append(" BRID = {guid {" & Session("BR_SessionGUID").ToString() & "}}) AND ")
            Case Else
                lv_stringBuilder.Append(" BRID = '{" & Session("BR_SessionGUID").ToString() & "}')  AND ")
        End Select
        lv_stringBuilder.Append("ProjectID='" & Session("BR_TEDProjectID").ToString().Replace("'", "''") & "' ")
        lv_stringBuilder.Append("AND TEPosted=-1 AND TEBill=-1 AND ")

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                lv_stringBuilder.Append("((TimeEntry.TEDate) BETWEEN '" & MakeUSDATE(lvStartDate, False) & "' AND '" & MakeUSDATE(lvEndDate, False) & "');")
            Case Else
                lv_stringBuilder.Append("((TimeEntry.TEDate) BETWEEN #" & MakeUSDATE(lvStartDate, False) & "# AND #" & MakeUSDATE(lvEndDate, False) & "#);")
        End Select

        'Data retrieved from database and bound to grid
        Dim lvAdr As New OleDbDataAdapter(lv_stringBuilder.ToString, CType(Session("cnGlobal"), OleDbConnection))
        ' Each call queries the database again, so after an update the grid and cache show the
        ' saved WUD values. The grid is rebound unfiltered.
        lvAdr.Fill(lvDataTable)
        BindGrid(gridTE, lvDataTable)
        ' Replacing the cached table here is what later refresh, sort and update calls work on.
        Session("BR_WUDTimeEntries") = lvDataTable
        lvAdr.Dispose()
        lvDataTable.Dispose()
    End Sub
#End Region

#Region "gridTE SortCommand Event Handling - Sort the Grid based on clicking on the Header items of the Grid"
    ''' <summary>
    ''' Clicking the last sorted column again flips its direction, and any other column starts
    ''' ascending. Clicking TEDate gives "TEDate ASC", clicking it again gives "TEDate DESC", and
    ''' then clicking EmployeeID gives "EmployeeID ASC".
    ''' </summary>
    Private Sub gridTE_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTE.SortCommand
        Dim lvSort As String = String.Empty
        Dim lvDataView As DataView = Nothing
        Try
            If Session("WUDLastSortField") = e.SortExpression.ToString Then
                If Session("WUDLastSortOrder") = "ASC" Then
                    lvSort = e.SortExpression.ToString & " DESC"
                    Session("WUDLastSortOrder") = "DESC"
                Else
                    lvSort = e.SortExpression.ToString & " ASC"
                    Session("WUDLastSortOrder") = "ASC"
                End If
            Else
                lvSort = e.SortExpression.ToString & " ASC"
                Session("WUDLastSortOrder") = "ASC"
            End If
            lvDataView = New DataView(CType(Session("BR_WUDTimeEntries"), DataTable))
            ' Reapplying the saved range filter keeps the sort inside the rows last chosen by
            ' Refresh.
            If Session("WUDRowFilter") IsNot Nothing Then
                lvDataView.RowFilter = CStr(Session("WUDRowFilter"))
            End If
            lvDataView.Sort = lvSort
            gridTE.DataSource = lvDataView
            gridTE.DataBind()
            ' The field is recorded only after the bind succeeds. Errors in this handler are
            ' swallowed and the grid stays as it was.
            Session("WUDLastSortField") = e.SortExpression.ToString
        Catch ex As Exception

        Finally
            lvDataView.Dispose()
        End Try
    End Sub
#End Region

#Region "Refresh Button Event Handling"
    '''<summary>
    ''' pick and set parameters for record selection
    ''' </summary> 
    ''' <remarks></remarks>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        ' The image button and the link below both run the same filter.
        fp_FilterTEntryGrid()
    End Sub
    '''<summary>
    ''' pick and set parameters for record selection
    ''' </summary> 
    ''' <remarks></remarks>
    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_FilterTEntryGrid()
    End Sub
#End Region

#Region "DataGrid ItemDatabound Event Handling"
    Private Sub gridTE_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTE.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectAll") Is Nothing Then
                    ' Only the header item is handled. Its select-all checkbox gets an onclick
                    ' that calls the client function selectAllChk with its own ClientID, the row
                    ' checkbox name, the grid id and 2.
                    CType(e.Item.FindControl("chkSelectAll"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectAll"), CheckBox).ClientID & "','chkSelect','gridTE',2" & ");")
                End If
        End Select
    End Sub
#End Region

#Region "Link Return Event Handling"
    '''<summary>
    ''' Set the parameters and return to the Parent screen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LinkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkReturn.Click
        fp_Return()
    End Sub
#End Region

#Region " Get Checkbox value "
    ''' <summary>
    ''' get checkBox value
    ''' </summary>
    ''' <param name="rowID"></param>
    ''' <param name="controlName"></param>
    ''' <returns>boolean value</returns>
    ''' <remarks></remarks>
    Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String) As Boolean
        ' Builds the checkbox's unique id from the grid row index plus 2, padded to two digits.
        ' Row 0 gives "gridTE$ctl02$chkSelect", row 8 gives "ctl10" and row 9 gives "ctl11". If no
        ' control is found, the result stays False.
        Dim ctrlChkBox As CheckBox
        Dim controlIdentifier As String
        Dim controlState As Boolean
        If rowID + 2 <= 9 Then
            ' The + is evaluated before &, so row 3 gives "0" & 5 = "05".
            controlIdentifier = "0" & rowID + 2
        Else
            controlIdentifier = rowID + 2
        End If
        ctrlChkBox = CType(FindControl("gridTE$ctl" & controlIdentifier & "$" & controlName), CheckBox)
        If Not ctrlChkBox Is Nothing Then
            controlState = ctrlChkBox.Checked
        End If
        ff_GetTemplateCellValue = controlState
    End Function
#End Region

#Region "Update Command Event Handling"
    '''<summary>
    ''' updating Write-up / Write down details in Timeentry table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        ' Saves first, then recomputes only the current net amount. False keeps the original
        ' amount label unchanged.
        fp_UpdateWUDField()
        fp_FillCalcServiceAmt(False)
    End Sub

    '''<summary>
    ''' updating Write-up / Write down details in Timeentry table
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_UpdateWUDField()
        Dim lvCtrlVal As Boolean
        Dim lvAdapter As OleDbDataAdapter
        Dim lvCmdBuilder As OleDbCommandBuilder
        Dim lvDataRow() As DataRow
        Dim lvDataTable As DataTable
        Dim lvWriteUpdownpercent As Single = 0
        ' A blank entry is read as "0", which results in a factor of 1.
        Dim lvWUDPercent As String = IIf(txtWUDPercentage.Text.Trim = "", "0", txtWUDPercentage.Text.Trim)
        Dim I As Integer
        lvDataTable = CType(Session("BR_WUDTimeEntries"), DataTable)
        Try
            ' With a trailing %, the number becomes factor 1 + p/100 after checks. "15%" gives
            ' 1.15, "-20%" gives 0.8 and "-100%" gives 0. Anything below -100 or not numeric is
            ' rejected with an alert and nothing is saved.
            If lvWUDPercent.EndsWith("%") Then
                lvWUDPercent = lvWUDPercent.Substring(0, lvWUDPercent.Length - 1)
                If Not IsNumeric(lvWUDPercent) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.WriteUpPage), "Alert Message", "<script language=Javascript> alert('Write-Up / Write Down % is incorrect'); </script>")
                    Exit Sub
                Else
                    If Convert.ToSingle(lvWUDPercent) < -100 Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.WriteUpPage), "Alert Message", "<script language=Javascript> alert('You cannot Write down more than 100%'); </script>")
                        Exit Sub
                    Else
                        lvWriteUpdownpercent = Convert.ToSingle(lvWUDPercent)
                        lvWriteUpdownpercent = lvWriteUpdownpercent / 100
                        lvWriteUpdownpercent = lvWriteUpdownpercent + 1
                    End If
                End If
            Else
                ' Without %, the same range check applies, but the factor is used only when the
                ' ticked rows have a positive total of hours times rate. If no rows are ticked, or
                ' all have zero hours or rate, the factor stays 1.
                Dim lvDataRow1() As DataRow
                If Not IsNumeric(lvWUDPercent) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.WriteUpPage), "Alert Message", "<script language=Javascript> alert('Write-Up / Write Down Amount is incorrect'); </script>")
                    Exit Sub
                ElseIf Convert.ToSingle(lvWUDPercent) < -100 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.WriteUpPage), "Alert Message", "<script language=Javascript> alert('You cannot Write down more than 100%'); </script>")
                    Exit Sub
                Else
                    ' Nothing for a Decimal is 0, so the sum starts from zero.
                    Dim TotalServiceAmt As Decimal = Nothing
                    For I = 0 To gridTE.Items.Count - 1
                        lvCtrlVal = ff_GetTemplateCellValue(I, "chkSelect")
                        If lvCtrlVal = True Then
                            ' Cell 0 of each grid row is taken as the TEID used to find its row in
                            ' the cached table.
                            lvDataRow1 = lvDataTable.Select("TEID='" & gridTE.Items(I).Cells(0).Text & "'")
                            TotalServiceAmt = TotalServiceAmt + (Convert.ToDecimal(lvDataRow1(0).Item("TEHours")) * Convert.ToDecimal(lvDataRow1(0).Item("TEBillRate")))
                        End If
                    Next I

                    If TotalServiceAmt > 0 Then
                        lvWriteUpdownpercent = 1 + (Convert.ToSingle(lvWUDPercent) / 100)
                    Else
                        lvWriteUpdownpercent = 1
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception while reading or validating the input ends the update silently, with
            ' nothing written.
            Exit Sub
        End Try

        ' The command builder derives its UPDATE from this SELECT, so only TEID and WUD are
        ' written back, with TEID identifying the row.
        lvAdapter = New OleDbDataAdapter("SELECT TEID, WUD FROM TimeEntry;", CType(Session("cnGlobal"), OleDbConnection))
        lvCmdBuilder = New OleDbCommandBuilder(lvAdapter)
        Try
            For I = 0 To gridTE.Items.Count - 1
                lvCtrlVal = ff_GetTemplateCellValue(I, "chkSelect")
                If lvCtrlVal = True Then
                    lvDataRow = lvDataTable.Select("TEID='" & gridTE.Items(I).Cells(0).Text & "'")
                    lvDataRow(0).BeginEdit()
                    ' WUD is replaced, not multiplied. An entry already at 1.1 that gets 10%
                    ' becomes 1.1 again, not 1.21.
                    lvDataRow(0).Item("WUD") = lvWriteUpdownpercent
                    lvDataRow(0).EndEdit()
                End If
            Next I

            ' Update runs only when at least one row was edited, and it sends only the modified
            ' rows.
            If Not (lvDataTable.GetChanges()) Is Nothing Then
                lvAdapter.Update(lvDataTable)
            End If
        Catch ex As Exception
            'Even if an error occurs, display the correct data
            Page.ClientScript.RegisterClientScriptBlock(GetType(WebSuite.WriteUpPage), "Alert Message", "<script language=Javascript> alert('The Write-Up / Write Down changes could not be saved'); </script>")
        Finally
            lvAdapter.Dispose()
            lvCmdBuilder.Dispose()
            lvDataTable.Dispose()
        End Try

        ' Reloading replaces the cached table and rebinds the full unfiltered list with the stored
        ' WUD values.
        fp_FloodTimeEntryGrid()
    End Sub
    '''<summary>
    '''  up date data
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        ' This runs the same save-then-recalculate sequence as the Update image button.
        fp_UpdateWUDField()
        fp_FillCalcServiceAmt(False)
    End Sub
#End Region

#Region "Page LoadComplete Events"
    '''<summary>
    ''' Disable the check box which are already posted.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Page_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        ' LoadComplete runs after the refresh, sort and update handlers, so the check covers
        ' whatever the grid was last bound to. A row whose date in cell 2 is on or before
        ' Session("gs_ClosingDate") is disabled. A row dated exactly on the closing date is
        ' disabled too, since the test is <=. Rows with empty date text are left enabled, and
        ' "gs_ClosingDate" must be present in Session.
        Dim index As Integer
        For index = 0 To gridTE.Items.Count - 1
            If gridTE.Items(index).Cells(2).Text <> "" Then
                If Session("gs_ClosingDate").ToString().Trim() <> "" Then
                    If CDate(gridTE.Items(index).Cells(2).Text) <= CDate(Session("gs_ClosingDate")) Then
                        gridTE.Items(index).Enabled = False
                    End If
                End If
            End If
        Next
    End Sub
#End Region

End Class
