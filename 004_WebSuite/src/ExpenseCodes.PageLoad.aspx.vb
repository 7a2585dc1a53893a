' Sets up and loads the expense code page. Init prepares the custom-field helper with three text
' boxes. Load ends the response unless the session matches and the user holds the expense-code
' right. On the first request only, it runs the setup steps in order, fills the grid, and opens
' the new-entry view. If an ExpenseID arrives in the query string, it then searches for that
' expense and selects it.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
#Region " Namespaces "
Imports Westwind.Web
Imports System.Data.SqlClient
Imports System.Web.UI.Page
Imports System.Data.OleDb
#End Region

Partial Public Class ExpenseCodes
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init

        ' The count of 3 must match the three text boxes assigned to the helper below.
        gi_CustomCount = 3 'Set Custom Text Boxes count
        objCustomUIExpense = New clsCustomFields
        objCustomUIExpense.CustomTextBoxes = New TextBox() {TxtOther1, TxtOther2, TxtOther3}
        objCustomUIExpense.CustomModuleID = "Expense Code"
        ' The postback flag is copied during Init, so the helper knows the request state before
        ' Load runs.
        objCustomUIExpense.IsPagePostBack = Page.IsPostBack

        'Required by the Web Form Designer
        InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A session whose stored ID differs from the current session ID is treated as expired.
        ' Response.End stops all further page processing.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            gp_DisplaySessionTimeOutMessage()
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If (Session("MainSecurity_EC") = False) Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

        Page.Title = Session("EC_CustomLabel")
        txtDecPlaces.Value = Session("No_Decimals")
        gp_AddGlobalClientVar(Me)

        If Not Page.IsPostBack Then

            'Fill No of rows dropdown
            gp_FillNumofGridRowsDropdown(ddRows)

            'Fix for Expense Code Setting are not displaying user specific
            fp_GetExpenseSecurity(Session("gs_UserID").ToString())
            'Last user info
            gp_MessageAlert(5, Page, True)
            fp_GetExpenseCodeCustomLabel()
            'Fill Expense Groups dropdown
            fp_GetExpenseGroups()

            'Assign Scripts
            fp_ControlAttributes()
            'Assign Security Rights
            fp_ImplementExpenseSecurity()
            fp_DisplayCustomLabels()
            'Date pattern not according to User Created
            currentDateString.Value = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern.ToLower()
            ' The pattern is lowercased and a four-digit year is shortened. For example,
            ' "M/d/yyyy" becomes "m/d/yyyy" and then "m/d/yy".
            currentDateString.Value = currentDateString.Value.Replace("yyyy", "yy")
            Session("fs_ExpLastSortOrder") = "ASC"
            fp_HideShowControls()
            ' The status defaults to 0 and the box to checked. The saved user setting read next
            ' can clear the box, which switches the status to -1.
            Session("ExpenseStatus") = 0
            chk_Status.Checked = True
            txtFind.Text = "Search Item.."
            fp_GetExpenseSettings()
            If chk_Status.Checked = False Then
                Session("ExpenseStatus") = -1
            End If

            'Last user info
            fp_GetLastUserInfo()
            ' The grid is filled after the sort order, status and row settings are read, so it
            ' uses them.
            fp_fillExpenseGrid(gridExp.CurrentPageIndex, False)
            fp_GetEXPTaxRatesFromGlobalSettings()

            'functional part - now call click sub new to view screen when form comes first time
            fp_ClickNew()

            ' Both a missing and an empty ExpenseID are skipped. Otherwise the find and selection
            ' handlers run with Nothing arguments, as if the user had searched and picked the row.
            If Request.QueryString.Item("ExpenseID") IsNot Nothing Then
                If Not Request.QueryString.Item("ExpenseID") = "" Then
                    txtFind.Text = Request.QueryString.Item("ExpenseID")
                    cmdFind_Click(Nothing, Nothing)
                    gridExp_SelectedIndexChanged(Nothing, Nothing)
                End If

            End If

        End If

    End Sub
    ' Show the Hide Image... with tool tip
    Private Sub fp_GetCount_Attachments()
        ' Runs only when a grid row is selected. The text in cell 1 is passed with code 20, and
        ' the returned count text becomes the tooltip on both attachment controls.
        If gridExp.SelectedIndex <> -1 Then
            Dim iTranCode As Integer = 20
            Dim strSONo As String = gridExp.SelectedItem.Cells(1).Text.Trim
            Dim szCount As String
            Dim slNoOfAttachFiles As Integer = 0
            szCount = gf_GetLinkFilesCount(iTranCode, strSONo, slNoOfAttachFiles)
            cmdLinkFile.ToolTip = szCount
            lnkAttachFiles.ToolTip = szCount
        End If
    End Sub
    Private Sub fp_GetExpenseSettings()

        chk_Status.Checked = True
        ' Builds the grid's ORDER BY clause from the user's saved sort field, defaulting to ExpID,
        ' with the user ID uppercased.
        Session("fs_ExpOrderBy") = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXP_GRID_SORTFLD", "ExpID", True, Session("gs_UserID").ToUpper)
        ' Unlike the other settings, the record limit is read without a user, falling back to the
        ' session's MaximumRecords.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        chk_Status.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_EXPENSE", "0", True, Session("gs_UserID").ToUpper)
        ddRows.SelectedIndex = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "NUMBER_OF_ROWS_EXPENSE", ddRows.SelectedIndex, True, Session("gs_UserID").ToUpper)
    End Sub

End Class
